' Provides a calendar event that adds volunteer capacity, overbooking capacity and a vendor-header
' flag. Its Clone makes a deep copy. Plain fields are copied. Subtype, group and status are cloned
' when present, and resources and attendees are cloned item by item into new lists.
Option Strict On
Public Class Meeting
    Inherits CalendarEvent


    Public Overrides Function Clone() As Object
        Dim toReturn As New Meeting() With
            {.ID = Me.ID,
             .EventType = Me.EventType,
             .Description = Me.Description,
             .StartTime = Me.StartTime,
             .EndTime = Me.EndTime,
             .Subject = Me.Subject,
             .GroupingID = Me.GroupingID,
             .Location = Me.Location,
             .CommentThreadID = Me.CommentThreadID,
             .IsConflictingEvent = Me.IsConflictingEvent
            }
        ' Nested objects that are Nothing in the source keep the copy's default value.
        If (Me.EventSubType IsNot Nothing) Then
            toReturn.EventSubType = DirectCast(Me.EventSubType.Clone(), CalendarEventSubType)
        End If
        If (Me.Group IsNot Nothing) Then
            toReturn.Group = DirectCast(Me.Group.Clone(), CalendarGroup)
        End If
        ' The copy always gets a fresh list, even when the source list is Nothing, so a clone
        ' never has Nothing for Resources or Attendees.
        toReturn.Resources = New List(Of CalendarResource)
        If (Me.Resources IsNot Nothing) Then
            For Each resource As CalendarResource In Me.Resources
                toReturn.Resources.Add(DirectCast(resource.Clone(), CalendarResource))
            Next
        End If
        toReturn.Attendees = New List(Of CalendarContact)
        If (Me.Attendees IsNot Nothing) Then
            For Each attendee As CalendarContact In Me.Attendees
                toReturn.Attendees.Add(DirectCast(attendee.Clone(), CalendarContact))
            Next
        End If
        If (Me.Status IsNot Nothing) Then
            toReturn.Status = DirectCast(Me.Status.Clone(), CalendarEventStatus)
        End If
        ' A capacity of 0 is not assigned. A new Meeting's Capacity already defaults to 0, so the
        ' copy ends up with the same value.
        If (Me.Capacity = 0) Then
        Else
            toReturn.Capacity = Me.Capacity
        End If
        toReturn.OverbookingCapacity = Me.OverbookingCapacity
        toReturn.DoNotShowVendorHeader = Me.DoNotShowVendorHeader
        Return toReturn
    End Function

    ''' <summary>
    ''' The maximum volunteers for a meeting
    ''' </summary>
    Public Property Capacity As Int32

    ''' <summary>
    ''' The maximum OverbookingCapacity for a meeting
    ''' </summary>
    Public Property OverbookingCapacity As Int32

    Public Property DoNotShowVendorHeader As Boolean
End Class
