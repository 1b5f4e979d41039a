Namespace Tormevo.Model

    ''' <summary>
    ''' One calendar entry of the appointments export: an appointment, a staff event or a
    ''' nutrition education class of a clinic, with the day, hours, title, place and people of it.
    ''' </summary>
    Public Class AppointmentICSExport
        Inherits ModelBase

        ''' <summary>The export kind of the entry: 1 appointment, 2 staff event, 4 nutrition education class.</summary>
        Public Property ExportTypeID As Integer
        Public Property ScheduledDate As Date
        Public Property ScheduledStartTime As TimeSpan
        Public Property ScheduledEndTime As TimeSpan
        Public Property Title As String
        Public Property Location As String
        ''' <summary>The staff member the entry belongs to (the organizer of the calendar event).</summary>
        Public Property OrganizerName As String
        ''' <summary>The participants or other staff of the entry.</summary>
        Public Property AttendeeNames As List(Of String)

        ''' <summary>
        ''' The entries of the clinic between StartDate and EndDate (inclusive) of the kinds whose
        ''' bits are set in ExportType (1 appointments, 2 staff events, 4 nutrition education
        ''' classes), only those of the staff member when WicStaffID is given.
        ''' </summary>
        Public Shared Function GetAppointmentsForExport(ExportType As Integer, ClinicID As Integer, WicStaffID As Integer?, StartDate As Date, EndDate As Date) As List(Of AppointmentICSExport)
            Return DataServicesFactory.GetAppointmentDataService().GetAppointmentsForExport(ExportType, ClinicID, WicStaffID, StartDate, EndDate)
        End Function

        ''' <summary>
        ''' The calendar (ICS) of one entry, through the framework's calendar export.
        ''' </summary>
        Public Shared Function GetCalanderEvent(Export As AppointmentICSExport) As Global.Tormevo.Framework.AppointmentExport.ICSCalendar
            Dim attendees As New List(Of Global.Tormevo.Framework.AppointmentExport.ICSAttendee)
            If Not String.IsNullOrEmpty(Export.OrganizerName) Then
                attendees.Add(New Global.Tormevo.Framework.AppointmentExport.ICSAttendee With {.Name = Export.OrganizerName, .Role = Global.Tormevo.Framework.AppointmentExport.ICSAttendeeRole.OrganizerAttendee})
            End If
            For Each _Name In If(Export.AttendeeNames, New List(Of String))
                attendees.Add(New Global.Tormevo.Framework.AppointmentExport.ICSAttendee With {.Name = _Name, .Role = Global.Tormevo.Framework.AppointmentExport.ICSAttendeeRole.RequiredAttendee})
            Next
            Dim calendarEvent As New Global.Tormevo.Framework.AppointmentExport.ICSEvent With {
                .Uid = Export.ExportTypeID & "-" & Export.ID,
                .DateTimeStamp = Export.ScheduledDate,
                .StartTime = Export.ScheduledStartTime,
                .EndTime = Export.ScheduledEndTime,
                .Summary = Export.Title,
                .Location = Export.Location,
                .Attendees = attendees}
            Return New Global.Tormevo.Framework.AppointmentExport.ICSCalendar With {.CalEvent = calendarEvent}
        End Function

    End Class

End Namespace
