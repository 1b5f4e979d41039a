' View model for a page that assigns care-plan goals to a family and its living individuals, shows
' the history of assigned goals, and removes or edits them. Construction loads current and
' historical assignments for each individual and for the family. It splits the family's active
' goals into family-level rows and a grid with one GoalItem per goal per individual. Popups for
' the goals list, free-form goals and dates/comments are created on demand and report back through
' AddGoals, RemoveFreeFormGoal and OnEditDatesCommentGoalSaved. Save checks selections against
' m_AssignedGoalItems, persists new assignments in one call and appends them to both lists.
' FilterAssigned rebuilds the visible list from m_AssignedGoalHistory after every change.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Clinic.ViewModel.StringTable.CarePlan
Imports Tormevo.Model


Public Class MaintainGoalsVM
  Inherits ViewModelBase
  Implements ISavable

#Region "Class Variables"
  Private m_AvailableFamilyGoalItems As New List(Of FamilyGoal)
  Private m_FreeFormIndividualGoalItems As New List(Of FreeFormIndividualGoal)
  Private m_AvailableIndividualGoalItems As AvailableIndividualGoalItems
  ''' <summary>
  ''' Assignments currently in effect. Validate uses them to reject duplicates, and the removal
  ''' paths keep them in step with storage.
  ''' </summary>
  Private m_AssignedGoalItems As New ObservableCollection(Of CarePlanGoalAssignedVM)
  ''' <summary>
  ''' Assignments including history. FilterAssigned reads only this list, so anything shown in the
  ''' results grid must be added or removed here too.
  ''' </summary>
  Private m_AssignedGoalHistory As New ObservableCollection(Of CarePlanGoalAssignedVM)
  ''' <summary>
  ''' FilterAssigned replaces this collection each time instead of editing it, so bindings get a new
  ''' instance through the property setter.
  ''' </summary>
  Private m_FilteredAssignedGoalItems As New ObservableCollection(Of CarePlanGoalAssignedVM)
  ''' <summary>
  ''' Holds "All", "Family", an individual's full name or Nothing. FilterAssigned picks the filter
  ''' branch from this value.
  ''' </summary>
  Private m_filterText As String
  Private m_IndividualNames As List(Of String)
  Private m_Assigned As CarePlanGoalAssignedVM
  Private m_IsShowNoResult As Boolean
  Private m_Individuals As New List(Of Individual)
  Public m_Application As Tormevo.Model.Application 'Application corresponding to the selected Family

  Private m_AssignedItems As New ObservableCollection(Of CarePlanGoalAssignedVM)
  Private m_IsDetailsPanelVisible As Boolean = False
  Private m_AddFreeFormGoalVM As AddFreeFormGoalVM
  Private m_GoalsListVM As GoalsListVM
  Private m_EditdatesCommentGoalVM As EditDatesCommentGoalVM
#End Region ' Class Variables

#Region "Constructors"
  ''' <summary>
  ''' Chains to the overload, so all data is loaded before MessageBoxVM exists. The popups opened
  ''' later reuse this same MessageBoxVM.
  ''' </summary>
  Public Sub New()
    Me.New(ParticipantServicesNavigationManager.Current.CurrentApplication)
    Me.MessageBoxVM = New MessageBoxVM
    HelpLink = Help.Maintain_Goals
  End Sub

  ''' <summary>
  ''' InitializeData dereferences Family.ID, so a current family must be set before this runs.
  ''' </summary>
  Public Sub New(ByVal Application As Tormevo.Model.Application)
    m_Application = Application
    m_Individuals = ParticipantServicesNavigationManager.Current.CurrentFamily.LivingIndividuals
    InitializeData(m_Individuals)
    HelpLink = Help.Maintain_Goals
  End Sub
#End Region ' Constructors

#Region "Class Properties"

#Region "New stuff for Presenting the Maintain Goals Page"

  ''' <summary>
  ''' Filled by InitializeData. OnGoalsList later narrows it to active goals that cannot apply to
  ''' the family.
  ''' </summary>
  Private m_AllGoals As IList(Of CarePlanGoal) = New List(Of CarePlanGoal)

#End Region

  ''' <summary>
  ''' Any assignment, including Nothing, makes the details panel visible.
  ''' </summary>
  Public Property Assigned As CarePlanGoalAssignedVM
    Get
      Return m_Assigned
    End Get
    Set(value As CarePlanGoalAssignedVM)
      m_Assigned = value
      IsDetailsPanelVisible = True
      RaisePropertyChanged("Assigned")
    End Set
  End Property

  Public Property IsDetailsPanelVisible As Boolean
    Get
      Return m_IsDetailsPanelVisible
    End Get
    Set(value As Boolean)
      m_IsDetailsPanelVisible = value
      RaisePropertyChanged("IsDetailsPanelVisible")
    End Set
  End Property

  Public ReadOnly Property IsShowNoResult As Boolean
    Get
      Return m_IsShowNoResult
    End Get
  End Property

  ''' <summary>
  ''' Neither flag has a setter, so FilterAssigned raises change notifications for both after it
  ''' recomputes m_IsShowNoResult.
  ''' </summary>
  Public ReadOnly Property IsShowResult As Boolean
    Get
      Return Not m_IsShowNoResult
    End Get
  End Property

  Public ReadOnly Property Individuals As List(Of Individual)
    Get
      Return m_Individuals
    End Get
  End Property

  ''' <summary>
  ''' The page always reports itself as editable. The setter ignores the value and writes False to
  ''' the base field.
  ''' </summary>
  Public Overrides Property PageIsReadOnly As Boolean
    Get
      Return False
    End Get
    Set(value As Boolean)
      m_PageIsReadOnly = False
      RaisePropertyChanged("PageIsReadOnly")
    End Set
  End Property

  ''' <summary>
  ''' With no current family the page is read-only. Otherwise SecurityManager decides, given a flag
  ''' that is True when the family belongs to a clinic other than Clinic.Current. Save, add
  ''' free-form goal, goals list and remove all use this as their can-execute guard.
  ''' </summary>
  Public ReadOnly Property NavPageIsReadOnly As Boolean
    Get
      If IsNothing(Family) Then
        Return True
      Else
        Return SecurityManager.IsReadOnly(10021, Family Is Nothing OrElse Not Family.ClinicID = Me.Clinic.ID)
      End If
    End Get
  End Property

  Public ReadOnly Property Family As Tormevo.Model.Family
    Get
      Return ParticipantServicesNavigationManager.Current.CurrentFamily
    End Get
  End Property

  Public ReadOnly Property Clinic As Tormevo.Model.Clinic
    Get
      Return Tormevo.Model.Clinic.Current
    End Get
  End Property

  Public ReadOnly Property SearchResultsDoubleClickCommand As ICommand
    Get
      ' A new command is built on every read. Execution is allowed only when HasAccess approves,
      ' and the flag passed is True only for a family of the current clinic.
      Return New RelayCommand(AddressOf OnSearchResultsDoubleClick, Function() SecurityManager.HasAccess(10100, Family IsNot Nothing AndAlso Family.ClinicID = Tormevo.Model.Clinic.Current.ID))
    End Get
  End Property

  ''' <summary>
  ''' Built lazily as "All", "Family", then one full name per living individual. A family with two
  ''' living members gives four entries. The list is rebuilt only while null or empty.
  ''' </summary>
  Public ReadOnly Property IndividualNames As List(Of String)
    Get
      If m_IndividualNames Is Nothing OrElse m_IndividualNames.Count = 0 Then
        m_IndividualNames = New List(Of String)
        m_IndividualNames.Add("All")
        m_IndividualNames.Add("Family")
        For Each _Individual As Individual In Family.LivingIndividuals
          m_IndividualNames.Add(_Individual.FullName)
        Next
        ' On the first build the filter defaults to "All". This goes through the setter, so
        ' FilterAssigned runs.
        If SelectedIndividualFilter Is Nothing Then SelectedIndividualFilter = m_IndividualNames(0)
      End If
      Return m_IndividualNames
    End Get
  End Property

  Public Property SelectedIndividualFilter As String
    Get
      Return m_filterText
    End Get
    Set(value As String)
      ' The field is set before FilterAssigned runs because that method reads m_filterText.
      m_filterText = value
      FilterAssigned()
      RaisePropertyChanged("SelectedIndividualFilter")
    End Set
  End Property

  Public Property IndividualGoalItems As AvailableIndividualGoalItems
    Get
      Return m_AvailableIndividualGoalItems
    End Get
    Set(value As AvailableIndividualGoalItems)
      m_AvailableIndividualGoalItems = value
      RaisePropertyChanged("IndividualGoalItems")
    End Set
  End Property

  Public Property AvailableFamilyGoalItems As List(Of FamilyGoal)
    Get
      Return m_AvailableFamilyGoalItems
    End Get
    Set(value As List(Of FamilyGoal))
      m_AvailableFamilyGoalItems = value
      RaisePropertyChanged("AvailableFamilyGoalItems")
    End Set
  End Property

  Public ReadOnly Property FreeFormIndividualGoalItems As List(Of FreeFormIndividualGoal)
    Get
      Return m_FreeFormIndividualGoalItems
    End Get
  End Property

  Public Property FilteredAssignedGoalItems As ObservableCollection(Of CarePlanGoalAssignedVM)
    Get
      Return m_FilteredAssignedGoalItems
    End Get
    Set(value As ObservableCollection(Of CarePlanGoalAssignedVM))
      m_FilteredAssignedGoalItems = value
      RaisePropertyChanged("FilteredAssignedGoalItems")
    End Set
  End Property

  Public Property AssignedItems As ObservableCollection(Of CarePlanGoalAssignedVM)
    Get
      Return m_AssignedItems
    End Get
    Set(value As ObservableCollection(Of CarePlanGoalAssignedVM))
      m_AssignedItems = value
      RaisePropertyChanged("AssignedItems")
    End Set
  End Property

  Public Property AddFreeFormGoalVM As AddFreeFormGoalVM
    Get
      Return m_AddFreeFormGoalVM
    End Get
    Set(value As AddFreeFormGoalVM)
      m_AddFreeFormGoalVM = value
      RaisePropertyChanged("AddFreeFormGoalVM")
    End Set
  End Property

  Public Property GoalsList As GoalsListVM
    Get
      Return m_GoalsListVM
    End Get
    Set(value As GoalsListVM)
      m_GoalsListVM = value
      RaisePropertyChanged("GoalsList")
    End Set
  End Property

  Public Property EditDatesCommentGoal As EditDatesCommentGoalVM
    Get
      Return m_EditdatesCommentGoalVM
    End Get
    Set(value As EditDatesCommentGoalVM)
      m_EditdatesCommentGoalVM = value
      RaisePropertyChanged("EditDatesCommentGoal")
    End Set
  End Property

  ''' <summary>
  ''' While validation errors exist the page counts as dirty. Otherwise it is dirty when any family
  ''' goal or individual GoalItem is dirty. The getter never reads the base value.
  ''' </summary>
  Public Overrides Property PageIsDirty As Boolean
    Get
      If Not HasValidationErrors Then
        Return m_AvailableFamilyGoalItems.Any(Function(g) g.PageIsDirty) OrElse m_AvailableIndividualGoalItems.GoalItems.Any(Function(g) g.PageIsDirty)
      End If
      Return True
    End Get
    Set(value As Boolean)
      ' Clearing the flag also resets every dirty child item. Without this the getter would keep
      ' returning True.
      If value = False Then
        Dim FamilyGoalsToChange As List(Of FamilyGoal) = m_AvailableFamilyGoalItems.Where(Function(g) g.PageIsDirty).ToList
        FamilyGoalsToChange.ForEach(Sub(g) g.PageIsDirty = False)

        Dim IndividualGoalsToChange As List(Of GoalItem) = m_AvailableIndividualGoalItems.GoalItems.Where(Function(g) g.PageIsDirty).ToList
        IndividualGoalsToChange.ForEach(Sub(g) g.PageIsDirty = False)
      End If
      MyBase.PageIsDirty = value
    End Set
  End Property

  ''' <summary>
  ''' For each individual this adds a free-form goal entry and loads that individual's history and
  ''' current assignments. It then does the same for the family, and finally sorts the family's
  ''' goals into family rows and individual grid rows.
  ''' </summary>
  Private Sub InitializeData(ByVal Individuals As List(Of Individual))
    '' Individual Free Form Goals
    For Each _Individual As Individual In Individuals
      Dim FreeForm As New FreeFormIndividualGoal

      FreeForm.Individual = _Individual
      FreeForm.IsSelected = False
      FreeForm.IsEnabled = True
      m_FreeFormIndividualGoalItems.Add(FreeForm)
      ' History and current assignments are wrapped in separate view model instances, so the two
      ' lists never share an object.
      For Each _GoalAssigned In CarePlanGoalAssigned.GetCarePlanGoalAssignedHistoryForIndividual(_Individual)
        m_AssignedGoalHistory.Add(New CarePlanGoalAssignedVM(_GoalAssigned))
      Next
      For Each _GoalAssigned In CarePlanGoalAssigned.GetCarePlanGoalAssignedForIndividual(_Individual)
        m_AssignedGoalItems.Add(New CarePlanGoalAssignedVM(_GoalAssigned))
      Next
    Next

    ''Family Assigned
    For Each _GoalAssigned In CarePlanGoalAssigned.GetCarePlanGoalAssignedHistoryForFamily(Family)
      m_AssignedGoalHistory.Add(New CarePlanGoalAssignedVM(_GoalAssigned))
    Next
    For Each _GoalAssigned In CarePlanGoalAssigned.GetCarePlanGoalAssignedForFamily(Family)
      m_AssignedGoalItems.Add(New CarePlanGoalAssignedVM(_GoalAssigned))
    Next
    m_AllGoals = CarePlanGoal.GetCarePlanGoalsByFamily(Family.ID)
    For Each _Goal In m_AllGoals
      ' Family rows take active, family-applicable goals.
      If _Goal.CanApplyToFamily = True AndAlso _Goal.IsActive Then
        ' A goal tied to another family is skipped, while a goal with no FamilyID is offered to
        ' every family.
        If _Goal.FamilyID.HasValue AndAlso Not _Goal.FamilyID = Family.ID Then
          Continue For
        End If
        m_AvailableFamilyGoalItems.Add(New FamilyGoal(_Goal))
      End If
    Next

    'Get available goals added to family, but not assigned, set them to CarePlanGoalVM
    Dim lstCheckedGoals As List(Of CarePlanGoal) = (From _i In m_AllGoals
    Where _i.CanApplyToFamily = False _
  AndAlso _i.IsActive _
  AndAlso _i.FamilyID.HasValue _
  AndAlso _i.FamilyID.Value = Family.ID).ToList()
    ' Individual goals are those that cannot apply to the family, are active and carry this
    ' family's ID. Unlike family goals, goals with no FamilyID are excluded here.
    Dim ExistingGoals As New ObservableCollection(Of CarePlanGoalVM)
    For Each lItem In lstCheckedGoals
        ExistingGoals.Add(New CarePlanGoalVM(lItem))
    Next

    PopulateExistingGoals(ExistingGoals)


  End Sub

  ''' <summary>
  ''' Builds one enabled GoalItem for every goal and individual pair, so three goals and two
  ''' individuals give six items. The whole IndividualGoalItems object is replaced, which raises its
  ''' change notification. No WIC category check is made here, unlike in AddGoals.
  ''' </summary>
  Sub PopulateExistingGoals(ByVal _SelectedGoals As ObservableCollection(Of CarePlanGoalVM))

    'Populates available individual grid with already assigned goals
    Dim _Goals As New ObservableCollection(Of CarePlanGoalVM)
    Dim GoalItems As New List(Of GoalItem)
    For Each GoalVM As CarePlanGoalVM In _SelectedGoals
        _Goals.Add(GoalVM)
        For Each Ind As Individual In m_Individuals
            Dim i As New GoalItem With {.Goal = GoalVM, .Individual = Ind}
            With i
                .Individual = Ind
                .Goal = GoalVM
                .IsEnabled = True
            End With
            GoalItems.Add(i)
        Next
    Next

    IndividualGoalItems = New AvailableIndividualGoalItems(m_Individuals, _Goals, GoalItems, Me)

  End Sub

  ''' <summary>
  ''' The event argument is ignored and the editor opens for whatever Assigned currently holds.
  ''' </summary>
  Private Sub OnSearchResultsDoubleClick(ByVal e As Object)
    OnEditDatesCommentGoal(Nothing)
  End Sub

  ''' <summary>
  ''' Shows the details panel for the current assignment alone by replacing AssignedItems with a
  ''' one-element collection.
  ''' </summary>
  Private Sub OnOpenApplicant(ByVal ID As Object)
    IsDetailsPanelVisible = True
    Dim openedAssignedItems As New ObservableCollection(Of CarePlanGoalAssignedVM)
    openedAssignedItems.Add(Assigned)
    AssignedItems = openedAssignedItems
    RaisePropertyChanged("IsDetailsPanelVisible")
  End Sub
#End Region ' Class Properties
#Region "Command Methods"
  Public Sub RemoveFreeFormGoal(ByVal Goal As CarePlanGoalVM)
    ' The goal travels as the message box's passed parameter, and OnMessageBoxRemoveGoal acts on
    ' it only when Ok is pressed.
    ShowMessageBox(StringTable.CarePlan.MaintainGoals.RemoveGoalConfirmation, "Remove Goal", MessageBoxButton.OkCancel, MessageBoxImage.Information, Goal, AddressOf OnMessageBoxRemoveGoal, False, False)
  End Sub
  Public Sub OnMessageBoxRemoveGoal(ByVal Param As MessageBoxButtonPressedEventArgs)
    If Param IsNot Nothing Then
      If Param.Result = MessageBoxResult.Ok Then
        RemoveFreeFormGoalConfirm(Param.PassedParameter)
      End If
    End If
  End Sub
  ''' <summary>
  ''' Deletes every current assignment of the goal from storage and from both lists. The goal itself
  ''' is deleted only when it has no WIC category. Its grid rows are then dropped and the grid and
  ''' filter are rebuilt. With Nothing, only the grid rebuild and filtering happen.
  ''' </summary>
  Public Sub RemoveFreeFormGoalConfirm(ByVal Goal As CarePlanGoalVM)
    'Also removing all the assigned goals
    Dim AvailableGoals As ObservableCollection(Of CarePlanGoalVM) = IndividualGoalItems.AvailableGoals
    Dim CurrentGoals As List(Of GoalItem) = IndividualGoalItems.GoalItems
    Dim GoalItemsToRemove As New List(Of GoalItem)
    If Goal IsNot Nothing Then
      AvailableGoals.Remove(Goal)
      ' Matches are collected first because removing from m_AssignedGoalItems while enumerating it
      ' would throw.
      Dim AssignedToRemove As New List(Of CarePlanGoalAssignedVM)
      For Each AssignedItem As CarePlanGoalAssignedVM In m_AssignedGoalItems
        If AssignedItem.CarePlanGoalID = Goal.ID Then
          AssignedToRemove.Add(AssignedItem)
        End If
      Next
      For Each ItemToDelete As CarePlanGoalAssignedVM In AssignedToRemove
        ItemToDelete.Assigned.DeleteCarePlanGoalAssigned(ItemToDelete.Assigned.ID)
        m_AssignedGoalItems.Remove(ItemToDelete)
        ' When no history entry has the ID, FirstOrDefault yields Nothing and Remove just returns
        ' False.
        m_AssignedGoalHistory.Remove((From x In m_AssignedGoalHistory Where x.ID = ItemToDelete.ID).FirstOrDefault)
      Next
      If Goal.WicCategory Is Nothing Then
        Goal.CarePlanGoal.Delete()
      End If
    End If

    '############## REMOVES THE GOAL FROM THE GOAL ITEM SECTION FOR THAT FAMILY MEMBER ##########################
    For Each Item As GoalItem In CurrentGoals
      ' Matching depends on whatever equality CarePlanGoalVM defines through Equals.
      If Item.Goal.Equals(Goal) Then
        GoalItemsToRemove.Add(Item)
      End If
    Next
    ' A second pass is used because CurrentGoals is being enumerated in the loop above.
    For Each ItemToRemove As GoalItem In GoalItemsToRemove
      CurrentGoals.Remove(ItemToRemove)
    Next
    ' A new wrapper is built so that bindings see the changed goals and items through the property
    ' setter.
    IndividualGoalItems = New AvailableIndividualGoalItems(Individuals, AvailableGoals, CurrentGoals, Me)

    FilterAssigned()

  End Sub

  Public Sub FilterAssigned()
    ' "Family" keeps history entries that have a FamilyID, "All" keeps every entry and Nothing
    ' yields an empty list. Any other text keeps entries whose individual's FullName equals it, so
    ' two members with the same full name are listed together.
    If m_filterText = "Family" Then
      FilteredAssignedGoalItems = New ObservableCollection(Of CarePlanGoalAssignedVM)(Me.m_AssignedGoalHistory.Where(Function(_Item) _Item.FamilyID IsNot Nothing))
    ElseIf m_filterText = "All" Then
      FilteredAssignedGoalItems = New ObservableCollection(Of CarePlanGoalAssignedVM)(Me.m_AssignedGoalHistory.Select(Function(_Item) _Item))
    ElseIf m_filterText Is Nothing Then
      FilteredAssignedGoalItems = New ObservableCollection(Of CarePlanGoalAssignedVM)
    Else
      FilteredAssignedGoalItems = New ObservableCollection(Of CarePlanGoalAssignedVM)(Me.m_AssignedGoalHistory.Where(Function(_Item) _Item.IndividualID IsNot Nothing AndAlso _Item.Individual.FullName = Me.m_filterText))
    End If
    ' For example, filtering on a member with no history gives a count of zero, so IsShowNoResult
    ' becomes True and IsShowResult False.
    m_IsShowNoResult = (FilteredAssignedGoalItems.Count = 0)
    RaisePropertyChanged("IsShowNoResult")
    RaisePropertyChanged("IsShowResult")
    RaisePropertyChanged("FilteredAssignedGoalItems")
    ' Assigned is raised as well so the details binding refreshes after the list is rebuilt.
    RaisePropertyChanged("Assigned")
  End Sub

  Public Sub ClearAllMaintainGoalValidationErrors()
    ClearAllValidationErrors()
    HideValidationError()
  End Sub
  Public Sub AddMaintainGoalValidationError(ByVal title As String, ByVal Msg As String)
    AddValidationError(title, Msg, MessageType.Erratum)
  End Sub
  Public Sub ShowValidationError()
    IsValidationErrorSummaryVisible = True
  End Sub
  Public Sub HideValidationError()
    IsValidationErrorSummaryVisible = False
  End Sub

  ''' <summary>
  ''' The filter is reset to "All" only after a successful save. The field is written directly to
  ''' avoid a second FilterAssigned call through the setter, and the change is then raised by hand.
  ''' </summary>
  Public Sub OnAssignGoals(ByVal Param As Object)
    ''add goals to the observable collection
    If Save() Then
      m_filterText = "All"
      Me.FilterAssigned()
      RaisePropertyChanged("SelectedIndividualFilter")
    End If
  End Sub

  ''' <summary>
  ''' Navigates back without checking PageIsDirty.
  ''' </summary>
  Public Sub OnCancel(ByVal Param As Object)
    'Change the page back
    EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
  End Sub

  ''' <summary>
  ''' A new editor is created on every call and passed Assigned as is, which may be Nothing. Its
  ''' save and cancel events are wired to this view model.
  ''' </summary>
  Public Sub OnEditDatesCommentGoal(ByVal Param As Object)
        ClearAllMaintainGoalValidationErrors()
        HideValidationError()

        ' Each call builds a fresh instance, so handlers from earlier calls stay attached only to
        ' the earlier instances.
        EditDatesCommentGoal = New EditDatesCommentGoalVM(Assigned)
        AddHandler EditDatesCommentGoal.CancelButtonPressed, AddressOf OnEditDatesCommentGoalCancelled
        AddHandler EditDatesCommentGoal.SaveButtonPressed, AddressOf OnEditDatesCommentGoalSaved
        EditDatesCommentGoal.AppPermissionCode = 10100 'AppPermissionCode.Associate_Goal_To_Participant 
        EditDatesCommentGoal.MessageBoxVM = Me.MessageBoxVM
        EditDatesCommentGoal.ShowPopup = True


    End Sub

  Public Sub OnGoalsList(ByVal Param As Object)
    ClearAllMaintainGoalValidationErrors()
    HideValidationError()
    ' The popup is given only active goals that cannot apply to the family, along with this view
    ' model.
    GoalsList = New GoalsListVM(Me, m_AllGoals.Where(Function(_i) _i.IsActive AndAlso _i.CanApplyToFamily = False).ToList)

    GoalsList.MessageBoxVM = Me.MessageBoxVM
    GoalsList.ShowPopup = True
    RaisePropertyChanged()
  End Sub
  Public Sub OnAddFreeFormGoal(ByVal Param As Object)
    ' Passing Nothing opens the popup for a new goal, while EditFreeFormGoal passes the goal to
    ' edit.
    m_AddFreeFormGoalVM = New AddFreeFormGoalVM(m_Individuals, Me, Nothing)
    AddFreeFormGoalVM.MessageBoxVM = Me.MessageBoxVM
    AddFreeFormGoalVM.ShowPopup = True
    RaisePropertyChanged()
  End Sub
  Public Sub EditFreeFormGoal(ByVal Goal As CarePlanGoalVM)
    m_AddFreeFormGoalVM = New AddFreeFormGoalVM(m_Individuals, Me, Goal)
    AddFreeFormGoalVM.MessageBoxVM = Me.MessageBoxVM
    AddFreeFormGoalVM.ShowPopup = True
    RaisePropertyChanged()

  End Sub

  ''' <summary>
  ''' Holds the assignment chosen when removal was requested. The confirmation callback deletes this
  ''' one even if Assigned changes while the dialog is open.
  ''' </summary>
  Dim SelectedItem As CarePlanGoalAssignedVM
  Public Sub OnRemoveAssignedGoal(ByVal Param As Object)
        ClearAllMaintainGoalValidationErrors()

        SelectedItem = m_Assigned
        If SelectedItem Is Nothing Then Return
        ' Only an assignment created today may be removed. Older ones get the AllowDelete notice
        ' with a no-op callback. Param is forwarded as the passed parameter, and
        ' OnMessageBoxOkCancel deletes only when that parameter is non-null.
        If SelectedItem.CreadtedDate = TormevoDate.Today.Date Then
            ShowMessageBox(StringTable.CarePlan.MaintainGoals.RemoveAssignedGoalConfirmation, "Remove Goal", MessageBoxButton.YesNo, MessageBoxImage.Information, Param, AddressOf OnMessageBoxOkCancel, False, False)
        Else
            ShowMessageBox(StringTable.CarePlan.MaintainGoals.AllowDelete, "Warning!", MessageBoxButton.OK, MessageBoxImage.Information, Param, AddressOf OnMessageBoxClosed, False, False)
        End If
        RaisePropertyChanged("FilteredAssignedGoalItems")
    End Sub

    ''' <summary>
    ''' On Yes, deletes the stored assignment by ID, clears the details items and removes the entry
    ''' from both lists. SingleOrDefault throws if a list holds two entries with that ID. The filter
    ''' is rebuilt whatever the answer.
    ''' </summary>
    Public Sub OnMessageBoxOkCancel(ByVal Param As MessageBoxButtonPressedEventArgs)
    If Param.PassedParameter IsNot Nothing Then
      If Param.Result = MessageBoxResult.Yes Then
                Dim CPGA As New CarePlanGoalAssigned
                CPGA.DeleteCarePlanGoalAssigned(SelectedItem.ID)
                m_AssignedItems.Clear()
                RaisePropertyChanged("AssignedItems")
                RaisePropertyChanged("IsDetailsPanelVisible")
                m_AssignedGoalItems.Remove((From x In m_AssignedGoalItems Where x.ID = SelectedItem.ID).SingleOrDefault)
                m_AssignedGoalHistory.Remove((From x In m_AssignedGoalHistory Where x.ID = SelectedItem.ID).SingleOrDefault)
                PostStatusMessage("The goal was deleted successfully.")
      End If
    End If
        FilterAssigned()
        RaisePropertyChanged("FilteredAssignedGoalItems")

    End Sub
  Public Sub OnMessageBoxClosed(ByVal Param As Object)

  End Sub

  Public Sub InvokePropertyChanged()
    RaisePropertyChanged()
  End Sub

  ''' <summary>
  ''' Merges goals returned from a popup. A goal whose ID is already present has its CarePlanGoal
  ''' refreshed in place. A new goal is appended, marks the page dirty and gets one GoalItem per
  ''' individual.
  ''' </summary>
  Public Sub AddGoals(ByVal _SelectedGoals As ObservableCollection(Of CarePlanGoalVM))
    ''add goalvm for any new goals added

    Dim AvailableGoals As ObservableCollection(Of CarePlanGoalVM) = IndividualGoalItems.AvailableGoals
    Dim GoalItems As List(Of GoalItem) = IndividualGoalItems.GoalItems
    Dim exist As Boolean
    For Each newGoal In _SelectedGoals
      exist = False
      For Each oldGoal In IndividualGoalItems.AvailableGoals
        If oldGoal.ID = newGoal.ID Then
          exist = True
          oldGoal.CarePlanGoal = newGoal.CarePlanGoal
          Exit For
        End If
      Next

      If exist Then
        'no need for any more work here at all
      Else
        AvailableGoals.Add(newGoal)
        ' Only newly added goals mark the page dirty; refreshing an existing goal does not.
        PageIsDirty = True
        For Each Ind As Individual In m_Individuals
          Dim i As New GoalItem With {.Goal = newGoal, .Individual = Ind}
          With i
            .Individual = Ind
            .Goal = newGoal
            .IsEnabled = False
            ''Find out if the goal applies to the individual
            If newGoal.WicCategory Is Nothing = False Then
              If Ind.IsWoman Then
                Dim LocalWoman As Woman = Ind
                For Each WicCategoryID As WicCategory In newGoal.WicCategory
                  If LocalWoman.WicCategory = WicCategoryID Then
                    .IsEnabled = True
                    Exit For
                  End If
                Next
              Else
                ' Every individual who is not a woman is converted to Child, so the conversion
                ' fails for any other kind of individual.
                Dim LocalChild As Child = Ind
                For Each WicCategoryID As WicCategory In newGoal.WicCategory
                  If LocalChild.WicCategory = WicCategoryID Then
                    .IsEnabled = True
                    Exit For
                  End If
                Next
              End If
            Else
              .IsEnabled = True
            End If
          End With
          GoalItems.Add(i)
        Next
      End If

    Next
    ' Rebuilt so the grid picks up the added goals and items.
    IndividualGoalItems = New AvailableIndividualGoalItems(m_Individuals, AvailableGoals, GoalItems, Me)
  End Sub


  Private Sub OnEditDatesCommentGoalCancelled()

  End Sub

  ''' <summary>
  ''' Replaces the edited assignment by ID in the current list, only when it is present there, and
  ''' always in the history list. The edited entry is appended, so it moves to the end of each list.
  ''' Setting Assigned shows the details panel before the filter is rebuilt.
  ''' </summary>
  Private Sub OnEditDatesCommentGoalSaved(EditedCarePlanGoal As CarePlanGoalAssignedVM)
    'update the Assigned property, then update the corresponding objects in the list.

    Dim AssignedGoalRemove = (From _I In m_AssignedGoalItems Where _I.ID = EditedCarePlanGoal.ID).SingleOrDefault
    If AssignedGoalRemove IsNot Nothing Then
      m_AssignedGoalItems.Remove(AssignedGoalRemove) 'remove the existing goal so we can do an add.
      m_AssignedGoalItems.Add(EditedCarePlanGoal)
    End If

    Dim PreviousAssigned = (From _I In m_AssignedGoalHistory Where _I.ID = EditedCarePlanGoal.ID).SingleOrDefault
    ' When no history entry has the ID, Remove receives Nothing and returns False, and the edited
    ' entry is still added.
    m_AssignedGoalHistory.Remove(PreviousAssigned)
    m_AssignedGoalHistory.Add(EditedCarePlanGoal)

    Assigned = EditedCarePlanGoal
    FilterAssigned()
    RaisePropertyChanged()
  End Sub
#End Region '' Command Methods

#Region "Commands"
  ''' <summary>
  ''' Every command getter returns a new RelayCommand. All of them except cancel and the
  ''' dates/comment editor are blocked while NavPageIsReadOnly is True.
  ''' </summary>
  Public ReadOnly Property BPSaveCommand As ICommand
    Get
      Return New RelayCommand(AddressOf OnAssignGoals, Function() Not NavPageIsReadOnly)
    End Get
  End Property

  Public ReadOnly Property BPCancelCommand As ICommand
    Get
      Return New RelayCommand(AddressOf OnCancel)
    End Get
  End Property

  Public ReadOnly Property AddFreeFormGoalCommand As ICommand
    Get
      Return New RelayCommand(AddressOf OnAddFreeFormGoal, Function() Not NavPageIsReadOnly)
    End Get
  End Property

  Public ReadOnly Property EditDatesCommentGoalCommand As ICommand
    Get
      Return New RelayCommand(AddressOf OnEditDatesCommentGoal, Function() SecurityManager.HasAccess(10100, Family IsNot Nothing AndAlso Family.ClinicID = Tormevo.Model.Clinic.Current.ID))
    End Get
  End Property

  Public ReadOnly Property GoalsListCommand As ICommand
    Get
      Return New RelayCommand(AddressOf OnGoalsList, Function() Not NavPageIsReadOnly)
    End Get
  End Property

  Public ReadOnly Property RemoveAssignedGoalCommand As ICommand
    Get
      Return New RelayCommand(AddressOf OnRemoveAssignedGoal, Function() Not NavPageIsReadOnly)
    End Get
  End Property
#End Region ' Commands

#Region "Validate and Save"
  ''' <summary>
  ''' Clears earlier errors first. Selecting nothing yields one error. Otherwise each selected
  ''' individual item is checked against current assignments for the same individual and goal ID.
  ''' For example, if a member already has goal 7 and goal 7 is ticked again for that member, the
  ''' result is "already assigned for" that member.
  ''' </summary>
  Public Function Validate() As Boolean Implements ISavable.Validate
    ClearAllMaintainGoalValidationErrors()
    Dim SelectedFamilyGoals As IEnumerable(Of FamilyGoal) = AvailableFamilyGoalItems.Where(Function(x) x.IsSelected)
    Dim SelectedIndividualGoals As IEnumerable(Of GoalItem) = m_AvailableIndividualGoalItems.GoalItems.Where(Function(x) x.IsSelected)
    If SelectedFamilyGoals.Count + SelectedIndividualGoals.Count = 0 Then
      AddValidationError("AvailableFamilyGoalItems", "Please select at least one Family/Individual goal to assign.", MessageType.Erratum)
      IsValidationErrorSummaryVisible = True
      Return False
    Else
      For Each Item As GoalItem In SelectedIndividualGoals
        For Each AssignedItem As CarePlanGoalAssignedVM In m_AssignedGoalItems
          ' Family-level assignments have no Individual and are skipped in the individual check.
          If AssignedItem.Individual IsNot Nothing Then
            If Item.Individual.ID = AssignedItem.Individual.ID AndAlso Item.Goal.ID = AssignedItem.CarePlanGoalID Then
              AddValidationError("AvailableIndividualGoalItems", String.Format("The goal - '{0}' is already assigned for {1}.", Item.Goal.Name, AssignedItem.Individual.FullName), MessageType.Erratum)
              Exit For
            End If
          End If
        Next
        ' Errors only accumulate, so after the first duplicate IsValid stays False and no further
        ' individual items are checked.
        If Not IsValid Then
          Exit For
        End If
      Next
      ' Family goals are matched on goal ID alone against every current assignment, and this loop
      ' does not stop early, so several messages can appear.
      For Each FamilyItem As FamilyGoal In SelectedFamilyGoals
        For Each AssignedItem As CarePlanGoalAssignedVM In m_AssignedGoalItems
          If FamilyItem.ID = AssignedItem.CarePlanGoalID Then
            AddValidationError("AvailableFamilyGoalItems", "The family goal is already assigned.", MessageType.Erratum)
            Exit For
          End If
        Next
      Next
      IsValidationErrorSummaryVisible = Not IsValid
      Return IsValid
    End If
  End Function

  ''' <summary>
  ''' Assignments are built only after Validate passes. Each selected item becomes a new assignment
  ''' dated today for assigned, target and outcome dates, with the default outcome. The item is then
  ''' deselected. A missing individual, family or goal throws.
  ''' </summary>
  Public Function Save() As Boolean Implements ISavable.Save
    If Validate() Then
      ' FirstOrDefault yields Nothing when the configuration has no outcome with that ID, and
      ' Nothing is then stored as the outcome.
      Dim DefaultOutcome As Tormevo.Model.Lookup.CarePlanGoalOutcome = Tormevo.Model.Configuration.Current.CarePlanGoalOutcomes.Where(Function(_Item) _Item.ID = 1).FirstOrDefault
      Dim NewAssignedGoals As New List(Of CarePlanGoalAssigned)
      IsValidationErrorSummaryVisible = False
      For Each Item As GoalItem In m_AvailableIndividualGoalItems.GoalItems
        If Item.IsSelected Then
          Dim NewAssigned As New CarePlanGoalAssigned
          With NewAssigned
            If Item.Individual IsNot Nothing Then
              .Individual = Item.Individual
              .IndividualID = Item.Individual.ID
            Else
              Throw New Exception("Individual is not set")
            End If
            If Item.Goal.CarePlanGoal IsNot Nothing Then
              .CarePlanGoal = Item.Goal.CarePlanGoal
            Else
              Throw New Exception("Care Plan Goal is not set")
            End If
            .CarePlanGoalOutcome = DefaultOutcome
            .Description = "Assigned Goal"
            .AssignedDate = TormevoDate.Today
            .TargetDate = TormevoDate.Today
            .OutcomeDate = TormevoDate.Today
          End With
          NewAssignedGoals.Add(NewAssigned)
          Item.IsSelected = False
          RaisePropertyChanged("IsSelected")
        End If
      Next
      For Each FamilyItem As FamilyGoal In AvailableFamilyGoalItems
        If FamilyItem.IsSelected Then
          Dim NewAssigned As New CarePlanGoalAssigned
          With NewAssigned
            If Family IsNot Nothing Then
              .FamilyID = Family.ID
              .Family = Family
            Else
              Throw New Exception("Family is not set")
            End If
            If FamilyItem.CarePlanGoal IsNot Nothing Then
              .CarePlanGoal = FamilyItem.CarePlanGoal
            Else
              Throw New Exception("Care Plan Goal is not set")
            End If
            .CarePlanGoalOutcome = DefaultOutcome
            .Description = "Assigned Goal"
            .AssignedDate = TormevoDate.Today
            .TargetDate = TormevoDate.Today
            .OutcomeDate = TormevoDate.Today
          End With
          NewAssignedGoals.Add(NewAssigned)
          FamilyItem.IsSelected = False
          RaisePropertyChanged("IsSelected")
        End If
      Next
      ' All new assignments are persisted in one call before being wrapped into both lists.
      CarePlanGoalAssigned.AddOrUpdateCarePlanGoalAssignedAll(NewAssignedGoals)
      For Each SavedGoal As CarePlanGoalAssigned In NewAssignedGoals
        m_AssignedGoalItems.Add(New CarePlanGoalAssignedVM(SavedGoal))
        m_AssignedGoalHistory.Add(New CarePlanGoalAssignedVM(SavedGoal))
      Next
      PostStatusMessage("The goals were assigned successfully.")
      ' Other listeners learn of the save through this published event.
      EventAggregatorservice.EventService.GetEvent(Of SavePageUpdateTime).Publish(Nothing)
      ' Clearing the flag also resets the dirty state of the child items.
      PageIsDirty = False
    End If
    ' True only when validation passed and nothing remains dirty. Because the getter reports dirty
    ' while validation errors exist, a failed validation always returns False.
    Return IsValid AndAlso Not PageIsDirty
  End Function
#End Region ' Validate and Save

End Class
