' Builds and drives the weekday view of an appointment slot template: the template's time slots
' are grouped into seven day entries, and selecting a day loads that day's slots for editing.
' GetWeekTimeSlots must run first, because it creates the day entries and attaches the selection
' events that call the two handlers. OnWeekDaySelectionChanged keeps only one day selected. It
' then rebuilds the regular and overbooking slot collections from the template and resets the
' apply-to options. The in-progress flag stays set while this rebuild runs.
Imports Tormevo.Model
Imports Tormevo.Framework.Extensions
Imports System.Collections.ObjectModel
Imports System.ComponentModel.DataAnnotations
Imports Microsoft.Practices.Composite.Events
Imports Microsoft.Practices.Composite.Presentation.Commands
Imports Tormevo.Framework.Helpers
Imports System.Windows.Controls


Partial Public Class AppointmentSlotTemplateManagement
    Inherits ViewModelBase
    Implements ISavable

#Region "Private Members"

#End Region
#Region "Private Methods"
    ''' <summary>
    ''' Splits the template's slots by day of week, so each slot ends up under exactly one of the
    ''' seven days.
    ''' </summary>
    Private Sub GetWeekTimeSlots()
        Dim templateTimeSlots = m_AppointmentSlotTemplate.TimeSlots
        Dim weekDetails = New ObservableCollection(Of TemplateDayInfo)
        Dim MondayTimeSlots As New List(Of Tormevo.Model.AppointmentSlotTemplateTimeSlot)()
        Dim TuesdayTimeSlots As New List(Of Tormevo.Model.AppointmentSlotTemplateTimeSlot)()
        Dim WednesdayTimeSlots As New List(Of Tormevo.Model.AppointmentSlotTemplateTimeSlot)()
        Dim ThursdayTimeSlots As New List(Of Tormevo.Model.AppointmentSlotTemplateTimeSlot)()
        Dim FridayTimeSlots As New List(Of Tormevo.Model.AppointmentSlotTemplateTimeSlot)()
        Dim SaturdayTimeSlots As New List(Of Tormevo.Model.AppointmentSlotTemplateTimeSlot)()
        Dim SundayTimeSlots As New List(Of Tormevo.Model.AppointmentSlotTemplateTimeSlot)()
        ' Each query filters the whole template list again, so a template with no slots for a day
        ' gives that day an empty list rather than Nothing.
        MondayTimeSlots = (From _TS In templateTimeSlots
                           Where _TS.DayOfWeek = System.DayOfWeek.Monday
                    Select _TS).ToList()
        TuesdayTimeSlots = (From _TS In templateTimeSlots
                            Where _TS.DayOfWeek = System.DayOfWeek.Tuesday
                    Select _TS).ToList()
        WednesdayTimeSlots = (From _TS In templateTimeSlots
                              Where _TS.DayOfWeek = System.DayOfWeek.Wednesday
                    Select _TS).ToList()
        ThursdayTimeSlots = (From _TS In templateTimeSlots
                             Where _TS.DayOfWeek = System.DayOfWeek.Thursday
                    Select _TS).ToList()
        FridayTimeSlots = (From _TS In templateTimeSlots
                           Where _TS.DayOfWeek = System.DayOfWeek.Friday
                    Select _TS).ToList()
        SaturdayTimeSlots = (From _TS In templateTimeSlots
                             Where _TS.DayOfWeek = System.DayOfWeek.Saturday
                    Select _TS).ToList()
        SundayTimeSlots = (From _TS In templateTimeSlots
                           Where _TS.DayOfWeek = System.DayOfWeek.Sunday
                    Select _TS).ToList()

        ' Days are added Monday first and Sunday last, so the UI order does not follow the
        ' DayOfWeek enum, which starts at Sunday.
        weekDetails.Add(New TemplateDayInfo(MondayTimeSlots) With {.DayOfWeek = System.DayOfWeek.Monday})
        weekDetails.Add(New TemplateDayInfo(TuesdayTimeSlots) With {.DayOfWeek = System.DayOfWeek.Tuesday})
        weekDetails.Add(New TemplateDayInfo(WednesdayTimeSlots) With {.DayOfWeek = System.DayOfWeek.Wednesday})
        weekDetails.Add(New TemplateDayInfo(ThursdayTimeSlots) With {.DayOfWeek = System.DayOfWeek.Thursday})
        weekDetails.Add(New TemplateDayInfo(FridayTimeSlots) With {.DayOfWeek = System.DayOfWeek.Friday})
        weekDetails.Add(New TemplateDayInfo(SaturdayTimeSlots) With {.DayOfWeek = System.DayOfWeek.Saturday})
        weekDetails.Add(New TemplateDayInfo(SundayTimeSlots) With {.DayOfWeek = System.DayOfWeek.Sunday})
        ' Every day entry gets both handlers, and those handlers are the only route from a day
        ' click back into this view model.
        For Each _TDI In weekDetails
            AddHandler _TDI.OnSelectedDayChanged, AddressOf OnWeekDaySelectionChanged
            AddHandler _TDI.OnDayUnSelected, AddressOf OnWeekDayUnSelected
        Next

        ' Replacing this property discards any earlier week entries, and their handlers stay
        ' attached to the old objects.
        AppointmentSlotTemplateTimeSlots = New AppointmentModule.TemplateWeekDetails(weekDetails)
    End Sub

    Private Sub OnWeekDaySelectionChanged(TimeSlotInfo As TemplateDayInfo)
        ' Stays True for the whole rebuild, so other code can tell that the resets below come from
        ' a day switch and not from user edits.
        m_IsWeekDaySelectionChangeInProgress = True
        ' Clears every other day's selection, which keeps at most one day selected at a time.
        For Each _DayInfo In AppointmentSlotTemplateTimeSlots.TimeSlots
            If _DayInfo.DayOfWeek <> TimeSlotInfo.DayOfWeek Then
                _DayInfo.IsSelected = False
            End If
        Next
        m_AppointmentDetails = New ObservableCollection(Of AppointmentSlotTemplateTimeSlot)
        m_OverbookingAppointmentDetails = New ObservableCollection(Of AppointmentSlotTemplateTimeSlot)
        Dim dayAppointmentDetails As New List(Of AppointmentSlotTemplateTimeSlot)
        Dim dayOverbookingAppointmentDetails As New List(Of AppointmentSlotTemplateTimeSlot)
        ' Each slot is wrapped around a fresh model object filled by CopyValuesTo, not around the
        ' template's own slot object.
        For Each _TS In (From _Slot In m_AppointmentSlotTemplate.TimeSlots
                    Where _Slot.DayOfWeek = TimeSlotInfo.DayOfWeek
                    Select _Slot)
            Dim _ClonedTS As New Tormevo.Model.AppointmentSlotTemplateTimeSlot
            _TS.CopyValuesTo(_ClonedTS)
            Dim _TimeSlot = New AppointmentSlotTemplateTimeSlot(_ClonedTS)
            If _ClonedTS.IsOverbookingSlot Then
                dayOverbookingAppointmentDetails.Add(_TimeSlot)
            Else
                dayAppointmentDetails.Add(_TimeSlot)
            End If
        Next
        ' Both lists are sorted by StartTime. For example, regular slots at 10:00 and 09:00 plus
        ' an overbooking slot at 09:30 give AppointmentDetails 09:00, 10:00 and
        ' OverbookingAppointmentDetails 09:30.
        AppointmentDetails = New ObservableCollection(Of AppointmentSlotTemplateTimeSlot)(From _TS In dayAppointmentDetails
                    Order By _TS.StartTime)
        ' Either branch yields a collection, so a day with no overbooking slots shows an empty
        ' list.
        If dayOverbookingAppointmentDetails.Count > 0 Then
            OverbookingAppointmentDetails = New ObservableCollection(Of AppointmentSlotTemplateTimeSlot)(From _TS In dayOverbookingAppointmentDetails
                        Order By _TS.StartTime)
        Else
            OverbookingAppointmentDetails = New ObservableCollection(Of AppointmentSlotTemplateTimeSlot)
        End If
        ' The handlers go on whatever the backing fields hold after the property assignments
        ' above, so that later add and remove changes are seen.
        AddHandler m_AppointmentDetails.CollectionChanged, AddressOf OnAppointmentTimeSlotCollectionChanged
        AddHandler m_OverbookingAppointmentDetails.CollectionChanged, AddressOf OnOverbookingAppointmentTimeSlotCollectionChanged
        ' For example, selecting Wednesday gives the title "Wednesday - Specific Settings".
        m_SelectedDayTitle = TimeSlotInfo.DayOfWeek.ToString() + " - Specific Settings"
        'Clear any value entered for Appointment Time Slot and Apply To Settings
        m_IsApplyToAllSelected = False
        ' The backing fields are written directly, and the RaisePropertyChanged calls below then
        ' tell the bound UI about the new values.
        m_IsApplyToWorkingDaysOnlySelected = False
        'Raise Property Changed events for the data bound props for the UI to display the latest data
        RaisePropertyChanged("IsAnyWeekDaySelected", "SelectedDayTitle")
        RaisePropertyChanged("IsApplyToAllSelected", "IsApplyToWorkingDaysOnlySelected")
        'Clear text box entries
        ClearTimeSlotAndOverbookingTimeSlotDataEntryFields()
        m_IsWeekDaySelectionChangeInProgress = False

    End Sub

    ''' <summary>
    ''' Only refreshes IsAnyWeekDaySelected. The loaded slot collections and the title keep the last
    ''' selected day's data.
    ''' </summary>
    Private Sub OnWeekDayUnSelected()
        RaisePropertyChanged("IsAnyWeekDaySelected")
    End Sub

#End Region
End Class
