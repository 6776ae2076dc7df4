' Stand-in for the host's Logging class, which the plug-in calls by reflection:
' Log2DB prints the row that the host would store, TextFileLogging the line it would write to its log file.
Public Class Logging

    Public Shared Sub Log2DB(ByVal host As String, ByVal check As String, ByVal result As Integer, ByVal details As String, ByVal fields As String(,))
        Dim line As String = "Log2DB " & host & " " & check & " " & result
        For i As Integer = 0 To fields.GetUpperBound(0)
            line &= " " & fields(i, 0) & "=" & fields(i, 2)
        Next
        Console.WriteLine(line)
    End Sub

    Public Shared Sub TextFileLogging(ByVal line As String)
        Console.Error.WriteLine(line)
    End Sub

End Class
