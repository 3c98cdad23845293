' Stand-in for the host program's help library (namespace Zalnevel). The host's help system is
' not here, so a form's help shows the form's help topic in a message.
Imports System.ComponentModel

Namespace Zalnevel

    Public NotInheritable Class FormHelper

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Makes the form's help button and F1 show the form's help. F1 is caught before any
        ''' control takes it, since Mono raises no help request for it.
        ''' </summary>
        Public Shared Sub SetupFormHelp(ByVal form As Form)
            Dim filter As New HelpKeyFilter(form)
            Application.AddMessageFilter(filter)
            AddHandler form.FormClosed, Sub() Application.RemoveMessageFilter(filter)
            AddHandler form.HelpButtonClicked, AddressOf HelpButtonClicked
        End Sub

        Private Shared Sub HelpButtonClicked(ByVal sender As Object, ByVal e As CancelEventArgs)
            e.Cancel = True
            ShowHelp(DirectCast(sender, Form))
        End Sub

        ''' <summary>
        ''' The help topic of a form is named after the form.
        ''' </summary>
        Private Shared Sub ShowHelp(ByVal form As Form)
            MessageBox.Show(form, "Help topic: " & form.Name, form.Text & " Help", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Sub

        ''' <summary>
        ''' Shows the form's help for F1 pressed in the form or any of its controls.
        ''' </summary>
        Private NotInheritable Class HelpKeyFilter
            Implements IMessageFilter

            Private Const WM_KEYDOWN As Integer = &H100
            Private ReadOnly _form As Form

            Public Sub New(ByVal form As Form)
                _form = form
            End Sub

            Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
                If m.Msg <> WM_KEYDOWN OrElse m.WParam.ToInt32() <> Keys.F1 Then Return False
                Dim target As Control = Control.FromChildHandle(m.HWnd)
                If target Is Nothing OrElse target.FindForm() IsNot _form Then Return False
                ShowHelp(_form)
                Return True
            End Function

        End Class

    End Class

End Namespace
