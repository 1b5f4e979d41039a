' Wraps a farmers market card deactivation record so its holder name, card number, issue date,
' replacement date and reason can be displayed. Each getter reads the record passed to the
' constructor at the moment it is called.
Imports System.Runtime.Serialization
Imports Tormevo.Model

<DataContract()> _
Public Class FarmersMarketCardDeactivationVM
    Inherits ViewModelBase

    Private m_CardDeactivation As FarmersMarketCardDeactivation
    Private m_WicId As String

    Public Sub New(CardDeactivation As FarmersMarketCardDeactivation)
        m_CardDeactivation = CardDeactivation
    End Sub

    Public ReadOnly Property CardHolderName As String
        Get
            Return m_CardDeactivation.CardHolderName
        End Get
    End Property

    Public ReadOnly Property CardNumber As String
        Get
            ' Uses the serial number of the inventory item tied to the deactivation. If either the
            ' transaction or its item is missing, it falls back to the card number reported by the
            ' EBT system.
            If m_CardDeactivation.InventoryTransaction Is Nothing OrElse
                m_CardDeactivation.InventoryTransaction.Item Is Nothing Then
                Return m_CardDeactivation.CardNumberAsReturnedByEBTSystem
            Else
                Return m_CardDeactivation.InventoryTransaction.Item.WICSerialNumber
            End If
        End Get

    End Property

    Public ReadOnly Property IssueDate() As Nullable(Of DateTime)
        Get
            ' With no linked issuance, the issue date is Nothing instead of an error.
            If m_CardDeactivation.CardIssuance Is Nothing Then
                Return Nothing
            End If
            Return m_CardDeactivation.CardIssuance.CreatedDate
        End Get
    End Property

    Public ReadOnly Property ReplacementDate() As Nullable(Of DateTime)
        Get
            Return m_CardDeactivation.CreatedDate
        End Get
    End Property

    Public ReadOnly Property ReplacementReason() As String
        Get
            ' A missing reason is shown as an empty string instead of Nothing.
            If m_CardDeactivation.DeactivateReason Is Nothing Then Return ""

            Return m_CardDeactivation.DeactivateReason.Name
        End Get
    End Property

End Class
