''' <summary>
''' Distinct with EntityEqualityComparer merges records of the same type and ID but keeps a record
''' of a different type with the same ID: four items leave three.
''' </summary>
Public Class EntityEqualityComparerTests

    <Fact>
    Public Sub DistinctKeepsOneCopyOfEachRecordOfAKind()
        Dim items As New List(Of ModelBase) From {
            New FoodInstrument With {.ID = 1}, New FoodInstrument With {.ID = 1},
            New FoodInstrument With {.ID = 2}, New AdjunctProgram With {.ID = 1}}
        Assert.Equal(3, items.Distinct(New EntityEqualityComparer).Count())
    End Sub

End Class
