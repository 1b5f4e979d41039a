' Wraps a Model.Lookup.ExceptionReason as a LookupBase item and exposes it again through
' ExceptionReasonsModel, with the remaining behaviour inherited from the base.
Imports Tormevo.Model

Namespace Lookup

    Public Class ExceptionReasons
        Inherits LookupBase

        Public ReadOnly Property ExceptionReasonsModel() As Model.Lookup.ExceptionReason
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.ExceptionReason)
            End Get
        End Property

        Public Sub New(ByVal ExceptionReasonsModel As Model.Lookup.ExceptionReason)
            MyBase.New()
            Me.m_LookupBase = ExceptionReasonsModel
        End Sub

    End Class

End Namespace
