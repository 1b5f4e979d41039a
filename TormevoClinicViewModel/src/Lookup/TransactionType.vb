' Wraps a transaction-type model: the constructor stores the given model, Nothing included, in the
' inherited m_LookupBase field, and TransactionTypeModel returns that same instance typed as the
' model.
Imports System.ComponentModel
Imports Tormevo.Utilities
Imports System.ComponentModel.DataAnnotations

Namespace Lookup
    Public Class TransactionType
        Inherits LookupBase


#Region "Constructor"
        Public Shadows ReadOnly Property TransactionTypeModel As Tormevo.Model.Lookup.TransactionType
            Get
                Return m_LookupBase
            End Get
        End Property

        Public Sub New(ByVal TransactionTypeModel As Tormevo.Model.Lookup.TransactionType)
            m_LookupBase = TransactionTypeModel
        End Sub
#End Region
    End Class


End Namespace
