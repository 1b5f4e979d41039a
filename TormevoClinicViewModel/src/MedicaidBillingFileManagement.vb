Imports System.Collections.ObjectModel
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Framework
Imports Tormevo.Model
Imports Tormevo.Model.Lookup

''' <summary>
''' A page view-model for Medicaid billing file management.
''' </summary>
Public Class MedicaidBillingFileManagement
    Inherits ViewModelBase

#Region "Model Properties"

    ''' <summary>
    ''' A shortened Medicaid Billing File
    ''' </summary>
    Public Class BillingFile
        Public Property ID As Integer
        Public Property Status As MedicaidBillingFile.ResolutionStatus
        Public Property FileDate As Date
        Public Property ReceiptStatusCode As String
        Public Property RecordStartDate As Date
        Public Property RecordEndDate As Date
        Public Property TotalRecords As Integer
        Public Property ExceptionRecords As Integer
        Public Property HoldRecords As Integer
        Public Property ResendRecords As Integer
        Public Property ReimbursementRequested As Decimal
        Public Property ReimbursementUnresolved As Decimal
        Public Property ReimbursementResolved As Decimal

        Public Sub New(ByVal file As MedicaidBillingFile)
            Me.ID = file.ID
            Me.Status = file.Status
            Me.FileDate = file.FileDate
            Me.ReceiptStatusCode = file.ReceiptStatusCode
            Me.RecordStartDate = file.RecordStartDate
            Me.RecordEndDate = file.RecordEndDate
            Me.TotalRecords = file.TotalRecords
            Me.ExceptionRecords = file.ExceptionRecords
            ' The source property is HoldingRecords.
            Me.HoldRecords = file.HoldingRecords
            Me.ResendRecords = file.ResendRecords
            Me.ReimbursementRequested = file.ReimbursementRequested
            Me.ReimbursementUnresolved = file.ReimbursementUnresolved
            Me.ReimbursementResolved = file.ReimbursementResolved
        End Sub

    End Class

    ''' <summary>
    ''' Page-level status choices. RefreshBillingFiles maps each of them except All to a
    ''' MedicaidBillingFile.ResolutionStatus. All = 0 is also the default enum value.
    ''' </summary>
    Public Enum BillingFileStatus
        <System.ComponentModel.Description("All")>
        All = 0
        <System.ComponentModel.Description("Submitted")>
        Submitted = 1
        <System.ComponentModel.Description("Acknowledged")>
        Acknowledged = 2
        <System.ComponentModel.Description("Partially Resolved")>
        PartiallyResolved = 3
        <System.ComponentModel.Description("Resolved")>
        Resolved = 4
    End Enum

#End Region

#Region "Commands"

    ''' <summary>
    ''' Executes when the page loads
    ''' </summary>
    Public ReadOnly Property PageLoadCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnPageLoad)
        End Get
    End Property

    ''' <summary>
    ''' Handles a change in the filter via calling the main filter method.
    ''' </summary>
    Public ReadOnly Property FilterCommand As System.Windows.Input.ICommand
        Get
            Return New Tormevo.Framework.RelayCommand(AddressOf Filter)
        End Get
    End Property

    ''' <summary>
    ''' Handles a request to view a file by double-clicking.
    ''' </summary>
    Public ReadOnly Property ViewFileDoubleClickCommand As System.Windows.Input.ICommand
        Get
            Return New Tormevo.Framework.RelayCommand(AddressOf ViewFileDoubleClick)
        End Get
    End Property

    ''' <summary>
    ''' Views information for the selected billing file.
    ''' </summary>
    Public ReadOnly Property ViewFileCommand As System.Windows.Input.ICommand
        Get
            ' This command can only run while SecurityManager.HasAccess allows the
            ' acknowledgment item.
            Return New RelayCommand(AddressOf ViewFile, Function() SecurityManager.HasAccess(SecurableItem.MedicaidBillingFileAcknowlegment, True))
        End Get
    End Property

    ''' <summary>
    ''' Handles a request to cancel the current page.
    ''' </summary>
    Public ReadOnly Property CancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(Sub(o) Cancel())
        End Get
    End Property


#End Region

#Region "Properties"

    Private Property BillingFileList As ThreadSafeObservableCollection(Of BillingFile)

    Private Property FilterChanged As Boolean = False

    Private m_BilledParties As List(Of ThirdPartyBillingParty)

#End Region

#Region "Computed Properties"

    ''' <summary>
    ''' The list of billing files to display.
    ''' </summary>
    Public ReadOnly Property BillingFiles As ReadOnlyCollection(Of BillingFile)
        Get
            ' Each read wraps whatever collection BillingFileList holds at that moment. The
            ' view sees a new list only after a BillingFiles change notification.
            Return New ReadOnlyCollection(Of BillingFile)(BillingFileList)
        End Get
    End Property

    ''' <summary>
    ''' Get all of the billed parties for this page, ordered by DisplayOrder, for the filter drop-down list
    ''' </summary>
    Public ReadOnly Property BilledParties As List(Of ThirdPartyBillingParty)
        Get
            ' Sorted afresh on every read, and the constructor reads it twice.
            Return Tormevo.Model.Configuration.Current.ThirdPartyBillingParties.OrderBy(Function(o) o.DisplayOrder).ToList()
        End Get
    End Property

    ''' <summary>
    ''' The Billing Party ID of the current selection for the filter drop-down list
    ''' </summary>
    Public Property FilterPartyID As Integer
        Get
            Return m_FilterPartyID
        End Get
        Set(value As Integer)
            ' FilterChanged is set only on a real change, which is what lets ThreadedFilter
            ' skip unneeded reloads.
            If m_FilterPartyID <> value Then
                m_FilterPartyID = value
                FilterChanged = True
                RaisePropertyChanged("FilterPartyID")
            End If
        End Set
    End Property
    Private m_FilterPartyID As Integer

    ''' <summary>
    ''' The list of options for billing file status filters
    ''' </summary>
    Public ReadOnly Property StatusFilterOptions As Dictionary(Of BillingFileStatus, String)
        Get
            ' Built once and cached. Entries follow Enum.GetValues order, which is by value,
            ' so All comes first.
            If m_FilterStatusOptions Is Nothing Then
                'Return a list of all status values with their descriptions.
                Dim allValues = System.Enum.GetValues(GetType(BillingFileStatus))
                m_FilterStatusOptions = New Dictionary(Of BillingFileStatus, String)(allValues.Length)
                For Each onValue In allValues
                    Dim fVal = DirectCast(onValue, BillingFileStatus)
                    ' The drop-down text comes from the Description attributes above.
                    m_FilterStatusOptions.Add(fVal, fVal.GetDescription())
                Next
            End If
            Return m_FilterStatusOptions
        End Get
    End Property
    ''' <summary>
    ''' Private storage for the list of filter options
    ''' </summary>
    Private m_FilterStatusOptions As Dictionary(Of BillingFileStatus, String)

    ''' <summary>
    ''' The currently selected filter status
    ''' </summary>
    Public Property FilterStatus As BillingFileStatus
        Get
            Return m_FilterStatus
        End Get
        Set(value As BillingFileStatus)
            If m_FilterStatus <> value Then
                m_FilterStatus = value
                FilterChanged = True
                RaisePropertyChanged("FilterStatus")
            End If
        End Set
    End Property
    ''' <summary>
    ''' The page opens filtered to partially resolved files.
    ''' </summary>
    Private m_FilterStatus As BillingFileStatus = BillingFileStatus.PartiallyResolved

    ''' <summary>
    ''' The start date to compare file dates with.
    ''' </summary>
    Public Property FilterStartDate As Date
        Get
            Return m_FilterStartDate
        End Get
        Set(value As Date)
            ' Only the date part counts, so picking the same day at a different time does not
            ' mark the filter changed.
            If m_FilterStartDate.Date <> value.Date Then
                m_FilterStartDate = value
                FilterChanged = True
                ' Keeps start no later than end. If end is today and start is set to tomorrow,
                ' start becomes today. FilterChanged is still set.
                If m_FilterStartDate > m_FilterEndDate Then
                    m_FilterStartDate = m_FilterEndDate
                End If
                RaisePropertyChanged("FilterStartDate")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Field initializers run before the constructor body, so these defaults are already set
    ''' for the first load. The window is the last six months up to today.
    ''' </summary>
    Private m_FilterStartDate As Date = TormevoDate.AddMonths(-6)

    ''' <summary>
    ''' The end date to compare file dates with.
    ''' </summary>
    Public Property FilterEndDate As Date
        Get
            Return m_FilterEndDate
        End Get
        Set(value As Date)
            If m_FilterEndDate.Date <> value.Date Then
                m_FilterEndDate = value
                FilterChanged = True
                ' Mirror of the start-date clamp: an end before the start is moved up to the
                ' start.
                If m_FilterEndDate < m_FilterStartDate Then
                    m_FilterEndDate = m_FilterStartDate
                End If
                RaisePropertyChanged("FilterEndDate")
            End If
        End Set
    End Property
    Private m_FilterEndDate As Date = TormevoDate.Today.Date

#End Region

#Region "Methods"

    ''' <summary>
    ''' Create a new instance
    ''' </summary>
    Public Sub New()
        'Set filter defaults
        m_FilterPartyID = If(Me.BilledParties.Any, Me.BilledParties.First.ID, 0)
        ' Loads synchronously with the default filters. The party is the first by
        ' DisplayOrder, or 0 when none are configured. OnPageLoad runs the same query again.
        Me.RefreshBillingFiles(Nothing)
        Me.HelpLink = Help.Medicaid_Billing_File_Details
    End Sub

    ''' <summary>
    ''' Handles the request to load the page
    ''' </summary>
    ''' <param name="e"></param>
    Private Sub OnPageLoad(e As Object)
        RefreshBillingFiles(e)
    End Sub

    Private m_AuditDetailsVM As AuditDetails
    Public Property AuditDetailsVM() As AuditDetails
        Get
            ' Built lazily on first read. With no files in the list it stays Nothing, and the
            ' next read tries again. Once built, it is not rebuilt when the list is refreshed.
            If m_AuditDetailsVM Is Nothing Then
                InitializeAuditDetails()
            End If
            Return m_AuditDetailsVM
        End Get
        Set(ByVal value As AuditDetails)
            m_AuditDetailsVM = value
            RaisePropertyChanged("AuditDetailsVM")
        End Set
    End Property


    Private Sub InitializeAuditDetails()

        ' check for any billing files
        If BillingFileList.Count > 0 Then

            ' The shortened rows carry no audit fields, so the full record is loaded for the
            ' last row, in the order GetFiltered returned them.
            Dim lRecord As MedicaidBillingFile = MedicaidBillingFile.GetByID(BillingFileList.Last.ID)

            Dim UserName As String

            ' init created details
            m_AuditDetailsVM = New AuditDetails()
            m_AuditDetailsVM.CreatedDate = lRecord.CreatedDate
            ' Created and last-modified users are looked up separately and may differ.
            UserName = AppUser.GetUser(lRecord.CreatedByAppUserID).UserName
            m_AuditDetailsVM.CreatedByUser = UserName

            ' init last modified details
            m_AuditDetailsVM.LastModifiedDate = lRecord.LastModifiedDate
            UserName = AppUser.GetUser(lRecord.LastModifiedByAppUserID).UserName
            m_AuditDetailsVM.LastModifiedByUser = UserName

        End If
    End Sub

    ''' <summary>
    ''' Reload the list of billing files.
    ''' </summary>
    ''' <param name="e"></param>
    Private Sub RefreshBillingFiles(e As Object)
        'Sort the incoming billing files into piles based on Status and LookupID
        Dim filter As New MedicaidBillingFileFilter With {
            .StateAgencyID = AppUser.GetStateAgencyID,
            .StartDate = FilterStartDate,
            .EndDate = FilterEndDate,
            .lkThirdPartyBillingPartyID = FilterPartyID,
            .Status = MedicaidBillingFile.ResolutionStatus.NotSet
        }
        ' All matches no case, so Status stays NotSet. Submitted maps to Sent.
        Select Case FilterStatus
            Case BillingFileStatus.Submitted
                filter.Status = MedicaidBillingFile.ResolutionStatus.Sent
            Case BillingFileStatus.Acknowledged
                filter.Status = MedicaidBillingFile.ResolutionStatus.Acknowledged
            Case BillingFileStatus.PartiallyResolved
                filter.Status = MedicaidBillingFile.ResolutionStatus.PartiallyResolved
            Case BillingFileStatus.Resolved
                filter.Status = MedicaidBillingFile.ResolutionStatus.Resolved
        End Select

        'Get the filtered billing files and create a new list of the shortened files
        Dim files = MedicaidBillingFile.GetFiltered(filter)
        ' A new collection is built on every refresh, so rows from an earlier filter never
        ' carry over.
        BillingFileList = New ThreadSafeObservableCollection(Of BillingFile)
        For Each file In files
            BillingFileList.Add(New BillingFile(file))
        Next
        ' BillingFileList is replaced rather than cleared, so BillingFiles must be
        ' re-announced. Otherwise the binding keeps wrapping the old collection.
        RaisePropertyChanged("BillingFiles")
        ' Cleared only after the reload, so ThreadedFilter skips the query until a filter
        ' property changes again.
        FilterChanged = False
        IsPageLoading = False
    End Sub

    ''' <summary>
    ''' Handles a change in the filter
    ''' </summary>
    ''' <param name="Obj"></param>
    Private Sub Filter(ByVal Obj As Object)
        ' The filter work goes through StartAsynchronousTasks, and the loading flag is raised
        ' just before it is started.
        IsPageLoading = True
        StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)(AddressOf ThreadedFilter, Obj))
    End Sub

    ''' <summary>
    ''' Reloads the billing files when the filter has changed
    ''' </summary>
    ''' <param name="Obj"></param>
    Private Sub ThreadedFilter(ByVal Obj As Object)
        ' Reloads only when a setter flagged a real change. A filter command with unchanged
        ' values only clears the loading flag.
        If FilterChanged Then
            IsPageLoading = True
            StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)(AddressOf RefreshBillingFiles, Nothing))
        End If
        ' Cleared here whether or not a refresh was started. RefreshBillingFiles also clears
        ' it when it finishes.
        IsPageLoading = False
    End Sub

    ''' <summary>
    ''' Handles a request to view a file by double-clicking.
    ''' </summary>
    ''' <param name="File"></param>
    Private Sub ViewFileDoubleClick(ByVal File As Object)
        ' The parameter must be a BillingFile row. Nothing reaches .ID and throws, and any
        ' other type makes DirectCast throw.
        Me.ViewFile(DirectCast(File, BillingFile).ID)
    End Sub

    ''' <summary>
    ''' Handles a request to view a file by ID
    ''' </summary>
    ''' <param name="Obj"></param>
    Private Sub ViewFile(ByVal Obj As Object)
        ' CInt turns Nothing into 0, so a missing parameter falls through the check below and
        ' nothing happens. IDs of 0 or less are ignored.
        Dim FileID As Integer = CInt(Obj)
        If FileID > 0 Then
            Dim navigationManagerNavigateEvent As NavigationManagerNavigateEvent = EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)()
            Dim navMgrNavigationPayload As New NavMgrNavigationPayload With {
                .View = "MedicaidBillingFileDetail",
                .ViewModel = New MedicaidBillingFileDetail(FileID, Me.FilterPartyID)
            }
            navigationManagerNavigateEvent.Publish(navMgrNavigationPayload)
        End If
    End Sub


    ''' <summary>
    ''' Publishes a navigation back event to return to the calling page/view.
    ''' </summary>
    Private Sub Cancel()
        Dim navigationManagerNavigateBackEvent As NavigationManagerNavigateBackEvent = EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)()
        ' Going back needs no payload.
        navigationManagerNavigateBackEvent.Publish(Nothing)
    End Sub

#End Region

End Class
