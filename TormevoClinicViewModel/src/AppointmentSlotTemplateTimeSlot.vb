''' <summary>
''' One time slot row of the appointment slot template screen's grids, over the model's time slot.
''' </summary>
Public Class AppointmentSlotTemplateTimeSlot
    Inherits ViewModelBase

    ''' <summary>
    ''' The wrapped model. Every property except AppointmentTypes reads through it on each call, so
    ''' later changes to the model show in the row.
    ''' </summary>
    Private m_AppointmentSlotTemplateTimeSlot As Model.AppointmentSlotTemplateTimeSlot
    ''' <summary>
    ''' Built once in the constructor. Later changes to the model's appointment type links are not
    ''' reflected here.
    ''' </summary>
    Private m_AppointmentTypes As List(Of AppointmentType)

    ''' <summary>
    ''' TimeSlot must not be Nothing, because its AppointmentTypes is read at once. If that list is
    ''' Nothing, the row gets an empty list rather than Nothing.
    ''' </summary>
    Public Sub New(TimeSlot As Model.AppointmentSlotTemplateTimeSlot)
        m_AppointmentSlotTemplateTimeSlot = TimeSlot
        ' The row lists the slot's linked appointment types as appointment type view models.
        m_AppointmentTypes = If(TimeSlot.AppointmentTypes, New List(Of Model.AppointmentSlotTemplateTimeSlotAppointmentType)).
            Select(Function(_Link) New AppointmentType(_Link.AppointmentType)).ToList()
    End Sub

    Public ReadOnly Property AppointmentSlotTemplateTimeSlotModel As Model.AppointmentSlotTemplateTimeSlot
        Get
            Return m_AppointmentSlotTemplateTimeSlot
        End Get
    End Property

    Public ReadOnly Property AppointmentTypes As List(Of AppointmentType)
        Get
            Return m_AppointmentTypes
        End Get
    End Property

    ''' <summary>
    ''' Passes the model's list through as it is, so this is Nothing whenever the model's list is
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property Languages As List(Of Model.AppointmentSlotTemplateTimeSlotLanguage)
        Get
            Return m_AppointmentSlotTemplateTimeSlot.Languages
        End Get
    End Property

    Public ReadOnly Property StartTime As TimeSpan?
        Get
            Return m_AppointmentSlotTemplateTimeSlot.StartTime
        End Get
    End Property

    Public ReadOnly Property EndTime As TimeSpan?
        Get
            Return m_AppointmentSlotTemplateTimeSlot.EndTime
        End Get
    End Property

    ''' <summary>The start as a short time of day in the current culture; empty when none is set.</summary>
    Public ReadOnly Property StartTimeDisplayValue As String
        Get
            Return TimeDisplayValue(StartTime)
        End Get
    End Property

    Public ReadOnly Property EndTimeDisplayValue As String
        Get
            ' Follows the same rule as the start time, so a missing or zero end time shows as an
            ' empty string.
            Return TimeDisplayValue(EndTime)
        End Get
    End Property

    ''' <summary>
    ''' Adds the span to the default DateTime, which is midnight, and formats only the time of day.
    ''' For example, 13:30 shows as "1:30 PM" under en-US. A span of a day or more wraps, so 25
    ''' hours shows as "1:00 AM". Nothing, zero (midnight) and negative spans all give an empty
    ''' string.
    ''' </summary>
    Private Shared Function TimeDisplayValue(Time As TimeSpan?) As String
        If Time.HasValue AndAlso Time.Value.Ticks > 0 Then
            Return New DateTime().Add(Time.Value).ToShortTimeString()
        End If
        Return String.Empty
    End Function

    Public ReadOnly Property IsOverBookingSlot As Boolean
        Get
            Return m_AppointmentSlotTemplateTimeSlot.IsOverbookingSlot
        End Get
    End Property

    Public ReadOnly Property NumberOfConcurrencySlots As Integer?
        Get
            Return m_AppointmentSlotTemplateTimeSlot.NumberOfConcurrencySlots
        End Get
    End Property

    Public ReadOnly Property NumberOfOpenAccessSlots As Integer?
        Get
            Return m_AppointmentSlotTemplateTimeSlot.NumberOfOpenAccessSlots
        End Get
    End Property

    Public ReadOnly Property NumberOfOverBookingSlots As Integer?
        Get
            Return m_AppointmentSlotTemplateTimeSlot.NumberOfOverBookingSlots
        End Get
    End Property

    Public ReadOnly Property PercentageOfOpenAccess As Integer?
        Get
            Return m_AppointmentSlotTemplateTimeSlot.PercentageOfOpenAccess
        End Get
    End Property

    Public ReadOnly Property CanBeBookedOnline As Boolean
        Get
            Return m_AppointmentSlotTemplateTimeSlot.CanBeBookedOnline
        End Get
    End Property

End Class
