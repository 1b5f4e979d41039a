''' <summary>
''' Runs a table map's rules over a whole DataTable in ascending Order and pairs each rule's
''' identifier with the string it returns.
''' </summary>
Public Module DataTableParser
    Public Function CreateDataPointsFromDataTableAndDataMap(ByVal dataTable As Data.DataTable, ByVal map As TableMap) As Tuple(Of List(Of DataPoint), List(Of MappingError))
        Dim dataPoints As New List(Of DataPoint)
        Dim currentRule As MappingRule = Nothing
        Dim errors As New List(Of MappingError)
        ' OrderBy is stable, so rules that share an Order value run in their list order.
        For Each rule In map.MappingRules.OrderBy(Function(item) (item.Order))
            Try
                currentRule = rule
                Dim value As String = rule.Rule(dataTable)
                dataPoints.Add(New DataPoint(rule.Identifier, value.ToString))
            Catch ex As Exception
                ' currentRule is set before the rule runs, so the error carries the identifier of
                ' the rule that threw.
                errors.Add(New MappingError With {
                    .Identifier = If(currentRule IsNot Nothing, currentRule.Identifier, "UNKNOWN"),
                    .Error = ex.Message
                })
                Throw
            End Try
        Next

        Return Tuple.Create(dataPoints, errors)
    End Function

End Module
