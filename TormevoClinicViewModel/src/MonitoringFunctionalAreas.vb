' A view model for a screen that maintains monitoring functional areas and the monitoring tasks
' grouped under each one. It loads the active areas once at construction. Picking an area copies
' its name, description and task list from the model into editable fields. Tasks are added, edited
' and removed in an in-memory list, which Save sends to the model together with the area.
' Selection setters raise events that this class handles itself, and a PageIsDirty flag decides
' whether switching areas or cancelling first asks the user to discard changes. Commands are
' exposed as RelayCommand instances, and most of them are gated on update access.
Option Explicit On

Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Linq
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model
Imports Tormevo.Common


''' <summary>
''' Implements ISavable through Validate and Save. Programmatic resets write backing fields directly
''' and raise change notifications by hand, so they skip the public setters' validation and dirty
''' marking.
''' </summary>
Public Class MonitoringFunctionalAreas : Inherits ViewModelBase : Implements ISavable

    ''' <summary>
    ''' The handlers are attached before loading. From then on, every assignment through
    ''' SelectedFunctionalArea or SelectedMonitoringTask runs the matching handler synchronously,
    ''' inside the setter call.
    ''' </summary>
    Public Sub New()
        AddHandler SelectedMonitoringTaskChanged, AddressOf OnSelectedMonitoringTaskChanged
        AddHandler SelectedFunctionalAreaChanged, AddressOf OnSelectedFunctionalAreaChanged
        Initialize()
    End Sub

    ''' <summary>
    ''' A plain holder of ID, name and description with no behaviour of its own.
    ''' </summary>
    Public Class FunctionalAreas
        Public Sub New()
        End Sub

        Private m_ID As Integer
        Public Property ID() As Integer
            Get
                Return m_ID
            End Get
            Set(value As Integer)
                m_ID = value
            End Set
        End Property

        Private m_Name As String
        Public Property Name() As String
            Get
                Return m_Name
            End Get
            Set(value As String)
                m_Name = value
            End Set
        End Property

        Private m_Description As String
        Public Property Description() As String
            Get
                Return m_Description
            End Get
            Set(value As String)
                m_Description = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A plain holder of ID, name and description with no behaviour of its own.
    ''' </summary>
    Public Class MonitoringTask
        Public Sub New()
        End Sub

        Private m_ID As Integer
        Public Property ID() As Integer
            Get
                Return m_ID
            End Get
            Set(value As Integer)
                m_ID = value
            End Set
        End Property

        Private m_Name As String
        Public Property Name() As String
            Get
                Return m_Name
            End Get
            Set(value As String)
                m_Name = value
            End Set
        End Property

        Private m_Description As String
        Public Property Description() As String
            Get
                Return m_Description
            End Get
            Set(value As String)
                m_Description = value
            End Set
        End Property
    End Class

    Private m_FunctionalAreaName As String
    Private m_FunctionalAreaDescription As String

    ''' <summary>
    ''' Each assignment, as from a bound text box, re-runs name validation and marks the page dirty.
    ''' Because validation clears all errors first, this also wipes any pending task-name error.
    ''' </summary>
    Public Property FunctionalAreaName() As String
        Get
            Return m_FunctionalAreaName
        End Get
        Set(value As String)
            m_FunctionalAreaName = value
            ValidateFunctionalAreaName()
            PageIsDirty = True
            RaisePropertyChanged("FunctionalAreaName")
        End Set
    End Property

    Public Property FunctionalAreaDescription() As String
        Get
            Return m_FunctionalAreaDescription
        End Get
        Set(value As String)
            m_FunctionalAreaDescription = value
            PageIsDirty = True
            RaisePropertyChanged("FunctionalAreaDescription")
        End Set
    End Property

    ''' <summary>
    ''' Initialize replaces this with only the active areas. Save appends newly created areas here,
    ''' and a successful delete removes them.
    ''' </summary>
    Private m_FunctionalAreaList As New ObservableCollection(Of MonitoringFunctionalArea)
    Public Property FunctionalAreaList() As ObservableCollection(Of MonitoringFunctionalArea)
        Get
            Return m_FunctionalAreaList
        End Get
        Set(value As ObservableCollection(Of MonitoringFunctionalArea))
            m_FunctionalAreaList = value
            PageIsDirty = True
            RaisePropertyChanged("FunctionalAreaList")
        End Set
    End Property

    Private m_MonitoringTaskName As String
    Private m_MonitoringTaskDescription As String
    ''' <summary>
    ''' Stays Nothing until an area is loaded or a first task is added. OnAddFunctionalArea sets it
    ''' back to Nothing, and Save treats Nothing as an empty task list.
    ''' </summary>
    Private m_MonitoringTaskList As ObservableCollection(Of ClinicMonitoringTask)

    Public Property MonitoringTaskName() As String
        Get
            Return m_MonitoringTaskName
        End Get
        Set(value As String)
            m_MonitoringTaskName = value
            ValidateMonitoringTaskName()
            PageIsDirty = True
            RaisePropertyChanged("MonitoringTaskName")
        End Set
    End Property


    Public Property MonitoringTaskDescription() As String
        Get
            Return m_MonitoringTaskDescription
        End Get
        Set(value As String)
            m_MonitoringTaskDescription = value
            PageIsDirty = True
            RaisePropertyChanged("MonitoringTaskDescription")
        End Set
    End Property

    ''' <summary>
    ''' Internal code writes m_MonitoringTaskList directly, so only external assignments through
    ''' this setter mark the page dirty.
    ''' </summary>
    Public Property MonitoringTaskList() As ObservableCollection(Of ClinicMonitoringTask)
        Get
            Return m_MonitoringTaskList
        End Get
        Set(value As ObservableCollection(Of ClinicMonitoringTask))
            m_MonitoringTaskList = value
            PageIsDirty = True
            RaisePropertyChanged("MonitoringTaskList")
        End Set
    End Property

    Private m_SelectedFunctionalArea As MonitoringFunctionalArea

    Private _Msg As StatusMessageEventArgs

    ''' <summary>
    ''' The selection that was current before the last assignment through SelectedFunctionalArea.
    ''' OnSelectedFunctionalAreaChanged uses it to roll back when the user keeps unsaved changes.
    ''' </summary>
    Private m_PreviousSelectedFunctionalArea As MonitoringFunctionalArea
    Public Property PreviousSelectedFunctionalArea() As MonitoringFunctionalArea
        Get
            Return m_PreviousSelectedFunctionalArea
        End Get
        Set(value As MonitoringFunctionalArea)
            m_PreviousSelectedFunctionalArea = value
            RaisePropertyChanged("PreviousSelectedFunctionalArea")
        End Set
    End Property

    ''' <summary>
    ''' The previous value is recorded before the new one is stored, and the event is raised last.
    ''' The handler therefore already sees the new area, and can restore the old one if the change
    ''' is refused.
    ''' </summary>
    Public Property SelectedFunctionalArea() As MonitoringFunctionalArea
        Get
            Return m_SelectedFunctionalArea
        End Get
        Set(value As MonitoringFunctionalArea)
            m_PreviousSelectedFunctionalArea = m_SelectedFunctionalArea
            m_SelectedFunctionalArea = value
            RaisePropertyChanged("SelectedFunctionalArea", "PreviousSelectedFunctionalArea")
            RaiseEvent SelectedFunctionalAreaChanged()
        End Set
    End Property

    Private m_SelectedMonitoringTask As ClinicMonitoringTask
    ''' <summary>
    ''' The handler acts only on a non-Nothing task, so clearing the selection through this setter
    ''' leaves the edit fields untouched.
    ''' </summary>
    Public Property SelectedMonitoringTask() As ClinicMonitoringTask
        Get
            Return m_SelectedMonitoringTask
        End Get
        Set(value As ClinicMonitoringTask)
            m_SelectedMonitoringTask = value
            RaisePropertyChanged("SelectedMonitoringTask")
            RaiseEvent SelectedMonitoringTaskChanged()
        End Set
    End Property

    ''' <summary>
    ''' Besides being the button caption, this text acts as the mode switch.
    ''' ValidateMonitoringTaskName and OnAddMonitoringTask compare it with the literal "Add" to
    ''' choose between appending a new task and editing the selected one.
    ''' </summary>
    Private m_AddorUpdateBtn As String
    Public Property AddorUpdateBtn() As String
        Get
            Return m_AddorUpdateBtn
        End Get
        Set(value As String)
            m_AddorUpdateBtn = value
            RaisePropertyChanged("AddorUpdateBtn")
        End Set
    End Property

    Private m_AddorUpdateBtnToolTip As String
    Public Property AddorUpdateBtnToolTip() As String
        Get
            Return m_AddorUpdateBtnToolTip
        End Get
        Set(value As String)
            m_AddorUpdateBtnToolTip = value
            RaisePropertyChanged("AddorUpdateBtnToolTip")
        End Set
    End Property

    ''' <summary>
    ''' The setter raises no notification. Handlers that write m_IsMonitoringTaskInAddMode raise
    ''' "IsMonitoringTaskInAddMode" themselves.
    ''' </summary>
    Private m_IsMonitoringTaskInAddMode As Boolean
    Public Property IsMonitoringTaskInAddMode() As Boolean
        Get
            Return m_IsMonitoringTaskInAddMode
        End Get
        Set(value As Boolean)
            m_IsMonitoringTaskInAddMode = value
        End Set
    End Property

    ''' <summary>
    ''' GetValueOrDefault makes an area whose IsActive is null count as inactive, so it is left out.
    ''' Only fields are written here, so PageIsDirty is not touched during construction.
    ''' </summary>
    Private Sub Initialize()
        m_FunctionalAreaList = New ObservableCollection(Of MonitoringFunctionalArea)(Model.LocalAgencyMonitoring.GetAllMonitoringFunctionalAreas().Where(Function(_fa) _fa.IsActive.GetValueOrDefault))
        m_AddorUpdateBtn = "Add"
        m_IsMonitoringTaskInAddMode = True
        HelpLink = Help.Maintain_Functional_Areas
    End Sub

    ''' <summary>
    ''' Checks run in order: dirty flag, then Validate, then Save. A validation failure posts no
    ''' status message, because Validate has already shown the error summary. Only a successful save
    ''' clears PageIsDirty.
    ''' </summary>
    Private Sub OnSave(param As Object)
        If PageIsDirty Then
            If Validate() Then
                If Save() Then
                    PageIsDirty = False
                    _Msg = New StatusMessageEventArgs(StringTable.Operations.MonitoringFunctionalAreas.InformationalMessages.FunctionalAreaSaved, StatusMessageTypeEnum.Informational)
                    EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent).Publish(_Msg)
                Else
                    _Msg = New StatusMessageEventArgs(StringTable.Operations.MonitoringFunctionalAreas.InformationalMessages.FunctionalAreaNotSaved, StatusMessageTypeEnum.Informational)
                    EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent).Publish(_Msg)
                End If
            End If
        Else
            _Msg = New StatusMessageEventArgs("There is nothing new to save.", StatusMessageTypeEnum.Informational)
            EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent).Publish(_Msg)
        End If

    End Sub

    ''' <summary>
    ''' Only the functional area name is checked here, because task names are validated as they are
    ''' typed and added. IsValid from the base class is read after ValidateFunctionalAreaName has
    ''' cleared and rebuilt the errors.
    ''' </summary>
    Public Function Validate() As Boolean Implements ISavable.Validate
        ValidateFunctionalAreaName()
        IsValidationErrorSummaryVisible = Not IsValid
        Return IsValid
    End Function

    ''' <summary>
    ''' Success means the model returned an id greater than zero. For example, a return of 0 gives
    ''' False, so OnSave posts the not-saved message and the page stays dirty.
    ''' </summary>
    Public Function Save() As Boolean Implements ISavable.Save
        Dim _id As Integer
        Dim _tasklist As List(Of ClinicMonitoringTask)
        ' Every task in the list is flagged active before it is sent. The copy is a new List, but
        ' it holds the same task objects the view shows.
        If MonitoringTaskList IsNot Nothing Then
            _tasklist = New List(Of ClinicMonitoringTask)(MonitoringTaskList)
            For Each _mt As ClinicMonitoringTask In _tasklist
                _mt.IsActive = True
            Next
        Else
            _tasklist = New List(Of ClinicMonitoringTask)
        End If


        ' The selected area's name and description are overwritten before the model call, so the
        ' entry in FunctionalAreaList reflects the edit straight away.
        If SelectedFunctionalArea IsNot Nothing Then
            SelectedFunctionalArea.Name = m_FunctionalAreaName
            SelectedFunctionalArea.Description = m_FunctionalAreaDescription
            _id = Model.LocalAgencyMonitoring.AddOrUpdateMonitoringFunctionalArea(SelectedFunctionalArea, _tasklist)
        Else
            ' A new area is marked active, which matches the IsActive filter that Initialize
            ' applies on a later load. It receives the id the model returned.
            Dim _maf As New MonitoringFunctionalArea
            _maf.Name = m_FunctionalAreaName
            _maf.IsActive = True
            _maf.Description = m_FunctionalAreaDescription
            _id = Model.LocalAgencyMonitoring.AddOrUpdateMonitoringFunctionalArea(_maf, _tasklist)
            _maf.ID = _id
            m_FunctionalAreaList.Add(_maf)
            RaisePropertyChanged("FunctionalAreaList")

            ' Last is the area just appended. Writing the backing field instead of the property
            ' avoids OnSelectedFunctionalAreaChanged, which would otherwise reload the task list
            ' from the model or prompt about dirty changes.
            m_SelectedFunctionalArea = FunctionalAreaList.Last
            RaisePropertyChanged("SelectedFunctionalArea")
        End If

        Dim ret As Boolean
        ret = False
        If _id > 0 Then
            ret = True
        End If

        Return ret


    End Function

    ''' <summary>
    ''' Returns the number of errors found, 0 or 1. Names are compared after removing spaces,
    ''' trimming and lowercasing. For example, " Intake Review " and "intakereview" both become
    ''' "intakereview", and a name made only of spaces becomes "" and is reported as empty.
    ''' </summary>
    Private Function ValidateFunctionalAreaName() As Integer
        ClearAllValidationErrors()

        Dim _validationErrorCount As Integer = 0


        If String.IsNullOrEmpty(m_FunctionalAreaName) Then
            AddValidationError("Functional Area Name", StringTable.Operations.MonitoringFunctionalAreas.ValidationErrorMessages.FunctionalAreaEmpty, MessageType.Erratum)
            _validationErrorCount += 1
        Else

            Dim _name As String = Trim(m_FunctionalAreaName.Replace(" ", "")).ToLower

            If _name.Length <= 0 Then
                AddValidationError("Functional Area Name", StringTable.Operations.MonitoringFunctionalAreas.ValidationErrorMessages.FunctionalAreaEmpty, MessageType.Erratum)
                _validationErrorCount += 1
            Else

                ' The duplicate check runs only when no area is selected, that is, while a new
                ' area is being entered.
                If FunctionalAreaList IsNot Nothing Then
                    If SelectedFunctionalArea Is Nothing Then
                        Dim _mfa As MonitoringFunctionalArea = m_FunctionalAreaList.Where(Function(_fa) Trim(_fa.Name.Replace(" ", "")).ToLower = _name).SingleOrDefault

                        If _mfa IsNot Nothing Then
                            AddValidationError("Functional Area Name", StringTable.Operations.MonitoringFunctionalAreas.ValidationErrorMessages.FunctionalAreaExists, MessageType.Erratum)
                            _validationErrorCount += 1
                        End If

                    End If
                End If


            End If
        End If
        IsValidationErrorSummaryVisible = Not IsValid
        Return _validationErrorCount

    End Function

    ''' <summary>
    ''' Uses the same space-stripping, lowercase comparison as the area name. It runs whenever
    ''' MonitoringTaskName is assigned, and again inside OnAddMonitoringTask, where a result of 0
    ''' allows the add or update to proceed.
    ''' </summary>
    Private Function ValidateMonitoringTaskName() As Integer
        ClearAllValidationErrors()

        Dim _validationErrorCount As Integer = 0

        If String.IsNullOrEmpty(m_MonitoringTaskName) Then
            AddValidationError("Monitoring Task Name", StringTable.Operations.MonitoringFunctionalAreas.ValidationErrorMessages.MonitorTaskNameEmpty, MessageType.Erratum)
            _validationErrorCount += 1
        Else

            Dim _name As String = Trim(m_MonitoringTaskName.Replace(" ", "")).ToLower

            If _name.Length <= 0 Then
                AddValidationError("Monitoring Task Name", StringTable.Operations.MonitoringFunctionalAreas.ValidationErrorMessages.MonitorTaskNameEmpty, MessageType.Erratum)
                _validationErrorCount += 1
            Else

                ' Duplicates are sought only in Add mode. In Update mode, a task keeps its own
                ' name without being reported as already existing.
                If m_AddorUpdateBtn = "Add" Then
                    If MonitoringTaskList IsNot Nothing Then
                        Dim _mtl As ClinicMonitoringTask = m_MonitoringTaskList.Where(Function(_tl) Trim(_tl.Name.Replace(" ", "")).ToLower = _name).SingleOrDefault

                        If _mtl IsNot Nothing Then
                            AddValidationError("Monitoring Task Name", StringTable.Operations.MonitoringFunctionalAreas.ValidationErrorMessages.MonitorTaskNameExists, MessageType.Erratum)
                            _validationErrorCount += 1
                        End If

                    End If
                End If

            End If
        End If
        IsValidationErrorSummaryVisible = Not IsValid
        Return _validationErrorCount

    End Function

#Region " Button Commands "
    ''' <summary>
    ''' Clears the form for a new area. With m_SelectedFunctionalArea set to Nothing, the next Save
    ''' creates an area instead of updating one. Fields are written directly, so no validation runs
    ''' and PageIsDirty keeps its current value.
    ''' </summary>
    Private Sub OnAddFunctionalArea(Param As Object)
        m_SelectedFunctionalArea = Nothing

        m_FunctionalAreaDescription = ""
        m_FunctionalAreaName = ""
        m_MonitoringTaskName = ""
        m_MonitoringTaskDescription = ""

        m_MonitoringTaskList = Nothing


        m_IsMonitoringTaskInAddMode = True
        m_AddorUpdateBtn = "Add"
        m_SelectedMonitoringTask = Nothing

        ' The single argument-less notification stands in for all the resets above.
        RaisePropertyChanged()
    End Sub

    ''' <summary>
    ''' Changes only the in-memory list. Nothing reaches the model until Save, except deletions of
    ''' stored tasks. Validation runs first, and any non-zero error count stops the whole step.
    ''' </summary>
    Private Sub OnAddMonitoringTask(Param As Object)
        If ValidateMonitoringTaskName() <= 0 Then
            If m_AddorUpdateBtn = "Add" Then
                ' The list is created on first use, because it is Nothing for a new area.
                If m_MonitoringTaskList Is Nothing Then
                    m_MonitoringTaskList = New ObservableCollection(Of ClinicMonitoringTask)
                End If
                ' A new task starts with no id assigned here. OnDeleteMonitoringTask relies on
                ' that and removes such tasks only from memory.
                Dim _mtsk As New ClinicMonitoringTask()
                _mtsk.Name = m_MonitoringTaskName
                _mtsk.Description = m_MonitoringTaskDescription

                m_MonitoringTaskList.Add(_mtsk)

                m_MonitoringTaskName = ""
                m_MonitoringTaskDescription = ""

                m_IsMonitoringTaskInAddMode = True
                m_SelectedMonitoringTask = Nothing

                RaisePropertyChanged("MonitoringTaskName", "MonitoringTaskDescription", "MonitoringTaskList")

            Else ' update

                ' Update mode is entered only through OnSelectedMonitoringTaskChanged with a
                ' non-Nothing task, so m_SelectedMonitoringTask is set here. The task object in
                ' the list is edited in place.
                m_SelectedMonitoringTask.Name = m_MonitoringTaskName
                m_SelectedMonitoringTask.Description = m_MonitoringTaskDescription

                m_MonitoringTaskName = ""
                m_MonitoringTaskDescription = ""

                m_IsMonitoringTaskInAddMode = True
                m_SelectedMonitoringTask = Nothing
                m_AddorUpdateBtn = "Add"

                ' Copying into a fresh collection and raising MonitoringTaskList gives the
                ' bindings a new instance. The list is then re-read, showing the edited name and
                ' description.
                Dim lst As New ObservableCollection(Of ClinicMonitoringTask)(m_MonitoringTaskList)
                m_MonitoringTaskList = New ObservableCollection(Of ClinicMonitoringTask)(lst)

                RaisePropertyChanged("MonitoringTaskList")

                RaisePropertyChanged("MonitoringTaskName", "MonitoringTaskDescription", "SelectedMonitoringTask")

            End If
        End If


    End Sub

    Private Sub OnSaveFunctionalArea(Param As Object)

    End Sub

    Private Sub OnSaveMonitoringTask(Param As Object)

    End Sub

    ''' <summary>
    ''' Returns the task editor to Add mode with empty fields. The selection is cleared through the
    ''' field, so OnSelectedMonitoringTaskChanged does not run. OnDeleteMonitoringTask also calls
    ''' this after a delete.
    ''' </summary>
    Private Sub OnCancelMonitoringTask(param As Object)
        m_MonitoringTaskName = ""
        m_MonitoringTaskDescription = ""
        m_IsMonitoringTaskInAddMode = True
        m_SelectedMonitoringTask = New ClinicMonitoringTask
        m_AddorUpdateBtn = "Add"
        m_SelectedMonitoringTask = Nothing
        RaisePropertyChanged("MonitoringTaskDescription", "MonitoringTaskName", "IsMonitoringTaskInAddMode", "AddorUpdateBtn", "SelectedMonitoringTask")

    End Sub

    Private Sub OnCancelFunctionalArea(Param As Object)

    End Sub

    ''' <summary>
    ''' Copies the picked task into the edit fields through their backing fields. Picking a row
    ''' therefore neither runs name validation nor marks the page dirty. The button text switches to
    ''' "Update".
    ''' </summary>
    Private Sub OnSelectedMonitoringTaskChanged()
        If m_SelectedMonitoringTask IsNot Nothing Then

            m_IsMonitoringTaskInAddMode = False

            m_MonitoringTaskName = SelectedMonitoringTask.Name
            m_MonitoringTaskDescription = SelectedMonitoringTask.Description

            m_AddorUpdateBtn = "Update"

            RaisePropertyChanged("MonitoringTaskDescription", "MonitoringTaskName", "IsMonitoringTaskInAddMode", "AddorUpdateBtn")
        End If
    End Sub


    ''' <summary>
    ''' Runs after the new selection has already been stored. If the page is dirty, answering No
    ''' discards the edits and loads the new area. Any other answer restores the previous area and
    ''' posts a reminder to save. A clean page loads the new area without asking.
    ''' </summary>
    Private Sub OnSelectedFunctionalAreaChanged()

        If PageIsDirty Then
            ShowMessageBox(StringTable.NavigationManager.MessageBoxPrompt.NavigateAwayAndSaveChangesMessage,
                                 StringTable.NavigationManager.MessageBoxPrompt.NavigateAwayAndSaveChangesMessageTitle,
                                 MessageBoxButton.YesNo,
                                 MessageBoxImage.Question,
                                 Sub(Args As MessageBoxButtonPressedEventArgs)
                                     If Args.Result = MessageBoxResult.No Then
                                         ' Reset the command context
                                         ClearAllValidationErrors()
                                         IsValidationErrorSummaryVisible = False
                                         If m_SelectedFunctionalArea IsNot Nothing Then
                                             m_FunctionalAreaName = SelectedFunctionalArea.Name
                                             m_FunctionalAreaDescription = SelectedFunctionalArea.Description


                                             ' The task list is reloaded from the model by area
                                             ' id, so unsaved in-memory tasks of the previous area
                                             ' are dropped.
                                             m_MonitoringTaskList = New ObservableCollection(Of ClinicMonitoringTask)(Model.LocalAgencyMonitoring.GetClinicTaskListByFunctionalArea(SelectedFunctionalArea.ID))


                                             RaisePropertyChanged("MonitoringTaskList", "FunctionalAreaName", "FunctionalAreaDescription")

                                             m_MonitoringTaskName = ""
                                             m_MonitoringTaskDescription = ""

                                             m_IsMonitoringTaskInAddMode = True

                                             m_AddorUpdateBtn = "Add"
                                             m_SelectedMonitoringTask = Nothing

                                             RaisePropertyChanged("MonitoringTaskDescription", "MonitoringTaskName", "IsMonitoringTaskInAddMode", "AddorUpdateBtn", "SelectedMonitoringTask")

                                             ' The dirty flag is cleared only after the new area's
                                             ' data has been loaded, and only when the new
                                             ' selection is not Nothing.
                                             PageIsDirty = False
                                         End If

                                     Else
                                         ' Restoring through the field keeps the setter from
                                         ' firing again, so the prompt does not repeat.
                                         ' m_PreviousSelectedFunctionalArea is left unchanged.
                                         m_SelectedFunctionalArea = m_PreviousSelectedFunctionalArea
                                         RaisePropertyChanged("SelectedFunctionalArea")
                                         PostStatusMessage(StringTable.NavigationManager.MessageBoxPrompt.SavePromptSaveNotificationMessage)
                                     End If
                                 End Sub, True)
        Else

            ' With a clean page, the same load runs without a prompt. A Nothing selection leaves
            ' the form as it is.
            If m_SelectedFunctionalArea IsNot Nothing Then
                m_FunctionalAreaName = SelectedFunctionalArea.Name
                m_FunctionalAreaDescription = SelectedFunctionalArea.Description


                m_MonitoringTaskList = New ObservableCollection(Of ClinicMonitoringTask)(Model.LocalAgencyMonitoring.GetClinicTaskListByFunctionalArea(SelectedFunctionalArea.ID))


                RaisePropertyChanged("MonitoringTaskList", "FunctionalAreaName", "FunctionalAreaDescription")

                m_MonitoringTaskName = ""
                m_MonitoringTaskDescription = ""

                m_IsMonitoringTaskInAddMode = True

                m_AddorUpdateBtn = "Add"
                m_SelectedMonitoringTask = Nothing

                RaisePropertyChanged("MonitoringTaskDescription", "MonitoringTaskName", "IsMonitoringTaskInAddMode", "AddorUpdateBtn", "SelectedMonitoringTask")
            End If

        End If

    End Sub


#Region " Cancel "
    ''' <summary>
    ''' Navigation back is requested through the event aggregator. On a dirty page, No discards the
    ''' edits and leaves, while any other answer stays on the page and posts the save reminder.
    ''' </summary>
    Private Sub OnCancel(param As Object)

        If PageIsDirty Then
            ShowMessageBox(StringTable.NavigationManager.MessageBoxPrompt.NavigateAwayAndSaveChangesMessage,
                                StringTable.NavigationManager.MessageBoxPrompt.NavigateAwayAndSaveChangesMessageTitle,
                                MessageBoxButton.YesNo,
                                MessageBoxImage.Question,
                                Sub(Args As MessageBoxButtonPressedEventArgs)
                                    If Args.Result = MessageBoxResult.No Then
                                        ' Reset the command context
                                        ClearAllValidationErrors()
                                        IsValidationErrorSummaryVisible = False
                                        PageIsDirty = False
                                        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
                                    Else
                                        PostStatusMessage(StringTable.NavigationManager.MessageBoxPrompt.SavePromptSaveNotificationMessage)
                                    End If

                                End Sub, True)
        Else
            EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
        End If

    End Sub

#End Region

#Region " Delete "

    ''' <summary>
    ''' The name is captured before the prompt, so both status messages can use it after the area is
    ''' gone. The command's CanExecute requires a selected area.
    ''' </summary>
    Private Sub OnDeleteFunctionalArea(param As Object)
        Dim FunctionalAreaName As String = SelectedFunctionalArea.Name
        ShowMessageBox("Are you sure you want to delete Functional Area - " & FunctionalAreaName & "?",
                             "Delete Functional Area",
                             MessageBoxButton.YesNo,
                             MessageBoxImage.Question,
                             Sub(Args As MessageBoxButtonPressedEventArgs)
                                 Dim success As Boolean
                                 If Args.Result = MessageBoxResult.Yes Then

                                     success = Model.LocalAgencyMonitoring.RemoveMonitoringFunctionalArea(SelectedFunctionalArea.ID)

                                     If success Then
                                         ' The area is removed from the list only when the model
                                         ' reports success. On failure, the list is left as it
                                         ' was.
                                         FunctionalAreaList.Remove(SelectedFunctionalArea)
                                         _Msg = New StatusMessageEventArgs(FunctionalAreaName & " was successfully deleted from Functional Areas", StatusMessageTypeEnum.Informational)
                                         EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent).Publish(_Msg)
                                         RaisePropertyChanged("MonitoringTaskList")
                                     Else
                                         _Msg = New StatusMessageEventArgs(FunctionalAreaName & " could not be deleted from Functional Areas", StatusMessageTypeEnum.Informational)
                                         EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent).Publish(_Msg)
                                     End If
                                 End If
                             End Sub, True)

    End Sub

    ''' <summary>
    ''' A task with an id greater than zero is removed through the model at once, without waiting
    ''' for Save. Other tasks are only taken out of the in-memory list.
    ''' </summary>
    Private Sub OnDeleteMonitoringTask(Param As Object)
        ShowMessageBox("Are you sure you want to delete this Monitoring Task?",
                              "Delete Monitoring Task",
                              MessageBoxButton.YesNo,
                              MessageBoxImage.Question,
                              Sub(Args As MessageBoxButtonPressedEventArgs)
                                  Dim _success As Boolean

                                  If Args.Result = MessageBoxResult.Yes Then
                                      _success = True
                                      If SelectedMonitoringTask.ID > 0 Then
                                          Model.LocalAgencyMonitoring.RemoveClinicTaskList(SelectedMonitoringTask.ID)
                                      End If
                                      ' A single remaining task is cleared from the list rather
                                      ' than removed by reference.
                                      If Me.m_MonitoringTaskList.Count = 1 Then
                                          Me.m_MonitoringTaskList.Clear()
                                      Else
                                          Me.m_MonitoringTaskList.Remove(SelectedMonitoringTask)
                                      End If

                                      RaisePropertyChanged("MonitoringTaskList")

                                      ' The editor is reset to Add mode with empty fields after
                                      ' the delete.
                                      OnCancelMonitoringTask(Param)
                                  End If

                              End Sub, True)

    End Sub

#End Region


#End Region

    ''' <summary>
    ''' Raised only from the two selection setters and handled by this class's own handlers, which
    ''' are wired in the constructor.
    ''' </summary>
    Public Event SelectedMonitoringTaskChanged()
    Public Event SelectedFunctionalAreaChanged()


#Region " Commands "

    ''' <summary>
    ''' Each read returns a new RelayCommand. Its CanExecute checks update access for
    ''' Privilege.Cards, and it is re-evaluated by the command, not cached here.
    ''' </summary>
    Public ReadOnly Property AddMonitoringFunctionalAreaCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnAddFunctionalArea, Function(param) SecurityManager.HasUpdateAccess(Privilege.Cards, True))
        End Get
    End Property

    Public ReadOnly Property AddMonitoringTaskCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnAddMonitoringTask, Function(param) SecurityManager.HasUpdateAccess(Privilege.Cards, True))
        End Get
    End Property

    Public ReadOnly Property SaveFunctionalAreaCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSaveFunctionalArea, Function(param) SecurityManager.HasUpdateAccess(Privilege.Cards, True))
        End Get
    End Property

    Public ReadOnly Property SaveMonitoringTaskCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSaveMonitoringTask, Function(param) SecurityManager.HasUpdateAccess(Privilege.Cards, True))
        End Get
    End Property


    ''' <summary>
    ''' Created without an access predicate, unlike the add, save and delete commands.
    ''' </summary>
    Public ReadOnly Property CancelFunctionalAreaCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancelFunctionalArea)
        End Get
    End Property

    Public ReadOnly Property CancelMonitoringTaskCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancelMonitoringTask)
        End Get
    End Property

    Public ReadOnly Property SaveCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSave, (Function(param) SecurityManager.HasUpdateAccess(Privilege.Cards, True)))
        End Get
    End Property

    Public ReadOnly Property CancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' Besides update access, deleting an area requires a selected area, which
    ''' OnDeleteFunctionalArea dereferences at once.
    ''' </summary>
    Public ReadOnly Property DeleteFunctionalAreaCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnDeleteFunctionalArea, Function(param) SecurityManager.HasUpdateAccess(Privilege.Cards, True) AndAlso SelectedFunctionalArea IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Only update access is checked here. The delete handler reads SelectedMonitoringTask once the
    ''' user confirms.
    ''' </summary>
    Public ReadOnly Property DeleteMonitoringTaskCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnDeleteMonitoringTask, Function(param) SecurityManager.HasUpdateAccess(Privilege.Cards, True))
        End Get
    End Property


#End Region

End Class
