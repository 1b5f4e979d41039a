' Backs a screen for managing rebate invoices. It keeps a cached list of all invoices and shows a
' filtered copy of it, narrowed by manufacturer, contract, invoice number, generated date and paid
' status. Selecting a manufacturer fills the contract list, and selecting a contract fills the
' invoice-number list, while clearing either selection resets everything below it. A search is
' queued through StartAsynchronousTasks, and its work runs inside Shell.UIDispatcher.Invoke.
' Before filtering, the search reloads the cache whenever m_GetAllRebateInvoices is set, which
' happens in the constructor, on page load and when the mid-month popup opens. Commands open an
' invoice preview, show a detail file, start a mid-month invoice or navigate back.
Imports System.IO
Imports System.Collections.ObjectModel
Imports Tormevo.Web.Common
Imports Tormevo.Utility
Imports System.Windows
Imports Tormevo.ProxyService
Imports Microsoft.Practices.Composite.Events
Imports Tormevo.Model
Imports Tormevo.ProxyService.ProxyServicesManager
Imports Tormevo.Web.Common.Objects
Imports System.Reflection
Imports DataSync.Framework.TransactionLogging
Imports System.Data
Imports Tormevo.Web.Common.Security
Imports System.Windows.Controls
Imports Tormevo.Web.Common.Enums
Imports System.ServiceModel
Imports Microsoft.Reporting.WinForms
Imports System.Printing

Public Class GenerateRebateInvoice : Inherits ViewModelBase
    Private m_InvoiceGeneratedDate As Nullable(Of DateTime)
    Private m_ManufacturerName As String
    Private m_InvoiceNumber As String
    Private m_RebateAmount As Decimal
    Private m_AdjustmentAmount As Decimal
    Private m_NetInvoiceAmount As Decimal
    ''' <summary>
    ''' The collection bound to the results grid. ApplyFilterCriteria rebuilds it from
    ''' m_AllRebateInvoices on every search.
    ''' </summary>
    Private m_RebateInvoices As ObservableCollection(Of RebateInvoice)
    ''' <summary>
    ''' Unfiltered cache of every rebate invoice. Contract selection and every search filter read
    ''' from this list instead of calling the service again.
    ''' </summary>
    Private m_AllRebateInvoices As New List(Of RebateInvoice)
    Private m_PaidStatus As String
    Private m_SelectedRebateInvoice As RebateInvoice
    Private m_RebateInvoice As RebateInvoice


    Private m_IsMidMonthEnabled As Boolean
    Private m_MidMonthInvoiceConfirmationVM As MidMonthInvoiceConfirmation
    Private m_SelectedManufacturer As Model.FormulaSupplier
    Private m_SelectedContractId As String
    Private m_Manufacturers As IList(Of Model.FormulaSupplier)
    Private m_ContractIds As List(Of String)
    Private m_SelectedInvoiceNumber As String
    Private m_InvoiceNumbers As List(Of String)
    Private m_Statuses As List(Of String)
    ''' <summary>
    ''' When True, the next search calls Initialize to refetch the cache before filtering.
    ''' Initialize sets it back to False.
    ''' </summary>
    Private m_GetAllRebateInvoices As Boolean

    ''' <summary>
    ''' Loads the invoice cache and manufacturer list once. ContractIds starts as an empty list
    ''' rather than Nothing because the SelectedManufacturer setter calls Clear on it when the
    ''' manufacturer is removed.
    ''' </summary>
    Public Sub New()
        HelpLink = Help.Manage_Rebate_Invoices

        Dim m As New MessageBoxVM
        Me.MessageBoxVM = m

        IsMidMonthEnabled = SystemConfiguration.Current.IsMidmonthInvoice
        m_AllRebateInvoices = RebateInvoice.GetAllRebateInvoices()
        Manufacturers = Model.FormulaSupplier.GetAllRebateFormulaSuppliers()
        ContractIds = New List(Of String)
        ' Set even though the cache was just loaded, so the first search refetches it.
        m_GetAllRebateInvoices = True

    End Sub

    Public ReadOnly Property ShouldInvoicedFormatBeVisible As Boolean
        Get
            ' True only in mixed mode, where EBT is enabled but not fully EBT. And does not
            ' short-circuit, so both settings are read.
            Return SystemConfiguration.Current.IsEBTEnabled And Not SystemConfiguration.Current.IsFullyEBT
        End Get
    End Property


    Public Property MidMonthInvoiceConfirmationVM As MidMonthInvoiceConfirmation
        Get
            Return m_MidMonthInvoiceConfirmationVM
        End Get
        Set(value As MidMonthInvoiceConfirmation)
            m_MidMonthInvoiceConfirmationVM = value
            RaisePropertyChanged("MidMonthInvoiceConfirmationVM")
        End Set
    End Property

    Public Property RebateInvoices As ObservableCollection(Of RebateInvoice)
        Get
            ' Created lazily so Initialize can set the field to Nothing and then Add through this
            ' getter into a fresh collection.
            If m_RebateInvoices Is Nothing Then m_RebateInvoices = New ObservableCollection(Of RebateInvoice)
            Return m_RebateInvoices
        End Get
        Set(value As ObservableCollection(Of RebateInvoice))
            m_RebateInvoices = value
            RaisePropertyChanged("RebateInvoices")
        End Set
    End Property



    Public Property RebateInvoice As RebateInvoice
        Get
            Return m_RebateInvoice
        End Get
        Set(value As RebateInvoice)
            m_RebateInvoice = value
            RaisePropertyChanged("RebateInvoice")
        End Set
    End Property


    Public Property SelectedRebateInvoice As RebateInvoice
        Get
            Return m_SelectedRebateInvoice
        End Get
        Set(value As RebateInvoice)
            m_SelectedRebateInvoice = value
            RaisePropertyChanged("SelectedRebateInvoice")
        End Set
    End Property

    Public Property IsMidMonthEnabled As Boolean
        Get

            Return m_IsMidMonthEnabled
        End Get
        Set(value As Boolean)
            m_IsMidMonthEnabled = value
            RaisePropertyChanged("IsMidMonthEnabled")
        End Set
    End Property

    Public Property Manufacturers As IList(Of Model.FormulaSupplier)
        Get
            Return m_Manufacturers
        End Get
        Set(value As IList(Of Model.FormulaSupplier))
            m_Manufacturers = value
            RaisePropertyChanged("Manufacturers")
        End Set
    End Property

    Public Property ContractIds As List(Of String)
        Get
            Return m_ContractIds
        End Get
        Set(value As List(Of String))
            m_ContractIds = value
            RaisePropertyChanged("ContractIds")
        End Set
    End Property

    Public Property SelectedManufacturer As Model.FormulaSupplier
        Get
            Return m_SelectedManufacturer
        End Get
        Set(value As Model.FormulaSupplier)
            m_SelectedManufacturer = value

            If m_SelectedManufacturer IsNot Nothing Then
                ' Contract IDs that are null or empty are dropped and the rest are lowercased.
                ' Later contract comparisons ignore case, so the lowercasing does not affect
                ' matching.
                Dim contracts As List(Of RebateContract) = RebateContract.GetRebateContractsForNormalNonForecastRelated(m_SelectedManufacturer.ID, Nothing, Nothing)
                ContractIds = (From _i As RebateContract In contracts
                               Where Not String.IsNullOrEmpty(_i.ContractId)
                               Select _i.ContractId.ToLower()).ToList()
            Else
                ' Clears the list in place, which raises no change notification, so ContractIds is
                ' raised again below. Setting the contract to Nothing also cascades to clear the
                ' invoice numbers and the selected invoice number.
                m_ContractIds.Clear()
                SelectedContractId = Nothing
            End If

            ' Validation errors on the old selection are cleared along with it.
            ClearAllValidationErrors()

            RaisePropertyChanged("SelectedManufacturer", "ContractIds", "LastInvoiceDate")
        End Set
    End Property

    Public Property SelectedContractId As String
        Get
            Return m_SelectedContractId
        End Get
        Set(value As String)
            m_SelectedContractId = value

            If Not String.IsNullOrEmpty(value) Then
                ' Requires SelectedManufacturer to be set whenever a non-empty contract is chosen.
                ' Example: a cached invoice with ContractId "ABC12" matches the selected "abc12"
                ' because String.Compare is called with ignoreCase True.
                Dim invoices = m_AllRebateInvoices.Where(Function(x) x.FormulaSupplierID = SelectedManufacturer.ID AndAlso String.Compare(x.ContractId, SelectedContractId, True) = 0)
                InvoiceNumbers = invoices.Select(Function(x) x.InvoiceNumber).ToList()

            Else
                InvoiceNumbers = Nothing
                SelectedInvoiceNumber = Nothing
            End If

            RaisePropertyChanged("SelectedContractId")
        End Set
    End Property


    Public Property InvoiceNumbers As List(Of String)
        Get
            Return m_InvoiceNumbers
        End Get
        Set(value As List(Of String))
            m_InvoiceNumbers = value

            ' A null list also drops the selected number, so a stale value cannot remain as a
            ' search filter.
            If value Is Nothing Then SelectedInvoiceNumber = Nothing

            RaisePropertyChanged("InvoiceNumbers")
        End Set
    End Property

    Public Property SelectedInvoiceNumber As String
        Get
            Return m_SelectedInvoiceNumber
        End Get
        Set(value As String)
            m_SelectedInvoiceNumber = value
            RaisePropertyChanged("SelectedInvoiceNumber")
        End Set
    End Property


    Public Property InvoiceGeneratedDate As Date?
        Get
            Return m_InvoiceGeneratedDate
        End Get
        Set(ByVal value As Date?)
            m_InvoiceGeneratedDate = value
            RaisePropertyChanged("InvoiceGeneratedDate")
        End Set
    End Property

    Public Property Statuses As List(Of String)
        Get
            ' Default choices are built on first read. ApplyFilterCriteria compares them with each
            ' PaidStatusIndicator ignoring case.
            If m_Statuses Is Nothing Then
                m_Statuses = New List(Of String)
                m_Statuses.Add("Paid")
                m_Statuses.Add("Unpaid")
            End If
            Return m_Statuses
        End Get
        Set(value As List(Of String))
            m_Statuses = value
            RaisePropertyChanged("Statuses")
        End Set
    End Property

    Public Property PaidStatus As String
        Get
            Return m_PaidStatus
        End Get
        Set(value As String)
            m_PaidStatus = value
            RaisePropertyChanged("PaidStatus")
        End Set
    End Property


    Public ReadOnly Property OnViewRebateInvoice As System.Windows.Input.ICommand
        Get
            ' Every read of this property returns a new RelayCommand instance, and the same is
            ' true of the other command properties.
            Return New RelayCommand(AddressOf ViewRebateInvoice, AddressOf ViewRebateInvoice_CanExecute)

        End Get
    End Property

    Private Function ViewRebateInvoice_CanExecute(ByVal sender As Object) As Boolean
        ' Viewing and creating invoices are both gated on the same SNAP access check.
        Return SecurityManager.HasAccess(UnitedStates.SNAP, True)

    End Function

    Public ReadOnly Property OnMidMonthInvoiceCommand As System.Windows.Input.ICommand
        Get
            ' Mid-month invoicing is disabled while the page is read-only.
            Return New RelayCommand(AddressOf OnMidMonthInvoice, Function(e) Not Me.PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property OnNew As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnNewRI, AddressOf NewRebateInvoice_CanExecute)

        End Get
    End Property

    Private Function NewRebateInvoice_CanExecute(ByVal sender As Object) As Boolean
        Return SecurityManager.HasAccess(UnitedStates.SNAP, True)

    End Function

    Public ReadOnly Property OnCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)

        End Get
    End Property

    Public ReadOnly Property PageLoadCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnPageLoad)
        End Get
    End Property


    Public ReadOnly Property SearchCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSearch)
        End Get
    End Property

    Public ReadOnly Property ClearCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnClear)
        End Get
    End Property


    Public ReadOnly Property ViewInvoiceDetailFileCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnViewInvoiceDetailFile)
        End Get
    End Property


#Region "Private Functions"

    ''' <summary>
    ''' Refetches the cache and copies it into a fresh display collection, then clears the reload
    ''' flag so later searches reuse the cache.
    ''' </summary>
    Private Sub Initialize()

        m_RebateInvoices = Nothing
        m_AllRebateInvoices = RebateInvoice.GetAllRebateInvoices()

        ' Count is used as a Boolean, so any nonzero count is True. For example, a Count of 3
        ' fills the list and a Count of 0 skips the loop.
        If m_AllRebateInvoices IsNot Nothing AndAlso m_AllRebateInvoices.Count Then
            For Each _RebateInvoice In m_AllRebateInvoices
                RebateInvoices.Add(_RebateInvoice)
            Next _RebateInvoice
        End If

        RaisePropertyChanged("RebateInvoices")
        m_GetAllRebateInvoices = False

    End Sub

    ''' <summary>
    ''' Starts from the full cache and applies each active filter to the previous result, so the
    ''' filters combine as AND. Example: from 10 invoices, 4 match the manufacturer and 2 of those
    ''' match the contract, so 2 are shown.
    ''' </summary>
    Private Sub ApplyFilterCriteria()
        RebateInvoices = New ObservableCollection(Of RebateInvoice)

        If m_AllRebateInvoices IsNot Nothing AndAlso m_AllRebateInvoices.Count Then
            For Each _RebateInvoice In m_AllRebateInvoices
                RebateInvoices.Add(_RebateInvoice)
            Next _RebateInvoice
        End If

        If SelectedManufacturer IsNot Nothing Then
            RebateInvoices = New ObservableCollection(Of RebateInvoice)(From RI In RebateInvoices
                                                                        Where RI.FormulaSupplierID = SelectedManufacturer.ID
                                                                        Select RI)
        End If

        If Not String.IsNullOrEmpty(SelectedContractId) Then
            RebateInvoices = New ObservableCollection(Of RebateInvoice)(From RI In RebateInvoices
                                                                        Where String.Compare(RI.ContractId, SelectedContractId, True) = 0
                                                                        Select RI)
        End If

        If Not String.IsNullOrEmpty(SelectedInvoiceNumber) Then
            ' The selected number is matched case-insensitively against each invoice's
            ' StateAccountingPreTransaction.TrackingData. The dropdown itself is filled from
            ' InvoiceNumber.
            RebateInvoices = New ObservableCollection(Of RebateInvoice)(From RI In RebateInvoices
                                                                        Where String.Compare(RI.StateAccountingPreTransaction.TrackingData, SelectedInvoiceNumber, True) = 0
                                                                        Select RI)

        End If


        If InvoiceGeneratedDate.HasValue Then
            ' Compares DateGenerated with the selected date by plain equality, and no date
            ' truncation is applied here.
            RebateInvoices = New ObservableCollection(Of RebateInvoice)(From RI In RebateInvoices
                                                                        Where RI.DateGenerated = InvoiceGeneratedDate
                                                                        Select RI)
        End If

        If Not String.IsNullOrEmpty(PaidStatus) Then
            RebateInvoices = New ObservableCollection(Of RebateInvoice)(From RI In RebateInvoices
                                                                        Where String.Compare(RI.PaidStatusIndicator, PaidStatus, True) = 0
                                                                        Select RI)
        End If

        RaisePropertyChanged("RebateInvoices")


    End Sub

#End Region

    ''' <summary>
    ''' The loading indicator is set before the task is queued and cleared inside the dispatcher
    ''' callback once the filtering finishes.
    ''' </summary>
    Private Sub OnSearch(ByVal param As Object)

        IsPageLoading = True
        StartAsynchronousTasks(New System.Tuple(Of Action(Of Object), Object)(AddressOf OnExecuteSearchThread, Nothing))

    End Sub

    Private Sub OnExecuteSearchThread(ByVal obj As Object)

        ' Every step runs through the UI dispatcher because it replaces collections bound to the
        ' view.
        Shell.UIDispatcher.Invoke(Sub()
                                      If m_GetAllRebateInvoices Then Initialize()
                                      ApplyFilterCriteria()

                                      IsPageLoading = False

                                      ' An empty result, or no collection at all, posts the
                                      ' standard no-results message.
                                      If m_RebateInvoices Is Nothing OrElse m_RebateInvoices.Count = 0 Then
                                          PostStatusMessage(StringTable.FamilySearch.NoResultsFound)
                                      End If

                                  End Sub)
    End Sub

    ''' <summary>
    ''' Clearing the manufacturer cascades to the contract and invoice-number selections, while the
    ''' date and paid status are reset directly. The grid keeps its current rows until the next
    ''' search.
    ''' </summary>
    Private Sub OnClear(ByVal ClearSearchobj As Object)
        SelectedManufacturer = Nothing
        InvoiceNumbers = Nothing
        InvoiceGeneratedDate = Nothing
        PaidStatus = Nothing


    End Sub

    Private Sub OnSearchResultsDoubleClick(ByVal e As Object)
        ' Wraps the selected invoice in a preview view model and publishes a navigation event
        ' carrying both the view name and the view model.
        Dim viewModelToPreview As PreviewRebateInvoice = _
         New PreviewRebateInvoice(SelectedRebateInvoice)

        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent) _
            .Publish(New Events.NavMgrNavigationPayload With {.View = "PreviewRebateInvoice", .ViewModel = viewModelToPreview})

    End Sub

    Private Sub OnPageLoad(ByVal e As Object)
    End Sub

    Private Sub OnCancel(ByVal obj As Object)
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)

    End Sub

    Private Sub ViewRebateInvoice(ByVal NavigateTo As Object)

        ' Same navigation as the double-click handler, so SelectedRebateInvoice must be set before
        ' this command runs.
        Dim viewModelToPreview As PreviewRebateInvoice = _
         New PreviewRebateInvoice(SelectedRebateInvoice)

        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent) _
            .Publish(New Events.NavMgrNavigationPayload With {.View = "PreviewRebateInvoice", .ViewModel = viewModelToPreview})
    End Sub


    Private Sub OnNewRI(ByVal NavigateTo As Object)
        ' Publishes only the view name, with no view model or invoice attached.
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish("PreviewRebateInvoice")
    End Sub

    Private Sub OnMidMonthInvoice(e As Object)
        MidMonthInvoiceConfirmationVM = New MidMonthInvoiceConfirmation
        MidMonthInvoiceConfirmationVM.ShowPopup = True
        ' Shares this page's message box with the popup.
        MidMonthInvoiceConfirmationVM.MessageBoxVM = Me.MessageBoxVM
        ' Makes the next search refetch invoices from the service instead of reusing the cache.
        m_GetAllRebateInvoices = True 'to get result
    End Sub

    Private Sub OnViewInvoiceDetailFile(ByVal rebateInvoice As Object)

        ' Three guards each post a message and stop: a null argument, an object that is not a
        ' RebateInvoice, and an ID of 0.
        If rebateInvoice Is Nothing Then
            PostStatusMessage("Rebate invoice object not found.")
            Exit Sub
        End If

        Dim invoice As RebateInvoice = TryCast(rebateInvoice, RebateInvoice)

        If invoice Is Nothing Then
            PostStatusMessage("Object provided is not a rebate invoice.")
            Exit Sub
        End If

        If invoice.ID = 0 Then
            PostStatusMessage("Rebate invoice has invalid ID.")
            Exit Sub
        End If

        Dim fileName As String = Nothing
        Dim details As String = Nothing
        ' A null IsEBT is treated as False.
        Dim isEBT As Boolean = If(invoice.IsEBT.HasValue, invoice.IsEBT.Value, False)
        Dim processAsEBTRebateInvoice As Boolean = False

        ' On failure, details is posted as the status message and nothing is displayed.
        If Not RebateInvoiceDetail.GenerateRebateInvoiceDetailFile(Nothing, invoice.LastRedemptionDate, isEBT, invoice.FormulaSupplierID, invoice.ContractId, invoice.ID, fileName, details, processAsEBTRebateInvoice) Then
            PostStatusMessage(details)
            Exit Sub
        End If

        If String.IsNullOrEmpty(fileName) Then
            PostStatusMessage("Detail file is empty.")
            Exit Sub
        End If


        ' Display returns a message string, which is posted only when it is not Nothing.
        details = NotepadDisplay.Display(fileName, invoice.FileName)

        If details IsNot Nothing Then PostStatusMessage(details)

    End Sub


#Region "PageEvents"

    ''' <summary>
    ''' Every page load flags the cache for reloading on the next search.
    ''' </summary>
    Private Sub GenerateRebateInvoice_PageLoaded() Handles MyClass.PageLoaded
        m_GetAllRebateInvoices = True

    End Sub

#End Region


End Class
