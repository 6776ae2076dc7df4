Imports System.Threading

Public Class MonitoringTests

    Private Shared Function Notifications() As Object()()
        SyncLock ProcessNotification.Calls
            Return ProcessNotification.Calls.ToArray()
        End SyncLock
    End Function

    ' Waits until no notification has come for a while, so that the monitoring thread has stored
    ' what it handled and is waiting for the next entry, or has ended, when TimerStop suspends it.
    Private Shared Sub WaitUntilQuiet()
        Dim count As Integer
        Do
            count = Notifications().Length
            Thread.Sleep(1500)
        Loop Until Notifications().Length = count
    End Sub

    ' Module1 holds one monitoring thread for the process, so its cases run in order in one test.
    <Fact>
    Public Sub ANewEntryReachesTheHostAndItsStatusIsStoredUntilTimerStop()
        ClearRegistry()
        ProcessNotification.Calls.Clear()
        Module1.ReadValues()
        Module1.Hostname = "unreachable-host"
        Module1.WriteValues()

        ' A machine WMI cannot reach ends the monitoring thread with an error that is sent and stored.
        Module1.TimerStart()
        Dim deadline As DateTime = Now.AddSeconds(10)
        Do Until Notifications().Length > 0 OrElse Now > deadline
            Thread.Sleep(200)
        Loop
        WaitUntilQuiet()
        Module1.TimerStop()
        Assert.Equal(1, Notifications().Length)
        Assert.Equal(2, Notifications()(0)(2))
        Assert.Equal("Error performing check", Notifications()(0)(5))
        Assert.Equal(2, Module1.GetLastStatus())

        ProcessNotification.Calls.Clear()
        Module1.ReadValues()
        Module1.Hostname = Environment.MachineName
        Module1.LoggingEnabled = True
        Module1.WriteValues()
        Logging.Rows.Clear()
        Dim started As DateTime = Now.AddSeconds(-1)

        Module1.TimerStart()
        ' The subscription begins on the monitoring thread: write until an entry is seen.
        deadline = Now.AddSeconds(20)
        Do Until Notifications().Length > 0 OrElse Now > deadline
            EventLog.WriteEntry("Disk", "Disk full", EventLogEntryType.Error, 7)
            Thread.Sleep(1000)
        Loop
        WaitUntilQuiet()
        Module1.TimerStop()

        Dim calls As Object()() = Notifications()
        Assert.NotEmpty(calls)
        Assert.Equal(2, calls(0)(2))
        Assert.Contains("Message:         Disk full", CStr(calls(0)(5)))
        Assert.Equal({2, 3}, Logging.Rows.Take(2).Select(Function(row) CInt(row(2))))
        Assert.Equal(3, Module1.GetLastStatus())
        Assert.Contains("Event:           7", Module1.GetLastStatusDetails())
        Assert.InRange(Module1.GetLastCheckTime(), started, Now)

        EventLog.WriteEntry("Disk", "Disk full", EventLogEntryType.Error, 7)
        Thread.Sleep(1500)
        Assert.Equal(calls.Length, Notifications().Length)

        ' TimerStart after TimerStop resumes monitoring, from the entry written while it was stopped.
        Module1.TimerStart()
        deadline = Now.AddSeconds(10)
        Do Until Notifications().Length > calls.Length OrElse Now > deadline
            Thread.Sleep(200)
        Loop
        WaitUntilQuiet()
        Module1.TimerStop()
        Assert.True(Notifications().Length > calls.Length)
    End Sub

End Class
