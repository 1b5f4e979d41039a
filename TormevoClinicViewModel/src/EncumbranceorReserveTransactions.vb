' Lists the encumbrance, reserve and other-income pre-transactions of the agency chosen in a
' FundSelector, and sends the New, details, delete and cancel actions on to navigation events or
' to the record itself. Setting IsEncumbrance or IsReserve to True, or assigning IsOtherIncome any
' value, loads the matching list through StateAccountingPreTransaction.GetTransactionsByDate. Each
' loaded record is wrapped in a TransactionHelper for grid display. Encumbrances and reserves
' share one collection, and other income has its own. The selector's FundSelectorChanged event
' reloads whichever list the flags select. Deletion goes through a Yes/No message box whose
' callback acts on SelectedTransaction.
Imports Tormevo.Model
Imports Tormevo.ProxyService
Imports Tormevo.Clinic.ViewModel.Events
Imports System.Collections.ObjectModel

Public Class EncumbranceorReserveTransactions
    Inherits ViewModelBase

    ''' <summary>
    ''' Category flags set by the view or a constructor. Nothing here resets one flag when another
    ''' is set, so several can be True at once. SelectedAgencyChanged, OnNew and OnNew_CanExecute
    ''' handle that by checking the flags in a fixed order.
    ''' </summary>
    Private m_IsReserve As Boolean
    Private m_IsEncumbrance As Boolean
    Private m_IsOtherIncome As Boolean
    Private m_ShowAllTransactions As Boolean
    ''' <summary>
    ''' Shared list for both encumbrances and reserves. Each loader clears this instance and refills
    ''' it rather than replacing it, so bindings to the collection keep working.
    ''' </summary>
    Private m_TransactionsforEncumbrancesorReserves As New ObservableCollection(Of TransactionHelper)
    Private m_TransactionsforOtherIncomes As New ObservableCollection(Of TransactionHelper)
    Private m_FundSelection As FundSelector
    Private m_IsEncumbranceorReserveVisible As Boolean
    ''' <summary>
    ''' Fiscal-year bounds stored by the second constructor. The loaders take their date range from
    ''' FundSelection, not from these fields.
    ''' </summary>
    Private m_FiscalYearStartDate As DateTime
    Private m_FiscalYearEndDate As DateTime
    Private m_FiscalYearToDate As DateTime
    Private m_IsOtherIncomeSelected As Boolean
    ''' <summary>
    ''' Row that the delete callback and the details command act on. OnDelete sets it before the
    ''' message box opens so the later callback can find it.
    ''' </summary>
    Private m_SelectedTransaction As TransactionHelper
    ''' <summary>
    ''' Level captions, copied once from LevelDescription.GetFirstLevelDescription in each
    ''' constructor.
    ''' </summary>
    Private m_Level1Description As String
    Private m_Level2Description As String
    Private m_Level3Description As String
    Private m_Level4Description As String


    ''' <summary>
    ''' Standalone entry point. It builds its own selector with the fiscal-year picker shown and the
    ''' fund picker hidden, then starts in encumbrance mode. Setting IsEncumbrance loads the list at
    ''' once, so FundSelection must already exist and expose a SelectedAgency at that point. The
    ''' change handler is attached afterwards, so this first load comes only from the setter.
    ''' </summary>
    Sub New()
        MyBase.New()
        Call LoadLevelInfoDescription()
        HelpLink = Help.Manage_EncumbrancesReserves
        FundSelection = New FundSelector(Security.SecuredNodeEnum.AccessEncumbrancesReserves)
        FundSelection.FiscalYearSelectionVisible = True
        FundSelection.FundSelectionVisible = False
        IsEncumbrance = True
        AddHandler FundSelection.FundSelectorChanged, AddressOf SelectedAgencyChanged

    End Sub

    ''' <summary>
    ''' Entry point from another screen. It copies the caller's fiscal year and fiscal-year type
    ''' into a new selector and disables the fiscal-year picker, so this screen shows a year chosen
    ''' elsewhere. The category flag is set last, and its setter triggers the first load. A category
    ''' other than Reserve or Encumbrance sets no flag and loads nothing.
    ''' </summary>
    Sub New(ByVal FSelector As FundSelector, ByVal FiscalYearStartDate As DateTime, ByVal FiscalYearEndDate As DateTime, ByVal TransactionCategory As StateAccountingPreTransaction.AccountingPreTransactionCategory)
        MyBase.New()
        Call LoadLevelInfoDescription()
        HelpLink = Help.Manage_EncumbrancesReserves
        FundSelection = New FundSelector(Security.SecuredNodeEnum.AccessEncumbrancesReserves)
        FundSelection.FiscalYearSelectionVisible = True
        FundSelection.IsFiscalYearEnabled = False
        FundSelection.SelectedFiscalYear = FSelector.SelectedFiscalYear
        FundSelection.SelectedFiscalYearLabelvisible = True
        FundSelection.FundSelectionVisible = False
        FundSelection.FiscalYearTypesVisible = False
        FundSelection.SelectedFiscalYearType = FSelector.SelectedFiscalYearType
        Me.FiscalYearStartDate = FiscalYearStartDate
        Me.FiscalYearEndDate = FiscalYearEndDate
        AddHandler FundSelection.FundSelectorChanged, AddressOf SelectedAgencyChanged
        If TransactionCategory = StateAccountingPreTransaction.AccountingPreTransactionCategory.Reserve Then
            IsReserve = True
        ElseIf TransactionCategory = StateAccountingPreTransaction.AccountingPreTransactionCategory.Encumbrance Then
            IsEncumbrance = True
        End If
    End Sub

    ''' <summary>
    ''' An empty caption is returned as Nothing, so a blank description reads the same as one that
    ''' was never set. The other three level captions follow the same rule.
    ''' </summary>
    Public ReadOnly Property Level1Description As String
        Get
            If Not String.IsNullOrEmpty(m_Level1Description) Then
                Return m_Level1Description
            Else
                Return Nothing
            End If
        End Get
    End Property


    Public ReadOnly Property Level2Description As String
        Get
            If Not String.IsNullOrEmpty(m_Level2Description) Then
                Return m_Level2Description
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property Level3Description As String
        Get
            If Not String.IsNullOrEmpty(m_Level3Description) Then
                Return m_Level3Description
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property Level4Description As String
        Get
            If Not String.IsNullOrEmpty(m_Level4Description) Then
                Return m_Level4Description
            Else
                Return Nothing
            End If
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
    ''' None of the three fiscal-year date properties raises PropertyChanged, so bindings only see
    ''' the values present when they first read them.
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

    Public Property IsEncumbranceorReserveVisible As Boolean
        Get
            Return m_IsEncumbranceorReserveVisible
        End Get
        Set(ByVal value As Boolean)
            m_IsEncumbranceorReserveVisible = value
            RaisePropertyChanged("IsEncumbranceorReserveVisible")
        End Set
    End Property
    ''' <summary>
    ''' Copies the value into IsOtherIncomeSelected and reloads the other-income list on every
    ''' assignment, whether True or False. The load runs before this property's own change
    ''' notification is raised.
    ''' </summary>
    Public Property IsOtherIncome As Boolean
        Get
            Return m_IsOtherIncome
        End Get
        Set(ByVal value As Boolean)
            m_IsOtherIncome = value
            If m_IsOtherIncome Then
                IsOtherIncomeSelected = True
            Else
                IsOtherIncomeSelected = False
            End If
            GetAllTransactionsforOtherIncomes()
            RaisePropertyChanged("IsOtherIncome")
        End Set
    End Property

    ''' <summary>
    ''' Only the constructors attach SelectedAgencyChanged, and they attach it to the selector they
    ''' create. A selector assigned here later does not trigger reloads from this class.
    ''' </summary>
    Public Property FundSelection As FundSelector
        Get
            Return m_FundSelection
        End Get


        Set(ByVal value As FundSelector)
            m_FundSelection = value

        End Set
    End Property

    ''' <summary>
    ''' Setting True shows the encumbrance/reserve grid and reloads reserves into the shared
    ''' collection. Setting False only stores the flag; the list and IsEncumbranceorReserveVisible
    ''' stay as they were.
    ''' </summary>
    Public Property IsReserve As Boolean
        Get
            Return m_IsReserve
        End Get
        Set(ByVal value As Boolean)
            m_IsReserve = value
            If m_IsReserve Then
                IsEncumbranceorReserveVisible = True
                GetAllTransactionsForReserves()
            End If
            RaisePropertyChanged("IsReserve")
        End Set
    End Property

    ''' <summary>
    ''' Works like IsReserve but loads encumbrances. Whichever of the two flags was set True most
    ''' recently decides what the shared collection holds.
    ''' </summary>
    Public Property IsEncumbrance As Boolean
        Get
            Return m_IsEncumbrance
        End Get
        Set(ByVal value As Boolean)
            m_IsEncumbrance = value
            If m_IsEncumbrance Then
                IsEncumbranceorReserveVisible = True
                GetAllTransactionsForEncumbrances()
            End If
            RaisePropertyChanged("IsEncumbrance")
        End Set
    End Property

    Public Property ShowAllTransactions As Boolean
        Get
            Return m_ShowAllTransactions
        End Get
        Set(ByVal value As Boolean)
            m_ShowAllTransactions = value
            RaisePropertyChanged("ShowAllTransactions")
        End Set
    End Property

    ''' <summary>
    ''' Assigning a new collection raises a change notification. The loaders never assign one; they
    ''' clear and refill the current instance.
    ''' </summary>
    Public Property TransactionsforEncumbrancesorReserves As ObservableCollection(Of TransactionHelper)
        Get
            Return m_TransactionsforEncumbrancesorReserves
        End Get

        Set(ByVal value As ObservableCollection(Of TransactionHelper))
            m_TransactionsforEncumbrancesorReserves = value
            RaisePropertyChanged("TransactionsforEncumbrancesorReserves")
        End Set
    End Property

    Public Property TransactionsforOtherIncomes As ObservableCollection(Of TransactionHelper)
        Get
            Return m_TransactionsforOtherIncomes
        End Get

        Set(ByVal value As ObservableCollection(Of TransactionHelper))
            m_TransactionsforOtherIncomes = value
            RaisePropertyChanged("TransactionsforOtherIncomes")
        End Set
    End Property

    ''' <summary>
    ''' Raises no PropertyChanged, so assignments made in this class, such as the reset to Nothing
    ''' after a delete, are not announced to bindings.
    ''' </summary>
    Public Property SelectedTransaction As TransactionHelper
        Get
            Return m_SelectedTransaction
        End Get
        Set(ByVal value As TransactionHelper)
            m_SelectedTransaction = value
        End Set
    End Property


    ''' <summary>
    ''' Called first in both constructors. It reads the first level description record and keeps its
    ''' four captions for the column headers exposed above.
    ''' </summary>
    Private Sub LoadLevelInfoDescription()
        Dim LoadLevelDescription As LevelDescription = LevelDescription.GetFirstLevelDescription(True)
        m_Level1Description = LoadLevelDescription.Level1Description
        m_Level2Description = LoadLevelDescription.Level2Description
        m_Level3Description = LoadLevelDescription.Level3Description
        m_Level4Description = LoadLevelDescription.Level4Description

    End Sub


    ''' <summary>
    ''' Loads encumbrances for the selected agency over FundSelection's fiscal-year range. The two
    ''' branches differ only in the second argument: 1 for a Local agency and 0 for a State agency.
    ''' The first argument, 3, is what separates this loader from the reserve loader (2) and the
    ''' other-income loader (1). For example, a Local agency whose query returns four records ends
    ''' with exactly four TransactionHelper rows, and the earlier rows are gone. Any other agency
    ''' type leaves the list untouched and posts no message.
    ''' </summary>
    Private Sub GetAllTransactionsForEncumbrances()

        If FundSelection.SelectedAgency.AgencyType = FundSelector.Agency.AgencyTypeEnum.Local Then
            Dim TransactionsEncumbrances As List(Of StateAccountingPreTransaction) = StateAccountingPreTransaction.GetTransactionsByDate(3, 1, FundSelection.SelectedAgency.ID, FundSelection.FiscalYearStartDate, FundSelection.FiscalYearEndDate)

            ' A Nothing or empty result posts the no-result message and then clears the list. A
            ' non-empty result replaces the rows without any message.
            If TransactionsEncumbrances IsNot Nothing AndAlso TransactionsEncumbrances.Count <> 0 Then
                TransactionsforEncumbrancesorReserves.Clear()
                For Each T As StateAccountingPreTransaction In TransactionsEncumbrances
                    Dim TransactionlistRecord As New TransactionHelper(T)
                    TransactionsforEncumbrancesorReserves.Add(TransactionlistRecord)
                Next
            Else
                PostStatusMessage(StringTable.Finance.OtherIncome.InformationMessages.NoResultFound, StatusMessageTypeEnum.Informational)
                TransactionsforEncumbrancesorReserves.Clear()
            End If
        ElseIf FundSelection.SelectedAgency.AgencyType = FundSelector.Agency.AgencyTypeEnum.State Then
            Dim TransactionsEncumbrances As List(Of StateAccountingPreTransaction) = StateAccountingPreTransaction.GetTransactionsByDate(3, 0, FundSelection.SelectedAgency.ID, FundSelection.FiscalYearStartDate, FundSelection.FiscalYearEndDate)
            If TransactionsEncumbrances IsNot Nothing AndAlso TransactionsEncumbrances.Count <> 0 Then
                TransactionsforEncumbrancesorReserves.Clear()
                For Each T As StateAccountingPreTransaction In TransactionsEncumbrances
                    Dim TransactionlistRecord As New TransactionHelper(T)
                    TransactionsforEncumbrancesorReserves.Add(TransactionlistRecord)
                Next
            Else
                PostStatusMessage(StringTable.Finance.OtherIncome.InformationMessages.NoResultFound, StatusMessageTypeEnum.Informational)
                TransactionsforEncumbrancesorReserves.Clear()
            End If


        End If
    End Sub

    ''' <summary>
    ''' Mirrors GetAllTransactionsForEncumbrances, with 2 as the first argument. It fills the same
    ''' shared collection, so a reserve load replaces encumbrance rows and an encumbrance load
    ''' replaces reserve rows.
    ''' </summary>
    Private Sub GetAllTransactionsForReserves()

        If FundSelection.SelectedAgency.AgencyType = FundSelector.Agency.AgencyTypeEnum.Local Then
            Dim TransactionsReserves As List(Of StateAccountingPreTransaction) = StateAccountingPreTransaction.GetTransactionsByDate(2, 1, FundSelection.SelectedAgency.ID, FundSelection.FiscalYearStartDate, FundSelection.FiscalYearEndDate)

            If TransactionsReserves IsNot Nothing AndAlso TransactionsReserves.Count <> 0 Then
                TransactionsforEncumbrancesorReserves.Clear()

                For Each T As StateAccountingPreTransaction In TransactionsReserves
                    Dim TransactionlistRecord As New TransactionHelper(T)
                    TransactionsforEncumbrancesorReserves.Add(TransactionlistRecord)
                Next
            Else
                PostStatusMessage(StringTable.Finance.OtherIncome.InformationMessages.NoResultFound, StatusMessageTypeEnum.Informational)
                TransactionsforEncumbrancesorReserves.Clear()
            End If
        ElseIf FundSelection.SelectedAgency.AgencyType = FundSelector.Agency.AgencyTypeEnum.State Then
            Dim TransactionsReservesstate As List(Of StateAccountingPreTransaction) = StateAccountingPreTransaction.GetTransactionsByDate(2, 0, FundSelection.SelectedAgency.ID, FundSelection.FiscalYearStartDate, FundSelection.FiscalYearEndDate)
            If TransactionsReservesstate IsNot Nothing AndAlso TransactionsReservesstate.Count <> 0 Then
                TransactionsforEncumbrancesorReserves.Clear()
                For Each T As StateAccountingPreTransaction In TransactionsReservesstate
                    Dim TransactionlistRecord As New TransactionHelper(T)
                    TransactionsforEncumbrancesorReserves.Add(TransactionlistRecord)
                Next
            Else
                PostStatusMessage(StringTable.Finance.OtherIncome.InformationMessages.NoResultFound, StatusMessageTypeEnum.Informational)
                TransactionsforEncumbrancesorReserves.Clear()
            End If


        End If
    End Sub
    ''' <summary>
    ''' Same shape, with 1 as the first argument. It fills TransactionsforOtherIncomes only, so the
    ''' shared encumbrance/reserve list keeps its rows.
    ''' </summary>
    Private Sub GetAllTransactionsforOtherIncomes()
        If FundSelection.SelectedAgency.AgencyType = FundSelector.Agency.AgencyTypeEnum.Local Then
            Dim TransactionsOtherIncomes As List(Of StateAccountingPreTransaction) = StateAccountingPreTransaction.GetTransactionsByDate(1, 1, FundSelection.SelectedAgency.ID, FundSelection.FiscalYearStartDate, FundSelection.FiscalYearEndDate)
            If TransactionsOtherIncomes IsNot Nothing AndAlso TransactionsOtherIncomes.Count <> 0 Then
                TransactionsforOtherIncomes.Clear()
                For Each T As StateAccountingPreTransaction In TransactionsOtherIncomes
                    Dim TransactionlistRecord As New TransactionHelper(T)
                    TransactionsforOtherIncomes.Add(TransactionlistRecord)
                Next
            Else
                PostStatusMessage(StringTable.Finance.OtherIncome.InformationMessages.NoResultFound, StatusMessageTypeEnum.Informational)
                TransactionsforOtherIncomes.Clear()
            End If
        ElseIf FundSelection.SelectedAgency.AgencyType = FundSelector.Agency.AgencyTypeEnum.State Then
            Dim TransactionsOtherIncomes As List(Of StateAccountingPreTransaction) = StateAccountingPreTransaction.GetTransactionsByDate(1, 0, FundSelection.SelectedAgency.ID, FundSelection.FiscalYearStartDate, FundSelection.FiscalYearEndDate)
            If TransactionsOtherIncomes IsNot Nothing AndAlso TransactionsOtherIncomes.Count <> 0 Then
                TransactionsforOtherIncomes.Clear()

                For Each T As StateAccountingPreTransaction In TransactionsOtherIncomes
                    Dim TransactionlistRecord As New TransactionHelper(T)
                    TransactionsforOtherIncomes.Add(TransactionlistRecord)
                Next
            Else
                PostStatusMessage(StringTable.Finance.OtherIncome.InformationMessages.NoResultFound, StatusMessageTypeEnum.Informational)
                TransactionsforOtherIncomes.Clear()
            End If


        End If
    End Sub

    ''' <summary>
    ''' Encumbrance or reserve mode takes precedence over other income when both are set. In that
    ''' mode, a new RecordReserveorEncumbrance for the selected agency is sent in the navigation
    ''' payload, and IsReserve tells it which kind of record to create. For other income only a view
    ''' name string is published, so that screen supplies its own view model. With no flag set,
    ''' nothing is published.
    ''' </summary>
    Private Sub OnNew(ByVal Obj As Object)

        If IsEncumbrance Or IsReserve Then
            Dim ViewModel As New RecordReserveorEncumbrance(FundSelection.SelectedAgency.AgencyType, FundSelection.SelectedAgency.ID, IsReserve)
            Dim NEvent = EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)()
            Dim NavPayload As New NavMgrNavigationPayload With {.View = GetType(RecordReserveorEncumbrance).Name, .ViewModel = ViewModel}
            NEvent.Publish(NavPayload)

        ElseIf IsOtherIncome Then
            Dim NEvent = EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)()
            NEvent.Publish("ManageOtherIncome")
        End If


    End Sub

    ''' <summary>
    ''' Publishes a back-navigation request with no payload. Nothing in this view model is saved or
    ''' reset first.
    ''' </summary>
    Private Sub OnCancel(ByVal Param As Object)
        Dim NEvent = EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)()
        NEvent.Publish(Nothing)
    End Sub

    ''' <summary>
    ''' Stores the row as SelectedTransaction before asking, because the answer arrives later in
    ''' OnMessageBoxClosed, which reads that property rather than this parameter. A Nothing
    ''' parameter shows no prompt.
    ''' </summary>
    Private Sub OnDelete(param As Object)
        Dim TransactionRecord As TransactionHelper = param

        Dim TransactionName As String = String.Empty
        If TransactionRecord IsNot Nothing Then
            SelectedTransaction = TransactionRecord
            ShowMessageBox(String.Format("Are you sure you want to delete {0}?", TransactionRecord.Name), "Delete Encumbrance or Reserve?", MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf OnMessageBoxClosed, False)
        End If
    End Sub


    ''' <summary>
    ''' Acts only on a Yes answer and only on manually entered rows. For any other row, Yes does
    ''' nothing and posts no message. A successful Delete posts a message, removes the row from the
    ''' shared encumbrance/reserve list and clears the selection. The message says Encumbrance when
    ''' IsEncumbrance is True and Reserve otherwise. For example, a row named Roof repair in reserve
    ''' mode gives "Successfully deleted Roof repair Reserve record." A failed Delete leaves the row
    ''' and the selection in place and reports the failure by name.
    ''' </summary>
    Private Sub OnMessageBoxClosed(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes Then
            If m_SelectedTransaction.IsManuallyEntered Then
                If SelectedTransaction.Pretransaction.Delete = True Then
                    Dim StatusUpdate As String = "Successfully deleted " & SelectedTransaction.Name
                    If IsEncumbrance Then
                        StatusUpdate = StatusUpdate + " Encumbrance record."

                    Else
                        StatusUpdate = StatusUpdate + " Reserve record."

                    End If
                    PostStatusMessage(StatusUpdate, StatusMessageTypeEnum.Informational)

                    m_TransactionsforEncumbrancesorReserves.Remove(m_SelectedTransaction)
                    SelectedTransaction = Nothing
                Else
                    PostStatusMessage("Deletion of " & SelectedTransaction.Name & " Failed", StatusMessageTypeEnum.Informational)
                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Handler for FundSelectorChanged. It refreshes one list, checking reserve first, then
    ''' encumbrance, then other income, so when several flags are set only the first match is
    ''' reloaded.
    ''' </summary>
    Private Sub SelectedAgencyChanged()
        If IsReserve Then
            GetAllTransactionsForReserves()
        ElseIf IsEncumbrance Then
            GetAllTransactionsForEncumbrances()
        ElseIf IsOtherIncome Then
            GetAllTransactionsforOtherIncomes()
        End If

    End Sub
    ''' <summary>
    ''' Opens the record editor for SelectedTransaction, not for the command parameter, so the
    ''' selection must be set before this runs. A Nothing selection does nothing. The same editor
    ''' view is used whatever the current mode is.
    ''' </summary>
    Private Sub OnTransactionDetails(obj As Object)
        If SelectedTransaction IsNot Nothing Then
            Dim ViewModel As New RecordReserveorEncumbrance(SelectedTransaction)
            Dim NEvent = EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)()
            Dim NavPayload As New NavMgrNavigationPayload With {.View = GetType(RecordReserveorEncumbrance).Name, .ViewModel = ViewModel}
            NEvent.Publish(NavPayload)
        End If


    End Sub

#Region "Command Bindings"
    ''' <summary>
    ''' Each read builds a new RelayCommand, so the view gets a fresh command instance whenever it
    ''' reads the property again.
    ''' </summary>
    Public ReadOnly Property OnNewCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnNew, AddressOf OnNew_CanExecute)
        End Get
    End Property
    ''' <summary>
    ''' Rights follow the same order as OnNew: encumbrance/reserve access when either of those flags
    ''' is set, otherwise other-income access. With no flag set, the result keeps its default value
    ''' of False.
    ''' </summary>
    Private Function OnNew_CanExecute(sender As Object) As Boolean
        Dim result As Boolean
        If IsEncumbrance Or IsReserve Then
            result = SecurityManager.HasAccess(Security.SecuredNodeEnum.AccessEncumbrancesReserves, True)
        ElseIf IsOtherIncome Then
            result = SecurityManager.HasAccess(Security.SecuredNodeEnum.AccessOtherIncome, True)
        End If

        Return result
    End Function
    ''' <summary>
    ''' Delete is gated by update rights on encumbrances and reserves only, whatever the current
    ''' mode is.
    ''' </summary>
    Public ReadOnly Property OnDeleteCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnDelete,
                                    Function() SecurityManager.HasUpdateAccess(Security.SecuredNodeEnum.AccessEncumbrancesReserves, True))
        End Get
    End Property

    Public ReadOnly Property OnCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
    'OnTransactionDetails
    Public ReadOnly Property OnTransactionDetailsCommand() As System.Windows.Input.ICommand
        Get
            ' Other income details are guarded by the other income rights, as New is.
            Return New RelayCommand(AddressOf OnTransactionDetails,
                                    Function() SecurityManager.HasUpdateAccess(If(IsOtherIncome, Security.SecuredNodeEnum.AccessOtherIncome, Security.SecuredNodeEnum.AccessEncumbrancesReserves), True))
        End Get
    End Property

#End Region

#Region "Light wight Helper class to hold information needed to display encumbrance/reserve/otherincome items on the grid"
    ''' <summary>
    ''' Read-only row wrapper around one StateAccountingPreTransaction for grid display. Every
    ''' property reads the wrapped record on each get instead of caching a value.
    ''' </summary>
    Public Class TransactionHelper
        Inherits ViewModelBase
        Private m_Name As String
        Private m_Amount As Decimal
        Private m_Fund As String
        Private m_AlertDate As DateTime
        Private m_DateEntered As DateTime
        Private m_DatePlanned As DateTime
        Private m_DateReconciliated As DateTime
        Private m_PreTransaction As StateAccountingPreTransaction


        Sub New(PreTransactionRecord As StateAccountingPreTransaction)
            m_PreTransaction = PreTransactionRecord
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

        ''' <summary>
        ''' The sign is flipped for display: a stored -250.00 shows as 250.00, and a stored 250.00
        ''' shows as -250.00.
        ''' </summary>
        Public ReadOnly Property Amount As Decimal
            Get
                Return m_PreTransaction.Amount * -1
            End Get
        End Property

        ''' <summary>
        ''' Formatted as month/day/four-digit year without leading zeros. A missing alert date
        ''' returns Nothing rather than a placeholder string.
        ''' </summary>
        Public ReadOnly Property AlertDate As String
            Get
                If m_PreTransaction.AlertDate.HasValue Then
                    Return String.Format("{0:M/d/yyyy}", m_PreTransaction.AlertDate.Value)
                Else
                    Return Nothing
                End If
            End Get
        End Property
        ''' <summary>
        ''' A null flag counts as not manually entered, which makes OnMessageBoxClosed skip the
        ''' delete for that row.
        ''' </summary>
        Public ReadOnly Property IsManuallyEntered As Boolean
            Get
                If m_PreTransaction.IsManuallyEntered.HasValue Then
                    Return m_PreTransaction.IsManuallyEntered.Value
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' DatePlanned and DateEntered both come from StartDate. DateEntered wraps it in a nullable
        ''' that always has a value.
        ''' </summary>
        Public ReadOnly Property DatePlanned As Date
            Get
                Return m_PreTransaction.StartDate
            End Get
        End Property

        Public ReadOnly Property Fund As String
            Get
                ' Looks up the fund by the record's LevelInfoID on every read and returns that
                ' fund's Name.
                Return Global.Tormevo.Model.Fund.GetFundByLevelInfoID(m_PreTransaction.LevelInfoID).Name


            End Get
        End Property

        Public ReadOnly Property DateEntered As DateTime?
            Get
                Return New Nullable(Of DateTime)(m_PreTransaction.StartDate)

            End Get
        End Property

        ''' <summary>
        ''' Each of the four level columns does its own LevelInfo lookup by ID on every read. Each
        ''' returns Nothing when that level is not set on the record's LevelInfo.
        ''' </summary>
        Public ReadOnly Property Level1() As String
            Get
                Dim li As LevelInfo = LevelInfo.GetLevelInfoByID(m_PreTransaction.LevelInfoID)
                If li.Level1 IsNot Nothing Then Return li.Level1.Name Else Return Nothing
            End Get
        End Property

        Public ReadOnly Property Level2() As String
            Get
                Dim li As LevelInfo = LevelInfo.GetLevelInfoByID(m_PreTransaction.LevelInfoID)
                If li.Level2 IsNot Nothing Then Return li.Level2.Name Else Return Nothing
            End Get
        End Property

        Public ReadOnly Property Level3() As String
            Get
                Dim li As LevelInfo = LevelInfo.GetLevelInfoByID(m_PreTransaction.LevelInfoID)
                If li.Level3 IsNot Nothing Then Return li.Level3.Name Else Return Nothing
            End Get
        End Property

        Public ReadOnly Property Level4() As String
            Get
                Dim li As LevelInfo = LevelInfo.GetLevelInfoByID(m_PreTransaction.LevelInfoID)
                If li.Level4 IsNot Nothing Then Return li.Level4.Name Else Return Nothing
            End Get
        End Property
        Public ReadOnly Property UserName As String
            Get
                Return m_PreTransaction.LastModifiedBy
            End Get
        End Property
    End Class
#End Region


End Class
