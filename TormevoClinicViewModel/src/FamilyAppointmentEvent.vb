Imports System.ComponentModel
Imports Tormevo.Framework


''' <summary>
''' This is the implementation of the ICalendarEvent interface for a Calendar Event that hold multiple appointments for a family
''' </summary>
Public Class FamilyAppointmentEvent

    Inherits EqualityComparer(Of ICalendarEvent)
    Implements ICalendarEvent
    Implements INotifyPropertyChangedRecursive


    Public Property Appointments As IList(Of CalendarAppointment)
        Get
            Return m_Appointments
        End Get
        Set(value As IList(Of CalendarAppointment))
            ' The list is kept by reference, so later changes to the caller's list show through
            ' the derived properties, but the summaries are not rebuilt for them.
            m_Appointments = value
            ' A Nothing value skips the rebuild, so the previous summaries stay in place.
            If value IsNot Nothing Then
                m_IndividualAppointmentsInfo.Clear()
                For Each Item In m_Appointments
                    ' A "Checkup" appointment whose display texts are 9:00 and 9:30 gives "Checkup
                    ' - 9:00 to 9:30".
                    Dim DisplayText = Item.Description & " - " & Item.StartTimeDisplay & " to " & Item.EndTimeDisplay
                    m_IndividualAppointmentsInfo.Add(New DisplayStringValue With {.Name = DisplayText})
                Next
            End If
            ' The parameterless overload notifies every property, which is needed because the
            ' times, attendees, resources, summaries and flags all derive from this list.
            RaisePropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Starts empty so Attendees, Resources and the summaries work before any assignment. StartTime
    ''' and EndTime index the first sorted time, so they throw until at least one appointment
    ''' exists.
    ''' </summary>
    Private m_Appointments As IList(Of CalendarAppointment) = _
       New Tormevo.Framework.ThreadSafeObservableCollection(Of CalendarAppointment)


    Public ReadOnly Property IndividualAppointmentsInfo As IList(Of DisplayStringValue)
        Get
            ' Returns the live list that the Appointments setter clears and refills in place, so a
            ' held reference sees each rebuild.
            Return m_IndividualAppointmentsInfo
        End Get
    End Property

    Private m_IndividualAppointmentsInfo As IList(Of DisplayStringValue) = _
        New List(Of DisplayStringValue)

    ''' <summary>
    ''' Gets or sets the attendees.
    ''' </summary>
    ''' <value>
    ''' The attendees.
    ''' </value>
    Public Overloads Property Attendees As IList(Of CalendarContact) Implements ICalendarEvent.Attendees
        Get
            ' Returns a new list each time, so adding to or removing from the result changes
            ' nothing. Changes must go through the setter. A contact found on two appointments
            ' appears twice.
            Return Appointments.SelectMany(Function(Item) Item.Attendees).Concat(m_Attendees).ToList
        End Get
        Set(value As IList(Of CalendarContact))
            Dim AllAttendeesOfAppointments = Appointments.SelectMany(Function(Item) Item.Attendees).ToList
            ' The incoming list is split against the contacts the appointments already hold.
            ' Contacts that no appointment has are kept here as extras, and contacts missing from
            ' the value are taken out of every appointment. For example, appointments holding A
            ' and B with a value of B and C leave C as the only extra and remove A from the
            ' appointments. Membership follows the contact's Equals, and a Nothing value throws.
            m_Attendees = (From Item In value Where Not AllAttendeesOfAppointments.Contains(Item)).ToList
            Dim AttendeesRemovedDirectly = (From Item In AllAttendeesOfAppointments Where Not value.Contains(Item)).ToList

            'Need to remove attendees from the appointments.
            'Manually calling pull down method to ensure all changes are propagated
            For Each _AppointmentItem In Appointments
                _AppointmentItem.Attendees = (From item In _AppointmentItem.Attendees Where Not AttendeesRemovedDirectly.Contains(item)).ToList
            Next

            RaisePropertyChanged("Attendees")
        End Set
    End Property

    Private m_Attendees As IList(Of CalendarContact) = New List(Of CalendarContact)

    ''' <summary>
    ''' Gets or sets the description.
    ''' </summary>
    ''' <value>
    ''' The description.
    ''' </value>
    Public Overloads Property Description As String Implements ICalendarEvent.Description
        Get
            Return m_Description
        End Get
        Set(value As String)
            m_Description = value
            RaisePropertyChanged("Description")
        End Set
    End Property

    Private m_Description As String

    Private m_CommentThreadID As Integer?

    ''' <summary>
    ''' ID of the comments thread.
    ''' </summary>
    Public Property CommentThreadID As Integer? Implements INotifyPropertyChangedRecursive.CommentThreadID
        Get
            Return m_CommentThreadID
        End Get
        Set(value As Integer?)
            m_CommentThreadID = value
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the equality comparer to use.
    ''' </summary>
    ''' <value>
    ''' The equality comparer.
    ''' </value>
    Property EqualityComparerToUse As System.Collections.Generic.IEqualityComparer(Of ICalendarEvent) Implements ICalendarEvent.EqualityComparerToUse
        Get
            Return m_EqualityCompareToUse
        End Get
        Set(value As System.Collections.Generic.IEqualityComparer(Of ICalendarEvent))
            m_EqualityCompareToUse = value
            RaisePropertyChanged("EqualityComparerToUse")
        End Set
    End Property
    Private m_EqualityCompareToUse As IEqualityComparer(Of ICalendarEvent)

    ''' <summary>
    ''' Gets or sets the type of the event.
    ''' </summary>
    ''' <value>
    ''' The type of the event.
    ''' </value>
    Property EventType As CalendarEventType Implements ICalendarEvent.EventType
        Get
            Return m_EventType
        End Get
        Set(value As CalendarEventType)
            m_EventType = value
            RaisePropertyChanged("EventType")
        End Set
    End Property
    Private m_EventType As CalendarEventType

    ''' <summary>
    ''' Gets or sets the sub type of the event.
    ''' </summary>
    ''' <value>
    ''' The sub type of the event.
    ''' </value>
    Property EventSubType As CalendarEventSubType Implements ICalendarEvent.EventSubType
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
    '''  Gets or sets the group.
    ''' </summary>
    ''' <value>
    ''' The group.
    ''' </value>
    Public Overloads Property Group As CalendarGroup Implements ICalendarEvent.Group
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
    '''  Gets or sets the family ID.
    ''' </summary>
    ''' <value>
    ''' The Family ID.
    ''' </value>
    Public Overloads Property GroupingID As Integer Implements ICalendarEvent.GroupingID
        Get
            Return m_FamilyID
        End Get
        Set(value As Integer)
            m_FamilyID = value
            RaisePropertyChanged("GroupingID")
        End Set
    End Property

    Private m_FamilyID As Integer

    ''' <summary>
    '''  Gets or sets the ID.
    ''' </summary>
    ''' <value>
    ''' The ID.
    ''' </value>
    Public Overloads Property ID As Integer Implements ICalendarEvent.ID
        Get
            Return m_ID
        End Get
        Set(value As Integer)
            m_ID = value
            RaisePropertyChanged("ID")
        End Set
    End Property

    Private m_ID As Integer

    ''' <summary>
    ''' Gets or sets the location.
    ''' </summary>
    ''' <value>
    ''' The location.
    ''' </value>
    Public Overloads Property Location As String Implements ICalendarEvent.Location
        Get
            Return m_Location
        End Get
        Set(value As String)
            m_Location = value
            RaisePropertyChanged("Location")
        End Set
    End Property
    Private m_Location As String


    ''' <summary>
    ''' Gets or sets the resources (people, location and equipment).
    ''' </summary>
    ''' <value>
    ''' The resources.
    ''' </value>
    Public Overloads Property Resources As IList(Of CalendarResource) Implements ICalendarEvent.Resources
        Get
            ' Returns a new list each time, and a resource shared by two appointments appears
            ' twice.
            Return Appointments.SelectMany(Function(Item) Item.Resources).Concat(m_Resources).ToList
        End Get
        Set(value As IList(Of CalendarResource))
            ' Same split as Attendees: resources no appointment holds are kept as extras, and
            ' resources missing from the value are removed from each appointment.
            Dim AllResourcesOfAppointments = Appointments.SelectMany(Function(Item) Item.Resources).ToList
            m_Resources = (From Item In value Where Not AllResourcesOfAppointments.Contains(Item)).ToList
            Dim ResourcesRemovedDirectly = (From Item In AllResourcesOfAppointments Where Not value.Contains(Item)).ToList

            'Need to remove resources from the appointments.
            'Manually calling pull down method to ensure all changes are propagated
            For Each _AppointmentItem In Appointments
                _AppointmentItem.Resources = (From item In _AppointmentItem.Resources Where Not ResourcesRemovedDirectly.Contains(item)).ToList
            Next

            RaisePropertyChanged("Resources")
        End Set
    End Property

    Private m_Resources As IList(Of CalendarResource) = New List(Of CalendarResource)

    ''' <summary>
    ''' Gets or sets the subject.
    ''' </summary>
    ''' <value>
    ''' The subject.
    ''' </value>
    Public Property Subject As String Implements ICalendarEvent.Subject
        Get
            Return m_Subject
        End Get
        Set(value As String)
            m_Subject = value
            RaisePropertyChanged("Subject")
        End Set
    End Property
    Private m_Subject As String

    ''' <summary>
    ''' Gets or sets the end time.
    ''' </summary>
    ''' <value>
    ''' The end time.
    ''' </value>
    Public Overloads Property EndTime As DateTime Implements ICalendarEvent.EndTime
        Get
            'Need the MAX End Time from the Appointments
            Return Appointments.Select(Function(item) item.EndTime).OrderByDescending(Function(_Date) _Date)(0)
        End Get
        Set(value As DateTime)
            'Only update the End time for the last appointment within the office
            Dim LastEndTime = Appointments.Select(Function(item) item.EndTime).OrderByDescending(Function(_Date) _Date)(0)
            Dim theAppointment = Appointments.FirstOrDefault(Function(Item) Item.EndTime = LastEndTime)
            If theAppointment IsNot Nothing Then
                theAppointment.EndTime = value
            End If
            RaisePropertyChanged("EndTime", "CanModifyEvent")
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the start time.
    ''' </summary>
    ''' <value>
    ''' The start time.
    ''' </value>
    Public Overloads Property StartTime As DateTime Implements ICalendarEvent.StartTime
        Get
            'Need the MIN start Time from the Appointments
            Return Appointments.Select(Function(item) item.StartTime).OrderBy(Function(_Date) _Date)(0)
        End Get
        Set(value As DateTime)
            'Only update the start time for the first appointment within the office
            Dim FirstStartTime = Appointments.Select(Function(item) item.StartTime).OrderBy(Function(_Date) _Date)(0)
            Dim theAppointment = Appointments.FirstOrDefault(Function(Item) Item.StartTime = FirstStartTime)
            If theAppointment IsNot Nothing Then
                theAppointment.StartTime = value
            End If
            RaisePropertyChanged("StartTime", "CanModifyEvent")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the type of the slot.
    ''' </summary>
    ''' <value>
    ''' The type of the slot.
    ''' </value>
    Public Overloads Property SlotType As ICalendarSlotType Implements ICalendarEvent.SlotType
        Get
            Return m_SlotType
        End Get
        Set(value As ICalendarSlotType)
            m_SlotType = value
        End Set
    End Property
    ''' <summary>
    ''' Defaults so SlotType is never Nothing unless it is set that way.
    ''' </summary>
    Private m_SlotType As ICalendarSlotType = New CalendarSlotTypeDefault

    ''' <summary>
    ''' Status of the family event as a whole; the appointments keep their own.
    ''' </summary>
    Public Property Status As CalendarEventStatus Implements ICalendarEvent.Status
        Get
            Return m_Status
        End Get
        Set(value As CalendarEventStatus)
            m_Status = value
            RaisePropertyChanged("Status")
        End Set
    End Property
    Private m_Status As CalendarEventStatus

    ''' <summary>
    ''' True when any of the appointments conflicts; setting it marks every appointment.
    ''' </summary>
    Public Property IsConflictingEvent As Boolean Implements ICalendarEvent.IsConflictingEvent
        Get
            Return Appointments.Any(Function(_A) _A.IsConflictingEvent)
        End Get
        Set(value As Boolean)
            For Each _A In Appointments
                _A.IsConflictingEvent = value
            Next
            RaisePropertyChanged("IsConflictingEvent")
        End Set
    End Property

    Public ReadOnly Property IsPastDayEvent As Boolean Implements ICalendarEvent.IsPastDayEvent
        Get
            ' All is True on an empty list, so an event with no appointments counts as past.
            Return Appointments.All(Function(_A) _A.IsPastEvent)
        End Get
    End Property


    Public Overloads ReadOnly Property CanModifyEvent As Boolean Implements ICalendarEvent.CanModifyEvent
        Get
            ' All is True on an empty list, so an event with no appointments counts as modifiable.
            Return Appointments.All(Function(_A) _A.CanModifyEvent)
        End Get
    End Property

    Public Function Clone() As Object Implements System.ICloneable.Clone
        'Create a copy of the base object that we can use
        Dim TargetObject As New FamilyAppointmentEvent With {.ID = Me.ID, _
                                                          .Appointments = Me.Appointments, _
                                                          .Description = Me.Description, _
                                                          .Subject = Me.Subject, _
                                                          .GroupingID = Me.GroupingID, _
                                                          .Location = Me.Location, _
                                                          .EventType = Me.EventType}

        ' Times and attendees are set while the copy still holds this event's appointments, so
        ' only the extra attendees are kept on the copy; an event without appointments has none.
        If Me.Appointments IsNot Nothing Then
            If Me.Appointments.Count > 0 Then
                TargetObject.StartTime = Me.StartTime
                TargetObject.EndTime = Me.EndTime
            End If
            TargetObject.Attendees = Me.Attendees
        End If

        ' Each appointment is cloned one by one; a Nothing list leaves the copy with an empty
        ' collection.
        Dim Resources As New Tormevo.Framework.ThreadSafeObservableCollection(Of CalendarAppointment)
        If Me.Appointments IsNot Nothing Then
            For Each Appointment As CalendarAppointment In Me.Appointments
                Resources.Add(Appointment.Clone)
            Next
        End If
        ' Swapping in per-appointment clones means later edits to the copy do not reach this
        ' event's appointments. The setter also rebuilds the copy's summaries from the cloned
        ' items.
        TargetObject.Appointments = Resources

        If Me.EventSubType IsNot Nothing Then
            TargetObject.EventSubType = Me.EventSubType.Clone
        End If

        If Me.Group IsNot Nothing Then
            TargetObject.Group = Me.Group.Clone
        End If

        ' When the source has no slot type, the copy keeps its own CalendarSlotTypeDefault rather
        ' than Nothing.
        If Me.SlotType IsNot Nothing Then
            TargetObject.SlotType = Me.SlotType.Clone
        End If
        Return TargetObject
    End Function


    Public Shared Operator =(ByVal x As FamilyAppointmentEvent, ByVal y As FamilyAppointmentEvent) As Boolean
        Return x.Equals(y)
    End Operator

    Public Shared Operator <>(ByVal x As FamilyAppointmentEvent, ByVal y As FamilyAppointmentEvent) As Boolean
        Return Not x.Equals(y)
    End Operator

    ''' <summary>
    ''' Delegates to the first event's own Equals, so comparer equality follows the instance rules.
    ''' x must not be Nothing.
    ''' </summary>
    Public Overloads Overrides Function Equals(x As ICalendarEvent, y As ICalendarEvent) As Boolean
        Return x.Equals(y)
    End Function

    Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
        If TypeOf (obj) Is ICalendarEvent Then
            If EqualityComparerToUse IsNot Nothing Then
                Return EqualityComparerToUse.Equals(Me, CType(obj, ICalendarEvent))
            Else
                If CType(obj, ICalendarEvent).EqualityComparerToUse IsNot Nothing Then
                    Return CType(obj, ICalendarEvent).EqualityComparerToUse.Equals(Me, CType(obj, ICalendarEvent))
                Else
                    Dim _Event0 = TryCast(obj, FamilyAppointmentEvent)
                    If _Event0 Is Nothing Then
                        Return False
                    End If

                    ' Only checks that every appointment here has a match in obj, so obj may hold
                    ' extra appointments and still be equal. With no appointments here, any
                    ' FamilyAppointmentEvent matches.
                    Dim IsEqual = True
                    For Each Item In Appointments
                        If Not _Event0.Appointments.Any(Function(SubItem) SubItem.Equals(Item)) Then
                            IsEqual = False
                            Exit For
                        End If
                    Next

                    Return IsEqual
                End If
            End If
        End If
        ' Objects that are not calendar events fall back to the base comparison.
        Return MyBase.Equals(obj)

    End Function

    Public Overloads Overrides Function GetHashCode(ByVal obj As ICalendarEvent) As Integer
        ' A constant hash puts every event in one bucket, so hashed collections using this
        ' comparer always fall back to Equals.
        Return 0
    End Function

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Public Overloads Sub RaisePropertyChanged() Implements Framework.INotifyPropertyChangedRecursive.RaisePropertyChanged
        ' Raises one notification per property FindProperties returns, so bindings re-read every
        ' derived total together.
        For Each Item In Tormevo.Framework.Reflection.FindProperties(Me.GetType)
            OnPropertyChanged(New PropertyChangedEventArgs(Item.Name))
            If GetType(INotifyPropertyChangedRecursive).IsAssignableFrom(Item.PropertyType) Then
                If CType(Item.GetValue(Me, Nothing), INotifyPropertyChangedRecursive) IsNot Nothing Then
                    CType(Item.GetValue(Me, Nothing), INotifyPropertyChangedRecursive).RaisePropertyChanged()
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Raises only the named properties, and nothing at all when no names are given.
    ''' </summary>
    Public Overloads Sub RaisePropertyChanged(ParamArray PropertyNames() As String) Implements Framework.INotifyPropertyChangedRecursive.RaisePropertyChanged
        For Each Item In PropertyNames
            OnPropertyChanged(New PropertyChangedEventArgs(Item))
        Next
    End Sub

    Public Sub OnPropertyChanged(args As System.ComponentModel.PropertyChangedEventArgs) Implements Framework.INotifyPropertyChangedRecursive.OnPropertyChanged
        RaiseEvent PropertyChanged(Me, args)
    End Sub

End Class
