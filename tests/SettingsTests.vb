''' <summary>
''' Checks that ReadValues on an empty registry loads 15 default filters and this machine's name and
''' stores them, and that WriteValues replaces the stored filters rather than adding to them.
''' </summary>
Public Class SettingsTests

    <Fact>
    Public Sub DefaultsOnAnEmptyRegistryAreSavedAndReadBack()
        ClearRegistry()
        Module1.ReadValues()
        Dim defaults As String() = LoadedFilters()
        Assert.Equal(15, defaults.Length)
        Assert.Contains("TY Information", defaults)
        Assert.Equal(Environment.MachineName, Module1.Hostname)

        ' Read back: nothing is missing from the registry any more.
        Logging.Lines.Clear()
        ' These in-memory changes are never written, so the ReadValues that follows has to bring
        ' back the stored defaults.
        Module1.CheckEnabled = False
        Module1.LoggingEnabled = True
        Module1.EventFilterLogic = "Inclusion"
        SetFilters("ID", "1")
        Module1.ReadValues()
        ' No text-file log line shows that ReadValues found every value it needed.
        Assert.Empty(Logging.Lines)
        Assert.True(Module1.CheckEnabled)
        Assert.False(Module1.LoggingEnabled)
        Assert.False(Module1.ManualRecovery)
        Assert.Equal("Exclusion", Module1.EventFilterLogic)
        Assert.Equal(defaults, LoadedFilters())
    End Sub

    <Fact>
    Public Sub WriteValuesLeavesExactlyTheNewFilters()
        ClearRegistry()
        Module1.ReadValues()
        SetFilters("ME", "disk full", "ID", "7")
        Module1.WriteValues()
        Module1.ReadValues()
        ' None of the 15 defaults survive: only the two new filters are stored.
        Assert.Equal({"ID 7", "ME disk full"}, LoadedFilters())
    End Sub

End Class
