' Exposes a CardIssuance record to the view as read-only values, reading the wrapped record on
' each access and also handing back the record itself.
Imports System.ComponentModel
Imports Tormevo.Model.Lookup
Imports Tormevo.Model
Imports System.Runtime.Serialization
Imports Tormevo.Framework
Imports Tormevo.Model.Business
Imports System.Windows

<DataContract()>
Public Class CardIssuanceVM
    Inherits ViewModelBase

#Region " Fields "

    Private m_CardIssuance As CardIssuance
    Private m_WicId As String

#End Region

#Region " Constructors "

    Public Sub New(ByVal cardIssuance As CardIssuance)
        m_CardIssuance = cardIssuance
    End Sub

#End Region

#Region " Properties "

    Public ReadOnly Property CardHolderName As String
        Get
            Return m_CardIssuance.CardHolderName
        End Get
    End Property

    Public ReadOnly Property CardNumber As String
        Get
            ' Requires both InventoryTransaction and its Item to be set; unlike the deactivation
            ' view there is no fallback, so a missing link raises NullReferenceException.
            Return m_CardIssuance.InventoryTransaction.Item.WICSerialNumber
        End Get
    End Property

    Public ReadOnly Property IssueDate() As Nullable(Of Date)
        Get
            Return m_CardIssuance.CreatedDate
        End Get
    End Property

    ''' <summary>
    ''' Returns the same instance that was given to the constructor.
    ''' </summary>
    Public ReadOnly Property CardIssuance As CardIssuance
        Get
            Return m_CardIssuance
        End Get
    End Property

#End Region

End Class
