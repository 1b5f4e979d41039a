Namespace Tormevo.Model
    ''' <summary>
    ''' Individual Header Details record, as the view models read it.
    ''' </summary>
    Public Class IndividualHeaderDetails
        Public Property Status As WicStatus
        Public Property NextFoodIssuanceDate As Date?
        Public Property CertificationPeriod As Integer
        Public Property FoodIssuanceStatus As String
        Public Property IsCertified As Boolean
        Public Property IsHighRisk As Boolean
        Public Property CertificationStartDate As Date
        Public Property CertificationEndDate As Date
        Public Property NextScheduledAppointment As Appointment
        Public Property LinkedIndividuals As String
        Public Property IndividualID As Integer
    End Class
End Namespace
