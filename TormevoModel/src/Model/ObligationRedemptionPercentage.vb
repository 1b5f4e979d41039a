Namespace Tormevo.Model
    ''' <summary>
    ''' Obligation Redemption Percentage record, as the view models read it.
    ''' </summary>
    Public Class ObligationRedemptionPercentage
        Inherits ModelBase

        Public Property RedemptionPercentage As Decimal
        Public Property FICreationStatus As Lookup.FICreationStatus
        Public Shared Function GetObligationRedemptionPercentageCalCulationDates() As List(Of Date)
            Return DataServicesFactory.GetVendorDataService().GetObligationRedemptionPercentageCalCulationDates()
        End Function

        Public Shared Function GetObligationRedemptionPercentagesbyCalculationDate(SelectedCalculationDate As Date) As List(Of ObligationRedemptionPercentage)
            Return DataServicesFactory.GetVendorDataService().GetObligationRedemptionPercentagesbyCalculationDate(SelectedCalculationDate)
        End Function

        Public Shared Function CalculateProbableFoodInstrumentObligation(StateAgencyID As Integer, ID As Integer, IncludePaid As Boolean) As Decimal
            Return DataServicesFactory.GetVendorDataService().CalculateProbableFoodInstrumentObligation(StateAgencyID, ID, IncludePaid)
        End Function
        ''' <summary>When the percentage was calculated.</summary>
        Public Property CalculationDate As Date

        ''' <summary>The food instrument creation status the percentage applies to.</summary>
        Public Property ctFICreationStatusID As Integer


        ''' <summary>Stores the percentage (new when its ID is 0); returns its ID.</summary>
        Public Function Save() As Integer
            ID = DataServicesFactory.GetVendorDataService().SaveObligationRedemptionPercentage(Me)
            Return ID
        End Function
    End Class
End Namespace
