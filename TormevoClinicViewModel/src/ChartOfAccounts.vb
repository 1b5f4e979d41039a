' Backs a chart-of-accounts screen for one fiscal year. It keeps that year's level-info records as
' two observable lists of ChartOfAccountHelperVM rows, one for expense and one for revenue.
' Initialize hands LoadData and the header lookups to StartAsynchronousTasks, and LoadData
' rebuilds both lists from the model and wires each row's events back into this class. The pop-up
' view models for adding rows, maintaining levels and copying codes are created on demand, and
' their completion events call LoadData or RefreshLevelsInformation so the lists are read again.
' Dirty state is not stored here but read from and pushed to the rows, and validation rejects
' duplicate level-info strings within a list before Save writes each row.
Imports Tormevo.Model
Imports System.Collections.ObjectModel
Imports System.Windows.Input

Public Class ChartOfAccounts
    Inherits ViewModelBase

    ''' <summary>
    ''' Its ID selects which level-info records LoadData reads, and its Description titles the add
    ''' pop-ups.
    ''' </summary>
    Private m_FiscalYear As Tormevo.Model.FiscalYear
    ''' <summary>
    ''' Column headers for the four revenue and expense levels, filled by Initialize; they stay
    ''' Nothing when no level description is found.
    ''' </summary>
    Private m_Level1RevenueHeaderDescription As String
    Private m_Level2RevenueHeaderDescription As String
    Private m_Level3RevenueHeaderDescription As String
    Private m_Level1ExpenseHeaderDescription As String
    Private m_Level2ExpenseHeaderDescription As String
    Private m_Level3ExpenseHeaderDescription As String
    Private m_Level4ExpenseHeaderDescription As String
    Private m_Level4HeaderDescription As String
    ''' <summary>
    ''' Both lists start as empty collections, so PageIsDirty and the count properties can enumerate
    ''' them before LoadData replaces them.
    ''' </summary>
    Private m_ChartofAccountRevenuehelperVMList As New ObservableCollection(Of ChartOfAccountHelperVM)
    Private m_ChartofAccountExpenseHelperVMList As New ObservableCollection(Of ChartOfAccountHelperVM)
    Private m_ShowPopup As Boolean
    Private m_MaintainLevelsVM As MaintainLevels
    Private m_ShowCopyCodesPopup As Boolean
    Private m_IsCopyCodesEnabled As Boolean
    Private m_ChartofAccountsCopyCodesVM As ChartofAccountsCopyCodes
    Private m_AddRevenueVM As AddRevenueExpense
    Private m_AddExpenseVM As AddRevenueExpense
    Private m_StatuFiscalYear As Integer
    ''' <summary>
    ''' Set by RefreshChartofAccountHelperErrorsList from the row that reported a change.
    ''' </summary>
    Private m_LevelInfoString As String
    Private m_chartofAccountType As ChartOfAccountType
    ''' <summary>
    ''' Raised only after CheckPreSaveValidation has rebuilt the error list.
    ''' </summary>
    Public Event RefreshErrorsList()
    ''' <summary>
    ''' Cached by the Funds property and handed to every row that LoadData builds.
    ''' </summary>
    Private m_Funds As IList(Of Fund)
    ''' <summary>
    ''' Hold the list that each LevelNList property returned last; every read of those properties
    ''' replaces them.
    ''' </summary>
    Private m_Level1List As List(Of Level1)
    Private m_Level2List As List(Of Level2)
    Private m_Level3List As List(Of Level3)
    Private m_Level4List As List(Of Level4)
    Private m_ExpenseRevenueCategories As List(Of ExpenseRevenueCategoryHelperClass)
    Private m_Level4RevenueHeaderDescription As String

    Public Sub New(fiscalYear As Tormevo.Model.FiscalYear)
        Me.FiscalYear = fiscalYear
        Me.HelpLink = Help.Maintain_Chart_of_Accounts
        Initialize()
    End Sub

    ''' <summary>
    ''' Loaded on the first read only, so later reloads from LoadData reuse the same fund list.
    ''' </summary>
    Public ReadOnly Property Funds As IList(Of Fund)
        Get
            If m_Funds Is Nothing Then m_Funds = Fund.GetAllFunds()
            Return m_Funds
        End Get
    End Property

    ''' <summary>
    ''' The four Enabled lists query the model on every read and cache nothing.
    ''' </summary>
    Public ReadOnly Property EnabledLevel1List As List(Of Level1)
        Get
            Return Model.Level1.GetEnabledLevel1()
        End Get
    End Property

    Public ReadOnly Property EnabledLevel2List As List(Of Level2)
        Get
            Return Model.Level2.GetEnabledLevel2()
        End Get
    End Property

    Public ReadOnly Property EnabledLevel3List As List(Of Level3)
        Get
            Return Model.Level3.GetEnabledLevel3()
        End Get
    End Property

    Public ReadOnly Property EnabledLevel4List As List(Of Level4)
        Get
            Return Model.Level4.GetEnabledLevel4()
        End Get
    End Property

    ''' <summary>
    ''' Returns the enabled Level1 entries, while Level2List to Level4List return all entries; each
    ''' read queries the model again.
    ''' </summary>
    Public ReadOnly Property Level1List As List(Of Level1)
        Get
            m_Level1List = Model.Level1.GetEnabledLevel1()
            Return m_Level1List
        End Get
    End Property

    Public ReadOnly Property Level2List As List(Of Level2)
        Get
            m_Level2List = Level2.GetAllLevel2()
            Return m_Level2List
        End Get
    End Property

    Public ReadOnly Property Level3List As List(Of Level3)
        Get
            m_Level3List = Level3.GetAllLevel3()
            Return m_Level3List
        End Get
    End Property

    Public ReadOnly Property Level4List As List(Of Level4)
        Get
            m_Level4List = Level4.GetAllLevel4()
            Return m_Level4List
        End Get
    End Property

    ''' <summary>
    ''' Read straight from the shared ConfigurationVM rather than loaded here.
    ''' </summary>
    Public ReadOnly Property ExpenseRevenueCategories As IList(Of Lookup.ExpenseRevenueCategory)
        Get
            Return ConfigurationVM.ExpenseRevenueCategories
        End Get
    End Property

    Public Property FiscalYear As Model.FiscalYear
        Get
            Return m_FiscalYear
        End Get
        Set(ByVal value As Model.FiscalYear)
            m_FiscalYear = value
        End Set
    End Property

    Public Property AddExpenseVM As AddRevenueExpense
        Get
            Return m_AddExpenseVM
        End Get
        Set(value As AddRevenueExpense)
            m_AddExpenseVM = value
            RaisePropertyChanged("AddExpenseVM")
        End Set
    End Property

    Public Property AddRevenueVM As AddRevenueExpense
        Get
            Return m_AddRevenueVM
        End Get
        Set(value As AddRevenueExpense)
            m_AddRevenueVM = value
            RaisePropertyChanged("AddRevenueVM")
        End Set
    End Property

    Public Property Level1RevenueHeaderDescription As String
        Get
            Return m_Level1RevenueHeaderDescription
        End Get
        Set(ByVal value As String)
            m_Level1RevenueHeaderDescription = value
            RaisePropertyChanged("Level1RevenueHeaderDescription")
        End Set
    End Property
    Public Property Level2RevenueHeaderDescription As String
        Get
            Return m_Level2RevenueHeaderDescription
        End Get
        Set(ByVal value As String)
            m_Level2RevenueHeaderDescription = value
            RaisePropertyChanged("Level2RevenueHeaderDescription")
        End Set
    End Property

    Public Property Level3RevenueHeaderDescription As String
        Get
            Return m_Level3RevenueHeaderDescription
        End Get
        Set(ByVal value As String)
            m_Level3RevenueHeaderDescription = value
            RaisePropertyChanged("Level3RevenueHeaderDescription")
        End Set
    End Property
    Public Property Level4RevenueHeaderDescription As String
        Get
            Return m_Level4RevenueHeaderDescription
        End Get
        Set(ByVal value As String)
            m_Level4RevenueHeaderDescription = value
            RaisePropertyChanged("Level4RevenueHeaderDescription")
        End Set
    End Property
    Public Property Level1ExpenseHeaderDescription As String
        Get
            Return m_Level1ExpenseHeaderDescription
        End Get
        Set(ByVal value As String)
            m_Level1ExpenseHeaderDescription = value
            RaisePropertyChanged("Level1ExpenseHeaderDescription")
        End Set
    End Property

    Public Property Level2ExpenseHeaderDescription As String
        Get
            Return m_Level2ExpenseHeaderDescription
        End Get
        Set(ByVal value As String)
            m_Level2ExpenseHeaderDescription = value
            RaisePropertyChanged("Level2ExpenseHeaderDescription")
        End Set
    End Property

    Public Property Level3ExpenseHeaderDescription As String
        Get
            Return m_Level3ExpenseHeaderDescription
        End Get
        Set(ByVal value As String)
            m_Level3ExpenseHeaderDescription = value
            RaisePropertyChanged("Level3ExpenseHeaderDescription")
        End Set
    End Property

    Public Property Level4ExpenseHeaderDescription As String
        Get
            Return m_Level4ExpenseHeaderDescription
        End Get
        Set(ByVal value As String)
            m_Level4ExpenseHeaderDescription = value
            RaisePropertyChanged("Level4ExpenseHeaderDescription")
        End Set
    End Property

    ''' <summary>
    ''' The row count plus one, so a missing or empty list gives 1 and three revenue rows give 4.
    ''' </summary>
    Public ReadOnly Property RevenueListCount As Integer
        Get
            If ChartofAccountRevenuehelperVMList IsNot Nothing Then
                Return ChartofAccountRevenuehelperVMList.Count + 1
            Else
                Return 1
            End If
        End Get
    End Property

    Public ReadOnly Property ExpenseListCount As Integer
        Get
            If ChartofAccountExpenseHelperVMList IsNot Nothing Then
                Return ChartofAccountExpenseHelperVMList.Count + 1
            Else
                Return 1
            End If
        End Get
    End Property

    ''' <summary>
    ''' The setter also raises RevenueListCount because the count is derived from the list; adding
    ''' or removing items does not pass through here, so callers that do that raise the count
    ''' themselves.
    ''' </summary>
    Public Property ChartofAccountRevenuehelperVMList As ObservableCollection(Of ChartOfAccountHelperVM)
        Get
            Return m_ChartofAccountRevenuehelperVMList
        End Get
        Set(ByVal value As ObservableCollection(Of ChartOfAccountHelperVM))
            m_ChartofAccountRevenuehelperVMList = value
            RaisePropertyChanged("ChartofAccountRevenuehelperVMList", "RevenueListCount")
        End Set
    End Property

    Public Property ChartofAccountExpenseHelperVMList As ObservableCollection(Of ChartOfAccountHelperVM)
        Get
            Return m_ChartofAccountExpenseHelperVMList
        End Get
        Set(ByVal value As ObservableCollection(Of ChartOfAccountHelperVM))
            m_ChartofAccountExpenseHelperVMList = value
            RaisePropertyChanged("ChartofAccountExpenseHelperVMList", "ExpenseListCount")
        End Set
    End Property

    ''' <summary>
    ''' Delegates to the current MaintainLevels pop-up and gives an empty string before one exists.
    ''' </summary>
    Public ReadOnly Property LevelPopupHeader() As String
        Get
            If Me.MaintainLevelsVM Is Nothing Then
                Return String.Empty
            Else
                Return Me.MaintainLevelsVM.LevelPopupHeader
            End If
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

    ''' <summary>
    ''' Raises only its own name, so the Edit level methods raise LevelPopupHeader themselves after
    ''' assigning a new pop-up.
    ''' </summary>
    Public Property MaintainLevelsVM() As MaintainLevels
        Get
            Return m_MaintainLevelsVM
        End Get
        Set(ByVal value As MaintainLevels)
            m_MaintainLevelsVM = value
            MyBase.RaisePropertyChanged("MaintainLevelsVM")
        End Set
    End Property

    Public Property IsCopyCodesEnabled As Boolean
        Get
            Return m_IsCopyCodesEnabled
        End Get
        Set(ByVal value As Boolean)
            m_IsCopyCodesEnabled = value
            RaisePropertyChanged("IsCopyCodesEnabled")
        End Set
    End Property

    Public Property ChartofAccountsCopyCodesVM As ChartofAccountsCopyCodes
        Get
            Return m_ChartofAccountsCopyCodesVM
        End Get
        Set(ByVal value As ChartofAccountsCopyCodes)
            m_ChartofAccountsCopyCodesVM = value
            RaisePropertyChanged("ChartofAccountsCopyCodesVM")
        End Set
    End Property

    ''' <summary>
    ''' Reads as True when any row in either list is dirty, and as False for empty lists. The setter
    ''' pushes the value to every row, so False clears all of them and True marks all of them.
    ''' </summary>
    Public Overrides Property PageIsDirty As Boolean
        Get
            For Each _Revenue As ChartOfAccountHelperVM In ChartofAccountRevenuehelperVMList
                If _Revenue.PageIsDirty Then
                    Return True
                End If
            Next
            For Each _Expense As ChartOfAccountHelperVM In ChartofAccountExpenseHelperVMList
                If _Expense.PageIsDirty Then
                    Return True
                End If
            Next
            Return False
        End Get
        Set(value As Boolean)
            For Each _Revenue As ChartOfAccountHelperVM In ChartofAccountRevenuehelperVMList
                _Revenue.PageIsDirty = value
            Next
            For Each _Expense As ChartOfAccountHelperVM In ChartofAccountExpenseHelperVMList
                _Expense.PageIsDirty = value
            Next
        End Set
    End Property

    ''' <summary>
    ''' Each read builds a new RelayCommand, whose can-execute checks CoreConfigurationUpdate access
    ''' at the time it is queried.
    ''' </summary>
    Public ReadOnly Property EditLevelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf EditExpenseLevels, Function() SecurityManager.HasAccess(SecurityPermission.CoreConfigurationUpdate, True))
        End Get
    End Property

    Public ReadOnly Property DeleteLevelInfoCommand() As ICommand
        Get
            ' Unlike the edit commands, this one checks update access on ChartofAccountsUpdate.
            Return New RelayCommand(AddressOf OnDeleteLevelInfo, Function() SecurityManager.HasUpdateAccess(SecurityPermission.ChartofAccountsUpdate, True))
        End Get
    End Property

    Public ReadOnly Property EditRevenueLevelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf EditRevenueLevels, Function() SecurityManager.HasAccess(SecurityPermission.CoreConfigurationUpdate, True))
        End Get
    End Property

    ''' <summary>
    ''' Either flag or both may be set; each updated list has its name raised so bound views refresh
    ''' the changed rows.
    ''' </summary>
    Public Sub OnCodeReplace(SelectedLevel As Model.LevelEnum, ExistingCodeID As Integer, NewCodeID As Integer, IsExpenses As Boolean, IsRevenues As Boolean)
        If IsExpenses Then
            UpdateLevelInfoOnCodeReplace(ChartofAccountExpenseHelperVMList, SelectedLevel, ExistingCodeID, NewCodeID)
            RaisePropertyChanged("ChartofAccountExpenseHelperVMList")
        End If
        If IsRevenues Then
            UpdateLevelInfoOnCodeReplace(ChartofAccountRevenuehelperVMList, SelectedLevel, ExistingCodeID, NewCodeID)
            RaisePropertyChanged("ChartofAccountRevenuehelperVMList")
        End If
    End Sub

    ''' <summary>
    ''' For the chosen level, every row in HelperList whose selected ID equals ExistingCodeID is set
    ''' to NewCodeID. For example, Level2 with 7 to 9 moves the rows with SelectedRevenueLevel2ID 7
    ''' to 9 and leaves all others as they are. The lazy query is evaluated as the For Each
    ''' advances, and only item properties change, not the collection itself.
    ''' </summary>
    Private Sub UpdateLevelInfoOnCodeReplace(HelperList As ObservableCollection(Of ChartOfAccountHelperVM), SelectedLevel As Model.LevelEnum, ExistingCodeID As Integer, NewCodeID As Integer)
        Dim List As IEnumerable(Of ChartOfAccountHelperVM) = Nothing
        Select Case SelectedLevel
            Case Model.LevelEnum.Level1
                List = From _Item As ChartOfAccountHelperVM In HelperList Where _Item.SelectedRevenueLevel1ID = ExistingCodeID
                For Each _Item In List
                    _Item.SelectedRevenueLevel1ID = NewCodeID
                Next
            Case Model.LevelEnum.Level2
                List = From _Item As ChartOfAccountHelperVM In HelperList Where _Item.SelectedRevenueLevel2ID = ExistingCodeID
                For Each _Item In List
                    _Item.SelectedRevenueLevel2ID = NewCodeID
                Next
            Case Model.LevelEnum.Level3
                List = From _Item As ChartOfAccountHelperVM In HelperList Where _Item.SelectedRevenueLevel3ID = ExistingCodeID
                For Each _Item In List
                    _Item.SelectedRevenueLevel3ID = NewCodeID
                Next
            Case Model.LevelEnum.Level4
                List = From _Item As ChartOfAccountHelperVM In HelperList Where _Item.SelectedRevenueLevel4ID = ExistingCodeID
                For Each _Item In List
                    _Item.SelectedRevenueLevel4ID = NewCodeID
                Next
        End Select
        ' Clears the dirty flag on every row in both lists, not only the changed rows, and does so
        ' even when the level matches no case.
        PageIsDirty = False
    End Sub

    ''' <summary>
    ''' The clicked row travels through the message box as its parameter and comes back as
    ''' PassedParameter in LevelInfoDeleteConfirmation.
    ''' </summary>
    Private Sub OnDeleteLevelInfo(value As Object)
        ShowMessageBox(StringTable.Finance.ChartofAccounts.PromptMessages.LevelInfoDeleteConfirmation, "Delete Confirmation", MessageBoxButton.YesNo, MessageBoxImage.Question, value, AddressOf LevelInfoDeleteConfirmation, False, False)
    End Sub

    Private Sub LevelInfoDeleteConfirmation(e As MessageBoxButtonPressedEventArgs)
        ' CType throws InvalidCastException if the parameter is not a ChartOfAccountHelperVM.
        Dim _ChartOfAccountHelper As ChartOfAccountHelperVM = CType(e.PassedParameter, ChartOfAccountHelperVM)
        ' Only Yes acts; any other button leaves the rows and the model untouched.
        Select Case e.Result
            Case MessageBoxResult.Yes
                ' The row leaves its list only after the model reports a successful delete; on
                ' failure it stays, and a failure message is posted instead.
                If Model.LevelInfo.DeleteLevelInfobyId(_ChartOfAccountHelper.LevelInfoVM.ID) Then
                    ' The list to remove from is chosen by the row's own IsExpense flag.
                    If _ChartOfAccountHelper.LevelInfoVM.IsExpense Then
                        ChartofAccountExpenseHelperVMList.Remove(_ChartOfAccountHelper)
                    Else
                        ChartofAccountRevenuehelperVMList.Remove(_ChartOfAccountHelper)
                    End If
                    ' All four names are raised because Remove changes a collection without going
                    ' through the setters, and both counts are derived from the lists.
                    RaisePropertyChanged("ChartofAccountExpenseHelperVMList", "ExpenseListCount", "ChartofAccountRevenuehelperVMList", "RevenueListCount")
                    PostStatusMessage(StringTable.Finance.ChartofAccounts.InformationMessages.LevelInfoDeletedSucessfully)
                Else
                    PostStatusMessage(StringTable.Finance.ChartofAccounts.InformationMessages.LevelInfoCannotbeDeleted)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Stores the type and string from the row that raised the event, then validates both lists.
    ''' Listeners to RefreshErrorsList then see the errors already rebuilt.
    ''' </summary>
    Private Sub RefreshChartofAccountHelperErrorsList(chartofAccountType As ChartOfAccountType, levelInfoString As String)
        Me.m_LevelInfoString = levelInfoString
        Me.m_chartofAccountType = chartofAccountType
        CheckPreSaveValidation()
        RaiseEvent RefreshErrorsList()
    End Sub

    ''' <summary>
    ''' Handler for the add pop-ups; it rebuilds both lists but does not read the header
    ''' descriptions again.
    ''' </summary>
    Private Sub ChartofAccountEntryAdded()
        LoadData()
    End Sub

    ''' <summary>
    ''' The value is parsed as an integer, with 1 opening the revenue pop-up and 2 the expense
    ''' pop-up. Any other number does nothing, and non-numeric text makes Integer.Parse throw
    ''' FormatException.
    ''' </summary>
    Public Sub AddRevenueExpense(value As Object)
        Select Case Integer.Parse(value.ToString)
            Case 1
                ' The level-info strings of the rows already in the list are handed to the pop-up
                ' along with the fiscal year.
                Dim RevenueLevelInfoString = (From _Revenue As ChartOfAccountHelperVM In ChartofAccountRevenuehelperVMList
                                              Select _Revenue.LevelInfoVM.LevelInfoString).ToList
                Me.AddRevenueVM = New AddRevenueExpense(ChartofAccountsCategory.Revenue, RevenueLevelInfoString, Me.FiscalYear.ID, "Add Revenue for " & Me.FiscalYear.Description)
                ' The pop-up shares this page's MessageBoxVM.
                Me.AddRevenueVM.MessageBoxVM = Me.MessageBoxVM
                Me.AddRevenueVM.ShowPopup = True
                ' Each call makes a new pop-up instance and subscribes to that instance, so a
                ' finished entry triggers LoadData.
                AddHandler Me.AddRevenueVM.ChartofAccountEntryAdded, AddressOf ChartofAccountEntryAdded
            Case 2
                Dim ExpenseLevelInfoString = (From _Expense As ChartOfAccountHelperVM In ChartofAccountExpenseHelperVMList
                                              Select _Expense.LevelInfoVM.LevelInfoString).ToList
                Me.AddExpenseVM = New AddRevenueExpense(ChartofAccountsCategory.Expense, ExpenseLevelInfoString, Me.FiscalYear.ID, "Add Expense for " & Me.FiscalYear.Description)
                Me.AddExpenseVM.MessageBoxVM = Me.MessageBoxVM
                Me.AddExpenseVM.ShowPopup = True
                AddHandler Me.AddExpenseVM.ChartofAccountEntryAdded, AddressOf ChartofAccountEntryAdded
        End Select
    End Sub

    ''' <summary>
    ''' When CodesCopied fires, RefreshLevelsInformation runs Initialize again for the whole page.
    ''' </summary>
    Public Sub ShowCopycodesPopup()
        ChartofAccountsCopyCodesVM = New ChartofAccountsCopyCodes(FiscalYear.ID)
        AddHandler ChartofAccountsCopyCodesVM.CodesCopied, AddressOf RefreshLevelsInformation
        ChartofAccountsCopyCodesVM.ShowPopup = True
    End Sub

    ''' <summary>
    ''' The value is parsed as the level ID; this method differs from EditRevenueLevels only in
    ''' passing True rather than False as the second MaintainLevels argument.
    ''' </summary>
    Private Sub EditExpenseLevels(value As Object)
        Dim LevelID As Integer = Integer.Parse(value.ToString)
        MaintainLevelsVM = New MaintainLevels(LevelID, True)
        MaintainLevelsVM.AppPermissionCode = 50006
        MaintainLevelsVM.MessageBoxVM = Me.MessageBoxVM
        ' A LevelsUpdated event from the pop-up reloads the whole page through
        ' RefreshLevelsInformation.
        AddHandler MaintainLevelsVM.LevelsUpdated, AddressOf RefreshLevelsInformation
        ' Raised after the new pop-up is assigned, so the header reads from that pop-up before it
        ' is shown.
        RaisePropertyChanged("LevelPopupHeader")
        MaintainLevelsVM.ShowPopup = True
    End Sub

    Private Sub EditRevenueLevels(e As Object)
        Dim LevelFundID As Integer = Integer.Parse(e.ToString)
        MaintainLevelsVM = New MaintainLevels(LevelFundID, False)
        MaintainLevelsVM.AppPermissionCode = 50006
        MaintainLevelsVM.MessageBoxVM = Me.MessageBoxVM
        AddHandler MaintainLevelsVM.LevelsUpdated, AddressOf RefreshLevelsInformation
        RaisePropertyChanged("LevelPopupHeader")
        MaintainLevelsVM.ShowPopup = True
    End Sub

    ''' <summary>
    ''' IsPageLoading is set True before the work starts and cleared as the last step of the single
    ''' queued action. Initialize runs both from the constructor and from RefreshLevelsInformation,
    ''' so a refresh also reads the headers and the copy-codes flag again.
    ''' </summary>
    Private Sub Initialize()
        IsPageLoading = True

        Me.StartAsynchronousTasks(New Action() {
            Sub()
                LoadData()
                ' False fetches the revenue descriptions and True the expense ones, matching the
                ' properties each result fills.
                Dim levelDesc As Model.LevelDescription = Model.LevelDescription.GetFirstLevelDescription(False)
                If levelDesc IsNot Nothing Then
                    Level1RevenueHeaderDescription = levelDesc.Level1Description
                    Level2RevenueHeaderDescription = levelDesc.Level2Description
                    Level3RevenueHeaderDescription = levelDesc.Level3Description
                    Level4RevenueHeaderDescription = levelDesc.Level4Description
                End If
                Dim ExplevelDesc As Model.LevelDescription = Model.LevelDescription.GetFirstLevelDescription(True)
                If ExplevelDesc IsNot Nothing Then
                    Level1ExpenseHeaderDescription = ExplevelDesc.Level1Description
                    Level2ExpenseHeaderDescription = ExplevelDesc.Level2Description
                    Level3ExpenseHeaderDescription = ExplevelDesc.Level3Description
                    Level4ExpenseHeaderDescription = ExplevelDesc.Level4Description
                End If
                ' Both the model check for earlier fiscal years and the update-access check on
                ' permission 50002 must hold.
                IsCopyCodesEnabled = Model.LevelInfo.HasLevelInfoForStatePreviousFiscalYears() AndAlso SecurityManager.HasUpdateAccess(50002, True)
                ' These list properties query the model again on each read, so raising them makes
                ' bound views fetch fresh lists.
                RaisePropertyChanged("Level1List", "Level2List", "Level3List", "Level4List")
                Me.IsPageLoading = False
            End Sub
        })
    End Sub


    ''' <summary>
    ''' Builds new local collections and then assigns them through the setters, so bound views get
    ''' whole new lists and the count properties are raised.
    ''' </summary>
    Private Sub LoadData()
        Dim RevenueList As New ObservableCollection(Of ChartOfAccountHelperVM)
        Dim ExpenseList As New ObservableCollection(Of ChartOfAccountHelperVM)
        Dim LevelInfoList As List(Of Model.LevelInfo) = Model.LevelInfo.GetLevelInfosbyFiscalYearId(FiscalYear.ID)
        ' The two filters are complements: IsExpense True goes to the expense list, while False or
        ' Nothing goes to revenue. For example, records with True, False and Nothing give 1
        ' expense row and 2 revenue rows.
        Dim ExpenseOnlyList = LevelInfoList.FindAll(Function(e) e.IsExpense.HasValue AndAlso e.IsExpense.Value)
        Dim RevenueOnlyList = LevelInfoList.FindAll(Function(e) e.IsExpense.HasValue = False OrElse e.IsExpense.Value = False)
        For Each _LevelInfo As Model.LevelInfo In ExpenseOnlyList
            ' Each row gets the shared Funds list and three handlers, which feed validation
            ' refresh and dirty marking back into this class.
            Dim _LevelInfoHelper As New ChartOfAccountHelperVM(_LevelInfo, Me.Funds)
            AddHandler _LevelInfoHelper.RefreshErrorslist, AddressOf RefreshChartofAccountHelperErrorsList
            AddHandler _LevelInfoHelper.IsCurrentFFYClicked, AddressOf OnCurrentFFYClicked
            AddHandler _LevelInfoHelper.IsAvailableforOutSourcedAgencyClicked, AddressOf OnAvailableforOutSourcedAgencyClicked
            ExpenseList.Add(_LevelInfoHelper)
        Next
        ' The expense list is replaced before the revenue rows are built.
        Me.ChartofAccountExpenseHelperVMList = ExpenseList
        For Each _LevelInfo As Model.LevelInfo In RevenueOnlyList
            Dim _LevelInfoHelper As New ChartOfAccountHelperVM(_LevelInfo, Me.Funds)
            AddHandler _LevelInfoHelper.RefreshErrorslist, AddressOf RefreshChartofAccountHelperErrorsList
            AddHandler _LevelInfoHelper.IsCurrentFFYClicked, AddressOf OnCurrentFFYClicked
            AddHandler _LevelInfoHelper.IsAvailableforOutSourcedAgencyClicked, AddressOf OnAvailableforOutSourcedAgencyClicked
            RevenueList.Add(_LevelInfoHelper)
        Next
        Me.ChartofAccountRevenuehelperVMList = RevenueList
    End Sub

    ''' <summary>
    ''' Hides this page's pop-up flag before reloading everything through Initialize.
    ''' </summary>
    Public Sub RefreshLevelsInformation()
        ShowPopup = False
        Initialize()
        ' The setters in LoadData raise these counts again when the lists are replaced.
        RaisePropertyChanged("RevenueListCount", "ExpenseListCount")
    End Sub

    ''' <summary>
    ''' Rows are saved only when validation passes, and PageIsDirty is cleared only in that case.
    ''' Expense rows get IsExpense = True before saving, so a row in the expense list always
    ''' persists as expense.
    ''' </summary>
    Public Sub Save()
        ' When validation fails, nothing is saved and no status message is posted.
        CheckPreSaveValidation()
        If Me.IsValid = True Then
            ' Revenue rows are saved with their IsExpense value left as it is.
            For Each _LevelInfoHelper As ChartOfAccountHelperVM In ChartofAccountRevenuehelperVMList
                _LevelInfoHelper.LevelInfoVM.Save()
            Next
            For Each _LevelInfoHelper As ChartOfAccountHelperVM In ChartofAccountExpenseHelperVMList
                _LevelInfoHelper.LevelInfoVM.IsExpense = True
                _LevelInfoHelper.LevelInfoVM.Save()
            Next
            PostStatusMessage(StringTable.Finance.ChartofAccounts.InformationMessages.SavedSucessfully)
            ' Goes through the PageIsDirty setter, so every row in both lists is cleared.
            PageIsDirty = False
        End If
        ' Raised in both outcomes, so bound views show the rows and any validation errors
        ' afterward.
        RaisePropertyChanged("ChartofAccountExpenseHelperVMList", "ChartofAccountRevenuehelperVMList")

    End Sub

    ''' <summary>
    ''' Both lists are checked on every call, after ClearAllValidationErrors removes any earlier
    ''' error.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        ' Clearing first means an error from an earlier call disappears once its duplicates are
        ' gone.
        ClearAllValidationErrors()
        Dim errorLevelist As List(Of String)

        ' Strings are compared within one list only, so the same string in the expense and revenue
        ' lists is not an error.
        errorLevelist = (From x As ChartOfAccountHelperVM In ChartofAccountExpenseHelperVMList Select x.LevelInfoVM.LevelInfoString).ToList()
        Dim ret = Me.ValidateLevelInfoStrings(errorLevelist)
        If ret = False Then
            AddValidationError("ChartofAccountExpenseHelperVMList", StringTable.Finance.ChartofAccounts.ValidationErrors.DuplicateExpense, MessageType.Erratum)
        End If

        errorLevelist = (From x As ChartOfAccountHelperVM In ChartofAccountRevenuehelperVMList Select x.LevelInfoVM.LevelInfoString).ToList()
        ret = Me.ValidateLevelInfoStrings(errorLevelist)
        If ret = False Then
            AddValidationError("ChartofAccountRevenuehelperVMList", StringTable.Finance.ChartofAccounts.ValidationErrors.DuplicateRevenue, MessageType.Erratum)
        End If

    End Sub

    ''' <summary>
    ''' Groups the strings by exact value and collects every occurrence after the first in each
    ''' group; the result is valid when none are collected. For example, {"A","B","A"} gives False
    ''' and {"A","B"} gives True. Default string equality is used, so the comparison is
    ''' case-sensitive, and two Nothing entries also count as duplicates.
    ''' </summary>
    Public Function ValidateLevelInfoStrings(LevelInfoStrings As List(Of String)) As Boolean
        Dim validationsuccess As Boolean = True
        ' An empty list skips grouping and returns True.
        If LevelInfoStrings.Any Then
            Dim errorlist = (From i As IGrouping(Of String, String) In LevelInfoStrings.GroupBy(Function(x) x) From j In i.Skip(1) Select j).ToList()
            validationsuccess = Not errorlist.Any
        End If
        Return validationsuccess
    End Function

    ''' <summary>
    ''' Both click handlers ignore the clicked argument; setting PageIsDirty to True marks every row
    ''' in both lists dirty through the setter.
    ''' </summary>
    Public Sub OnCurrentFFYClicked(clicked As Boolean)
        PageIsDirty = True
    End Sub

    Public Sub OnAvailableforOutSourcedAgencyClicked(clicked As Boolean)
        PageIsDirty = True
    End Sub


End Class
