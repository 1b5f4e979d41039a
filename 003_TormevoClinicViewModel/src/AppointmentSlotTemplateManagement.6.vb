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
    ''' Returns True when online booking is off or every selected appointment type is available
    ''' online. Otherwise it lists the names of the failing types in one error on
    ''' CanBeBookedOnline and returns False. Example: selected types "A" and "B" not available
    ''' online give the text "A, B".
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

        If count = 0 Then
            ClearValidationErrors("CanBeBookedOnline")
            ' The popup is tied to overall IsValid, so passing this check does not hide errors
            ' held by other properties.
            ShowValidationErrorSummaryPopup = Not IsValid
            RaisePropertyChanged("CanBeBookedOnline", "AppointmentDetails")
            Return True
        End If


        If Not String.IsNullOrEmpty(Message.ToString) Then

            ' Removes the trailing separator left by the loop, so "A, B, " becomes "A, B".
            Dim msg = Message.ToString.RemoveLast(", ")
            AddValidationError("CanBeBookedOnline",
                                String.Format(StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.OnlineAppointmentFail,
                                              msg), MessageType.Erratum)
            RaisePropertyChanged("CanBeBookedOnline", "AppointmentDetails")

        End If

        ' Other properties may still hold errors, so the popup follows the overall IsValid and
        ' not just this check.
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
        m_GenericStaffRoles = New ObservableCollection(Of AppointmentModule.GenericStaffRole)(
            Model.AppointmentModule.GetGenericStaffRolesByClinicID(Tormevo.Model.Clinic.Current.ID).Select(Function(_R) New AppointmentModule.GenericStaffRole(_R)))
        RaisePropertyChanged("GenericStaffRoles")
    End Sub

    ''' <summary>
    ''' Start time, end time and concurrent slots are overwritten only by positive values. A
    ''' zero or missing value keeps what the previous slot left in the field. Open-access count
    ''' and percentage are reset to Nothing instead, so they never carry over.
    ''' </summary>
    Private Sub OnSelectedAppointmentTimeSlotChanged(TimeSlotValue As AppointmentSlotTemplateTimeSlot)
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

        Me.m_CanBeBookedOnline = TimeSlotValue.CanBeBookedOnline

        If TimeSlotValue.PercentageOfOpenAccess IsNot Nothing AndAlso
                TimeSlotValue.PercentageOfOpenAccess.Value > 0 Then
            Me.m_PercentageOfOpenAccess = TimeSlotValue.PercentageOfOpenAccess
        Else
            Me.m_PercentageOfOpenAccess = Nothing
        End If

        For Each AppointmentType As MultiSelectAppointmentType In Me.AppointmentTypes
            Dim appointmentTypeID = AppointmentType.AppointmentTypeModel.ID
            ' SingleOrDefault throws if the slot lists the same appointment type ID twice.
            Dim associateTimeSlot = TimeSlotValue.AppointmentTypes.
                Where(Function(_AT) _AT.ID = appointmentTypeID).
                SingleOrDefault

            If associateTimeSlot IsNot Nothing Then
                AppointmentType.InternalSelectionOrUnSelection(True)
            Else
                AppointmentType.InternalSelectionOrUnSelection(False)
            End If
        Next

        UpdateAppointmentLanguages(TimeSlotValue.Languages)


        ' The fields above are written directly, so this one notification is what refreshes
        ' every bound value.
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
    ''' Start and end keep their previous values when the new slot has zero or none. The
    ''' overbooking count is reset to Nothing.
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

        For Each AppointmentType As MultiSelectAppointmentType In Me.OverbookingAppointmentTypes
            Dim appointmentTypeID = AppointmentType.AppointmentTypeModel.ID
            ' SingleOrDefault throws if the slot lists the same appointment type ID twice.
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

    Private Sub UpdateTemplateList()
        Dim templateListItem = New Tormevo.Model.AppointmentTemplateListItem() With {
                 .ID = m_AppointmentSlotTemplate.ID,
                 .Name = m_AppointmentSlotTemplate.Name,
                 .IsEnabled = m_AppointmentSlotTemplate.IsEnabled,
                 .AppointmentTemplateDurationTypeID = m_AppointmentSlotTemplate.AppointmentTemplateDurationTypeID}
        Dim viewModelListItem = New Tormevo.Clinic.ViewModel.AppointmentModule.AppointmentTemplateListItem(templateListItem)

        m_ManageAppointmentSlotTemplates.UpdateTemplateList(viewModelListItem)

        ' A disabled template is only handled here when the list is not showing all templates
        ' of its kind, day or week. In that case the same handler as NewTemplateCommand runs.
        If m_AppointmentSlotTemplate.IsEnabled = False Then
            If (Me.IsDayTemplate AndAlso m_ManageAppointmentSlotTemplates.ShowAllDayTemplates = False) OrElse
                (Me.IsDayTemplate = False AndAlso m_ManageAppointmentSlotTemplates.ShowAllWeekTemplates = False) Then
                OnAdd(Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' ByRef lets the new collections replace the caller's fields. The clinic's default
    ''' language moves from the available list to the selected list. If the default is not
    ''' configured, the selected list stays empty.
    ''' </summary>
    Private Sub InitializeLanguages(ByRef LanguagesValue As ObservableCollection(Of Object),
                                    ByRef SelectedLanguagesValue As ObservableCollection(Of Object))

        LanguagesValue = New ObservableCollection(Of Object)(ConfigurationVM.LanguagesSpoken)
        SelectedLanguagesValue = New ObservableCollection(Of Object)

        Dim _defaultLanguageSpoken = LanguagesValue.
            Where(Function(_LS) DirectCast(_LS, Clinic.ViewModel.Lookup.LanguageSpoken).ID = ClinicConfiguration.Current.lkLanguageSpokenID).
            FirstOrDefault

        If _defaultLanguageSpoken IsNot Nothing Then
            ' The selected list gets a new LanguageSpoken built from the model, not the
            ' instance taken from the available list.
            SelectedLanguagesValue.Add(New Lookup.LanguageSpoken(DirectCast(_defaultLanguageSpoken, Clinic.ViewModel.Lookup.LanguageSpoken).LanguageSpokenModel))
            LanguagesValue.Remove(_defaultLanguageSpoken)
        End If
    End Sub

    Private Sub InitializeAppointmentLanguages()
        InitializeLanguages(m_AppointmentLanguages,
                            m_SelectedAppointmentLanguages)

        ' Each call creates a fresh selected collection, so the handler is attached once per
        ' instance.
        AddHandler m_SelectedAppointmentLanguages.CollectionChanged, AddressOf OnSelectedAppointmentLanguagesCollectionChanged
        RaisePropertyChanged("AppointmentLanguages", "SelectedAppointmentLanguages")
    End Sub

    Private Sub InitializeOverbookingAppointmentLanguages()
        InitializeLanguages(m_OverbookingLanguages,
                            m_SelectedOverbookingLanguages)

        AddHandler m_SelectedOverbookingLanguages.CollectionChanged, AddressOf OnSelectedOverbookingAppointmentLanguagesCollectionChanged
        RaisePropertyChanged("OverbookingLanguages", "SelectedOverbookingLanguages")
    End Sub

    ''' <summary>
    ''' Starts with every configured language as available. Each language on the slot is then
    ''' moved to the selected list. Example: 3 configured languages and 1 on the slot leave 2
    ''' available and 1 selected.
    ''' </summary>
    Private Sub UpdateLanguages(ByRef TimeSlotLanguages As List(Of Model.AppointmentSlotTemplateTimeSlotLanguage),
                                ByRef LanguagesValue As ObservableCollection(Of Object),
                                ByRef SelectedLanguagesValue As ObservableCollection(Of Object))


        Dim SelectedLanguages = New ObservableCollection(Of Object)(ConfigurationVM.LanguagesSpoken)

        Dim _selectedLanguages = New ObservableCollection(Of Object)

        For Each _Lsite In TimeSlotLanguages
            ' SingleOrDefault throws if the configuration holds two languages with the same
            ' ID.
            Dim _selectedLanguage = ConfigurationVM.LanguagesSpoken.
                    Where(Function(_LS) _LS.ID = _Lsite.lkLanguageSpokenID).
                    Select(Function(_LS) _LS).
                    SingleOrDefault

            _selectedLanguages.Add(_selectedLanguage)

            Dim _UnSelectedLanguage = SelectedLanguages.
                    Where(Function(_LS) _LS.ID = _Lsite.lkLanguageSpokenID).
                    FirstOrDefault

            ' Remove with Nothing has no effect when the ID is not configured.
            SelectedLanguages.Remove(_UnSelectedLanguage)
        Next


        ' Both arguments are fields passed ByRef, so the caller's fields now point at these
        ' new collections.
        LanguagesValue = SelectedLanguages
        SelectedLanguagesValue = _selectedLanguages


    End Sub

    Private Sub UpdateAppointmentLanguages(ByRef TimeSlotLanguages As List(Of Model.AppointmentSlotTemplateTimeSlotLanguage))
        If TimeSlotLanguages IsNot Nothing AndAlso TimeSlotLanguages.Any Then
            UpdateLanguages(TimeSlotLanguages,
                            m_AppointmentLanguages,
                            m_SelectedAppointmentLanguages)

            ' UpdateLanguages replaced the selected collection, so the handler must be
            ' attached to the new instance.
            AddHandler m_SelectedAppointmentLanguages.CollectionChanged, AddressOf OnSelectedAppointmentLanguagesCollectionChanged
            RaisePropertyChanged("AppointmentLanguages", "SelectedAppointmentLanguages")
        Else
            ' A slot with no languages falls back to the clinic default language.
            InitializeAppointmentLanguages()
        End If

    End Sub

    Private Sub UpdateOverbookingAppointmentLanguages(ByRef TimeSlotLanguages As List(Of Model.AppointmentSlotTemplateTimeSlotLanguage))
        If TimeSlotLanguages IsNot Nothing AndAlso TimeSlotLanguages.Any Then
            UpdateLanguages(TimeSlotLanguages,
                            m_OverbookingLanguages,
                            m_SelectedOverbookingLanguages)

            ' UpdateLanguages replaced the selected collection, so the handler must be
            ' attached to the new instance.
            AddHandler m_SelectedOverbookingLanguages.CollectionChanged, AddressOf OnSelectedOverbookingAppointmentLanguagesCollectionChanged
            RaisePropertyChanged("OverbookingLanguages", "SelectedOverbookingLanguages")
        Else
            ' A slot with no languages falls back to the clinic default language.
            InitializeOverbookingAppointmentLanguages()
        End If

    End Sub

    Private Function ConvertToModelLanguages(SelectedLanguagesValue As ObservableCollection(Of Object)) As List(Of Model.AppointmentSlotTemplateTimeSlotLanguage)

        Dim _Languages As New List(Of Model.AppointmentSlotTemplateTimeSlotLanguage)

        For Each _selectedItem In SelectedLanguagesValue

            ' Every selected item must be a Lookup.LanguageSpoken, or CType throws.
            Dim _langSpoken = CType(_selectedItem, Lookup.LanguageSpoken)
            _Languages.Add(New Model.AppointmentSlotTemplateTimeSlotLanguage With {
                                .ID = _langSpoken.ID,
                                .LanguageSpoken = _langSpoken.LanguageSpokenModel})
        Next

        Return _Languages
    End Function

#End Region

#Region " Commands "

    Public ReadOnly Property SaveTemplateCommand As System.Windows.Input.ICommand
        Get
            ' Saving stays disabled while any week day is selected, even with update access.
            Return New RelayCommand(AddressOf OnSave, Function(a) Not IsAnyWeekDaySelected AndAlso SecurityManager.HasUpdateAccess(m_PageID, True))
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            ' Has no CanExecute predicate, so cancel is enabled regardless of update access.
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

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
            ' Has no CanExecute predicate, so it is enabled regardless of update access.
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
    ''' Created on first read, so m_AppointmentSlotTemplate must already be set by then. Because
    ''' creation happens only once, the comment handlers are attached only once.
    ''' </summary>
    Public ReadOnly Property ThreadedCommentsVM As ThreadedComments
        Get
            If m_ThreadedCommentsVM Is Nothing Then
                ' A template without a comment thread gets an empty ThreadedComments.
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

    Private Sub NotifyThreadedCommentsUpdated(ByVal commentItem As CommentItem)
        If m_ThreadedCommentsVM Is Nothing Then Return

        ' Comment changes can only mark the page dirty, never clear it.
        If m_ThreadedCommentsVM.PageIsDirty Then
            Me.PageIsDirty = m_ThreadedCommentsVM.PageIsDirty
        End If
    End Sub

End Class
