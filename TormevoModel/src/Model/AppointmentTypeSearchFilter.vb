Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment type search filter record, as the view models read it.
    ''' </summary>
    Public Class AppointmentTypeSearchFilter
        Inherits ModelBase

        Public Property AppointmentTimes As List(Of Object)
        Public Property AppointmentTypeID As Integer
        Public Property AppointmentTypes As List(Of AppointmentType)
        Public Property ExpectedAppointmentTime As Date
        Public Property FamilyWICID As Integer
        Public Property HasError As Boolean
        Public Property IsHighRisk As Boolean
        Public Property IsSelected As Boolean
        Public Property IsSystemSuggested As Boolean
        Public Property IsSystemSuggestedNutritionEducationIndividual As Boolean
        Public Property NumberOfAppointments As List(Of Appointment)
        Public Property ReloadAppointmentTypeSearchFilterOptionsForDifferentClinic As Clinic
        Public Property SelectedAppointmentTime As Date
        Public Property SelectedAppointmentType As Object
        Public Property SelectedIndividual As Individual
        Public Property SpecialNeedsInfo As String

    End Class

End Namespace
