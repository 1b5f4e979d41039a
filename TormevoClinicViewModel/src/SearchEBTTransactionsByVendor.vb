' A search page's view model that lists EBT redemption transactions for one vendor over a date
' range, one page at a time, and shows purchase and food item details for the selected row. The
' constructor sets the range to the last month, and Initialize hands GetPage and GetRecordCount to
' the paging controller as its callbacks and subscribes OnPageUpdated. A search first runs
' OnThreadedSearch as an asynchronous task, which validates and builds the filter. It then queues
' DisplayTransactions, which sets the filter on the UI dispatcher and asks the controller for a
' page. The vendor comes either from a typed WIC id resolved by lookup or from the popup's
' SelectedVendor event, and VenID and VenWic record the last vendor found by lookup.
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model
Imports Tormevo.Model.TormevoDateTime
Imports Tormevo.Model.DataServicesFactory


Public Class SearchEBTTransactionsByVendor
    Inherits ViewModelBase

    ''' <summary>
    ''' VenID and VenWic hold the ID and WIC id of the last vendor resolved by lookup, and VenID 0
    ''' means none. GetSearchCriteria compares VenWic with VendorID to tell whether the typed id
    ''' still names that vendor.
    ''' </summary>
    Private VenID As Integer = 0
    Private VenWic As String = String.Empty

#Region " Private Members "

    Private m_VendorID As String
    Private m_VendorName As String
    Private m_StartDate As Nullable(Of Date)
    Private m_EndDate As Nullable(Of Date)
    Private m_IsPurchases As Boolean = False
    Private m_PurchasesJournalTransaction As PuchasesJournalTransaction
    Private m_SelectedActivityItem As JournalTransactionHistory
    Private m_SelectedVendor As VendorSearchResult
    Private m_VendorSearchPopup As VendorSearchControl
    ''' <summary>
    ''' Nothing assigns this field, so clearing the grid with it sets the result list to Nothing.
    ''' </summary>
    Private m_EmptyListForClear As List(Of JournalTransactionHistory)
    Private m_PagingController As New PagingFilteredDataGridController(Of EBTTransactionByVendorSearchCriteria)(AddressOf GetPage, AddressOf GetRecordCount)
    Private m_EBTTransactionDetailsByVendor As New List(Of JournalTransactionHistory)
    Private m_TotalRecordCount As Integer

#End Region

#Region "Construction"

    ''' <summary>
    ''' The dates are set before Initialize, so the first filter handed to the paging controller
    ''' carries the default one-month range.
    ''' </summary>
    Sub New()
        StartDate = TormevoDateTime.AddMonths(-1)
        EndDate = TormevoDateTime.Now
        Initialize()
    End Sub

#End Region

#Region "Public Properties"

    Public ReadOnly Property IsPurchases() As Boolean
        Get
            Return m_IsPurchases
        End Get
    End Property

    Public Property VendorID() As String
        Get
            Return m_VendorID
        End Get
        Set(value As String)
            m_VendorID = value
            ProcessPropertyChanged(False, "VendorID")
        End Set
    End Property

    Public Property VendorName() As String
        Get
            Return m_VendorName
        End Get
        Set(value As String)
            m_VendorName = value
            ProcessPropertyChanged(False, "VendorName")
        End Set
    End Property

    Public Property StartDate() As Nullable(Of Date)
        Get
            Return m_StartDate
        End Get
        Set(value As Nullable(Of Date))
            m_StartDate = value
            ProcessPropertyChanged(False, "StartDate")
        End Set
    End Property

    Public Property EndDate() As Nullable(Of Date)
        Get
            Return m_EndDate
        End Get
        Set(value As Nullable(Of Date))
            m_EndDate = value
            ProcessPropertyChanged(False, "EndDate")
        End Set
    End Property

    Public Property SelectedVendor() As VendorSearchResult
        Get
            Return m_SelectedVendor
        End Get
        Set(value As VendorSearchResult)
            m_SelectedVendor = value
            RaisePropertyChanged("SelectedVendor")
        End Set
    End Property

    Public ReadOnly Property PurchasesJournalTransaction() As PuchasesJournalTransaction
        Get
            Return m_PurchasesJournalTransaction
        End Get
    End Property

    Public Property SelectedActivityItem() As JournalTransactionHistory
        Get
            Return m_SelectedActivityItem
        End Get
        Set(value As JournalTransactionHistory)
            m_SelectedActivityItem = value
            ' Each new selection rebuilds the purchase details through GetSelectedActivityDetails
            ' before the change is announced.
            GetSelectedActivityDetails()
            RaisePropertyChanged("SelectedActivityItem")
        End Set
    End Property

    Public Property EBTTransactionDetailsByVendor() As List(Of JournalTransactionHistory)
        Get
            Return m_EBTTransactionDetailsByVendor
        End Get
        Set(value As List(Of JournalTransactionHistory))
            m_EBTTransactionDetailsByVendor = value
            RaisePropertyChanged("EBTTransactionDetailsByVendor")
        End Set
    End Property

    Public Property TotalRecordCount() As Integer
        Get
            Return m_TotalRecordCount
        End Get
        Set(value As Integer)
            m_TotalRecordCount = value
            RaisePropertyChanged("TotalRecordCount")
        End Set
    End Property
    Public Property PopupSelectedVendor() As VendorSearchControl
        Get
            Return m_VendorSearchPopup
        End Get
        Set(value As VendorSearchControl)
            m_VendorSearchPopup = value

            ' VendorID is raised too, so its binding refreshes along with the popup.
            RaisePropertyChanged("PopupSelectedVendor", "VendorID")
        End Set
    End Property

    Public Property PagingController() As PagingFilteredDataGridController(Of EBTTransactionByVendorSearchCriteria)
        Get
            Return m_PagingController
        End Get
        Private Set(value As PagingFilteredDataGridController(Of EBTTransactionByVendorSearchCriteria))
            m_PagingController = value
        End Set
    End Property

#End Region

#Region "Commands"

    Public ReadOnly Property VendorSearchCommand As System.Windows.Input.ICommand
        Get
            ' Each read builds a new RelayCommand, which can run only while the page is not
            ' read-only.
            Return New RelayCommand(AddressOf OnVendorSearchCommand, Function(n) Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property SearchCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSearch, Function(n) Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property ClearCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnClear, Function(n) Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' The food item details of a purchase line (an EBTPurchaseDetail of PurchasesJournalTransaction),
    ''' with the peer group's mean and maximum price, shown as a popup.
    ''' </summary>
    Public Property FoodItemInformationOverrideToolVM As FoodItemInformationOverrideTool

    Public ReadOnly Property FoodItemDetailsCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnFoodItemDetails)
        End Get
    End Property

    Private Sub OnFoodItemDetails(ByVal Obj As Object)
        ' Obj must be an EBTPurchaseDetail. Its detail row supplies the UPC, and its transaction
        ' supplies the peer group and date used to fetch price statistics. When no statistics
        ' exist, the mean and maximum are passed as Nothing.
        Dim _Detail = EBTRedemptionTransactionDetail.GetEBTRedemptionTransactionDetail(DirectCast(Obj, EBTPurchaseDetail).ID)
        Dim _Transaction = EBTRedemptionTransaction.GetEBTRedemptionTransactionByID(_Detail.EBTRedemptionTransactionID)
        Dim _Prices = NTEStats.GetNteStats(_Detail.UPCID, _Transaction.PeerGroupID, _Transaction.EBTTransactionDateTime)
        FoodItemInformationOverrideToolVM = New FoodItemInformationOverrideTool(_Detail, If(_Prices Is Nothing, CType(Nothing, Decimal?), _Prices.MeanPrice),
                                                                                If(_Prices Is Nothing, CType(Nothing, Decimal?), _Prices.MaximumPrice)) With {.ShowPopup = True}
        RaisePropertyChanged("FoodItemInformationOverrideToolVM")
    End Sub

#End Region

#Region "Public Methods"

    Private Function GetPage(
        ByVal startRecord As Integer,
        ByVal recordCount As Integer,
        ByVal sortFields As List(Of SortDescription),
        ByVal filter As EBTTransactionByVendorSearchCriteria) As IEnumerable

        ' The controller counts records from zero, while StartRow counts from one. So startRecord
        ' 0 with recordCount 30 asks for rows 1 through 30.
        filter.StartRow = startRecord + 1
        filter.TakeRecordCount = recordCount

        ' With no sort requested, rows come newest OccurrenceDate first, and that sort is added
        ' into the caller's own list.
        If sortFields.Count = 0 Then sortFields.Add(New SortDescription("OccurrenceDate", System.ComponentModel.ListSortDirection.Descending))
        filter.SortFields = sortFields

        'Local variable 'results' added as the EBTTransactionDetailsByVendor property was being set twice. resulting in DataControl scrollbar thumb tracking
        'not matching the cursor position when scrolling up on the list.
        IsPageLoading = True
        Dim results As List(Of JournalTransactionHistory) = EBTRedemptionTransaction.GetAllEBTTransactionDetailsForVendorView(filter)
        IsPageLoading = False
        Return results
    End Function

    ''' <summary>
    ''' Clearing the selection first means the later assignment of row 0 always reruns
    ''' GetSelectedActivityDetails. Resetting m_IsPurchases between the two steps means only a first
    ''' row of activity type 305 turns it back on.
    ''' </summary>
    Private Sub OnPageUpdated(ByVal page As IEnumerable)
        IsPageLoading = False
        EBTTransactionDetailsByVendor = CType(page, List(Of JournalTransactionHistory))
        SelectedActivityItem = Nothing


        m_IsPurchases = False
        If EBTTransactionDetailsByVendor IsNot Nothing AndAlso EBTTransactionDetailsByVendor.Count > 0 Then
            SelectedActivityItem = EBTTransactionDetailsByVendor.Item(0)
        Else
            PostStatusMessage(StringTable.FamilySearch.NoResultsFound)
        End If

        IsPageLoading = False
        RaisePropertyChanged("EBTTransactionDetailsByVendor", "IsPurchases")
    End Sub

    Private Function GetRecordCount(ByVal filter As EBTTransactionByVendorSearchCriteria) As Integer
        ' The count is also kept in TotalRecordCount for binding.
        TotalRecordCount = EBTRedemptionTransaction.GetAllEBTTransactionCountForVendorView(filter)
        Return TotalRecordCount
    End Function

    Private Sub Initialize()
        ' At this point VendorID is Nothing and VenWic is empty, which VB string comparison treats
        ' as equal, so the first filter carries only the dates.
        PagingController.PageSize = 30
        PagingController.Filter = GetSearchCriteria()
        AddHandler PagingController.PageUpdated, AddressOf OnPageUpdated
        HelpLink = Help.Search_EBT_Transactions_by_Vendor
    End Sub

    Private Function GetSearchCriteria() As EBTTransactionByVendorSearchCriteria
        Dim filter As New EBTTransactionByVendorSearchCriteria
        filter.StartDate = StartDate
        filter.EndDate = EndDate

        ' A typed id that differs from the last looked-up WIC id drops any picked vendor, so the
        ' typed id wins.
        If (VenWic <> VendorID) Then
            SelectedVendor = Nothing
        End If

        ' A picked vendor with a positive ID is used as is. Otherwise the typed id is resolved
        ' through GetVendorIDByVendorWICID, and only its side effect on VenID is read. When that
        ' lookup finds several vendors, VenID keeps its earlier value.
        If SelectedVendor IsNot Nothing AndAlso SelectedVendor.ID > 0 Then
            filter.VendorID = SelectedVendor.ID
        ElseIf VendorID IsNot Nothing Then
            GetVendorIDByVendorWICID()
            If VenID = 0 Then
                filter.VendorID = Nothing
            Else
                filter.VendorID = VenID
            End If
        End If

        Return filter
    End Function

    Private Sub DisplayTransactions(e As Object)
        ' This work is queued from the asynchronous search task, so the filter is rebuilt from the
        ' current fields and the page refreshed on the UI dispatcher.
        Shell.UIDispatcher.Invoke(
         Sub()
             PagingController.Filter = GetSearchCriteria()
             PagingController.UpdatePage()

         End Sub
     )
    End Sub

    Private Sub OnSearch(ByVal e As Object)
        'From ViewModelBase:IsPageLoading = True needs to be here to set focus to busy control
        IsPageLoading = True
        ' OnThreadedSearch is queued as the only task, with no argument.
        StartAsynchronousTasks(New Tuple(Of System.Action(Of Object), Object)() {
                                                        New Tuple(Of System.Action(Of Object), Object)(AddressOf OnThreadedSearch, Nothing)})
    End Sub

    Private Sub OnThreadedSearch(e As Object)
        ' EndDate and VendorID are validated first, so IsValid reflects the errors added in
        ' OnPropertyChangedValidate.
        CheckPreSaveValidation()
        Dim filter As New EBTTransactionByVendorSearchCriteria
        If IsValid Then
            ClearAllValidationErrors()
            IsValidationErrorSummaryVisible = False
            IsPageLoading = True
            filter = GetSearchCriteria()

            ' A typed id that matched no vendor leaves filter.VendorID empty. It is reported as an
            ' error, and the grid is cleared instead of searched.
            If VendorID IsNot Nothing AndAlso filter.VendorID.HasValue = False Then
                VendorName = ""
                AddValidationError("VendorID", "Vendor ID is not valid", MessageType.Erratum)
                IsValidationErrorSummaryVisible = True
                RaisePropertyChanged("VendorID", "VendorName")
                EBTTransactionDetailsByVendor = m_EmptyListForClear
                RaisePropertyChanged("EBTTransactionDetailsByVendor")
            Else
                ' The grid itself is filled by a second asynchronous task that moves to the UI
                ' dispatcher.
                EBTRedemptionTransaction.GetAllEBTTransactionDetailsForVendorView(filter)
                StartAsynchronousTasks(New Tuple(Of System.Action(Of Object), Object)() {
                                                        New Tuple(Of System.Action(Of Object), Object)(AddressOf DisplayTransactions, e)})

            End If
        Else
            IsValidationErrorSummaryVisible = True
        End If
        IsPageLoading = False
    End Sub

    Private Sub OnVendorSearchCommand(ByVal e As Object)
        Dim searchText = m_VendorID
        Dim useLike As Boolean = False
        Dim foundVendorList As List(Of Model.Vendor) = Nothing

        ' An empty id opens the popup instead of a lookup.
        If searchText.IsNullOrEmpty() Then
            ShowVendorSearchPopup()
        Else
            ' When the first character is not a digit, any leading run of spaces and A or V
            ' letters in either case is stripped. For example, " va1234" is searched as "1234".
            If Not IsNumeric(searchText.Chars(0)) Then
                searchText = searchText.TrimStart(" "c, "A"c, "V"c, "a"c, "v"c)
            End If

            foundVendorList = FindVendorWithID(searchText, useLike)

            ' A missing result or several matches open the popup. An empty list falls through, and
            ' the loop then changes nothing. Exactly one match fills the name and ids and records
            ' VenID and VenWic, so the next GetSearchCriteria keeps that vendor.
            If (foundVendorList Is Nothing) OrElse (foundVendorList.Count > 1) Then
                ShowVendorSearchPopup()
            Else
                For Each ven In foundVendorList
                    VendorName = ven.Name
                    VendorID = ven.WicId
                    VenID = ven.ID
                    VenWic = ven.WicId
                Next
            End If
        End If
        ' Any vendor search clears the results shown.
        EBTTransactionDetailsByVendor = m_EmptyListForClear
    End Sub

    Private Function FindVendorWithID(vendorWicId As String,
                              useLike As Boolean) As List(Of Model.Vendor)
        Return Tormevo.Model.DataServicesFactory.GetVendorDataservice().SearchVendorByID(vendorWicId, useLike)
    End Function


    ''' <summary>
    ''' WithEvents lets EClass_EventHandler receive this popup's SelectedVendor event, and each
    ''' ShowVendorSearchPopup replaces the instance.
    ''' </summary>
    Private WithEvents popupPage As VendorSearchControl

    Private Sub ShowVendorSearchPopup()
        popupPage = New VendorSearchControl(True, Me, Nothing)
        popupPage.IsAddNewVendorCommandVisible = False
        popupPage.IsOpenVendorIconButtonVisible = False
        popupPage.ShowPopup = True

        PopupSelectedVendor = popupPage
        RaisePropertyChanged("PopupSelectedVendor")
    End Sub

    ''' <summary>
    ''' VenWic is not updated here. So GetSearchCriteria clears SelectedVendor unless the two ids
    ''' match, and then resolves the vendor from this WicID by lookup. The popup is closed even when
    ''' no vendor was chosen.
    ''' </summary>
    Public Sub EClass_EventHandler(ByVal NewSelectedVendor As VendorSearchResult) Handles popupPage.SelectedVendor
        If NewSelectedVendor IsNot Nothing Then
            SelectedVendor = NewSelectedVendor
            VendorName = NewSelectedVendor.Name
            VendorID = NewSelectedVendor.WicID
        End If
        popupPage.ShowPopup = False
        RaisePropertyChanged("PopupSelectedVendor")

    End Sub

    Private Sub OnCancelPopupSelectedVendor()
        PopupSelectedVendor.ShowPopup = False

        RaisePropertyChanged("PopupSelectedVendor")
    End Sub

    ''' <summary>
    ''' Only activity type 305 builds a purchase detail. Other types leave m_IsPurchases and
    ''' m_PurchasesJournalTransaction as they were, while IsPurchases is announced in every case.
    ''' </summary>
    Private Sub GetSelectedActivityDetails()
        If SelectedActivityItem IsNot Nothing AndAlso EBTTransactionDetailsByVendor.Count > 0 Then
            Select Case SelectedActivityItem.ActivityTypeID
                Case 305
                    m_PurchasesJournalTransaction = New PuchasesJournalTransaction(SelectedActivityItem)
                    m_IsPurchases = True
                    RaisePropertyChanged("PurchasesJournalTransaction")

            End Select
        End If
        RaisePropertyChanged("IsPurchases")
    End Sub

    ''' <summary>
    ''' The same trimming as in OnVendorSearchCommand applies here. One match sets VenID, the name
    ''' and both ids, and a Nothing result sets VenID to 0. Zero or several matches leave VenID
    ''' unchanged, and empty text clears the vendor fields and VenID.
    ''' </summary>
    Private Function GetVendorIDByVendorWICID() As Integer
        Dim searchText = VendorID
        Dim useLike As Boolean = False
        Dim foundVendorList As List(Of Model.Vendor) = Nothing

        If Not String.IsNullOrEmpty(VendorID) Then
            If Not IsNumeric(searchText.Chars(0)) Then
                searchText = searchText.TrimStart(" "c, "A"c, "V"c, "a"c, "v"c)
            End If

            foundVendorList = FindVendorWithID(searchText, useLike)

            If foundVendorList IsNot Nothing Then
                If foundVendorList.Count = 1 Then
                    For Each ven In foundVendorList
                        VenID = ven.ID
                        VendorName = ven.Name
                        VendorID = ven.WicId
                        VenWic = ven.WicId
                    Next
                End If
            Else
                VenID = 0
            End If
        Else
            VendorName = Nothing
            VendorID = Nothing
            VenID = 0
            SelectedVendor = Nothing
            IsValidationErrorSummaryVisible = True
        End If
    End Function

#End Region

#Region "Page Validation"
    Public Overrides Sub CheckPreSaveValidation()
        ' Both names are validated so OnPropertyChangedValidate runs its check for each.
        ValidateProperties("EndDate", "VendorID")
    End Sub
    Protected Overrides Sub OnPropertyChangedValidate(e As System.ComponentModel.PropertyChangedEventArgs)
        MyBase.OnPropertyChangedValidate(e)
        Select Case e.PropertyName
            Case "EndDate"
                ' The range is checked only when both dates are set, so a missing date passes.
                If StartDate.HasValue AndAlso EndDate.HasValue AndAlso EndDate < StartDate Then
                    AddValidationError(e.PropertyName, StringTable.ValidationErrorMessages.DateRanges.EndStartComparison, MessageType.Erratum)
                End If
            Case "VendorID"
                ' Only Nothing fails this check, so an empty string passes here.
                If VendorID Is Nothing Then
                    AddValidationError(e.PropertyName, "Vendor ID must not be Empty", MessageType.Erratum)
                End If
        End Select

    End Sub

#End Region

#Region " Private methods "

    Private Sub OnClear(ByVal obj As Object)
        ' Clear resets the dates and the typed vendor but keeps SelectedVendor, VenID and VenWic.
        StartDate = TormevoDateTime.AddMonths(-1)
        EndDate = TormevoDateTime.Now
        VendorName = Nothing
        VendorID = Nothing
        EBTTransactionDetailsByVendor = m_EmptyListForClear
    End Sub

    Private Sub OnCancel(ByVal value As Object)
        ' Cancel publishes a navigate-back event with no payload.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)

    End Sub

    Public Sub Page_Load() Handles Me.PageLoaded
        ' When the page loads with validation errors, they are cleared and the default dates
        ' restored before the search runs again.
        If IsValid = False Then
            ClearAllValidationErrors()
            StartDate = TormevoDateTime.AddMonths(-1)
            EndDate = TormevoDateTime.Now
            SearchCommand.Execute(Nothing)
        End If
    End Sub

#End Region

End Class
