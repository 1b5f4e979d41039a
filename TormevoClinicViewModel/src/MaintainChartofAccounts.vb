' Coordinates a fund and fiscal-year selector, a child ChartOfAccounts view model and a
' ReplaceLevelCode popup view model that share one MessageBoxVM. The constructor runs Initialize,
' which builds the selector at once but creates the two child view models inside the action given
' to StartAsynchronousTasks, with IsPageLoading set until that action finishes. Dirty state,
' validation and saving are delegated to ChartOfAccountsVM, and saving goes ahead only after
' pre-save validation passes. A selector change reloads the child for the new fiscal year. Copy
' and add-revenue/expense offer to save unsaved edits first.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Framework.Properties
Imports Microsoft.Practices.Composite.Presentation.Events
Imports Tormevo.Model
Imports Tormevo.Common.Reports
Imports Tormevo.Utils.Extensions

''' <summary>
''' View Model for maintaining chart of accounts.
''' </summary>
Public Class MaintainChartofAccounts
    Inherits ViewModelBase


#Region "Member Variables"

    ''' <summary>
    ''' Replaced by OnAddNextFiscalyear, so the FundSelectorChanged handler has to be moved to each
    ''' new instance.
    ''' </summary>
    Private m_FundSelectorVM As FundSelector
    Private m_ChartOfAccountsVM As ChartOfAccounts
    ''' <summary>
    ''' Backing value for HelpLink, filled with the default help topic the first time HelpLink is
    ''' read while it is empty.
    ''' </summary>
    Public Property m_HelpLink As String
    Private m_ReplaceLevelCodeVM As ReplaceLevelCode

#End Region

#Region "Commands"

    ''' <summary>
    ''' Each read builds a new RelayCommand, so its can-execute lambda reads PageIsReadOnly at the
    ''' time it is evaluated.
    ''' </summary>
    Public ReadOnly Property AddNextFiscalyearCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnAddNextFiscalyear, Function() (Not PageIsReadOnly))
        End Get
    End Property

    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Public ReadOnly Property SaveCommand As ICommand
        Get
            ' Save is enabled only when the page is editable and the child view model reports
            ' unsaved changes.
            Return New RelayCommand(AddressOf OnSave, Function() (Not PageIsReadOnly AndAlso PageIsDirty))
        End Get
    End Property

    Public ReadOnly Property CopyCommand As ICommand
        Get
            ' No can-execute condition is given, so copy is not tied to the read-only state.
            Return New RelayCommand(AddressOf OnCopy)
        End Get
    End Property

    Public ReadOnly Property AddRevenueExpenseCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnAddRevenueExpense, Function() (Not PageIsReadOnly))
        End Get
    End Property

    Public ReadOnly Property ReplaceCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnReplace, Function() (Not PageIsReadOnly))
        End Get
    End Property

#End Region

#Region "Properties"
    Public Overrides Property HelpLink As String
        Get
            If String.IsNullOrEmpty(m_HelpLink) Then
                m_HelpLink = Help.Maintain_Chart_of_Accounts
            End If
            Return m_HelpLink
        End Get
        Set(value As String)
            m_HelpLink = value
            RaisePropertyChanged("HelpLink")
        End Set
    End Property

    ''' <summary>
    ''' The getter ignores the base flag and reflects only the child, so it returns False until
    ''' ChartOfAccountsVM has been created.
    ''' </summary>
    Public Overrides Property PageIsDirty() As Boolean
        Get
            If (ChartOfAccountsVM IsNot Nothing AndAlso ChartOfAccountsVM.PageIsDirty) Then
                Return True
            End If
            Return False
        End Get
        Set(value As Boolean)
            ' Only a False value is pushed to the child. Setting True changes only the base flag,
            ' which the getter never reads.
            If Not value Then
                ChartOfAccountsVM.PageIsDirty = value
            End If
            MyBase.PageIsDirty = value
        End Set
    End Property

    ''' <summary>
    '''   Gets or sets the FundSelectorVM property. 
    ''' </summary>
    Public Property FundSelectorVM() As FundSelector
        Get
            Return m_FundSelectorVM
        End Get
        Set(value As FundSelector)
            m_FundSelectorVM = value
            RaisePropertyChanged("FundSelectorVM")
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other setters, this one raises no property-change notification.
    ''' </summary>
    Public Property ChartOfAccountsVM() As ChartOfAccounts
        Get
            Return m_ChartOfAccountsVM
        End Get
        Set(value As ChartOfAccounts)
            m_ChartOfAccountsVM = value
        End Set
    End Property


    ''' <summary>
    ''' Base-class errors come first, followed by the child view model's errors.
    ''' </summary>
    Public Overrides ReadOnly Property ValidationErrors As System.Collections.Generic.IEnumerable(Of System.Tuple(Of String, MessageType))
        Get
            Dim errors As IEnumerable(Of Tuple(Of String, MessageType)) = MyBase.ValidationErrors

            errors = errors.Concat(ChartOfAccountsVM.ValidationErrors)

            Return errors
        End Get
    End Property

    Public Property ReplaceLevelCodeVM() As ReplaceLevelCode
        Get
            Return m_ReplaceLevelCodeVM
        End Get
        Set(value As ReplaceLevelCode)
            m_ReplaceLevelCodeVM = value
            RaisePropertyChanged("ReplaceLevelCodeVM")
        End Set
    End Property

#End Region

#Region "Functions"
    ''' <summary>
    '''  Perform the data validation rules
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        ' Pre-save validation is carried out entirely by the child view model.
        ChartOfAccountsVM.CheckPreSaveValidation()
    End Sub

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Create a new instance of MaintainChartofAccounts.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' Set before Initialize so error tracking is on before the child view models are built.
        ListenforErrorChanges = True
        Initialize()
    End Sub
#End Region

#Region "Command Implementations"
    Private Sub OnAddNextFiscalyear(value As Object)
        ' For each year type, the last saved fiscal year is taken and a new one starts one year
        ' later. If the last start falls in year N, the new year starts in N+1 and is labelled
        ' "FFY N+2".
        Dim nextRevenueExpenseYear = FiscalYear.GetFinalFiscalYearThatHasBeenSaved(YearTypeEnum.RevenueExpense)
        Dim nextRevenueExpense = New FiscalYear() With {
                .StartDate = DateAdd(DateInterval.Year, 1, nextRevenueExpenseYear.StartDate),
                .Description = "FFY " & DateAdd(DateInterval.Year, 2, nextRevenueExpenseYear.StartDate).Year.ToString(),
                .YearTypeID = YearTypeEnum.RevenueExpense
            }

        Dim nextStateYear = FiscalYear.GetFinalFiscalYearThatHasBeenSaved(YearTypeEnum.State)
        Dim nextState = New FiscalYear() With {
                .StartDate = DateAdd(DateInterval.Year, 1, nextStateYear.StartDate),
                .Description = "State " & DateAdd(DateInterval.Year, 2, nextStateYear.StartDate).Year.ToString(),
                .YearTypeID = YearTypeEnum.[State]
            }

        ' Unlike the two years above, the calendar expense label is just the new start year, N+1,
        ' with no prefix.
        Dim nextCalExpenseYear = FiscalYear.GetFinalFiscalYearThatHasBeenSaved(YearTypeEnum.CalendarExpense)
        Dim nextCalEmployeeNames = New FiscalYear() With {
                .StartDate = DateAdd(DateInterval.Year, 1, nextCalExpenseYear.StartDate),
                .Description = DateAdd(DateInterval.Year, 1, nextCalExpenseYear.StartDate).Year.ToString(),
                .YearTypeID = YearTypeEnum.CalendarExpense
            }

        FiscalYear.SaveOrUpdateFiscalYear(nextRevenueExpense)
        FiscalYear.SaveOrUpdateFiscalYear(nextState)
        FiscalYear.SaveOrUpdateFiscalYear(nextCalEmployeeNames)

        ' The extra Unreserved year is added only when the configured state FIPS code equals 37.
        If SystemConfiguration.Current.StateFipsCode = 37 Then
            Dim nextCalendarYear = FiscalYear.GetFinalFiscalYearThatHasBeenSaved(YearTypeEnum.Unreserved)
            Dim nextCalendar = New FiscalYear() With {
                .StartDate = DateAdd(DateInterval.Year, 1, nextCalendarYear.StartDate),
                .Description = DateAdd(DateInterval.Year, 1, nextCalendarYear.StartDate).Year.ToString(),
                .YearTypeID = YearTypeEnum.Unreserved
            }

            FiscalYear.SaveOrUpdateFiscalYear(nextCalendar)
        End If

        ' The selected year is kept across the selector rebuild. The handler is detached from the
        ' old selector so it no longer triggers refreshes. It is attached to the new one only
        ' after SelectedYear is restored, so restoring the year cannot run RefreshChartofAccounts.
        Dim selectedYear As Integer = FundSelectorVM.SelectedYear
        RemoveHandler FundSelectorVM.FundSelectorChanged, AddressOf RefreshChartofAccounts
        FundSelectorVM = New FundSelector(AppPermissionCode, True)
        FundSelectorVM.SelectedYear = selectedYear
        AddHandler FundSelectorVM.FundSelectorChanged, AddressOf RefreshChartofAccounts

        PostStatusMessage(StringTable.Finance.ChartofAccounts.InformationMessages.NextFiscalYearAdded)
    End Sub

    Private Sub Initialize()
        MessageBoxVM = New MessageBoxVM
        ' The selector is created synchronously because the background action reads its
        ' SelectedFiscalYear.
        FundSelectorVM = New FundSelector(AppPermissionCode, True)
        AddHandler FundSelectorVM.FundSelectorChanged, AddressOf RefreshChartofAccounts

        IsPageLoading = True
        StartAsynchronousTasks(New Action() _
            {
                Sub()
                    ' The child is loaded for the selector's current fiscal year. m_FundSelectorVM
                    ' and FundSelectorVM refer to the same instance here.
                    ChartOfAccountsVM = New ChartOfAccounts(m_FundSelectorVM.SelectedFiscalYear)
                    ChartOfAccountsVM.MessageBoxVM = MessageBoxVM
                    AddHandler ChartOfAccountsVM.RefreshErrorsList, AddressOf RefreshMaintainchartofAccountsErrorsList
                    ' The popup receives the child's four level lists as they are at creation.
                    ' OnReplace passes in fresh lists each time the popup opens.
                    ReplaceLevelCodeVM = New ReplaceLevelCode(FundSelectorVM.SelectedFiscalYear, ChartOfAccountsVM.Level1List, ChartOfAccountsVM.Level2List, ChartOfAccountsVM.Level3List, ChartOfAccountsVM.Level4List)
                    ReplaceLevelCodeVM.MessageBoxVM = MessageBoxVM
                    ReplaceLevelCodeVM.ParentVM = ChartOfAccountsVM
                    AddHandler ReplaceLevelCodeVM.OnCodeReplace, AddressOf OnCodeReplace
                    IsPageLoading = False
                End Sub
            })
    End Sub

    Private Sub OnCopy(value As Object)
        ' With unsaved edits, the user is asked first. Otherwise the copy-codes popup opens
        ' directly.
        If PageIsDirty Then
            ShowMessageBox(StringTable.Finance.ChartofAccounts.PromptMessages.ConfirmCopyCodes, "Confirm Copy", MessageBoxButton.YesNo, MessageBoxImage.Exclamation, AddressOf CopyCodesConfirmation, False)
        Else
            ChartOfAccountsVM.ShowCopycodesPopup()
        End If
    End Sub

    ''' <summary>
    ''' On Yes, the page is saved and the popup opens only if validation passed. Any other answer
    ''' does nothing.
    ''' </summary>
    Private Sub CopyCodesConfirmation(confirmation As MessageBoxButtonPressedEventArgs)
        If confirmation.Result = MessageBoxResult.Yes Then
            OnSave(Nothing)
            If IsValid Then
                ChartOfAccountsVM.ShowCopycodesPopup()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs when the child raises RefreshErrorsList. It revalidates and shows the error summary
    ''' only while errors remain.
    ''' </summary>
    Private Sub RefreshMaintainchartofAccountsErrorsList()
        CheckPreSaveValidation()
        If (IsValid) Then
            IsValidationErrorSummaryVisible = False
        Else
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    ''' <summary>
    ''' Saving clears PageIsDirty afterwards, which through the setter also clears the child's dirty
    ''' flag. If validation fails, nothing is saved and the error summary is shown.
    ''' </summary>
    Private Sub OnSave(value As Object)
        'save the updated state of the page
        CheckPreSaveValidation()
        If (IsValid) Then
            IsValidationErrorSummaryVisible = False
            ChartOfAccountsVM.Save()
            PageIsDirty = False
        Else
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    Private Sub OnCancel(value As Object)
        ' Publishes a navigate-back request with a Nothing payload.
        EventAggregatorService.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    Private Sub OnAddRevenueExpense(value As Object)
        If PageIsDirty Then
            ' The command parameter travels with the prompt and comes back to
            ' SavechangesConfirmation as e.PassedParameter.
            ShowMessageBox(StringTable.Finance.ChartofAccounts.PromptMessages.ConfirmSave, "Save changes Confirmation", MessageBoxButton.YesNo, MessageBoxImage.Exclamation, value, AddressOf SavechangesConfirmation, False, False)
        Else
            ChartOfAccountsVM.AddRevenueExpense(value)
        End If
    End Sub

    Private Sub SavechangesConfirmation(e As MessageBoxButtonPressedEventArgs)
        ' Yes saves first and adds only if the save passed validation. No adds without saving. Any
        ' other result does nothing.
        Select Case e.Result
            Case MessageBoxResult.Yes
                OnSave(Nothing)
                If IsValid Then
                    ChartOfAccountsVM.AddRevenueExpense(e.PassedParameter)
                End If
            Case MessageBoxResult.No
                ChartOfAccountsVM.AddRevenueExpense(e.PassedParameter)
        End Select
    End Sub

    Private Sub RefreshChartofAccounts()
        ' The fiscal year must be set on the child before RefreshLevelsInformation runs.
        ' PageIsDirty is cleared right after the work is scheduled, not after the reload finishes.
        Me.IsPageLoading = True
        'set the fiscal year from selector to the chartofaccount view model so the data would be refreshed
        StartAsynchronousTasks(New Action() _
            {
                Sub()
                    ChartOfAccountsVM.FiscalYear = FundSelectorVM.SelectedFiscalYear
                    ChartOfAccountsVM.RefreshLevelsInformation()
                    ReplaceLevelCodeVM.SelectedFiscalYear = FundSelectorVM.SelectedFiscalYear
                    IsPageLoading = False
                End Sub
            })


        'reset the page indirty flag
        PageIsDirty = False

    End Sub

    ''' <summary>
    ''' The level lists may have changed since the popup was built, so they are passed in again. The
    ''' revenue and expense choices are reset before the popup is shown.
    ''' </summary>
    Private Sub OnReplace(value As Object)
        ReplaceLevelCodeVM.UpdateLevelLists(ChartOfAccountsVM.Level1List, ChartOfAccountsVM.Level2List, ChartOfAccountsVM.Level3List, ChartOfAccountsVM.Level4List)

        ReplaceLevelCodeVM.IsExpensesSelected = False
        ReplaceLevelCodeVM.IsRevenuesSelected = False

        ReplaceLevelCodeVM.ShowPopup = True

        ChartOfAccountsVM.ClearAllValidationErrors()

    End Sub

    ''' <summary>
    ''' If the flag was False, restoring it also clears the child's flag through the setter. If it
    ''' was True, only the base flag is set.
    ''' </summary>
    Private Sub OnCodeReplace(selectedLevel As LevelEnum, existingCodeID As Integer, newCodeID As Integer, IsExpenses As Boolean, IsRevenues As Boolean)
        ' by default, entering our code that would call enter data sync is causing page  to become dirty, 
        ' overrule our page setting for this action
        Dim hasChanges As Boolean = PageIsDirty
        ChartOfAccountsVM.OnCodeReplace(selectedLevel, existingCodeID, newCodeID, IsExpenses, IsRevenues)
        PageIsDirty = hasChanges
    End Sub

#End Region

End Class
