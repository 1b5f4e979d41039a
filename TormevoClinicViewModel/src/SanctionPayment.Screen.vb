' Backs a screen for matching received payments to outstanding sanctions and for recording
' adjustments, for either participants or vendors as chosen by the shared SanctionContext. Two
' paging controllers feed the sanction grid and the payment grid. Each load resets to page 1,
' counts itself in m_PendingLoads and runs on a background task that builds the filter and
' refreshes the page on the UI dispatcher. The PageUpdated handlers then rebuild the detail lists.
' Linking, adjusting, unlinking and deleting call the model first and then patch the in-memory
' rows and totals rather than reloading. SanctionContext is shared and read by the loads that
' construction starts, so it must hold the intended type before an instance is created.
Option Explicit On 

Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows.Input

Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Clinic.ViewModel.Helpers
Imports Tormevo.Clinic.ViewModel.Services
Imports Tormevo.Model
Imports SanctionModel = Tormevo.Model.Sanction
Imports SanctionTransactionModel = Tormevo.Model.SanctionTransaction


Public Class SanctionPayment
  Inherits ViewModelBase


#Region "Class Variables"
  ''' <summary>
  ''' Assigned to the inherited MessageBoxVM in the constructor and handed to each
  ''' SanctionPaymentAdjustment, so confirmations and adjustment dialogs use the same message box.
  ''' </summary>
  Private m_MessageBoxVM As New MessageBoxVM
  ''' <summary>
  ''' Number of grid loads in flight; it is changed with Interlocked because the decrement runs on a
  ''' background task while increments run on the UI thread.
  ''' </summary>
  Private m_PendingLoads As Integer
#End Region

#Region "Properties"
  ''' <summary>
  ''' Shared by every instance; it drives IsVendor, IsParticipant, Header, the sanction filter type
  ''' and the context passed to SanctionPaymentAdjustment.
  ''' </summary>
  Friend Shared Property SanctionContext As Sanction.SanctionType

  ''' <summary>
  ''' Replaced wholesale on each page update; LinkPayment and SaveAdjustment also remove rows from
  ''' these lists directly, without reloading.
  ''' </summary>
  Private Property SanctionDetailList As New List(Of SanctionDetail)
  Private Property PaymentDetailList As New List(Of PaymentDetail)

  Public Sub New()
    MyBase.New()
    MessageBoxVM = m_MessageBoxVM
    ' This loads both grids immediately. SanctionDetailList and PaymentDetailList stay empty
    ' until the first PageUpdated fills them.
    InitializePagingControllers()
    HelpLink = Help.Manage_Participant_Collections
  End Sub

  Public ReadOnly Property Header As String
    Get
      ' For example, a Vendor context gives "Vendor Collections".
      Return SanctionContext.ToString & " Collections"
    End Get
  End Property

  Public ReadOnly Property NameColumnHeader As String
    Get
      ' Any context other than Vendor gets the parent/guardian heading.
      If IsVendor Then Return "Vendor" Else Return "Family Parent/Guardian"
    End Get
  End Property

  Public ReadOnly Property IsParticipant As Boolean
    Get
      Return (SanctionContext = Sanction.SanctionType.Participant)
    End Get
  End Property
  Public ReadOnly Property IsVendor As Boolean
    Get
      Return (SanctionContext = Sanction.SanctionType.Vendor)
    End Get
  End Property

#Region "Filter Values"
  Public Property FilterViewAllCollections As Boolean
  Public Property FilterCaseNumber As String
  Public Property FilterVendorName As String
  Public Property FilterFirstName As String
  Public Property FilterLastName As String
  Public Property FilterTransactionDate As Date?
  Public Property FilterViewAllTransactions As Boolean
#End Region

#End Region

#Region "ICommands & Actions"
  Public Property SanctionPagingController As PagingFilteredDataGridController(Of SanctionFilter)
    Get
      Return m_SanctionPagingController
    End Get
    Private Set(value As PagingFilteredDataGridController(Of SanctionFilter))
      m_SanctionPagingController = value
    End Set
  End Property
  Private m_SanctionPagingController As PagingFilteredDataGridController(Of SanctionFilter)

  Public Property PaymentPagingController As PagingFilteredDataGridController(Of SanctionTransactionFilter)
    Get
      Return m_PaymentPagingController
    End Get
    Private Set(value As PagingFilteredDataGridController(Of SanctionTransactionFilter))
      m_PaymentPagingController = value
    End Set
  End Property
  Private m_PaymentPagingController As PagingFilteredDataGridController(Of SanctionTransactionFilter)

  ''' <summary>
  ''' Each get wraps the current backing list in a new wrapper, so after a list is replaced or
  ''' edited, raising "SanctionDetails" lets bindings and the LINQ lookups below see the current
  ''' rows.
  ''' </summary>
  Public ReadOnly Property SanctionDetails As ReadOnlyCollection(Of SanctionDetail)
    Get
      Return New ReadOnlyCollection(Of SanctionDetail)(SanctionDetailList)
    End Get
  End Property
  Public ReadOnly Property PaymentDetails As ReadOnlyCollection(Of PaymentDetail)
    Get
      Return New ReadOnlyCollection(Of PaymentDetail)(PaymentDetailList)
    End Get
  End Property

  ''' <summary>
  ''' Set both by the record-count callback and by local decrements after a row is removed, so the
  ''' shown total follows in-memory removals without a reload.
  ''' </summary>
  Public Property TotalSanctionRecordCount As Integer
    Get
      Return m_TotalSanctionRecordCount
    End Get
    Private Set(value As Integer)
      m_TotalSanctionRecordCount = value
      RaisePropertyChanged("TotalSanctionRecordCount")
    End Set
  End Property
  Private m_TotalSanctionRecordCount As Integer

  Public Property TotalPaymentRecordCount As Integer
    Get
      Return m_TotalPaymentRecordCount
    End Get
    Private Set(value As Integer)
      m_TotalPaymentRecordCount = value
      RaisePropertyChanged("TotalPaymentRecordCount")
    End Set
  End Property
  Private m_TotalPaymentRecordCount As Integer

  ''' <summary>
  ''' Created lazily on first access; the scan and view-documents commands share this one instance.
  ''' </summary>
  Public ReadOnly Property ScanningDialogs As ScanningDialogsControlVM
    Get
      If m_ScanningDialogs Is Nothing Then m_ScanningDialogs = New ScanningDialogsControlVM
      Return m_ScanningDialogs
    End Get
  End Property
  Private m_ScanningDialogs As ScanningDialogsControlVM

  Public Property PaymentAdjustment As SanctionPaymentAdjustment
    Get
      Return m_PaymentAdjustment
    End Get
    Private Set(value As SanctionPaymentAdjustment)
      m_PaymentAdjustment = value
      RaisePropertyChanged("PaymentAdjustment")
    End Set
  End Property
  Private m_PaymentAdjustment As SanctionPaymentAdjustment

  Public ReadOnly Property LinkPaymentCommand As ICommand
    Get
      ' A new RelayCommand is built on every get; its CanExecute is evaluated through
      ' LinkPaymentIsEnabled.
      Return New RelayCommand(Sub(o) LinkPayment(), Function(a) LinkPaymentIsEnabled)
    End Get
  End Property
  Public ReadOnly Property CancelCommand As ICommand
    Get
      Return New RelayCommand(Sub(o) Cancel())
    End Get
  End Property
  Public ReadOnly Property FilterCollectionsCommand As ICommand
    Get
      Return New RelayCommand(Sub(o) LoadFilteredCollections())
    End Get
  End Property
  Public ReadOnly Property FilterTransactionsCommand As ICommand
    Get
      Return New RelayCommand(Sub(o) LoadFilteredPayments())
    End Get
  End Property

  Public ReadOnly Property AdjustSanctionCommand As ICommand
    Get
      ' The command parameter is converted with CInt and used as the sanction ID to look up in
      ' SanctionDetails.
      Return New RelayCommand(Sub(o) AdjustSanction(CInt(o)), Function(a) AdjustSanctionIsEnabled)
    End Get
  End Property
  Public ReadOnly Property ScanDocumentCommand As ICommand
    Get
      Return New RelayCommand(Sub(o) ScanDocument(CInt(o)), Function(a) ScanDocumentIsEnabled)
    End Get
  End Property
  Public ReadOnly Property ViewScannedDocumentsCommand As ICommand
    Get
      Return New RelayCommand(Sub(o) ViewScannedDocuments(CInt(o)))
    End Get
  End Property

  Private ReadOnly Property LinkPaymentIsEnabled As Boolean
    Get
      ' Requires an editable page and exactly one selected row in each grid; for example, one
      ' sanction and two selected payments leaves the command disabled.
      Return Not PageIsReadOnly AndAlso SanctionDetails.Where(Function(o) o.IsSelected).Count() = 1 AndAlso PaymentDetails.Where(Function(o) o.IsSelected).Count() = 1
    End Get
  End Property
  Private ReadOnly Property AdjustSanctionIsEnabled As Boolean
    Get
      Return Not PageIsReadOnly
    End Get
  End Property
  Private ReadOnly Property ScanDocumentIsEnabled As Boolean
    Get
      Return Not PageIsReadOnly
    End Get
  End Property

#End Region

#Region "Command Methods"

#Region "Helper Methods"
  Private Sub InitializePagingControllers()
    ' The handler is attached before LoadFilteredCollections is called, so the first page that
    ' load produces reaches OnSanctionPageUpdated.
    SanctionPagingController = New PagingFilteredDataGridController(Of SanctionFilter)(AddressOf GetSanctionPage, AddressOf GetSanctionRecordCount)
    AddHandler SanctionPagingController.PageUpdated, AddressOf OnSanctionPageUpdated
    LoadFilteredCollections()

    PaymentPagingController = New PagingFilteredDataGridController(Of SanctionTransactionFilter)(AddressOf GetPaymentPage, AddressOf GetPaymentRecordCount)
    AddHandler PaymentPagingController.PageUpdated, AddressOf OnPaymentPageUpdated
    LoadFilteredPayments()
  End Sub

  ''' <summary>
  ''' Passes the controller's paging, sort and filter arguments straight through to the model.
  ''' </summary>
  Private Function GetSanctionPage(startRecord As Integer, recordCount As Integer, sortFields As List(Of Global.Tormevo.Model.SortDescription), filter As SanctionFilter) As IEnumerable
    Return SanctionModel.GetPage(startRecord, recordCount, sortFields, filter)
  End Function
  Private Function GetSanctionRecordCount(filter As SanctionFilter) As Integer
    ' Also stores the count in TotalSanctionRecordCount, whose setter raises the change for the
    ' UI.
    TotalSanctionRecordCount = SanctionModel.GetRecordCount(filter)
    Return TotalSanctionRecordCount
  End Function
  Private Function GetPaymentPage(startRecord As Integer, recordCount As Integer, sortFields As List(Of Global.Tormevo.Model.SortDescription), filter As SanctionTransactionFilter) As IEnumerable
    Return SanctionTransactionModel.GetPage(startRecord, recordCount, sortFields, filter)
  End Function
  Private Function GetPaymentRecordCount(filter As SanctionTransactionFilter) As Integer
    TotalPaymentRecordCount = SanctionTransactionModel.GetRecordCount(filter)
    Return TotalPaymentRecordCount
  End Function

  Private Sub LoadFilteredCollections()
    ' A new filter can match fewer records, so each filtered load starts again from the first
    ' page.
    SanctionPagingController.PageNumber = 1
    ' Incremented on the calling thread before the task starts, so the background decrement for
    ' this load cannot bring the count to zero while this load is still pending.
    Interlocked.Increment(m_PendingLoads)
    IsPageLoading = True

    ' StartAsynchronousTasks runs the threaded method with a Nothing argument.
    StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)() {
                           New Tuple(Of Action(Of Object), Object)(AddressOf ThreadedLoadFilteredCollections, Nothing)
                           })

  End Sub
  Private Sub ThreadedLoadFilteredCollections(Obj As Object)
    ' Invoke is synchronous, so the decrement below runs only after the filter has been built from
    ' the bound filter properties and the page has been refreshed on the UI thread.
    Shell.UIDispatcher.Invoke(Sub()
                                SanctionPagingController.Filter = CreateSanctionFilter()
                                SanctionPagingController.UpdatePage()
                              End Sub)
    ' Both grids share IsPageLoading, so it clears only when the last pending load finishes.
    If Interlocked.Decrement(m_PendingLoads) = 0 Then IsPageLoading = False
  End Sub
  Private Sub LoadFilteredPayments()
    PaymentPagingController.PageNumber = 1
    Interlocked.Increment(m_PendingLoads)
    IsPageLoading = True

    StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)() {
                           New Tuple(Of Action(Of Object), Object)(AddressOf ThreadedLoadFilteredPayments, Nothing)
                           })

  End Sub
  Private Sub ThreadedLoadFilteredPayments(Obj As Object)
    ' Same pattern as ThreadedLoadFilteredCollections: the filter is built and the page refreshed
    ' on the UI thread, and the loading flag clears only when no loads remain.
    Shell.UIDispatcher.Invoke(Sub()
                                PaymentPagingController.Filter = CreateTransactionFilter()
                                PaymentPagingController.UpdatePage()
                              End Sub)
    If Interlocked.Decrement(m_PendingLoads) = 0 Then IsPageLoading = False
  End Sub

  Private Sub OnSanctionPageUpdated(page As IEnumerable)
    ' Every update builds a new list, so earlier detail view models and their handlers are
    ' dropped. Each new row captures the PageIsReadOnly value current at that moment.
    SanctionDetailList = New List(Of SanctionDetail)
    If page IsNot Nothing Then
      ' Each page item is cast to Sanction, matching what SanctionModel.GetPage returns to the
      ' controller.
      For Each item As Sanction In page
        Dim DetailVM As New SanctionDetail(item, PageIsReadOnly)
        AddHandler DetailVM.DetailTransactionDeleted, AddressOf OnDetailTransactionDeleted
        SanctionDetailList.Add(DetailVM)
      Next
    End If
    RaisePropertyChanged("SanctionDetails")
  End Sub
  Private Sub OnPaymentPageUpdated(page As IEnumerable)
    PaymentDetailList = New List(Of PaymentDetail)
    If page IsNot Nothing Then
      For Each item As SanctionTransaction In page
        ' Each payment row copies the transaction's values when it is created.
        PaymentDetailList.Add(New PaymentDetail(item))
      Next
    End If
    RaisePropertyChanged("PaymentDetails")
  End Sub

  Private Function CreateSanctionFilter() As SanctionFilter
    ' ViewAll and CaseNumber apply to both contexts. Only the filter fields for the current
    ' context are copied; for example, in Vendor context the first and last name filters are
    ' ignored.
    Dim NewFilter As New SanctionFilter With {
      .ViewAll = FilterViewAllCollections,
      .CaseNumber = FilterCaseNumber
      }
    If IsVendor Then
      NewFilter.SanctionType = Sanction.SanctionType.Vendor
      NewFilter.VendorName = FilterVendorName
    Else
      NewFilter.SanctionType = Sanction.SanctionType.Participant
      NewFilter.FirstName = FilterFirstName
      NewFilter.LastName = FilterLastName
    End If
    Return NewFilter
  End Function
  Private Function CreateTransactionFilter() As SanctionTransactionFilter
    Return New SanctionTransactionFilter With {
      .ViewAll = FilterViewAllTransactions,
      .TransactionDate = FilterTransactionDate
      }
  End Function

#End Region

  Private Sub LinkPayment()
    ' SingleOrDefault gives Nothing when no row is selected and throws when more than one is;
    ' LinkPaymentIsEnabled keeps each selection at exactly one.
    Dim SanctionVM = SanctionDetails.Where(Function(o) o.IsSelected).SingleOrDefault()
    Dim PaymentVM = PaymentDetails.Where(Function(o) o.IsSelected).SingleOrDefault()

    If (SanctionVM IsNot Nothing) And (PaymentVM IsNot Nothing) Then
      ' The link is persisted first, using the sanction's StateAccountingPreTransactionID and the
      ' payment ID; the rows are then patched locally.
      SanctionModel.LinkPayment(SanctionVM.Sanction.StateAccountingPreTransactionID, PaymentVM.ID)
      ' Outside view-all, a payment that exactly equals the balance drops the sanction from the
      ' list. For example, a balance of 50 with a 50 payment removes the row. A 30 payment keeps
      ' the row with a balance of 20 and adds a history entry of -30, so the running balances
      ' fall.
      If Not FilterViewAllCollections And (PaymentVM.TransactionAmount = SanctionVM.BalanceDue) Then
        SanctionDetailList.Remove(SanctionVM)
        TotalSanctionRecordCount -= 1
      Else
        SanctionVM.IsSelected = False
        SanctionVM.BalanceDue -= PaymentVM.TransactionAmount
        SanctionVM.Sanction.TransactionHistory.Add(New SanctionTransactionHistory() With {.ID = PaymentVM.ID,
                                                                                           .TransactionDate = PaymentVM.TransactionDate,
                                                                                           .TransactionAmount = -PaymentVM.TransactionAmount
                                                                                           })
        SanctionVM.InitializeTransactions()
      End If
      RaisePropertyChanged("SanctionDetails")

      ' Outside view-all, the linked payment leaves the grid and the total; in view-all it stays,
      ' deselected and flagged as claimed.
      If Not FilterViewAllTransactions Then
        PaymentDetailList.Remove(PaymentVM)
        TotalPaymentRecordCount -= 1
      Else
        PaymentVM.IsSelected = False
        PaymentVM.IsClaimed = True
      End If
      RaisePropertyChanged("PaymentDetails")

    End If
  End Sub
  Private Sub Cancel()
    ' Navigates back with no payload; nothing is saved or checked for changes.
    EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
  End Sub

  Private Sub AdjustSanction(sanctionID As Integer)
    ' Single throws if the ID is not among the rows currently loaded. SaveAdjustment is passed as
    ' the save callback, and PageIsDirty is reset after the adjustment has been set up.
    PaymentAdjustment = New SanctionPaymentAdjustment(SanctionDetails.Where(Function(o) o.ID = sanctionID).Single, SanctionContext, AddressOf SaveAdjustment)
    PaymentAdjustment.MessageBoxVM = MessageBoxVM
    PaymentAdjustment.PageIsDirty = False
  End Sub

  Private Sub SaveAdjustment(transaction As SanctionToPayment)
    ' The ID returned by the save is stored on the transaction before it is copied into the
    ' history entry below. Setting PaymentAdjustment to Nothing raises its change.
    transaction.ID = SanctionModel.SaveTransaction(transaction)
    PaymentAdjustment = Nothing
    Dim SanctionVM = SanctionDetails.Where(Function(o) o.ID = transaction.SanctionID).Single
    ' AdjustmentAmount is added with its own sign. For example, a balance of 100 and an adjustment
    ' of -100 gives 0, which removes the row unless view-all is on. Removal here tests for exactly
    ' zero, while LinkPayment compares the payment with the balance.
    SanctionVM.BalanceDue += transaction.AdjustmentAmount
    If Not FilterViewAllCollections And (SanctionVM.BalanceDue = 0) Then
      SanctionDetailList.Remove(SanctionVM)
      TotalSanctionRecordCount -= 1
    Else
      SanctionVM.Sanction.TransactionHistory.Add(New SanctionTransactionHistory() With {.ID = transaction.ID,
                                                                                        .lkSanctionTransactionTypeID = transaction.lkSanctionTransactionTypeID,
                                                                                        .TransactionAmount = transaction.AdjustmentAmount,
                                                                                        .TransactionDate = transaction.AdjustmentDate
                                                                                        })
      SanctionVM.InitializeTransactions()
    End If
    RaisePropertyChanged("SanctionDetails")
  End Sub
  Private Sub ScanDocument(sanctionID As Integer)
    ScanningDialogs.AppPermissionCode = AppPermissionCode
    ' The scanner edits the chosen sanction's ScannedDocuments collection directly;
    ' OnScannerSaveButtonPressed is the save callback.
    ScanningDialogs.OpenScannerDialog(SanctionDetails.Where(Function(o) o.ID = sanctionID).Select(Function(o) o.Sanction).Single.ScannedDocuments, AddressOf OnScannerSaveButtonPressed, Nothing)
  End Sub
  Private Sub OnScannerSaveButtonPressed()
    ' Collects every document with ID 0 across all loaded sanctions, not only the one opened in
    ' the scanner. The files are saved through FileService before the document records are saved.
    Dim Documents As List(Of SanctionScannedDocument) = (From o In SanctionDetails
                                                         From p In o.Sanction.ScannedDocuments
                                                         Where p.ID = 0
                                                         Select p).ToList
    FileService.Current.SaveFiles(Documents)
    Sanction.SaveScannedDocuments(Documents)
    ' Flags each loaded sanction that owns at least one of the documents just saved.
    For Each SanctionVM In From o In SanctionDetails
                           Where (From p In Documents
                                  Where p.SanctionID = o.ID).Any
      SanctionVM.HasScannedDocuments = True
    Next
    RaisePropertyChanged("SanctionDetails")
  End Sub
  Private Sub ViewScannedDocuments(sanctionID As Integer)
    ScanningDialogs.AppPermissionCode = AppPermissionCode
    ' Opens the list dialog on the sanction's documents with no callbacks.
    ScanningDialogs.OpenScannedDocumentsListDialog(SanctionDetails.Where(Function(o) o.ID = sanctionID).Select(Function(o) o.Sanction).Single.ScannedDocuments, Nothing, Nothing)
  End Sub

  Private Sub OnDetailTransactionDeleted(detail As SanctionDetail, transaction As SanctionDetailTransaction)
    ' A transaction with no type ID is a payment and gets the unlink prompt; any other transaction
    ' gets the delete-adjustment prompt. The tuple comes back to the callback as PassedParameter.
    If transaction.IsPayment Then
      ShowMessageBox("Are you sure you want to unlink this payment?", "Confirm Unlink", MessageBoxButton.YesNo, MessageBoxImage.Question, New Tuple(Of SanctionDetail, SanctionDetailTransaction)(detail, transaction), AddressOf UnlinkPayment, True, False)
    Else
      ShowMessageBox("Are you sure you want to delete this adjustment?", "Delete Confirmation", MessageBoxButton.YesNo, MessageBoxImage.Question, New Tuple(Of SanctionDetail, SanctionDetailTransaction)(detail, transaction), AddressOf DeleteSanctionAdjustment, True, False)
    End If
  End Sub
  Private Sub UnlinkPayment(args As MessageBoxButtonPressedEventArgs)
    ' Only a Yes answer acts. The unlink is persisted by transaction ID, and the row then removes
    ' the history entry and restores its balance. The payment grid is reloaded from the model
    ' rather than patched, which also returns it to page 1.
    If args.Result = MessageBoxResult.Yes Then
      Dim Transactions = DirectCast(args.PassedParameter, Tuple(Of SanctionDetail, SanctionDetailTransaction))
      SanctionModel.UnlinkPayment(Transactions.Item2.ID)
      Transactions.Item1.UnlinkPayment(Transactions.Item2)
      LoadFilteredPayments()
      RaisePropertyChanged("SanctionDetails")
    End If
  End Sub
  Private Sub DeleteSanctionAdjustment(args As MessageBoxButtonPressedEventArgs)
    ' Only a Yes answer acts. The row rebuilds its transactions and raises its own Transactions
    ' and BalanceDue changes, so no list-level change or total update is made here.
    If args.Result = MessageBoxResult.Yes Then
      Dim Transactions = DirectCast(args.PassedParameter, Tuple(Of SanctionDetail, SanctionDetailTransaction))
      Sanction.DeleteTransaction(Transactions.Item2.ID)
      Transactions.Item1.DeleteTransaction(Transactions.Item2)
    End If
  End Sub
#End Region

#Region "Sub-Classes"
  ''' <summary>
  ''' One row in the sanction grid. It wraps a Sanction model object that it reads and writes
  ''' directly, and it re-raises delete requests from its transaction rows with itself attached.
  ''' </summary>
  Public Class SanctionDetail
    Implements INotifyPropertyChanged

    Friend Event DetailTransactionDeleted(detail As SanctionDetail, detailTransaction As SanctionDetailTransaction)

    Friend Sub New(sourceSanction As Sanction, readOnlyMode As Boolean)
      Me.Sanction = sourceSanction
      Me.IsReadOnly = readOnlyMode
      ' An existing thread is loaded only for a positive thread ID; otherwise an empty thread is
      ' created, which OnHideButtonClicked links to the sanction on its first save.
      If sourceSanction.CommentThreadID.HasValue AndAlso sourceSanction.CommentThreadID.Value > 0 Then
        ThreadedCommentsVM = New ThreadedComments(New CommentThread With {.ID = sourceSanction.CommentThreadID.Value}) With {.PageIsReadOnly = readOnlyMode}
      Else
        ThreadedCommentsVM = New ThreadedComments With {.PageIsReadOnly = readOnlyMode}
      End If
      InitializeTransactions()
    End Sub

    Private Property IsReadOnly As Boolean
    Private Property DetailTransactions As List(Of SanctionDetailTransaction)
    Friend Property Sanction As Sanction
    Public Property IsSelected As Boolean

    Public ReadOnly Property ID As Integer
      Get
        Return Sanction.ID
      End Get
    End Property

    Public Property IsExpanded As Boolean
      Get
        Return m_IsExpanded
      End Get
      Set(value As Boolean)
        m_IsExpanded = value
        RaisePropertyChanged("IsExpanded")
      End Set
    End Property
    Private m_IsExpanded As Boolean

    Public ReadOnly Property AlternateID As String
      Get
        Return Sanction.AlternateID
      End Get
    End Property

    Public Property HasScannedDocuments As Boolean
      Get
        Return Sanction.HasScannedDocuments
      End Get
      Set(value As Boolean)
        Sanction.HasScannedDocuments = value
        RaisePropertyChanged("HasScannedDocuments")
      End Set
    End Property

    Public ReadOnly Property Name As String
      Get
        Return Sanction.Name
      End Get
    End Property

    Public ReadOnly Property VendorWICId As String
      Get
        'Vendor Model
        Return If(Sanction.VendorID.HasValue, Model.Vendor.GetVendorWIC(Sanction.VendorID.Value, Nothing, Nothing).VendorWICId, String.Empty)
      End Get
    End Property


    Public ReadOnly Property CaseNumber As String
      Get
        Return Sanction.CaseNumber
      End Get
    End Property
    Public ReadOnly Property DueDate As Date
      Get
        Return Sanction.DueDate
      End Get
    End Property
    Public ReadOnly Property InitialAmount As Decimal
      Get
        Return Sanction.InitialAmount
      End Get
    End Property
    Public Property BalanceDue As Decimal
      Get
        Return Sanction.BalanceDue
      End Get
      Friend Set(value As Decimal)
        Sanction.BalanceDue = value
        RaisePropertyChanged("BalanceDue")
      End Set
    End Property
    Public Property ThreadedCommentsVM As ThreadedComments
      Get
        Return m_ThreadedCommentsVM
      End Get
      Private Set(value As ThreadedComments)
        m_ThreadedCommentsVM = value
        ' The hide handler is attached whenever a non-Nothing value is set; the constructor sets
        ' this property once.
        If value IsNot Nothing Then AddHandler m_ThreadedCommentsVM.HideButtonClicked, AddressOf OnHideButtonClicked
      End Set
    End Property
    Private m_ThreadedCommentsVM As ThreadedComments

    Public ReadOnly Property Transactions As ReadOnlyCollection(Of SanctionDetailTransaction)
      Get
        ' Nothing only until InitializeTransactions first runs, which the constructor always
        ' calls.
        If DetailTransactions IsNot Nothing Then
          Return New ReadOnlyCollection(Of SanctionDetailTransaction)(DetailTransactions)
        Else
          Return Nothing
        End If
      End Get
    End Property

    Private Sub OnHideButtonClicked()
      ' Saves only when the thread is both dirty and valid. The first save for a sanction with no
      ' thread ID, or with a thread ID of 0, links the new thread to the sanction in the model and
      ' locally, so later saves skip the link. The property change is raised either way.
      If ThreadedCommentsVM.PageIsDirty And ThreadedCommentsVM.IsValid Then
        ThreadedCommentsVM.SaveCommentThread(False)
        If Not Sanction.CommentThreadID.HasValue OrElse (Sanction.CommentThreadID = 0) Then
          SanctionModel.SaveCommentThread(ID, ThreadedCommentsVM.CommentThreadID)
          Sanction.CommentThreadID = ThreadedCommentsVM.CommentThreadID
        End If
      End If
      RaisePropertyChanged("ThreadedCommentsVM")
    End Sub

    Friend Sub InitializeTransactions()
      ' Rebuilt from the model's history, sorted by date. Each running balance is the sum of the
      ' amounts so far; for example, amounts of 100, -30 and -20 give 100, 70 and 50.
      DetailTransactions = (From Transaction In Sanction.TransactionHistory
                            Order By Transaction.TransactionDate
                            Select New SanctionDetailTransaction(Transaction, IsReadOnly)).ToList
      If DetailTransactions.Count > 0 Then
        Dim Running As SanctionDetailTransaction = DetailTransactions.First
        Running.RunningBalance = Running.TransactionAmount
        For x As Integer = 1 To DetailTransactions.Count - 1
          DetailTransactions.Item(x).RunningBalance = DetailTransactions.Item(x - 1).RunningBalance + DetailTransactions.Item(x).TransactionAmount
        Next
      End If
      For Each Transaction In DetailTransactions
        ' Each rebuild creates new transaction rows and attaches a fresh forwarding handler to
        ' each one; the old rows are discarded with the old list.
        AddHandler Transaction.TransactionDeleted, Sub(deletedTransaction) RaiseEvent DetailTransactionDeleted(Me, deletedTransaction)
      Next
      RaisePropertyChanged("Transactions")
    End Sub
    Friend Sub UnlinkPayment(transaction As SanctionDetailTransaction)
      ' Payments are the history entries with no type ID. Filtering by kind as well as ID picks
      ' the right entry if an adjustment has the same ID, and Single throws unless exactly one
      ' entry matches.
      RemoveHistoryTransaction((From o In Sanction.TransactionHistory
                                Where (Not o.lkSanctionTransactionTypeID.HasValue) And (o.ID = transaction.ID)).Single)
    End Sub
    Friend Sub DeleteTransaction(transaction As SanctionDetailTransaction)
      ' Adjustments are the history entries that have a type ID; the same single-match rule
      ' applies.
      RemoveHistoryTransaction((From o In Sanction.TransactionHistory
                                Where (o.lkSanctionTransactionTypeID.HasValue) And (o.ID = transaction.ID)).Single)
    End Sub
    Private Sub RemoveHistoryTransaction(historyTransaction As SanctionTransactionHistory)
      ' The history is rebuilt before the balance changes. Subtracting the removed amount reverses
      ' its effect; for example, removing a -30 payment raises the balance by 30.
      Sanction.TransactionHistory.Remove(historyTransaction)
      InitializeTransactions()
      BalanceDue -= historyTransaction.TransactionAmount
    End Sub

#Region "INotifyPropertyChanged"
    ''' <summary>
    ''' Raises one PropertyChanged event for each name given.
    ''' </summary>
    Private Sub RaisePropertyChanged(ParamArray propertyNames() As String)
      Dim PropertyName As String
      For Each PropertyName In propertyNames
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
      Next
    End Sub
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region

  End Class

  ''' <summary>
  ''' One row in a sanction's transaction list. Its delete command only raises TransactionDeleted;
  ''' the owning SanctionDetail forwards it upward for confirmation.
  ''' </summary>
  Public Class SanctionDetailTransaction
    Friend Event TransactionDeleted(detailTransaction As SanctionDetailTransaction)
    Friend Sub New(historyTransaction As SanctionTransactionHistory, readOnlyMode As Boolean)
      Me.Transaction = historyTransaction
      Me.IsReadOnly = readOnlyMode
    End Sub

    Private Property Transaction As SanctionTransactionHistory
    Private Property IsReadOnly As Boolean

    Public ReadOnly Property ID As Integer
      Get
        Return Transaction.ID
      End Get
    End Property
    Public ReadOnly Property IsPayment As Boolean
      Get
        ' A missing type ID is what marks a history entry as a payment.
        Return (Transaction.lkSanctionTransactionTypeID Is Nothing)
      End Get
    End Property
    Public ReadOnly Property TransactionType As String
      Get
        If IsPayment Then
          Return "Payment Received"
        Else
          ' Looks up the type's name in configuration; Single throws if the ID is not configured
          ' exactly once.
          Return Configuration.Current.SanctionTransactionTypes.Where(Function(o) o.ID = Transaction.lkSanctionTransactionTypeID.Value).Single.Name
        End If
      End Get
    End Property
    Public ReadOnly Property TransactionAmount As Decimal
      Get
        Return Transaction.TransactionAmount
      End Get
    End Property
    Public ReadOnly Property TransactionDate As Date
      Get
        Return Transaction.TransactionDate
      End Get
    End Property
    ''' <summary>
    ''' Set only by SanctionDetail.InitializeTransactions. It raises no change of its own because
    ''' the whole list is rebuilt and announced through "Transactions".
    ''' </summary>
    Public Property RunningBalance As Decimal
      Get
        Return m_RunningBalance
      End Get
      Friend Set(value As Decimal)
        m_RunningBalance = value
      End Set
    End Property
    Private m_RunningBalance As Decimal

    Public ReadOnly Property DeleteTransactionCommand As ICommand
      Get
        ' CanExecute is false in read-only mode.
        Return New RelayCommand(Sub(o) RaiseEvent TransactionDeleted(Me), Function(a) DeleteTransaction)
      End Get
    End Property
    Private Function DeleteTransaction() As Boolean
      Return Not IsReadOnly
    End Function

  End Class

  ''' <summary>
  ''' A payment-grid row that copies the transaction's values when it is built and raises no change
  ''' notifications. IsClaimed can only be set from inside the assembly, and bindings read it
  ''' through IsNotClaimed.
  ''' </summary>
  Public Class PaymentDetail
    Friend Sub New(transaction As SanctionTransaction)
      Me.ID = transaction.ID
      Me.IsClaimed = transaction.IsClaimed
      Me.TransactionDate = transaction.TransactionDate
      Me.TransactionAmount = transaction.TransactionAmount
      Me.Description = transaction.Description
    End Sub

    Public Property ID As Integer
    Public Property IsSelected As Boolean
    Public Property TransactionDate As Date
    Public Property TransactionAmount As Decimal
    Public Property Description As String
    Friend Property IsClaimed As Boolean
    Public ReadOnly Property IsNotClaimed As Boolean
      Get
        Return Not IsClaimed
      End Get
    End Property
  End Class

#End Region

End Class
