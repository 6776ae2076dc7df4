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
