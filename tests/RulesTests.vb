Imports System.Reflection

Public Class RulesTests

    Private Shared Function Passes(ByVal id As String, ByVal source As String, ByVal type As String, ByVal message As String) As Boolean
        Return GetType(Module1).GetMethod("FilterEvents", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, New Object() {id, "None", source, type, message})
    End Function

    <Fact>
    Public Sub ExclusionDropsAnEventThatMatchesAnyFilter()
        Module1.EventFilterLogic = "Exclusion"
        SetFilters("ID", "7", "ME", "disk")
        ' "70" passes while "7" is dropped, so IDs must match whole, and "The DISK is full" shows
        ' that message text matches inside the message, ignoring case.
        Assert.True(Passes("70", "Print", "Error", "Paper jam"))
        Assert.False(Passes("7", "Print", "Error", "Paper jam"))
        Assert.False(Passes("8", "Print", "Error", "The DISK is full"))
    End Sub

    <Fact>
    Public Sub InclusionPassesOnlyAnEventThatMatchesAnyFilter()
        Module1.EventFilterLogic = "Inclusion"
        SetFilters("SO", "disk", "TY", "Error")
        ' "Disk" matches the source filter "disk", and "ERROR" matches the type filter "Error", so
        ' both compare without case.
        Assert.True(Passes("1", "Disk", "Warning", "x"))
        Assert.True(Passes("1", "Print", "ERROR", "x"))
        Assert.False(Passes("1", "Print", "Warning", "x"))
    End Sub

    <Fact>
    Public Sub Log2DBDropsResult0AfterNoProblemAndLogsItAs3AfterAProblem()
        ' A result of 0 after a last result of 0 or 3 logs no row.
        For Each last As Integer In {0, 3}
            Logging.Rows.Clear()
            Module1.LastResult = last
            Module1.Log2DB(0, "ok")
            Assert.Empty(Logging.Rows)
        Next
        ' After a last result of 1 or 2, the same result of 0 is logged with result 3, which is
        ' item 2 of the recorded row.
        For Each last As Integer In {1, 2}
            Logging.Rows.Clear()
            Module1.LastResult = last
            Module1.Log2DB(0, "ok")
            Assert.Equal(3, Logging.Rows.Single()(2))
        Next
    End Sub

End Class
