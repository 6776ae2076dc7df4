' Stand-in for WMI (the "winmgmts" moniker), which this machine lacks. It holds only the two
' queries the plug-in makes: Win32_ComputerSystem gives this machine's name, and the creation
' events of Win32_NTLogEvent come from Mono's own event log (MONO_EVENTLOG_TYPE=local:FOLDER),
' so that any process can write the entries it delivers.
Imports System.Runtime.InteropServices
Imports System.Threading

<ProgId("winmgmts")>
Public Class Winmgmts

    ' GetObject binds "winmgmts:{...}!\\MACHINE\root\cimv2". Only this machine is reachable here,
    ' so another machine fails as WMI fails for a machine it cannot reach.
    Public Sub Bind(ByVal moniker As String)
        Dim machine As String = moniker.Split({"!\\"}, StringSplitOptions.None)(1).Split("\"c)(0)
        If machine <> "." AndAlso String.Compare(machine, Environment.MachineName, True) <> 0 Then
            Throw New COMException("The RPC server is unavailable.", &H800706BA)
        End If
    End Sub

    ' Only "Select * from Win32_ComputerSystem" is asked: one item, this machine.
    Public Function ExecQuery(ByVal query As String) As Object
        Return New Object() {New Win32_ComputerSystem()}
    End Function

    ' Only the creation events of Win32_NTLogEvent are asked.
    Public Function ExecNotificationQuery(ByVal query As String) As Object
        Return New LogEventSubscription()
    End Function

End Class

Public Class Win32_ComputerSystem
    Public Name As String = Environment.MachineName
End Class

Public Class LogEventSubscription
    ' Entries already in each log when the subscription began, or already delivered.
    Private ReadOnly Seen As New Dictionary(Of String, Integer)

    Public Sub New()
        For Each log As EventLog In EventLog.GetEventLogs()
            Seen(log.Log) = log.Entries.Count
        Next
    End Sub

    ' Blocks until a new entry is written to any log, and returns its creation event.
    Public Function NextEvent() As Object
        Do
            For Each log As EventLog In EventLog.GetEventLogs()
                Dim count As Integer = 0
                Seen.TryGetValue(log.Log, count)
                If log.Entries.Count > count Then
                    Seen(log.Log) = count + 1
                    Return New InstanceCreationEvent With {.TargetInstance = New Win32_NTLogEvent(log.Log, log.Entries(count))}
                End If
            Next
            Thread.Sleep(200)
        Loop
    End Function
End Class

Public Class InstanceCreationEvent
    Public TargetInstance As Win32_NTLogEvent
End Class

' An event-log entry as WMI gives it; a property the entry lacks is DBNull.
Public Class Win32_NTLogEvent
    Public LogFile, Type, TimeGenerated, SourceName, ComputerName As String
    Public RecordNumber, EventCode As Long
    Public CategoryString, User, Message As Object

    Public Sub New(ByVal logName As String, ByVal entry As EventLogEntry)
        LogFile = logName
        RecordNumber = entry.Index
        Type = entry.EntryType.ToString()
        TimeGenerated = entry.TimeGenerated.ToUniversalTime().ToString("yyyyMMddHHmmss.ffffff") & "-000"
        SourceName = entry.Source
        CategoryString = If(entry.CategoryNumber = 0, DBNull.Value, entry.Category)
        EventCode = entry.InstanceId
        User = If(String.IsNullOrEmpty(entry.UserName), DBNull.Value, entry.UserName)
        ComputerName = entry.MachineName
        Message = If(String.IsNullOrEmpty(entry.Message), DBNull.Value, entry.Message)
    End Sub
End Class
