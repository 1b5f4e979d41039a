' Lists every peer group as a PeerGroupControl and drives creating, deleting and re-criteria-ing
' groups. The constructor loads the groups, all group criteria and the active criteria settings.
' It pairs each group with its criteria in memory and wires each control's delete events back
' here. Delete requests store the chosen group and control in fields; the confirmation callback
' then reads those fields to delete the group in the model and drop it from the list. Saving the
' criteria settings popup rebuilds the whole list and recomputes NewGroupEnabled, which is true
' only when settings exist and at least one criterion is active.
Imports Tormevo.Framework
Imports Tormevo.Model
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports Tormevo.ViewModel.DelegateCommandAB
Imports System.Windows.Input

Public Class PeerGroups
    Inherits ViewModelBase

    Implements INotShowVendorHeader

#Region "Declarations"

    ''' <summary>
    ''' The active criteria settings. They are passed to every PeerGroupControl and to each
    ''' PeerGroupCriteriaSettings built here, and reloaded after a popup save. They can be Nothing,
    ''' and then NewGroupEnabled stays False.
    ''' </summary>
    Private m_Settings As PeerGroupCriteriaSetting

    Private m_PeerGroups As New ObservableCollection(Of PeerGroupControl)

    ''' <summary>
    ''' m_SelectedGroup and m_SelectedGroupControl are written by the delete button handlers and
    ''' read later by OnMessageBoxDeletePeerGroup. They carry the target across the asynchronous
    ''' message box.
    ''' </summary>
    Private m_SelectedGroup As PeerGroup
    Private m_SelectedGroupControl As PeerGroupControl

    Private m_NewGroup As String
    ''' <summary>
    ''' Starts False and only becomes True once settings with an active criterion are found.
    ''' </summary>
    Private m_NewGroupEnabled As Boolean = False

    Private m_CriteriaSettings As PeerGroupCriteriaSettings
    Private m_DefinePeerGroup As DefinePeerGroup
    ''' <summary>
    ''' Registered with the base class in the constructor, and also handed to the criteria settings
    ''' popup, so both show messages through the same instance.
    ''' </summary>
    Private m_MessageBoxVM As New MessageBoxVM

#End Region

#Region "Properties"

    Public Property PeerGroups() As ObservableCollection(Of PeerGroupControl)
        Get
            Return m_PeerGroups
        End Get
        Set(ByVal value As ObservableCollection(Of PeerGroupControl))
            m_PeerGroups = value
            RaisePropertyChanged("PeerGroups")
        End Set
    End Property

    ''' <summary>
    ''' Has no change notification. The delete handlers write the backing field directly rather than
    ''' going through this setter.
    ''' </summary>
    Public Property SelectedGroup() As PeerGroup
        Get
            Return m_SelectedGroup
        End Get
        Set(ByVal value As PeerGroup)
            m_SelectedGroup = value
        End Set
    End Property

    Public Property NewGroup() As String
        Get
            Return m_NewGroup
        End Get
        Set(ByVal value As String)
            m_NewGroup = value
        End Set
    End Property

    Public Property NewGroupEnabled() As Boolean
        Get
            Return m_NewGroupEnabled
        End Get
        Set(ByVal value As Boolean)
            m_NewGroupEnabled = value
            RaisePropertyChanged("NewGroupEnabled")
        End Set
    End Property

    Public Property CriteriaSettings() As PeerGroupCriteriaSettings
        Get
            Return m_CriteriaSettings
        End Get
        Set(ByVal value As PeerGroupCriteriaSettings)
            m_CriteriaSettings = value
            RaisePropertyChanged("CriteriaSettings")
        End Set
    End Property

    Public Property DefinePeerGroup() As DefinePeerGroup
        Get
            Return m_DefinePeerGroup
        End Get
        Set(ByVal value As DefinePeerGroup)
            m_DefinePeerGroup = value
        End Set
    End Property

#End Region

#Region "Constructor"

    Public Sub New()

        ' Registers this view model's message box VM with the base class before any ShowMessageBox
        ' call can happen.
        Me.MessageBoxVM = m_MessageBoxVM

        ' Assign a Help file string to the HelpLink object
        Me.HelpLink = Help.Define_Peer_Groups

        Dim PeerGroupModel As New PeerGroup

        ' Inactive groups are included here. The refresh in OnCriteriaSettingsPopupClosed loads a
        ' different list.
        Dim AllPeerGroups As List(Of PeerGroup) = PeerGroupModel.GetAllPeerGroupsIncludingInactive
        ' Criteria for all groups are fetched in one call and matched per group in memory below,
        ' instead of one query per group.
        Dim AllCriteria As List(Of PeerGroupCriteria) = PeerGroup.GetCriteriaForAllPeerGroups

        m_Settings = PeerGroupModel.GetActiveSettings

        'Add all PeerGroups
        For Each PeerGroup As PeerGroup In AllPeerGroups
            Dim SomeCriteria As New PeerGroupCriteria
            ' FirstOrDefault gives Nothing when a group has no criteria row, and that Nothing is
            ' what the control receives. If several rows match, only the first is used.
            SomeCriteria = (From _g As PeerGroupCriteria In AllCriteria Where _g.PeerGroupID = PeerGroup.ID).FirstOrDefault

            Dim PeerGroupCtrl As New PeerGroupControl(PeerGroup, m_Settings, SomeCriteria)

            ' Both delete paths of every control come back to this view model, which owns the
            ' confirmation and the removal from the list.
            AddHandler PeerGroupCtrl.DeleteButtonPressed, AddressOf OnDeleteButtonPressed
            AddHandler PeerGroupCtrl.CannotDeleteButtonPressed, AddressOf OnCannotDeleteButtonPressed
            PeerGroups.Add(PeerGroupCtrl)
        Next

        ' CheckForActive reads m_Settings without a null check, so Nothing is handled here first.
        ' With no settings, new group creation is disabled.
        If Not IsNothing(m_Settings) Then
            NewGroupEnabled = CheckForActive()
        Else
            NewGroupEnabled = False
        End If

    End Sub

#End Region

#Region "Commands"

    ''' <summary>
    ''' Nav to define a new peer group
    ''' </summary>
    Public ReadOnly Property NavToDefineNewPeerGroup() As ICommand
        Get
            ' Each read of a command property builds a new RelayCommand. The can-execute check
            ' runs the same permission test that CriteriaSettingsPopup and NavToCriteriaSettings
            ' use.
            Return New RelayCommand(AddressOf OnNavToDefineNewPeerGroup, AddressOf PeerGroupCriteriaSettings_CanExecute)
        End Get
    End Property

    ''' <summary>
    ''' Nav to the peer group criteria settings
    ''' </summary>
    Public ReadOnly Property NavToCriteriaSettings() As ICommand
        Get
            Return New RelayCommand(AddressOf OnNavToCriteriaSettings, AddressOf PeerGroupCriteriaSettings_CanExecute)
        End Get
    End Property

    ''' <summary>
    ''' Nav to the peer group evaluation
    ''' </summary>
    Public ReadOnly Property NavToPeerGroupEvaluation() As ICommand
        Get
            ' This command uses its own inline permission check with a different code from
            ' PeerGroupCriteriaSettings_CanExecute.
            Return New RelayCommand(AddressOf OnNavToPeerGroupEvaluation, Function() Not SecurityManager.IsReadOnly(20041, False))
        End Get
    End Property

    ''' <summary>
    ''' Show the criteria settings popup window
    ''' </summary>
    Public ReadOnly Property CriteriaSettingsPopup() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCriteriaSettingsPopup, AddressOf PeerGroupCriteriaSettings_CanExecute)
        End Get
    End Property

    ''' <summary>
    ''' Show the define peer group popup window
    ''' </summary>
    Public ReadOnly Property DefineGroupPopup() As ICommand
        Get
            ' This command has no can-execute delegate, so it is always enabled regardless of
            ' permissions.
            Return New RelayCommand(AddressOf OnDefineGroupPopup)
        End Get
    End Property

    ''' <summary>
    ''' Cancel changes and return to the main view
    ''' </summary>
    Public ReadOnly Property BPCancelCommand() As ICommand

        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

#Region "Command Delegates"

    ''' <summary>
    ''' Nav to define a new peer group
    ''' </summary>
    ''' <param name="NavigateTo">Command Parameter - passed into the command, in this case not used.</param>
    Private Sub OnNavToDefineNewPeerGroup(ByVal NavigateTo As Object)
        ' Hides any summary left from an earlier failed attempt before validation runs again.
        IsValidationErrorSummaryVisible = False
        Validate("NewGroup")

        ' Checked right after Validate, so the NewGroup errors just recorded decide which branch
        ' runs.
        If IsValid Then
            Dim NavEvent As Events.VendorServicesNavigateEvent = EventAggregatorservice.EventService.GetEvent(Of Events.VendorServicesNavigateEvent)()
            Dim DefinePeerGroup As New DefinePeerGroup(NewGroup)
            ' The new DefinePeerGroup view model is seeded with the typed name and published with
            ' the view name for the navigation handler.
            NavEvent.Publish(New Events.NavMgrNavigationPayload() With {.View = "DefinePeerGroup", .ViewModel = DefinePeerGroup})
        Else
            IsValidationErrorSummaryVisible = True
            ' Raising a change for NewGroup makes the bound field refresh and show its new
            ' validation error.
            RaisePropertyChanged("NewGroup")
        End If

    End Sub

    ''' <summary>
    ''' Nav to the peer criteria settings
    ''' </summary>
    ''' <param name="param">Command Parameter - passed into the command, in this case not used.</param>
    Private Sub OnNavToCriteriaSettings(ByVal param As Object)
        Dim NavEvent As Events.VendorServicesNavigateEvent = EventAggregatorservice.EventService.GetEvent(Of Events.VendorServicesNavigateEvent)()
        Dim CriteriaSetting As New PeerGroupCriteriaSettings(m_Settings)
        NavEvent.Publish(New Events.NavMgrNavigationPayload With {.View = "PeerGroupCriteriaSettings", .ViewModel = CriteriaSetting})

        ' Cleared after publishing, so leaving this page does not count as having unsaved changes.
        PageIsDirty = False

    End Sub

    ''' <summary>
    ''' Nav to the peer group evaluation summary
    ''' </summary>
    ''' <param name="Paramater">Command Parameter - passed into the command, in this case not used.</param>
    Private Sub OnNavToPeerGroupEvaluation(ByVal Paramater As Object)
        Dim NavEvent As Events.VendorServicesNavigateEvent = EventAggregatorservice.EventService.GetEvent(Of Events.VendorServicesNavigateEvent)()

        ' This navigation publishes only a view name string, not a NavMgrNavigationPayload
        ' carrying a view model.
        NavEvent.Publish("PeerGroupEvaluation")

    End Sub

    ''' <summary>
    ''' Show the criteria settings popup window
    ''' </summary>
    ''' <param name="NavigateTo">Command Parameter - passed into the command, in this case not used.</param>
    Private Sub OnCriteriaSettingsPopup(ByVal NavigateTo As Object)

        ' A fresh popup view model is built from the current settings each time, and it shares
        ' this page's message box VM.
        Me.CriteriaSettings = New PeerGroupCriteriaSettings(m_Settings)
        Me.CriteriaSettings.AppPermissionCode = 20079
        Me.CriteriaSettings.MessageBoxVM = Me.MessageBoxVM
        Me.CriteriaSettings.ShowPopup = True

        ' A save in the popup triggers a full reload of the group list through
        ' OnCriteriaSettingsPopupClosed.
        AddHandler Me.CriteriaSettings.SaveButtonPressed, AddressOf OnCriteriaSettingsPopupClosed

    End Sub

    ''' <summary>
    ''' When the criteria settings popup closes.
    ''' </summary>
    Private Sub OnCriteriaSettingsPopupClosed()
        ' Clears the list and raises a change, so the view empties before the rebuild below.
        PeerGroups.Clear()
        RaisePropertyChanged("PeerGroups")

        Dim PeerGroupModel As New PeerGroup

        ' Unlike the constructor, this uses GetPeerGroupsExcludingMAR. After a save, the list may
        ' therefore hold different groups from the one first shown.
        Dim AllPeerGroups As List(Of PeerGroup) = PeerGroup.GetPeerGroupsExcludingMAR

        ' m_Settings is set to Nothing and a "Settings" change is raised before the fresh settings
        ' are loaded.
        m_Settings = Nothing
        RaisePropertyChanged("Settings")

        m_Settings = PeerGroupModel.GetActiveSettings

        Dim AllCriteria As List(Of PeerGroupCriteria) = PeerGroup.GetCriteriaForAllPeerGroups

        'Add all PeerGroups
        For Each PeerGroup As PeerGroup In AllPeerGroups
            Dim SomeCriteria As New PeerGroupCriteria
            SomeCriteria = (From _g As PeerGroupCriteria In AllCriteria Where _g.PeerGroupID = PeerGroup.ID).FirstOrDefault

            Dim PeerGroupCtrl As New PeerGroupControl(PeerGroup, m_Settings, SomeCriteria)

            AddHandler PeerGroupCtrl.DeleteButtonPressed, AddressOf OnDeleteButtonPressed
            AddHandler PeerGroupCtrl.CannotDeleteButtonPressed, AddressOf OnCannotDeleteButtonPressed
            PeerGroups.Add(PeerGroupCtrl)
        Next

        If Not IsNothing(m_Settings) Then
            ' Writes the backing field directly and raises a single NewGroupEnabled notification
            ' afterwards, instead of going through the setter.
            m_NewGroupEnabled = CheckForActive()
        Else
            m_NewGroupEnabled = False
        End If

        RaisePropertyChanged("NewGroupEnabled")

        PageIsDirty = False

    End Sub

    ''' <summary>
    ''' Show the define peer group popup window
    ''' </summary>
    ''' <param name="NavigateTo">Command Parameter - passed into the command, in this case not used.</param>
    Private Sub OnDefineGroupPopup(ByVal NavigateTo As Object)

        ' Unlike OnNavToDefineNewPeerGroup, this path does not run Validate, so a blank or
        ' duplicate name reaches DefinePeerGroup unchecked.
        Me.DefinePeerGroup = New DefinePeerGroup(NewGroup)
        Me.DefinePeerGroup.AppPermissionCode = 20012
        Me.DefinePeerGroup.ShowPopup = True

    End Sub

#Region "Methods"

    ''' <summary>
    ''' Stores the group and its control before the confirm box opens, because the OK/Cancel answer
    ''' arrives later in OnMessageBoxDeletePeerGroup.
    ''' </summary>
    Private Sub OnDeleteButtonPressed(ByVal _PeerGroup As PeerGroup, _PeerGroupControl As PeerGroupControl)
        m_SelectedGroup = _PeerGroup
        m_SelectedGroupControl = _PeerGroupControl
        ShowMessageBox(StringTable.VendorPeerGroup.PromptMessages.PeerGroupDeleteConfirm, "Delete Peer Group", MessageBoxButton.OkCancel, MessageBoxImage.Information, AddressOf OnMessageBoxDeletePeerGroup, False)
    End Sub

    'I would have loved to reuse OnDeleteButtonPressed, but it ended up being to different :(
    Private Sub OnCannotDeleteButtonPressed(ByVal _PeerGroup As PeerGroup, _PeerGroupControl As PeerGroupControl)
        m_SelectedGroup = _PeerGroup
        m_SelectedGroupControl = _PeerGroupControl
        ' The group name is put into the text. For a group named "Rural", the first line reads
        ' "Cannot Delete Rural!", with the reason on the next line.
        ShowMessageBox("Cannot Delete " + _PeerGroup.Name + "!" + vbNewLine +
                       "You cannot delete a Peer Group that has Vendors assigned to it.", _
                       "Cannot Delete Peer Group", MessageBoxButton.OK, MessageBoxImage.Exclamation, AddressOf OnDeletePeerGroupMessageClosed, False)
    End Sub

    ''' <summary>
    ''' The cannot-delete box is informational only, so its callback has nothing to do.
    ''' </summary>
    Private Sub OnDeletePeerGroupMessageClosed(ByVal e As MessageBoxButtonPressedEventArgs)
        Return
    End Sub

    Sub OnMessageBoxDeletePeerGroup(ByVal Param As MessageBoxButtonPressedEventArgs)

        ' A Nothing argument is ignored, and only Ok deletes. The model delete runs before the
        ' control is removed, so if the model call throws, the control stays in the list.
        If Not Param Is Nothing Then
            If Param.Result = MessageBoxResult.Ok Then
                m_SelectedGroup.DeletePeerGroup(m_SelectedGroup)
                PeerGroups.Remove(m_SelectedGroupControl)
            End If

        End If
    End Sub

#End Region

#Region "Helper Methods"

    ''' <summary>
    ''' Returns True if any of the fifteen criteria flags below is active, and False only when all
    ''' are off. m_Settings must not be Nothing, and both callers check that before calling.
    ''' </summary>
    Private Function CheckForActive() As Boolean

        Dim Result As Boolean = False
        With m_Settings
            If .PopulationCenterActive Then
                Result = True
            End If
            If .SalesVolumeActive Then
                Result = True
            End If
            If .WICSalesActive Then
                Result = True
            End If
            If .SNAPSalesActive Then
                Result = True
            End If
            If .UniqueParticipantsServedActive Then
                Result = True
            End If
            If .NumberOfRegistersActive Then
                Result = True
            End If
            If .NumberOfFulltimeEmployeesActive Then
                Result = True
            End If
            If .NumberOfParttimeEmployeesActive Then
                Result = True
            End If
            If .SquareFootageActive Then
                Result = True
            End If
            If .GeographicAreaActive Then
                Result = True
            End If
            If .StoreTypeActive Then
                Result = True
            End If
            If .HasScannersActive Then
                Result = True
            End If
            If .HasWICScannersActive Then
                Result = True
            End If
            If .Above50PercentActive Then
                Result = True
            End If
            If .PreviouslyAuthorizedActive Then
                Result = True
            End If
        End With

        Return Result

    End Function

#End Region

#Region "Can Execute Delegates"

    ''' <summary>
    ''' Determine if the current user has the correct permissions for Define in read only mode
    ''' </summary>
    ''' <param name="sender">Command parameter</param>
    ''' <returns>Boolean indicating whether to execute</returns>
    Private Function PeerGroupCriteriaSettings_CanExecute(ByVal sender As Object) As Boolean

        ' Shared by three commands. Each of them is enabled only when the user is not read-only
        ' for this permission code.
        Return Not SecurityManager.IsReadOnly(20079, False)

    End Function

#End Region

    ''' <summary>
    ''' Cancel button - navigate back
    ''' </summary>
    ''' <param name="NavigateTo">Command Parameter - passed into the command, in this case not used.</param>
    Private Sub OnCancel(ByVal NavigateTo As Object)
        Dim NavMgrEvnt As Events.NavigationManagerNavigateBackEvent = EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)()

        ' Navigation back carries no payload.
        NavMgrEvnt.Publish(Nothing)

    End Sub

#End Region

#Region "Validations"

    ''' <summary>
    ''' Old errors for the property are cleared first, so repeated attempts do not pile up messages.
    ''' </summary>
    Private Sub Validate(ProperyName As String)
        ClearValidationErrors(ProperyName)

        Select Case ProperyName
            Case "NewGroup"
                ' Trim(Nothing) returns an empty string in VB, so Nothing, "" and "   " all give
                ' length 0 and raise the name-required error.
                If IsNothing(NewGroup) Or Len(Trim(NewGroup)) = 0 Then
                    AddValidationError("NewGroup", StringTable.Vendor.ValidationErrorMessages.PeerGroupName, MessageType.Erratum)
                ElseIf PeerGroups.Any(Function(x) x.PeerGroup.Name.Trim = NewGroup.Trim) Then
                    AddValidationError("NewGroup", String.Format(StringTable.Vendor.ValidationErrorMessages.DuplicatePeerGroupName, NewGroup), MessageType.Erratum)
                End If
        End Select
    End Sub

#End Region

End Class
