' Wraps Model.Lookup.CertificationReinstatementReason as a LookupBase item; the base supplies the
' common properties and ID equality, and CertificationReinstatementReasonModel returns the stored
' model as its concrete type.
Imports Tormevo.Model

Namespace Lookup

    Public Class CertificationReinstatementReason
        Inherits LookupBase

        Public ReadOnly Property CertificationReinstatementReasonModel() As Model.Lookup.CertificationReinstatementReason
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.CertificationReinstatementReason)
            End Get
        End Property

        Public Sub New(ByVal CertificationReinstatementReasonModel As Model.Lookup.CertificationReinstatementReason)
            MyBase.New()
            Me.m_LookupBase = CertificationReinstatementReasonModel
        End Sub

    End Class

End Namespace
