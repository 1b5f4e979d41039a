' Acts as a composite calendar summary: an observable collection of ICalendarSummary children that
' is itself an ICalendarSummary, and answers most aggregate queries by flattening its descendants
' again on every read. It also keeps NodeList, which holds one Node per distinct child group and
' one per resource flagged AddToNodeList. The node list is rebuilt whenever the child collection
' changes or a child raises ItemsChangedEvent. A rebuild runs RefreshNodeList and then
' BuildNodeList, which merges new nodes into the existing list and raises NodeListChanged once.
' OnNodeListChanged then raises the IsNodeListEmpty change if emptiness differs from the cached
' value.
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports Tormevo.Framework
Imports Tormevo.Model
Imports Tormevo.Service.Proxy
Imports System.Object

Public Class SummaryDaySummary : Inherits ThreadSafeObservableCollection(Of ICalendarSummary)
    Implements ICalendarSummary

#Region "Fields"
    ''' <summary>
    ''' Starts True, so a new summary is hidden until IsHidden is set; Clone copies this flag.
    ''' </summary>
    Private m_IsHidden As Boolean = True
    Private m_Guid As New Guid
    ''' <summary>
    ''' Holds the last emptiness computed by the IsNodeListEmpty getter. OnNodeListChanged compares
    ''' against it, so it only moves when that getter is read.
    ''' </summary>
    Private m_IsNodeListEmpty As Boolean = False
    Private m_nodeList As New ThreadSafeObservableCollection(Of Node)
#End Region

#Region "Constructor"
    Public Sub New()
        ' Field initializers have already created m_nodeList, so the third AddHandler has a list
        ' to attach to.
        AddHandler CollectionChanged, AddressOf OnCollectionElementsChanged
        AddHandler NodeListChanged, AddressOf OnNodeListChanged
        AddHandler m_nodeList.CollectionChanged, AddressOf OnNodeColectionChanged
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property ResourceIDs As IList(Of Integer)
        Get
            ' Goes through ResourceDays, which flattens every descendant, so the IDs cover the
            ' whole tree rather than only direct children.
            Return ResourceDays.Select(Function(d) d.Resource.ID).Distinct.ToList
        End Get
    End Property

    Public ReadOnly Property ChildSummaryDayGroupIDs As IList(Of Integer)
        Get
            ' Reads only direct children; children in groups 4, 4 and 7 give [4, 7].
            Return Me.Select(Function(d) d.Group.ID).Distinct.ToList
        End Get
    End Property

    Public ReadOnly Property EventTypes As IList(Of CalendarEventType)
        Get
            Return ResourceDays.SelectMany(Function(d) d.ScheduledEvents.Select(Function(e) e.EventType)).Distinct.ToList
        End Get
    End Property

    Public ReadOnly Property Groups As IList(Of CalendarGroup)
        Get
            ' A new CalendarGroup serves as the equality comparer, so duplicates follow its rules
            ' rather than reference identity. BuildNodeList makes at most one summary node per
            ' entry.
            Return ChildSummaryDays.Select(Function(_SummaryDay) _SummaryDay.Group).Distinct(New CalendarGroup).ToList
        End Get
    End Property

    Public Property ID As Guid Implements ICalendarSummary.ID
        Get
            Return m_Guid
        End Get
        Set(value As Guid)
            m_Guid = value
        End Set
    End Property

    Public ReadOnly Property ResourceDaysWithAllChildren As IList(Of IResourceDay) Implements ICalendarSummary.ResourceDaysWithAllChildren
        Get
            Return Items.SelectMany(Function(d) d.ResourceDaysWithAllChildren).ToList
        End Get
    End Property

    Public Property ResourceDays As ThreadSafeObservableCollection(Of IResourceDay) Implements ICalendarSummary.ResourceDays
        Get
            ' Builds a fresh collection on every read, so changing the returned collection does
            ' not affect this summary or its children.
            Return New ThreadSafeObservableCollection(Of IResourceDay)(Items.SelectMany(Function(d) d.ResourceDaysWithAllChildren).ToList)
        End Get
        Set(value As ThreadSafeObservableCollection(Of IResourceDay))
            Throw New NotImplementedException
        End Set
    End Property

    Public ReadOnly Property SummaryDaysWithAllChildren As IList(Of ICalendarSummary) Implements ICalendarSummary.SummaryDaysWithAllChildren
        Get
            Return Items.SelectMany(Function(d) d.SummaryDaysWithAllChildren).ToList
        End Get
    End Property

    Public Property ChildSummaryDays As ThreadSafeObservableCollection(Of ICalendarSummary) Implements ICalendarSummary.ChildSummaryDays
        Get
            ' The summary is its own child collection, so bindings see the same CollectionChanged
            ' notifications as this object.
            Return Me
        End Get
        Set(value As ThreadSafeObservableCollection(Of ICalendarSummary))
            Throw New NotImplementedException
        End Set
    End Property

    Public Property IsHidden As Boolean Implements ICalendarSummary.IsHidden
        Get
            Return m_IsHidden
        End Get
        Set(value As Boolean)
            m_IsHidden = value
            ' Raised on every set, even when the value is unchanged.
            OnPropertyChanged(New PropertyChangedEventArgs("IsHidden"))
        End Set
    End Property

    Public ReadOnly Property Resources As IList(Of CalendarResource) Implements ICalendarSummary.Resources
        Get
            Return ResourceDaysWithAllChildren.Select(Function(d) d.Resource).Distinct(New CalendarResource).ToList
        End Get
    End Property

    Public Sub ClearResources(ByRef ResourceDayList As IList(Of IResourceDay)) Implements ICalendarSummary.ClearResources
        ' The same list reference goes to each child in turn, so whatever one child assigns to it
        ' is what the next child receives.
        For Each d As ICalendarSummary In Items
            d.ClearResources(ResourceDayList)
        Next
    End Sub

    ''' <summary>
    ''' A Reset event carries no OldItems, so the children keep their ItemsChangedEvent
    ''' subscriptions; only the node list is rebuilt, after every child has cleared.
    ''' </summary>
    Public Sub ClearResourcesWithChildren() Implements ICalendarSummary.ClearResourcesWithChildren
        For Each d As ICalendarSummary In Items
            d.ClearResourcesWithChildren()
        Next

        ' OnCollectionElementsChanged rebuilds the node list on Reset.
        OnCollectionChanged(New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
    End Sub

    Public ReadOnly Property AvailableTimeSlots As IEnumerable(Of TimeSlot) Implements ICalendarSummary.AvailableTimeSlots
        Get
            Return ResourceDays.SelectMany(Function(d) d.AvailableTimeSlots).ToList
        End Get
    End Property

    Public Property TimeSlots As IList(Of TimeSlot) Implements ICalendarSummary.TimeSlots
        Get
            Return ResourceDaysWithAllChildren.SelectMany(Function(d) d.TimeSlots).ToList
        End Get
        Set(value As IList(Of TimeSlot))
            Throw New NotImplementedException
        End Set
    End Property

    Public Property ScheduledEvents As IList(Of ICalendarEvent) Implements ICalendarSummary.ScheduledEvents
        Get

            Dim _Return As IList(Of ICalendarEvent) = Nothing

            ' An event held by several descendant resource days appears once per day in this list.
            Dim _events = ResourceDaysWithAllChildren.SelectMany(Function(d) d.ScheduledEvents).ToList

            ' ToList never yields Nothing, so the result is always a list, which is empty when
            ' there are no events.
            If _events IsNot Nothing Then
                _Return = New List(Of ICalendarEvent)
                For Each _Event As ICalendarEvent In _events
                    Dim _theEvent = _Event
                    ' Keeps the first event for each ID in encounter order: IDs 5, 8, 5 give the
                    ' events for 5 and 8. Each check rescans the result, so the cost grows with
                    ' the square of the event count.
                    If Not _Return.Where(Function(d) d.ID = _theEvent.ID).Any Then
                        _Return.Add(_Event)
                    End If
                Next
            End If

            Return _Return

        End Get
        Set(value As IList(Of ICalendarEvent))
            'not used...
        End Set
    End Property

    Public ReadOnly Property EventSubTypes As IEnumerable(Of CalendarEventSubType) Implements ICalendarSummary.EventSubTypes
        Get
            ' Distinct stays deferred after ToList, so duplicates are removed each time the
            ' sequence is enumerated.
            Return ResourceDays.SelectMany(Function(d) d.EventSubTypes).ToList.Distinct
        End Get
    End Property

    Public Property IsHoliday As Boolean Implements ICalendarSummary.IsHoliday
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property

    Public Property BlockedTimes As IList(Of BlockedTime) Implements ICalendarSummary.BlockedTimes
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As IList(Of BlockedTime))
            Throw New NotImplementedException()
        End Set
    End Property

    Public Property [Date] As DateTime Implements ICalendarSummary.Date
        Get
            Throw New NotImplementedException
        End Get
        Set(value As DateTime)
            Throw New NotImplementedException
        End Set
    End Property

    Public Property Description As String Implements ICalendarSummary.Description
        Get
            Throw New NotImplementedException
        End Get
        Set(value As String)
            Throw New NotImplementedException
        End Set
    End Property

    Public ReadOnly Property HasAvailableTimeSlots As Boolean Implements ICalendarSummary.HasAvailableTimeSlots
        Get
            Throw New NotImplementedException
        End Get
    End Property

    Public Property IsBlockedDay As Boolean Implements ICalendarSummary.IsBlockedDay
        Get
            Throw New NotImplementedException
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException
        End Set
    End Property

    Public Property ParentID As String Implements ICalendarSummary.ParentID
        Get
            Return String.Empty
        End Get
        Set(value As String)
            Throw New NotImplementedException
        End Set
    End Property

    Public Property Group As CalendarGroup Implements ICalendarSummary.Group
        Get
            Throw New NotImplementedException
        End Get
        Set(value As CalendarGroup)
            Throw New NotImplementedException
        End Set
    End Property

    Public Function Clone() As Object Implements ICalendarSummary.Clone
        Dim returnSD As New SummaryDaySummary

        If Items IsNot Nothing Then
            ' Every child must be a SummaryDay, or the loop's cast throws InvalidCastException.
            For Each f As SummaryDay In Items
                returnSD.Items.Add(CType(f.Clone, SummaryDay))
            Next
        End If

        returnSD.IsHidden = Me.IsHidden

        ' Builds the clone's nodes from the copied children, since they were added through Items.
        returnSD.RefreshNodeList()

        Return returnSD
    End Function

    Public Property NodeList As ThreadSafeObservableCollection(Of Node)
        Get
            Return m_nodeList
        End Get
        Set(value As ThreadSafeObservableCollection(Of Node))
            ' Moving the handler means only the current list's changes reach NodeListChanged. A
            ' Nothing value fails at the AddHandler.
            RemoveHandler m_nodeList.CollectionChanged, AddressOf OnNodeColectionChanged
            m_nodeList = value
            AddHandler m_nodeList.CollectionChanged, AddressOf OnNodeColectionChanged
            MyBase.RaisePropertyChanged("NodeList")
            RaiseEvent NodeListChanged()
        End Set
    End Property

    Public ReadOnly Property IsNodeListEmpty As Boolean
        Get
            ' Reading this getter also refreshes the cache that OnNodeListChanged compares
            ' against.
            If NodeList Is Nothing _
                Then
                m_IsNodeListEmpty = True
            Else
                m_IsNodeListEmpty = NodeList.Count = 0
            End If
            Return m_IsNodeListEmpty
        End Get
    End Property

    Public ReadOnly Property GetTopSummaryNode As Node
        Get
            Return NodeList.FirstOrDefault(Function(d) d.IsSummaryDayNode = True)
        End Get
    End Property

#End Region

#Region "Events"
    Public Event ItemsChangedEvent As ICalendarSummary.ItemsChangedEventEventHandler Implements ICalendarSummary.ItemsChangedEvent
    Public Event NodeListChanged()

    Public Sub OnNodeListChanged()
        Dim _emptyList As Boolean

        If NodeList Is Nothing Then
            _emptyList = True
        Else
            _emptyList = NodeList.Count = 0
        End If

        ' The cache starts False. If a rebuild leaves the list empty, the change is raised and a
        ' reader then sets the cache to True. Later empty rebuilds stay silent until nodes appear.
        If _emptyList = m_IsNodeListEmpty Then
            Return
        Else
            MyBase.RaisePropertyChanged("IsNodeListEmpty")
            Return
        End If
    End Sub

    Public Sub OnNodeColectionChanged(Sender As Object, e As NotifyCollectionChangedEventArgs)
        RaiseEvent NodeListChanged()
    End Sub

    Private Sub OnCollectionElementsChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        Select Case e.Action
            ' Add, Replace, Remove and Reset rebuild the node list. Move returns here with no
            ' rebuild and no NodeList notification.
            Case NotifyCollectionChangedAction.Add, NotifyCollectionChangedAction.Replace
            Case NotifyCollectionChangedAction.Remove, NotifyCollectionChangedAction.Reset
                If e.OldItems IsNot Nothing Then
                    ' Reset events built by NotifyCollectionChangedEventArgs carry no OldItems, so
                    ' only Remove detaches handlers here.
                    For Each _oldItem In e.OldItems.OfType(Of ICalendarSummary)
                        RemoveHandler _oldItem.ItemsChangedEvent, AddressOf RefreshNodeList
                    Next
                End If
                RefreshNodeList()
            Case Else
                Return
        End Select

        If e.Action = NotifyCollectionChangedAction.Add Or e.Action = NotifyCollectionChangedAction.Replace Then
            If e.NewItems.Count > 0 Then
                For Each _item In e.NewItems.OfType(Of ICalendarSummary)
                    ' Removing first prevents a re-added child from being subscribed twice, so one
                    ' ItemsChangedEvent triggers one rebuild.
                    RemoveHandler _item.ItemsChangedEvent, AddressOf RefreshNodeList
                    AddHandler _item.ItemsChangedEvent, AddressOf RefreshNodeList
                Next
                RefreshNodeList()
            End If
        End If
        ' For Add, Replace, Remove and Reset this repeats the NodeList change already raised
        ' inside RefreshNodeList.
        MyBase.RaisePropertyChanged("NodeList")
    End Sub

    Public Sub RefreshNodeList()
        BuildNodeList()
        MyBase.RaisePropertyChanged("NodeList")
    End Sub

    Private Sub BuildNodeList()
        ' Detached so that the individual removals and additions below do not each raise
        ' NodeListChanged. The single RaiseEvent near the end stands in for them.
        RemoveHandler m_nodeList.CollectionChanged, AddressOf OnNodeColectionChanged

        ' Build list of nodes that will be inside this resource day...
        Dim _nodeListNew As IList(Of Node)
        _nodeListNew = New List(Of Node)                                        'Create new node list 
        Dim _existingSummaryNodes As IEnumerable(Of Node)
        Dim _existingOtherNodes As IEnumerable(Of Node)

        For Each __Group In Groups
            Dim _group As CalendarGroup = __Group
            ' Summary days are searched at every depth, while Groups covers only direct children.
            ' Where is deferred, so NodeDayCollection re-runs this filter on each enumeration.
            Dim _existingSummaryDays As IEnumerable(Of ICalendarDay) = SummaryDaysWithAllChildren.Where(Function(d) d.Group = _group)
            If _existingSummaryDays IsNot Nothing Then
                If _existingSummaryDays.Count > 0 Then
                    ' The node is built from the first matching day and then given the whole
                    ' matching set.
                    Dim n As New Node(_existingSummaryDays(0))
                    n.NodeDayCollection = _existingSummaryDays
                    _nodeListNew.Add(n)
                End If
            End If
        Next
        'End Node (existing summary days)

        For Each _Resource In Resources
            Dim __Resource As CalendarResource = _Resource
            ' Days are matched by resource reference, so a day holding an equal but distinct
            ' resource instance is not gathered here. Resources without AddToNodeList produce no
            ' node.
            Dim _existingDays As IEnumerable(Of ICalendarDay) = ResourceDaysWithAllChildren.Where(Function(d) d.Resource Is __Resource AndAlso d.Resource.AddToNodeList)
            If _existingDays IsNot Nothing AndAlso _existingDays.Count > 0 Then
                Dim z As New Node(_existingDays(0))
                z.NodeDayCollection = _existingDays
                _nodeListNew.Add(z)
            End If
        Next

        Dim _nodeCleanup As New List(Of Node)
        For Each _existingItem In m_nodeList
            ' Contains and Remove rely on Node's equality. Current nodes that match nothing in the
            ' new list are removed first.
            If Not _nodeListNew.Contains(_existingItem) Then
                _nodeCleanup.Add(_existingItem)
            End If
        Next

        For Each n As Node In _nodeCleanup
            m_nodeList.Remove(n)
        Next

        For Each _newItem In _nodeListNew
            Dim _newItemcopy As Node = _newItem
            Dim _filteredNodes As List(Of Node) = m_nodeList.Where(Function(_item) _item Is _newItemcopy).ToList

            If _filteredNodes IsNot Nothing Then
                For Each __theNode As Node In _filteredNodes
                    __theNode.NodeDayCollection = _newItemcopy.NodeDayCollection
                Next
            End If
        Next
        For Each a In _nodeListNew
            ' A node that already equals a current one is dropped, leaving the surviving nodes
            ' first and the newly added nodes after them.
            If Not m_nodeList.Contains(a) Then
                m_nodeList.Add(a)
            End If
        Next

        ' the treeview creates new 'node' classes for every treeview item...
        ' Process summary days first
        _existingSummaryNodes = m_nodeList.Where(Function(_SummaryItem) _SummaryItem.NodeDayType = CalendarNodeType.Summary)

        _existingOtherNodes = m_nodeList.Where(Function(_OtherItem) Not _OtherItem.NodeDayType = CalendarNodeType.Summary)
        'Process the other days
        For Each a In _existingOtherNodes
            For Each _summaryNode In _existingSummaryNodes
                ' Groups are compared by reference here, not by the comparer used in Groups.
                If a.Group Is _summaryNode.Group Then
                    ' A matching summary node with days blocked on the 3rd twice and the 9th once
                    ' yields BlockedDates of the 3rd and the 9th. If several summary nodes share
                    ' the group, the last assignment wins.
                    a.BlockedDates = New ThreadSafeObservableCollection(Of Date)(_summaryNode.NodeDayCollection.Where(Function(_SummaryDayCollection) _SummaryDayCollection.IsBlockedDay = True).Select(Function(_SummaryDays) _SummaryDays.Date).Distinct)
                End If
            Next
        Next

        RaiseEvent NodeListChanged()

        AddHandler m_nodeList.CollectionChanged, AddressOf OnNodeColectionChanged
    End Sub

    Public Function HasSelectedNode() As Boolean
        If Me.NodeList.Count > 0 Then
            For Each c In Me.NodeList
                If c.ShowNode Then
                    Return True
                End If
            Next
        End If
        ' The change is raised only when no node has ShowNode set.
        MyBase.RaisePropertyChanged("NodeList")
        Return False
    End Function

    Public Sub SelectTopNode()
        'First de-select any selected node.
        If Me.NodeList.Count > 0 Then
            For Each b In Me.NodeList
                b.ShowNode = False
            Next

            For Each c In Me.NodeList
                'Vendor training calendars do not preselect the first top node.

                If TypeOf NavigationManager.CurrentViewModel Is VendorTrainingMasterCalendarVM Then
                Else
                    ' Every summary-type node is shown, not only the first. Under
                    ' VendorTrainingMasterCalendarVM all nodes stay cleared.
                    If c.NodeDayType = CalendarNodeType.Summary Then
                        c.ShowNode = True
                    End If
                End If

            Next
        End If
        MyBase.RaisePropertyChanged("NodeList")
    End Sub
#End Region

#Region "Helpers"
    ''' <summary>
    ''' These helpers only forward to the base class, exposing its notification methods on this
    ''' type.
    ''' </summary>
    Public Overloads Sub RaisePropertyChanged()
        MyBase.RaisePropertyChanged()
    End Sub

    Public Overloads Sub RaisePropertyChanged(ParamArray PropertyNames() As String)
        MyBase.RaisePropertyChanged(PropertyNames)
    End Sub

    Public Overrides Sub OnPropertyChanged(e As PropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
    End Sub
#End Region

End Class
