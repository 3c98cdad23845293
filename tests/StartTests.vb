Imports System.Diagnostics
Imports System.IO

Public Class StartTests

    Public Sub New()
        HostData.Reset()
    End Sub

    ''' <summary>
    ''' Runs xdotool, waiting at most 30 seconds, and gives what it printed.
    ''' </summary>
    Private Shared Function Xdotool(ByVal arguments As String) As String
        ' Running xdotool through the timeout command caps each call at 30 seconds, so a window
        ' that never appears cannot hang the test.
        Using tool As Process = Process.Start(New ProcessStartInfo("timeout", "30 xdotool " & arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            ' The output is read to the end before WaitForExit, so the tool cannot block on a full
            ' redirected pipe.
            Dim output As String = tool.StandardOutput.ReadToEnd()
            tool.WaitForExit()
            Return output.Trim()
        End Using
    End Function

    <Fact>
    Public Sub StartedWithTwoParametersItShowsStartupAbortedAndEnds()
        Dim loader As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CorporateOrganizerOperationValue.exe")
        ' The loader runs as a separate process under mono with two arguments, so its real startup
        ' and exit path are exercised.
        Using program As Process = Process.Start(New ProcessStartInfo("mono", """" & loader & """ one two") With {.UseShellExecute = False})
            Try
                ' --sync waits until a window with that title exists; an empty result means the
                ' time limit ran out first.
                Dim window As String = Xdotool("search --sync --name ""Startup Aborted""")
                Assert.NotEqual("", window)
                ' Only the first matching window id is used, and Return presses the message box's
                ' default button.
                Xdotool("key --window " & window.Split(ControlChars.Lf)(0) & " Return")
                Assert.True(program.WaitForExit(30000), "The loader did not end once the message was closed.")
            Finally
                ' The loader is killed if any step failed, so no stray process outlives the test.
                If Not program.HasExited Then program.Kill()
            End Try
        End Using
    End Sub

    <Theory>
    <InlineData("10.2.4413.0", True)>
    <InlineData("10.2.4414.0", False)>
    Public Sub OnlyAnOlderDatabaseAbortsTheStart(ByVal version As String, ByVal aborts As Boolean)
        ' The first Options row holds the database version that the loader checks at startup.
        HostData.Edit(Sub(data) data.Tables("Options").Rows(0)("DatabaseVersion") = version)
        Dim run As New LoaderRun()
        run.Run()
        ' The lower of the two builds aborts with a message naming the version found, and the next
        ' build starts normally.
        Assert.Equal(aborts, run.Messages.Any(Function(m) m.StartsWith("Startup Aborted: ") AndAlso m.Contains("database version is " & version & ".")))
    End Sub

End Class
