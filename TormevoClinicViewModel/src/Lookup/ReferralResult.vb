' Wraps Model.Lookup.ReferralResult as a LookupBase item; ReferralResultModel casts the stored
' model back, and ordering, activity and equality by ID are inherited.
Imports Tormevo.Model

Namespace Lookup

    Public Class ReferralResult
        Inherits LookupBase

        Public ReadOnly Property ReferralResultModel() As Model.Lookup.ReferralResult
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.ReferralResult)
            End Get
        End Property

        Public Sub New(ByVal ReferralResultModel As Model.Lookup.ReferralResult)
            MyBase.New()
            Me.m_LookupBase = ReferralResultModel
        End Sub

    End Class

End Namespace
