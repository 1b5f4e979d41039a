''' <summary>
''' Checks that 70.5 total inches split into 5 whole feet and 10.5 inches left over, and that the
''' result is not valid.
''' </summary>
Public Class LengthTests

    <Fact>
    Public Sub TotalInchesSplitIntoWholeFeetAndTheInchesLeft()
        Dim height As New Length With {.TotalInches = 70.5D}
        Assert.Equal(5, height.Feet)
        Assert.Equal(10.5D, height.Inches)
        Assert.False(height.IsValid)
    End Sub

End Class
