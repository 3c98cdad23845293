' Stand-in for the host program's lock-screen library (namespace LockScreenHelper): moves the
' application's open forms under the lock splash and puts them back.
Namespace LockScreenHelper

    Public Class FormIterate

        Private ReadOnly _formName As String
        Private ReadOnly _positions As New Dictionary(Of Form, Point)

        ''' <summary>
        ''' formName is the form that shows the splash; the forms go to its screen.
        ''' </summary>
        Public Sub New(ByVal formName As String)
            _formName = formName
        End Sub

        ''' <summary>
        ''' Records where each open form is, unless it is recorded already, moves it to the top left
        ''' of the screen and returns the size that covers them all.
        ''' </summary>
        Public Function RepositionOpenForms() As Size
            Dim owner As Form = Application.OpenForms(_formName)
            Dim origin As Point = If(owner Is Nothing, Screen.PrimaryScreen, Screen.FromControl(owner)).WorkingArea.Location
            Dim cover As New Size

            For Each form As Form In Application.OpenForms
                If TypeOf form Is LockSplash Then Continue For
                If Not _positions.ContainsKey(form) Then _positions.Add(form, form.Location)
                form.Location = origin
                cover = New Size(Math.Max(cover.Width, form.Width), Math.Max(cover.Height, form.Height))
            Next
            Return cover
        End Function

        ''' <summary>
        ''' Puts every recorded form back where it was.
        ''' </summary>
        Public Sub RestoreOpenFormPositions()
            For Each entry As KeyValuePair(Of Form, Point) In _positions
                If Not entry.Key.IsDisposed Then entry.Key.Location = entry.Value
            Next
            _positions.Clear()
        End Sub

    End Class

End Namespace
