' Lets the user pick a formula supplier, contract id, last redemption date and a paper or EBT
' mode, loads the matching rebate purchase lines, and totals them with adjustments. From there it
' can save an accounting pre-transaction plus a rebate invoice, or preview and print reports and
' detail files. The parameterless constructor starts a new invoice; the other wraps an existing
' RebateInvoice, which locks the manufacturer and date. Each selection setter raises
' ClearContractLists, which empties ProductDetails and TransactionDetails, before it stores the
' new value. It then raises ContractSelected, which reloads product details on a background task
' and recomputes NetInvoiceAmount.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports System.IO
Imports System.Collections.ObjectModel
Imports Tormevo.Clinic.ViewModel.StringTable
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Events

Public Class PreviewRebateInvoice
    Inherits ViewModelBase
    ''' <summary>
    ''' True only when EBT is enabled but the system is not fully EBT, so the user may choose
    ''' between paper and EBT. IsPaperSelected then decides the mode, as in IsEBTVersion and
    ''' IsEBTEnabled.
    ''' </summary>
    Public ReadOnly Property AreBothOptionsAvailable As Boolean
        Get
            Return (SystemConfiguration.Current.IsEBTEnabled And Not SystemConfiguration.Current.IsFullyEBT)
        End Get
    End Property
    Private m_NetInvoiceAmount As Decimal
    Private m_SelectedManufacturer As Model.FormulaSupplier
    Private m_SelectedContractId As String
    Private m_IsPaperSelected As Boolean
    Private m_FileName As String
    Private m_Manufacturers As IList(Of Model.FormulaSupplier)
    Private m_ContractIds As List(Of String)
    Private m_TransactionDetails As ObservableCollection(Of RebateInvoiceAdjustment)
    ''' <summary>
    ''' Backing value for a new invoice; when m_RebateInvoice is set, the LastRedemptionDate getter
    ''' overwrites it with that invoice's date on every read.
    ''' </summary>
    Private m_LastRedemptionDate As Nullable(Of Date)
    Private m_InvoiceNumber As String
    Private m_ProductDetails As ObservableCollection(Of ProductDetailsVM)
    Private m_ProductDetailsVM As New ProductDetailsVM
    Private m_IsTransactionDetailsVisible As Boolean
    ''' <summary>
    ''' Holds the adjustment most recently built by OnSaveCommand, which is also the one appended to
    ''' TransactionDetails.
    ''' </summary>
    Private m_RebateInvoiceAdjustment As RebateInvoiceAdjustment
    Private m_TransactionPopUpVM As TransactionPopUp
    ''' <summary>
    ''' The existing invoice being shown, or Nothing for a new one; the enablement flags,
    ''' LastInvoiceDate, LastRedemptionDate and InvoiceNumber all branch on it.
    ''' </summary>
    Private m_RebateInvoice As RebateInvoice
    ''' <summary>
    ''' Row chosen in OnDeleteAdjustment, kept until the confirmation callback runs.
    ''' </summary>
    Private m_RowtoBeDeleted As RebateInvoiceAdjustment
    Private m_ShowPopup As Boolean
    Private m_RebateInvoiceReport As ReportViewerControl
    ''' <summary>
    ''' Set when the user asks to print right after generating; OnPrintInvoiceClosed reads it to
    ''' decide whether to navigate.
    ''' </summary>
    Public Property IsNewInvoice As Boolean

#Region "Events"
    ''' <summary>
    ''' Private events that route every selection change to OnClearContractLists and
    ''' OnContractSelected. Events raised before the constructors attach their handlers reach no
    ''' handler and do nothing.
    ''' </summary>
    Private Event ClearContractLists()
    Private Event ContractSelected()
#End Region

#Region "Constructors"
    ''' <summary>
    ''' New invoice: the supplier list holds only rebate suppliers and the redemption date starts at
    ''' today.
    ''' </summary>
    Public Sub New()
        MessageBoxVM = New MessageBoxVM
        Manufacturers = Model.FormulaSupplier.GetAllRebateFormulaSuppliers

        ContractIds = New List(Of String)
        ' Goes through the setter, so InvoiceNumber is filled from
        ' GetNextRebateContractInvoiceNumber. The ClearContractLists and ContractSelected events
        ' raised here have no handler yet, so no details load during construction.
        LastRedemptionDate = TormevoDate.Today.Date

        'Set default HelpLink URL
        HelpLink = Help.Manage_Rebate_Invoices

        AddHandler ClearContractLists, AddressOf OnClearContractLists
        AddHandler ContractSelected, AddressOf OnContractSelected

    End Sub

    ''' <summary>
    ''' Existing invoice: the setters used here raise events before the handlers are attached, so
    ''' nothing reloads until the explicit OnContractSelected call at the end.
    ''' </summary>
    Public Sub New(rebateInvoice As RebateInvoice)
        m_RebateInvoice = rebateInvoice
        ' IsEBT is nullable, and Nothing is treated as False. An invoice with no EBT flag
        ' therefore opens with paper selected.
        IsPaperSelected = Not If(rebateInvoice.IsEBT, False)
        Manufacturers = Model.FormulaSupplier.GetAllFormulaSuppliers
        ' Matched by ID so that SelectedManufacturer is an element of Manufacturers;
        ' FirstOrDefault yields Nothing when the supplier is not in the list.
        Dim sm As Model.FormulaSupplier = Manufacturers.Where(Function(_i) _i.ID = m_RebateInvoice.FormulaSupplier.ID).FirstOrDefault
        SelectedManufacturer = sm

        ' Same query as the SelectedManufacturer setter, repeated after it. Ids are lowercased so
        ' the lowercased SelectedContractId below can match a list entry.
        ContractIds = RebateContract.GetRebateContractsForNormalNonForecastRelated(m_RebateInvoice.FormulaSupplierID, Nothing, Nothing) _
                                    .Where(Function(_i) Not String.IsNullOrEmpty(_i.ContractId)) _
                                    .Select(Function(_i) _i.ContractId.ToLower).ToList
        SelectedContractId = If(String.IsNullOrEmpty(m_RebateInvoice.ContractId), Nothing, m_RebateInvoice.ContractId.ToLower)
        ' A saved adjustment for this invoice, if one exists, becomes the first row of
        ' TransactionDetails.
        Dim adjustment As RebateInvoiceAdjustment = RebateInvoiceAdjustment.GetRebateInvoiceAdjustmentByRebateInvoiceID(m_RebateInvoice.ID)
        If adjustment IsNot Nothing Then
            TransactionDetails.Add(adjustment)
        End If
        ' Appends mid-month invoice rows after the saved adjustment. It runs before
        ' OnContractSelected, so the net amount computed there includes them.
        Adjustments()
        FileName = rebateInvoice.FileName
        AddHandler ClearContractLists, AddressOf OnClearContractLists
        AddHandler ContractSelected, AddressOf OnContractSelected
        ' Called directly because the events raised by the setters above had no handler; for a
        ' saved invoice (ID > 0) it loads the stored purchase details.
        OnContractSelected()
    End Sub
#End Region

#Region " Public Properties "

    Public Property IsPaperSelected As Boolean
        Get
            Return m_IsPaperSelected
        End Get
        Set(value As Boolean)
            ' An unchanged value returns early, so re-selecting the same mode does not clear or
            ' reload the details.
            If m_IsPaperSelected = value Then Return
            ' The lists are cleared before the mode changes, and the reload is raised only after
            ' the new value is stored, so the reload reads the new EBT mode.
            RaiseEvent ClearContractLists()
            m_IsPaperSelected = value
            PageIsDirty = True
            ' IsEBTVersion is raised too because its getter depends on m_IsPaperSelected.
            RaisePropertyChanged("IsPaperSelected", "IsEBTVersion")
            RaiseEvent ContractSelected()
        End Set
    End Property

    ''' <summary>
    ''' Queried on every read. For an existing invoice it asks by supplier and that invoice's
    ''' redemption date; for a new one it takes the latest invoice for the selected supplier and
    ''' contract. It returns Date.MinValue when there is no earlier invoice, and Nothing while the
    ''' supplier or contract is missing.
    ''' </summary>
    Public ReadOnly Property LastInvoiceDate As Date?
        Get
            Dim IsEBT = IsEBTEnabled()
            If m_RebateInvoice IsNot Nothing Then
                Return RebateInvoice.GetLastInvoiceDateByLastRedemptionDate(m_RebateInvoice.FormulaSupplierID, m_RebateInvoice.LastRedemptionDate, IsEBT)
            ElseIf SelectedManufacturer IsNot Nothing AndAlso Not String.IsNullOrEmpty(SelectedContractId) Then
                Dim ri = RebateInvoice.GetLatestRebateInvoiceByFormulaSupplierID(SelectedManufacturer.ID, SelectedContractId, False, IsEBT)
                Return If(ri IsNot Nothing, ri.LastRedemptionDate, Date.MinValue)
            End If
            Return Nothing
        End Get

    End Property

    Public Property RebateInvoiceReport As ReportViewerControl
        Get
            Return m_RebateInvoiceReport
        End Get
        Set(ByVal value As ReportViewerControl)
            m_RebateInvoiceReport = value
            RaisePropertyChanged("RebateInvoiceReport")
        End Set
    End Property
    Public Property TransactionPopUpVM As TransactionPopUp
        Get
            Return m_TransactionPopUpVM
        End Get
        Set(value As TransactionPopUp)
            m_TransactionPopUpVM = value
            ' A handler is attached on each assignment; OnAddAdjustmentClicked creates a fresh
            ' popup each time, so the popup's save goes to OnSaveCommand.
            AddHandler TransactionPopUpVM.ONSaveButtonPressed, AddressOf OnSaveCommand
            RaisePropertyChanged("TransactionPopUpVM")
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
            ' Compared by reference, so the same supplier object selected again does nothing.
            If value Is m_SelectedManufacturer Then Return
            RaiseEvent ClearContractLists()
            m_SelectedManufacturer = value
            If m_SelectedManufacturer IsNot Nothing Then
                ContractIds = RebateContract.GetRebateContractsForNormalNonForecastRelated(m_SelectedManufacturer.ID, Nothing, Nothing) _
                                            .Where(Function(_i) Not String.IsNullOrEmpty(_i.ContractId)) _
                                            .Select(Function(_i) _i.ContractId.ToLower).ToList
            Else
                ' With no supplier, the existing list is emptied in place; ContractIds is still
                ' raised below so bound lists refresh.
                m_ContractIds.Clear()
            End If

            PageIsDirty = True
            ClearAllValidationErrors()
            ' LastInvoiceDate is raised because the new-invoice branch of its getter depends on
            ' the supplier.
            RaisePropertyChanged("SelectedManufacturer", "ContractIds", "LastInvoiceDate")
            RaiseEvent ContractSelected()
        End Set
    End Property


    Public Property SelectedContractId As String
        Get
            Return m_SelectedContractId
        End Get
        Set(value As String)
            ' Equals compares the strings by value, case-sensitively, and treats Nothing on both
            ' sides as equal.
            If Not Equals(m_SelectedContractId, value) Then
                RaiseEvent ClearContractLists()
                PageIsDirty = True
                m_SelectedContractId = value
                RaisePropertyChanged("SelectedContractId", "LastInvoiceDate")
                RaiseEvent ContractSelected()
            End If
        End Set
    End Property


    Public Property FileName As String
        Get
            Return m_FileName
        End Get
        Set(value As String)
            m_FileName = value
            RaisePropertyChanged("FileName")
        End Set
    End Property

    Public Property NetInvoiceAmount As Decimal
        Get
            Return m_NetInvoiceAmount
        End Get
        Set(ByVal value As Decimal)
            m_NetInvoiceAmount = value
            RaisePropertyChanged("NetInvoiceAmount")
        End Set
    End Property

    Public Property TransactionDetails As ObservableCollection(Of RebateInvoiceAdjustment)
        Get
            ' Created lazily so callers can Add without a null check; OnClearContractLists
            ' replaces it with a new instance.
            If m_TransactionDetails Is Nothing Then
                m_TransactionDetails = New ObservableCollection(Of RebateInvoiceAdjustment)
            End If

            Return m_TransactionDetails
        End Get
        Set(ByVal value As ObservableCollection(Of RebateInvoiceAdjustment))
            m_TransactionDetails = value
            RaisePropertyChanged("TransactionDetails")
        End Set
    End Property
    Public Property LastRedemptionDate As Nullable(Of Date)
        Get
            ' For an existing invoice, the invoice's own date always wins, and the backing field
            ' is synced to it.
            If m_RebateInvoice IsNot Nothing Then
                m_LastRedemptionDate = m_RebateInvoice.LastRedemptionDate
            End If
            Return m_LastRedemptionDate
        End Get
        Set(value As Nullable(Of Date))
            ' Equals on nullable dates treats two Nothing values as equal and compares dates by
            ' value.
            If Not Equals(m_LastRedemptionDate, value) Then
                RaiseEvent ClearContractLists()
                m_LastRedemptionDate = value
                PageIsDirty = True
                If m_LastRedemptionDate IsNot Nothing Then
                    ' LastRedemptionDate.Value reads through the getter, which for an existing
                    ' invoice returns that invoice's date. Setting the date to Nothing leaves the
                    ' previous InvoiceNumber in place.
                    InvoiceNumber = RebateInvoice.GetNextRebateContractInvoiceNumber(LastRedemptionDate.Value)
                    ClearAllValidationErrors()
                End If

                RaisePropertyChanged("LastRedemptionDate")
                RaiseEvent ContractSelected()
            End If
        End Set
    End Property
    Public Property InvoiceNumber As String
        Get
            ' An existing invoice's stored number always overrides any generated one.
            If m_RebateInvoice IsNot Nothing Then
                m_InvoiceNumber = m_RebateInvoice.InvoiceNumber
            End If
            Return m_InvoiceNumber
        End Get
        Set(ByVal value As String)
            m_InvoiceNumber = value
            RaisePropertyChanged("InvoiceNumber")
        End Set
    End Property

    Public Property ProductDetails As ObservableCollection(Of ProductDetailsVM)
        Get
            If m_ProductDetails Is Nothing Then
                m_ProductDetails = New ObservableCollection(Of ProductDetailsVM)
            End If

            Return m_ProductDetails
        End Get
        Set(value As ObservableCollection(Of ProductDetailsVM))
            m_ProductDetails = value
            RaisePropertyChanged("ProductDetails")
        End Set
    End Property

    Public ReadOnly Property IsManufacturerEnabled As Boolean
        Get
            Return m_RebateInvoice Is Nothing
        End Get
    End Property

    Public ReadOnly Property IsLastRedemptionDateEnabled As Boolean
        Get
            Return m_RebateInvoice Is Nothing
        End Get
    End Property

    Public ReadOnly Property IsAdjustmentButtonEnabled As Boolean
        Get
            ' ID = 0 covers an invoice object that exists but has not been saved.
            Return m_RebateInvoice Is Nothing OrElse m_RebateInvoice.ID = 0
        End Get
    End Property

    Public ReadOnly Property IsGenerateInvoiceEnabled As Boolean
        Get
            Return m_RebateInvoice Is Nothing OrElse m_RebateInvoice.ID = 0
        End Get
    End Property

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    ''' <summary>
    ''' Hidden only when the system is fully EBT.
    ''' </summary>
    Public ReadOnly Property IsRebateCalculationVisible As Boolean
        Get
            Return Not SystemConfiguration.Current.IsFullyEBT
        End Get
    End Property

    ''' <summary>
    ''' Mirrors IsEBTEnabled. With EBT enabled, not fully EBT and paper selected, it gives False.
    ''' With EBT fully on, it gives True whatever the paper flag is.
    ''' </summary>
    Public ReadOnly Property IsEBTVersion As Boolean
        Get
            If AreBothOptionsAvailable Then
                If m_IsPaperSelected Then Return False
                Return True
            End If
            Return SystemConfiguration.Current.IsEBTEnabled
        End Get
    End Property
#End Region

#Region " Commands "
    Public ReadOnly Property OnAddAdjustment As System.Windows.Input.ICommand
        Get
            ' Every command property builds a new RelayCommand on each read; its CanExecute lambda
            ' evaluates the current page state.
            Return New RelayCommand(AddressOf OnAddAdjustmentClicked, Function(a) Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property OnInvoiceCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnInvoice, Function(a) Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property OnCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Public ReadOnly Property OnPrintInvoiceCommand As System.Windows.Input.ICommand
        Get
            ' Printing needs a non-empty invoice number as well as a writable page.
            Return New RelayCommand(AddressOf OnPrintInvoice, Function(a) Not InvoiceNumber Is Nothing AndAlso InvoiceNumber.Length > 0 AndAlso Not PageIsReadOnly)
        End Get

    End Property

    Public ReadOnly Property OnPreviewInvoiceCommand As System.Windows.Input.ICommand
        Get
            ' Preview is offered only for a new invoice.
            Return New RelayCommand(AddressOf OnPreviewInvoice, Function(a) m_RebateInvoice Is Nothing)
        End Get
    End Property
    Public ReadOnly Property OnPreviewDetailFileCommand As System.Windows.Input.ICommand
        Get
            ' Available for a new invoice, or for an existing one that has no saved detail file
            ' name.
            Return New RelayCommand(AddressOf OnPreviewDetailFile, Function(a) m_RebateInvoice Is Nothing OrElse String.IsNullOrEmpty(FileName))
        End Get
    End Property
    Public ReadOnly Property OnDeleteAdjustmentCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnDeleteAdjustment, Function(a) Not PageIsReadOnly)
        End Get
    End Property
    'View saved rebate invoice detail file
    Public ReadOnly Property OnViewInvoiceDetailFileCommand As System.Windows.Input.ICommand
        Get
            ' Enabled whenever an existing invoice is loaded or a file name is present.
            Return New RelayCommand(AddressOf OnViewInvoiceDetailFile, Function(a) Not m_RebateInvoice Is Nothing OrElse Not String.IsNullOrEmpty(FileName))
        End Get
    End Property
#End Region
#Region "Command Implementions"
    Private Sub OnDeleteAdjustment(e As Object)
        ' Parameters of any other type are ignored; the row is remembered and deletion waits for
        ' the Yes/No answer.
        If TypeOf e Is RebateInvoiceAdjustment Then
            m_RowtoBeDeleted = DirectCast(e, RebateInvoiceAdjustment)
            ShowMessageBox(StringTable.Finance.RebateInvoiceMessages.PromptMessages.DeleteAdjustment, "Delete Confirmation", MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf OnDeleteAdjustmentConfirmation, False)
        End If
    End Sub

    Private Sub OnDeleteAdjustmentConfirmation(e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes Then
            If m_RowtoBeDeleted IsNot Nothing Then
                ' IndexOf finds the remembered row. If the lists were replaced after the row was
                ' chosen, such as by a selection change, the row is gone, and this throws.
                Dim ndx As Integer = TransactionDetails.IndexOf(m_RowtoBeDeleted)
                If ndx < 0 Then Throw New Exception("Error locating selected rebate invoice adjustment in the collection")
                TransactionDetails.RemoveAt(ndx)
                ' The total is recomputed after removal. For example, removing a 2.00 adjustment
                ' raises the net amount by 2.00.
                NetInvoiceAmount = CalculateNetInvoiceAmount()
                PageIsDirty = True
            End If
        End If
    End Sub

    'This function is for Mid Month Invoice
    Private Sub Adjustments()
        Dim ris = RebateInvoice.MidMonthRISForFormulaSupplier(AppUser.GetStateAgencyID, m_RebateInvoice.LastRedemptionDate, SelectedManufacturer.ID, SelectedContractId)
        If m_RebateInvoice IsNot Nothing AndAlso ris IsNot Nothing Then
            If ris.Count > 0 Then
                For Each ri In ris
                    If ri.InvoiceNumber = m_RebateInvoice.InvoiceNumber Then
                        Dim rii As New RebateInvoiceAdjustment
                        rii.AdjustmentDate = ri.LastRedemptionDate
                        rii.Amount = ri.NetInvoiceAmount
                        rii.RebateInvoiceID = -99
                        rii.Reason = "Mid-Month Invoice"
                        TransactionDetails.Add(rii)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rule as IsEBTVersion. With both options available, paper selected gives False and EBT
    ''' gives True; otherwise the system setting decides.
    ''' </summary>
    Private Function IsEBTEnabled() As Boolean
        Dim IsEBT As Boolean = SystemConfiguration.Current.IsEBTEnabled
        If AreBothOptionsAvailable Then
            If m_IsPaperSelected = True Then IsEBT = False Else IsEBT = True
        End If

        Return IsEBT
    End Function

    ''' <summary>
    ''' A saved invoice (ID &gt; 0) can always load. Otherwise the date, manufacturer and a
    ''' non-blank contract id must all be set, read from the backing fields.
    ''' </summary>
    Private Function CanLoadContractDetails() As Boolean
        If m_RebateInvoice IsNot Nothing Then
            If m_RebateInvoice.ID > 0 Then
                Return True
            End If
        End If
        If m_LastRedemptionDate IsNot Nothing AndAlso m_SelectedManufacturer IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(m_SelectedContractId) Then
            Return True
        End If
        Return False
    End Function

    Private Sub OnClearContractLists()
        ' Assigned through the setters rather than cleared, so PropertyChanged makes bound grids
        ' rebind to the new, empty collections.
        ProductDetails = New ObservableCollection(Of ProductDetailsVM)
        TransactionDetails = New ObservableCollection(Of RebateInvoiceAdjustment)
    End Sub

    Private Sub OnContractSelected()
        ' Marks the page busy before the background task starts; the task clears the flag in its
        ' Finally block.
        IsPageLoading = True
        StartAsynchronousTasks(New Action() {AddressOf OnThreadedContractSelected})
    End Sub

    ''' <summary>
    ''' Runs on a background task. A saved invoice loads its stored purchase details; a new one
    ''' queries from LastInvoiceDate up to the redemption date in the current EBT mode. The net
    ''' amount is recomputed even when nothing loads, so it then reflects only the adjustments.
    ''' </summary>
    Private Sub OnThreadedContractSelected()
        Try
            If CanLoadContractDetails() Then
                Dim IsEBT = IsEBTEnabled()
                Dim egList As List(Of RebateInvoicePurchaseDetail)
                If m_RebateInvoice IsNot Nothing AndAlso (m_RebateInvoice.ID > 0) Then
                    egList = RebateInvoiceDetail.GetAlreadySavedRebateInvoicePurchaseDetails(m_RebateInvoice.ID)
                Else
                    If LastRedemptionDate IsNot Nothing Then
                        egList = RebateInvoiceDetail.GetRebateInvoicePurchaseDetails(LastInvoiceDate, LastRedemptionDate.Value, SelectedManufacturer.ID, IsEBT, SelectedContractId)
                    Else
                        egList = New List(Of RebateInvoicePurchaseDetail)
                    End If

                End If

                Dim egCollection As New ObservableCollection(Of ProductDetailsVM)

                For Each e As RebateInvoicePurchaseDetail In egList
                    Dim eg As New ProductDetailsVM
                    eg.RebateAmount = e.RebateAmount
                    eg.SubCategoryDescription = e.FoodSubcategoryDescription
                    eg.UPCDescription = e.UPCDescription
                    eg.Category = e.CategoryDescription
                    eg.UOM = e.UoMDescription
                    eg.EffectiveStartDate = e.EffectiveDate
                    ' Missing can counts become 0, so those lines add nothing to the total.
                    eg.Cans = If(e.FormulaCans.HasValue, CDec(e.FormulaCans), 0D)
                    If e.AlgorithmID.HasValue Then
                        ' A calculation algorithm is looked up only when the detail carries an
                        ' algorithm id.
                        eg.SelectedRebateCalculation = Algorithm.GetByID(e.AlgorithmID.Value)
                    End If
                    egCollection.Add(eg)
                Next

                ' Assigned once after the loop, so the view sees a single replacement rather than
                ' one change per row.
                ProductDetails = egCollection
            End If

            NetInvoiceAmount = CalculateNetInvoiceAmount()
        Finally
            IsPageLoading = False
        End Try
    End Sub

    ''' <summary>
    ''' Adds cans times rebate amount over the product lines, subtracts every adjustment amount,
    ''' including mid-month rows, and rounds to two places. Math.Round on Decimal rounds halves to
    ''' even. For example, 3 cans at 4.125 give 12.375; minus a 2.00 adjustment that is 10.375,
    ''' which rounds to 10.38.
    ''' </summary>
    Public Function CalculateNetInvoiceAmount() As Decimal
        Try
            Dim sum As Decimal = 0

            If m_ProductDetails IsNot Nothing Then
                sum += m_ProductDetails.Sum(Function(d) d.Cans * d.RebateAmount)
            End If

            If m_TransactionDetails IsNot Nothing Then
                sum += m_TransactionDetails.Sum(Function(d) -1 * d.Amount)
            End If
            Return Math.Round(sum, 2)
        Catch ex As Exception
            Throw
        End Try
    End Function


    Private Sub OnSaveCommand()
        ' Reads the amount and reason the user entered in the popup; the adjustment is dated today
        ' and has no invoice id until generation.
        With (TransactionPopUpVM)
            m_RebateInvoiceAdjustment = New RebateInvoiceAdjustment
            m_RebateInvoiceAdjustment.Amount = .Amount
            m_RebateInvoiceAdjustment.Reason = .Reason
            m_RebateInvoiceAdjustment.AdjustmentDate = TormevoDate.Today
        End With
        TransactionDetails.Add(m_RebateInvoiceAdjustment)

        PostStatusMessage(StringTable.Finance.RebateInvoiceMessages.ValidationErrorMessages.AdjustmentSave)

        PageIsDirty = True
        NetInvoiceAmount = CalculateNetInvoiceAmount()

    End Sub

    Private Sub OnAddAdjustmentClicked(NavigateTo As Object)
        ' A new popup per click, sharing this page's message box; the setter attaches the save
        ' handler.
        TransactionPopUpVM = New TransactionPopUp()
        TransactionPopUpVM.MessageBoxVM = MessageBoxVM
        TransactionPopUpVM.ShowPopup = True
    End Sub

    Private Sub OnPrintInvoice(e As Object)
        ' Validation must pass so the supplier, contract and date used below are set.
        If Not Validate() Then
            Return
        End If

        Dim ReportId As Integer? = RebateConfiguration.GetRebateReportForSupplier(m_SelectedManufacturer.ID, IsEBTEnabled)

        ' A missing or zero report id stops printing with a status message.
        If Not ReportId.HasValue OrElse ReportId = 0 Then
            PostStatusMessage("Report not found")
            Return
        End If

        Try
            Dim rp = New ReportParameters
            rp.Add("pReportID", ReportId.ToString)
            ' The view parameter is "10" in EBT mode and "0" for paper; printing always sends an
            ' InvoiceAdjustment of "0".
            If IsEBTEnabled() Then
                rp.Add("View", "10")
            Else
                rp.Add("View", "0")
            End If
            rp.Add("Supplier", SelectedManufacturer.ID.ToString)
            rp.Add("Invoice", InvoiceNumber.ToString)
            rp.Add("ContractID", SelectedContractId.ToString)
            ' The date is sent in MM/dd/yyyy form.
            rp.Add("LastRedemptionDate", LastRedemptionDate.Value.ToString("MM/dd/yyyy"))
            rp.Add("InvoiceAdjustment", "0")
            Dim r = New ReportViewerControl(rp.ReportParameterList, String.Empty)
            r.OpenIEWindow()
        Catch x As Exception
            ' Report errors are shown as a status message rather than thrown.
            PostStatusMessage("Report Server Error: " & x.Message)
        End Try
    End Sub

    Private Sub OnInvoice(e As Object)
        If Validate() Then
            IsValidationErrorSummaryVisible = False
            ' The dirty flag is cleared before generation, so leaving the page afterwards does not
            ' treat the form as unsaved.
            PageIsDirty = False
            If TransactionDetails Is Nothing OrElse TransactionDetails.Count = 0 Then
                ' With no adjustments, the user is asked whether to add some first; OnYesClicked
                ' handles the answer.
                ShowMessageBox(StringTable.Finance.RebateInvoiceMessages.InformationalMessages.DefineAdjustment, "Define Adjustments", MessageBoxButton.YesNo, MessageBoxImage.Information, AddressOf OnYesClicked, False)
            Else
                GenerateInvoice()
            End If
        End If
    End Sub
    Private Sub GenerateInvoice()
        IsPageLoading = True
        ' Uses the parameterised task form, passing Nothing as the argument.
        StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)() {New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedGenerateInvoice, Nothing)})
    End Sub

    ''' <summary>
    ''' Runs on a background task. It resolves the contract fiscal year of the redemption date and
    ''' its revenue level info, and stops with a message if none is defined. It then saves the
    ''' pre-transaction first, because its ID goes on the invoice. Next it saves the invoice and the
    ''' non-synthetic adjustments, then offers to print. Any exception posts a save-failed message
    ''' instead of propagating.
    ''' </summary>
    Private Sub OnThreadedGenerateInvoice(Obj As Object)
        ' Captured at the start, so the amount posted is the total shown when generation began.
        Dim NetInvoiceAmountAfterAdjustment = NetInvoiceAmount
        Dim IsMidMonthInvoice = False
        Try
            Dim IsEBT = IsEBTEnabled()
            If LastRedemptionDate IsNot Nothing Then
                Dim fy As FiscalYear = FiscalYear.GetByDate(LastRedemptionDate.Value, YearTypeEnum.Contract)
                '11 is Revenue for Chart Of Account where category is referred by RebatePaymentCategory
                Dim li As LevelInfo = LevelInfo.GetLevelInfoByExpenseRevenueCategoryandFiscalyear(fy.ID, 11)
                If li Is Nothing Then
                    PostStatusMessage(StringTable.Finance.FundConversionMessages.InformationalMessages.ChartOfAccountsNotDefined)
                    IsPageLoading = False
                    Return
                End If

                Dim pt As New StateAccountingPreTransaction
                With pt
                    .LevelInfoID = li.ID
                    .StartDate = TormevoDate.Today 'So the Mid-Month Invoice amount is posted to the right year
                    .AccountingPreTransactionCategoryID = CInt(AccountingPreTransactionCategoryEnum.Expense)
                    .Name = SelectedManufacturer.Name
                    .Amount = RoundAmountToNearestPenny(NetInvoiceAmountAfterAdjustment) 'Round Off Invoice Amount to nearest 2nd digit
                    .TrackingData = InvoiceNumber
                    .StateAgencyID = AppUser.GetStateAgencyID()
                End With

                ' Save returns the new pre-transaction ID, which links the invoice to the
                ' accounting record.
                Dim ptID As Integer = pt.Save

                Dim ri As New RebateInvoice
                With ri
                    .FormulaSupplierID = SelectedManufacturer.ID
                    .ContractId = SelectedContractId
                    ' Always False in this path.
                    .IsMidMonthInvoice = IsMidMonthInvoice
                    .LastRedemptionDate = LastRedemptionDate.Value
                    .StateAccountingPreTransactionID = ptID
                    .InvoiceNumber = InvoiceNumber
                    .IsEBT = IsEBT
                End With
                ' LastInvoiceDate is recomputed here from the current selection.
                Dim savedInvoice As RebateInvoice = RebateInvoice.SaveOrUpdateRebateInvoice(ri, LastInvoiceDate, IsEBT)

                'save rebate invoice adjustment
                If TransactionDetails IsNot Nothing AndAlso TransactionDetails.Count > 0 Then
                    For Each adjustment As RebateInvoiceAdjustment In TransactionDetails
                        ' Mid-month rows marked -99 are not saved; every other row is linked to
                        ' the saved invoice's ID before saving.
                        If adjustment.RebateInvoiceID <> -99 Then
                            adjustment.RebateInvoiceID = savedInvoice.ID
                            RebateInvoiceAdjustment.SaveRebateInvoiceAdjustment(adjustment)
                        End If
                    Next

                End If
                PostStatusMessage(StringTable.Finance.RebateInvoiceMessages.InformationalMessages.SaveSuccess)
                ' Yes sets IsNewInvoice and prints; whichever button is pressed, the callback then
                ' publishes the navigation event.
                ShowMessageBox("Would you like to print the invoice for this rebate?", "Print Invoice", MessageBoxButton.YesNo, MessageBoxImage.Question, Sub(Args)
                                                                                                                                                                      If Args.Result = MessageBoxResult.Yes Then
                                                                                                                                                                          IsNewInvoice = True
                                                                                                                                                                          OnPrintInvoice(Me)
                                                                                                                                                                      End If
                                                                                                                                                                      EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)().Publish("GenerateRebateInvoice")
                                                                                                                                                                  End Sub, True)
            End If
            IsPageLoading = False

        Catch x As Exception
            PostStatusMessage(StringTable.Finance.RebateInvoiceMessages.InformationalMessages.SaveFailed)
            IsPageLoading = False
        End Try

    End Sub

    ''' <summary>
    ''' Navigates only when printing followed a new generation.
    ''' </summary>
    Private Sub OnPrintInvoiceClosed()
        If IsNewInvoice Then
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)().Publish("GenerateRebateInvoice")
        End If
    End Sub
    ''' <summary>
    ''' Rounds positive amounts half-up to cents; zero or negative amounts post as 0. For example,
    ''' 12.345 becomes 1234.5, adding 0.5 gives 1235, the floor is 1235 and the result is 12.35. An
    ''' amount of -5 returns 0.
    ''' </summary>
    Private Function RoundAmountToNearestPenny(Amount As Decimal) As Decimal
        If Amount > 0 Then
            Amount *= 100 'Move the decimal two places right.
            Amount = CDec(CDbl(Amount) + 0.5) 'Look at the thousandths place
            Amount = Math.Floor(Amount)
            Amount /= 100 'Move the decimal two places left to restore.
            Return Amount
        End If
        Return 0
    End Function

    Private Sub OnYesClicked(e As MessageBoxButtonPressedEventArgs)
        ' No means generate without adjustments.
        If e.Result = MessageBoxResult.No Then
            GenerateInvoice()
        End If
        ' Yes opens the adjustment popup instead, and generation waits until the invoice command
        ' is run again.
        If e.Result = MessageBoxResult.Yes Then
            OnAddAdjustmentClicked(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Clears earlier errors, then flags a missing supplier, a Nothing contract id, and a missing
    ''' or MinValue redemption date. An empty contract string passes this check. Raising
    ''' PropertyChanged makes bound controls show the errors; IsValid then drives the summary and
    ''' the result.
    ''' </summary>
    Private Function Validate() As Boolean

        ClearAllValidationErrors()

        If SelectedManufacturer Is Nothing Then
            AddValidationError("SelectedManufacturer", StringTable.Finance.RebateInvoiceMessages.ValidationErrorMessages.ManufacturerSelection, MessageType.Erratum)
            RaisePropertyChanged("SelectedManufacturer")
        End If
        If SelectedContractId Is Nothing Then
            AddValidationError("SelectedContractId", StringTable.Finance.RebateInvoiceMessages.ValidationErrorMessages.ContractSelection, MessageType.Erratum)
            RaisePropertyChanged("SelectedContractId")
        End If


        ' Reads the backing field, so for an existing invoice it holds whatever the getter last
        ' synced.
        If m_LastRedemptionDate Is Nothing OrElse m_LastRedemptionDate = Date.MinValue Then
            AddValidationError("LastRedemptionDate", StringTable.Finance.RebateInvoiceMessages.ValidationErrorMessages.LastRedemptiondate, MessageType.Erratum)
            RaisePropertyChanged("LastRedemptionDate")
        End If

        IsValidationErrorSummaryVisible = Not IsValid
        Return IsValid
    End Function

    Private Sub OnCancel(NavigateTo As Object)
        ' Navigates back without saving or prompting about unsaved changes.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    ''' <summary>
    ''' Same flow as printing, but sends view "11" for EBT or "1" for paper, the invoice number
    ''' "Preview", and the summed adjustments.
    ''' </summary>
    Private Sub OnPreviewInvoice(e As Object)
        If Not Validate() Then
            Return
        End If
        Dim ReportId As Integer? = RebateConfiguration.GetRebateReportForSupplier(m_SelectedManufacturer.ID, IsEBTEnabled)

        If Not ReportId.HasValue OrElse ReportId = 0 Then
            PostStatusMessage("Report not found")
            Return
        End If

        Try

            Dim adjAmount As Decimal = 0D
            ' Adjustment amounts are summed as they are, including mid-month rows. For example,
            ' 2.00 and 3.50 give "5.50".
            For Each adj In TransactionDetails
                adjAmount += adj.Amount
            Next

            Dim rp = New ReportParameters
            rp.Add("pReportID", ReportId.ToString)
            If IsEBTEnabled() Then
                rp.Add("View", "11")
            Else
                rp.Add("View", "1")
            End If

            rp.Add("Supplier", SelectedManufacturer.ID.ToString)
            rp.Add("Invoice", "Preview")
            rp.Add("ContractID", SelectedContractId.ToString)
            rp.Add("LastRedemptionDate", LastRedemptionDate.Value.ToString("MM/dd/yyyy"))
            rp.Add("InvoiceAdjustment", adjAmount.ToString)

            Dim r = New ReportViewerControl(rp.ReportParameterList, String.Empty)
            r.OpenIEWindow()
        Catch x As Exception
            PostStatusMessage("Report Server Error: " & x.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the saved detail file when the existing invoice has a file name. Otherwise it
    ''' generates the data, passing invoice id 0 for a new invoice. Without a redemption date
    ''' nothing is generated, DetailData stays Nothing, and the empty-file message is shown.
    ''' </summary>
    Private Sub OnPreviewDetailFile(e As Object)
        If Not Validate() Then Return
        Dim SaveFileName As String = Nothing
        If m_RebateInvoice IsNot Nothing Then
            SaveFileName = m_RebateInvoice.FileName
        End If
        Dim DetailData As String = Nothing
        Dim ErrorString As String = Nothing

        If Not String.IsNullOrEmpty(SaveFileName) Then 'Read a saved file
            If Not RebateInvoiceDetail.ReadRebateInvoiceDetailFile(SaveFileName, DetailData, ErrorString) Then
                PostStatusMessage(ErrorString)
                Return
            End If
        Else 'Generate a file
            Dim InvoiceId As Integer = If(m_RebateInvoice Is Nothing, 0, m_RebateInvoice.ID)
            If LastRedemptionDate IsNot Nothing Then
                If Not RebateInvoiceDetail.GenerateRebateInvoiceDetailFile(
                    LastInvoiceDate,
                    LastRedemptionDate.Value,
                    IsEBTEnabled(),
                    SelectedManufacturer.ID,
                    SelectedContractId,
                    InvoiceId,
                    DetailData,
                    ErrorString,
                    True) Then
                    PostStatusMessage(ErrorString)
                    Return
                End If
            End If
        End If

        If String.IsNullOrEmpty(DetailData) Then
            PostStatusMessage("Detail file is empty.")
        Else
            ' Display returns Nothing on success or an error text; a generated file is shown with
            ' no file name.
            ErrorString = NotepadDisplay.Display(DetailData, SaveFileName)
            If ErrorString IsNot Nothing Then
                PostStatusMessage(ErrorString)
            End If
        End If

    End Sub

    'Opens the rebate detail file
    Private Sub OnViewInvoiceDetailFile(e As Object)

        Dim SaveFileName As String
        If Not Validate() Then Return

        If Not String.IsNullOrEmpty(m_RebateInvoice.FileName) Then

            SaveFileName = m_RebateInvoice.FileName

            If File.Exists(SaveFileName) Then
                Process.Start(SaveFileName)
            Else
                PostStatusMessage("File Does Not Exist")
            End If
        End If

    End Sub
#End Region 'Command Implementations

End Class
