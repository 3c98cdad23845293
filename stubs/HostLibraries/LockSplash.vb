' Stand-in for the host program's lock-screen library (namespace LockScreenHelper): the splash
' that covers the locked forms.
Namespace LockScreenHelper

    ''' <summary>
    ''' Shown modal over its owner, so the locked forms take no input until it is closed.
    ''' </summary>
    Public Class LockSplash
        Inherits Form

        Public Sub New(ByVal owner As Form, ByVal size As Size)
            Text = "Locked"
            FormBorderStyle = FormBorderStyle.None
            ControlBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.Manual
            Location = owner.Location
            Me.Size = size
            BackColor = Color.DimGray
            Controls.Add(New Label With {.Text = "Locked", .Dock = DockStyle.Fill, .ForeColor = Color.White,
                .TextAlign = ContentAlignment.MiddleCenter, .Font = New Font(FontFamily.GenericSansSerif, 20)})
        End Sub

    End Class

End Namespace
