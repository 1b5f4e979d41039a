Imports System.Collections.ObjectModel

''' <summary>
''' Popup that adds a slot to a clinic's master calendar on a given day.
''' </summary>
Public Class AddMasterCalendarSlot
    Inherits ViewModelBase

    Public Event AddMasterCalendarSlotSaved()
    Public Event AddMasterCalendarSlotCancelled()

    Private m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Private m_ClinicID As Integer
    Private m_SlotDate As Date
    Private m_StartTime As TimeSpan = New TimeSpan(8, 0, 0)
    Private m_EndTime As TimeSpan = New TimeSpan(17, 0, 0)
    Private m_IsOverbooking As Boolean
    Private m_AppointmentTypes As List(Of ConditionalListItem(Of Integer))

    ''' <summary>A new slot for the clinic on the date, from 08:00 to 17:00, open to the clinic's active appointment types.</summary>
    Public Sub New(ByVal ClinicID As Integer, ByVal SlotDate As Date)
        m_ClinicID = ClinicID
        m_SlotDate = SlotDate.Date
        m_AppointmentTypes = Model.AppointmentModule.GetAllAppointmentTypes(ClinicID).Where(Function(_T) _T.IsActive).
            Select(Function(_T) New ConditionalListItem(Of Integer) With {.ItemValue = _T.ID, .Name = _T.Name}).ToList()
    End Sub

    Public ReadOnly Property SlotDate As Date
        Get
            Return m_SlotDate
        End Get
    End Property

    Public Property StartTime As TimeSpan
        Get
            Return m_StartTime
        End Get
        Set(value As TimeSpan)
            m_StartTime = value
            PageIsDirty = True
            ClearValidationErrors("EndTime")
            RaisePropertyChanged("StartTime")
        End Set
    End Property

    Public Property EndTime As TimeSpan
        Get
            Return m_EndTime
        End Get
        Set(value As TimeSpan)
            m_EndTime = value
            PageIsDirty = True
            ClearValidationErrors("EndTime")
            RaisePropertyChanged("EndTime")
        End Set
    End Property

    Public Property IsOverbooking As Boolean
        Get
            Return m_IsOverbooking
        End Get
        Set(value As Boolean)
            m_IsOverbooking = value
            PageIsDirty = True
            RaisePropertyChanged("IsOverbooking")
        End Set
    End Property

    ''' <summary>The clinic's active appointment types; the ticked ones can be booked into the slot.</summary>
    Public ReadOnly Property AppointmentTypes As List(Of ConditionalListItem(Of Integer))
        Get
            Return m_AppointmentTypes
        End Get
    End Property

    Public ReadOnly Property BPSaveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' Saves the slot on the clinic's calendar day, every quarter hour free, with the selected
    ''' appointment types; then closes.
    ''' </summary>
    Private Sub OnSave(ByVal Param As Object)
        ClearValidationErrors("EndTime")
        ClearValidationErrors("AppointmentTypes")
        If m_EndTime <= m_StartTime Then AddValidationError("EndTime", "End time must be after the start time.")
        If Not m_AppointmentTypes.Any(Function(_T) _T.Apply) Then AddValidationError("AppointmentTypes", "Select at least one appointment type.")
        If Not IsValid Then
            IsValidationErrorSummaryVisible = True
            Return
        End If
        Dim _Quarters As Integer = CInt(Math.Ceiling((m_EndTime - m_StartTime).TotalMinutes / Model.MasterCalendarSlot.BitMinutes))
        Dim _Slot As New Model.MasterCalendarSlot With {.StartTime = m_StartTime, .EndTime = m_EndTime, .IsOverbooking = m_IsOverbooking,
            .IntervalMinutes = Model.MasterCalendarSlot.BitMinutes, .AvailabilityBits = New Byte(_Quarters - 1) {},
            .Languages = New List(Of Model.MasterCalendarSlotLanguage), .Appointments = New List(Of Model.Appointment),
            .AppointmentTypes = m_AppointmentTypes.Where(Function(_T) _T.Apply).
                Select(Function(_T) New Model.MasterCalendarSlotAppointmentType With {.AppointmentTypeID = _T.Value}).ToList()}
        If Model.AppointmentModule.AddOrUpdateMasterCalendarSlot(_Slot, New Model.MasterCalendarDay With {.ClinicID = m_ClinicID, .ScheduledDate = m_SlotDate}) Then
            PageIsDirty = False
            ShowPopup = False
            RaiseEvent AddMasterCalendarSlotSaved()
        End If
    End Sub

    Private Sub OnCancel(ByVal Param As Object)
        PageIsDirty = False
        ShowPopup = False
        RaiseEvent AddMasterCalendarSlotCancelled()
    End Sub
End Class
