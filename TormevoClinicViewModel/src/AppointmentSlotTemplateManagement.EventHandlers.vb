Imports System.Collections.ObjectModel
Imports System.Windows
Imports Tormevo.Model.AppointmentModule

Partial Public Class AppointmentSlotTemplateManagement
  Inherits ViewModelBase
  Implements ISavable

#Region "Variables"
#End Region

#Region "Event Handlers"
  'Respond to page level save confirmations
  Private Sub OnAddOrUpdateIncludeChangesConfirmation(param As MessageBoxButtonPressedEventArgs)
    ' PassedParameter records which action raised the prompt. SelectionChange and
    ' TemplateListExpansion must undo the list change on failure or Cancel. Any other value leaves
    ' the list alone.
    Select Case CType(param.PassedParameter, AppointmentModule.SaveTemplatePromptOption)
      Case Is = AppointmentModule.SaveTemplatePromptOption.SelectionChange
        Select Case param.Result
          Case Is = Windows.MessageBoxResult.Yes
            If Validate() Then
              ' Both pending entries are added before one save. If the overbooking entry then
              ' fails validation, the regular entry has already been added to AppointmentDetails,
              ' nothing is saved, and the list selection reverts.
              If m_TimeSlotPageDirty AndAlso m_OverbookingTimeSlotPageDirty Then
                If ValidateTimeslot() Then
                  'It is possible to add another timeslot while editing a timeslot 
                  'Account for these occurrences and Add these timeslots to the time slot list
                  OnAddOrUpdateAppointmentDetail(Nothing)
                  If ValidateOverbookingTimeslot() Then
                    OnAddOrUpdateOverbookingAppointmentDetail(Nothing)
                    OnSave(Nothing)
                    ' Cleared before the reload so that later user switches prompt again. The
                    ' reload takes the clean branch only if the save left PageIsDirty False.
                    m_InternalTemplateSelectionChange = False
                    OnSelectedTemplateItemChanged()
                  Else
                    DoTemplateSelectionReversal()
                  End If
                Else
                  DoTemplateSelectionReversal()
                End If
              ElseIf m_TimeSlotPageDirty Then
                If ValidateTimeslot() Then
                  'It is possible to add another timeslot while editing a timeslot 
                  'Account for these occurrences and Add these timeslots to the time slot list
                  OnAddOrUpdateAppointmentDetail(Nothing)
                  OnSave(Nothing)
                  m_InternalTemplateSelectionChange = False
                  OnSelectedTemplateItemChanged()
                Else
                  DoTemplateSelectionReversal()
                End If
              Else
                If ValidateOverbookingTimeslot() Then
                  OnAddOrUpdateOverbookingAppointmentDetail(Nothing)
                  OnSave(Nothing)
                  m_InternalTemplateSelectionChange = False
                  OnSelectedTemplateItemChanged()
                Else
                  DoTemplateSelectionReversal()
                End If
              End If
            Else
              DoTemplateSelectionReversal()
            End If

          Case Is = Windows.MessageBoxResult.No 'AddOrUpdate was NOT pressed for each timeslot, so no reversion
            ' Discard: PageIsDirty must be False before the call so that
            ' OnSelectedTemplateItemChanged loads the newly selected template instead of prompting
            ' again.
            PageIsDirty = False
            ClearAllValidationErrors()
            IsValidationErrorSummaryVisible = False
            m_InternalTemplateSelectionChange = False 'Be sure to reset this flag whenever the reversal process occurs
            OnSelectedTemplateItemChanged()

          Case Is = Windows.MessageBoxResult.Cancel
            DoTemplateSelectionReversal()
        End Select

        '-------------------------------
      Case Is = AppointmentModule.SaveTemplatePromptOption.TemplateListExpansion
        Select Case param.Result
          Case Is = Windows.MessageBoxResult.Yes
            If Validate() Then
              If m_TimeSlotPageDirty AndAlso m_OverbookingTimeSlotPageDirty Then
                If ValidateTimeslot() Then
                  'It is possible to add another timeslot while editing a timeslot 
                  'Account for these occurrences and Add these timeslots to the time slot list
                  OnAddOrUpdateAppointmentDetail(Nothing)
                  If ValidateOverbookingTimeslot() Then
                    OnAddOrUpdateOverbookingAppointmentDetail(Nothing)
                    OnSave(Nothing)
                    m_InternalTemplateExpansion = False
                    OnTemplateListExpansionChanged()
                  Else
                    DoTemplateExpansionReversal()
                  End If
                Else
                  DoTemplateExpansionReversal()
                End If
              ElseIf m_TimeSlotPageDirty Then
                If ValidateTimeslot() Then
                  'It is possible to add another timeslot while editing a timeslot 
                  'Account for these occurrences and Add these timeslots to the time slot list
                  OnAddOrUpdateAppointmentDetail(Nothing)
                  OnSave(Nothing)
                  m_InternalTemplateExpansion = False
                  OnTemplateListExpansionChanged()
                Else
                  DoTemplateExpansionReversal()
                End If
              Else
                If ValidateOverbookingTimeslot() Then
                  OnAddOrUpdateOverbookingAppointmentDetail(Nothing)
                  OnSave(Nothing)
                  m_InternalTemplateExpansion = False
                  OnTemplateListExpansionChanged()
                Else
                  DoTemplateExpansionReversal()
                End If
              End If
            Else
              DoTemplateExpansionReversal()
            End If
          Case Is = Windows.MessageBoxResult.No 'AddOrUpdate was NOT pressed for each timeslot, so no reversion
            PageIsDirty = False
            ClearAllValidationErrors()
            IsValidationErrorSummaryVisible = False
            m_InternalTemplateExpansion = False 'Be sure to reset this flag whenever the reversal process occurs
            OnTemplateListExpansionChanged()

          Case Is = Windows.MessageBoxResult.Cancel
            DoTemplateExpansionReversal()
        End Select

        '-------------------------------
      Case Else
        Select Case param.Result
          Case Is = Windows.MessageBoxResult.Yes
            ' Unlike the two branches above, this path does not call Validate(). It relies on
            ' ContinueSave, and on failure the user stays on the page with nothing reverted.
            If m_TimeSlotPageDirty AndAlso m_OverbookingTimeSlotPageDirty Then
              'It is possible to add another timeslot while editing a timeslot 
              'Account for these occurrences and Add these timeslots to the time slot list
              If ValidateTimeslot() Then
                OnAddOrUpdateAppointmentDetail(Nothing)
                If ValidateOverbookingTimeslot() Then
                  OnAddOrUpdateOverbookingAppointmentDetail(Nothing)
                  If ContinueSave() Then
                    DoPostSaveProcess()
                  End If
                End If
              End If
            ElseIf m_TimeSlotPageDirty Then
              'It is possible to add another timeslot while editing a timeslot 
              'Account for these occurrences and Add these timeslots to the time slot list
              If ValidateTimeslot() Then
                OnAddOrUpdateAppointmentDetail(Nothing)
                If ContinueSave() Then
                  DoPostSaveProcess()
                End If
              End If
            Else 'Overbooking time slot is dirty
              'It is possible to add another timeslot while editing a timeslot 
              'Account for these occurrences and Add these timeslots to the time slot list
              If ValidateOverbookingTimeslot() Then
                OnAddOrUpdateOverbookingAppointmentDetail(Nothing)
                If ContinueSave() Then
                  DoPostSaveProcess()
                End If
              End If
            End If

          ' The save still happens, but whatever is typed in the time slot entry fields is not
          ' added.
          Case Is = Windows.MessageBoxResult.No 'AddOrUpdate was NOT pressed for each timeslot, so no reversion need for date or time 
            If ContinueSave() Then
              DoPostSaveProcess()
            End If

          Case Is = Windows.MessageBoxResult.Cancel
            ' Cancel leaves the page, the entry fields and the dirty state untouched.
            Exit Sub
        End Select
    End Select
  End Sub

  Private Sub DoTemplateSelectionReversal()
    ' Set before the selection is put back, so that if the assignment reaches
    ' OnSelectedTemplateItemChanged while the page is still dirty it does not prompt a second
    ' time.
    m_InternalTemplateSelectionChange = True
    ' A new template has no entry in either list to return to, so the selection goes back to
    ' Nothing.
    If Not IsNewTemplate Then
      If IsDayTemplate Then
        ' SingleOrDefault gives Nothing if the template is no longer in the list and throws if two
        ' entries share the ID.
        m_ManageAppointmentSlotTemplates.SelectedTemplate = m_ManageAppointmentSlotTemplates.DayTemplates.Where(Function(_T) _T.ID = m_AppointmentSlotTemplate.ID).SingleOrDefault
      Else
        m_ManageAppointmentSlotTemplates.SelectedTemplate = m_ManageAppointmentSlotTemplates.WeekTemplates.Where(Function(_T) _T.ID = m_AppointmentSlotTemplate.ID).SingleOrDefault
      End If
    Else
      m_ManageAppointmentSlotTemplates.SelectedTemplate = Nothing
    End If
  End Sub

  Private Sub DoTemplateExpansionReversal()
    ' Same guard as the selection reversal: setting the day/week flag back must not prompt again.
    m_InternalTemplateExpansion = True
    If IsDayTemplate Then
      m_ManageAppointmentSlotTemplates.IsDayTemplate = True
    Else
      m_ManageAppointmentSlotTemplates.IsWeekTemplate = True
    End If
  End Sub
#End Region

#Region "Command Handlers"
  ''' <summary>
  ''' Handles navigating back to the previous page.
  ''' </summary>
  ''' <param name="Param">Not used, should be Nothing.</param>
  ''' <remarks></remarks>
  Private Sub OnCancel(Param As Object)
    EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
  End Sub

  Private Sub OnAdd(Param As Object)
    ' Clearing the selection starts a new template. When this reaches
    ' OnSelectedTemplateItemChanged with a clean page, a blank template is initialized.
    m_ManageAppointmentSlotTemplates.SelectedTemplate = Nothing
    m_ThreadedCommentsVM = Nothing
    RaisePropertyChanged("ThreadedCommentsVM")
  End Sub

  Private Sub UpdateValidationErrorSummary()
    If ValidationErrors.Count > 0 Then
      IsValidationErrorSummaryVisible = True
    Else
      IsValidationErrorSummaryVisible = False
    End If
  End Sub

  Private Sub OnDeleteTimeSlot(Param As Object)
    If TypeOf Param Is AppointmentSlotTemplateTimeSlot Then
      Dim ATS As AppointmentSlotTemplateTimeSlot = CType(Param, AppointmentSlotTemplateTimeSlot)
      Dim WarningsExist As Integer = 0
      ' Only regular slots are checked for overbooking conflicts. Deleting an overbooking slot
      ' goes straight to the confirmation prompt.
      If Not ATS.IsOverBookingSlot Then 'Verify that the the slot is NOT an overbook slot
        If OverbookingAppointmentDetails.Count > 0 Then 'Verify that there actually are overbook slots
          'Grab any overbooking time slot which overlap the time slot to be deleted
          For Each OBTS In OverbookingAppointmentDetails.Where(Function(_TS) _TS.StartTime <= ATS.StartTime AndAlso _TS.EndTime > ATS.StartTime OrElse
                                                                              _TS.StartTime >= ATS.StartTime AndAlso _TS.Endtime < ATS.EndTime OrElse
                                                                              _TS.StartTime > ATS.StartTime AndAlso _TS.StartTime < ATS.EndTime AndAlso _TS.EndTime >= ATS.EndTime OrElse
                                                                              _TS.StartTime <= ATS.StartTime AndAlso _TS.EndTime >= ATS.EndTime)

            'Get a list of all of the appointment type ID's for the time slot to be deleted
            Dim ATSAppointmentTypes As List(Of Integer) = ATS.AppointmentTypes.Select(Function(_AT) _AT.Model.ID).ToList

            'Get a list of all of the appointment type ID's for the overbooking time slot
            Dim OverbookingAppointmentTypes As List(Of Integer) = OBTS.AppointmentTypes.Select(Function(_AT) _AT.Model.ID).ToList

            'Get a list of all of the appointment types which are common between the overbooking time slot and the time slot to be deleted
            Dim ConflictingAppointmentTypes As List(Of Integer) = OverbookingAppointmentTypes.
                                                          Where(Function(_OAT) ATSAppointmentTypes.Contains(_OAT)).
                                                          Select(Function(_OAT) _OAT).ToList

            'If Conflicting appointment types exist, display a message box describing the conflict
            If ConflictingAppointmentTypes IsNot Nothing AndAlso ConflictingAppointmentTypes.Count > 0 Then
              ShowMessageBox(String.Format(StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.TimeSlotOverbookingAppointmentTypesConflict,
                                                 OBTS.StartTimeDisplayValue, OBTS.EndTimeDisplayValue),
                                 "Delete Warning", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
              WarningsExist += 1
              ' Only the first conflicting overbooking slot is reported. Any warning blocks the
              ' delete, because the confirmation prompt is then skipped.
              Exit For
            End If
          Next
        End If
      End If
      ' WarningsExist is only ever 0 or 1 because the loop exits on the first conflict.
      If WarningsExist = 0 Then 'No warnings have been displayed yet, display the delete confirmation prompt
        ShowMessageBox(StringTable.Appointment.Templates.PromptMessages.TimeSlotDeleteConfirmation,
                       "Delete Confirmation", MessageBoxButton.YesNo, MessageBoxImage.Question, ATS, AddressOf OnDeleteTimeSlotConfirmation, False, False)
      End If
    End If
  End Sub

  Private Sub OnDeleteTimeSlotConfirmation(e As MessageBoxButtonPressedEventArgs)
    If e.Result = Windows.MessageBoxResult.Yes Then
      ' PassedParameter is the slot handed to ShowMessageBox in OnDeleteTimeSlot.
      Dim ATS As AppointmentSlotTemplateTimeSlot = CType(e.PassedParameter, AppointmentSlotTemplateTimeSlot)
      If ATS.IsOverBookingSlot Then
        ' The selection and entry fields are cleared before removal so that nothing stays bound to
        ' the removed slot.
        SelectedOverbookingAppointmentTimeSlot = Nothing
        OnClearOverbookingAppointmentDetail(Nothing)
        OverbookingAppointmentDetails.Remove(ATS)
      Else
        SelectedAppointmentTimeSlot = Nothing
        OnClearAppointmentDetail(Nothing)
        AppointmentDetails.Remove(ATS)
      End If
      ' Removing a slot can change whether online booking is still valid, so it is rechecked only
      ' when that option is on.
      If CanBeBookedOnline Then ValidateCanBeBookedOnline()
    End If
  End Sub

#End Region

#Region "Property Changed Event Handlers"
  Private Sub OnSelectedTemplateItemChanged()
    If PageIsDirty = False Then
      'Set flags for a clean template selection
      If m_ManageAppointmentSlotTemplates.SelectedTemplate IsNot Nothing Then
        m_IsNewTemplate = False
        m_SelectedWICStaff = Nothing
        m_SelectedGenericStaffRole = Nothing
        m_AppointmentSlotTemplate = GetAppointmentSlotTemplate(m_ManageAppointmentSlotTemplates.SelectedTemplate.ID)
        ' Number templates read their audit history as NumbersTemplate. All others read it as
        ' DaysTemplate.
        AuditDetailsVM = New AuditDetails(GetTemplateAuditDetails(m_AppointmentSlotTemplate.ID, If(m_AppointmentSlotTemplate.IsNumberTemplate, TemplateType.NumbersTemplate, TemplateType.DaysTemplate)))
        m_ThreadedCommentsVM = Nothing
        ' A separate copy of the loaded values is kept as the original. Edits go to
        ' m_AppointmentSlotTemplate only.
        m_OriginalAppointmentSlotTemplate = New Tormevo.Model.AppointmentSlotTemplate
        m_AppointmentSlotTemplate.CopyValuesTo(m_OriginalAppointmentSlotTemplate)
        ' The staff list is built once and reused across template switches. It is rebuilt only
        ' when empty.
        If m_WICStaffs Is Nothing OrElse m_WICStaffs.Count = 0 Then m_WICStaffs = New ObservableCollection(Of AppointmentModule.WICStaff)(Tormevo.Model.Clinic.Current.FTEAssingedWICStaff.Select(Function(_WS) New AppointmentModule.WICStaff(_WS)).ToList)
        LoadGenericStaffRoles()
        If Not IsNumberTemplate Then
          ' A WIC staff ID greater than zero takes precedence over a generic role, so at most one
          ' of the two is set. Number templates get neither.
          If m_AppointmentSlotTemplate.WICStaffID.HasValue AndAlso m_AppointmentSlotTemplate.WICStaffID.Value > 0 Then
            m_SelectedWICStaff = New AppointmentModule.WICStaff(m_AppointmentSlotTemplate.WICStaff)
          ElseIf m_AppointmentSlotTemplate.GenericStaffRole IsNot Nothing Then
            m_SelectedGenericStaffRole = New AppointmentModule.GenericStaffRole(m_AppointmentSlotTemplate.GenericStaffRole)
          End If
        End If
        If IsDayTemplate Then
          'Populate the appointment slot time slots
          Dim TimeSlotList As New List(Of AppointmentSlotTemplateTimeSlot)
          Dim OverbookingTimeSlotList As New List(Of AppointmentSlotTemplateTimeSlot)
          For Each ATS In m_AppointmentSlotTemplate.TimeSlots
            ' Each slot is copied into a new model instance, so edits in the grids do not touch
            ' m_AppointmentSlotTemplate.TimeSlots directly.
            Dim TS As New Tormevo.Model.AppointmentSlotTemplateTimeSlot
            ATS.CopyValuesTo(TS)
            Dim TSVM As New AppointmentSlotTemplateTimeSlot(TS)
            If TS.IsOverbookingSlot Then
              OverbookingTimeSlotList.Add(TSVM)
            Else
              TimeSlotList.Add(TSVM)
            End If
          Next
          ' Both lists are shown ordered by start time. An overbooking list always exists, even
          ' when empty, so Count checks never meet Nothing.
          m_AppointmentDetails = New ObservableCollection(Of AppointmentSlotTemplateTimeSlot)(TimeSlotList.OrderBy(Function(_TS) _TS.StartTime))
          If OverbookingTimeSlotList.Count > 0 Then
            m_OverbookingAppointmentDetails = New ObservableCollection(Of AppointmentSlotTemplateTimeSlot)(OverbookingTimeSlotList.OrderBy(Function(_TS) _TS.StartTime))
          Else
            m_OverbookingAppointmentDetails = New ObservableCollection(Of AppointmentSlotTemplateTimeSlot)
          End If
          ' Remove before Add keeps the handler attached exactly once. Removing a handler that is
          ' not attached does nothing.
          RemoveHandler m_AppointmentDetails.CollectionChanged, AddressOf OnAppointmentTimeSlotCollectionChanged
          AddHandler m_AppointmentDetails.CollectionChanged, AddressOf OnAppointmentTimeSlotCollectionChanged
          RemoveHandler m_OverbookingAppointmentDetails.CollectionChanged, AddressOf OnOverbookingAppointmentTimeSlotCollectionChanged
          AddHandler m_OverbookingAppointmentDetails.CollectionChanged, AddressOf OnOverbookingAppointmentTimeSlotCollectionChanged
        Else
          GetWeekTimeSlots()
        End If
      Else
        ' No selection, as after Add or a reversal on a new template, resets the page to a blank
        ' template.
        Initialize()
      End If
      RaisePropertyChanged()
      ClearTimeSlotAndOverbookingTimeSlotDataEntryFields()
      ' Reset last, so that the refresh and the cleared entry fields above leave a freshly loaded
      ' template clean.
      PageIsDirty = False
    Else
      ' True means the change came from a reversal. Dirty state is kept and no prompt is shown.
      If m_InternalTemplateSelectionChange = False Then
        'Prompt unconditionally to save whatever changes have been made whenever attempt to 
        'switch templates in the left hand panel list without first saving is made
        If m_DaySpecificTimeSlotPropertyChanged OrElse (IsAnyWeekDaySelected AndAlso (m_TimeSlotPageDirty OrElse m_OverbookingTimeSlotPageDirty)) Then
          Dim Day As TemplateDayInfo = AppointmentSlotTemplateTimeSlots.TimeSlots.SingleOrDefault(Function(_Day) _Day.IsSelected = True)
          ShowMessageBox(String.Format(StringTable.Appointment.Templates.AppointmentSlotTemplate.PromptMessages.SaveTemplateApplyConfirmation.Replace("\n", Environment.NewLine),
                                       Day.DayOfWeek.ToString), "Save Template?", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
        Else
          ' All three variants pass SelectionChange so that
          ' OnAddOrUpdateIncludeChangesConfirmation can put the previous selection back on failure
          ' or Cancel.
          If m_TimeSlotPageDirty AndAlso m_OverbookingTimeSlotPageDirty Then
            ShowMessageBox(StringTable.Appointment.Templates.PromptMessages.TimeSlotsDirtyAddOrUpdateConfirmation.Replace("\n", Environment.NewLine),
                           "Save Template?", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AppointmentModule.SaveTemplatePromptOption.SelectionChange, AddressOf OnAddOrUpdateIncludeChangesConfirmation, True, False)
          ElseIf m_TimeSlotPageDirty Then
            ShowMessageBox(StringTable.Appointment.Templates.PromptMessages.TimeSlotDirtyAddOrUpdateConfirmation.Replace("\n", Environment.NewLine),
                           "Save Template?", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AppointmentModule.SaveTemplatePromptOption.SelectionChange, AddressOf OnAddOrUpdateIncludeChangesConfirmation, True, False)
          ElseIf m_OverbookingTimeSlotPageDirty Then
            ShowMessageBox(StringTable.Appointment.Templates.PromptMessages.OverbookingTimeSlotDirtyAddOrUpdateConfirmation.Replace("\n", Environment.NewLine),
                           "Save Template?", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AppointmentModule.SaveTemplatePromptOption.SelectionChange, AddressOf OnAddOrUpdateIncludeChangesConfirmation, True, False)
          Else
            'There are no dirty timeslots so just prompt to save those changes and any that are not saved 
            'will be retained when switching to another template from the template list
            ShowMessageBox(StringTable.Appointment.Templates.PromptMessages.SaveTemplateConfirmation.Replace("\n", Environment.NewLine),
                         "Save Template?", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AppointmentModule.SaveTemplatePromptOption.SelectionChange, AddressOf OnSaveTemplateConfirmation, True, False)
          End If
        End If
      End If
    End If
  End Sub

  Private Sub OnTemplateListExpansionChanged()
    If PageIsDirty = False Then
      GetTemplateTitle()
      ' The selected Template should be unselected whenever the template list type selected is 
      ' switched between days and weeks
      If ManageAppointmentSlotTemplates.SelectedTemplate IsNot Nothing Then
        ' Clearing the selection leaves the reload to the selection change. The Else branch
        ' initializes directly because no selection change will occur.
        ManageAppointmentSlotTemplates.SelectedTemplate = Nothing
      Else
        'Since the selected template is already null, initialize the view immediately
        Initialize()
        RaisePropertyChanged()
        ClearTimeSlotAndOverbookingTimeSlotDataEntryFields()
        PageIsDirty = False
      End If
    Else
      If m_InternalTemplateExpansion = False Then
        If m_DaySpecificTimeSlotPropertyChanged OrElse (IsAnyWeekDaySelected AndAlso (m_TimeSlotPageDirty OrElse m_OverbookingTimeSlotPageDirty)) Then
          Dim Day As TemplateDayInfo = AppointmentSlotTemplateTimeSlots.TimeSlots.SingleOrDefault(Function(_Day) _Day.IsSelected = True)
          ShowMessageBox(String.Format(StringTable.Appointment.Templates.AppointmentSlotTemplate.PromptMessages.SaveTemplateApplyConfirmation.Replace("\n", Environment.NewLine),
                                       Day.DayOfWeek.ToString), "Save Template?", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
        Else
          If m_TimeSlotPageDirty AndAlso m_OverbookingTimeSlotPageDirty Then
            ShowMessageBox(StringTable.Appointment.Templates.PromptMessages.TimeSlotsDirtyAddOrUpdateConfirmation.Replace("\n", Environment.NewLine),
                           "Save Template?", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AppointmentModule.SaveTemplatePromptOption.TemplateListExpansion, AddressOf OnAddOrUpdateIncludeChangesConfirmation, True, False)
          ElseIf m_TimeSlotPageDirty Then
            ShowMessageBox(StringTable.Appointment.Templates.PromptMessages.TimeSlotDirtyAddOrUpdateConfirmation.Replace("\n", Environment.NewLine),
                           "Save Template?", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AppointmentModule.SaveTemplatePromptOption.TemplateListExpansion, AddressOf OnAddOrUpdateIncludeChangesConfirmation, True, False)
          ElseIf m_OverbookingTimeSlotPageDirty Then
            ShowMessageBox(StringTable.Appointment.Templates.PromptMessages.OverbookingTimeSlotDirtyAddOrUpdateConfirmation.Replace("\n", Environment.NewLine),
                           "Save Template?", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AppointmentModule.SaveTemplatePromptOption.TemplateListExpansion, AddressOf OnAddOrUpdateIncludeChangesConfirmation, True, False)
          Else
            ShowMessageBox(StringTable.Appointment.Templates.PromptMessages.SaveTemplateConfirmation.Replace("\n", Environment.NewLine),
                         "Save Template?", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AppointmentModule.SaveTemplatePromptOption.TemplateListExpansion, AddressOf OnSaveTemplateConfirmation, True, False)
          End If
        End If
      End If
    End If
    ' Threaded comments are dropped on every day/week switch, including when a save prompt is
    ' still pending.
    m_ThreadedCommentsVM = Nothing
    RaisePropertyChanged("ThreadedCommentsVM")
  End Sub

  Private Sub OnAppointmentTypeSelectionChanged(IsSelected As Boolean)
    ' Checkbox changes made while switching week days are not user edits, so they must not mark
    ' the page dirty.
    If Not m_IsWeekDaySelectionChangeInProgress Then
      m_TimeSlotPageDirty = True 'Be sure to indicate of the AppointmentTypes Selection Change that the TimeSlotPage is dirty 
      'Indicate that a day specific property has changed, if any days are selected
      If IsAnyWeekDaySelected Then m_DaySpecificTimeSlotPropertyChanged = True

      'Verify that the Day is still valid
      Dim ConflictsCount As Integer = ValidateTimeSlotAppointmentTypes()

      ' PageIsDirty is raised so that bindings re-read it after the dirty flags above change.
      RaisePropertyChanged("PageIsDirty", "AppointmentTypes", "CanBeBookedOnline")
      'Checking and Validating Open Access variables
      'The only reason to allow Open Access template to be enabled is to allow the appointment slots created with this template to be withdrawn by the WIC staff.  
      'This could happen if the Case Manager cancels an appointment request with msg given to Dadline or Financial Needs, or if an Add-On appointment is canceled when a client's appointmnet is rescheduled.
      'The WIC Staff can then re-release these slots using a previously created Open Access template 
      If NumberOfOpenAccessSlots.GetValueOrDefault > 0 AndAlso ConflictsCount = 0 Then
        ValidateNumberOfOpenAccessSlots()
        RaisePropertyChanged("NumberOfOpenAccessSlots")
      ElseIf PercentageOfOpenAccess.GetValueOrDefault > 0 AndAlso ConflictsCount = 0 Then
        ValidatePercentageOfOpenAccess()
        RaisePropertyChanged("PercentageOfOpenAccess")
      End If
      UpdateValidationErrorSummary()
    End If
  End Sub

  Private Sub OnOverbookingAppointmentTypeSelectionChanged(IsSelected As Boolean)
    If Not m_IsWeekDaySelectionChangeInProgress Then
      m_OverbookingTimeSlotPageDirty = True 'Be sure to indicate of the AppointmentTypes Selection Change that the TimeSlotPage is dirty 
      If IsAnyWeekDaySelected Then m_DaySpecificTimeSlotPropertyChanged = True 'Indicate that a day specific property has changed, if any days are selected

      ' Unlike the regular types, no open access checks apply to overbooking types.
      ValidateOverbookingTimeSlotAppointmentTypes()
      RaisePropertyChanged("PageIsDirty", "OverbookingAppointmentTypes")
      UpdateValidationErrorSummary()
    End If
  End Sub
#End Region


End Class
