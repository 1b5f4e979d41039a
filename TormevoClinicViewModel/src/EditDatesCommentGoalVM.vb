''' <summary>
''' Backs a popup that edits one assigned care plan goal's outcome, target date, outcome date and
''' comments. The constructor hands the working object m_CarePlanGoalAssignedVM to the selected
''' goal's CopyValuesTo and then builds the title. Every edit property then reads and writes that
''' working object and sets PageIsDirty. Saving stores the object's Assigned model, closes the
''' popup, clears the dirty flag and raises SaveButtonPressed with the working object. Cancelling
''' asks for confirmation only when there are unsaved changes on an editable page, and a Yes answer
''' goes through the same save path.
''' </summary>
Public Class EditDatesCommentGoalVM
    Inherits ViewModelBase

    Sub New(SelectedGoal As CarePlanGoalAssignedVM)
        m_OriginalCarePlanGoalAssignedVM = SelectedGoal
        m_OriginalCarePlanGoalAssignedVM.CopyValuesTo(m_CarePlanGoalAssignedVM)
        Me.Title = "Edit Goal Outcome"
        If SelectedGoal IsNot Nothing Then
            If SelectedGoal.CarePlanGoal IsNot Nothing Then
                ' Only the first 20 characters of the goal text go into the title. A 25-character
                ' goal gives "Edit Goal Outcome - " plus its first 20 characters and "...". A goal
                ' of 20 or fewer characters is appended whole, with no ellipsis. A Nothing goal,
                ' or Nothing goal text, leaves the bare title.
                If SelectedGoal.CarePlanGoal.Length > 20 Then
                    Me.Title = Me.Title & " - " & SelectedGoal.CarePlanGoal.Substring(0, 20) & "..."
                Else
                    Me.Title = Me.Title & " - " & SelectedGoal.CarePlanGoal
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Set in the constructor; the setter raises no change notification, so later assignments are
    ''' not announced to the view.
    ''' </summary>
    Public Property Title As String
        Get
            Return m_Title
        End Get
        Set(value As String)
            m_Title = value
        End Set
    End Property

#Region "Variables"
    ''' <summary>
    ''' The goal passed to the constructor; it is read only there, as the source for CopyValuesTo.
    ''' </summary>
    Private m_OriginalCarePlanGoalAssignedVM As CarePlanGoalAssignedVM
    ''' <summary>
    ''' Working goal object behind OutcomeSelected, Comments, TargetDate and OutcomeDate. OnSave
    ''' saves its Assigned model and passes the object itself to SaveButtonPressed handlers.
    ''' </summary>
    Private m_CarePlanGoalAssignedVM As CarePlanGoalAssignedVM
    Private m_OutcomeSelected As Lookup.CarePlanGoalOutcome
    Private m_TargetDate As DateTime
    Private m_OutcomeDate As DateTime
    Private m_Description As String
    Private m_ShowPopup As Boolean
    Private m_Title As String
#End Region 'Variables


#Region "Properites"

    ''' <summary>
    ''' Of the edit properties, only this one raises a change notification. Comments, TargetDate and
    ''' OutcomeDate just update the working object and mark the page dirty, even when the same value
    ''' is assigned again.
    ''' </summary>
    Public Property OutcomeSelected As Lookup.CarePlanGoalOutcome
        Get
            Return m_CarePlanGoalAssignedVM.CarePlanGoalOutcome
        End Get
        Set(value As Lookup.CarePlanGoalOutcome)
            m_CarePlanGoalAssignedVM.CarePlanGoalOutcome = value
            PageIsDirty = True
            RaisePropertyChanged("OutcomeSelected")
        End Set
    End Property


    Public Property Comments As String
        Get
            Return m_CarePlanGoalAssignedVM.Description
        End Get
        Set(value As String)
            m_CarePlanGoalAssignedVM.Description = value
            PageIsDirty = True
        End Set
    End Property


    Public Property TargetDate As Nullable(Of Date)
        Get
            Return m_CarePlanGoalAssignedVM.TargetDate
        End Get
        Set(value As Nullable(Of Date))
            m_CarePlanGoalAssignedVM.TargetDate = value
            PageIsDirty = True
        End Set
    End Property


    Public Property OutcomeDate As Nullable(Of Date)
        Get
            Return m_CarePlanGoalAssignedVM.OutcomeDate
        End Get
        Set(value As Nullable(Of Date))
            m_CarePlanGoalAssignedVM.OutcomeDate = value
            PageIsDirty = True
        End Set
    End Property


    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    ''' <summary>
    ''' Choices for OutcomeSelected, read from ConfigurationVM on each access.
    ''' </summary>
    Public ReadOnly Property CarePlanGoalOutcomes() As IList(Of Lookup.CarePlanGoalOutcome)
        Get
            Return ConfigurationVM.CarePlanGoalOutcomes
        End Get
    End Property
#End Region 'Properites


#Region "Events"
    Public Delegate Sub SaveButtonPressedEventHandler(ByVal CarePlanGoal As CarePlanGoalAssignedVM)
    Public Delegate Sub CancelButtonPressedEventHandler()

    Public Event SaveButtonPressed As SaveButtonPressedEventHandler
    Public Event CancelButtonPressed As CancelButtonPressedEventHandler
#End Region 'Events


#Region "Commands"

    Public ReadOnly Property BPSaveCommand() As System.Windows.Input.ICommand
        Get
            ' A new command is built on each read. It cannot execute while PageIsReadOnly is True,
            ' and OnSave receives the command parameter as NavigateTo without using it.
            Return New RelayCommand(AddressOf OnSave, Function(n As Object) Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region 'Commands


#Region "Command Methods"

    Private Sub OnCancel(ByVal value As Object)

        ' The prompt appears only for unsaved edits on an editable page. Otherwise a synthetic No
        ' result closes the popup at once without saving.
        If PageIsDirty AndAlso Not PageIsReadOnly Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation, AddressOf CancelConfirmation, False)
        Else
            CancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If

    End Sub


    Private Sub CancelConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        ' No discards the edits: the dirty flag is cleared, the popup closes and
        ' CancelButtonPressed is raised. Yes saves through OnSave. Cancel, or any other result,
        ' leaves the popup open with the edits intact.
        If e.Result = MessageBoxResult.No Then
            PageIsDirty = False
            ShowPopup = False
            RaiseEvent CancelButtonPressed()
        ElseIf e.Result = MessageBoxResult.Yes Then
            OnSave(Nothing)
        End If
    End Sub

    Private Sub OnSave(ByVal NavigateTo As Object)
        ' Perform Save
        Dim Assigned As Model.CarePlanGoalAssigned
        ' The model is saved before the popup closes and the dirty flag clears, so if Save throws,
        ' the popup stays open and still dirty. SaveButtonPressed handlers then receive the
        ' working object with the edited values, and the status message is posted last.
        Assigned = m_CarePlanGoalAssignedVM.Assigned
        Assigned.Save()
        ShowPopup = False
        PageIsDirty = False
        RaiseEvent SaveButtonPressed(m_CarePlanGoalAssignedVM)
        PostStatusMessage(StringTable.CarePlan.InformationalMessages.GoalSaved)
    End Sub
#End Region 'Command Methods

End Class
