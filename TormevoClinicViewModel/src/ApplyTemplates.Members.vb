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

    Private m_HoliDays As List(Of Model.Holiday)
    Private m_ListOfHoliDays As List(Of Date)
    Private m_ListOfNonWorkDaysOfWeek As List(Of DayOfWeek)
    Private m_HoliDates As New List(Of Date)
    Private m_NonWorkingDates As New List(Of Date)
    Private m_DefaultHoliDates As List(Of Date)
    Private m_DefaultNonWorkingDates As List(Of Date)
    Private m_StartDate As Date?
    Private m_EndDate As Date?

    ''' <summary>
    ''' Opens on the current clinic: its holidays and the weekdays it does not work (Saturday and
    ''' Sunday when no working days are configured).
    ''' </summary>
    Public Sub New()
        m_CurrentClinicID = Model.ClinicConfiguration.Current.ClinicID
        m_SelectedDates = New List(Of Date)
        m_HoliDays = If(Model.AppointmentModule.GetAllClinicHolidays(m_CurrentClinicID), New List(Of Model.Holiday))
        m_ListOfHoliDays = m_HoliDays.Select(Function(_H) _H.StartDate.Date).ToList()
        Dim WorkingDays As List(Of DayOfWeek) = Model.Clinic.Current.WorkingDays
        If WorkingDays IsNot Nothing AndAlso WorkingDays.Count > 0 Then
            m_ListOfNonWorkDaysOfWeek = [Enum].GetValues(GetType(DayOfWeek)).Cast(Of DayOfWeek)().Where(Function(_D) Not WorkingDays.Contains(_D)).ToList()
        Else
            m_ListOfNonWorkDaysOfWeek = New List(Of DayOfWeek) From {DayOfWeek.Saturday, DayOfWeek.Sunday}
        End If
    End Sub

    ''' <summary>The first day the template is applied to.</summary>
    Public Property StartDate As Date?
        Get
            Return m_StartDate
        End Get
        Set(value As Date?)
            m_StartDate = value
            LoadSelectedDates()
            RaisePropertyChanged("StartDate")
        End Set
    End Property

    ''' <summary>The last day the template is applied to.</summary>
    Public Property EndDate As Date?
        Get
            Return m_EndDate
        End Get
        Set(value As Date?)
            m_EndDate = value
            LoadSelectedDates()
            RaisePropertyChanged("EndDate")
        End Set
    End Property

    ''' <summary>
    ''' Splits the days from StartDate to EndDate into the working days the template is applied to
    ''' (m_SelectedDates), the holidays (m_HoliDates) and the non-working days (m_NonWorkingDates).
    ''' Earlier conflicts no longer hold for the new days.
    ''' </summary>
    Private Sub LoadSelectedDates()
        m_SelectedDates = New List(Of Date)
        m_HoliDates = New List(Of Date)
        m_NonWorkingDates = New List(Of Date)
        m_Conflicts = Nothing
        If Not m_StartDate.HasValue OrElse Not m_EndDate.HasValue Then Return
        Dim CurrentDate As Date = m_StartDate.Value.Date
        Do Until CurrentDate > m_EndDate.Value.Date
            If m_ListOfHoliDays.Contains(CurrentDate) Then
                m_HoliDates.Add(CurrentDate)
            ElseIf m_ListOfNonWorkDaysOfWeek.Contains(CurrentDate.DayOfWeek) Then
                m_NonWorkingDates.Add(CurrentDate)
            Else
                m_SelectedDates.Add(CurrentDate)
            End If
            CurrentDate = CurrentDate.AddDays(1)
        Loop
        PageIsDirty = True
    End Sub

    ''' <summary>
    ''' Shows the month of SelectedDate: the holidays and non-working days of that month outside
    ''' the apply range are drawn as blocked days, then the calendar days are rebuilt.
    ''' </summary>
    Private Sub UpdateSelectedDate(SelectedDate As Date?)
        Me.SelectedDate = SelectedDate
        If Not SelectedDate.HasValue Then Return
        Me.CurrentMonth = SelectedDate.Value.Month
        Me.CurrentYear = SelectedDate.Value.Year
        Dim MonthStart As New Date(SelectedDate.Value.Year, SelectedDate.Value.Month, 1)
        Dim MonthDates As List(Of Date) = Enumerable.Range(0, Date.DaysInMonth(MonthStart.Year, MonthStart.Month)).Select(Function(_I) MonthStart.AddDays(_I)).ToList()
        m_DefaultHoliDates = MonthDates.Where(Function(_D) m_ListOfHoliDays.Contains(_D) AndAlso Not m_HoliDates.Contains(_D)).ToList()
        m_DefaultNonWorkingDates = MonthDates.Where(Function(_D) Not m_ListOfHoliDays.Contains(_D) AndAlso m_ListOfNonWorkDaysOfWeek.Contains(_D.DayOfWeek) AndAlso Not m_NonWorkingDates.Contains(_D)).ToList()
        InitialiseCalendarDays()
    End Sub

#Region "ISavable"

    ''' <summary>
    ''' A template type, a template and an apply range with at least one working day are needed,
    ''' and none of those days may hold appointments or classes the template would clash with.
    ''' The conflicts found are drawn on the calendar.
    ''' </summary>
    Public Function Validate() As Boolean Implements ISavable.Validate
        ClearAllValidationErrors()
        If SelectedTemplateType Is Nothing Then
            AddValidationError("SelectedTemplateType", StringTable.ApplyTemplates.ValidationErrorMessages.SelectedTemplateType, MessageType.Erratum)
        End If
        If SelectedTemplate Is Nothing Then
            AddValidationError("SelectedTemplate", StringTable.ApplyTemplates.ValidationErrorMessages.SelectedTemplate, MessageType.Erratum)
        End If
        If Not StartDate.HasValue OrElse Not EndDate.HasValue Then
            AddValidationError("StartDate", StringTable.ApplyTemplates.ValidationErrorMessages.SelectedDate, MessageType.Erratum)
        ElseIf m_SelectedDates.Count = 0 Then
            AddValidationError("StartDate", StringTable.ApplyTemplates.ValidationErrorMessages.ListOfSelectedDates, MessageType.Erratum)
        End If

        If IsValid Then
            m_IsInPreviewMode = False
            CheckForConflicts()
            If m_Conflicts IsNot Nothing AndAlso m_Conflicts.Any(Function(_C) _C.HasConflicts) Then
                AddValidationError("SelectedTemplate", StringTable.ApplyTemplates.ValidationErrorMessages.Conflicts, MessageType.Erratum)
            End If
            InitialiseCalendarDays()
        End If

        IsValidationErrorSummaryVisible = Not IsValid
        Return IsValid
    End Function

    ''' <summary>
    ''' Applies the selected template to the selected working days of the range; the applied
    ''' template is kept in the clinic's apply history.
    ''' </summary>
    Public Function Save() As Boolean Implements ISavable.Save
        Dim Applied As New Model.TemplateApplied With {
            .ClinicID = m_CurrentClinicID,
            .TemplateTypeID = SelectedTemplateType.ID,
            .TemplateID = SelectedTemplate.ID,
            .AppointmentTemplateDurationTypeID = CInt(SelectedTemplateOption),
            .AppliedTemplateName = SelectedTemplate.Name,
            .FromDate = StartDate.Value.Date,
            .ToDate = EndDate.Value.Date,
            .TemplateAppliedDates = m_SelectedDates.Select(Function(_D) New Model.TemplateAppliedDate With {.AppliedDate = _D}).ToList()}

        Applied.ID = Model.MasterCalendarDay.ApplyTemplateOnSelectedDates(Applied)
        If Applied.ID <= 0 Then Return False

        PageIsDirty = False
        PostStatusMessage(String.Format(StringTable.ApplyTemplates.StatusMessages.SelectedTemplateAppliedSuccessfully,
                                        SelectedTemplateOption.ToString(), SelectedTemplateType.Name,
                                        StartDate.Value.ToShortDateString(), EndDate.Value.ToShortDateString()))
        Return True
    End Function

#End Region

    Private Shared Function TimeOfDay(Value As TimeSpan) As TimeSpan
        Return Value
    End Function

    Private Shared Function TimeOfDay(Value As Date) As TimeSpan
        Return Value.TimeOfDay
    End Function

End Class
