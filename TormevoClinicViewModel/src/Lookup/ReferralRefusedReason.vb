' Wraps Model.Lookup.ReferralRefusedReason as a LookupBase item; the base supplies ID, Name,
' DisplayOrder, IsActive and ID equality, and ReferralRefusedReasonModel returns the concrete
' model.
Imports Tormevo.Model

Namespace Lookup

    Public Class ReferralRefusedReason
        Inherits LookupBase

        Public ReadOnly Property ReferralRefusedReasonModel() As Model.Lookup.ReferralRefusedReason
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.ReferralRefusedReason)
            End Get
        End Property

        Public Sub New(ByVal ReferralRefusedReasonModel As Model.Lookup.ReferralRefusedReason)
            MyBase.New()
            Me.m_LookupBase = ReferralRefusedReasonModel
        End Sub

    End Class

End Namespace
