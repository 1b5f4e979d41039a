Public Module DataTableParser
    Public Function CreateDataPointsFromDataTableAndDataMap(ByVal dataTable As Data.DataTable, ByVal map As TableMap) As Tuple(Of List(Of DataPoint), List(Of MappingError))
        Dim dataPoints As New List(Of DataPoint)
        Dim mappingError As MappingRule = Nothing
        Dim errors As New List(Of MappingError)
        For Each rule In map.MappingRules.OrderBy(Function(item) (item.Order))
            Try
                mappingError = rule
                Dim value As String = rule.Rule(dataTable)
                dataPoints.Add(New DataPoint(rule.Identifier, value.ToString))
            Catch ex As Exception
                errors.Add(New MappingError With {
                    .Identifier = If(mappingError IsNot Nothing, mappingError.Identifier, "UNKNOWN"),
                    .Error = ex.Message
                })
                Throw
            End Try
        Next

        Return Tuple.Create(dataPoints, errors)
    End Function

End Module
