' Lets the user search a vendor's redeemed items, either food instruments or EBT transactions
' depending on the mode given to the constructor, for one fictional participant within a redeemed
' date range, and pick rows to add. The constructor stores the mode, size, optional paid date and
' participant ID, then loads default dates and the participant list; when a paid date is given,
' date editing is disabled and only rows with that exact paid date can be selected. A search
' validates the participant and dates, fetches rows through Model.ComplianceBuy, wraps them and
' hands them to SyncItems, which replaces Items and hooks a PropertyChanged handler on each row so
' the select-all flag and the Items validation follow individual checkboxes. Closing requires at
' least one selected row, and the selected rows must share one calendar paid date; the user is
' then asked to confirm.
Imports System.ComponentModel
Imports System.Windows.Input
Imports Tormevo.Framework

Public Class ComplianceBuyAddItemsPopup
  Inherits PopupBase

  ''' <summary>
  ''' The mode drives every label, tooltip and fetch below; in the text switches any value other
  ''' than EBTTransactions falls through to the food instrument text.
  ''' </summary>
  Public Enum ComplianceBuyAddItemsPopupModeEnum
    FoodInstruments = 0
    EBTTransactions = 1
  End Enum

#Region " Construction "

  ''' <summary>
  ''' PopupMode and PaidDate must be assigned before OnLoadData, because it uses the mode to choose
  ''' which participants to fetch and IsDateEditingEnabled, derived from PaidDate, to choose the
  ''' date range.
  ''' </summary>
  Public Sub New(Optional PopupMode As ComplianceBuyAddItemsPopupModeEnum = ComplianceBuyAddItemsPopupModeEnum.FoodInstruments,
                 Optional PaidDate As Date? = Nothing,
                 Optional MockParticipantID As Integer? = Nothing)

    Me.PopupMode = PopupMode

    Me.ControlWidth = "640"
    Me.ControlHeight = "480"

    Me.PaidDate = PaidDate
    Me.MockParticipantID = MockParticipantID

    Me.OnLoadData()
  End Sub

#End Region

#Region " Overrides "

  ''' <summary>
  ''' The getter always derives the title from the mode, so a value assigned through the setter is
  ''' passed to the base but is not what this property returns.
  ''' </summary>
  Public Overrides Property PageTitle As String
    Get
      Select Case Me.PopupMode
        Case ComplianceBuyAddItemsPopupModeEnum.EBTTransactions
          Return StringTable.ComplianceBuyAddItemsPopup.EBTTitle
        Case Else
          Return StringTable.ComplianceBuyAddItemsPopup.FITitle
      End Select
    End Get
    Set(value As String)
      MyBase.PageTitle = value
    End Set
  End Property

#End Region

#Region " Fonts "

  ''' <summary>
  ''' This property and those that follow in this region return StringTable text; where an EBT and
  ''' an FI variant both exist, EBT mode gets the EBT text and any other mode the FI text.
  ''' </summary>
  Public ReadOnly Property SearchTitle As String
    Get
      Return StringTable.ComplianceBuyAddItemsPopup.SearchTitle
    End Get
  End Property

  Public ReadOnly Property FictionalParticipantLabel As String
    Get
      Return StringTable.ComplianceBuyAddItemsPopup.FictionalParticipantLabel
    End Get
  End Property

  Public ReadOnly Property FictionalParticipantToolTip As String
    Get
      Select Case Me.PopupMode
        Case ComplianceBuyAddItemsPopupModeEnum.EBTTransactions
          Return StringTable.ComplianceBuyAddItemsPopup.FictionalParticipantEBTToolTip
        Case Else
          Return StringTable.ComplianceBuyAddItemsPopup.FictionalParticipantFIToolTip
      End Select
    End Get
  End Property

  Public ReadOnly Property RedeemedDateLabel As String
    Get
      Return StringTable.ComplianceBuyAddItemsPopup.RedeemedDateLabel
    End Get
  End Property

  Public ReadOnly Property RedeemedDateToolTip As String
    Get
      Select Case Me.PopupMode
        Case ComplianceBuyAddItemsPopupModeEnum.EBTTransactions
          Return StringTable.ComplianceBuyAddItemsPopup.RedeemedDateEBTToolTip
        Case Else
          Return StringTable.ComplianceBuyAddItemsPopup.RedeemedDateFIToolTip
      End Select
    End Get
  End Property

  Public ReadOnly Property RedeemedStartDateLabel As String
    Get
      Return StringTable.ComplianceBuyAddItemsPopup.RedeemedStartDateLabel
    End Get
  End Property

  Public ReadOnly Property RedeemedStartDateToolTip As String
    Get
      Select Case Me.PopupMode
        Case ComplianceBuyAddItemsPopupModeEnum.EBTTransactions
          Return StringTable.ComplianceBuyAddItemsPopup.RedeemedStartDateEBTToolTip
        Case Else
          Return StringTable.ComplianceBuyAddItemsPopup.RedeemedStartDateFIToolTip
      End Select
    End Get
  End Property

  Public ReadOnly Property RedeemedEndDateLabel As String
    Get
      Return StringTable.ComplianceBuyAddItemsPopup.RedeemedEndDateLabel
    End Get
  End Property

  Public ReadOnly Property RedeemedEndDateToolTip As String
    Get
      Select Case Me.PopupMode
        Case ComplianceBuyAddItemsPopupModeEnum.EBTTransactions
          Return StringTable.ComplianceBuyAddItemsPopup.RedeemedEndDateEBTToolTip
        Case Else
          Return StringTable.ComplianceBuyAddItemsPopup.RedeemedEndDateFIToolTip
      End Select
    End Get
  End Property

  Public ReadOnly Property SearchButtonLabel As String
    Get
      Return StringTable.ComplianceBuyAddItemsPopup.SearchButtonLabel
    End Get
  End Property

  Public ReadOnly Property SearchButtonToolTip As String
    Get
      Select Case Me.PopupMode
        Case ComplianceBuyAddItemsPopupModeEnum.EBTTransactions
          Return StringTable.ComplianceBuyAddItemsPopup.SearchButtonEBTToolTip
        Case Else
          Return StringTable.ComplianceBuyAddItemsPopup.SearchButtonFIToolTip
      End Select
    End Get
  End Property

  Public ReadOnly Property ClearButtonLabel As String
    Get
      Return StringTable.ComplianceBuyAddItemsPopup.ClearButtonLabel
    End Get
  End Property

  Public ReadOnly Property ClearButtonToolTip As String
    Get
      Select Case Me.PopupMode
        Case ComplianceBuyAddItemsPopupModeEnum.EBTTransactions
          Return StringTable.ComplianceBuyAddItemsPopup.ClearButtonEBTToolTip
        Case Else
          Return StringTable.ComplianceBuyAddItemsPopup.ClearButtonFIToolTip
      End Select
    End Get
  End Property

  Public ReadOnly Property GridLabel As String
    Get
      Select Case Me.PopupMode
        Case ComplianceBuyAddItemsPopupModeEnum.EBTTransactions
          Return StringTable.ComplianceBuyAddItemsPopup.EBTGridLabel
        Case Else
          Return StringTable.ComplianceBuyAddItemsPopup.FIGridLabel
      End Select
    End Get
  End Property

  Public ReadOnly Property GridToolTip As String
    Get
      Select Case Me.PopupMode
        Case ComplianceBuyAddItemsPopupModeEnum.EBTTransactions
          Return StringTable.ComplianceBuyAddItemsPopup.EBTGridToolTip
        Case Else
          Return StringTable.ComplianceBuyAddItemsPopup.FIGridToolTip
      End Select
    End Get
  End Property

  Public ReadOnly Property IsSelectedColumnToolTip As String
    Get
      Select Case Me.PopupMode
        Case ComplianceBuyAddItemsPopupModeEnum.EBTTransactions
          Return StringTable.ComplianceBuyAddItemsPopup.IsSelectedEBTColumnToolTip
        Case Else
          Return StringTable.ComplianceBuyAddItemsPopup.IsSelectedFIColumnToolTip
      End Select
    End Get
  End Property

  Public ReadOnly Property IsSelectedToolTip As String
    Get
      Select Case Me.PopupMode
        Case ComplianceBuyAddItemsPopupModeEnum.EBTTransactions
          Return StringTable.ComplianceBuyAddItemsPopup.IsSelectedEBTToolTip
        Case Else
          Return StringTable.ComplianceBuyAddItemsPopup.IsSelectedFIToolTip
      End Select
    End Get
  End Property

  Public ReadOnly Property FictionalParticipantColumnLabel As String
    Get
      Return StringTable.ComplianceBuyAddItemsPopup.FictionalParticipantColumnLabel
    End Get
  End Property

  Public ReadOnly Property FictionalParticipantColumnToolTip As String
    Get
      Return StringTable.ComplianceBuyAddItemsPopup.FictionalParticipantColumnToolTip
    End Get
  End Property

  Public ReadOnly Property RedeemedDateColumnLabel As String
    Get
      Return StringTable.ComplianceBuyAddItemsPopup.RedeemedDateColumnLabel
    End Get
  End Property

  Public ReadOnly Property RedeemedDateColumnToolTip As String
    Get
      Select Case Me.PopupMode
        Case ComplianceBuyAddItemsPopupModeEnum.EBTTransactions
          Return StringTable.ComplianceBuyAddItemsPopup.RedeemedDateColumnEBTToolTip
        Case Else
          Return StringTable.ComplianceBuyAddItemsPopup.RedeemedDateColumnFIToolTip
      End Select
    End Get
  End Property

  Public ReadOnly Property RedeemedAmountColumnLabel As String
    Get
      Return StringTable.ComplianceBuyAddItemsPopup.RedeemedAmountColumnLabel
    End Get
  End Property

  Public ReadOnly Property RedeemedAmountColumnToolTip As String
    Get
      Select Case Me.PopupMode
        Case ComplianceBuyAddItemsPopupModeEnum.EBTTransactions
          Return StringTable.ComplianceBuyAddItemsPopup.RedeemedAmountColumnEBTToolTip
        Case Else
          Return StringTable.ComplianceBuyAddItemsPopup.RedeemedAmountColumnFIToolTip
      End Select
    End Get
  End Property

  Public ReadOnly Property SerialNumberColumnLabel As String
    Get
      Return StringTable.ComplianceBuyAddItemsPopup.SerialNumberColumnLabel
    End Get
  End Property

  Public ReadOnly Property SerialNumberColumnToolTip As String
    Get
      Return StringTable.ComplianceBuyAddItemsPopup.SerialNumberColumnToolTip
    End Get
  End Property

  Public ReadOnly Property PrintedByColumnLabel As String
    Get
      Return StringTable.ComplianceBuyAddItemsPopup.PrintedByColumnLabel
    End Get
  End Property

  Public ReadOnly Property PrintedByColumnToolTip As String
    Get
      Return StringTable.ComplianceBuyAddItemsPopup.PrintedByColumnToolTip
    End Get
  End Property

  Public ReadOnly Property SaveButtonLabel As String
    Get
      Return StringTable.ComplianceBuyAddItemsPopup.SaveButtonLabel
    End Get
  End Property

  Public ReadOnly Property SaveButtonToolTip As String
    Get
      Select Case Me.PopupMode
        Case ComplianceBuyAddItemsPopupModeEnum.EBTTransactions
          Return StringTable.ComplianceBuyAddItemsPopup.SaveButtonEBTToolTip
        Case Else
          Return StringTable.ComplianceBuyAddItemsPopup.SaveButtonFIToolTip
      End Select
    End Get
  End Property

  Public ReadOnly Property CancelButtonLabel As String
    Get
      Return StringTable.ComplianceBuyAddItemsPopup.CancelButtonLabel
    End Get
  End Property

  Public ReadOnly Property CancelButtonToolTip As String
    Get
      Select Case Me.PopupMode
        Case ComplianceBuyAddItemsPopupModeEnum.EBTTransactions
          Return StringTable.ComplianceBuyAddItemsPopup.CancelButtonEBTToolTip
        Case Else
          Return StringTable.ComplianceBuyAddItemsPopup.CancelButtonFIToolTip
      End Select
    End Get
  End Property

  Public ReadOnly Property EBTUniqueTransactionIDColumnLabel As String
    Get
      Return StringTable.ComplianceBuyAddItemsPopup.EBTUniqueTransactionIDColumnLabel
    End Get
  End Property


  Public ReadOnly Property EBTUniqueTransactionIDColumnToolTip As String
    Get
      Return StringTable.ComplianceBuyAddItemsPopup.EBTUniqueTransactionIDColumnToolTip
    End Get
  End Property

  ''' <summary>
  ''' Dates are editable only when no paid date was supplied; the PaidDate setter also raises a
  ''' change for this property so bindings refresh.
  ''' </summary>
  Public ReadOnly Property IsDateEditingEnabled As Boolean
    Get
      Return Not Me.PaidDate.HasValue
    End Get
  End Property

#End Region

#Region " Fields "

  Private m_MockParticipants As List(Of Model.MockParticipant)
  ''' <summary>
  ''' The getter creates an empty list on first access, so callers never receive Nothing from it;
  ''' the setter ignores assignment of the same list reference.
  ''' </summary>
  Public Property MockParticipants As List(Of Model.MockParticipant)
    Get
      If m_MockParticipants Is Nothing Then m_MockParticipants = New List(Of Model.MockParticipant)()
      Return m_MockParticipants
    End Get
    Set(value As List(Of Model.MockParticipant))
      If m_MockParticipants Is value Then Return
      m_MockParticipants = value
      Me.ProcessPropertyChanged(False, "MockParticipants")
    End Set
  End Property

  Private m_MockParticipant As Model.MockParticipant
  Public Property MockParticipant As Model.MockParticipant
    Get
      Return m_MockParticipant
    End Get
    Set(value As Model.MockParticipant)
      If m_MockParticipant Is value Then Return
      m_MockParticipant = value
      Me.ProcessPropertyChanged(False, "MockParticipant")
    End Set
  End Property

  Private m_PaidDate As Date?
  Public Property PaidDate As Date?
    Get
      Return m_PaidDate
    End Get
    Set(value As Date?)
      ' Object.Equals compares the nullable values, so two Nothing values count as equal and no
      ' change is raised.
      If Object.Equals(m_PaidDate, value) Then Return
      m_PaidDate = value
      Me.ProcessPropertyChanged(False, "PaidDate", "IsDateEditingEnabled")
    End Set
  End Property

  Private m_MockParticipantID As Integer?
  Public Property MockParticipantID As Integer?
    Get
      Return m_MockParticipantID
    End Get
    Set(value As Integer?)
      If Object.Equals(m_MockParticipantID, value) Then Return
      m_MockParticipantID = value
      Me.ProcessPropertyChanged(False, "MockParticipantID")
    End Set
  End Property

  Private m_RedeemedStartDate As Date?
  Public Property RedeemedStartDate As Date?
    Get
      Return m_RedeemedStartDate
    End Get
    Set(value As Date?)
      If Object.Equals(m_RedeemedStartDate, value) Then Return
      m_RedeemedStartDate = value
      Me.ProcessPropertyChanged(False, "RedeemedStartDate")
    End Set
  End Property

  Private m_RedeemedEndDate As Date?
  Public Property RedeemedEndDate As Date?
    Get
      Return m_RedeemedEndDate
    End Get
    Set(value As Date?)
      If Object.Equals(m_RedeemedEndDate, value) Then Return
      m_RedeemedEndDate = value
      Me.ProcessPropertyChanged(False, "RedeemedEndDate")
    End Set
  End Property

#End Region

#Region " Calculated Properties "

  ''' <summary>
  ''' With only two modes, exactly one of these two visibility flags is true at any time.
  ''' </summary>
  Public ReadOnly Property EBTTransactionsVisible As Boolean
    Get
      Return Me.PopupMode = ComplianceBuyAddItemsPopupModeEnum.EBTTransactions
    End Get
  End Property

  Public ReadOnly Property FoodInstrumentsVisible As Boolean
    Get
      Return Me.PopupMode = ComplianceBuyAddItemsPopupModeEnum.FoodInstruments
    End Get
  End Property

  Private m_SelectAllItems As Boolean
  ''' <summary>
  ''' Changing this bulk-updates every row, so a row's checkbox and this flag can be kept in step
  ''' without each row's change triggering a recount.
  ''' </summary>
  Public Property SelectAllItems As Boolean
    Get
      Return m_SelectAllItems
    End Get
    Set(value As Boolean)
      If m_SelectAllItems = value Then Return
      Try
        ' The row handlers are detached first; otherwise every IsSelected change in the loop would
        ' run IsSelectedHandler, which recounts and overwrites m_SelectAllItems while the loop is
        ' still running.
        Me.RemoveGridHandlers()
        m_SelectAllItems = value
        Me.Items.ForEach(Sub(m)
                           ' Rows locked by a paid-date mismatch are never selected. For example,
                           ' with three rows of which one is locked, selecting all checks two and
                           ' clears the locked one.
                           m.IsSelected = value AndAlso m.PageIsUpdateEnabled
                         End Sub)
      Finally
        ' This runs in Finally, so the handlers are restored and the change is raised even if a
        ' row setter throws.
        Me.AddGridHandlers()
        Me.ProcessPropertyChanged("SelectAllItems")

      End Try
    End Set
  End Property

  Private m_Items As List(Of ComplianceBuyRedeemedItemVM)
  ''' <summary>
  ''' Like MockParticipants, this lazily creates an empty list, so a stored Nothing still reads back
  ''' as an empty list.
  ''' </summary>
  Public Property Items As List(Of ComplianceBuyRedeemedItemVM)
    Get
      If m_Items Is Nothing Then m_Items = New List(Of ComplianceBuyRedeemedItemVM)()
      Return m_Items
    End Get
    Set(value As List(Of ComplianceBuyRedeemedItemVM))
      If m_Items Is value Then Return
      m_Items = value
      Me.ProcessPropertyChanged("Items")
    End Set
  End Property

#End Region

#Region " Internal Properties "

  Private m_PopupMode As ComplianceBuyAddItemsPopupModeEnum
  ''' <summary>
  ''' Set only by the constructor; raising the two visibility properties keeps panels bound to them
  ''' in step with the mode.
  ''' </summary>
  Private Property PopupMode As ComplianceBuyAddItemsPopupModeEnum
    Get
      Return m_PopupMode
    End Get
    Set(value As ComplianceBuyAddItemsPopupModeEnum)
      If m_PopupMode = value Then Return
      m_PopupMode = value
      Me.ProcessPropertyChanged("PopupMode", "EBTTransactionsVisible", "FoodInstrumentsVisible")
    End Set
  End Property

#End Region

#Region " Commands "

  ''' <summary>
  ''' Each read builds a new RelayCommand around OnSearch; there is no shared command instance or
  ''' can-execute rule.
  ''' </summary>
  Public ReadOnly Property SearchCommand As ICommand
    Get
      Return New RelayCommand(AddressOf Me.OnSearch)
    End Get
  End Property

  Public ReadOnly Property ClearCommand As ICommand
    Get
      Return New RelayCommand(AddressOf Me.OnClear)
    End Get
  End Property

#End Region

#Region " Control Helpers "

  ''' <summary>
  ''' Attached to every row by AddGridHandlers and reacts only to IsSelected changes from that row.
  ''' </summary>
  Private Sub IsSelectedHandler(sender As Object, args As PropertyChangedEventArgs)
    Select Case args.PropertyName
      Case "IsSelected"
        ' Select-all becomes True when the number of updatable rows equals the number of selected
        ' rows. With four rows, three of them updatable, checking those three gives 3 = 3 and
        ' True; unchecking one gives 3 against 2 and False. With no updatable rows and nothing
        ' selected it is 0 = 0 and True. The field is written directly because the setter would
        ' loop over and reselect every row.
        Me.m_SelectAllItems = Me.Items.Where(Function(m) m.PageIsUpdateEnabled).Count = Me.Items.Where(Function(m) m.IsSelected).Count
        Me.RaisePropertyChanged("SelectAllItems")
        ' Revalidating Items here makes the nothing-selected and mixed-date errors appear and
        ' clear as the user clicks.
        Me.ValidateProperties(False, "Items")
      Case Else
        Return
    End Select
  End Sub

  ''' <summary>
  ''' Works on the field rather than the property so it does not create an empty list just to detach
  ''' from it.
  ''' </summary>
  Private Sub RemoveGridHandlers()
    If m_Items Is Nothing Then Return
    Me.m_Items.ForEach(Sub(m) RemoveHandler m.PropertyChanged, AddressOf Me.IsSelectedHandler)
  End Sub

  Private Sub AddGridHandlers()
    ' Detaching first means a row that already has the handler never gets a second copy;
    ' RemoveHandler on a row without it does nothing.
    Me.RemoveGridHandlers()
    If Me.m_Items Is Nothing Then Return
    Me.m_Items.ForEach(Sub(m) AddHandler m.PropertyChanged, AddressOf Me.IsSelectedHandler)
  End Sub

#End Region

  ''' <summary>
  ''' Returns True when no participants were loaded, or when a positive participant ID was supplied
  ''' but none of the loaded participants has it; an ID that is Nothing or not above zero counts as
  ''' no preselection.
  ''' </summary>
  Private Function MissingMockParticipantData() As Boolean
    If Me.MockParticipants Is Nothing Then
      Return True
    ElseIf Not Me.MockParticipants.Any Then
      Return True
    ElseIf Me.MockParticipantID.GetValueOrDefault(0) > 0 AndAlso Not Me.MockParticipants.Where(Function(m) m.ID = Me.MockParticipantID.Value).Any Then
      Return True
    End If
    Return False
  End Function

  ''' <summary>
  ''' Shows the mode's no-participants message and returns True when participant data is missing, so
  ''' a caller can stop before showing the popup; it returns False without any message otherwise.
  ''' </summary>
  Public Function InformedHasMissingMockParticipantData() As Boolean
    If Me.MissingMockParticipantData Then
      Select Case Me.PopupMode
        Case ComplianceBuyAddItemsPopupModeEnum.FoodInstruments
          MessageBoxHelper.Inform(StringTable.ComplianceBuyAddItemsPopup.NoFIMockParticipants, Me.PageTitle, MessageBoxButton.OK)
        Case ComplianceBuyAddItemsPopupModeEnum.EBTTransactions
          MessageBoxHelper.Inform(StringTable.ComplianceBuyAddItemsPopup.NoEBTMockParticipants, Me.PageTitle, MessageBoxButton.OK)
      End Select
      Return True
    End If
    Return False
  End Function

#Region " Onload "

  ''' <summary>
  ''' Sets the default search range and loads the participants available to the current vendor; it
  ''' runs once from the constructor.
  ''' </summary>
  Private Sub OnLoadData()
    ' The paid date, when given, replaces today as the anchor for both ends of the range.
    Dim sysdate = If([PaidDate], Model.TormevoDate.Today)
    Dim DefaultStartDate = sysdate
    If Me.IsDateEditingEnabled Then
      ' With no configured value, six months is used; a negative setting skips the subtraction and
      ' leaves the anchor date as the start.
      If Model.SystemConfiguration.Current.ComplianceBuyRedeemedSearchMonths.GetValueOrDefault(6) >= 0 Then DefaultStartDate = sysdate.AddMonths(-1 * Model.SystemConfiguration.Current.ComplianceBuyRedeemedSearchMonths.GetValueOrDefault(6))

      ' The start is snapped to the first of its month, so a day in the middle of month M with six
      ' months gives the first day of month M minus six. This happens only when dates are
      ' editable, so a fixed paid date gives a one-day range.
      DefaultStartDate = New DateTime(DefaultStartDate.Year, DefaultStartDate.Month, 1)
    End If

    ' Both setters raise changes, which runs the date-order validation below.
    Me.RedeemedStartDate = DefaultStartDate
    Me.RedeemedEndDate = sysdate

    ' Fetch the fictional participants
    If Me.IsDateEditingEnabled Then
      ' The two flags come from the mode, so exactly one is True. With editable dates no range is
      ' passed, so participants are not limited by date.
      Me.MockParticipants = Model.ComplianceBuy.GetAvailableMockParticipants(VendorShell.CurrentVendor.ID, Me.PopupMode = ComplianceBuyAddItemsPopupModeEnum.FoodInstruments, Me.PopupMode = ComplianceBuyAddItemsPopupModeEnum.EBTTransactions, Nothing, Nothing)
    Else
      ' With a fixed paid date, only participants within that one-day range are requested.
      Me.MockParticipants = Model.ComplianceBuy.GetAvailableMockParticipants(VendorShell.CurrentVendor.ID, Me.PopupMode = ComplianceBuyAddItemsPopupModeEnum.FoodInstruments, Me.PopupMode = ComplianceBuyAddItemsPopupModeEnum.EBTTransactions, Me.RedeemedStartDate, Me.RedeemedEndDate)
    End If

    ' If a Mock Participant was specified, retrieve it, or the default value
    If Me.MockParticipantID.GetValueOrDefault(0) > 0 Then Me.MockParticipant = Me.MockParticipants.FirstOrDefault(Function(m) m.ID = Me.MockParticipantID.Value)

  End Sub

#End Region

#Region " Validations "

#Region " OnPropertyChanged "

  ''' <summary>
  ''' Each case adds an error for the property that changed, and the base handler runs afterwards in
  ''' every case.
  ''' </summary>
  Protected Overrides Sub OnPropertyChangedValidate(e As PropertyChangedEventArgs)
    Select Case (e.PropertyName)
      Case "MockParticipant"
        If Me.MockParticipant Is Nothing Then Me.AddValidationError("MockParticipant", StringTable.ComplianceBuyAddItemsPopup.FictionalParticipantRequired, MessageType.Erratum)
      Case "RedeemedStartDate"
        ' Both dates must be set before they are compared, and equal dates pass because only a
        ' strictly later start is an error. The end-date case repeats the same test, so the error
        ' attaches to whichever field was edited.
        If (Me.RedeemedStartDate.HasValue AndAlso Me.RedeemedEndDate.HasValue) AndAlso Me.RedeemedStartDate.Value > Me.RedeemedEndDate.Value Then Me.AddValidationError("RedeemedStartDate", StringTable.ComplianceBuyAddItemsPopup.RedeemedStartDateBeforeRedeemedEndDate, MessageType.Erratum)
      Case "RedeemedEndDate"
        If (Me.RedeemedStartDate.HasValue AndAlso Me.RedeemedEndDate.HasValue) AndAlso Me.RedeemedStartDate.Value > Me.RedeemedEndDate.Value Then Me.AddValidationError("RedeemedEndDate", StringTable.ComplianceBuyAddItemsPopup.RedeemedEndDateAfterRedeemedStartDate, MessageType.Erratum)
      Case "Items"
        ' Requires at least one selected row, with the message chosen by mode.
        If Me.Items.Where(Function(m) m.IsSelected).Count < 1 Then
          Select Case Me.PopupMode
            Case ComplianceBuyAddItemsPopupModeEnum.EBTTransactions : Me.AddValidationError("Items", StringTable.ComplianceBuyAddItemsPopup.EBTPurchaseRequired, MessageType.Erratum)
            Case ComplianceBuyAddItemsPopupModeEnum.FoodInstruments : Me.AddValidationError("Items", StringTable.ComplianceBuyAddItemsPopup.FoodInstrumentRequired, MessageType.Erratum)
          End Select
        End If

        ' Collects the distinct calendar days of the selected rows, counting a row with no paid
        ' date as today. Two rows paid on the same day at different times give one day and pass; a
        ' row paid yesterday plus one with no date give two days and fail.
        Dim paiddates = Me.Items.Where(Function(m) m.IsSelected).Select(Function(m) m.PaidDate.GetValueOrDefault(Model.TormevoDate.Today).[Date]).Distinct().ToList()
        If paiddates.Count > 1 Then
          Select Case Me.PopupMode
            Case ComplianceBuyAddItemsPopupModeEnum.EBTTransactions : Me.AddValidationError("Items", StringTable.ComplianceBuyAddItemsPopup.MultipleEBTDates, MessageType.Erratum)
            Case ComplianceBuyAddItemsPopupModeEnum.FoodInstruments : Me.AddValidationError("Items", StringTable.ComplianceBuyAddItemsPopup.MultipleFIDates, MessageType.Erratum)
          End Select
        End If
    End Select

    MyBase.OnPropertyChangedValidate(e)
  End Sub

#End Region

#Region " On Search "

  ''' <summary>
  ''' Clears all errors first, so stale Items errors do not remain on screen, then checks only the
  ''' three search inputs before fetching.
  ''' </summary>
  Private Sub OnSearch(Param As Object)
    Me.ClearAllValidationErrors()
    If Not Me.ValidateProperties("MockParticipant", "RedeemedStartDate", "RedeemedEndDate") Then Return

    ' Despite its name, the search runs synchronously on the calling thread.
    Me.OnThreadedSearch(Nothing)
  End Sub

  Private Sub OnThreadedSearch(Param As Object)
    Try
      Select Case Me.PopupMode
        Case ComplianceBuyAddItemsPopupModeEnum.EBTTransactions
          ' MockParticipant is known to be set here because the required-participant validation
          ' passed in OnSearch.
          Dim Items = Model.ComplianceBuy.GetAvailableEBTRedemptionTransactions(VendorShell.CurrentVendor.ID, Me.MockParticipant.ID, Me.RedeemedStartDate, Me.RedeemedEndDate)
          Dim vms As New List(Of ComplianceBuyRedeemedItemVM)()
          Items.ForEach(Sub(m)
                          vms.Add(New ComplianceBuyRedeemedItemVM(m))
                        End Sub)
          Me.SyncItems(vms)

        Case ComplianceBuyAddItemsPopupModeEnum.FoodInstruments
          Dim Items = Model.ComplianceBuy.GetAvailableFoodInstruments(VendorShell.CurrentVendor.ID, Me.MockParticipant.ID, Me.RedeemedStartDate, Me.RedeemedEndDate)
          Dim vms As New List(Of ComplianceBuyRedeemedItemVM)()
          Items.ForEach(Sub(m)
                          vms.Add(New ComplianceBuyRedeemedItemVM(m))
                        End Sub)
          Me.SyncItems(vms)

      End Select

    Finally
      ' Runs in Finally, so the no-results message is posted when nothing was found and also when
      ' the fetch throws, after which the exception still propagates.
      If Me.Items Is Nothing OrElse Me.Items.Count = 0 Then Me.PostStatusMessage("No results found.", Events.StatusMessageTypeEnum.Informational)
    End Try
  End Sub

  ''' <summary>
  ''' Prepares freshly fetched rows and makes them the grid contents, keeping select-all and the row
  ''' handlers consistent with the new list.
  ''' </summary>
  Private Sub SyncItems(Items As List(Of ComplianceBuyRedeemedItemVM))
    Try
      Me.RemoveGridHandlers()
      If Items IsNot Nothing Then
        For Each item In Items

          ' Each fetched row starts with no receipt total and with every adjusted item cost reset
          ' to zero.
          item.ReceiptTotalAmount = Nothing
          item.Items.ForEach(Sub(m) m.AdjustedItemCost = 0)

          If Me.PaidDate.HasValue Then
            ' With a fixed paid date, only rows whose paid date exactly equals it stay updatable;
            ' with no paid date every row is updatable.
            item.PageIsUpdateEnabled = Object.Equals(item.PaidDate, Me.PaidDate)
          Else
            item.PageIsUpdateEnabled = True
          End If

          ' New rows follow the current select-all flag, but locked rows are never preselected.
          item.IsSelected = Me.SelectAllItems AndAlso item.PageIsUpdateEnabled
          item.CopyValuesFrom(Me.MockParticipants)
        Next
      End If

    Finally
      ' Assigned in Finally so the grid and its handlers are refreshed even if preparing a row
      ' throws; a Nothing list is stored as is and then reads back as an empty list.
      Me.Items = Items
      Me.AddGridHandlers()

    End Try
  End Sub

#End Region

#Region " On Clear "

  ''' <summary>
  ''' Always clears the participant; the dates are cleared only when editable, so a range fixed by a
  ''' paid date survives. The current results in Items are left as they are.
  ''' </summary>
  Private Sub OnClear(Param As Object)
    Me.MockParticipant = Nothing
    If Me.IsDateEditingEnabled Then
      Me.RedeemedStartDate = Nothing
      Me.RedeemedEndDate = Nothing
    End If
  End Sub

#End Region

#Region " Close Actions "

  ''' <summary>
  ''' Asks the user to confirm only when at least one row is selected, and returns True only for a
  ''' Yes answer; with nothing selected it returns True without asking.
  ''' </summary>
  Private Function ConfirmClose() As Boolean
    If Me.Items.Where(Function(m) m.IsSelected).Any Then

      If Me.PopupMode = ComplianceBuyAddItemsPopupModeEnum.EBTTransactions Then
        ' confirm closure
        Return MessageBoxHelper.Ask(StringTable.ComplianceBuyAddItemsPopup.EBTConfirmAdd, Me.PageTitle, MessageBoxButton.YesNo) = MessageBoxResult.Yes
      ElseIf Me.PopupMode = ComplianceBuyAddItemsPopupModeEnum.FoodInstruments Then
        Return MessageBoxHelper.Ask(StringTable.ComplianceBuyAddItemsPopup.FIConfirmAdd, Me.PageTitle, MessageBoxButton.YesNo) = MessageBoxResult.Yes
      End If
    End If

    Return True
  End Function

  ''' <summary>
  ''' The popup closes only when the Items validation passes and the user confirms; if either step
  ''' fails the popup stays open and the base close is not called.
  ''' </summary>
  Protected Overrides Sub OnClosePopup(Optional value As Object = Nothing)
    If Not Me.ValidateProperties("Items") Then Return
    If Not ConfirmClose() Then Return

    MyBase.OnClosePopup(value)
  End Sub

#End Region

#End Region

End Class
