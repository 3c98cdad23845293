Public Class ValueEntryTests

    Private Const WM_KEYUP As Integer = &H101

    Public Sub New()
        HostData.Reset()
    End Sub

    ''' <summary>
    ''' Presses and releases the key of each character on the cell's text box, as the keyboard does
    ''' once the cell has the focus; the message loop turns each key down into its character.
    ''' </summary>
    Private Shared Sub Type(ByVal editor As Control, ByVal text As String)
        For Each c As Char In text
            Dim key As Keys = If(c = "."c, Keys.OemPeriod, CType(AscW(Char.ToUpperInvariant(c)), Keys))
            LockAndHelpTests.Post(editor, LockAndHelpTests.WM_KEYDOWN, key)
            Application.DoEvents()
            LockAndHelpTests.Post(editor, WM_KEYUP, key)
            Application.DoEvents()
        Next
    End Sub

    <Fact>
    Public Sub TheValueCellTakesOnlyANumberWithTwoDecimals()
        Dim run As New LoaderRun()
        run.Run(Sub(form)
                    ' The first value cell is in edit once the form is shown.
                    Application.DoEvents()
                    Dim editor As Control = form.DGView.EditingControl
                    editor.Text = ""
                    Type(editor, "a1x2..3")
                    Assert.Equal("12.3", editor.Text)
                    Assert.Empty(run.Messages)
                    Type(editor, "45")
                    Assert.Equal({"Error: Value may only have two digits right of the decimal point"}, run.Messages)
                    Assert.Equal("12.34", editor.Text)
                End Sub)
    End Sub

End Class
