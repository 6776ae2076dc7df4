' Runs this assembly's tests in process, so that it stays the entry assembly in which the plug-in
' finds Logging and ProcessNotification. Prints each failure and "N passed, N failed".
Imports System.Reflection
Imports System.Threading
Imports Xunit.Runners

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Program

    Function Main() As Integer
        Dim passed As Integer = 0
        Dim failed As Integer = 0
        Dim finished As New ManualResetEvent(False)
        ' A fresh, empty registry and event log for this run.
        Dim store As String = IO.Path.Combine(IO.Path.GetTempPath(), "hmplugin-tests-" & Guid.NewGuid().ToString())
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", IO.Path.Combine(store, "registry"))
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & IO.Path.Combine(store, "eventlog"))
        Module1.CallerNamespace = GetType(Program).Namespace

        Using runner As AssemblyRunner = AssemblyRunner.WithoutAppDomain(Assembly.GetEntryAssembly().Location)
            runner.OnTestPassed = Sub(info) Interlocked.Increment(passed)
            runner.OnTestFailed = Sub(info)
                                      Interlocked.Increment(failed)
                                      Console.WriteLine("FAIL " & info.TestDisplayName & ": " & info.ExceptionMessage & vbNewLine & info.ExceptionStackTrace)
                                  End Sub
            runner.OnExecutionComplete = Sub(info) finished.Set()
            runner.Start(parallel:=False)
            finished.WaitOne()
        End Using
        Console.WriteLine(passed & " passed, " & failed & " failed")
        ' Exit at once: a monitoring thread suspended by TimerStop would keep the process alive.
        Environment.Exit(If(failed > 0, 1, 0))
        Return 0
    End Function

End Module
