' Builds a year-end closing screen for one fiscal year by gathering unallocated state-accounting
' transactions by category, along with per-fund allocation, spending, encumbrance and food
' obligation figures, into two lists the view binds to. Both constructors reach the same
' Initialize path once the fiscal year is known. One closes a given year with closing enabled, and
' the other reviews an existing YearEndClose record, filling audit details and disabling closing.
' Commands save the close and navigate back, cancel, or navigate to back-spend and carry-forward
' screens. Initialize appends to the lists without clearing them, so each call adds another set of
' rows.
Imports System.Windows.Input
Imports Tormevo.Model
Public Class YearEndClosing
    Inherits ViewModelBase


#Region "Class Variables"
    Private m_FundSelector As FundSelector
    Private m_FundDetails As New List(Of YearEndClosingHelper)
    Private m_UnallocatedTransactionsDetails As New List(Of YearEndUnallocatedTransactionHelper)
    Private m_FiscalYear As FiscalYear
    ''' <summary>
    ''' Filled in and saved by OnCloseFiscalYear; after saving, its ID is replaced by the value Save
    ''' returns.
    ''' </summary>
    Private m_YearEndClose As New YearEndClose

    ''' <summary>
    ''' Backing field for CloseEnabled, whose setter raises change notification so the view can
    ''' enable or disable closing.
    ''' </summary>
    Private m_CloseEnabled As Boolean
#End Region

#Region "Constructors"
    ''' <summary>
    ''' The fiscal year must be stored before Initialize, because both calculations read its ID and
    ''' its start and end dates.
    ''' </summary>
    Public Sub New(ByVal _FiscalYear As FiscalYear)
        m_FiscalYear = _FiscalYear
        CloseEnabled = True
        Initialize()
        HelpLink = Help.Close_a_Month_Year_WIC
    End Sub

    ''' <summary>
    ''' When the record is Nothing, no fiscal year is loaded, both lists stay empty, CloseEnabled
    ''' keeps its default False, FederalFiscalYear returns Nothing and OnCloseFiscalYear does
    ''' nothing.
    ''' </summary>
    Public Sub New(ByVal YearEndClose As YearEndClose)
        If YearEndClose IsNot Nothing Then
            m_FiscalYear = FiscalYear.GetByID(YearEndClose.FiscalYearID)
            InitializeAuditDetails(m_FiscalYear)
            CloseEnabled = False
            Initialize()
        End If
        HelpLink = Help.Close_a_Month_Year_WIC
    End Sub

    ''' <summary>
    ''' Audit values come from the fiscal year itself, not from the YearEndClose record passed to
    ''' the constructor.
    ''' </summary>
    Private Sub InitializeAuditDetails(ByVal FiscalYear As FiscalYear)
        AuditDetailsVM = New AuditDetails()
        AuditDetailsVM.CreatedDate = FiscalYear.CreatedDate
        AuditDetailsVM.CreatedByUser = FiscalYear.CreatedBy
        AuditDetailsVM.LastModifiedDate = FiscalYear.LastModifiedDate
        AuditDetailsVM.LastModifiedByUser = FiscalYear.LastModifiedBy
    End Sub
#End Region

    Public Sub Initialize()
        CalculateUnallocatedTransactionsTotal()
        CalculateFundTotals()
    End Sub

#Region "Calculations"

    ''' <summary>
    ''' Queries three categories in a fixed order: StateWarrant, USDA, then TransferOut. Each
    ''' non-empty result becomes one row labelled with the enum name, so the list ends up with zero
    ''' to three rows. A result that is Nothing or has no items adds no row.
    ''' </summary>
    Private Sub CalculateUnallocatedTransactionsTotal()
        Dim LocalUnallocatedTransaction = StateAccountingUnallocatedTransaction.GetUnallocatedTransactionsByFiscalYear(StateAccountingPreTransaction.AccountingPreTransactionCategory.StateWarrant, m_FiscalYear)
        If LocalUnallocatedTransaction IsNot Nothing AndAlso LocalUnallocatedTransaction.Count <> 0 Then
            Dim UnallocatedType = New YearEndUnallocatedTransactionHelper(LocalUnallocatedTransaction)
            UnallocatedType.Type = StateAccountingPreTransaction.AccountingPreTransactionCategory.StateWarrant.ToString
            UnallocatedTransactionsDetails.Add(UnallocatedType)
        End If

        Dim USDATransactions = StateAccountingUnallocatedTransaction.GetUnallocatedTransactionsByFiscalYear(StateAccountingPreTransaction.AccountingPreTransactionCategory.USDA, m_FiscalYear)
        If USDATransactions IsNot Nothing AndAlso USDATransactions.Count <> 0 Then
            Dim UnallocatedType = New YearEndUnallocatedTransactionHelper(USDATransactions)
            UnallocatedType.Type = StateAccountingPreTransaction.AccountingPreTransactionCategory.USDA.ToString
            UnallocatedTransactionsDetails.Add(UnallocatedType)
        End If

        ' Although the variable is named for reimbursements, the row is labelled with the
        ' TransferOut enum name.
        Dim ReimbursementTransactions = StateAccountingUnallocatedTransaction.GetUnallocatedTransactionsByFiscalYear(StateAccountingPreTransaction.AccountingPreTransactionCategory.TransferOut, m_FiscalYear)
        If ReimbursementTransactions IsNot Nothing AndAlso ReimbursementTransactions.Count <> 0 Then
            Dim UnallocatedType = New YearEndUnallocatedTransactionHelper(ReimbursementTransactions)
            UnallocatedType.Type = StateAccountingPreTransaction.AccountingPreTransactionCategory.TransferOut.ToString
            UnallocatedTransactionsDetails.Add(UnallocatedType)
        End If
    End Sub

    ''' <summary>
    ''' Adds one row per fund, skipping any fund whose upper-cased name contains FARMER. A Nothing
    ''' or empty fund list leaves FundDetails unchanged.
    ''' </summary>
    Private Sub CalculateFundTotals()
        Dim funds As IList(Of Fund) = Fund.GetAllFunds()
        Dim StateAgencyID As Integer = AppUser.GetStateAgencyID()
        If funds IsNot Nothing AndAlso funds.Count <> 0 Then
            For Each CurrentFund As Fund In funds
                If Not CurrentFund.Name.ToUpper.Contains("FARMER") Then
                    Dim Allocations = GrantAllocation.GetFundAmountByFiscalYear(StateAgencyID, CurrentFund.ID, m_FiscalYear.ID)
                    Dim Encumbrances = StateAccountingPreTransaction.GetEncumbrancesByStateAgency(StateAgencyID, CurrentFund.ID, m_FiscalYear.StartDate, m_FiscalYear.EndDate)
                    ' Spending is the negated value of what the spending query returns. For
                    ' example, if the query returns -300 and allocations are 1000, Spending is 300
                    ' and Balance is 700.
                    Dim Spending As Decimal = Decimal.Negate(StateAccountingTransaction.GetSpendingByStateAgencyAndFund(StateAgencyID, CurrentFund.ID, m_FiscalYear.StartDate, m_FiscalYear.EndDate))
                    Dim Balance = Allocations - Spending

                    Dim TempFund = New YearEndClosingHelper()
                    With TempFund
                        .Name = CurrentFund.Name
                        .Balance = Balance
                        .Encumbrances = Encumbrances

                        ' Only funds whose upper-cased name starts with FOOD get Obligations; for
                        ' all other funds it stays Nothing. The value is the sum over every
                        ' participation month within the fiscal year's dates, so months of 200 and
                        ' 150 give 350.
                        If CurrentFund.Name.ToUpper.StartsWith("FOOD") Then
                            Dim Obligations As Decimal = 0
                            Dim participationMonths = ParticipationMonth.GetInRange(m_FiscalYear.StartDate, m_FiscalYear.EndDate)
                            For Each _ParticipationMonth As ParticipationMonth In participationMonths
                                Obligations += ObligationRedemptionPercentage.CalculateProbableFoodInstrumentObligation(StateAgencyID, _ParticipationMonth.ID, False)
                            Next
                            .Obligations = Obligations
                        End If
                    End With
                    FundDetails.Add(TempFund)
                End If
            Next
        End If
    End Sub

#End Region

#Region "Handlers"
    ''' <summary>
    ''' Navigates back without saving anything.
    ''' </summary>
    Private Sub OnCancel(ByVal Obj As Object)
        EventAggregatorService.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub

    ''' <summary>
    ''' Stamps the record with the fiscal year, the user's state agency, the logged-in user and the
    ''' current time, saves it, posts a status message and navigates back. Without a fiscal year,
    ''' none of this happens.
    ''' </summary>
    Private Sub OnCloseFiscalYear(ByVal Obj As Object)
        If m_FiscalYear IsNot Nothing Then
            m_YearEndClose.FiscalYearID = m_FiscalYear.ID

            m_YearEndClose.StateAgencyID = AppUser.GetStateAgencyID()
            m_YearEndClose.YearClosedByAppUserID = AppUser.LoggedInUser.ID
            m_YearEndClose.YearClosedOnDateTime = TormevoDateTime.Now


            '' Save
            m_YearEndClose.ID = m_YearEndClose.Save

            PostStatusMessage("Fiscal Year Saved Successfully", Events.StatusMessageTypeEnum.Informational)
            EventAggregatorService.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Requests navigation to the screen registered under this key; the same pattern is used for
    ''' carry-forward.
    ''' </summary>
    Private Sub OnBackSpend(ByVal Obj As Object)
        EventAggregatorService.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent)().Publish("PerformABackSpend")
    End Sub

    Private Sub OnCarryForward(ByVal Obj As Object)
        EventAggregatorService.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent)().Publish("PerformAForwardSpend")
    End Sub
#End Region

#Region "Properties"
    Public Property AuditDetailsVM As AuditDetails

    Public Property CloseEnabled As Boolean
        Get
            Return m_CloseEnabled
        End Get
        Set(value As Boolean)
            m_CloseEnabled = value
            RaisePropertyChanged("CloseEnabled")
        End Set
    End Property

    Public Property FundDetails As List(Of YearEndClosingHelper)
        Get
            Return m_FundDetails
        End Get
        Set(value As List(Of YearEndClosingHelper))
            m_FundDetails = value
        End Set
    End Property

    Public Property UnallocatedTransactionsDetails As List(Of YearEndUnallocatedTransactionHelper)
        Get
            Return m_UnallocatedTransactionsDetails
        End Get
        Set(value As List(Of YearEndUnallocatedTransactionHelper))
            m_UnallocatedTransactionsDetails = value
        End Set
    End Property
#End Region

#Region "Grid Items"

    Public ReadOnly Property FederalFiscalYear As String
        Get
            Return If(m_FiscalYear IsNot Nothing, m_FiscalYear.Description, Nothing)
        End Get
    End Property

    ''' <summary>
    ''' One grid row per fund. Its values are nullable so that Obligations can stay empty for funds
    ''' that are not food funds.
    ''' </summary>
    Public Class YearEndClosingHelper
        Inherits ViewModelBase

        Public Property Name As String
        Public Property Balance As Nullable(Of Decimal)
        Public Property Encumbrances As Nullable(Of Decimal)
        Public Property Obligations As Nullable(Of Decimal)

    End Class

    ''' <summary>
    ''' Wraps one category's transactions. Count and Total are recomputed from the list on every
    ''' read rather than stored.
    ''' </summary>
    Public Class YearEndUnallocatedTransactionHelper
        Inherits ViewModelBase

        Public Sub New(ByVal UnallocatedTransactions As List(Of StateAccountingUnallocatedTransaction))
            m_UnallocatedTransactions = UnallocatedTransactions
        End Sub

        Private m_UnallocatedTransactions As List(Of StateAccountingUnallocatedTransaction)
        Public Property Type As String

        Public ReadOnly Property Count As Integer
            Get
                Return m_UnallocatedTransactions.Count
            End Get
        End Property

        Public ReadOnly Property Total As Decimal
            Get
                ' Sums TransactionAmount across the wrapped list; an empty list would give 0, but
                ' this class only receives non-empty lists from
                ' CalculateUnallocatedTransactionsTotal.
                Return m_UnallocatedTransactions.Sum(Function(_UnallocatedTotal) _UnallocatedTotal.TransactionAmount)
            End Get
        End Property
    End Class
#End Region

#Region "Command Stuff"
    ''' <summary>
    ''' Each read builds a new RelayCommand whose CanExecute checks the Save_Year_End_Results
    ''' permission; carry-forward and close use the same check.
    ''' </summary>
    Public ReadOnly Property BackSpendCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnBackSpend, Function()
                                                               Return SecurityManager.HasAccess(SecurityActionConstants.Save_Year_End_Results)
                                                           End Function)
        End Get
    End Property

    Public ReadOnly Property CarryForwardCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCarryForward, Function()
                                                                  Return SecurityManager.HasAccess(SecurityActionConstants.Save_Year_End_Results)
                                                              End Function)
        End Get
    End Property

    Public ReadOnly Property OnCloseYearCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCloseFiscalYear, Function()
                                                                     Return SecurityManager.HasAccess(SecurityActionConstants.Save_Year_End_Results)
                                                                 End Function)
        End Get
    End Property
    ''' <summary>
    ''' No CanExecute predicate is passed here, unlike the other three commands, so cancel is not
    ''' gated by the permission check.
    ''' </summary>
    Public ReadOnly Property OnCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region
End Class
