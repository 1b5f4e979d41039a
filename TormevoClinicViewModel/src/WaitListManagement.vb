' Drives a screen that lists either wait-list criteria or caseload restriction (call-list)
' criteria, and the list type given to the constructor decides which one. Initialize loads the
' matching criteria from the model and wraps each in a nested helper that works out its display
' text. It then publishes the result through a bindable collection, and toggling IncludeInactive
' reloads it. Commands open a configuration popup, confirm and delete a selected criterion, or
' publish navigation events to the definition view. Before asynchronous navigation a page-loading
' flag is raised, and it is cleared afterwards. The selected-item properties are the shared state
' that every edit, remove and configure action reads.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model
Imports Microsoft.Practices.Composite.Events
Imports Microsoft.Practices.Composite.Presentation.Commands
Imports System.Windows.Input
Imports Tormevo.Model.Lookup


Public Class WaitListManagement
    Inherits ViewModelBase


    Private m_PageTitle As String
    Private m_WaitListConfigurationVM As WaitListConfiguration
    Private m_SelectedWaitListCriteria As WaitListCriteriaHelper
    Private m_SelectedCallListCriteria As CallListCriteriaHelper
    ''' <summary>
    ''' Created with the instance and handed to the base MessageBoxVM in the constructor, so dialogs
    ''' from this screen and from the configuration popups it opens go through the same object.
    ''' </summary>
    Private m_MessageBoxVM As New MessageBoxVM()
    ''' <summary>
    ''' Set once in the constructor. IsWaitListManagement and IsCaseloadManagement derive from it,
    ''' and it decides which of the two criteria collections ever gets loaded.
    ''' </summary>
    Private Property CurrentListType As WaitListType

    Public Enum WaitListType
        WaitingList
        CaseloadRestriction
    End Enum

    ''' <summary>
    ''' CurrentListType must be assigned before Initialize, because Initialize reads
    ''' IsWaitListManagement to pick the help topic and the list to load.
    ''' </summary>
    Public Sub New(listType As WaitListType)
        Me.MessageBoxVM = m_MessageBoxVM
        Me.CurrentListType = listType
        Initialize()
        ' Initialize sets HelpLink by list type, and this assignment keeps the same topic.
        HelpLink = If(IsWaitListManagement, Help.Maintain_Wait_List_Criteria, Help.Maintain_Caseload_Restriction_Criteria)
    End Sub

    ''' <summary>
    ''' Loaded lazily on first read and cached in the backing field. If the model returns Nothing,
    ''' the field stays Nothing and the next read queries again, so OnCreateWaitList rechecks each
    ''' time until a setting exists.
    ''' </summary>
    Public ReadOnly Property CurrentWaitListCriteriaSetting As WaitListCriteriaSetting
        Get
            If m_CurrentWaitListCriteriaSetting Is Nothing Then
                m_CurrentWaitListCriteriaSetting = WaitListCriteriaSetting.GetCurrentWaitListCriteriaSetting()
            End If
            Return m_CurrentWaitListCriteriaSetting
        End Get
    End Property

    Private m_CurrentWaitListCriteriaSetting As WaitListCriteriaSetting

    Private m_IncludeInactive As Boolean = False
    ''' <summary>
    ''' Changing the value notifies the view and then reloads the active list through Initialize, so
    ''' the grid reflects the filter without a separate refresh step.
    ''' </summary>
    Public Property IncludeInactive As Boolean
        Get
            Return m_IncludeInactive
        End Get
        Set(value As Boolean)
            m_IncludeInactive = value
            RaisePropertyChanged("IncludeInactive")
            Initialize()
        End Set
    End Property


    ''' <summary>
    ''' Only one of these is filled for a given instance, because Initialize loads by list type.
    ''' Either may also be Nothing when the model returned no rows.
    ''' </summary>
    Private m_WaitListCriterias As ObservableCollection(Of WaitListCriteriaHelper)
    Private m_CallListCriterias As ObservableCollection(Of CallListCriteriaHelper)


    Public Property WaitListCriterias As ObservableCollection(Of WaitListCriteriaHelper)
        Get
            Return m_WaitListCriterias
        End Get
        Set(value As ObservableCollection(Of WaitListCriteriaHelper))
            m_WaitListCriterias = value
            RaisePropertyChanged("WaitListCriterias")
        End Set
    End Property


    Public Property CallListCriterias As ObservableCollection(Of CallListCriteriaHelper)
        Get
            Return m_CallListCriterias
        End Get
        Set(value As ObservableCollection(Of CallListCriteriaHelper))
            m_CallListCriterias = value
            RaisePropertyChanged("CallListCriterias")
        End Set
    End Property

    Public ReadOnly Property IsWaitListManagement As Boolean
        Get
            Return CurrentListType = WaitListType.WaitingList
        End Get
    End Property

    Public ReadOnly Property IsCaseloadManagement As Boolean
        Get
            Return CurrentListType = WaitListType.CaseloadRestriction
        End Get
    End Property


    ''' <summary>
    ''' Read-only wrapper that turns a wait-list criteria model into display columns for a grid.
    ''' Level and Location are resolved once in the constructor, while the priority level and WIC
    ''' category text query the configuration on every read.
    ''' </summary>
    Public Class WaitListCriteriaHelper
        Private m_WaitListCriteria As WaitListCriteria
        Private m_Level As String
        Private m_Location As String

        Public Sub New(WaitListCriteria As WaitListCriteria)
            m_WaitListCriteria = WaitListCriteria
            ' Precedence is state agency, then local agency, then clinic: the first ID present
            ' wins even if others are also set. When none is set, Level and Location both stay
            ' Nothing.
            If m_WaitListCriteria.StateAgencyID.HasValue Then
                m_Level = "State Agency"
                m_Location = StateAgency.GetStateAgencyByID(m_WaitListCriteria.StateAgencyID.Value).DisplayName
            ElseIf m_WaitListCriteria.LocalAgencyID.HasValue Then
                m_Level = "Local Agency"
                m_Location = LocalAgency.GetLocalAgency(m_WaitListCriteria.LocalAgencyID.Value).DisplayName
            ElseIf m_WaitListCriteria.ClinicID.HasValue Then
                m_Level = "Clinic"
                m_Location = Tormevo.Model.Clinic.GetClinicByID(m_WaitListCriteria.ClinicID.Value).DisplayName
            End If
        End Sub

        Public ReadOnly Property WaitListCriteriaSettingID As Integer
            Get
                Return m_WaitListCriteria.WaitListCriteriaSettingID
            End Get
        End Property
        Public ReadOnly Property WaitListCriteria As WaitListCriteria
            Get
                Return m_WaitListCriteria
            End Get
        End Property
        Public ReadOnly Property EffectiveDate As DateTime
            Get
                Return m_WaitListCriteria.EffectiveDate
            End Get
        End Property

        Public ReadOnly Property PriorityLevel As String
            Get
                ' A criterion without a priority level shows as blank. Otherwise the name comes
                ' from the first configured priority level whose ID matches.
                If Not m_WaitListCriteria.PriorityLevelID.HasValue Then Return Nothing
                Return Tormevo.Model.Configuration.Current.PriorityLevels.
                    Where(Function(x) x.ID = m_WaitListCriteria.PriorityLevelID.Value).
                    FirstOrDefault() _
                    .Name
            End Get
        End Property
        Public ReadOnly Property WICCategory As String
            Get
                If Not m_WaitListCriteria.WICCategoryID.HasValue Then Return Nothing
                Return Tormevo.Model.Configuration.Current.WICCategories.
                    Where(Function(x) x.ID = m_WaitListCriteria.WICCategoryID.Value).
                    FirstOrDefault() _
                    .Name
            End Get
        End Property
        Public ReadOnly Property RiskScore As Integer?
            Get
                Return m_WaitListCriteria.RiskScore
            End Get
        End Property
        Public ReadOnly Property IsActiveBool As Boolean
            Get
                Return m_WaitListCriteria.IsActive
            End Get
        End Property
        ''' <summary>
        ''' Text form of the active flag for display, either "Yes" or "No"; IsActiveBool exposes the
        ''' raw value.
        ''' </summary>
        Public ReadOnly Property IsActive As String
            Get
                If m_WaitListCriteria.IsActive Then
                    Return "Yes"
                Else
                    Return "No"
                End If
            End Get
        End Property
        Public ReadOnly Property Level As String
            Get
                Return m_Level
            End Get
        End Property
        Public ReadOnly Property Location As String
            Get
                Return m_Location
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Same pattern as WaitListCriteriaHelper but for caseload restriction criteria, with the same
    ''' level precedence in the constructor. It adds an age column and has no priority level or risk
    ''' score.
    ''' </summary>
    Public Class CallListCriteriaHelper
        Private m_CallListCriteria As CallListCriteria
        Private m_Level As String
        Private m_Location As String

        Public Sub New(CallListCriteria As CallListCriteria)
            m_CallListCriteria = CallListCriteria
            If m_CallListCriteria.StateAgencyID.HasValue Then
                m_Level = "State Agency"
                m_Location = StateAgency.GetStateAgencyByID(m_CallListCriteria.StateAgencyID.Value).DisplayName
            ElseIf m_CallListCriteria.LocalAgencyID.HasValue Then
                m_Level = "Local Agency"
                m_Location = LocalAgency.GetLocalAgency(m_CallListCriteria.LocalAgencyID.Value).DisplayName
            ElseIf m_CallListCriteria.ClinicID.HasValue Then
                m_Level = "Clinic"
                m_Location = Tormevo.Model.Clinic.GetClinicByID(m_CallListCriteria.ClinicID.Value).DisplayName
            End If

        End Sub

        Public ReadOnly Property CallListCriteria As CallListCriteria
            Get
                Return m_CallListCriteria
            End Get
        End Property
        Public ReadOnly Property EffectiveDate As DateTime
            Get
                Return m_CallListCriteria.EffectiveDate
            End Get
        End Property
        ''' <summary>
        ''' Unlike the wait-list helper, there is no HasValue guard here. The ID is compared
        ''' directly with each configured WIC category, and the name of the first match is returned.
        ''' </summary>
        Public ReadOnly Property WICCategory As String
            Get
                Return Tormevo.Model.Configuration.Current.WICCategories.
                    Where(Function(x) x.ID = m_CallListCriteria.WICCategoryID).
                    FirstOrDefault() _
                    .Name
            End Get
        End Property

        Public ReadOnly Property Age As String
            Get
                ' Each missing age part counts as zero. Example: AgeInYear 2, AgeInMonth Nothing
                ' and AgeInDay 15 give "2 Years, 0 Months, 15 Days".
                Dim years As Integer = If(m_CallListCriteria.AgeInYear.HasValue, m_CallListCriteria.AgeInYear.Value, 0)
                Dim months As Integer = If(m_CallListCriteria.AgeInMonth.HasValue, m_CallListCriteria.AgeInMonth.Value, 0)
                Dim days As Integer = If(m_CallListCriteria.AgeInDay.HasValue, m_CallListCriteria.AgeInDay.Value, 0)

                Return CStr(years) & " Years, " & CStr(months) & " Months, " & CStr(days) & " Days"
            End Get
        End Property

        Public ReadOnly Property IsActiveBool As Boolean
            Get
                Return m_CallListCriteria.IsActive
            End Get
        End Property
        Public ReadOnly Property IsActive As String
            Get
                If m_CallListCriteria.IsActive Then
                    Return "Yes"
                Else
                    Return "No"
                End If
            End Get
        End Property
        Public ReadOnly Property Level As String
            Get
                Return m_Level
            End Get
        End Property
        Public ReadOnly Property Location As String
            Get
                Return m_Location
            End Get
        End Property

    End Class

    Public Property WaitListConfigurationVM As WaitListConfiguration
        Get
            Return m_WaitListConfigurationVM
        End Get
        Set(value As WaitListConfiguration)
            m_WaitListConfigurationVM = value
            RaisePropertyChanged("WaitListConfigurationVM")
        End Set
    End Property

    ''' <summary>
    ''' Bound to the wait-list selection. The configure, edit and remove handlers all read it at the
    ''' moment they run, and the remove callback reads it again after the confirmation answer.
    ''' </summary>
    Public Property SelectedWaitListCriteria As WaitListCriteriaHelper
        Get
            Return m_SelectedWaitListCriteria
        End Get
        Set
            m_SelectedWaitListCriteria = Value
            RaisePropertyChanged("SelectedWaitListCriteria")
        End Set
    End Property

    Public Property SelectedCallListCriteria As CallListCriteriaHelper
        Get
            Return m_SelectedCallListCriteria
        End Get
        Set
            m_SelectedCallListCriteria = Value
            RaisePropertyChanged("SelectedCallListCriteria")
        End Set
    End Property

    ''' <summary>
    ''' Each read builds a new RelayCommand, and its handler only sets the title according to the
    ''' list type.
    ''' </summary>
    Public ReadOnly Property PageLoadCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnPageLoad)
        End Get
    End Property


    ''' <summary>
    ''' Shared reload path for the constructor, the IncludeInactive setter and the configuration
    ''' popup's change event. It replaces the whole collection with new helpers, so an existing
    ''' selection then refers to a helper that is not in the new collection.
    ''' </summary>
    Private Sub Initialize()
        HelpLink = If(IsWaitListManagement, Help.Maintain_Wait_List_Criteria, Help.Maintain_Caseload_Restriction_Criteria)
        If IsWaitListManagement Then
            WaitListCriteriasHelper()
        Else
            CallListCriteriasHelper()
        End If
    End Sub

    Private Sub WaitListCriteriasHelper()
        Dim WaitListCriterias = WaitListCriteria.GetWaitListCriterias(IncludeInactive)
        ' An empty or missing result sets the collection to Nothing rather than to an empty
        ' collection, and a no-result status message is posted.
        If Not WaitListCriterias Is Nothing AndAlso WaitListCriterias.Count > 0 Then
            Me.WaitListCriterias = New ObservableCollection(Of WaitListCriteriaHelper)(WaitListCriterias.Select(Function(o) New WaitListCriteriaHelper(o)).ToList())
        Else
            Me.WaitListCriterias = Nothing
            PostStatusMessage(StringTable.CaseLoad.WaitList.InformationalMessages.NoResult)
        End If
    End Sub

    ''' <summary>
    ''' Mirror of WaitListCriteriasHelper for caseload restriction criteria, with its own no-result
    ''' message.
    ''' </summary>
    Private Sub CallListCriteriasHelper()
        Dim CallListCriterias = CallListCriteria.GetCallListCriterias(IncludeInactive)
        If Not CallListCriterias Is Nothing AndAlso CallListCriterias.Count > 0 Then
            Me.CallListCriterias = New ObservableCollection(Of CallListCriteriaHelper)(CallListCriterias.Select(Function(o) New CallListCriteriaHelper(o)).ToList())
        Else
            Me.CallListCriterias = Nothing
            PostStatusMessage(StringTable.CaseLoad.CallList.InformationalMessages.CallListCriteriaNoResult)
        End If
    End Sub

    ''' <summary>
    ''' With a selection, the popup edits that criterion's setting and inherits the page's read-only
    ''' state. Initialize is subscribed so the list reloads when the popup reports a change. Without
    ''' a selection, a blank configuration opens with neither the read-only flag nor the reload
    ''' handler.
    ''' </summary>
    Private Sub OnWaitListConfiguration(Obj As Object)
        If Not SelectedWaitListCriteria Is Nothing Then
            WaitListConfigurationVM = New WaitListConfiguration(SelectedWaitListCriteria.WaitListCriteriaSettingID, SelectedWaitListCriteria.WaitListCriteria)
            WaitListConfigurationVM.PageIsReadOnly = Me.PageIsReadOnly
            WaitListConfigurationVM.MessageBoxVM = Me.MessageBoxVM
            WaitListConfigurationVM.ShowPopup = True
            AddHandler WaitListConfigurationVM.OnWaitListConfigurationChanged, AddressOf Me.Initialize
        Else
            WaitListConfigurationVM = New WaitListConfiguration()
            WaitListConfigurationVM.MessageBoxVM = Me.MessageBoxVM
            WaitListConfigurationVM.ShowPopup = True
        End If
    End Sub

    ''' <summary>
    ''' Creating a wait list requires a current criteria setting. Without one, a warning box is
    ''' shown and nothing else happens.
    ''' </summary>
    Private Sub OnCreateWaitList(Obj As Object)
        If CurrentWaitListCriteriaSetting Is Nothing Then
            ShowMessageBox(StringTable.CaseLoad.WaitList.ValidationErrorMessages.WaitListCriteriaSettingsRequired, "Wait List Criteria Settings", MessageBoxButton.OK, MessageBoxImage.Exclamation, Nothing, False)
            Return
        End If

        ' The loading flag is raised here and cleared by NavigateToCreateWaitList after the
        ' navigation event is published. StartAsynchronousTasks receives the target method and its
        ' argument together as a tuple.
        Me.IsPageLoading = True
        Dim navigateToCreateWaitList =
            New Tuple(Of Action(Of Object), Object)(AddressOf Me.NavigateToCreateWaitList, Obj)

        StartAsynchronousTasks(navigateToCreateWaitList)
    End Sub

    Private Sub NavigateToCreateWaitList(Obj As Object)
        ' Publishes only the view name, so the definition view receives no criteria to edit. The
        ' edit handlers instead send a payload that carries a prepared WaitListDefinition.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)().Publish("WaitListDefinition")
        Me.IsPageLoading = False
    End Sub

    ''' <summary>
    ''' Runs from the page-load command and picks the title from the list type fixed in the
    ''' constructor.
    ''' </summary>
    Private Sub OnPageLoad(e As Object)
        If IsWaitListManagement Then
            PageTitle = "Maintain Wait List Criteria"
        Else
            PageTitle = "Maintain Caseload Restriction Criteria"
        End If
    End Sub

    ''' <summary>
    ''' Asks for confirmation first, and deletion happens in OnRemoveWaitList only if the user
    ''' answers Yes. With nothing selected, the command does nothing.
    ''' </summary>
    Private Sub OnRemoveWaitListCriteria(obj As Object)
        If SelectedWaitListCriteria IsNot Nothing Then
            ShowMessageBox(StringTable.CaseLoad.WaitList.InformationalMessages.RemoveWaitListCriteria, "Delete Transactions", MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf OnRemoveWaitList, False)
        End If
    End Sub

    Private Sub OnRemoveWaitList(e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes Then
            ' The selection is checked again because it may have changed or been cleared while the
            ' message box was open.
            If SelectedWaitListCriteria IsNot Nothing Then
                ' If the model reports that the delete did not succeed, the list, the active flag
                ' and the status bar are all left unchanged.
                If WaitListCriteria.DeleteWaitListCriteria(SelectedWaitListCriteria.WaitListCriteria.ID) Then
                    ' The local model is marked inactive so the list reflects the deletion without
                    ' reloading from the model.
                    SelectedWaitListCriteria.WaitListCriteria.IsActive = False

                    If Me.IncludeInactive Then
                        ' With inactive rows shown, the deleted row stays, and the list is rebuilt
                        ' from the underlying models with active rows first, then newest effective
                        ' date. Example: two active rows come first, newest on top, followed by
                        ' the just-deleted row among the inactive ones by date. The rebuild
                        ' creates new helpers, so SelectedWaitListCriteria no longer matches any
                        ' item.
                        Me.WaitListCriterias = New ObservableCollection(Of WaitListCriteriaHelper)(WaitListCriterias.Select(Function(o) o.WaitListCriteria).OrderByDescending(Function(o) o.IsActive).ThenByDescending(Function(o) o.EffectiveDate).Select(Function(o) New WaitListCriteriaHelper(o)).ToList())
                    Else
                        ' With inactive rows hidden, the helper is removed from the current
                        ' collection directly.
                        Me.WaitListCriterias.Remove(SelectedWaitListCriteria)
                    End If
                    PostStatusMessage(StringTable.CaseLoad.WaitList.InformationalMessages.WaitListCriteriaDeleted, StatusMessageTypeEnum.Informational)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the definition view on the selected wait-list criterion by publishing a payload with a
    ''' WaitListDefinition built around that model. With no selection it returns at once.
    ''' </summary>
    Private Sub OnEditWaitListCriteria(obj As Object)
        If SelectedWaitListCriteria Is Nothing Then Return
        Dim navigationEvent = EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)()
        Dim payload As New NavMgrNavigationPayload

        payload.View = "WaitListDefinition"
        payload.ViewModel = New WaitListDefinition(SelectedWaitListCriteria.WaitListCriteria)

        navigationEvent.Publish(payload)
    End Sub

    ''' <summary>
    ''' Follows the same loading-flag pattern as OnCreateWaitList, but without the criteria-setting
    ''' check.
    ''' </summary>
    Private Sub OnCaseloadRestrictionCommand(obj As Object)
        Me.IsPageLoading = True
        Dim navigateToCaseloadRestriction =
            New Tuple(Of Action(Of Object), Object)(AddressOf Me.NavigateToCaseloadRestriction, obj)

        StartAsynchronousTasks(navigateToCaseloadRestriction)

    End Sub

    Private Sub NavigateToCaseloadRestriction(Obj As Object)
        Dim navigationEvent = EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)()
        Dim payload As New NavMgrNavigationPayload

        payload.View = "WaitListDefinition"
        ' Here WaitListDefinition is constructed with True instead of a criteria model, while the
        ' same definition view is requested.
        payload.ViewModel = New WaitListDefinition(True)

        navigationEvent.Publish(payload)
        Me.IsPageLoading = False
    End Sub

    ''' <summary>
    ''' Call-list counterpart of OnEditWaitListCriteria, passing the selected caseload restriction
    ''' model to WaitListDefinition.
    ''' </summary>
    Private Sub OnEditCallListCriteria(e As Object)
        If SelectedCallListCriteria Is Nothing Then Return
        Dim navigationEvent = EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)()
        Dim payload As New NavMgrNavigationPayload

        payload.View = "WaitListDefinition"
        payload.ViewModel = New WaitListDefinition(SelectedCallListCriteria.CallListCriteria)

        navigationEvent.Publish(payload)
    End Sub

    Private Sub OnRemoveCallListCriteria(e As Object)
        If SelectedCallListCriteria IsNot Nothing Then
            ShowMessageBox(StringTable.CaseLoad.WaitList.InformationalMessages.RemoveCallListCriteria, "Delete Criteria", MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf OnRemoveCallList, False)
        End If
    End Sub

    ''' <summary>
    ''' Same confirm-then-delete flow as OnRemoveWaitList, applied to the call-list collection and
    ''' using its own deletion message.
    ''' </summary>
    Private Sub OnRemoveCallList(e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes Then
            If SelectedCallListCriteria IsNot Nothing Then
                If CallListCriteria.DeleteCallListCriteria(SelectedCallListCriteria.CallListCriteria.ID) Then
                    SelectedCallListCriteria.CallListCriteria.IsActive = False

                    If Me.IncludeInactive Then
                        Me.CallListCriterias = New ObservableCollection(Of CallListCriteriaHelper)(CallListCriterias.Select(Function(o) o.CallListCriteria).OrderByDescending(Function(o) o.IsActive).ThenByDescending(Function(o) o.EffectiveDate).Select(Function(o) New CallListCriteriaHelper(o)).ToList())
                    Else
                        Me.CallListCriterias.Remove(SelectedCallListCriteria)
                    End If
                    PostStatusMessage(StringTable.CaseLoad.CallList.InformationalMessages.CallListCriteriaWaitListCriteriaDeleted, StatusMessageTypeEnum.Informational)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Publishes a navigate-back event with no payload; nothing on this page is saved or checked
    ''' first.
    ''' </summary>
    Private Sub OnCancel(e As Object)
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub
#Region "Commands"
    ''' <summary>
    ''' Every command property in this region returns a fresh RelayCommand on each read, and each
    ''' can-execute lambda reads the page's current state whenever it is queried.
    ''' </summary>
    Public ReadOnly Property WaitListConfigurationCommand As ICommand
        Get
            ' An existing selection can be opened even on a read-only page, because the popup then
            ' receives PageIsReadOnly. Opening a blank configuration needs a writable page.
            Return New RelayCommand(AddressOf OnWaitListConfiguration, Function() SelectedWaitListCriteria IsNot Nothing OrElse
                                                                (SelectedWaitListCriteria Is Nothing AndAlso Not PageIsReadOnly))

        End Get
    End Property
    Public ReadOnly Property CreateWaitListCommand As ICommand
        Get
            ' Creating is blocked while the page has unsaved changes or is read-only.
            Return New RelayCommand(AddressOf OnCreateWaitList, Function() Not PageIsDirty AndAlso Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property RemoveWaitListCriteriaCommand As ICommand
        Get
            ' Remove and edit for both lists are enabled only when the security manager grants
            ' update access to the EditWaitListCallList area. Selection is checked later, inside
            ' each handler.
            Return New RelayCommand(AddressOf OnRemoveWaitListCriteria, Function() SecurityManager.HasUpdateAccess(SecurityAreas.EditWaitListCallList, True))
        End Get
    End Property

    Public ReadOnly Property OnEditWaitListCriteriaCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnEditWaitListCriteria, Function() SecurityManager.HasUpdateAccess(SecurityAreas.EditWaitListCallList, True))
        End Get
    End Property

    Public ReadOnly Property RemoveCallListCriteriaCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnRemoveCallListCriteria, Function() SecurityManager.HasUpdateAccess(SecurityAreas.EditWaitListCallList, True))
        End Get
    End Property

    Public ReadOnly Property OnEditCallListCriteriaCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnEditCallListCriteria, Function() SecurityManager.HasUpdateAccess(SecurityAreas.EditWaitListCallList, True))
        End Get
    End Property

    Public ReadOnly Property CaseloadRestrictionCommand As ICommand
        Get
            ' Has no can-execute condition, so caseload restriction navigation is always enabled.
            Return New RelayCommand(AddressOf OnCaseloadRestrictionCommand)
        End Get
    End Property
#End Region
    ''' <summary>
    ''' Always enabled; it runs OnCancel to navigate back.
    ''' </summary>
    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

End Class
