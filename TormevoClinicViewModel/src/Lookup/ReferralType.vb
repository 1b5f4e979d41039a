' Wraps Model.Lookup.ReferralType as a LookupBase item, with ReferralTypeModel returning the
' stored model as its concrete type and all else inherited.
Imports Tormevo.Model

Namespace Lookup

    Public Class ReferralType
        Inherits LookupBase

        Public ReadOnly Property ReferralTypeModel() As Model.Lookup.ReferralType
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.ReferralType)
            End Get
        End Property

        Public Sub New(ByVal ReferralTypeModel As Model.Lookup.ReferralType)
            MyBase.New()
            Me.m_LookupBase = ReferralTypeModel
        End Sub
    End Class

End Namespace
