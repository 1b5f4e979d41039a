Namespace Tormevo.Model

    ''' <summary>
    ''' Fund allocation detail search result: result passed between the view models and the data services.
    ''' </summary>
    Public Class FundAllocationDetailSearchResult

        Public Property LastModifiedByAppUserID As Integer
        Public Property LastModifiedDate As Date

        Public Property CreatedByAppUserID As Integer
        Public Property CreatedDate As Date
        ''' <summary>The local agency (state searches) or clinic (local agency searches) of the row.</summary>
        Public Property Name As String
        Public Property AllocationAmount As Decimal?
        Public Property CalculatedAllocationAmount As Decimal

        ''' <summary>The amounts of the state agency's local agencies in that version of the fund's allocation for the fiscal year.</summary>
        Public Shared Function GetFundAllocationDetailsByStateAgencyID(FundID As Integer, FiscalYearID As Integer, StateAgencyID As Integer, Version As Integer) As List(Of FundAllocationDetailSearchResult)
            Return DataServicesFactory.GetFinanceDataService().GetFundAllocationDetails(FundID, FiscalYearID, Version, Nothing, StateAgencyID)
        End Function

        ''' <summary>The amounts of the local agency's clinics in that version of the fund's allocation for the fiscal year.</summary>
        Public Shared Function GetFundAllocationDetailsByLocalAgencyID(FundID As Integer, FiscalYearID As Integer, LocalAgencyID As Integer, Version As Integer) As List(Of FundAllocationDetailSearchResult)
            Return DataServicesFactory.GetFinanceDataService().GetFundAllocationDetails(FundID, FiscalYearID, Version, LocalAgencyID, Nothing)
        End Function
    End Class

End Namespace
