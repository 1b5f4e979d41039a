' Maintains which staff training types are assigned to each app role, and writes those assignments
' and the matching staff training history through the model view models. Choosing a role fills an
' available list and a selected list from the active training types. Any change to either list
' sets ThereAreAssignmentChanges, which triggers a save prompt when the user moves to another
' role. Each save goes through a confirmation box whose callback calls
' UpdateAppRoleToStaffTrainingTypeForAppRole with either the live selected list or a copy taken
' for the role being left. A snapshot taken when the training type popup opens lets the reload
' after it closes keep unsaved choices.
Option Infer On

Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Framework
Imports Tormevo.Model
Imports Tormevo.Framework.Collections

Public Class AssociateTrainingTypeMaintenance
    Inherits ViewModelBase

#Region " Properties "
    ''' <summary>
    ''' Set True by OnItemSelected; the only place that sets it False is OnItemSelected, and only
    ''' when the selected list is Nothing.
    ''' </summary>
    Private m_SaveEnabled As Boolean

    Public Property SaveEnabled() As Boolean
        Get
            Return m_SaveEnabled
        End Get
        Set(value As Boolean)
            m_SaveEnabled = value
            RaisePropertyChanged("SaveEnabled")
        End Set
    End Property


    ''' <summary>
    ''' Popup view model for editing training types; the constructor hooks its OnPopupClosed event
    ''' and InitialValuesLoad hands it this page's MessageBoxVM.
    ''' </summary>
    Private m_manageTrainingTypesData As New ManageTrainingTypes

    Public Property ManageTrainingTypesData() As ManageTrainingTypes
        Get
            Return m_manageTrainingTypesData
        End Get
        Set(value As ManageTrainingTypes)
            m_manageTrainingTypesData = value
            RaisePropertyChanged("ManageTrainingTypesData")
        End Set
    End Property


    Private m_appRoles As New ThreadSafeObservableCollection(Of AppRoleVM)

    ''' <summary>
    ''' Virtually a grid of App Roles in the system
    ''' </summary>
    Public ReadOnly Property AppRoles() As ThreadSafeObservableCollection(Of AppRoleVM)
        Get
            ' The field starts as an empty collection that InitialValuesLoad fills, so this lazy
            ' load runs only if the field has become Nothing; it then preselects the first role
            ' through the field, bypassing the SelectedAppRole setter and its list reload.
            If m_appRoles Is Nothing = True Then
                m_appRoles = AppRoleVM.GetAllAppRoles
                If (m_appRoles Is Nothing = False) And (m_appRoles.Count > 0) Then
                    m_selectedAppRole = m_appRoles(0)
                End If
            End If

            Return m_appRoles
        End Get
    End Property

    Private m_selectedAppRole As AppRoleVM

    ''' <summary>
    ''' The Selected App Role on the Gid
    ''' </summary>
    Public Property SelectedAppRole() As AppRoleVM
        Get
            Return m_selectedAppRole
        End Get
        Set(value As AppRoleVM)
            If value IsNot Nothing Then
                Dim previousAppRole As AppRoleVM

                previousAppRole = m_selectedAppRole

                'we reset this lit for we do not cache this once we leave an AppRole
                m_SelectedAppRoleStaffTrainingTypesListPriorToModificationOfTrainingTypes = Nothing

                ' Runs before the new role is stored, so the prompt names the role being left and
                ' copies its still-loaded selections; the snapshot was cleared just above so the
                ' reload for the new role shows all its stored assignments.
                CheckForPreviousChanges(previousAppRole)

                m_selectedAppRole = value

                ' Reloads both lists for the new role, which clears them; this is why
                ' CheckForPreviousChanges copies the selections first.
                OnSelectedAppRoleChanged()
            End If

            ' Runs even when value is Nothing, so a null selection still marks the page dirty.
            PageIsDirty = True
            RaisePropertyChanged("SelectedAppRole")
        End Set
    End Property

    Public Overloads Property AppRoleStaffTrainingTypesAvailibleList As ObservableCollection(Of Object)
        Get
            Return m_AppRoleStaffTrainingTypesAvailibleList
        End Get
        Set(value As ObservableCollection(Of Object))
            m_AppRoleStaffTrainingTypesAvailibleList = value
            ' Removing before adding keeps the handler from being attached twice when the same
            ' collection is assigned again.
            RemoveHandler m_AppRoleStaffTrainingTypesAvailibleList.CollectionChanged, AddressOf Me.OnAppRoleStaffTrainingTypesAvailibleListCollectionChanged
            AddHandler m_AppRoleStaffTrainingTypesAvailibleList.CollectionChanged, AddressOf Me.OnAppRoleStaffTrainingTypesAvailibleListCollectionChanged
            RaisePropertyChanged("AllSelectedStaffTrainingTypes")
        End Set
    End Property
    Public Overloads Property AppRoleStaffTrainingTypesSelectedList As ObservableCollection(Of Object)
        Get
            Return m_AppRoleStaffTrainingTypesSelectedList
        End Get
        Set(value As ObservableCollection(Of Object))
            m_AppRoleStaffTrainingTypesSelectedList = value
            RemoveHandler m_AppRoleStaffTrainingTypesSelectedList.CollectionChanged, AddressOf Me.OnAppRoleStaffTrainingTypesSelectedListCollectionChanged
            AddHandler m_AppRoleStaffTrainingTypesSelectedList.CollectionChanged, AddressOf Me.OnAppRoleStaffTrainingTypesSelectedListCollectionChanged
            RaisePropertyChanged("AllSelectedStaffTrainingTypes")
        End Set
    End Property

    Private m_AllSelectedStaffTrainingTypes As New ThreadSafeObservableCollection(Of StaffTrainingTypeVM)

    ''' <summary>
    ''' Loaded when the instance is built and reloaded by every
    ''' LoadSelectedAppRoleStaffTraingingTypeLists call, so types added in the popup appear after it
    ''' closes.
    ''' </summary>
    Private m_AllStaffTrainingTypes As ThreadSafeObservableCollection(Of StaffTrainingTypeVM) = StaffTrainingTypeVM.GetAllStaffTrainingTypes

    Private m_AppRoleStaffTrainingTypesAvailibleList As New ObservableCollection(Of Object)

    Private m_AppRoleStaffTrainingTypesSelectedList As New ObservableCollection(Of Object)

    ''' <summary>
    ''' Represents Changes have been made to this App Role that have not yet been persisted. This information is used to warn user to
    ''' save those changes once they switch to a new App Role on the Grid
    ''' </summary>
    Private m_thereAreAssignmentChanges As Boolean = False

    ''' <summary>
    ''' Copy of the selected list for the role being left, filled by CheckForPreviousChanges and
    ''' read by OnSavePreviousItemConfirmationReceived; cleared by either save callback.
    ''' </summary>
    Private m_PreviousAppRoleStaffTrainingTypesSelectedList As New ObservableCollection(Of Object)

    ''' <summary>
    ''' Snapshot of the selected list taken by OnShowPopup. Nothing means every stored assignment is
    ''' shown; a collection, even an empty one, limits stored assignments to those in it and adds
    ''' back any snapshot items that are not stored. The SelectedAppRole setter sets it to Nothing
    ''' on each role change.
    ''' </summary>
    Private m_SelectedAppRoleStaffTrainingTypesListPriorToModificationOfTrainingTypes As New ObservableCollection(Of Object)

    Public Property ThereAreAssignmentChanges As Boolean
        Get
            Return m_thereAreAssignmentChanges
        End Get
        Set(value As Boolean)
            m_thereAreAssignmentChanges = value
            RaisePropertyChanged("ThereAreAssignmentChanges")
        End Set
    End Property
#End Region

#Region " Constructor "

    ''' <summary>
    ''' InitialValuesLoad runs before the collection handlers are attached,
    ''' ThereAreAssignmentChanges is still False so the setter prompts for nothing, and the reload
    ''' resets the flag, so the initial load never counts as a user change.
    ''' </summary>
    Sub New()
        InitialValuesLoad()

        'Reset Associated Event Handlers
        AddHandler m_AppRoleStaffTrainingTypesAvailibleList.CollectionChanged, AddressOf Me.OnAppRoleStaffTrainingTypesAvailibleListCollectionChanged
        AddHandler m_AppRoleStaffTrainingTypesSelectedList.CollectionChanged, AddressOf Me.OnAppRoleStaffTrainingTypesSelectedListCollectionChanged
        ' Each popup close reloads the lists, where the snapshot from OnShowPopup decides which
        ' stored assignments show.
        AddHandler ManageTrainingTypesData.OnPopupClosed, AddressOf Me.OnPopupClosed
    End Sub

#End Region

#Region " Methods "

    Private Sub OnPopupClosed()
        LoadSelectedAppRoleStaffTraingingTypeLists()
    End Sub


    ''' <summary>
    ''' Called last in InitialValuesLoad: clears the dirty flag that the SelectedAppRole setter
    ''' raised during loading and ends the loading state.
    ''' </summary>
    Private Sub InitialLoadValuesCompleteCallBack()

        'Initial Page Load
        PageIsDirty = False
        IsPageLoading = False

        RaisePropertyChanged()
    End Sub

#Region " Save Item Selected "


    Public ReadOnly Property ItemCommand As ICommand
        Get
            ' A new RelayCommand is built on each get; it can run only when the user has access to
            ' the Maintain_Training_Type code.
            Return New RelayCommand(AddressOf OnItemSelected, Function(e) SecurityManager.HasAccess(SecurityAccessCodes.Maintain_Training_Type, True))
        End Get
    End Property

    Private Sub OnItemSelected(ByVal Obj As Object)
        PageIsDirty = True
        ' The count test never fails for an existing list, so SaveEnabled becomes True whenever
        ' the selected list exists, even when it is empty.
        If AppRoleStaffTrainingTypesSelectedList IsNot Nothing AndAlso AppRoleStaffTrainingTypesSelectedList.Count >= 0 Then
            SaveEnabled = True
        Else
            SaveEnabled = False
        End If
    End Sub

#End Region

#Region " Save Tab Changes to Server "

    Public ReadOnly Property BPSaveCommand As ICommand
        Get
            ' Save needs update access, not just access, to the training type code.
            Return New RelayCommand(AddressOf OnSave, Function(e) SecurityManager.HasUpdateAccess(SecurityAccessCodes.Maintain_Training_Type, True))
        End Get
    End Property

    Private Sub OnSave(ByVal NavigateTo As Object)
        ' Goes through the all-staff warning; only a Yes there reaches OnSaveConfirmationReceived,
        ' which persists the current role with the live selected list.
        DisplaySaveUpdateWarning(Me.SelectedAppRole)
    End Sub

#End Region

#Region " Cancel "

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnCancel(ByVal NavigateTo As Object)
        ' Navigates back without saving or prompting, even when ThereAreAssignmentChanges is True.
        EventService.GetEvent(Of Clinic.ViewModel.Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

#End Region

#Region " Show Popup  "

    Public ReadOnly Property ShowPopupCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnShowPopup)
        End Get
    End Property

    Private Sub OnShowPopup(ByVal NavigateTo As Object)
        ' A fresh snapshot each time the popup opens; an empty selection gives an empty,
        ' non-Nothing snapshot, so after closing no stored assignment is shown as selected unless
        ' it was selected before opening.
        m_SelectedAppRoleStaffTrainingTypesListPriorToModificationOfTrainingTypes = New ObservableCollection(Of Object)
        If m_AppRoleStaffTrainingTypesSelectedList IsNot Nothing AndAlso m_AppRoleStaffTrainingTypesSelectedList.Count > 0 Then
            For Each o As Object In m_AppRoleStaffTrainingTypesSelectedList
                m_SelectedAppRoleStaffTrainingTypesListPriorToModificationOfTrainingTypes.Add(o)
            Next
        End If
        ManageTrainingTypesData.PageIsReadOnly = Me.PageIsReadOnly
        ' Flips the flag rather than setting it, so a second invocation clears it.
        ManageTrainingTypesData.ShowPopup = Not ManageTrainingTypesData.ShowPopup
    End Sub

#End Region

    Private Sub OnAppRoleStaffTrainingTypesAvailibleListCollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        ' Any change to either list counts as unsaved, including the clears and adds done by
        ' reloads; LoadSelectedAppRoleStaffTraingingTypeLists corrects the flag afterwards.
        ThereAreAssignmentChanges = True
    End Sub

    Private Sub OnAppRoleStaffTrainingTypesSelectedListCollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        ThereAreAssignmentChanges = True
    End Sub

    Private Sub OnSelectedAppRoleChanged()
        LoadSelectedAppRoleStaffTraingingTypeLists()
    End Sub

    ''' <summary>
    ''' Handles Checking if changes or additions were made to the previous App Role
    ''' </summary>
    Private Sub CheckForPreviousChanges(ByVal passedAppRole As AppRoleVM)

        ' Cleared on every call, so a copy left behind when the user answered No at the first
        ' prompt never carries over to the next role change.
        m_PreviousAppRoleStaffTrainingTypesSelectedList.Clear()
        If ThereAreAssignmentChanges = True Then

            ' The live list still holds the role being left; it is copied because
            ' OnSelectedAppRoleChanged clears and refills it once the setter stores the new role.
            For Each o As Object In m_AppRoleStaffTrainingTypesSelectedList
                m_PreviousAppRoleStaffTrainingTypesSelectedList.Add(o)
            Next

            'Prompt to save changes
            Me.ShowMessageBox(String.Format("Changes have been made to the previous role '{0}'.{1}Save these changes?", SelectedAppRole.Name, vbCrLf), "Save Previous Changes?", MessageBoxButton.YesNo, MessageBoxImage.Information, passedAppRole, AddressOf DisplaySaveUpdateWarning, True, False)
        Else
            'No changes
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Shared by both save paths so the warning text is the same.
    ''' </summary>
    Private Function GetSaveWarningString() As String

        Dim msg As New System.Text.StringBuilder
        msg.Append("This action will affect all staff in the system." & vbCrLf)
        msg.Append("All new training types will be added and cannot be" & vbCrLf)
        msg.Append("removed from staff training history. All training" & vbCrLf)
        msg.Append("removed will be inactivated for existing staff." & vbCrLf)
        msg.Append("Do you wish to proceed?" & vbCrLf)

        Return msg.ToString
    End Function

    ''' <summary>
    ''' Second step of the previous-role path: a No ends it; otherwise the role carried in
    ''' PassedParameter goes to the warning box, whose Yes reaches
    ''' OnSavePreviousItemConfirmationReceived.
    ''' </summary>
    Private Sub DisplaySaveUpdateWarning(ByVal passedParams As MessageBoxButtonPressedEventArgs)
        'Prompt to save changes

        If passedParams.Result = MessageBoxResult.No Then
            Exit Sub
        End If

        Me.ShowMessageBox(GetSaveWarningString(), "Save Previous Changes?", MessageBoxButton.YesNo, MessageBoxImage.Information, passedParams.PassedParameter, AddressOf OnSavePreviousItemConfirmationReceived, True, False)
    End Sub

    ''' <summary>
    ''' Used by OnSave for the current role; overloads are picked by argument type, and
    ''' CheckForPreviousChanges reaches the other one through its delegate.
    ''' </summary>
    Private Sub DisplaySaveUpdateWarning(ByVal passedAppRole As AppRoleVM)

        Me.ShowMessageBox(GetSaveWarningString(), "Save Previous Changes?", MessageBoxButton.YesNo, MessageBoxImage.Information, passedAppRole, AddressOf OnSaveConfirmationReceived, True, False)
    End Sub

    ''' <summary>
    ''' Saves the role being left using the copied list, not the live one, which now holds the new
    ''' role's selections. The copy is cleared whatever the answer, so a No drops those edits.
    ''' </summary>
    Public Sub OnSavePreviousItemConfirmationReceived(ByVal passedParams As MessageBoxButtonPressedEventArgs)

        If passedParams IsNot Nothing Then
            If passedParams.Result = MessageBoxResult.Yes Then
                Dim previousAppRole As AppRoleVM = DirectCast(passedParams.PassedParameter, AppRoleVM)

                UpdateAppRoleToStaffTrainingTypeForAppRole(previousAppRole, m_PreviousAppRoleStaffTrainingTypesSelectedList)

                ThereAreAssignmentChanges = False

                m_PreviousAppRoleStaffTrainingTypesSelectedList.Clear()
            End If
        End If

        m_PreviousAppRoleStaffTrainingTypesSelectedList.Clear()
    End Sub

    ''' <summary>
    ''' On Yes, persists the live selection for the role passed in and clears both the dirty and
    ''' change flags; the previous-role copy is cleared on every answer.
    ''' </summary>
    Public Sub OnSaveConfirmationReceived(ByVal passedParams As MessageBoxButtonPressedEventArgs)
        If passedParams IsNot Nothing Then
            If passedParams.Result = MessageBoxResult.Yes Then
                Dim appRole As AppRoleVM = DirectCast(passedParams.PassedParameter, AppRoleVM)

                UpdateAppRoleToStaffTrainingTypeForAppRole(appRole, Me.AppRoleStaffTrainingTypesSelectedList)

                PageIsDirty = False
                ThereAreAssignmentChanges = False


                m_PreviousAppRoleStaffTrainingTypesSelectedList.Clear()
            End If
        End If

        m_PreviousAppRoleStaffTrainingTypesSelectedList.Clear()
    End Sub

    Private Sub InitialValuesLoad()

        ''Not sure if retained collections will have event handling but in the case that they do be sure to remove all event handlers
        AppRoleStaffTrainingTypesAvailibleList.Clear()
        AppRoleStaffTrainingTypesSelectedList.Clear()

        'grab all App Roles
        Dim AllApps As IList(Of AppRoleVM) = AppRoleVM.GetAllAppRoles()

        ' Refills the existing collection rather than replacing it, so AppRoles keeps returning
        ' the same instance to bindings.
        m_appRoles.Clear()

        For Each app As AppRoleVM In AllApps
            m_appRoles.Add(app)
        Next

        If (m_appRoles Is Nothing = False) And (m_appRoles.Count > 0) Then
            ' Going through the property runs the setter, which clears the snapshot, loads the
            ' lists and marks the page dirty; InitialLoadValuesCompleteCallBack later clears that
            ' dirty flag.
            SelectedAppRole = m_appRoles(0)
        End If

        LoadSelectedAppRoleStaffTraingingTypeLists()

        'handles popup vms
        If MessageBoxVM Is Nothing Then MessageBoxVM = New MessageBoxVM
        ' Gives the popup the same message box, so its prompts show through this page.
        ManageTrainingTypesData.MessageBoxVM = MessageBoxVM
        '======= popup SetUp

        HelpLink = Help.Maintain_Training_Types

        InitialLoadValuesCompleteCallBack()

    End Sub

#End Region

#Region " Imports Not Needed after LoadTraining Type Item "

    ''' <summary>
    ''' Rebuilds both lists for SelectedAppRole from active training types and stored role links,
    ''' filtered by the snapshot. Example with snapshot {3,5} and stored {3,7}, all active: 3 goes
    ''' to selected; 5 is not stored but is in the snapshot, so it is added to selected and flags a
    ''' change; 7 is stored but not in the snapshot, so it flags a change and lands in available.
    ''' With snapshot Nothing, 3 and 7 are selected, 5 is available, and no change is flagged.
    ''' </summary>
    Private Sub LoadSelectedAppRoleStaffTraingingTypeLists()
        Dim revertThereAreAssignmentChanges As Boolean = False
        m_AllStaffTrainingTypes = StaffTrainingTypeVM.GetAllStaffTrainingTypes

        Me.AppRoleStaffTrainingTypesAvailibleList.Clear()
        Me.AppRoleStaffTrainingTypesSelectedList.Clear()

        Dim appRoleTrainingTypes As IList(Of AppRoletoStaffTrainingTypeVM)
        appRoleTrainingTypes = AppRoletoStaffTrainingTypeVM.GetAllAppRoletoStaffTrainingTypesByAppRoleID(Me.SelectedAppRole.ID)

        For Each stt As StaffTrainingTypeVM In m_AllStaffTrainingTypes
            ' Inactive types are skipped entirely, so they appear in neither list.
            If stt.IsActive = True Then
                For Each artt As AppRoletoStaffTrainingTypeVM In appRoleTrainingTypes
                    If artt.StaffTrainingTypeID = stt.ID Then
                        ' Nothing means no popup has been opened since the role was chosen, so
                        ' every stored assignment is shown.
                        If m_SelectedAppRoleStaffTrainingTypesListPriorToModificationOfTrainingTypes Is Nothing OrElse (From o As StaffTrainingTypeVM In m_SelectedAppRoleStaffTrainingTypesListPriorToModificationOfTrainingTypes Where o.ID = stt.ID).Any() Then
                            Me.AppRoleStaffTrainingTypesSelectedList.Add(stt)
                        Else
                            revertThereAreAssignmentChanges = True
                        End If
                        ' Stops at the first stored link for this type.
                        Exit For
                    End If
                Next

                'If the user selected to add the training type to the newly selected role, and then they 
                'click back to the 'prior' role, we still need to show that the change exists as a pending change.
                If (m_SelectedAppRoleStaffTrainingTypesListPriorToModificationOfTrainingTypes IsNot Nothing) AndAlso (m_SelectedAppRoleStaffTrainingTypesListPriorToModificationOfTrainingTypes.Count > 0) Then
                    For Each sttList As StaffTrainingTypeVM In m_SelectedAppRoleStaffTrainingTypesListPriorToModificationOfTrainingTypes
                        If (sttList.ID = stt.ID) Then
                            If (Me.AppRoleStaffTrainingTypesSelectedList.Contains(stt) = False) Then
                                Me.AppRoleStaffTrainingTypesSelectedList.Add(stt)
                                revertThereAreAssignmentChanges = True
                            End If
                            Exit For
                        End If
                    Next
                End If

                ' Anything not placed in the selected list above goes to available, so each active
                ' type lands in only one list.
                If (Me.AppRoleStaffTrainingTypesSelectedList.Contains(stt) = False) Then
                    Me.AppRoleStaffTrainingTypesAvailibleList.Add(stt)
                End If
            End If
        Next
        ' The clears above set the flag through the collection handlers. The final value is
        ' True only when snapshot items were added back or stored items left out.
        ThereAreAssignmentChanges = False
        ThereAreAssignmentChanges = revertThereAreAssignmentChanges
        RaisePropertyChanged()
    End Sub

    ''' <summary>
    ''' Computes the difference between the passed selection and the role's stored links and writes
    ''' it. Example with all types {2,4,6,8}, selected {2,4} and stored {4,6}: 6 is stored but not
    ''' selected, so its link is deleted and active histories for type 6 are inactivated; 2 is
    ''' selected but not stored, so a link and histories are created; 4 is in both and 8 is in
    ''' neither, so both are left alone.
    ''' </summary>
    Private Sub UpdateAppRoleToStaffTrainingTypeForAppRole(ByVal passedAppRole As AppRoleVM, ByVal passedSelectionList As ObservableCollection(Of Object))

        Dim appRoleTrainingTypes As IList(Of AppRoletoStaffTrainingTypeVM)
        appRoleTrainingTypes = AppRoletoStaffTrainingTypeVM.GetAllAppRoletoStaffTrainingTypesByAppRoleID(passedAppRole.ID)

        'Make one giant match list of all the training types for the app role
        Dim selectedStaffTrainingIDs As New List(Of Integer)
        Dim missingStaffTrainingIDs As New List(Of Integer)
        ' Despite its name, holds the type IDs the role currently has stored links for.
        Dim deletedStaffTrainingIDs As New List(Of Integer)

        For Each stt As StaffTrainingTypeVM In passedSelectionList
            selectedStaffTrainingIDs.Add(stt.ID)
        Next

        For Each sttID As StaffTrainingTypeVM In StaffTrainingTypeVM.GetAllStaffTrainingTypes
            If selectedStaffTrainingIDs.Contains(sttID.ID) = False Then
                missingStaffTrainingIDs.Add(sttID.ID)
            End If
        Next

        For Each artt As AppRoletoStaffTrainingTypeVM In appRoleTrainingTypes
            deletedStaffTrainingIDs.Add(artt.StaffTrainingTypeID)
        Next

        'Add missing ones and remove extra outgoing ones
        For Each sttID As StaffTrainingTypeVM In StaffTrainingTypeVM.GetAllStaffTrainingTypes

            'Delete Outgoing App Role <->  Staff Trainning Type List
            If missingStaffTrainingIDs.Contains(sttID.ID) = True And deletedStaffTrainingIDs.Contains(sttID.ID) = True Then
                ' Copied to a local so the query captures a stable value rather than the loop
                ' variable.
                Dim escapedID As Integer = sttID.ID
                ' SingleOrDefault throws if the role has more than one link for this type.
                Dim arttTemp As AppRoletoStaffTrainingTypeVM = (From e In appRoleTrainingTypes Where e.StaffTrainingTypeID = escapedID).SingleOrDefault

                If arttTemp Is Nothing = False Then
                    arttTemp.Delete()
                End If

                ' Histories are fetched by training type ID alone and are not filtered by role
                ' here, so every active history of that type is inactivated, each saved one by
                ' one.
                For Each stht As StaffTrainingHistoryVM In StaffTrainingHistoryVM.GetAllStaffTrainingHistorysByStaffTrainingTypeID(escapedID)
                    If stht.IsActive = True Then
                        stht.IsActive = False
                        stht.Save()
                    End If
                Next
            End If

            'Add New App Role <->  Staff Trainning Type List and ADD the Staff Training History
            If selectedStaffTrainingIDs.Contains(sttID.ID) = True And deletedStaffTrainingIDs.Contains(sttID.ID) = False Then
                Dim newArtt As New AppRoletoStaffTrainingTypeVM(passedAppRole.ID, sttID.ID)
                ' The link is saved before histories are created for the role's users.
                newArtt.Save()

                'Grab a List of all Users to assign the new useful items to
                Dim userTypeFilter As List(Of Integer) = (From userType In Configuration.Current.AppUserTypes Select userType.ID).ToList
                Dim searchFilter As New AppUserSearchFilter() With {.UserID = String.Empty, .IsUserIDExact = False, .IsFirstNameExact = False, .FirstName = String.Empty, .IsLastNameExact = False, .LastName = String.Empty, .ManageableAppUserTypeIDs = userTypeFilter, .SelectedAppRoleID = passedAppRole.ID, .ActiveUsersOnly = True, .ArchivedUsersOnly = False, .LockedUsersOnly = False, .GetStateUsers = False, .GetClinicUsers = False, .GetLocalAgencyUsers = False}
                Dim userList As IList(Of AppUser) = AppUser.GetUsersByCriteria(searchFilter)
                For Each user As AppUser In userList
                    'Create a new Staff Training History item for each user
                    Dim newStht As New StaffTrainingHistoryVM
                    newStht.IsActive = True
                    newStht.IsSystemAssigned = True
                    newStht.TrainingStatusID = 1
                    newStht.AppRoleID = passedAppRole.ID
                    newStht.AppUserID = user.ID
                    newStht.StaffTrainingTypeID = sttID.ID
                    ' Due dates count from today: a type with DueDateInDays of 30 gets a due date
                    ' 30 days out.
                    newStht.DueDate = TormevoDate.Today.AddDays(sttID.DueDateInDays)
                    newStht.Save()
                Next
            End If
        Next

        RaisePropertyChanged()

        ' Posted once all additions and deletions for the role are done.
        Me.PostStatusMessage(String.Format("Associated Training Types for the {0} Role were updated successfully.", passedAppRole.Name))

    End Sub


#End Region

End Class
