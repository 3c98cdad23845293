' Stand-in for the host program's help library (namespace Zalnevel). The host's help system is
' not here, so a form's help shows the form's help topic in a message.
Imports System.ComponentModel

Namespace Zalnevel

    Public NotInheritable Class FormHelper

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Makes the form's help button and F1 show the form's help.
        ''' </summary>
        Public Shared Sub SetupFormHelp(ByVal form As Form)
            AddHandler form.HelpButtonClicked, AddressOf HelpButtonClicked
            AddHandler form.HelpRequested, AddressOf HelpRequested
        End Sub

        Private Shared Sub HelpButtonClicked(ByVal sender As Object, ByVal e As CancelEventArgs)
            e.Cancel = True
            ShowHelp(DirectCast(sender, Form))
        End Sub

        Private Shared Sub HelpRequested(ByVal sender As Object, ByVal e As HelpEventArgs)
            e.Handled = True
            ShowHelp(DirectCast(sender, Form))
        End Sub

        ''' <summary>
        ''' The help topic of a form is named after the form.
        ''' </summary>
        Private Shared Sub ShowHelp(ByVal form As Form)
            MessageBox.Show(form, "Help topic: " & form.Name, form.Text & " Help", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Sub

    End Class

End Namespace
