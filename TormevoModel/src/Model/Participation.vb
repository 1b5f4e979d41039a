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


        ''' <summary>
        ''' A participant counts once a month: each new participation whose individual already has one
        ''' in that participation month (on record, or earlier in the list) is marked disregarded.
        ''' </summary>
        Public Shared Sub DisregardSecondParticipationInMonth(NewParticipations As IList(Of DelayedSignatureParticipation), CurrentParticipations As IList(Of Participation))
            If NewParticipations Is Nothing Then Return
            Dim counted As New HashSet(Of Tuple(Of Integer, Integer))
            For Each p In If(CurrentParticipations, New List(Of Participation)).Where(Function(c) c IsNot Nothing AndAlso Not c.IsDeleted AndAlso Not c.IsDisregarded)
                counted.Add(Tuple.Create(p.IndividualID, p.ParticipationMonthID))
            Next
            For Each p In NewParticipations.Where(Function(n) n IsNot Nothing AndAlso Not n.IsDeleted)
                If Not counted.Add(Tuple.Create(p.IndividualID, p.ParticipationMonthID)) Then p.IsDisregarded = True
            Next
        End Sub

        ''' <summary>Whether benefits last used on that day come before the certification starts (then they count in the next month).</summary>
        Public Shared Function DetermineIfParticipationPreceedsCertification(Individual As Individual, Certification As Certification, LastDayToUse As Date) As Boolean
            Return Certification IsNot Nothing AndAlso LastDayToUse.Date < Certification.StartDate.Date
        End Function

        ''' <summary>The county of the family's physical address, else of its mailing address, else the default.</summary>
        Public Shared Function DetermineCountyID(Family As Family, DefaultCountyID As Integer) As Integer
            If Family Is Nothing Then Return DefaultCountyID
            If Family.PhysicalAddress IsNot Nothing AndAlso Family.PhysicalAddress.CountyID.HasValue Then Return Family.PhysicalAddress.CountyID.Value
            If Family.MailingAddress IsNot Nothing AndAlso Family.MailingAddress.CountyID.HasValue Then Return Family.MailingAddress.CountyID.Value
            Return DefaultCountyID
        End Function

        ''' <summary>Whether the participant takes part in Medicaid (has a Medicaid number).</summary>
        Public Shared Function DetermineMedicaid(Individual As Individual, Certification As Certification, Family As Family) As Boolean
            Return Individual IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(Individual.MedicaidNumber)
        End Function

    End Class
End Namespace
