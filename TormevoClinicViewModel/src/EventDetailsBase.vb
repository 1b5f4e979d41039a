' Wraps a calendar event for a detail page so its fields can be edited through bindable
' properties. Title, Description and Date read and write the wrapped event directly. Changes mark
' the page dirty and clear that property's validation errors. A derived class must call one
' InitializeBase overload before any property is read, since the properties dereference the event.
' The save and cancel commands route to overridable handlers.
Imports Tormevo.Model
Imports System.Windows.Input

Public Class EventDetailsBase
  Inherits ViewModelBase

  Private m_CalendarEvent As ICalendarEvent
  Private m_Title As String
  Private m_Description As String
  Private m_Date As Date?
  Private m_StartTime As TimeSpan?
  Private m_EndTime As TimeSpan?

  Public Sub New()
  End Sub

  'Accessible by derived classes
  Protected Property CalendarEvent As ICalendarEvent
    Get
      Return m_CalendarEvent
    End Get
    Set(value As ICalendarEvent)
      m_CalendarEvent = value
    End Set
  End Property

  Public Property Title As String

    Get
      Return CalendarEvent.Subject
    End Get
    Set(value As String)
      ' VB string comparison treats Nothing and an empty string as equal, so swapping one for the
      ' other does not mark the page dirty.
      If value <> CalendarEvent.Subject Then
        CalendarEvent.Subject = value
        PageIsDirty = True
        ClearValidationErrors("Title")
      End If
    End Set
  End Property

  Public Property Description As String

    Get
      Return CalendarEvent.Description
    End Get
    Set(value As String)
      If value <> CalendarEvent.Description Then
        CalendarEvent.Description = value
        PageIsDirty = True
        ClearValidationErrors("Description")
      End If
    End Set
  End Property

  'The date stored in the CalEvent member of this class is actually a datetime, so we
  'only do something with it if an actual date is supplied
  Public Property [Date] As Date?
    Get
      ' Only the date part of the start time is returned, so the value is never Nothing.
      Return CalendarEvent.StartTime.Date
    End Get
    Set(value As Date?)
      If Not IsNothing(value) Then
        ' This replaces the whole start value, including its time portion, with the supplied
        ' value.
        CalendarEvent.StartTime = value.Value
      End If
    End Set
  End Property

  Protected Overloads Sub InitializeBase(CE As ICalendarEvent)
    m_CalendarEvent = CE
  End Sub

  Protected Overloads Sub InitializeBase(CE As StaffEvent)

    ' Copying through the property setters marks the page dirty for each field whose value differs
    ' from the new event's.
    m_CalendarEvent = New CalendarEvent
    m_CalendarEvent.ID = CE.ID
    m_CalendarEvent.ID = CE.ID
    Title = CE.Title
    Description = CE.Description
    [Date] = CE.ScheduledDate
    m_CalendarEvent.StartTime = Date.Parse(CE.ScheduledStartTime.ToString)
    m_CalendarEvent.EndTime = Date.Parse(CE.ScheduledEndTime.ToString)

  End Sub
  Public ReadOnly Property BPSaveCommand() As ICommand
    Get
      ' Each read returns a new command instance.
      Return New RelayCommand(AddressOf OnSave)
    End Get

  End Property

  Public ReadOnly Property BPCancelCommand() As ICommand
    Get
      Return New RelayCommand(AddressOf OnCancel)
    End Get

  End Property

  ''' <summary>
  ''' Does nothing here, so derived classes override it to perform the save.
  ''' </summary>
  Protected Overridable Sub OnSave(Param As Object)
  End Sub

  Protected Overridable Sub OnCancel(Param As Object)
  End Sub

End Class
