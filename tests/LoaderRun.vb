Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading

''' <summary>
''' Runs the loader as Program.Main does, on a UI thread of its own: the constructor, then
''' Application.Run unless the constructor aborted. The steps run on that thread once the form is
''' shown; then the form is closed. Message boxes are recorded and answered.
''' </summary>
Friend NotInheritable Class LoaderRun

    ''' <summary>Each message box as "caption: text".</summary>
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>The answer to a Yes/No/Cancel box.</summary>
    Public Answer As DialogResult = DialogResult.No
    Public Form As FrmDataLoader
    ''' <summary>Runs at each check for message boxes, on the UI thread.</summary>
    Public WhileWaiting As Action

    Public Sub Run(Optional ByVal steps As Action(Of FrmDataLoader) = Nothing)
        Dim failure As Exception = Nothing
        Dim ui As New Thread(
            Sub()
                Dim timer As New Windows.Forms.Timer With {.Interval = 100}
                AddHandler timer.Tick, Sub() AnswerMessageBoxes()
                timer.Start()
                Try
                    Form = New FrmDataLoader()
                    If Not Form.IsDisposed Then
                        AddHandler Form.Shown, Sub() If Form.IsHandleCreated Then Form.BeginInvoke(New MethodInvoker(
                            Sub()
                                Try
                                    If steps IsNot Nothing Then steps(Form)
                                Catch ex As Exception
                                    failure = ex
                                End Try
                                Form.Close()
                            End Sub))
                        Application.Run(Form)
                    End If
                Catch ex As Exception
                    failure = ex
                Finally
                    timer.Dispose()
                End Try
            End Sub)
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        If Not ui.Join(TimeSpan.FromSeconds(90)) Then Throw New TimeoutException("The loader did not close.")
        If failure IsNot Nothing Then ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    Private Sub AnswerMessageBoxes()
        If WhileWaiting IsNot Nothing Then WhileWaiting()
        For Each box As Form In Application.OpenForms.Cast(Of Form).ToList()
            If box.GetType().Name <> "MessageBoxForm" OrElse box.DialogResult <> DialogResult.None Then Continue For
            Dim text As Object = box.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(box)
            Messages.Add(box.Text & ": " & CStr(text))
            Dim buttons As Object = box.GetType().GetField("msgbox_buttons", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(box)
            box.DialogResult = If(CType(buttons, MessageBoxButtons) = MessageBoxButtons.YesNoCancel, Answer, DialogResult.OK)
        Next
    End Sub

End Class
