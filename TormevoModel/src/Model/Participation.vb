Namespace Tormevo.Model
    ''' <summary>
    ''' Participation record, as the view models read it: one participant counted in one participation month.
    ''' </summary>
    Public Class Participation
        Inherits ModelBase

        Public Property IndividualID As Integer
        Public Property Individual As Individual
        ''' <summary>The month the participation is counted in.</summary>
        Public Property ParticipationMonthID As Integer
        ''' <summary>The month the benefits were issued for; differs from ParticipationMonthID when the participation was moved past the certification start.</summary>
        Public Property OperationalParticipationMonthID As Integer
        Public Property IsFoster As Boolean
        Public Property IsDeleted As Boolean
        ''' <summary>A second participation of the same participant in a month is disregarded in the counts.</summary>
        Public Property IsDisregarded As Boolean

        Public Shared Function GetParticipationsbyFoodInstrumentId(FoodInstrumentID As Integer) As List(Of Participation)
            Return DataServicesFactory.GetFamilyDataservice().GetParticipationsByFoodInstrumentID(FoodInstrumentID)
        End Function

        ''' <summary>How many participated in the state agency's clinics in that calendar month.</summary>
        Public Shared Function GetParticipationCountByStateAgencyAndMonth(StateAgencyID As Integer, Month As Integer, Year As Integer) As Integer
            Return DataServicesFactory.GetFamilyDataservice().GetParticipationCountByStateAgencyAndMonth(StateAgencyID, Month, Year)
        End Function

        ''' <summary>How many participated in the state agency in that participation month under those food classifications.</summary>
        Public Shared Function GetParticipationCountByStateMonthFoodClassifications(StateAgencyID As Integer, ParticipationMonthID As Integer, FoodClassificationIDs As List(Of Integer)) As Integer
            Return DataServicesFactory.GetFamilyDataservice().GetParticipationCountByStateMonthFoodClassifications(StateAgencyID, ParticipationMonthID, FoodClassificationIDs)
        End Function

        ''' <summary>The food classification (food package) the participation was issued under.</summary>
        Public Property FoodClassificationID As Integer

    End Class
End Namespace
