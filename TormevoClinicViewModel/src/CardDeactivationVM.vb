' Wraps a CardDeactivation record for read-only display and is serialised as a data contract. Each
' property reads the wrapped record when it is accessed, so values follow later changes to that
' record rather than a snapshot taken at construction. Missing links fall back instead of
' throwing: the card number falls back to the EBT-reported number, the issue date to Nothing and
' the reason to an empty string.
Imports System.ComponentModel
Imports Tormevo.Model.Lookup
Imports Tormevo.Model
Imports System.Runtime.Serialization
Imports Tormevo.Framework
Imports Tormevo.Model.Business
Imports System.Windows

<DataContract()>
Public Class CardDeactivationVM
    Inherits ViewModelBase

#Region " Fields "

    Private m_CardDeactivation As CardDeactivation
    Private m_WicId As String

#End Region

#Region " Constructors "

    Public Sub New(ByVal CardDeactivation As CardDeactivation)
        m_CardDeactivation = CardDeactivation
    End Sub

#End Region

#Region " Properties "

    Public ReadOnly Property CardHolderName() As String
        Get
            Return m_CardDeactivation.CardHolderName
        End Get
    End Property

    Public ReadOnly Property CardNumber() As String
        Get
            ' The inventory serial is used only when both links exist; a transaction whose Item is
            ' Nothing still falls back to the EBT-reported number.
            If (m_CardDeactivation.InventoryTransaction Is Nothing OrElse
                m_CardDeactivation.InventoryTransaction.Item Is Nothing) Then
                Return m_CardDeactivation.CardNumberAsReturnedByEBTSystem
            Else
                Return m_CardDeactivation.InventoryTransaction.Item.WICSerialNumber
            End If
        End Get
    End Property

    Public ReadOnly Property IssueDate() As Nullable(Of Date)
        Get
            If (m_CardDeactivation.CardIssuance Is Nothing) Then
                Return Nothing
            Else
                Return m_CardDeactivation.CardIssuance.CreatedDate
            End If
        End Get
    End Property

    Public ReadOnly Property ReplacementDate() As Nullable(Of Date)
        Get
            ' The deactivation's own creation date serves as the replacement date.
            Return m_CardDeactivation.CreatedDate
        End Get
    End Property

    Public ReadOnly Property ReplacementReason() As String
        Get
            If (m_CardDeactivation.DeactivateReason Is Nothing) Then
                Return ""
            Else
                Return m_CardDeactivation.DeactivateReason.Name
            End If
        End Get
    End Property

#End Region

End Class
