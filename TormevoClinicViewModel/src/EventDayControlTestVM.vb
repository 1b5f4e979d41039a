' Holds one sample CalendarDay for the current day, built when the view model is constructed.
' Initialize fills in blocked times, two available slots and four overlapping scheduled events,
' all timed by the Day overloads relative to TormevoDateTime.Now. It then raises a change
' notification for CalendarDayData1. StartDateTime and Interval supply an 8:00 start and a
' 15-minute step alongside that data.
Imports Tormevo.Framework
Imports Tormevo.Model

Public Class EventDayControlTestVM
    Inherits ViewModelBase

    Public Sub New()
        Initialize()
    End Sub

    Private m_CalendarDayData As CalendarDay
    ''' <summary>
    ''' The setter raises PropertyChanged under the name CalendarDayData1, which must match the
    ''' property name for bound views to refresh.
    ''' </summary>
    Public Property CalendarDayData1() As CalendarDay
        Get
            Return m_CalendarDayData
        End Get
        Set(value As CalendarDay)
            m_CalendarDayData = value
            RaisePropertyChanged("CalendarDayData1")
        End Set
    End Property


    ''' <summary>
    ''' Recomputed on every read as 8 hours past the current day's base, so it follows the clock
    ''' rather than the date the day was built on.
    ''' </summary>
    Public ReadOnly Property StartDateTime() As DateTime
        Get
            Return Day(8)
        End Get
    End Property

    Public ReadOnly Property Interval() As TimeSpan
        Get
            Return New TimeSpan(0, 15, 0)
        End Get
    End Property

    Public Sub Initialize()
        InitializeCalendarDay()
    End Sub


    Public Sub InitializeCalendarDay()
        ' Writes the field directly, bypassing the setter. The notification is therefore raised by
        ' hand once the day is fully filled.
        m_CalendarDayData = New CalendarDay
        m_CalendarDayData.Date = Day()
        m_CalendarDayData.Description = "Test Resource Day"

        'Blocked Times
        m_CalendarDayData.BlockedTimes = InitializeBlockedTimes()
        m_CalendarDayData.TimeSlots = InitializeAvailableTimeSlots()

        'Scheduled Events
        m_CalendarDayData.ScheduledEvents = InitializeScheduledEvents()


        RaisePropertyChanged("CalendarDayData1")
    End Sub

    Private Function InitializeBlockedTimes() As IList(Of BlockedTime)
        Dim BTL As IList(Of BlockedTime) = New List(Of BlockedTime)
        ' Day(24) is 24 hours past the base, so the night block runs from 20:00 to the start of
        ' the next day.
        BTL.Add(CreateNewBlockedTime(Day(0), Day(8), "Closed In the Morning", New BlockedTimeType))
        BTL.Add(CreateNewBlockedTime(Day(20), Day(24), "Closed At Night", New BlockedTimeType))

        Return BTL
    End Function

    Private Function InitializeAvailableTimeSlots() As IList(Of TimeSlot)
        Dim TSL As IList(Of TimeSlot) = New List(Of TimeSlot)
        Dim PickedDate As DateTime = DateTime.Now.DayAtMidnight

        TSL.Add(CreateNewTimeslot(Day(9), Day(10, 30), "BreastFeeding", New CalendarEventSubType() With {.Name = "Event1", .ID = 1, .Description = "First Event"}))
        ' Day(15, 3) is 15:03, since the second argument is minutes.
        TSL.Add(CreateNewTimeslot(Day(12, 10), Day(15, 3), "BreastFeeding", New CalendarEventSubType() With {.Name = "Event2", .ID = 2, .Description = "Second Event"}))

        Return TSL
    End Function

    Private Function InitializeScheduledEvents() As IList(Of ICalendarEvent)
        Dim SEL As IList(Of ICalendarEvent) = New List(Of ICalendarEvent)
        ' All four events share ID 1. They overlap: 13:30 to 16:00, 14:30 to 17:00 and 16:30 to
        ' 18:00 each run into the next.
        SEL.Add(CreateNewCalendarEvent(Day(8), Day(10, 30), 1, "Domino Tournament", InitializeAttendees()))
        ' InitializeAttendees written without parentheses is still a call in VB, so each event
        ' gets its own new empty list.
        SEL.Add(CreateNewCalendarEvent(Day(13, 30), Day(16), 1, "Daydream Time", InitializeAttendees))
        SEL.Add(CreateNewCalendarEvent(Day(14, 30), Day(17), 1, "Time I actualy work.", InitializeAttendees))
        SEL.Add(CreateNewCalendarEvent(Day(16, 30), Day(18), 1, "Daily restroom break.", InitializeAttendees))

        Return SEL
    End Function

    Private Function InitializeAttendees() As List(Of CalendarContact)
        Dim Attendees As New List(Of CalendarContact)

        Return Attendees
    End Function

    Private Function CreateNewTimeslot(ByVal StartTime As DateTime, ByVal EndTime As DateTime, ByVal Description As String, ByVal EventSubType As CalendarEventSubType) As TimeSlot
        Dim TS As New TimeSlot()
        TS.StartTime = StartTime
        TS.EndTime = EndTime
        TS.Description = Description
        TS.EventSubType = EventSubType

        Return TS
    End Function

    Private Function CreateNewBlockedTime(ByVal StartTime As Date, ByVal EndTime As Date, ByVal Description As String, ByVal BlockedType As BlockedTimeType) As BlockedTime
        Dim BT As New BlockedTime
        BT.StartTime = StartTime
        BT.EndTime = EndTime
        BT.Description = Description
        BT.Type = BlockedType

        Return BT
    End Function


    Private Function CreateNewCalendarEvent(ByVal StartTime As Date, ByVal EndTime As Date, ByVal ID As Integer, ByVal Attendees As List(Of CalendarContact), ByVal EventType As CalendarEventType, ByVal EventSubType As CalendarEventSubType) As CalendarEvent
        Dim CE As New CalendarEvent
        CE.ID = ID
        CE.StartTime = StartTime
        CE.EndTime = EndTime
        CE.Attendees = Attendees
        CE.EventSubType = EventSubType
        Return CE
    End Function

    Private Function CreateNewCalendarEvent(ByVal StartTime As Date, ByVal EndTime As Date, ByVal ID As Integer, ByVal Subject As String, Attendees As List(Of CalendarContact)) As CalendarEvent
        Dim CE As New CalendarEvent
        CE.ID = ID
        CE.StartTime = StartTime
        CE.EndTime = EndTime
        CE.Subject = Subject
        CE.Attendees = Attendees
        ' Assigns a new CalendarEventSubType with no duration limits filled in, unlike the search
        ' engine test, which sets increment, minimum and maximum.
        CE.EventSubType = New CalendarEventSubType
        Return CE
    End Function

    Private Function CreateNewCalendarContact(ByVal FirstName As String, ByVal LastName As String, ByVal PhoneNumber As String, ByVal Address As Tormevo.Model.Address) As CalendarContact
        Dim CC As New CalendarContact()
        CC.FirstName = FirstName
        CC.LastName = LastName
        CC.PhoneNumber = PhoneNumber
        CC.Address = Address
        Return CC
    End Function

    Private Function Day() As DateTime
        ' Every Day overload rests on this, so each call rereads TormevoDateTime.Now. Values
        ' computed at different moments can fall on different days if midnight passes between
        ' them.
        Return Tormevo.Model.TormevoDateTime.Now.DayAtMidnight()
    End Function

    Private Function Day(ByVal Hour As Integer) As DateTime
        Return Day().AddHours(Hour)
    End Function

    Private Function Day(ByVal Hour As Integer, ByVal Minutes As Integer) As DateTime
        Return Day(Hour).AddMinutes(Minutes)
    End Function
End Class
