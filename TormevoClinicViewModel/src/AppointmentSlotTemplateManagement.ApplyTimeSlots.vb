' Turns the regular and overbooking time-slot details being edited into template time-slot model
' objects and stores them on m_AppointmentSlotTemplate. They go either to a whole set of weekdays
' or to the single selected weekday, and the grid's per-day entries are refreshed to match. Dirty
' pending entries are settled through confirmation prompts whose callbacks commit the entries and
' then apply. Saving validates and persists, then publishes a status message. Shared state
' includes the dirty flags, m_DaySpecificTimeSlotPropertyChanged, and the original template copy
' used to match existing slots by ID.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports Tormevo.Model
Imports Tormevo.Model.AppointmentModule
Imports Tormevo.Framework
Imports Tormevo.Framework.Security

Imports Tormevo.Clinic.ViewModel.Events


Partial Public Class AppointmentSlotTemplateManagement
    Inherits ViewModelBase
    Implements ISavable

#Region "Apply to all"

    ''' <summary>
    ''' Copies every regular and overbooking detail onto each day in the chosen day set and replaces
    ''' the template's whole TimeSlots list with the result. Example: working days Monday to Friday
    ''' with 3 regular and 1 overbooking detail give 4 slots per day, 20 slots in total. The
    ''' template then holds only slots for those five days.
    ''' </summary>
    Private Sub OnApplyToAll()
        'If apply to working days is selected then store the working days selected only
        'Else store the entire week dayname as it is
        ' Collect all the weekdays on which the time slot is applied to.
        ' If IsApplyToWorkingDaysOnlySelected then only the working days will be added to this list
        ' So the Day specific time slots also will be removed and added only for the listed days.

        'Add New timeslots

        Dim WeekList = New List(Of Integer)
        If (IsApplyToWorkingDaysOnlySelected) Then
            ' Working days are cast to Integer so they compare directly with the DayOfWeek values
            ' assigned at 56 and matched at 86.
            WeekList = Tormevo.Model.Clinic.Current.WorkingDays.Select(Function(_CWD) CInt(_CWD)).ToList
        Else
            ' Without the working-days option, every day present in the Days collection is used,
            ' whether or not it is a working day.
            WeekList = AppointmentSlotTemplateTimeSlots.Days.Select(Function(_Day) CInt(_Day.DayOfWeek)).ToList
        End If

        ' Accumulates the slots of every processed day; it is assigned to the template only after
        ' all days are built.
        Dim ApplyToAllTimeSlotsList = New List(Of Tormevo.Model.AppointmentSlotTemplateTimeSlot)
        For Each WeekDay As Integer In WeekList 'It loops for every weekday
            'Clone Each Appointmenttimeslots and assign to new Appointmant slot template for each week day
            Dim TimeSlotsList = New Generic.List(Of Tormevo.Model.AppointmentSlotTemplateTimeSlot)
            ' Each day gets its own fresh copy of every detail, so no model object is shared
            ' between two days.
            For Each OldTimeSlot In AppointmentDetails
                Dim NewTimeSlot As New Tormevo.Model.AppointmentSlotTemplateTimeSlot
                ' Zeroing the ID before copying makes each copy carry ID 0, the marker
                ' DoApplyTimeSlots treats as a never-saved slot. The source detail's model is left
                ' with ID 0 as well.
                OldTimeSlot.AppointmentSlotTemplateTimeSlotModel.ID = 0
                OldTimeSlot.AppointmentSlotTemplateTimeSlotModel.CopyValuesTo(NewTimeSlot)
                ' The overbooking flag is forced here rather than taken from the copied values, so
                ' a regular detail always yields a regular slot.
                NewTimeSlot.IsOverbookingSlot = False

                'Appointment type clone
                Dim AppointmentTypeList = New List(Of AppointmentSlotTemplateTimeSlotAppointmentType)
                For Each AppointmentType In OldTimeSlot.AppointmentTypes
                    ' Each link object points back to the new slot and reuses the same appointment
                    ' type model reference as the source detail.
                    Dim newAppointmentType = New AppointmentSlotTemplateTimeSlotAppointmentType With {
                                                                .TimeSlot = NewTimeSlot,
                                                                .AppointmentType = AppointmentType.AppointmentTypeModel
                                                            }
                    AppointmentTypeList.Add(newAppointmentType)
                Next

                NewTimeSlot.AppointmentSlotTemplate = m_AppointmentSlotTemplate
                NewTimeSlot.AppointmentTypes = AppointmentTypeList
                NewTimeSlot.DayOfWeek = WeekDay
                TimeSlotsList.Add(NewTimeSlot)

            Next

            ' Same cloning steps as the regular loop, except the resulting slots are flagged as
            ' overbooking at 65.
            For Each OldTimeSlot In OverbookingAppointmentDetails
                Dim NewTimeSlot As New Tormevo.Model.AppointmentSlotTemplateTimeSlot
                OldTimeSlot.AppointmentSlotTemplateTimeSlotModel.ID = 0
                OldTimeSlot.AppointmentSlotTemplateTimeSlotModel.CopyValuesTo(NewTimeSlot)
                ' Forced to True so overbooking details stay distinguishable after being merged
                ' into one list with regular slots.
                NewTimeSlot.IsOverbookingSlot = True
                'Appointment type clone
                Dim AppointmentTypeList = New List(Of AppointmentSlotTemplateTimeSlotAppointmentType)
                For Each AppointmentType In OldTimeSlot.AppointmentTypes
                    Dim newAppointmentType = New AppointmentSlotTemplateTimeSlotAppointmentType With {
                                                                .TimeSlot = NewTimeSlot,
                                                                .AppointmentType = AppointmentType.AppointmentTypeModel
                                                            }
                    AppointmentTypeList.Add(newAppointmentType)
                Next

                NewTimeSlot.AppointmentSlotTemplate = m_AppointmentSlotTemplate
                NewTimeSlot.AppointmentTypes = AppointmentTypeList
                NewTimeSlot.DayOfWeek = WeekDay
                TimeSlotsList.Add(NewTimeSlot)

            Next


            ' Each day's slots are both added to the template-wide list and turned into display
            ' rows for that day's grid entry.
            ApplyToAllTimeSlotsList.AddRange(TimeSlotsList)
            ' TemplateDayInfo is built only from this day's slots, so the grid row shows just what
            ' was applied to it.
            Dim TemplateDayInfo As New TemplateDayInfo(TimeSlotsList)
            ' Single requires exactly one grid entry per weekday; it throws if that day is missing
            ' or appears twice.
            Dim DayInfo = AppointmentSlotTemplateTimeSlots.TimeSlots.Where(Function(_DayTS) _DayTS.DayOfWeek = WeekDay).Single
            ' A new ObservableCollection is assigned instead of editing the old one, so bindings
            ' on TemplateDayInfoDetails see a replaced collection.
            DayInfo.TemplateDayInfoDetails = New ObservableCollection(Of TemplateDayInfoDetail)(TemplateDayInfo.TemplateDayInfoDetails)

        Next
        ' Replaces rather than merges, so slots for any day outside WeekList are no longer in the
        ' template's list.
        m_AppointmentSlotTemplate.TimeSlots = ApplyToAllTimeSlotsList

    End Sub

#End Region

#Region "Apply"

    ''' <summary>
    ''' Prompts when a regular or overbooking entry form has unapplied edits, choosing the message
    ''' by which forms are dirty. All three prompts route to OnApplyTimeSlotsConfirmation. With
    ''' nothing pending, the details are applied directly.
    ''' </summary>
    Private Sub OnApply(Param As Object)
        If (m_TimeSlotPageDirty And m_OverbookingTimeSlotPageDirty) Then
            ' The string table text holds a literal backslash-n pair, since VB strings have no
            ' escapes. Replace turns it into a real line break for the dialog.
            ShowMessageBox(StringTable.Appointment.Templates.PromptMessages.TimeSlotsDirtyAddOrUpdateConfirmation.Replace("\n", Environment.NewLine),
                          "Save Template?", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AddressOf OnApplyTimeSlotsConfirmation, False)
        ElseIf (m_TimeSlotPageDirty) Then
            ShowMessageBox(StringTable.Appointment.Templates.PromptMessages.TimeSlotDirtyAddOrUpdateConfirmation.Replace("\n", Environment.NewLine),
                          "Save Template?", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AddressOf OnApplyTimeSlotsConfirmation, False)
        ElseIf (m_OverbookingTimeSlotPageDirty) Then
            ShowMessageBox(StringTable.Appointment.Templates.PromptMessages.OverbookingTimeSlotDirtyAddOrUpdateConfirmation.Replace("\n", Environment.NewLine),
                          "Save Template?", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AddressOf OnApplyTimeSlotsConfirmation, False)
        Else
            DoApplyTimeSlots()
        End If
    End Sub

    ''' <summary>
    ''' Validates the committed details, then writes them into the template either for all or
    ''' working days, or for the selected day only. On success it returns to the week view; on
    ''' failure it shows the validation summary.
    ''' </summary>
    Private Sub DoApplyTimeSlots()
        Dim TimeSlotsValid = True

        ' Errors from an earlier attempt are cleared first so they cannot block this one.
        ClearValidationErrors("AppointmentDetails")

        ' An empty regular list is an error even when overbooking details exist.
        If (m_AppointmentDetails Is Nothing OrElse m_AppointmentDetails.Count = 0) Then
            'Add Validation error to appointment details if it is empty
            AddValidationError("AppointmentDetails", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.DayTemplateTimeSlotsRequired, MessageType.Erratum)
            RaisePropertyChanged("AppointmentDetails")
        End If

        ' The online-booking rules are checked only for templates that allow online booking;
        ' otherwise TimeSlotsValid stays True.
        If (CanBeBookedOnline) Then
            TimeSlotsValid = ValidateCanBeBookedOnline()
        End If

        If Not HasError("AppointmentDetails") AndAlso TimeSlotsValid Then
            ' Cleared before applying so a later close of the day view does not ask to apply
            ' changes again.
            m_DaySpecificTimeSlotPropertyChanged = False

            ' Both whole-week modes share OnApplyToAll, which reads
            ' IsApplyToWorkingDaysOnlySelected itself to pick the day set.
            If (IsApplyToWorkingDaysOnlySelected OrElse IsApplyToAllSelected) Then
                OnApplyToAll()
            Else

                'Delete the already existing timeslot for the selected waday in database
                'Store the existing appointmentslot for current weekday selecte,then remove
                'the other week day must be kept as it is, only the current selected weekday detials should be removed

                'There is no delete from frontend now, so no need to remove the current week items for frontent, only backengd needs to be done

                'There are specific time slots added for this day

                Dim TimeSlotsList = New List(Of Tormevo.Model.AppointmentSlotTemplateTimeSlot)

                'Store the appointment slot Details with 
                Dim SelectedWeekDay = (From _DayTS In AppointmentSlotTemplateTimeSlots.TimeSlots
                                       Where _DayTS.IsSelected = True
                                       Select _DayTS.DayOfWeek).SingleOrDefault

                'Store appointment slot details
                For Each ApptDetail In AppointmentDetails
                    ' Unlike OnApplyToAll, the copy keeps the detail's ID, so already-saved slots
                    ' stay identifiable.
                    Dim newAppointmentTimeSlot As New Tormevo.Model.AppointmentSlotTemplateTimeSlot
                    ' CopyValuesTo also carries IsOverbookingSlot, which this path never
                    ' overrides.
                    ApptDetail.AppointmentSlotTemplateTimeSlotModel.CopyValuesTo(newAppointmentTimeSlot)

                    Dim AppointmentTypeList = New List(Of AppointmentSlotTemplateTimeSlotAppointmentType)
                    ' ID 0 means the slot was never saved, so every appointment type gets a fresh
                    ' link object.
                    If (newAppointmentTimeSlot.ID = 0) Then
                        For Each AppointmentType In ApptDetail.AppointmentTypes
                            Dim newAppointmentType = New AppointmentSlotTemplateTimeSlotAppointmentType With {
                                .TimeSlot = newAppointmentTimeSlot,
                                .AppointmentType = AppointmentType.AppointmentTypeModel
                            }
                            AppointmentTypeList.Add(newAppointmentType)
                        Next

                    Else
                        ' A nonzero ID must match exactly one slot in the original template
                        ' snapshot; Single throws otherwise.
                        Dim existingTimeSlot = (From _AppointmentSlotTemplateTimeSlot In m_OriginalAppointmentSlotTemplate.TimeSlots
                        Where _AppointmentSlotTemplateTimeSlot.ID = newAppointmentTimeSlot.ID).Single

                        For Each AppointmentType In ApptDetail.AppointmentTypes
                            Dim timeSlotAppointmentTypeID = AppointmentType.AppointmentTypeModel.ID
                            ' A result of Nothing means the type was newly added to this slot.
                            ' More than one match for the same type ID makes SingleOrDefault
                            ' throw.
                            Dim CheckExisting = (From _AppointmentSlotTemplateTimeSlotAppointmentType In existingTimeSlot.AppointmentTypes
                                                Where _AppointmentSlotTemplateTimeSlotAppointmentType.AppointmentType.ID = timeSlotAppointmentTypeID).SingleOrDefault
                            If (CheckExisting IsNot Nothing) Then
                                ' The existing link object is kept and only re-pointed at the new
                                ' slot instance. Types no longer on the detail are simply not
                                ' carried into the new list.
                                CheckExisting.TimeSlot = newAppointmentTimeSlot
                                AppointmentTypeList.Add(CheckExisting)
                            Else
                                Dim newAppointmentType = New AppointmentSlotTemplateTimeSlotAppointmentType With {
                                                                                                        .TimeSlot = newAppointmentTimeSlot,
                                                                                                        .AppointmentType = AppointmentType.AppointmentTypeModel
                                                                                                    }
                                AppointmentTypeList.Add(newAppointmentType)


                            End If
                        Next  '(end apptdetail.apptypes loop)

                    End If
                    newAppointmentTimeSlot.AppointmentSlotTemplate = m_AppointmentSlotTemplate
                    newAppointmentTimeSlot.AppointmentTypes = AppointmentTypeList
                    ' Every detail is assigned to the one selected weekday, whatever day it came
                    ' from.
                    newAppointmentTimeSlot.DayOfWeek = SelectedWeekDay
                    TimeSlotsList.Add(newAppointmentTimeSlot)

                Next

                ' Overbooking details go through the same ID-based matching as regular ones and
                ' land in the same TimeSlotsList.
                For Each ApptDetail In OverbookingAppointmentDetails
                    Dim newAppointmentTimeSlot As New Tormevo.Model.AppointmentSlotTemplateTimeSlot
                    ApptDetail.AppointmentSlotTemplateTimeSlotModel.CopyValuesTo(newAppointmentTimeSlot)

                    Dim AppointmentTypeList = New List(Of AppointmentSlotTemplateTimeSlotAppointmentType)
                    If (newAppointmentTimeSlot.ID = 0) Then
                        For Each AppointmentType In ApptDetail.AppointmentTypes
                            Dim newAppointmentType = New AppointmentSlotTemplateTimeSlotAppointmentType With {
                                .TimeSlot = newAppointmentTimeSlot,
                                .AppointmentType = AppointmentType.AppointmentTypeModel
                            }
                            AppointmentTypeList.Add(newAppointmentType)
                        Next

                    Else
                        Dim existingTimeSlot = (From _AppointmentSlotTemplateTimeSlot In m_OriginalAppointmentSlotTemplate.TimeSlots
                        Where _AppointmentSlotTemplateTimeSlot.ID = newAppointmentTimeSlot.ID).Single

                        For Each AppointmentType In ApptDetail.AppointmentTypes
                            Dim timeSlotAppointmentTypeID = AppointmentType.AppointmentTypeModel.ID
                            Dim CheckExisting = (From _AppointmentSlotTemplateTimeSlotAppointmentType In existingTimeSlot.AppointmentTypes
                                                Where _AppointmentSlotTemplateTimeSlotAppointmentType.AppointmentType.ID = timeSlotAppointmentTypeID).SingleOrDefault
                            If (CheckExisting IsNot Nothing) Then
                                CheckExisting.TimeSlot = newAppointmentTimeSlot
                                AppointmentTypeList.Add(CheckExisting)
                            Else
                                Dim newAppointmentType = New AppointmentSlotTemplateTimeSlotAppointmentType With {
                                                                                                        .TimeSlot = newAppointmentTimeSlot,
                                                                                                        .AppointmentType = AppointmentType.AppointmentTypeModel
                                                                                                    }
                                AppointmentTypeList.Add(newAppointmentType)


                            End If
                        Next  '(end apptdetail.apptypes loop)

                    End If
                    newAppointmentTimeSlot.AppointmentSlotTemplate = m_AppointmentSlotTemplate
                    newAppointmentTimeSlot.AppointmentTypes = AppointmentTypeList
                    newAppointmentTimeSlot.DayOfWeek = SelectedWeekDay
                    TimeSlotsList.Add(newAppointmentTimeSlot)

                Next

                'next create teh dayinfo to set the templatedayinfodetails 
                Dim TemplateDayInfo As New TemplateDayInfo(TimeSlotsList)
                ' If no day is selected, SelectedWeekDay is the default value 0 and Single must
                ' still find exactly one grid entry for that day.
                Dim DayInfo = AppointmentSlotTemplateTimeSlots.TimeSlots.Where(Function(_DayTS) _DayTS.DayOfWeek = SelectedWeekDay).Single
                ' After the grid refresh, only the selected day's entries in the template are
                ' removed and the new list is appended; other days are untouched. Example: a
                ' template with 3 Monday and 2 Tuesday slots, re-applied for Tuesday with 4
                ' details, ends with 3 Monday and 4 Tuesday slots.
                DayInfo.TemplateDayInfoDetails = New ObservableCollection(Of TemplateDayInfoDetail)(TemplateDayInfo.TemplateDayInfoDetails)


                'Delete the existing existing entries for the specific day time slots, after storing them in the TimeSlotsList variable, which will be used for updating

                m_AppointmentSlotTemplate.TimeSlots.RemoveAll(Function(_AppointmentSlotTemplateTimeSlot) _AppointmentSlotTemplateTimeSlot.DayOfWeek = SelectedWeekDay)

                'Entry of TimeSlotsList into the database will be performed in the OnSave 
                m_AppointmentSlotTemplate.TimeSlots.AddRange(TimeSlotsList)

            End If
            ' Leaves the day view by deselecting every day, then clears both entry forms so the
            ' next day starts empty.
            ShowWeekTemplate()
            ClearTimeSlotAndOverbookingTimeSlotDataEntryFields()
        Else
            'There are validation errors for the appointment details
            'Display the validation error summary
            IsValidationErrorSummaryVisible = True 'This will display the validation error summary
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Deselects every day in the grid and raises IsAnyWeekDaySelected so bindings on it refresh
    ''' after the deselection.
    ''' </summary>
    Private Sub ShowWeekTemplate()
        'Deselect all the selected day timeslot
        'Reset the day timeslots panel
        For Each DayTS In AppointmentSlotTemplateTimeSlots.TimeSlots
            DayTS.IsSelected = False
        Next

        RaisePropertyChanged("IsAnyWeekDaySelected")

    End Sub

    ''' <summary>
    ''' Closing the day view asks to apply changes only when day-specific edits were flagged;
    ''' otherwise it just returns to the week view.
    ''' </summary>
    Private Sub OnCloseDaySpecificSettings(Param As Object)
        If (m_DaySpecificTimeSlotPropertyChanged) Then
            'If the close is performed on selected day specific template then perform close operation, actually nothing required
            Dim DayTS = (From _Day In AppointmentSlotTemplateTimeSlots.TimeSlots Where _Day.IsSelected).SingleOrDefault

            ' Expects one selected day, whose name fills the placeholder in the prompt; the reply
            ' goes to OnCancelOfApplyTimeSlotsConfirmation.
            ShowMessageBox(String.Format(StringTable.Appointment.Templates.AppointmentSlotTemplate.PromptMessages.ApplyChangesConfirmation.Replace("\n", Environment.NewLine), DayTS.DayOfWeek.ToString),
                         "Apply Changes?", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AddressOf OnCancelOfApplyTimeSlotsConfirmation, True)
        Else
            ShowWeekTemplate()
            ClearTimeSlotAndOverbookingTimeSlotDataEntryFields()

        End If
    End Sub

    ''' <summary>
    ''' Validates the template and saves it.
    ''' </summary>
    ''' <param name="Param"></param>
    ''' <remarks></remarks>
    Private Sub OnSave(Param As Object)
        ' Save runs only after validation passes, and the post-save steps run only when Save
        ' reports success.
        If (Validate()) Then
            If (Save()) Then
                DoPostSaveProcess()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resets the dirty and expansion flags, then publishes the success message. The message is the
    ''' resource-based variant for resource templates and the number-based one otherwise.
    ''' </summary>
    Private Sub DoPostSaveProcess()
        PageIsDirty = False
        m_InternalTemplateExpansion = False
        Dim statusTarget As String = StringTable.Appointment.Templates.AppointmentSlotTemplate.NumberBased.SaveSuccess
        If m_AppointmentTemplateType = TemplateType.Resource Then statusTarget = StringTable.Appointment.Templates.AppointmentSlotTemplate.ResourceBased.SaveSuccess

        ' The template name fills the placeholder in the chosen message before it is sent through
        ' the event aggregator.
        Dim sse As New StatusMessageEventArgs(String.Format(statusTarget, TemplateName), StatusMessageTypeEnum.Informational)
        EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent).Publish(sse)

        'Update the list inside the template model
        UpdateTemplateList()
    End Sub

    ''' <summary>
    ''' Save or reset the template , based on user response.
    ''' </summary>
    ''' <param name="param"></param>
    ''' <remarks></remarks>
    Private Sub OnSaveTemplateConfirmation(param As MessageBoxButtonPressedEventArgs)
        ' PassedParameter tells which user action raised the save prompt, so the reply can resume
        ' that action.
        Dim actionToContinue As AppointmentModule.SaveTemplatePromptOption = CType(param.PassedParameter, AppointmentModule.SaveTemplatePromptOption)

        Select Case actionToContinue
            ' Yes saves and then continues the pending template selection. No discards edits and
            ' continues. Cancel restores the previous selection.
            Case AppointmentModule.SaveTemplatePromptOption.SelectionChange
                Select Case param.Result
                    Case System.Windows.MessageBoxResult.Yes
                        'Save and go ahead
                        If (Validate()) Then
                            OnSave(Nothing)
                            ' The flag is reset before OnSelectedTemplateItemChanged runs so the
                            ' change is handled as a normal selection.
                            m_InternalTemplateSelectionChange = False 'Reset the flag, after pressing the template selection confirmation
                            OnSelectedTemplateItemChanged()
                        Else
                            'Revert the template selection and dont select the template
                            DoTemplateSelectionReversal()
                        End If
                    Case System.Windows.MessageBoxResult.No
                        'Reset the template
                        PageIsDirty = False
                        Me.ClearAllValidationErrors()
                        IsValidationErrorSummaryVisible = False
                        m_InternalTemplateSelectionChange = False 'Reset the flag, after pressing the template selection confirmation
                        OnSelectedTemplateItemChanged()
                    Case System.Windows.MessageBoxResult.Cancel
                        'Revert the template selection and dont select the template
                        DoTemplateSelectionReversal()
                End Select
            ' Same Yes, No and Cancel handling as the selection case, but resuming or reverting
            ' the template list expansion instead.
            Case AppointmentModule.SaveTemplatePromptOption.TemplateListExpansion
                Select Case param.Result
                    Case System.Windows.MessageBoxResult.Yes
                        'Save and then expand/collapse the list
                        If (Validate()) Then
                            OnSave(Nothing)
                            ' Reset before OnTemplateListExpansionChanged so the expansion is
                            ' processed rather than prompting again.
                            m_InternalTemplateExpansion = False
                            OnTemplateListExpansionChanged()
                        Else
                            DoTemplateExpansionReversal()
                        End If

                    Case System.Windows.MessageBoxResult.No
                        'Reset the template and expand/collapse the list
                        PageIsDirty = False
                        Me.ClearAllValidationErrors()
                        IsValidationErrorSummaryVisible = False
                        m_InternalTemplateExpansion = False
                        OnTemplateListExpansionChanged()
                    Case System.Windows.MessageBoxResult.Cancel
                        'Revert the template list expansion/collapsion
                        DoTemplateExpansionReversal()
                End Select
        End Select

    End Sub

    ''' <summary>
    ''' On Yes, each dirty form is validated and committed in turn, and the details are applied only
    ''' after every committed entry passed. The final Else runs whenever the regular form is not
    ''' dirty. Cancel changes nothing.
    ''' </summary>
    Private Sub OnCancelOfApplyTimeSlotsConfirmation(param As MessageBoxButtonPressedEventArgs)

        If (param.Result = System.Windows.MessageBoxResult.Yes) Then
            ' Both operands are plain Booleans, so And gives the same result as AndAlso here.
            If (m_TimeSlotPageDirty And m_OverbookingTimeSlotPageDirty) Then
                If ValidateTimeslot() Then
                    OnAddOrUpdateAppointmentDetail(Nothing)
                    ' Overbooking validation runs only after the regular entry is committed; a
                    ' failure there leaves the regular entry committed but nothing applied.
                    If (ValidateOverbookingTimeslot()) Then
                        OnAddOrUpdateOverbookingAppointmentDetail(Nothing)
                        DoApplyTimeSlots()
                    End If
                End If
            ElseIf (m_TimeSlotPageDirty) Then
                If ValidateTimeslot() Then
                    OnAddOrUpdateAppointmentDetail(Nothing)
                    DoApplyTimeSlots()
                End If
            Else
                If (ValidateOverbookingTimeslot()) Then
                    OnAddOrUpdateOverbookingAppointmentDetail(Nothing)
                    DoApplyTimeSlots()
                End If
            End If
        ElseIf (param.Result = System.Windows.MessageBoxResult.No) Then

            'User chose No, so Discard the changes and show the week template

            'No changes made so no need to show confirmation message
            m_DaySpecificTimeSlotPropertyChanged = False

            ClearTimeSlotAndOverbookingTimeSlotDataEntryFields()
            ShowWeekTemplate()

        End If

    End Sub

    ''' <summary>
    ''' Handles the reply to the prompt raised by OnApply. Yes commits the pending entries before
    ''' applying. No discards them but still applies the details already committed. Cancel does
    ''' nothing.
    ''' </summary>
    Private Sub OnApplyTimeSlotsConfirmation(param As MessageBoxButtonPressedEventArgs)

        If (param.Result = System.Windows.MessageBoxResult.Yes) Then
            If (m_TimeSlotPageDirty And m_OverbookingTimeSlotPageDirty) Then
                If (ValidateTimeslot()) Then
                    OnAddOrUpdateAppointmentDetail(Nothing)
                    If (ValidateOverbookingTimeslot()) Then
                        OnAddOrUpdateOverbookingAppointmentDetail(Nothing)
                        DoApplyTimeSlots()
                    End If
                End If
            ElseIf (m_TimeSlotPageDirty) Then
                If ValidateTimeslot() Then
                    OnAddOrUpdateAppointmentDetail(Nothing)
                    DoApplyTimeSlots()
                End If
            Else
                If (ValidateOverbookingTimeslot()) Then
                    OnAddOrUpdateOverbookingAppointmentDetail(Nothing)
                    DoApplyTimeSlots()
                End If
            End If
        ElseIf (param.Result = System.Windows.MessageBoxResult.No) Then
            'User chose No, so Discard the changes and show the week template
            ClearTimeSlotAndOverbookingTimeSlotDataEntryFields()
            ' Runs after the entry forms are cleared, so only the details committed before the
            ' prompt are applied.
            DoApplyTimeSlots()
        End If

    End Sub
End Class
