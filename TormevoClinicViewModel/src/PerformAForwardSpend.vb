' Shows and saves a year-end forward spend for the state agency in the fiscal year picked in the
' fund selector. Two conversion amounts are involved, one for NSA and one for MIS. Initialize
' loads grant totals, caps, balances and any existing pair of conversion records for that year.
' Editing an amount marks the page dirty, recomputes TotalConversionAmount and revalidates. OnSave
' either updates the existing records and their four transactions, or creates them through
' SaveForwardSpend and reads them back. Changing the fiscal year clears the state and runs
' Initialize again.
Imports Tormevo.Clinic.ViewModel.Events
Imports System.Transactions
Imports System.ComponentModel
Imports System.Windows

Imports Tormevo.Model
Imports Tormevo.Common.WebServices


Public Class PerformAForwardSpend
    Inherits ViewModelBase
    '#Region "Local member variable declarations"

    Private m_YearEndConversion As StateAccountingYearEndConversion
    Private m_FundSelector As FundSelector

    Private m_ToTalGrantAmount As Decimal
    Private m_TotalFoodGrantAmount As Decimal
    Private m_TotalNSAGrantAmount As Decimal
    Private m_PriorYearSpendForwardAmount As Decimal
    Private m_NSAMaxConversion As Integer
    Private m_MISMaxConversion As Integer
    Private m_NSARemainingBalance As Decimal
    Private m_FoodToNSAConvertedAmount As Decimal
    Private m_NSAAvailableBalance As Decimal

    Private m_MISActualConversion As Decimal
    Private m_IsPriorApprovalReceived As Boolean
    Private m_NSAActualConversion As Decimal
    Private m_ThreadedCommentsVM As ThreadedComments
    ''' <summary>
    ''' IDs returned by SaveForwardSpend when a new forward spend is created.
    ''' </summary>
    Private m_StateAccountingYearEndConversionIDs As List(Of Integer)

    Private m_ShowPopup As Boolean
    Private m_ReportOnFNS As Boolean
    Private m_MaxAllowedConversionAmount As Decimal
    Private m_TotalConversionAmount As Decimal


    Private m_ScanningDialogsVM As New ScanningDialogsControlVM
    ''' <summary>
    ''' Loaded conversion records for the selected year. Index 0 holds the NSA conversion and index
    ''' 1 the MIS conversion, as Initialize and OnSave read them.
    ''' </summary>
    Private m_StateAccYearEndConversion As New List(Of StateAccountingYearEndConversion)
    ''' <summary>
    ''' Zero means not yet looked up. Both fund IDs are resolved once, against the current federal
    ''' fiscal year rather than the selected one, and are then reused.
    ''' </summary>
    Private m_FoodFundID As Integer
    Private m_NSAFundID As Integer
    ''' <summary>
    ''' The "from" transactions of records 0 and 1. OnSave writes the negated amounts into them.
    ''' </summary>
    Private m_NSATransaction As StateAccountingTransaction
    Private m_MISTransaction As StateAccountingTransaction

    ''' <summary>
    ''' Set on each save. A forward spend is refused while the selected fiscal year is still open.
    ''' </summary>
    Private m_IsCurrentFYclosed As Boolean

    '#End Region

    '#Region "Constructor"
    Public Sub New()

        ' This calls only the setter, so only the base dirty flag is cleared; the comment view
        ' model is not built here.
        PageIsDirty = False
        ClearAllValidationErrors()

        ' The selector must exist before Initialize, because every lookup there reads its
        ' SelectedFiscalYear.
        m_FundSelector = New FundSelector(50042)
        m_FundSelector.AgencySelectionVisible = False
        m_FundSelector.FundSelectionVisible = False
        m_FundSelector.IsFiscalYearEnabled = True
        m_FundSelector.FiscalYearTypesVisible = False
        m_FundSelector.SelectedFiscalYearType = "FFY"
        m_FundSelector.SelectedFiscalYearLabelvisible = True

        ' Every later fiscal year change resets the page and reloads it through
        ' OnFiscalyearChanged.
        AddHandler m_FundSelector.FundSelectorChanged, AddressOf OnFiscalyearChanged

        Initialize()

    End Sub
    '#End Region

    Public ReadOnly Property IsScannedDocumentListButtonEnabled() As Boolean
        Get

            ' When m_YearEndConversion is set, scans were taken before any record existed, so
            ' those documents decide. Otherwise the first loaded record's documents decide, and
            ' with no records the result is False.
            If m_YearEndConversion Is Nothing Then

                If Not m_StateAccYearEndConversion Is Nothing AndAlso m_StateAccYearEndConversion.Count > 0 AndAlso Not m_StateAccYearEndConversion(0).ScannedDocuments Is Nothing Then
                    Return (m_StateAccYearEndConversion(0).ScannedDocuments.Count > 0)
                End If

            Else

                If Not m_YearEndConversion Is Nothing AndAlso Not m_YearEndConversion.ScannedDocuments Is Nothing Then
                    Return m_YearEndConversion.ScannedDocuments.Count > 0
                End If

            End If

            Return False

        End Get
    End Property

    Public ReadOnly Property ScanningDialogsVM() As ScanningDialogsControlVM
        Get
            Return m_ScanningDialogsVM
        End Get
    End Property

    Public ReadOnly Property NSAtoNSAHeader() As String
        Get
            ' The header shows the configured percentage that also sizes NSAMaxConversion in
            ' Initialize.
            Return "NSA-to-NSA (" & CType(SystemConfiguration.Current.NSA2NSA, String) & "%)"
        End Get
    End Property


    Public ReadOnly Property NSAToMISHeader() As String
        Get
            Return "NSA-to-MIS (" & CType(SystemConfiguration.Current.NSA2MIS, String) & "%)"
        End Get
    End Property

    Public Property ReportonFNS() As Boolean
        Get
            Return m_ReportOnFNS
        End Get
        Set(ByVal value As Boolean)
            ' Only a real change marks the page dirty, so assigning the current value again is a
            ' harmless way to rerun side effects.
            If m_ReportOnFNS <> value Then
                PageIsDirty = True
            End If
            m_ReportOnFNS = value
            RaisePropertyChanged("ReportOnFNS")
        End Set
    End Property

    Public Property StateAccountingYearEndConversionIDs() As List(Of Integer)
        Get
            Return m_StateAccountingYearEndConversionIDs
        End Get
        Set(ByVal value As List(Of Integer))
            m_StateAccountingYearEndConversionIDs = value
        End Set
    End Property

    Public Property HeaderString() As String

    Public Property IsPriorApprovalReceived() As Boolean
        Get
            Return m_IsPriorApprovalReceived
        End Get
        Set(ByVal value As Boolean)
            ' Toggling approval changes the cap. With approval, the cap is NSA max plus MIS max
            ' and the total includes MIS. Without it, MIS is forced to zero and only the NSA
            ' amount counts.
            If m_IsPriorApprovalReceived <> value Then
                PageIsDirty = True
            End If
            m_IsPriorApprovalReceived = value
            If m_IsPriorApprovalReceived Then
                MaxAllowedConversionAmount = Me.NSAMaxConversion + Me.MISMaxConversion
                Me.TotalConversionAmount = NSAActualConversion + MISActualConversion
            Else
                MaxAllowedConversionAmount = Me.NSAMaxConversion
                Me.TotalConversionAmount = NSAActualConversion
                Me.MISActualConversion = 0
            End If
            RaisePropertyChanged("IsPriorApprovalReceived")
            RaisePropertyChanged("MISActualConversion")
        End Set
    End Property

    Public Property NSAActualConversion() As Decimal
        Get
            Return m_NSAActualConversion
        End Get
        Set(ByVal value As Decimal)
            ' The total is rebuilt from both amounts on every set. For example, NSA 1,200 with MIS
            ' 300 gives a total of 1,500.
            If m_NSAActualConversion <> value Then
                PageIsDirty = True
            End If
            m_NSAActualConversion = value
            Me.TotalConversionAmount = m_NSAActualConversion + MISActualConversion
            Validate("NSAActualConversion")
            RaisePropertyChanged("NSAActualConversion")
        End Set
    End Property

    Public Property ToTalGrantAmount() As Decimal
        Get
            Return m_ToTalGrantAmount
        End Get
        Set(value As Decimal)
            m_ToTalGrantAmount = value
            RaisePropertyChanged("ToTalGrantAmount")
        End Set
    End Property


    Public Property TotalFoodGrantAmount() As Decimal
        Get
            Return m_TotalFoodGrantAmount
        End Get
        Set(value As Decimal)
            m_TotalFoodGrantAmount = value
            RaisePropertyChanged("TotalFoodGrantAmount")
        End Set
    End Property

    Public Property TotalNSAGrantAmount() As Decimal
        Get
            Return m_TotalNSAGrantAmount
        End Get
        Set(value As Decimal)
            m_TotalNSAGrantAmount = value
            RaisePropertyChanged("TotalNSAGrantAmount")
        End Set
    End Property


    Public Property PriorYearSpendForwardAmount() As Decimal
        Get
            Return m_PriorYearSpendForwardAmount
        End Get
        Set(value As Decimal)
            m_PriorYearSpendForwardAmount = value
            RaisePropertyChanged("PriorYearSpendForwardAmount")
        End Set
    End Property

    Public Property TotalConversionAmount() As Decimal
        Get
            Return m_TotalConversionAmount
        End Get
        Set(value As Decimal)
            m_TotalConversionAmount = value
            RaisePropertyChanged("TotalConversionAmount")
        End Set
    End Property

    Public Property NSARemainingBalance() As Decimal
        Get
            Return m_NSARemainingBalance
        End Get
        Set(value As Decimal)
            m_NSARemainingBalance = value
            RaisePropertyChanged("NSARemainingBalance")
        End Set
    End Property

    Public Property FoodToNSAConvertedAmount() As Decimal
        Get
            Return m_FoodToNSAConvertedAmount
        End Get
        Set(value As Decimal)
            m_FoodToNSAConvertedAmount = value
            RaisePropertyChanged("FoodToNSAConvertedAmount")
        End Set
    End Property


    Public Property NSAAvailableBalance() As Decimal
        Get
            Return m_NSAAvailableBalance
        End Get
        Set(value As Decimal)
            m_NSAAvailableBalance = value
            RaisePropertyChanged("NSAAvailableBalance")
        End Set
    End Property

    Public Property NSAMaxConversion() As Integer
        Get
            Return m_NSAMaxConversion
        End Get
        Set(value As Integer)
            m_NSAMaxConversion = value
            RaisePropertyChanged("NSAMaxConversion")
        End Set
    End Property

    Public Property MISMaxConversion() As Integer
        Get
            Return m_MISMaxConversion
        End Get
        Set(value As Integer)
            m_MISMaxConversion = value
            RaisePropertyChanged("MISMaxConversion")
        End Set
    End Property

    Public Property MISActualConversion() As Decimal
        Get
            Return m_MISActualConversion
        End Get
        Set(ByVal value As Decimal)
            ' Validation here depends on IsPriorApprovalReceived and MISMaxConversion, so both
            ' must already be set before a value is assigned.
            If m_MISActualConversion <> value Then
                PageIsDirty = True
            End If
            m_MISActualConversion = value
            Me.TotalConversionAmount = NSAActualConversion + m_MISActualConversion
            Validate("MISActualConversion")
            RaisePropertyChanged("MISActualConversion")
        End Set
    End Property
    Public Property MaxAllowedConversionAmount() As Decimal
        Get
            Return m_MaxAllowedConversionAmount
        End Get
        Set(ByVal value As Decimal)
            m_MaxAllowedConversionAmount = value
            RaisePropertyChanged("MaxAllowedConversionAmount")
        End Set
    End Property

    Public Property FundSelector() As FundSelector
        Get
            Return m_FundSelector
        End Get
        Set(ByVal value As FundSelector)
            m_FundSelector = value
            RaisePropertyChanged("FundSelector")
        End Set
    End Property

    Public ReadOnly Property ThreadedCommentsVM() As ThreadedComments
        Get
            If m_ThreadedCommentsVM Is Nothing Then
                ' Built lazily on first read. When the first loaded record has a comment thread,
                ' that thread is opened; otherwise an empty one is created. The list must be
                ' loaded before the first read, which is why Initialize raises this property only
                ' after loading.
                If Not m_StateAccYearEndConversion Is Nothing AndAlso Not m_StateAccYearEndConversion.Count <= 0 AndAlso m_StateAccYearEndConversion(0).CommentThreadID > 0 Then
                    m_ThreadedCommentsVM = New ThreadedComments(New CommentThread With {.ID = m_StateAccYearEndConversion(0).CommentThreadID.Value})
                Else
                    m_ThreadedCommentsVM = New ThreadedComments()
                End If
                AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
            End If
            Return m_ThreadedCommentsVM
        End Get
    End Property

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property


    '#Region "Command Property Declarations"

    'Property OnSaveCommand
    Public ReadOnly Property OnSaveCommand() As System.Windows.Input.ICommand
        Get
            ' A new command is returned on each read. Save is allowed whenever the page is not
            ' read-only.
            Return New RelayCommand(New Action(Of Object)(AddressOf Me.OnSave),
                                    Function()
                                        Return Not PageIsReadOnly
                                    End Function)
        End Get
    End Property

    'Property OnCancelCommand
    Public ReadOnly Property OnCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf Me.OnCancel))
        End Get
    End Property
    'Property ScanCommand
    Public ReadOnly Property ScanCommand() As System.Windows.Input.ICommand
        Get
            ' Scanning is offered only when the security check passes for the same permission code
            ' that the scanning dialogs use.
            Return New RelayCommand(New Action(Of Object)(AddressOf Me.OnScan),
                                    Function() SecurityManager.HasUpdateAccess(50059, True))
        End Get
    End Property

    'Property ViewScannedDocsCommand
    Public ReadOnly Property ViewScannedDocsCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf Me.OnViewScannedDocs))
        End Get
    End Property

    '#End Region

    Private Sub OnScan(param As Object)
        m_ScanningDialogsVM.AppPermissionCode = 50059
        ' With no saved records, scans go onto a fresh unsaved conversion whose documents OnSave
        ' later attaches to the new forward spend.
        If m_StateAccYearEndConversion.Count = 0 Then
            m_YearEndConversion = New StateAccountingYearEndConversion
            m_ScanningDialogsVM.OpenScannerDialog(m_YearEndConversion.ScannedDocuments, AddressOf OnScannerSaveButtonPressed, Nothing)
        Else
            m_ScanningDialogsVM.OpenScannerDialog(m_StateAccYearEndConversion(0).ScannedDocuments, AddressOf OnScannerSaveButtonPressed, Nothing)
        End If
    End Sub
    Private Sub OnViewScannedDocs(e As Object)
        m_ScanningDialogsVM.AppPermissionCode = 50059
        ' Shows the pre-save documents when they exist; otherwise it shows the first saved
        ' record's documents.
        If Not m_YearEndConversion Is Nothing Then
            m_ScanningDialogsVM.OpenScannedDocumentsListDialog(m_YearEndConversion.ScannedDocuments, AddressOf OnScannedDocumentListSaveButtonPressed, Nothing)
        Else
            m_ScanningDialogsVM.OpenScannedDocumentsListDialog(m_StateAccYearEndConversion(0).ScannedDocuments, AddressOf OnScannedDocumentListSaveButtonPressed, Nothing)
        End If
    End Sub
    Private Sub OnScannedDocumentListSaveButtonPressed()
        RaisePropertyChanged("IsScannedDocumentListButtonEnabled")
    End Sub

    Private Sub OnScannerSaveButtonPressed()
        RaisePropertyChanged("IsScannedDocumentListButtonEnabled")
    End Sub
    '#Region "Private Methods"

    Private Sub Initialize()

        ' A value of zero means not yet looked up, so a fiscal year change does not repeat these
        ' queries.
        If m_FoodFundID = 0 Then
            m_FoodFundID = Fund.GetFundIDByExpenseRevenueCategory(Model.ExpenseRevenueCategoriesEnum.Food, FiscalYear.GetCurrent(YearTypeEnum.FFY).ID)
        End If
        If m_NSAFundID = 0 Then
            m_NSAFundID = Fund.GetFundIDByExpenseRevenueCategory(Model.ExpenseRevenueCategoriesEnum.NSA, FiscalYear.GetCurrent(YearTypeEnum.FFY).ID)
        End If

        ' Grant totals are read for the selected fiscal year and the current user's state agency.
        Me.TotalNSAGrantAmount = GrantAllocation.GetFundAmountByFiscalYear(AppUser.GetStateAgencyID, m_NSAFundID, Me.FundSelector.SelectedFiscalYear.ID)
        Me.TotalFoodGrantAmount = GrantAllocation.GetFundAmountByFiscalYear(AppUser.GetStateAgencyID, m_FoodFundID, Me.FundSelector.SelectedFiscalYear.ID)

        Me.ToTalGrantAmount = TotalNSAGrantAmount + TotalFoodGrantAmount
        ' Each cap is a configured percentage of the combined grant, rounded to whole units with
        ' midpoints away from zero. For example, a grant of 25 at 10% gives 2.5, which rounds to
        ' 3.
        Me.NSAMaxConversion = CInt(Math.Round(ToTalGrantAmount * (SystemConfiguration.Current.NSA2NSA / 100), 0, MidpointRounding.AwayFromZero))
        Me.MISMaxConversion = CInt(Math.Round(ToTalGrantAmount * (SystemConfiguration.Current.NSA2MIS / 100), 0, MidpointRounding.AwayFromZero))

        ' Starts without prior approval, so only the NSA cap applies until an existing MIS amount
        ' turns approval on.
        MaxAllowedConversionAmount = NSAMaxConversion

        Me.NSARemainingBalance = StateAccountingYearEndConversion.GetNetRemainingBalance(Me.FundSelector.SelectedFiscalYear, AppUser.GetStateAgencyID, m_NSAFundID)
        Me.FoodToNSAConvertedAmount = 0
        Dim lstFundConversion As List(Of FundConversion) = FundConversion.GetFundConversionByFiscalYearAndStateAgency(Me.FundSelector.SelectedFiscalYear.ID, AppUser.GetStateAgencyID)
        ' The "to" transaction amounts of every conversion in either direction between food and
        ' NSA are added together.
        For Each fc In lstFundConversion
            If fc.FundConversionTypeID = Tormevo.Model.Lookup.FundConversionType.NSAtoFood Or fc.FundConversionTypeID = Tormevo.Model.Lookup.FundConversionType.FoodToNSA Then 'lets sum food to nsa conversions
                FoodToNSAConvertedAmount += StateAccountingTransaction.GetStateAccountingTransactionByID(fc.ToStateAccountingTransactionID).TransactionAmount
            End If
        Next
        ' For example, a remaining balance of 80,000 less 15,000 already converted leaves 65,000
        ' available.
        Me.NSAAvailableBalance = Me.NSARemainingBalance - Me.FoodToNSAConvertedAmount

        ' Fetch existing forward spend transaction
        m_StateAccYearEndConversion = StateAccountingYearEndConversion.GetForwardSpendByFiscalYearID(m_FundSelector.SelectedFiscalYear.ID)

        ' An existing forward spend is expected as a pair of records, NSA first and MIS second.
        If Not m_StateAccYearEndConversion Is Nothing AndAlso m_StateAccYearEndConversion.Count > 0 Then

            m_NSATransaction = StateAccountingTransaction.GetStateAccountingTransactionByID(m_StateAccYearEndConversion(0).StateAccountingTransactionFromID)
            m_MISTransaction = StateAccountingTransaction.GetStateAccountingTransactionByID(m_StateAccYearEndConversion(1).StateAccountingTransactionFromID)

            ' The fields are written first so that the property setters below see no change and
            ' leave the page clean. The setters still recompute the total, validate and notify
            ' bindings.
            m_NSAActualConversion = Math.Abs(m_NSATransaction.TransactionAmount)
            m_MISActualConversion = Math.Abs(m_MISTransaction.TransactionAmount)
            m_ReportOnFNS = m_StateAccYearEndConversion(0).ReportOn798

            NSAActualConversion = Math.Abs(m_NSATransaction.TransactionAmount)
            MISActualConversion = Math.Abs(m_MISTransaction.TransactionAmount)
            ' The stored total is assigned, but the IsPriorApprovalReceived setter on the next
            ' line recomputes the total and the cap from the two amounts.
            TotalConversionAmount = m_StateAccYearEndConversion(0).CalculatedAmount
            ' A saved MIS amount above zero is taken as proof that prior approval was given.
            IsPriorApprovalReceived = If(MISActualConversion = 0, False, True)
            ReportonFNS = m_StateAccYearEndConversion(0).ReportOn798

        End If


        ' Runs after the current year's data, so the prior-year figure is refreshed for each
        ' selected year.
        GetPriorYearSpendForwardAmount()

        RaisePropertyChanged("ThreadedCommentsVM")
        RaisePropertyChanged("SaveEnabled")

        HelpLink = Help.Perform_a_Forward_Spend
    End Sub

    ''' <summary>
    ''' Fetch the prior year spend forward amount
    ''' </summary>
    Private Sub GetPriorYearSpendForwardAmount()

        ' The prior year is looked up as a federal fiscal year, keyed by the calendar year in which
        ' the selected year ends.
        Dim priorFiscalYear As FiscalYear = FiscalYear.GetPriorFiscalYear(Me.FundSelector.SelectedFiscalYear.EndDate.Year, YearTypeEnum.FFY)

        ' With no earlier federal fiscal year, or no forward spend recorded in it, the figure
        ' shows zero.
        If priorFiscalYear Is Nothing Then
            Me.PriorYearSpendForwardAmount = 0
            Exit Sub
        End If
        Dim priorYearConversions As List(Of StateAccountingYearEndConversion) = StateAccountingYearEndConversion.GetForwardSpendByFiscalYearID(priorFiscalYear.ID)

        If priorYearConversions Is Nothing OrElse priorYearConversions.Count <= 0 Then
            Me.PriorYearSpendForwardAmount = 0
            Exit Sub
        End If

        ' Record 0 is enough because OnSave writes the same total into both records of a pair.
        Me.PriorYearSpendForwardAmount = priorYearConversions(0).CalculatedAmount

    End Sub


    Private Sub OnFiscalyearChanged()
        PageIsDirty = False
        ClearAllValidationErrors()
        ' The fields are zeroed before the setters so the setters see no change. The setters then
        ' refresh the total, the cap and the validation for the cleared state.
        m_NSAActualConversion = 0
        m_MISActualConversion = 0
        m_ReportOnFNS = False
        NSAActualConversion = 0
        MISActualConversion = 0
        IsPriorApprovalReceived = False
        ReportonFNS = False
        ' Dropping the comment view model makes the lazy getter rebuild it from the new year's
        ' first record once Initialize raises its change notification.
        m_ThreadedCommentsVM = Nothing
        m_YearEndConversion = Nothing
        Initialize()
    End Sub

    Private Sub NotifyThreadedCommentsUpdated(commentItem As CommentItem)
        ' Unsaved comment edits mark the whole page dirty so that leaving the page can warn about
        ' them.
        If Not m_ThreadedCommentsVM Is Nothing AndAlso m_ThreadedCommentsVM.PageIsDirty Then
            PageIsDirty = True
        End If
    End Sub

    Public Overrides Property PageIsDirty() As Boolean
        Get
            ' Reading this builds the comment view model if it does not exist yet, so dirtiness
            ' covers both the form fields and the comments.
            Return MyBase.PageIsDirty OrElse ThreadedCommentsVM.PageIsDirty
        End Get
        Set(ByVal value As Boolean)
            MyBase.PageIsDirty = value
        End Set
    End Property
    Public Sub OnSave(e As Object)
        ClearAllValidationErrors()
        '#Region "Pre-Save Validations"
        '    Invoke CheckPreSaveValidation to address pre-save validations specific to this ViewModel

        '#End Region
        CheckPreSaveValidation()

        ' Checked on every save, because the year's close status can change while the page is
        ' open.
        m_IsCurrentFYclosed = YearEndClose.IsFiscalYearClosed(m_FundSelector.SelectedFiscalYear.ID, AppUser.GetStateAgencyID)

        If Not m_IsCurrentFYclosed Then
            AddValidationError("FundSelector", StringTable.Finance.SpendForwardAndBackSpendMessages.InformationalMessages.ForwardSpendNotPossible, MessageType.Erratum)

        End If

        If IsValid Then
            PageIsDirty = False
            IsValidationErrorSummaryVisible = False

            ' An existing pair is updated in place; otherwise a new forward spend is created.
            If (Not m_StateAccYearEndConversion Is Nothing) AndAlso (m_StateAccYearEndConversion.Count() <> 0) Then

                Dim NSAtransaction As StateAccountingTransaction
                Dim MISTransaction As StateAccountingTransaction

                ' Each conversion moves money out of a "from" transaction and into a "to"
                ' transaction. For example, NSA 1,200 saves as −1,200 on the from side and +1,200
                ' on the to side.
                With m_NSATransaction

                    .TransactionAmount = -1 * m_NSAActualConversion
                    .TransactionDateTime = TormevoDateTime.Now
                    .StateAgencyID = AppUser.GetStateAgencyID
                End With

                m_NSATransaction.SaveTransaction()

                ' The "to" side is fetched fresh by ID, because only the "from" transactions are
                ' kept in fields.
                NSAtransaction = StateAccountingTransaction.GetStateAccountingTransactionByID(m_StateAccYearEndConversion(0).StateAccountingTransactionToID)

                With NSAtransaction
                    .TransactionAmount = m_NSAActualConversion
                    .TransactionDateTime = TormevoDateTime.Now
                    .StateAgencyID = AppUser.GetStateAgencyID
                End With

                NSAtransaction.SaveTransaction()

                ' The MIS pair follows the same sign rule. When approval is off, the amount is
                ' zero, so both sides become zero.
                With m_MISTransaction
                    .TransactionDateTime = TormevoDateTime.Now
                    .TransactionAmount = -1 * m_MISActualConversion
                    .StateAgencyID = AppUser.GetStateAgencyID
                End With
                m_MISTransaction.SaveTransaction()

                MISTransaction = StateAccountingTransaction.GetStateAccountingTransactionByID(m_StateAccYearEndConversion(1).StateAccountingTransactionToID)

                With MISTransaction
                    .TransactionDateTime = TormevoDateTime.Now
                    .TransactionAmount = m_MISActualConversion
                    .StateAgencyID = AppUser.GetStateAgencyID
                End With

                MISTransaction.SaveTransaction()

                ' save forward spend transaction
                With m_StateAccYearEndConversion(0)
                    ' Both records receive the combined total, which
                    ' GetPriorYearSpendForwardAmount later reads from record 0.
                    .CalculatedAmount = TotalConversionAmount
                    .ConversionByAppUserID = AppUser.LoggedInUser.ID
                    .ConversionDateTime = TormevoDateTime.Now
                    .ReportOn798 = ReportonFNS
                    .IsBackSpend = False
                End With

                ' The comment thread is saved only when it has edits. Its ID is copied onto the
                ' record only when that save succeeds.
                If Me.ThreadedCommentsVM.PageIsDirty Then
                    'save the comment thread
                    If Me.ThreadedCommentsVM.SaveCommentThread(False) Then
                        'set the comment thread id
                        m_StateAccYearEndConversion(0).CommentThreadID = Me.ThreadedCommentsVM.CommentThreadID
                    End If
                End If

                ' Scanned documents are stored on record 0 only, the same record the scan and view
                ' dialogs use.
                If Not m_StateAccYearEndConversion(0).ScannedDocuments Is Nothing AndAlso m_StateAccYearEndConversion(0).ScannedDocuments.Count <> 0 Then
                    Services.FileService.Current.SaveFiles(Of YearEndConversionToScannedDocument)(m_StateAccYearEndConversion(0).ScannedDocuments)
                End If

                StateAccountingYearEndConversion.UpdateStateAccYearEndConversion(m_StateAccYearEndConversion(0))

                With m_StateAccYearEndConversion(1)
                    .CalculatedAmount = TotalConversionAmount
                    .ConversionByAppUserID = AppUser.LoggedInUser.ID
                    .ConversionDateTime = TormevoDateTime.Now
                    .ReportOn798 = ReportonFNS
                    .CommentThreadID = m_ThreadedCommentsVM.CommentThreadID 'for NSA to MIS
                    .IsBackSpend = False
                End With

                ' Record 1 copies the thread ID directly. A second save attempt happens only if
                ' the comment view model still reports edits.
                If Me.ThreadedCommentsVM.PageIsDirty Then
                    'save the comment thread
                    If Me.ThreadedCommentsVM.SaveCommentThread(False) Then
                        'set the comment thread id
                        m_StateAccYearEndConversion(1).CommentThreadID = Me.ThreadedCommentsVM.CommentThreadID
                    End If
                End If

                StateAccountingYearEndConversion.UpdateStateAccYearEndConversion(m_StateAccYearEndConversion(1))
            Else
                ' The thread is saved first so that its ID can be passed to the new records.
                ThreadedCommentsVM.SaveCommentThread(False)
                Dim spendforwardhelperclass As New SpendForwardOrBackSpendHelperClass()
                With spendforwardhelperclass
                    .NSAActualConversion = NSAActualConversion
                    .MISActualConversion = MISActualConversion
                    .TotalConversion = TotalConversionAmount
                    .FiscalYear = Me.FundSelector.SelectedFiscalYear
                    .CommentThreadID = Me.ThreadedCommentsVM.CommentThreadID
                    .ExpenseRevenuecategoryID = ExpenseRevenueCategoriesEnum.NSA
                    .ReportonFNS = Me.ReportonFNS
                    .StateAgencyID = AppUser.GetStateAgencyID
                    .ConversionByAppUserID = AppUser.LoggedInUser.ID
                    .FundID = m_NSAFundID
                    ' Documents scanned before the first save are stored first and then attached
                    ' to the new forward spend.
                    If Not m_YearEndConversion Is Nothing Then
                        Services.FileService.Current.SaveFiles(Of YearEndConversionToScannedDocument)(m_YearEndConversion.ScannedDocuments)
                        .ScannedDocuments = m_YearEndConversion.ScannedDocuments
                    End If

                    ' The IDs of the newly created records are kept here, and the saved records
                    ' are then read back so a later save updates them.
                    Me.StateAccountingYearEndConversionIDs = StateAccountingYearEndConversion.SaveForwardSpend(spendforwardhelperclass)
                End With

                ' Reloading the records and their "from" transactions makes the next save take the
                ' update path instead of creating another pair.
                m_StateAccYearEndConversion = StateAccountingYearEndConversion.GetForwardSpendByFiscalYearID(m_FundSelector.SelectedFiscalYear.ID)
                If Not m_StateAccYearEndConversion Is Nothing AndAlso m_StateAccYearEndConversion.Count > 0 Then
                    m_NSATransaction = StateAccountingTransaction.GetStateAccountingTransactionByID(m_StateAccYearEndConversion(0).StateAccountingTransactionFromID)
                    m_MISTransaction = StateAccountingTransaction.GetStateAccountingTransactionByID(m_StateAccYearEndConversion(1).StateAccountingTransactionFromID)
                End If

            End If

            ' The success message names the selected fiscal year.
            PostStatusMessage(String.Format(StringTable.Finance.SpendForwardAndBackSpendMessages.InformationalMessages.ForwardSpendSaveSuccess, Me.FundSelector.SelectedFiscalYear.Description), StatusMessageTypeEnum.Informational)

        Else ' validation failed. Tell AppView to display validation summary
            IsValidationErrorSummaryVisible = True
        End If

    End Sub

    Private Sub OnOkButtonPressed(Param As MessageBoxButtonPressedEventArgs)
        ShowPopup = False
    End Sub

    Public Sub OnCancel(e As Object)
        ' Cancel only publishes a navigate-back event with no payload and saves nothing.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub


    '#End Region

    Public Overrides Sub CheckPreSaveValidation()
        ' pre-save validation
        If Not HasBeenValidated("MaxAllowedConversionAmount") Then
            ' Runs any check that has not already been triggered by an edit, so a save with
            ' untouched fields is still validated.
            Validate("MaxAllowedConversionAmount")
        End If
        If Not HasBeenValidated("TotalConversionAmount") Then
            Validate("TotalConversionAmount")
        End If
        ' Assigning the current value reruns the setter, which revalidates and recomputes the
        ' total without marking the page dirty.
        If Not HasBeenValidated("NSAActualConversion") Then

            NSAActualConversion = m_NSAActualConversion
        End If

        If Not HasBeenValidated("MISActualConversion") Then

            MISActualConversion = m_MISActualConversion
        End If
    End Sub

    Public Sub Validate(propertyName As String)
        ClearValidationErrors(propertyName)

        If String.Equals(propertyName, "NSAActualConversion") Then

            ' A negative NSA amount is rejected. Zero is allowed.
            If NSAActualConversion < 0 Then

                AddValidationError(propertyName, StringTable.Finance.SpendForwardAndBackSpendMessages.ValidationErrorMessages.NSAConversion, MessageType.Erratum)
            End If

        ElseIf String.Equals(propertyName, "MISActualConversion") Then

            ' MIS limits apply only with prior approval. Without it the setter forces MIS to zero,
            ' so no check is needed.
            If IsPriorApprovalReceived Then

                If MISActualConversion = 0 Then

                    AddValidationError(propertyName, StringTable.Finance.SpendForwardAndBackSpendMessages.ValidationErrorMessages.ZeroMISActualConversion, MessageType.Erratum)
                End If
                If MISActualConversion > MISMaxConversion Then

                    AddValidationError(propertyName, "MIS " & StringTable.Finance.SpendForwardAndBackSpendMessages.ValidationErrorMessages.ActualConversion, MessageType.Erratum)
                End If
            End If

        ElseIf String.Equals(propertyName, "TotalConversionAmount") Then

            ' For example, an NSA cap of 50,000 without approval rejects a total of 50,001.
            If TotalConversionAmount > MaxAllowedConversionAmount Then

                AddValidationError(propertyName, StringTable.Finance.SpendForwardAndBackSpendMessages.ValidationErrorMessages.InvalidTotalConversionAmount, MessageType.Erratum)

            End If
        ElseIf String.Equals(propertyName, "MaxAllowedConversionAmount") Then
            ' A cap of zero, for example from a year with no grant allocation, blocks any save.
            If MaxAllowedConversionAmount = 0 Then

                AddValidationError(propertyName, StringTable.Finance.SpendForwardAndBackSpendMessages.ValidationErrorMessages.MaxAllowedConversionAmount, MessageType.Erratum)
            End If

        End If
    End Sub

End Class
