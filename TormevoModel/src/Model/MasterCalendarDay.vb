Namespace Tormevo.Model
    ''' <summary>
    ''' Master Calendar Day record, as the view models read it.
    ''' </summary>
    Public Class MasterCalendarDay
        Inherits ModelBase

        Public Shared Function GetTemplateApplieds(CurrentClinicID As Integer) As List(Of TemplateApplied)
            Return DataServicesFactory.GetAppointmentDataService().GetTemplateApplieds(CurrentClinicID)
        End Function

        ''' <summary>
        ''' One entry per selected date: what stands in the way of applying the template there
        ''' (the clinic's booked appointments and classes of that day).
        ''' </summary>
        Public Shared Function CheckIfWeCanApplyTemplateOnSelectedDates(CurrentClinicID As Integer, TemplateType As AppointmentModule.TemplateType, DurationType As AppointmentModule.AppointmentTemplateDurationType, TemplateID As Integer, StartDate As Date, EndDate As Date, SelectedDates As List(Of Date), IsPreview As Boolean) As List(Of MasterCalendarConflict)
            Return DataServicesFactory.GetAppointmentDataService().CheckIfWeCanApplyTemplateOnSelectedDates(CurrentClinicID, TemplateType, DurationType, TemplateID, StartDate, EndDate, SelectedDates, IsPreview)
        End Function

        Public Property Appointments As List(Of Appointment)

        Public Property ScheduledDate As Date

        Public Property IsWithinOpenAccessWindow As Boolean

        ''' <summary>The clinic whose calendar day it is.</summary>
        Public Property ClinicID As Integer

        ''' <summary>The day's master calendar slots (the availability searches fill them).</summary>
        Public Property MasterCalendarSlots As List(Of MasterCalendarSlot)


        ''' <summary>
        ''' Applies a template to its dates (Applied.TemplateAppliedDates) and keeps the record in
        ''' the clinic's apply history; returns its ID.
        ''' </summary>
        Public Shared Function ApplyTemplateOnSelectedDates(Applied As TemplateApplied) As Integer
            Return DataServicesFactory.GetAppointmentDataService().ApplyTemplateOnSelectedDates(Applied)
        End Function
    End Class
End Namespace
