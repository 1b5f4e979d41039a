Namespace Tormevo.Model

    ''' <summary>
    ''' Fund allocation record, as the view models read it.
    ''' </summary>
    Public Class FundAllocation
        Inherits ModelBase

        Public Property FiscalYearID As Integer
        Public Property FundAllocationDetailClinics As List(Of FundAllocationDetailClinic)
        Public Property FundAllocationDetails As List(Of FundAllocationDetail)
        Public Property FundID As Integer
        Public Property IsPublished As Boolean
        Public Property StateAllocation As Integer
        Public Property Version As Integer


        ''' <summary>Saves the allocation with its local agency amounts; a new one takes its ID.</summary>
        Public Sub AddOrUpdate()
            ID = DataServicesFactory.GetFinanceDataService().SaveFundAllocation(Me)
        End Sub

        ''' <summary>Saves the allocation with its clinic amounts.</summary>
        Public Sub SaveClinics()
            AddOrUpdate()
        End Sub

        ''' <summary>The saved versions of the fund's allocation for the fiscal year, with when each was saved.</summary>
        Public Shared Function GetVersions(FundID As Integer, FiscalYearID As Integer) As Dictionary(Of Integer, Date)
            Return DataServicesFactory.GetFinanceDataService().GetFundAllocationVersions(FundID, FiscalYearID)
        End Function

        ''' <summary>The latest allocation of the fund for the fiscal year, with every local agency's amount.</summary>
        Public Shared Function GetLastestAllocationAllAgencies(FundID As Integer, FiscalYearID As Integer) As FundAllocation
            Return DataServicesFactory.GetFinanceDataService().GetLatestFundAllocation(FundID, FiscalYearID, Nothing)
        End Function

        ''' <summary>The latest allocation of the fund for the fiscal year, with the amounts of the local agency's clinics.</summary>
        Public Shared Function GetLatestAllocationAllClinics(LocalAgencyID As Integer, FundID As Integer, FiscalYearID As Integer) As FundAllocation
            Return DataServicesFactory.GetFinanceDataService().GetLatestFundAllocation(FundID, FiscalYearID, LocalAgencyID)
        End Function

        ''' <summary>The latest allocation of the fund for the fiscal year, with the amounts of every clinic.</summary>
        Public Shared Function GetLatestAllocationAllClinics(FundID As Integer, FiscalYearID As Integer) As FundAllocation
            Return DataServicesFactory.GetFinanceDataService().GetLatestFundAllocation(FundID, FiscalYearID, Nothing)
        End Function

        ''' <summary>The local agency's award of the fund for the fiscal year, from the latest allocation, named by the fund; empty when the agency has no amount in it.</summary>
        Public Shared Function GetBreakdownByFiscalYear(FundID As Integer, FiscalYearID As Integer, LocalAgencyID As Integer) As List(Of Tuple(Of String, Decimal))
            Dim result As New List(Of Tuple(Of String, Decimal))
            Dim latest = GetLastestAllocationAllAgencies(FundID, FiscalYearID)
            If latest Is Nothing OrElse latest.FundAllocationDetails Is Nothing Then Return result
            Dim detail = latest.FundAllocationDetails.FirstOrDefault(Function(d) d.LocalAgencyID = LocalAgencyID)
            If detail Is Nothing OrElse Not detail.AllocationAmount.HasValue Then Return result
            Dim fund = Model.Fund.GetFundByID(FundID)
            result.Add(Tuple.Create(If(fund Is Nothing, String.Empty, fund.Name), detail.AllocationAmount.Value))
            Return result
        End Function
    End Class

End Namespace
