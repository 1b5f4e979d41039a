' Drives the vendor price-survey search page. The constructor fills the dropdown lists and
' preselects the Active survey status and the Authorized vendor status, while the user's criteria
' live in change-notifying properties bound to the view. The search command sets the loading flag
' and hands work to StartAsynchronousTasks; that work validates the two day-count text fields,
' maps the criteria into a PriceSurveySearch (mostly with 0 or DateTime.MinValue for an empty
' criterion) and replaces the results collection. The open commands read
' SelectedPriceSurveyResult, publish that row's vendor as current, then navigate.
' PriceSurveyStatusDisplay pairs each survey status enum value with its display string for the
' status dropdown.
Imports System.Web
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Framework
Imports Tormevo.Framework.Utility
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Events
Imports System.ServiceModel

''' <summary>
''' Business Logic for "Vendor – Search Price Surveys" page
''' </summary>
Public Class VendorPriceSurveySearch
    Inherits ViewModelBase
    Implements INotShowVendorHeader

#Region "Declarations"

    ''' <summary>
    ''' Holds the Active entry of the status list, or Nothing if the enum has no such entry; it is
    ''' assigned only while the status list is built and is used there as the initial selection.
    ''' </summary>
    Private DefaultPriceSurveyStatus As PriceSurveyStatusDisplay
    Private m_PriceSurveySearchResults As ObservableCollection(Of PriceSurveySearchResult)
    Private m_IsSearchResultsVisible As Boolean
    Private m_PriceSurveyStatusDisplayList As IList(Of PriceSurveyStatusDisplay)
    Private m_SelectedPriceSurveyStatusDisplay As PriceSurveyStatusDisplay
    Private m_EffectiveDateFrom As Date?
    Private m_EffectiveDateTo As Date?
    Private m_SurveyDateFrom As Date?
    Private m_SurveyDateTo As Date?
    ''' <summary>
    ''' Kept as raw text so that whatever the user typed can be validated before being converted to
    ''' an integer in PopulatePriceSurveySearch.
    ''' </summary>
    Private m_DaysSinceLastFoodBasketAnalysis As String
    Private m_DaysSinceLastPriceSurveySubmittal As String
    Private m_VendorID As String
    Private m_VendorWicId As String
    Private m_VendorAuthorizationStatusList As IList(Of Lookup.VendorAuthorizationStatus)
    Private m_SelectedVendorAuthorizationStatus As Lookup.VendorAuthorizationStatus
    Private m_LocalAgencyList As List(Of PriceSurveySearchLocalAgency)
    Private m_SelectedLocalAgency As PriceSurveySearchLocalAgency
    Private m_PeerGroupList As List(Of PriceSurveySearchPeerGroup)
    Private m_SelectedPeerGroup As PriceSurveySearchPeerGroup
    Private m_VendorStoreTypeList As List(Of Lookup.VendorStoreType)
    Private m_SelectedVendorStoreType As Lookup.VendorStoreType
    Private m_NoResultMessage As String
#End Region

#Region "Constructor"

    ''' <summary>
    ''' Runs the dropdown setup after setting the help link, so a new instance starts with every
    ''' list filled and the Active and Authorized defaults already selected.
    ''' </summary>
    Public Sub New()
        HelpLink = Help.Search_Price_Surveys
        InitializeProperties()
    End Sub

#End Region

#Region "Commands"

#Region "SearchCommand"
    ''' <summary>
    ''' A new RelayCommand is built on every read; its can-execute check asks SecurityManager about
    ''' the search operation each time it is evaluated.
    ''' </summary>
    Public ReadOnly Property SearchCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSearch,
                                    Function(value) SecurityManager.HasAccess(WorkflowOperation.VendorPriceSurveySearchVendorPriceSurveys))
        End Get
    End Property
#End Region

#Region "Open price survey command"
    ''' <summary>
    ''' Enabled only for users with the open-price-survey-from-results operation; the handler reads
    ''' SelectedPriceSurveyResult rather than the command parameter.
    ''' </summary>
    Public ReadOnly Property OpenPriceSurveyCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnOpenPriceSurvey,
                                    Function(value) SecurityManager.HasAccess(WorkflowOperation.OpenPriceSurveyFromSearchResults))
        End Get
    End Property
#End Region

#Region "OpenFoodBasketCommand"
    ''' <summary>
    ''' Guarded by its own workflow operation, separate from opening a survey, so a user may be able
    ''' to open one but not the other.
    ''' </summary>
    Public ReadOnly Property OpenFoodBasketCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnOpenFoodBasketCommand,
                                    Function(value) SecurityManager.HasAccess(WorkflowOperation.OpenFoodBasketAnalysisFromSearchResults))
        End Get
    End Property
#End Region

#Region "ClearCommand"
    ''' <summary>
    ''' No can-execute function is given here, unlike the search and open commands.
    ''' </summary>
    Public ReadOnly Property ClearCommand As ICommand
        Get
            Return New RelayCommand(AddressOf Onclear)
        End Get
    End Property
#End Region

#Region "CancelCommand"
    ''' <summary>
    ''' Send user back to previous step
    ''' </summary>
    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
#End Region

#End Region

#Region "Properties"

    ''' <summary>
    ''' Plain auto-property with no change notification; the view writes it and both open handlers
    ''' read it.
    ''' </summary>
    Public Property SelectedPriceSurveyResult As PriceSurveySearchResult

    Public Property PriceSurveySearchResults As ObservableCollection(Of PriceSurveySearchResult)
        Get
            Return m_PriceSurveySearchResults
        End Get
        Set(value As ObservableCollection(Of PriceSurveySearchResult))
            m_PriceSurveySearchResults = value
            ' NumResults is computed from this collection, so it has to be announced whenever the
            ' collection is replaced; adding items to the same collection does not re-raise it
            ' here.
            RaisePropertyChanged("PriceSurveySearchResults", "IsSearchResultsVisible", "NumResults")
        End Set
    End Property

    Public Property IsSearchResultsVisible As Boolean
        Get
            Return m_IsSearchResultsVisible
        End Get
        Set(value As Boolean)
            m_IsSearchResultsVisible = value
            RaisePropertyChanged("IsSearchResultsVisible")
        End Set
    End Property

    Public Property PriceSurveyStatusDisplayList As IList(Of PriceSurveyStatusDisplay)
        Get
            Return m_PriceSurveyStatusDisplayList
        End Get
        Set(value As IList(Of PriceSurveyStatusDisplay))
            m_PriceSurveyStatusDisplayList = value
            RaisePropertyChanged("PriceSurveyStatusDisplayList")
        End Set
    End Property

    Public Property SelectedPriceSurveyStatusDisplay As PriceSurveyStatusDisplay
        Get
            Return m_SelectedPriceSurveyStatusDisplay
        End Get
        Set(value As PriceSurveyStatusDisplay)
            m_SelectedPriceSurveyStatusDisplay = value
            RaisePropertyChanged("SelectedPriceSurveyStatusDisplay")
        End Set
    End Property

    ''' <summary>
    ''' Returns 0 before the first search, while the collection is still Nothing.
    ''' </summary>
    Public ReadOnly Property NumResults As Integer
        Get
            If m_PriceSurveySearchResults IsNot Nothing Then
                Return m_PriceSurveySearchResults.Count
            Else
                Return 0
            End If
        End Get
    End Property

    Public Property EffectiveDateFrom As Date?
        Get
            Return m_EffectiveDateFrom
        End Get
        Set(value As Date?)
            m_EffectiveDateFrom = value
            RaisePropertyChanged("EffectiveDateFrom")
        End Set
    End Property

    Public Property EffectiveDateTo As Date?
        Get
            Return m_EffectiveDateTo
        End Get
        Set(value As Date?)
            m_EffectiveDateTo = value
            RaisePropertyChanged("EffectiveDateTo")
        End Set
    End Property

    Public Property SurveyDateFrom As Date?
        Get
            Return m_SurveyDateFrom
        End Get
        Set(value As Date?)
            m_SurveyDateFrom = value
            RaisePropertyChanged("SurveyDateFrom")
        End Set
    End Property

    Public Property SurveyDateTo As Date?
        Get
            Return m_SurveyDateTo
        End Get
        Set(value As Date?)
            m_SurveyDateTo = value
            RaisePropertyChanged("SurveyDateTo")
        End Set
    End Property

    Public Property DaysSinceLastFoodBasketAnalysis As String
        Get
            Return m_DaysSinceLastFoodBasketAnalysis
        End Get
        Set(value As String)
            m_DaysSinceLastFoodBasketAnalysis = value
            ' Validation runs before the change notification, so any error is already recorded
            ' when the view re-reads the value.
            Validate(UIFields.DaysSinceLastFoodBasketAnalysis)
            RaisePropertyChanged("DaysSinceLastFoodBasketAnalysis")
        End Set
    End Property

    Public Property DaysSinceLastPriceSurveySubmittal As String
        Get
            Return m_DaysSinceLastPriceSurveySubmittal
        End Get
        Set(value As String)
            m_DaysSinceLastPriceSurveySubmittal = value
            ' Same ordering as the food basket field: validate first, then notify.
            Validate(UIFields.DaysSinceLastPriceSurveySubmittal)
            RaisePropertyChanged("DaysSinceLastPriceSurveySubmittal")
        End Set
    End Property

    Public Property VendorID As String
        Get
            Return m_VendorID
        End Get
        Set(value As String)
            m_VendorID = value
            RaisePropertyChanged("VendorID")
        End Set
    End Property

    Public Property VendorWicId As String
        Get
            Return m_VendorWicId
        End Get
        Set(value As String)
            m_VendorWicId = value
            RaisePropertyChanged("VendorWicId")
        End Set
    End Property

    Public Property VendorAuthorizationStatusList As IList(Of Lookup.VendorAuthorizationStatus)
        Get
            Return m_VendorAuthorizationStatusList
        End Get
        Set(value As IList(Of Lookup.VendorAuthorizationStatus))
            m_VendorAuthorizationStatusList = value
            RaisePropertyChanged("VendorAuthorizationStatusList")
        End Set
    End Property

    Public Property SelectedVendorAuthorizationStatus As Lookup.VendorAuthorizationStatus
        Get
            Return m_SelectedVendorAuthorizationStatus
        End Get
        Set(value As Lookup.VendorAuthorizationStatus)
            m_SelectedVendorAuthorizationStatus = value
            RaisePropertyChanged("SelectedVendorAuthorizationStatus")
        End Set
    End Property

    Public Property LocalAgencyList As List(Of PriceSurveySearchLocalAgency)
        Get
            Return m_LocalAgencyList
        End Get
        Set(value As List(Of PriceSurveySearchLocalAgency))
            m_LocalAgencyList = value
            RaisePropertyChanged("LocalAgencyList")
        End Set
    End Property

    Public Property SelectedLocalAgency As PriceSurveySearchLocalAgency
        Get
            Return m_SelectedLocalAgency
        End Get
        Set(value As PriceSurveySearchLocalAgency)
            m_SelectedLocalAgency = value
            RaisePropertyChanged("SelectedLocalAgency")
        End Set
    End Property

    Public Property PeerGroupList As List(Of PriceSurveySearchPeerGroup)
        Get
            Return m_PeerGroupList
        End Get
        Set(value As List(Of PriceSurveySearchPeerGroup))
            m_PeerGroupList = value
            RaisePropertyChanged("PeerGroupList")
        End Set
    End Property

    Public Property SelectedPeerGroup As PriceSurveySearchPeerGroup
        Get
            Return m_SelectedPeerGroup
        End Get
        Set(value As PriceSurveySearchPeerGroup)
            m_SelectedPeerGroup = value
            RaisePropertyChanged("SelectedPeerGroup")
        End Set
    End Property

    Public Property VendorStoreTypeList As List(Of Lookup.VendorStoreType)
        Get
            Return m_VendorStoreTypeList
        End Get
        Set(value As List(Of Lookup.VendorStoreType))
            m_VendorStoreTypeList = value
            RaisePropertyChanged("VendorStoreTypeList")
        End Set
    End Property

    Public Property SelectedVendorStoreType As Lookup.VendorStoreType
        Get
            Return m_SelectedVendorStoreType
        End Get
        Set(value As Lookup.VendorStoreType)
            m_SelectedVendorStoreType = value
            RaisePropertyChanged("SelectedVendorStoreType")
        End Set
    End Property

    Public Property NoResultMessage As String
        Get
            Return m_NoResultMessage
        End Get
        Set(value As String)
            m_NoResultMessage = value
            RaisePropertyChanged("NoResultMessage")
        End Set
    End Property

    ''' <summary>
    ''' The getter always answers False and the setter ignores its argument and stores False, so
    ''' this page never becomes read-only through this property.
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

#Region "Methods"

    ''' <summary>
    ''' Clear the controls 
    ''' </summary>
    Private Sub Onclear(ByVal Obj As Object)
        ' Resets the criteria to empty, not to the constructor's defaults: status and
        ' authorization become Nothing rather than Active and Authorized. VendorID and the current
        ' results are left untouched.
        EffectiveDateFrom = Nothing
        EffectiveDateTo = Nothing
        SurveyDateFrom = Nothing
        SurveyDateTo = Nothing
        VendorWicId = Nothing
        ' Going through the property setters re-runs Validate, which clears any day-count errors
        ' shown from earlier input.
        DaysSinceLastFoodBasketAnalysis = Nothing
        DaysSinceLastPriceSurveySubmittal = Nothing
        SelectedLocalAgency = Nothing
        SelectedPeerGroup = Nothing
        SelectedVendorStoreType = Nothing
        SelectedPriceSurveyStatusDisplay = Nothing
        SelectedVendorAuthorizationStatus = Nothing
    End Sub

#Region "OnCancel"
    ''' <summary>
    ''' Cancel the process and return to the previous step.
    ''' </summary>
    Private Sub OnCancel(ByVal value As Object)
        ' Publishes the navigate-back event with no payload; nothing on this page is reset first.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub
#End Region

#Region "OnSearch"
    ''' <summary>
    ''' The loading flag is raised here, before the hand-off, and lowered only by the Finally in
    ''' OnThreadedSearch, so the indicator covers the whole search.
    ''' </summary>
    Private Sub OnSearch(ByVal value As Object)
        IsPageLoading = True
        ' Packs the handler and the command parameter into the action-argument tuple that
        ' StartAsynchronousTasks takes.
        StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedSearch, value))
    End Sub

    Private Sub OnThreadedSearch(ByVal value As Object)
        ' The Finally lowers the loading flag on every exit: validation failure, empty results, or
        ' an exception from the search call.
        Try
        ' Checks both day-count fields; if either is non-empty and not an integer, no search is
        ' made and the old results stay on screen.
        If Validate(UIFields.All) Then

            Dim PriceSurveySearchObject As PriceSurveySearch = PopulatePriceSurveySearch()
            ' The model results are wrapped one by one below; the model type is fully qualified
            ' here to tell it apart from the PriceSurveySearchResult type used for the bound
            ' collection.
            Dim Results As List(Of Tormevo.Model.PriceSurveySearchResult) = PriceSurvey.SearchPriceSurveys(PriceSurveySearchObject)

            Dim NewPriceSurveySearchResults As New ObservableCollection(Of PriceSurveySearchResult)
            ' Assigning an empty collection first raises change notifications for the results,
            ' their visibility and their count before the filled collection is assigned.
            PriceSurveySearchResults = New ObservableCollection(Of PriceSurveySearchResult)

            For Each result In Results
                NewPriceSurveySearchResults.Add(New PriceSurveySearchResult(result))
            Next

            ' The new collection is assigned only once it is filled, so it raises one set of
            ' notifications rather than one per item.
            PriceSurveySearchResults = NewPriceSurveySearchResults

            ' An empty result list hides the results area and posts the no-results message; any
            ' earlier results are already replaced by the empty collection.
            If PriceSurveySearchResults IsNot Nothing AndAlso PriceSurveySearchResults.Count > 0 Then
                IsSearchResultsVisible = True
            Else
                IsSearchResultsVisible = False
                NoResultMessage = StringTable.FamilySearch.NoResultsFound
                PostStatusMessage(NoResultMessage)
            End If
        End If

        Finally
            IsPageLoading = False
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Populate search object for price survey search from viewmodel properties
    ''' </summary>
    Private Function PopulatePriceSurveySearch() As PriceSurveySearch
        Dim PriceSurveySearchObject As New PriceSurveySearch()
        ' An empty vendor ID becomes 0; for example "" sends 0 and "1234" sends 1234.
        PriceSurveySearchObject.VendorID = If(String.IsNullOrEmpty(VendorID), 0, CInt(VendorID))
        PriceSurveySearchObject.VendorWicId = VendorWicId
        ' A missing date is sent as DateTime.MinValue; for example, a from-date set with the
        ' to-date left blank sends the chosen date and MinValue.
        PriceSurveySearchObject.EffectiveDateFrom = If(EffectiveDateFrom, System.DateTime.MinValue)
        PriceSurveySearchObject.EffectiveDateTo = If(EffectiveDateTo, System.DateTime.MinValue)
        PriceSurveySearchObject.SurveyDateFrom = If(SurveyDateFrom, System.DateTime.MinValue)
        PriceSurveySearchObject.SurveyDateTo = If(SurveyDateTo, System.DateTime.MinValue)
        ' Safe to convert because Validate(UIFields.All) has already passed for both day fields;
        ' "30" becomes 30 and an empty field becomes 0.
        PriceSurveySearchObject.DaysSinceLastFoodBasketAnalysis = If(String.IsNullOrEmpty(DaysSinceLastFoodBasketAnalysis), 0, CInt(DaysSinceLastFoodBasketAnalysis))
        PriceSurveySearchObject.DaysSinceLastPriceSurveySubmittal = If(String.IsNullOrEmpty(DaysSinceLastPriceSurveySubmittal), 0, CInt(DaysSinceLastPriceSurveySubmittal))
        ' An unselected dropdown is sent as 0 for status, authorization, peer group and store type
        ' alike.
        PriceSurveySearchObject.PriceSurveyStatusDisplayValue = If(SelectedPriceSurveyStatusDisplay Is Nothing, 0, SelectedPriceSurveyStatusDisplay.Value)
        PriceSurveySearchObject.VendorAuthorizationStatusId = If(SelectedVendorAuthorizationStatus Is Nothing, 0, SelectedVendorAuthorizationStatus.ID)

        ' A chosen agency becomes a one-item list; with no choice, users without all-agency access
        ' are limited to the distinct IDs in their own dropdown list, and users with that access
        ' leave LocalAgencyIds as the PriceSurveySearch object set it.
        If SelectedLocalAgency IsNot Nothing Then
            PriceSurveySearchObject.LocalAgencyIds = New List(Of Integer) From {SelectedLocalAgency.ID}
        ElseIf Not SecurityManager.HasAccess(WorkflowOperation.VendorAssignmentsAllLocalAgencies, True) Then
            PriceSurveySearchObject.LocalAgencyIds = LocalAgencyList.Select(Function(la) la.ID).Distinct.ToList
        End If

        PriceSurveySearchObject.PeerGroupId = If(SelectedPeerGroup Is Nothing, 0, SelectedPeerGroup.ID)
        PriceSurveySearchObject.StoreTypeId = If(SelectedVendorStoreType Is Nothing, 0, SelectedVendorStoreType.ID)

        Return PriceSurveySearchObject
    End Function

    ''' <summary>
    ''' Opens the price survey specified by the selected search result
    ''' </summary>
    Private Sub OnOpenPriceSurvey(ByVal value As Object)
        ' Looks up the full vendor by the row's VendorID and publishes it as the current vendor
        ' before the survey is opened by the row's ID.
        Dim selectedVendor As New Model.Vendor()
        selectedVendor = Model.Vendor.GetVendor(SelectedPriceSurveyResult.VendorID)
        EventAggregatorservice.EventService.GetEvent(Of Events.Vendor.CurrentVendorChangedEvent).Publish(selectedVendor)
        VendorPriceSurvey.Open(SelectedPriceSurveyResult.ID, Nothing)
    End Sub

    Private Sub OnOpenFoodBasketCommand(ByVal value As Object)
        ' A row with no food basket analysis ID, or with an ID of 0, makes the command do nothing:
        ' no vendor change and no navigation.
        If SelectedPriceSurveyResult.FoodBasketAnalysisID.GetValueOrDefault > 0 Then
            Dim selectedVendor As New Model.Vendor()
            selectedVendor = Model.Vendor.GetVendor(SelectedPriceSurveyResult.VendorID)
            EventAggregatorservice.EventService.GetEvent(Of Events.Vendor.CurrentVendorChangedEvent).Publish(selectedVendor)
            ' Navigation happens only after the current-vendor event for the same row's vendor has
            ' been published.
            VendorShell.RedirectToFoodBasketAnalysis(SelectedPriceSurveyResult.FoodBasketAnalysisID)
        End If
    End Sub


    ''' <summary>
    ''' Populates data used for search dropdowns
    ''' </summary>
    Private Sub InitializeProperties()
        ' Each call fills one dropdown; the status and authorization calls also set the initial
        ' selections.
        InitializePriceSurveyStatusDisplayList()
        InitializeVendorAuthorizationList()
        InitializeLocalAgencyList()
        InitializePeerGroupList()
        InitializeStoreTypeList()
    End Sub

    ''' <summary>
    ''' Populates price survey status display list which will bind to the price survey status search dropdown
    ''' </summary>
    Private Sub InitializePriceSurveyStatusDisplayList()
        PriceSurveyStatusDisplayList = New List(Of PriceSurveyStatusDisplay)

        ' One entry for each value that Enum.GetValues returns for the display enum, in that
        ' order, each paired with its StringValue text.
        For Each value In [Enum].GetValues(GetType(PriceSurvey.PriceSurveyStatusesDisplay))
            Dim particularstatus As PriceSurvey.PriceSurveyStatusesDisplay = CInt(value)
            Dim PriceSurveyStatus As New PriceSurveyStatusDisplay()
            PriceSurveyStatus.Value = particularstatus
            PriceSurveyStatus.StringValue = particularstatus.StringValue
            PriceSurveyStatusDisplayList.Add(PriceSurveyStatus)
        Next

        ' FirstOrDefault leaves the default as Nothing if no entry matches Active, so the dropdown
        ' then starts with no selection.
        DefaultPriceSurveyStatus = (From _Status As PriceSurveyStatusDisplay In PriceSurveyStatusDisplayList
                                    Where _Status.Value = PriceSurvey.PriceSurveyStatusesDisplay.Active
                                    Select _Status).FirstOrDefault
        SelectedPriceSurveyStatusDisplay = DefaultPriceSurveyStatus
    End Sub

    ''' <summary>
    ''' Populates vendor authorization status list which will bind to the vendor authorization status search dropdown
    ''' </summary>
    Private Sub InitializeVendorAuthorizationList()
        VendorAuthorizationStatusList = New List(Of Lookup.VendorAuthorizationStatus)
        ' Each configured status is copied into a new Lookup wrapper, skipping the ID excluded
        ' below.
        For Each authorizationStatus In Configuration.Current.VendorAuthorizationStatuses
            'Check for the authorization id equals to 6(Removed for Current modified)
            If authorizationStatus.ID <> 6 Then
                Dim newAuthorizationStatus As New Lookup.VendorAuthorizationStatus(authorizationStatus)
                VendorAuthorizationStatusList.Add(newAuthorizationStatus)
            End If
        Next
        ' Preselects the Authorized status; if it is not in the filtered list, the selection stays
        ' Nothing.
        SelectedVendorAuthorizationStatus = (From _Status As Lookup.VendorAuthorizationStatus In VendorAuthorizationStatusList
                                            Where _Status.ID = CInt(Tormevo.Clinic.ViewModel.Lookup.VendorAuthorizations.Authorized)
                                            Select _Status).FirstOrDefault

    End Sub

    ''' <summary>
    ''' Populates local agency list which will be bound to the local agency dropdown
    ''' </summary>
    Private Sub InitializeLocalAgencyList()
        Dim NewLocalAgencyList As New List(Of PriceSurveySearchLocalAgency)
        ' The user's all-local-agencies access flag is passed in, so the agencies offered depend
        ' on that permission; PopulatePriceSurveySearch later reuses this list to limit searches.
        Dim LocalAgencies = AppUser.LoggedInUser.GetVendorAvailableLocalAgencies(SecurityManager.HasAccess(WorkflowOperation.VendorAssignmentsAllLocalAgencies, True), True)

        For Each LA As LocalAgency In LocalAgencies
            Dim newLA As New PriceSurveySearchLocalAgency
            newLA.ID = LA.ID
            newLA.DisplayName = LA.DisplayName
            NewLocalAgencyList.Add(newLA)
        Next

        ' The list is built in full before being assigned, so bound views get one notification
        ' with every item present.
        LocalAgencyList = NewLocalAgencyList

    End Sub

    ''' <summary>
    ''' Populates peer group list which will be bound to the peer group dropdown
    ''' </summary>
    Private Sub InitializePeerGroupList()
        ' The property is assigned before the items are added, and List raises no change events,
        ' so the items are visible only to readers that come after this method has finished.
        PeerGroupList = New List(Of PriceSurveySearchPeerGroup)
        For Each modelPeerGroup As PeerGroup In PeerGroup.GetPeerGroupsExcludingMAR()
            Dim searchPeerGroup As New PriceSurveySearchPeerGroup
            searchPeerGroup.ID = modelPeerGroup.ID
            searchPeerGroup.Name = modelPeerGroup.Name
            PeerGroupList.Add(searchPeerGroup)
        Next
    End Sub

    ''' <summary>
    ''' Populates store type list which will be bound to the store type dropdown
    ''' </summary>
    Private Sub InitializeStoreTypeList()
        ' Same pattern as the peer group list: one wrapper for each store type in the
        ' configuration, in configuration order.
        VendorStoreTypeList = New List(Of Lookup.VendorStoreType)
        For Each storeType In Configuration.Current.VendorStoreTypes
            Dim vendorStoreTypes As New Lookup.VendorStoreType(storeType)
            VendorStoreTypeList.Add(vendorStoreTypes)
        Next
    End Sub

    ''' <summary>
    ''' Loops through validation rules and returns true if no errors are found
    ''' </summary>
    Private Function Validate(PropertyName As UIFields) As Boolean
        ' Every call starts from an empty error set, so the result reflects only the checks made
        ' in this call.
        ClearAllValidationErrors()

        If PropertyName = UIFields.DaysSinceLastFoodBasketAnalysis OrElse PropertyName = UIFields.All Then
            ' An empty or Nothing entry is valid and means no filter; only non-empty text must
            ' parse, so "abc" adds an error and "15" passes.
            If Not String.IsNullOrEmpty(DaysSinceLastFoodBasketAnalysis) Then
                Dim parsedDays As Integer = 0
                If Not Int32.TryParse(DaysSinceLastFoodBasketAnalysis, parsedDays) Then
                    AddValidationError(PropertyName.ToString(), StringTable.PriceSurveySearch.ValidationErrorMessages.NumberOfDaysIntegerRequired, MessageType.Erratum)
                End If
            End If
        End If

        If PropertyName = UIFields.DaysSinceLastPriceSurveySubmittal OrElse PropertyName = UIFields.All Then
            If Not String.IsNullOrEmpty(DaysSinceLastPriceSurveySubmittal) Then
                Dim parsedDays As Integer = 0
                If Not Int32.TryParse(DaysSinceLastPriceSurveySubmittal, parsedDays) Then
                    ' The error is keyed by PropertyName.ToString(), so during a full check this
                    ' key is "All" rather than the field's own name.
                    AddValidationError(PropertyName.ToString(), StringTable.PriceSurveySearch.ValidationErrorMessages.NumberOfDaysIntegerRequired, MessageType.Erratum)
                End If
            End If
        End If

        ' The summary visibility follows the outcome, so a later valid call hides a summary left
        ' by an earlier failure.
        If ValidationErrors.Count = 0 Then
            IsValidationErrorSummaryVisible = False
            Return True
        Else
            IsValidationErrorSummaryVisible = True
            Return False
        End If
    End Function
    ''' <summary>
    ''' Enumeration of UI properties that can be validated.
    ''' </summary>
    Private Enum UIFields
        ''' <summary>
        ''' The property setters pass the individual members; the search passes All to run both
        ''' checks.
        ''' </summary>
        DaysSinceLastFoodBasketAnalysis
        DaysSinceLastPriceSurveySubmittal
        All
    End Enum

#End Region

End Class

''' <summary>
''' Wrapper class to allow us to bind a dropdown to the strings in the price survey status enum
''' </summary>
Public Class PriceSurveyStatusDisplay
    Inherits ViewModelBase

#Region "Declaration"
    ''' <summary>
    ''' Holds the enum value as an Integer; it is sent as the status filter when this entry is the
    ''' selected status.
    ''' </summary>
    Private m_Value As Integer
    Private m_StringValue As String
#End Region

#Region "Properties"

    ''' <summary>
    ''' Setters raise no change notification; both properties are set once when the entry is created
    ''' and are not changed afterwards.
    ''' </summary>
    Public Property Value As Integer
        Get
            Return m_Value
        End Get
        Set(value As Integer)
            m_Value = value
        End Set
    End Property

    Public Property StringValue As String
        Get
            Return m_StringValue
        End Get
        Set(value As String)
            m_StringValue = value
        End Set
    End Property

#End Region
End Class
