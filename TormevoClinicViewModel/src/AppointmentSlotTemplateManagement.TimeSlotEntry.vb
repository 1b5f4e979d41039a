' Handles the time slot entry of the slot template editor. There are two entry forms: one for
' regular time slots and one for overbooking time slots. Choosing a row copies its values into the
' entry fields. The Add/Update command validates the entry, builds a model time slot from it,
' places the new row in the day's list sorted by start time, and empties the entry again.
' Overbooking entries are checked against the regular rows: they must start and end inside a
' regular row, and their types and languages must be offered by a regular row covering those
' hours. Each form keeps its languages as a pair of collections: available and selected.
Imports System.Collections.ObjectModel
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Common.Messages
Imports Tormevo.Framework
Imports Tormevo.Framework.WPF.MVVM
Imports Tormevo.Model
Imports Tormevo.Model.Communication.MessageHubs

Partial Public Class AppointmentSlotTemplateManagement
    Inherits ViewModelBase
    Implements ISavable

#Region "Fields"

    ''' <summary>Unsaved input in the template's own fields (name, description, enabled, ...).</summary>
    Private m_PageIsDirty As Boolean

#End Region

#Region " Validations "

    ''' <summary>
    ''' Returns True when online booking is off, or when every selected appointment type is
    ''' available online. Otherwise it records one CanBeBookedOnline error that lists the offending
    ''' type names and returns False. Example: the selected types are A (online), B and C (not
    ''' online), so count is 2 and the builder holds "B, C, ". Both paths set
    ''' ShowValidationErrorSummaryPopup from IsValid, and both raise CanBeBookedOnline and
    ''' AppointmentDetails so the bound fields refresh.
    ''' </summary>
    Private Function ValidateCanBeBookedOnline() As Boolean

        ClearValidationErrors("CanBeBookedOnline")

        Dim Message As New System.Text.StringBuilder
        Dim count As Integer = 0

        If m_CanBeBookedOnline Then
            Dim SelectedAppointmentTypes As List(Of MultiSelectAppointmentType) =
                Me.AppointmentTypes.Where(Function(_AT) _AT.IsSelected).ToList
            If SelectedAppointmentTypes IsNot Nothing AndAlso SelectedAppointmentTypes.Any Then
                For Each AppointmentType As MultiSelectAppointmentType In SelectedAppointmentTypes
                    If Not AppointmentType.IsAvailableOnline Then
                        Message.Append(AppointmentType.Name & ", ")
                        count = count + 1
                    End If
                Next
            End If
        End If

        ' A count of zero also covers online booking being off or no type being selected, so this
        ' is the common success path.
        If count = 0 Then
            ClearValidationErrors("CanBeBookedOnline")
            ShowValidationErrorSummaryPopup = Not IsValid
            RaisePropertyChanged("CanBeBookedOnline", "AppointmentDetails")
            Return True
        End If


        If Not String.IsNullOrEmpty(Message.ToString) Then

            ' The loop leaves ", " after every name, so that separator is handed to RemoveLast for
            ' the last name before the list goes into the message.
            Dim msg = Message.ToString.RemoveLast(", ")
            AddValidationError("CanBeBookedOnline",
                                String.Format(StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.OnlineAppointmentFail,
                                              msg), MessageType.Erratum)
            RaisePropertyChanged("CanBeBookedOnline", "AppointmentDetails")

        End If

        ' Reached only when at least one selected type failed, so IsValid now reflects the error
        ' just added.
        ShowValidationErrorSummaryPopup = Not IsValid

        Return False

    End Function

#End Region

#Region " Helpers "

    ''' <summary>
    ''' Fills the generic staff role choices of resource-based time slots with the current
    ''' clinic's roles; the field is written directly and GenericStaffRoles raised once.
    ''' </summary>
    Private Sub LoadGenericStaffRoles()
        ' The collection is replaced, not refilled, so bindings pick up the new instance only
        ' through the notification below. Roles are read for Clinic.Current, so they follow
        ' whichever clinic is current at call time.
        m_GenericStaffRoles = New ObservableCollection(Of AppointmentModule.GenericStaffRole)(
            Model.AppointmentModule.GetGenericStaffRolesByClinicID(Tormevo.Model.Clinic.Current.ID).Select(Function(_R) New AppointmentModule.GenericStaffRole(_R)))
        RaisePropertyChanged("GenericStaffRoles")
    End Sub

    ''' <summary>
    ''' Copies a chosen regular row into the entry fields, writing the backing fields directly and
    ''' raising everything once at the end. Start, end and concurrent slots are overwritten only
    ''' when present and positive, so a row lacking one keeps the previous entry value. Open access
    ''' count and percentage are reset to Nothing when missing or zero. Example: a row with
    ''' NumberOfOpenAccessSlots 0 empties that field, while a row with no StartTime leaves the
    ''' earlier start in place.
    ''' </summary>
    Private Sub OnSelectedAppointmentTimeSlotChanged(TimeSlotValue As AppointmentSlotTemplateTimeSlot)
        ' A zero-tick value is treated the same as no value.
        If TimeSlotValue.StartTime IsNot Nothing AndAlso TimeSlotValue.StartTime.Value.Ticks > 0 Then
            Me.m_SelectedStartTime = TimeSlotValue.StartTime
        End If

        If TimeSlotValue.EndTime IsNot Nothing AndAlso TimeSlotValue.EndTime.Value.Ticks > 0 Then
            Me.m_SelectedEndTime = TimeSlotValue.EndTime
        End If

        If TimeSlotValue.NumberOfConcurrencySlots IsNot Nothing AndAlso
                TimeSlotValue.NumberOfConcurrencySlots.Value > 0 Then
            Me.m_NumberOfConcurrentSlots = TimeSlotValue.NumberOfConcurrencySlots
        End If

        If TimeSlotValue.NumberOfOpenAccessSlots IsNot Nothing AndAlso
                TimeSlotValue.NumberOfOpenAccessSlots.Value > 0 Then
            Me.m_NumberOfOpenAccessSlots = TimeSlotValue.NumberOfOpenAccessSlots
        Else
            Me.m_NumberOfOpenAccessSlots = Nothing
        End If

        ' CanBeBookedOnline is always taken from the row, with no presence check.
        Me.m_CanBeBookedOnline = TimeSlotValue.CanBeBookedOnline

        If TimeSlotValue.PercentageOfOpenAccess IsNot Nothing AndAlso
                TimeSlotValue.PercentageOfOpenAccess.Value > 0 Then
            Me.m_PercentageOfOpenAccess = TimeSlotValue.PercentageOfOpenAccess
        Else
            Me.m_PercentageOfOpenAccess = Nothing
        End If

        ' Ticks each entry type whose ID appears among the row's types and unticks the rest.
        ' SingleOrDefault throws if the row lists the same type ID twice.
        For Each AppointmentType As MultiSelectAppointmentType In Me.AppointmentTypes
            Dim appointmentTypeID = AppointmentType.AppointmentTypeModel.ID
            Dim associateTimeSlot = TimeSlotValue.AppointmentTypes.
                Where(Function(_AT) _AT.ID = appointmentTypeID).
                SingleOrDefault

            If associateTimeSlot IsNot Nothing Then
                AppointmentType.InternalSelectionOrUnSelection(True)
            Else
                AppointmentType.InternalSelectionOrUnSelection(False)
            End If
        Next

        ' A row with no languages falls back to the clinic's default language (see
        ' UpdateAppointmentLanguages).
        UpdateAppointmentLanguages(TimeSlotValue.Languages)


        ' Needed because the fields above were set directly, bypassing their property setters. The
        ' save button title and add-mode flag are raised too, since they depend on which row is
        ' selected.
        RaisePropertyChanged("SelectedStartTime",
                             "SelectedEndTime",
                             "NumberOfConcurrentSlots",
                             "NumberOfOpenAccessSlots",
                             "PercentageOfOpenAccess",
                             "AppointmentTypes",
                             "AppointmentDetailSaveButtonTitle",
                             "IsAppointmentDetailsInAddMode",
                             "CanBeBookedOnline")
    End Sub

    ''' <summary>
    ''' Overbooking counterpart of OnSelectedAppointmentTimeSlotChanged. Only the times, the number
    ''' of overbooking slots, the overbooking type ticks and the languages are copied. A missing or
    ''' zero overbooking count empties the field, while missing times keep the previous entry
    ''' values.
    ''' </summary>
    Private Sub OnSelectedOverbookingAppointmentTimeSlotChanged(TimeSlotValue As AppointmentSlotTemplateTimeSlot)
        If TimeSlotValue.StartTime IsNot Nothing AndAlso TimeSlotValue.StartTime.Value.Ticks > 0 Then
            Me.m_SelectedOverbookingStartTime = TimeSlotValue.StartTime
        End If

        If TimeSlotValue.EndTime IsNot Nothing AndAlso TimeSlotValue.EndTime.Value.Ticks > 0 Then
            Me.m_SelectedOverbookingEndTime = TimeSlotValue.EndTime
        End If

        If TimeSlotValue.NumberOfOverBookingSlots IsNot Nothing AndAlso TimeSlotValue.NumberOfOverBookingSlots.Value > 0 Then
            Me.m_NumberOfOverbookingSlots = TimeSlotValue.NumberOfOverBookingSlots
        Else
            Me.m_NumberOfOverbookingSlots = Nothing
        End If

        ' Matches against OverbookingAppointmentTypes, the separate type list of the overbooking
        ' entry, so the regular entry's ticks are untouched.
        For Each AppointmentType As MultiSelectAppointmentType In Me.OverbookingAppointmentTypes
            Dim appointmentTypeID = AppointmentType.AppointmentTypeModel.ID
            Dim associateTimeSlot = TimeSlotValue.AppointmentTypes.
                Where(Function(_AT) _AT.ID = appointmentTypeID).
                SingleOrDefault

            If associateTimeSlot IsNot Nothing Then
                AppointmentType.InternalSelectionOrUnSelection(True)
            Else
                AppointmentType.InternalSelectionOrUnSelection(False)
            End If
        Next

        UpdateOverbookingAppointmentLanguages(TimeSlotValue.Languages)

        RaisePropertyChanged("SelectedOverbookingStartTime",
                             "SelectedOverbookingEndTime",
                             "NumberOfOverbookingSlots",
                             "OverbookingAppointmentTypes",
                             "OverbookingAppointmentDetailSaveButtonTitle",
                             "IsOverbookingAppointmentDetailInAddMode")
    End Sub

    ''' <summary>
    ''' Pushes the template's ID, name, enabled flag and duration type into the parent list through
    ''' m_ManageAppointmentSlotTemplates. If the template is now disabled and the parent's ShowAll
    ''' flag for its kind (day or week) is off, OnAdd(Nothing) runs. That is the same handler as
    ''' NewTemplateCommand.
    ''' </summary>
    Private Sub UpdateTemplateList()
        Dim templateListItem = New Tormevo.Model.AppointmentTemplateListItem() With {
                 .ID = m_AppointmentSlotTemplate.ID,
                 .Name = m_AppointmentSlotTemplate.Name,
                 .IsEnabled = m_AppointmentSlotTemplate.IsEnabled,
                 .AppointmentTemplateDurationTypeID = m_AppointmentSlotTemplate.AppointmentTemplateDurationTypeID}
        Dim viewModelListItem = New Tormevo.Clinic.ViewModel.AppointmentModule.AppointmentTemplateListItem(templateListItem)

        m_ManageAppointmentSlotTemplates.UpdateTemplateList(viewModelListItem)

        If m_AppointmentSlotTemplate.IsEnabled = False Then
            If (Me.IsDayTemplate AndAlso m_ManageAppointmentSlotTemplates.ShowAllDayTemplates = False) OrElse
                (Me.IsDayTemplate = False AndAlso m_ManageAppointmentSlotTemplates.ShowAllWeekTemplates = False) Then
                OnAdd(Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the available list from ConfigurationVM.LanguagesSpoken and an empty selected list.
    ''' It then moves the clinic's default language (ClinicConfiguration.Current.lkLanguageSpokenID)
    ''' from available to selected, as a new LanguageSpoken wrapping the same model. If the default
    ''' is not configured, the selection stays empty and validation reports LanguageRequired. Both
    ''' arguments are ByRef, so the caller's fields receive new collection instances and any handler
    ''' on the old selected collection stays behind.
    ''' </summary>
    Private Sub InitializeLanguages(ByRef LanguagesValue As ObservableCollection(Of Object),
                                    ByRef SelectedLanguagesValue As ObservableCollection(Of Object))

        LanguagesValue = New ObservableCollection(Of Object)(ConfigurationVM.LanguagesSpoken)
        SelectedLanguagesValue = New ObservableCollection(Of Object)

        ' DirectCast throws if a configured language item is not a Lookup.LanguageSpoken.
        Dim _defaultLanguageSpoken = LanguagesValue.
            Where(Function(_LS) DirectCast(_LS, Clinic.ViewModel.Lookup.LanguageSpoken).ID = ClinicConfiguration.Current.lkLanguageSpokenID).
            FirstOrDefault

        If _defaultLanguageSpoken IsNot Nothing Then
            SelectedLanguagesValue.Add(New Lookup.LanguageSpoken(DirectCast(_defaultLanguageSpoken, Clinic.ViewModel.Lookup.LanguageSpoken).LanguageSpokenModel))
            LanguagesValue.Remove(_defaultLanguageSpoken)
        End If
    End Sub

    ''' <summary>
    ''' The handler must be attached after InitializeLanguages, because that call replaced
    ''' m_SelectedAppointmentLanguages with a new collection.
    ''' </summary>
    Private Sub InitializeAppointmentLanguages()
        InitializeLanguages(m_AppointmentLanguages,
                            m_SelectedAppointmentLanguages)

        AddHandler m_SelectedAppointmentLanguages.CollectionChanged, AddressOf OnSelectedAppointmentLanguagesCollectionChanged
        RaisePropertyChanged("AppointmentLanguages", "SelectedAppointmentLanguages")
    End Sub

    ''' <summary>
    ''' Same as InitializeAppointmentLanguages, for the overbooking entry's fields and handler.
    ''' </summary>
    Private Sub InitializeOverbookingAppointmentLanguages()
        InitializeLanguages(m_OverbookingLanguages,
                            m_SelectedOverbookingLanguages)

        AddHandler m_SelectedOverbookingLanguages.CollectionChanged, AddressOf OnSelectedOverbookingAppointmentLanguagesCollectionChanged
        RaisePropertyChanged("OverbookingLanguages", "SelectedOverbookingLanguages")
    End Sub

    ''' <summary>
    ''' Splits the configured languages into available and selected according to the time slot's
    ''' languages. Each slot language's configured item goes to the selected list and is removed
    ''' from the available copy. Example: configured {English, French, Spanish} and a slot with
    ''' French give available {English, Spanish} and selected {French}. Unlike InitializeLanguages,
    ''' the selected list holds the configured items themselves rather than new wrappers.
    ''' </summary>
    Private Sub UpdateLanguages(ByRef TimeSlotLanguages As List(Of Model.AppointmentSlotTemplateTimeSlotLanguage),
                                ByRef LanguagesValue As ObservableCollection(Of Object),
                                ByRef SelectedLanguagesValue As ObservableCollection(Of Object))


        ' This copy of every configured language ends up as the available list, despite its name.
        Dim SelectedLanguages = New ObservableCollection(Of Object)(ConfigurationVM.LanguagesSpoken)

        Dim _selectedLanguages = New ObservableCollection(Of Object)

        For Each _Lsite In TimeSlotLanguages
            ' SingleOrDefault throws if two configured languages share an ID.
            Dim _selectedLanguage = ConfigurationVM.LanguagesSpoken.
                    Where(Function(_LS) _LS.ID = _Lsite.lkLanguageSpokenID).
                    Select(Function(_LS) _LS).
                    SingleOrDefault

            _selectedLanguages.Add(_selectedLanguage)

            Dim _UnSelectedLanguage = SelectedLanguages.
                    Where(Function(_LS) _LS.ID = _Lsite.lkLanguageSpokenID).
                    FirstOrDefault

            ' Removing by the configured item removes that exact entry from the copy.
            SelectedLanguages.Remove(_UnSelectedLanguage)
        Next


        ' Assigning through ByRef replaces the caller's fields with these new collections, so
        ' handlers must be attached again by the caller.
        LanguagesValue = SelectedLanguages
        SelectedLanguagesValue = _selectedLanguages


    End Sub

    ''' <summary>
    ''' A slot with languages takes them, and the handler is re-attached to the new selected
    ''' collection. A slot with no languages (null or empty) gets the default-language
    ''' initialization instead, which attaches the handler itself.
    ''' </summary>
    Private Sub UpdateAppointmentLanguages(ByRef TimeSlotLanguages As List(Of Model.AppointmentSlotTemplateTimeSlotLanguage))
        If TimeSlotLanguages IsNot Nothing AndAlso TimeSlotLanguages.Any Then
            UpdateLanguages(TimeSlotLanguages,
                            m_AppointmentLanguages,
                            m_SelectedAppointmentLanguages)

            AddHandler m_SelectedAppointmentLanguages.CollectionChanged, AddressOf OnSelectedAppointmentLanguagesCollectionChanged
            RaisePropertyChanged("AppointmentLanguages", "SelectedAppointmentLanguages")
        Else
            InitializeAppointmentLanguages()
        End If

    End Sub

    ''' <summary>
    ''' Same as UpdateAppointmentLanguages, for the overbooking entry's collections and handler.
    ''' </summary>
    Private Sub UpdateOverbookingAppointmentLanguages(ByRef TimeSlotLanguages As List(Of Model.AppointmentSlotTemplateTimeSlotLanguage))
        If TimeSlotLanguages IsNot Nothing AndAlso TimeSlotLanguages.Any Then
            UpdateLanguages(TimeSlotLanguages,
                            m_OverbookingLanguages,
                            m_SelectedOverbookingLanguages)

            AddHandler m_SelectedOverbookingLanguages.CollectionChanged, AddressOf OnSelectedOverbookingAppointmentLanguagesCollectionChanged
            RaisePropertyChanged("OverbookingLanguages", "SelectedOverbookingLanguages")
        Else
            InitializeOverbookingAppointmentLanguages()
        End If

    End Sub

    ''' <summary>
    ''' Turns the selected entry languages into model languages, setting each one's ID from the
    ''' language's ID and attaching its LanguageSpoken model. CType throws if an item is not a
    ''' Lookup.LanguageSpoken. BuildTimeSlotFromEntry fills in lkLanguageSpokenID and TimeSlot
    ''' afterwards. An empty selection gives an empty list.
    ''' </summary>
    Private Function ConvertToModelLanguages(SelectedLanguagesValue As ObservableCollection(Of Object)) As List(Of Model.AppointmentSlotTemplateTimeSlotLanguage)

        Dim _Languages As New List(Of Model.AppointmentSlotTemplateTimeSlotLanguage)

        For Each _selectedItem In SelectedLanguagesValue

            Dim _langSpoken = CType(_selectedItem, Lookup.LanguageSpoken)
            _Languages.Add(New Model.AppointmentSlotTemplateTimeSlotLanguage With {
                                .ID = _langSpoken.ID,
                                .LanguageSpoken = _langSpoken.LanguageSpokenModel})
        Next

        Return _Languages
    End Function

#End Region

#Region " Commands "

    ''' <summary>
    ''' Every read of a command property builds a new RelayCommand. Saving the template is disabled
    ''' while IsAnyWeekDaySelected is true, and also when SecurityManager.HasUpdateAccess for
    ''' m_PageID fails.
    ''' </summary>
    Public ReadOnly Property SaveTemplateCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSave, Function(a) Not IsAnyWeekDaySelected AndAlso SecurityManager.HasUpdateAccess(m_PageID, True))
        End Get
    End Property

    ''' <summary>
    ''' No CanExecute function is given, so cancelling is never disabled by this command.
    ''' </summary>
    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' The editing commands from here on share the same HasUpdateAccess guard on m_PageID.
    ''' </summary>
    Public ReadOnly Property NewTemplateCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnAdd, Function(a) SecurityManager.HasUpdateAccess(m_PageID, True))
        End Get
    End Property

    Public ReadOnly Property DeleteTimeSlotCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnDeleteTimeSlot, Function(a) SecurityManager.HasUpdateAccess(m_PageID, True))
        End Get
    End Property

    Public ReadOnly Property ApplyCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnApply, Function(a) SecurityManager.HasUpdateAccess(m_PageID, True))
        End Get
    End Property

    Public ReadOnly Property CloseDaySpecificSettingsCommand As System.Windows.Input.ICommand
        Get
            ' No CanExecute function is given, so closing the day-specific settings is not gated
            ' by access.
            Return New RelayCommand(AddressOf OnCloseDaySpecificSettings)
        End Get
    End Property

    Public ReadOnly Property AddOrUpdateAppointmentDetailCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnAddOrUpdateAppointmentDetail, Function(a) SecurityManager.HasUpdateAccess(m_PageID, True))
        End Get
    End Property

    Public ReadOnly Property ClearAppointmentDetailCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnClearAppointmentDetail, Function(a) SecurityManager.HasUpdateAccess(m_PageID, True))
        End Get
    End Property

    Public ReadOnly Property AddOrUpdateOverbookingAppointmentDetailCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnAddOrUpdateOverbookingAppointmentDetail, Function(a) SecurityManager.HasUpdateAccess(m_PageID, True))
        End Get
    End Property

    Public ReadOnly Property ClearOverbookingAppointmentDetailCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnClearOverbookingAppointmentDetail, Function(a) SecurityManager.HasUpdateAccess(m_PageID, True))
        End Get
    End Property

    Public ReadOnly Property ClearSelectedWeekDayDataCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnClearSelectedWeekDayData, Function(a) SecurityManager.HasUpdateAccess(m_PageID, True))
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Created on the first read and then reused. When the template has a CommentThreadID, it opens
    ''' that thread; otherwise it starts without one. The three handlers are attached only at
    ''' creation, so each is attached once per instance.
    ''' </summary>
    Public ReadOnly Property ThreadedCommentsVM As ThreadedComments
        Get
            If m_ThreadedCommentsVM Is Nothing Then
                If m_AppointmentSlotTemplate.CommentThreadID.HasValue Then
                    m_ThreadedCommentsVM = New ThreadedComments(New CommentThread With {.ID = m_AppointmentSlotTemplate.CommentThreadID.Value})
                Else
                    m_ThreadedCommentsVM = New ThreadedComments()
                End If

                AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf Me.NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf Me.NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf Me.NotifyThreadedCommentsUpdated
            End If
            Return m_ThreadedCommentsVM
        End Get
    End Property

    ''' <summary>
    ''' Passes dirtiness to the page only toward True: a comments view model that is not dirty never
    ''' clears the page's dirty flag. Does nothing if the comments view model was never created.
    ''' </summary>
    Private Sub NotifyThreadedCommentsUpdated(ByVal commentItem As CommentItem)
        If m_ThreadedCommentsVM Is Nothing Then Return

        If m_ThreadedCommentsVM.PageIsDirty Then
            Me.PageIsDirty = m_ThreadedCommentsVM.PageIsDirty
        End If
    End Sub

#Region " Time Slot Entry "

    ''' <summary>
    ''' The regular rows the entry fields are checked against: every row of the day except the
    ''' one being updated.
    ''' </summary>
    Private Function OtherAppointmentTimeSlots() As List(Of AppointmentSlotTemplateTimeSlot)
        ' The reference comparison keeps an update from conflicting with the row being replaced.
        ' Rows missing either time are skipped, so callers can read StartTime.Value and
        ' EndTime.Value safely. No regular rows yields an empty list, meaning no conflicts.
        If m_AppointmentDetails Is Nothing Then Return New List(Of AppointmentSlotTemplateTimeSlot)
        Return m_AppointmentDetails.Where(Function(_TS) _TS IsNot m_SelectedAppointmentTimeSlot AndAlso _TS.StartTime.HasValue AndAlso _TS.EndTime.HasValue).ToList
    End Function

    ''' <summary>
    ''' The regular rows whose hours cover the whole overbooking period entered.
    ''' </summary>
    Private Function CoveringAppointmentTimeSlots() As List(Of AppointmentSlotTemplateTimeSlot)
        ' Bounds are inclusive on both ends. Example: a regular row 09:00–12:00 covers an
        ' overbooking entry of 10:00–12:00, but not one of 11:00–12:30. With either overbooking
        ' time missing, nothing covers it.
        If m_AppointmentDetails Is Nothing OrElse Not m_SelectedOverbookingStartTime.HasValue OrElse Not m_SelectedOverbookingEndTime.HasValue Then
            Return New List(Of AppointmentSlotTemplateTimeSlot)
        End If
        Return m_AppointmentDetails.Where(Function(_TS) _TS.StartTime.HasValue AndAlso _TS.EndTime.HasValue AndAlso
                                              _TS.StartTime.Value <= m_SelectedOverbookingStartTime.Value AndAlso
                                              _TS.EndTime.Value >= m_SelectedOverbookingEndTime.Value).ToList
    End Function

    ''' <summary>
    ''' Checks the From/Start time of the time slot entry: required and not inside another time
    ''' slot of the day. With an end time entered, the end time checks run again so the order of
    ''' the two stays checked. Returns the number of errors found.
    ''' </summary>
    Private Function ValidateSelectedStartTime() As Integer
        ' The conflict test treats other rows as half-open ranges: a start equal to another row's
        ' end is allowed. Example: with a row 09:00–10:00, a start of 10:00 passes and 09:30
        ' fails.
        ClearValidationErrors("SelectedStartTime")
        Dim errorCount As Integer = 0

        If Not m_SelectedStartTime.HasValue Then
            AddValidationError("SelectedStartTime", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.StartTimeRequired, MessageType.Erratum)
            errorCount += 1
        Else
            Dim conflict = OtherAppointmentTimeSlots.FirstOrDefault(Function(_TS) m_SelectedStartTime.Value >= _TS.StartTime.Value AndAlso m_SelectedStartTime.Value < _TS.EndTime.Value)
            If conflict IsNot Nothing Then
                AddValidationError("SelectedStartTime", String.Format(StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.StartTimeConflict,
                                                                      conflict.StartTimeDisplayValue, conflict.EndTimeDisplayValue), MessageType.Erratum)
                errorCount += 1
            End If
            ' End-time checks depend on the start, so they are re-run whenever the start changes.
            ' Raising SelectedEndTime refreshes that field's error display. The returned sum is
            ' only ever compared with zero by ValidateTimeslot.
            If m_SelectedEndTime.HasValue Then
                errorCount += ValidateSelectedEndTime()
                RaisePropertyChanged("SelectedEndTime")
            End If
        End If

        Return errorCount
    End Function

    ''' <summary>
    ''' Checks the To/End time of the time slot entry: required, after the start time, not inside
    ''' another time slot and not enclosing one. Returns the number of errors found.
    ''' </summary>
    Private Function ValidateSelectedEndTime() As Integer
        ' Missing end, end before start, and end equal to start each return at once, skipping the
        ' overlap checks. The conflict test treats other rows as ranges open at the start and
        ' closed at the end, so an end equal to another row's start is allowed. Example: with a
        ' row 10:00–11:00, an end of 10:00 passes and 10:30 fails.
        ClearValidationErrors("SelectedEndTime")
        Dim errorCount As Integer = 0

        If Not m_SelectedEndTime.HasValue Then
            AddValidationError("SelectedEndTime", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.EndTimeRequired, MessageType.Erratum)
            Return 1
        End If

        If m_SelectedStartTime.HasValue Then
            ' Ordering is checked only when a start exists; otherwise the start validator reports
            ' the missing start and only the overlap checks run here.
            If m_SelectedStartTime.Value > m_SelectedEndTime.Value Then
                AddValidationError("SelectedEndTime", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.StartTimeGreaterThanEndTime, MessageType.Erratum)
                Return 1
            ElseIf m_SelectedStartTime.Value = m_SelectedEndTime.Value Then
                AddValidationError("SelectedEndTime", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.StartTimeEqualToEndTime, MessageType.Erratum)
                Return 1
            End If
        End If

        Dim conflict = OtherAppointmentTimeSlots.FirstOrDefault(Function(_TS) m_SelectedEndTime.Value > _TS.StartTime.Value AndAlso m_SelectedEndTime.Value <= _TS.EndTime.Value)
        If conflict IsNot Nothing Then
            AddValidationError("SelectedEndTime", String.Format(StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.EndTimeConflict,
                                                                conflict.StartTimeDisplayValue, conflict.EndTimeDisplayValue), MessageType.Erratum)
            errorCount += 1
        ElseIf m_SelectedStartTime.HasValue Then
            ' Neither end lies inside another slot, but the entered hours may still enclose one.
            Dim enclosed = OtherAppointmentTimeSlots.FirstOrDefault(Function(_TS) m_SelectedStartTime.Value <= _TS.StartTime.Value AndAlso m_SelectedEndTime.Value >= _TS.EndTime.Value)
            If enclosed IsNot Nothing Then
                AddValidationError("SelectedEndTime", String.Format(StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.StartAndEndTimeConflict,
                                                                    enclosed.StartTimeDisplayValue, enclosed.EndTimeDisplayValue), MessageType.Erratum)
                errorCount += 1
            End If
        End If

        Return errorCount
    End Function

    ''' <summary>
    ''' Number templates need the number of concurrent slots (above zero). Returns the number of
    ''' errors found.
    ''' </summary>
    Private Function ValidateNumberOfConcurrentSlots() As Integer
        ClearValidationErrors("NumberOfConcurrentSlots")
        ' GetValueOrDefault turns a missing count into 0, so an empty field fails too. Templates
        ' that are not number templates skip this check entirely.
        If IsNumberTemplate AndAlso m_NumberOfConcurrentSlots.GetValueOrDefault <= 0 Then
            AddValidationError("NumberOfConcurrentSlots", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.NumberOfConcurrentSlotsRequired, MessageType.Erratum)
            Return 1
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Checks the open access entry. A clinic working by percentage checks the percentage;
    ''' otherwise a number of open access slots above zero needs a selected appointment type
    ''' available for open access and may not exceed what fits between the start and end time:
    ''' the minutes of the slot divided by the shortest minimum time of the selected open access
    ''' types, times the concurrent slots. Returns the number of errors found.
    ''' </summary>
    Private Function ValidateNumberOfOpenAccessSlots() As Integer
        ' A percentage-based clinic validates only the percentage, whose errors go under
        ' PercentageOfOpenAccess; the NumberOfOpenAccessSlots key has been cleared first.
        ' Otherwise the count is capped. Example: 09:00–10:30 is 90 minutes; with a shortest
        ' open-access minimum duration of 20, 90 \ 20 = 4; times 3 concurrent slots gives 12, so
        ' 13 fails.
        ClearValidationErrors("NumberOfOpenAccessSlots")

        If IsOpenAccessOperationPercentageBased Then
            Return ValidatePercentageOfOpenAccess()
        End If

        ' A missing or zero count needs no open-access type and has no cap.
        If m_NumberOfOpenAccessSlots.GetValueOrDefault <= 0 Then Return 0

        Dim selectedTypes = Me.AppointmentTypes.Where(Function(_AT) _AT.IsSelected).ToList
        If Not selectedTypes.Any(Function(_AT) _AT.IsAvailableOpenAccess) Then
            AddValidationError("NumberOfOpenAccessSlots", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.OpenAccessSlotsAppointmentTypesMismatch, MessageType.Erratum)
            Return 1
        End If

        If m_SelectedStartTime.HasValue AndAlso m_SelectedEndTime.HasValue AndAlso m_SelectedEndTime.Value > m_SelectedStartTime.Value Then
            ' Types without a positive MinDuration are ignored; if none remain, no cap applies.
            Dim appointmentMinutes = selectedTypes.Where(Function(_AT) _AT.IsAvailableOpenAccess AndAlso _AT.MinDuration > 0).Select(Function(_AT) _AT.MinDuration).ToList
            If appointmentMinutes.Any Then
                Dim slotMinutes As Integer = CInt(Math.Floor((m_SelectedEndTime.Value - m_SelectedStartTime.Value).TotalMinutes))
                ' Integer division drops partial appointments. A missing, zero or negative
                ' concurrent count is treated as 1 through Math.Max.
                Dim acceptable As Integer = (slotMinutes \ appointmentMinutes.Min) * Math.Max(1, m_NumberOfConcurrentSlots.GetValueOrDefault(1))
                If m_NumberOfOpenAccessSlots.Value > acceptable Then
                    AddValidationError("NumberOfOpenAccessSlots", String.Format(StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.OpenAccessSlotsGreaterThanAccepted, acceptable), MessageType.Erratum)
                    Return 1
                End If
            End If
        End If

        Return 0
    End Function

    ''' <summary>
    ''' A percentage of open access, when entered, lies between 0 and 100 and needs a selected
    ''' appointment type available for open access. Returns the number of errors found.
    ''' </summary>
    Private Function ValidatePercentageOfOpenAccess() As Integer
        ' A missing percentage passes. A percentage of 0 passes without any open-access type; a
        ' value above 0 needs at least one selected type available for open access.
        ClearValidationErrors("PercentageOfOpenAccess")
        If Not m_PercentageOfOpenAccess.HasValue Then Return 0

        If m_PercentageOfOpenAccess.Value < 0 OrElse m_PercentageOfOpenAccess.Value > 100 Then
            AddValidationError("PercentageOfOpenAccess", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.InvalidPercentageOfOpenAccess, MessageType.Erratum)
            Return 1
        End If
        If m_PercentageOfOpenAccess.Value > 0 AndAlso Not Me.AppointmentTypes.Any(Function(_AT) _AT.IsSelected AndAlso _AT.IsAvailableOpenAccess) Then
            AddValidationError("PercentageOfOpenAccess", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.OpenAccessSlotsAppointmentTypesMismatch, MessageType.Erratum)
            Return 1
        End If
        Return 0
    End Function

    ''' <summary>
    ''' The time slot entry needs at least one appointment type; the hours entered must not be
    ''' shorter than the minimum time of any selected type; with online booking on, every
    ''' selected type must accept online appointments. Returns the number of errors found.
    ''' </summary>
    Private Function ValidateTimeSlotAppointmentTypes() As Integer
        ' Example of the duration rule: 09:00–09:30 gives 30 minutes, so a selected type with
        ' MinDuration 45 fails. The entered wrapper exists only to format the display times for
        ' the message. The online rule here reports against AppointmentTypes, while
        ' ValidateCanBeBookedOnline records the same rule under CanBeBookedOnline.
        ClearValidationErrors("AppointmentTypes")
        Dim selectedTypes = Me.AppointmentTypes.Where(Function(_AT) _AT.IsSelected).ToList

        If Not selectedTypes.Any Then
            AddValidationError("AppointmentTypes", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.AppointmentTypeRequired, MessageType.Erratum)
            Return 1
        End If

        Dim errorCount As Integer = 0
        If m_SelectedStartTime.HasValue AndAlso m_SelectedEndTime.HasValue AndAlso m_SelectedEndTime.Value > m_SelectedStartTime.Value Then
            Dim slotMinutes As Double = (m_SelectedEndTime.Value - m_SelectedStartTime.Value).TotalMinutes
            If selectedTypes.Any(Function(_AT) _AT.MinDuration > slotMinutes) Then
                Dim entered As New AppointmentSlotTemplateTimeSlot(New Model.AppointmentSlotTemplateTimeSlot With {.StartTime = m_SelectedStartTime, .EndTime = m_SelectedEndTime})
                AddValidationError("AppointmentTypes", String.Format(StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.TimeSlotMinDurationRequirement,
                                                                     entered.StartTimeDisplayValue, entered.EndTimeDisplayValue), MessageType.Erratum)
                errorCount += 1
            End If
        End If

        If m_CanBeBookedOnline Then
            Dim notOnline = selectedTypes.Where(Function(_AT) Not _AT.IsAvailableOnline).Select(Function(_AT) _AT.Name).ToList
            If notOnline.Any Then
                AddValidationError("AppointmentTypes", String.Format(StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.OnlineAppointmentFail,
                                                                     String.Join(", ", notOnline)), MessageType.Erratum)
                errorCount += 1
            End If
        End If

        Return errorCount
    End Function

    ''' <summary>
    ''' Checks every field of the time slot entry. Returns True when the entry can be added.
    ''' </summary>
    Private Function ValidateTimeslot() As Boolean
        ' All validators run even after earlier failures, so every field shows its own error at
        ' once. Some errors may be counted twice (the start validator also runs the end checks),
        ' which is harmless since only zero versus non-zero matters.
        Dim errorCount As Integer = ValidateSelectedStartTime()
        errorCount += ValidateSelectedEndTime()
        errorCount += ValidateNumberOfConcurrentSlots()
        errorCount += ValidateTimeSlotAppointmentTypes()
        errorCount += ValidateNumberOfOpenAccessSlots()

        ' Languages are cleared and checked here, as no separate validator covers them. Resetting
        ' the entry normally leaves the default language selected.
        ClearValidationErrors("SelectedAppointmentLanguages")
        If m_SelectedAppointmentLanguages Is Nothing OrElse m_SelectedAppointmentLanguages.Count = 0 Then
            AddValidationError("SelectedAppointmentLanguages", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.LanguageRequired, MessageType.Erratum)
            errorCount += 1
        End If

        ' This call also sets ShowValidationErrorSummaryPopup and raises CanBeBookedOnline.
        If m_CanBeBookedOnline AndAlso Not ValidateCanBeBookedOnline() Then
            errorCount += 1
        End If

        ' The fields are raised after all checks so the bound controls re-read their errors. Then
        ' the summary is rebuilt.
        RaisePropertyChanged("SelectedStartTime", "SelectedEndTime", "NumberOfConcurrentSlots", "NumberOfOpenAccessSlots",
                             "PercentageOfOpenAccess", "AppointmentTypes", "SelectedAppointmentLanguages")
        UpdateValidationErrorSummary()
        Return errorCount = 0
    End Function

    ''' <summary>
    ''' The overbooking From/Start time is required and must lie within the hours of a regular
    ''' time slot of the day. Returns the number of errors found.
    ''' </summary>
    Private Function ValidateSelectedOverbookingStartTime() As Integer
        ' The start must fall inside the half-open hours of some regular row. Example: with a
        ' regular row 09:00–12:00, starts of 09:00 and 11:59 pass and 12:00 fails.
        ClearValidationErrors("SelectedOverbookingStartTime")
        If Not m_SelectedOverbookingStartTime.HasValue Then
            AddValidationError("SelectedOverbookingStartTime", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.StartTimeRequired, MessageType.Erratum)
            Return 1
        End If

        Dim errorCount As Integer = 0
        ' With no regular rows this list is empty, so any overbooking start fails.
        Dim regularSlots = If(m_AppointmentDetails, New ObservableCollection(Of AppointmentSlotTemplateTimeSlot)).Where(Function(_TS) _TS.StartTime.HasValue AndAlso _TS.EndTime.HasValue).ToList
        If Not regularSlots.Any(Function(_TS) m_SelectedOverbookingStartTime.Value >= _TS.StartTime.Value AndAlso m_SelectedOverbookingStartTime.Value < _TS.EndTime.Value) Then
            Dim entered As New AppointmentSlotTemplateTimeSlot(New Model.AppointmentSlotTemplateTimeSlot With {.StartTime = m_SelectedOverbookingStartTime, .EndTime = m_SelectedOverbookingEndTime})
            AddValidationError("SelectedOverbookingStartTime", String.Format(StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.OverbookingTimeSlotConflict,
                                                                             entered.StartTimeDisplayValue, entered.EndTimeDisplayValue), MessageType.Erratum)
            errorCount += 1
        End If
        If m_SelectedOverbookingEndTime.HasValue Then
            errorCount += ValidateSelectedOverbookingEndTime()
            RaisePropertyChanged("SelectedOverbookingEndTime")
        End If
        Return errorCount
    End Function

    ''' <summary>
    ''' The overbooking To/End time is required, after the start time, and the overbooking hours
    ''' must stay inside the regular time slot holding the start. Returns the number of errors
    ''' found.
    ''' </summary>
    Private Function ValidateSelectedOverbookingEndTime() As Integer
        ' Without a start, no further check is possible, and the start validator reports the
        ' missing start. The holding row is the first regular row containing the start, and the
        ' end may equal its end. Example: holding row 09:00–12:00 and start 11:00; an end of 12:00
        ' passes and 12:15 fails.
        ClearValidationErrors("SelectedOverbookingEndTime")
        If Not m_SelectedOverbookingEndTime.HasValue Then
            AddValidationError("SelectedOverbookingEndTime", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.EndTimeRequired, MessageType.Erratum)
            Return 1
        End If
        If Not m_SelectedOverbookingStartTime.HasValue Then Return 0

        If m_SelectedOverbookingStartTime.Value > m_SelectedOverbookingEndTime.Value Then
            AddValidationError("SelectedOverbookingEndTime", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.StartTimeGreaterThanEndTime, MessageType.Erratum)
            Return 1
        ElseIf m_SelectedOverbookingStartTime.Value = m_SelectedOverbookingEndTime.Value Then
            AddValidationError("SelectedOverbookingEndTime", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.StartTimeEqualToEndTime, MessageType.Erratum)
            Return 1
        End If

        Dim holdingSlot = If(m_AppointmentDetails, New ObservableCollection(Of AppointmentSlotTemplateTimeSlot)).
            FirstOrDefault(Function(_TS) _TS.StartTime.HasValue AndAlso _TS.EndTime.HasValue AndAlso
                               m_SelectedOverbookingStartTime.Value >= _TS.StartTime.Value AndAlso m_SelectedOverbookingStartTime.Value < _TS.EndTime.Value)
        ' When no row holds the start, the start validator has already reported it, so nothing is
        ' added here.
        If holdingSlot IsNot Nothing AndAlso m_SelectedOverbookingEndTime.Value > holdingSlot.EndTime.Value Then
            AddValidationError("SelectedOverbookingEndTime", String.Format(StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.OverbookingEndTimeConflict,
                                                                           holdingSlot.StartTimeDisplayValue, holdingSlot.EndTimeDisplayValue), MessageType.Erratum)
            Return 1
        End If
        Return 0
    End Function

    ''' <summary>
    ''' The number of overbooking slots is required (above zero). Returns the number of errors
    ''' found.
    ''' </summary>
    Private Function ValidateNumberOfOverbookingSlots() As Integer
        ' The key "NumberOfOverBookingSlots" is the same one raised and cleared by the overbooking
        ' entry, so the error reaches that field. A missing count counts as 0.
        ClearValidationErrors("NumberOfOverBookingSlots")
        If m_NumberOfOverbookingSlots.GetValueOrDefault <= 0 Then
            AddValidationError("NumberOfOverBookingSlots", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.NumberOfOverbookingSlotsRequired, MessageType.Erratum)
            Return 1
        End If
        Return 0
    End Function

    ''' <summary>
    ''' The overbooking entry needs at least one appointment type; each selected type must allow
    ''' overbooking and be offered by a regular time slot covering the overbooking hours.
    ''' Returns the number of errors found.
    ''' </summary>
    Private Function ValidateOverbookingTimeSlotAppointmentTypes() As Integer
        ' Types that disallow overbooking are reported first and end the check. Then every
        ' selected type must appear among the types of the regular rows covering the whole
        ' overbooking period, pooled across all covering rows. Example: rows A (types 1, 2) and B
        ' (type 3) both cover the period, so types {1, 3} pass. With no covering row, any
        ' selection fails.
        ClearValidationErrors("OverbookingAppointmentTypes")
        Dim selectedTypes = Me.OverbookingAppointmentTypes.Where(Function(_AT) _AT.IsSelected).ToList

        If Not selectedTypes.Any Then
            AddValidationError("OverbookingAppointmentTypes", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.AppointmentTypeRequired, MessageType.Erratum)
            Return 1
        End If

        Dim notAllowed = selectedTypes.Where(Function(_AT) Not _AT.IsOverbookingAllowed).Select(Function(_AT) _AT.Name).ToList
        If notAllowed.Any Then
            AddValidationError("OverbookingAppointmentTypes", String.Format(StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.OverbookingAppointmentTypesConflict,
                                                                            String.Join(", ", notAllowed)), MessageType.Erratum)
            Return 1
        End If

        If m_SelectedOverbookingStartTime.HasValue AndAlso m_SelectedOverbookingEndTime.HasValue Then
            ' The coverage check needs both times; when either is missing, the time validators
            ' report it instead.
            Dim regularTypeIDs = CoveringAppointmentTimeSlots.SelectMany(Function(_TS) _TS.AppointmentTypes.Select(Function(_AT) _AT.ID)).ToList
            If selectedTypes.Any(Function(_AT) Not regularTypeIDs.Contains(_AT.ID)) Then
                AddValidationError("OverbookingAppointmentTypes", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.OverbookingTimeSlotAppointmentTypesConflict, MessageType.Erratum)
                Return 1
            End If
        End If
        Return 0
    End Function

    ''' <summary>
    ''' The overbooking languages must all be languages of a regular time slot covering the
    ''' overbooking hours. Adds to the errors of SelectedOverbookingLanguages (the callers clear
    ''' them) and returns the number of errors found.
    ''' </summary>
    Private Function ValidateOverbookingTimeSlotLanguages() As Integer
        ' Unlike types, all selected languages must come from a single covering row. Example: row
        ' A has English, row B has French, and both cover the period, so selecting English and
        ' French fails. No covering row also fails. Empty selections and missing times return 0,
        ' leaving those cases to other checks.
        If m_SelectedOverbookingLanguages Is Nothing OrElse m_SelectedOverbookingLanguages.Count = 0 Then Return 0
        If Not m_SelectedOverbookingStartTime.HasValue OrElse Not m_SelectedOverbookingEndTime.HasValue Then Return 0

        Dim selectedLanguageIDs = m_SelectedOverbookingLanguages.Select(Function(_L) CType(_L, Lookup.LanguageSpoken).ID).ToList
        Dim matches = CoveringAppointmentTimeSlots.Any(Function(_TS) _TS.Languages IsNot Nothing AndAlso
                                                           selectedLanguageIDs.All(Function(_ID) _TS.Languages.Any(Function(_L) _L.lkLanguageSpokenID = _ID)))
        If Not matches Then
            AddValidationError("SelectedOverbookingLanguages", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.OverbookingTimeSlotLanguagesConflict, MessageType.Erratum)
            Return 1
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Checks every field of the overbooking entry. Returns True when the entry can be added.
    ''' </summary>
    Private Function ValidateOverbookingTimeslot() As Boolean
        ' Every check runs so each field shows its error. The language key is cleared once here,
        ' and the coverage check only runs when some language is selected, so its error is never
        ' paired with LanguageRequired.
        Dim errorCount As Integer = ValidateSelectedOverbookingStartTime()
        errorCount += ValidateSelectedOverbookingEndTime()
        errorCount += ValidateNumberOfOverbookingSlots()
        errorCount += ValidateOverbookingTimeSlotAppointmentTypes()

        ClearValidationErrors("SelectedOverbookingLanguages")
        If m_SelectedOverbookingLanguages Is Nothing OrElse m_SelectedOverbookingLanguages.Count = 0 Then
            AddValidationError("SelectedOverbookingLanguages", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.LanguageRequired, MessageType.Erratum)
            errorCount += 1
        Else
            errorCount += ValidateOverbookingTimeSlotLanguages()
        End If

        RaisePropertyChanged("SelectedOverbookingStartTime", "SelectedOverbookingEndTime", "NumberOfOverBookingSlots",
                             "OverbookingAppointmentTypes", "SelectedOverbookingLanguages")
        UpdateValidationErrorSummary()
        Return errorCount = 0
    End Function

    ''' <summary>
    ''' Builds the model time slot from an entry: the selected row's slot is copied (so its ID is
    ''' kept) or a new slot is started; its appointment types and languages are the ones selected
    ''' in the entry, and a week template's slot takes the selected week day.
    ''' </summary>
    Private Function BuildTimeSlotFromEntry(SelectedRow As AppointmentSlotTemplateTimeSlot,
                                            IsOverbooking As Boolean,
                                            SelectedTypes As IEnumerable(Of MultiSelectAppointmentType),
                                            SelectedLanguages As ObservableCollection(Of Object)) As Model.AppointmentSlotTemplateTimeSlot
        ' The assignments below go to this new object, not to the row's model. Copying the
        ' selected row's values keeps its ID, so an update replaces that row rather than adding
        ' one.
        Dim slot As New Model.AppointmentSlotTemplateTimeSlot
        If SelectedRow IsNot Nothing Then
            SelectedRow.AppointmentSlotTemplateTimeSlotModel.CopyValuesTo(slot)
        End If
        slot.IsOverbookingSlot = IsOverbooking
        slot.AppointmentSlotTemplate = m_AppointmentSlotTemplate
        ' A week template takes its day from the first selected day in
        ' AppointmentSlotTemplateTimeSlots. A day template keeps the DayOfWeek that was copied, or
        ' the default for a new slot.
        If IsWeekTemplate AndAlso AppointmentSlotTemplateTimeSlots IsNot Nothing Then
            Dim selectedDay = AppointmentSlotTemplateTimeSlots.TimeSlots.FirstOrDefault(Function(_Day) _Day.IsSelected)
            If selectedDay IsNot Nothing Then slot.DayOfWeek = selectedDay.DayOfWeek
        End If
        ' Each type link points back to the new slot through TimeSlot and replaces whatever types
        ' were copied from the row.
        slot.AppointmentTypes = SelectedTypes.Select(Function(_AT) New Model.AppointmentSlotTemplateTimeSlotAppointmentType With {
                                                         .TimeSlot = slot,
                                                         .AppointmentType = _AT.AppointmentTypeModel}).ToList
        ' A missing selection gives no languages rather than an exception.
        Dim languages = ConvertToModelLanguages(If(SelectedLanguages, New ObservableCollection(Of Object)))
        For Each _Lang In languages
            ' ConvertToModelLanguages sets only ID and LanguageSpoken. lkLanguageSpokenID is the
            ' value that UpdateLanguages and ValidateOverbookingTimeSlotLanguages compare against.
            _Lang.lkLanguageSpokenID = _Lang.LanguageSpoken.ID
            _Lang.TimeSlot = slot
        Next
        slot.Languages = languages
        Return slot
    End Function

    ''' <summary>
    ''' Puts the row in the list: in place of the row being updated, at the position its start
    ''' time gives it.
    ''' </summary>
    Private Sub PlaceTimeSlotRow(Rows As ObservableCollection(Of AppointmentSlotTemplateTimeSlot),
                                 SelectedRow As AppointmentSlotTemplateTimeSlot,
                                 NewRow As AppointmentSlotTemplateTimeSlot)
        ' The row being updated is removed first, so an update never leaves both the old and new
        ' row in the list.
        If SelectedRow IsNot Nothing AndAlso Rows.Contains(SelectedRow) Then
            Rows.Remove(SelectedRow)
        End If
        Dim index As Integer = 0
        ' Inserts after every row whose start is not later, so rows with equal starts keep their
        ' arrival order. Example: rows starting 08:00, 10:00 and 13:00 with a new row at 11:00
        ' give index 2. A missing start counts as the default value and sorts first.
        While index < Rows.Count AndAlso Rows(index).StartTime.GetValueOrDefault <= NewRow.StartTime.GetValueOrDefault
            index += 1
        End While
        Rows.Insert(index, NewRow)
    End Sub

    ''' <summary>
    ''' Adds the time slot entry to the day's regular time slots, or updates the selected one,
    ''' then clears the entry.
    ''' </summary>
    Private Sub OnAddOrUpdateAppointmentDetail(Param As Object)
        ' On failure the entry keeps its values and the summary is shown, so the user can correct
        ' the fields.
        If Not ValidateTimeslot() Then
            IsValidationErrorSummaryVisible = True
            Return
        End If

        ' Regular rows never carry an overbooking count, so that field is cleared even if the
        ' copied row had one.
        Dim slot = BuildTimeSlotFromEntry(m_SelectedAppointmentTimeSlot, False, Me.AppointmentTypes.Where(Function(_AT) _AT.IsSelected).ToList, m_SelectedAppointmentLanguages)
        slot.StartTime = m_SelectedStartTime
        slot.EndTime = m_SelectedEndTime
        slot.NumberOfConcurrencySlots = m_NumberOfConcurrentSlots
        slot.NumberOfOpenAccessSlots = m_NumberOfOpenAccessSlots
        slot.PercentageOfOpenAccess = m_PercentageOfOpenAccess
        slot.CanBeBookedOnline = m_CanBeBookedOnline
        slot.NumberOfOverBookingSlots = Nothing

        ' The list is created through the AppointmentDetails property, and the collection-changed
        ' handler is attached to the new instance.
        If m_AppointmentDetails Is Nothing Then
            AppointmentDetails = New ObservableCollection(Of AppointmentSlotTemplateTimeSlot)
            AddHandler m_AppointmentDetails.CollectionChanged, AddressOf OnAppointmentTimeSlotCollectionChanged
        End If
        ' PlaceTimeSlotRow relies on m_SelectedAppointmentTimeSlot to find the row to replace.
        ' That is why the entry is cleared only after this call: clearing sets the selection to
        ' Nothing.
        PlaceTimeSlotRow(m_AppointmentDetails, m_SelectedAppointmentTimeSlot, New AppointmentSlotTemplateTimeSlot(slot))

        ' The row is in the list now, so the required-slot error no longer applies.
        ClearValidationErrors("AppointmentDetails")
        ' The new or changed row has not been saved, so the page is dirty.
        m_PageIsDirty = True
        ' When a week day is selected, this marks the day-specific lists as changed.
        If IsAnyWeekDaySelected Then m_DaySpecificTimeSlotPropertyChanged = True
        OnClearAppointmentDetail(Nothing)
        RaisePropertyChanged("AppointmentDetails", "PageIsDirty")
        UpdateValidationErrorSummary()
    End Sub

    ''' <summary>
    ''' Adds the overbooking entry to the day's overbooking time slots, or updates the selected
    ''' one, then clears the entry.
    ''' </summary>
    Private Sub OnAddOrUpdateOverbookingAppointmentDetail(Param As Object)
        ' Same flow as OnAddOrUpdateAppointmentDetail, for the overbooking entry and its list.
        If Not ValidateOverbookingTimeslot() Then
            IsValidationErrorSummaryVisible = True
            Return
        End If

        Dim slot = BuildTimeSlotFromEntry(m_SelectedOverbookingAppointmentTimeSlot, True, Me.OverbookingAppointmentTypes.Where(Function(_AT) _AT.IsSelected).ToList, m_SelectedOverbookingLanguages)
        slot.StartTime = m_SelectedOverbookingStartTime
        slot.EndTime = m_SelectedOverbookingEndTime
        slot.NumberOfOverBookingSlots = m_NumberOfOverbookingSlots
        ' An overbooking row carries only its overbooking count. The regular-only fields are
        ' emptied and online booking is turned off, whatever the copied row held.
        slot.NumberOfConcurrencySlots = Nothing
        slot.NumberOfOpenAccessSlots = Nothing
        slot.PercentageOfOpenAccess = Nothing
        slot.CanBeBookedOnline = False

        If m_OverbookingAppointmentDetails Is Nothing Then
            OverbookingAppointmentDetails = New ObservableCollection(Of AppointmentSlotTemplateTimeSlot)
            AddHandler m_OverbookingAppointmentDetails.CollectionChanged, AddressOf OnOverbookingAppointmentTimeSlotCollectionChanged
        End If
        ' As with regular rows, the selected overbooking row is still set here, so it is replaced
        ' rather than duplicated.
        PlaceTimeSlotRow(m_OverbookingAppointmentDetails, m_SelectedOverbookingAppointmentTimeSlot, New AppointmentSlotTemplateTimeSlot(slot))

        m_PageIsDirty = True
        If IsAnyWeekDaySelected Then m_DaySpecificTimeSlotPropertyChanged = True
        OnClearOverbookingAppointmentDetail(Nothing)
        RaisePropertyChanged("OverbookingAppointmentDetails", "PageIsDirty")
        UpdateValidationErrorSummary()
    End Sub

    ''' <summary>
    ''' Empties the time slot entry: no selected row, no times or counts, no appointment type
    ''' ticked, the clinic's default language, and no entry errors. The entry is no longer dirty.
    ''' </summary>
    Private Sub OnClearAppointmentDetail(Param As Object)
        ' Fields are written directly and raised together at the end. Type ticks are removed, and
        ' languages are rebuilt with the clinic default, which re-attaches the selection handler.
        ' The entry's own errors are cleared, so the summary only shows errors from elsewhere on
        ' the page.
        m_SelectedAppointmentTimeSlot = Nothing
        m_SelectedAppointmentTimeSlotIndex = Nothing
        m_SelectedStartTime = Nothing
        m_SelectedEndTime = Nothing
        m_NumberOfConcurrentSlots = Nothing
        m_NumberOfOpenAccessSlots = Nothing
        m_PercentageOfOpenAccess = Nothing
        m_CanBeBookedOnline = False
        If Me.AppointmentTypes IsNot Nothing Then
            For Each _AT In Me.AppointmentTypes
                _AT.InternalSelectionOrUnSelection(False)
            Next
        End If
        InitializeAppointmentLanguages()

        For Each _Name In {"SelectedStartTime", "SelectedEndTime", "NumberOfConcurrentSlots", "NumberOfOpenAccessSlots",
                           "PercentageOfOpenAccess", "CanBeBookedOnline", "AppointmentTypes", "SelectedAppointmentLanguages"}
            ClearValidationErrors(_Name)
        Next
        ' Only the entry's dirty flag is reset; m_PageIsDirty set by an earlier add stays as it
        ' is.
        m_TimeSlotPageDirty = False

        RaisePropertyChanged("SelectedAppointmentTimeSlot", "SelectedStartTime", "SelectedEndTime", "NumberOfConcurrentSlots",
                             "NumberOfOpenAccessSlots", "PercentageOfOpenAccess", "CanBeBookedOnline", "AppointmentTypes",
                             "AppointmentDetailSaveButtonTitle", "IsAppointmentDetailsInAddMode", "PageIsDirty")
        UpdateValidationErrorSummary()
    End Sub

    ''' <summary>
    ''' Empties the overbooking entry the same way.
    ''' </summary>
    Private Sub OnClearOverbookingAppointmentDetail(Param As Object)
        ' Overbooking counterpart of OnClearAppointmentDetail, with its own fields, type list,
        ' languages, error keys and dirty flag.
        m_SelectedOverbookingAppointmentTimeSlot = Nothing
        m_SelectedOverbookingStartTime = Nothing
        m_SelectedOverbookingEndTime = Nothing
        m_NumberOfOverbookingSlots = Nothing
        If Me.OverbookingAppointmentTypes IsNot Nothing Then
            For Each _AT In Me.OverbookingAppointmentTypes
                _AT.InternalSelectionOrUnSelection(False)
            Next
        End If
        InitializeOverbookingAppointmentLanguages()

        For Each _Name In {"SelectedOverbookingStartTime", "SelectedOverbookingEndTime", "NumberOfOverBookingSlots",
                           "OverbookingAppointmentTypes", "SelectedOverbookingLanguages"}
            ClearValidationErrors(_Name)
        Next
        m_OverbookingTimeSlotPageDirty = False

        RaisePropertyChanged("SelectedOverbookingAppointmentTimeSlot", "SelectedOverbookingStartTime", "SelectedOverbookingEndTime",
                             "NumberOfOverBookingSlots", "OverbookingAppointmentTypes",
                             "OverbookingAppointmentDetailSaveButtonTitle", "IsOverbookingAppointmentDetailInAddMode", "PageIsDirty")
        UpdateValidationErrorSummary()
    End Sub

    ''' <summary>
    ''' Empties both entries.
    ''' </summary>
    Private Sub ClearTimeSlotAndOverbookingTimeSlotDataEntryFields()
        ' Regular entry first, then overbooking. Each clear raises its own notifications and
        ' refreshes the summary.
        OnClearAppointmentDetail(Nothing)
        OnClearOverbookingAppointmentDetail(Nothing)
    End Sub

    ''' <summary>
    ''' Removes every time slot of the selected week day from the day's lists (to be applied like
    ''' any other change of the day) and empties both entries.
    ''' </summary>
    Private Sub OnClearSelectedWeekDayData(Param As Object)
        ' The loop works on a ToList snapshot, because removing items from the collection while
        ' enumerating it would throw. Removing rows one by one, rather than calling Clear, raises
        ' a Remove notification per row for the collection-changed handlers.
        If m_AppointmentDetails IsNot Nothing Then
            For Each _Row In m_AppointmentDetails.ToList
                m_AppointmentDetails.Remove(_Row)
            Next
        End If
        If m_OverbookingAppointmentDetails IsNot Nothing Then
            For Each _Row In m_OverbookingAppointmentDetails.ToList
                m_OverbookingAppointmentDetails.Remove(_Row)
            Next
        End If
        ' Marks the selected week day's lists as changed, so the emptied day is handled like any
        ' other change of that day.
        If IsAnyWeekDaySelected Then m_DaySpecificTimeSlotPropertyChanged = True
        ' No row stays selected after the lists are emptied, so both entries are reset as well.
        ClearTimeSlotAndOverbookingTimeSlotDataEntryFields()
        RaisePropertyChanged("AppointmentDetails", "OverbookingAppointmentDetails")
    End Sub

#End Region

End Class
