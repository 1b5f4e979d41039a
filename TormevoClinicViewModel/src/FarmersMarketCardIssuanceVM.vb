' Wraps a farmers market card issuance record for display. It exposes the holder name, the card
' serial number, and the record's creation date as the issue date, and it also returns the record
' itself.
Imports System.Runtime.Serialization
Imports Tormevo.Model

<DataContract()> _
Public Class FarmersMarketCardIssuanceVM
    Inherits ViewModelBase

    Private m_CardIssuance As FarmersMarketCardIssuance
    Private m_WicId As String

    Public Sub New(CardIssuance As FarmersMarketCardIssuance)
        m_CardIssuance = CardIssuance
    End Sub

    Public ReadOnly Property CardHolderName As String
        Get
            Return m_CardIssuance.CardHolderName
        End Get
    End Property

    Public ReadOnly Property CardNumber As String
        Get
            ' Unlike the deactivation view model, there is no fallback here, so the transaction
            ' and its item must both be present.
            Return m_CardIssuance.InventoryTransaction.Item.WICSerialNumber
        End Get
    End Property

    Public ReadOnly Property IssueDate() As Nullable(Of DateTime)
        Get
            Return m_CardIssuance.CreatedDate
        End Get
    End Property

    Public ReadOnly Property CardIssuance() As FarmersMarketCardIssuance
        Get
            Return m_CardIssuance
        End Get
    End Property

End Class
