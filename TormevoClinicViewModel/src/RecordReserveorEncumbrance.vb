' Backs a form for entering or editing a single reserve or encumbrance: a named, dated amount tied
' to a program level and to either a local or a state agency. One of three constructors sets it up
' as blank, as a new record for a given agency, or from an existing pre-transaction. Each
' constructor copies the configured encumbrance methods and builds a ProgramLevel for the fiscal
' year; the edit constructor does this only when level info is found. Property setters mark the
' page dirty and check required fields as the user edits, and comment changes feed the same dirty
' flag. OnSave runs any checks not yet done and writes either the reserve or the encumbrance
' pre-transaction, then either shows matching state accounting transactions or navigates back.
Imports System.Collections.ObjectModel
Imports Tormevo.Model
Imports Tormevo.Model.Lookup
Imports Tormevo.Clinic.ViewModel.Events

Public Class RecordReserveorEncumbrance
    Inherits ViewModelBase
#Region "Member Variables"
    ''' <summary>
    ''' Created by the edit constructor when the loaded record has a comment thread, and otherwise
    ''' on the first read of ThreadedCommentsVM. OnSave uses this field directly, so one of those
    ''' must have happened before saving.
    ''' </summary>
    Private m_ThreadedCommentsVM As ThreadedComments
    Private m_ProgramLevel As ProgramLevel
    ''' <summary>
    ''' Filled after a successful save with the state accounting transactions whose accounting
    ''' string matches TrackingNumber, and cleared before each refill.
    ''' </summary>
    Private m_TransactionGrid As New ObservableCollection(Of StateAccountingTransaction)

#End Region

    Private m_IsReserve As Boolean
    Private m_IsEncumbrance As Boolean
    Private m_Description As String
    ''' <summary>
    ''' Wraps m_FiscalYearID so that a changed fiscal year is pushed into ProgramLevel, while an
    ''' unchanged value does nothing. The constructors write the field directly because ProgramLevel
    ''' does not exist yet at that point.
    ''' </summary>
    Private Property FiscalYearID As Integer
        Get
            Return m_FiscalYearID
        End Get
        Set(value As Integer)
            If m_FiscalYearID <> value Then
                m_FiscalYearID = value
                ' Before ProgramLevel is built, only the field changes; this happens when the edit
                ' constructor assigns PlannedDate.
                If ProgramLevel IsNot Nothing Then ProgramLevel.FiscalYearID = value
            End If
        End Set
    End Property
    Private m_EncumbranceMethod As List(Of EncumbranceMethod)
    Private m_TrackingNumber As String
    Private m_PlannedDate As DateTime?
    Private m_AlertDate As DateTime?
    Private m_Amount As Decimal?
    ''' <summary>
    ''' Both pre-transactions exist from the start, but OnSave fills and saves only the one that
    ''' matches IsReserve or IsEncumbrance.
    ''' </summary>
    Private m_Reserve As New StateAccountingPreTransaction
    Private m_Encumbrance As New StateAccountingPreTransaction
    Private m_SelectedEncumbranceMethod As EncumbranceMethod
    Private m_IsPaymentsActualized As Boolean
    Private m_RemainingBalance As Decimal
    Private m_LocalAgency As Integer?
    Private m_StateAgency As Integer?
    Private m_LocalOrStateAgency As String
    Private m_FiscalYearID As Integer
    Private _agencyTypeEnum As FundSelector.Agency.AgencyTypeEnum

    ''' <summary>
    ''' Blank form: neither IsReserve nor IsEncumbrance is set here, so a valid OnSave writes
    ''' nothing unless a caller sets one of them.
    ''' </summary>
    Public Sub New()
        Initialize()
        ' Select with an identity function followed by ToList gives this view model its own list,
        ' so adding or removing entries leaves the configuration's collection unchanged; the items
        ' themselves are shared.
        EncumbranceMethod = Configuration.Current.EncumbranceMethod.Select(Function(_X) _X).ToList
        ' Written to the field rather than the property, because the FiscalYearID setter would
        ' touch ProgramLevel, which is only created on the next line.
        m_FiscalYearID = FiscalYear.GetCurrent(YearTypeEnum.FiscalYear).ID
        ProgramLevel = New ProgramLevel(FiscalYearID, True, False)
        ProgramLevel.IsSubTotalEnabled = False
    End Sub
    ''' <summary>
    ''' New record for one agency. IsReserve picks which of the two flags is set, and the agency
    ''' type decides whether AgencyID is stored as LocalAgency or StateAgency.
    ''' </summary>
    Public Sub New(ByVal agencyTypeEnum As FundSelector.Agency.AgencyTypeEnum, ByVal AgencyID As Integer, ByVal IsReserve As Boolean)
        Initialize()
        If IsReserve Then
            Me.IsReserve = True
        Else
            IsEncumbrance = True
        End If
        ' The label is the enum name plus a suffix, so Local gives "Local Agency" and State gives
        ' "State Agency".
        LocalOrStateAgency = agencyTypeEnum.ToString() & " Agency"
        EncumbranceMethod = Configuration.Current.EncumbranceMethod.Select(Function(_X) _X).ToList
        m_FiscalYearID = FiscalYear.GetCurrent(YearTypeEnum.FiscalYear).ID
        ProgramLevel = New ProgramLevel(FiscalYearID, True, False)
        ProgramLevel.IsSubTotalEnabled = False
        If (agencyTypeEnum = FundSelector.Agency.AgencyTypeEnum.Local) Then
            Me.LocalAgency = AgencyID
            AgencyName = Model.LocalAgency.GetLocalAgency(AgencyID).LocalAgencyName
        ElseIf (agencyTypeEnum = FundSelector.Agency.AgencyTypeEnum.State) Then
            Me.StateAgency = AgencyID
            ' The state agency name comes from scanning all state agencies for the one with a
            ' matching ID.
            AgencyName = (From x In Model.Clinic.GetAllStateAgencies Where x.ID = AgencyID).FirstOrDefault.StateAgencyName
        End If
    End Sub

    ''' <summary>
    ''' Edit form: copies the pre-transaction's fields through the public setters, which mark the
    ''' page dirty and run checks. It then rebuilds the comment thread, program level and audit
    ''' details, and clears the dirty flag last.
    ''' </summary>
    Public Sub New(ByVal TransactionDetails As EncumbranceorReserveTransactions.TransactionHelper)
        Initialize()
        EncumbranceMethod = Configuration.Current.EncumbranceMethod.Select(Function(_X) _X).ToList
        Me.Description = TransactionDetails.Name
        Me.TrackingNumber = TransactionDetails.Pretransaction.TrackingData
        Me.Amount = TransactionDetails.Amount
        Me.PlannedDate = TransactionDetails.Pretransaction.StartDate
        If TransactionDetails.Pretransaction.AlertDate IsNot Nothing Then
            Me.AlertDate = TransactionDetails.Pretransaction.AlertDate
        Else
            Me.AlertDate = Nothing
        End If
        ' Matches the stored method ID against the configured methods; if there is no match or no
        ' stored ID, the selection stays empty.
        Me.SelectedEncumbranceMethod = (From _Encumbrance In EncumbranceMethod Where _Encumbrance.ID = TransactionDetails.Pretransaction.EncumbranceMethodID Select _Encumbrance).FirstOrDefault
        If TransactionDetails.Pretransaction.LocalAgencyID Is Nothing Then
            LocalAgency = Nothing
        Else
            LocalAgency = TransactionDetails.Pretransaction.LocalAgencyID
        End If
        If TransactionDetails.Pretransaction.StateAgencyID Is Nothing Then
            StateAgency = Nothing
        Else
            StateAgency = TransactionDetails.Pretransaction.StateAgencyID
        End If
        ' A local agency ID takes precedence. Only when it is missing is the record treated as a
        ' state agency record, and then StateAgency must have a value because .Value is read.
        If LocalAgency IsNot Nothing Then
            LocalOrStateAgency = FundSelector.Agency.AgencyTypeEnum.Local.ToString & " Agency"
            AgencyName = Model.LocalAgency.GetLocalAgency(LocalAgency.Value).LocalAgencyName
        Else
            LocalOrStateAgency = FundSelector.Agency.AgencyTypeEnum.State.ToString & " Agency"
            AgencyName = (From x In Model.Clinic.GetAllStateAgencies Where x.ID = StateAgency.Value).FirstOrDefault.StateAgencyName
        End If

        ' Reserve is the category OnSave writes for reserves. Any other category is loaded as
        ' an encumbrance, and OnSave writes Encumbrance for those.
        If TransactionDetails.AccountingPreTransactionCategory = StateAccountingPreTransaction.AccountingPreTransactionCategory.Reserve Then
            IsReserve = True
            ' Carries the loaded ID into the pre-transaction object that OnSave later fills and
            ' saves.
            m_Reserve.ID = TransactionDetails.Pretransaction.ID
            If TransactionDetails.Pretransaction.CommentThreadID IsNot Nothing Then
                m_ThreadedCommentsVM = New ThreadedComments(New CommentThread() With {.ID = TransactionDetails.Pretransaction.CommentThreadID.Value})
            End If
        Else
            IsEncumbrance = True
            m_Encumbrance.ID = TransactionDetails.Pretransaction.ID
            If TransactionDetails.Pretransaction.CommentThreadID IsNot Nothing Then
                m_ThreadedCommentsVM = New ThreadedComments(New CommentThread() With {.ID = TransactionDetails.Pretransaction.CommentThreadID.Value})
            End If
        End If
        ' Add, edit and delete events from the comments are routed to
        ' NotifyThreadedCommentsUpdated, so comment changes also make the page dirty.
        If m_ThreadedCommentsVM IsNot Nothing Then
            ' Watch for pagedirty from comments
            AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
            AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
            AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
        End If

        Dim lvlInfo As LevelInfo = LevelInfo.GetLevelInfoByID(TransactionDetails.Pretransaction.LevelInfoID)
        Dim newAuditDetails As AuditDetails
        ' Recomputed from the stored start date without going through the setter, since
        ' ProgramLevel is created just below for this year.
        m_FiscalYearID = FiscalYear.GetByDate(TransactionDetails.Pretransaction.StartDate, YearTypeEnum.FiscalYear).ID
        ' Without level info, this constructor builds no ProgramLevel.
        If lvlInfo IsNot Nothing Then
            ProgramLevel = New ProgramLevel(FiscalYearID, True, False)
            ' A missing level ID becomes 0 in the selector.
            ProgramLevel.SelectedLevel1ID = If(lvlInfo.Level1ID Is Nothing, 0, lvlInfo.Level1ID)
            ProgramLevel.SelectedLevel2ID = If(lvlInfo.Level2ID Is Nothing, 0, lvlInfo.Level2ID)
            ProgramLevel.SelectedLevel3ID = If(lvlInfo.Level3ID Is Nothing, 0, lvlInfo.Level3ID)
            ProgramLevel.SelectedLevel4ID = If(lvlInfo.Level4ID Is Nothing, 0, lvlInfo.Level4ID)
            ProgramLevel.IsSubTotalEnabled = False
        End If
        ' Reset after the setters above have all marked the page dirty, so a freshly loaded record
        ' starts clean.
        PageIsDirty = False
        newAuditDetails = New AuditDetails() With {.CreatedByUser = TransactionDetails.Pretransaction.CreatedBy,
            .CreatedDate = TransactionDetails.Pretransaction.CreatedDate,
            .LastModifiedByUser = TransactionDetails.Pretransaction.LastModifiedBy,
            .LastModifiedDate = TransactionDetails.Pretransaction.LastModifiedDate}
        Me.AuditDetails = newAuditDetails
    End Sub
    ''' <summary>
    ''' Called first by every constructor; it only sets the help link for this page.
    ''' </summary>
    Public Sub Initialize()
        HelpLink = Help.Manage_EncumbrancesReserves
    End Sub

    Private m_AuditDetails As AuditDetails
    Public Property AuditDetails() As AuditDetails
        Get
            Return m_AuditDetails
        End Get
        Private Set(value As AuditDetails)
            m_AuditDetails = value
            RaisePropertyChanged("AuditDetails")
        End Set
    End Property
    ''' <summary>
    ''' Created lazily on first read. When the active pre-transaction has a comment thread ID, it is
    ''' bound to that thread; otherwise it starts a new empty thread. Either way it is wired to the
    ''' dirty-flag handler. Once created it is kept, even if IsReserve changes later.
    ''' </summary>
    Public ReadOnly Property ThreadedCommentsVM() As ThreadedComments
        Get
            If m_ThreadedCommentsVM Is Nothing Then
                If IsReserve Then
                    If m_Reserve.CommentThreadID Then
                        m_ThreadedCommentsVM = New ThreadedComments(New CommentThread() With {.ID = m_Reserve.CommentThreadID.Value})
                    Else
                        m_ThreadedCommentsVM = New ThreadedComments()
                    End If
                Else
                    If m_Encumbrance.CommentThreadID Then
                        m_ThreadedCommentsVM = New ThreadedComments(New CommentThread() With {.ID = m_Encumbrance.CommentThreadID.Value})
                    Else
                        m_ThreadedCommentsVM = New ThreadedComments()
                    End If
                End If

                ' Watch for pagedirty from comments
                AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
            End If
            Return m_ThreadedCommentsVM
        End Get
    End Property
    Public Property AgencyName As String
        Get
            Return m_AgencyName
        End Get
        Set(value As String)
            m_AgencyName = value
            RaisePropertyChanged("AgencyName")
        End Set
    End Property
    Public Property LocalOrStateAgency As String
        Get
            Return m_LocalOrStateAgency
        End Get
        Set(value As String)
            m_LocalOrStateAgency = value
            RaisePropertyChanged("LocalOrStateAgency")
        End Set
    End Property
    ''' <summary>
    ''' LocalAgency and StateAgency raise no change notification; constructors set them, and OnSave
    ''' copies them into the pre-transaction's agency IDs.
    ''' </summary>
    Public Property LocalAgency As Integer?
        Get
            Return m_LocalAgency
        End Get
        Set(value As Integer?)
            m_LocalAgency = value
        End Set
    End Property
    Public Property StateAgency As Integer?
        Get
            Return m_StateAgency
        End Get
        Set(value As Integer?)
            m_StateAgency = value
        End Set
    End Property
    ''' <summary>
    ''' Reset to 0 at the start of every valid save, and recomputed only when matching transactions
    ''' are found.
    ''' </summary>
    Public Property RemainingBalance As Decimal
        Get
            Return m_RemainingBalance
        End Get
        Set(value As Decimal)
            m_RemainingBalance = value
            RaisePropertyChanged("RemainingBalance")
        End Set
    End Property

    ''' <summary>
    ''' Every assignment, even of the same value, marks the page dirty and reruns the Amount check.
    ''' CheckPreSaveValidation relies on this behaviour.
    ''' </summary>
    Public Property Amount As Decimal?
        Get
            Return m_Amount
        End Get
        Set(value As Decimal?)
            m_Amount = value
            PageIsDirty = True
            Validate("Amount")
        End Set
    End Property
    Public Property AlertDate As DateTime?
        Get
            Return m_AlertDate
        End Get
        Set(value As DateTime?)
            m_AlertDate = value
            PageIsDirty = True
        End Set
    End Property
    Public Property PlannedDate As DateTime?
        Get
            Return m_PlannedDate
        End Get
        Set(value As DateTime?)
            ' Picking a date moves FiscalYearID to the fiscal year that contains it, which is also
            ' pushed to ProgramLevel. Clearing the date keeps the previous year.
            m_PlannedDate = value
            PageIsDirty = True
            If PlannedDate.HasValue Then
                FiscalYearID = FiscalYear.GetByDate(m_PlannedDate.Value, YearTypeEnum.FiscalYear).ID
            End If
            Validate("PlannedDate")
        End Set
    End Property
    Public Property TrackingNumber As String
        Get
            Return m_TrackingNumber
        End Get
        Set(value As String)
            m_TrackingNumber = value
            PageIsDirty = True
        End Set
    End Property
    Public Property Description As String
        Get
            Return m_Description
        End Get
        Set(value As String)
            m_Description = value
            PageIsDirty = True
            Validate("Description")
        End Set
    End Property


    Public Property EncumbranceMethod As List(Of EncumbranceMethod)
        Get
            Return m_EncumbranceMethod
        End Get
        Set(value As List(Of EncumbranceMethod))
            m_EncumbranceMethod = value
        End Set
    End Property

    ''' <summary>
    ''' IsReserve and IsEncumbrance are independent flags. The constructors set at most one of them,
    ''' and OnSave checks IsReserve first.
    ''' </summary>
    Public Property IsReserve As Boolean
        Get
            Return m_IsReserve
        End Get
        Set(value As Boolean)
            m_IsReserve = value
            RaisePropertyChanged("IsReserve")
        End Set
    End Property
    Public Property IsEncumbrance As Boolean
        Get
            Return m_IsEncumbrance
        End Get
        Set(value As Boolean)
            m_IsEncumbrance = value
            RaisePropertyChanged("IsEncumbrance")
        End Set
    End Property

    Public Property ProgramLevel As ProgramLevel
        Get
            Return m_ProgramLevel
        End Get
        Set(value As ProgramLevel)
            m_ProgramLevel = value
        End Set
    End Property
    Public Property TransactionGrid As ObservableCollection(Of StateAccountingTransaction)
        Get
            Return m_TransactionGrid
        End Get
        Set(value As ObservableCollection(Of StateAccountingTransaction))
            m_TransactionGrid = value
            RaisePropertyChanged("TransactionGrid")
        End Set
    End Property
    Public Property SelectedEncumbranceMethod As EncumbranceMethod
        Get
            Return m_SelectedEncumbranceMethod
        End Get
        Set(value As EncumbranceMethod)
            m_SelectedEncumbranceMethod = value
            PageIsDirty = True
        End Set
    End Property

    Public Property IsPaymentsActualized As Boolean
        Get
            Return m_IsPaymentsActualized
        End Get
        Set(ByVal value As Boolean)
            m_IsPaymentsActualized = value
            RaisePropertyChanged("IsPaymentsActualized")
        End Set
    End Property

#Region "User Methods"
    ''' <summary>
    ''' Saves the active pre-transaction only when validation passes and a program level is chosen.
    ''' When validation fails, the error summary is shown instead.
    ''' </summary>
    Private Sub OnSave(ByVal Obj As Object)
        ClearAllValidationErrors()
        CheckPreSaveValidation()


        If IsValid Then
            RemainingBalance = 0
            If IsReserve Then
                With m_Reserve
                    .AccountingPreTransactionCategoryID = StateAccountingPreTransaction.AccountingPreTransactionCategory.Reserve
                    .Name = Description
                    .LevelInfoID = Me.ProgramLevel.LevelInfoID
                    ' Amount and PlannedDate are read with .Value, which relies on validation
                    ' having already rejected empty values.
                    .Amount = Amount.Value
                    .StartDate = PlannedDate.Value
                    .IsManuallyEntered = True
                    .TrackingData = If(TrackingNumber, Nothing)
                    .AlertDate = AlertDate
                    .LocalAgencyID = LocalAgency
                    .StateAgencyID = StateAgency
                    ' The comment thread is saved first, so that a newly created thread's ID can
                    ' be stored on the pre-transaction before it is written.
                    If m_ThreadedCommentsVM.SaveCommentThread(False) Then
                        m_Reserve.CommentThreadID = m_ThreadedCommentsVM.CommentThreadID
                    End If
                End With
                ' Repeats the program level check: when LevelInfoID is 0, nothing is saved, no
                ' message is posted and the page stays dirty.
                If m_Reserve.LevelInfoID <> 0 Then
                    m_Reserve.Save()
                    PageIsDirty = False

                    PostStatusMessage(StringTable.Finance.ReservesAndEncumbrances.InformationMessages.ReserveSavedSuccess)
                    Dim lstSATransactions As List(Of StateAccountingTransaction)
                    ' Looks up state accounting transactions, using the tracking number as the
                    ' accounting string.
                    lstSATransactions = StateAccountingTransaction.GetStateAccountingTransactionByAccountingString(TrackingNumber)
                    Me.TransactionGrid.Clear()
                    ' When matches exist, the page stays open to show them as actualized payments;
                    ' when there are none, it navigates back.
                    If lstSATransactions IsNot Nothing AndAlso lstSATransactions.Count <> 0 Then
                        For Each Trans As StateAccountingTransaction In lstSATransactions
                            Me.TransactionGrid.Add(Trans)
                        Next
                        IsPaymentsActualized = True
                        ' Remaining balance is the posted transactions minus the planned amount.
                        ' For example, transactions of 300 and 200 against an Amount of 1000 give
                        ' 500 - 1000 = -500.
                        RemainingBalance = Me.TransactionGrid.Select(Function(_Trans) _Trans.TransactionAmount).Sum - Amount.Value
                    Else
                        ' Send a navigation back request
                        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)
                    End If
                End If
            ElseIf IsEncumbrance Then
                With m_Encumbrance
                    .AccountingPreTransactionCategoryID = StateAccountingPreTransaction.AccountingPreTransactionCategory.Encumbrance
                    .Name = Description
                    .LevelInfoID = Me.ProgramLevel.LevelInfoID
                    .Amount = Amount.Value
                    .StartDate = PlannedDate.Value
                    .IsManuallyEntered = True
                    .TrackingData = If(TrackingNumber, Nothing)
                    .AlertDate = AlertDate
                    .LocalAgencyID = LocalAgency
                    .StateAgencyID = StateAgency
                    If m_ThreadedCommentsVM.SaveCommentThread(False) Then
                        m_Encumbrance.CommentThreadID = m_ThreadedCommentsVM.CommentThreadID
                    End If
                End With
                ' Only encumbrances carry a method; an empty selection stores no method ID.
                If SelectedEncumbranceMethod IsNot Nothing Then
                    m_Encumbrance.EncumbranceMethodID = SelectedEncumbranceMethod.ID
                Else : m_Encumbrance.EncumbranceMethodID = Nothing
                End If

                ' Same save-and-refresh sequence as for reserves, but posting the encumbrance
                ' message instead.
                If m_Encumbrance.LevelInfoID <> 0 Then
                    m_Encumbrance.Save()
                    PageIsDirty = False
                    PostStatusMessage(StringTable.Finance.ReservesAndEncumbrances.InformationMessages.EncumbranceSavedSuccess)
                    Dim lstSATransactions As List(Of StateAccountingTransaction)
                    lstSATransactions = StateAccountingTransaction.GetStateAccountingTransactionByAccountingString(TrackingNumber)
                    Me.TransactionGrid.Clear()
                    If lstSATransactions IsNot Nothing AndAlso lstSATransactions.Count <> 0 Then
                        For Each Trans As StateAccountingTransaction In lstSATransactions
                            Me.TransactionGrid.Add(Trans)
                        Next
                        IsPaymentsActualized = True
                        RemainingBalance = Me.TransactionGrid.Select(Function(_Trans) _Trans.TransactionAmount).Sum - Amount.Value
                    Else
                        ' Send a navigation back request
                        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)
                    End If
                End If
            End If

        Else
            IsValidationErrorSummaryVisible = True
        End If

    End Sub

    Private Sub OnCancel(ByVal Obj As Object)
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub
    ''' <summary>
    ''' Hides the error summary first. When no level is chosen, it asks the selector to show its own
    ''' errors and adds a page-level error with an empty property name.
    ''' </summary>
    Private Sub ValidateProgramLevel()
        IsValidationErrorSummaryVisible = False
        If ProgramLevel.LevelInfoID = 0 Then
            ProgramLevel.ValidateAll()
            AddValidationError("", StringTable.Finance.ReservesAndEncumbrances.ValidationErrorMessages.NoLevelInfo, MessageType.Erratum)
        End If
    End Sub

    ''' <summary>
    ''' Only ever raises the dirty flag and never clears it, and only when the comments view model
    ''' itself reports unsaved changes.
    ''' </summary>
    Private Sub NotifyThreadedCommentsUpdated(ByVal commentItem As CommentItem)
        If m_ThreadedCommentsVM IsNot Nothing Then
            If m_ThreadedCommentsVM.PageIsDirty Then PageIsDirty = True
        End If
    End Sub

#Region "Relay Commands"
    Private m_AgencyName As String

    Public ReadOnly Property OnSaveCommand() As System.Windows.Input.ICommand
        Get
            ' Builds a new command on every read; Save is enabled only while the update-access
            ' check for this id succeeds.
            Return New RelayCommand(AddressOf OnSave, Function() SecurityManager.HasUpdateAccess(50020))
        End Get
    End Property

    Public ReadOnly Property OnCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
#End Region
    ''' <summary>
    ''' Fields the user never edited have not been checked yet, so assigning each one its own value
    ''' fires its setter and runs the check. As a side effect this also marks the page dirty and,
    ''' for PlannedDate, recomputes the fiscal year.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        If Not HasBeenValidated("Description") Then Me.Description = m_Description
        If Not HasBeenValidated("PlannedDate") Then Me.PlannedDate = m_PlannedDate
        If Not HasBeenValidated("Amount") Then Me.Amount = m_Amount
        ValidateProgramLevel()
    End Sub
    ''' <summary>
    ''' Clears earlier errors for the property, adds one if the required value is missing, and
    ''' raises PropertyChanged so bound controls refresh their error state. An unknown name only
    ''' clears and notifies.
    ''' </summary>
    Public Sub Validate(ByVal propertyName As String)
        ClearValidationErrors(propertyName)
        Select Case propertyName
            Case "Description"
                If String.IsNullOrEmpty(Description) Then
                    AddValidationError(propertyName, StringTable.Finance.ReservesAndEncumbrances.ValidationErrorMessages.NoDescriptionProvided, MessageType.Erratum)
                End If
            Case "TrackingNumber"
                If String.IsNullOrEmpty(TrackingNumber) Then
                    AddValidationError(propertyName, StringTable.Finance.ReservesAndEncumbrances.ValidationErrorMessages.NoTrackingNumberProvided, MessageType.Erratum)
                End If
            Case "Amount"
                If (Amount Is Nothing) Then
                    AddValidationError(propertyName, StringTable.Finance.ReservesAndEncumbrances.ValidationErrorMessages.NoAmountProvided, MessageType.Erratum)
                End If
            Case "SelectedEncumbranceMethod"
                ' A missing method counts as an error only on an encumbrance.
                If (IsEncumbrance And (SelectedEncumbranceMethod Is Nothing)) Then
                    AddValidationError(propertyName, StringTable.Finance.ReservesAndEncumbrances.ValidationErrorMessages.NoEncumbranceMethodProvided, MessageType.Erratum)
                End If
            Case "PlannedDate"
                If Me.PlannedDate Is Nothing Then
                    AddValidationError(propertyName, StringTable.Finance.ReservesAndEncumbrances.ValidationErrorMessages.NoObligationDateProvided, MessageType.Erratum)
                End If
        End Select
        RaisePropertyChanged(propertyName)
    End Sub
#End Region
End Class
