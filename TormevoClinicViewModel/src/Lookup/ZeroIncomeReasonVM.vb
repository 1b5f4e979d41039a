' Wraps a zero-income-reason model: the constructor stores the given model in the inherited
' m_LookupBase field, and ZeroIncomeReasonModel returns that same object typed as the model.
Imports Tormevo.Utilities
Imports System.ComponentModel.DataAnnotations

Namespace Lookup
    Public Class ZeroIncomeReasonVM
        Inherits LookupBase
#Region "Constructor"
        Public Shadows ReadOnly Property ZeroIncomeReasonModel As Tormevo.Model.Lookup.ZeroIncomeReason
            Get
                Return m_LookupBase
            End Get
        End Property
        Public Sub New(ByVal ZeroIncomeReasonModel As Tormevo.Model.Lookup.ZeroIncomeReason)
            m_LookupBase = ZeroIncomeReasonModel
        End Sub
#End Region
    End Class
End Namespace
