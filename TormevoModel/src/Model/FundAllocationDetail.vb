Namespace Tormevo.Model

    ''' <summary>
    ''' Fund allocation detail record, as the view models read it.
    ''' </summary>
    Public Class FundAllocationDetail
        Inherits ModelBase

        Public Property AllocationAmount As Decimal?
        Public Property FundAllocationID As Integer
        Public Property LocalAgency As LocalAgency
        Public Property LocalAgencyID As Integer

        ''' <summary>The amount the allocation formula gives the local agency (AllocationAmount is what was set).</summary>
        Public Property CalculatedAllocationAmount As Decimal

        ''' <summary>The local agency's amount in the latest allocation of the fund for the fiscal year; 0 when it has none.</summary>
        Public Shared Function GetLatestFundAllocation(LocalAgencyID As Integer, FundID As Integer, FiscalYearID As Integer) As Decimal
            Dim latest = FundAllocation.GetLastestAllocationAllAgencies(FundID, FiscalYearID)
            If latest Is Nothing OrElse latest.FundAllocationDetails Is Nothing Then Return 0D
            Dim detail = latest.FundAllocationDetails.FirstOrDefault(Function(d) d.LocalAgencyID = LocalAgencyID)
            Return If(detail Is Nothing, 0D, detail.AllocationAmount.GetValueOrDefault())
        End Function
    End Class

End Namespace
