' Edits one automated processing task in a popup dialog, writing most changes straight into the
' wrapped task object and setting PageIsDirty. Start and end times are different: they are held in
' local fields, chosen from minute-step lists, and copied onto the task only in Save. Saving runs
' OnSaveCommand, then OnSave and Validate, which calls CheckPreSaveValidation and
' Validate(propertyName), and then Save. Save persists the task, may also update a batch group and
' a supplier link, closes the popup and raises SaveSuccess. Cancelling a dirty dialog asks for
' confirmation: Yes tries to save, and No clears the dirty and validation state and closes.
Imports System.Windows
Imports Tormevo.Model

Public Class AutomatedProcessingTaskDetail
    Inherits ViewModelBase
    Implements ISavable
    Public Event SaveSuccess()

    Public Event CancelClicked()
    Private m_taskname As String

    Private m_FromTimeValues As List(Of TimeSpan?)
    Private m_ToTimeValues As List(Of TimeSpan?)
    Private m_AutomatedProcessingtask As AutomatedProcessingTask
    ''' <summary>
    ''' Sets the backing fields directly rather than through the properties, so building the dialog
    ''' neither marks it dirty nor runs validation.
    ''' </summary>
    Sub New(ByVal task As AutomatedProcessingTask)
        PageIsDirty = False
        m_AutomatedProcessingtask = task
        Me.FromTimeValues = GetTimeValues()
        Me.ToTimeValues = GetTimeValues()
        ' Run continually is derived, not stored: a task with neither flag set gives True, and one
        ' with either flag set gives False. The setter only updates this field and never writes it
        ' back to the task.
        m_RunContinually = If(Not m_AutomatedProcessingtask.IsOnlyExecuteOnceADay And Not m_AutomatedProcessingtask.IsOnlyExecuteOnceAMonth, True, False)
        ' The match needs an exact list entry, so a stored time that is not on the list, such as
        ' 08:30:15 against whole-minute steps, leaves the selection as Nothing, and validation
        ' then reports it as missing.
        m_SelectedStartTime = FromTimeValues.Where(Function(_TV) _TV.Value = m_AutomatedProcessingtask.StartTime).SingleOrDefault
        m_SelectedEndTime = ToTimeValues.Where(Function(_TV) _TV.Value = m_AutomatedProcessingtask.EndTime).SingleOrDefault
    End Sub

    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            ' Each read creates a new RelayCommand.
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
    ''' <summary>
    ''' Set by the caller; Save creates or updates the supplier link only when this is non-zero and
    ''' the task is of the rebate-files type.
    ''' </summary>
    Property FormulaSupplierID As Integer
    Public ReadOnly Property IsRestartableProcessAttached() As Boolean
        Get
            Return m_AutomatedProcessingtask.ctBatchGroupID.HasValue
        End Get
    End Property

    ''' <summary>
    ''' When this has a value, Save copies it onto the attached batch group's visibility.
    ''' </summary>
    Public Property IsRestartableProcessVisible As Boolean?
        Get
            Return m_AutomatedProcessingtask.IsRestartableProcessVisible
        End Get
        Set(value As Boolean?)
            m_AutomatedProcessingtask.IsRestartableProcessVisible = value
            PageIsDirty = True
            RaisePropertyChanged("IsRestartableProcessVisible")
        End Set
    End Property

    Private m_ShowPopUp As Boolean
    Public Property ShowPopUp() As Boolean
        Get
            Return m_ShowPopUp
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopUp = value
            RaisePropertyChanged("ShowPopUp")
        End Set
    End Property
    Public ReadOnly Property PopUpTitle() As String

        Get
            Return m_AutomatedProcessingtask.TaskName & " Task Details"
        End Get
    End Property

    Public Property FromTimeValues() As List(Of TimeSpan?)
        Get
            Return m_FromTimeValues
        End Get
        Set(ByVal value As List(Of TimeSpan?))
            m_FromTimeValues = value
        End Set
    End Property
    Public Property ToTimeValues() As List(Of TimeSpan?)
        Get
            Return m_ToTimeValues
        End Get
        Set(ByVal value As List(Of TimeSpan?))
            m_ToTimeValues = value
        End Set
    End Property
    Public Property OneTimeAday() As Boolean
        Get
            Return m_AutomatedProcessingtask.IsOnlyExecuteOnceADay
        End Get
        Set(ByVal value As Boolean)
            m_AutomatedProcessingtask.IsOnlyExecuteOnceADay = value
            PageIsDirty = True
            ' Assigning through the DayOfMonth property also marks the page dirty, revalidates the
            ' day and raises its change notification.
            DayOfMonth = Nothing
            RaisePropertyChanged("OneTimeAday")
        End Set
    End Property
    Public Property OneTimeAMonth() As Boolean
        Get
            Return m_AutomatedProcessingtask.IsOnlyExecuteOnceAMonth
        End Get
        Set(ByVal value As Boolean)
            m_AutomatedProcessingtask.IsOnlyExecuteOnceAMonth = value
            PageIsDirty = True
            DayOfMonth = Nothing
            RaisePropertyChanged("OneTimeAMonth", "DayOfMonth")
        End Set
    End Property

    Private m_RunContinually As Boolean

    Public Property RunContinually() As Boolean
        Get
            Return m_RunContinually
        End Get
        Set(ByVal value As Boolean)
            m_RunContinually = value
            PageIsDirty = True
            RaisePropertyChanged("RunContinually")
        End Set
    End Property


    Private m_SelectedStartTime As TimeSpan?
    Public Property SelectedStartTime() As TimeSpan?
        Get
            Return m_SelectedStartTime
        End Get
        Set(ByVal value As TimeSpan?)
            ' The start and end checks depend on each other, so both errors are cleared and
            ' rechecked. Moving the start earlier can clear an error that was shown on the end
            ' time.
            m_SelectedStartTime = value
            PageIsDirty = True

            ClearValidationErrors("SelectedStartTime")
            ClearValidationErrors("SelectedEndTime")

            Validate("SelectedStartTime")
            Validate("SelectedEndTime")

            RaisePropertyChanged("SelectedStartTime")
        End Set
    End Property

    Private m_SelectedEndTime As TimeSpan?
    Public Property SelectedEndTime() As TimeSpan?
        Get
            Return m_SelectedEndTime
        End Get
        Set(ByVal value As TimeSpan?)
            m_SelectedEndTime = value
            PageIsDirty = True

            ClearValidationErrors("SelectedStartTime")
            ClearValidationErrors("SelectedEndTime")

            Validate("SelectedStartTime")
            Validate("SelectedEndTime")

            ' Notifies the start time as well, so a start error that this change cleared or added
            ' is refreshed on screen.
            RaisePropertyChanged("SelectedEndTime", "SelectedStartTime")
        End Set
    End Property

    Public Property DayOfMonth() As Integer?
        Get
            Return m_AutomatedProcessingtask.DayOfMonth
        End Get
        Set(ByVal value As Integer?)
            ' Null is allowed here; it is rejected only when once-a-month is on.
            m_AutomatedProcessingtask.DayOfMonth = value
            PageIsDirty = True

            Validate("DayOfMonth")

            RaisePropertyChanged("DayOfMonth")
        End Set
    End Property

    Public Property IsTaskEnabled() As Boolean
        Get
            Return m_AutomatedProcessingtask.IsEnabled
        End Get
        Set(ByVal value As Boolean)
            m_AutomatedProcessingtask.IsEnabled = value
            PageIsDirty = True
            RaisePropertyChanged("IsTaskEnabled")
        End Set
    End Property

    Public Property IsMultithreading() As Boolean
        Get
            Return m_AutomatedProcessingtask.IsMultithreadingUtilized
        End Get
        Set(ByVal value As Boolean)
            m_AutomatedProcessingtask.IsMultithreadingUtilized = value
            PageIsDirty = True
            RaisePropertyChanged("IsMultithreading")
        End Set
    End Property

    Public ReadOnly Property IsMultiThreadingEnabled() As Boolean
        Get
            ' Whether the multithreading option can be changed depends on this separate security
            ' task, not on update access.
            Return (SecurityManager.HasAccess(SecuredTask.EnableMultiThreadingTaskModificationOnAutomatedProcessTaskScheduling, True))
        End Get
    End Property
    Public Overrides ReadOnly Property ValidationErrors As IEnumerable(Of Tuple(Of String, MessageType))
        Get
            Dim _Errors As IEnumerable(Of Tuple(Of String, MessageType)) = MyBase.ValidationErrors
            ' Start and end add the same InValidStartDate message when the order is wrong, so
            ' Distinct collapses identical entries and shows each only once.
            _Errors = _Errors.Distinct
            Return _Errors
        End Get
    End Property
    Public ReadOnly Property OnSaveCommand() As System.Windows.Input.ICommand
        Get
            ' The button's CanExecute depends on update access to the formula container commands
            ' task.
            Return New RelayCommand(AddressOf OnSave, Function(o) SecurityManager.HasUpdateAccess(SecuredTask.FormulaContainerCommands, True))
        End Get
    End Property
    ''' <summary>
    ''' Save closes the popup itself; the dirty flag is cleared afterwards so a later cancel does
    ''' not ask again.
    ''' </summary>
    Private Sub OnSave(ByVal e As Object)
        If Validate() Then
            Save()
            PageIsDirty = False
        End If
    End Sub

    Private Sub OnCancel(ByVal e As Object)
        If PageIsDirty Then
            ' Only a dirty page gets the Yes/No/Cancel prompt; a clean one closes at once.
            ShowMessage()
        Else
            ShowPopUp = False
        End If
    End Sub
    Private Sub ShowMessage()
        ' Checks the dirty flag again, so this method can also be called on its own.
        If PageIsDirty Then
            ShowMessageBox(StringTable.GeneralCancelMessage,
                           "Confirm Cancel", MessageBoxButton.YesNoCancel,
                           MessageBoxImage.Warning,
                           AddressOf OnCancelConfirmation, False)
        Else
            ShowPopUp = False
        End If
    End Sub
    Private Sub OnCancelConfirmation(ByVal Param As MessageBoxButtonPressedEventArgs)
        ' Yes saves and closes only if the user has update access and validation passes; otherwise
        ' the dialog stays open. Cancel leaves everything as it is.
        If Param.Result = MessageBoxResult.Yes Then
            If SecurityManager.HasUpdateAccess(SecuredTask.FormulaContainerCommands, True) Then OnSave(Nothing)

        ElseIf Param.Result = MessageBoxResult.No Then

            ' No discards the dialog state only; this method does not touch the task object
            ' itself.
            ClearAllValidationErrors()
            ShowValidationErrorSummaryPopup = False
            PageIsDirty = False
            RaiseEvent CancelClicked()
            ShowPopUp = False
        End If
    End Sub
    Private Function GetTimeValues() As List(Of TimeSpan?)
        ' Builds the list from midnight to 23:59:59 in one-minute steps; the start and end lists
        ' are separate instances built the same way.
        Return Framework.CommonUtility.GetTimeValuesIn24HrFormat(New TimeSpan(0, 0, 0), New TimeSpan(23, 59, 59), New TimeSpan(0, 1, 0))
    End Function

    Public Function Save() As Boolean Implements ISavable.Save
        ' A missing selection is stored as midnight. Validation rejects it only for enabled tasks,
        ' so a disabled task can be saved without times.
        m_AutomatedProcessingtask.StartTime = If(SelectedStartTime, TimeSpan.Zero)
        m_AutomatedProcessingtask.EndTime = If(SelectedEndTime, TimeSpan.Zero)
        Dim ID As Integer
        ' The ID returned by the task save is the key used for the supplier link further down.
        ID = m_AutomatedProcessingtask.Save()
        If (m_AutomatedProcessingtask.IsRestartableProcessVisible.HasValue) Then
            Dim _BatchGroup As Model.Lookup.BatchGroup
            ' Reads ctBatchGroupID.Value without checking it, so it relies on a batch group ID
            ' being present whenever the visibility flag has a value.
            _BatchGroup = Tormevo.Model.Lookup.BatchGroup.GetBatchGroup(m_AutomatedProcessingtask.ctBatchGroupID.Value)
            _BatchGroup.IsVisible = m_AutomatedProcessingtask.IsRestartableProcessVisible.Value
            _BatchGroup.UpdateBatchGroup()
        End If

        If m_AutomatedProcessingtask.AutomatedProcessingTypeID = Lookup.AutomatedProcessingTypes.FormulaSupplierRebateFiles Then
            If Not FormulaSupplierID = 0 Then
                FormulaSupplierToAutomatedProcess.InsertOrUpdateFormulaSupplierToAutomatedProcess(FormulaSupplierID, ID)
            End If
        End If

        ShowPopUp = False
        PostStatusMessage(StringTable.AutomatedProcessingTaskScheduling.InformationalMessages.SaveSuccessfull)
        RaiseEvent SaveSuccess()
        ' Returns True every time; failures inside the model calls are not turned into a False
        ' result here.
        Return True
    End Function
    Public Function Validate() As Boolean Implements ISavable.Validate
        ' Clears all errors first, so each save attempt reports only the current problems.
        ClearAllValidationErrors()
        CheckPreSaveValidation()
        If IsValid Then
            IsValidationErrorSummaryVisible = False
        Else
            'show validation error summary
            IsValidationErrorSummaryVisible = True
        End If
        Return IsValid
    End Function


    Public Overrides Sub CheckPreSaveValidation()
        ' Assigning the field back through its own property runs the setter, which validates both
        ' times. As a side effect this also sets PageIsDirty.
        If Not HasBeenValidated("SelectedStartTime") Then
            SelectedStartTime = m_SelectedStartTime
        End If
        If Not HasBeenValidated("SelectedEndTime") Then
            SelectedEndTime = m_SelectedEndTime
        End If
        ' DayOfMonth is always revalidated directly, because its setter is not replayed here.
        Validate("DayOfMonth")
    End Sub
    Sub Validate(ByVal propertyName As String)
        ' Errors for this property are cleared on every call, so a case that returns early leaves
        ' it with no errors.
        ClearValidationErrors(propertyName)
        Select Case propertyName
            Case "SelectedStartTime"
                ' Times on a disabled task are not checked at all.
                If Not IsTaskEnabled Then Return
                If Not SelectedStartTime.HasValue Then
                    AddValidationError(propertyName,
                                    StringTable.AutomatedProcessingTaskScheduling.ValidationErrorMessages.MissingStartDate,
                                         MessageType.Erratum)
                Else
                    ' Equal times count as invalid: start 10:00 with end 10:00 fails here, and it
                    ' fails the end check too.
                    If SelectedEndTime.HasValue AndAlso SelectedStartTime.Value >= SelectedEndTime.Value Then
                        AddValidationError(propertyName,
                                      StringTable.AutomatedProcessingTaskScheduling.ValidationErrorMessages.InValidStartDate,
                                       MessageType.Erratum)
                    End If
                End If

            Case "SelectedEndTime"
                If Not IsTaskEnabled Then Return
                If Not SelectedEndTime.HasValue Then
                    AddValidationError(propertyName,
                                     StringTable.AutomatedProcessingTaskScheduling.ValidationErrorMessages.MissingEndDate,
                                          MessageType.Erratum)
                Else
                    ' End uses the same message as the start check, which the Distinct in
                    ' ValidationErrors collapses into one entry.
                    If SelectedStartTime.HasValue AndAlso SelectedEndTime.Value <= SelectedStartTime.Value Then
                        AddValidationError(propertyName,
                                      StringTable.AutomatedProcessingTaskScheduling.ValidationErrorMessages.InValidStartDate,
                                       MessageType.Erratum)
                    End If
                End If

            Case "DayOfMonth"
                ' Checks only the range 1 to 31; the number of days in a particular month is not
                ' considered, so 31 passes.
                If DayOfMonth.HasValue AndAlso (DayOfMonth.Value > 31 Or DayOfMonth.Value < 1) Then
                    AddValidationError(propertyName, StringTable.AutomatedProcessingTaskScheduling.ValidationErrorMessages.InvalidDayOfMonth, MessageType.Erratum)
                End If
                'this validation is to be executed if Execute only once a month is selected
                If OneTimeAMonth And Not DayOfMonth.HasValue Then
                    AddValidationError(propertyName, StringTable.AutomatedProcessingTaskScheduling.ValidationErrorMessages.MissingDayOfMonth, MessageType.Erratum)
                End If

        End Select
    End Sub

End Class
