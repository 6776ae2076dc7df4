' Stand-in for Visual Basic's GetObject, which fails here ("Cannot create ActiveX component"):
' compiled into the plug-in only off Windows. It binds a moniker such as
' "winmgmts:{...}!\\host\root\cimv2" to a new object of the class whose ProgId is the
' moniker's scheme ("winmgmts"), found the way this machine's CreateObject finds a ProgId, and
' hands it the whole moniker to bind (Bind), as WMI connects to the machine the moniker names.
Module GetObjectStandIn

    Public Function GetObject(ByVal PathName As String) As Object
        GetObject = CreateObject(PathName.Substring(0, PathName.IndexOf(":"c)))
        GetObject.Bind(PathName)
    End Function

End Module
