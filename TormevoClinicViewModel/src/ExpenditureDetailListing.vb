' Lists expenditure transactions for the fund, agency and fiscal year chosen in a FundSelector
' passed in by the caller. The selector is locked so that only program levels can be chosen here.
' The constructor configures the selectors, subscribes to display-level changes and calls
' Initialize. Initialize loads transactions for a state or local agency, reads the level headers
' and shows every transaction with its absolute total. SearchCommand runs OnThreadedSearch as a
' background task to narrow the list by the selected level IDs. OnDisplayLevelsClicked redraws the
' current rows when the display level code changes, and Unload removes the subscription.
Option Strict On
Imports Tormevo
Imports Tormevo.Framework
Imports Tormevo.Clinic
Imports Tormevo.Clinic.ViewModel.Main.ViewModel
Imports Tormevo.Clinic.ViewModel.ViewModel
Imports Tormevo.Utilities.Services
Imports Tormevo.Utilities.Events
Imports Tormevo.Utilities.Interfaces
Imports Tormevo.Utilities.Enums
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Events
Imports System.ComponentModel
Imports System.Reflection
Imports Microsoft.Practices.Composite.Presentation.Events

Imports Tormevo.Utilities.Functions


Public Class ExpenditureDetailListing
    Inherits ViewModelBase

    Public Sub New(fundselection As FundSelector, Expenditures As StateAccountingPreTransaction.AccountingPreTransactionCategory)


        ' ok we can initialize.
        m_FundSelector = New FundSelector(SecurityFeature.AdjustFundBalance)

        ' The caller's selector is used and locked: fiscal year, agency and fund cannot change
        ' here, so the listing stays tied to the data Initialize loads.
        m_FundSelector = fundselection
        m_FundSelector.FiscalYearTypesVisible = False
        m_FundSelector.SelectedFiscalYearLabelvisible = True
        m_FundSelector.IsFiscalYearEnabled = False
        m_FundSelector.IsAgencySelectionEnabled = False
        m_FundSelector.IsFundSelectionEnabled = False
        ' Built for the selector's fiscal year ID. It must exist before Initialize, and searches
        ' read its selected level IDs.
        m_LevelSelector = New ProgramLevel(FundSelector.SelectedFiscalYear.ID, True, False)
        m_LevelSelector.IsSubTotalEnabled = False
        m_LevelSelector.IsDefaultFocused = True


        ' Handled on the UI thread because the handler changes the bound collection. Unload
        ' removes the handler, so each instance must be unloaded to stop receiving the event.
        EventAggregatorservice.EventService.GetEvent(Of ProgramLevelDisplayLevelsCodeChangedEvent).Subscribe(AddressOf OnDisplayLevelsClicked, ThreadOption.UIThread)

        Initialize()


    End Sub
    Public Overrides Sub Unload()
        ' Unsubscribe to Events
        EventAggregatorservice.EventService.GetEvent(Of ProgramLevelDisplayLevelsCodeChangedEvent).Unsubscribe(AddressOf OnDisplayLevelsClicked)
        MyBase.Unload()
    End Sub
#Region "Properties"
    ''' <summary>
    ''' Auto-property with no change notice of its own. OnThreadedSearch raises the notice by name
    ''' after setting it.
    ''' </summary>
    Property TotalTransactionAmount As Decimal
    ''' <summary>
    ''' OnCloseCommand sets this back to False.
    ''' </summary>
    Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    Property FundSelector As FundSelector
        Get
            Return m_FundSelector
        End Get
        Set(value As FundSelector)
            m_FundSelector = value
        End Set
    End Property
    Property LevelSelector As ProgramLevel
        Get
            Return m_LevelSelector
        End Get
        Set(value As ProgramLevel)
            m_LevelSelector = value
            RaisePropertyChanged("LevelSelector")
        End Set
    End Property
    ''' <summary>
    ''' Initialize and searches replace the whole collection, while OnDisplayLevelsClicked clears
    ''' and refills it in place.
    ''' </summary>
    Property ExpenditureItems As ThreadSafeObservableCollection(Of ExpenditurelistingHelperClass)
        Get
            Return m_ExpenditureItems
        End Get
        Set(value As ThreadSafeObservableCollection(Of ExpenditurelistingHelperClass))
            m_ExpenditureItems = value
            RaisePropertyChanged("ExpenditureItems")
        End Set
    End Property
    ''' <summary>
    ''' Column headings taken from the first level description. They stay Nothing if no description
    ''' is found.
    ''' </summary>
    ReadOnly Property Level1Header As String
        Get
            Return m_Level1Header
        End Get
    End Property
    ReadOnly Property Level2Header As String
        Get
            Return m_Level2Header
        End Get
    End Property
    ReadOnly Property Level3Header As String
        Get
            Return m_Level3Header
        End Get
    End Property
    ReadOnly Property Level4Header As String
        Get
            Return m_Level4Header
        End Get
    End Property
    ReadOnly Property OnCloseCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnClose)
        End Get
    End Property
    ReadOnly Property SearchCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSearch)
        End Get
    End Property
#End Region


#Region "Fields"
    ' Private
    Private m_FundSelector As FundSelector
    Private m_LevelSelector As ProgramLevel
    Private m_ShowPopup As Boolean
    ''' <summary>
    ''' Starts empty rather than Nothing. Initialize replaces it, using an empty list for agency
    ''' types other than state or local.
    ''' </summary>
    Private m_Transactions As List(Of Tormevo.Model.StateAccountingTransaction) = New List(Of StateAccountingTransaction)
    ' The transactions the last search listed; Nothing until a search has run.
    Private m_ShownTransactions As List(Of StateAccountingTransaction)
    Private m_ExpenditureItems As ThreadSafeObservableCollection(Of ExpenditurelistingHelperClass)
    Private m_Level1Header As String
    Private m_Level2Header As String
    Private m_Level3Header As String
    Private m_Level4Header As String
#End Region
    ''' <summary>
    ''' The loading flag is set on the calling thread before the filter runs as a background task,
    ''' and OnThreadedSearch clears it.
    ''' </summary>
    Private Sub OnSearch(obj As Object)
        Me.IsPageLoading = True
        StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedSearch, obj))

    End Sub
    Private Sub OnThreadedSearch(obj As Object)
        ' Zero means no selection at a level. Without a level 1 choice, every loaded transaction is
        ' listed. Each deeper level narrows the previous result, and transactions with
        ' no ID at that level are dropped.
        If m_Transactions IsNot Nothing Then
            ' For example, levels 5, 0, 7, 0 keep transactions with Level1ID 5 and then Level3ID
            ' 7, whatever their Level2ID.
            Dim filteredItems = From e In m_Transactions Where m_LevelSelector.SelectedLevel1ID = 0 OrElse (e.Levelinfo.Level1ID.HasValue AndAlso e.Levelinfo.Level1ID.Value = m_LevelSelector.SelectedLevel1ID)
            ' Materialized after each step, so each later query filters a fixed list.
            Dim filteredList = filteredItems.ToList
            If m_LevelSelector.SelectedLevel2ID <> 0 Then
                filteredItems = From e In filteredList Where e.Levelinfo.Level2ID.HasValue AndAlso e.Levelinfo.Level2ID.Value = m_LevelSelector.SelectedLevel2ID
                filteredList = filteredItems.ToList
            End If
            If m_LevelSelector.SelectedLevel3ID <> 0 Then
                filteredItems = From e In filteredList Where e.Levelinfo.Level3ID.HasValue AndAlso e.Levelinfo.Level3ID.Value = m_LevelSelector.SelectedLevel3ID
                filteredList = filteredItems.ToList
            End If
            If m_LevelSelector.SelectedLevel4ID <> 0 Then
                filteredItems = From e In filteredList Where e.Levelinfo.Level4ID.HasValue AndAlso e.Levelinfo.Level4ID.Value = m_LevelSelector.SelectedLevel4ID
                filteredList = filteredItems.ToList
            End If

            ' ok turn the list into expenditureitem
            Dim expenditureItemlist = New ThreadSafeObservableCollection(Of ExpenditurelistingHelperClass)
            ' Kept so that OnDisplayLevelsClicked can rebuild the same rows.
            m_ShownTransactions = filteredList

            For Each _transaction In filteredList
                ' Search rows are built with False as the display argument, as in Initialize, not
                ' with the current DisplayLevelsCode.
                Dim item = New ExpenditurelistingHelperClass(_transaction, False)
                expenditureItemlist.Add(item)
            Next

            ' Update the expenditureItems
            Me.ExpenditureItems = expenditureItemlist
            ' Takes the absolute value of the signed sum: amounts -100 and -50 give 150, while
            ' -100 and 40 give 60. DefaultIfEmpty makes an empty result sum to 0.
            TotalTransactionAmount = Math.Abs(filteredList.Select(Function(_item) _item.TransactionAmount).DefaultIfEmpty.Sum)
            RaisePropertyChanged("TotalTransactionAmount")
        End If
        ' Cleared even when no transactions are loaded.
        Me.IsPageLoading = False

    End Sub
    Private Sub OnClose(e As Object)
        ShowPopup = False
    End Sub
    Private Sub OnDisplayLevelsClicked(param As Object)
        If m_Transactions IsNot Nothing Then
            ' This rebuilds from the transactions last listed (every loaded transaction before
            ' any search), so a level filter is kept and TotalTransactionAmount still fits.
            ExpenditureItems.Clear()
            For Each _transaction In If(m_ShownTransactions, m_Transactions)
                ' These rows use the selector's DisplayLevelsCode, unlike the rows built by a
                ' search or by Initialize.
                Dim item As New ExpenditurelistingHelperClass(_transaction, m_LevelSelector.DisplayLevelsCode)
                ExpenditureItems.Add(item)
            Next
        End If

    End Sub

    Private Sub Initialize()
        ' get all transaction for a specific fund
        Me.HelpLink = Help.Expenditure_Details
        ' The agency type picks the data source. Both queries take the agency ID, the fund ID and
        ' the fiscal year's start and end dates.
        If m_FundSelector.SelectedAgency.AgencyType = FundSelector.Agency.AgencyTypeEnum.State Then
            m_Transactions = StateAccountingTransaction.GetExpenditureDetailsByLevelinfoes(Me.m_FundSelector.SelectedAgency.ID, Me.m_FundSelector.SelectedFundID, Me.m_FundSelector.SelectedFiscalYear.StartDate, Me.m_FundSelector.SelectedFiscalYear.EndDate)
        ElseIf Me.m_FundSelector.SelectedAgency.AgencyType = FundSelector.Agency.AgencyTypeEnum.Local Then
            m_Transactions = StateAccountingTransaction.GetLocalAgencyExpenditureDetailsByLevelinfoes(Me.m_FundSelector.SelectedAgency.ID, Me.m_FundSelector.SelectedFundID, Me.m_FundSelector.SelectedFiscalYear.StartDate, Me.m_FundSelector.SelectedFiscalYear.EndDate)
        Else
            m_Transactions = New List(Of StateAccountingTransaction)
        End If
        Dim defaultLevel = LevelDescription.GetFirstLevelDescription(True)
        ' The headers keep their previous values when no level description is returned.
        If defaultLevel IsNot Nothing Then
            m_Level1Header = defaultLevel.Level1Description
            m_Level2Header = defaultLevel.Level2Description
            m_Level3Header = defaultLevel.Level3Description
            m_Level4Header = defaultLevel.Level4Description

        End If


        ' ok we can initialize.
        Me.ExpenditureItems = New ThreadSafeObservableCollection(Of ExpenditurelistingHelperClass)
        ' Before any search, every loaded transaction is shown.
        For Each _transaction In m_Transactions
            Dim item As New ExpenditurelistingHelperClass(_transaction, False)
            Me.ExpenditureItems.Add(item)
        Next
        ' Same absolute total as a search, but no change notice is raised here.
        TotalTransactionAmount = Math.Abs(m_Transactions.Select(Function(_item) _item.TransactionAmount).DefaultIfEmpty.Sum)

    End Sub


End Class
