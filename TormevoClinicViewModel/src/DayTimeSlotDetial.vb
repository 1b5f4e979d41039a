''' <summary>
''' Represents one weekday and holds its time-slot view models and its selection state. Selecting
''' the day raises OnSelectedDayChanged with the instance so a listener can react.
''' HoursOfOperationDetails rebuilds "start - end" strings from TimeSlots on every read. The slot
''' list is a plain List and raises no change notification, so callers invoke UpdateCellInfo after
''' editing slots, and bound views then re-read the formatted details.
''' </summary>
Public Class DayTimeSlotDetial
    Inherits ViewModel.ViewModelBase

    Public Event OnSelectedDayChanged(ByVal [me] As DayTimeSlotDetial)

    Private m_IsSelected As Boolean = False
    Public Property IsSelected As Boolean
        Get
            Return m_IsSelected
        End Get
        Set(value As Boolean)
            m_IsSelected = value
            ' The event fires only when the day becomes selected; deselecting raises only
            ' PropertyChanged.
            If m_IsSelected Then
                RaiseEvent OnSelectedDayChanged(Me)
            End If
            RaisePropertyChanged("IsSelected")
        End Set
    End Property

    Private m_TimeSlots As List(Of ClinicHoursTemplateTimeSlotVM) = New List(Of ClinicHoursTemplateTimeSlotVM)
    Public Property TimeSlots As List(Of ClinicHoursTemplateTimeSlotVM)
        Get
            Return m_TimeSlots
        End Get
        Set(value As List(Of ClinicHoursTemplateTimeSlotVM))
            m_TimeSlots = value
        End Set
    End Property

    Private m_DayOfWeek As DayOfWeek
    Public Property DayOfWeek As DayOfWeek
        Get
            Return m_DayOfWeek
        End Get
        Set(value As DayOfWeek)
            m_DayOfWeek = value
        End Set
    End Property

    Public ReadOnly Property DayOfWeekString As String
        Get
            Return m_DayOfWeek.ToString
        End Get
    End Property

    Public ReadOnly Property HoursOfOperationDetails As List(Of String)
        Get
            Dim details As List(Of String) = New List(Of String)
            For Each slot As Tormevo.Clinic.ViewModel.ClinicHoursTemplateTimeSlotVM In TimeSlots
                details.Add(slot.StartTimeString & " - " & slot.EndTimeString)
            Next
            Return details
        End Get
    End Property

    ''' <summary>
    ''' Copies the items into this instance's own list, so later additions to or removals from the
    ''' caller's list do not change this day's slots.
    ''' </summary>
    Sub New(ByVal _TimeSlotVMs As List(Of Tormevo.Clinic.ViewModel.ClinicHoursTemplateTimeSlotVM))
        For Each Item As Tormevo.Clinic.ViewModel.ClinicHoursTemplateTimeSlotVM In _TimeSlotVMs
            TimeSlots.Add(Item)
        Next
    End Sub

    Sub UpdateCellInfo()
        RaisePropertyChanged("HoursOfOperationDetails")
    End Sub

End Class
