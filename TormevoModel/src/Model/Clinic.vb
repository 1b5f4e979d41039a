Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic record, as the view models read it.
    ''' </summary>
    Public Class Clinic
        Inherits ModelBase

        ''' <summary>
        ''' The clinic the session works in; Nothing when working at agency level.
        ''' </summary>
        Public Shared Property Current As Clinic

        Public Property AlternateId As Integer
        Public Property AppointmentTypes As List(Of AppointmentType)
        Public Property ClinicName As String
        Public Property Configuration As Object
        Public Property CurrentMailingAddress As Address
        Public Property CurrentPhysicalAddress As Address
        Public Property DefaultHoursOfOperation As List(Of ClinicDefaultHoursOfOperation)
        Public Property DisplayName As String
        Public Property FoodBenefitIssuanceAppointmentType As AppointmentType
        Public Property IsCheckedOut As Boolean
        Public Property LocalAgency As LocalAgency
        Public Property LocalAgencyID As Integer
        Public Property ReferralRadiusInMiles As String
        Public Property Telephone As Object
        Public Property WICStaffs As List(Of WICStaff)
        Public Property WorkingDays As List(Of DayOfWeek)

    End Class

End Namespace
