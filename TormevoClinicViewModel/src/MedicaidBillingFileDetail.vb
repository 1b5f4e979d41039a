' Backs a screen that lists Medicaid billing details page by page, filters them, and saves status
' changes. The paging controller calls GetPage, GetRecordCount and GetPreviews with a filter built
' by CreateFilter from the Filter* properties. Each page it returns comes back through
' OnPageUpdated, which wraps the rows as BillingDetail objects. Changing a BillingDetail's Status
' publishes BillingDetailChangedEvent, and OnBillingDetailChanged records the new status in
' UpdatedDetails. Pending statuses outlive page changes because each new page reapplies them, and
' Save writes them all at once and reloads.
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model
Imports Tormevo.Model.Lookup
Imports Microsoft.Practices.Composite.Presentation.Events
Imports System.Collections.ObjectModel
Imports System.Diagnostics.CodeAnalysis
Imports System.Windows.Input

Public Class MedicaidBillingFileDetail
    Inherits ViewModelBase
    ''' <summary>
    ''' Aggregator event that carries the BillingDetail whose status changed; the Status setter
    ''' publishes it and OnBillingDetailChanged receives it on the UI thread.
    ''' </summary>
    Public Class BillingDetailChangedEvent
        Inherits CompositePresentationEvent(Of BillingDetail)
    End Class

    ''' <summary>
    ''' Rows of the current page only, rebuilt on every PageUpdated; stays Nothing until the first
    ''' page arrives.
    ''' </summary>
    Private Property BillingDetailList As List(Of BillingDetail)
    ''' <summary>
    ''' Pending status changes keyed by detail ID, across all pages. An entry exists only while a
    ''' detail's status differs from its loaded status, so the count decides whether the page is
    ''' dirty.
    ''' </summary>
    Private Property UpdatedDetails As New Dictionary(Of Integer, MedicaidBillingDetailStatus.Status)
    Private Property FilterChanged As Boolean = False

    'Audit Details
    Private m_AuditDetailsVM As AuditDetails
    ''' <summary>
    ''' Built lazily from the current page's rows on first read and then kept, so later page changes
    ''' do not rebuild it; stays Nothing while no rows are loaded.
    ''' </summary>
    Public Property AuditDetailsVM() As AuditDetails
        Get
            If m_AuditDetailsVM Is Nothing Then InitializeAuditDetails()
            Return m_AuditDetailsVM
        End Get
        Set(ByVal value As AuditDetails)
            m_AuditDetailsVM = value
            RaisePropertyChanged("AuditDetailsVM")
        End Set
    End Property

    ''' <summary>
    ''' Wraps the list in a new read-only view on each read so bound grids cannot add or remove
    ''' rows; returns Nothing before the first page.
    ''' </summary>
    Public ReadOnly Property BillingDetails As ReadOnlyCollection(Of BillingDetail)
        Get
            If BillingDetailList Is Nothing Then Return Nothing
            Return New ReadOnlyCollection(Of BillingDetail)(BillingDetailList)
        End Get
    End Property


    Private m_BilledParties As List(Of ThirdPartyBillingParty)
    ''' <summary>
    ''' Reads the configured billing parties again on each access rather than caching them.
    ''' </summary>
    Public ReadOnly Property BilledParties As List(Of ThirdPartyBillingParty)
        Get
            Return Tormevo.Model.Configuration.Current.ThirdPartyBillingParties.ToList()
        End Get
    End Property

    Private m_FilterBillingFileDates As Dictionary(Of Integer, String)
    ''' <summary>
    ''' Built once and cached, with key 0 added as the "All" choice; file dates from GetFileDates
    ''' must not already use key 0, or Add throws.
    ''' </summary>
    Public ReadOnly Property FilterBillingFileDates As Dictionary(Of Integer, String)
        Get
            If m_FilterBillingFileDates Is Nothing Then
                m_FilterBillingFileDates = MedicaidBillingFile.GetFileDates().ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Value.ToString("MM/dd/yyyy"))
                m_FilterBillingFileDates.Add(0, "All")
            End If
            Return m_FilterBillingFileDates
        End Get
    End Property

    ''' <summary>
    ''' Offers every BillingDetailStatus value, including the composite All and Unresolved choices
    ''' that CreateFilter expands.
    ''' </summary>
    Public ReadOnly Property FilterStatusOptions As Array
        Get
            Return [Enum].GetValues(GetType(BillingDetailStatus))
        End Get
    End Property

    Public Property FilterPartyID As Integer?
    Public Property FilterBillingFileID As Integer?
    Public Property ShowFilterParty As Boolean
    Public Property FilterStatus As BillingDetailStatus
    Public Property FilterIndividualID As Integer?
    Public Property FilterResponseCode As Integer?

    Private m_PaticipantID As String
    ''' <summary>
    ''' Setting the text resolves it to an individual ID at once, but the page is not refreshed
    ''' here; the new ID takes effect the next time a filter is built.
    ''' </summary>
    Public Property ParticipantID As String
        Get
            Return m_PaticipantID
        End Get
        Set(ByVal value As String)
            m_PaticipantID = value
            FilterIndividualID = DataServicesFactory.GetFamilyDataservice().GetIndividualIDByParticipantID(m_PaticipantID)
        End Set
    End Property

    Private m_PagingController As PagingFilteredDataGridController(Of MedicaidBillingDetailFilter)
    Public Property PagingController() As PagingFilteredDataGridController(Of MedicaidBillingDetailFilter)
        Get
            Return m_PagingController
        End Get
        Private Set(ByVal value As PagingFilteredDataGridController(Of MedicaidBillingDetailFilter))
            m_PagingController = value
        End Set
    End Property

    Public ReadOnly Property IsSaveButtonEnabled As Boolean
        Get
            Return PageIsDirty
        End Get
    End Property
    'Filter Command
    Public ReadOnly Property FilterCommand() As ICommand
        Get
            ' A new RelayCommand is created on each read; the same holds for the other command
            ' properties below.
            Return New RelayCommand(AddressOf NewThreadStart)
        End Get
    End Property

    'Page Load
    ReadOnly Property PageLoadCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnPageLoad)
        End Get
    End Property

    'Save Command
    Public ReadOnly Property SaveCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf Save)
        End Get
    End Property

    'Cancel Command 
    ReadOnly Property CancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf Cancel)
        End Get
    End Property

    Public ReadOnly Property OnParticipantClickCommand As ICommand
        Get
            Return New RelayCommand(AddressOf ParticipantClick)
        End Get
    End Property

    'Other Properties
    Private m_TotalRecordCount As Integer
    Public Property TotalRecordCount() As Integer
        Get
            Return m_TotalRecordCount
        End Get
        Set(ByVal value As Integer)
            m_TotalRecordCount = value
            RaisePropertyChanged("TotalRecordCount")
        End Set
    End Property

    Public Sub New()
        ' The controller holds these three callbacks and calls them whenever it needs a page, a
        ' total count or page previews for its current filter.
        m_PagingController = New PagingFilteredDataGridController(Of MedicaidBillingDetailFilter)(AddressOf GetPage, AddressOf GetRecordCount, AddressOf GetPreviews)

        ShowFilterParty = True
        FilterStatus = MedicaidBillingFileDetail.BillingDetailStatus.Unresolved
        ' Defaults the party filter to the first configured party, or 0 when none are configured.
        FilterPartyID = If(BilledParties.Any(), BilledParties.First().ID, 0)

        ' Must run after the filter properties are set, because Initialize builds the filter from
        ' them and loads the first page.
        Call Initialize()

        ' Subscribes so that status edits on any row are tracked; Unload removes this subscription
        ' and the PageUpdated handler.
        EventService.GetEvent(Of BillingDetailChangedEvent)() _
            .Subscribe(AddressOf OnBillingDetailChanged, ThreadOption.UIThread)

        AddHandler PagingController.PageUpdated, AddressOf OnPageUpdated
    End Sub

    Public Sub New(ByVal medicaidBillingFileID As Integer, ByVal thirdParyBillingPartyID As Integer)
        ' Opens the screen for one billing file and party: both filters are pinned and the party
        ' filter is hidden.
        m_PagingController = New PagingFilteredDataGridController(Of MedicaidBillingDetailFilter)(AddressOf GetPage, AddressOf GetRecordCount, AddressOf GetPreviews)

        ShowFilterParty = True
        FilterStatus = MedicaidBillingFileDetail.BillingDetailStatus.Unresolved
        FilterBillingFileID = medicaidBillingFileID
        FilterPartyID = thirdParyBillingPartyID
        ShowFilterParty = False

        Call Initialize()

        EventService.GetEvent(Of BillingDetailChangedEvent)() _
                .Subscribe(AddressOf OnBillingDetailChanged, ThreadOption.UIThread)

        AddHandler PagingController.PageUpdated, AddressOf OnPageUpdated
    End Sub


    Private Sub OnPageLoad(e As Object)
        ' Rebuilds the filter and reloads whenever the view raises its load command.
        Call Initialize()
    End Sub

    Public Overrides Sub Unload()
        EventService.GetEvent(Of BillingDetailChangedEvent)() _
                .Unsubscribe(AddressOf OnBillingDetailChanged)
        RemoveHandler PagingController.PageUpdated, AddressOf OnPageUpdated
        MyBase.Unload()
    End Sub

    'InitializeAuditDetails
    Private Sub InitializeAuditDetails()
        ' Audit fields come from the last row of the current page; with no rows the audit view
        ' model is left unset.
        If BillingDetailList IsNot Nothing AndAlso BillingDetailList.Count > 0 Then
            ' Use last record for audit fields
            Dim lastDetail = BillingDetailList.Last()

            m_AuditDetailsVM = New AuditDetails
            m_AuditDetailsVM.CreatedDate = lastDetail.CreatedDate
            m_AuditDetailsVM.CreatedByUser = AppUser.GetUser(lastDetail.CreatedbyAppUserId).UserName
            m_AuditDetailsVM.LastModifiedDate = lastDetail.LastmodifiedDate
            m_AuditDetailsVM.LastModifiedByUser = AppUser.GetUser(lastDetail.LastModifiedbyAppuserId).UserName
        End If
    End Sub

    Private Sub Initialize()
        ' Assigns the filter before UpdatePage so the controller's callbacks receive the current
        ' filter values.
        PagingController.Filter = CreateFilter()
        PagingController.UpdatePage()

        HelpLink = Help.Medicaid_Billing_File_Details

    End Sub

    Private Sub OnPageUpdated(page As IEnumerable)
        ' Replaces the list instead of clearing it, so a ReadOnlyCollection handed out earlier
        ' still wraps the old rows.
        BillingDetailList = New List(Of BillingDetail)()
        If page IsNot Nothing Then
            For Each item In page
                Dim detail = New BillingDetail(CType(item, MedicaidBillingDetail))
                ' Apply updated statuses.
                If UpdatedDetails.ContainsKey(detail.ID) Then
                    ' SetStatus skips the Status setter, so reapplying a pending edit does not
                    ' publish the change event or alter UpdatedDetails.
                    detail.SetStatus(UpdatedDetails(detail.ID))
                End If
                BillingDetailList.Add(detail)
            Next
        End If
        RaisePropertyChanged("BillingDetails")
    End Sub

    Private Function CreateFilter() As MedicaidBillingDetailFilter
        Dim filter = New MedicaidBillingDetailFilter()
        filter.Statuses = New List(Of MedicaidBillingDetailStatus.Status)()
        ' The combo choice is mapped to model statuses. For a single status from Sent to Void (1
        ' to 6), the value is converted by its number into the model's status type. Unresolved (7)
        ' falls outside that range and expands to Hold and Exception. All (0) expands to all six
        ' statuses.
        If (FilterStatus >= BillingDetailStatus.Sent) And (FilterStatus <= BillingDetailStatus.Void) Then
            filter.Statuses.Add(FilterStatus)
        ElseIf FilterStatus = BillingDetailStatus.Unresolved Then
            filter.Statuses.Add(MedicaidBillingDetailStatus.Status.Hold)
            filter.Statuses.Add(MedicaidBillingDetailStatus.Status.Exception)
        ElseIf FilterStatus = BillingDetailStatus.All Then
            filter.Statuses.Add(MedicaidBillingDetailStatus.Status.Exception)
            filter.Statuses.Add(MedicaidBillingDetailStatus.Status.Hold)
            filter.Statuses.Add(MedicaidBillingDetailStatus.Status.Paid)
            filter.Statuses.Add(MedicaidBillingDetailStatus.Status.Resend)
            filter.Statuses.Add(MedicaidBillingDetailStatus.Status.Sent)
            filter.Statuses.Add(MedicaidBillingDetailStatus.Status.Void)
        End If
        ' The state agency always comes from the current user and cannot be changed through the
        ' screen's filters.
        filter.StateAgencyID = AppUser.GetStateAgencyID()
        filter.lkThirdPartyBillingParty = FilterPartyID
        ' Nothing in the nullable filters is passed through as is, for the data layer to treat as
        ' no restriction.
        filter.BillingFileID = FilterBillingFileID
        'Filter by individual ID from participant ID text box.
        filter.IndividualID = FilterIndividualID
        filter.ResponseCode = FilterResponseCode

        Return filter
    End Function
    Private Function GetPage(ByVal startRecord As Integer, ByVal recordCount As Integer, ByVal sortFields As List(Of SortDescription), ByVal filter As MedicaidBillingDetailFilter) As IEnumerable
        ' startRecord and recordCount come from the paging controller; the rows are returned as
        ' MedicaidBillingDetail items, which OnPageUpdated casts.
        Return MedicaidBillingDetail.GetPage(startRecord, recordCount, sortFields, filter)
    End Function
    Private Function GetRecordCount(ByVal filter As MedicaidBillingDetailFilter) As Integer
        ' Also stores the total in TotalRecordCount, so the bound count label updates each time
        ' the controller asks.
        TotalRecordCount = MedicaidBillingDetail.GetRecordCount(filter)
        Return TotalRecordCount
    End Function
    Private Function GetPreviews(ByVal pageSize As Integer, ByVal recordCount As Integer, ByVal sortFields As List(Of SortDescription), ByVal filter As MedicaidBillingDetailFilter) As Dictionary(Of Integer, String)
        Return MedicaidBillingDetail.GetPreviews(pageSize, recordCount, sortFields, filter)
    End Function

    Private Sub OnBillingDetailChanged(ByVal detail As BillingDetail)
        ' If new detail or status was changed, track update.
        If (Not UpdatedDetails.ContainsKey(detail.ID)) AndAlso (detail.Status <> detail.OriginalStatus) Then
            UpdatedDetails.Add(detail.ID, detail.Status)
        ElseIf UpdatedDetails.ContainsKey(detail.ID) Then
            ' Remove update if no longer different.
            If (detail.Status <> detail.OriginalStatus) Then
                UpdatedDetails(detail.ID) = detail.Status
            Else
                UpdatedDetails.Remove(detail.ID)
            End If
        End If

        ' Update page dirty flag.
        PageIsDirty = (UpdatedDetails.Count > 0)
        ' IsSaveButtonEnabled has no setter of its own, so it must be announced by hand after
        ' PageIsDirty changes.
        RaisePropertyChanged("IsSaveButtonEnabled")

    End Sub

    Private Sub NewThreadStart()
        ' Show the spinner.
        IsPageLoading = True

        ' NOTE: Do data access here.
        PagingController.PageNumber = 1
        ' The page number is reset to 1 first because a narrower filter may have fewer pages than
        ' the current page number.
        PagingController.Filter = CreateFilter()
        ' The load runs synchronously between the two IsPageLoading assignments.
        PagingController.UpdatePage()

        ' Hide the spinner.
        IsPageLoading = False

    End Sub

    Private Sub Save()
        ' Only save changes, if any.
        If PageIsDirty Then
            ' Only the changed IDs and their new statuses are sent to the data layer.
            MedicaidBillingDetail.SaveStatuses(UpdatedDetails)

            ' Clear changes and reset page state.
            UpdatedDetails.Clear()
            PageIsDirty = False
            RaisePropertyChanged("IsSaveButtonEnabled")

            ' Reloads every page, so the rebuilt BillingDetail objects take the saved statuses as
            ' their OriginalStatus.
            PagingController.RefreshAllData()

            PostStatusMessage("Medicaid record status saved successfully.")
        End If
    End Sub

    Private Sub Cancel()
        'Return to Medicaid_Dashboard
        EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub

    Private Sub ParticipantClick(individualID As Integer)
    End Sub

    ' Classes to hold parent and child data information for DataGrid controls
    <SuppressMessage("Microsoft.Design", "CA1034:NestedTypesShouldNotBeVisible")>
    Public Class BillingDetail

        Public Property ID As Integer
        Public Property BilledDate As Date
        Public Property RedemptionDate As Date
        Public Property Procedure As String
        Public Property Icd9 As String
        Public Property ParticipantID As Integer
        Public Property Participant As String
        Public Property ParticipationMonth As Date
        Public Property QuantityIssued As Integer
        Public Property QuantityRedeemed As Integer
        Public Property RedemptionAmount As Decimal
        Public Property MedicaidCode As String
        Public Property RequestedAmount As Decimal
        Public Property PaidAmount As Decimal?
        Public Property MedicaidResponseCode As Integer?
        Public Property MedicaidResponseCodeDescription As String
        Public Property CreatedDate As Date
        Public Property LastmodifiedDate As Date
        Public Property CreatedbyAppUserId As Integer
        Public Property LastModifiedbyAppuserId As Integer

        Private m_Status As MedicaidBillingDetailStatus.Status
        Public Property Status As MedicaidBillingDetailStatus.Status
            Get
                Return m_Status
            End Get
            Set(value As MedicaidBillingDetailStatus.Status)
                ' The event is published only on a real change, so setting the same value does not
                ' alter UpdatedDetails.
                If m_Status <> value Then
                    m_Status = value
                    EventService.GetEvent(Of BillingDetailChangedEvent)() _
                            .Publish(Me)
                End If
            End Set
        End Property

        Private m_OriginalStatus As MedicaidBillingDetailStatus.Status
        Public ReadOnly Property OriginalStatus As MedicaidBillingDetailStatus.Status
            Get
                Return m_OriginalStatus
            End Get
        End Property

        ''' <summary>
        ''' The editable status selector is shown for Exception, Hold, Resend and Void.
        ''' </summary>
        Public ReadOnly Property IsStatusSelectionVisible As Boolean
            Get
                Return ((Me.Status = MedicaidBillingDetailStatus.Status.Exception) _
                    Or (Me.Status = MedicaidBillingDetailStatus.Status.Hold) _
                    Or (Me.Status = MedicaidBillingDetailStatus.Status.Resend) _
                    Or (Me.Status = MedicaidBillingDetailStatus.Status.Void))
            End Get
        End Property

        ''' <summary>
        ''' The read-only status text is shown for Exception, Paid and Sent, so an Exception row
        ''' shows both the selector and the text.
        ''' </summary>
        Public ReadOnly Property IsStatusTextVisible As Boolean
            Get
                Return ((Me.Status = MedicaidBillingDetailStatus.Status.Exception) _
                            Or (Me.Status = MedicaidBillingDetailStatus.Status.Paid) _
                            Or (Me.Status = MedicaidBillingDetailStatus.Status.Sent))
            End Get
        End Property

        ''' <summary>
        ''' Changes the status without publishing the change event; OnPageUpdated uses it to reapply
        ''' pending edits.
        ''' </summary>
        Protected Friend Sub SetStatus(status As MedicaidBillingDetailStatus.Status)
            m_Status = status
        End Sub

        Public Sub New(detail As MedicaidBillingDetail)
            Me.ID = detail.ID
            ' The status is assigned to the field instead of the property so that building a row
            ' does not publish a change event.
            Me.m_Status = detail.ctMedicaidBillingDetailStatusID
            Me.m_OriginalStatus = detail.ctMedicaidBillingDetailStatusID
            Me.BilledDate = detail.BilledDate
            Me.RedemptionDate = detail.RedemptionDate
            Me.Procedure = detail.Procedure
            Me.Icd9 = detail.Icd9
            Me.ParticipantID = detail.IndividualID
            ' For an individual ID of 42, this gives "42 - " followed by the individual's name.
            Me.Participant = detail.IndividualID.ToString() + " - " + detail.IndividualName
            ' Day and time are dropped, leaving the first day of the participation month.
            Me.ParticipationMonth = New DateTime(detail.ParticipationMonth.Year, detail.ParticipationMonth.Month, 1)
            Me.QuantityIssued = detail.QuantityIssued
            Me.QuantityRedeemed = detail.QuantityRedeemed
            Me.RedemptionAmount = detail.RedemptionAmount
            Me.MedicaidCode = detail.MedicaidCode
            Me.RequestedAmount = detail.RequestedAmount
            Me.PaidAmount = detail.PaidAmount
            Me.MedicaidResponseCode = detail.MedicaidResponseCode
        End Sub

    End Class

    ''' <summary>
    ''' Choices for the status filter combo. Sent through Void map one to one in CreateFilter, while
    ''' All (0) and Unresolved (7) are composites that CreateFilter expands into several model
    ''' statuses.
    ''' </summary>
    Public Enum BillingDetailStatus
        All
        Sent
        Paid
        Exception
        Hold
        Resend
        Void
        Unresolved  ' Exceptions and Holds
    End Enum

End Class
