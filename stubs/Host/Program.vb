' Stand-in for the host program that loads the plug-in. It does the host's part and no more:
' it loads HMPlugin.dll from its own folder, sets CallerNamespace to its own root namespace,
' holds Logging and ProcessNotification for the plug-in's call-backs, and calls Module1 by
' reflection, as the plug-in calls its host. Usage: Host.exe COMMAND (see README.md).
Imports System.Reflection
Imports System.Xml

Module Program

    Private Plugin As Assembly
    Private Module1 As Type

    Private Function CallPlugin(ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return Module1.InvokeMember(name, BindingFlags.InvokeMethod Or BindingFlags.Public Or BindingFlags.Static, Nothing, Nothing, args)
    End Function

    Function Main(ByVal args() As String) As Integer
        Plugin = Assembly.LoadFrom(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "HMPlugin.dll"))
        Module1 = Plugin.GetType("HM_Plugin.Module1")
        Module1.GetField("CallerNamespace", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, GetType(Program).Namespace)

        Select Case If(args.Length > 0, args(0), "")
            Case "configure"
                Application.Run(CType(Activator.CreateInstance(Plugin.GetType("HM_Plugin.FrmConfigure")), Form))
            Case "start"
                CallPlugin("TimerStart")
                Console.ReadLine()
                CallPlugin("TimerStop")
                ' The monitoring thread is suspended, not ended: leave without waiting for it.
                Environment.Exit(0)
            Case "event"
                EventLog.WriteEntry(args(2), args(4), [Enum].Parse(GetType(EventLogEntryType), args(1)), CInt(args(3)))
            Case "status"
                Console.WriteLine(CallPlugin("GetLastStatus"))
                Console.WriteLine(CallPlugin("GetLastStatusDetails"))
                Console.WriteLine(CallPlugin("GetLastCheckTime"))
            Case "export"
                CallPlugin("ReadValues")
                Using writer As XmlWriter = XmlWriter.Create(Console.Out, New XmlWriterSettings With {.Indent = True, .OmitXmlDeclaration = True})
                    CType(CallPlugin("Export"), XmlElement).WriteTo(writer)
                End Using
                Console.WriteLine()
            Case "import"
                CallPlugin("ReadValues")
                Dim valid As Boolean = CallPlugin("Import", args(1), True)
                If valid Then
                    CallPlugin("Import", args(1), False)
                    CallPlugin("WriteValues")
                End If
                Console.WriteLine(valid)
            Case "fields"
                Dim fields As String(,) = CallPlugin("GetFieldsList")
                For i As Integer = 0 To fields.GetUpperBound(0)
                    Console.WriteLine(fields(i, 0) & " " & fields(i, 1))
                Next
            Case "icon"
                Dim icon As Image = CallPlugin("CheckIcon")
                Console.WriteLine(If(icon Is Nothing, "CheckIcon returned Nothing", icon.Width & "x" & icon.Height))
            Case Else
                Console.Error.WriteLine("Usage: Host.exe configure|start|event TYPE SOURCE ID MESSAGE|status|export|import FILE|fields|icon")
                Return 2
        End Select
        Return 0
    End Function

End Module
