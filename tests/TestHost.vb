Imports System.Threading
Imports Xunit.Runners

''' <summary>
''' Runs this assembly's tests in this process. FrmDataLoader reads its three parameters from the
''' command line, so the tests are started with them, as the host starts the loader.
''' </summary>
Module TestHost

    Public Function Main() As Integer
        Dim passed, failed As Integer
        Dim finished As New ManualResetEvent(False)
        ' Not disposed: its worker thread still waits on its events after the run completes.
        Dim runner As AssemblyRunner = AssemblyRunner.WithoutAppDomain(GetType(TestHost).Assembly.Location)
        runner.OnTestPassed = Sub(info)
                                  passed += 1
                                  Console.WriteLine("PASS " & info.TestDisplayName)
                              End Sub
        runner.OnTestFailed = Sub(info)
                                  failed += 1
                                  Console.WriteLine("FAIL " & info.TestDisplayName & ": " & info.ExceptionMessage & Environment.NewLine & info.ExceptionStackTrace)
                              End Sub
        runner.OnExecutionComplete = Sub(info) finished.Set()
        runner.Start(New AssemblyRunnerStartOptions With {.Parallel = False})
        finished.WaitOne()
        Console.WriteLine("{0} passed, {1} failed", passed, failed)
        Return If(failed = 0 AndAlso passed > 0, 0, 1)
    End Function

End Module
