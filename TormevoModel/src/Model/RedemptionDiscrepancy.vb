Namespace Tormevo.Model

    ''' <summary>
    ''' An EBT redemption the reconciliation found at odds with what was issued, until a user
    ''' dismisses it.
    ''' </summary>
    Public Class RedemptionDiscrepancy
        Inherits ModelBase

        Public Property Description As String
        Public Property EBTRedemptionTransactionID As Integer
        Public Property IsDismissed As Boolean

        ''' <summary>
        ''' One page of the discrepancies matching the filter (dismissed ones too when
        ''' IncludeDismissed), ordered by the sort fields (properties of the row).
        ''' </summary>
        Public Shared Function GetEBTRedemptionDiscrepancies(IncludeDismissed As Boolean, RecordCount As Integer, StartRecord As Integer, SortFields As List(Of SortDescription), Filter As EBTRedemptionDiscrepancySearchObject) As List(Of EBTRedemptionDiscrepancySearchObject)
            Dim rows As IEnumerable(Of EBTRedemptionDiscrepancySearchObject) = DataServicesFactory.GetVendorDataservice().GetEBTRedemptionDiscrepancies(IncludeDismissed, Filter)
            Dim sorted As IOrderedEnumerable(Of EBTRedemptionDiscrepancySearchObject) = Nothing
            For Each field In If(SortFields, New List(Of SortDescription))
                Dim prop = GetType(EBTRedemptionDiscrepancySearchObject).GetProperty(field.FieldName)
                If prop Is Nothing Then Continue For
                Dim key As Func(Of EBTRedemptionDiscrepancySearchObject, Object) = Function(r) prop.GetValue(r)
                Dim descending As Boolean = field.Direction = ListSortDirection.Descending
                If sorted Is Nothing Then
                    sorted = If(descending, rows.OrderByDescending(key), rows.OrderBy(key))
                Else
                    sorted = If(descending, sorted.ThenByDescending(key), sorted.ThenBy(key))
                End If
            Next
            Return If(sorted, rows).Skip(StartRecord).Take(RecordCount).ToList()
        End Function

        Public Shared Function GetEBTRedemptionDiscrepancyCount(IncludeDismissed As Boolean, Filter As EBTRedemptionDiscrepancySearchObject) As Integer
            Return DataServicesFactory.GetVendorDataservice().GetEBTRedemptionDiscrepancies(IncludeDismissed, Filter).Count
        End Function

        ''' <summary>Dismisses the discrepancies; True once saved.</summary>
        Public Shared Function SaveDismissals(IDs As List(Of Integer)) As Boolean
            Return DataServicesFactory.GetVendorDataservice().DismissEBTRedemptionDiscrepancies(IDs)
        End Function

    End Class

End Namespace
