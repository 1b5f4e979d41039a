Namespace Tormevo.Model
    ''' <summary>
    ''' Obligation Redemption Percentage record, as the view models read it.
    ''' </summary>
    Public Class ObligationRedemptionPercentage
        Public Property RedemptionPercentage As Decimal
        Public Property FICreationStatus As Lookup.FICreationStatus
        Public Shared Function GetObligationRedemptionPercentageCalCulationDates() As List(Of ObligationRedemptionPercentage)
            Return DataServicesFactory.GetVendorDataService().GetObligationRedemptionPercentageCalCulationDates()
        End Function

        Public Shared Function GetObligationRedemptionPercentagesbyCalculationDate(SelectedCalculationDate As Date) As Object
            Return DataServicesFactory.GetVendorDataService().GetObligationRedemptionPercentagesbyCalculationDate(SelectedCalculationDate)
        End Function

        Public Shared Function CalculateProbableFoodInstrumentObligation(StateAgencyID As Integer, ID As Integer, Arg2 As Boolean) As Object
            Return DataServicesFactory.GetVendorDataService().CalculateProbableFoodInstrumentObligation(StateAgencyID, ID, Arg2)
        End Function
    End Class
End Namespace
