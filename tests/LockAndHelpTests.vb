Imports System.Drawing
Imports System.Reflection
Imports LockScreenHelper
Imports Zalnevel

Public Class LockAndHelpTests

    ''' <summary>
    ''' The standard Win32 key-press message code, used here to send F1.
    ''' </summary>
    Friend Const WM_KEYDOWN As Integer = &H100

    Public Sub New()
        HostData.Reset()
    End Sub

    ''' <summary>
    ''' Posts a window message to a control, as the host or the keyboard does.
    ''' </summary>
    Friend Shared Sub Post(ByVal target As Control, ByVal message As Integer, Optional ByVal wParam As Integer = 0)
        ' XplatUI and Msg are non-public types of the Windows Forms assembly; reflection reaches
        ' their PostMessage so that the message is queued and arrives through the normal message
        ' loop.
        Dim windowsForms As Assembly = GetType(Control).Assembly
        Dim msg As Type = windowsForms.GetType("System.Windows.Forms.Msg")
        ' Msg is built from the raw integer, so any message code can be posted, including the
        ' loader's own messages.
        windowsForms.GetType("System.Windows.Forms.XplatUI").GetMethod("PostMessage", BindingFlags.Static Or BindingFlags.NonPublic, Nothing, {GetType(IntPtr), msg, GetType(IntPtr), GetType(IntPtr)}, Nothing) _
            .Invoke(Nothing, {target.Handle, [Enum].ToObject(msg, message), New IntPtr(wParam), IntPtr.Zero})
    End Sub

    <Fact>
    Public Sub RepositionShowsOneLockSplashAndUnlockedPutsTheFormBack()
        Dim run As New LoaderRun()
        ' The value -1 means no splash has been counted yet; the handler records the count only
        ' once.
        Dim splashes As Integer = -1
        Dim checks As Integer
        Dim lockedAt As Point
        Dim covered As Boolean
        run.Run(Sub(form)
                    Dim home As Point = form.Location
                    run.WhileWaiting = Sub()
                                           ' This runs on each LoaderRun timer tick, on the UI
                                           ' thread, while the messages are being pumped.
                                           Dim open As Integer = Application.OpenForms.OfType(Of LockSplash)().Count()
                                           If open = 0 OrElse splashes >= 0 Then Return
                                           checks += 1
                                           ' A few checks let the second message arrive first.
                                           If checks < 3 Then Return
                                           ' The count is taken only after the waiting ticks, so a
                                           ' second splash opened by the repeated message would be
                                           ' seen.
                                           splashes = open
                                           lockedAt = form.Location
                                           ' The splash must fully contain the form's bounds, so
                                           ' no part of the form shows while it is locked.
                                           covered = Application.OpenForms.OfType(Of LockSplash)().Single().Bounds.Contains(form.Bounds)
                                           ' Unlock is posted only after the locked state is
                                           ' captured, so the checks see the locked layout.
                                           Post(form, SharedModule.WIN32_MESSAGES.WM_UNLOCKED)
                                       End Sub
                    ' Two repositions in a row check that a repeated request does not stack
                    ' splashes.
                    Post(form, SharedModule.WIN32_MESSAGES.WM_REPOSITION)
                    Post(form, SharedModule.WIN32_MESSAGES.WM_REPOSITION)
                    ' Returns once the splash is closed.
                    Application.DoEvents()
                    Assert.Equal(1, splashes)
                    ' While locked, the form moves to the top-left corner of its screen's working
                    ' area.
                    Assert.Equal(Screen.FromControl(form).WorkingArea.Location, lockedAt)
                    Assert.True(covered, "The splash does not cover the form.")
                    ' Unlocking restores the location the form had before it was locked.
                    Assert.Equal(home, form.Location)
                    Assert.Empty(Application.OpenForms.OfType(Of LockSplash)())
                End Sub)
    End Sub

    <Fact>
    Public Sub UnlockedBeforeAnyRepositionLeavesTheFormRunning()
        Dim run As New LoaderRun()
        run.Run(Sub(form)
                    Dim home As Point = form.Location
                    ' An unlock with no lock in place must do nothing to the form.
                    Post(form, SharedModule.WIN32_MESSAGES.WM_UNLOCKED)
                    Application.DoEvents()
                    Assert.False(form.IsDisposed)
                    Assert.Equal(home, form.Location)
                End Sub)
        ' Only the close asks, for the two values that are not stored yet.
        Assert.Equal({"Save Changes: There are unsaved changes. Save Now?"}, run.Messages)
    End Sub

    <Fact>
    Public Sub F1ShowsTheFormsHelp()
        Dim run As New LoaderRun()
        run.Run(Sub(form)
                    ' F1 goes to the editing control when a cell is in edit mode and to the grid
                    ' otherwise, so the key reaches whichever control has focus.
                    Post(If(form.DGView.EditingControl, form.DGView), WM_KEYDOWN, Keys.F1)
                    Application.DoEvents()
                End Sub)
        ' Help is shown as a message box that names the form's help topic.
        Assert.Contains("Corporate Operations Data Help: Help topic: FrmDataLoader", run.Messages)
    End Sub

End Class
