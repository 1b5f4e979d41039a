Namespace Tormevo.Model
    ''' <summary>
    ''' The part of a grant's award put into one fund for one fiscal year.
    ''' </summary>
    Public Class GrantAllocation
        Inherits ModelBase

        Public Property GrantID As Integer
        Public Property FundID As Integer
        Public Property FiscalYearID As Integer
        Public Property AllocationAmount As Decimal?

        ''' <summary>
        ''' What the state agency's grants put into the fund for the fiscal year, in all.
        ''' </summary>
        Public Shared Function GetFundAmountByFiscalYear(StateAgencyID As Integer, FundID As Integer, FiscalYearID As Integer) As Decimal
            Return DataServicesFactory.GetFinanceDataService().GetFundAmountByFiscalYear(StateAgencyID, FundID, FiscalYearID)
        End Function

        ''' <summary>True when the state funds of the state agency match the federal Farmers Market admin allocations at least by the configured minimum state matching percent, fiscal year by fiscal year.</summary>
        Public Shared Function DoMatchingStateFMAdminFundsExist(FederalAllocations As List(Of GrantAllocation), StateAgencyID As Integer) As Boolean
            Return DataServicesFactory.GetFinanceDataService().DoMatchingStateFMAdminFundsExist(FederalAllocations, StateAgencyID)
        End Function
    End Class
End Namespace
