' Builds a display model of one EBT purchase from a journal history entry, taking its data from
' one of two sources. When the entry has a positive ActivityId, Initialize loads the stored
' redemption transaction together with its card holder strings. Otherwise it uses the details,
' vendor, card and lane values carried on the entry itself. Either way, each detail is wrapped in
' an EBTPurchaseDetail, the new list replaces EBTRedemptionTransactionDetails, and one
' property-change notice is then raised for it. The other properties are plain fields whose
' setters raise no notice.
Imports Tormevo.Model
Imports Tormevo.Model.Lookup

Public Class PuchasesJournalTransaction
    Inherits ViewModelBase

    Public Sub New(PurchasesJournalTransaction As JournalTransactionHistory)
        Initialize(PurchasesJournalTransaction)
    End Sub
#Region " Constructors "

    Public Sub Initialize(_purchasesJournalTransaction As JournalTransactionHistory)
        Dim _eBTRedemptionTransaction As Model.EBTRedemptionTransaction
        ' An ActivityId of 5 loads the stored transaction, while 0 or a negative value uses the
        ' data already on the entry.
        If _purchasesJournalTransaction.ActivityId > 0 Then
            _eBTRedemptionTransaction = New Model.EBTRedemptionTransaction
            ' Item1 is the loaded transaction. Item2 holds three strings: the first two are joined
            ' into the card holder name and the third becomes the card number.
            Dim transactiondetailsTuple As Tuple(Of Model.EBTRedemptionTransaction, Tuple(Of String, String, String)) = _eBTRedemptionTransaction.GetEBTRedemptionTransactionDetails(_purchasesJournalTransaction.ActivityId)
            _eBTRedemptionTransaction = transactiondetailsTuple.Item1
            Dim ebtPurchases = New List(Of EBTPurchaseDetail)
            For Each _eBTRedemptionTransactionDetail In _eBTRedemptionTransaction.EBTRedemptionTransactionDetails
                ebtPurchases.Add(New EBTPurchaseDetail(_eBTRedemptionTransactionDetail))
            Next
            EBTRedemptionTransactionDetails = ebtPurchases
            VendorWicID = _eBTRedemptionTransaction.VendorWicIdForDisplay
            Vendor = _eBTRedemptionTransaction.Vendorname
            ' A single space joins the two parts, so "X" and "Y" give "X Y".
            m_CardHolderName = transactiondetailsTuple.Item2.Item1 + " " + transactiondetailsTuple.Item2.Item2
            m_CardNumber = transactiondetailsTuple.Item2.Item3
            ' In this branch the vendor's card terminal id serves as the lane number.
            m_LaneNumber = _eBTRedemptionTransaction.VendorCardTerminalId
            m_TransactionDateTime = _eBTRedemptionTransaction.EBTTransactionDateTime
        Else
            Dim ebtPurchases = New List(Of EBTPurchaseDetail)
            For Each _eBTRedemptionTransactionDetail In _purchasesJournalTransaction.EBTRedemptionTransactiondetail
                ebtPurchases.Add(New EBTPurchaseDetail(_eBTRedemptionTransactionDetail))
            Next
            EBTRedemptionTransactionDetails = ebtPurchases
            Vendor = _purchasesJournalTransaction.VendorName
            VendorWicID = _purchasesJournalTransaction.VendorWicId

            ' Blank means Nothing or only whitespace, so a CardHolder of three spaces also falls
            ' back to the entry's IndividualName.
            If _purchasesJournalTransaction.CardHolder Is Nothing OrElse _purchasesJournalTransaction.CardHolder.Trim.Length = 0 Then
                m_CardHolderName = _purchasesJournalTransaction.IndividualName
            Else
                m_CardHolderName = _purchasesJournalTransaction.CardHolder
            End If

            m_CardNumber = _purchasesJournalTransaction.CardNumber
            m_LaneNumber = _purchasesJournalTransaction.LaneNumber
            ' This branch uses the entry's occurrence date as the transaction time, whereas the
            ' other branch uses the transaction's EBT timestamp.
            m_TransactionDateTime = _purchasesJournalTransaction.OccurrenceDate
        End If

        ' The list setter raises no notice, so this call is what tells a bound view that the rows
        ' were replaced. It runs once, after either branch.
        RaisePropertyChanged("EBTRedemptionTransactionDetails")
    End Sub
#End Region

#Region " Properties "

    Private m_TransactionDateTime As Date
    Public Property TransactionDateTime() As Date
        Get
            Return m_TransactionDateTime
        End Get
        Set(ByVal value As Date)
            m_TransactionDateTime = value
        End Set
    End Property


    Private m_VendorWicID As String
    Public Property VendorWicID() As String
        Get
            Return m_VendorWicID
        End Get
        Set(ByVal value As String)
            m_VendorWicID = value
        End Set
    End Property
    Private m_Vendor As String
    Public Property Vendor() As String
        Get
            Return m_Vendor
        End Get
        Set(ByVal value As String)
            m_Vendor = value
        End Set
    End Property

    Private m_CardNumber As String
    Public Property CardNumber() As String
        Get
            Return m_CardNumber
        End Get
        Set(ByVal value As String)
            m_CardNumber = value
        End Set
    End Property

    Private m_CardHolderName As String
    Public Property CardHolderName() As String
        Get
            Return m_CardHolderName
        End Get
        Set(ByVal value As String)
            m_CardHolderName = value
        End Set
    End Property


    Private m_LaneNumber As String
    ''' <summary>
    ''' Lane number of the card terminal at which the transaction was processed
    ''' </summary>
    ''' <value>Lane number as a String</value>
    ''' <returns>Lane number as a String</returns>
    Public Property LaneNumber() As String
        Get
            Return m_LaneNumber
        End Get
        Set(ByVal value As String)
            m_LaneNumber = value
        End Set
    End Property

    Private m_CommentDescription As String

    Private m_StaffName As String

    Private m_FamilyWICId As String

    Private m_RedemptionNumber As String

    Private m_EBTPurchaseDetails As List(Of EBTPurchaseDetail)
    ''' <summary>
    ''' The list stays Nothing until Initialize assigns one, and assigning it directly raises no
    ''' change notice.
    ''' </summary>
    Public Property EBTRedemptionTransactionDetails() As List(Of EBTPurchaseDetail)
        Get
            Return m_EBTPurchaseDetails
        End Get
        Set(ByVal value As List(Of EBTPurchaseDetail))
            m_EBTPurchaseDetails = value
        End Set
    End Property
#End Region


End Class
