' Edits clinic hours templates of two kinds: single-day templates, which hold one list of time
' slots, and week templates, which hold one list per weekday. Selection and expansion events from
' ManageTemplateList either load a template or start a new one, and a Yes/No/Cancel prompt guards
' against losing unsaved edits. The SelectedTemplate setter calls RefreshTimeSlots, which wraps
' the model's slots in day or week detail objects, and OnCurrentDayChanged copies one day's slots
' into the editable ClinicHoursTemplateTimeSlots grid. For week templates, Apply writes the grid
' back into a weekday. Save copies the slots into the model, persists the template and writes the
' returned IDs back, and it relies on Validate having run first.
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Events
Imports System.Collections.ObjectModel

''' <summary>
''' OnSave and the Yes branch of the save prompt both call Validate before Save, and Save itself
''' does no name or slot checks, so any new caller of Save should keep that order.
''' </summary>
Public Class MaintainClinicHoursTemplates
    Inherits ViewModelBase
    Implements ISavable

#Region "Private Members"

    ''' <summary>
    ''' Only UpdateHeaderInfo changes this in this class, and it only ever sets it to True, once a
    ''' day or week type is known.
    ''' </summary>
    Private m_IsButtonPanelEnabled As Boolean
    ''' <summary>
    ''' Backing field of IsAddButtonVisible. It is True only while the selected template has a
    ''' non-zero ID or the last Save succeeded.
    ''' </summary>
    Private m_IsAddButtonEnabled As Boolean
    ''' <summary>
    ''' Set when a slot is removed from the grid collection. While True it forces PageIsDirty to
    ''' report True. Apply and PageIsDirty = False clear it.
    ''' </summary>
    Private m_AreTimeSlotsModified As Boolean = False
    ''' <summary>
    ''' For week templates this is the only per-slot dirty source that the PageIsDirty getter reads.
    ''' Apply and clearing a weekday set it.
    ''' </summary>
    Private m_AreWeekTimeSlotsDirty As Boolean = False
    ''' <summary>
    ''' Set when a slot is deleted from a single-day template. The PageIsDirty getter does not read
    ''' it, because day templates ask each grid slot instead.
    ''' </summary>
    Private m_AreDayTimeSlotsDirty As Boolean = False
    ''' <summary>
    ''' True while a weekday's settings panel is open. OnCurrentDayChanged sets it, and Apply or
    ''' declining the apply prompt clears it.
    ''' </summary>
    Private m_IsAnyWeekDaySelected As Boolean = False
    ''' <summary>
    ''' Guard flag, raised around list selection changes this class makes itself, so
    ''' OnSelectedTemplateItemChanged does not prompt again for them.
    ''' </summary>
    Private m_InternalSelectedTemplateChanged As Boolean = False
    ''' <summary>
    ''' Guard flag, raised around expansion changes this class makes itself, so
    ''' OnTemplateExpansionChanged does not prompt again for them.
    ''' </summary>
    Private m_InternalTemplateExpansionChanged As Boolean = False
    Private m_Clinic As ClinicVM
    Private m_ManageTemplateList As ManageTemplateList
    ''' <summary>
    ''' The list item last loaded through a selection change. The prompt handlers restore the list's
    ''' selection to this item when the user cancels or validation fails.
    ''' </summary>
    Private m_SelectedTemplateListItem As AppointmentModule.AppointmentTemplateListItem
    Private m_SelectedTemplate As ClinicHoursTemplate
    Private m_ClinicHoursTemplateTimeSlots As ObservableCollection(Of ClinicHoursTemplateTimeSlotVM)
    Private m_CurrentTemplateType As Model.AppointmentModule.AppointmentTemplateDurationType
    Private m_DayTemplateDetails As DayTemplateDetails
    ''' <summary>
    ''' Backing field of WeekTemplateDetails. RefreshTimeSlots replaces it whenever a week template
    ''' is loaded.
    ''' </summary>
    Private m_WeekTempplateDetails As WeekTemplateDetails
    Private m_DifHeaderName As String
    Private m_WeekDayHeader As String
    Private m_IsApplyToAll As Boolean
    Private m_IsApplyToWorkingDays As Boolean
    ''' <summary>
    ''' Set by the Name setter only, and read by Validate. A duplicate therefore counts as of the
    ''' last name edit, not as of the moment of saving.
    ''' </summary>
    Private m_IsTemplateNameDuplicate As Boolean = False
    ''' <summary>
    ''' Built once in the constructor from the current clinic's default hours, so later changes to
    ''' those defaults are not seen by this instance.
    ''' </summary>
    Private m_DefaultTimeSlots As List(Of ClinicDefaultHoursOfOperationVM)
    ''' <summary>
    ''' Starts True, and DefaultHoursOfOperationDetails flips it to False the first time it is read
    ''' with no default slots.
    ''' </summary>
    Private m_DefaultHoursOfOperationDetailsVisible As Boolean = True

#End Region

#Region "Properties"

    ''' <summary>
    ''' Heading text for the editor. UpdateHeaderInfo sets it to the day or week header from the
    ''' string table.
    ''' </summary>
    Public Property DifHeaderName As String
        Get
            Return Me.m_DifHeaderName
        End Get
        Private Set(ByVal value As String)
            Me.m_DifHeaderName = value
            MyBase.RaisePropertyChanged("DifHeaderName")
        End Set
    End Property
    
    ''' <summary>
    ''' The setter raises no change notification itself. RefreshTimeSlots raises
    ''' "DayTemplateDetails" after building a new instance.
    ''' </summary>
    Public Property DayTemplateDetails As DayTemplateDetails
        Get
            Return m_DayTemplateDetails
        End Get
        Private Set(ByVal value As DayTemplateDetails)
            m_DayTemplateDetails = value
        End Set
    End Property

    ''' <summary>
    ''' Like DayTemplateDetails, this does not notify on set. RefreshTimeSlots raises
    ''' "WeekTemplateDetails" once all seven days are in place.
    ''' </summary>
    Public Property WeekTemplateDetails As WeekTemplateDetails
        Get
            Return m_WeekTempplateDetails
        End Get
        Set(value As WeekTemplateDetails)
            m_WeekTempplateDetails = value
        End Set
    End Property

    Public ReadOnly Property ManageTemplateList As ManageTemplateList
        Get
            Return Me.m_ManageTemplateList
        End Get
    End Property

    Public Property IsButtonPanelEnabled As Boolean
        Get
            Return Me.m_IsButtonPanelEnabled
        End Get
        Set(ByVal value As Boolean)
            Me.m_IsButtonPanelEnabled = value
            MyBase.RaisePropertyChanged("IsButtonPanelEnabled")
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes m_IsAddButtonEnabled but notifies under the name "IsAddButtonVisible",
    ''' which is the name bindings must use.
    ''' </summary>
    Public Property IsAddButtonVisible As Boolean
        Get
            Return Me.m_IsAddButtonEnabled
        End Get
        Set(ByVal value As Boolean)
            Me.m_IsAddButtonEnabled = value
            MyBase.RaisePropertyChanged("IsAddButtonVisible")
        End Set
    End Property

    Public Overrides Property PageIsDirty As Boolean
        Get
            ' While a navigate back is in progress, after a slot has been removed, or once the
            ' page itself has been marked dirty, the page always reports dirty. Week templates
            ' rely only on the week flag set by Apply; day templates ask each slot in the grid.
            If (IsNavigateBackInProgress OrElse m_AreTimeSlotsModified OrElse MyBase.PageIsDirty) Then
                Return True
            ElseIf (Me.CurrentTemplateType <> Model.AppointmentModule.AppointmentTemplateDurationType.SingleDayTemplates) Then
                Return m_AreWeekTimeSlotsDirty
            Else
                ' An empty grid gives False here, so a day template with no slots reads as dirty
                ' only through the base flag, the removal flag or a pending navigate back.
                Return (Me.ClinicHoursTemplateTimeSlots.Any(Function(TimeSlot) TimeSlot.PageIsDirty))
            End If
        End Get
        Set(ByVal value As Boolean)
            ' Setting False resets every grid slot's own flag and all three local flags. Without
            ' this the getter could keep returning True after a save. Setting True only raises the
            ' base flag, which the getter checks first.
            If (Not value) Then
                For Each Timeslot As ClinicHoursTemplateTimeSlotVM In Me.ClinicHoursTemplateTimeSlots
                    Timeslot.PageIsDirty = value

                Next
                m_AreTimeSlotsModified = value
                m_AreDayTimeSlotsDirty = value
                m_AreWeekTimeSlotsDirty = value
            End If

            ' The base flag is always written, both for True and for False, after the local flags
            ' have been cleared.
            MyBase.PageIsDirty = value
        End Set

    End Property

    Public Property AreWeekTimeSlotsDirty As Boolean
        Get
            Return m_AreWeekTimeSlotsDirty
        End Get
        Private Set(value As Boolean)
            m_AreWeekTimeSlotsDirty = value
        End Set
    End Property

    Public Property AreDayTimeSlotsDirty As Boolean
        Get
            Return m_AreDayTimeSlotsDirty
        End Get
        Private Set(value As Boolean)
            m_AreDayTimeSlotsDirty = value
        End Set
    End Property

    Public Property IsAnyWeekDaySelected As Boolean
        Get
            Return Me.m_IsAnyWeekDaySelected
        End Get
        Private Set(ByVal value As Boolean)
            Me.m_IsAnyWeekDaySelected = value
            MyBase.RaisePropertyChanged("IsAnyWeekDaySelected")
        End Set
    End Property
    Public Property WeekDayHeader As String
        Get
            Return Me.m_WeekDayHeader
        End Get
        Set(ByVal value As String)
            Me.m_WeekDayHeader = value
            MyBase.RaisePropertyChanged("WeekDayHeader")
        End Set
    End Property
    ''' <summary>
    ''' The two apply options exclude each other. Setting one to True sets the other to False, and
    ''' that nested call does not recurse because it passes False.
    ''' </summary>
    Public Property IsApplyToAll As Boolean
        Get
            Return Me.m_IsApplyToAll
        End Get
        Set(ByVal value As Boolean)
            Me.m_IsApplyToAll = value
            If value Then
                Me.IsApplyToWorkingDays = False
            End If
            MyBase.RaisePropertyChanged("IsApplyToAll")
        End Set
    End Property

    ''' <summary>
    ''' Mirror of IsApplyToAll. Setting this to False leaves IsApplyToAll as it is, so both may be
    ''' False (apply to the selected day only).
    ''' </summary>
    Public Property IsApplyToWorkingDays As Boolean
        Get
            Return Me.m_IsApplyToWorkingDays
        End Get
        Set(ByVal value As Boolean)
            Me.m_IsApplyToWorkingDays = value
            If value Then
                Me.IsApplyToAll = False
            End If
            MyBase.RaisePropertyChanged("IsApplyToWorkingDays")
        End Set
    End Property

    Public Property IsInternalSelectedTemplateChanged As Boolean
        Get
            Return Me.m_InternalSelectedTemplateChanged
        End Get
        Private Set(ByVal value As Boolean)
            Me.m_InternalSelectedTemplateChanged = value
        End Set
    End Property
    Public Property IsInternalTemplateExpansionChanged As Boolean
        Get
            Return Me.m_InternalTemplateExpansionChanged
        End Get
        Private Set(ByVal value As Boolean)
            Me.m_InternalTemplateExpansionChanged = value
        End Set
    End Property
    ''' <summary>
    ''' Has a public setter, unlike the other dirty flags. Apply clears it through this property
    ''' once the grid has been written back.
    ''' </summary>
    Public Property AreTimeSlotsModified As Boolean
        Get
            Return Me.m_AreTimeSlotsModified
        End Get
        Set(ByVal value As Boolean)
            Me.m_AreTimeSlotsModified = value
        End Set
    End Property

    ''' <summary>
    ''' Builds one "start - end" string per default slot, so a slot whose StartTimeString is "08:00"
    ''' and EndTimeString is "17:00" gives "08:00 - 17:00". With no defaults it returns an empty
    ''' list and also switches DefaultHoursOfOperationDetailsVisible to False.
    ''' </summary>
    Public ReadOnly Property DefaultHoursOfOperationDetails As List(Of String)
        Get
            Dim hoursOfOperationDetails As List(Of String) = New List(Of String)

            If (Me.m_DefaultTimeSlots.Count > 0) Then
                For Each TimeSlot In Me.m_DefaultTimeSlots
                    hoursOfOperationDetails.Add(TimeSlot.StartTimeString + " - " + TimeSlot.EndTimeString)
                Next

            Else
                Me.m_DefaultHoursOfOperationDetailsVisible = False
                MyBase.RaisePropertyChanged("DefaultHoursOfOperationDetailsVisible")
            End If

            Return hoursOfOperationDetails
        End Get
    End Property

    Public ReadOnly Property DefaultHoursOfOperationDetailsVisible As Boolean
        Get
            Return Me.m_DefaultHoursOfOperationDetailsVisible
        End Get
    End Property

#Region "Passthrough Properties to the Model"

    ''' <summary>
    ''' Reading any passthrough property goes through SelectedTemplate. If no template is held yet,
    ''' that read creates a new single-day template.
    ''' </summary>
    Public ReadOnly Property ID As Integer
        Get
            Return Me.SelectedTemplate.ID
        End Get
    End Property

    ''' <summary>
    ''' The value is stored and the page marked dirty even when it fails validation, so the bad name
    ''' stays visible for editing. The duplicate lookup runs only for a non-empty name that differs
    ''' from the current one, so keeping a template's own name never flags it.
    ''' </summary>
    Public Property Name As String
        Get
            Return Me.SelectedTemplate.Name
        End Get
        Set(ByVal value As String)
            ClearValidationErrors("Name")
            m_IsTemplateNameDuplicate = False
            If String.IsNullOrEmpty(value) Then
                AddValidationError("Name", StringTable.Appointment.Templates.ValidationErrorMessages.NameRequired, MessageType.Erratum)
            ElseIf (Not value.Equals(m_SelectedTemplate.Name)) AndAlso Me.ManageTemplateList.CheckIfTemplateNameIsAlreadyExists(value) Then
                AddValidationError("Name", StringTable.Appointment.Templates.ValidationErrorMessages.DuplicateName, MessageType.Erratum)
                m_IsTemplateNameDuplicate = True
            End If

            Me.SelectedTemplate.Name = value
            Me.PageIsDirty = True
            MyBase.RaisePropertyChanged("Name")
        End Set
    End Property

    ''' <summary>
    ''' Adds no validation of its own. It only clears earlier "Description" errors, and it raises no
    ''' change notification.
    ''' </summary>
    Public Property Description As String
        Get
            Return Me.SelectedTemplate.Description
        End Get
        Set(ByVal value As String)
            Me.SelectedTemplate.Description = value
            Me.PageIsDirty = True
            ClearValidationErrors("Description")

        End Set
    End Property

    Public Property ClinicVM As ClinicVM
        Get
            Return Me.m_Clinic
        End Get
        Set(value As ClinicVM)
            Me.m_Clinic = value
        End Set
    End Property

    ''' <summary>
    ''' The model's own duration type, which can differ from CurrentTemplateType. The prompt
    ''' handlers read this one to decide whether to re-expand the day or the week section of the
    ''' list.
    ''' </summary>
    Public Property AppointmentTemplateDurationType As Model.AppointmentModule.AppointmentTemplateDurationType
        Get
            Return Me.SelectedTemplate.AppointmentTemplateDurationType
        End Get
        Set(ByVal value As Model.AppointmentModule.AppointmentTemplateDurationType)
            Me.SelectedTemplate.AppointmentTemplateDurationType = value
        End Set
    End Property

    ''' <summary>
    ''' Changing the enabled state marks the page dirty. UpdateTemplateList later uses it to decide
    ''' whether the saved template leaves the list selection.
    ''' </summary>
    Public Property IsEnabled As Boolean
        Get
            Return Me.SelectedTemplate.IsEnabled
        End Get
        Set(ByVal value As Boolean)
            Me.SelectedTemplate.IsEnabled = value
            Me.PageIsDirty = True
            MyBase.RaisePropertyChanged("IsEnabled")
        End Set
    End Property

#End Region

    ''' <summary>
    ''' A first read with no template creates a single-day template. InitNewClinicHoursTemplate
    ''' calls UpdateHeaderInfo on that path, so that read also sets CurrentTemplateType and the
    ''' header.
    ''' </summary>
    Public Property SelectedTemplate As ClinicHoursTemplate
        Get
            If (m_SelectedTemplate Is Nothing) Then
                m_SelectedTemplate = Me.InitNewClinicHoursTemplate(Model.AppointmentModule.AppointmentTemplateDurationType.SingleDayTemplates)
            End If

            Return m_SelectedTemplate
        End Get
        Set(ByVal value As ClinicHoursTemplate)
            ' Nothing is ignored, and the current template is kept. Otherwise the setter rebuilds
            ' the slot views from CurrentTemplateType as it stands at that moment, because the
            ' setter itself never changes that type.
            If Not (value Is Nothing) Then
                m_SelectedTemplate = value
                ' Dropping the comments view model makes the next ThreadedCommentsVM read build it
                ' for the new template's CommentThreadID.
                m_ThreadedCommentsVM = Nothing
                ' The clinic is attached before RefreshTimeSlots runs, so the template always
                ' belongs to the current clinic, including templates loaded by ID.
                Me.SelectedTemplate.Clinic = Me.ClinicVM.Clinic
                'Gets all the timeSlot associated with the selected Template and wraps it in ViewModel classes ClinicHoursTemplateTimeSlotVM
                Me.RefreshTimeSlots()

                ' An ID of 0 marks an unsaved template. It gets no audit lookup, and the Add
                ' button stays hidden until it has been saved once.
                If Not (m_SelectedTemplate.ID = 0) Then
                    Me.AuditDetailsVM = New AuditDetails(AppointmentModule.GetTemplateAuditDetails(Me.SelectedTemplate.ID, Model.AppointmentModule.TemplateType.ClinicHoursTemplate))
                    Me.IsAddButtonVisible = True
                Else
                    Me.IsAddButtonVisible = False
                End If


                ' Bindings for these passthrough properties read from the template, so they are
                ' notified only after it has been swapped in.
                MyBase.RaisePropertyChanged("Name", "Description", "IsEnabled", "ThreadedCommentsVM")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The private setter raises "SelectedTemplateType", the integer view of this value, rather
    ''' than its own name.
    ''' </summary>
    Public Property CurrentTemplateType As Model.AppointmentModule.AppointmentTemplateDurationType
        Get
            Return Me.m_CurrentTemplateType
        End Get
        Private Set(ByVal value As Model.AppointmentModule.AppointmentTemplateDurationType)
            Me.m_CurrentTemplateType = value
            MyBase.RaisePropertyChanged("SelectedTemplateType")
        End Set
    End Property

    ''' <summary>
    ''' Integer form of CurrentTemplateType, for bindings that compare against numbers.
    ''' </summary>
    Public ReadOnly Property SelectedTemplateType As Integer
        Get
            Return CInt(Me.CurrentTemplateType)
        End Get
    End Property

    Public Property SelectedTemplateListItem As AppointmentModule.AppointmentTemplateListItem
        Get
            Return Me.m_SelectedTemplateListItem
        End Get
        Private Set(ByVal value As AppointmentModule.AppointmentTemplateListItem)
            Me.m_SelectedTemplateListItem = value
        End Set
    End Property

    ''' <summary>
    ''' Created on first read together with its CollectionChanged handler, which tracks removals.
    ''' The setter assigns a collection without attaching that handler.
    ''' </summary>
    Public Property ClinicHoursTemplateTimeSlots As ObservableCollection(Of ClinicHoursTemplateTimeSlotVM)
        Get
            If (Me.m_ClinicHoursTemplateTimeSlots Is Nothing) Then
                Me.m_ClinicHoursTemplateTimeSlots = New ObservableCollection(Of ClinicHoursTemplateTimeSlotVM)
                AddHandler Me.m_ClinicHoursTemplateTimeSlots.CollectionChanged, AddressOf OnClinicHoursTimeSlotCollectionChanged
            End If
            Return Me.m_ClinicHoursTemplateTimeSlots
        End Get
        Set(value As ObservableCollection(Of ClinicHoursTemplateTimeSlotVM))
            Me.m_ClinicHoursTemplateTimeSlots = value
        End Set
    End Property
    Public Property IsTemplateNameDuplicate As Boolean
        Get
            Return Me.m_IsTemplateNameDuplicate
        End Get
        Private Set(ByVal value As Boolean)
            Me.m_IsTemplateNameDuplicate = value
        End Set
    End Property

    Private m_AuditDetailsVM As AuditDetails
    Public Property AuditDetailsVM As AuditDetails
        Get
            Return m_AuditDetailsVM
        End Get
        Set(value As AuditDetails)
            m_AuditDetailsVM = value
            MyBase.RaisePropertyChanged("AuditDetailsVM")
        End Set
    End Property

    ''' <summary>
    ''' The getter always returns False, and the setter stores False and notifies whatever value it
    ''' is given. The security-based state is read through CustomPageIsReadOnly instead.
    ''' </summary>
    Public Overrides Property PageIsReadOnly As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)
            m_PageIsReadOnly = False
            MyBase.RaisePropertyChanged("PageIsReadOnly")
        End Set
    End Property

    ''' <summary>
    ''' Asks SecurityManager for the read-only state of the hours-of-operation templates item. Each
    ''' read asks again.
    ''' </summary>
    Public ReadOnly Property CustomPageIsReadOnly As Boolean
        Get
            Return SecurityManager.IsReadOnly(SecurityItems.Clinic_HoursOfOperationTemplates, False)
        End Get
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' ClinicVM is set first because the default slots and every new template read ClinicVM.Clinic.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Me.ClinicVM = New ClinicVM(Model.Clinic.Current)
        Me.m_ManageTemplateList = New ManageTemplateList(Model.AppointmentModule.TemplateType.ClinicHoursTemplate)
        Me.m_DefaultTimeSlots = Me.ClinicVM.Clinic.DefaultHoursOfOperation.Select(Function(_TimeSlot) New ClinicDefaultHoursOfOperationVM(_TimeSlot)).ToList

        ' These two handlers are the entry points for all template switching. Everything else in
        ' the class reacts to them or to commands.
        AddHandler m_ManageTemplateList.SelectedTemplateItemChanged, AddressOf OnSelectedTemplateItemChanged
        AddHandler m_ManageTemplateList.TemplateListExpansionChanged, AddressOf OnTemplateExpansionChanged
        Me.ListenforErrorChanges = True
        Me.HelpLink = Help.Hours_of_Operation_Templates

    End Sub

#End Region

#Region "ISavable"

    ''' <summary>
    ''' The comment thread is saved first so its ID can be stored on the template before the
    ''' template itself is persisted. The thread ID is copied only when that comment save returns
    ''' True.
    ''' </summary>
    Public Function Save() As Boolean Implements ISavable.Save
        If Me.ThreadedCommentsVM.PageIsDirty Then
            If Me.ThreadedCommentsVM.SaveCommentThread(False) Then
                Me.SelectedTemplate.CommentThreadID = Me.ThreadedCommentsVM.CommentThreadID
            End If
        End If

        ' Copies the grid or the week details into the model's slot list. Without it, edits made
        ' since loading would not reach AddOrUpdateClinicHoursTemplate.
        Me.UpdateClinicHoursTemplateWithTimeslots()
        Dim isSaved As Boolean = Me.SaveClinicHoursTemplate()
        If isSaved Then
            Me.PageIsDirty = False
        End If
        ' After a failed save the Add button is hidden, even for a template that was saved before.
        Me.IsAddButtonVisible = isSaved
        Return isSaved
    End Function

    ''' <summary>
    ''' All errors are cleared first, so each run reports only the current state. The name is
    ''' checked before the slots, and both checks add errors to the same error list.
    ''' </summary>
    Public Function Validate() As Boolean Implements ISavable.Validate
        Me.ClearAllValidationErrors()

        If String.IsNullOrEmpty(Me.Name) Then
            AddValidationError("Name", StringTable.Appointment.Templates.ValidationErrorMessages.NameRequired, MessageType.Erratum)
        ElseIf Me.IsTemplateNameDuplicate Then
            AddValidationError("Name", StringTable.Appointment.Templates.ValidationErrorMessages.DuplicateName, MessageType.Erratum)
        End If

        ' Raising "Name" makes a bound name field show the error that was just added.
        If Not Me.IsValid Then
            MyBase.RaisePropertyChanged("Name")
        End If

        ' Called with OnApply False, so an empty grid on a week template passes only if some
        ' weekday already holds slots.
        Me.ValidateClinicHoursTemplateTimeslotsOnSaveOrOnApply(False)

        If Me.IsValid Then
            Me.IsValidationErrorSummaryVisible = False
        Else
            Me.IsValidationErrorSummaryVisible = True
        End If

        Return Me.IsValid
    End Function

#End Region

#Region "Methods"

    ''' <summary>
    ''' When nothing is unsaved, the page resets to a new template whose type comes from the list's
    ''' expanded section, through the Undefined path of InitNewClinicHoursTemplate. The grid is
    ''' cleared before the setter runs, so no slot from the old template is left behind.
    ''' </summary>
    Private Sub OnTemplateExpansionChanged()
        If Not PageIsDirty Then
            ClearAllValidationErrors()
            Me.IsValidationErrorSummaryVisible = False
            Me.ClinicHoursTemplateTimeSlots.Clear()
            Me.SelectedTemplate = Me.InitNewClinicHoursTemplate(Model.AppointmentModule.AppointmentTemplateDurationType.Undefined)
            m_ManageTemplateList.SelectedTemplate = Nothing
            Me.IsAnyWeekDaySelected = False
        Else
            ' With unsaved changes the user is asked first. The prompt is skipped while this class
            ' is itself changing the expansion.
            If Not Me.IsInternalTemplateExpansionChanged Then
                MyBase.ShowMessageBox(StringTable.Appointment.Templates.PromptMessages.SaveTemplateConfirmation, "Save Template?", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AppointmentModule.SaveTemplatePromptOption.TemplateListExpansion, AddressOf OnSaveTemplatePromptClosed, True, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same clean/dirty split as OnTemplateExpansionChanged. When clean, it loads the selected list
    ''' item's template by ID, or starts a new one when the list has no selection.
    ''' </summary>
    Private Sub OnSelectedTemplateItemChanged()
        If Not PageIsDirty Then
            ClearAllValidationErrors()
            Me.IsValidationErrorSummaryVisible = False
            Me.ClinicHoursTemplateTimeSlots.Clear()

            If m_ManageTemplateList.SelectedTemplate IsNot Nothing Then
                ' The list item is remembered so that a later Cancel or failed validation can put
                ' the list selection back to it.
                Me.SelectedTemplateListItem = Me.m_ManageTemplateList.SelectedTemplate
                Me.SelectedTemplate = AppointmentModule.GetClinicHoursTemplateByID(Me.SelectedTemplateListItem.ID)
            Else
                Me.SelectedTemplate = InitNewClinicHoursTemplate(Model.AppointmentModule.AppointmentTemplateDurationType.Undefined)
            End If
        Else
            If Not Me.IsInternalSelectedTemplateChanged Then
                MyBase.ShowMessageBox(StringTable.Appointment.Templates.PromptMessages.SaveTemplateConfirmation, "Save Template?", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AppointmentModule.SaveTemplatePromptOption.SelectionChange, AddressOf OnSaveTemplatePromptClosed, True, False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' PassedParameter records which event opened the prompt. After a successful Yes or after No,
    ''' the same handler runs again, and because the page is clean by then it goes on to load or
    ''' reset.
    ''' </summary>
    Private Sub OnSaveTemplatePromptClosed(param As MessageBoxButtonPressedEventArgs)
        If CType(param.PassedParameter, AppointmentModule.SaveTemplatePromptOption) = AppointmentModule.SaveTemplatePromptOption.SelectionChange Then
            Select Case param.Result
                Case MessageBoxResult.Yes
                    ' Validate must pass before Save. If Save returns False, the handler does not
                    ' run again, so the current template stays in place.
                    If Me.Validate() Then
                        Me.IsInternalSelectedTemplateChanged = False
                        If Me.Save() Then
                            Me.UpdateTemplateList()
                            Me.OnSelectedTemplateItemChanged()
                        End If


                    Else
                        ' Validation failed, so the list selection and section expansion are put
                        ' back to match the template still being edited. Each guard flag is True
                        ' only around its own change, so the handlers run then skip their prompt.
                        Me.IsInternalSelectedTemplateChanged = True
                        m_ManageTemplateList.SelectedTemplate = Me.SelectedTemplateListItem
                        Me.IsInternalSelectedTemplateChanged = False
                        Me.IsInternalTemplateExpansionChanged = True
                        If Me.AppointmentTemplateDurationType = Model.AppointmentModule.AppointmentTemplateDurationType.SingleDayTemplates Then
                            m_ManageTemplateList.IsDayTemplate = True
                        Else
                            m_ManageTemplateList.IsWeekTemplate = True
                        End If
                        Me.IsInternalTemplateExpansionChanged = False

                    End If
                Case MessageBoxResult.No
                    ' Discarding clears every dirty flag before the handler runs again. Leftover
                    ' validation errors are cleared as well, so the next template starts without
                    ' them.
                    Me.PageIsDirty = False
                    If Not Me.IsValid Then
                        Me.ClearAllValidationErrors()
                        Me.IsValidationErrorSummaryVisible = False
                    End If

                    Me.OnSelectedTemplateItemChanged()
                Case MessageBoxResult.Cancel
                    ' Cancel puts the list back exactly as a failed validation does, keeping the
                    ' edited template on screen.
                    Me.IsInternalSelectedTemplateChanged = True
                    m_ManageTemplateList.SelectedTemplate = Me.SelectedTemplateListItem
                    Me.IsInternalSelectedTemplateChanged = False
                    Me.IsInternalTemplateExpansionChanged = True
                    If Me.AppointmentTemplateDurationType = Model.AppointmentModule.AppointmentTemplateDurationType.SingleDayTemplates Then
                        m_ManageTemplateList.IsDayTemplate = True
                    Else
                        m_ManageTemplateList.IsWeekTemplate = True
                    End If
                    Me.IsInternalTemplateExpansionChanged = False


            End Select
        ElseIf CType(param.PassedParameter, AppointmentModule.SaveTemplatePromptOption) = AppointmentModule.SaveTemplatePromptOption.TemplateListExpansion Then
            Select Case param.Result
                Case MessageBoxResult.Yes
                    If Me.Validate() Then
                        Me.IsInternalTemplateExpansionChanged = False
                        If Me.Save() Then
                            Me.UpdateTemplateList()
                            Me.OnTemplateExpansionChanged()
                        End If


                    Else
                        Me.IsInternalSelectedTemplateChanged = True
                        m_ManageTemplateList.SelectedTemplate = Me.SelectedTemplateListItem
                        Me.IsInternalSelectedTemplateChanged = False
                        Me.IsInternalTemplateExpansionChanged = True
                        If Me.AppointmentTemplateDurationType = Model.AppointmentModule.AppointmentTemplateDurationType.SingleDayTemplates Then
                            m_ManageTemplateList.IsDayTemplate = True
                        Else
                            m_ManageTemplateList.IsWeekTemplate = True
                        End If
                        Me.IsInternalTemplateExpansionChanged = False

                    End If
                Case MessageBoxResult.No
                    Me.PageIsDirty = False
                    If Not Me.IsValid Then
                        Me.ClearAllValidationErrors()
                        Me.IsValidationErrorSummaryVisible = False

                    End If
                    Me.OnTemplateExpansionChanged()
                Case MessageBoxResult.Cancel
                    Me.IsInternalSelectedTemplateChanged = True
                    m_ManageTemplateList.SelectedTemplate = Me.SelectedTemplateListItem
                    Me.IsInternalSelectedTemplateChanged = False
                    Me.IsInternalTemplateExpansionChanged = True
                    If Me.AppointmentTemplateDurationType = Model.AppointmentModule.AppointmentTemplateDurationType.SingleDayTemplates Then
                        m_ManageTemplateList.IsDayTemplate = True
                    Else
                        m_ManageTemplateList.IsWeekTemplate = True
                    End If
                    Me.IsInternalTemplateExpansionChanged = False
            End Select
        End If


    End Sub

    ''' <summary>
    ''' Only removals count as changes. Add needs nothing here, and Clear raises a Reset action
    ''' rather than Remove, so OnCurrentDayChanged can refill the grid without marking the page
    ''' modified.
    ''' </summary>
    Private Sub OnClinicHoursTimeSlotCollectionChanged(ByVal e As Object, ByVal eventArgs As Specialized.NotifyCollectionChangedEventArgs)
        Select Case eventArgs.Action
            Case Specialized.NotifyCollectionChangedAction.Add
            Case Specialized.NotifyCollectionChangedAction.Remove
                Me.AreTimeSlotsModified = True
        End Select

    End Sub

    ''' <summary>
    ''' The model's slot list is rebuilt from scratch on each call. With an Undefined type, neither
    ''' branch runs and the model keeps its slots.
    ''' </summary>
    Private Sub UpdateClinicHoursTemplateWithTimeslots()

        Select Case Me.CurrentTemplateType
            Case Model.AppointmentModule.AppointmentTemplateDurationType.SingleDayTemplates
                Me.SelectedTemplate.ClinicHoursTemplateTimeSlots.Clear()

                If (Me.ClinicHoursTemplateTimeSlots.Count > 0) Then
                    ' The model receives the grid's own slot models, not copies, so later grid
                    ' edits also change the model.
                    Me.SelectedTemplate.AddClinicHoursTemplateTimeSlots(Me.ClinicHoursTemplateTimeSlots.Select(Function(timeslotVM) timeslotVM.ClinicHoursTemplateTimeSlotModel).ToList())
                End If

                ' DayTemplateDetails is built here if none exists, otherwise its slot list is
                ' replaced with the grid contents, so the day view matches what gets saved.
                If Me.DayTemplateDetails Is Nothing Then

                    Me.DayTemplateDetails = New DayTemplateDetails(New DayTimeSlotDetial(Me.ClinicHoursTemplateTimeSlots.ToList()))
                Else
                    Me.DayTemplateDetails.DayTimeSlotDetail.TimeSlots.Clear()
                    Me.DayTemplateDetails.DayTimeSlotDetail.TimeSlots.AddRange(Me.ClinicHoursTemplateTimeSlots.ToList())
                End If
            ' Week templates save from the weekday details, not from the grid. Edits in an open
            ' weekday panel that were never applied are not saved.
            Case Model.AppointmentModule.AppointmentTemplateDurationType.WeekTemplates

                Me.SelectedTemplate.ClinicHoursTemplateTimeSlots.Clear()
                For Each timeslotDay As DayTimeSlotDetial In Me.WeekTemplateDetails.DayTimeSlotDetails()
                    For Each timeSlot In timeslotDay.TimeSlots
                        ' Each slot takes its weekday from the day detail that holds it. For
                        ' example, two Monday slots and one Friday slot become three model slots
                        ' in the detail order, Monday's two first.
                        timeSlot.DayOfWeek = timeslotDay.DayOfWeek
                        Me.SelectedTemplate.ClinicHoursTemplateTimeSlots.Add(timeSlot.ClinicHoursTemplateTimeSlotModel)
                    Next
                Next
        End Select

    End Sub

    ''' <summary>
    ''' The model call fills timeSlotIDs and returns the template ID. A returned 0 is treated as a
    ''' failed save.
    ''' </summary>
    Private Function SaveClinicHoursTemplate() As Boolean

        Dim timeSlotIDs As New List(Of Int32)
        Dim savedID As Integer = SelectedTemplate.AddOrUpdateClinicHoursTemplate(timeSlotIDs)

        ' An ID of 0 from AddOrUpdateClinicHoursTemplate is treated as a failed save, and the
        ' template and slot IDs are left as they were.
        If savedID = 0 Then
            Return False
        Else
            Me.SelectedTemplate.ID = savedID
            'If  timeSlotIDs.Count >0 then we would want to sync the timeslot IDs we get back from Database to the Timeslts in the selected templates

            If timeSlotIDs.Count > 0 Then

                ' IDs are paired with slots by position, so the first returned ID goes to the
                ' first model slot, the second to the second, and so on. Each slot also gets the
                ' saved template's ID.
                For i As Int32 = 0 To timeSlotIDs.Count - 1
                    Me.SelectedTemplate.ClinicHoursTemplateTimeSlots.Item(i).ID = timeSlotIDs(i)
                    Me.SelectedTemplate.ClinicHoursTemplateTimeSlots.Item(i).ClinicHoursTemplateID = Me.SelectedTemplate.ID
                Next
            End If
            Return True
        End If


    End Function

    ''' <summary>
    ''' Builds a fresh list item from the saved values and passes it to ManageTemplateList, which
    ''' receives it as its update.
    ''' </summary>
    Private Sub UpdateTemplateList()
        Dim templateListItemModel As New Model.AppointmentTemplateListItem

        templateListItemModel.ID = Me.ID
        templateListItemModel.Name = Me.Name
        templateListItemModel.IsEnabled = Me.IsEnabled
        templateListItemModel.AppointmentTemplateDurationTypeID = CType(Me.CurrentTemplateType, Integer)

        Dim templateListItemVM As New AppointmentModule.AppointmentTemplateListItem(templateListItemModel)
        m_ManageTemplateList.UpdateTemplateList(templateListItemVM)

        ' A disabled template whose section is not set to show all templates leads to OnAdd, which
        ' clears the list selection.
        If Not Me.IsEnabled AndAlso ((Me.CurrentTemplateType = Model.AppointmentModule.AppointmentTemplateDurationType.SingleDayTemplates AndAlso Not Me.m_ManageTemplateList.ShowAllDayTemplates) _
         OrElse (Me.CurrentTemplateType = Model.AppointmentModule.AppointmentTemplateDurationType.WeekTemplates AndAlso Not Me.m_ManageTemplateList.ShowAllWeekTemplates)) Then
            Me.OnAdd(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Saved templates load their slots from the model. A new template (ID 0) starts with an empty
    ''' list, which still produces empty day or week details.
    ''' </summary>
    Private Sub RefreshTimeSlots()
        'Gets all the timeSlot associated with the selected Template and wraps it in ViewModel classes ClinicHoursTemplateTimeSlotVM
        Dim timeSlots As New List(Of ClinicHoursTemplateTimeSlotVM)

        If Me.SelectedTemplate.ID <> 0 Then
            Me.SelectedTemplate.AddClinicHoursTemplateTimeSlots(Me.SelectedTemplate.LoadCurrentClinicHoursTemplateTimeSlots)
            timeSlots = Me.SelectedTemplate.ClinicHoursTemplateTimeSlots.Select(Function(timeslot) New ClinicHoursTemplateTimeSlotVM(timeslot)).ToList
        End If

        ' The structure follows CurrentTemplateType, not the template's own duration type. An
        ' Undefined type builds nothing and leaves the previous details in place.
        Select Case Me.CurrentTemplateType
            Case Model.AppointmentModule.AppointmentTemplateDurationType.SingleDayTemplates
                ' A single-day template has one detail holding every slot. It is marked selected
                ' right after its handler is attached.
                Dim daytimeSlotDetails As New DayTimeSlotDetial(timeSlots)
                AddHandler daytimeSlotDetails.OnSelectedDayChanged, AddressOf OnCurrentDayChanged
                Me.DayTemplateDetails = New DayTemplateDetails(daytimeSlotDetails)
                daytimeSlotDetails.IsSelected = True
                MyBase.RaisePropertyChanged("DayTemplateDetails")
            Case Model.AppointmentModule.AppointmentTemplateDurationType.WeekTemplates

                ' Slots are split by their DayOfWeek value. A slot whose DayOfWeek matches none of
                ' the seven days ends up in no list and does not appear in the week view.
                Dim mondaySlots As List(Of ClinicHoursTemplateTimeSlotVM) = (From _TS As ClinicHoursTemplateTimeSlotVM In timeSlots Where _TS.DayOfWeek = DayOfWeek.Monday Select _TS).ToList()
                Dim tuesdaySlots As List(Of ClinicHoursTemplateTimeSlotVM) = (From _TS As ClinicHoursTemplateTimeSlotVM In timeSlots Where _TS.DayOfWeek = DayOfWeek.Tuesday Select _TS).ToList()
                Dim wednesdaySlots As List(Of ClinicHoursTemplateTimeSlotVM) = (From _TS As ClinicHoursTemplateTimeSlotVM In timeSlots Where _TS.DayOfWeek = DayOfWeek.Wednesday Select _TS).ToList()
                Dim thursdaySlots As List(Of ClinicHoursTemplateTimeSlotVM) = (From _TS As ClinicHoursTemplateTimeSlotVM In timeSlots Where _TS.DayOfWeek = DayOfWeek.Thursday Select _TS).ToList()
                Dim fridaySlots As List(Of ClinicHoursTemplateTimeSlotVM) = (From _TS As ClinicHoursTemplateTimeSlotVM In timeSlots Where _TS.DayOfWeek = DayOfWeek.Friday Select _TS).ToList()
                Dim saturdaySlots As List(Of ClinicHoursTemplateTimeSlotVM) = (From _TS As ClinicHoursTemplateTimeSlotVM In timeSlots Where _TS.DayOfWeek = DayOfWeek.Saturday Select _TS).ToList()
                Dim sundaySlots As List(Of ClinicHoursTemplateTimeSlotVM) = (From _TS As ClinicHoursTemplateTimeSlotVM In timeSlots Where _TS.DayOfWeek = DayOfWeek.Sunday Select _TS).ToList()

                Dim CurrentWeekDaySlotDetails As New List(Of DayTimeSlotDetial)

                ' The list passed to WeekTemplateDetails is filled afterwards with the days in
                ' Monday-to-Sunday order, and that order is also the order in which slots are
                ' saved.
                Me.WeekTemplateDetails = New WeekTemplateDetails(CurrentWeekDaySlotDetails)
                With CurrentWeekDaySlotDetails
                    .Add(WireCurrentChangedEventHandler(New DayTimeSlotDetial(mondaySlots) With {.DayOfWeek = System.DayOfWeek.Monday}))
                    .Add(WireCurrentChangedEventHandler(New DayTimeSlotDetial(tuesdaySlots) With {.DayOfWeek = System.DayOfWeek.Tuesday}))
                    .Add(WireCurrentChangedEventHandler(New DayTimeSlotDetial(wednesdaySlots) With {.DayOfWeek = System.DayOfWeek.Wednesday}))
                    .Add(WireCurrentChangedEventHandler(New DayTimeSlotDetial(thursdaySlots) With {.DayOfWeek = System.DayOfWeek.Thursday}))
                    .Add(WireCurrentChangedEventHandler(New DayTimeSlotDetial(fridaySlots) With {.DayOfWeek = System.DayOfWeek.Friday}))
                    .Add(WireCurrentChangedEventHandler(New DayTimeSlotDetial(saturdaySlots) With {.DayOfWeek = System.DayOfWeek.Saturday}))
                    .Add(WireCurrentChangedEventHandler(New DayTimeSlotDetial(sundaySlots) With {.DayOfWeek = System.DayOfWeek.Sunday}))
                End With

                MyBase.RaisePropertyChanged("WeekTemplateDetails")
        End Select
    End Sub
    ''' <summary>
    ''' Returns the same detail it receives, so the handler can be attached inside the list
    ''' initializer.
    ''' </summary>
    Private Function WireCurrentChangedEventHandler(DayTimeslotDetail As DayTimeSlotDetial) As DayTimeSlotDetial
        AddHandler DayTimeslotDetail.OnSelectedDayChanged, AddressOf OnCurrentDayChanged
        Return DayTimeslotDetail
    End Function
    ''' <summary>
    ''' Fills the grid with the selected day's own slot objects, not copies, so editing a row
    ''' changes that day's slot directly. Clear raises Reset, so this does not set
    ''' AreTimeSlotsModified.
    ''' </summary>
    Private Sub OnCurrentDayChanged(DaySlotDetail As DayTimeSlotDetial)
        ClinicHoursTemplateTimeSlots.Clear()
        For Each timeSlot In DaySlotDetail.TimeSlots
            ClinicHoursTemplateTimeSlots.Add(timeSlot)
        Next

        ' Only one weekday stays selected. Apply depends on this, because it picks the selected
        ' day with Single.
        If (CurrentTemplateType = Model.AppointmentModule.AppointmentTemplateDurationType.WeekTemplates) Then
            For Each DayDetail In Me.WeekTemplateDetails.DayTimeSlotDetails.FindAll(Function(slot) slot.DayOfWeek <> DaySlotDetail.DayOfWeek)
                DayDetail.IsSelected = False
            Next

        End If
        ' The fields are written directly, which skips the mutually exclusive setters, and both
        ' names are then notified together.
        m_IsApplyToAll = False
        m_IsApplyToWorkingDays = False
        MyBase.RaisePropertyChanged("IsApplyToAll", "IsApplyToWorkingDays")
        Me.IsAnyWeekDaySelected = True
        ' If DayOfWeekString is "Monday", the header reads "Monday - Specific Settings". The
        ' cancel prompt later takes the text before the first '-' to get the day name back.
        Me.WeekDayHeader = DaySlotDetail.DayOfWeekString + " - Specific Settings"
        MyBase.RaisePropertyChanged("ClinicHoursTemplateTimeSlots")
    End Sub

    ''' <summary>
    ''' Validation runs even on a clean page, so errors still show. The save and the list update
    ''' happen only when something has changed.
    ''' </summary>
    Private Sub OnSave(ByVal Param As Object)
        If Me.Validate Then
            If Me.PageIsDirty Then
                If Me.Save Then
                    Me.PostStatusMessage(String.Format(StringTable.Appointment.Templates.ClinicHoursTemplate.InformationMessages.SaveSuccess, Name), StatusMessageTypeEnum.Informational)
                    Me.UpdateTemplateList()
                End If
            End If
        End If

    End Sub

    Private Sub OnCancel(ByVal Param As Object)
        ' Publishes the navigate-back event with no payload. While the navigation is in progress,
        ' PageIsDirty reports True.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub

    Private Sub OnAdd(ByVal Param As Object)
        ' Clearing the list's selection is how a new template is started.
        ' OnSelectedTemplateItemChanged handles the change that follows.
        m_ManageTemplateList.SelectedTemplate = Nothing
    End Sub

    ''' <summary>
    ''' Param is the text "Apply" or "Cancel", and any other text does nothing. Validation runs with
    ''' OnApply True, so applying an empty grid to a week template is allowed and empties the target
    ''' days.
    ''' </summary>
    Private Sub OnApplyOrApplyAll(ByVal Param As Object)
        ClearValidationErrors("ClinicHoursTemplateTimeSlots")
        Dim OkToApply As Boolean

        If CStr(Param).Equals("Apply") Then
            OkToApply = ValidateClinicHoursTemplateTimeslotsOnSaveOrOnApply(True)
            If (OkToApply) Then
                If (Not Me.IsApplyToAll AndAlso Not Me.IsApplyToWorkingDays) Then
                    ' Single expects exactly one selected weekday. The grid's own objects move
                    ' into it, each stamped with that day.
                    Dim CurrentDayTemplateDetail As DayTimeSlotDetial = Me.WeekTemplateDetails.DayTimeSlotDetails.Single(Function(_DayDetail) _DayDetail.IsSelected)
                    CurrentDayTemplateDetail.TimeSlots.Clear()
                    For Each timeslot As ClinicHoursTemplateTimeSlotVM In Me.ClinicHoursTemplateTimeSlots
                        timeslot.DayOfWeek = CurrentDayTemplateDetail.DayOfWeek
                        CurrentDayTemplateDetail.TimeSlots.Add(timeslot)
                    Next
                    CurrentDayTemplateDetail.UpdateCellInfo()

                ElseIf (Me.IsApplyToAll) Then
                    ' Every weekday is emptied. Days other than the selected one get shallow
                    ' copies with ID 0, so they save as new slots. For example, two grid slots
                    ' applied from Monday leave Monday with the two originals and six other days
                    ' with two copies each, fourteen in all.
                    For Each DayTemplateDetail In Me.WeekTemplateDetails.DayTimeSlotDetails()

                        DayTemplateDetail.TimeSlots.Clear()
                        If Not DayTemplateDetail.IsSelected Then
                            For Each timeslot As ClinicHoursTemplateTimeSlotVM In Me.ClinicHoursTemplateTimeSlots
                                Dim copiedTimeslot As ClinicHoursTemplateTimeSlot = timeslot.ClinicHoursTemplateTimeSlotModel.ShallowCopy
                                copiedTimeslot.ID = 0
                                Dim copiedTimeslotVM As New ClinicHoursTemplateTimeSlotVM(copiedTimeslot)
                                DayTemplateDetail.TimeSlots.Add(copiedTimeslotVM)

                            Next
                        Else
                            DayTemplateDetail.TimeSlots.AddRange(Me.ClinicHoursTemplateTimeSlots.ToList)
                            ' The source day is deselected after it takes the grid's own objects,
                            ' which leaves no weekday selected.
                            DayTemplateDetail.IsSelected = False
                        End If
                        DayTemplateDetail.UpdateCellInfo()
                    Next

                ElseIf (Me.IsApplyToWorkingDays) Then
                    For Each DayTemplateDetail In Me.WeekTemplateDetails.DayTimeSlotDetails()
                        ' Only days listed in the clinic's WorkingDays change. If the open day is
                        ' not a working day, it is neither refilled nor deselected.
                        If (Me.ClinicVM.Clinic.WorkingDays.Contains(DayTemplateDetail.DayOfWeek)) Then
                            DayTemplateDetail.TimeSlots.Clear()
                            If Not DayTemplateDetail.IsSelected Then
                                For Each timeslot As ClinicHoursTemplateTimeSlotVM In Me.ClinicHoursTemplateTimeSlots

                                    Dim copiedTimeslot As ClinicHoursTemplateTimeSlot = timeslot.ClinicHoursTemplateTimeSlotModel.ShallowCopy
                                    copiedTimeslot.ID = 0
                                    Dim copidedTimeslotVM As New ClinicHoursTemplateTimeSlotVM(copiedTimeslot)
                                    DayTemplateDetail.TimeSlots.Add(copidedTimeslotVM)

                                Next
                            Else
                                DayTemplateDetail.TimeSlots.AddRange(Me.ClinicHoursTemplateTimeSlots.ToList)
                                DayTemplateDetail.IsSelected = False
                            End If
                            DayTemplateDetail.UpdateCellInfo()
                        End If

                    Next
                End If

                ' After an apply, the removal flag is cleared and the week flag is set, so the
                ' page stays dirty until it is saved or discarded. The panel closes and both apply
                ' options reset.
                Me.AreTimeSlotsModified = False
                Me.AreWeekTimeSlotsDirty = True
                Me.IsAnyWeekDaySelected = False
                Me.IsApplyToAll = False
                Me.IsApplyToWorkingDays = False
            Else
                ' Nothing has been copied at this point. The errors added by the slot validation
                ' are shown in the summary.
                Me.IsValidationErrorSummaryVisible = True
            End If
        ElseIf CStr(Param).Equals("Cancel") Then
            ' Unapplied changes mean a removed row or any grid slot that reports itself dirty.
            ' Without them, the panel just closes.
            If Me.AreTimeSlotsModified OrElse Me.ClinicHoursTemplateTimeSlots.Any(Function(TimeSlot) TimeSlot.PageIsDirty) Then
                ' Literal "\n" sequences in the prompt text are turned into real line breaks, and
                ' the day name is filled in from WeekDayHeader.
                MyBase.ShowMessageBox(String.Format(StringTable.Appointment.Templates.PromptMessages.ApplyChangesConfirmation.Replace("\n", Environment.NewLine), Me.WeekDayHeader.Split("-"c)(0).TrimEnd()), "Apply Changes?", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AddressOf OnApplyTemplatePromptClosed, True)
            Else
                Me.IsAnyWeekDaySelected = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Yes runs the full apply path, validation included. No closes the panel without copying the
    ''' grid into the day, and Cancel leaves the panel open as it was.
    ''' </summary>
    Private Sub OnApplyTemplatePromptClosed(param As MessageBoxButtonPressedEventArgs)
        Select Case param.Result
            Case MessageBoxResult.Yes
                Me.OnApplyOrApplyAll("Apply")
            Case MessageBoxResult.No
                Me.IsAnyWeekDaySelected = False
        End Select
    End Sub

    ''' <summary>
    ''' The delete prompt is offered only for a grid slot whose AreTimeSlotsValid is True. The slot
    ''' travels to ClickedYesOnDelete as the prompt's parameter.
    ''' </summary>
    Private Sub OnDeleteTimeSlot(ByVal Param As Object)
        If (Param IsNot Nothing AndAlso TypeOf Param Is ClinicHoursTemplateTimeSlotVM) Then
            If CType(Param, ClinicHoursTemplateTimeSlotVM).AreTimeSlotsValid Then
                ShowMessageBox(StringTable.Appointment.Templates.PromptMessages.TimeSlotDeleteConfirmation, "Delete Confirmation", MessageBoxButton.YesNo, MessageBoxImage.Question, Param, AddressOf ClickedYesOnDelete, False, False)
            End If
        End If
    End Sub

    Private Sub OnClearSelectedWeekDayData(ByVal Param As Object)
        'Clear the time slots associated with the selected Week Day from both the list of selected Template TimeSlot(Data Layer collection) 
        'as well as from the Matrix Grid (UI Layer  collection)

        If Not Me.m_SelectedTemplate Is Nothing AndAlso Not Me.m_SelectedTemplate.ClinicHoursTemplateTimeSlots Is Nothing Then
            ' Param must be a MatrixGridColumnHeaderItem whose ColumnHeader is a DayHeader,
            ' because both casts assume it.
            Dim SelectedDayOfWeek As AppointmentModule.DayHeader = CType(CType(Param, MatrixGridColumnHeaderItem).ColumnHeader, AppointmentModule.DayHeader)
            'ClinicHours Time slot is always a Day Based entity

            Me.m_SelectedTemplate.ClinicHoursTemplateTimeSlots.RemoveAll(Function(_TS) (_TS.DayOfWeek IsNot Nothing AndAlso CInt(_TS.DayOfWeek) = CInt(SelectedDayOfWeek.DayOfWeek)))
            ' After the model slots for that weekday are removed, the matching day detail is
            ' emptied and redrawn. The week is marked dirty only when such a detail exists. The
            ' open grid is not touched.
            Dim DaySlotDetail = Me.WeekTemplateDetails.DayTimeSlotDetails.SingleOrDefault(Function(_I) _I.DayOfWeek = SelectedDayOfWeek.DayOfWeek)
            If DaySlotDetail IsNot Nothing Then
                DaySlotDetail.TimeSlots.Clear()
                DaySlotDetail.UpdateCellInfo()
                Me.AreWeekTimeSlotsDirty = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Removing from the grid raises a Remove action, which sets AreTimeSlotsModified through
    ''' OnClinicHoursTimeSlotCollectionChanged.
    ''' </summary>
    Private Sub ClickedYesOnDelete(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes Then
            Dim SelectedTimeSlot As ClinicHoursTemplateTimeSlotVM = CType(e.PassedParameter, ClinicHoursTemplateTimeSlotVM)

            Me.ClinicHoursTemplateTimeSlots.Remove(SelectedTimeSlot)

            If (Me.CurrentTemplateType = Model.AppointmentModule.AppointmentTemplateDurationType.SingleDayTemplates) Then
                ' Day templates also set their own flag. For week templates the removal stays in
                ' the grid until Apply.
                Me.AreDayTimeSlotsDirty = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Undefined takes the type from the list's expanded section. Any other value is used as given.
    ''' Both paths update the header and CurrentTemplateType, and every new template starts enabled
    ''' and tied to the current clinic.
    ''' </summary>
    Private Function InitNewClinicHoursTemplate(ByVal _TemplateType As Integer) As ClinicHoursTemplate

        If _TemplateType = Model.AppointmentModule.AppointmentTemplateDurationType.Undefined Then
            Dim clinicHrTemplate As New ClinicHoursTemplate()
            clinicHrTemplate.AppointmentTemplateDurationTypeID = Me.GetCurrentTemplateType
            clinicHrTemplate.IsEnabled = True
            clinicHrTemplate.Clinic = Me.ClinicVM.Clinic
            Return clinicHrTemplate
        Else
            Me.UpdateHeaderInfo(_TemplateType)
            Dim clinicHrTemplate As New ClinicHoursTemplate()
            clinicHrTemplate.AppointmentTemplateDurationTypeID = _TemplateType
            clinicHrTemplate.IsEnabled = True
            clinicHrTemplate.Clinic = Me.ClinicVM.Clinic
            Return clinicHrTemplate
        End If

    End Function

    ''' <summary>
    ''' The day section is checked before the week section. With neither expanded, the result is
    ''' Undefined.
    ''' </summary>
    Private Function GetCurrentTemplateType() As Integer
        Dim templateType As Integer = CType(Model.AppointmentModule.AppointmentTemplateDurationType.Undefined, Integer)
        If m_ManageTemplateList.IsDayTemplate Then
            templateType = CType(Model.AppointmentModule.AppointmentTemplateDurationType.SingleDayTemplates, Integer)
        ElseIf m_ManageTemplateList.IsWeekTemplate Then
            templateType = CType(Model.AppointmentModule.AppointmentTemplateDurationType.WeekTemplates, Integer)
        End If

        ' Called even for Undefined. That sets CurrentTemplateType to Undefined but leaves the
        ' header text and the button panel as they were.
        Me.UpdateHeaderInfo(templateType)
        Return templateType

    End Function

    ''' <summary>
    ''' Only day and week values change the header. Any value becomes CurrentTemplateType, and a
    ''' defined type enables the button panel.
    ''' </summary>
    Private Sub UpdateHeaderInfo(ByVal _TemplateType As Integer)
        Select Case _TemplateType
            Case CInt(Model.AppointmentModule.AppointmentTemplateDurationType.SingleDayTemplates)
                Me.DifHeaderName = StringTable.Appointment.Templates.ClinicHoursTemplate.InformationMessages.DayHeaderName
            Case CInt(Model.AppointmentModule.AppointmentTemplateDurationType.WeekTemplates)
                Me.DifHeaderName = StringTable.Appointment.Templates.ClinicHoursTemplate.InformationMessages.WeekHeaderName
        End Select
        Me.CurrentTemplateType = CType(_TemplateType, Model.AppointmentModule.AppointmentTemplateDurationType)


        If Me.CurrentTemplateType <> Model.AppointmentModule.AppointmentTemplateDurationType.Undefined Then
            Me.IsButtonPanelEnabled = True
        End If
    End Sub

    ''' <summary>
    ''' An empty grid fails for day templates and passes for week templates on Apply. On save it
    ''' passes only if some weekday detail holds slots. An empty grid with an Undefined type passes.
    ''' </summary>
    Private Function ValidateClinicHoursTemplateTimeslotsOnSaveOrOnApply(ByVal OnApply As Boolean) As Boolean

        Dim OkToSubmit As Boolean = True

        If (Me.ClinicHoursTemplateTimeSlots.Count = 0) Then

            If (Me.CurrentTemplateType = Model.AppointmentModule.AppointmentTemplateDurationType.SingleDayTemplates) Then
                MyBase.AddValidationError("ClinicHoursTemplateTimeSlots", StringTable.Appointment.Templates.ClinicHoursTemplate.ValidationErrorMessages.EmptyClinicHoursTemplateTimeSlots, MessageType.Erratum)
                MyBase.RaisePropertyChanged("ClinicHoursTemplateTimeSlots")
                OkToSubmit = False

            ElseIf (Me.CurrentTemplateType = Model.AppointmentModule.AppointmentTemplateDurationType.WeekTemplates) Then
                If (OnApply) Then
                    OkToSubmit = True
                Else
                    OkToSubmit = Me.WeekTemplateDetails.DayTimeSlotDetails.Any(Function(DaySltos) DaySltos.TimeSlots.Count <> 0)
                    If Not OkToSubmit Then

                        MyBase.AddValidationError("ClinicHoursTemplateTimeSlots", StringTable.Appointment.Templates.ClinicHoursTemplate.ValidationErrorMessages.EmptyClinicHoursTemplateTimeSlots, MessageType.Erratum)
                    End If
                    MyBase.RaisePropertyChanged("ClinicHoursTemplateTimeSlots")

                End If
            End If
        Else
            ' A non-empty grid is checked as one day. All messages are joined with CRLF into a
            ' single error on "ClinicHoursTemplateTimeSlots". For week templates, only the open
            ' grid is checked here, not the other weekdays.
            Dim validationErrors As List(Of String) = Me.ValidateCurrentDay
            If validationErrors.Count <> 0 Then
                MyBase.AddValidationError("ClinicHoursTemplateTimeSlots", String.Join(vbCrLf, validationErrors.ToList), MessageType.Erratum)
                OkToSubmit = False
            End If
        End If

        Return OkToSubmit
    End Function

    ''' <summary>
    ''' Callers reach this only with a non-empty grid, so the Else branch always has two or more
    ''' slots and runs the pairwise overlap checks.
    ''' </summary>
    Private Function ValidateCurrentDay() As List(Of String)
        Dim validationErrorMessages As New List(Of String)
        Dim numOfTimeSlots As Int32 = Me.ClinicHoursTemplateTimeSlots.Count

        Select Case numOfTimeSlots
            Case 1
                validationErrorMessages = Me.ValidateCurrentRow(Me.ClinicHoursTemplateTimeSlots.Item(0))
            Case Else
                validationErrorMessages = ValidateDayTimeSlots(Me.ClinicHoursTemplateTimeSlots.ToList)

        End Select
        Return validationErrorMessages

    End Function

    ''' <summary>
    ''' Reports a missing start and a missing end separately. The order check runs only when both
    ''' are present.
    ''' </summary>
    Private Function ValidateCurrentRow(ByVal CurrentRow As ClinicHoursTemplateTimeSlotVM) As List(Of String)

        Dim validationErrorMessages As New List(Of String)
        With CurrentRow
            'StartTime is null
            If .StartTime Is Nothing Then
                validationErrorMessages.Add(StringTable.Appointment.Templates.ClinicHoursTemplate.ValidationErrorMessages.EmptyStartTime)
            End If
            'EndTime is null
            If .EndTime Is Nothing Then
                validationErrorMessages.Add(StringTable.Appointment.Templates.ClinicHoursTemplate.ValidationErrorMessages.EmptyEndTime)
            End If

            ' An end with zero ticks skips the order check. Otherwise the start must be strictly
            ' before the end, so equal times fail, and so does a 09:00 start with an 08:00 end.
            If validationErrorMessages.Count = 0 AndAlso (.EndTime IsNot Nothing AndAlso .EndTime.Value.Ticks > 0 AndAlso (.StartTime >= .EndTime)) Then
                validationErrorMessages.Add(String.Format(StringTable.Appointment.Templates.ClinicHoursTemplate.ValidationErrorMessages.InvalidStartTime, CurrentRow.EndTimeString))
            End If
        End With
        Return validationErrorMessages

    End Function

    ''' <summary>
    ''' Each slot is compared with every later slot. Messages pile up in one list, and once it holds
    ''' any message no further comparisons run. Row checks of the remaining outer slots still add
    ''' their own messages.
    ''' </summary>
    Private Function ValidateDayTimeSlots(ByVal timeslots As List(Of ClinicHoursTemplateTimeSlotVM)) As List(Of String)
        'This method does not check if there is less  than 2 timeslots
        Dim validationErrorMessages As New List(Of String)


        For firstcnt As Int32 = 0 To timeslots.Count - 2
            Dim firsTimeslot As ClinicHoursTemplateTimeSlotVM = timeslots.Item(firstcnt)
            'Validate the First Time Slot to see if there is any validation errors on this Timeslot
            validationErrorMessages.AddRange(ValidateCurrentRow(firsTimeslot))
            ' The inner comparisons run only while no error has been recorded so far, including
            ' errors from earlier outer passes.
            If validationErrorMessages.Count = 0 Then
                'Since the First Time slot has been valided and is good, we will compare this timeslot with every other timeslot (not including self) to see if there is any conflicts.
                For secondcnt As Int32 = firstcnt + 1 To timeslots.Count - 1
                    'Validate the timeslots AGAINST the current timeslot(First Timeslot):
                    validationErrorMessages.AddRange(ValidateCurrentRow(timeslots.Item(secondcnt)))
                    If validationErrorMessages.Count = 0 Then
                        ' The bounds are inclusive, so back-to-back slots conflict. With a first
                        ' slot of 08:00-12:00, a second starting at 12:00 gets the start-time
                        ' conflict message.
                        If (timeslots.Item(secondcnt).StartTime IsNot Nothing AndAlso timeslots.Item(secondcnt).StartTime >= firsTimeslot.StartTime AndAlso timeslots.Item(secondcnt).StartTime <= firsTimeslot.EndTime) Then
                            validationErrorMessages.Add(String.Format(StringTable.Appointment.Templates.ClinicHoursTemplate.ValidationErrorMessages.ConflictedStartTime, firsTimeslot.StartTimeString, firsTimeslot.EndTimeString))
                        End If
                        ' The same inclusive test is applied to the second slot's end. These two
                        ' checks compare raw values, without EndOfDayAware.
                        If (timeslots.Item(secondcnt).EndTime IsNot Nothing AndAlso timeslots.Item(secondcnt).EndTime >= firsTimeslot.StartTime AndAlso timeslots.Item(secondcnt).EndTime <= firsTimeslot.EndTime) Then
                            validationErrorMessages.Add(String.Format(StringTable.Appointment.Templates.ClinicHoursTemplate.ValidationErrorMessages.ConflictedEndTime, firsTimeslot.StartTimeString, firsTimeslot.EndTimeString))
                        End If
                        'Check to see if the SECOND timeslot engulfs the First timeslot. In which case Error.
                        If validationErrorMessages.Count = 0 AndAlso (timeslots.Item(secondcnt).StartTime IsNot Nothing AndAlso timeslots.Item(secondcnt).EndTime IsNot Nothing) Then
                            ' Runs only when neither end of the second slot fell inside the first.
                            ' For a first slot of 09:00-10:00, a second of 08:00-11:00 passes the
                            ' two raw checks, so this containment test, applied after
                            ' EndOfDayAware, is what has to catch it.
                            If timeslots.Item(secondcnt).StartTime <= firsTimeslot.StartTime AndAlso ClinicHoursOfOperationValidationRule.EndOfDayAware(timeslots.Item(secondcnt).EndTime) >= ClinicHoursOfOperationValidationRule.EndOfDayAware(firsTimeslot.EndTime) Then
                                validationErrorMessages.Add(String.Format(StringTable.Appointment.Templates.ClinicHoursTemplate.ValidationErrorMessages.OverlappedTime, timeslots.Item(secondcnt).StartTimeString, timeslots.Item(secondcnt).EndTimeString, firsTimeslot.StartTimeString, firsTimeslot.EndTimeString))
                            End If
                            'Check to see if the First timeslot engulfs the SECOND timeslot. In which case Error.
                            If timeslots.Item(secondcnt).StartTime >= firsTimeslot.StartTime AndAlso ClinicHoursOfOperationValidationRule.EndOfDayAware(timeslots.Item(secondcnt).EndTime) <= ClinicHoursOfOperationValidationRule.EndOfDayAware(firsTimeslot.EndTime) Then
                                ' The reverse containment: the second slot lies within the first,
                                ' with both ends compared after EndOfDayAware.
                                validationErrorMessages.Add(String.Format(StringTable.Appointment.Templates.ClinicHoursTemplate.ValidationErrorMessages.FallBetweenTime, timeslots.Item(secondcnt).StartTimeString, timeslots.Item(secondcnt).EndTimeString, firsTimeslot.StartTimeString, firsTimeslot.EndTimeString))

                            End If
                        End If
                    End If
                Next
            End If
        Next

        ' The list may hold several messages, which the caller joins into one validation error.
        Return validationErrorMessages

    End Function

    Private Sub OnDataGridCellChanged(ByVal Param As Object)

    End Sub

    Private Sub OnDataGridRowEditEnding(ByVal Param As Object)

    End Sub

#End Region

#Region "Commands"

    ''' <summary>
    ''' Each read builds a new RelayCommand. Saving requires update access to the hours-of-operation
    ''' templates item.
    ''' </summary>
    Public ReadOnly Property SaveTemplateCommand As ICommand
        Get
            Return New RelayCommand(AddressOf Me.OnSave, Function() SecurityManager.HasUpdateAccess(SecurityItems.Clinic_HoursOfOperationTemplates, True))
        End Get
    End Property

    Public ReadOnly Property DataGridCellChanged As ICommand
        Get
            Return New RelayCommand(AddressOf Me.OnDataGridCellChanged)
        End Get
    End Property

    Public ReadOnly Property DataGridRowEditEnding As ICommand
        Get
            Return New RelayCommand(AddressOf Me.OnDataGridRowEditEnding)
        End Get
    End Property

    ''' <summary>
    ''' Cancel has no access check and always publishes the navigate-back event.
    ''' </summary>
    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf Me.OnCancel)
        End Get
    End Property

    Public ReadOnly Property AddCommand As ICommand
        Get
            ' Starting a new template requires the same update access as saving.
            Return New RelayCommand(AddressOf Me.OnAdd, Function() SecurityManager.HasUpdateAccess(SecurityItems.Clinic_HoursOfOperationTemplates, True))
        End Get
    End Property

    Public ReadOnly Property ApplyCommand As ICommand
        Get
            ' Apply has no access check. The command parameter selects between applying and
            ' cancelling the weekday panel.
            Return New RelayCommand(AddressOf Me.OnApplyOrApplyAll)
        End Get
    End Property

    Public ReadOnly Property DeleteTimeSlotCommand As ICommand
        Get
            ' Also checks PageIsReadOnly, which this class always reports as False, so only the
            ' update-access check changes the result.
            Return New RelayCommand(AddressOf Me.OnDeleteTimeSlot, Function() Not Me.PageIsReadOnly And SecurityManager.HasUpdateAccess(SecurityItems.Clinic_HoursOfOperationTemplates, True))

        End Get
    End Property

    Public ReadOnly Property ClearSelectedWeekDayDataCommand As ICommand
        Get
            ' Clearing a weekday requires update access and expects a matrix column header as its
            ' parameter.
            Return New RelayCommand(AddressOf Me.OnClearSelectedWeekDayData, Function() SecurityManager.HasUpdateAccess(SecurityItems.Clinic_HoursOfOperationTemplates, True))
        End Get
    End Property

#End Region

    Private m_ThreadedCommentsVM As ThreadedComments
    Public ReadOnly Property ThreadedCommentsVM As ThreadedComments
        Get
            ' Built on first read and rebuilt after every template switch, because the
            ' SelectedTemplate setter sets the field to Nothing. Save reads this property, so the
            ' view model is created even if the comments were never shown.
            If m_ThreadedCommentsVM Is Nothing Then
                ' A template with a thread ID gets a view model pointing at that thread. Otherwise
                ' an empty one is created, and its ID is stored on the template only after a
                ' successful comment save.
                If Me.SelectedTemplate.CommentThreadID.HasValue Then
                    m_ThreadedCommentsVM = New ThreadedComments(
                        New Model.CommentThread() With {
                            .ID = Me.SelectedTemplate.CommentThreadID.Value
                        })
                Else
                    m_ThreadedCommentsVM = New ThreadedComments()
                End If

                ' Add, edit and delete all go to one handler, which turns comment changes into
                ' page dirtiness.
                AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
            End If

            Return m_ThreadedCommentsVM
        End Get
    End Property
    ''' <summary>
    ''' Only ever sets the page to dirty. It never clears it, so a comment edit that is later undone
    ''' still leaves the page dirty until save or discard.
    ''' </summary>
    Private Sub NotifyThreadedCommentsUpdated(ByVal commentItem As CommentItem)
        'since there is no way to determine if the Threaded Comments Widget has modifications compared to what is in the DB
        'we will check if the widget is dirty/modified and then set PageIsDirty = True
        If m_ThreadedCommentsVM IsNot Nothing Then
            If m_ThreadedCommentsVM.PageIsDirty Then
                ' Assigned only when the widget reports dirty, so this always writes True.
                PageIsDirty = m_ThreadedCommentsVM.PageIsDirty
            End If
        End If
    End Sub

End Class
