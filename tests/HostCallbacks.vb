' The test program's own versions of the host's call-back classes, which the plug-in finds by
' reflection in the entry assembly: they record each call for the tests to read.
Public Class Logging
    Public Shared ReadOnly Rows As New List(Of Object())
    Public Shared ReadOnly Lines As New List(Of String)

    Public Shared Sub Log2DB(ByVal host As String, ByVal check As String, ByVal result As Integer, ByVal details As String, ByVal fields As String(,))
        SyncLock Rows
            Rows.Add(New Object() {host, check, result, details, fields})
        End SyncLock
    End Sub

    Public Shared Sub TextFileLogging(ByVal line As String)
        SyncLock Lines
            Lines.Add(line)
        End SyncLock
    End Sub
End Class

Public Class ProcessNotification
    Public Shared ReadOnly Calls As New List(Of Object())

    Public Shared Sub ProcessNotificationEngine(ByVal host As String, ByVal check As String, ByVal result As Integer, ByVal lastResult As Integer, ByVal lastTime As DateTime, ByVal details As String, ByVal flag As Boolean)
        SyncLock Calls
            Calls.Add(New Object() {host, check, result, lastResult, lastTime, details, flag})
        End SyncLock
    End Sub
End Class

Module Settings
    ' Empties the check's key, so that the next ReadValues starts from an empty registry.
    Public Sub ClearRegistry()
        Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\HealthMonitor\Check\CheckEvent", False)
    End Sub

    ' The loaded filters as "KIND value", sorted.
    Public Function LoadedFilters() As String()
        Dim filters As New List(Of String)
        For i As Integer = 0 To Module1.EventFiltersNumber - 1
            filters.Add(Module1.EventFilters(1, i) & " " & Module1.EventFilters(0, i))
        Next
        filters.Sort()
        Return filters.ToArray()
    End Function

    Public Sub SetFilters(ByVal ParamArray kindsAndValues() As String)
        Module1.EventFiltersNumber = kindsAndValues.Length \ 2
        ReDim Module1.EventFilters(1, Module1.EventFiltersNumber - 1)
        For i As Integer = 0 To Module1.EventFiltersNumber - 1
            Module1.EventFilters(1, i) = kindsAndValues(2 * i)
            Module1.EventFilters(0, i) = kindsAndValues(2 * i + 1)
        Next
    End Sub
End Module
