' Drives a screen that runs a mass peer group evaluation for vendors, lets the user pick a
' suggested or next best peer group for each one, saves the picks and can export the displayed
' rows to CSV. Running the evaluation loads the active criteria settings and the model list, then
' copies the rows for the user's selected state agency into four category lists on the UI thread.
' The Show toggles merge those lists into the displayed VendorEvaluations collection. Save and
' Cancel copy the checkbox picks back into the model list by vendor ID. Selecting a row rebuilds
' the criteria panel from the vendor's stored operation data.
Imports Tormevo.Model
Imports System.IO
Imports Tormevo.Common.WebServices
Imports Tormevo.Framework
Imports System.Collections.ObjectModel
Imports Tormevo.Clinic.ViewModel.Events
Imports Microsoft.Practices.Composite.Presentation.Events
Imports System.Data
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Threading

Public Class PeerGroupEvaluation
    Inherits ViewModelBase
    Implements INotShowVendorHeader

#Region "Properties"
    ''' <summary>
    ''' Displayed rows. After each run this field refers to the same collection object as
    ''' m_StandardList, so anything the Show toggles add or remove here also changes StandardList.
    ''' </summary>
    Private m_VendorEvaluations As New ObservableCollection(Of MassPeerGroupEvalItem)
    Private m_SaveEnabled As Boolean = False
    ''' <summary>
    ''' Rows that are enabled and neither applicant nor override. These are the rows shown when no
    ''' Show toggle is on.
    ''' </summary>
    Private m_StandardList As New ObservableCollection(Of MassPeerGroupEvalItem)
    Private m_ApplicantList As New ObservableCollection(Of MassPeerGroupEvalItem)
    Private m_OverrideList As New ObservableCollection(Of MassPeerGroupEvalItem)
    ''' <summary>
    ''' Rows that are disabled and not applicants. An override row that is also disabled is placed
    ''' in both this list and m_OverrideList.
    ''' </summary>
    Private m_NotUpdateableList As New ObservableCollection(Of MassPeerGroupEvalItem)

    ''' <summary>
    ''' Setting a row immediately rebuilds the criteria panel through LoadVendorStats, before change
    ''' notification is raised.
    ''' </summary>
    Public Property SelectedEvaluation As MassPeerGroupEvalItem
        Get
            Return m_SelectedEvaluation
        End Get
        Set(value As MassPeerGroupEvalItem)
            m_SelectedEvaluation = value
            LoadVendorStats()
            RaisePropertyChanged("SelectedEvaluation")
        End Set
    End Property
    Private m_SelectedEvaluation As MassPeerGroupEvalItem


    ''' <summary>
    ''' Model rows as loaded, sorted by vendor name. View rows are separate objects built from
    ''' these, and picks are matched back to them by VendorID.
    ''' </summary>
    Private m_VendorEvaluationsModel As New List(Of Tormevo.Model.MassPeerGroupEvalItem)
    ''' <summary>
    ''' Starts as a new default instance. OnThreadedRun replaces it with the active settings, so
    ''' rows selected before a run are read against the default settings.
    ''' </summary>
    Private m_GroupCriteriaSetting As New PeerGroupCriteriaSetting

    Public Property GroupCriteriaSetting As PeerGroupCriteriaSetting
        Get
            Return m_GroupCriteriaSetting
        End Get
        Set(value As PeerGroupCriteriaSetting)
            m_GroupCriteriaSetting = value
        End Set
    End Property

    ''' <summary>
    ''' Criteria rows in the order they are built. m_VendorItems2 holds the same rows sorted by
    ''' priority, and only that collection gets a change notification.
    ''' </summary>
    Private m_VendorItems As New ObservableCollection(Of PeerGroupControlItem)
    Private m_VendorItems2 As New ObservableCollection(Of PeerGroupControlItem)
    Public Property VendorItems As ObservableCollection(Of PeerGroupControlItem)
        Get
            Return m_VendorItems
        End Get
        Set(value As ObservableCollection(Of PeerGroupControlItem))
            m_VendorItems = value
        End Set
    End Property

    Public Property VendorItems2 As ObservableCollection(Of PeerGroupControlItem)
        Get
            Return m_VendorItems2
        End Get
        Set(value As ObservableCollection(Of PeerGroupControlItem))
            m_VendorItems2 = value
        End Set
    End Property

    ''' <summary>
    ''' Number of criteria rows built for the currently selected vendor.
    ''' </summary>
    Private m_CriteriaCount As Integer
    Public Property CriteriaCount As Integer
        Get
            Return m_CriteriaCount
        End Get
        Set(value As Integer)
            m_CriteriaCount = value
        End Set
    End Property


    Private m_IsPageLoading As Boolean
    ''' <summary>
    ''' Captured on the UI thread in OnRunEvaluation and used by OnThreadedRun to marshal the copy
    ''' into the bound collections.
    ''' </summary>
    Private m_Dispatcher As Dispatcher

    Public Property VendorEvaluations As ObservableCollection(Of MassPeerGroupEvalItem)
        Get
            Return m_VendorEvaluations
        End Get
        Set(ByVal value As ObservableCollection(Of MassPeerGroupEvalItem))
            m_VendorEvaluations = value
            RaisePropertyChanged("VendorEvaluations")
        End Set
    End Property

    Public Property StandardList As ObservableCollection(Of MassPeerGroupEvalItem)
        Get
            Return m_StandardList
        End Get
        Set(ByVal value As ObservableCollection(Of MassPeerGroupEvalItem))
            m_StandardList = value
            RaisePropertyChanged("StandardList", "VendorEvaluations")
        End Set
    End Property

    Public Property ApplicantList As ObservableCollection(Of MassPeerGroupEvalItem)
        Get
            Return m_ApplicantList
        End Get
        Set(ByVal value As ObservableCollection(Of MassPeerGroupEvalItem))
            m_ApplicantList = value
            RaisePropertyChanged("ApplicantList", "VendorEvaluations")
        End Set
    End Property

    Public Property OverrideList As ObservableCollection(Of MassPeerGroupEvalItem)
        Get
            Return m_OverrideList
        End Get
        Set(ByVal value As ObservableCollection(Of MassPeerGroupEvalItem))
            m_OverrideList = value
            RaisePropertyChanged("OverrideList", "VendorEvaluations")
        End Set
    End Property

    Public Property NotUpdateableList As ObservableCollection(Of MassPeerGroupEvalItem)
        Get
            Return m_NotUpdateableList
        End Get
        Set(ByVal value As ObservableCollection(Of MassPeerGroupEvalItem))
            m_NotUpdateableList = value
            RaisePropertyChanged("NotUpdateableList", "VendorEvaluations")
        End Set
    End Property

    Public Property VendorEvaluationsModel As List(Of Tormevo.Model.MassPeerGroupEvalItem)
        Get
            Return m_VendorEvaluationsModel
        End Get
        Set(ByVal value As List(Of Tormevo.Model.MassPeerGroupEvalItem))
            m_VendorEvaluationsModel = value
            RaisePropertyChanged("VendorEvaluationsModel")
        End Set
    End Property

    Private m_SelectAll As Boolean
    ''' <summary>
    ''' Checking selects only enabled rows, while unchecking clears every displayed row, disabled
    ''' ones included. Hidden rows are not touched in either case.
    ''' </summary>
    Public Property SelectAll As Boolean
        Get
            Return m_SelectAll
        End Get
        Set(ByVal value As Boolean)
            m_SelectAll = value
            If m_SelectAll Then
                For Each _eval As MassPeerGroupEvalItem In VendorEvaluations
                    If _eval.Enabled Then _eval.Selected = True
                Next
            Else
                For Each _eval As MassPeerGroupEvalItem In VendorEvaluations
                    _eval.Selected = False
                Next
            End If
            RaisePropertyChanged("SelectedAll")
        End Set
    End Property

    Private m_SelectAllSuggested As Boolean
    ''' <summary>
    ''' Same pattern as SelectAll but for the suggested-group pick. Only rows currently in
    ''' VendorEvaluations are affected.
    ''' </summary>
    Public Property SelectAllSuggested As Boolean
        Get
            Return m_SelectAllSuggested
        End Get
        Set(ByVal value As Boolean)
            m_SelectAllSuggested = value
            If m_SelectAllSuggested Then
                For Each _eval As MassPeerGroupEvalItem In VendorEvaluations
                    If _eval.Enabled Then _eval.SelectedSuggested = True
                Next
            Else
                For Each _eval As MassPeerGroupEvalItem In VendorEvaluations
                    _eval.SelectedSuggested = False
                Next
            End If
            RaisePropertyChanged("SelectAllSuggested")
        End Set
    End Property

    Private m_SelectAllNextBest As Boolean
    ''' <summary>
    ''' Gated on NextBestEnabled rather than Enabled. That flag is false when the next best group
    ''' equals the current group or the row is disabled.
    ''' </summary>
    Public Property SelectAllNextBest As Boolean
        Get
            Return m_SelectAllNextBest
        End Get
        Set(ByVal value As Boolean)
            m_SelectAllNextBest = value
            If m_SelectAllNextBest Then
                For Each _eval As MassPeerGroupEvalItem In VendorEvaluations
                    If _eval.NextBestEnabled Then _eval.SelectedNextBest = True
                Next
            Else
                For Each _eval As MassPeerGroupEvalItem In VendorEvaluations
                    _eval.SelectedNextBest = False
                Next
            End If
            RaisePropertyChanged("SelectAllNextBest")
        End Set
    End Property

    Private m_ShowApplicants As Boolean = False
    ''' <summary>
    ''' Adding skips rows already present. Hiding keeps a row that another active toggle still
    ''' wants: an override row while ShowOverrides is on, or a disabled row while ShowNotUpdateable
    ''' is on.
    ''' </summary>
    Public Property ShowApplicants As Boolean
        Get
            Return m_ShowApplicants
        End Get
        Set(ByVal value As Boolean)
            m_ShowApplicants = value
            If value Then
                For Each _eval As MassPeerGroupEvalItem In ApplicantList
                    If Not m_VendorEvaluations.Contains(_eval) Then m_VendorEvaluations.Add(_eval)
                Next
            Else
                For Each _eval As MassPeerGroupEvalItem In ApplicantList
                    ' For example, an applicant that is also an override stays visible when
                    ' applicants are hidden but overrides are shown.
                    If ShowOverrides And _eval.Override Then Continue For
                    If ShowNotUpdateable And Not _eval.Enabled Then Continue For

                    m_VendorEvaluations.Remove(_eval)
                Next
            End If
            RaisePropertyChanged("ShowApplicants", "VendorEvaluations")
        End Set
    End Property

    Private m_ShowOverrides As Boolean = False
    ''' <summary>
    ''' Mirrors ShowApplicants. When hiding, it keeps rows still covered by the applicant or
    ''' not-updateable toggles.
    ''' </summary>
    Public Property ShowOverrides As Boolean
        Get
            Return m_ShowOverrides
        End Get
        Set(ByVal value As Boolean)
            m_ShowOverrides = value
            If value Then
                For Each _eval As MassPeerGroupEvalItem In OverrideList
                    If Not m_VendorEvaluations.Contains(_eval) Then m_VendorEvaluations.Add(_eval)
                Next
            Else
                For Each _eval As MassPeerGroupEvalItem In OverrideList
                    If ShowApplicants And _eval.Applicant Then Continue For
                    If ShowNotUpdateable And Not _eval.Enabled Then Continue For

                    m_VendorEvaluations.Remove(_eval)
                Next
            End If
            RaisePropertyChanged("ShowOverrides", "VendorEvaluations")
        End Set
    End Property

    Private m_ShowNotUpdateable As Boolean = False
    ''' <summary>
    ''' Mirrors the other Show toggles. When hiding, it keeps rows that are applicants or overrides
    ''' while those toggles are on.
    ''' </summary>
    Public Property ShowNotUpdateable As Boolean
        Get
            Return m_ShowNotUpdateable
        End Get
        Set(ByVal value As Boolean)
            m_ShowNotUpdateable = value
            If value Then
                For Each _eval As MassPeerGroupEvalItem In NotUpdateableList
                    If Not m_VendorEvaluations.Contains(_eval) Then m_VendorEvaluations.Add(_eval)
                Next
            Else
                For Each _eval As MassPeerGroupEvalItem In NotUpdateableList
                    If ShowApplicants And _eval.Applicant Then Continue For
                    If ShowOverrides And _eval.Override Then Continue For

                    m_VendorEvaluations.Remove(_eval)
                Next
            End If
            RaisePropertyChanged("ShowNotUpdateable", "VendorEvaluations")
        End Set
    End Property

    Public Property SaveEnabled As Boolean
        Get
            Return m_SaveEnabled
        End Get
        Set(value As Boolean)
            m_SaveEnabled = value
            RaisePropertyChanged("SaveEnabled")
        End Set
    End Property

    ''' <summary>
    ''' Enable report based on whether there are any mpge items to display
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsReportEnabled As Boolean
        Get
            If m_VendorEvaluations IsNot Nothing AndAlso m_VendorEvaluations.Count > 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Private m_ChangePeerGroupReport As ReportViewerControl
    Public Property ChangePeerGroupReport As ReportViewerControl
        Get
            Return m_ChangePeerGroupReport
        End Get
        Set(value As ReportViewerControl)
            m_ChangePeerGroupReport = value
            RaisePropertyChanged("ChangePeerGroupReport")
        End Set
    End Property
#End Region

    ''' <summary>
    ''' The subscription delivers on the UI thread. Any criteria row selection event published
    ''' through the aggregator marks the page dirty.
    ''' </summary>
    Public Sub New()
        HelpLink = Help.Peer_Group_Evaluation

        EventAggregatorservice.EventService.GetEvent(Of MassPeerGroupEvalItemSelectedPeerGroupRecordEvent).Subscribe(AddressOf UpdateDirtyFlag, ThreadOption.UIThread)

    End Sub

    ''' <summary>
    ''' Unsubscribing here pairs with the constructor. Without it the aggregator would keep calling
    ''' UpdateDirtyFlag on an unloaded view model.
    ''' </summary>
    Public Overrides Sub Unload()
        EventAggregatorservice.EventService.GetEvent(Of MassPeerGroupEvalItemSelectedPeerGroupRecordEvent).Unsubscribe(AddressOf UpdateDirtyFlag)

        MyBase.Unload()
    End Sub

    ''' <summary>
    ''' Runs the evaluation passed to StartAsynchronousTasks. It loads settings and model rows,
    ''' sorts them by vendor name, then invokes CopyValuesFromModel through m_Dispatcher so the
    ''' bound ObservableCollections are filled on the UI thread.
    ''' </summary>
    Private Sub OnThreadedRun(ByVal Paramater As Object)

        m_GroupCriteriaSetting = m_GroupCriteriaSetting.GetActiveSettings

        m_VendorEvaluationsModel = Model.Vendor.GetMassPeerGroupEvalList()

        m_VendorEvaluationsModel = (m_VendorEvaluationsModel.OrderBy(Function(m) m.VendorName)).ToList

        Dim _delegate As New CopyValuesDelegate(AddressOf CopyValuesFromModel)
        ' Invoke is synchronous, so the loading flag below is cleared only after the lists are
        ' filled.
        m_Dispatcher.Invoke(_delegate)

        IsPageLoading = False
        RaisePropertyChanged("IsReportEnabled")

    End Sub

#Region " Bindable Commands "
    ''' <summary>
    ''' A new RelayCommand is built on every read. Enablement comes from CanSave.
    ''' </summary>
    Public ReadOnly Property BPSaveCommand() As System.Windows.Input.ICommand
        Get
            Dim _Action As New Action(Of Object)(AddressOf OnSave)
            Dim _Pred As New Predicate(Of Object)(AddressOf CanSave)
            Return New RelayCommand(_Action, _Pred)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Dim _Action As New Action(Of Object)(AddressOf OnCancel)
            Return New RelayCommand(_Action)
        End Get
    End Property

    ''' <summary>
    ''' Gated by plain access to the evaluation function. Save, by contrast, requires update access.
    ''' </summary>
    Public ReadOnly Property RunEvaluation() As System.Windows.Input.ICommand
        Get
            Dim _Action As New Action(Of Object)(AddressOf OnRunEvaluation)
            Dim _Pred As Predicate(Of Object) = Function(x) SecurityManager.HasAccess(SecurityFunction.MassPeerGroupEvaluationChangeMassPeerGroupEvaluation, True)
            Return New RelayCommand(_Action, _Pred)
        End Get
    End Property

    Public ReadOnly Property PeerGroupReport() As System.Windows.Input.ICommand
        Get
            Dim _Action As New Action(Of Object)(AddressOf OnPeerGroupReport)
            Return New RelayCommand(_Action)
        End Get
    End Property

#End Region

#Region " Report Methods "
    ''' <summary>
    ''' Asks for a target file and writes the displayed rows to it. A blank or whitespace result, as
    ''' returned when the dialog is dismissed, writes nothing.
    ''' </summary>
    Private Sub OnPeerGroupReport(ByVal e As Object)
        'Save the report
        Dim _FileName As String = MessageBoxHelper.ShowSaveFileDialog("Create File",
                                                                    "csv",
                                                                    "CSV files (*.csv)|*.csv|All files (*.*)|*.*",
                                                                    Nothing, Nothing, Nothing)

        If Not String.IsNullOrWhiteSpace(_FileName) Then
            Dim Extension As String = System.IO.Path.GetExtension(_FileName).ToUpper

            CreateCSV(_FileName)
        End If
    End Sub
#End Region

#Region " Bindable Methods "
    ''' <summary>
    ''' Handler for the selection event subscribed in the constructor. It also refreshes report
    ''' enablement.
    ''' </summary>
    Private Sub UpdateDirtyFlag(ByVal param As Object)
        PageIsDirty = True
        RaisePropertyChanged("IsReportEnabled")
    End Sub
#End Region

#Region " Helper Methods "
    ''' <summary>
    ''' Rebuilds all category lists from m_VendorEvaluationsModel and keeps only rows whose agency
    ''' ID matches the user's selected state agency. Each kept model row becomes one new view row,
    ''' placed into lists by its flags. Rows then pass to the display according to the Show toggles.
    ''' </summary>
    Private Sub CopyValuesFromModel()
        m_StandardList.Clear()
        m_VendorEvaluations.Clear()
        m_NotUpdateableList.Clear()
        m_OverrideList.Clear()
        m_ApplicantList.Clear()
        Dim _itemVM As MassPeerGroupEvalItem
        For Each _item In m_VendorEvaluationsModel
            ' A model row with no agency ID compares as the default value of its type.
            If _item.SelectedStateAgencyID.GetValueOrDefault = AppUser.SelectedStateAgency.ID Then
                _itemVM = New MassPeerGroupEvalItem
                _itemVM.Selected = _item.Selected
                _itemVM.SuggestedPeerGroupName = _item.SuggestedPeerGroupName
                _itemVM.SuggestedPeerGroupID = _item.SuggestedPeerGroupID
                _itemVM.NextBestPeerGroupName = _item.NextBestPeerGroupName
                _itemVM.NextBestPeerGroupID = _item.NextBestPeerGroupID
                _itemVM.CurrentPeerGroupID = _item.CurrentPeerGroupID
                _itemVM.CurrentPeerGroupName = _item.CurrentPeerGroupName
                _itemVM.VendorName = _item.VendorName
                _itemVM.VendorID = _item.VendorID
                _itemVM.WICID = _item.WicID
                _itemVM.InitialAuthDate = _item.InitialAuthDate
                _itemVM.ParentOrOwner = _item.ParentOwner
                _itemVM.PeerGroupChangeDate = _item.PeerGroupChangeDate

                _itemVM.VendorsAnnualSales = _item.VendorsAnnualSales
                _itemVM.VendorsNumberOfParticipantsServed = _item.VendorsNumberOfParticipantsServed
                _itemVM.VendorsPopulationCenterSize = _item.VendorsPopulationCenterSize
                _itemVM.ParentOwner = _item.ParentOwner
                _itemVM.StoreType = _item.StoreType
                _itemVM.Sales03Months = _item.Sales03Months
                _itemVM.Sales06Months = _item.Sales06Months
                _itemVM.Sales12Months = _item.Sales12Months
                ' For example, next best group 4 with current group 4 gives NextBestEnabled =
                ' False, since picking it would change nothing.
                If _item.NextBestPeerGroupID = _item.CurrentPeerGroupID Then
                    _itemVM.NextBestEnabled = False
                Else
                    _itemVM.NextBestEnabled = True
                End If
                ' A disabled row overrides the check above. Both pick types are turned off for it.
                If Not _item.Enabled Then
                    _itemVM.Enabled = False
                    _itemVM.NextBestEnabled = False
                Else
                    _itemVM.Enabled = True
                End If
                _itemVM.Applicant = _item.Applicant
                _itemVM.Override = _item.Override

                ' The four checks are independent, so one row can land in more than one list. When
                ' that happens the last matching style wins.
                If _itemVM.Applicant Then
                    _itemVM.FontStyle = FontStyles.Normal.ToString
                    _itemVM.Foreground = New SolidColorBrush(Colors.Black)
                    m_ApplicantList.Add(_itemVM)
                End If
                If _itemVM.Override AndAlso Not _itemVM.Applicant Then
                    _itemVM.FontStyle = FontStyles.Normal.ToString
                    _itemVM.Foreground = New SolidColorBrush(Colors.Black)
                    m_OverrideList.Add(_itemVM)
                End If
                ' For example, Override = True, Enabled = False, Applicant = False goes into both
                ' OverrideList and this list and ends up italic gray.
                If Not _itemVM.Enabled AndAlso Not _itemVM.Applicant Then
                    _itemVM.FontStyle = "Italic"
                    _itemVM.Foreground = New SolidColorBrush(Colors.Gray)
                    m_NotUpdateableList.Add(_itemVM)
                End If
                If _itemVM.Enabled And Not _itemVM.Applicant And Not _itemVM.Override Then 'normal display
                    _itemVM.FontStyle = FontStyles.Normal.ToString
                    _itemVM.Foreground = New SolidColorBrush(Colors.Black)
                    m_StandardList.Add(_itemVM)
                End If

            End If
        Next
        ' The displayed list becomes the standard list object itself, not a copy. That is why the
        ' Clear calls at the top also empty what is displayed.
        m_VendorEvaluations = m_StandardList
        RaisePropertyChanged("VendorEvaluations")
        ' Reapplies whichever Show toggles are on so the refreshed display matches the checkboxes.
        ' The Contains checks avoid duplicates for rows that sit in several lists.
        If ShowApplicants Then
            For Each _eval As MassPeerGroupEvalItem In ApplicantList
                If Not m_VendorEvaluations.Contains(_eval) Then m_VendorEvaluations.Add(_eval)
            Next
        End If
        If ShowOverrides Then
            For Each _eval As MassPeerGroupEvalItem In OverrideList
                If Not m_VendorEvaluations.Contains(_eval) Then m_VendorEvaluations.Add(_eval)
            Next
        End If
        If ShowNotUpdateable Then
            For Each _eval As MassPeerGroupEvalItem In NotUpdateableList
                If Not m_VendorEvaluations.Contains(_eval) Then m_VendorEvaluations.Add(_eval)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Copies both pick flags from displayed rows back onto model rows with the same VendorID.
    ''' Model rows whose view row is hidden keep their previous flag values.
    ''' </summary>
    Private Sub CopyValuesToModel()
        For Each _item In m_VendorEvaluationsModel
            Dim _ViewModelItem = (From _i In m_VendorEvaluations Where _i.VendorID = _item.VendorID).FirstOrDefault
            If _ViewModelItem IsNot Nothing Then
                _item.SelectedNextBest = _ViewModelItem.SelectedNextBest
                _item.SelectedSuggested = _ViewModelItem.SelectedSuggested
            End If
        Next
    End Sub

#End Region

#Region"Bind"
    ''' <summary>
    ''' Besides update access, at least one displayed row must be enabled. An empty display
    ''' therefore disables Save.
    ''' </summary>
    Private Function CanSave(ByVal param As Object) As Boolean
        'Only enable the save button if the user has this permission.
        'Otherwise we should disable the save button.
        'To enable the save button the user must have update access to the mass peer group evaluation and
        'there must be at least one vendor evaluation record that is valid for saving.
        If SecurityManager.HasUpdateAccess(SecurityFunction.MassPeerGroupEvaluationChangeMassPeerGroupEvaluation, True) Then
            Return VendorEvaluations.Any(Function(o) o.Enabled)

        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Saves the whole model list after syncing picks from the display. It counts the rows with
    ''' either pick for the status message, then asks through a callback whether to notify vendors.
    ''' </summary>
    Private Sub OnSave(ByVal param As Object)
        CopyValuesToModel()

        ' The entire model list is sent, not only the rows with picks.
        Dim _Success As Boolean = Model.Vendor.MassPeerGroupUpdate(VendorEvaluationsModel)

        ' gather the evaluations that were updated
        Dim _updatedevals As List(Of Tormevo.Model.MassPeerGroupEvalItem) = VendorEvaluationsModel.Where(Function(_item) _item.SelectedSuggested Or _item.SelectedNextBest).ToList

        ' reset to non-dirty after the save
        PageIsDirty = False
        RaisePropertyChanged("IsReportEnabled")

        ' notify user of the save and how many records were updated
        Dim _msg As String = String.Format(StringTable.VendorPeerGroup.PromptMessages.SaveComplete, _updatedevals.Count)

        ' Raise event to update the status bar.
        Dim _statusMsg = New StatusMessageEventArgs(_msg, StatusMessageTypeEnum.Informational)
        EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent).Publish(_statusMsg)

        ' now prompt user before sending notification
        ShowMessageBox("Would you like to notify the vendors?", "Notify Vendors", MessageBoxButton.YesNo, MessageBoxImage.Information, Nothing, AddressOf OnNotifyVendors, False, False)
    End Sub

    ''' <summary>
    ''' Callback for the notify prompt. Yes opens vendor communications with the peer group change
    ''' template for the vendor IDs of rows with a pick. Any other answer navigates back to the peer
    ''' groups view.
    ''' </summary>
    Public Sub OnNotifyVendors(Param As MessageBoxButtonPressedEventArgs)

        If Param.Result = MessageBoxResult.Yes Then
            ' gather all the distinct vendors and send them to the mass email page of vendor communications
            Dim _updatedevals As List(Of Tormevo.Model.MassPeerGroupEvalItem) = VendorEvaluationsModel.Where(Function(_item) _item.SelectedSuggested Or _item.SelectedNextBest).ToList

            ' One ID is taken per updated row, in model list order.
            Dim _vendorIDs = (From _update In _updatedevals Select _update.VendorID).ToList
            ' ParentVM is passed on so the communication screen sits under the same parent as this
            ' one.
            Dim VendorCommunication = New VendorCommunication(CommunicationTemplateType.VendorPeerGroupChange, Nothing, False, _vendorIDs) With {.ParentVM = Me.ParentVM}

            EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent)().Publish(New NavMgrNavigationPayload() With {.View = "VendorCommunication", .ViewModel = VendorCommunication})
        Else
            ' publish navigate so we go back to the search window
            EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent).Publish("PeerGroups")

        End If

    End Sub

    ''' <summary>
    ''' The picks are synced into the model list before leaving, so the model holds the current
    ''' selections even though nothing is saved.
    ''' </summary>
    Private Sub OnCancel(ByVal param As Object)
        'Copy the selections back to the model, and call navigation to go back to the search screen.
        CopyValuesToModel()

        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)

    End Sub

    ''' <summary>
    ''' Must run on the UI thread. The dispatcher captured here is the one OnThreadedRun uses to
    ''' fill the bound lists.
    ''' </summary>
    Private Sub OnRunEvaluation(ByVal param As Object)
        m_Dispatcher = Dispatcher.CurrentDispatcher
        Me.IsPageLoading = True

        StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedRun, Nothing))

        ' Set as soon as the run starts, without waiting for loading to finish.
        SaveEnabled = True

    End Sub

    ''' <summary>
    ''' Clears both criteria collections, then returns early when nothing is selected. Otherwise it
    ''' loads the vendor and adds one row for each criterion active in GroupCriteriaSetting,
    ''' labelled "(priority) name". Values come from the vendor, its current operation record, or a
    ''' geographic area lookup. Some criteria are listed with no value.
    ''' </summary>
    Private Sub LoadVendorStats()
        m_VendorItems.Clear()
        m_VendorItems2.Clear()
        Dim _vendor As New Model.Vendor

        If SelectedEvaluation Is Nothing Then Exit Sub

        ' The vendor is loaded on every selection change. The new instance created above is
        ' replaced here.
        _vendor = Model.Vendor.GetVendor(SelectedEvaluation.VendorID)

        Dim _vendorOper = _vendor.CurrentVendorOperation

        ' Store Type
        If GroupCriteriaSetting.StoreTypeActive Then

            Dim PeerGroupControlItem As New PeerGroupControlItem
            PeerGroupControlItem.CriteriaPriority = GroupCriteriaSetting.StoreTypePriority
            PeerGroupControlItem.CriteriaName = "(" & PeerGroupControlItem.CriteriaPriority & ") " & "Store Type"
            PeerGroupControlItem.CriteriaValue = _vendor.VendorStoreType.Name
            VendorItems.Add(PeerGroupControlItem)
        End If

        If GroupCriteriaSetting.GeographicAreaActive Then
            ' The lookup uses the first entry of the physical address history. When no area is
            ' found, the criterion is left out of the panel entirely.
            Dim _geographicArea As Model.GeographicArea = Model.GeographicArea. _
              DetermineGeographicArea(_vendor.PhysicalAddressHistory(0).CountyID, _vendor.PhysicalAddressHistory(0).ZipCode)

            ' Determine Geographic Area
            If _geographicArea IsNot Nothing Then
                Dim PeerGroupControlItem As New PeerGroupControlItem
                PeerGroupControlItem.CriteriaPriority = GroupCriteriaSetting.GeographicAreaPriority
                PeerGroupControlItem.CriteriaName = "(" & PeerGroupControlItem.CriteriaPriority & ") " & "Geographic Area"
                PeerGroupControlItem.CriteriaValue = _geographicArea.Name
                VendorItems.Add(PeerGroupControlItem)
            End If

        End If
        ' Sales Volume
        If GroupCriteriaSetting.SalesVolumeActive Then
            Dim PeerGroupControlItem As New PeerGroupControlItem
            PeerGroupControlItem.CriteriaPriority = GroupCriteriaSetting.SalesVolumePriority
            PeerGroupControlItem.CriteriaName = "(" & PeerGroupControlItem.CriteriaPriority & ") " & "Sales Volume"
            ' A missing value is shown as "unknown". Otherwise currency with no decimals is used,
            ' for example 125000 shown as "$125,000" in an en-US culture.
            If IsNothing(_vendorOper.ActualTotalSales) Then
                PeerGroupControlItem.CriteriaValue = "unknown"

            Else
                PeerGroupControlItem.CriteriaValue = FormatCurrency(_vendorOper.ActualTotalSales, 0)
            End If
            VendorItems.Add(PeerGroupControlItem)
        End If

        ' SNAP Sales
        If GroupCriteriaSetting.SNAPSalesActive Then
            Dim PeerGroupControlItem As New PeerGroupControlItem
            PeerGroupControlItem.CriteriaPriority = GroupCriteriaSetting.SNAPSalesPriority
            PeerGroupControlItem.CriteriaName = "(" & PeerGroupControlItem.CriteriaPriority & ") " & "SNAP Sales"
            If IsNothing(_vendorOper.ActualSNAPSales) Then
                PeerGroupControlItem.CriteriaValue = "unknown"

            Else
                PeerGroupControlItem.CriteriaValue = FormatCurrency(_vendorOper.ActualSNAPSales, 0)
            End If
            VendorItems.Add(PeerGroupControlItem)
        End If

        ' Population Center
        If GroupCriteriaSetting.PopulationCenterActive Then
            Dim PeerGroupControlItem As New PeerGroupControlItem
            PeerGroupControlItem.CriteriaPriority = GroupCriteriaSetting.PopulationCenterPriority
            PeerGroupControlItem.CriteriaName = "(" & PeerGroupControlItem.CriteriaPriority & ") " & "Population Center"
            VendorItems.Add(PeerGroupControlItem)
        End If

        ' WIC Sales
        If GroupCriteriaSetting.WICSalesActive Then
            Dim PeerGroupControlItem As New PeerGroupControlItem
            PeerGroupControlItem.CriteriaPriority = GroupCriteriaSetting.WICSalesPriority
            PeerGroupControlItem.CriteriaName = "(" & PeerGroupControlItem.CriteriaPriority & ") " & "WIC Sales"
            VendorItems.Add(PeerGroupControlItem)
        End If

        ' Participants Served
        If GroupCriteriaSetting.UniqueParticipantsServedActive Then
            Dim PeerGroupControlItem As New PeerGroupControlItem
            PeerGroupControlItem.CriteriaPriority = GroupCriteriaSetting.UniqueParticipantsServedPriority
            PeerGroupControlItem.CriteriaName = "(" & PeerGroupControlItem.CriteriaPriority & ") " & "Participants Served"
            VendorItems.Add(PeerGroupControlItem)
        End If

        ' Number of Registers
        If GroupCriteriaSetting.NumberOfRegistersActive Then
            Dim PeerGroupControlItem As New PeerGroupControlItem
            PeerGroupControlItem.CriteriaPriority = GroupCriteriaSetting.NumberOfRegistersPriority
            PeerGroupControlItem.CriteriaName = "(" & PeerGroupControlItem.CriteriaPriority & ") " & "Number of Registers"
            If IsNothing(_vendorOper.NumberOfRegisters) Then
                PeerGroupControlItem.CriteriaValue = "unknown"

            Else
                ' FormatNumber with 0 digits rounds and adds group separators, for example 1234.6
                ' shown as "1,235".
                PeerGroupControlItem.CriteriaValue = FormatNumber(_vendorOper.NumberOfRegisters, 0)
            End If
            VendorItems.Add(PeerGroupControlItem)
        End If
        ' Square Footage
        If GroupCriteriaSetting.SquareFootageActive Then
            Dim PeerGroupControlItem As New PeerGroupControlItem
            PeerGroupControlItem.CriteriaPriority = GroupCriteriaSetting.SquareFootagePriority
            PeerGroupControlItem.CriteriaName = "(" & PeerGroupControlItem.CriteriaPriority & ") " & "Square Footage"
            If IsNothing(_vendorOper.SquareFootage) Then
                PeerGroupControlItem.CriteriaValue = "unknown"

            Else
                PeerGroupControlItem.CriteriaValue = FormatNumber(_vendorOper.SquareFootage, 0)
            End If
            VendorItems.Add(PeerGroupControlItem)
        End If

        ' Scanners
        If GroupCriteriaSetting.HasScannersActive Then
            Dim PeerGroupControlItem As New PeerGroupControlItem
            PeerGroupControlItem.CriteriaPriority = GroupCriteriaSetting.HasScannerPriority
            PeerGroupControlItem.CriteriaName = "(" & PeerGroupControlItem.CriteriaPriority & ") " & "Has Scanners"
            ' Shown as the Boolean text, "True" or "False".
            PeerGroupControlItem.CriteriaValue = _vendorOper.HasScanningCapability.ToString
            VendorItems.Add(PeerGroupControlItem)
        End If

        ' WIC Scanners
        If GroupCriteriaSetting.HasWICScannersActive Then
            Dim PeerGroupControlItem As New PeerGroupControlItem
            PeerGroupControlItem.CriteriaPriority = GroupCriteriaSetting.HasWICScannersPriority
            PeerGroupControlItem.CriteriaName = "(" & PeerGroupControlItem.CriteriaPriority & ") " & "WIC Enabled Scanners"
            PeerGroupControlItem.CriteriaValue = _vendorOper.HasWICScanningCapability.ToString
            VendorItems.Add(PeerGroupControlItem)
        End If

        ' 50% WIC
        If GroupCriteriaSetting.Above50PercentActive Then
            Dim PeerGroupControlItem As New PeerGroupControlItem
            PeerGroupControlItem.CriteriaPriority = GroupCriteriaSetting.Above50PercentPriority
            PeerGroupControlItem.CriteriaName = "(" & PeerGroupControlItem.CriteriaPriority & ") " & "50% WIC Sales"
            VendorItems.Add(PeerGroupControlItem)
        End If

        ' Previously Authorized
        If GroupCriteriaSetting.PreviouslyAuthorizedActive Then
            Dim PeerGroupControlItem As New PeerGroupControlItem
            PeerGroupControlItem.CriteriaPriority = GroupCriteriaSetting.PreviouslyAuthorizedPriority
            PeerGroupControlItem.CriteriaName = "(" & PeerGroupControlItem.CriteriaPriority & ")" & "Previously Authorized"
            VendorItems.Add(PeerGroupControlItem)
        End If

        ' OrderBy is stable, so criteria with equal priority keep the order they were added above.
        ' For example, Store Type at priority 2 and Sales Volume at priority 1 put Sales Volume
        ' first.
        Dim sorteditems = VendorItems.OrderBy(Function(PeerGroupControlItem As PeerGroupControlItem) PeerGroupControlItem.CriteriaPriority)

        ' Counts the rows added for this vendor, so only active criteria are counted, and an
        ' active geographic area with no lookup result is not counted.
        CriteriaCount = sorteditems.Count
        ' Sort the criteria based on the priority value. 
        For Each PeerGroupControlItem In sorteditems
            VendorItems2.Add(PeerGroupControlItem)
        Next

        RaisePropertyChanged("VendorItems2")

    End Sub
#End Region

#Region " Exporting Functions "
    ''' <summary>
    ''' Replaces any existing file, writes the displayed rows, then opens a preview. Any exception
    ''' in these steps is reported as a status message instead of reaching the caller.
    ''' </summary>
    Private Sub CreateCSV(ByVal FileName As String)
        Try
            If System.IO.File.Exists(FileName) Then System.IO.File.Delete(FileName)

            ' Disposing the writer and stream before the preview ensures the file is complete and
            ' released when the preview opens it.
            Using fs As New FileStream(FileName, FileMode.Create, FileAccess.Write)

                Using wr As New StreamWriter(fs)
                    CreateCSV(wr, VendorEvaluations)
                    wr.Flush()
                End Using
            End Using

            PreviewHelper.PreviewFile(FileName, Nothing)
        Catch ex As Exception
            PostStatusMessage("CSV Creation Error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a title row, a column heading row and one row per item. A row ends where
    ''' Environment.NewLine is passed instead of a comma. A Nothing item list produces a file with
    ''' only the two header rows.
    ''' </summary>
    Private Sub CreateCSV(ByVal wr As StreamWriter, ByVal Items As IEnumerable(Of MassPeerGroupEvalItem))
        Tormevo.Framework.File.WriteCSVValue(wr, "Vendor Peer Group Change Report", False, ",")

        ' The title row is the title cell, eleven empty cells, then the report date, which ends
        ' the line.
        Tormevo.Framework.File.WriteCSVValue(wr, String.Empty, False, ",")
        Tormevo.Framework.File.WriteCSVValue(wr, String.Empty, False, ",")
        Tormevo.Framework.File.WriteCSVValue(wr, String.Empty, False, ",")
        Tormevo.Framework.File.WriteCSVValue(wr, String.Empty, False, ",")
        Tormevo.Framework.File.WriteCSVValue(wr, String.Empty, False, ",")
        Tormevo.Framework.File.WriteCSVValue(wr, String.Empty, False, ",")
        Tormevo.Framework.File.WriteCSVValue(wr, String.Empty, False, ",")
        Tormevo.Framework.File.WriteCSVValue(wr, String.Empty, False, ",")
        Tormevo.Framework.File.WriteCSVValue(wr, String.Empty, False, ",")
        Tormevo.Framework.File.WriteCSVValue(wr, String.Empty, False, ",")
        Tormevo.Framework.File.WriteCSVValue(wr, String.Empty, False, ",")
        Tormevo.Framework.File.WriteCSVValue(wr, "Report Date: " & TormevoDate.Today.ToString("MM/dd/yyyy"), False, Environment.NewLine)

        'Column Headings
        Tormevo.Framework.File.WriteCSVValue(wr, "Vendor ID", False, ",")
        Tormevo.Framework.File.WriteCSVValue(wr, "Vendor", False, ",")
        Tormevo.Framework.File.WriteCSVValue(wr, "Parent/Owner", False, ",")
        Tormevo.Framework.File.WriteCSVValue(wr, "Initial Authorization Date", False, ",")
        Tormevo.Framework.File.WriteCSVValue(wr, "Store Type", False, ",")
        Tormevo.Framework.File.WriteCSVValue(wr, "3 Month Total", False, ",")
        Tormevo.Framework.File.WriteCSVValue(wr, "6 Month Total", False, ",")
        Tormevo.Framework.File.WriteCSVValue(wr, "12 Month Total", False, ",")
        Tormevo.Framework.File.WriteCSVValue(wr, "Current Peer Group", False, ",")
        Tormevo.Framework.File.WriteCSVValue(wr, "Suggested Peer Group", False, ",")
        Tormevo.Framework.File.WriteCSVValue(wr, "Next Best Peer Group", False, ",")
        Tormevo.Framework.File.WriteCSVValue(wr, "Last Peer Group Change", False, Environment.NewLine)

        If Items IsNot Nothing Then
            For Each MassPeerGroupEvalItem As MassPeerGroupEvalItem In Items
                ' The Vendor ID column is filled from WICID, not from the internal VendorID.
                Tormevo.Framework.File.WriteCSVValue(wr, MassPeerGroupEvalItem.WICID, False, ",")
                Tormevo.Framework.File.WriteCSVValue(wr, MassPeerGroupEvalItem.VendorName, False, ",")
                Tormevo.Framework.File.WriteCSVValue(wr, MassPeerGroupEvalItem.ParentOrOwner, False, ",")
                Tormevo.Framework.File.WriteCSVValue(wr, If(MassPeerGroupEvalItem.InitialAuthDate.HasValue, MassPeerGroupEvalItem.InitialAuthDate.ToString("MM/dd/yyyy"), String.Empty), False, ",")
                Tormevo.Framework.File.WriteCSVValue(wr, MassPeerGroupEvalItem.StoreType, False, ",")
                ' Sales totals use the current culture's currency format. A missing total is
                ' written as "Insufficient Data" rather than left empty.
                Tormevo.Framework.File.WriteCSVValue(wr, If(MassPeerGroupEvalItem.Sales03Months.HasValue, MassPeerGroupEvalItem.Sales03Months.ToString("C"), "Insufficient Data"), False, ",")
                Tormevo.Framework.File.WriteCSVValue(wr, If(MassPeerGroupEvalItem.Sales06Months.HasValue, MassPeerGroupEvalItem.Sales06Months.ToString("C"), "Insufficient Data"), False, ",")
                Tormevo.Framework.File.WriteCSVValue(wr, If(MassPeerGroupEvalItem.Sales12Months.HasValue, MassPeerGroupEvalItem.Sales12Months.ToString("C"), "Insufficient Data"), False, ",")
                ' The Current Peer Group column shows the group the row would move to. The
                ' suggested pick wins if both are set, next best comes second, and with no pick it
                ' shows the current group.
                If MassPeerGroupEvalItem.SelectedSuggested Then
                    Tormevo.Framework.File.WriteCSVValue(wr, MassPeerGroupEvalItem.SuggestedPeerGroupName, False, ",")
                ElseIf MassPeerGroupEvalItem.SelectedNextBest Then
                    Tormevo.Framework.File.WriteCSVValue(wr, MassPeerGroupEvalItem.NextBestPeerGroupName, False, ",")
                Else
                    Tormevo.Framework.File.WriteCSVValue(wr, MassPeerGroupEvalItem.CurrentPeerGroupName, False, ",")
                End If
                Tormevo.Framework.File.WriteCSVValue(wr, MassPeerGroupEvalItem.SuggestedPeerGroupName, False, ",")
                Tormevo.Framework.File.WriteCSVValue(wr, MassPeerGroupEvalItem.NextBestPeerGroupName, False, ",")
                Tormevo.Framework.File.WriteCSVValue(wr, If(MassPeerGroupEvalItem.PeerGroupChangeDate.HasValue, MassPeerGroupEvalItem.PeerGroupChangeDate.ToString("MM/dd/yyyy"), String.Empty), False, ",")
                ' The last value is followed by the comma separator and then this explicit line
                ' break.
                wr.Write(Environment.NewLine)
            Next
        End If
    End Sub


#End Region

    ''' <summary>
    ''' Signature used to pass CopyValuesFromModel to Dispatcher.Invoke from OnThreadedRun.
    ''' </summary>
    Delegate Sub CopyValuesDelegate()

End Class
