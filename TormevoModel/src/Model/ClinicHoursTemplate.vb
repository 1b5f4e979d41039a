Namespace Tormevo.Model

    ''' <summary>
    ''' A clinic's hours of operation, kept as a single-day or week template of time slots.
    ''' </summary>
    Public Class ClinicHoursTemplate
        Inherits ModelBase

        Public Property AppointmentTemplateDurationType As AppointmentModule.AppointmentTemplateDurationType
        Public Property AppointmentTemplateDurationTypeID As Integer
        Public Property Clinic As Clinic
        Public Property ClinicHoursTemplateTimeSlots As New List(Of ClinicHoursTemplateTimeSlot)
        Public Property CommentThreadID As Integer?
        Public Property Description As String
        Public Property IsEnabled As Boolean
        Public Property Name As String

        Public Sub AddClinicHoursTemplateTimeSlots(TimeSlots As List(Of ClinicHoursTemplateTimeSlot))
            If ClinicHoursTemplateTimeSlots Is Nothing Then ClinicHoursTemplateTimeSlots = New List(Of ClinicHoursTemplateTimeSlot)()
            ClinicHoursTemplateTimeSlots.AddRange(TimeSlots)
        End Sub

        ''' <summary>The saved time slots of this template.</summary>
        Public Function LoadCurrentClinicHoursTemplateTimeSlots() As List(Of ClinicHoursTemplateTimeSlot)
            Return DataServicesFactory.GetAppointmentDataService().GetClinicHoursTemplateTimeSlots(ID)
        End Function

        ''' <summary>
        ''' Saves the template and its slots; fills TimeSlotIDs with the slots' IDs in the order of
        ''' ClinicHoursTemplateTimeSlots and returns the template's ID.
        ''' </summary>
        Public Function AddOrUpdateClinicHoursTemplate(TimeSlotIDs As List(Of Integer)) As Integer
            Dim ids As List(Of Integer) = DataServicesFactory.GetAppointmentDataService().AddOrUpdateClinicHoursTemplate(Me)
            TimeSlotIDs.AddRange(ids.Skip(1))
            Return ids(0)
        End Function

    End Class

End Namespace
