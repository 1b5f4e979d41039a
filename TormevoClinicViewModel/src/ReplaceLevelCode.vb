Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Model
Imports Tormevo.Common.Utility

Public Class ReplaceLevelCode : Inherits ViewModelBase

#Region "Constructor"

    Public Sub New(ByVal SelectedFiscalYear As FiscalYear,
                   ByVal Level1List As List(Of Level1),
                   ByVal Level2List As List(Of Level2),
                   ByVal Level3List As List(Of Level3),
                   ByVal Level4List As List(Of Level4))
        Me.Initialize(SelectedFiscalYear, Level1List, Level2List, Level3List, Level4List)
        ' Initialize rebuilds the code list, and the setters it triggers mark the page dirty.
        ' Errors are cleared and the flag is reset afterwards so a freshly opened dialog shows
        ' no errors and closes on cancel without a prompt.
        ClearAllValidationErrors()
        PageIsDirty = False
    End Sub

#End Region

#Region "Events & Properties"

    Public Event OnCodeReplace(ByVal SelectedLevel As LevelEnum,
                               ByVal ExistingCodeID As Integer,
                               ByVal NewCodeID As Integer,
                               ByVal IsExpenses As Boolean,
                               ByVal IsRevenues As Boolean)

    ''' <summary>
    ''' Gets a list of level1 codes
    ''' </summary>
    Public Property Level1List() As List(Of Level1)
        Get
            ' The list is created lazily, so a Nothing list passed in is read as an empty
            ' list.
            If m_Level1List Is Nothing Then m_Level1List = New List(Of Level1)
            Return m_Level1List
        End Get
        Set(ByVal value As List(Of Level1))
            m_Level1List = value
        End Set
    End Property
    Private m_Level1List As List(Of Level1)

    ''' <summary>
    ''' Gets a list of level2 codes
    ''' </summary>
    Public Property Level2List() As List(Of Level2)
        Get
            If m_Level2List Is Nothing Then m_Level2List = New List(Of Level2)
            Return m_Level2List
        End Get
        Set(ByVal value As List(Of Level2))
            m_Level2List = value
        End Set
    End Property
    Private m_Level2List As List(Of Level2)

    ''' <summary>
    ''' Gets a list of level3 codes
    ''' </summary>
    Public Property Level3List() As List(Of Level3)
        Get
            If m_Level3List Is Nothing Then m_Level3List = New List(Of Level3)
            Return m_Level3List
        End Get
        Set(ByVal value As List(Of Level3))
            m_Level3List = value
        End Set
    End Property
    Private m_Level3List As List(Of Level3)

    ''' <summary>
    ''' Gets a list of level4 codes
    ''' </summary>
    Public Property Level4List() As List(Of Level4)
        Get
            If m_Level4List Is Nothing Then m_Level4List = New List(Of Level4)
            Return m_Level4List
        End Get
        Set(ByVal value As List(Of Level4))
            m_Level4List = value
        End Set

    End Property
    Private m_Level4List As List(Of Level4)

    ''' <summary>
    ''' Gets a flag indicating if expense option is selected
    ''' </summary>
    Public Property IsExpensesSelected As Boolean
        Get
            Return m_IsExpensesSelected
        End Get
        Set(value As Boolean)
            m_IsExpensesSelected = value
            ' The expense/revenue rule runs on every toggle, because turning off the last
            ' checked option must show an error at once.
            Me.Validate("ExpensesOrRevenuesSelection")
            RaisePropertyChanged("IsExpensesSelected")
            PageIsDirty = True
        End Set
    End Property
    Private m_IsExpensesSelected As Boolean

    ''' <summary>
    ''' Gets a flag indicating if revenue option is selected
    ''' </summary>
    Public Property IsRevenuesSelected As Boolean
        Get
            Return m_IsRevenuesSelected
        End Get
        Set(value As Boolean)
            m_IsRevenuesSelected = value
            Me.Validate("ExpensesOrRevenuesSelection")
            RaisePropertyChanged("IsRevenuesSelected")
            PageIsDirty = True
        End Set
    End Property
    Private m_IsRevenuesSelected As Boolean

    ''' <summary>
    ''' Gets a flag indicating if level1 option is selected
    ''' </summary>
    Public Property IsLevel1Selected As Boolean
        Get
            Return (Me.SelectedLevel = LevelEnum.Level1)
        End Get
        Set(value As Boolean)
            ' A false value is ignored. The four flags are all read from SelectedLevel, so
            ' unchecking one option changes nothing; checking another option moves the
            ' selection.
            If value Then
                Me.SelectedLevel = LevelEnum.Level1
            End If
        End Set
    End Property
    Private m_IsLevel1Selected As Boolean

    ''' <summary>
    ''' Gets a flag indicating if level2 option is selected
    ''' </summary>
    Public Property IsLevel2Selected As Boolean
        Get
            Return (Me.SelectedLevel = LevelEnum.Level2)
        End Get
        Set(value As Boolean)
            If value Then
                Me.SelectedLevel = LevelEnum.Level2
            End If
        End Set
    End Property
    Private m_IsLevel2Selected As Boolean

    ''' <summary>
    ''' Gets a flag indicating if level3 option is selected
    ''' </summary>
    Public Property IsLevel3Selected As Boolean
        Get
            Return (Me.SelectedLevel = LevelEnum.Level3)
        End Get
        Set(value As Boolean)
            If value Then
                Me.SelectedLevel = LevelEnum.Level3
            End If
        End Set
    End Property
    Private m_IsLevel3Selected As Boolean

    ''' <summary>
    ''' Gets a flag indicating if level4 option is selected
    ''' </summary>
    Public Property IsLevel4Selected As Boolean
        Get
            Return (Me.SelectedLevel = LevelEnum.Level4)
        End Get
        Set(value As Boolean)
            If value Then
                Me.SelectedLevel = LevelEnum.Level4
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a value indicating the currently selected level
    ''' </summary>
    Public Property SelectedLevel As LevelEnum
        Get
            Return m_SelectedLevel
        End Get
        Set(value As LevelEnum)
            ' Even re-selecting the current level rebuilds the code list and clears both
            ' chosen codes.
            m_SelectedLevel = value
            Me.OnLevelSelectionChanged()
            ' All four flags are raised because choosing one level turns the previously
            ' selected flag off.
            RaisePropertyChanged("IsLevel1Selected", "IsLevel2Selected", "IsLevel3Selected", "IsLevel4Selected")
            PageIsDirty = True
        End Set
    End Property
    Private m_SelectedLevel As LevelEnum = Global.Tormevo.Model.LevelEnum.Level1

    ''' <summary>
    ''' Gets or sets the ID of the existing code which has to be replaced
    ''' </summary>
    Public Property SelectedExistingCodeID As Integer?
        Get
            Return m_SelectedExistingCodeID
        End Get
        Set(value As Integer?)
            Me.m_SelectedExistingCodeID = value
            ' Only a real value is validated, so clearing the selection never shows a
            ' "required" error. CodeValidation runs again because the "same code" check
            ' depends on both IDs.
            If value.HasValue Then
                Me.Validate("SelectedExistingCodeID")
                Me.Validate("CodeValidation")
                IsValidationErrorSummaryVisible = Not IsValid
            End If
            PageIsDirty = True
            RaisePropertyChanged("SelectedExistingCodeID")
        End Set
    End Property
    Private m_SelectedExistingCodeID As Integer?

    ''' <summary>
    ''' Gets or sets the ID of the code with which the existing code is to be replaced
    ''' </summary>
    Public Property SelectedReplaceCodeID As Integer?
        Get
            Return m_SelectedReplaceCodeID
        End Get
        Set(value As Integer?)
            Me.m_SelectedReplaceCodeID = value
            If value.HasValue Then
                Me.Validate("SelectedReplaceCodeID")
                Me.Validate("CodeValidation")
                IsValidationErrorSummaryVisible = Not IsValid
            End If
            PageIsDirty = True
            RaisePropertyChanged("SelectedReplaceCodeID")
        End Set
    End Property
    Private m_SelectedReplaceCodeID As Integer?

    ''' <summary>
    ''' Gets or sets the codelist
    ''' </summary>
    Public Property CodeList() As List(Of Level)
        Get
            Return m_CodeList
        End Get
        Private Set(ByVal value As List(Of Level))
            m_CodeList = value
            ' Replacing the list clears both selections, because IDs picked from the previous
            ' level's codes do not apply to the new one. Clearing to Nothing skips validation
            ' in those setters, so the required-field errors are removed here.
            SelectedExistingCodeID = Nothing
            SelectedReplaceCodeID = Nothing
            Me.ClearValidationErrors("SelectedExistingCodeID")
            Me.ClearValidationErrors("SelectedReplaceCodeID")
            RaisePropertyChanged("CodeList")
        End Set
    End Property
    Private m_CodeList As List(Of Level)

    ''' <summary>
    ''' Gets or sets a flag indicating if popup needs to be shown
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
    Private m_ShowPopup As Boolean

    ''' <summary>
    ''' Gets or sets selected fiscal year
    ''' </summary>
    Public Property SelectedFiscalYear As FiscalYear
        Get
            Return m_SelectedFiscalYear
        End Get
        Set(value As FiscalYear)
            m_SelectedFiscalYear = value
        End Set
    End Property
    Private m_SelectedFiscalYear As FiscalYear
#End Region

#Region "Methods"

    ''' <summary>
    ''' Updates existing level lists with  the new set.
    ''' </summary>
    ''' <param name="_level1List"></param>
    ''' <param name="_level2List"></param>
    ''' <param name="_level3List"></param>
    ''' <param name="_level4List"></param>
    Public Sub UpdateLevelLists(_level1List As List(Of Level1), _level2List As List(Of Level2), _level3List As List(Of Level3), _level4List As List(Of Level4))
        ' The setters accept Nothing. Their getters then create an empty list, so a level with
        ' no codes yields an empty code list.
        Me.Level1List = _level1List
        Me.Level2List = _level2List
        Me.Level3List = _level3List
        Me.Level4List = _level4List
        ' Rebuilding the list clears both selections. Errors and the dirty flag are then
        ' reset, so the reload counts as a fresh start.
        Me.OnLevelSelectionChanged()
        ClearAllValidationErrors()
        PageIsDirty = False
    End Sub

    ''' <summary>
    ''' Initializes the levels
    ''' </summary>
    Private Sub Initialize(SelectedFiscalYear As FiscalYear, _Level1List As List(Of Level1), _Level2List As List(Of Level2), _Level3List As List(Of Level3), _Level4List As List(Of Level4))
        Me.SelectedFiscalYear = SelectedFiscalYear
        Me.Level1List = _Level1List
        Me.Level2List = _Level2List
        Me.Level3List = _Level3List
        Me.Level4List = _Level4List
        Me.OnLevelSelectionChanged()
        PageIsDirty = False
    End Sub

    ''' <summary>
    ''' Event that occures when selected level changes
    ''' </summary>
    Private Sub OnLevelSelectionChanged()
        Me.UpdateLevelsList(Me.SelectedLevel)
    End Sub

    ''' <summary>
    ''' Updates the codelist based on the selected level
    ''' </summary>
    ''' <param name="leveltoUpdate"></param>
    Private Sub UpdateLevelsList(leveltoUpdate As LevelEnum)
        m_CodeList = New List(Of Level)
        Select Case leveltoUpdate
            Case Is = LevelEnum.Level1
                For Each level1 As Level1 In Me.Level1List
                    m_CodeList.Add(CType(level1, Level))
                Next
            Case Is = LevelEnum.Level2
                For Each level2 As Level2 In Me.Level2List
                    m_CodeList.Add(CType(level2, Level))
                Next
            Case Is = LevelEnum.Level3
                For Each level3 As Level3 In Me.Level3List
                    m_CodeList.Add(CType(level3, Level))
                Next
            Case Is = LevelEnum.Level4
                For Each level4 As Level4 In Me.Level4List
                    m_CodeList.Add(CType(level4, Level))
                Next
        End Select
        ' Assigning through the property, not just the field, runs the setter, which clears
        ' both selections and raises the CodeList change. The field is already filled, so the
        ' setter's assignment changes nothing.
        Me.CodeList = m_CodeList
    End Sub

    ''' <summary>
    ''' Performs pre save validations
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        ' Every rule runs from a clean slate, so errors left over from an earlier
        ' ValidateReplace do not block a new search.
        Me.ClearAllValidationErrors()
        Me.Validate("SelectedExistingCodeID")
        Me.Validate("SelectedReplaceCodeID")
        Me.Validate("ExpensesOrRevenuesSelection")
        Me.Validate("CodeValidation")
    End Sub

    ''' <summary>
    ''' Validates a particular property
    ''' </summary>
    ''' <param name="PropertyName">Property name to be validated</param>
    Private Sub Validate(PropertyName As String)

        ' Each rule keeps its errors under its own key and clears only that key, so one rule
        ' re-running never removes another rule's errors.
        Me.ClearValidationErrors(PropertyName)

        ' Validate SelectedExistingCodeID property
        If String.Equals(PropertyName, "SelectedExistingCodeID") Then

            ' Check for existing code selection
            If Not Me.SelectedExistingCodeID.HasValue Then
                Me.AddValidationError("SelectedExistingCodeID", StringTable.Finance.ChartofAccounts.ValidationErrors.ExistingCodeSelectionRequired, MessageType.Erratum)
            End If

            ' Validate SelectedReplaceCodeID property
        ElseIf String.Equals(PropertyName, "SelectedReplaceCodeID") Then

            ' Check for replace code selection
            If Not Me.SelectedReplaceCodeID.HasValue Then
                Me.AddValidationError("SelectedReplaceCodeID", StringTable.Finance.ChartofAccounts.ValidationErrors.ReplaceCodeSelectionRequired, MessageType.Erratum)
            End If


        ElseIf String.Equals(PropertyName, "CodeValidation") Then

            ' The equality check runs only when both codes are chosen. A missing code is
            ' reported by its own rule, not here.
            If Me.SelectedExistingCodeID.HasValue AndAlso Me.SelectedReplaceCodeID.HasValue Then
                If Me.SelectedExistingCodeID = Me.SelectedReplaceCodeID Then
                    Me.AddValidationError("CodeValidation", StringTable.Finance.ChartofAccounts.ValidationErrors.InValidLevelCodeSelection, MessageType.Erratum)
                End If
            End If

            ' Validate IsExpensesOrRevenuesSelected property
        ElseIf String.Equals(PropertyName, "ExpensesOrRevenuesSelection") Then
            If Not Me.IsExpensesSelected AndAlso
               Not Me.IsRevenuesSelected Then
                Me.AddValidationError("ExpensesOrRevenuesSelection", StringTable.Finance.ChartofAccounts.ValidationErrors.ExpensesOrRevenuesSelectionRequired, MessageType.Erratum)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Performs validations for replace functionality.
    ''' </summary>
    Public Sub ValidateReplace()

        ' This clears every error, including those from CheckPreSaveValidation. Only the
        ' duplicate checks below decide IsValid for the replace.
        Me.ClearAllValidationErrors()

        ' ParentVM must be a ChartOfAccounts. The cast fails for any other type. The parent is
        ' used only when expenses or revenues are selected.
        Dim parentChartOfAccounts As ChartOfAccounts = CType(ParentVM, ChartOfAccounts)

        If (Me.IsExpensesSelected) Then
            ' The level info strings are taken from the parent's expense entries, and the
            ' parent checks that combination for duplicates.
            Dim levelinfoList As List(Of String) = parentChartOfAccounts.ChartofAccountExpenseHelperVMList.Select(Function(x) x.LevelInfoVM.LevelInfoString).ToList()

            ' Validate LevelInfoStrings combination against expense helper vm list
            If Not parentChartOfAccounts.ValidateLevelInfoStrings(levelinfoList) Then
                Me.AddValidationError("COAExpenseLevelInfoStrings", StringTable.FINANCE.ChartOfAccounts.ValidationErrors.DuplicateExpense, MessageType.Erratum)
            End If

        End If

        If (Me.IsRevenuesSelected) Then
            Dim levelinfoList As List(Of String) = parentChartOfAccounts.ChartofAccountRevenuehelperVMList.Select(Function(x) x.LevelInfoVM.LevelInfoString).ToList()

            ' Validate LevelInfoStrings combination against revenue helper vm list
            If Not parentChartOfAccounts.ValidateLevelInfoStrings(levelinfoList) Then
                Me.AddValidationError("COARevenueLevelInfoStrings", StringTable.FINANCE.ChartofAccounts.ValidationErrors.DuplicateRevenue, MessageType.Erratum)
            End If

        End If

    End Sub
#End Region

#Region "Commands"
    'Command for searching the matches of the selected code before replacing
    Public ReadOnly Property SearchCommand() As ICommand
        Get
            ' A new command is created on each read. It has no CanExecute logic, so the search
            ' can always be started and validation happens inside OnSearch.
            Return New RelayCommand(AddressOf OnSearch)
        End Get
    End Property

    ''' <summary>
    ''' Ok command
    ''' </summary>
    ''' <param name="value">Command input parameter</param>
    Private Sub OnSearch(value As Object)
        Me.CheckPreSaveValidation()
        IsValidationErrorSummaryVisible = Not IsValid

        If (Me.IsValid) Then
            ' The .Value calls rely on IsValid: the pre-save rules add an error whenever
            ' either code is missing. SelectedFiscalYear must be set at this point.
            Dim count As Integer = LevelInfo.GetLevelInfoCountByLevelID(SelectedFiscalYear.ID, Me.SelectedLevel, SelectedExistingCodeID.Value, IsExpensesSelected, IsRevenuesSelected)

            ' A count of zero only posts a status message. The replace runs only after the
            ' user confirms a positive count.
            If (count > 0) Then
                ' The format string receives the match count. For example, a count of 3
                ' appears in the message as 3.
                Me.ShowMessageBox(String.Format(StringTable.FINANCE.ChartOfAccounts.InformationMessages.SelectedCodeMatchesFound, count),
                                  "Confirm Replace",
                                  MessageBoxButton.YesNo,
                                  MessageBoxImage.Exclamation, AddressOf Me.OnConfirmation, False)
            Else
                PostStatusMessage(StringTable.FINANCE.ChartOfAccounts.InformationMessages.NoMatchesForTheSelectedCode)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Performns code replace
    ''' </summary>
    ''' <param name="Param"></param>
    Private Sub OnConfirmation(Param As MessageBoxButtonPressedEventArgs)
        ' Any answer other than Yes leaves all data unchanged and keeps the dialog open.
        If Param.Result = MessageBoxResult.Yes Then

            Me.ValidateReplace()

            ' If valid, perform code replace
            If Me.IsValid Then
                ' The level and the expense/revenue flags are passed exactly as they were
                ' checked by ValidateReplace.
                Dim flag As Boolean = LevelInfo.UpdateLevelInfoWithReplacedCode(SelectedFiscalYear.ID, SelectedLevel, SelectedExistingCodeID.Value, SelectedReplaceCodeID.Value, IsExpensesSelected, IsRevenuesSelected)
                If (flag) Then
                    PostStatusMessage(StringTable.FINANCE.ChartOfAccounts.InformationMessages.CodeReplaceSuccessful)
                    ' The event is raised only after a successful update, before the dialog
                    ' closes, so the caller can refresh with the values that were replaced.
                    RaiseEvent OnCodeReplace(SelectedLevel, SelectedExistingCodeID.Value, SelectedReplaceCodeID.Value, IsExpensesSelected, IsRevenuesSelected)
                    Me.ShowPopup = False
                Else
                    ' On failure the dialog stays open with its selections intact, so the user
                    ' can try again.
                    PostStatusMessage(StringTable.FINANCE.ChartOfAccounts.InformationMessages.CodeReplaceFailed)
                End If
            Else
                ' The summary is shown here because ValidateReplace does not set it.
                IsValidationErrorSummaryVisible = True
            End If
        End If

    End Sub
    'Command For Replacing confirmation -- Cancel 
    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
    Private Sub OnCancel(value As Object)
        ' A prompt appears only when a change was made since the dialog was opened or its
        ' lists were last reloaded.
        If Me.PageIsDirty Then 'If page is changed all data will be lost on cancel.
            Me.ShowMessageBox(StringTable.FINANCE.ChartOfAccounts.PromptMessages.CancelMessage,
                   "Confirm Cancel",
                   MessageBoxButton.YesNo,
                   MessageBoxImage.Exclamation, AddressOf Me.OnCancelConfirmation, False)
        Else
            ShowPopup = False
        End If
    End Sub

    ''' <summary>
    ''' On confirmation if cancel button is clicked
    ''' </summary>
    ''' <param name="Param"></param>
    Private Sub OnCancelConfirmation(Param As MessageBoxButtonPressedEventArgs)
        If Param.Result = MessageBoxResult.Yes Then
            Me.ShowPopup = False
        End If
    End Sub
#End Region


End Class
