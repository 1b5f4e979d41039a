' Specializes Meeting with its own edit rule and a Clone that copies scalar values and clones the
' nested subtype, group, status, resource and attendee objects into a new instance.
Imports Tormevo.Model

Public Class CalendarClass
    Inherits Meeting

    Public Sub New()
    End Sub

    Public Overrides ReadOnly Property CanModifyEvent As Boolean
        Get
            ' Editable when the status ID is not 3 and the class has not ended on a day before
            ' today; a class that began last week and ends today still counts.
            Return (Status.ID <> 3 AndAlso ((StartTime.Date >= TormevoDate.Today.Date) OrElse (StartTime.Date < TormevoDate.Today.Date AndAlso Not (EndTime.Date < TormevoDate.Today.Date))))
        End Get
    End Property

    Public Overrides Function Clone() As Object

        Dim cal As New CalendarClass With {
            .ID = ID, .EventType = EventType, .[Description] = [Description],
            .StartTime = StartTime, .EndTime = EndTime, .[Subject] = [Subject],
            .GroupingID = GroupingID, .Location = Location, .SlotType = Me.SlotType,
            .CommentThreadID = Me.CommentThreadID, .IsConflictingEvent = Me.IsConflictingEvent
        }
        If Me.EventSubType IsNot Nothing Then cal.EventSubType = CType(Me.EventSubType.Clone, CalendarEventSubType)
        If Me.Group IsNot Nothing Then cal.Group = CType(Me.Group.Clone, CalendarGroup)
        ' New lists are made even when the source lists are Nothing, so the clone always has
        ' usable Resources and Attendees.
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

        If Me.Status IsNot Nothing Then cal.Status = CType(Me.Status.Clone, CalendarEventStatus)
        ' A zero Capacity is not copied, leaving the clone's Capacity at whatever a new instance
        ' starts with.
        If Me.Capacity <> 0 Then
            cal.Capacity = Me.Capacity
        End If

        Return cal
    End Function

End Class
