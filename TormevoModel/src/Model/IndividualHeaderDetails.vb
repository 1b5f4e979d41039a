Namespace Tormevo.Model
    ''' <summary>
    ''' Individual Header Details record, as the view models read it.
    ''' </summary>
    Public Class IndividualHeaderDetails
        Public Property Status As WicStatus
        Public Property NextFoodIssuanceDate As Date?
        Public Property CertificationPeriod As Integer
        Public Property FoodIssuanceStatus As List(Of IndividualFutureIssuanceStatus)
        Public Property IsCertified As Boolean
        Public Property IsHighRisk As Boolean
        Public Property CertificationStartDate As Date?
        Public Property CertificationEndDate As Date?
        ''' <summary>When the individual's next appointment is (date and start time), as the banner shows it; Nothing when none is scheduled.</summary>
        Public Property NextScheduledAppointment As String
        Public Property LinkedIndividuals As List(Of DuplicateIndividualLink)
        Public Property IndividualID As Integer
        Public Sub New()
        End Sub

        ''' <summary>
        ''' The details of that individual of that family as stored: WIC status, the latest
        ''' certification, the next scheduled appointment and the active duplicate links.
        ''' </summary>
        Public Sub New(IndividualID As Integer, FamilyID As Integer)
            Me.IndividualID = IndividualID
            Dim individual As Individual = Family.GetIndividual(IndividualID)
            If individual Is Nothing Then Return
            individual.ResetCertificationStatus(WICStatusChangeAction.LevelOfCareChange)
            Status = individual.WicStatus
            IsCertified = individual.IsCertified
            Dim recent = individual.GetRecentCertificationDetails()
            If recent IsNot Nothing Then
                CertificationStartDate = recent.StartDate
                CertificationEndDate = recent.EndDate
                IsHighRisk = recent.IsHighRisk
            End If
            Dim nextAppointment As Appointment = If(DataServicesFactory.GetFamilyDataservice().GetScheduledAppointmentsForFamily(FamilyID), New List(Of Appointment)) _
                .Where(Function(a) a.IndividualID = IndividualID AndAlso Not a.IsCancelled AndAlso a.ScheduledDate.Date >= TormevoDate.Today.Date) _
                .OrderBy(Function(a) a.ScheduledDate).ThenBy(Function(a) a.ScheduledStartTime).FirstOrDefault()
            If nextAppointment IsNot Nothing Then
                NextScheduledAppointment = nextAppointment.ScheduledDate.ToShortDateString() & " " & Date.Today.Add(nextAppointment.ScheduledStartTime).ToShortTimeString()
            End If
            LinkedIndividuals = DataServicesFactory.GetFamilyDataservice().GetDuplicateIndividualLinksByIndividualID(IndividualID, True)
        End Sub

    End Class
End Namespace
