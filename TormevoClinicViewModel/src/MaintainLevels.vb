' Backs a popup for maintaining one chart-of-accounts level (1 to 4): a list of entries with a
' name, a code and an enabled flag, plus one description text for that level. The constructor
' loads the stored description and the level's entries into RevenueLevelstoEdit. Add and Update
' change only that in-memory list, flagging rows with IsAdded or HasBeenEdited. Save writes only
' the flagged or toggled rows to the matching Level1 to Level4 store, then the description, and
' raises LevelsUpdated. Dirty state combines this object's flag with each row's own flag.
Imports Tormevo.Model
Imports Tormevo.Common
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Public Class MaintainLevels
	Inherits ViewModelBase

	Public Property IsLevelEnabled As Boolean
	''' <summary>
	''' Which of the four level tables this popup edits; set by Initialize and used by Add and Save
	''' to pick the store. Values outside 1 to 4 match no case.
	''' </summary>
	Public Property SelectedLevel As Integer
	Dim m_SelectedRevenueLeveltoEdit As LevelHelperClass
	''' <summary>
	''' While True, Validate treats an empty LevelName or LevelCode as an error. It is set only
	''' around Add, so Save and the clearing of fields after an add do not require them.
	''' </summary>
	Dim m_IsAddButtonClicked As Boolean
	''' <summary>
	''' Chooses which stored LevelDescription record is loaded and saved; fixed at construction.
	''' </summary>
	Dim m_IsExpense As Boolean

	Public Property LevelPopupHeader As String = Nothing
	Public Property LevelDescriptionHeader As String = Nothing
	Public Property LevelAddorEditHeader As String = Nothing

	Public Property ShowPopup() As Boolean
		Get
			Return m_ShowPopup
		End Get
		Set(ByVal value As Boolean)
			m_ShowPopup = value
			RaisePropertyChanged("ShowPopup")
		End Set
	End Property
	Dim m_ShowPopup As Boolean

	''' <summary>
	''' Every assignment, including the one in Initialize, marks the page dirty and re-runs the
	''' required-text rule for the description.
	''' </summary>
	Public Property LevelDescriptiontoEdit() As String
		Get
			Return m_LevelDescriptiontoEdit
		End Get
		Set(ByVal value As String)
			m_LevelDescriptiontoEdit = value
			PageIsDirty = True
			Validate("LevelDescriptiontoEdit")
			RaisePropertyChanged("LevelDescriptiontoEdit")
		End Set
	End Property
	Dim m_LevelDescriptiontoEdit As String


	''' <summary>
	''' Edit buffer shared by Add and Update; setting it marks the page dirty and validates it under
	''' the current add-flag rule.
	''' </summary>
	Public Property LevelName() As String
		Get
			Return m_LevelName
		End Get
		Set(ByVal value As String)
			m_LevelName = value
			PageIsDirty = True
			Validate("LevelName")
			RaisePropertyChanged("LevelName")
		End Set
	End Property
	Dim m_LevelName As String


	Public Property LevelCode() As String
		Get
			Return m_LevelCode
		End Get
		Set(ByVal value As String)
			m_LevelCode = value
			PageIsDirty = True
			Validate("LevelCode")
			RaisePropertyChanged("LevelCode")
		End Set
	End Property
	Dim m_LevelCode As String

	''' <summary>
	''' Lazily created so PageIsDirty and the loaders can use it before any assignment; it holds
	''' both stored rows and unsaved added rows.
	''' </summary>
	Public Property RevenueLevelstoEdit() As ObservableCollection(Of LevelHelperClass)
		Get
			If m_RevenueLeveltoEdit Is Nothing Then
				m_RevenueLeveltoEdit = New ObservableCollection(Of LevelHelperClass)
			End If
			Return m_RevenueLeveltoEdit
		End Get
		Set(ByVal value As ObservableCollection(Of LevelHelperClass))
			m_RevenueLeveltoEdit = value
			RaisePropertyChanged("RevenueLevelstoEdit")
		End Set
	End Property
	Dim m_RevenueLeveltoEdit As ObservableCollection(Of LevelHelperClass)

	Public Property SelectedRevenueLeveltoEdit As LevelHelperClass
		Get
			Return m_SelectedRevenueLeveltoEdit
		End Get

		Set(ByVal value As LevelHelperClass)
			' Picking a non-null row copies its name and code into the edit buffer through their
			' setters, which also marks the page dirty. Clearing the selection leaves the buffer
			' as it is.
			m_SelectedRevenueLeveltoEdit = value
			If value IsNot Nothing Then
				EditLevelNameAvailable()
			End If
			RaisePropertyChanged("SelectedRevenueLeveltoEdit")
		End Set
	End Property
	''' <summary>
	''' Dirty if any row reports dirty or the base flag is set. Setting False also clears every
	''' row's flag, so a discard or reload leaves nothing pending; setting True touches only the
	''' base flag.
	''' </summary>
	Public Overrides Property PageIsDirty As Boolean
		Get
			If RevenueLevelstoEdit.Count > 0 Then
				For Each item In RevenueLevelstoEdit
					If item.PageIsDirty Then Return True
				Next
			End If
			Return MyBase.PageIsDirty
		End Get
		Set(ByVal value As Boolean)
			If (value = False) Then
				If RevenueLevelstoEdit.Count > 0 Then
					For Each item In RevenueLevelstoEdit
						item.PageIsDirty = False
					Next
				End If
			End If
			MyBase.PageIsDirty = value
		End Set
	End Property
	''' <summary>
	''' Each read builds a new RelayCommand. Add, update and save are disabled when the page is
	''' read-only; cancel never is.
	''' </summary>
	Public ReadOnly Property AddCommand As ICommand
		Get
			Return New RelayCommand(AddressOf OnAdd, Function() Not PageIsReadOnly)
		End Get
	End Property

	Public ReadOnly Property UpdateCommand As ICommand
		Get
			Return New RelayCommand(AddressOf OnUpdate, Function() Not PageIsReadOnly)
		End Get
	End Property

	Public ReadOnly Property BPSaveCommand As ICommand
		Get
			Return New RelayCommand(AddressOf OnSave, Function() Not PageIsReadOnly)
		End Get
	End Property

	Public ReadOnly Property BPCancelCommand As ICommand
		Get
			Return New RelayCommand(AddressOf OnCancel)
		End Get
	End Property


	''' <summary>
	''' Raised after a successful save and after a discard, so the owner can close or refresh.
	''' </summary>
	Public Event LevelsUpdated()

	''' <summary>
	''' m_IsExpense must be set before Initialize, which uses it to fetch the description record.
	''' </summary>
	Public Sub New(ByVal LevelNumber As Integer, ByVal IsExpense As Boolean)
		m_IsExpense = IsExpense
		Initialize(LevelNumber)
	End Sub
	Private Sub EditLevelNameAvailable()
		LevelName = SelectedRevenueLeveltoEdit.LevelName
		LevelCode = SelectedRevenueLeveltoEdit.LevelCode
	End Sub

	''' <summary>
	''' Applies the edit buffer to the selected row. Both fields must be non-blank, and neither may
	''' match another row ignoring case; for example, renaming to "cash" when another row is "CASH"
	''' is refused. For each row the name is checked before the code.
	''' </summary>
	Private Sub OnUpdate(value As Object)
		If SelectedRevenueLeveltoEdit Is Nothing Then Return
		If String.IsNullOrWhiteSpace(LevelName) Then
			PostStatusMessage(StringTable.Finance.ChartofAccounts.ValidationErrors.EmptyLevelName)
			Return
		ElseIf String.IsNullOrWhiteSpace(LevelCode) Then
			PostStatusMessage(StringTable.Finance.ChartofAccounts.ValidationErrors.EmptyLevelCode)
			Return
		End If
		For Each other In RevenueLevelstoEdit
			If other IsNot SelectedRevenueLeveltoEdit Then
				If other.LevelName.ToUpper = LevelName.ToUpper Then
					PostStatusMessage(StringTable.Finance.ChartofAccounts.InformationMessages.DuplicateLevelName)
					Return
				ElseIf other.LevelCode.ToUpper = LevelCode.ToUpper Then
					PostStatusMessage(StringTable.Finance.ChartofAccounts.InformationMessages.DuplicateLevelCode)
					Return
				End If
			End If
		Next
		' The target row is found by exact, case-sensitive equality with the selected row's
		' current name, and only the first match is changed; HasBeenEdited makes Save write it.
		For Each item In RevenueLevelstoEdit
			If item.LevelName.Equals(SelectedRevenueLeveltoEdit.LevelName) Then
				item.LevelName = LevelName
				item.LevelCode = LevelCode
				LevelName = String.Empty
				LevelCode = String.Empty
				item.HasBeenEdited = True
				Exit For
			End If
		Next
		' Re-announces the collection so bindings re-read the changed row.
		RaisePropertyChanged("RevenueLevelstoEdit")
	End Sub
	''' <summary>
	''' Adds the buffer as a new unsaved row. Setting the add flag first makes
	''' CheckPreSaveValidation require both name and code; duplicates are then checked against every
	''' row, ignoring case.
	''' </summary>
	Private Sub OnAdd(value As Object)
		m_IsAddButtonClicked = True
		CheckPreSaveValidation()
		If IsValid Then
			For Each item In RevenueLevelstoEdit
				If item.LevelName.ToUpper = LevelName.ToUpper Then
					PostStatusMessage(StringTable.Finance.ChartofAccounts.InformationMessages.DuplicateLevelName)
					Return
				ElseIf item.LevelCode.ToUpper = LevelCode.ToUpper Then
					PostStatusMessage(StringTable.Finance.ChartofAccounts.InformationMessages.DuplicateLevelCode)
					Return
				End If
			Next
			IsValidationErrorSummaryVisible = False
			Dim counter As Integer
			' All four cases append the same row. A SelectedLevel outside 1 to 4 adds nothing but
			' still clears the buffer.
			Select Case SelectedLevel
				Case 1
					' DisplayOrder is the count of rows in the list plus 1. For example, 5 saved
					' levels give 6. The count includes unsaved rows, so a second add before a
					' save gets 7.
					counter = RevenueLevelstoEdit.Count
					RevenueLevelstoEdit.Add(New LevelHelperClass() With {.LevelCode = LevelCode, .LevelName = LevelName, .DisplayOrder = counter + 1, .IsLevelEnabled = True, .IsAdded = True})
				Case 2
					counter = RevenueLevelstoEdit.Count
					RevenueLevelstoEdit.Add(New LevelHelperClass() With {.LevelCode = LevelCode, .LevelName = LevelName, .DisplayOrder = counter + 1, .IsLevelEnabled = True, .IsAdded = True})
				Case 3
					counter = RevenueLevelstoEdit.Count
					RevenueLevelstoEdit.Add(New LevelHelperClass() With {.LevelCode = LevelCode, .LevelName = LevelName, .DisplayOrder = counter + 1, .IsLevelEnabled = True, .IsAdded = True})
				Case 4
					counter = RevenueLevelstoEdit.Count
					RevenueLevelstoEdit.Add(New LevelHelperClass() With {.LevelCode = LevelCode, .LevelName = LevelName, .DisplayOrder = counter + 1, .IsLevelEnabled = True, .IsAdded = True})
			End Select
			' Reset before clearing the buffer, because Validate would otherwise flag the cleared
			' fields as empty.
			m_IsAddButtonClicked = False
			LevelName = String.Empty
			LevelCode = String.Empty
		Else
			' On failure the add flag stays True, so later edits to name or code keep being
			' checked as required.
			IsValidationErrorSummaryVisible = True
		End If
	End Sub
	Private Sub OnSave(value As Object)
		' Clearing the add flag means only the description is required here, so a blank edit
		' buffer does not block saving.
		m_IsAddButtonClicked = False
		CheckPreSaveValidation()
		If IsValid Then
			IsValidationErrorSummaryVisible = False
			' The record for the expense flag is reused, or a new one is created. Only the current
			' level's description field is overwritten; the other three keep their loaded values.
			Dim LevelDesp As LevelDescription = LevelDescription.GetFirstLevelDescription(m_IsExpense)
			If LevelDesp Is Nothing Then
				LevelDesp = New LevelDescription
			End If
			' Every disabled row, not only newly disabled ones, is checked against the current
			' fiscal year's LevelInfo records. The first row still in use shows a message and
			' stops the save before any write; for example, one disabled row with two matching
			' records blocks all pending changes.
			Dim lstleveldisable As List(Of LevelHelperClass) = RevenueLevelstoEdit.Where(Function(_LevelHelperClass) Not _LevelHelperClass.IsLevelEnabled).ToList()
			If lstleveldisable.Count > 0 Then
				For Each item In lstleveldisable
					Select Case SelectedLevel
						Case 1
							Dim lstLevelInfos As List(Of LevelInfo) = LevelInfo.GetLevelInfosbyLevelIDforCurrentFiscalYear(LevelInfoLevels.Level1, item.ID)
							If lstLevelInfos.Count > 0 Then
								ShowMessageBox(String.Format(StringTable.Finance.ChartofAccounts.InformationMessages.LevelUsedinCOA, item.LevelName), "In usage by COA", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
								Exit Sub
							End If
						Case 2
							Dim lstLevelInfos As List(Of LevelInfo) = LevelInfo.GetLevelInfosbyLevelIDforCurrentFiscalYear(LevelInfoLevels.Level2, item.ID)
							If lstLevelInfos.Count > 0 Then
								ShowMessageBox(String.Format(StringTable.Finance.ChartofAccounts.InformationMessages.LevelUsedinCOA, item.LevelName), "In usage by COA", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
								Exit Sub
							End If
						Case 3
							Dim lstLevelInfos As List(Of LevelInfo) = LevelInfo.GetLevelInfosbyLevelIDforCurrentFiscalYear(LevelInfoLevels.Level3, item.ID)
							If lstLevelInfos.Count > 0 Then
								ShowMessageBox(String.Format(StringTable.Finance.ChartofAccounts.InformationMessages.LevelUsedinCOA, item.LevelName), "In usage by COA", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
								Exit Sub
							End If
						Case 4
							Dim lstLevelInfos As List(Of LevelInfo) = LevelInfo.GetLevelInfosbyLevelIDforCurrentFiscalYear(LevelInfoLevels.Level4, item.ID)
							If lstLevelInfos.Count > 0 Then
								ShowMessageBox(String.Format(StringTable.Finance.ChartofAccounts.InformationMessages.LevelUsedinCOA, item.LevelName), "In usage by COA", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
								Exit Sub
							End If
					End Select
				Next
			End If
			' A row is written only if it was added, its enabled flag differs from its loaded
			' value, or Update edited it; unchanged rows are skipped. Each write copies ID, name,
			' code, display order and enabled flag.
			Select Case SelectedLevel
				Case 1
					For Each item In RevenueLevelstoEdit
						If item.IsAdded Or item.IsLevelEnabled <> item.LevelEnabledInitialValue Or item.HasBeenEdited Then
							Dim _Level1 = New Level1() With {.ID = item.ID}
							_Level1.Name = item.LevelName
							_Level1.Code = item.LevelCode
							_Level1.DisplayOrder = item.DisplayOrder
							_Level1.IsEnabled = item.IsLevelEnabled
							Level1.AddorUpdateLevel1(_Level1)
						End If
					Next
					LevelDesp.Level1Description = LevelDescriptiontoEdit
				Case 2
					For Each item In RevenueLevelstoEdit
						If item.IsAdded Or item.IsLevelEnabled <> item.LevelEnabledInitialValue Or item.HasBeenEdited Then
							Dim _Level2 = New Level2() With {.ID = item.ID}
							_Level2.Name = item.LevelName
							_Level2.Code = item.LevelCode
							_Level2.DisplayOrder = item.DisplayOrder
							_Level2.IsEnabled = item.IsLevelEnabled
							Level2.AddorUpdateLevel2(_Level2)
						End If
					Next
					LevelDesp.Level2Description = LevelDescriptiontoEdit
				Case 3
					For Each item In RevenueLevelstoEdit
						If item.IsAdded Or item.IsLevelEnabled <> item.LevelEnabledInitialValue Or item.HasBeenEdited Then
							Dim _Level3 = New Level3() With {.ID = item.ID}
							_Level3.Name = item.LevelName
							_Level3.Code = item.LevelCode
							_Level3.DisplayOrder = item.DisplayOrder
							_Level3.IsEnabled = item.IsLevelEnabled
							Level3.AddorUpdateLevel3(_Level3)
						End If
					Next
					LevelDesp.Level3Description = LevelDescriptiontoEdit
				Case 4
					For Each item In RevenueLevelstoEdit
						If item.IsAdded Or item.IsLevelEnabled <> item.LevelEnabledInitialValue Or item.HasBeenEdited Then
							Dim _Level4 = New Level4() With {.ID = item.ID}
							_Level4.Name = item.LevelName
							_Level4.Code = item.LevelCode
							_Level4.DisplayOrder = item.DisplayOrder
							_Level4.IsEnabled = item.IsLevelEnabled
							Level4.AddorUpdateLevel4(_Level4)
						End If
					Next
					LevelDesp.Level4Description = LevelDescriptiontoEdit
			End Select
			' The description is saved after the rows, then the popup closes and listeners are
			' told.
			LevelDescription.AddorUpdateLevelDescription(LevelDesp)
			PostStatusMessage(StringTable.Finance.ChartofAccounts.InformationMessages.SavedSucessfully)
			ShowPopup = False
			RaiseEvent LevelsUpdated()
		Else
				IsValidationErrorSummaryVisible = True
			End If
	End Sub
	''' <summary>
	''' Required-text rules for each field: name and code only while the add flag is set, the
	''' description always. Each case first clears that field's old errors, so a corrected value
	''' removes its message.
	''' </summary>
	Private Sub Validate(propertyName As String)
		Select Case propertyName
			Case "LevelCode"
				ClearValidationErrors("LevelCode")
				If m_IsAddButtonClicked Then
					If String.IsNullOrWhiteSpace(LevelCode) Then
						AddValidationError("LevelCode", StringTable.Finance.ChartofAccounts.ValidationErrors.EmptyLevelCode, MessageType.Erratum)
					End If
				End If
			Case "LevelName"

				ClearValidationErrors("LevelName")
				If m_IsAddButtonClicked Then
					If String.IsNullOrWhiteSpace(LevelName) Then
						AddValidationError("LevelName", StringTable.Finance.ChartofAccounts.ValidationErrors.EmptyLevelName, MessageType.Erratum)
					End If
				End If

			Case "LevelDescriptiontoEdit"
				ClearValidationErrors("LevelDescriptiontoEdit")

				If String.IsNullOrWhiteSpace(LevelDescriptiontoEdit) Then
					AddValidationError("LevelDescriptiontoEdit", StringTable.Finance.ChartofAccounts.ValidationErrors.EmptyLevelDescription, MessageType.Erratum)
				End If

		End Select
	End Sub

	''' <summary>
	''' A dirty, editable page asks Yes/No/Cancel. A read-only or clean page discards at once
	''' without asking.
	''' </summary>
	Private Sub OnCancel(value As Object)
		If Me.PageIsDirty Then
			If PageIsReadOnly Then
				CancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
			Else
				ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save",
				MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation, AddressOf CancelConfirmation, False)
			End If

		Else
			CancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
		End If

	End Sub

	Private Sub CancelConfirmation(e As MessageBoxButtonPressedEventArgs)

		' No discards: it clears errors and every dirty flag and closes the popup. Yes runs the
		' normal save, which may still stop on validation or usage and leave the popup open.
		' Cancel, or any other result, does nothing.
		If e.Result = MessageBoxResult.No Then
			RaiseEvent LevelsUpdated()
			ClearAllValidationErrors()
			PageIsDirty = False
			ShowPopup = False
		ElseIf e.Result = MessageBoxResult.Yes Then
			OnSave(Nothing)


		End If

	End Sub

	''' <summary>
	''' Sets the level, headers and description, then loads rows. Assigning the description runs its
	''' setter, so a missing stored description is flagged at once; the dirty flag this sets is
	''' cleared at the end. A LevelNumber outside 1 to 4 leaves the headers unset and the list
	''' empty.
	''' </summary>
	Private Sub Initialize(ByVal LevelNumber As Integer)
		m_IsAddButtonClicked = False
		SelectedLevel = LevelNumber
		Dim LevelDesp As LevelDescription = LevelDescription.GetFirstLevelDescription(m_IsExpense)
		If LevelDesp Is Nothing Then
			LevelDesp = New LevelDescription
		End If
		Select Case LevelNumber
			Case 1

				LevelPopupHeader = "Add or Edit Level 1 Information"
				LevelDescriptionHeader = "Level 1 Description"
				LevelAddorEditHeader = "Add New Level 1 Information"
				LevelDescriptiontoEdit = LevelDesp.Level1Description
			Case 2

				LevelPopupHeader = "Edit Level 2 Information"
				LevelDescriptionHeader = "Level 2 Description"
				LevelAddorEditHeader = "Add New Level 2 Information"
				LevelDescriptiontoEdit = LevelDesp.Level2Description

			Case 3

				LevelPopupHeader = "Edit Level 3 Information"
				LevelDescriptionHeader = "Level 3 Description"
				LevelAddorEditHeader = "Add New Level 3 Information"
				LevelDescriptiontoEdit = LevelDesp.Level3Description

			Case 4

				LevelPopupHeader = "Edit Level 4 Information"
				LevelDescriptionHeader = "Level 4 Description"
				LevelAddorEditHeader = "Add New Level 4 Information"
				LevelDescriptiontoEdit = LevelDesp.Level4Description
		End Select
		UpdateRevenueLevelstoEdit(LevelNumber)
		PageIsDirty = False
	End Sub

	''' <summary>
	''' Appends, without clearing, one helper row per stored entry of the given level.
	''' LevelEnabledInitialValue records the loaded enabled state so Save can detect toggles. Loaded
	''' rows get no IsAdded flag, so they are written only if changed.
	''' </summary>
	Private Sub UpdateRevenueLevelstoEdit(ByVal levelNumber As Integer)

		Select Case levelNumber
			Case 1
				Dim allLevels As List(Of LevelHelperClass) = Level1.GetAllLevel1.Select(Function(_Level1) New LevelHelperClass() With {
										.ID = _Level1.ID,
										.LevelCode = _Level1.Code.ToString(),
										.LevelName = _Level1.Name.ToString(),
										.IsLevelEnabled = _Level1.IsEnabled,
										.LevelEnabledInitialValue = _Level1.IsEnabled
									}).ToList()
				For Each item In allLevels
					RevenueLevelstoEdit.Add(item)
				Next
			Case 2
				Dim allLevels As List(Of LevelHelperClass) = Level2.GetAllLevel2.Select(Function(_Level2) New LevelHelperClass() With {
										.ID = _Level2.ID,
										.LevelCode = _Level2.Code.ToString(),
										.LevelName = _Level2.Name.ToString(),
										 .IsLevelEnabled = _Level2.IsEnabled,
										.LevelEnabledInitialValue = _Level2.IsEnabled
									}).ToList()
				For Each item In allLevels
					RevenueLevelstoEdit.Add(item)
				Next
			Case 3
				Dim allLevels As List(Of LevelHelperClass) = Level3.GetAllLevel3.Select(Function(_Level3) New LevelHelperClass() With {
										.ID = _Level3.ID,
										.LevelCode = _Level3.Code.ToString(),
										.LevelName = _Level3.Name.ToString(),
										.IsLevelEnabled = _Level3.IsEnabled,
										.LevelEnabledInitialValue = _Level3.IsEnabled
									}).ToList()
				For Each item In allLevels
					RevenueLevelstoEdit.Add(item)
				Next
			Case 4
				Dim allLevels As List(Of LevelHelperClass) = Level4.GetAllLevel4.Select(Function(_Level4) New LevelHelperClass() With {
										.ID = _Level4.ID,
										.LevelCode = _Level4.Code.ToString(),
										.LevelName = _Level4.Name.ToString(),
										.IsLevelEnabled = _Level4.IsEnabled,
										.LevelEnabledInitialValue = _Level4.IsEnabled
									}).ToList()
				For Each item In allLevels
					RevenueLevelstoEdit.Add(item)
				Next
		End Select
	End Sub

	''' <summary>
	''' Clears all errors, then re-assigns each field not yet validated to itself. This runs its
	''' setter, and so Validate, making IsValid reflect the current add-flag rule. These assignments
	''' also mark the page dirty.
	''' </summary>
	Public Overrides Sub CheckPreSaveValidation()

		ClearAllValidationErrors()
		If Not HasBeenValidated("LevelCode") Then LevelCode = m_LevelCode
		If Not HasBeenValidated("LevelName") Then LevelName = m_LevelName
		If Not HasBeenValidated("LevelDescriptiontoEdit") Then LevelDescriptiontoEdit = m_LevelDescriptiontoEdit
	End Sub

End Class
