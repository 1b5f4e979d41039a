Namespace Tormevo.Model

    ''' <summary>
    ''' Farmers market participation record, as the view models read it.
    ''' </summary>
    Public Class FarmersMarketParticipation
        Inherits ModelBase

        Public Property ClinicID As Integer
        Public Property FamilyCountyID As Integer
        Public Property FarmersMarketRedemptionPeriodID As Integer
        Public Property FoodClassificationID As Integer
        Public Property IndividualID As Integer
        Public Property IsDeleted As Boolean
        Public Property IsFoster As Boolean
        Public Property IsMedicaid As Boolean
        Public Property IsMigrant As Boolean
        Public Property IsMilitary As Boolean
        ''' <summary>
        ''' Starts as an empty list on each new record, so food instrument participations can be
        ''' added straight away without a Nothing check.
        ''' </summary>
        Public Property ParticipationToFarmersMarketFoodInstruments As New List(Of FarmersMarketFoodInstrumentParticipation)
        Public Property PriorityLevelID As Integer


        Public Shared Sub SaveFMParticipations(Participations As List(Of FarmersMarketParticipation))
            ' Sends the whole list to the food data service in one call; rows are neither filtered
            ' by IsDeleted nor checked for Nothing here, so what is saved is exactly what the
            ' caller passes.
            DataServicesFactory.GetFoodDataService().SaveFarmersMarketParticipations(Participations)
        End Sub
    End Class

End Namespace
