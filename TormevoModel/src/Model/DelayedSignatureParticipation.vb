Namespace Tormevo.Model

    ''' <summary>
    ''' Delayed signature participation record, as the view models read it.
    ''' </summary>
    Public Class DelayedSignatureParticipation
        Inherits ModelBase

        Public Property ClinicID As Integer
        Public Property DelayedSignatureIndividual As Individual
        Public Property FamilyCountyID As Integer
        Public Property FoodClassificationID As Integer
        Public Property IndividualID As Integer
        Public Property IsDeleted As Boolean
        Public Property IsDisregarded As Boolean
        Public Property IsFoster As Boolean
        Public Property IsMedicaid As Boolean
        Public Property IsMigrant As Boolean
        Public Property IsMilitary As Boolean
        Public Property OperationalParticipationMonthID As Integer
        Public Property ParticipationMonthID As Integer
        Public Property ParticipationToFoodInstruments As List(Of DelayedSignatureFoodInstrumentParticipation)
        Public Property ctPriorityLevelID As Integer

        ''' <summary>Those of the individuals who have a delayed signature participation still pending (not deleted, not disregarded).</summary>
        Public Shared Function GetIndividualIDListWithDelayedSignatureParticipations(IndividualIDs As List(Of Integer)) As List(Of Integer)
            Return DataServicesFactory.GetFoodDataService().GetIndividualIDsWithPendingDelayedSignatureParticipations(IndividualIDs)
        End Function

    End Class

End Namespace
