' Wraps Model.Lookup.DeactivateReason as a LookupBase item; common properties and ID equality come
' from the base, and DeactivateReasonModel casts the stored model back.
Imports Tormevo.Model

Namespace Lookup


    Public Class DeactivateReason
        Inherits LookupBase

        Public ReadOnly Property DeactivateReasonModel() As Model.Lookup.DeactivateReason
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.DeactivateReason)
            End Get
        End Property

        Public Sub New(ByVal DeactivateReasonModel As Model.Lookup.DeactivateReason)
            MyBase.New()
            Me.m_LookupBase = DeactivateReasonModel
        End Sub

    End Class

End Namespace
