Namespace Tormevo.Model
    ''' <summary>
    ''' The state's farmers' market benefit rules for one year: the check denomination, the most a family gets and
    ''' the first day the checks can be redeemed.
    ''' </summary>
    Public Class FarmersMarketStateEligibility
        Inherits ModelBase

        Public Property Year As Integer
        Public Property CheckDenomination As Decimal
        Public Property MaximumFamilyBenefit As Decimal?
        Public Property FiscalYearID As Integer
        Public Property StateAgencyID As Integer
        ''' <summary>The first day the year's checks can be redeemed.</summary>
        Public Property AvailableStartDate As Date

        ''' <summary>The state agency's rules for the fiscal year; Nothing when none are kept.</summary>
        Public Shared Function GetFarmersMarketStateEligibility(FiscalYearID As Integer, StateAgencyID As Integer) As FarmersMarketStateEligibility
            Return DataServicesFactory.GetFoodDataService().GetFarmersMarketStateEligibility(FiscalYearID, StateAgencyID)
        End Function
    End Class
End Namespace
