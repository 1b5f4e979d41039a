' Builds a read-only detail record for one breast pump journal entry from a
' JournalTransactionHistory. The constructor calls Initialize, which branches on the activity
' description. Supply issuances are read from ProductItemIssuance. Reservations, issuances,
' returns and cancellations are read from the BreastPumpIssuanceContact and its inventory
' transactions to fill the date, pump name, status, reason, return date, comment thread and
' signature fields. The comment thread ID must be stored before GetCommentDate runs, because
' ThreadedCommentsVM is created lazily from that ID on first read and then cached. Description,
' participant and staff name are copied on every path.
Imports Tormevo.Framework
Imports Tormevo.Model
Imports Tormevo.Business.ServiceLayer
Imports Tormevo.Framework.Views
Imports Tormevo.Framework.Composite.Events
Imports Tormevo.Framework.Services.Interfaces
Imports Tormevo.Common.ServiceLocator
Imports Tormevo.Framework.Services
Public Class JournalTransactionBreastPumpIssuanceDetail
    Inherits ViewModelBase

#Region "Private Variables"
    Private m_BreastPumpIssuanceContact As BreastPumpIssuanceContact
    Private m_IssuedDate As DateTime
    Private m_BreastPump As String
    Private m_Status As String
    Private m_IssuanceReason As String
    Private m_ActualReturnDate As DateTime
    ''' <summary>
    ''' Latest comment date of the loaded thread, or Nothing when there is no thread or no comments;
    ''' set by GetCommentDate.
    ''' </summary>
    Private m_CommentDate As DateTime?
    ''' <summary>
    ''' Which contact thread is stored depends on the activity; it stays Nothing for reservation
    ''' cancellations.
    ''' </summary>
    Private m_IssuanceCommentThreadID As Integer?
    Private m_StaffName As String
    Private m_ActivityDescription As String
    Private m_ParticipantName As String
    Private m_Signature As Signature
    Private m_ThreadedCommentsVM As ThreadedComments
#End Region

#Region "Property"

    Public Property IssuedDate As DateTime
        Get
            Return m_IssuedDate
        End Get
        Set(value As DateTime)
            m_IssuedDate = value
        End Set
    End Property

    Public Property BreastPump As String
        Get
            Return m_BreastPump
        End Get
        Set(value As String)
            m_BreastPump = value
        End Set
    End Property
    Public Property Status As String
        Get
            ' A null status reads as empty text, and every "_Debit" in it is removed, so a stored
            ' "Returned_Debit" displays as "Returned".
            Return If(m_Status, "").Replace("_Debit", "")
        End Get
        Set(value As String)
            m_Status = value
        End Set
    End Property
    Public Property IssuanceReason As String
        Get
            Return m_IssuanceReason
        End Get
        Set(value As String)
            m_IssuanceReason = value
        End Set
    End Property
    Public Property ActualReturnDate As DateTime
        Get
            Return m_ActualReturnDate
        End Get
        Set(value As DateTime)
            m_ActualReturnDate = value
        End Set
    End Property
    Public Property CommentDate As DateTime?
        Get
            Return m_CommentDate
        End Get
        Set(value As DateTime?)
            m_CommentDate = value
        End Set
    End Property

    Public Property IssuanceCommentThreadID As Integer?
        Get
            Return m_IssuanceCommentThreadID
        End Get
        Set(value As Integer?)
            m_IssuanceCommentThreadID = value
        End Set
    End Property
    Public Property StaffName As String
        Get
            Return m_StaffName
        End Get
        Set(value As String)
            m_StaffName = value
        End Set
    End Property
    Public Property ActivityDescription As String
        Get
            Return m_ActivityDescription
        End Get
        Set(value As String)
            m_ActivityDescription = value
        End Set
    End Property
    Public Property ParticipantName As String
        Get
            Return m_ParticipantName
        End Get
        Set(value As String)
            m_ParticipantName = value
        End Set
    End Property

    Public Property BreastPumpIssuanceContact As BreastPumpIssuanceContact
        Get
            Return m_BreastPumpIssuanceContact
        End Get
        Set(value As BreastPumpIssuanceContact)
            m_BreastPumpIssuanceContact = value
        End Set
    End Property

    Public ReadOnly Property Signature As Signature
        Get
            Return m_Signature
        End Get
    End Property

    ''' <summary>
    ''' Created on first read and cached. With a thread ID it wraps a CommentThread carrying that
    ''' ID; otherwise it builds a ThreadedComments with no thread. Setting IssuanceCommentThreadID
    ''' later does not replace the cached instance.
    ''' </summary>
    Public ReadOnly Property ThreadedCommentsVM As ThreadedComments
        Get
            If m_ThreadedCommentsVM Is Nothing Then
                If m_IssuanceCommentThreadID.HasValue Then
                    m_ThreadedCommentsVM = New ThreadedComments(
                                                New CommentThread With {
                                                .ID = m_IssuanceCommentThreadID.Value
                                                })
                Else
                    m_ThreadedCommentsVM = New ThreadedComments
                End If
            End If

            Return m_ThreadedCommentsVM
        End Get
    End Property

    ''' <summary>
    ''' The ID is checked first, so with AndAlso no ThreadedCommentsVM is created when there is no
    ''' thread; otherwise reading CommentItems creates and caches it.
    ''' </summary>
    Public ReadOnly Property IsThreadedCommmentsVMVisible As Boolean
        Get
            Return m_IssuanceCommentThreadID.HasValue AndAlso ThreadedCommentsVM.CommentItems.Any
        End Get
    End Property
#End Region

#Region "Constructor"
    ''' <summary>
    ''' All fields are filled once here; the properties themselves do not reload data.
    ''' </summary>
    Public Sub New(BreastPumpIssuance As JournalTransactionHistory)
        Initialize(BreastPumpIssuance)
    End Sub
#End Region

#Region "Initialization"

    Public Sub Initialize(BreastPumpIssuance As JournalTransactionHistory)
        ' Used only to look up the BreastPumpIssuanceContact by activity ID.
        Dim journalHistory As New JournalTransactionHistory
        If BreastPumpIssuance.ActivityDescription = "Breast Pump Supply Issuance" Then

            ' Supply issuances fill only the date, item name and comment fields. If no issuance is
            ' found for ActivityId, those fields keep their defaults.
            Dim supplyIssuance = ProductItemIssuance.GetProductItemIssuance(BreastPumpIssuance.ActivityId)
            If supplyIssuance IsNot Nothing Then
                Dim supplyItem As Model.Item = Model.Item.GetItem(supplyIssuance.ItemID)
                ' The time of day is dropped, so only the date part is kept.
                m_IssuedDate = supplyIssuance.IssuedDate.Date

                If supplyItem IsNot Nothing Then
                    m_BreastPump = supplyItem.Name
                End If
                m_IssuanceCommentThreadID = supplyIssuance.CommentThreadID
                m_CommentDate = GetCommentDate()
            End If
        Else
            Dim pumpTransaction As New InventoryTransaction
            m_BreastPumpIssuanceContact = New BreastPumpIssuanceContact
            ' The contact is found through the journal entry's ActivityId, and its
            ' InventoryTransactionID gives the transaction whose item identifies the pump.
            m_BreastPumpIssuanceContact = journalHistory.GetBreastPumpInformation(BreastPumpIssuance.ActivityId)


            pumpTransaction = InventoryTransaction.GetInventoryTransaction(m_BreastPumpIssuanceContact.InventoryTransactionID)
            Dim current_Item As Model.Item = Model.Item.GetItem(pumpTransaction.ItemID)

            ' For a return or cancellation, the linked transaction is replaced by the first later
            ' transaction (by ID) on the same item of type 8 or 23. For example, with linked ID 10
            ' and type 8 entries 15 and 22, ID 15 is used. If none exists, pumpTransaction becomes Nothing.
            If (BreastPumpIssuance.ActivityDescription = "Breast Pump Return" OrElse
                BreastPumpIssuance.ActivityDescription = "Breast Pump Reservation Cancelled") Then

                ' The list is sorted ascending, so FirstOrDefault below returns the lowest
                ' qualifying ID rather than depending on the order the lookup returned.
                Dim itemTransactions = InventoryTransaction.GetInventoryTransactionByItemID(current_Item.ID)
                itemTransactions = itemTransactions.OrderBy(Function(x) x.ID).ToList()
                If BreastPumpIssuance.ActivityDescription = "Breast Pump Return" Then
                    pumpTransaction = itemTransactions.Where(Function(IT) IT.TransactionType.ID = 8 And IT.ID > pumpTransaction.ID).FirstOrDefault()
                ElseIf BreastPumpIssuance.ActivityDescription = "Breast Pump Reservation Cancelled" Then
                    pumpTransaction = itemTransactions.Where(Function(IT) IT.TransactionType.ID = 23 And IT.ID > pumpTransaction.ID).FirstOrDefault()
                End If
            End If
            Dim pumpProductType As New Model.ProductType
            ' Both the product type and the item's product are loaded on every non-supply path,
            ' though only one of them supplies m_BreastPump below.
            pumpProductType = Model.ProductType.GetProductTypesByEnum(m_BreastPumpIssuanceContact.ProductTypeID).FirstOrDefault()
            Dim itemProduct As New Product
            itemProduct = Product.GetProduct(current_Item.ProductID)

            ' The shown date depends on the activity. Reservations use the reservation date.
            ' Cancellations use the later transaction's date, or Date.MinValue if none was found.
            ' Returns use the actual return date when they have one. Everything else uses the
            ' issued date, including returns without an actual return date.
            If BreastPumpIssuance.ActivityDescription = "Breast Pump Reserved" Then
                m_IssuedDate = m_BreastPumpIssuanceContact.ReservedDate.Value
            ElseIf BreastPumpIssuance.ActivityDescription = "Breast Pump Reservation Cancelled" Then
                m_IssuedDate = If(pumpTransaction IsNot Nothing, pumpTransaction.TransactionDatetime.Value.Date, Date.MinValue)
            ElseIf BreastPumpIssuance.ActivityDescription = "Breast Pump Return" AndAlso m_BreastPumpIssuanceContact.ActualReturnDate.HasValue Then
                m_IssuedDate = m_BreastPumpIssuanceContact.ActualReturnDate.Value
            Else
                m_IssuedDate = m_BreastPumpIssuanceContact.IssuedDate.Value
            End If

            ' BI1 entries show the product type's name; any other activity type shows the product
            ' of the linked item.
            If BreastPumpIssuance.ActivityType = "BI1" Then
                m_BreastPump = pumpProductType.Name
            Else
                m_BreastPump = itemProduct.Name
            End If

            ' Status starts as the transaction type's name. It is then replaced by a fixed label
            ' for Deployment, type 8 or type 23. With no transaction it stays Nothing, and the
            ' Status property returns empty text.
            If pumpTransaction IsNot Nothing Then
                m_Status = pumpTransaction.TransactionType.Name

                If pumpTransaction.TransactionType.ID = InventoryTransactionTypeEnum.Deployment Then
                    m_Status = "Issued"
                End If

                If pumpTransaction.TransactionType.ID = 8 Then
                    m_Status = "Returned"
                End If

                If pumpTransaction.TransactionType.ID = 23 Then
                    m_Status = "Cancelled"
                End If
            End If
            ' A missing issuance reason becomes empty text.
            m_IssuanceReason = If(m_BreastPumpIssuanceContact.IssuanceReason IsNot Nothing, m_BreastPumpIssuanceContact.IssuanceReason.Name, "")

            ' Without an actual return date, ActualReturnDate keeps DateTime's default value.
            If m_BreastPumpIssuanceContact.ActualReturnDate.HasValue Then
                m_ActualReturnDate = m_BreastPumpIssuanceContact.ActualReturnDate.Value
            End If

            ' Issuances and reservations use the contact's issuance thread, and returns use its
            ' return thread. Cancellations and other activities set no thread, so their comment
            ' date is Nothing.
            If BreastPumpIssuance.ActivityDescription = "Breast Pump Issuance" Then
                m_IssuanceCommentThreadID = m_BreastPumpIssuanceContact.IssuanceCommentThreadID
            ElseIf BreastPumpIssuance.ActivityDescription = "Breast Pump Reserved" Then
                m_IssuanceCommentThreadID = m_BreastPumpIssuanceContact.IssuanceCommentThreadID
            ElseIf BreastPumpIssuance.ActivityDescription = "Breast Pump Return" Then
                m_IssuanceCommentThreadID = m_BreastPumpIssuanceContact.ReturnCommentThreadID
            ElseIf BreastPumpIssuance.ActivityDescription = "Breast Pump Reservation Cancelled" Then
            End If

            ' This must come after the thread ID is assigned, because reading ThreadedCommentsVM
            ' earlier would cache an instance with no thread.
            m_CommentDate = GetCommentDate()

            ' A return with a return signature shows that signature. Every other case, including a
            ' return without one, falls back to the issue signature when it exists.
            If BreastPumpIssuance.ActivityDescription = "Breast Pump Return" AndAlso m_BreastPumpIssuanceContact.ReturnSignatureID.HasValue Then
                m_Signature = Signature.GetSignaturebyId(m_BreastPumpIssuanceContact.ReturnSignatureID.Value)
            ElseIf m_BreastPumpIssuanceContact.IssueSignatureID.HasValue Then
                m_Signature = Signature.GetSignaturebyId(m_BreastPumpIssuanceContact.IssueSignatureID.Value)
            End If

            ' Signature has no setter, so change notification is raised here for bound views.
            RaisePropertyChanged("Signature")
        End If
        ' These three fields are set for every activity, including a supply issuance that was not
        ' found.
        m_ActivityDescription = BreastPumpIssuance.ActivityDescription
        m_ParticipantName = BreastPumpIssuance.IndividualName
        m_StaffName = BreastPumpIssuance.WICStaffNameModified
    End Sub

    ''' <summary>
    ''' Returns the newest CommentDate among the loaded comment items, or Nothing when
    ''' IsThreadedCommmentsVMVisible is false. For example, comments on day 3 and day 9 give day 9.
    ''' </summary>
    Private Function GetCommentDate() As DateTime?
        If IsThreadedCommmentsVMVisible Then
            Return ThreadedCommentsVM.CommentItems.Max(Function(ci) ci.CommentDate)
        End If

        Return Nothing
    End Function

#End Region

End Class
