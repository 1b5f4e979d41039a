' Defines the scheduling calendar's event model and the small lookup values it carries: event
' sub-types, made-types and statuses. CalendarEvent keeps each field behind a setter that raises
' PropertyChanged for that field and for any read-only property computed from it, so a bound view
' refreshes display strings and CanModifyEvent together. The model classes also derive from
' EqualityComparer, so an instance serves both as a value and as a comparer. Event and sub-type
' equality match on ID plus EventType, while made-types and statuses match on ID alone. Clone
' builds independent copies of nested objects and lists, while the protected copy constructor
' shares the list instances.
Imports System.ComponentModel
Imports System.Linq.Expressions
Imports System.Reflection
Imports System.Windows
Imports Tormevo.Framework
Imports Tormevo.Framework.Reflection
Imports Tormevo.Model

''' <summary>
''' Class to represent an event on the scheduling calendar.
''' </summary>
Public Class CalendarEvent
    Inherits EqualityComparer(Of ICalendarEvent)
    Implements ICalendarEvent,
               INotifyPropertyChanged,
               INotifyPropertyChangedRecursive,
               ICloneable

#Region "Properties"

    ''' <summary>
    ''' ID of the event.
    ''' </summary>
    Public Property ID As Integer Implements ICalendarEvent.ID
        Get
            Return m_ID
        End Get
        Set(value As Integer)
            m_ID = value
            RaisePropertyChanged("ID")
        End Set
    End Property
    ''' <summary>
    ''' Starts at -1 until an ID is assigned, so two fresh events with the same EventType compare
    ''' equal under the default rule.
    ''' </summary>
    Private m_ID As Integer = -1

    ''' <summary>
    ''' When the event starts.
    ''' </summary>
    Public Property StartTime As DateTime Implements ICalendarEvent.StartTime
        Get
            Return m_StartTime
        End Get
        Set(value As DateTime)
            m_StartTime = value
            ' The display string and CanModifyEvent are raised along with StartTime because both
            ' are computed from m_StartTime and have no setters of their own to announce a change.
            RaisePropertyChanged("StartTime", "StartTimeDisplay", "CanModifyEvent")
        End Set
    End Property
    Private m_StartTime As DateTime

    ''' <summary>
    ''' The start time in a string representing the nearest minute.
    ''' </summary>
    Public ReadOnly Property StartTimeDisplay As String
        Get
            ' "t" is the current culture's short time pattern, so the text follows the thread
            ' culture at the moment of the read.
            Return m_StartTime.ToString("t")
        End Get
    End Property

    ''' <summary>
    ''' When the event ends.
    ''' </summary>
    Public Property EndTime As DateTime Implements ICalendarEvent.EndTime
        Get
            Return m_EndTime
        End Get
        Set(value As DateTime)
            m_EndTime = value
            RaisePropertyChanged("EndTime", "EndTimeDisplay", "CanModifyEvent")
        End Set
    End Property
    Private m_EndTime As DateTime

    ''' <summary>
    ''' The end time in a string representing the nearest minute.
    ''' </summary>
    Public ReadOnly Property EndTimeDisplay As String
        Get
            Return m_EndTime.ToString("t")
        End Get
    End Property

    ''' <summary>
    ''' Represents the Calendar this event would belong to.
    ''' <remarks>Used with FHT.  Workstation, Clinic calendars.</remarks>
    ''' </summary>
    Public Property EventType As CalendarEventType Implements ICalendarEvent.EventType
        Get
            Return m_EventType
        End Get
        Set(value As CalendarEventType)
            m_EventType = value
            RaisePropertyChanged("EventType")
        End Set
    End Property
    ''' <summary>
    ''' EventType is half of an event's identity in Equals and GetHashCode, so changing it on an
    ''' event already held in a hashed collection changes the key it should be found under.
    ''' </summary>
    Private m_EventType As CalendarEventType

    ''' <summary>
    ''' More detailed event type.
    ''' </summary>
    ''' <remarks>Used with FHT.  Workstation, Clinic calendars.</remarks>
    Public Property EventSubType As CalendarEventSubType Implements ICalendarEvent.EventSubType
        Get
            Return m_EventSubType
        End Get
        Set(value As CalendarEventSubType)
            m_EventSubType = value
            RaisePropertyChanged("EventSubType")
        End Set
    End Property
    Private m_EventSubType As CalendarEventSubType

    ''' <summary>
    ''' Event calendar view group.
    ''' </summary>
    ''' <remarks>
    ''' Events are placed into groups. This is meta data that a calendar
    ''' view can use when displaying events. In calendar references will
    ''' have the Group objects created but events could reference them.
    ''' </remarks>
    Public Property Group As CalendarGroup Implements ICalendarEvent.Group
        Get
            Return m_Group
        End Get
        Set(value As CalendarGroup)
            m_Group = value
            RaisePropertyChanged("Group")
        End Set
    End Property
    Private m_Group As CalendarGroup

    ''' <summary>
    ''' Subject or name of the event.
    ''' </summary>
    Public Property Subject As String Implements ICalendarEvent.Subject
        Get
            Return m_Subject
        End Get
        Set(value As String)
            m_Subject = value
            RaisePropertyChanged("Subject")
        End Set
    End Property
    Private m_Subject As String = String.Empty

    ''' <summary>
    ''' Details of the event.
    ''' </summary>
    Public Property Description As String Implements ICalendarEvent.Description
        Get
            Return m_Description
        End Get
        Set(value As String)
            m_Description = value
            RaisePropertyChanged("Description")
        End Set
    End Property
    Private m_Description As String = String.Empty

    ''' <summary>
    ''' Location of the event.
    ''' </summary>
    Public Property Location As String Implements ICalendarEvent.Location
        Get
            Return m_Location
        End Get
        Set(value As String)
            m_Location = value
            RaisePropertyChanged("Location")
        End Set
    End Property
    Private m_Location As String = String.Empty

    ''' <summary>
    ''' Resources linked to this event.
    ''' </summary>
    ''' <remarks>
    ''' Resources represent physical objects on the calendar.
    ''' Equipment, rooms, items.
    ''' </remarks>
    Public Property Resources As IList(Of CalendarResource) Implements ICalendarEvent.Resources
        Get
            ' Created lazily so callers can add resources without a null check; the creation
            ' itself raises no notification, and setting the property to Nothing makes the next
            ' read return a fresh empty list.
            If m_Resources Is Nothing Then
                m_Resources = New List(Of CalendarResource)
            End If
            Return m_Resources
        End Get
        Set(value As IList(Of CalendarResource))
            m_Resources = value
            RaisePropertyChanged("Resources")
        End Set
    End Property
    Private m_Resources As IList(Of CalendarResource)


    ''' <summary>
    ''' People linked to this event.
    ''' </summary>
    ''' <remarks>Contacts represent a employee or a customer.</remarks>
    Public Property Attendees As IList(Of CalendarContact) Implements ICalendarEvent.Attendees
        Get
            ' Same lazy creation as Resources: an attendee list set to Nothing is replaced by a
            ' new empty list on the next read.
            If m_Attendees Is Nothing Then
                m_Attendees = New List(Of CalendarContact)
            End If
            Return m_Attendees
        End Get
        Set(value As IList(Of CalendarContact))
            m_Attendees = value
            RaisePropertyChanged("Attendees")
        End Set
    End Property
    Private m_Attendees As IList(Of CalendarContact)

    Private m_SlotIDs As IList(Of Integer)

    ''' <summary>
    ''' Generalized ID used for up when bulk creating events.
    ''' </summary>
    Public Property GroupingID As Integer Implements ICalendarEvent.GroupingID
        Get
            Return m_GroupingID
        End Get
        Set(value As Integer)
            m_GroupingID = value
            RaisePropertyChanged("GroupingID")
        End Set
    End Property
    Private m_GroupingID As Integer

    ''' <summary>
    ''' The class representing this events slot TimeBlockType
    ''' If the slots timeblock don't exist this is null/nothing
    ''' </summary>
    Public Property SlotType As ICalendarSlotType Implements ICalendarEvent.SlotType
        Get
            Return m_SlotType
        End Get
        Set(value As ICalendarSlotType)
            m_SlotType = value
            RaisePropertyChanged("SlotType")
        End Set
    End Property
    ''' <summary>
    ''' Starts as a new CalendarSlotType rather than Nothing, so SlotType reads as non-null until a
    ''' caller assigns otherwise.
    ''' </summary>
    Private m_SlotType As ICalendarSlotType = New CalendarSlotType()

    Public Property Status As CalendarEventStatus Implements ICalendarEvent.Status
        Get
            Return m_Status
        End Get
        Set(value As CalendarEventStatus)
            m_Status = value
            RaisePropertyChanged("Status")
        End Set
    End Property
    ''' <summary>
    ''' Starts as a fresh status with ID -1; Clone still checks for Nothing because the setter
    ''' accepts it.
    ''' </summary>
    Private m_Status As CalendarEventStatus = New CalendarEventStatus()

    ''' <summary>
    ''' Whether this is a conflicting event or not.
    ''' </summary>
    Public Property IsConflictingEvent As Boolean Implements ICalendarEvent.IsConflictingEvent
        Get
            Return m_IsConflicting
        End Get
        Set(value As Boolean)
            m_IsConflicting = value
            RaisePropertyChanged("IsConflictingEvent")
        End Set
    End Property
    Private m_IsConflicting As Boolean = False

#End Region

#Region "Constructors"
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Copies through the public setters, so each assignment raises PropertyChanged on the new
    ''' instance. Attendees and Resources are assigned by reference, so the copy and Instance share
    ''' the same list objects and an item added through one appears in the other.
    ''' </summary>
    Protected Sub New(Instance As CalendarEvent)
        Me.Attendees = Instance.Attendees
        Me.Description = Instance.Description
        Me.EndTime = Instance.EndTime
        Me.EventSubType = Instance.EventSubType
        Me.ID = Instance.ID
        Me.Location = Instance.Location
        Me.Resources = Instance.Resources
        Me.StartTime = Instance.StartTime
        Me.Subject = Instance.Subject
        Me.CommentThreadID = Instance.CommentThreadID
        Me.Group = Instance.Group
        Me.GroupingID = Instance.GroupingID
        Me.IsConflictingEvent = Instance.IsConflictingEvent
    End Sub
#End Region

#Region "Functions"
    ''' <summary>
    ''' Can modify event only if its date is greater than Today.
    ''' </summary>
    ''' <returns>False if Date is in past else true</returns>
    Public Overridable ReadOnly Property CanModifyEvent As Boolean Implements ICalendarEvent.CanModifyEvent
        Get
            ' Compares dates only, so the time of day is ignored: an event starting today at 00:00
            ' is still modifiable at 18:00, while one that started yesterday at 23:59 is not.
            If Me.StartTime.Date >= TormevoDate.Today.Date Then
                Return True
            Else
                'events on past date cann't be modified
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' True when the event started on a day before today.
    ''' </summary>
    Public ReadOnly Property IsPastDayEvent As Boolean Implements ICalendarEvent.IsPastDayEvent
        Get
            ' Same date comparison as CanModifyEvent, inverted; for a given start date and today's
            ' date exactly one of the two is true.
            Return Me.StartTime.Date < TormevoDate.Today.Date
        End Get
    End Property

    ''' <summary>
    ''' ID of the comments thread.
    ''' </summary>
    Public Property CommentThreadID As Integer? Implements INotifyPropertyChangedRecursive.CommentThreadID
        Get
            Return m_CommentThreadID
        End Get
        Set(value As Integer?)
            ' Unlike the other setters, this one raises no PropertyChanged itself.
            m_CommentThreadID = value
        End Set
    End Property
    Private m_CommentThreadID As Integer?

    ''' <summary>
    ''' When set, Equals(Object) defers to this comparer before any other rule. Neither Clone nor
    ''' the copy constructor copies it.
    ''' </summary>
    Public Property EqualityComparerToUse As IEqualityComparer(Of ICalendarEvent) Implements ICalendarEvent.EqualityComparerToUse
        Get
            Return m_EqualityComparerToUse
        End Get
        Set(value As IEqualityComparer(Of ICalendarEvent))
            m_EqualityComparerToUse = value
        End Set
    End Property
    Private m_EqualityComparerToUse As IEqualityComparer(Of ICalendarEvent) = Nothing

#End Region

#Region "Property Change Notification"
    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Raises one notification per property that Reflection.FindProperties returns for the runtime
    ''' type, letting a caller refresh every binding at once.
    ''' </summary>
    Public Sub RaisePropertyChanged() Implements INotifyPropertyChangedRecursive.RaisePropertyChanged
        For Each prop As PropertyInfo In Reflection.FindProperties(Me.GetType())
            Me.OnPropertyChanged(New PropertyChangedEventArgs(prop.Name))
        Next
    End Sub
    ''' <summary>
    ''' Raises one event per name in the order given; the setters pass their own property name first
    ''' and then the names of properties derived from it.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ParamArray PropertyNames() As String) Implements INotifyPropertyChangedRecursive.RaisePropertyChanged
        For Each p In PropertyNames
            Me.OnPropertyChanged(New PropertyChangedEventArgs(p))
        Next
    End Sub
    Protected Sub OnPropertyChanged(args As System.ComponentModel.PropertyChangedEventArgs) Implements INotifyPropertyChangedRecursive.OnPropertyChanged
        ' With no subscribers RaiseEvent does nothing, so setters can run before any view has
        ' bound to the event.
        RaiseEvent PropertyChanged(Me, args)
    End Sub

#End Region

#Region "IEqualityComparer"
    ''' <summary>
    ''' Both operators route through Equals(Object), so an EqualityComparerToUse on x, then on y,
    ''' decides the result. x must not be Nothing because its method is called.
    ''' </summary>
    Public Shared Operator =(x As CalendarEvent, y As CalendarEvent) As Boolean
        Return x.Equals(y)
    End Operator

    Public Shared Operator <>(x As CalendarEvent, y As CalendarEvent) As Boolean
        Return Not x.Equals(y)
    End Operator

    ''' <summary>
    ''' Event identity is the pair of ID and EventType: ID 7 as a CalendarAppointment and ID 7 under
    ''' another type are different events. Both sides of And are evaluated, and neither argument may
    ''' be Nothing.
    ''' </summary>
    Overrides Function Equals(x As ICalendarEvent, y As ICalendarEvent) As Boolean
        If (x.ID = y.ID) And (x.EventType = y.EventType) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Equality here is a granular call. Meaning that any 
    ''' concept we want to add as an overloaded equals call needs
    ''' to be in this call.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If TypeOf obj Is ICalendarEvent Then
            Dim y As ICalendarEvent = obj

            'if class defines an equality comparator, use that.
            If Me.EqualityComparerToUse IsNot Nothing Then
                Return EqualityComparerToUse.Equals(Me, y)
                'else if that object has custom equality comparator default to that, else use traditional equals.
            ElseIf y.EqualityComparerToUse IsNot Nothing Then
                Return y.EqualityComparerToUse.Equals(Me, y)
            Else
                ' Falls back to the two-argument override above, comparing ID and EventType.
                Return [Equals](Me, y)
            End If
        Else
            Return MyBase.Equals(obj)
        End If
    End Function

    ''' <summary>
    ''' Bitwise And of ID and the EventType value: ID 6 with a type value of 3 gives 6 And 3 = 2.
    ''' Events equal under the ID and EventType rule get the same hash; EqualityComparerToUse is not
    ''' consulted here.
    ''' </summary>
    Public Overloads Overrides Function GetHashCode(obj As ICalendarEvent) As Integer
        Return obj.ID And obj.EventType
    End Function

#End Region

#Region " Implements ICloneable "

    ''' <summary>
    ''' Nested sub-type, group and status are cloned when present. The resource and attendee lists
    ''' are rebuilt from clones of each item, so editing the copy leaves the original's lists
    ''' untouched. SlotType is passed by reference rather than cloned.
    ''' </summary>
    Public Overridable Function Clone() As Object Implements ICloneable.Clone
        'fill with all properties..
        Dim c = New CalendarEvent With {.ID = Me.ID, .EventType = Me.EventType, .Description = Me.Description,
                               .StartTime = Me.StartTime, .EndTime = Me.EndTime, .Subject = Me.Subject, .GroupingID = Me.GroupingID,
                               .Location = Me.Location, .CommentThreadID = Me.CommentThreadID, .SlotType = Me.SlotType,
                               .IsConflictingEvent = Me.IsConflictingEvent}

        If (Me.EventSubType IsNot Nothing) Then
            c.EventSubType = DirectCast(Me.EventSubType.Clone, CalendarEventSubType)
        End If

        If (Me.Group IsNot Nothing) Then
            c.Group = DirectCast(Me.Group.Clone, CalendarGroup)
        End If

        ' Reading Me.Resources creates an empty list when none exists, so the loop needs no null
        ' check; the same holds for Attendees below.
        c.Resources = New List(Of CalendarResource)
        For Each r As CalendarResource In Me.Resources
            c.Resources.Add(DirectCast(r.Clone, CalendarResource))
        Next

        c.Attendees = New List(Of CalendarContact)
        For Each a As CalendarContact In Me.Attendees
            c.Attendees.Add(DirectCast(a.Clone, CalendarContact))
        Next

        If (Me.Status IsNot Nothing) Then
            c.Status = DirectCast(Me.Status.Clone, CalendarEventStatus)
        End If

        Return c
    End Function

#End Region

End Class

''' <summary>
''' Event sub-type with default scheduling durations. Its properties raise no change notifications,
''' so a view bound to them does not refresh on edits made through the setters.
''' </summary>
Public Class CalendarEventSubType
    Inherits EqualityComparer(Of CalendarEventSubType)
    Implements ICloneable, INotifyPropertyChangedRecursive

    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(value As Integer)
            m_ID = value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            m_Name = value
        End Set
    End Property
    Public Property ShortName() As String
        Get
            Return m_ShortName
        End Get
        Set(value As String)
            m_ShortName = value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return m_Description
        End Get
        Set(value As String)
            m_Description = value
        End Set
    End Property
    Public Property EventType() As CalendarEventType
        Get
            Return m_EventType
        End Get
        Set(value As CalendarEventType)
            m_EventType = value
        End Set
    End Property

    ''' <summary>
    ''' Placeholder texts keep an unassigned sub-type readable in a view. ID -1 with the appointment
    ''' type is what any new instance compares equal on.
    ''' </summary>
    Private m_ID As Integer = -1
    Private m_Name As String = "Undefined Blocked Time"
    Private m_ShortName As String = "Undefined Short Name"
    Private m_Description As String = "Undefined Blocked Time Description"
    Private m_EventType As CalendarEventType = CalendarEventType.CalendarAppointment

    ' :: Properties ::
    Public Property DefaultTime As Integer
    ''' <summary>
    ''' These duration auto-properties default to 0 and are copied by Clone along with DefaultTime.
    ''' </summary>
    Public Property MinimumTime As Integer
    Public Property MaximumTime As Integer
    Public Property IncreamentalDuration As Integer

#Region " IEqualityComparable "

    ''' <summary>
    ''' Same rule as both Equals overloads: ID and EventType must match. Neither operand may be
    ''' Nothing, since both are read directly.
    ''' </summary>
    Public Shared Operator =(ByVal x As CalendarEventSubType, ByVal y As CalendarEventSubType) As Boolean
        Return x.ID = y.ID And x.EventType = y.EventType
    End Operator
    Public Shared Operator <>(ByVal x As CalendarEventSubType, ByVal y As CalendarEventSubType) As Boolean
        Return Not (x.ID = y.ID And x.EventType = y.EventType)
    End Operator

    Overrides Function Equals(ByVal x As CalendarEventSubType, ByVal y As CalendarEventSubType) As Boolean
        Return x.ID = y.ID And x.EventType = y.EventType
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If TypeOf obj Is CalendarEventSubType Then
            Return Me.ID = DirectCast(obj, CalendarEventSubType).ID And Me.EventType = DirectCast(obj, CalendarEventSubType).EventType
        Else
            Return MyBase.Equals(obj)
        End If
    End Function

    Public Overloads Overrides Function GetHashCode(obj As CalendarEventSubType) As Integer
        ' Xor of ID and the EventType value; for example, ID 5 with a type value of 1 gives 4.
        ' Equal sub-types share a hash because both inputs take part in equality.
        Return obj.ID Xor obj.EventType
    End Function

#End Region

#Region "ICloneable"
    ''' <summary>
    ''' Copies ID, names, type and the four durations. All of these are strings, integers or an
    ''' enum, so the copy holds no mutable object shared with the original.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim c As New CalendarEventSubType() With {.ID = ID, .Description = Description, .Name = Name, .ShortName = ShortName, .EventType = EventType, _
                                                  .DefaultTime = DefaultTime, .IncreamentalDuration = IncreamentalDuration, _
                                                  .MaximumTime = MaximumTime, .MinimumTime = MinimumTime}
        Return c
    End Function

#End Region

    ''' <summary>
    ''' ID of the comments thread.
    ''' </summary>
    Public Property CommentThreadID As Integer? Implements INotifyPropertyChangedRecursive.CommentThreadID

#Region " Property Change Notification "
    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    Public Sub RaisePropertyChanged() Implements INotifyPropertyChangedRecursive.RaisePropertyChanged
        ' Properties are looked up on the runtime type of this instance, so the names raised are
        ' its own properties.
        For Each prop As PropertyInfo In Reflection.FindProperties(Me.GetType())
            Me.OnPropertyChanged(New PropertyChangedEventArgs(prop.Name))
        Next
    End Sub
    Protected Sub RaisePropertyChanged(ParamArray PropertyNames() As String) Implements INotifyPropertyChangedRecursive.RaisePropertyChanged
        For Each p In PropertyNames
            Me.OnPropertyChanged(New PropertyChangedEventArgs(p))
        Next
    End Sub
    Protected Sub OnPropertyChanged(args As System.ComponentModel.PropertyChangedEventArgs) Implements INotifyPropertyChangedRecursive.OnPropertyChanged
        RaiseEvent PropertyChanged(Me, args)
    End Sub
#End Region

End Class


''' <summary>
''' Looser comparer that ignores EventType: sub-types with ID 4 under two different event types are
''' equal here but unequal under CalendarEventSubType's own Equals. The hash is the ID itself, which
''' stays consistent with this rule.
''' </summary>
Public Class CompareEventSubTypeByID
    Inherits EqualityComparer(Of CalendarEventSubType)

    Public Overrides Function Equals(x As CalendarEventSubType, y As CalendarEventSubType) As Boolean
        Return x.ID = y.ID
    End Function

    Public Overloads Overrides Function GetHashCode(obj As CalendarEventSubType) As Integer
        Return obj.ID
    End Function

End Class

''' <summary>
''' Lookup value identified by ID alone; name and description take no part in equality, hashing or
''' the operators.
''' </summary>
Public Class CalendarEventMadeType
    Inherits EqualityComparer(Of CalendarEventMadeType)
    Implements ICloneable

    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(value As Integer)
            m_ID = value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            m_Name = value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return m_Description
        End Get
        Set(value As String)
            m_Description = value
        End Set
    End Property

    ''' <summary>
    ''' ID -1 marks an unassigned value, and any two unassigned instances compare equal.
    ''' </summary>
    Private m_ID As Integer = -1
    Private m_Name As String = "Undefined CalendarEventMadeType"
    Private m_Description As String = "Undefined CalendarEventMadeType Description"

#Region " IEqualityComparable "

    Public Shared Operator =(ByVal x As CalendarEventMadeType, ByVal y As CalendarEventMadeType) As Boolean
        Return x.ID = y.ID
    End Operator

    Public Shared Operator <>(ByVal x As CalendarEventMadeType, ByVal y As CalendarEventMadeType) As Boolean
        Return x.ID <> y.ID
    End Operator

    Overrides Function Equals(ByVal x As CalendarEventMadeType, ByVal y As CalendarEventMadeType) As Boolean
        Return x.ID = y.ID
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If TypeOf obj Is CalendarEventMadeType Then
            Return Me.ID = DirectCast(obj, CalendarEventMadeType).ID
        Else
            Return MyBase.Equals(obj)
        End If
    End Function

    Public Overloads Overrides Function GetHashCode(obj As CalendarEventMadeType) As Integer
        Return obj.ID
    End Function

#End Region


#Region "ICloneable"
    ''' <summary>
    ''' Field-by-field copy; every field is a string or an integer, so the copy is independent of
    ''' the original.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Return New CalendarEventMadeType() With {.ID = ID, .Description = Description, .Name = Name}
    End Function
#End Region
End Class

''' <summary>
''' Event status keyed by ID only, in the same pattern as CalendarEventMadeType; CalendarEvent
''' starts each event with a fresh instance whose ID is -1.
''' </summary>
Public Class CalendarEventStatus
    Inherits EqualityComparer(Of CalendarEventStatus)
    Implements ICloneable

    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(value As Integer)
            m_ID = value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            m_Name = value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return m_Description
        End Get
        Set(value As String)
            m_Description = value
        End Set
    End Property

    Private m_ID As Integer = -1
    Private m_Name As String = "Undefined CalendarEventStatus"
    Private m_Description As String = "Undefined CalendarEventStatus Description"

#Region "IEqualityComparable"

    Public Shared Operator =(ByVal x As CalendarEventStatus, ByVal y As CalendarEventStatus) As Boolean
        Return x.ID = y.ID
    End Operator

    Public Shared Operator <>(ByVal x As CalendarEventStatus, ByVal y As CalendarEventStatus) As Boolean
        Return x.ID <> y.ID
    End Operator

    ''' <summary>
    ''' ID-only, matching the operators, Equals(Object) and the ID hash, so this comparer keeps a
    ''' status's hash consistent with its equality when used in hashed collections or Distinct.
    ''' </summary>
    Public Overrides Function Equals(ByVal x As CalendarEventStatus, ByVal y As CalendarEventStatus) As Boolean
        If (x.ID = y.ID) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If TypeOf (obj) Is CalendarEventStatus Then
            Return Me.ID = DirectCast(obj, CalendarEventStatus).ID
        Else
            Return MyBase.Equals(obj)
        End If
    End Function

    Public Overloads Overrides Function GetHashCode(obj As CalendarEventStatus) As Integer
        Return obj.ID
    End Function

#End Region
#Region "ICloneable"
    Public Function Clone() As Object Implements ICloneable.Clone
        Return New CalendarEventStatus() With {.ID = ID, .Description = Description, .Name = Name}
    End Function
#End Region
End Class
