' Sample view models and data for exercising calendar views. MasterCalendarExampleVM passes a task
' context with test search parts to its base and seeds the search criteria with one entry per
' list. Its relay commands fetch, save and reapply a task context through CalendarTestTaskEngine.
' DayControlTest builds one CalendarDay of blocked times, bookable slots and scheduled events,
' each placed by hour and minute offsets from midnight of the model's current date. CalendarTest
' fills three summary days at 0, 7 and 9 days from today. BlockedTime and BlockedTimeType are
' cloneable holders, and BlockedTime carries an unavailable slot type.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Imports Tormevo.Framework

Public Class MasterCalendarExampleVM
    Inherits CalendarViewModelBase(Of ClinicCalendarTaskContext)

    ''' <summary>
    ''' Protected, so a derived class can write it directly, but that path raises no change
    ''' notification; only the SearchPanelTitle setter does.
    ''' </summary>
    Protected m_SearchPanelTitle As String = "Search Title"

#Region "Page Loaded"
    Public Sub New()
        ' The base class receives one task context that already holds the test search engine,
        ' search criteria and filter, so SearchCriteria on the next line reads back the criteria
        ' object created here.
        MyBase.New(New ClinicCalendarTaskContext() With {.SearchEngine = New CalendarSearchEngineTest(), .SearchCriteria = New CalendarSearchCriteriaTest(), .Filter = New CalendarFilterTest()})

        Dim SummarySearchCriteria As CalendarSearchCriteriaBase = SearchCriteria

        ' AvailableEventSubTypes is replaced before the add, so any sub types already in it are
        ' dropped. DaysOfWeek, Groups, ResourceTypes, Attendees and Resources are added to in
        ' place, so they must already be non-null on a new criteria object.
        SummarySearchCriteria.AvailableEventSubTypes = New Framework.ThreadSafeObservableCollection(Of CalendarEventSubType)
        SummarySearchCriteria.AvailableEventSubTypes.Add(New CalendarEventSubType())

        SummarySearchCriteria.DaysOfWeek.Add(DayOfWeek.Friday)

        SummarySearchCriteria.Groups.Add(New CalendarGroup())
        SummarySearchCriteria.ResourceTypes.Add(New CalendarResourceType())
        SummarySearchCriteria.Attendees.Add(New CalendarContact())
        SummarySearchCriteria.Resources.Add(New CalendarResource())

        ' Serializes the criteria after each list holds one entry, so every added type goes
        ' through the XAML helper during construction.
        Dim TestSearchCriteria As String = XamlSerializationHelper.ObjectGraphtoXaml(SummarySearchCriteria)
    End Sub
#End Region

#Region "Commands"
    ''' <summary>
    ''' Each read of a command property builds a new RelayCommand. Bindings work, but two reads
    ''' never return the same instance.
    ''' </summary>
    Public ReadOnly Property TestCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnTestCommand)
        End Get
    End Property
    Public ReadOnly Property TestCommand1() As ICommand
        Get
            Return New RelayCommand(AddressOf OnTestCommand1)
        End Get
    End Property
    Public ReadOnly Property TestCommand2() As ICommand
        Get
            Return New RelayCommand(AddressOf OnTestCommand2)
        End Get
    End Property

    Public ReadOnly Property TestCommand3() As ICommand
        Get
            Return New RelayCommand(AddressOf OnTestCommand3)
        End Get
    End Property

    ''' <summary>
    ''' Calls ResultSet.FilteredResult.ClearResourcesWithChildren through OnClearResources without
    ''' checking either for Nothing.
    ''' </summary>
    Public ReadOnly Property ClearResources() As ICommand
        Get
            Return New RelayCommand(AddressOf OnClearResources)
        End Get
    End Property

    ''' <summary>
    ''' Binds to the overridable OnTimeSlotActivated, so the override in this class is the handler
    ''' that runs.
    ''' </summary>
    Public ReadOnly Property TimeSlotActivated As ICommand
        Get
            Return New RelayCommand(AddressOf OnTimeSlotActivated)
        End Get
    End Property
#End Region

#Region "Resource Dictionary"
    Public Property MyResourceDictionary As ResourceDictionary
#End Region

#Region "Testing Null TaskContext"

    Public Property SearchPanelTitle() As String
        Get
            Return m_SearchPanelTitle
        End Get
        Set(value As String)
            m_SearchPanelTitle = value
            ' The literal must match the property name; renaming the property without changing
            ' this string breaks binding updates.
            RaisePropertyChanged("SearchPanelTitle")
        End Set
    End Property

    ''' <summary>
    ''' Holds the context last returned by CalendarTestTaskEngine.GetTask and stays Nothing until
    ''' OnTestCommand or OnTestCommand2 runs.
    ''' </summary>
    Public Property SavedTaskContext As CalendarTestTaskContext
    ''' <summary>
    ''' Always fetches a new task and replaces any saved one before making this view model its
    ''' active context.
    ''' </summary>
    Private Sub OnTestCommand(value As Object)
        SavedTaskContext = CalendarTestTaskEngine.GetTask()
        SavedTaskContext.SetActiveContext(Me)
    End Sub

    Private Sub OnTestCommand1(value As Object)
        ' SavedTaskContext starts as Nothing. Until OnTestCommand or OnTestCommand2 runs, this
        ' does nothing.
        If SavedTaskContext Is Nothing Then Return
        SavedTaskContext.GetActiveContext(Me)
    End Sub

    ''' <summary>
    ''' Unlike OnTestCommand, reuses a saved context when one exists, so repeated runs keep applying
    ''' SetActiveContext to the same object.
    ''' </summary>
    Private Sub OnTestCommand2(value As Object)
        If SavedTaskContext Is Nothing Then
            SavedTaskContext = CalendarTestTaskEngine.GetTask()
        End If
        SavedTaskContext.SetActiveContext(Me)
    End Sub

    Private Sub OnTestCommand3(value As Object)
    End Sub

    Private Sub OnClearResources(value As Object)
        ResultSet.FilteredResult.ClearResourcesWithChildren()
    End Sub

    ''' <summary>
    ''' Doesn't call MyBase.OnTimeSlotActivated, so any base-class handling of an activated slot is
    ''' replaced here.
    ''' </summary>
    Protected Overrides Sub OnTimeSlotActivated(value As Object)
        Dim sourceAvail = SelectedAvailableEvents
        Dim sourceEvents = SelectedEvents
    End Sub

#End Region

    Private Sub MasterCalendarExampleVM_PageLoaded() Handles MyBase.PageLoaded
    End Sub


End Class

''' <summary>
''' Builds a single sample day whose times are offsets from midnight of the model's current date, as
''' computed by the Day overloads below.
''' </summary>
Public Class DayControlTest
    Inherits ViewModelBase

    Private m_CalendarDayData As CalendarDay
    ''' <summary>
    ''' StartTime and EndTime default to a fixed two-hour window, 12:00 to 14:00, that doesn't
    ''' follow the Day helpers.
    ''' </summary>
    Private m_StartTime As DateTime = New DateTime(2011, 7, 7, 12, 0, 0)
    Private m_EndTime As DateTime = New DateTime(2011, 7, 7, 14, 0, 0)

    Private m_EventData As New ThreadSafeObservableCollection(Of ICalendarEvent)

    Public Property CalendarDayData1 As CalendarDay
        Get
            Return m_CalendarDayData
        End Get
        Set(value As CalendarDay)
            m_CalendarDayData = value
            RaisePropertyChanged("CalendarDayData1")
        End Set
    End Property

    ''' <summary>
    ''' Computed on every read as 08:00 of the current model day, so after midnight it moves to the
    ''' next day.
    ''' </summary>
    Public ReadOnly Property StartDateTime As DateTime
        Get
            Return Day(8)
        End Get
    End Property

    Public Property StartTime As DateTime
        Get
            Return m_StartTime
        End Get
        Set(value As DateTime)
            m_StartTime = value
            RaisePropertyChanged("StartTime")
        End Set
    End Property

    Public Property EndTime As DateTime
        Get
            Return m_EndTime
        End Get
        Set(value As DateTime)
            m_EndTime = value
            RaisePropertyChanged("EndTime")
        End Set
    End Property

    Public ReadOnly Property Interval As TimeSpan
        Get
            ' A new 15-minute span on each read, always with the same value.
            Return New TimeSpan(0, 15, 0)
        End Get
    End Property

    Public Property EventData() As Framework.ThreadSafeObservableCollection(Of ICalendarEvent)
        Get
            Return m_EventData
        End Get
        Set(value As Framework.ThreadSafeObservableCollection(Of ICalendarEvent))
            m_EventData = value
            RaisePropertyChanged("EventData")
        End Set
    End Property

    Sub New()
        ' Builds the day in the constructor, so CalendarDayData1 and EventData are filled before
        ' any binding reads them.
        Initialize()
    End Sub

    Public Sub Initialize()
        InitializeCalendarDay()
    End Sub

    Public Sub InitializeCalendarDay()
        ' The field is set directly, bypassing the setter, so a single notification goes out on
        ' the next step once date, blocked times, slots and events are all in place.
        m_CalendarDayData = New CalendarDay
        m_CalendarDayData.Date = Day()
        m_CalendarDayData.Description = "Test Resource Day"
        m_CalendarDayData.BlockedTimes = InitializeBlockedTimes()
        m_CalendarDayData.TimeSlots = InitializeAvailableTimeSlots()
        m_CalendarDayData.ScheduledEvents = InitializeScheduledEvents()

        RaisePropertyChanged("CalendarDayData1")

        ' Calls InitializeScheduledEvents a second time, so EventData holds separate event objects
        ' with the same values as CalendarDayData1.ScheduledEvents; changing one set doesn't
        ' change the other.
        EventData = New ThreadSafeObservableCollection(Of ICalendarEvent)(InitializeScheduledEvents())
    End Sub

    Private Function InitializeBlockedTimes() As IList(Of BlockedTime)
        Dim result As IList(Of BlockedTime) = New List(Of BlockedTime)

        ' Morning block runs 00:00 to 08:00. Day(24) is the next midnight, so the evening block
        ' ends exactly at the end of the day. Both take a default BlockedTimeType with ID -1.
        result.Add(CreateNewBlockedTime(Day(0), Day(8), "Closed In the Morning", New BlockedTimeType()))
        result.Add(CreateNewBlockedTime(Day(20), Day(24), "Closed At Night", New BlockedTimeType()))

        Return result
    End Function

    Private Function InitializeAvailableTimeSlots() As IList(Of TimeSlot)
        Dim result As IList(Of TimeSlot) = New List(Of TimeSlot)

        Dim now As Date = DayAtMidnight(Date.Now)

        ' The second argument to Day is minutes, so Day(10, 30) is 10:30 and Day(15, 3) is 15:03.
        ' This gives slots from 09:00 to 10:30 and from 12:10 to 15:03, with sub-type IDs 1 and 2.
        result.Add(CreateNewTimeslot(Day(9), Day(10, 30), "BreastFeeding",
                                     New CalendarEventSubType() With {.Name = "Event1", .ID = 1,
                                                                      .Description = "First Event"}))

        result.Add(CreateNewTimeslot(Day(12, 10), Day(15, 3), "BreastFeeding",
                                     New CalendarEventSubType() With {.Name = "Event2", .ID = 2,
                                                                      .Description = "Second Event"}))

        Return result
    End Function

    Private Function InitializeScheduledEvents() As IList(Of ICalendarEvent)
        Dim result As IList(Of ICalendarEvent) = New List(Of ICalendarEvent)

        ' The events run 08:00-10:30, 13:30-16:00, 14:30-17:00 and 16:30-18:00, so the last three
        ' overlap one after another and the first starts as the morning block ends. All four use
        ' ID 1. Each gets its own empty attendee list, because InitializeAttendees runs again for
        ' each argument.
        result.Add(CreateNewCalendarEvent(Day(8), Day(10, 30), 1, "Domino Tournament", InitializeAttendees))
        result.Add(CreateNewCalendarEvent(Day(13, 30), Day(16), 1, "Daydream Time", InitializeAttendees))
        result.Add(CreateNewCalendarEvent(Day(14, 30), Day(17), 1, "Time I actualy work.", InitializeAttendees))
        result.Add(CreateNewCalendarEvent(Day(16, 30), Day(18), 1, "Daily restroom break.", InitializeAttendees))

        Return result
    End Function

    Private Function InitializeAttendees() As List(Of CalendarContact)
        Return New List(Of CalendarContact)
    End Function

    Private Function CreateNewTimeslot(StartTime As DateTime, EndTime As DateTime, _
                                       Description As String, EventSubType As CalendarEventSubType) As TimeSlot
        Dim result As New TimeSlot
        result.StartTime = StartTime
        result.EndTime = EndTime
        result.Description = Description
        result.EventSubType = EventSubType

        Return result
    End Function

    Private Function CreateNewBlockedTime(StartTime As DateTime, EndTime As DateTime, Description As String, BlockedType As BlockedTimeType) As BlockedTime
        Dim result As New BlockedTime
        result.StartTime = StartTime
        result.EndTime = EndTime
        result.Description = Description
        result.Type = BlockedType

        Return result
    End Function

    Private Function CreateNewCalendarEvent(StartTime As DateTime, EndTime As DateTime, ID As Integer,
                                            Attendees As List(Of CalendarContact),
                                            EventType As CalendarEventType, EventSubType As CalendarEventSubType) As CalendarEvent
        Dim result As New CalendarEvent
        result.ID = ID
        result.StartTime = StartTime
        result.EndTime = EndTime
        result.Attendees = Attendees
        result.EventSubType = EventSubType

        Return result
    End Function

    ''' <summary>
    ''' Each event gets a fresh default CalendarEventSubType, so no two events share a sub-type
    ''' instance.
    ''' </summary>
    Private Function CreateNewCalendarEvent(StartTime As DateTime, EndTime As DateTime, ID As Integer,
                                            Subject As String, Attendees As List(Of CalendarContact)) As CalendarEvent
        Dim result As New CalendarEvent
        result.ID = ID
        result.StartTime = StartTime
        result.EndTime = EndTime
        result.Subject = Subject
        result.Attendees = Attendees
        result.EventSubType = New CalendarEventSubType()

        Return result
    End Function

    Private Function CreateNewCalendarContact(FirstName As String, LastName As String, PhoneNumber As String, Address As Model.Address) As CalendarContact
        Dim result As New CalendarContact
        result.FirstName = FirstName
        result.LastName = LastName
        result.PhoneNumber = PhoneNumber
        result.Address = Address

        Return result
    End Function

    ''' <summary>
    ''' Each call reads TormevoDateTime.Now again. Values built just before and after
    ''' midnight can therefore land on different days.
    ''' </summary>
    Private Function Day() As DateTime
        Return DayAtMidnight(Model.TormevoDateTime.Now)
    End Function
    ''' <summary>
    ''' Adds whole hours to midnight. Day(20) is 20:00, and values of 24 or more roll into later
    ''' days.
    ''' </summary>
    Private Function Day(Hour As Integer) As DateTime
        Return Day().AddHours(Hour)
    End Function
    ''' <summary>
    ''' Adds minutes after the hours, so minutes over 59 carry. Day(10, 90) gives 11:30.
    ''' </summary>
    Private Function Day(Hour As Integer, Minutes As Integer) As DateTime
        Return Day(Hour).AddMinutes(Minutes)
    End Function

End Class

''' <summary>
''' Sample data for a month view: three summary days, a nullable selected date and optional month
''' and year values.
''' </summary>
Public Class CalendarTest
    Inherits ViewModelBase

    Private m_CalendarData As IList(Of IList(Of ICalendarDay))
    Private m_CalendarDays As IList(Of ICalendarDay)
    ''' <summary>
    ''' Created at declaration so the constructor can add to it. The other list fields start as
    ''' Nothing.
    ''' </summary>
    Private m_SummaryDays As IList(Of SummaryDay) = New List(Of SummaryDay)
    Private m_CalSelectedDate As Date?
    Private m_CalSelectedDates As ObservableCollection(Of Date)
    Private m_CalBlackoutDates As ObservableCollection(Of CalendarDateRange)

    Private m_CurrentMonth As Integer?
    Private m_CurrentYear As Integer?

#Region "Properties"
    Public Property CalendarData() As IList(Of IList(Of ICalendarDay))
        Get
            Return m_CalendarData
        End Get
        Set(value As IList(Of IList(Of ICalendarDay)))

        End Set
    End Property

    ''' <summary>
    ''' Unlike CalSelectedDate and the other selection properties, CalendarDays and SummaryDays
    ''' raise no change notification, so replacing the list after binding doesn't refresh the view.
    ''' </summary>
    Public Property CalendarDays() As IList(Of ICalendarDay)
        Get
            Return m_CalendarDays
        End Get
        Set(value As IList(Of ICalendarDay))
            m_CalendarDays = value
        End Set
    End Property

    Public Property SummaryDays() As IList(Of SummaryDay)
        Get
            Return m_SummaryDays
        End Get
        Set(value As IList(Of SummaryDay))
            m_SummaryDays = value
        End Set
    End Property

    Public Property CalSelectedDate As Date?
        Get
            Return Me.m_CalSelectedDate
        End Get
        Set(value As Date?)
            Me.m_CalSelectedDate = value
            RaisePropertyChanged("CalSelectedDate")
        End Set
    End Property

    Public Property CalSelectedDates As ObservableCollection(Of Date)
        Get
            Return Me.m_CalSelectedDates
        End Get
        Set(value As ObservableCollection(Of Date))
            Me.m_CalSelectedDates = value
            RaisePropertyChanged("CalSelectedDates")
        End Set
    End Property

    Public Property CalBlackoutDates As ObservableCollection(Of CalendarDateRange)
        Get
            Return Me.m_CalBlackoutDates
        End Get
        Set(value As ObservableCollection(Of CalendarDateRange))
            Me.m_CalBlackoutDates = value
            RaisePropertyChanged("CalBlackoutDates")
        End Set
    End Property

    ''' <summary>
    ''' CurrentMonth and CurrentYear stay Nothing until assigned and raise no change notification.
    ''' </summary>
    Public Property CurrentMonth As Integer?
        Get
            Return Me.m_CurrentMonth
        End Get
        Set(value As Integer?)
            Me.m_CurrentMonth = value
        End Set
    End Property

    Public Property CurrentYear As Integer?
        Get
            Return Me.m_CurrentYear
        End Get
        Set(value As Integer?)
            Me.m_CurrentYear = value
        End Set
    End Property

#End Region

    Public Sub New()
        Dim sd1 As SummaryDay = New SummaryDay()
        sd1.Date = Today
        sd1.Description = "Test CalendarDay 1"
        ' Event times come from formatting the date with the current culture's short pattern and
        ' appending a time such as " 8:00AM". The DateTime.Parse calls therefore need that culture
        ' to accept the combined text.
        Dim ds1 As String = sd1.Date.ToShortDateString
        Dim el1 As New List(Of ICalendarEvent)
        el1.Add(New CalendarEvent() With {.Subject = "#01 Test Appointment", .Location = "Room 101",
                                          .StartTime = DateTime.Parse(ds1 + " 8:00AM"),
                                          .EndTime = DateTime.Parse(ds1 + " 9:00AM")})
        el1.Add(New CalendarEvent() With {.Subject = "#02 Test Appointment", .Location = "Room 102",
                                          .StartTime = DateTime.Parse(ds1 + " 3:00PM"),
                                          .EndTime = DateTime.Parse(ds1 + " 4:30PM")})
        sd1.ScheduledEvents = el1
        Me.m_SummaryDays.Add(sd1)

        Dim sd2 As SummaryDay = New SummaryDay()
        ' Today comes from the local clock. DayControlTest instead builds its days from
        ' TormevoDateTime.Now.
        sd2.Date = DateAdd(DateInterval.Day, 7, Today)
        sd2.Description = "Test CalendarDay 2"
        Dim ds2 As String = sd2.Date.ToShortDateString
        Dim el2 As New List(Of ICalendarEvent)
        el2.Add(New CalendarEvent() With {.Subject = "#03 Test Appointment", .Location = "Room 103",
                                          .StartTime = DateTime.Parse(ds2 + " 9:30AM"),
                                          .EndTime = DateTime.Parse(ds2 + " 10:00AM")})
        el2.Add(New CalendarEvent() With {.Subject = "#04 Test Appointment", .Location = "Room 104",
                                          .StartTime = DateTime.Parse(ds2 + " 1:00PM"),
                                          .EndTime = DateTime.Parse(ds2 + " 1:45PM")})
        sd2.ScheduledEvents = el2
        Me.m_SummaryDays.Add(sd2)


        Dim sd3 As SummaryDay = New SummaryDay()
        ' The blocked day gets only IsBlockedDay and no ScheduledEvents list, so that property
        ' keeps SummaryDay's default.
        sd3.Date = DateAdd(DateInterval.Day, 9, Today)
        sd3.Description = "Test Blocked Day"
        sd3.IsBlockedDay = True
        Me.m_SummaryDays.Add(sd3)


    End Sub

#Region "OnCalendarEvents"
    ''' <summary>
    ''' Returns a new RelayCommand on each read, like the commands above.
    ''' </summary>
    Public ReadOnly Property MonthChangedCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnMonthChanged)
        End Get
    End Property
    Private Sub OnMonthChanged(e As Object)

    End Sub
#End Region


End Class

''' <summary>
''' A span of unavailable time for a day's schedule. By default it holds a placeholder type and a
''' slot type that marks it as not available.
''' </summary>
Public Class BlockedTime
    Implements IDuration
    Implements ICalendarSlot
    Implements ICloneable

    Private m_StartTime As DateTime
    Private m_EndTime As DateTime
    Private m_Description As String = "Default Blocked Time Description"
    ''' <summary>
    ''' The initializer gives every new BlockedTime a non-null Type with ID -1. Its names differ
    ''' from BlockedTimeType's own defaults.
    ''' </summary>
    Private m_Type As New BlockedTimeType With {.ID = -1, .Name = "Undefined Blocked Time Type", _
                                                .Description = "Undefined Blocked Time Type Description"}
    ''' <summary>
    ''' PrecedenceID is the integer value of AppointmentModule.TimeSlotType.BlockedTime and Name is
    ''' that member's string value. The slot is unavailable and affects both the events and the
    ''' availability panels.
    ''' </summary>
    Private m_SlotType As ICalendarSlotType = New CalendarSlotType With {.PrecedenceID = CInt(AppointmentModule.TimeSlotType.BlockedTime), _
                                                                         .Name = AppointmentModule.TimeSlotType.BlockedTime.StringValue(), _
                                                                         .IsAvailable = False, _
                                                                         .EffectsEventsPanel = True, _
                                                                         .EffectsAvailabilityPanel = True}
    Private m_IsConflicting As Boolean

    Public Property StartTime As DateTime Implements IDuration.StartTime
        Get
            Return m_StartTime
        End Get
        Set(value As DateTime)
            m_StartTime = value
        End Set
    End Property

    Public Property EndTime As DateTime Implements IDuration.EndTime
        Get
            Return m_EndTime
        End Get
        Set(value As DateTime)
            m_EndTime = value
        End Set
    End Property

    Public Property Description As String
        Get
            Return m_Description
        End Get
        Set(value As String)
            m_Description = value
        End Set
    End Property

    Public Property SlotType As ICalendarSlotType
        Get
            Return m_SlotType
        End Get
        Set(value As ICalendarSlotType)
            m_SlotType = value
        End Set
    End Property

    Public Property Type As BlockedTimeType
        Get
            Return m_Type
        End Get
        Set(value As BlockedTimeType)
            m_Type = value
        End Set
    End Property


    Public Property IsConflictingTimeslot As Boolean Implements ICalendarSlot.IsConflictingTimeslot
        Get
            Return m_IsConflicting
        End Get
        Set(value As Boolean)
            m_IsConflicting = value
        End Set
    End Property


    ''' <summary>
    ''' Copies times and description, and deep-copies Type through its own Clone. SlotType and
    ''' IsConflictingTimeslot aren't copied, so the clone gets the default slot type and False. A
    ''' Type of Nothing throws a NullReferenceException here.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim result As New BlockedTime
        result.StartTime = Me.StartTime
        result.EndTime = Me.EndTime
        result.Description = Me.Description
        result.Type = CType(Me.Type.Clone(), BlockedTimeType)

        Return result
    End Function
End Class

Public Class BlockedTimeType
    Implements ICloneable

    ''' <summary>
    ''' An ID of -1 with the placeholder names marks a type that hasn't been defined.
    ''' </summary>
    Private m_ID As Integer = -1
    Private m_Name As String = "Undefined Blocked Time"
    Private m_Description As String = "Undefined Blocked Time Description"

    Public Property ID As Integer
        Get
            Return m_ID
        End Get
        Set(value As Integer)
            m_ID = value
        End Set
    End Property

    Public Property Name As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            m_Name = value
        End Set
    End Property

    Public Property Description As String
        Get
            Return m_Description
        End Get
        Set(value As String)
            m_Description = value
        End Set
    End Property


    ''' <summary>
    ''' Copies all three members into a new instance, so the clone and the source can change ID,
    ''' Name or Description independently.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim result As New BlockedTimeType With {.Name = Name,
                                                .ID = ID,
                                                .Description = Description}
        Return result
    End Function
End Class
