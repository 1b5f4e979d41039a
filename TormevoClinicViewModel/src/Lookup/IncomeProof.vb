' Wraps Model.Lookup.IncomeProof as a LookupBase item; IncomeProofModel casts the stored model
' back, and the rest, including ID equality, is inherited.
Imports Tormevo.Model

Namespace Lookup

    Public Class IncomeProof
        Inherits LookupBase

        Public ReadOnly Property IncomeProofModel() As Model.Lookup.IncomeProof
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.IncomeProof)
            End Get
        End Property

        Public Sub New(ByVal IncomeProofModel As Model.Lookup.IncomeProof)
            MyBase.New()
            Me.m_LookupBase = IncomeProofModel
        End Sub

    End Class

End Namespace
