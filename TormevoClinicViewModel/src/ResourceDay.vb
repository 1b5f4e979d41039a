''' <summary>
''' Represents a calendar day that belongs to one resource, adding a parent CalendarResource and a
''' deep Clone to CalendarDay. The Resource getter creates an empty resource on demand, so
''' ResourceID and Clone always have one to read. IsHidden is fixed to False.
''' </summary>
Public Class ResourceDay
    Inherits CalendarDay
    Implements IResourceDay
    Private m_Resource As CalendarResource
    ''' <summary>
    ''' gets/sets the parent resource
    ''' </summary>
    Public Shadows Property Resource As CalendarResource Implements IResourceDay.Resource
        Get
            ' Creating the resource on first read does not raise PropertyChanged; only the setter
            ' raises it.
            If m_Resource Is Nothing Then
                m_Resource = New CalendarResource
            End If
            Return m_Resource
        End Get
        Set(value As CalendarResource)
            m_Resource = value
            RaisePropertyChanged("Resource")
        End Set
    End Property

    ''' <summary>
    ''' The ID of the day's resource.
    ''' </summary>
    Public ReadOnly Property ResourceID As Integer Implements IResourceDay.ResourceID
        Get
            Return Resource.ID
        End Get
    End Property

    ''' <summary>
    ''' The setter ignores its value, so any assignment, including the one in Clone, leaves the day
    ''' visible.
    ''' </summary>
    Public Overrides Property IsHidden As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)
        End Set
    End Property

    Public Overloads Function Clone() As Object
        Dim clonedRD As New ResourceDay With {.Date = Me.Date, .Description = Description, .Group = DirectCast(Group.Clone, CalendarGroup), .ParentID = ParentID, .IsBlockedDay = IsBlockedDay, .IsConflictingDay = IsConflictingDay, .IsHidden = IsHidden, .IsHoliday = IsHoliday}
        ' New lists are created even when the source list is Nothing, so the clone of a day
        ' without slots gets an empty list instead of Nothing.
        clonedRD.TimeSlots = New List(Of TimeSlot)
        If TimeSlots IsNot Nothing Then
            For Each sl In TimeSlots
                clonedRD.TimeSlots.Add(DirectCast(sl.Clone, TimeSlot))
            Next
        End If
        clonedRD.ScheduledEvents = New List(Of ICalendarEvent)
        If ScheduledEvents IsNot Nothing Then
            For Each ce In ScheduledEvents
                ' Each event is cast to ICloneable at run time, so an event type that does not
                ' implement it throws InvalidCastException here.
                clonedRD.ScheduledEvents.Add(DirectCast(DirectCast(ce, ICloneable).Clone, ICalendarEvent))
            Next
        End If
        clonedRD.BlockedTimes = New List(Of BlockedTime)
        If BlockedTimes IsNot Nothing Then
            For Each bt In BlockedTimes
                clonedRD.BlockedTimes.Add(DirectCast(bt.Clone, BlockedTime))
            Next
        End If

        ' Reading Resource creates an empty one on the source day if none was set, so the clone
        ' always receives its own resource copy.
        If Resource IsNot Nothing Then
            clonedRD.Resource = DirectCast(Resource.Clone, CalendarResource)
        End If
        Return clonedRD
    End Function


End Class
