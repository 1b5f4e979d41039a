' Models a calendar node built from either a summary day, which ties it to a group, or a resource
' day, which ties it to a resource within a group. The constructor copies identity fields from
' that day, and each setter raises PropertyChanged so bindings follow. The node watches its day
' collection to report IsNodeEmpty and filters available events through
' ValidateSelectedAvailableEvent. Equality is defined by node type, group and resource rather than
' by reference. Clone rebuilds a node from the first day and then replaces its days with cloned
' copies.
Imports System.ComponentModel
Imports System.Collections.Specialized
Imports Tormevo.Framework
Imports System.ServiceModel

Public Class Node
    Inherits EqualityComparer(Of Node)
    Implements INode, INotifyPropertyChanged, ICloneable

#Region "Constructor"

    Public Event NodeChangedEvent()

    Public Sub New(calendarDay As ICalendarDay)
        ' The day is wrapped in a one-item list, which becomes NodeDayCollection in whichever
        ' branch below matches.
        Dim dayList As New List(Of ICalendarDay)
        dayList.Add(calendarDay)

        ' When calendarDay is Nothing, no field is set and the node keeps its defaults: NodeID -1,
        ' NodeDayType Undefined, ShowNode True, an empty Group and no day collection.
        If calendarDay IsNot Nothing Then
            If TypeOf calendarDay Is ICalendarSummary Then
                Dim iSummary As ICalendarSummary = calendarDay
                If iSummary IsNot Nothing Then
                    Name = iSummary.Group.Name

                    Decription = iSummary.Group.Description
                    NodeID = iSummary.Group.ID
                    NodeDayType = CalendarNodeType.Summary
                    Group = iSummary.Group
                    Resource = Nothing
                    ShowNode = False
                    NodeDayCollection = dayList
                End If
            End If

            ' This check runs after the summary branch, so a day implementing both interfaces ends
            ' up with the resource's name, ID, type and Resource.
            If TypeOf calendarDay Is IResourceDay Then
                Dim iResource As IResourceDay = calendarDay
                If iResource IsNot Nothing Then
                    Name = iResource.Resource.Name
                    Decription = iResource.Resource.Description
                    NodeID = iResource.Resource.ID
                    NodeDayType = CalendarNodeType.Resource
                    Group = iResource.Group
                    Resource = iResource.Resource
                    ShowNode = False
                    NodeDayCollection = dayList
                End If
            End If

        End If
    End Sub

#End Region

#Region "Properties"

#Region "Node Day Type"

    'Added to ease use of selecting whether a node shows in the view
    Private m_showNode As Boolean = True

    ReadOnly Property IsSummaryDayNode As Boolean
        Get
            Return m_NodeDayType = CalendarNodeType.Summary
        End Get
    End Property

    ReadOnly Property IsResourceDayNode As Boolean
        Get
            Return m_NodeDayType = CalendarNodeType.Resource
        End Get
    End Property

    <TransferState> Public Property ShowNode As Boolean Implements INode.ShowNode
        Get
            Return m_showNode
        End Get
        Set(value As Boolean)
            m_showNode = value
            RaisePropertyChanged("ShowNode")
            RaisePropertyChanged("Node")
            ' The parameterless overload raises PropertyChanged for every property that
            ' Framework.Reflection.FindProperties returns for the runtime type, so every binding
            ' re-reads after the two named notifications.
            RaisePropertyChanged()

            ' NodeChangedEvent fires after all property notifications, on every assignment,
            ' whether or not the value changed.
            RaiseEvent NodeChangedEvent()
        End Set
    End Property

    Private m_SelectedAvailableEvents As ConvertableCompositCollection(Of ICalendarEvent)
    ''' <summary>
    ''' This the collection the perform the filtering of what events should show in the node's Availabledays-collection.
    ''' The filtering is done by the value of the call to ValidateSelectedAvailableEvent
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <TransferState> Public Property SelectedAvailableEvents As ConvertableCompositCollection(Of ICalendarEvent)
        Get
            ' Created lazily on first read, with its Filter bound to this node's
            ' ValidateSelectedAvailableEvent.
            If m_SelectedAvailableEvents Is Nothing Then
                m_SelectedAvailableEvents = New ConvertableCompositCollection(Of ICalendarEvent)
                m_SelectedAvailableEvents.Filter = New Func(Of ICalendarEvent, Boolean)(AddressOf ValidateSelectedAvailableEvent)
            End If
            Return m_SelectedAvailableEvents
        End Get
        Set(value As ConvertableCompositCollection(Of ICalendarEvent))
            ' value must not be Nothing, because its Filter is set right away. Assigning a
            ' collection re-points its Filter to this node's validator, replacing any filter it
            ' already had.
            m_SelectedAvailableEvents = value
            m_SelectedAvailableEvents.Filter = New Func(Of ICalendarEvent, Boolean)(AddressOf ValidateSelectedAvailableEvent)
        End Set
    End Property

    'Added to support selecting and applying days
    Dim m_IsNodeDayCollectionEmpty As Boolean
    Private m_SelectedEvents As New ThreadSafeObservableCollection(Of ICalendarEvent)
    <TransferState> Property SelectedEvents As ThreadSafeObservableCollection(Of ICalendarEvent)
        Get
            Return m_SelectedEvents
        End Get
        Set(value As ThreadSafeObservableCollection(Of ICalendarEvent))
            m_SelectedEvents = value
            RaisePropertyChanged("SelectedEvents")
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty collection, so readers get no dates rather than Nothing.
    ''' </summary>
    Private m_BlockedDates As IEnumerable(Of Date) = New ThreadSafeObservableCollection(Of Date)
    <TransferState> Public Property BlockedDates As IEnumerable(Of Date) Implements INode.BlockedDates
        Get
            Return m_BlockedDates
        End Get
        Set(value As IEnumerable(Of Date))
            m_BlockedDates = value
            RaisePropertyChanged("BlockedDates")
        End Set
    End Property


    Public ReadOnly Property IsNodeEmpty As Boolean
        Get
            ' The result is stored in m_IsNodeDayCollectionEmpty, which OnNodeDayCollectionChanged
            ' compares against to decide whether emptiness has flipped.
            If NodeDayCollection Is Nothing Then
                m_IsNodeDayCollectionEmpty = True
            ElseIf NodeDayCollection.Count = 0 Then
                m_IsNodeDayCollectionEmpty = True
            Else
                m_IsNodeDayCollectionEmpty = False
            End If

            Return m_IsNodeDayCollectionEmpty
        End Get
    End Property

    Private m_Resource As CalendarResource = Nothing
    Public Property Resource As CalendarResource Implements INode.Resource
        Get
            Return Me.m_Resource
        End Get
        Set(value As CalendarResource)
            Me.m_Resource = value
            Me.RaisePropertyChanged("Resource")
        End Set
    End Property

    ''' <summary>
    ''' A fresh group by default keeps Group non-Nothing before the constructor runs, since
    ''' ValidateSelectedAvailableEvent reads Me.Group.ID.
    ''' </summary>
    Private m_Group As CalendarGroup = New CalendarGroup


    Public Property Group() As CalendarGroup Implements INode.Group
        Get
            Return Me.m_Group
        End Get
        Set(ByVal value As CalendarGroup)
            Me.m_Group = value
            Me.RaisePropertyChanged("Group")
        End Set
    End Property

    ''' <summary>
    ''' -1 marks a node that no summary or resource day has identified.
    ''' </summary>
    Private m_nodeID As Integer = -1
    Public Property NodeID() As Integer Implements INode.NodeID
        Get
            Return Me.m_nodeID
        End Get
        Set(ByVal value As Integer)
            Me.m_nodeID = value
            Me.RaisePropertyChanged("NodeID")
        End Set
    End Property

    Private m_Name As String = String.Empty
    Public Property Name() As String Implements INode.Name
        Get
            Return Me.m_Name
        End Get
        Set(ByVal value As String)
            Me.m_Name = value
            Me.RaisePropertyChanged("Name")
        End Set
    End Property

    Private m_Description As String = String.Empty
    Public Property Decription() As String Implements INode.Decription
        Get
            Return Me.m_Description
        End Get
        Set(ByVal value As String)
            Me.m_Description = value
            Me.RaisePropertyChanged("Decription")
        End Set
    End Property


    Private m_NodeDayType As CalendarNodeType = CalendarNodeType.Undefined
    Public Property NodeDayType() As CalendarNodeType Implements INode.NodeDayType
        Get
            Return Me.m_NodeDayType
        End Get
        Set(ByVal value As CalendarNodeType)
            Me.m_NodeDayType = value
            Me.RaisePropertyChanged("NodeDayType")
            ' IsSummaryDayNode and IsResourceDayNode are derived from the same field, so their bindings are notified too.
            Me.RaisePropertyChanged("IsSummaryDayNode", "IsResourceDayNode")
        End Set
    End Property


    ''' <summary>
    ''' Runs for collection changes of whichever NodeDayCollection currently raises them.
    ''' </summary>
    Private Sub OnNodeDayCollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        If Me.m_nodeCalendarDayCollection IsNot Nothing Then
            ' IsNodeEmpty is raised only when emptiness differs from the last value the getter
            ' cached. For example, if the getter last returned True and a day is added, the count
            ' is 1, so (1 = 0) is False, which differs from True and triggers the notification.
            If (Me.NodeDayCollection.Count = 0) <> m_IsNodeDayCollectionEmpty Then
                RaisePropertyChanged("IsNodeEmpty")
            End If
        End If
    End Sub

    Private m_nodeCalendarDayCollection As IEnumerable(Of ICalendarDay)
    Public Property NodeDayCollection() As IEnumerable(Of ICalendarDay) Implements INode.NodeDayCollection
        Get
            Return Me.m_nodeCalendarDayCollection
        End Get
        Set(ByVal value As IEnumerable(Of ICalendarDay))
            ' The handler is detached from the old collection first, so a replaced collection
            ' stops calling back into this node.
            If TypeOf Me.m_nodeCalendarDayCollection Is INotifyCollectionChanged Then
                RemoveHandler CType(Me.m_nodeCalendarDayCollection, INotifyCollectionChanged).CollectionChanged, AddressOf Me.OnNodeDayCollectionChanged
            End If

            ' Collections that do not raise change notifications are stored as they are, and
            ' IsNodeEmpty then updates only when the property is reassigned.
            If TypeOf value Is INotifyCollectionChanged Then
                AddHandler CType(value, INotifyCollectionChanged).CollectionChanged, AddressOf Me.OnNodeDayCollectionChanged
            End If

            Me.m_nodeCalendarDayCollection = value
            Me.RaisePropertyChanged("NodeDayCollection", "IsNodeEmpty")
        End Set
    End Property
#End Region


#End Region


#Region "Methods"

#Region "IPropertyChanged Veriables"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Public Sub RaisePropertyChanged()
        For Each propInfo As System.Reflection.PropertyInfo In Framework.Reflection.FindProperties(Me.GetType)
            OnPropertyChanged(New PropertyChangedEventArgs(propInfo.Name))
        Next
    End Sub

    Protected Sub RaisePropertyChanged(ParamArray PropertyNames As String())
        For Each propertyName As String In PropertyNames
            Me.OnPropertyChanged(New PropertyChangedEventArgs(propertyName))
        Next
    End Sub

    Protected Sub OnPropertyChanged(ByVal args As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, args)
    End Sub
#End Region

#Region "ICloneable Interface Members"

    ''' <summary>
    ''' The clone shares the SelectedAvailableEvents and SelectedEvents instances with this node.
    ''' Assigning SelectedAvailableEvents in the initializer rebinds that shared collection's Filter
    ''' to the clone's validator.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone

        ' Clone Child collection
        Dim calDay As ICalendarDay
        ' With no days or an Undefined type, a new CalendarDay is used as the constructor
        ' argument; otherwise the first existing day is used.
        If Me.NodeDayCollection Is Nothing OrElse Me.NodeDayCollection.Count = 0 OrElse Me.NodeDayType = CalendarNodeType.Undefined Then
            calDay = New CalendarDay
        Else
            calDay = Me.NodeDayCollection.ElementAtOrDefault(0)
        End If

        ' create a new node, set it's properties to the current node, and then assign the cloned  client collection
        Dim node As Node = New Node(calDay) With {.ShowNode = Me.ShowNode,
                                       .NodeID = Me.NodeID,
                                       .NodeDayType = Me.NodeDayType,
                                       .SelectedAvailableEvents = Me.SelectedAvailableEvents,
                                       .SelectedEvents = Me.SelectedEvents,
                                       .Name = Me.Name,
                                       .Resource = Me.Resource,
                                       .Group = Me.Group,
                                       .Decription = Me.Decription}

        ' The initializer values override whatever the constructor derived from calDay. Setting
        ' ShowNode there already raises the full notification set and NodeChangedEvent on the
        ' clone. This list then replaces the constructor's one-day collection.
        Dim list As New List(Of ICalendarDay)
        If Me.NodeDayCollection IsNot Nothing Then
            For Each cal As ICalendarDay In Me.NodeDayCollection
                ' Every day must implement ICloneable; otherwise the cast throws
                ' InvalidCastException.
                list.Add(CType(cal, ICloneable).Clone)
            Next
        End If
        node.NodeDayCollection = list

        Return node
    End Function
#End Region

#Region "Equality and inequality override"

    Public Shared Operator =(x As Node, y As Node) As Boolean
        ' When either side is Nothing, the nodes are equal only if both are Nothing.
        If x Is Nothing OrElse y Is Nothing Then Return x Is y
        ' Delegates to the two-argument Equals, so the rules depend on x's NodeDayType.
        Return x.Equals(x, y)
    End Operator

    Public Shared Operator <>(x As Node, y As Node) As Boolean
        Return Not (x = y)
    End Operator

    ''' <summary>
    ''' Non-Node arguments fall back to the base Object.Equals, which compares references.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If TypeOf obj Is Node Then
            Return Me.Equals(Me, CType(obj, Node))
        End If

        Return MyBase.Equals(obj)
    End Function

    Public Overloads Overrides Function GetHashCode() As Integer
        ' Delegates to the comparer overload, so hashing stays in one place.
        Return Me.GetHashCode(Me)
    End Function

    Public Overloads Overrides Function Equals(x As Node, y As Node) As Boolean
        Dim r As Boolean

        ' Only x's type selects the rule. A Resource node equals another Resource node with the
        ' same Resource and Group, compared with those types' = operators. A Summary node needs
        ' only the same Group, and an Undefined node needs the same NodeID and type. Any other
        ' NodeDayType leaves r at its default of False.
        Select Case x.NodeDayType
            Case CalendarNodeType.Resource
                r = (y.NodeDayType = CalendarNodeType.Resource) AndAlso
                    (x.Resource = y.Resource) AndAlso
                    (x.Group = y.Group)
            Case CalendarNodeType.Summary
                r = (y.NodeDayType = CalendarNodeType.Summary) AndAlso
                    (x.Group = y.Group)
            Case CalendarNodeType.Undefined
                r = (x.NodeID = y.NodeID) AndAlso
                    (x.NodeDayType = y.NodeDayType)
        End Select

        Return r
    End Function

    Public Overloads Overrides Function GetHashCode(obj As Node) As Integer
        ' This is a bitwise And of the ID and the type's integer value, not a logical test. For
        ' example, 6 And 3 gives 2.
        Return obj.NodeID And CInt(obj.NodeDayType)
    End Function

#End Region

#End Region

#Region "Utility functions"

    ''' <summary>
    ''' Validate if an EventToAdd should be added to the node's availableEvents-collection.
    ''' As stated in the comments on the property SelectedAvailableEvents, this is done by the 
    ''' call of this method and what is returned.
    ''' </summary>
    ''' <param name="EventToAdd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ValidateSelectedAvailableEvent(EventToAdd As ICalendarEvent) As Boolean
        ' Events from another group are always rejected. A node without a Resource accepts only
        ' events with no resources. A resource node accepts an event only when the event's first
        ' resource has the same ID. For example, with Resource ID 7, resources [7, 9] pass but [9,
        ' 7] do not.
        If EventToAdd.Group.ID = Me.Group.ID Then
            If Me.Resource Is Nothing Then
                If EventToAdd.Resources.Count = 0 Then
                    Return True
                End If
            Else
                If EventToAdd.Resources.Count > 0 Then
                    If EventToAdd.Resources.Item(0).ID = Me.Resource.ID Then
                        Return True
                    End If
                End If
            End If
        End If

        Return False
    End Function

#End Region

End Class
