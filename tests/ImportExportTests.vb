Imports System.Xml

Public Class ImportExportTests

    ' Saves what Export returns, with the given elements left out, as a file to import.
    Private Shared Function ExportedFile(ByVal ParamArray leftOut() As String) As String
        Dim document As New XmlDocument()
        ' ImportNode copies Export's element, with its children, into this document so it can
        ' become the root.
        document.AppendChild(document.ImportNode(Module1.Export(), True))
        For Each name As String In leftOut
            ' Removing a named child gives a file that lacks that parameter.
            document.DocumentElement.RemoveChild(document.DocumentElement(name))
        Next
        Dim file As String = IO.Path.GetTempFileName()
        document.Save(file)
        Return file
    End Function

    Private Shared Function Loaded() As String
        ' The five settings and the sorted filter list are joined into one string, so a single
        ' comparison covers the whole loaded state in any filter order.
        Return String.Join(",", {Module1.CheckEnabled, Module1.LoggingEnabled, Module1.ManualRecovery, Module1.Hostname, Module1.EventFilterLogic}) & ":" & String.Join(",", LoadedFilters())
    End Function

    <Fact>
    Public Sub ExportedSettingsImportBack()
        ClearRegistry()
        Module1.ReadValues()
        Module1.LoggingEnabled = True
        Module1.Hostname = "server1"
        Module1.EventFilterLogic = "Inclusion"
        SetFilters("ID", "7", "ME", "disk full", "SO", "Print")
        Dim exported As String = Loaded()
        Dim file As String = ExportedFile()

        ' Reloading from the cleared registry drops the values set in memory, so the next
        ' assertion proves the import is what brings them back.
        Module1.ReadValues()
        Assert.NotEqual(exported, Loaded())
        Assert.True(Module1.Import(file))
        Assert.Equal(exported, Loaded())
    End Sub

    <Fact>
    Public Sub AFileWithFewerFiltersIsValidAndValidatingItChangesNothing()
        ClearRegistry()
        Module1.ReadValues()
        Dim defaults As String = Loaded()
        SetFilters("ID", "7", "SO", "Disk")
        Dim file As String = ExportedFile()
        Module1.ReadValues()

        ' Passing True only validates: it returns True but leaves every loaded value unchanged.
        Assert.True(Module1.Import(file, True))
        Assert.Equal(defaults, Loaded())
        Assert.True(Module1.Import(file))
        ' Two filters replace the 15 defaults rather than being added to them.
        Assert.Equal({"ID 7", "SO Disk"}, LoadedFilters())
    End Sub

    <Fact>
    Public Sub AFileMissingAParameterIsInvalidAndChangesNothing()
        ClearRegistry()
        Module1.ReadValues()
        Dim defaults As String = Loaded()
        Module1.Hostname = "server1"
        SetFilters("ID", "7", "SO", "Disk")
        Dim file As String = ExportedFile("Hostname")
        Module1.ReadValues()

        ' A file without Hostname is rejected as a whole, so neither its filters nor its other
        ' values are applied.
        Assert.False(Module1.Import(file))
        Assert.Equal(defaults, Loaded())
    End Sub

End Class
