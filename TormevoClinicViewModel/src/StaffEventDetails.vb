Imports System.Collections.ObjectModel

''' <summary>
''' Details of a staff event (meeting) opened from a master calendar: its time, place and staff.
''' AppointmentsScheduledOrCancelled tells the calendar to refresh.
''' </summary>
Public Class StaffEventDetails
    Inherits EventDetailsBase

    Public Event AppointmentsScheduledOrCancelled(ByVal Outcome As ManageAppointmentsOutcome, ByVal DesiredSelectedDate As DateTime?)
    Public Event OnWICStaffSearchClicked(ByVal IsCompleted As Boolean)

    Private m_StaffEvent As Model.StaffEvent
    Private m_ClinicIDs As List(Of Integer)
    Private m_AvailableStaffs As New ObservableCollection(Of Object)
    Private m_SelectedStaffs As New ObservableCollection(Of Object)

    ''' <summary>A new staff event at the current clinic, today from 08:00 to 17:00.</summary>
    Public Sub New()
        Me.New(New Meeting With {.ID = -1, .StartTime = Model.TormevoDate.Today.Date.AddHours(8), .EndTime = Model.TormevoDate.Today.Date.AddHours(17)},
               If(Model.Clinic.Current Is Nothing, New List(Of Integer), New List(Of Integer) From {Model.Clinic.Current.ID}))
    End Sub

    ''' <summary>The meeting's staff event (a new one when the meeting has no ID yet) at the current clinic.</summary>
    Public Sub New(ByVal Meeting As Meeting)
        Me.New(Meeting, If(Model.Clinic.Current Is Nothing, New List(Of Integer), New List(Of Integer) From {Model.Clinic.Current.ID}))
    End Sub

    ''' <summary>
    ''' The meeting's staff event, with the staff of the clinics available to add: a saved event is
    ''' loaded with its staff, a new one starts with the meeting's times.
    ''' </summary>
    Protected Sub New(ByVal Meeting As Meeting, ByVal ClinicIDs As List(Of Integer))
        m_ClinicIDs = If(ClinicIDs, New List(Of Integer))
        If Meeting.ID > 0 Then m_StaffEvent = Model.StaffEvent.GetTrainingEvent(Meeting.ID)
        If m_StaffEvent Is Nothing Then
            m_StaffEvent = New Model.StaffEvent With {.ScheduledDate = Meeting.StartTime.Date, .ScheduledStartTime = Meeting.StartTime.TimeOfDay,
                                                      .ScheduledEndTime = Meeting.EndTime.TimeOfDay, .Title = Meeting.Subject, .Description = Meeting.Description,
                                                      .ClinicID = If(m_ClinicIDs.Count > 0, m_ClinicIDs.First(), CType(Nothing, Integer?)), .IsActive = True,
                                                      .StaffEventStaffs = New List(Of Model.StaffEventStaff)}
        End If
        InitializeBase(New CalendarEvent With {.ID = m_StaffEvent.ID, .Subject = m_StaffEvent.Title, .Description = m_StaffEvent.Description,
                                               .StartTime = m_StaffEvent.StartTime, .EndTime = m_StaffEvent.EndTime})
        For Each _Staff In If(m_StaffEvent.StaffEventStaffs, New List(Of Model.StaffEventStaff))
            m_SelectedStaffs.Add(StaffResource(_Staff.WICStaffID, _Staff.WICStaff))
        Next
        LoadAvailableStaffs()
        PageIsDirty = False
    End Sub

    ''' <summary>The staff event being edited.</summary>
    Protected ReadOnly Property StaffEvent As Model.StaffEvent
        Get
            Return m_StaffEvent
        End Get
    End Property

    ''' <summary>The active staff of the event's clinics not yet on the event (CalendarResource items).</summary>
    Public Property AvailableStaffs As ObservableCollection(Of Object)
        Get
            Return m_AvailableStaffs
        End Get
        Set(value As ObservableCollection(Of Object))
            m_AvailableStaffs = value
            RaisePropertyChanged("AvailableStaffs")
        End Set
    End Property

    ''' <summary>The staff on the event (CalendarResource items).</summary>
    Public Property SelectedStaffs As ObservableCollection(Of Object)
        Get
            Return m_SelectedStaffs
        End Get
        Set(value As ObservableCollection(Of Object))
            m_SelectedStaffs = value
            PageIsDirty = True
            RaisePropertyChanged("SelectedStaffs")
        End Set
    End Property

    Public Property StartTime As TimeSpan
        Get
            Return CalendarEvent.StartTime.TimeOfDay
        End Get
        Set(value As TimeSpan)
            CalendarEvent.StartTime = CalendarEvent.StartTime.Date.Add(value)
            PageIsDirty = True
            ClearValidationErrors("StartTime")
            RaisePropertyChanged("StartTime")
        End Set
    End Property

    Public Property EndTime As TimeSpan
        Get
            Return CalendarEvent.EndTime.TimeOfDay
        End Get
        Set(value As TimeSpan)
            CalendarEvent.EndTime = CalendarEvent.StartTime.Date.Add(value)
            PageIsDirty = True
            ClearValidationErrors("EndTime")
            RaisePropertyChanged("EndTime")
        End Set
    End Property

    Private Shared Function StaffResource(WICStaffID As Integer, Staff As Model.WICStaff) As CalendarResource
        Dim _Name As String = If(Staff Is Nothing, String.Empty, If(String.IsNullOrEmpty(Staff.Name), String.Concat(Staff.FirstName, " ", Staff.LastName).Trim(), Staff.Name))
        Return New CalendarResource With {.ID = WICStaffID, .Name = _Name, .Description = _Name, .ResourceType = CalendarResourceType.Staff}
    End Function

    ''' <summary>Lists the active staff of the event's clinics who are not on the event yet.</summary>
    Public Sub LoadAvailableStaffs()
        Dim selectedIDs As List(Of Integer) = m_SelectedStaffs.OfType(Of CalendarResource)().Select(Function(_R) _R.ID).ToList()
        Dim found = Model.AppointmentModule.GetAvailableWICStaffForStaffEvent(New Model.StaffEventWICStaffSearchCriteria With {
            .LocationContext = Model.LocationContext.Clinic, .ClinicIDs = m_ClinicIDs, .LocalAgencyIDs = New List(Of Integer)})
        AvailableStaffs = New ObservableCollection(Of Object)(
            If(found, New List(Of Model.StaffEventWICStaffSearchResult)).Where(Function(_R) Not selectedIDs.Contains(_R.WICStaff.ID)).
                Select(Function(_R) CObj(StaffResource(_R.WICStaff.ID, _R.WICStaff))))
    End Sub

    Public ReadOnly Property WICStaffSearchCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnWICStaffSearch)
        End Get
    End Property

    ''' <summary>Hides the details while the staff search is open.</summary>
    Private Sub OnWICStaffSearch(ByVal Param As Object)
        RaiseEvent OnWICStaffSearchClicked(True)
    End Sub

    ''' <summary>Adds the staff found by the staff search to the event and shows the details again.</summary>
    Public Sub WICStaffSearchCompleted(ByVal FoundStaff As IEnumerable(Of Model.WICStaff))
        For Each _Staff In If(FoundStaff, Enumerable.Empty(Of Model.WICStaff)())
            If Not m_SelectedStaffs.OfType(Of CalendarResource)().Any(Function(_R) _R.ID = _Staff.ID) Then
                m_SelectedStaffs.Add(StaffResource(_Staff.ID, _Staff))
                PageIsDirty = True
            End If
        Next
        LoadAvailableStaffs()
        RaiseEvent OnWICStaffSearchClicked(False)
    End Sub

    ''' <summary>Checks the event's own values: a title, and an end after the start.</summary>
    Public Overridable Sub DoPreSaveValidation()
        ClearValidationErrors("Title")
        ClearValidationErrors("EndTime")
        If String.IsNullOrWhiteSpace(Title) Then AddValidationError("Title", "Title is required.")
        If CalendarEvent.EndTime <= CalendarEvent.StartTime Then AddValidationError("EndTime", "End time must be after the start time.")
    End Sub

    ''' <summary>Checks that at least one staff member is on the event.</summary>
    Public Overridable Sub ValidateSelectedResources()
        ClearValidationErrors("SelectedStaffs")
        If Not m_SelectedStaffs.OfType(Of CalendarResource)().Any() Then AddValidationError("SelectedStaffs", "Select at least one staff member.")
    End Sub

    ''' <summary>Fills the staff event from the details before it is saved.</summary>
    Protected Overridable Sub FillStaffEvent()
        m_StaffEvent.Title = Title
        m_StaffEvent.Description = Description
        m_StaffEvent.ScheduledDate = CalendarEvent.StartTime.Date
        m_StaffEvent.ScheduledStartTime = CalendarEvent.StartTime.TimeOfDay
        m_StaffEvent.ScheduledEndTime = CalendarEvent.EndTime.TimeOfDay
        Dim kept = If(m_StaffEvent.StaffEventStaffs, New List(Of Model.StaffEventStaff))
        m_StaffEvent.StaffEventStaffs = m_SelectedStaffs.OfType(Of CalendarResource)().
            Select(Function(_R) If(kept.FirstOrDefault(Function(_S) _S.WICStaffID = _R.ID), New Model.StaffEventStaff With {.WICStaffID = _R.ID})).ToList()
    End Sub

    ''' <summary>Validates and saves the staff event; the calendar refreshes on its date.</summary>
    Protected Overrides Sub OnSave(Param As Object)
        DoPreSaveValidation()
        ValidateSelectedResources()
        If Not IsValid Then
            IsValidationErrorSummaryVisible = True
            Return
        End If
        FillStaffEvent()
        Model.AppointmentModule.AddOrUpdateStaffEvent(m_StaffEvent)
        CalendarEvent.ID = m_StaffEvent.ID
        PageIsDirty = False
        RaiseEvent AppointmentsScheduledOrCancelled(ManageAppointmentsOutcome.Scheduled, m_StaffEvent.ScheduledDate)
    End Sub

    Protected Overrides Sub OnCancel(Param As Object)
        PageIsDirty = False
        RaiseEvent AppointmentsScheduledOrCancelled(ManageAppointmentsOutcome.Cancelled, Nothing)
    End Sub
End Class
