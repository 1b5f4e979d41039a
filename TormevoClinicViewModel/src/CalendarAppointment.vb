' Extends the calendar event with walk-in, slot and made-type values, each setter storing its
' value and then raising a property-change notification under that property's name. Two read-only
' checks compare the start and end times with TormevoDate's current date and time to decide
' whether the appointment is over and whether it may still be edited. Clone builds a new
' appointment that copies the scalar values and holds its own cloned child objects and lists.
Imports Tormevo.Model

Public Class CalendarAppointment
    Inherits CalendarEvent

    Public Sub New()
    End Sub

    Public Sub New(Instance As CalendarEvent)
        ' Hands the existing event to the base constructor; the walk-in, slot and made-type fields
        ' keep their defaults.
        MyBase.New(Instance)
    End Sub

    Private m_CalendarEventMadeType As CalendarEventMadeType
    Private m_IsWalkIn As Boolean
    Private m_SlotID As Integer

    Public Property CalendarEventMadeType As CalendarEventMadeType
        Get
            Return m_CalendarEventMadeType
        End Get
        Set(value As CalendarEventMadeType)
            m_CalendarEventMadeType = value
            RaisePropertyChanged("CalendarEventMadeType")
        End Set
    End Property

    Public Property IsWalkIn As Boolean
        Get
            Return m_IsWalkIn
        End Get
        Set(value As Boolean)
            m_IsWalkIn = value
            RaisePropertyChanged("IsWalkIn")
        End Set
    End Property

    Public Property SlotID As Integer
        Get
            Return m_SlotID
        End Get
        Set(value As Integer)
            m_SlotID = value
            RaisePropertyChanged("SlotID")
        End Set
    End Property

    Public ReadOnly Property IsPastEvent As Boolean
        Get
            ' Past when the end date is before today, or when the end is today but earlier than
            ' the current time of day; e.g. an appointment ending today at 09:00, checked at
            ' 10:00, gives True.
            Return EndTime.Date < TormevoDate.Today.Date OrElse
                   EndTime.Date = TormevoDate.Today.Date AndAlso EndTime.TimeOfDay < TormevoDate.TimeOfDay()
        End Get
    End Property

    Public Overrides ReadOnly Property CanModifyEvent As Boolean
        Get
            ' Cancelled appointments are locked; otherwise any appointment not fully ended before
            ' today stays editable, e.g. one that started yesterday and ends today is allowed, one
            ' that ended yesterday is not.
            Return (Status.ID <> CalendarEventStatuses.CANCELLED AndAlso
                 ((StartTime.Date >= TormevoDate.Today.Date) OrElse
                 (StartTime.Date < TormevoDate.Today.Date AndAlso Not (EndTime.Date < TormevoDate.Today.Date))))
        End Get
    End Property

    Public Overrides Function Clone() As Object

        Dim cal As New CalendarAppointment With {
            .ID = ID, .EventType = EventType, .[Description] = [Description],
            .StartTime = StartTime, .EndTime = EndTime, .[Subject] = [Subject],
            .GroupingID = GroupingID, .IsWalkIn = IsWalkIn, .Location = Location, .SlotID = SlotID,
            .SlotType = Me.SlotType, .CommentThreadID = Me.CommentThreadID, .IsConflictingEvent = Me.IsConflictingEvent
        }
        If Me.EventSubType IsNot Nothing Then cal.EventSubType = CType(Me.EventSubType.Clone, CalendarEventSubType)
        If Me.Group IsNot Nothing Then cal.Group = CType(Me.Group.Clone, CalendarGroup)
        ' Both lists are always replaced with new ones, so a clone never has Nothing for Resources
        ' or Attendees even when the source does.
        cal.Resources = New List(Of CalendarResource)
        If Me.Resources IsNot Nothing Then
            For Each eRes As CalendarResource In Me.Resources
                cal.Resources.Add(CType(eRes.Clone, CalendarResource))
            Next
        End If
        cal.Attendees = New List(Of CalendarContact)
        If Me.Attendees IsNot Nothing Then
            For Each eRes As CalendarContact In Me.Attendees
                cal.Attendees.Add(CType(eRes.Clone, CalendarContact))
            Next
        End If

        If Me.CalendarEventMadeType IsNot Nothing Then cal.CalendarEventMadeType = CType(Me.CalendarEventMadeType.Clone, CalendarEventMadeType)
        If Me.Status IsNot Nothing Then cal.Status = CType(Me.Status.Clone, CalendarEventStatus)

        Return cal
    End Function

End Class
