''' <summary>
''' Checks that CheckIcon returns an image of 16 by 16 pixels.
''' </summary>
Public Class IconTests

    <Fact>
    Public Sub CheckIconReturnsThePlugInsEmbeddedIcon()
        Dim icon As Image = Module1.CheckIcon()
        Assert.NotNull(icon)
        Assert.Equal(New Size(16, 16), icon.Size)
    End Sub

End Class
