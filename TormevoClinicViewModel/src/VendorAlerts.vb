' Drives a vendor's alert list screen and, separately, a popup for choosing among duplicate
' owners. In VendorAlerts, one of three filter flags decides which alerts are loaded. Setting any
' flag to True clears the other two and reloads on a background task, which also rebuilds the
' alert-flow popup model and wires its close event back to Initialize. The add, edit and
' deactivate actions open popups or confirmation boxes, and their callbacks clear and reload the
' list. VendorDuplicateOwnerFound holds the candidate owners and a selection, and each of its
' three commands records a PopupResult, hides the popup and raises PopupClosed so a listener can
' read the choice.
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Framework
Imports Tormevo.Framework.InfoMessage
Imports Tormevo.Logging
Imports Tormevo.Model

Public Class VendorAlerts
    Inherits ViewModelBase

    Public Property VendorId As Integer

    ''' <summary>
    ''' The flow model created here is replaced, and this handler detached, when the background load
    ''' started by Initialize finishes. Initialize also selects the Active filter, so the first load
    ''' shows active alerts.
    ''' </summary>
    Public Sub New(VendorId As Integer)
        Me.VendorId = VendorId
        AlertsFlowVM = New VendorAlertsFlow(VendorId)
        AddHandler m_AlertsFlowVM.PopupClosed, AddressOf OnPopupClosed

        Initialize()
    End Sub

#Region "Bindable Properties"

    Private m_AlertsFlowVM As VendorAlertsFlow
    Public Property AlertsFlowVM() As VendorAlertsFlow
        Get
            Return m_AlertsFlowVM
        End Get
        Set(value As VendorAlertsFlow)
            m_AlertsFlowVM = value
            RaisePropertyChanged("AlertsFlowVM")
        End Set
    End Property

    Private m_AlertsList As ThreadSafeObservableCollection(Of Alert)
    Public Property AlertsList() As ThreadSafeObservableCollection(Of Alert)
        Get
            ' Created lazily so that the Clear calls in the filter setters and callbacks never hit
            ' Nothing before the first load has assigned a list.
            If (m_AlertsList Is Nothing) Then m_AlertsList = New ThreadSafeObservableCollection(Of Alert)
            Return m_AlertsList
        End Get
        Set(value As ThreadSafeObservableCollection(Of Alert))
            m_AlertsList = value
            RaisePropertyChanged("AlertsList")
        End Set
    End Property

    Private m_SelectedItem As Alert
    Public Property SelectedItem() As Alert
        Get
            Return m_SelectedItem
        End Get
        Set(value As Alert)
            m_SelectedItem = value
            RaisePropertyChanged("SelectedItem")
        End Set
    End Property

    Private m_IsShowAllChecked As Boolean
    Public Property IsShowAllChecked() As Boolean
        Get
            Return m_IsShowAllChecked
        End Get
        Set(value As Boolean)
            m_IsShowAllChecked = value
            ' Only a True value cascades. The other two flags are set False through their setters,
            ' which for False just store and notify, so exactly one reload runs per selection.
            ' Setting a flag to False can leave no filter on, and nothing reloads.
            If value = True Then
                IsShowInactive = False
                IsShowActive = False
                AlertsList.Clear()
                PopulateAlerts()
            End If
            RaisePropertyChanged("IsShowAllChecked")
        End Set
    End Property

    Private m_IsShowActive As Boolean
    ''' <summary>
    ''' The business-logic value passed with the alert commands' access checks; while True the
    ''' vendor overview permission alone decides.
    ''' </summary>
    Private m_ThrowAccessCodeExceptions As Boolean = True
    Public Property IsShowActive() As Boolean
        Get
            Return m_IsShowActive
        End Get
        Set(value As Boolean)
            m_IsShowActive = value
            ' This follows the same exclusive-filter rule. For example, choosing Active while
            ' Inactive is on turns Inactive off without a reload, then clears and reloads once for
            ' Active.
            If value = True Then
                IsShowInactive = False
                IsShowAllChecked = False
                AlertsList.Clear()
                PopulateAlerts()
            End If
            RaisePropertyChanged("IsShowActive")
        End Set
    End Property

    Private m_IsShowInactive As Boolean
    Public Property IsShowInactive() As Boolean
        Get
            Return m_IsShowInactive
        End Get
        Set(value As Boolean)
            m_IsShowInactive = value
            ' Choosing Inactive while Active is on turns Active off without a reload, then clears
            ' and reloads once for Inactive.
            If value = True Then
                IsShowActive = False
                IsShowAllChecked = False
                AlertsList.Clear()
                PopulateAlerts()
            End If
            RaisePropertyChanged("IsShowInactive")
        End Set
    End Property

    Private m_AlertEditor As AlertEditor
    Public Property AlertEditor As AlertEditor
        Get
            Return m_AlertEditor
        End Get
        Set(value As AlertEditor)
            m_AlertEditor = value
            RaisePropertyChanged("AlertEditor")
        End Set
    End Property

    ''' <summary>
    ''' Reports False whatever is assigned. The setter discards the value, resets the base field to
    ''' False and still notifies, so this screen never becomes read-only.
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

#End Region

#Region "Relay Commands"

    ''' <summary>
    ''' Each read builds a new RelayCommand. Its can-execute check asks SecurityManager for update
    ''' access on the vendor overview code, the same check used by add and both edit commands.
    ''' </summary>
    Public ReadOnly Property OnDelete As System.Windows.Input.ICommand
        Get
            Return New Tormevo.Framework.RelayCommand(AddressOf DeleteAlert, Function(value As Object) SecurityManager.HasUpdateAccess(AccessCode.VENDOR_OVERVIEW, m_ThrowAccessCodeExceptions))
        End Get
    End Property

    Public ReadOnly Property OnCancel As System.Windows.Input.ICommand
        Get
            ' Cancel has no access check, so it stays available without update rights.
            Return New Tormevo.Framework.RelayCommand(AddressOf Cancel)
        End Get
    End Property

    Public ReadOnly Property OnAddCommand As System.Windows.Input.ICommand
        Get
            Return New Tormevo.Framework.RelayCommand(AddressOf AddAlert, Function(value As Object) SecurityManager.HasUpdateAccess(AccessCode.VENDOR_OVERVIEW, m_ThrowAccessCodeExceptions))
        End Get
    End Property

    Public ReadOnly Property OnEditCommand As System.Windows.Input.ICommand
        Get
            Return New Tormevo.Framework.RelayCommand(AddressOf EditAlert, Function(value As Object) SecurityManager.HasUpdateAccess(AccessCode.VENDOR_OVERVIEW, m_ThrowAccessCodeExceptions))
        End Get
    End Property

    Public ReadOnly Property OnEditDoubleClickCommand As System.Windows.Input.ICommand
        Get
            Return New Tormevo.Framework.RelayCommand(AddressOf EditAlertDoubleClick, Function(value As Object) SecurityManager.HasUpdateAccess(AccessCode.VENDOR_OVERVIEW, m_ThrowAccessCodeExceptions))
        End Get
    End Property

    Public ReadOnly Property OnShowAlertsFlow As System.Windows.Input.ICommand
        Get
            ' Showing the flow only checks plain access, unlike the commands that change alerts,
            ' which check update access.
            Return New Tormevo.Framework.RelayCommand(AddressOf ShowAlertsFlow, Function(value As Object) SecurityManager.HasAccess(AccessCode.VENDOR_OVERVIEW, m_ThrowAccessCodeExceptions))
        End Get
    End Property

#End Region

#Region "Command Methods"

    Public Sub DeleteAlert(value As Object)
        ' A Nothing parameter does nothing; otherwise it must be an Alert, or DirectCast throws.
        ' The alert is passed as the message box parameter, so DeleteAlertClose gets it back.
        If Not (value Is Nothing) Then
            Dim SelectedAlert As Alert
            SelectedAlert = DirectCast(value, Alert)

            ShowMessageBox(String.Format(StringTable.Vendor.Alerts.PromptMessages.DeleteAlert, SelectedAlert.AlertTitle), "Deactivate Alert", System.Windows.MessageBoxButton.YesNo, System.Windows.MessageBoxImage.Question, value, AddressOf DeleteAlertClose, False, False)
        End If
    End Sub

#End Region

#Region "Private Methods"

    Private Sub PopulateAlerts()
        ' IsPageLoading stays True until ThreadedPopulateAlerts finishes on the background task
        ' and sets it back to False.
        IsPageLoading = True
        StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)() {New Tuple(Of Action(Of Object), Object)(AddressOf ThreadedPopulateAlerts, Nothing)})
    End Sub

    Private Sub ThreadedPopulateAlerts(obj As Object)
        Dim alertVendors As List(Of AlertVendor) = New List(Of AlertVendor)
        alertVendors.Clear()
        ' The flags are read from the backing fields. If none is True, the list stays empty and
        ' the screen shows no alerts.
        If m_IsShowAllChecked Then
            alertVendors = AlertVendor.GetAlertsforVendor(Me.VendorId)
        ElseIf m_IsShowActive Then
            alertVendors = AlertVendor.GetActiveAlertsforVendor(Me.VendorId)
        ElseIf m_IsShowInactive Then
            alertVendors = AlertVendor.GetInActiveAlertsforVendor(Me.VendorId)
        End If
        ' Each AlertVendor row is wrapped as an Alert, and a new collection replaces the old one
        ' rather than filling it, so bindings see a single AlertsList change.
        AlertsList = New Tormevo.Framework.ThreadSafeObservableCollection(Of Alert)((From _AlertVendor In alertVendors Select New Alert(_AlertVendor)))

        ' The old flow model is detached before it is replaced, so a close it raises can no longer
        ' reach OnPopupClosed; the new model then gets the same handler. Without the removal,
        ' every earlier model would stay subscribed.
        If m_AlertsFlowVM IsNot Nothing Then RemoveHandler m_AlertsFlowVM.PopupClosed, AddressOf OnPopupClosed
        AlertsFlowVM = New VendorAlertsFlow(Me.VendorId)
        AddHandler m_AlertsFlowVM.PopupClosed, AddressOf OnPopupClosed
        ' Raised after every load so any binding on ShowDeleteColumn re-reads it.
        Me.RaisePropertyChanged("ShowDeleteColumn")
        IsPageLoading = False
    End Sub

    Private Sub DeleteAlertClose(e As MessageBoxButtonPressedEventArgs)
        Dim result As MessageBoxResult = e.Result
        Select Case result
            ' Yes deactivates rather than deletes. The alert's vendor record is marked inactive
            ' and saved, then reported in the status bar.
            Case MessageBoxResult.Yes
                Dim selItem As Alert = DirectCast(e.PassedParameter, Alert)
                selItem.VendorAlert.IsActive = False
                selItem.VendorAlert.Update()
                PostStatusMessage("Alert " & selItem.AlertTitle & " has been deactivated successfully.")
        End Select
        ' Runs for any answer, so even No reloads the list under the current filter. With the
        ' Active filter, a deactivated alert drops out of view.
        Me.AlertsList.Clear()
        PopulateAlerts()
    End Sub

    Private Sub Cancel(value As Object)
        ShowMessageBox(StringTable.Vendor.Alerts.ErrorMessages.AlertCanel, "Cancel", System.Windows.MessageBoxButton.YesNo, System.Windows.MessageBoxImage.Warning, Nothing, AddressOf CancelConfirmation, False, False)
    End Sub

    Private Sub CancelConfirmation(e As MessageBoxButtonPressedEventArgs)
        Dim result As MessageBoxResult = e.Result
        Select Case result
            Case MessageBoxResult.Yes
                ' On Yes the filters reset to Active and reload before the navigate-back event is
                ' published; No leaves the screen unchanged.
                Initialize()
                EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
        End Select

    End Sub

    Private Sub AddAlert(value As Object)
        ' False is passed with the vendor id for a new alert. The editor shares this screen's
        ' MessageBoxVM, created here if it is missing, so its prompts appear in the same message
        ' box.
        Me.AlertEditor = New AlertEditor(VendorId, False)
        If Me.MessageBoxVM Is Nothing Then Me.MessageBoxVM = New MessageBoxVM
        m_AlertEditor.MessageBoxVM = Me.MessageBoxVM
        AddHandler AlertEditor.AlertSaved, AddressOf SavedAlert
        Me.AlertEditor.ShowPopup = True
    End Sub

    Private Sub EditAlert(value As Object)
        Dim selItem As Alert
        ' Uses the command parameter, while EditAlertDoubleClick uses SelectedItem. Both build the
        ' editor from the existing Alert and attach SavedAlert before publishing it through
        ' AlertEditor.
        If Not (value Is Nothing) Then
            selItem = DirectCast(value, Alert)
            Dim LocalAlertEditor As AlertEditor = New AlertEditor(selItem)
            If Me.MessageBoxVM Is Nothing Then Me.MessageBoxVM = New MessageBoxVM
            LocalAlertEditor.ShowPopup = True
            LocalAlertEditor.MessageBoxVM = Me.MessageBoxVM
            AddHandler LocalAlertEditor.AlertSaved, AddressOf SavedAlert
            Me.AlertEditor = LocalAlertEditor
        End If
    End Sub

    Private Sub EditAlertDoubleClick(value As Object)
        ' Ignores its parameter and edits the current SelectedItem; with nothing selected it does
        ' nothing.
        If Not SelectedItem Is Nothing Then
            Dim LocalAlertEditor As AlertEditor = New AlertEditor(SelectedItem)
            If Me.MessageBoxVM Is Nothing Then Me.MessageBoxVM = New MessageBoxVM
            LocalAlertEditor.ShowPopup = True
            LocalAlertEditor.MessageBoxVM = Me.MessageBoxVM
            AddHandler LocalAlertEditor.AlertSaved, AddressOf SavedAlert
            Me.AlertEditor = LocalAlertEditor
        End If
    End Sub

    Private Sub SavedAlert(AlertVendor As AlertVendor)
        Me.AlertsList.Clear()
        PopulateAlerts()
        ' The list reloads on every save. The status message needs a non-Nothing record whose Text
        ' is not blank, although the message shows the Title.
        If Not (AlertVendor Is Nothing) AndAlso Not String.IsNullOrWhiteSpace(AlertVendor.Text) Then
            PostStatusMessage("Alert: " & AlertVendor.Title & " has been saved successfully.")
        End If
    End Sub

    Private Sub ShowAlertsFlow(value As Object)
        ' Opens the current flow model's popup. Each reload rebuilds that model, so this is the
        ' one from the latest load.
        AlertsFlowVM.ShowPopup = True
        RaisePropertyChanged("AlertsFlowVM")
    End Sub

    ''' <summary>
    ''' Closing the flow popup resets the filters to Active and reloads, which also swaps in a fresh
    ''' flow model.
    ''' </summary>
    Private Sub OnPopupClosed()
        Initialize()
    End Sub


    ''' <summary>
    ''' Sets the backing fields directly, so the filter setters are skipped. That leaves one
    ''' PopulateAlerts call; the three filter notifications are raised here.
    ''' </summary>
    Private Sub Initialize()
        HelpLink = Help.Vendor_Alerts
        m_IsShowAllChecked = False
        m_IsShowInactive = False
        RaisePropertyChanged("IsShowAllChecked")
        RaisePropertyChanged("IsShowInactive")
        m_IsShowActive = True
        RaisePropertyChanged("IsShowActive")
        PopulateAlerts()
    End Sub

#End Region

End Class


''' <summary>
''' Backs a popup that lists duplicate owners and reports which of three choices closed it.
''' PopupResult starts as Cancel, so a listener that reads it before any command runs sees Cancel.
''' </summary>
Public Class VendorDuplicateOwnerFound
    Inherits ViewModelBase

    Public Event PopupClosed()

    Public Enum PopupSelectionMade As Integer
        ContinueWithSelection
        UseSelected
        Cancel
    End Enum

    Public Property PopupResult As PopupSelectionMade = PopupSelectionMade.Cancel

    Public Sub New()
        ' Starts with an empty list and no selected owner.
        DuplicateSearchResults = New List(Of DuplicateOwner)
    End Sub

    Public Sub New(ByVal Results As List(Of DuplicateOwner))
        DuplicateSearchResults = Results
        ' Preselects the first result, so an empty list makes the indexer throw
        ' ArgumentOutOfRangeException.
        SelectedOwner = DuplicateSearchResults(0)
    End Sub

    ''' <summary>
    ''' The model's duplicate owners, each shown as a DuplicateOwner row; the first is preselected.
    ''' </summary>
    Public Sub New(ByVal Results As List(Of Model.DuplicateOwner))
        ' ConvertAll builds a new list, and chaining to the other constructor applies its
        ' first-item selection, so an empty model list throws there too.
        Me.New(Results.ConvertAll(Function(o) New DuplicateOwner(o)))
    End Sub

#Region "Bindable Properties - Business Objects"
    Private m_DuplicateSearchResults As List(Of DuplicateOwner)
    Public Property DuplicateSearchResults As List(Of DuplicateOwner)
        Get
            Return m_DuplicateSearchResults
        End Get
        Set(value As List(Of DuplicateOwner))
            m_DuplicateSearchResults = value
            RaisePropertyChanged("DuplicateSearchResults")
        End Set
    End Property

    Private m_SelectedOwner As DuplicateOwner
    Public Property SelectedOwner As DuplicateOwner
        Get
            Return m_SelectedOwner
        End Get
        Set(value As DuplicateOwner)
            m_SelectedOwner = value
            RaisePropertyChanged("SelectedOwner")
        End Set
    End Property

#End Region


    ''' <summary>
    ''' None of these commands has a can-execute check, and each read returns a fresh RelayCommand.
    ''' </summary>
    Public ReadOnly Property ContinueCommand As System.Windows.Input.ICommand
        Get
            Return New Tormevo.Framework.RelayCommand(AddressOf OnContinue)
        End Get
    End Property

    Public ReadOnly Property UseSelectedCommand As System.Windows.Input.ICommand
        Get
            Return New Tormevo.Framework.RelayCommand(AddressOf OnUseSelected)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New Tormevo.Framework.RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnUseSelected(param As Object)
        ' PopupResult is set before the event is raised, so PopupClosed handlers read the choice
        ' just made, and ShowPopup is already False by then.
        PopupResult = PopupSelectionMade.UseSelected
        ShowPopup = False
        RaiseEvent PopupClosed()
    End Sub

    Private Sub OnContinue(param As Object)
        PopupResult = PopupSelectionMade.ContinueWithSelection
        ShowPopup = False
        RaiseEvent PopupClosed()
    End Sub

    Private Sub OnCancel(param As Object)
        PopupResult = PopupSelectionMade.Cancel
        ShowPopup = False
        RaiseEvent PopupClosed()
    End Sub


#Region "Show Popup"
    Private m_ShowPopup As Boolean
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
#End Region

End Class
