''' <summary>
''' Checks that GetFieldsList gives nine rows, indexes 0 to 8, each pairing a column type in column
''' 0 with a column name in column 1, in a fixed order.
''' </summary>
Public Class FieldsTests

    <Fact>
    Public Sub GetFieldsListGivesTheNineFieldsOfTheLogTableInOrder()
        Dim fields As String(,) = Module1.GetFieldsList()
        Dim expected As String() = {"String255 LogFile", "String255 LogType", "String255 TimeGenerated", "String255 Source", "String255 Category",
                                    "Number EventID", "String255 UserName", "String255 Computer", "Text Message"}
        Assert.Equal(8, fields.GetUpperBound(0))
        For i As Integer = 0 To 8
            Assert.Equal(expected(i), fields(i, 0) & " " & fields(i, 1))
        Next
    End Sub

End Class
