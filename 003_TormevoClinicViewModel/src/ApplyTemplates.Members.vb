''' <summary>
''' The choices the apply screen works from, and the slot and clinic-hour drawing that the
''' calendar days (InitialiseCalendarDays) call.
''' </summary>
Partial Public Class ApplyTemplates

    Private m_SelectedTemplateType As DictionaryEntryHelper
    Private m_SelectedTemplateOption As Model.AppointmentModule.AppointmentTemplateDurationType
    Private m_SelectedTemplate As Model.AppointmentTemplateListItem

    ''' <summary>The kind of template to apply; its ID is 1 clinic hours, 2 appointment slots, 3 class slots, 4 asset, 5 education classes.</summary>
    Public Property SelectedTemplateType As DictionaryEntryHelper
        Get
            Return m_SelectedTemplateType
        End Get
        Set(value As DictionaryEntryHelper)
            m_SelectedTemplateType = value
            RaisePropertyChanged("SelectedTemplateType")
        End Set
    End Property

    ''' <summary>Whether a day or a week template is applied.</summary>
    Public Property SelectedTemplateOption As Model.AppointmentModule.AppointmentTemplateDurationType
        Get
            Return m_SelectedTemplateOption
        End Get
        Set(value As Model.AppointmentModule.AppointmentTemplateDurationType)
            m_SelectedTemplateOption = value
            RaisePropertyChanged("SelectedTemplateOption")
        End Set
    End Property

    Public Property SelectedTemplate As Model.AppointmentTemplateListItem
        Get
            Return m_SelectedTemplate
        End Get
        Set(value As Model.AppointmentTemplateListItem)
            m_SelectedTemplate = value
            RaisePropertyChanged("SelectedTemplate")
        End Set
    End Property

    ''' <summary>
    ''' Draws a master calendar slot as one time slot of the day: overbooking slots with
    ''' precedence 2, the others as available with precedence 5.
    ''' </summary>
    Private Sub AddAvailableTimeSlotsToResourceDay(ByVal rd As IResourceDay, ByVal CalendarTimeSlot As Model.MasterCalendarSlot, ByVal IsConflicting As Boolean)
        Dim slotType As AppointmentModule.TimeSlotType = If(CalendarTimeSlot.IsOverbooking, AppointmentModule.TimeSlotType.Overbooking, AppointmentModule.TimeSlotType.Available)
        rd.TimeSlots.Add(New TimeSlot With {.SlotID = CalendarTimeSlot.ID,
            .SlotType = New CalendarSlotType With {.PrecedenceID = CInt(slotType), .Name = Tormevo.Framework.ExtensionMethods.StringValue(slotType), .IsAvailable = True, .EffectsAvailabilityPanel = True, .IsConflictingTimeslot = IsConflicting},
            .StartTime = rd.Date.Date.Add(TimeOfDay(CalendarTimeSlot.StartTime)),
            .EndTime = rd.Date.Date.Add(TimeOfDay(CalendarTimeSlot.EndTime)),
            .Description = "Default"})
    End Sub

    ''' <summary>Draws clinic hours that stand in the way of the template as a conflicting time slot.</summary>
    Private Sub AddConflictingClinicHoursTimeSlotsToResourceDay(ByVal rd As IResourceDay, ByVal ClinicHour As Model.MasterCalendarDayClinicHour)
        rd.TimeSlots.Add(New TimeSlot With {
            .SlotType = New CalendarSlotType With {.PrecedenceID = CInt(AppointmentModule.TimeSlotType.Conflicted), .Name = Tormevo.Framework.ExtensionMethods.StringValue(AppointmentModule.TimeSlotType.Conflicted), .IsAvailable = False, .EffectsAvailabilityPanel = True, .IsConflictingTimeslot = True},
            .StartTime = rd.Date.Date.Add(ClinicHour.StartTime),
            .EndTime = rd.Date.Date.Add(ClinicHour.EndTime),
            .Description = "Clinic Hours"})
    End Sub

    Private Shared Function TimeOfDay(Value As TimeSpan) As TimeSpan
        Return Value
    End Function

    Private Shared Function TimeOfDay(Value As Date) As TimeSpan
        Return Value.TimeOfDay
    End Function

End Class
