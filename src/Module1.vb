' Watches the Windows event logs of one machine through a WMI event subscription and reports each
' new entry that passes a configurable filter. Settings live under
' SOFTWARE\HealthMonitor\Check\<name> in HKLM: ReadValues loads them, filling and saving defaults
' where values are missing, WriteValues stores them, and Import and Export carry them through XML.
' TimerStart loads the settings and runs RunCheck on a background thread. For each event that
' FilterEvents accepts, RunCheck calls Notify and Log2DB and stores the latest status for
' GetLastStatus, GetLastStatusDetails and GetLastCheckTime. Notify, Log and Log2DB reach the host
' program by reflection on the entry assembly, so CallerNamespace must be set before any of them
' runs.
Imports Microsoft.Win32
Imports System.Threading
Imports System.Xml
Imports System.Reflection
Imports System.Drawing
Imports System.Globalization

Module Module1

    #Region "Variables"

        #Region "Public"

        ''' <summary>
        ''' Name of this check: it forms the registry path SOFTWARE\HealthMonitor\Check\&lt;name&gt;
        ''' and the root element name in Import and Export. It also prefixes every Log line and is
        ''' the check name passed to Notify and Log2DB.
        ''' </summary>
        Public _Name = "CheckEvent"

        'Variables used for configuring the CheckEvent engine
        Public EventFiltersNumber As Integer = -1
        ''' <summary>
        ''' Row 1 holds a two-letter kind (ID, SO, CA, TY or ME) and row 0 holds the value to match.
        ''' Column i is filter i, so the array is sized (1, EventFiltersNumber - 1).
        ''' EventFiltersNumber stays -1 until ReadValues, Import or SetDefaultFilters sets it.
        ''' FilterEvents, WriteValues and Export each loop EventFiltersNumber times.
        ''' </summary>
        Public EventFilters(,) As String
        ''' <summary>
        ''' Exactly "Exclusion" makes FilterEvents report events that match no filter; any other
        ''' text reports only events that match at least one.
        ''' </summary>
        Public EventFilterLogic As String = "Exclusion"
        ''' <summary>
        ''' When False and logging is on, RunCheck logs a status of 3 right after each reported
        ''' event.
        ''' </summary>
        Public ManualRecovery As Boolean = False

        #End Region

        #Region "Internal"

        ''' <summary>
        ''' Format used both to write GetLastCheckTime in RunCheck and to parse it back in
        ''' GetLastCheckTime, so the two stay in step.
        ''' </summary>
        Friend myDTFI As DateTimeFormatInfo

        ''' <summary>
        ''' Namespace in the entry assembly that holds the host's ProcessNotification and Logging
        ''' types; Log, Log2DB and Notify build type names from it.
        ''' </summary>
        Friend CallerNamespace As String
        ''' <summary>
        ''' Status and time of the previous reported event or error. They are passed to Notify and
        ''' tested by Log2DB, and RunCheck updates them only after both calls.
        ''' </summary>
        Friend LastTime As DateTime
        Friend LastResult As Integer
        Friend Hostname As String
        Friend _VerboseLogging As Boolean
        ''' <summary>
        ''' Set True once ReadValues finishes without an exception.
        ''' </summary>
        Friend LoadedParameters As Boolean
        Friend CheckEnabled As Boolean
        Friend LoggingEnabled As Boolean

        #End Region

        #Region "Private"

        ''' <summary>
        ''' Details of the last event that passed FilterEvents, which Log2DB reads as its field
        ''' values. Category, User and Message are set for every incoming event before filtering;
        ''' the others are set only for reported events.
        ''' </summary>
        Private LogFile As String
        Private LogType As String
        Private TimeGenerated As String
        Private Source As String
        Private Category As String
        Private EventId As String
        Private User As String
        Private Computer As String
        Private Message As String

        ''' <summary>
        ''' Runs RunCheck, which blocks waiting on WMI events for as long as the thread lives.
        ''' </summary>
        Private CheckEventThread As New Thread(AddressOf RunCheck)
        ''' <summary>
        ''' Manifest resource name looked up by CheckIcon; it must match the embedded resource name
        ''' exactly.
        ''' </summary>
        Private IconName As String = "HM_Plugin.EventViewer.ico"

        #End Region

    #End Region

    #Region "Get"

    ''' <summary>
    ''' On any failure the error is logged and the function returns Nothing.
    ''' </summary>
    Public Function CheckIcon() As Image
        Try
            Dim Icone As Bitmap
            Dim IconStream As IO.Stream
            ' The resource is embedded in the plug-in's own assembly under IconName.
            IconStream = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(IconName)
            Icone = New Bitmap(IconStream)
            Return Icone
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Reads the status RunCheck last stored (a number from 0 to 3) and converts the string to
    ''' Integer. A missing value gives 0, and a value that won't convert is logged and also gives 0.
    ''' </summary>
    Public Function GetLastStatus() As Integer
        Try
            Dim Result As String
            If ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\GetLastStatus", Result) = False Then
                Return 0
            Else
                Return Result
            End If
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Returns the detail text RunCheck stored, or a fixed notice when the value can't be read.
    ''' </summary>
    Public Function GetLastStatusDetails() As String
        Try
            Dim Message As String
            If ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\GetLastStatusDetails", Message) = False Then
                Return "The result details is null, maybe the check has never been started..."
            Else
                Return Message
            End If
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Parses the time RunCheck wrote with myDTFI. When nothing is stored it returns the current
    ''' time; a parse failure is logged and gives DateTime's default value.
    ''' </summary>
    Public Function GetLastCheckTime() As DateTime
        Try
            Dim Time As String
            If ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\GetLastCheckTime", Time) = False Then
                Return Now
            Else
                Return DateTime.Parse(Time, myDTFI)
            End If
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Asks WMI on the local machine (".") for its Win32_ComputerSystem entry and keeps the name of
    ''' the last item returned. Any failure falls back to "Localhost". ReadValues calls this only
    ''' when no Hostname is stored, and RunCheck then subscribes to that machine.
    ''' </summary>
    Public Sub GetHostname()
        Dim objWMIService As Object
        Dim objItems As Object
        Dim objItem As Object
        Dim strComputer As String
        Try
            strComputer = "."
            objWMIService = GetObject("winmgmts:{impersonationLevel=impersonate}!\\" & strComputer & "\root\cimv2")
            objItems = objWMIService.ExecQuery("Select * from Win32_ComputerSystem")
            For Each objItem In objItems
                Hostname = objItem.name
            Next
        Catch ex As Exception
            Hostname = "Localhost"
            Log(ex.ToString)
        End Try
    End Sub

    #End Region

    #Region "Notify"

    ''' <summary>
    ''' Calls the host's static ProcessNotificationEngine by reflection with seven arguments in a
    ''' fixed order: host, check name, new result, previous result, previous time, details and True.
    ''' RunCheck calls it before updating LastResult and LastTime, so arguments 3 and 4 carry the
    ''' previous event's state. Any failure, including a missing type or method, is only logged.
    ''' </summary>
    Public Function Notify(ByVal Result As Integer, ByVal MessageString As String)
        Try
            Dim BindingFl As System.Reflection.BindingFlags = BindingFlags.InvokeMethod Or _
                BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Static
            Dim tControle As System.Type = System.Reflection.Assembly.GetEntryAssembly.GetType(CallerNamespace & ".ProcessNotification")
            Dim met As System.Reflection.MethodInfo = tControle.GetMethod("ProcessNotificationEngine", BindingFl)

            ' Seven slots (0 to 6); their count and order must match the target method's
            ' parameters, or Invoke throws.
            Dim dc(6) As Object

            dc(0) = Hostname
            dc(1) = _Name
            dc(2) = Result
            dc(3) = LastResult
            dc(4) = LastTime
            dc(5) = MessageString
            dc(6) = True

            met.Invoke(Nothing, dc)
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Function

    #End Region

    #Region "Logging"

    ''' <summary>
    ''' Drops a result of 0 when the previous result was 0 or 3, and turns a 0 that follows 1 or 2
    ''' into 3. Example: after LastResult 2, an information event (0) is logged as 3; after
    ''' LastResult 3, another 0 logs nothing. Results 1, 2 and 3 always pass. Result is passed
    ''' ByVal, so this change stays local.
    ''' </summary>
    Public Function Log2DB(ByVal Result As Integer, ByVal MessageString As String)

        If ((Result = 0) And ((LastResult = 0) Or (LastResult = 3))) Then
            Exit Function
        ElseIf ((Result = 0) And ((LastResult = 1) Or (LastResult = 2))) Then
            Result = 3
        End If

        Try
            Dim BindingFl As System.Reflection.BindingFlags = BindingFlags.InvokeMethod Or _
                BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Static
            ' Looks up the host's static Logging.Log2DB and passes it the host, check name,
            ' result, details and the field table.
            Dim tControle As System.Type = System.Reflection.Assembly.GetEntryAssembly.GetType(CallerNamespace & ".Logging")
            Dim met As System.Reflection.MethodInfo = tControle.GetMethod("Log2DB", BindingFl)

            ' Nine rows of name, type tag and value, filled from the event fields RunCheck saved
            ' before calling this.
            Dim Fields(8, 2) As String

            Fields(0, 0) = "LogFile"
            Fields(0, 1) = "String255"
            Fields(0, 2) = LogFile
            Fields(1, 0) = "LogType"
            Fields(1, 1) = "String255"
            Fields(1, 2) = LogType
            Fields(2, 0) = "TimeGenerated"
            Fields(2, 1) = "String255"
            Fields(2, 2) = TimeGenerated
            Fields(3, 0) = "Source"
            Fields(3, 1) = "String255"
            Fields(3, 2) = Source
            Fields(4, 0) = "category"
            Fields(4, 1) = "String255"
            Fields(4, 2) = Category
            Fields(5, 0) = "EventId"
            Fields(5, 1) = "String255"
            Fields(5, 2) = EventId
            Fields(6, 0) = "Username"
            Fields(6, 1) = "String255"
            Fields(6, 2) = User
            Fields(7, 0) = "Computer"
            Fields(7, 1) = "String255"
            Fields(7, 2) = Computer
            Fields(8, 0) = "Message"
            Fields(8, 1) = "String255"
            Fields(8, 2) = Message

            Dim dc(4) As Object

            dc(0) = Hostname
            dc(1) = _Name
            dc(2) = Result
            dc(3) = MessageString
            dc(4) = Fields

            met.Invoke(Nothing, dc)
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Sends one line to the host's TextFileLogging, prefixed with the check name in brackets. It
    ''' has no handler of its own, so a wrong CallerNamespace or a missing host type throws to the
    ''' caller, including callers that call Log from a Catch block.
    ''' </summary>
    Public Function Log(ByVal messagestring As String)
        Dim BindingFl As System.Reflection.BindingFlags = BindingFlags.InvokeMethod Or _
            BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Static
        Dim tControle As System.Type = System.Reflection.Assembly.GetEntryAssembly.GetType(CallerNamespace & ".Logging")
        Dim met As System.Reflection.MethodInfo = tControle.GetMethod("TextFileLogging", BindingFl)

        Dim dc(0) As Object

        dc(0) = "[" & _Name & "] " & messagestring
        met.Invoke(Nothing, dc)
    End Function

    #End Region

    #Region "Timer"

    ''' <summary>
    ''' Settings are reloaded from the registry on every start, so values changed there take effect
    ''' at the next TimerStart. With CheckEnabled False, nothing is started or resumed.
    ''' </summary>
    Public Sub TimerStart()
        Try
            ReadValues()
            If CheckEnabled = True Then
                ' A Thread can be started only once: one that TimerStop suspended is resumed, and
                ' one that ended on an error is replaced. A TimerStart while monitoring runs
                ' throws, and the exception is logged here.
                If (CheckEventThread.ThreadState And (ThreadState.Suspended Or ThreadState.SuspendRequested)) <> 0 Then
                    CheckEventThread.Resume()
                Else
                    If (CheckEventThread.ThreadState And ThreadState.Stopped) <> 0 Then CheckEventThread = New Thread(AddressOf RunCheck)
                    CheckEventThread.Start()
                End If
            End If
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub
    Public Sub TimerStop()
        ' Suspend leaves the thread and its WMI subscription in place, paused. A thread that never
        ' started, or that ended, has nothing to pause.
        If CheckEventThread.IsAlive Then CheckEventThread.Suspend()
    End Sub

    #End Region

    #Region "Registry"

    ''' <summary>
    ''' Reads through the WScript.Shell object, which needs a full path that begins with "HKLM\".
    ''' Any failure, including a missing value, is logged and returns False. Callers pass Boolean
    ''' variables to the ByRef String parameter, and VB converts the text back when the call
    ''' returns, so a stored "True" arrives as True.
    ''' </summary>
    Public Function ReadValue(ByVal KeyName As String, ByRef KeyValue As String) As Boolean
        ReadValue = False
        Try
            Dim WS As Object = CreateObject("Wscript.Shell")
            KeyValue = WS.RegRead(KeyName)
            ReadValue = True
        Catch ex As Exception
            Log("Failed to Read registry value: " & KeyName)
        End Try
    End Function
    ''' <summary>
    ''' Writes a REG_SZ value through WScript.Shell. Boolean and Integer arguments arrive already
    ''' converted to text, such as "True" or "15". On failure it logs and returns False, a result
    ''' the callers in this module ignore.
    ''' </summary>
    Public Function WriteStringValue(ByVal KeyName As String, ByVal KeyValue As String) As Boolean
        WriteStringValue = True
        Try

            Dim WS As Object = CreateObject("Wscript.Shell")
            WS.RegWrite(KeyName, KeyValue, "REG_SZ")
        Catch ex As Exception
            WriteStringValue = False
            Log("Failed to Write registry value: " & KeyName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the number of values under the key, not the number of subkeys. The path is relative
    ''' to HKEY_LOCAL_MACHINE, without "HKLM\". For a missing key OpenSubKey returns Nothing, the
    ''' call on it throws, and the result is 0.
    ''' </summary>
    Public Function CountSubKey(ByVal KeyName As String) As Integer
        Dim myKey As RegistryKey
        CountSubKey = 0
        Try
            myKey = Registry.LocalMachine.OpenSubKey(KeyName, False)
            CountSubKey = myKey.ValueCount
            myKey.Close()
        Catch ex As Exception
            CountSubKey = 0
        End Try
    End Function
    ''' <summary>
    ''' Takes a path relative to HKEY_LOCAL_MACHINE and lists its value names through the .NET
    ''' registry API. It then deletes each one through WScript.Shell, which needs "HKLM\" added
    ''' back. Deletion runs from the last name to the first; a failure at any point stops the rest
    ''' and returns False.
    ''' </summary>
    Public Function deleteValues(ByVal KeyName As String) As Boolean
        deleteValues = True
        Try
            Dim WS As Object
            Dim myKey As RegistryKey
            Dim myvalues As String()
            myKey = Registry.LocalMachine.OpenSubKey(KeyName, False)
            myvalues = myKey.GetValueNames
            Dim i As Integer = myKey.ValueCount
            myKey.Close()
            WS = CreateObject("Wscript.Shell")
            While i > 0
                i = i - 1
                WS.RegDelete("HKLM\" & KeyName & "\" & myvalues(i))
            End While
        Catch ex As Exception
            deleteValues = False
            Log("Failed to Delete registry values: " & KeyName)
        End Try
    End Function

    ''' <summary>
    ''' OpenSubKey returns Nothing for a missing key, which gives False; any exception also gives
    ''' False.
    ''' </summary>
    Public Function ExistKey(ByVal KeyName As String) As Boolean
        ExistKey = True
        Try
            Dim key As RegistryKey
            key = Registry.LocalMachine.OpenSubKey(KeyName, False)
            If key Is Nothing Then
                ExistKey = False
            Else
                key.Close()
            End If
        Catch ex As Exception
            ExistKey = False
        End Try
    End Function

    #End Region

    #Region "Import Export Miscellaneous"

    ''' <summary>
    ''' Finds the first element named ParameterName under any element named after _Name, using the
    ''' XPath "//CheckEvent/ParameterName". A missing node makes InnerText throw, and the function
    ''' returns the marker "**Error**", which Import tests for. A real value equal to that text
    ''' would therefore look missing too.
    ''' </summary>
    Private Function SearchParameter(ByVal Doc As System.Xml.XmlDocument, ByVal ParameterName As String) As String
        Try
            Dim ReturnNode As XmlNode
            ReturnNode = Doc.SelectSingleNode("//" & _Name & "/" & ParameterName)
            Return ReturnNode.InnerText
        Catch ex As Exception
            If _VerboseLogging = True Then
                Log("Error importing parameter:" & ParameterName)
            End If
            Return "**Error**"
        End Try
    End Function
    ''' <summary>
    ''' Joins the text of every matching node with ";" and splits it again, so a node whose text
    ''' holds ";" yields more than one entry: nodes "a" and "b;c" give three items. No match gives
    ''' an empty array.
    ''' </summary>
    Private Function SearchParameterArray(ByVal Doc As System.Xml.XmlDocument, ByVal ParameterName As String) As String()
        Try
            Dim ReturnNode As XmlNode
            Dim ReturnNodes As XmlNodeList
            Dim ReturnValue As String = ""
            ReturnNodes = Doc.SelectNodes("//" & _Name & "/" & ParameterName)
            For Each ReturnNode In ReturnNodes
                ReturnValue = ReturnValue & ReturnNode.InnerText & ";"
            Next
            If Not ReturnValue = "" Then
                ' Removes the trailing separator so that Split makes no empty last item.
                ReturnValue = ReturnValue.Remove(ReturnValue.Length - 1, 1)
                Return ReturnValue.Split(";")
            Else
                Return Array.CreateInstance(GetType(String), 0)
            End If
        Catch ex As Exception
            If _VerboseLogging = True Then
                Log("Error importing parameter:" & ParameterName)
            End If
        End Try
    End Function
    ''' <summary>
    ''' Creates the element in the parent's own document and appends it to the parent; with
    ''' innerText Nothing the element stays empty.
    ''' </summary>
    Public Function CreateAppendElement(ByVal parentNode As Xml.XmlNode, ByVal name As String, Optional ByVal innerText As String = Nothing) As Xml.XmlElement
        Dim xmlElem As Xml.XmlElement
        xmlElem = parentNode.OwnerDocument.CreateElement(name)
        If innerText IsNot Nothing Then
            xmlElem.InnerText = innerText
        End If
        parentNode.AppendChild(xmlElem)
        Return xmlElem
    End Function

    ''' <summary>
    ''' Replaces the filters with a built-in set of 15: one type filter, nine event IDs and five
    ''' sources. ReadValues uses it when the registry holds no filter values, and Import uses it
    ''' when the file's count is -1.
    ''' </summary>
    Private Sub SetDefaultFilters()
        Log("Default")
        EventFiltersNumber = 15
        ' The array is sized from the count set just above, which keeps the count and the array in
        ' step.
        ReDim EventFilters(1, EventFiltersNumber - 1)
        EventFilters(1, 0) = "TY"
        EventFilters(0, 0) = "Information"
        EventFilters(1, 1) = "ID"
        EventFilters(0, 1) = "100"
        EventFilters(1, 2) = "ID"
        EventFilters(0, 2) = "36"
        EventFilters(1, 3) = "ID"
        EventFilters(0, 3) = "312"
        EventFilters(1, 4) = "ID"
        EventFilters(0, 4) = "318"
        EventFilters(1, 5) = "ID"
        EventFilters(0, 5) = "537"
        EventFilters(1, 6) = "ID"
        EventFilters(0, 6) = "680"
        EventFilters(1, 7) = "ID"
        EventFilters(0, 7) = "8021"
        EventFilters(1, 8) = "ID"
        EventFilters(0, 8) = "10006"
        EventFilters(1, 9) = "ID"
        EventFilters(0, 9) = "36871"
        EventFilters(1, 10) = "SO"
        EventFilters(0, 10) = "Perflib"
        EventFilters(1, 11) = "SO"
        EventFilters(0, 11) = "MRxSmb"
        EventFilters(1, 12) = "SO"
        EventFilters(0, 12) = "Security"
        EventFilters(1, 13) = "SO"
        EventFilters(0, 13) = "Print"
        EventFilters(1, 14) = "SO"
        EventFilters(0, 14) = "HealthMonitor"
    End Sub

    ''' <summary>
    ''' Loads every setting from the registry. Each missing value gets a default: CheckEnabled True,
    ''' LoggingEnabled and ManualRecovery False, Hostname from GetHostname, EventFilterLogic
    ''' "Exclusion". Any missing value also marks the read as incomplete, which makes WriteValues
    ''' save everything back at the end.
    ''' </summary>
    Public Sub ReadValues()
        Dim ReadValueNoProblem As Boolean = True
        Try
            If _VerboseLogging = True Then
                Log("Reading Values")
            End If

            If Not ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\CheckEnabled", CheckEnabled) Then
                CheckEnabled = True
                ReadValueNoProblem = False
            End If
            If Not ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\LoggingEnabled", LoggingEnabled) Then
                LoggingEnabled = False
                ReadValueNoProblem = False
            End If

            If Not ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\ManualRecovery", ManualRecovery) Then
                ManualRecovery = False
                ReadValueNoProblem = False
            End If

            If Not ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\Hostname", Hostname) Then
                GetHostname()
                ReadValueNoProblem = False
            End If
            If Not ReadValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\EventFilterLogic", EventFilterLogic) Then
                EventFilterLogic = "Exclusion"
                ReadValueNoProblem = False
            End If
            ' Counts the values under Filters itself. The EventFiltersNumber value that
            ' WriteValues stores sits one level up, so it isn't counted. A missing Filters key
            ' counts as 0 and brings in the default filters.
            EventFiltersNumber = CountSubKey("SOFTWARE\HealthMonitor\Check\" & _Name & "\Filters")
            Dim i As Integer = 0
            If EventFiltersNumber > 0 Then
                Dim key As RegistryKey
                key = Registry.LocalMachine.OpenSubKey("SOFTWARE\HealthMonitor\Check\" & _Name & "\Filters", False)
                Dim key_values As String() = key.GetValueNames
                ReDim EventFilters(1, EventFiltersNumber - 1)
                For Each Value As String In key_values
                    ' The first two letters of the value name give the kind, so "ID_4" gives "ID".
                    ' Filters take the index order of GetValueNames, not the number in the name.
                    EventFilters(1, i) = Strings.Left(Value, 2)
                    EventFilters(0, i) = key.GetValue(Value)
                    i = i + 1
                Next
                key.Close()
            ElseIf EventFiltersNumber = 0 Then
                SetDefaultFilters()
                ReadValueNoProblem = False
            End If

            If Not ReadValueNoProblem Then
                If _VerboseLogging = True Then
                    Log("Some parameters weren't readed correctly, I set it to the default values and saved")
                End If
                ' Saves the whole state, defaults included, so the next ReadValues finds a
                ' complete set.
                WriteValues()
            End If
            LoadedParameters = True
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the settings back under the check's key. Old filter values are deleted first, and
    ''' each filter is then written as &lt;kind&gt;_&lt;index&gt; with its value. So filter 4 of
    ''' kind "ID" becomes Filters\ID_4, and names stay unique even when values repeat.
    ''' </summary>
    Public Sub WriteValues()
        Dim i As Integer
        Try
            If _VerboseLogging = True Then
                Log("Writing Values")
            End If

            WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\CheckEnabled", CheckEnabled)
            WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\LoggingEnabled", LoggingEnabled)
            WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\ManualRecovery", ManualRecovery)
            WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\Hostname", Hostname)

            If ExistKey("SOFTWARE\HealthMonitor\Check\" & _Name & "\Filters") Then
                deleteValues("SOFTWARE\HealthMonitor\Check\" & _Name & "\Filters")
            End If
            Dim ValueName As String
            Dim ValueType As String
            For i = 0 To EventFiltersNumber - 1
                ValueType = EventFilters(1, i)
                If ValueType = "ID" Then
                    ValueName = "HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\Filters\ID_" & i
                ElseIf ValueType = "SO" Then
                    ValueName = "HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\Filters\SO_" & i
                ElseIf ValueType = "CA" Then
                    ValueName = "HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\Filters\CA_" & i
                ElseIf ValueType = "TY" Then
                    ValueName = "HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\Filters\TY_" & i
                ElseIf ValueType = "ME" Then
                    ValueName = "HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\Filters\ME_" & i
                End If
                WriteStringValue(ValueName, EventFilters(0, i))
            Next
            ' Stored beside Filters; ReadValues counts the values under Filters instead of reading
            ' this.
            WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\EventFiltersNumber", EventFiltersNumber)
            WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\EventFilterLogic", EventFilterLogic)
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

    #End Region

    #Region "Runcheck"
    ''' <summary>
    ''' Subscribes through WMI to creation events of Win32_NTLogEvent on Hostname, asking for the
    ''' Security and Backup privileges in the moniker, and handles one event on each pass. NextEvent
    ''' blocks until the next log entry arrives. stopp is never changed here, so the loop ends only
    ''' through an exception.
    ''' </summary>
    Public Sub RunCheck()
        Dim objWMIService As Object
        Dim objEvents As Object
        Dim objEvent As Object
        Dim objLatestEvent As Object

        Dim ResultDetails As String
        Dim Result As Integer

        Try

            objWMIService = GetObject("winmgmts:{impersonationLevel=impersonate,(Security,Backup)}!\\" & Hostname & "\root\cimv2")
            objEvents = objWMIService.ExecNotificationQuery("select * from __InstanceCreationEvent " & _
                " where TargetInstance isa " & " 'Win32_NTLogEvent'")

            Dim stopp As Integer = 0
            While stopp = 0
                objEvent = objEvents.NextEvent
                objLatestEvent = objEvent.TargetInstance
                With objLatestEvent

                    ' Category, user and message can come back as DBNull. They are replaced before
                    ' being passed to FilterEvents and stored in the fields that Log2DB reads.
                    If IsDBNull(.CategoryString) Then
                        Category = "None"
                    Else
                        Category = .CategoryString
                    End If

                    If IsDBNull(.User) Then
                        User = "N/A"
                    Else
                        User = .User
                    End If

                    If IsDBNull(.Message) Then
                        Message = "N/A"
                    Else
                        Message = .Message
                    End If

                    If FilterEvents(.EventCode, Category, .SourceName, .Type, Message) Then

                        LogFile = .logfile
                        LogType = .type
                        TimeGenerated = .timegenerated
                        Source = .sourcename
                        EventId = .eventcode
                        Computer = .computername

                        ' Detail text for Notify and the registry: the event properties one per
                        ' line, followed by three search links built from the event code and
                        ' source.
                        ResultDetails = "Log File:        " & .LogFile & vbNewLine & _
                            "Record Number:   " & .RecordNumber & vbNewLine & _
                            "Type:            " & .Type & vbNewLine & _
                            "Time Generated:  " & .TimeGenerated & vbNewLine & _
                            "Source:          " & .SourceName & vbNewLine & _
                            "Category:        " & Category & vbNewLine & _
                            "Category String: " & .CategoryString & vbNewLine & _
                            "Event:           " & .EventCode & vbNewLine & _
                            "User:            " & User & vbNewLine & _
                            "Computer:        " & .ComputerName & vbNewLine & _
                            "Message:         " & Message & vbNewLine & vbNewLine & _
                            "Useful links:    " & vbNewLine & _
                            "<a href=http://support.microsoft.com/search/default.aspx?Query=event+id+" & .EventCode & "&KeywordType=ALL&maxResults=50&Titles=false>Search Microsoft Support for this Error</a>" & vbNewLine & _
                            "<a href=http://www.eventid.net/display.asp?eventid=" & .eventcode & "&Source=" & .sourcename & ">Search EventID.net for this Error</a>" & vbNewLine & _
                            "<a href=http://groups.google.com/groups?q=event+id+" & .eventcode & "+" & .sourcename & ">Search Google for this Error</a>"

                        'Alerting
                        Select Case UCase(.Type)
                            ' Type is compared in upper case, so the case of the WMI text doesn't
                            ' matter. Any type text other than the three listed counts as 1.
                            Case "INFORMATION"
                                Result = 0
                            Case "WARNING"
                                Result = 1
                            Case "ERROR"
                                Result = 2
                        Case Else
                            Result = 1
                        End Select
                        ' Notify sees the previous LastResult and LastTime, because they are
                        ' updated only below.
                        Notify(Result, ResultDetails)

                        ' With ManualRecovery off, each reported event is logged twice, first with
                        ' its own result and then as 3. Result is left at 3, so LastResult and
                        ' GetLastStatus become 3. Example: a warning logs 1, then 3, and stores 3;
                        ' with logging off it stores 1.
                        If LoggingEnabled Then
                            Log2DB(Result, ResultDetails)
                            If Not ManualRecovery Then
                                Result = 3
                                Log2DB(Result, ResultDetails)
                            End If
                        End If

                        'Save ref to current status operation
                        LastTime = Now
                        LastResult = Result

                        'Updating Registry Keys
                        WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\GetLastStatus", Result)
                        WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\GetLastStatusDetails", ResultDetails)
                        ' Written with myDTFI so that GetLastCheckTime can parse it back with the
                        ' same format.
                        WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\GetLastCheckTime", Now.ToString(myDTFI))

                        ResultDetails = ""

                    End If
                End With
            End While
        Catch ex As Exception
            ' Any failure, from connecting to WMI to an error while handling one event, lands
            ' here. Status 2 is notified and saved, and RunCheck returns, ending the thread until
            ' TimerStart makes a new one.
            Result = 2
            ResultDetails = "Error performing check"
            Log(ex.ToString)
            Notify(Result, ResultDetails)
            LastTime = Now
            LastResult = Result
            WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\GetLastStatus", Result)
            WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\GetLastStatusDetails", ResultDetails)
            WriteStringValue("HKLM\SOFTWARE\HealthMonitor\Check\" & _Name & "\GetLastCheckTime", Now.ToString(myDTFI))
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when the event should be reported. Filters are checked from last to first, and
    ''' a match never stops the loop early. Under "Exclusion" the result starts True and any match
    ''' sets it False; under any other logic it starts False and any match sets it True. An
    ''' exception is logged and gives False.
    ''' </summary>
    Private Function FilterEvents(ByVal ID As String, ByVal Category As String, ByVal Source As String, ByVal Type As String, ByVal Message As String) As Boolean

        Try
            Dim i As Integer = EventFiltersNumber

            If EventFilterLogic = "Exclusion" Then
                FilterEvents = True

                Do While i > 0
                    i = i - 1
                    Select Case EventFilters(1, i)
                        Case "ID"
                            ' ID is compared as exact text with no case folding, while CA, SO and
                            ' TY below are compared case-insensitively.
                            If ID = EventFilters(0, i) Then
                                FilterEvents = False
                            End If
                        Case "CA"
                            If UCase(Category) = UCase(EventFilters(0, i)) Then
                                FilterEvents = False
                            End If
                        Case "SO"
                            ' Example with the default set under Exclusion: an event from source
                            ' "print" matches the SO filter "Print" and is not reported.
                            If UCase(Source) = UCase(EventFilters(0, i)) Then
                                FilterEvents = False
                            End If
                        Case "TY"
                            If UCase(Type) = UCase(EventFilters(0, i)) Then
                                FilterEvents = False
                            End If
                        Case "ME"
                            ' InStr returns the 1-based position or 0, and any non-zero position
                            ' counts as True, so the filter "disk" matches a message containing
                            ' "DISK full".
                            If InStr(UCase(Message), UCase(EventFilters(0, i))) Then
                                FilterEvents = False
                            End If
                    End Select
                Loop
            Else
                FilterEvents = False

                Do While i > 0
                    i = i - 1
                    Select Case EventFilters(1, i)
                        Case "ID"
                            If ID = EventFilters(0, i) Then
                                FilterEvents = True
                            End If
                        Case "CA"
                            If UCase(Category) = UCase(EventFilters(0, i)) Then
                                FilterEvents = True
                            End If
                        Case "SO"
                            If UCase(Source) = UCase(EventFilters(0, i)) Then
                                FilterEvents = True
                            End If
                        Case "TY"
                            If UCase(Type) = UCase(EventFilters(0, i)) Then
                                FilterEvents = True
                            End If
                        Case "ME"
                            If InStr(UCase(Message), UCase(EventFilters(0, i))) Then
                                FilterEvents = True
                            End If
                    End Select
                Loop
            End If

        Catch ex As Exception
            Log(ex.ToString)
        End Try

    End Function

    #End Region

    #Region "Import Export"

    ''' <summary>
    ''' Loads an XML file laid out as Export writes it and first checks that every expected element
    ''' exists. Only when all exist and Simulate is False are the values copied into the settings.
    ''' It returns True whenever validation passes, even when simulating. It doesn't call
    ''' WriteValues, so imported settings stay in memory until something saves them.
    ''' </summary>
    Public Function Import(ByVal FileName As String, Optional ByVal Simulate As Boolean = False) As Boolean
        Try
            If _VerboseLogging = True Then
                Log("Starting Import")
            End If
            Dim objXMLDoc As New System.Xml.XmlDocument()
            objXMLDoc.Load(FileName)
            ' Import returns True only when every parameter was found.
            Dim ValidationFailed As Boolean = False
            Dim LastValue As String

            LastValue = SearchParameter(objXMLDoc, "CheckEnabled")
            If LastValue = "**Error**" Then
                ValidationFailed = True
            End If
            LastValue = SearchParameter(objXMLDoc, "LoggingEnabled")
            If LastValue = "**Error**" Then
                ValidationFailed = True
            End If
            LastValue = SearchParameter(objXMLDoc, "ManualRecovery")
            If LastValue = "**Error**" Then
                ValidationFailed = True
            End If
            LastValue = SearchParameter(objXMLDoc, "Hostname")
            If LastValue = "**Error**" Then
                ValidationFailed = True
            End If
            LastValue = SearchParameter(objXMLDoc, "EventFilterLogic")
            If LastValue = "**Error**" Then
                ValidationFailed = True
            End If

            LastValue = SearchParameter(objXMLDoc, "EventFiltersNumber")
            If LastValue = "**Error**" Then
                ValidationFailed = True
            End If

            ' The file's own filters are checked, as many as its EventFiltersNumber just read. A
            ' missing count, or -1, checks none.
            Dim i As Integer
            ' Val reads the leading number from the text, so "**Error**" gives 0.
            i = Val(LastValue)
            Do While (i > 0)
                i = i - 1
                LastValue = SearchParameter(objXMLDoc, "EventFilters_0_" & i)
                If LastValue = "**Error**" Then
                    ValidationFailed = True
                End If
                LastValue = SearchParameter(objXMLDoc, "EventFilters_1_" & i)
                If LastValue = "**Error**" Then
                    ValidationFailed = True
                End If
            Loop

            If Simulate = False And ValidationFailed = False Then
                ' The text converts implicitly to Boolean and Integer here, so "True" and "15"
                ' arrive as True and 15; text that won't convert ends in the message box below and
                ' a return of False.
                CheckEnabled = SearchParameter(objXMLDoc, "CheckEnabled")
                LoggingEnabled = SearchParameter(objXMLDoc, "LoggingEnabled")
                ManualRecovery = SearchParameter(objXMLDoc, "ManualRecovery")
                Hostname = SearchParameter(objXMLDoc, "Hostname")
                EventFilterLogic = SearchParameter(objXMLDoc, "EventFilterLogic")
                EventFiltersNumber = SearchParameter(objXMLDoc, "EventFiltersNumber")
                'Se ho delle proprieta' le scrivo, altrimenti carico quelle di default
                i = EventFiltersNumber
                ' A count of -1, as Export writes before any filters were loaded, brings in the
                ' default filters. Otherwise the array is resized and filled from the file.
                If Not i = -1 Then
                    ReDim EventFilters(1, i - 1)
                    Do While (i > 0)
                        i = i - 1
                        EventFilters(0, i) = SearchParameter(objXMLDoc, "EventFilters_0_" & i)
                        EventFilters(1, i) = SearchParameter(objXMLDoc, "EventFilters_1_" & i)
                    Loop
                Else
                    SetDefaultFilters()
                End If

            End If
            Return Not ValidationFailed
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Builds an element named after _Name with one child per setting, then two children per
    ''' filter: EventFilters_0_i holds the value and EventFilters_1_i the kind. This is the layout
    ''' Import reads back. The element belongs to a new XmlDocument but isn't appended to it, so a
    ''' caller adding it to another document must import it first.
    ''' </summary>
    Public Function Export() As XmlElement
        Try
            If _VerboseLogging = True Then
                Log("Starting Export")
            End If
            Dim xmlDoc As Xml.XmlDocument
            Dim xmlRoot As Xml.XmlElement
            Dim i As Integer

            xmlDoc = New Xml.XmlDocument
            xmlRoot = xmlDoc.CreateElement(_Name)

            CreateAppendElement(xmlRoot, "CheckEnabled", CheckEnabled)
            CreateAppendElement(xmlRoot, "LoggingEnabled", LoggingEnabled)
            CreateAppendElement(xmlRoot, "ManualRecovery", ManualRecovery)
            CreateAppendElement(xmlRoot, "Hostname", Hostname)
            CreateAppendElement(xmlRoot, "EventFilterLogic", EventFilterLogic)

            CreateAppendElement(xmlRoot, "EventFiltersNumber", EventFiltersNumber)
            i = EventFiltersNumber
            Do While (i > 0)
                i = i - 1
                CreateAppendElement(xmlRoot, "EventFilters_0_" & i, EventFilters(0, i))
                CreateAppendElement(xmlRoot, "EventFilters_1_" & i, EventFilters(1, i))
            Loop

            Return xmlRoot
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Lists nine fields with the type in column 0 and the name in column 1, in the same row order
    ''' as the Fields table of Log2DB.
    ''' </summary>
    Public Function GetFieldsList() As String(,)
        Try
            Dim ReturnStr(8, 1) As String
            ReturnStr(0, 0) = "String255"
            ReturnStr(0, 1) = "LogFile"
            ReturnStr(1, 0) = "String255"
            ReturnStr(1, 1) = "LogType"
            ReturnStr(2, 0) = "String255"
            ReturnStr(2, 1) = "TimeGenerated"
            ReturnStr(3, 0) = "String255"
            ReturnStr(3, 1) = "Source"
            ReturnStr(4, 0) = "String255"
            ReturnStr(4, 1) = "Category"
            ReturnStr(5, 0) = "Number"
            ReturnStr(5, 1) = "EventID"
            ReturnStr(6, 0) = "String255"
            ReturnStr(6, 1) = "UserName"
            ReturnStr(7, 0) = "String255"
            ReturnStr(7, 1) = "Computer"
            ReturnStr(8, 0) = "Text"
            ReturnStr(8, 1) = "Message"
            Return ReturnStr
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Function

    #End Region

End Module
