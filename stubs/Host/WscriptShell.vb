' Stand-in for the Windows Script Host shell object ("Wscript.Shell"), which has no COM here.
' It holds only the registry calls that the plug-in makes, done on Microsoft.Win32.Registry.LocalMachine
' (the HKLM root of the paths it is given), which Mono keeps in files under MONO_REGISTRY_PATH.
Imports Microsoft.Win32
Imports System.Runtime.InteropServices

<ProgId("Wscript.Shell")>
Public Class WscriptShell

    ' "HKLM\SOFTWARE\Key\Value" gives the key "SOFTWARE\Key" and the value name "Value".
    Private Shared Function KeyPath(ByVal path As String, ByRef valueName As String) As String
        Dim underRoot As String = path.Substring(path.IndexOf("\"c) + 1)
        valueName = underRoot.Substring(underRoot.LastIndexOf("\"c) + 1)
        Return underRoot.Substring(0, underRoot.LastIndexOf("\"c))
    End Function

    Public Function RegRead(ByVal path As String) As Object
        Dim valueName As String = Nothing
        Dim value As Object = Nothing
        Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyPath(path, valueName))
            If key IsNot Nothing Then value = key.GetValue(valueName)
        End Using
        If value Is Nothing Then Throw New ArgumentException("Unable to open registry key """ & path & """ for reading.")
        Return value
    End Function

    Public Sub RegWrite(ByVal path As String, ByVal value As Object, ByVal type As String)
        Dim valueName As String = Nothing
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(KeyPath(path, valueName))
            key.SetValue(valueName, CStr(value))
        End Using
    End Sub

    Public Sub RegDelete(ByVal path As String)
        Dim valueName As String = Nothing
        Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyPath(path, valueName), True)
            key.DeleteValue(valueName)
        End Using
    End Sub

End Class
