' SummaryDay represents a tree of summary days, each holding resource days, and builds combined
' views by flattening itself and all of its descendants. These views are the IDs, resources, time
' slots, scheduled events, blocked times and event subtypes. Collection change handlers push this
' day's parent ID, group and flags into its resource days. They also raise ItemsChangedEvent,
' which each parent re-raises, so one change climbs to the root. Assigning ResourceDays or
' ChildSummaryDays removes and re-adds the handlers before syncing, so each collection is
' subscribed only once.
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Linq
Imports Tormevo.Framework

Public Class SummaryDay
    Inherits CalendarDay
    Implements ICalendarSummary

    Public Sub New()
        MyBase.New()
        ' Assigning through the property rather than the field raises the ID change notification
        ' for the new Guid.
        m_ID = Guid.Empty : ID = Guid.NewGuid()
    End Sub

    Public ReadOnly Property IDs As IList(Of Guid)
        Get
            ' Distinct drops repeats when the same summary day is reached more than once in the
            ' tree.
            Return Me.SummaryDaysWithAllChildren.Select(Function(x) x.ID).Distinct.ToList()
        End Get
    End Property

    Public ReadOnly Property EventTypes As IList(Of CalendarEventType)
        Get
            ' Only time slots that have a subtype count, across this day and every descendant.
            Return Me.ResourceDaysWithAllChildren.SelectMany(Function(d) d.TimeSlots.Where(Function(e) e.EventSubType IsNot Nothing).Select(Function(e) e.EventSubType.EventType)).Distinct.ToList()
        End Get
    End Property

    ''' <summary>
    ''' Gets or set the Unique ID of this Day
    ''' </summary>
    Public Property ID As Guid Implements ICalendarSummary.ID
        Set(value As Guid)
            m_ID = value
            RaisePropertyChanged("ID")
        End Set
        Get
            Return m_ID
        End Get
    End Property

    Public Overridable Property ResourceDays As ThreadSafeObservableCollection(Of IResourceDay) Implements ICalendarSummary.ResourceDays
        Get
            ' The collection is created on first read, and its handler is added only then.
            If m_ResourceDays Is Nothing Then
                m_ResourceDays = New ThreadSafeObservableCollection(Of IResourceDay)
                AddHandler m_ResourceDays.CollectionChanged, AddressOf OnItemsChanged
            End If
            ' Every read re-syncs each resource day, so even a plain get writes ParentID, Group
            ' and the flags onto the contained days.
            For Each d As IResourceDay In m_ResourceDays
                SyncCalendarDay(d)
            Next

            Return m_ResourceDays
        End Get
        Set(value As ThreadSafeObservableCollection(Of IResourceDay))
            m_ResourceDays = value
            ' The handler is removed and then added, so assigning the same collection again does
            ' not subscribe it twice. The value must be a collection, since there is no Nothing
            ' branch here.
            RemoveHandler m_ResourceDays.CollectionChanged, AddressOf OnItemsChanged
            AddHandler m_ResourceDays.CollectionChanged, AddressOf OnItemsChanged

            For Each d In m_ResourceDays
                SyncCalendarDay(d)
            Next

            RaisePropertyChanged()

            RaiseEvent ItemsChangedEvent()
        End Set
    End Property

    Public Overridable Property ChildSummaryDays As ThreadSafeObservableCollection(Of ICalendarSummary) Implements ICalendarSummary.ChildSummaryDays
        Get
            If m_ChildSummaryDays Is Nothing Then
                m_ChildSummaryDays = New ThreadSafeObservableCollection(Of ICalendarSummary)
                AddHandler m_ChildSummaryDays.CollectionChanged, AddressOf OnSummaryDayItemsChanged
            End If

            ' Each read re-parents any child whose ParentID differs from this day's ID in string
            ' form.
            For Each d In m_ChildSummaryDays.Where(Function(x) x.ParentID <> ID.ToString)
                d.ParentID = ID.ToString
            Next

            Return m_ChildSummaryDays
        End Get
        Set(value As ThreadSafeObservableCollection(Of ICalendarSummary))
            ' Nothing becomes an empty, subscribed collection, so later reads and the recursive
            ' properties never meet Nothing.
            If value Is Nothing Then
                m_ChildSummaryDays = New ThreadSafeObservableCollection(Of ICalendarSummary)
                AddHandler m_ChildSummaryDays.CollectionChanged, AddressOf OnSummaryDayItemsChanged
            Else
                m_ChildSummaryDays = value
                RemoveHandler m_ChildSummaryDays.CollectionChanged, AddressOf OnSummaryDayItemsChanged
                AddHandler m_ChildSummaryDays.CollectionChanged, AddressOf OnSummaryDayItemsChanged

                For Each d In m_ChildSummaryDays.Where(Function(x) x.ParentID <> ID.ToString)
                    d.ParentID = ID.ToString
                Next

                ' Subscribing to each child's ItemsChangedEvent lets changes deep in the tree
                ' bubble up through OnChildSummaryDaysChanged.
                For Each d In m_ChildSummaryDays
                    RemoveHandler d.ItemsChangedEvent, AddressOf OnChildSummaryDaysChanged
                    AddHandler d.ItemsChangedEvent, AddressOf OnChildSummaryDaysChanged
                Next
            End If
            RaisePropertyChanged()

            RaiseItemsChanged()
        End Set
    End Property

    Public ReadOnly Property ResourceDaysWithAllChildren As IList(Of IResourceDay) Implements ICalendarSummary.ResourceDaysWithAllChildren
        Get
            Return Me.SummaryDaysWithAllChildren().SelectMany(Function(d) d.ResourceDays.ToList).ToList
        End Get
    End Property

    Public ReadOnly Property SummaryDaysWithAllChildren As IList(Of ICalendarSummary) Implements ICalendarSummary.SummaryDaysWithAllChildren
        Get
            ' The flattening is pre-order. For A with children B (which has child C) and D, it
            ' yields A, B, C, D.
            Return New List(Of ICalendarSummary) From {Me}.Concat(ChildSummaryDays.SelectMany(Function(d) d.SummaryDaysWithAllChildren)).ToList
        End Get
    End Property

    ''' <summary>
    ''' Gets a list of resources that were scheduled on this day date
    ''' </summary>
    Public ReadOnly Property Resources As IList(Of CalendarResource) Implements ICalendarSummary.Resources
        Get
            Return ResourceDaysWithAllChildren.Select(Function(d) d.Resource).Distinct.ToList
        End Get
    End Property

    Public Overrides Property Group() As CalendarGroup
        Get
            ' A group is created on first read, so callers such as Clone and SyncCalendarDay get a
            ' value.
            If MyBase.Group Is Nothing Then MyBase.Group = New CalendarGroup
            Return MyBase.Group
        End Get
        Set(value As CalendarGroup)
            MyBase.Group = value
            ' Reading ResourceDays first syncs each day to the shared group. ForAll then gives
            ' each day its own clone, in no fixed order.
            ResourceDays.AsParallel.ForAll(Sub(d) d.Group = DirectCast(value.Clone, CalendarGroup))
        End Set
    End Property

    Public Overrides Property TimeSlots() As IList(Of TimeSlot)
        Get
            ' The setter ignores its value. Slots whose subtype is named "General Availability"
            ' are dropped, while slots with no subtype are kept.
            Return ResourceDaysWithAllChildren.SelectMany(Function(_ResourceDay) _ResourceDay.TimeSlots).Where(Function(_TS) _TS.EventSubType Is Nothing OrElse _TS.EventSubType.Name <> "General Availability").ToList
        End Get
        Set(value As IList(Of TimeSlot))

        End Set
    End Property

    Public Overrides ReadOnly Property AvailableTimeSlots() As IEnumerable(Of TimeSlot)
        Get
            ' The result is not materialized, so each enumeration walks the whole tree again.
            Return ResourceDaysWithAllChildren.SelectMany(Function(d) (d.AvailableTimeSlots)).Where(Function(_TS) _TS.EventSubType Is Nothing OrElse _TS.EventSubType.Name <> "General Availability")
        End Get
    End Property

    Public Overrides Property ScheduledEvents() As IList(Of ICalendarEvent)
        Get
            ' A CalendarEvent instance serves as the equality comparer, so an event reached
            ' through two resource days is listed once.
            Return ResourceDaysWithAllChildren.SelectMany(Function(_ResourceDay) _ResourceDay.ScheduledEvents).Distinct(New CalendarEvent).ToList()
        End Get
        Set(value As IList(Of ICalendarEvent))

        End Set
    End Property

    Public Overrides Property BlockedTimes() As IList(Of BlockedTime)
        Get
            Dim BT As BlockedTime


            ' The result holds only the times blocked on every resource day. Each
            ' ResourceDaysWithAllChildren access rebuilds the flattened list.
            If ResourceDaysWithAllChildren.Count = 0 Then
                Return New List(Of BlockedTime)
            ElseIf ResourceDaysWithAllChildren.Count = 1 Then
                ' A single resource day's own list is returned as is, not a merged copy.
                Return ResourceDaysWithAllChildren(0).BlockedTimes
            ElseIf ResourceDaysWithAllChildren(0).BlockedTimes.Count = 0 Then
                Return New List(Of BlockedTime)

            Else
                Dim ChildBlockedTimeLists As New List(Of BlockedTime)
                Dim tmpList As New List(Of BlockedTime)


                ' The running result starts as clones of the first day's blocks, so the
                ' intersection never edits the source objects.
                For Each BT In ResourceDaysWithAllChildren(0).BlockedTimes
                    ChildBlockedTimeLists.Add(BT.Clone)
                Next

                Dim ResourceDayBlockedTimes As IEnumerable(Of IList(Of BlockedTime)) = ResourceDaysWithAllChildren.Select(Function(d) (d.BlockedTimes))
                Dim DiffBlockedTimes As IList(Of BlockedTime)
                Dim DiffBlockedTime As BlockedTime

                ' Each day's blocks, including the first day's, are intersected with the running
                ' result. That result is snapshotted into tmpList and rebuilt from scratch.
                For Each DiffBlockedTimes In ResourceDayBlockedTimes
                    tmpList.Clear()
                    For Each DiffBlockedTime In ChildBlockedTimeLists
                        tmpList.Add(DiffBlockedTime.Clone)
                    Next
                    ChildBlockedTimeLists.Clear()

                    For Each BT In DiffBlockedTimes
                        For Each tmpBT As BlockedTime In tmpList
                            ' A running block that starts at or before BT and reaches past BT's
                            ' start gives BT.Start up to the earlier end. For example, running
                            ' 9:00–12:00 against day blocks 10:00–11:00 and 11:30–13:00 gives
                            ' 10:00–11:00 and 11:30–12:00.
                            If tmpBT.StartTime <= BT.StartTime And tmpBT.EndTime > BT.StartTime Then
                                ChildBlockedTimeLists.Add(New BlockedTime With {.StartTime = BT.StartTime, .EndTime = IIf(tmpBT.EndTime > BT.EndTime, BT.EndTime, tmpBT.EndTime)})
                            ElseIf tmpBT.StartTime < BT.EndTime And tmpBT.EndTime > BT.StartTime Then
                                ChildBlockedTimeLists.Add(New BlockedTime With {.StartTime = tmpBT.StartTime, .EndTime = IIf(tmpBT.EndTime > BT.EndTime, BT.EndTime, tmpBT.EndTime)})
                            End If
                        Next
                    Next
                Next


                Return ChildBlockedTimeLists.ToList
            End If

        End Get
        Set(value As IList(Of BlockedTime))

        End Set
    End Property

    Public Overrides ReadOnly Property EventSubTypes As System.Collections.Generic.IEnumerable(Of CalendarEventSubType)
        Get
            ' The source is the filtered TimeSlots, so subtypes seen only on "General
            ' Availability" slots are left out. Duplicates are merged by ID.
            Return TimeSlots.Where(Function(e) e.EventSubType IsNot Nothing).Select(Function(e) e.EventSubType).Distinct(New CompareEventSubTypeByID).ToList()
        End Get
    End Property

    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' The clone keeps the same ID and ParentID. The initializer's ID assignment replaces the
        ' Guid made in the constructor.
        Dim NewSummaryDay As New SummaryDay With {
            .Date = [Date], .Description = Description, .Group = DirectCast(Group.Clone, CalendarGroup),
            .ParentID = ParentID, .ID = ID, .IsHidden = IsHidden, .IsBlockedDay = IsBlockedDay, .IsConflictingDay = IsConflictingDay, .IsHoliday = IsHoliday
        }
        Dim NewRD As New ThreadSafeObservableCollection(Of IResourceDay)
        If ResourceDays IsNot Nothing Then
            ' Each item must be a ResourceDay, and each child summary must implement ICloneable,
            ' or the casts fail.
            For Each RD As ResourceDay In ResourceDays
                NewRD.Add(DirectCast(RD.Clone(), IResourceDay))
            Next
        End If
        ' The setter syncs each cloned resource day, so each one ends up holding the new summary's
        ' group reference.
        NewSummaryDay.ResourceDays = NewRD

        Dim NewCD As New ThreadSafeObservableCollection(Of ICalendarSummary)
        If ChildSummaryDays IsNot Nothing Then
            For Each CD As ICalendarSummary In ChildSummaryDays
                NewCD.Add(DirectCast(DirectCast(CD, ICloneable).Clone(), ICalendarSummary))
            Next
        End If
        NewSummaryDay.ChildSummaryDays = NewCD

        Return NewSummaryDay
    End Function

    Public Event ItemsChangedEvent() Implements ICalendarSummary.ItemsChangedEvent
    ''' <summary>
    ''' The same Group reference is pushed, not a clone. IsConflictingDay is not synced.
    ''' </summary>
    Public Sub SyncCalendarDay(Value As ICalendarDay)
        With Value
            .ParentID = ID.ToString
            .Group = Group
            .IsBlockedDay = IsBlockedDay
            .IsHidden = IsHidden
            .IsHoliday = IsHoliday
        End With
    End Sub
    Public Sub ClearResources(ByRef ResourceDayList As IList(Of IResourceDay)) Implements ICalendarSummary.ClearResources
        ' Each removal fires CollectionChanged, so syncing and ItemsChangedEvent run once per
        ' removed day.
        For Each d In ResourceDayList
            ResourceDays.Remove(d)
        Next

        ' The same list is passed down to every child while it is non-empty, so matching days are
        ' removed at every depth.
        For Each CD As ICalendarSummary In ChildSummaryDays
            If ResourceDayList.Count > 0 Then
                CD.ClearResources(ResourceDayList)
            End If
        Next
    End Sub
    ''' <summary>
    ''' The walk is depth-first, so children are emptied before this day. This day's collection is
    ''' replaced through the setter, which subscribes it and raises events.
    ''' </summary>
    Public Sub ClearResourcesWithChildren() Implements ICalendarSummary.ClearResourcesWithChildren
        For Each cd As ICalendarSummary In ChildSummaryDays
            cd.ClearResourcesWithChildren()
        Next

        ResourceDays = New ThreadSafeObservableCollection(Of IResourceDay)
    End Sub
    Public Sub OnSummaryDayItemsChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        ' Removed or replaced children are detached first. Only added or replaced children are
        ' handled further. Removals and resets raise nothing here.
        If e.OldItems IsNot Nothing Then
            For Each d In e.OldItems.OfType(Of ICalendarSummary)
                RemoveHandler d.ItemsChangedEvent, AddressOf OnChildSummaryDaysChanged
            Next
        End If

        ' Move, Remove and Reset end here after the detaching above.
        Select Case e.Action
            Case NotifyCollectionChangedAction.Add, NotifyCollectionChangedAction.Replace
            Case Else
                Return
        End Select

        If e.Action = NotifyCollectionChangedAction.Add Or e.Action = NotifyCollectionChangedAction.Replace Then
            For Each d In e.NewItems.OfType(Of ICalendarSummary)
                AddHandler d.ItemsChangedEvent, AddressOf OnChildSummaryDaysChanged
            Next
        End If
        ' Added or replaced children fall through to the shared resync-and-notify path.
        OnItemsChanged(sender, e)
    End Sub
    Public Sub OnItemsChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        ' Syncing runs over a snapshot list rather than the live collection.
        ResourceDays.ToList.ForEach(Sub(d) SyncCalendarDay(d))

        RaisePropertyChanged()

        RaiseItemsChanged()
    End Sub
    ''' <summary>
    ''' Parents subscribe here to each child, so a child's notification is re-raised at every level
    ''' up to the root.
    ''' </summary>
    Public Sub OnChildSummaryDaysChanged()
        RaiseItemsChanged()

    End Sub
    Protected Sub RaiseItemsChanged()
        RaiseEvent ItemsChangedEvent()
    End Sub

End Class
