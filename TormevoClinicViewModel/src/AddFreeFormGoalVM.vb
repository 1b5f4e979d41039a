' Drives a popup for adding or editing one free-form care plan goal for the family held by a
' MaintainGoalsVM. The wrapped CarePlanGoalVM collects the edits and a dirty flag. Save validates
' the goal, persists it through the model, pushes the result into the parent's goal lists and
' assigned-goal grid, then closes the popup and raises an event. Cancel on a dirty, editable page
' shows a Yes/No/Cancel prompt, and its answer goes to the same confirmation method that the clean
' path calls directly with No.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Model
Imports Tormevo.Model.Lookup

Public Class AddFreeFormGoalVM
    Inherits ViewModelBase

#Region "Constructor"
    ''' <summary>
    ''' When a goal is passed in, it is edited in place and IsEnabled becomes False. Otherwise the
    ''' field-initialized CarePlanGoalVM, which exists before this body runs, gets a fresh
    ''' CarePlanGoal, and OnSave treats a goal whose ID is 0 as new.
    ''' </summary>
    Sub New(_Individuals As List(Of Model.Individual), ByRef _MainVM As MaintainGoalsVM, Goal As CarePlanGoalVM)
        m_mainVM = _MainVM
        If (Not Goal Is Nothing) Then
            m_Goal = Goal
            m_IsEnabled = False
        Else
            m_Goal.CarePlanGoal = New CarePlanGoal
        End If
    End Sub
#End Region

#Region "Properties"
    Private m_ShowPopup As Boolean
    Private m_mainVM As MaintainGoalsVM
    Private m_Goal As New CarePlanGoalVM

    Private m_IsEnabled As Boolean = True
    Public ReadOnly Property IsEnabled As Boolean
        Get
            Return m_IsEnabled
        End Get
    End Property

    Public Property Goal As CarePlanGoalVM
        Get
            Return m_Goal
        End Get
        Set(ByVal value As CarePlanGoalVM)
            m_Goal = value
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
#End Region

#Region "Commands"

    Public Event SaveButtonPressed()
    Public Event CancelButtonPressed()


    ''' <summary>
    ''' The ButtonPressedCommand
    ''' </summary>
    Public ReadOnly Property BPSaveCommand() As ICommand
        Get
            Dim act As New Action(Of Object)(AddressOf OnSave)
            Return New RelayCommand(act)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Dim act As New Action(Of Object)(AddressOf OnCancel)
            Return New RelayCommand(act)
        End Get
    End Property

    Private Sub OnCancel(ByVal NavigateTo As Object)
        ' Call check here

        PageIsDirty = Goal.PageIsDirty
        ' Dirty state comes from the goal wrapper, which flags changes to the name, the checked
        ' state and the family-scope flag. A clean or read-only page skips the prompt and is
        ' handled as if the answer were No.
        If PageIsDirty AndAlso PageIsReadOnly = False Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel, _
                           MessageBoxImage.Warning, AddressOf OnCancelConfirmation, False)
            Return
        Else
            Me.OnCancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If


    End Sub

    Private Sub OnCancelConfirmation(ByVal Param As MessageBoxButtonPressedEventArgs)
        ' Yes runs the full save, including validation, so an invalid goal leaves the popup open.
        ' No discards the changes and closes the popup. Cancel matches neither branch, so nothing
        ' changes.
        If Param.Result = MessageBoxResult.Yes Then
            BPSaveCommand.Execute(Nothing)
        ElseIf Param.Result = MessageBoxResult.No Then
            m_mainVM.ClearAllMaintainGoalValidationErrors()
            ShowPopup = False

            ' Reloading page.
            RaiseEvent CancelButtonPressed()
            m_mainVM.PageIsDirty = m_mainVM.PageIsDirty
        End If
    End Sub


    ''' <summary>
    ''' Executes the SaveCommand.
    ''' </summary>

    Private Sub OnSave(ByVal NavigateTo As Object)
        ClearAllValidationErrors()
        Dim SaveComplete As Boolean = False

        ' The name is required and must not match any other goal of the family, ignoring case. The
        ' goal's own ID is excluded, so renaming goal 5 from "Walk daily" to "walk Daily" passes,
        ' while a new goal (ID 0) named "walk daily" fails when goal 5 exists.
        If Goal.Name Is Nothing OrElse String.IsNullOrEmpty(Goal.Name) Then
            AddValidationError("Goal Description", "Description is a required field.", MessageType.Erratum)
        Else
            Dim AllMaintain = CarePlanGoal.GetCarePlanGoalsByFamily(m_mainVM.Family.ID)
            If AllMaintain.Where(Function(_C) _C.Name.ToLower = Goal.Name.ToLower AndAlso _C.ID <> Goal.ID).Any Then
                AddValidationError("Goal Description", "The goal already exists.", MessageType.Erratum)
            End If
        End If

        If IsValid = True Then
            IsValidationErrorSummaryVisible = False
            ' This is captured before saving because the ID returned by Save is written back just
            ' below. After that, Goal.ID is no longer 0, and the status message would report an
            ' update.
            Dim IsNewGoal As Boolean = (Goal.ID = 0)
            If Goal.ID = 0 Then

                Goal.CarePlanGoal.Family = m_mainVM.Family
                Goal.CarePlanGoal.DisplayOrder = 1
                Goal.CarePlanGoal.IsActive = True
                Dim _ID = Goal.CarePlanGoal.Save
                Goal.CarePlanGoal.ID = _ID

                ' A family-level goal is appended, selected and enabled, to a copied list, and
                ' that list is then assigned back whole. Other new goals reach the parent through
                ' AddGoals.
                If Goal.CanApplyToFamily Then
                    Dim allFamilies As New List(Of FamilyGoal)
                    For Each Lvp In m_mainVM.AvailableFamilyGoalItems
                        allFamilies.Add(Lvp)
                    Next
                    Dim fam As New FamilyGoal
                    fam.CarePlanGoal = Goal.CarePlanGoal
                    fam.IsSelected = True
                    fam.IsEnabled = True
                    allFamilies.Add(fam)
                    m_mainVM.AvailableFamilyGoalItems = allFamilies

                Else
                    Dim col As New ObservableCollection(Of Tormevo.Clinic.ViewModel.CarePlanGoalVM)
                    Dim gvp As New Tormevo.Clinic.ViewModel.CarePlanGoalVM(Goal.CarePlanGoal)
                    col.Add(gvp)
                    m_mainVM.AddGoals(col)
                End If

            Else
                ' For an existing goal, the same wrapper is passed to AddGoals after saving. Each
                ' assigned-goal row with this ID has its goal name overwritten, which writes
                ' through to that row's nested CarePlanGoal model.
                Goal.CarePlanGoal.Save()
                'Update goal name in grid
                Dim col As New ObservableCollection(Of Tormevo.Clinic.ViewModel.CarePlanGoalVM)
                col.Add(Goal)
                m_mainVM.AddGoals(col)
                'update goal name in assigned goal grid
                For Each obj In m_mainVM.FilteredAssignedGoalItems
                    If obj.CarePlanGoalID = Goal.ID Then
                        obj.CarePlanGoal = Goal.Name
                    End If
                Next
            End If
            ' Closing and notifying happen only after persistence and the list updates, and
            ' FilterAssigned runs after the SaveButtonPressed handlers.
            ShowPopup = False

            ' Reloading page.
            RaiseEvent SaveButtonPressed()
            m_mainVM.FilterAssigned()
            PostStatusMessage(If(IsNewGoal, "Free form goal was added successfully.", "Free form goal was updated successfully."))
        Else
            IsValidationErrorSummaryVisible = True
        End If

    End Sub
#End Region

End Class
