Namespace Tormevo.Model
    ''' <summary>
    ''' Nutrition Education Class Search Criteria record, as the view models read it.
    ''' </summary>
    Public Class NutritionEducationClassSearchCriteria
        Public Property ClinicID As Integer
        Public Property StartDate As Date
        Public Property EndDate As Date
        Public Property WICStaffID As Integer?
        Public Property LanguageSpokenID As Integer?
        Public Property AppointmentSlotTypeID As Integer?
        Public Property PreferredTime As TimeSlot
        Public Property SelectedDays As Integer
        Public Property IncludeOverbookingSlots As Boolean
        Public Property ParticipantID As String
        Public Property WicID As String
        Public Property FirstName As String
        Public Property IsFirstNameExact As Boolean
        Public Property LastName As String
        Public Property IsLastNameExact As Boolean
        Public Property DateOfBirth As Date
        Public Property GenericWICStaffID As Integer
        Public Property EducationTopicIDs As List(Of Integer)
        Public Property HighRisk As String
        Public Property RequiredSpecialNeedIDs As List(Of Integer)
        Public Property NotFetchClosedClass As String
        Public Property GenericStaffID As Integer
        Public Property AppointmentTypeSearchFilters As String
        Public Property Resources As String
        Public Property Groups As String
        Public Property DaysOfWeek As String
        Public Property Attendees As String
        Public Property ScheduledEventSubTypes As String
        Public Property Clinic As Clinic
        Public Property AvailableEventSubTypes As String
    End Class
End Namespace
