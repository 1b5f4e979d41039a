' Backs a dialog that adds one chart-of-accounts entry for a given fiscal year: a fund, up to four
' levels and an expense/revenue category. The constructor fills the pick lists once. After that,
' each selection setter runs Validate, which rebuilds a LevelInfo from the current selections and
' flags the changed field when its LevelInfoString matches one of the strings handed to the
' constructor. Save runs CheckPreSaveValidation, writes the LevelInfo, closes the popup and raises
' ChartofAccountEntryAdded; Cancel asks for confirmation only when PageIsDirty is set. The
' category given at construction decides both the IsExpense flag and which duplicate message is
' shown.
Imports Tormevo.Model
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Input

Public Class AddRevenueExpense
    Inherits ViewModelBase

    ''' <summary>
    ''' LevelInfoString values of the entries that already exist, supplied by the caller. Validate
    ''' loops over it on every selection change, so it must not be Nothing once any selection is
    ''' set.
    ''' </summary>
    Private m_LevelInfoStrings As List(Of String)
    ''' <summary>
    ''' Fixed for the life of the dialog: Expense makes the saved entry an expense and picks the
    ''' expense duplicate message, while Revenue picks the revenue message.
    ''' </summary>
    Private m_SelectedChartofAccountCategory As ChartofAccountsCategory

    ''' <summary>
    ''' Raised only after a successful save and after the popup has been closed, so listeners can
    ''' reload their entries.
    ''' </summary>
    Public Event ChartofAccountEntryAdded()

    ''' <summary>
    ''' Filled once in Initialize; the four level lists hold only enabled levels, while Funds holds
    ''' every fund returned.
    ''' </summary>
    Public Property Funds As ObservableCollection(Of FundHelperClass)
    Public Property RevenueLevel1s As ObservableCollection(Of LevelHelperClass)
    Public Property RevenueLevel2s As ObservableCollection(Of LevelHelperClass)
    Public Property RevenueLevel3s As ObservableCollection(Of LevelHelperClass)
    Public Property RevenueLevel4s As ObservableCollection(Of LevelHelperClass)
    Public Property ExpenseRevenueCategories As ObservableCollection(Of ExpenseRevenueCategoryHelperClass)

    Private m_SelectedFund As FundHelperClass
    ''' <summary>
    ''' The setter validates before marking the page dirty and notifying, so the error state for the
    ''' new value is already in place when the binding reads it back; the other five selection
    ''' setters follow the same order.
    ''' </summary>
    Public Property SelectedFund() As FundHelperClass
        Get
            Return m_SelectedFund
        End Get
        Set(ByVal value As FundHelperClass)
            m_SelectedFund = value
            Validate("SelectedFund")
            PageIsDirty = True
            RaisePropertyChanged("SelectedFund")
        End Set
    End Property

    Private m_SelectedRevenueLevel1 As LevelHelperClass
    Public Property SelectedRevenueLevel1() As LevelHelperClass
        Get
            Return m_SelectedRevenueLevel1
        End Get
        Set(ByVal value As LevelHelperClass)
            m_SelectedRevenueLevel1 = value
            Validate("SelectedRevenueLevel1")
            PageIsDirty = True
            RaisePropertyChanged("SelectedRevenueLevel1")
        End Set
    End Property

    Private m_SelectedRevenueLevel2 As LevelHelperClass
    Public Property SelectedRevenueLevel2() As LevelHelperClass
        Get
            Return m_SelectedRevenueLevel2
        End Get
        Set(ByVal value As LevelHelperClass)
            m_SelectedRevenueLevel2 = value
            Validate("SelectedRevenueLevel2")
            PageIsDirty = True
            RaisePropertyChanged("SelectedRevenueLevel2")
        End Set
    End Property

    Private m_SelectedRevenueLevel3 As LevelHelperClass
    Public Property SelectedRevenueLevel3() As LevelHelperClass
        Get
            Return m_SelectedRevenueLevel3
        End Get
        Set(ByVal value As LevelHelperClass)
            m_SelectedRevenueLevel3 = value
            Validate("SelectedRevenueLevel3")
            PageIsDirty = True
            RaisePropertyChanged("SelectedRevenueLevel3")
        End Set
    End Property

    Private m_SelectedRevenueLevel4 As LevelHelperClass
    Public Property SelectedRevenueLevel4() As LevelHelperClass
        Get
            Return m_SelectedRevenueLevel4
        End Get
        Set(ByVal value As LevelHelperClass)
            m_SelectedRevenueLevel4 = value
            Validate("SelectedRevenueLevel4")
            PageIsDirty = True
            RaisePropertyChanged("SelectedRevenueLevel4")
        End Set
    End Property

    Private m_SelectedExpenseRevenueCategory As ExpenseRevenueCategoryHelperClass
    Public Property SelectedExpenseRevenueCategory() As ExpenseRevenueCategoryHelperClass
        Get
            Return m_SelectedExpenseRevenueCategory
        End Get
        Set(ByVal value As ExpenseRevenueCategoryHelperClass)
            m_SelectedExpenseRevenueCategory = value
            Validate("SelectedExpenseRevenueCategory")
            PageIsDirty = True
            RaisePropertyChanged("SelectedExpenseRevenueCategory")
        End Set
    End Property

    Private m_ShowPopup As Boolean
    ''' <summary>
    ''' Setting it to False ends the dialog, which happens on a successful save, a confirmed discard
    ''' and a cancel with no changes.
    ''' </summary>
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
    ''' Copied into FiscalYearID of every LevelInfo built here, including those built only for the
    ''' duplicate check.
    ''' </summary>
    Private m_StateFiscalYearId As Integer

    Private m_IsAvailableforOutSourcedAgency As Boolean
    ''' <summary>
    ''' Unlike the selection setters, this one and IsCurrentFFY do not call Validate, so toggling
    ''' them marks the page dirty without rerunning the duplicate check.
    ''' </summary>
    Public Property IsAvailableforOutSourcedAgency As Boolean
        Get
            Return m_IsAvailableforOutSourcedAgency
        End Get
        Set(value As Boolean)
            m_IsAvailableforOutSourcedAgency = value
            RaisePropertyChanged("IsAvailableforOutSourcedAgency")
            PageIsDirty = True
        End Set
    End Property

    Private m_IsCurrentFFY As Boolean
    Public Property IsCurrentFFY As Boolean
        Get
            Return m_IsCurrentFFY
        End Get
        Set(value As Boolean)
            m_IsCurrentFFY = value
            RaisePropertyChanged("IsCurrentFFY")
            PageIsDirty = True
        End Set
    End Property

#Region " Command Handling "

    ''' <summary>
    ''' A new RelayCommand is created on each read; both handlers ignore the parameter they receive.
    ''' </summary>
    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Public ReadOnly Property BPSaveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    ''' <summary>
    ''' With no unsaved changes the dialog closes at once; otherwise the answer to the prompt is
    ''' handled in OnCancelConfirmation.
    ''' </summary>
    Private Sub OnCancel(ByVal value As Object)
        If PageIsDirty Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Cancel", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation, AddressOf OnCancelConfirmation, False)
        Else
            'Close the dialog when the Cancel button is clicked
            ShowPopup = False
        End If
    End Sub

    ''' <summary>
    ''' Yes saves and No discards and closes; Cancel, or any other result, leaves the dialog open as
    ''' it was.
    ''' </summary>
    Private Sub OnCancelConfirmation(ByVal Param As MessageBoxButtonPressedEventArgs)
        If Param.Result = MessageBoxResult.Yes Then
            ' OnSave closes the dialog only if validation passes; on failure the dialog stays open
            ' with the error summary showing.
            OnSave(Nothing)
        ElseIf Param.Result = MessageBoxResult.No Then
            ' PageIsDirty is cleared before closing so the discarded edits are no longer treated
            ' as pending.
            ClearAllValidationErrors()
            ShowValidationErrorSummaryPopup = False

            PageIsDirty = False
            ShowPopup = False
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Builds the entry from the current selections, and any selection left as Nothing leaves the
    ''' matching ID at LevelInfo's starting value. Both saving and the comparison string in Validate
    ''' use this method.
    ''' </summary>
    Private Function GetLevelInfo() As LevelInfo
        Dim levelInfoToSave As LevelInfo = New LevelInfo()
        With levelInfoToSave
            .FiscalYearID = m_StateFiscalYearId

            If Not SelectedFund Is Nothing Then
                .FundID = SelectedFund.FundVM.ID
            End If

            If Not SelectedRevenueLevel1 Is Nothing Then
                .Level1ID = SelectedRevenueLevel1.ID
            End If

            If Not SelectedRevenueLevel2 Is Nothing Then
                .Level2ID = SelectedRevenueLevel2.ID
            End If

            If Not SelectedRevenueLevel3 Is Nothing Then
                .Level3ID = SelectedRevenueLevel3.ID
            End If

            If Not SelectedExpenseRevenueCategory Is Nothing Then
                .ExpenseRevenueCategoryID = SelectedExpenseRevenueCategory.ExpenseRevenueCategoryVM.ID

            End If

            .IsAvailableForOutsourcedAgency = IsAvailableforOutSourcedAgency

            If Not SelectedRevenueLevel4 Is Nothing Then
                .Level4ID = SelectedRevenueLevel4.ID
            End If

            ' Only the Expense category sets IsExpense; Revenue and any other value store False.
            Select Case m_SelectedChartofAccountCategory
                Case ChartofAccountsCategory.Expense

                    .IsExpense = True

                Case Else

                    .IsExpense = False

            End Select

            .IsCurrentFFY = IsCurrentFFY
        End With
        Return levelInfoToSave
    End Function

    ''' <summary>
    ''' Called from the save command and from a Yes answer in the cancel prompt.
    ''' </summary>
    Private Sub OnSave(ByVal value As Object)
        ' Runs before IsValid is read so that a fund never validated is still checked for being
        ' empty or a duplicate.
        CheckPreSaveValidation()
        If IsValid Then
            IsValidationErrorSummaryVisible = False
            Dim levelInfoToSave As LevelInfo = GetLevelInfo()
            ' The save happens before the popup closes and the event fires, so listeners see the
            ' new entry already written.
            levelInfoToSave.Save()
            ShowPopup = False
            RaiseEvent ChartofAccountEntryAdded()
            PostStatusMessage(StringTable.Finance.ChartofAccounts.InformationMessages.SavedSucessfully)
        Else
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the string that LevelInfo.GetLevelInfoString builds for the given entry is
    ''' already in the caller's list, decided by exact string equality.
    ''' </summary>
    Private Function DoesLevelInfoExist(levelInfo As LevelInfo) As Boolean
        Dim levelInfoString As String
        levelInfoString = LevelInfo.GetLevelInfoString(levelInfo)
        If m_LevelInfoStrings.Contains(levelInfoString) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Called from the constructor, it replaces the six collections rather than clearing them and
    ''' then fills each from its source.
    ''' </summary>
    Private Sub Initialize()
        Funds = New ObservableCollection(Of FundHelperClass)()
        RevenueLevel1s = New ObservableCollection(Of LevelHelperClass)()
        RevenueLevel2s = New ObservableCollection(Of LevelHelperClass)
        RevenueLevel3s = New ObservableCollection(Of LevelHelperClass)
        RevenueLevel4s = New ObservableCollection(Of LevelHelperClass)
        ExpenseRevenueCategories = New ObservableCollection(Of ExpenseRevenueCategoryHelperClass)

        Dim allRevenueLevel1s As List(Of Level1) = Level1.GetAllLevel1()
        ' Disabled levels are dropped here, so IsLevelEnabled on every helper built below is True;
        ' levels 2 to 4 are filtered the same way.
        Dim eligibleLevel1s = allRevenueLevel1s.Where(Function(_Level1) _Level1.IsEnabled)
        ' Code and Name are kept as strings for display, while the helper's ID is what
        ' GetLevelInfo later stores.
        Dim level1SelectResults As List(Of LevelHelperClass) = eligibleLevel1s.Select(Function(_Level1) New LevelHelperClass() With {.ID = _Level1.ID, .LevelCode = _Level1.Code.ToString(), .LevelName = _Level1.Name.ToString(), .IsLevelEnabled = _Level1.IsEnabled}).ToList()
        For Each _LevelHelperClass As LevelHelperClass In level1SelectResults
            RevenueLevel1s.Add(_LevelHelperClass)
        Next

        Dim allRevenueLevel2s As List(Of Level2) = Level2.GetAllLevel2()
        Dim eligibleLevel2s = allRevenueLevel2s.Where(Function(_Level2) _Level2.IsEnabled)
        Dim level2SelectResults As List(Of LevelHelperClass) = eligibleLevel2s.Select(Function(_Level2) New LevelHelperClass() With {.ID = _Level2.ID, .LevelCode = _Level2.Code.ToString(), .LevelName = _Level2.Name.ToString(), .IsLevelEnabled = _Level2.IsEnabled}).ToList()
        For Each _LevelHelperClass As LevelHelperClass In level2SelectResults
            RevenueLevel2s.Add(_LevelHelperClass)
        Next

        Dim allRevenueLevel3s As List(Of Level3) = Level3.GetAllLevel3()
        Dim eligibleLevel3s = allRevenueLevel3s.Where(Function(_Level3) _Level3.IsEnabled)
        Dim level3SelectResults As List(Of LevelHelperClass) = eligibleLevel3s.Select(Function(_Level3) New LevelHelperClass() With {.ID = _Level3.ID, .LevelCode = _Level3.Code.ToString(), .LevelName = _Level3.Name.ToString(), .IsLevelEnabled = _Level3.IsEnabled}).ToList()
        For Each _LevelHelperClass As LevelHelperClass In level3SelectResults
            RevenueLevel3s.Add(_LevelHelperClass)
        Next

        Dim allRevenueLevel4s As List(Of Level4) = Level4.GetAllLevel4()
        Dim eligibleLevel4s = allRevenueLevel4s.Where(Function(_level4) _level4.IsEnabled)
        Dim level4SelectResults As List(Of LevelHelperClass) = eligibleLevel4s.Select(Function(_level4) New LevelHelperClass() With {.ID = _level4.ID, .LevelCode = _level4.Code.ToString(), .LevelName = _level4.Name.ToString(), .IsLevelEnabled = _level4.IsEnabled}).ToList()
        For Each _LevelHelperClass As LevelHelperClass In level4SelectResults
            RevenueLevel4s.Add(_LevelHelperClass)
        Next

        ' Funds are wrapped without any filter; the helper's FundVM.ID is what GetLevelInfo stores
        ' as FundID.
        Dim allFunds As IList(Of Fund) = Fund.GetAllFunds()
        For Each _Fund As Fund In allFunds
            Funds.Add(New FundHelperClass(_Fund))
        Next

        ' Categories come from ConfigurationVM's lookup, added in the order it holds them.
        For Each ExpenseRevenueCatDTO As Tormevo.Clinic.ViewModel.Lookup.ExpenseRevenueCategory In ConfigurationVM.ExpenseRevenueCategories
            ExpenseRevenueCategories.Add(New ExpenseRevenueCategoryHelperClass(ExpenseRevenueCatDTO))
        Next

    End Sub

    ''' <summary>
    ''' Errors are rebuilt from scratch on every call, so afterwards only the property named in
    ''' propertyName can carry an error. A duplicate flagged on one field disappears when another
    ''' field changes, and that other field is flagged instead if the combination still matches.
    ''' </summary>
    Private Sub Validate(ByVal propertyName As String)
        ClearAllValidationErrors()
        Dim levelInfoString As String
        Dim newLevelInfo As LevelInfo

        Select Case propertyName
            Case "SelectedFund"
                '' Do this so that the highlighting gets cleared from the custom control. Otherwise, Fund may not be highlighted correctly
                ClearValidationErrors("SelectedFund")
                ' Only the fund is required; an empty level or category adds no error of its own.
                If SelectedFund Is Nothing Then
                    AddValidationError("SelectedFund", StringTable.Finance.ChartofAccounts.ValidationErrors.EmtpyFund, MessageType.Erratum)
                End If
        End Select

        ' The candidate is built from all current selections, not only the changed one, so it is
        ' the same entry a save would write.
        newLevelInfo = GetLevelInfo()
        levelInfoString = newLevelInfo.LevelInfoString

        ' Example: with category Revenue, if the user sets SelectedRevenueLevel2 and the resulting
        ' string equals one in the list, DuplicateRevenue is attached to SelectedRevenueLevel2
        ' alone. A string listed twice still yields one error, because each match clears that
        ' field's errors before adding.
        For Each _LevelInfoString As String In m_LevelInfoStrings
            ' The Expense and Revenue branches differ only in the message; any other category
            ' value matches neither case and gets no duplicate error.
            If _LevelInfoString = levelInfoString Then
                ' same Level Info String
                Select Case m_SelectedChartofAccountCategory
                    Case ChartofAccountsCategory.Expense
                        Select Case propertyName
                            Case "SelectedFund"
                                ClearValidationErrors("SelectedFund")
                                AddValidationError("SelectedFund", StringTable.Finance.ChartofAccounts.ValidationErrors.DuplicateExpense, MessageType.Erratum)
                            Case "SelectedRevenueLevel1"
                                ClearValidationErrors("SelectedRevenueLevel1")
                                AddValidationError("SelectedRevenueLevel1", StringTable.Finance.ChartofAccounts.ValidationErrors.DuplicateExpense, MessageType.Erratum)
                            Case "SelectedRevenueLevel2"
                                ClearValidationErrors("SelectedRevenueLevel2")
                                AddValidationError("SelectedRevenueLevel2", StringTable.Finance.ChartofAccounts.ValidationErrors.DuplicateExpense, MessageType.Erratum)
                            Case "SelectedRevenueLevel3"
                                ClearValidationErrors("SelectedRevenueLevel3")
                                AddValidationError("SelectedRevenueLevel3", StringTable.Finance.ChartofAccounts.ValidationErrors.DuplicateExpense, MessageType.Erratum)
                            Case "SelectedRevenueLevel4"
                                ClearValidationErrors("SelectedRevenueLevel4")
                                AddValidationError("SelectedRevenueLevel4", StringTable.Finance.ChartofAccounts.ValidationErrors.DuplicateExpense, MessageType.Erratum)
                            Case "SelectedExpenseRevenueCategory"
                                ClearValidationErrors("SelectedExpenseRevenueCategory")
                                AddValidationError("SelectedExpenseRevenueCategory", StringTable.Finance.ChartofAccounts.ValidationErrors.DuplicateExpense, MessageType.Erratum)
                        End Select
                    Case ChartofAccountsCategory.Revenue
                        Select Case propertyName
                            Case "SelectedFund"
                                ClearValidationErrors("SelectedFund")
                                AddValidationError("SelectedFund", StringTable.Finance.ChartofAccounts.ValidationErrors.DuplicateRevenue, MessageType.Erratum)
                            Case "SelectedRevenueLevel1"
                                ClearValidationErrors("SelectedRevenueLevel1")
                                AddValidationError("SelectedRevenueLevel1", StringTable.Finance.ChartofAccounts.ValidationErrors.DuplicateRevenue, MessageType.Erratum)
                            Case "SelectedRevenueLevel2"
                                ClearValidationErrors("SelectedRevenueLevel2")
                                AddValidationError("SelectedRevenueLevel2", StringTable.Finance.ChartofAccounts.ValidationErrors.DuplicateRevenue, MessageType.Erratum)
                            Case "SelectedRevenueLevel3"
                                ClearValidationErrors("SelectedRevenueLevel3")
                                AddValidationError("SelectedRevenueLevel3", StringTable.Finance.ChartofAccounts.ValidationErrors.DuplicateRevenue, MessageType.Erratum)
                            Case "SelectedRevenueLevel4"
                                ClearValidationErrors("SelectedRevenueLevel4")
                                AddValidationError("SelectedRevenueLevel4", StringTable.Finance.ChartofAccounts.ValidationErrors.DuplicateRevenue, MessageType.Erratum)
                            Case "SelectedExpenseRevenueCategory"
                                ClearValidationErrors("SelectedExpenseRevenueCategory")
                                AddValidationError("SelectedExpenseRevenueCategory", StringTable.Finance.ChartofAccounts.ValidationErrors.DuplicateRevenue, MessageType.Erratum)
                        End Select
                End Select
            End If
        Next

        ' All six selection properties are announced again because errors on the fields not being
        ' set were just cleared, and the view must drop their highlighting.
        RaisePropertyChanged("SelectedRevenueLevel1", "SelectedRevenueLevel2", "SelectedRevenueLevel3", "SelectedRevenueLevel4", "SelectedExpenseRevenueCategory", "SelectedFund")
    End Sub

    ''' <summary>
    ''' Clears every error, then writes the fund back through its own setter when it has not been
    ''' validated yet. That rerun of the setter also sets PageIsDirty. If the fund was already
    ''' validated, no check runs here.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        ClearAllValidationErrors()

        If Not HasBeenValidated("SelectedFund") Then
            ' Assigning through the property rather than the field is what makes
            ' Validate("SelectedFund") run.
            Me.SelectedFund = m_SelectedFund
        End If

    End Sub

    ''' <summary>
    ''' Only stores its arguments and fills the pick lists; no selection is set here, so Validate
    ''' first runs when the user picks something.
    ''' </summary>
    Public Sub New(ChartofAccountCategory As ChartofAccountsCategory, levelInfoStrings As List(Of String), sFYId As Integer, title As String)
        m_StateFiscalYearId = sFYId
        m_SelectedChartofAccountCategory = ChartofAccountCategory
        ' The caller's list object itself is kept, not a copy, so strings the caller adds to it
        ' later are seen by the duplicate check.
        m_LevelInfoStrings = levelInfoStrings
        Me.PageTitle = title
        Initialize()

    End Sub


End Class
