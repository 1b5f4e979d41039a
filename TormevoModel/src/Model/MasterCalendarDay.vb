Namespace Tormevo.Model
    ''' <summary>
    ''' Master Calendar Day record, as the view models read it.
    ''' </summary>
    Public Class MasterCalendarDay
        Inherits ModelBase

        Public Shared Function GetTemplateApplieds(CurrentClinicID As Integer) As List(Of TemplateApplied)
            Return DataServicesFactory.GetAppointmentDataService().GetTemplateApplieds(CurrentClinicID)
        End Function

        Public Shared Function CheckIfWeCanApplyTemplateOnSelectedDates(CurrentClinicID As Integer, TemplateType As Integer) As Boolean
            Return DataServicesFactory.GetAppointmentDataService().CheckIfWeCanApplyTemplateOnSelectedDates(CurrentClinicID, TemplateType)
        End Function

        Public Property Appointments As List(Of Appointment)

        Public Property ScheduledDate As Date

        Public Property IsWithinOpenAccessWindow As Boolean

        ''' <summary>The clinic whose calendar day it is.</summary>
        Public Property ClinicID As Integer

        ''' <summary>The day's master calendar slots (the availability searches fill them).</summary>
        Public Property MasterCalendarSlots As List(Of MasterCalendarSlot)

    End Class
End Namespace
