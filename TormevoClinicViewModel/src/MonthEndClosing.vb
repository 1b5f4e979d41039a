' Builds, shows and saves the month-end close for one participation month. The constructor that
' takes a YearAndMonthHelper counts food instruments and redemption amounts live and shows the
' last closed month. The other constructor shows the totals already stored on a saved close
' record. The close command shows a confirmation with participation count and average food cost,
' and only a Yes answer writes the totals, comment thread and closing user onto the MonthEndClose
' record, saves it and navigates back. TransactionHelper wraps a state accounting pre-transaction
' in read-only display properties plus a settable Fund.
Imports Tormevo.Model
Imports Tormevo.Framework
Imports Tormevo.Framework.SecurityManager
Imports Microsoft.Practices.Composite.Events
Imports System.Windows.Input
Imports Tormevo.Framework.ExtensionFunctions
Imports System.ComponentModel
Imports Tormevo.Framework.PermissionCollections

''' <summary>
''' View model behind closing a month. Counts and amounts are held in fields, exposed through
''' properties that raise change notifications, and later copied onto m_MonthEndClose when the close
''' is confirmed.
''' </summary>
Public Class MonthEndClosing
    Inherits ViewModelBase

#Region "Member Variables"

    Private m_ThreadedCommentsVM As ThreadedComments
    Private m_LastMonthClosed As String
    Private m_ClosingMonth As String

    Private m_ParticipationMonth As ParticipationMonth
    Private m_TotalFIIssued As Integer
    Private m_FIRedeemed As Integer
    Private m_FIVoided As Integer
    Private m_FIExpired As Integer
    Private m_FIUnmatched As Integer
    Private m_FIRedemptionPaid As String
    Private m_FMVouchersRedeemed As Integer
    Private m_FMVouchersVoided As Integer
    Private m_FMVouchersExpired As Integer
    Private m_TotalFMVouchersIssued As Integer
    Private m_FMVouchersUnmatched As Integer

    Private m_TotalFIBankProcessed As Integer
    Private m_TotalFIBankSettlementRequested As Integer
    Private m_TotalFMBankVouchersProcessed As Integer
    Private m_TotalFMBankSettlementRequested As Integer
    Private m_TotalBankSettlementRequested As Integer

    Private m_FMRedemptionPaid As String
    Private m_GrandTotal As String
    Private m_TotalValueFIRedemptionPaid As Decimal
    ''' <summary>
    ''' Filled only when the close command runs, so the value saved is the count shown in that
    ''' confirmation message.
    ''' </summary>
    Private m_ParticipationCount As Int32

    Private m_TotalValueFMRedemptionPaid As Decimal
    ''' <summary>
    ''' The instance created here is replaced in both constructors, by the helper's record or by the
    ''' record looked up for the month.
    ''' </summary>
    Private m_MonthEndClose As New MonthEndClose()
    Private m_CloseMonthEnabled As Boolean
    Private m_FoodInstrumentsByParticipationMonthID As New List(Of FoodInstrument)

    Private m_MonthEndCloseClinic As New MonthEndCloseClinic
    Private m_ClinicTotalValueFIRedemptionPaid As Decimal
    Private m_ClinicTotalValueFMRedemptionPaid As Decimal

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Live-calculation path: the month and close record come from the helper, closing is always
    ''' enabled, and Initialize fetches current counts before the help link is set.
    ''' </summary>
    Public Sub New(YearAndMonthHelper As ManageYearEndClosing.YearAndMonthHelper)
        m_ParticipationMonth = YearAndMonthHelper.ParticipationMonth

        CloseMonthEnabled = True
        m_MonthEndClose = YearAndMonthHelper.MonthEndClose
        Initialize()
        HelpLink = Help.Close_a_Month_Year_WIC
    End Sub

    ''' <summary>
    ''' Stored-values path: counts and the paid amount are read from the saved close record for this
    ''' month and agency, so nothing is recalculated. CloseMonth decides whether closing is allowed.
    ''' </summary>
    Public Sub New(ParticipationMonth As ParticipationMonth, CloseMonth As Boolean)
        m_ParticipationMonth = ParticipationMonth
        LastMonthClosed = MonthEndClose.GetLastClosedMonth(AppUser.GetStateAgencyID()).ParticipationMonth.Description
        ClosingMonth = m_ParticipationMonth.Description

        CloseMonthEnabled = CloseMonth
        m_MonthEndClose = MonthEndClose.GetMonthEndCloseByParticipationMonth(m_ParticipationMonth.ID, AppUser.GetStateAgencyID)
        InitializeAuditDetails(m_MonthEndClose)
        FIRedeemed = m_MonthEndClose.FoodRedeemedCount
        FIVoided = m_MonthEndClose.FoodVoidedCount
        FIExpired = m_MonthEndClose.FoodExpiredCount
        ' A record without an unmatched count shows and totals it as 0.
        FIUnmatched = If(m_MonthEndClose.FIUnmatched.HasValue, m_MonthEndClose.FIUnmatched.Value, 0)
        FIRedemptionPaid = String.Format("{0:C}", m_MonthEndClose.FoodRedemptionAmountPaid)
        m_TotalValueFIRedemptionPaid = m_MonthEndClose.FoodRedemptionAmountPaid
        ' Example: 10 redeemed + 2 voided + 3 expired + 1 unmatched gives 16 issued.
        TotalFIIssued = FIRedeemed + FIVoided + FIExpired + FIUnmatched
        ' On this path the grand total equals the stored paid amount, so both currency strings are
        ' the same.
        GrandTotal = String.Format("{0:C}", m_MonthEndClose.FoodRedemptionAmountPaid)
        HelpLink = Help.Close_a_Month_Year_WIC
    End Sub

    ''' <summary>
    ''' Copies the created and modified stamps of the given record into a new AuditDetails,
    ''' replacing any earlier one.
    ''' </summary>
    Private Sub InitializeAuditDetails(MonthEndClose As MonthEndClose)
        AuditDetailsVM = New AuditDetails
        AuditDetailsVM.CreatedDate = MonthEndClose.CreatedDate
        AuditDetailsVM.CreatedByUser = MonthEndClose.CreatedBy
        AuditDetailsVM.LastModifiedDate = MonthEndClose.LastModifiedDate
        AuditDetailsVM.LastModifiedByUser = MonthEndClose.LastModifiedBy
    End Sub

#End Region

#Region "Methods"

    Public Property AuditDetailsVM As AuditDetails

    ''' <summary>
    ''' Loads the last closed month for the agency. When one exists, its audit stamps and
    ''' description are shown. Otherwise a fixed text is shown. Both branches then show the closing
    ''' month and run the live calculation.
    ''' </summary>
    Private Sub Initialize()

        Dim prevMonthEndClose As MonthEndClose = MonthEndClose.GetLastClosedMonth(AppUser.GetStateAgencyID())
        If prevMonthEndClose IsNot Nothing Then
            InitializeAuditDetails(prevMonthEndClose)
            ' The description is looked up from the previous record's ParticipationMonthID, not
            ' taken from a navigation property as in the other constructor.
            Dim m_ParticipationMonthPrev As ParticipationMonth = ParticipationMonth.GetParticipationMonth(prevMonthEndClose.ParticipationMonthID)
            LastMonthClosed = m_ParticipationMonthPrev.Description
            ClosingMonth = m_ParticipationMonth.Description
            CalculateFoodInstrumentValues()
        Else
            LastMonthClosed = "No Previous Month Closed"
            ClosingMonth = m_ParticipationMonth.Description
            CalculateFoodInstrumentValues()
        End If

    End Sub

    Private Sub CalculateFoodInstrumentValues()
        'Retrieving the FIs that have been redeeemed
        FIRedeemed = FoodIssuance.GetTotalFoodInstrumentsRedeemed(m_ParticipationMonth.ID, AppUser.SelectedStateAgency.ID)

        'Retrieving the FIs that are voided
        FIVoided = FoodIssuance.GetTotalFoodInstrumentsVoided(m_ParticipationMonth.ID, AppUser.SelectedStateAgency.ID)

        'Retrieving the FIs that are expired
        FIExpired = FoodIssuance.GetTotalFoodInstrumentsExpired(m_ParticipationMonth.ID, AppUser.SelectedStateAgency.ID)

        'Retrieving the FIs that are unmatched
        FIUnmatched = FoodInstrumentReconciliationException.GetFIReconciliationExceptionByExceptionDate(m_ParticipationMonth.StartDate, m_ParticipationMonth.EndDate)
        ' Must follow all four lookups, because the total is summed from the properties they set.
        TotalFIIssued = FIRedeemed + FIVoided + FIExpired + FIUnmatched

        'Retrieving the FI Redemption Paid
        Dim FIRedemptionPaidAmount As New Decimal
        Dim EBTRedemptionTransactionAmount As New Decimal

        FIRedemptionPaidAmount = FoodIssuance.CalculateTotalFIRedemptionPaidAmount(m_ParticipationMonth.ID, AppUser.SelectedStateAgency.ID)
        EBTRedemptionTransactionAmount = EBTRedemptionTransaction.CalculateTotalRedemptionAmount(AppUser.SelectedStateAgency.ID, m_ParticipationMonth.ID)

        FIRedemptionPaid = String.Format("{0:C}", FIRedemptionPaidAmount)
        ' The stored total adds the EBT redemption amount, while FIRedemptionPaid shows only the
        ' food instrument amount. Example: 1000 + 250 shows FIRedemptionPaid as $1,000.00 and
        ' GrandTotal as $1,250.00 in a US-dollar culture.
        m_TotalValueFIRedemptionPaid = FIRedemptionPaidAmount + EBTRedemptionTransactionAmount
        GrandTotal = String.Format("{0:C}", m_TotalValueFIRedemptionPaid)
    End Sub

    ''' <summary>
    ''' Runs when the close command executes. It only prepares and shows a Yes/No confirmation, and
    ''' the save happens in OnYesCloseMonth.
    ''' </summary>
    Private Sub OnCloseNextMonth(obj As Object)
        Dim totalFIRedemptionPaidAmount As Decimal = m_TotalValueFIRedemptionPaid
        m_ParticipationCount = GetParticipationCount()
        Dim averageFoodCost As Decimal
        ' A zero count gives an average of 0 instead of dividing by zero. Example: $1,500.00 over
        ' 300 participations gives $5.00.
        If m_ParticipationCount = 0 Then averageFoodCost = 0 Else averageFoodCost = totalFIRedemptionPaidAmount / m_ParticipationCount
        Dim message As String = String.Format("Number of Participation in This Month : {0}" & vbCrLf & "Total Cost of Food Instruments : {1}" & vbCrLf & "Average Food Cost : {2}" & vbCrLf & vbCrLf & "You are about to close this Month. Are You Sure?" & vbCrLf, m_ParticipationCount, String.Format("{0:C}", totalFIRedemptionPaidAmount), String.Format("{0:C}", averageFoodCost))

        ' OnYesCloseMonth is passed as the callback that receives the button the user pressed.
        ShowMessageBox(message, "Close Month Confirmation", MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf OnYesCloseMonth, False)
    End Sub

    ''' <summary>
    ''' IsPageLoading is set before the task starts and cleared at the end of the task on both the
    ''' success and the failure path.
    ''' </summary>
    Private Sub SaveMonthEndOnDifferentThread()
        IsPageLoading = True
        StartAsynchronousTasks({
            Sub()
                Try
                    ' With no existing record, a new one is created and its ID comes from the Save
                    ' below.
                    If m_MonthEndClose Is Nothing Then m_MonthEndClose = New MonthEndClose
                    m_MonthEndClose.ParticipationMonthID = m_ParticipationMonth.ID
                    m_MonthEndClose.StateAgencyID = AppUser.SelectedStateAgency.ID
                    m_MonthEndClose.MonthClosedByAppUserID = AppUser.LoggedInUser.ID
                    m_MonthEndClose.MonthClosedOnDateTime = TormevoDateTime.Now

                    ' Saving through this path always marks the record as a final close, not an
                    ' estimate.
                    m_MonthEndClose.IsPreClosureEstimate = False

                    ' Closing a reopened month clears the reopen flag and the user and time of the
                    ' reopening. Otherwise the flag is simply forced to False.
                    If m_MonthEndClose.IsMonthReopen Then
                        m_MonthEndClose.IsMonthReopen = False
                        m_MonthEndClose.MonthReopenByAppUserID = Nothing
                        m_MonthEndClose.MonthReopenOnDateTime = Nothing
                    Else
                        m_MonthEndClose.IsMonthReopen = False
                    End If

                    m_MonthEndClose.ParticipationCount = m_ParticipationCount

                    m_MonthEndClose.FoodIssuedCount = TotalFIIssued
                    m_MonthEndClose.FoodRedeemedCount = FIRedeemed
                    m_MonthEndClose.FoodVoidedCount = FIVoided
                    m_MonthEndClose.FoodExpiredCount = FIExpired
                    m_MonthEndClose.FIUnmatched = FIUnmatched
                    ' The saved amount is the combined food instrument plus EBT total, not the
                    ' amount shown in FIRedemptionPaid.
                    m_MonthEndClose.FoodRedemptionAmountPaid = m_TotalValueFIRedemptionPaid

                    ' Comments are saved before the record so that a new thread's ID can be stored
                    ' on it. If nothing was saved, the record keeps its previous CommentThreadID.
                    Dim threadItemsSaved As Boolean = Me.ThreadedCommentsVM.SaveCommentThread(False)
                    If (threadItemsSaved) Then
                        m_MonthEndClose.CommentThreadID = Me.ThreadedCommentsVM.CommentThreadID
                    End If

                    ' Save returns the ID, which is written back so a newly inserted record
                    ' carries its key.
                    m_MonthEndClose.ID = m_MonthEndClose.Save

                    PostStatusMessage(StringTable.Finance.MonthEndClose.InformationMessages.MonthCloseSuccess, Events.StatusMessageTypeEnum.Informational)
                    ' Clearing the dirty flag before navigating back means the page is left
                    ' without unsaved changes pending.
                    Me.PageIsDirty = False

                    OnCancel(New Object)

                Catch ex As Exception
                    PostStatusMessage(StringTable.Finance.MonthEndClose.ValidationErrorMessages.SaveFail, Events.StatusMessageTypeEnum.Warning)
                End Try

                IsPageLoading = False
            End Sub
        })
    End Sub

    Private Sub OnYesCloseMonth(e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes Then
            SaveMonthEndOnDifferentThread()
        End If
    End Sub

    Private Function GetParticipationCount() As Int32
        ' Participation is counted by the month's calendar month and year for the selected agency,
        ' not by participation month ID.
        Return Participation.GetParticipationCountByStateAgencyAndMonth(AppUser.SelectedStateAgency.ID, m_ParticipationMonth.Month, m_ParticipationMonth.Year)
    End Function

    ''' <summary>
    ''' Publishes a back-navigation event with no payload. It is used by the cancel command and
    ''' after a successful save.
    ''' </summary>
    Private Sub OnCancel(Obj As Object)
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    ''' <summary>
    ''' Handler for all three comment events. The comment item itself is not used, only the comment
    ''' view model's dirty state.
    ''' </summary>
    Private Sub NotifyThreadedCommentsUpdated(commentItem As CommentItem)
        If m_ThreadedCommentsVM IsNot Nothing Then
            ' Only propagate PageIsDirty if so (ClearComment (meaning add) operations don't set PageIsDirty)
            If m_ThreadedCommentsVM.PageIsDirty Then
                Me.PageIsDirty = True
            End If
        End If
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Created on first read and then reused. The event handlers are attached once, at creation.
    ''' </summary>
    Public ReadOnly Property ThreadedCommentsVM() As ThreadedComments
        Get
            If m_ThreadedCommentsVM Is Nothing Then
                ' A missing or zero CommentThreadID converts to False and produces an empty
                ' comments view. Any other value loads the existing thread by that ID.
                If m_MonthEndClose IsNot Nothing AndAlso m_MonthEndClose.CommentThreadID.GetValueOrDefault() Then
                    Me.m_ThreadedCommentsVM = New ThreadedComments(New CommentThread With {.ID = m_MonthEndClose.CommentThreadID.Value})
                Else
                    Me.m_ThreadedCommentsVM = New ThreadedComments()
                End If
                AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
            End If
            Return m_ThreadedCommentsVM
        End Get
    End Property

    Public Property CloseMonthEnabled As Boolean
        Get
            Return m_CloseMonthEnabled
        End Get
        Set(value As Boolean)
            m_CloseMonthEnabled = value
            RaisePropertyChanged("CloseMonthEnabled")
        End Set
    End Property

    Public Property LastMonthClosed As String
        Get
            Return m_LastMonthClosed
        End Get
        Set(value As String)
            m_LastMonthClosed = value
            RaisePropertyChanged("LastMonthClosed")
        End Set
    End Property

    Public Property ClosingMonth As String
        Get
            Return m_ClosingMonth
        End Get
        Set(value As String)
            m_ClosingMonth = value
            RaisePropertyChanged("ClosingMonth")
        End Set
    End Property

    Public Property FIRedeemed As Integer
        Get
            Return m_FIRedeemed
        End Get
        Set(value As Integer)
            m_FIRedeemed = value
            RaisePropertyChanged("FIRedeemed")
        End Set
    End Property

    Public Property FIVoided As Integer
        Get
            Return m_FIVoided
        End Get
        Set(value As Integer)
            m_FIVoided = value
            RaisePropertyChanged("FIVoided")
        End Set
    End Property

    Public Property FIExpired As Integer
        Get
            Return m_FIExpired
        End Get
        Set(value As Integer)
            m_FIExpired = value
            RaisePropertyChanged("FIExpired")
        End Set
    End Property

    Public Property TotalFIIssued As Integer
        Get
            Return m_TotalFIIssued
        End Get
        Set
            m_TotalFIIssued = Value
            RaisePropertyChanged("TotalFIIssued")
        End Set
    End Property

    Public Property FIUnmatched As Integer
        Get
            Return m_FIUnmatched
        End Get
        Set
            m_FIUnmatched = Value
            RaisePropertyChanged("FIUnmatched")
        End Set
    End Property

    Public Property FIRedemptionPaid As String
        Get
            Return m_FIRedemptionPaid
        End Get
        Set(value As String)
            m_FIRedemptionPaid = value
            RaisePropertyChanged("FIRedemptionPaid")
        End Set
    End Property

    Public Property FMVouchersRedeemed As Integer
        Get
            Return m_FMVouchersRedeemed
        End Get
        Set(value As Integer)
            m_FMVouchersRedeemed = value
            RaisePropertyChanged("FMVouchersRedeemed")
        End Set
    End Property

    Public Property FMVouchersVoided As Integer
        Get
            Return m_FMVouchersVoided
        End Get
        Set(value As Integer)
            m_FMVouchersVoided = value
            RaisePropertyChanged("FMVouchersVoided")
        End Set
    End Property

    Public Property FMVouchersExpired As Integer
        Get
            Return m_FMVouchersExpired
        End Get
        Set(value As Integer)
            m_FMVouchersExpired = value
            RaisePropertyChanged("FMVouchersExpired")
        End Set
    End Property

    Public Property TotalFMVouchersIssued As Integer
        Get
            Return m_TotalFMVouchersIssued
        End Get
        Set(value As Integer)
            m_TotalFMVouchersIssued = value
            RaisePropertyChanged("TotalFMVouchersIssued")
        End Set
    End Property

    Public Property FMRedemptionPaid As String
        Get
            Return m_FMRedemptionPaid
        End Get
        Set(value As String)
            m_FMRedemptionPaid = value
            RaisePropertyChanged("FMRedemptionPaid")
        End Set
    End Property

    Public Property GrandTotal As String
        Get
            Return m_GrandTotal
        End Get
        Set(value As String)
            m_GrandTotal = value
            RaisePropertyChanged("GrandTotal")
        End Set
    End Property

    Public Property FMVouchersUnmatched As Integer
        Get
            Return m_FMVouchersUnmatched
        End Get
        Set
            m_FMVouchersUnmatched = Value
            RaisePropertyChanged("FMVouchersUnmatched")
        End Set
    End Property

    Public Property TotalFIBankProcessed As Integer
        Get
            Return m_TotalFIBankProcessed
        End Get
        Set
            m_TotalFIBankProcessed = Value
            RaisePropertyChanged("TotalFIBankProcessed")
        End Set
    End Property

    Public Property TotalFIBankSettlementRequested As Integer
        Get
            Return m_TotalFIBankSettlementRequested
        End Get
        Set
            m_TotalFIBankSettlementRequested = Value
            RaisePropertyChanged("TotalFIBankSettlementRequested")
        End Set
    End Property

    Public Property TotalFMBankVouchersProcessed As Integer
        Get
            Return m_TotalFMBankVouchersProcessed
        End Get
        Set
            m_TotalFMBankVouchersProcessed = Value
            RaisePropertyChanged("TotalFMBankVouchersProcessed")
        End Set
    End Property

    Public Property TotalFMBankSettlementRequested As Integer
        Get
            Return m_TotalFMBankSettlementRequested
        End Get
        Set
            m_TotalFMBankSettlementRequested = Value
            RaisePropertyChanged("TotalFMBankSettlementRequested")
        End Set
    End Property

    Public Property TotalBankSettlementRequested As Integer
        Get
            Return m_TotalBankSettlementRequested
        End Get
        Set
            m_TotalBankSettlementRequested = Value
            RaisePropertyChanged("TotalBankSettlementRequested")
        End Set
    End Property

#End Region

#Region "Commands"

    Public ReadOnly Property CloseNextMonthCommand As ICommand
        Get
            ' A new command is returned on every read. It can execute only when the user has
            ' update access for the CloseMonth permission, and executing it shows the confirmation
            ' rather than saving.
            Return New RelayCommand(AddressOf OnCloseNextMonth, Function() SecurityManager.HasUpdateAccess(PermissionCollections.CloseMonth))
        End Get
    End Property

    Public ReadOnly Property OnCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

End Class

''' <summary>
''' Display wrapper over one StateAccountingPreTransaction. Every property except Fund reads through
''' to the wrapped object.
''' </summary>
Public Class TransactionHelper 'Adding Helper Class
    Inherits ViewModelBase


#Region "Member Variable"

    Private m_StateAccountTransaction As StateAccountingPreTransaction

#End Region

#Region "Constructor"

    Sub New(ByVal StateAccountTransaction As StateAccountingPreTransaction)
        m_StateAccountTransaction = StateAccountTransaction
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property Name As String
        Get
            Return m_StateAccountTransaction.Name
        End Get
    End Property

    Public ReadOnly Property Amount As Decimal
        Get
            Return m_StateAccountTransaction.Amount
        End Get
    End Property

    ''' <summary>
    ''' Not taken from the wrapped transaction, so it stays Nothing until a caller sets it.
    ''' </summary>
    Public Property Fund As String

    ''' <summary>
    ''' The entered date shown is the transaction's StartDate.
    ''' </summary>
    Public ReadOnly Property DateEntered As Date
        Get
            Return m_StateAccountTransaction.StartDate
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when the transaction has not been reconciled, otherwise its reconciled date
    ''' and time.
    ''' </summary>
    Public ReadOnly Property DateReconciliated As Nullable(Of Date)
        Get
            If m_StateAccountTransaction.ReconciledDateTime.HasValue Then
                Return m_StateAccountTransaction.ReconciledDateTime
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Exposes the wrapped object so callers can act on the transaction itself rather than on the
    ''' display values.
    ''' </summary>
    Public ReadOnly Property StateAccountingPreTransaction As StateAccountingPreTransaction
        Get
            Return m_StateAccountTransaction
        End Get
    End Property

#End Region

End Class
