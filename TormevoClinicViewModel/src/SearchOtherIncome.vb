' Lists income pre-transactions from the last two years for the agency chosen in an embedded
' FundSelector, and wraps each one in a TransactionHelper for display. Initialize builds the
' selector with its fiscal-year and fund pickers hidden. It then sets IsOtherIncome, which
' triggers the first load, and subscribes to FundSelectorChanged so later agency changes reload
' the list. Page_Load reruns Initialize on every PageLoaded after the first, rebuilding the
' selector and level descriptions. Commands navigate to ManageOtherIncome for a new entry or for
' the selected transaction, or navigate back.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model
Imports Tormevo.Framework.DBConstants
Imports Tormevo.Model.CurrentApplication
Imports Tormevo.Common.Interfaces
Imports Tormevo.Framework.Logging
Imports System.Windows.Input

Public Class SearchOtherIncome : Inherits ViewModelBase

#Region "Private data"

    Private m_IsReserve As Boolean
    ''' <summary>
    ''' Stays True until the first PageLoaded, so the first load skips Initialize, which the
    ''' constructor has already run.
    ''' </summary>
    Private m_DidConstructorJustFire As Boolean = True
    Private m_IsEncumbrance As Boolean
    Private m_IsOtherIncome As Boolean
    Private m_ShowAllTransactions As Boolean
    Private m_TransactionsforEncumbrancesorReserves As New Collections.ObjectModel.ObservableCollection(Of TransactionHelper)
    Private m_TransactionsforOtherIncomes As New Collections.ObjectModel.ObservableCollection(Of TransactionHelper)
    Private m_FundSelection As FundSelector
    Private m_IsEncumbranceorReserveVisible As Boolean
    Private m_FiscalYearStartDate As Date
    Private m_FiscalYearEndDate As Date
    Private m_FiscalYearToDate As Date
    Private m_IsOtherIncomeSelected As Boolean
    Private m_SelectedTransaction As SearchOtherIncome.TransactionHelper
    Private m_Level1Description As String
    Private m_Level2Description As String
    Private m_Level3Description As String
    Private m_Level4Description As String

#End Region

#Region "Constructor"

    Public Sub New()
        'Do all setting here since this Constructor only fires once
        'If data needs to be loaded after this Constructor, then use  
        'Page_Load Routine to gather data
        Initialize()
    End Sub

    ''' <summary>
    ''' Order matters: FundSelection must exist before IsOtherIncome is set, because that setter
    ''' reads FundSelection.SelectedAgency while loading transactions.
    ''' </summary>
    Public Sub Initialize()
        HelpLink = Help.View_Other_Program_Income

        LoadLevelInfoDescription()

        'Instantiate FundSelection object/control and its SelectFund event
        FundSelection = New FundSelector(FunctionTypes.ManageOtherIncome)
        FundSelection.FiscalYearSelectionVisible = False
        FundSelection.FundSelectionVisible = False
        ' This assignment performs the initial load for whatever agency the new FundSelector has
        ' selected.
        IsOtherIncome = True
        IsOtherIncomeSelected = True
        ' Subscribed after the initial load; from then on each agency change reloads the list.
        AddHandler FundSelection.FundSelectorChanged, AddressOf SelectedAgencyChanged

    End Sub

#End Region

#Region "Properties "

    ''' <summary>
    ''' Level1 through Level4 descriptions all return Nothing for an empty string, so the view sees
    ''' the same value for empty and missing.
    ''' </summary>
    Public ReadOnly Property Level1Description As String
        Get
            If Not String.IsNullOrEmpty(m_Level1Description) Then
                Return m_Level1Description
            End If
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Level2Description As String
        Get
            If Not String.IsNullOrEmpty(m_Level2Description) Then
                Return m_Level2Description
            End If
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Level3Description As String
        Get
            If Not String.IsNullOrEmpty(m_Level3Description) Then
                Return m_Level3Description
            End If
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Level4Description As String
        Get
            If Not String.IsNullOrEmpty(m_Level4Description) Then
                Return m_Level4Description
            End If
            Return Nothing
        End Get
    End Property

    Public Property IsOtherIncomeSelected As Boolean
        Get
            Return m_IsOtherIncomeSelected
        End Get
        Set(ByVal value As Boolean)
            m_IsOtherIncomeSelected = value
            RaisePropertyChanged("IsOtherIncomeSelected")
        End Set
    End Property

    ''' <summary>
    ''' The fiscal-year date setters store values without raising change notification.
    ''' </summary>
    Public Property FiscalYearStartDate As Date
        Get
            Return m_FiscalYearStartDate
        End Get
        Set(ByVal value As Date)
            m_FiscalYearStartDate = value
        End Set
    End Property

    Public Property FiscalYearEndDate As Date
        Get
            Return m_FiscalYearEndDate
        End Get
        Set(ByVal value As Date)
            m_FiscalYearEndDate = value
        End Set
    End Property

    Public Property FiscalYearToDate As Date
        Get
            Return m_FiscalYearToDate
        End Get
        Set(ByVal value As Date)
            m_FiscalYearToDate = value
        End Set
    End Property

    ''' <summary>
    ''' Every assignment, even of an unchanged value, mirrors the value into IsOtherIncomeSelected
    ''' and reloads the transactions before notifying.
    ''' </summary>
    Public Property IsOtherIncome As Boolean
        Get
            Return m_IsOtherIncome
        End Get
        Set(ByVal value As Boolean)
            m_IsOtherIncome = value

            If m_IsOtherIncome = True Then
                IsOtherIncomeSelected = True
            Else
                IsOtherIncomeSelected = False
            End If
            GetAllTransactionsforOtherIncomes()
            RaisePropertyChanged("IsOtherIncome")
        End Set
    End Property

    Public Property FundSelection As FundSelector
        Get
            Return m_FundSelection
        End Get
        Set(ByVal value As FundSelector)
            m_FundSelection = value

        End Set
    End Property

    ''' <summary>
    ''' Stores the value and notifies only; it does not reload or filter the list.
    ''' </summary>
    Public Property ShowAllTransactions As Boolean
        Get
            Return m_ShowAllTransactions
        End Get
        Set(ByVal value As Boolean)
            m_ShowAllTransactions = value

            If m_ShowAllTransactions = True Then
            End If
            RaisePropertyChanged("ShowAllTransactions")
        End Set
    End Property

    ''' <summary>
    ''' The loader mutates the existing collection with Clear/Add, which the ObservableCollection
    ''' reports itself; replacing the whole collection notifies through this setter.
    ''' </summary>
    Public Property TransactionsforOtherIncomes As Collections.ObjectModel.ObservableCollection(Of SearchOtherIncome.TransactionHelper)
        Get
            Return m_TransactionsforOtherIncomes
        End Get
        Set(ByVal value As Collections.ObjectModel.ObservableCollection(Of SearchOtherIncome.TransactionHelper))
            m_TransactionsforOtherIncomes = value
            RaisePropertyChanged("TransactionsforOtherIncomes")
        End Set
    End Property

    ''' <summary>
    ''' No change notification is raised; OnTransactionDetails reads this value when the details
    ''' command runs.
    ''' </summary>
    Public Property SelectedTransaction As TransactionHelper
        Get
            Return m_SelectedTransaction
        End Get
        Set(ByVal value As SearchOtherIncome.TransactionHelper)
            m_SelectedTransaction = value
        End Set
    End Property

#End Region

#Region "Page Load"

    ''' <summary>
    ''' The constructor already ran Initialize, so only later page loads reinitialize. Each rerun
    ''' creates a new FundSelector and reloads the data.
    ''' </summary>
    Public Sub Page_Load() Handles Me.PageLoaded

        'This will make sure this routines is not called
        'the first time around + the Constructor will do 
        'the initialization on the page
        If Not m_DidConstructorJustFire Then
            Initialize()
        End If
        m_DidConstructorJustFire = False

    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Copies the four level descriptions from the first LevelDescription record that the model
    ''' returns.
    ''' </summary>
    Private Sub LoadLevelInfoDescription()

        Dim levelInfo As LevelDescription = LevelDescription.GetFirstLevelDescription(False)

        m_Level1Description = levelInfo.Level1Description
        m_Level2Description = levelInfo.Level2Description
        m_Level3Description = levelInfo.Level3Description
        m_Level4Description = levelInfo.Level4Description
    End Sub

    ''' <summary>
    ''' Chooses the level-1 accounting standard by agency type: LCA for Local and ACF for State. It
    ''' queries income pre-transactions in a window from two years before today up to today. Results
    ''' replace the collection contents. An empty or Nothing result clears the list and posts a "no
    ''' results" status. Any other agency type leaves the list untouched and posts nothing.
    ''' </summary>
    Private Sub GetAllTransactionsforOtherIncomes()
        If FundSelection.SelectedAgency.AgencyType = FundSelector.Agency.AgencyTypeEnum.Local Then
            Dim pretransaction = StateAccountingPreTransaction.GetTransactionsByDate(StateAccountingPreTransaction.AccountingPreTransactionCategory.Income, AccountingStdLevel1.LCA, FundSelection.SelectedAgency.ID, TormevoDate.Today.AddYears(-2), TormevoDate.Today)
            If pretransaction IsNot Nothing And pretransaction.Count <> 0 Then
                ' Cleared before filling so rows from a previously selected agency do not remain.
                TransactionsforOtherIncomes.Clear()
                For Each Transaction In pretransaction
                    Dim TransactionHelperObject As New TransactionHelper(Transaction)
                    TransactionsforOtherIncomes.Add(TransactionHelperObject)
                Next
            Else
                PostStatusMessage(StringTable.Finance.OtherIncome.InformationMessages.NoResultFound, StatusMessageTypeEnum.Informational)
                TransactionsforOtherIncomes.Clear()
            End If

        ElseIf FundSelection.SelectedAgency.AgencyType = FundSelector.Agency.AgencyTypeEnum.State Then

            ' Same flow as the Local branch, differing only in the ACF standard.
            Dim pretransaction = StateAccountingPreTransaction.GetTransactionsByDate(StateAccountingPreTransaction.AccountingPreTransactionCategory.Income, AccountingStdLevel1.ACF, FundSelection.SelectedAgency.ID, TormevoDate.Today.AddYears(-2), TormevoDate.Today)
            If pretransaction IsNot Nothing And pretransaction.Count <> 0 Then
                TransactionsforOtherIncomes.Clear()
                For Each Transaction In pretransaction
                    Dim TransactionHelperObject As New TransactionHelper(Transaction)
                    TransactionsforOtherIncomes.Add(TransactionHelperObject)
                Next
            Else
                PostStatusMessage(StringTable.Finance.OtherIncome.InformationMessages.NoResultFound, StatusMessageTypeEnum.Informational)
                TransactionsforOtherIncomes.Clear()
            End If
        End If
    End Sub

    Private Sub OnNew(ByVal Obj As Object)
        ' Publishes only the view name, so ManageOtherIncome opens without a prebuilt view model,
        ' unlike the details navigation.
        EventAggregatorservice.EventService.GetEvent(Of ParticipantServicesNavigateEvent).Publish("ManageOtherIncome")
    End Sub

    Private Sub OnCancel(ByVal Param As Object)
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    Private Sub SelectedAgencyChanged()
        GetAllTransactionsforOtherIncomes()
    End Sub

    ''' <summary>
    ''' Builds a ManageOtherIncome view model around the selected helper and navigates with it in
    ''' the payload; with no selection it does nothing.
    ''' </summary>
    Private Sub OnTransactionDetails(ByVal Obj As Object)
        If Me.SelectedTransaction IsNot Nothing Then
            Dim vm As New ManageOtherIncome(Me.SelectedTransaction)
            EventAggregatorservice.EventService.GetEvent(Of ParticipantServicesNavigateEvent).Publish(New NavMgrNavigationPayload With {.View = "ManageOtherIncome", .ViewModel = vm})
        Else
            Return
        End If
    End Sub

#End Region

#Region "Property and Commands"

    Public ReadOnly Property OnNewCommand() As ICommand
        Get
            ' Enabled only while the security manager grants update access to ManageOtherIncome.
            Return New RelayCommand(AddressOf OnNew, AddressOf OnNew_CanExecute)
        End Get
    End Property

    Private Overloads Function OnNew_CanExecute(ByVal sender As Object) As Boolean
        Return CurrentApplication.SecurityManager.HasUpdateAccess(FunctionTypes.ManageOtherIncome, True)
    End Function

    Public ReadOnly Property OnCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Public ReadOnly Property OnTransactionDetailsCommand() As ICommand
        Get
            ' Requires only access, not update access, to ManageOtherIncome, so users who can view
            ' but not edit can still open details.
            Return New RelayCommand(AddressOf OnTransactionDetails, Function() CurrentApplication.SecurityManager.HasAccess(FunctionTypes.ManageOtherIncome, True))
        End Get
    End Property

#End Region

#Region "Helper Classes"

    ''' <summary>
    ''' Wraps one StateAccountingPreTransaction, and every displayed value is read from it, or
    ''' looked up through it, on each get.
    ''' </summary>
    Public Class TransactionHelper : Inherits ViewModelBase
        Private m_Name As String
        Private m_Amount As Decimal
        Private m_Fund As String
        Private m_AlertDate As Date
        Private m_DateEntered As Date
        Private m_DatePlanned As Date
        Private m_DateReconciliated As Date
        Private m_PreTransaction As StateAccountingPreTransaction

        Public Sub New(ByVal PreTransaction As Tormevo.Model.StateAccountingPreTransaction)

            m_PreTransaction = PreTransaction

        End Sub

        Public ReadOnly Property Pretransaction As StateAccountingPreTransaction
            Get
                Return m_PreTransaction
            End Get
        End Property

        Public ReadOnly Property AccountingPreTransactionCategory As Integer
            Get
                Return m_PreTransaction.AccountingPreTransactionCategoryID
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return m_PreTransaction.Name
            End Get
        End Property

        Public ReadOnly Property Amount As Decimal
            Get
                Return m_PreTransaction.Amount
            End Get
        End Property

        Public ReadOnly Property AlertDate As String
            Get
                If m_PreTransaction.AlertDate.HasValue = True Then
                    ' The month and day have no leading zeros, and with no provider given each
                    ' slash becomes the current culture's date separator; March 7 gives "3/7"
                    ' followed by the four-digit year.
                    Return String.Format("{0:M/d/yyyy}", m_PreTransaction.AlertDate.Value)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' DatePlanned and DateEntered both come from StartDate; DateEntered only exposes it as
        ''' nullable.
        ''' </summary>
        Public ReadOnly Property DatePlanned As Date
            Get
                Return m_PreTransaction.StartDate
            End Get
        End Property

        Public ReadOnly Property Fund As String
            Get
                ' Looks up the fund by LevelInfoID on every get.
                Dim m As Tormevo.Model.Fund = Tormevo.Model.Fund.GetFundByLevelInfoID(m_PreTransaction.LevelInfoID)
                Return m.Name
            End Get
        End Property

        Public ReadOnly Property DateEntered As DateTime?
            Get
                Return m_PreTransaction.StartDate
            End Get
        End Property

        Public ReadOnly Property DateReconciled As DateTime?
            Get
                ' Returns Nothing when the pre-transaction has no reconciled date.
                Dim d As DateTime?
                If m_PreTransaction.ReconciledDateTime.HasValue = True Then
                    d = m_PreTransaction.ReconciledDateTime.Value
                Else
                    d = Nothing
                End If
                Return d
            End Get

        End Property

        Public ReadOnly Property Level1 As String
            Get
                ' Each of Level1 to Level4 looks up the LevelInfo on every get and returns Nothing
                ' when that level is not set.
                Dim l As LevelInfo = LevelInfo.GetLevelInfoByID(m_PreTransaction.LevelInfoID)
                Return If(l.Level1 Is Nothing, Nothing, l.Level1.Name)
            End Get
        End Property

        Public ReadOnly Property Level2 As String
            Get
                Dim l As LevelInfo = LevelInfo.GetLevelInfoByID(m_PreTransaction.LevelInfoID)
                Return If(l.Level2 Is Nothing, Nothing, l.Level2.Name)
            End Get
        End Property

        Public ReadOnly Property Level3 As String
            Get
                Dim l As LevelInfo = LevelInfo.GetLevelInfoByID(m_PreTransaction.LevelInfoID)
                Return If(l.Level3 Is Nothing, Nothing, l.Level3.Name)
            End Get
        End Property

        Public ReadOnly Property Level4 As String
            Get
                Dim l As LevelInfo = LevelInfo.GetLevelInfoByID(m_PreTransaction.LevelInfoID)
                Return If(l.Level4 Is Nothing, Nothing, l.Level4.Name)
            End Get
        End Property

    End Class

#End Region

End Class
