#Region "Namespaces"

Imports System.Collections.ObjectModel
Imports System.ComponentModel.Composition
Imports Microsoft.Practices.Composite.Events
Imports Microsoft.Practices.Composite.Presentation.Events
Imports Tormevo.Model
Imports Tormevo.Framework
Imports System.ServiceModel
Imports System.Windows
Imports System.Windows.Threading
Imports Microsoft.Web.Administration
Imports System.Management
Imports System.IO.Ports
Imports Tormevo.Logging
Imports Tormevo.Framework.ViewModels
Imports Tormevo.Framework.WPF
Imports Tormevo.Model.AppointmentModule
Imports Tormevo.Model.Documents
Imports System.ComponentModel.DataAnnotations
Imports System.ServiceModel.DomainServices.Client
Imports System.Linq
Imports Tormevo.Framework.Utils
Imports Tormevo.Framework.WPF.Commands
Imports Tormevo.Framework.Components
Imports Tormevo.Framework.WPF.Controls
Imports Tormevo.Model.Components
Imports System.Data.Entity
#End Region

Partial Public Class AppointmentSlotTemplateManagement
    Inherits ViewModelBase
    Implements ISavable

#Region "Methods"

    ''' <summary>
    ''' Writes only when no prompt is needed. Weekday-apply changes take priority over the
    ''' day-template dirty-grid check, so a day template with a selected weekday never reaches the
    ''' second prompt.
    ''' </summary>
    Public Function Save() As Boolean Implements ISavable.Save
        'If we have are creating a new day template and have selected the days of the week
        'we basically want to intercept the save. Also need to intercept the save if
        'we are editing and if we add /update timeslots and the template has days selected
        If (m_DaySpecificTimeSlotPropertyChanged OrElse (IsAnyWeekDaySelected AndAlso (Me.m_TimeSlotPageDirty OrElse m_OverbookingTimeSlotPageDirty))) Then
            ' SingleOrDefault throws if more than one weekday row is selected, so at most one day
            ' may be selected when this prompt is built.
            Dim selectedDay As TemplateDayInfo = AppointmentSlotTemplateTimeSlots.TimeSlots.Where(Function(_Day) _Day.IsSelected).SingleOrDefault
            ' The string table holds a literal "\n" that is swapped for a real line break, and the
            ' selected weekday fills placeholder {0}, e.g. "Monday".
            ShowMessageBox(String.Format(StringTable.Appointment.Templates.AppointmentSlotTemplate.PromptMessages.SaveTemplateApplyConfirmation.Replace("\n", Environment.NewLine), selectedDay.DayOfWeek.ToString()), "Save Template?", MessageBoxButton.OK,
                           MessageBoxImage.Information, Nothing, False)
            ' Returns False so the caller does not treat the template as saved; the OK box has no
            ' callback, so nothing is written here.
            Return False
        ElseIf IsDayTemplate AndAlso (m_TimeSlotPageDirty OrElse m_OverbookingTimeSlotPageDirty) Then 'Ask if they want to update the timeslot
            If m_TimeSlotPageDirty AndAlso m_OverbookingTimeSlotPageDirty Then
                ' Both the regular and the overbooking slot grids have pending edits, so one
                ' prompt covers both. All three prompts share the same Yes/No/Cancel callback.
                ShowMessageBox(StringTable.Appointment.Templates.PromptMessages.TimeSlotsDirtyAddOrUpdateConfirmation.Replace("\n", Environment.NewLine), "Save Template?", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, 0, AddressOf OnAddOrUpdateIncludeChangesConfirmation, True, False)
            ElseIf m_TimeSlotPageDirty Then
                ShowMessageBox(StringTable.Appointment.Templates.PromptMessages.TimeSlotDirtyAddOrUpdateConfirmation.Replace("\n", Environment.NewLine), "Save Template?", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, 0, AddressOf OnAddOrUpdateIncludeChangesConfirmation, True, False)
            Else
                ShowMessageBox(StringTable.Appointment.Templates.PromptMessages.OverbookingTimeSlotDirtyAddOrUpdateConfirmation.Replace("\n", Environment.NewLine), "Save Template?", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, 0, AddressOf OnAddOrUpdateIncludeChangesConfirmation, True, False)
            End If
            ' Returns False here as well; any save after this prompt is left to
            ' OnAddOrUpdateIncludeChangesConfirmation.
            Return False

        End If

        Return ContinueSave()
    End Function

    ''' <summary>
    ''' Clears every error first so the result reflects only the current state; returns IsValid
    ''' after all checks have run.
    ''' </summary>
    Public Function Validate() As Boolean Implements ISavable.Validate

        ClearAllValidationErrors()

        ' IsNullOrEmpty lets a name made only of spaces through.
        If String.IsNullOrEmpty(TemplateName) Then
            ClearValidationErrors("TemplateName")
            AddValidationError("TemplateName", StringTable.Appointment.Templates.ValidationErrorMessages.NameRequired, MessageType.Erratum)
            RaisePropertyChanged("TemplateName")
        End If

        ClearValidationErrors("SelectedWICStaff")
        ' Number templates need neither staff nor role. All others need exactly one of them, and
        ' both failures are recorded under the SelectedWICStaff key.
        If Not IsNumberTemplate Then
            If SelectedWICStaff Is Nothing AndAlso SelectedGenericStaffRole Is Nothing Then
                AddValidationError("SelectedWICStaff", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.WICStaffOrGenericStaffRoleRequired, MessageType.Erratum)
                RaisePropertyChanged("SelectedWICStaff")
            ElseIf SelectedWICStaff IsNot Nothing AndAlso SelectedGenericStaffRole IsNot Nothing Then
                AddValidationError("SelectedWICStaff", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.WICStaffOrGenericStaffRoleCheck, MessageType.Erratum)
                RaisePropertyChanged("SelectedWICStaff")
            End If
        End If


        ' Regular and overbooking slots each require at least one language.
        If SelectedAppointmentLanguages Is Nothing OrElse SelectedAppointmentLanguages.Count = 0 Then
            ClearValidationErrors("SelectedAppointmentLanguages")
            AddValidationError("SelectedAppointmentLanguages", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.LanguageRequired, MessageType.Erratum)
            RaisePropertyChanged("SelectedAppointmentLanguages")
        End If

        If SelectedOverbookingLanguages Is Nothing OrElse SelectedOverbookingLanguages.Count = 0 Then
            ClearValidationErrors("SelectedOverbookingLanguages")
            AddValidationError("SelectedOverbookingLanguages", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.LanguageRequired, MessageType.Erratum)
            RaisePropertyChanged("SelectedOverbookingLanguages")
        End If


        ' Day templates count only the regular rows in m_AppointmentDetails, so overbooking rows
        ' alone do not satisfy this rule. Week templates count the model's TimeSlots.
        If Me.IsDayTemplate Then
            If (m_AppointmentDetails Is Nothing OrElse m_AppointmentDetails.Count = 0) Then
                ClearValidationErrors("AppointmentDetails")
                AddValidationError("AppointmentDetails", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.DayTemplateTimeSlotsRequired, MessageType.Erratum)
                RaisePropertyChanged("AppointmentDetails")
            End If
        Else
            If (m_AppointmentSlotTemplate.TimeSlots.Count = 0) Then
                ClearValidationErrors("AppointmentDetails")
                AddValidationError("AppointmentDetails", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.WeekTemplateTimeSlotsRequired, MessageType.Erratum)
                RaisePropertyChanged("AppointmentDetails")

            End If

        End If


        ' The online-booking rules are checked only when the template can be booked online.
        If Me.CanBeBookedOnline Then
            ValidateCanBeBookedOnline()
        End If

        ' The error summary is shown exactly when some rule has failed.
        Me.IsValidationErrorSummaryVisible = Not Me.IsValid
        Return Me.IsValid
    End Function

    Protected Overridable Sub OnSelectedAppointmentLanguagesCollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)

        ' The old error is cleared before the count is checked, so at most one language error
        ' exists for this key. Reset does not mark the page dirty.
        ClearValidationErrors("SelectedAppointmentLanguages")

        Select Case e.Action
            Case Specialized.NotifyCollectionChangedAction.Add
                PageIsDirty = True
            Case Specialized.NotifyCollectionChangedAction.Remove
                PageIsDirty = True
            Case Specialized.NotifyCollectionChangedAction.Reset
                'Raised when collection is cleared (probably not necessary to handle this)
        End Select

        If SelectedAppointmentLanguages Is Nothing OrElse SelectedAppointmentLanguages.Count = 0 Then
            AddValidationError("SelectedAppointmentLanguages", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.LanguageRequired, MessageType.Erratum)
            Me.IsValidationErrorSummaryVisible = True
        Else
            ' The summary is hidden only when no other field still has an error; a valid language
            ' list alone does not hide it.
            If Me.ValidationErrors.Count = 0 Then ' Handle case where user selects language updates the view, which makes IsValid == True even though other fields havem't been edited and they are not null.
                Me.IsValidationErrorSummaryVisible = False
            End If
        End If

        RaisePropertyChanged("SelectedAppointmentLanguages")

    End Sub

    Protected Sub OnSelectedOverbookingAppointmentLanguagesCollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)

        ClearValidationErrors("SelectedOverbookingLanguages")
        ' Runs after the clear, so whatever it records is not wiped by it.
        ValidateOverbookingTimeSlotLanguages()

        Select Case e.Action
            Case Specialized.NotifyCollectionChangedAction.Add
                PageIsDirty = True
            Case Specialized.NotifyCollectionChangedAction.Remove
                PageIsDirty = True
            Case Specialized.NotifyCollectionChangedAction.Reset
                'Raised when collection is cleared (probably not necessary to handle this)
        End Select

        If SelectedOverbookingLanguages Is Nothing OrElse SelectedOverbookingLanguages.Count = 0 Then
            AddValidationError("SelectedOverbookingLanguages", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.LanguageRequired, MessageType.Erratum)
            Me.IsValidationErrorSummaryVisible = True
        Else
            If Me.ValidationErrors.Count = 0 Then ' Handle case where user selects language updates the view, which makes IsValid == True even though other fields havem't been edited and they are not null.
                Me.IsValidationErrorSummaryVisible = False
            End If
        End If

        ' Both names are raised so views bound to either property refresh.
        RaisePropertyChanged("SelectedOverbookingLanguages", "OverbookingLanguages")

    End Sub


    ''' <summary>
    ''' Add and Remove mark the page dirty. With a weekday selected they also set the flag that
    ''' makes Save show the apply prompt instead of saving.
    ''' </summary>
    Protected Overridable Sub OnAppointmentTimeSlotCollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)

        Select Case e.Action
            Case Specialized.NotifyCollectionChangedAction.Add
                PageIsDirty = True
                If IsAnyWeekDaySelected Then  'need to ask if they want their changes to be reflected
                    m_DaySpecificTimeSlotPropertyChanged = True
                End If
            Case Specialized.NotifyCollectionChangedAction.Remove
                PageIsDirty = True
                If IsAnyWeekDaySelected Then  'need to ask if they want their changes to be reflected
                    m_DaySpecificTimeSlotPropertyChanged = True
                End If

                ' Only a removal rechecks the required-slot rule right away, because a removal is
                ' what can empty the list.
                ClearValidationErrors("AppointmentDetails")
                If Me.IsDayTemplate Then
                    If (m_AppointmentDetails Is Nothing OrElse m_AppointmentDetails.Count = 0) Then
                        AddValidationError("AppointmentDetails", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.DayTemplateTimeSlotsRequired, MessageType.Erratum)
                        RaisePropertyChanged("AppointmentDetails")
                    End If
                Else
                    If (m_AppointmentSlotTemplate.TimeSlots.Count = 0) Then
                        AddValidationError("AppointmentDetails", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.WeekTemplateTimeSlotsRequired, MessageType.Erratum)
                        RaisePropertyChanged("AppointmentDetails")
                    End If
                End If

                Me.IsValidationErrorSummaryVisible = Not Me.IsValid

            Case Specialized.NotifyCollectionChangedAction.Reset
                'Raised when collection is cleared (probably not necessary to handle this)
        End Select

    End Sub

    ''' <summary>
    ''' Overbooking changes set the same weekday flag as regular ones. No slot-count check runs here
    ''' because the required-slot rule counts only regular rows.
    ''' </summary>
    Protected Overridable Sub OnOverbookingAppointmentTimeSlotCollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)

        Select Case e.Action
            Case Specialized.NotifyCollectionChangedAction.Add
                PageIsDirty = True
                If IsAnyWeekDaySelected Then  'need to ask if they want their changes to be reflected
                    m_DaySpecificTimeSlotPropertyChanged = True
                End If
            Case Specialized.NotifyCollectionChangedAction.Remove
                PageIsDirty = True
                If IsAnyWeekDaySelected Then  'need to ask if they want their changes to be reflected
                    m_DaySpecificTimeSlotPropertyChanged = True
                End If

            Case Specialized.NotifyCollectionChangedAction.Reset
                'Raised when collection is cleared (probably not necessary to handle this)
        End Select

    End Sub

    Private Function ContinueSave() As Boolean

        'Save Comment
        If ThreadedCommentsVM.PageIsDirty Then
            ' The comment thread is saved first so its ID is on the template before the template
            ' is written. If that save returns False, the old thread ID stays and the template
            ' save still goes ahead.
            If ThreadedCommentsVM.SaveCommentThread(False) Then
                m_AppointmentSlotTemplate.CommentThreadID = ThreadedCommentsVM.CommentThreadID
            End If
        End If

        'save timeslot information
        If Me.IsDayTemplate Then

            Dim newTimeslots = New List(Of Tormevo.Model.AppointmentSlotTemplateTimeSlot)

            For Each aRow In Me.AppointmentDetails
                Dim apptTimeSlot As New Tormevo.Model.AppointmentSlotTemplateTimeSlot
                ' Values are copied into a fresh entity rather than sending the row's own model,
                ' so the grid rows stay separate from what is saved.
                aRow.AppointmentSlotTemplateTimeSlotModel.CopyValuesTo(apptTimeSlot)
                'Walk through the Appointment Types and Language and create an list of AppointmentSlotTemplateTimeSlotAppointmentTypes & AppointmentSlotTemplateTimeSlotLanguages

                'Use to hold update information
                Dim newTimeSlotApptTypes As New System.Collections.Generic.List(Of Tormevo.Model.AppointmentSlotTemplateTimeSlotAppointmentType)
                Dim newTimeSlotLanguages As New System.Collections.Generic.List(Of Tormevo.Model.AppointmentSlotTemplateTimeSlotLanguage)

                ' ID 0 marks a slot that was never stored, so every selected type and language
                ' gets a new link row.
                If apptTimeSlot.ID = 0 Then 'new timeslot, add all and newly selected appointment types languages
                    For Each apt In aRow.AppointmentTypes
                        Dim newApt As New Tormevo.Model.AppointmentSlotTemplateTimeSlotAppointmentType With {.TimeSlot = apptTimeSlot, .AppointmentType = apt.AppointmentType}
                        newTimeSlotApptTypes.Add(newApt)
                    Next
                    For Each lang In aRow.Languages
                        Dim newlkTimeSlotLang As New Tormevo.Model.AppointmentSlotTemplateTimeSlotLanguage With {.lkLanguageSpokenID = lang.lkLanguageSpokenID, .LanguageSpoken = lang.LanguageSpoken, .TimeSlot = apptTimeSlot}
                        newTimeSlotLanguages.Add(newlkTimeSlotLang)
                    Next
                Else 'existing timeslot, 
                    ' Single throws unless exactly one slot in m_OriginalAppointmentSlotTemplate
                    ' has this ID, so every saved row must come from the template as it was
                    ' loaded.
                    Dim aSlot = m_OriginalAppointmentSlotTemplate.TimeSlots.Where(Function(_Slot) _Slot.ID = apptTimeSlot.ID).Single
                    'Get the appt types and languages selected on the UI
                    'First compare what lks currently exist for the selected slot
                    'check for existing appointment types and update accordingly
                    For Each apt In aRow.AppointmentTypes
                        Dim ApptTypeID = apt.AppointmentType.ID
                        ' Reuses the stored link row for this appointment type so its identity is
                        ' kept, and re-points it to the new slot object. Types no longer selected
                        ' in the UI are left out of the new list. SingleOrDefault throws if the
                        ' stored slot links the same type twice.
                        Dim existingAptypes = aSlot.AppointmentTypes.Where(Function(ap) ap.AppointmentType.ID = ApptTypeID).SingleOrDefault
                        If Not existingAptypes Is Nothing Then
                            existingAptypes.TimeSlot = apptTimeSlot
                            newTimeSlotApptTypes.Add(existingAptypes)
                        Else
                            Dim newApt As New Tormevo.Model.AppointmentSlotTemplateTimeSlotAppointmentType With {.TimeSlot = apptTimeSlot, .AppointmentType = apt.AppointmentType}
                            newTimeSlotApptTypes.Add(newApt)
                        End If
                    Next
                    'check for existing languages and update accordingly
                    For Each lang In aRow.Languages
                        Dim LangID = lang.lkLanguageSpokenID
                        ' Same reuse rule for languages, matched on lkLanguageSpokenID; a
                        ' duplicate language link on the stored slot makes SingleOrDefault throw.
                        Dim existingLang = aSlot.Languages.Where(Function(_Lang) _Lang.lkLanguageSpokenID = LangID).Select(Function(_LS) _LS).SingleOrDefault
                        If Not existingLang Is Nothing Then
                            existingLang.TimeSlot = apptTimeSlot
                            newTimeSlotLanguages.Add(existingLang)
                        Else
                            Dim newlkTimeSlotLang As New Tormevo.Model.AppointmentSlotTemplateTimeSlotLanguage With {.lkLanguageSpokenID = lang.lkLanguageSpokenID, .LanguageSpoken = lang.LanguageSpoken, .TimeSlot = apptTimeSlot}
                            newTimeSlotLanguages.Add(newlkTimeSlotLang)
                        End If
                    Next
                End If
                'Update template time slot vm models with appt type and lang list.
                apptTimeSlot.AppointmentTypes = newTimeSlotApptTypes
                apptTimeSlot.Languages = newTimeSlotLanguages

                'Add the time slot the new timeslot list
                newTimeslots.Add(apptTimeSlot)
            Next

            'Overbooking time slots have a flag so the same code can be used, too.
            For Each aRow In Me.OverbookingAppointmentDetails
                Dim apptTimeSlot As New Tormevo.Model.AppointmentSlotTemplateTimeSlot
                aRow.AppointmentSlotTemplateTimeSlotModel.CopyValuesTo(apptTimeSlot)
                'Walk through the Appointment Types and Language and create an list of AppointmentSlotTemplateTimeSlotAppointmentTypes & AppointmentSlotTemplateTimeSlotLanguages

                'Use to hold update information
                Dim newTimeSlotApptTypes As New List(Of Tormevo.Model.AppointmentSlotTemplateTimeSlotAppointmentType)
                Dim newTimeSlotLanguages As New List(Of Tormevo.Model.AppointmentSlotTemplateTimeSlotLanguage)

                If apptTimeSlot.ID = 0 Then 'new timeslot, add all and newly selected appointment types languages
                    For Each apt In aRow.AppointmentTypes
                        Dim newApt As New Tormevo.Model.AppointmentSlotTemplateTimeSlotAppointmentType With {.TimeSlot = apptTimeSlot, .AppointmentType = apt.AppointmentType}
                        newTimeSlotApptTypes.Add(newApt)
                    Next
                    For Each lang In aRow.Languages
                        Dim newlkTimeSlotLang As New Tormevo.Model.AppointmentSlotTemplateTimeSlotLanguage With {.lkLanguageSpokenID = lang.lkLanguageSpokenID, .LanguageSpoken = lang.LanguageSpoken, .TimeSlot = apptTimeSlot}
                        newTimeSlotLanguages.Add(newlkTimeSlotLang)
                    Next
                Else 'existing timeslot, 
                    Dim aSlot = m_OriginalAppointmentSlotTemplate.TimeSlots.Where(Function(_Slot) _Slot.ID = apptTimeSlot.ID).Single
                    'Get the appt types and languages selected on the UI
                    'First compare what lks currently exist for the selected slot
                    'check for existing appointment types and update accordingly
                    For Each apt In aRow.AppointmentTypes
                        Dim ApptTypeID = apt.AppointmentType.ID
                        Dim existingAptypes = aSlot.AppointmentTypes.Where(Function(ap) ap.AppointmentType.ID = ApptTypeID).SingleOrDefault
                        If Not existingAptypes Is Nothing Then
                            existingAptypes.TimeSlot = apptTimeSlot
                            newTimeSlotApptTypes.Add(existingAptypes)
                        Else
                            Dim newApt As New Tormevo.Model.AppointmentSlotTemplateTimeSlotAppointmentType With {.TimeSlot = apptTimeSlot, .AppointmentType = apt.AppointmentType}
                            newTimeSlotApptTypes.Add(newApt)
                        End If
                    Next
                    'check for existing languages and update accordingly
                    For Each lang In aRow.Languages
                        Dim LangID = lang.lkLanguageSpokenID
                        Dim existingLang = aSlot.Languages.Where(Function(_Lang) _Lang.lkLanguageSpokenID = LangID).Select(Function(_LS) _LS).SingleOrDefault
                        If Not existingLang Is Nothing Then
                            existingLang.TimeSlot = apptTimeSlot
                            newTimeSlotLanguages.Add(existingLang)
                        Else
                            Dim newlkTimeSlotLang As New Tormevo.Model.AppointmentSlotTemplateTimeSlotLanguage With {.lkLanguageSpokenID = lang.lkLanguageSpokenID, .LanguageSpoken = lang.LanguageSpoken, .TimeSlot = apptTimeSlot}
                            newTimeSlotLanguages.Add(newlkTimeSlotLang)
                        End If
                    Next
                End If
                'Update template time slot vm models with appt type and lang list.
                apptTimeSlot.AppointmentTypes = newTimeSlotApptTypes
                apptTimeSlot.Languages = newTimeSlotLanguages

                'Add the time slot the new timeslot list
                newTimeslots.Add(apptTimeSlot)

            Next

            ' Replaces the day template's slot list wholesale with the rebuilt rows. Week
            ' templates skip this block and keep their TimeSlots as they are.
            m_AppointmentSlotTemplate.TimeSlots = newTimeslots

        End If


        'Selection Staff or Staff Role
        If SelectedWICStaff IsNot Nothing Then
            ' A template points at either a staff member or a staff role, never both, so the other
            ' reference is cleared. The new one is only assigned when the ID actually differs.
            If m_AppointmentSlotTemplate.GenericStaffRoleID.HasValue Then
                m_AppointmentSlotTemplate.GenericStaffRole = Nothing
            End If
            If Not m_AppointmentSlotTemplate.WICStaffID.HasValue OrElse Not (m_AppointmentSlotTemplate.WICStaffID.Value = SelectedWICStaff.WICStaffModel.ID) Then
                m_AppointmentSlotTemplate.WICStaff = SelectedWICStaff.WICStaffModel
            End If
        ElseIf SelectedGenericStaffRole IsNot Nothing Then
            If m_AppointmentSlotTemplate.WICStaffID.HasValue Then
                m_AppointmentSlotTemplate.WICStaff = Nothing
            End If
            If Not m_AppointmentSlotTemplate.GenericStaffRoleID.HasValue OrElse Not (m_AppointmentSlotTemplate.GenericStaffRoleID.Value = SelectedGenericStaffRole.GenericStaffRoleModel.ID) Then
                m_AppointmentSlotTemplate.GenericStaffRole = SelectedGenericStaffRole.GenericStaffRoleModel
            End If
        End If
        Dim success As Boolean

        If Me.IsNewTemplate Then
            success = m_AppointmentSlotTemplate.AddOrUpdateAppointmentSlotTemplate()
            ' A new template also needs a store-assigned ID above zero to count as saved; an
            ' update relies on the returned flag alone.
            success = success AndAlso m_AppointmentSlotTemplate.ID > 0
        Else
            success = m_AppointmentSlotTemplate.AddOrUpdateAppointmentSlotTemplate()
        End If

        Return success

    End Function

    Private Sub Initialize()

        ' Starts as a new template; a constructor that loads an existing one has to change this
        ' after Initialize.
        Me.m_IsNewTemplate = True 'assume new template unless flag is set in overridden constructor


        If m_AppointmentTemplateType = Model.AppointmentModule.TemplateType.NumberBased Then
            ' Only number-based templates change the page ID; other types keep whatever value was
            ' already set.
            Me.m_PageID = 30006
        End If

        'retrieve the Template Duration Type based on the IsDayTemplate Flag
        Dim _appointmentTemplateDurationType As Integer
        ' The duration type follows the managing screen's IsDayTemplate flag. Each new template
        ' starts enabled, tied to the current clinic and able to handle high risk.
        If m_ManageAppointmentSlotTemplates.IsDayTemplate Then
            _appointmentTemplateDurationType = Model.AppointmentModule.AppointmentTemplateDurationType.Day
        Else
            _appointmentTemplateDurationType = Model.AppointmentModule.AppointmentTemplateDurationType.Week
        End If
        'create new template and set the IsEnabled flag to true
        m_AppointmentSlotTemplate = New Tormevo.Model.AppointmentSlotTemplate With {.IsNumberTemplate = If(m_AppointmentTemplateType = Model.AppointmentModule.TemplateType.NumberBased, True, False), .IsEnabled = True, .AppointmentTemplateDurationTypeID = _appointmentTemplateDurationType, .Clinic = Tormevo.Model.Clinic.Current, .CanHandleHighRisk = True}

        'Required for creating new appointment slots within the view
        InitializeAppointmentLanguages()
        ' Both language lists must exist before the view creates any slot rows.
        InitializeOverbookingAppointmentLanguages()

        'Get a default copy of the WICStaff for displaying on the UI
        If Not Me.IsNumberTemplate AndAlso (m_WICStaffs Is Nothing OrElse m_WICStaffs.Count = 0) Then
            ' Staff and roles are filled only for templates that are not number based, and only
            ' when empty, so a list that is already loaded is kept.
            m_WICStaffs = New ObservableCollection(Of AppointmentModule.WICStaff)(Tormevo.Model.Clinic.Current.FTEAssingedWICStaff.Select(Function(_WS) New AppointmentModule.WICStaff(_WS)).ToList)
        End If

        ' The selection is reset even when the staff list was kept.
        m_SelectedWICStaff = Nothing  'start with null selection

        'Load  GenericStaffRoles
        If Not Me.IsNumberTemplate AndAlso (m_GenericStaffRoles Is Nothing OrElse m_GenericStaffRoles.Count = 0) Then
            LoadGenericStaffRoles()
        End If
        m_SelectedGenericStaffRole = Nothing 'start with null selection

        ' Only day templates get observable slot collections with change handlers. Week slot
        ' changes never pass through these handlers.
        If m_ManageAppointmentSlotTemplates.IsDayTemplate Then
            m_AppointmentDetails = New ObservableCollection(Of AppointmentSlotTemplateTimeSlot)
            'Overbooking
            m_OverbookingAppointmentDetails = New ObservableCollection(Of AppointmentSlotTemplateTimeSlot)

            'Watch for adding or deleting of timeslot
            Dim changeNotifier = TryCast(m_AppointmentDetails, Specialized.INotifyCollectionChanged) 'ObservableCollection is an INotifyCollectionChanged
            AddHandler changeNotifier.CollectionChanged, AddressOf OnAppointmentTimeSlotCollectionChanged
            'Overbooking 
            Dim changeNotifier2 = TryCast(m_OverbookingAppointmentDetails, Specialized.INotifyCollectionChanged) 'ObservableCollection is an INotifyCollectionChanged
            AddHandler changeNotifier2.CollectionChanged, AddressOf OnOverbookingAppointmentTimeSlotCollectionChanged
        Else  'setup week slots TemplateDayInfo List IsSelected set to flase by default
            GetWeekTimeSlots()
        End If
    End Sub

    ''' <summary>
    ''' Any type other than ResourceBased is titled as number based, e.g. a resource-based day
    ''' template becomes "Resource Based - Day Template".
    ''' </summary>
    Private Sub GetTemplateTitle()

        Dim _durationTypeString As String = String.Empty
        If m_ManageAppointmentSlotTemplates.IsDayTemplate Then
            _durationTypeString = Model.AppointmentModule.AppointmentTemplateDurationType.Day.ToString
        Else
            _durationTypeString = Model.AppointmentModule.AppointmentTemplateDurationType.Week.ToString
        End If

        If m_AppointmentTemplateType = Model.AppointmentModule.TemplateType.ResourceBased Then
            m_SelectedTemplateTitle = "Resource Based - " + _durationTypeString + " Template"
        Else
            m_SelectedTemplateTitle = "Number Based - " + _durationTypeString + " Template"
        End If

    End Sub

#End Region

End Class
