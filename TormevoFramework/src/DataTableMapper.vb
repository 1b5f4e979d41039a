''' <summary>
''' Turns each row of a DataTable into a T by calling a caller-supplied function, and returns the
''' results as a list in row order.
''' </summary>
Public Class DataTableMapper(Of T)
    Private rowMappingFunction As Func(Of DataRow, T)

    Public Sub New(ByVal rowMappingFunction As Func(Of DataRow, T))
        Me.rowMappingFunction = rowMappingFunction
    End Sub

    Public Function Map(ByVal table As DataTable) As List(Of T)
        Dim list As New List(Of T)

        For Each dataRow As DataRow In table.Rows
            list.Add(rowMappingFunction.Invoke(dataRow))
        Next

        Return list
    End Function
End Class
