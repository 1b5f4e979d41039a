' Edits one asset template at a time: its name, description, enabled flag, the assets it covers
' and the time slots in which they are available, either for one day or for each weekday. A
' ManageTemplateList supplies the saved templates and whether the day or the week section is
' expanded. Its events either load a saved template or start a new one, and a yes/no/cancel prompt
' appears first when unsaved changes would be lost. Time slots are edited in DaySpecificTimeSlots;
' for a week template, Apply copies them into one weekday, every day or the clinic's working days,
' and into a buffer that ContinueSave writes. Dirty state is computed from several flags, and
' saving runs Validate, then Save, then DoPostSaveProcess.
Imports System.Collections.ObjectModel
Imports System.ServiceModel
''' <summary>
''' Validate and Save are this class's ISavable members, and OnSave calls them in that order.
''' </summary>
Public Class AssetTemplateManagement
    Inherits ViewModelBase
    Implements ISavable

    Public Event CancelConfirmation()

    Public Sub New()

        ' The list must exist before InitializeNewAssetTemplate runs, because that method reads
        ' its IsDayTemplate and IsWeekTemplate flags and clears its selection.
        m_ManageTemplateList = New ManageTemplateList(Model.AppointmentModule.TemplateType.Asset)
        InitializeNewAssetTemplate()
        ' These handlers are attached only after the first initialization, so clearing the list
        ' selection inside InitializeNewAssetTemplate cannot reach OnSelectedTemplateItemChanged
        ' while the object is still being built.
        AddHandler m_ManageTemplateList.SelectedTemplateItemChanged, AddressOf OnSelectedTemplateItemChanged
        AddHandler m_ManageTemplateList.TemplateListExpansionChanged, AddressOf OnTemplateListExpansionChanged
        Me.ListenforErrorChanges = True
        Me.HelpLink = Help.Asset_Templates
    End Sub
#Region "Constructor"

#End Region

#Region "Properties and Variables"

    Private m_AppointmentTemplateType As Model.AppointmentModule.TemplateType

#Region "Template List Properties"
    Private m_ManageTemplateList As ManageTemplateList
    Public Property ManageTemplateList As ManageTemplateList
        Get
            Return m_ManageTemplateList
        End Get
        Set(value As ManageTemplateList)
            m_ManageTemplateList = value
            RaisePropertyChanged("ManageTemplateList")
        End Set
    End Property

#End Region
#Region "Selected Template Properties"
    Private m_SelectedTemplateTitle As String = String.Empty
    Public Property SelectedTemplateTitle As String
        Get
            Return m_SelectedTemplateTitle
        End Get
        Set(value As String)
            m_SelectedTemplateTitle = value
            RaisePropertyChanged("SelectedTemplateTitle")
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty template so that Name, Description, ID and the other pass-through
    ''' properties can be read before any template is loaded.
    ''' </summary>
    Private m_SelectedTemplate As New Model.AssetTemplate
    Public Property SelectedTemplate As Model.AssetTemplate
        Get
            Return m_SelectedTemplate
        End Get
        Set(value As Model.AssetTemplate)
            ' Dropping the comments view model makes the next read of ThreadedCommentsVM build a
            ' new one for the new template's comment thread.
            m_SelectedTemplate = value
            m_ThreadedCommentsVM = Nothing
            ' Each of these bound properties reads through SelectedTemplate, so all of them are
            ' raised when the template object is replaced.
            RaisePropertyChanged("SelectedTemplate",
                                 "Name",
                                 "Description",
                                 "IsEnabled",
                                 "DaySpecificTimeSlots",
                                 "Assets",
                                 "SelectedAssets",
                                 "ThreadedCommentsVM")
        End Set
    End Property

    Private m_SelectedTemplateListItem As AppointmentModule.AppointmentTemplateListItem
    Public Property SelectedTemplateListItem As AppointmentModule.AppointmentTemplateListItem
        Get
            Return m_SelectedTemplateListItem
        End Get
        Private Set(value As AppointmentModule.AppointmentTemplateListItem)
            m_SelectedTemplateListItem = value
        End Set
    End Property

#End Region
    Public ReadOnly Property ClinicID() As Integer
        Get
            ' The clinic comes from Model.Clinic.Current on every read. It is used both to stamp
            ' new templates and to filter assets.
            Return Model.Clinic.Current.ID
        End Get
    End Property
    Public ReadOnly Property ID() As Integer
        Get
            Return SelectedTemplate.ID
        End Get
    End Property
    ''' <summary>
    ''' Set by the Name setter and read later by Validate, so the duplicate check runs only when the
    ''' name is typed and is not repeated at save time.
    ''' </summary>
    Private m_IsTemplateNameDuplicate As Boolean = False
    Public Property IsTemplateNameDuplicate As Boolean
        Get
            Return m_IsTemplateNameDuplicate
        End Get
        Private Set(value As Boolean)
            m_IsTemplateNameDuplicate = value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return SelectedTemplate.Name
        End Get
        Set(ByVal value As String)
            ' The duplicate flag is reset first, so a name that is empty or unique leaves it
            ' False.
            IsTemplateNameDuplicate = False
            If String.IsNullOrEmpty(value) Then
                AddValidationError("Name", StringTable.Appointment.Templates.ValidationErrorMessages.NameRequired, MessageType.Erratum)
            Else
                ' The list is queried only when the value differs from the stored name.
                ' Re-entering the template's own name therefore never counts as a duplicate, while
                ' changing it to "B" when another template is already called "B" does.
                If Not value.Equals(SelectedTemplate.Name) AndAlso ManageTemplateList.CheckIfTemplateNameIsAlreadyExists(value) Then
                    AddValidationError("Name", StringTable.Appointment.Templates.ValidationErrorMessages.DuplicateName, MessageType.Erratum)
                    IsTemplateNameDuplicate = True
                Else
                    ClearValidationErrors("Name")
                End If
            End If
            ' The name is stored and the page marked dirty even when validation fails, so the
            ' error stays visible while the user fixes it.
            SelectedTemplate.Name = value
            PageIsDirty = True
            RaisePropertyChanged("Name")
        End Set
    End Property

    Public Property Description() As String
        Get
            Return SelectedTemplate.Description
        End Get
        Set(ByVal value As String)
            SelectedTemplate.Description = value
            PageIsDirty = True
            RaisePropertyChanged("Description")
        End Set
    End Property

    Public Property AppointmentTemplateDurationType As Model.AppointmentModule.AppointmentTemplateDurationType
        Get
            Return SelectedTemplate.AppointmentTemplateDurationType
        End Get
        Set(value As Model.AppointmentModule.AppointmentTemplateDurationType)
            ' Unlike the other setters, this one does not mark the page dirty.
            SelectedTemplate.AppointmentTemplateDurationType = value
            RaisePropertyChanged("AppointmentTemplateDurationType")
        End Set
    End Property

    Public Property IsEnabled() As Boolean
        Get
            Return SelectedTemplate.IsEnabled
        End Get
        Set(ByVal value As Boolean)
            SelectedTemplate.IsEnabled = value
            PageIsDirty = True
            RaisePropertyChanged("IsEnabled")
        End Set
    End Property

    ''' <summary>
    ''' Created eagerly. The getter's lazy branch, which attaches
    ''' OnDaySpecificTimeSlotsCollectionChanged, runs only if the field has been set to Nothing.
    ''' </summary>
    Private m_DaySpecificTimeSlots As New ObservableCollection(Of AssetTemplateTimeSlot)
    Public Property DaySpecificTimeSlots As ObservableCollection(Of AssetTemplateTimeSlot)
        Get
            ' When the getter creates the collection here, it attaches the change handler at the
            ' same time. A collection passed to the setter gets no handler here, so callers that
            ' replace it attach the handler themselves.
            If m_DaySpecificTimeSlots Is Nothing Then
                m_DaySpecificTimeSlots = New ObservableCollection(Of AssetTemplateTimeSlot)
                AddHandler m_DaySpecificTimeSlots.CollectionChanged, AddressOf OnDaySpecificTimeSlotsCollectionChanged
            End If
            Return m_DaySpecificTimeSlots
        End Get
        Set(value As ObservableCollection(Of AssetTemplateTimeSlot))
            m_DaySpecificTimeSlots = value
            RaisePropertyChanged("DaySpecificTimeSlots")
        End Set
    End Property

    ''' <summary>
    ''' Set True while this class changes the list selection itself, so that
    ''' OnSelectedTemplateItemChanged does not prompt again for a change it started.
    ''' </summary>
    Private m_InternalSelectedTemplateChanged As Boolean = False
    Public Property IsInternalSelectedTemplateChanged As Boolean
        Get
            Return m_InternalSelectedTemplateChanged
        End Get
        Private Set(value As Boolean)
            m_InternalSelectedTemplateChanged = value
        End Set
    End Property

    ''' <summary>
    ''' Same guard as the previous flag, but for expansion changes that this class makes when it
    ''' restores the day or week section.
    ''' </summary>
    Private m_InternalTemplateExpansionChanged As Boolean = False
    Public Property IsInternalTemplateExpansionChanged As Boolean
        Get
            Return m_InternalTemplateExpansionChanged
        End Get
        Private Set(value As Boolean)
            m_InternalTemplateExpansionChanged = value
        End Set
    End Property

    ''' <summary>
    ''' True when day rows have been removed while a weekday is selected and not yet applied. Save
    ''' checks it so it can offer to apply before writing.
    ''' </summary>
    Private m_InternalDaySpecificTimeSlotPropertyChanged As Boolean = False

    ''' <summary>
    ''' Assets that can still be picked. LoadSelectedAssetTemplate removes the ones already
    ''' selected, so an asset appears in either this list or SelectedAssets, not both.
    ''' </summary>
    Private m_Assets As New ObservableCollection(Of Object)
    Public Property Assets As ObservableCollection(Of Object)
        Get
            Return m_Assets
        End Get
        Set(value As ObservableCollection(Of Object))
            m_Assets = value
            RaisePropertyChanged("Assets")
        End Set
    End Property

    Private m_SelectedAssets As ObservableCollection(Of Object)
    Public Property SelectedAssets As ObservableCollection(Of Object)
        Get
            ' Created on demand with its change handler, so setting the property to Nothing, as
            ' InitializeNewAssetTemplate does, yields a new empty collection that still marks the
            ' page dirty when an asset is added.
            If m_SelectedAssets Is Nothing Then
                m_SelectedAssets = New ObservableCollection(Of Object)
                AddHandler m_SelectedAssets.CollectionChanged, AddressOf OnSelectedAssetsCollectionChanged
            End If
            Return m_SelectedAssets
        End Get
        Set(value As ObservableCollection(Of Object))
            m_SelectedAssets = value
            RaisePropertyChanged("SelectedAssets")
        End Set
    End Property

    ''' <summary>
    ''' Holds the seven weekday rows built by LoadWeekTimeSlots. It stays Nothing for a day template
    ''' until a week template is loaded or started.
    ''' </summary>
    Private m_AssetTemplateApplyOptions As AppointmentModule.TemplateWeekDetails
    Public Property AssetTemplateApplyOptions As AppointmentModule.TemplateWeekDetails
        Get
            Return m_AssetTemplateApplyOptions
        End Get
        Set(value As AppointmentModule.TemplateWeekDetails)
            m_AssetTemplateApplyOptions = value
            RaisePropertyChanged("AssetTemplateApplyOptions")
        End Set
    End Property

    Private m_IsNewTemplate As Boolean
    ''' <summary>
    ''' While True, PageIsDirty always reads True, so a brand-new template counts as unsaved until
    ''' DoPostSaveProcess clears the flag.
    ''' </summary>
    Public Property IsNewTemplate As Boolean
        Get
            Return m_IsNewTemplate
        End Get
        Set(value As Boolean)
            m_IsNewTemplate = value
            RaisePropertyChanged("IsNewTemplate")
        End Set
    End Property

    Private m_CurrentTemplateType As Model.AppointmentModule.AppointmentTemplateDurationType
    ''' <summary>
    ''' Set only in GetTemplateTitle, by casting the integer from GetCurrentTemplateType. It decides
    ''' how ContinueSave, validation and PageIsDirty treat time slots.
    ''' </summary>
    Public Property CurrentTemplateType As Model.AppointmentModule.AppointmentTemplateDurationType
        Get
            Return m_CurrentTemplateType
        End Get
        Private Set(value As Model.AppointmentModule.AppointmentTemplateDurationType)
            m_CurrentTemplateType = value
            RaisePropertyChanged("CurrentTemplateType")
        End Set
    End Property

    Public ReadOnly Property IsDayTemplate() As Boolean
        Get
            Return Me.ManageTemplateList.IsDayTemplate
        End Get
    End Property

    Public ReadOnly Property IsWeekTemplate() As Boolean
        Get
            Return Me.ManageTemplateList.IsWeekTemplate
        End Get
    End Property
    Private m_DaySettings As ObservableCollection(Of TemplateDayInfo)
    Public Property DaySettings() As ObservableCollection(Of TemplateDayInfo)
        Get
            Return m_DaySettings
        End Get
        Set(ByVal value As ObservableCollection(Of TemplateDayInfo))
            m_DaySettings = value
            PageIsDirty = True
            RaisePropertyChanged("DaySettings")
        End Set
    End Property
    ''' <summary>
    ''' Written directly by GetTemplateTitle and OnCurrentDayChanged, each of which raises
    ''' DaySpecificSettingsHeader itself.
    ''' </summary>
    Private m_DaySpecificSettingHeader As String
    Public ReadOnly Property DaySpecificSettingsHeader As String
        Get
            Return m_DaySpecificSettingHeader
        End Get
    End Property

    Public ReadOnly Property IsAnyWeekDaySelected As Boolean
        Get
            ' Always False for a day template or before the weekday rows exist; otherwise True
            ' when any weekday row is currently selected for editing.
            If (Not IsDayTemplate AndAlso AssetTemplateApplyOptions IsNot Nothing AndAlso AssetTemplateApplyOptions.TimeSlots IsNot Nothing) Then
                Return AssetTemplateApplyOptions.TimeSlots.Any(Function(_TS) _TS.IsSelected)
            Else
                Return False
            End If
        End Get

    End Property
    Private m_IsApplyAllWorkingDays As Boolean

    Public Property IsApplyAllWorkingDays As Boolean
        Get
            Return m_IsApplyAllWorkingDays

        End Get
        Set(value As Boolean)
            ' Apply-to-all and apply-to-working-days exclude each other. Turning this one on while
            ' IsApplyAll is on turns IsApplyAll off, and both names are raised so both check boxes
            ' refresh.
            If (m_IsApplyAll AndAlso Not m_IsApplyAllWorkingDays AndAlso value) Then
                m_IsApplyAll = False
            End If
            m_IsApplyAllWorkingDays = value
            RaisePropertyChanged(New String() {"IsApplyAllWorkingDays", "IsApplyAll"})
        End Set
    End Property

    Private m_IsApplyAll As Boolean
    Public Property IsApplyAll As Boolean
        Get
            Return m_IsApplyAll

        End Get
        Set(value As Boolean)
            ' The mirror of the rule in IsApplyAllWorkingDays. For example, with working days on,
            ' setting this to True turns working days off.
            If (m_IsApplyAllWorkingDays AndAlso Not m_IsApplyAll AndAlso value) Then
                m_IsApplyAllWorkingDays = False
            End If
            m_IsApplyAll = value
            RaisePropertyChanged(New String() {"IsApplyAllWorkingDays", "IsApplyAll"})
        End Set
    End Property

    Private m_ThreadedCommentsVM As ThreadedComments
    Public ReadOnly Property ThreadedCommentsVM As ThreadedComments
        Get
            ' Built lazily: it loads the template's existing thread when CommentThreadID has a
            ' value and otherwise starts an empty one. Either way it is wired so that adding,
            ' editing or deleting a comment notifies this page.
            If m_ThreadedCommentsVM Is Nothing Then
                If SelectedTemplate.CommentThreadID.HasValue Then
                    m_ThreadedCommentsVM = New ThreadedComments(New Model.CommentThread() With {.ID = SelectedTemplate.CommentThreadID.Value})
                Else
                    m_ThreadedCommentsVM = New ThreadedComments
                End If
                AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
            End If
            Return m_ThreadedCommentsVM
        End Get
    End Property

    Private Sub NotifyThreadedCommentsUpdated(commentItem As CommentItem)
        If Me.m_ThreadedCommentsVM IsNot Nothing AndAlso Not Me.m_ThreadedCommentsVM.PageIsDirty Then
            ' Reads the computed dirty state and writes it back through the setter, so that when
            ' it reads True the base flag is set as well.
            Me.PageIsDirty = Me.PageIsDirty
        End If
    End Sub

    ''' <summary>
    ''' Set by removing a day row and cleared by a successful Apply or by PageIsDirty = False. Any
    ''' True value makes the page dirty.
    ''' </summary>
    Private m_AreTimeSlotsModified As Boolean = False
    Public Property AreTimeSlotsModified As Boolean
        Get
            Return m_AreTimeSlotsModified
        End Get
        Set(value As Boolean)
            m_AreTimeSlotsModified = value
        End Set
    End Property

    ''' <summary>
    ''' Set when a row is deleted from a day template. The PageIsDirty getter does not read it; the
    ''' day branch there checks each row's own flag instead.
    ''' </summary>
    Private m_AreDayTimeSlotsDirty As Boolean = False
    Public Property AreDayTimeSlotsDirty() As Boolean
        Get
            Return m_AreDayTimeSlotsDirty
        End Get
        Private Set(ByVal value As Boolean)
            m_AreDayTimeSlotsDirty = value
        End Set
    End Property
    ''' <summary>
    ''' Set by Apply and read by PageIsDirty for week templates, so applied but unsaved weekday
    ''' changes keep the page dirty.
    ''' </summary>
    Private m_AreWeekTimeSlotsDirty As Boolean = False
    Public Property AreWeekTimeSlotsDirty() As Boolean
        Get
            Return m_AreWeekTimeSlotsDirty
        End Get
        Private Set(ByVal value As Boolean)
            m_AreWeekTimeSlotsDirty = value
        End Set
    End Property

    Public Overrides Property PageIsDirty() As Boolean
        Get
            ' Dirty state is computed, not stored. A week template reads the week flag; any other
            ' type asks the day rows. Setting True elsewhere, as Name and Description do,
            ' reaches MyBase, which this getter also reads. Reading ThreadedCommentsVM here also
            ' creates it on demand.
            Return (IsNewTemplate OrElse
                    MyBase.PageIsDirty OrElse
                    AreTimeSlotsModified OrElse
                    ThreadedCommentsVM.PageIsDirty OrElse
                If(CurrentTemplateType <> Model.AppointmentModule.AppointmentTemplateDurationType.Day,
                  (AreWeekTimeSlotsDirty),
                  DaySpecificTimeSlots.Any(Function(TimeSlot) TimeSlot.PageIsDirty)))
        End Get
        Set(ByVal value As Boolean)
            ' Only False cascades: it clears every row's flag and all three slot flags. True is
            ' stored only in the base flag, which the getter ORs in.
            If Not value Then
                For Each TimeSlot In DaySpecificTimeSlots
                    TimeSlot.PageIsDirty = value
                Next
                AreWeekTimeSlotsDirty = value
                AreDayTimeSlotsDirty = value
                AreTimeSlotsModified = value
            End If
            MyBase.PageIsDirty = value
        End Set
    End Property
    Private m_AuditDetailsVM As AuditDetails
    Public Property AuditDetailsVM() As AuditDetails
        Get
            Return m_AuditDetailsVM
        End Get
        Set(ByVal value As AuditDetails)
            m_AuditDetailsVM = value
            RaisePropertyChanged("AuditDetailsVM")
        End Set
    End Property
    ''' <summary>
    ''' Returns false as the page is always in 'write' mode
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Property PageIsReadOnly As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)
            ' Whatever value is passed in, the stored flag stays False, and only the change
            ' notification is raised.
            Me.m_PageIsReadOnly = False
            RaisePropertyChanged("PageIsReadOnly")
        End Set
    End Property

    Public ReadOnly Property CustomPageIsReadOnly() As Boolean
        Get
            ' Read-only state for the view comes from SecurityManager, using the same code that
            ' the command access checks use.
            Return SecurityManager.IsReadOnly(30007, False)
        End Get
    End Property

#End Region
#Region "Methods"
    ''' <summary>
    ''' Week slots, loaded with the template or built by OnApply, wait here until ContinueSave writes them.
    ''' </summary>
    Dim m_AssetTemplateTimeSlot As New List(Of Model.AssetTemplateTimeSlot)
    Public Function Save() As Boolean Implements ISavable.Save
        ' When day rows have changed since the last Apply and a weekday is still selected, saving
        ' is handed to a prompt. Returning False stops OnSave from running DoPostSaveProcess, so
        ' the prompt's callback does that part itself.
        If m_InternalDaySpecificTimeSlotPropertyChanged AndAlso IsAnyWeekDaySelected Then
            ' SingleOrDefault expects at most one selected weekday, which OnCurrentDayChanged
            ' keeps by deselecting the other days.
            Dim selecteddays = AssetTemplateApplyOptions.TimeSlots.SingleOrDefault(Function(_Day) _Day.IsSelected)
            ShowMessageBox(String.Format(StringTable.Appointment.Templates.PromptMessages.SaveTemplateApplyConfirmation.Replace("\n", System.Environment.NewLine), selecteddays.DayOfWeek.ToString()), "Save Template?",
                           MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AddressOf OnApplyCancelOnSave, False)
            Return False
        End If
        ' Saving directly counts as resolving any pending apply, so the flag is cleared before
        ' writing.
        m_InternalDaySpecificTimeSlotPropertyChanged = False
        Return ContinueSave()
    End Function

    Public Function Validate() As Boolean Implements ISavable.Validate
        ' Errors are cleared before each check is added back, so calling Validate again never
        ' stacks duplicate messages.
        ClearValidationErrors("Name")
        If String.IsNullOrEmpty(Name) Then
            AddValidationError("Name", StringTable.Appointment.Templates.ValidationErrorMessages.NameRequired, MessageType.Erratum)
        ElseIf IsTemplateNameDuplicate Then
            AddValidationError("Name", StringTable.Appointment.Templates.ValidationErrorMessages.DuplicateName, MessageType.Erratum)
        End If
        ClearValidationErrors("SelectedAssets")
        If (SelectedAssets Is Nothing Or SelectedAssets.Count <= 0) Then
            AddValidationError("SelectedAssets", StringTable.Appointment.Templates.AssetTemplate.ValidationErrorMessages.AssetRequired, MessageType.Erratum)
        End If
        ' The result is not read here; the method adds its own error to the shared list, which
        ' IsValid then reflects.
        ValidateAssetTemplateTimeSlotsOnSaveOrOnApply(False)
        If IsValid Then
            IsValidationErrorSummaryVisible = False
        Else
            IsValidationErrorSummaryVisible = True
        End If
        RaisePropertyChanged()
        Return IsValid
    End Function
    Public Sub OnSelectedTemplateItemChanged()
        If PageIsDirty Then
            ' A change this class made itself, while restoring the selection, is ignored here so
            ' it cannot trigger a second prompt.
            If Not IsInternalSelectedTemplateChanged Then
                ShowMessageBox(StringTable.Appointment.Templates.PromptMessages.SaveTemplateConfirmation, "Save Template?",
                           MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AddressOf OnLoadDetailsConfirmation, False)
            End If
        Else
            ' With nothing unsaved, the newly chosen template loads at once.
            LoadSelectedAssetTemplate()
        End If
    End Sub
    Public Sub OnTemplateListExpansionChanged()
        If PageIsDirty Then
            If Not IsInternalTemplateExpansionChanged Then
                ShowMessageBox(StringTable.Appointment.Templates.PromptMessages.SaveTemplateConfirmation, "Save Template?",
                           MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AddressOf OnCancelConfirmation, False)
            End If
        Else
            ' Switching between the day and week sections always starts a new, empty template of
            ' the type now expanded.
            InitializeNewAssetTemplate()
            RaisePropertyChanged()
        End If
    End Sub
    Private Sub RefreshDaySpecificTimeslots()

    End Sub

    Private Sub OnDaySpecificTimeSlotsCollectionChanged(e As Object,
                                                        eventArgs As Specialized.NotifyCollectionChangedEventArgs)
        ' Only Remove counts as a change. Adds, and the Reset caused by Clear, are ignored, so
        ' loading a weekday into the editor does not mark anything modified.
        Select Case eventArgs.Action
            Case Specialized.NotifyCollectionChangedAction.Add
            Case Specialized.NotifyCollectionChangedAction.Remove
                AreTimeSlotsModified = True
                If IsAnyWeekDaySelected Then
                    m_InternalDaySpecificTimeSlotPropertyChanged = True
                End If
        End Select
    End Sub

    Private Function ContinueSave() As Boolean
        Dim SelectedAssetTemplateList As New List(Of Model.AssetTemplateAsset)

        'assembling selected assets
        For Each assetTemplateAsset In SelectedAssets
            ' Every item in SelectedAssets is expected to be a Model.Asset, because both lists are
            ' filled from GetAssets.
            Dim Asset = CType(assetTemplateAsset, Model.Asset)
            Dim oata As Model.AssetTemplateAsset = Nothing
            ' For a saved template, an asset that was already linked keeps its existing link ID; a
            ' new template has no links to match.
            If Not IsNewTemplate Then
                oata = SelectedTemplate.AssetTemplateAssets.Where(Function(_OATA) _OATA.AssetID = Asset.ID).SingleOrDefault
            End If
            Dim NewAssetTemplateAsset As New Model.AssetTemplateAsset
            If (oata IsNot Nothing) Then
                With NewAssetTemplateAsset
                    .ID = oata.ID
                    .Asset = Asset
                    .AssetID = Asset.ID
                    .AssetTemplate = SelectedTemplate
                    .AssetTemplateID = SelectedTemplate.ID
                End With
            Else
                With NewAssetTemplateAsset
                    .Asset = Asset
                    .AssetID = Asset.ID
                    .AssetTemplate = SelectedTemplate
                    .AssetTemplateID = SelectedTemplate.ID
                End With
            End If
            SelectedAssetTemplateList.Add(NewAssetTemplateAsset)
        Next
        ' The assembled list replaces the template's links, so assets that were deselected drop
        ' out of it.
        SelectedTemplate.AssetTemplateAssets = SelectedAssetTemplateList
        'Set the TimeSlots for Save
        Select Case CurrentTemplateType
            Case Model.AppointmentModule.AppointmentTemplateDurationType.Day
                ' For a day template, only rows with both a start and an end time are saved, and
                ' rows that are not complete are left out without an error.
                SelectedTemplate.TimeSlots =
                    (From timeslot In DaySpecificTimeSlots Where timeslot.EndTime.HasValue AndAlso timeslot.StartTime.HasValue Select timeslot.DBTimeSlot).ToList
            Case Model.AppointmentModule.AppointmentTemplateDurationType.Week
                ' Week slots come from the buffer, which starts with the loaded slots and is
                ' updated by each Apply. It keeps the saved slots afterwards for the next save.
                SelectedTemplate.TimeSlots = New List(Of Model.AssetTemplateTimeSlot)
                SelectedTemplate.TimeSlots.AddRange(m_AssetTemplateTimeSlot)
                RaisePropertyChanged("IsAnyWeekDaySelected")
                ' After the buffer is copied into the template, the buffer is rebuilt from the
                ' template's list so the two lists are separate objects.
                m_AssetTemplateTimeSlot = New List(Of Model.AssetTemplateTimeSlot)(SelectedTemplate.TimeSlots)
        End Select
        'Save the comment thread
        If ThreadedCommentsVM.PageIsDirty AndAlso m_ThreadedCommentsVM.SaveCommentThread(False) Then
            Me.SelectedTemplate.CommentThreadID = Me.m_ThreadedCommentsVM.CommentThreadID
        End If
        ' Cleared so the next read rebuilds the comments view from the saved thread.
        Me.m_ThreadedCommentsVM = Nothing
        SelectedTemplate.SaveAssetTemplate()
        ' Success is judged by the template having a positive ID once SaveAssetTemplate has run.
        Return (SelectedTemplate.ID > 0)
    End Function

    Private Sub OnSelectedAssetsCollectionChanged(e As Object, eventArgs As Specialized.NotifyCollectionChangedEventArgs)
        ' Only a non-empty selection marks the page dirty. Removing the last asset changes neither
        ' the dirty state nor the validation error until Validate runs.
        If SelectedAssets.Count > 0 Then
            PageIsDirty = True
            ClearValidationErrors("SelectedAssets")
            RaisePropertyChanged("SelectedAssets")
        End If
    End Sub

    Private Function GetAssets() As List(Of Model.Asset)
        ' Keeps this clinic's assets that are active today. An asset starting tomorrow, or one
        ' that ended yesterday, is excluded, and an asset with no end date is kept.
        Dim _Assets = (From _Asset In Model.AppointmentModule.GetAllAssetsByLocationID(ClinicID, Model.LocationContext.Clinic).Where(Function(_Asset) _Asset.StartDate <= (Model.TormevoDate.Today.Date) AndAlso (_Asset.EndDate Is Nothing OrElse _Asset.EndDate >= Model.TormevoDate.Today.Date))
            Select _Asset).ToList()
        Return _Assets
    End Function
    Private Sub LoadSelectedAssetTemplate()
        ' Does nothing when the list has no selection, which is the case after
        ' InitializeNewAssetTemplate clears it.
        If ManageTemplateList.SelectedTemplate IsNot Nothing Then
            ClearAllValidationErrors()
            IsNewTemplate = False
            ' The template is reloaded by ID from the model rather than taken from the list item,
            ' so the editor shows the stored data.
            SelectedTemplate = Model.AppointmentModule.GetAssetTemplateByID(ManageTemplateList.SelectedTemplate.ID)
            AuditDetailsVM = New AuditDetails(Model.AppointmentModule.GetTemplateAuditDetails(SelectedTemplate.ID, Model.AppointmentModule.TemplateType.Asset))

            Dim Assets = GetAssets()
            Me.Assets = New ObservableCollection(Of Object)(Assets)

            ' The setter replaces the field with a collection that has no handler yet. The handler
            ' is attached only after the loop, so loading the saved assets does not mark the page
            ' dirty.
            SelectedAssets = New ObservableCollection(Of Object)
            For Each oata In SelectedTemplate.AssetTemplateAssets

                ' A linked asset that is no longer active is not found, and is left out.
                Dim SelectedAsset = Assets.Where(Function(_A) _A.ID = oata.AssetID).Select(Function(_A) _A).SingleOrDefault()
                If SelectedAsset IsNot Nothing Then
                    SelectedAssets.Add(SelectedAsset)
                End If
            Next
            AddHandler m_SelectedAssets.CollectionChanged, AddressOf OnSelectedAssetsCollectionChanged

            Dim sa As New List(Of Model.Asset)
            For Each selitem In SelectedAssets
                For Each itm In Me.Assets
                    ' Exit For leaves the inner loop right after Remove, so the collection being
                    ' enumerated is never changed while enumeration continues.
                    If CType(itm, Model.Asset).ID = CType(selitem, Model.Asset).ID Then
                        Me.Assets.Remove(itm)
                        Exit For
                    End If
                Next
            Next
            'Create Time slots 
            Dim timeSlots As List(Of AssetTemplateTimeSlot) = New List(Of AssetTemplateTimeSlot)
            ' Each stored slot is wrapped in a view model row. The week branch later groups these
            ' rows by weekday.
            For Each ts As Model.AssetTemplateTimeSlot In SelectedTemplate.TimeSlots
                timeSlots.Add(New AssetTemplateTimeSlot(ts))
            Next

            Select Case GetCurrentTemplateType()
                Case 1
                    ' A day template edits its stored rows directly, and the handler is attached
                    ' after the collection is built so that filling it counts as no change.
                    DaySpecificTimeSlots = New ObservableCollection(Of AssetTemplateTimeSlot)(timeSlots)
                    AddHandler m_DaySpecificTimeSlots.CollectionChanged, AddressOf OnDaySpecificTimeSlotsCollectionChanged
                Case 2
                    ' A week template starts with an empty editor. The stored slots go into the
                    ' save buffer and into the weekday rows, and a day's rows reach the editor
                    ' only when that day is selected.
                    DaySpecificTimeSlots = New ObservableCollection(Of AssetTemplateTimeSlot)()
                    AddHandler m_DaySpecificTimeSlots.CollectionChanged, AddressOf OnDaySpecificTimeSlotsCollectionChanged
                    m_AssetTemplateTimeSlot = New List(Of Model.AssetTemplateTimeSlot)(SelectedTemplate.TimeSlots)
                    LoadWeekTimeSlots(timeSlots)
            End Select


        End If
    End Sub
    Private Sub DoPostSaveProcess()
        IsNewTemplate = False
        ' Clearing dirty state here also clears the slot flags and each row's flag through the
        ' PageIsDirty setter.
        PageIsDirty = False
        PostStatusMessage(String.Format(StringTable.Appointment.Templates.AssetTemplate.InformationMessages.SaveSuccess,
                                                Me.AppointmentTemplateDurationType, Me.Name), Clinic.ViewModel.Events.StatusMessageTypeEnum.Informational)
        ' Runs last, so the list receives the saved ID and name. It may also start a new template
        ' when the saved one is now hidden.
        UpdateTemplateList()
    End Sub

    Private Sub OnApplyCancelOnSave(Param As MessageBoxButtonPressedEventArgs)

        ' Callback for the prompt raised by Save. Yes applies the pending rows before saving, No
        ' saves the buffer as it stands, and Cancel writes nothing.
        Select Case Param.Result
            Case MessageBoxResult.Yes
                'Call Apply then save
                OnApply(Nothing)
                If ContinueSave() Then
                    DoPostSaveProcess()
                End If
            Case MessageBoxResult.No
                'Skip Apply but Save
                m_InternalDaySpecificTimeSlotPropertyChanged = False
                If ContinueSave() Then
                    DoPostSaveProcess()
                End If
            Case MessageBoxResult.Cancel
                'Do nothing..Cancel Save
                Exit Select
        End Select
    End Sub
    Private Sub OnCancelConfirmation(param As MessageBoxButtonPressedEventArgs)
        If param.Result = MessageBoxResult.Yes Then
            ' Yes saves and then runs the expansion handler again; once the save has left the page
            ' clean, that handler starts the new template.
            If Validate() Then
                IsInternalTemplateExpansionChanged = False
                OnSave(Nothing)
                OnTemplateListExpansionChanged()
            Else
                ' When validation fails, the list selection and the expanded section are put back
                ' to match the template still being edited. The internal flags stop the handlers
                ' from prompting again while this happens.
                IsInternalSelectedTemplateChanged = True
                m_ManageTemplateList.SelectedTemplate = SelectedTemplateListItem
                IsInternalSelectedTemplateChanged = False
                IsInternalTemplateExpansionChanged = True
                If AppointmentTemplateDurationType = Model.AppointmentModule.AppointmentTemplateDurationType.Day Then
                    m_ManageTemplateList.IsDayTemplate = True
                Else
                    m_ManageTemplateList.IsWeekTemplate = True
                End If
                IsInternalTemplateExpansionChanged = False
                RaisePropertyChanged()
            End If
        ElseIf param.Result = MessageBoxResult.No Then
            ' Choosing No discards the edits by clearing dirty state, so the expansion handler
            ' that follows starts a new template without prompting.
            PageIsDirty = False
            'We do not want to save the template.
            If Not IsValid Then
                ClearAllValidationErrors()
                IsValidationErrorSummaryVisible = False
            End If
            OnTemplateListExpansionChanged()
        ElseIf param.Result = MessageBoxResult.Cancel Then
            ' Cancel keeps editing the current template and puts the list selection and expansion
            ' back the way they were.
            IsInternalSelectedTemplateChanged = True
            m_ManageTemplateList.SelectedTemplate = SelectedTemplateListItem
            IsInternalSelectedTemplateChanged = False
            IsInternalTemplateExpansionChanged = True
            If AppointmentTemplateDurationType = Model.AppointmentModule.AppointmentTemplateDurationType.Day Then
                m_ManageTemplateList.IsDayTemplate = True
            Else
                m_ManageTemplateList.IsWeekTemplate = True
            End If
            IsInternalTemplateExpansionChanged = False
            RaisePropertyChanged()
        End If
    End Sub

    Private Sub OnLoadDetailsConfirmation(param As MessageBoxButtonPressedEventArgs)
        ' Mirrors OnCancelConfirmation, but once the save or discard is done it loads the newly
        ' selected template instead of starting a new one.
        If param.Result = MessageBoxResult.Yes Then
            If Validate() Then
                IsInternalSelectedTemplateChanged = False
                OnSave(Nothing)
                OnSelectedTemplateItemChanged()
            Else
                IsInternalSelectedTemplateChanged = True
                m_ManageTemplateList.SelectedTemplate = SelectedTemplateListItem
                IsInternalSelectedTemplateChanged = False
                IsInternalTemplateExpansionChanged = True
                If AppointmentTemplateDurationType = Model.AppointmentModule.AppointmentTemplateDurationType.Day Then
                    m_ManageTemplateList.IsDayTemplate = True
                Else
                    m_ManageTemplateList.IsWeekTemplate = True
                End If
                IsInternalTemplateExpansionChanged = False
                RaisePropertyChanged()
            End If
        ElseIf param.Result = MessageBoxResult.No Then
            PageIsDirty = False
            'We do not want to save the template.
            ClearAllValidationErrors()
            IsValidationErrorSummaryVisible = False
            ' With the page marked clean, the newly chosen template loads in place of the
            ' discarded edits.
            LoadSelectedAssetTemplate()
        ElseIf param.Result = MessageBoxResult.Cancel Then
            IsInternalSelectedTemplateChanged = True
            m_ManageTemplateList.SelectedTemplate = SelectedTemplateListItem
            IsInternalSelectedTemplateChanged = False
            IsInternalTemplateExpansionChanged = True
            If AppointmentTemplateDurationType = Model.AppointmentModule.AppointmentTemplateDurationType.Day Then
                m_ManageTemplateList.IsDayTemplate = True
            Else
                m_ManageTemplateList.IsWeekTemplate = True
            End If
            IsInternalTemplateExpansionChanged = False
            RaisePropertyChanged()
        End If
    End Sub
#Region "DaySpecificCommand"
    Private Sub OnDeleteTimeSlotDetailCommand(param As Object)
        If param IsNot Nothing AndAlso TypeOf param Is AssetTemplateTimeSlot Then
            ' Only rows whose AreTimeSlotsValid reports True get the confirmation. The row is
            ' passed through the message box so the callback knows which one to remove.
            If CType(param, AssetTemplateTimeSlot).AreTimeSlotsValid Then
                ShowMessageBox(StringTable.Appointment.Templates.AssetTemplate.ValidationErrorMessages.DeleteConfirmation, "Delete Confirmation", MessageBoxButton.YesNo,
                               MessageBoxImage.Question, param, AddressOf OnDeleteConfirmation, False, False)
            End If
        End If
    End Sub

    Private Sub OnDeleteConfirmation(e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes Then
            Dim _TimeSlot As AssetTemplateTimeSlot = e.PassedParameter
            ' The removal raises a Remove change, which sets AreTimeSlotsModified and may flag a
            ' pending apply for a selected weekday.
            DaySpecificTimeSlots.Remove(_TimeSlot)
            If CurrentTemplateType = Model.AppointmentModule.AppointmentTemplateDurationType.Day Then
                AreDayTimeSlotsDirty = True
            End If
        End If
        ' Raised whether or not the user confirmed.
        RaisePropertyChanged("DaySpecificTimeSlots")
    End Sub

    Private Sub OnSave(Param As Object)
        ' Save runs only after validation passes, and the post-save steps run only when Save wrote
        ' directly rather than handing off to its apply prompt.
        If Validate() Then
            If Save() Then
                DoPostSaveProcess()

            End If
        End If
    End Sub

    Private Sub OnCancel(Param As Object)
        ' Navigation back is requested through the event aggregator, with no dirty check at this
        ' point.
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub

    Private Sub OnAdd(param As Object)
        ' A dirty page is handled by the same prompt as a section switch, so Yes saves first and
        ' No discards before the new template starts.
        If PageIsDirty Then
            ShowMessageBox(StringTable.Appointment.Templates.PromptMessages.SaveTemplateConfirmation, "Save Template?",
                           MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AddressOf OnCancelConfirmation, False)
        Else
            InitializeNewAssetTemplate()
        End If
    End Sub
#End Region

#Region "WeekCommmand"
    Private Sub OnApply(Param As Object)
        ClearValidationErrors("DaySpecificTimeSlots")
        ClearValidationErrors("DayOfWeek")
        ' Validates only the rows now in the editor. An empty editor passes for a week template,
        ' so applying nothing clears the target days.
        Dim IsValid = ValidateAssetTemplateTimeSlotsOnSaveOrOnApply(True)
        If IsValid Then
            'Get all the days from the header section of the template
            Dim SelectedDays As List(Of Integer) = New List(Of Integer)
            If IsApplyAll Then
                ' Apply to all uses every day listed in the header. The whole buffer is replaced,
                ' so slots saved for any day outside this list are dropped.
                SelectedDays = (From _Day In AssetTemplateApplyOptions.Days Select CType(_Day.DayOfWeek, Integer)).ToList()

                Dim m_AssetTemplateTimeSlots As List(Of Model.AssetTemplateTimeSlot) = New List(Of Model.AssetTemplateTimeSlot)
                For Each _SD In SelectedDays
                    Dim tempTimeSlots As List(Of Model.AssetTemplateTimeSlot) = New List(Of Model.AssetTemplateTimeSlot)
                    For Each _TS In DaySpecificTimeSlots
                        Dim TS As Model.AssetTemplateTimeSlot = New Model.AssetTemplateTimeSlot()
                        ' Each source row's ID is reset to 0 before copying, so every copy carries
                        ' ID 0 rather than the ID of the row it came from.
                        _TS.DBTimeSlot.ID = 0
                        _TS.DBTimeSlot.CopyValuesTo(TS)
                        TS.DayOfWeek = _SD
                        tempTimeSlots.Add(TS)
                    Next
                    ' One set of copies is made per day. For example, 2 rows applied to 5 working
                    ' days give 10 buffer entries, each stamped with its own weekday.
                    m_AssetTemplateTimeSlots.AddRange(tempTimeSlots)
                    Dim dayInfo As New TemplateDayInfo(tempTimeSlots)

                    ' Single requires exactly one weekday row for the day and throws if there is
                    ' none.
                    Dim templateDaySlots = AssetTemplateApplyOptions.TimeSlots.Where(Function(_DayInfo) _DayInfo.DayOfWeek = _SD).Single()
                    templateDaySlots.TemplateDayInfoDetails = New ObservableCollection(Of TemplateDayInfoDetail)(dayInfo.TemplateDayInfoDetails)

                Next

                m_AssetTemplateTimeSlot = m_AssetTemplateTimeSlots
            ElseIf IsApplyAllWorkingDays Then
                Dim WorkingDays As List(Of DayOfWeek) = Model.Clinic.Current.WorkingDays
                ' Same as apply to all, but the days come from the current clinic's working days,
                ' and the buffer is replaced in the same way.
                SelectedDays = (From _CWD In Model.Clinic.Current.WorkingDays Select CType(_CWD, Integer)).ToList()

                Dim m_AssetTemplateTimeSlots As List(Of Model.AssetTemplateTimeSlot) = New List(Of Model.AssetTemplateTimeSlot)
                For Each _SD In SelectedDays
                    Dim tempTimeSlots As List(Of Model.AssetTemplateTimeSlot) = New List(Of Model.AssetTemplateTimeSlot)
                    For Each _TS In DaySpecificTimeSlots
                        Dim _UTS As Model.AssetTemplateTimeSlot = New Model.AssetTemplateTimeSlot
                        _TS.DBTimeSlot.ID = 0
                        _TS.DBTimeSlot.CopyValuesTo(_UTS)
                        _UTS.DayOfWeek = _SD
                        tempTimeSlots.Add(_UTS)
                    Next
                    m_AssetTemplateTimeSlots.AddRange(tempTimeSlots)
                    Dim dayInfo As New TemplateDayInfo(tempTimeSlots)
                    Dim templateDaySlots = AssetTemplateApplyOptions.TimeSlots.Where(Function(_DayInfo) _DayInfo.DayOfWeek = _SD).Single()
                    templateDaySlots.TemplateDayInfoDetails = New ObservableCollection(Of TemplateDayInfoDetail)(dayInfo.TemplateDayInfoDetails)
                Next

                m_AssetTemplateTimeSlot = m_AssetTemplateTimeSlots
            Else
                ' With neither apply-to-all option set, only the one selected weekday receives the
                ' rows. If no day is selected, the buffer stays as it was.
                Dim selectedTemp = (From _Item In AssetTemplateApplyOptions.TimeSlots Where _Item.IsSelected Select _Item).SingleOrDefault()
                If selectedTemp IsNot Nothing Then
                    With selectedTemp
                        Dim _AssetTemplateTimeSlots = New List(Of AssetTemplateTimeSlot)
                        ' This day's earlier entries are dropped from the buffer before its copies
                        ' are added. Here rows missing a start or end are skipped, unlike the
                        ' apply-to-all branches, which copy every row.
                        m_AssetTemplateTimeSlot.RemoveAll(Function(_TS) _TS.DayOfWeek.HasValue AndAlso _TS.DayOfWeek.Value = selectedTemp.DayOfWeek)
                        For Each _TimeSlot As AssetTemplateTimeSlot In DaySpecificTimeSlots
                            If _TimeSlot.StartTime IsNot Nothing AndAlso _TimeSlot.EndTime IsNot Nothing Then
                                Dim CopyOfDBData = New Model.AssetTemplateTimeSlot()
                                ' Here the editor rows themselves are given the weekday and stored
                                ' on that day's row, while the buffer gets separate copies.
                                _TimeSlot.DayOfWeek = .DayOfWeek

                                _TimeSlot.DBTimeSlot.CopyValuesTo(CopyOfDBData)
                                _AssetTemplateTimeSlots.Add(_TimeSlot)
                                m_AssetTemplateTimeSlot.Add(CopyOfDBData)
                            End If
                        Next
                        .AssetTimeSlots = _AssetTemplateTimeSlots
                        .IsSelected = False
                    End With
                End If

                RaisePropertyChanged("IsAnyWeekDaySelected")
            End If

            m_InternalDaySpecificTimeSlotPropertyChanged = False
            ' Deselects every weekday, which ends editing for that day.
            ShowWeekTemplate()

            AreTimeSlotsModified = False
            ' Marks the week slots dirty so the page counts as unsaved until the buffer is
            ' written.
            AreWeekTimeSlotsDirty = True
        Else
            IsValidationErrorSummaryVisible = True
        End If
    End Sub


    Private Sub OnApplyCancelCommand(param As Object)
        ' A prompt appears only when rows were removed or a row reports changes; otherwise the
        ' weekday is simply deselected.
        If AreTimeSlotsModified OrElse DaySpecificTimeSlots.Any(Function(TimeSlot) TimeSlot.PageIsDirty) Then
            Dim selectedTemp = (From _Day In AssetTemplateApplyOptions.TimeSlots Where _Day.IsSelected).SingleOrDefault()
            ShowMessageBox(String.Format(StringTable.Appointment.Templates.PromptMessages.ApplyChangesConfirmation.Replace("\n", System.Environment.NewLine), selectedTemp.DayOfWeek.ToString()), "Apply Changes?",
                           MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AddressOf OnApplyTemplatePromptClosed, True)
        Else
            ShowWeekTemplate()
        End If

    End Sub

    Private Sub OnApplyTemplatePromptClosed(param As MessageBoxButtonPressedEventArgs)
        If param.Result = MessageBoxResult.Yes Then
            ' Applies only when the page currently has no validation errors; otherwise nothing
            ' changes and the weekday stays selected.
            If IsValid Then
                OnApply(Nothing)
            End If
        ElseIf param.Result = MessageBoxResult.No Then
            'No is clicked, it should "reset/undo" any changes
            m_InternalDaySpecificTimeSlotPropertyChanged = False
            ClearValidationErrors("DaySpecificTimeSlots")
            RefreshDaySpecificTimeslots()
            RaisePropertyChanged("DaySpecificTimeSlots")
            ShowWeekTemplate()
        End If
    End Sub
    Private Sub ShowWeekTemplate()
        ' Deselecting every weekday row hides the day editor. IsAnyWeekDaySelected is raised so
        ' bindings that depend on it refresh.
        For Each CT As TemplateDayInfo In AssetTemplateApplyOptions.TimeSlots
            CT.IsSelected = False
        Next
        RaisePropertyChanged("IsAnyWeekDaySelected")
    End Sub

#End Region

    Private Function GetCurrentTemplateType() As Integer
        ' Returns 1 when the day section is expanded, 2 for the week section and 0 when neither
        ' is. The 1 and 2 match the cases used when loading and initializing.
        Dim _selectedIndex As Integer = 0
        If m_ManageTemplateList.IsDayTemplate Then
            _selectedIndex = 1
        ElseIf m_ManageTemplateList.IsWeekTemplate Then
            _selectedIndex = 2
        End If
        Return _selectedIndex
    End Function

    Private Sub UpdateTemplateList()
        Dim NewTemplateListItem As AppointmentModule.AppointmentTemplateListItem
        ' The list entry is rebuilt from the values just saved, so a rename or an enable change
        ' shows in the list.
        Dim Temp As New Model.AppointmentTemplateListItem() With {.ID = ID,
                               .Name = Name,
                               .IsEnabled = IsEnabled,
                               .AppointmentTemplateDurationTypeID = CurrentTemplateType}

        NewTemplateListItem = New AppointmentModule.AppointmentTemplateListItem(Temp)
        m_ManageTemplateList.UpdateTemplateList(NewTemplateListItem)

        ' When the saved template is disabled and the list is hiding disabled templates of its
        ' type, the editor moves on to a new template. OnAdd does this without a prompt because
        ' the page has just been marked clean.
        If Not IsEnabled AndAlso ((CurrentTemplateType = Model.AppointmentModule.AppointmentTemplateDurationType.Day AndAlso Not m_ManageTemplateList.ShowAllDayTemplates) OrElse (CurrentTemplateType = Model.AppointmentModule.AppointmentTemplateDurationType.Week AndAlso Not m_ManageTemplateList.ShowAllWeekTemplates)) Then
            OnAdd(Nothing)
        End If

    End Sub

#Region "DayChange on Week Template"
    Private Sub OnCurrentDayChanged(DaySlotDetail As TemplateDayInfo)
        ' The editor is filled with the day's own row objects rather than copies. Clear and Add
        ' raise Reset and Add, which the change handler ignores.
        DaySpecificTimeSlots.Clear()
        For Each item In DaySlotDetail.AssetTimeSlots
            DaySpecificTimeSlots.Add(item)
        Next
        If DaySpecificTimeSlots Is Nothing OrElse DaySpecificTimeSlots.Count = 0 Then
            DaySpecificTimeSlots = New ObservableCollection(Of AssetTemplateTimeSlot)()
            AddHandler m_DaySpecificTimeSlots.CollectionChanged, AddressOf OnDaySpecificTimeSlotsCollectionChanged
        End If
        'Make irrelevant days unselected
        If GetCurrentTemplateType() = 2 AndAlso AssetTemplateApplyOptions IsNot Nothing Then
            ' Only one weekday stays selected, which Save and OnApplyCancelCommand rely on when
            ' they look for a single selected day.
            For Each item In AssetTemplateApplyOptions.TimeSlots.ToList().FindAll(Function(slot) slot.DayOfWeek <> DaySlotDetail.DayOfWeek)
                item.IsSelected = False
            Next
        End If
        If DaySlotDetail IsNot Nothing Then
            ' The header is built from the weekday's name, for example "Monday - Specific
            ' Settings".
            m_DaySpecificSettingHeader = DaySlotDetail.DayOfWeek.ToString + " - Specific Settings"
        End If

        ' The fields are set directly, which bypasses the setters' exclusion rule, so every newly
        ' chosen day starts with both apply-to-all options off.
        m_IsApplyAllWorkingDays = False
        m_IsApplyAll = False
        RaisePropertyChanged(New String() {"IsApplyAllWorkingDays", "IsApplyAll"})
        RaisePropertyChanged(New String() {"DaySpecificTimeSlots", "DaySpecificSettingsHeader", "IsAnyWeekDaySelected"})
    End Sub
#End Region
    Private Sub GetTemplateTitle()
        ' A day template gets the available-hours header and a template with neither section
        ' expanded gets the day-specific header. A week template keeps its current header until a
        ' weekday is chosen.
        If (Me.ManageTemplateList.IsDayTemplate) Then
            m_DaySpecificSettingHeader = StringTable.Appointment.Templates.AssetTemplate.TemplateDetails.AvailableHoursTitle
        ElseIf (Me.ManageTemplateList.IsWeekTemplate) Then
        Else
            m_DaySpecificSettingHeader = StringTable.Appointment.Templates.AssetTemplate.TemplateDetails.DaySpecificSettingsTitle
        End If
        m_SelectedTemplateTitle = String.Format(StringTable.Appointment.Templates.AssetTemplate.TemplateDetails.TemplateTitle,
                                               AppointmentTemplateDurationType.ToString())
        ' CurrentTemplateType is refreshed here from the list's expansion state, so this must run
        ' whenever a new template's type is set.
        CurrentTemplateType = CType(GetCurrentTemplateType(), Model.AppointmentModule.AppointmentTemplateDurationType)

        RaisePropertyChanged(New String() {"SelectedTemplateTitle", "DaySpecificSettingsHeader"})
    End Sub

    Private Sub LoadWeekTimeSlots(TimeSlots As List(Of AssetTemplateTimeSlot))
        Dim MondayTimeSlots As New List(Of AssetTemplateTimeSlot)
        Dim TuesdayTimeSlots As New List(Of AssetTemplateTimeSlot)
        Dim WednesdayTimeSlots As New List(Of AssetTemplateTimeSlot)
        Dim ThursdayTimeSlots As New List(Of AssetTemplateTimeSlot)
        Dim FridayTimeSlots As New List(Of AssetTemplateTimeSlot)
        Dim SaturdayTimeSlots As New List(Of AssetTemplateTimeSlot)
        Dim SundayTimeSlots As New List(Of AssetTemplateTimeSlot)

        ' The filters use the weekday numbering of System.DayOfWeek, where Sunday is 0 and Monday
        ' is 1, while the rows are built in order from Monday to Sunday.
        MondayTimeSlots = (From _TS In TimeSlots Where _TS.DayOfWeek = 1 Select _TS).ToList()
        TuesdayTimeSlots = (From _TS In TimeSlots Where _TS.DayOfWeek = 2 Select _TS).ToList()
        WednesdayTimeSlots = (From _TS In TimeSlots Where _TS.DayOfWeek = 3 Select _TS).ToList()
        ThursdayTimeSlots = (From _TS In TimeSlots Where _TS.DayOfWeek = 4 Select _TS).ToList()
        FridayTimeSlots = (From _TS In TimeSlots Where _TS.DayOfWeek = 5 Select _TS).ToList()
        SaturdayTimeSlots = (From _TS In TimeSlots Where _TS.DayOfWeek = 6 Select _TS).ToList()
        SundayTimeSlots = (From _TS In TimeSlots Where _TS.DayOfWeek = 0 Select _TS).ToList()

        Dim dList As New ObservableCollection(Of TemplateDayInfo)

        dList.Add(WireCurrentChangedEventHandler(New TemplateDayInfo(MondayTimeSlots) With {.DayOfWeek = DayOfWeek.Monday}))
        dList.Add(WireCurrentChangedEventHandler(New TemplateDayInfo(TuesdayTimeSlots) With {.DayOfWeek = DayOfWeek.Tuesday}))
        dList.Add(WireCurrentChangedEventHandler(New TemplateDayInfo(WednesdayTimeSlots) With {.DayOfWeek = DayOfWeek.Wednesday}))
        dList.Add(WireCurrentChangedEventHandler(New TemplateDayInfo(ThursdayTimeSlots) With {.DayOfWeek = DayOfWeek.Thursday}))
        dList.Add(WireCurrentChangedEventHandler(New TemplateDayInfo(FridayTimeSlots) With {.DayOfWeek = DayOfWeek.Friday}))
        dList.Add(WireCurrentChangedEventHandler(New TemplateDayInfo(SaturdayTimeSlots) With {.DayOfWeek = DayOfWeek.Saturday}))
        dList.Add(WireCurrentChangedEventHandler(New TemplateDayInfo(SundayTimeSlots) With {.DayOfWeek = DayOfWeek.Sunday}))

        For Each _Item In dList
            AddHandler _Item.OnSelectedDayChanged, AddressOf OnCurrentDayChanged
            AddHandler _Item.OnDayUnSelected, AddressOf OnWeekDayUnSelected
        Next

        ' Replacing the apply options raises its change, so the weekday grid is rebuilt with empty
        ' selections.
        AssetTemplateApplyOptions = New AppointmentModule.TemplateWeekDetails(dList)

    End Sub
    Private Sub OnWeekDayUnSelected()
        ' Lets bindings re-read IsAnyWeekDaySelected when a day row is deselected from the grid.
        RaisePropertyChanged("IsAnyWeekDaySelected")
    End Sub
    Private Function WireCurrentChangedEventHandler(DayTimeslotDetail As TemplateDayInfo) As TemplateDayInfo
        ' Returns the same object so that the handler can be wired inside the Add calls in
        ' LoadWeekTimeSlots.
        AddHandler DayTimeslotDetail.OnSelectedDayChanged, AddressOf OnCurrentDayChanged
        Return DayTimeslotDetail
    End Function
    Private Sub InitializeNewAssetTemplate()
        IsNewTemplate = True
        ClearAllValidationErrors()
        Dim template As New Model.AssetTemplate
        ' A new template belongs to the current clinic, starts enabled, and takes its type from
        ' the section now expanded.
        template.ClinicID = Me.ClinicID
        template.IsEnabled = True
        template.AppointmentTemplateDurationTypeID = GetCurrentTemplateType()
        SelectedTemplate = template
        DaySpecificTimeSlots.Clear()
        ' The save buffer is emptied so that week slots from the previous template cannot be
        ' written into the new one.
        m_AssetTemplateTimeSlot = New List(Of Model.AssetTemplateTimeSlot)
        Me.Assets = New ObservableCollection(Of Object)(GetAssets())
        ' Setting Nothing makes the SelectedAssets getter create a new collection with its handler
        ' on the next read.
        Me.SelectedAssets = Nothing

        GetTemplateTitle()
        Select Case GetCurrentTemplateType()
            Case 1
            Case 2
                ' A week template gets seven empty weekday rows; a day template needs only the
                ' empty editor.
                LoadWeekTimeSlots(New List(Of AssetTemplateTimeSlot))
        End Select
        PageIsDirty = False
        ' Clearing the list selection may raise the list's selection event.
        ' LoadSelectedAssetTemplate does nothing when the selection is empty, and PageIsDirty is
        ' set False on both sides of this call.
        m_ManageTemplateList.SelectedTemplate = Nothing
        PageIsDirty = False
        RaisePropertyChanged()
    End Sub

    ''' <summary>
    ''' Param must be a MatrixGridColumnHeaderItem. That day's slots are removed from the model, from
    ''' the week slots waiting for save and from the weekday row.
    ''' </summary>
    Private Sub OnClearSelectedWeekDayData(ByVal Param As Object)
        'Clear all aval hours settings from Model as well.
        If ((Not m_SelectedTemplate Is Nothing) AndAlso (Not m_SelectedTemplate.TimeSlots Is Nothing)) Then
            Dim _Day As AppointmentModule.DayHeader = CType(Param, MatrixGridColumnHeaderItem).ColumnHeader
            ' Removing the day from both the template's own list and the save buffer keeps the
            ' day's slots out of the next save, whichever list ContinueSave takes them from.
            m_SelectedTemplate.TimeSlots.RemoveAll(Function(_TS) _TS.DayOfWeek.HasValue AndAlso _TS.DayOfWeek.Value = _Day.DayOfWeek)
            m_AssetTemplateTimeSlot.RemoveAll(Function(_TS) _TS.DayOfWeek.HasValue AndAlso _TS.DayOfWeek.Value = _Day.DayOfWeek)
            ' Single throws unless exactly one weekday row matches the header's day.
            Dim DaySettings As TemplateDayInfo = AssetTemplateApplyOptions.TimeSlots.Where(Function(_DayInfo) _DayInfo.DayOfWeek = _Day.DayOfWeek).Single()
            If DaySettings IsNot Nothing Then
                DaySettings.AssetTimeSlots.Clear()
                DaySettings.TemplateDayInfoDetails.Clear()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Validation to see if Time slots date range is selected or selection is all days
    ''' 
    ''' </summary>
    ''' <param name="OnApply">If ApplyCommand OnApply/ApplyCancel is clicked for selection validation</param>
    ''' <returns></returns>
    Private Function ValidateAssetTemplateTimeSlotsOnSaveOrOnApply(OnApply As Boolean) As Boolean
        Dim flag As Boolean = True
        ClearValidationErrors("DaySpecificTimeSlots")
        If DaySpecificTimeSlots.Count = 0 Then
            ' With an empty editor, a day template always fails, because it has no other source of
            ' slots.
            If CurrentTemplateType = Model.AppointmentModule.AppointmentTemplateDurationType.Day Then
                AddValidationError("DaySpecificTimeSlots", StringTable.Appointment.Templates.AssetTemplate.ValidationErrorMessages.TimeSlotsRequired, MessageType.Erratum)
                flag = False
            ElseIf CurrentTemplateType = Model.AppointmentModule.AppointmentTemplateDurationType.Week Then
                ' Applying an empty editor is allowed, which clears the target days.
                If OnApply Then
                    flag = True
                Else
                    ' At save, an empty editor on a week template passes when any weekday row has
                    ' slots. For example, slots only on Tuesday pass even while Friday is open and
                    ' empty.
                    flag = AssetTemplateApplyOptions.TimeSlots.Any(Function(DaySlots) DaySlots.AssetTimeSlots.Count <> 0)
                    If (Not flag) Then
                        AddValidationError("DaySpecificTimeSlots", StringTable.Appointment.Templates.AssetTemplate.ValidationErrorMessages.TimeSlotsRequired, MessageType.Erratum)
                    End If
                End If
            End If
        Else
            ' With rows in the editor, only those rows are checked, and all their messages are
            ' joined into one error, one per line.
            Dim errorString As List(Of String) = ValidateCurrentDay()
            If (errorString.Count <> 0) Then
                AddValidationError("DaySpecificTimeSlots", String.Join(ControlChars.NewLine, errorString.ToList()), MessageType.Erratum)
                flag = False
            End If
        End If
        Return flag
    End Function

    Private Function ValidateCurrentDay() As List(Of String)

        Dim errorString As New List(Of String)

        Dim recCount As Integer = DaySpecificTimeSlots.Count
        ' One row is checked on its own, while two or more are also compared with each other in
        ' pairs.
        If recCount = 1 Then
            errorString = ValidateCurrentRow(DaySpecificTimeSlots(0))
        Else
            errorString = ValidateDayTimeSlots(DaySpecificTimeSlots.ToList())
        End If
        Return errorString
    End Function

    Private Function ValidateCurrentRow(CurrentRow As ViewModel.AssetTemplateTimeSlot) As List(Of String)
        Dim _ErrorList As New List(Of String)

        With CurrentRow
            If (.StartTime Is Nothing) Then
                _ErrorList.Add(StringTable.Appointment.Templates.AssetTemplate.ValidationErrorMessages.InvalidStartTime)
            End If
            If (.EndTime Is Nothing) Then
                _ErrorList.Add(StringTable.Appointment.Templates.AssetTemplate.ValidationErrorMessages.InvalidEndTime)
            End If

            ' The order check runs only when both times are present and the end is not zero ticks.
            ' For example, a start of 10:00 with an end of 09:00 is an error, but an end of
            ' exactly 00:00 is not compared.
            If _ErrorList.Count = 0 AndAlso .EndTime IsNot Nothing AndAlso .EndTime.Value.Ticks > 0 AndAlso .StartTime >= .EndTime Then
                _ErrorList.Add(String.Format(StringTable.Appointment.Templates.AssetTemplate.ValidationErrorMessages.StartTimeEqualOrLaterThanEndTime, .EndTimeString))
            End If
        End With
        Return _ErrorList
    End Function
    Private Function ValidateDayTimeSlots(timeslots As List(Of ViewModel.AssetTemplateTimeSlot)) As List(Of String)
        Dim _ErrorList As New List(Of String)
        ' Each row except the last is compared with every row after it. For example, 3 rows give
        ' the pairs (0,1), (0,2) and (1,2).
        For Index As Integer = 0 To timeslots.Count - 2
            Dim valItem As AssetTemplateTimeSlot = timeslots.Item(Index)
            _ErrorList.AddRange(ValidateCurrentRow(valItem))
            ' The check uses the total error count, so once any error exists, later pairs are only
            ' validated row by row and no further overlaps are reported.
            If (_ErrorList.Count = 0) Then
                For nextItems As Integer = Index + 1 To timeslots.Count - 1
                    _ErrorList.AddRange(ValidateCurrentRow(timeslots.Item(nextItems)))
                    If (_ErrorList.Count = 0) Then
                        ' The bounds are inclusive. Slots of 09:00–12:00 and 12:00–14:00 conflict
                        ' because the second starts exactly where the first ends.
                        If timeslots.Item(nextItems).StartTime IsNot Nothing AndAlso timeslots.Item(nextItems).StartTime >= valItem.StartTime AndAlso timeslots.Item(nextItems).StartTime <= valItem.EndTime Then
                            _ErrorList.Add(String.Format(StringTable.Appointment.Templates.AssetTemplate.ValidationErrorMessages.StartTimeConflict, valItem.StartTimeString, valItem.EndTimeString))
                        End If
                        ' This check catches a later row that starts earlier but ends inside the
                        ' first. For example, 11:00–13:00 followed by 09:00–12:00 reports an end
                        ' conflict.
                        If timeslots.Item(nextItems).EndTime IsNot Nothing AndAlso timeslots.Item(nextItems).EndTime >= valItem.StartTime AndAlso timeslots.Item(nextItems).EndTime <= valItem.EndTime Then
                            _ErrorList.Add(String.Format(StringTable.Appointment.Templates.AssetTemplate.ValidationErrorMessages.EndTimeConflict, valItem.StartTimeString, valItem.EndTimeString))
                        End If
                        ' The containment checks run only when the start and end checks found
                        ' nothing, so each pair reports at most the kind of overlap it was first
                        ' caught by.
                        If (_ErrorList.Count = 0) AndAlso timeslots.Item(nextItems).StartTime IsNot Nothing AndAlso timeslots.Item(nextItems).EndTime IsNot Nothing Then
                            If timeslots.Item(nextItems).StartTime <= valItem.StartTime AndAlso timeslots.Item(nextItems).EndTime >= valItem.EndTime Then
                                _ErrorList.Add(String.Format(StringTable.Appointment.Templates.AssetTemplate.ValidationErrorMessages.OverlapHoursConflict, timeslots.Item(nextItems).StartTime, timeslots.Item(nextItems).EndTime, valItem.StartTimeString, valItem.EndTimeString))
                            End If
                            If timeslots.Item(nextItems).StartTime >= valItem.StartTime AndAlso timeslots.Item(nextItems).EndTime <= valItem.EndTime Then
                                _ErrorList.Add(String.Format(StringTable.Appointment.Templates.AssetTemplate.ValidationErrorMessages.BetweenHoursConflict, timeslots.Item(nextItems).StartTime, timeslots.Item(nextItems).EndTime, valItem.StartTimeString, valItem.EndTimeString))
                            End If

                        End If
                    End If
                Next
            End If
        Next
        Return _ErrorList
    End Function

#End Region
#Region "Binding Commands"


    Public ReadOnly Property BPSaveCommand() As System.Windows.Input.ICommand
        Get
            ' A new command is created on each read. Save is enabled only when SecurityManager
            ' grants update access for the code shared by the editing commands.
            Return New RelayCommand(AddressOf OnSave, Function() SecurityManager.HasUpdateAccess(30007, True))
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            ' Cancel has no access check, so it is always available.
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Public ReadOnly Property AddCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnAdd, Function() SecurityManager.HasUpdateAccess(30007, True))
        End Get
    End Property
    Public ReadOnly Property DeleteTimeSlotDetailCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnDeleteTimeSlotDetailCommand, Function() SecurityManager.HasUpdateAccess(30007, True))
        End Get
    End Property
    Public ReadOnly Property ApplyCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnApply, Function() SecurityManager.HasUpdateAccess(30007, True))
        End Get
    End Property
    Public ReadOnly Property ApplyCancelCommand() As System.Windows.Input.ICommand
        Get
            ' Dismissing the day editor has no access check, since it writes nothing by itself.
            Return New RelayCommand(AddressOf OnApplyCancelCommand)
        End Get
    End Property
    Public ReadOnly Property ClearSelectedWeekDayDataCommand() As System.Windows.Input.ICommand
        Get
            ' Clearing a weekday needs the same update access as Save and Apply, because it
            ' removes slots that the next save would otherwise write.
            Return New RelayCommand(AddressOf OnClearSelectedWeekDayData, Function() SecurityManager.HasUpdateAccess(30007, True))
        End Get
    End Property
#End Region

End Class
