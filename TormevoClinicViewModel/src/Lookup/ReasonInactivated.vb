' Wraps a reason-inactivated model: the constructor stores the given model, Nothing included, in
' the inherited m_LookupBase field, and ReasonInactivatedModel returns that same instance typed as
' the model.
Imports System.ComponentModel
Imports Tormevo.Utilities
Imports System.ComponentModel.DataAnnotations

Namespace Lookup
    Public Class ReasonInactivated
        Inherits LookupBase

#Region "Constructor"
        Public Shadows ReadOnly Property ReasonInactivatedModel As Tormevo.Model.Lookup.ReasonInactivated
            Get
                Return m_LookupBase
            End Get
        End Property

        Public Sub New(ByVal ReasonInactivatedModel As Tormevo.Model.Lookup.ReasonInactivated)
            m_LookupBase = ReasonInactivatedModel
        End Sub
#End Region
    End Class
End Namespace
