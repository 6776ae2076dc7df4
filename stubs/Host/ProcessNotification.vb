' Stand-in for the host's ProcessNotification class, which the plug-in calls by reflection:
' it prints the notification that the host would process.
Public Class ProcessNotification

    Public Shared Sub ProcessNotificationEngine(ByVal host As String, ByVal check As String, ByVal result As Integer, ByVal lastResult As Integer, ByVal lastTime As DateTime, ByVal details As String, ByVal flag As Boolean)
        Console.WriteLine("ProcessNotificationEngine " & host & " " & check & " " & result & " " & lastResult & " " & lastTime)
        Console.WriteLine(details)
    End Sub

End Class
