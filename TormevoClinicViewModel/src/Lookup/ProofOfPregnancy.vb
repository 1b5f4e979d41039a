' Wraps a pregnancy proof model: the constructor stores the given model, Nothing included, in the
' inherited m_LookupBase field, and ProofOfPregnancyModel returns that same instance typed as the
' model.
Imports System.ComponentModel
Imports Tormevo.Utilities
Imports System.ComponentModel.DataAnnotations

Namespace Lookup
    Public Class ProofOfPregnancy
        Inherits LookupBase

#Region "Constructor"
        Public Shadows ReadOnly Property ProofOfPregnancyModel As Tormevo.Model.Lookup.ProofOfPregnancy
            Get
                Return m_LookupBase
            End Get
        End Property

        Public Sub New(ByVal ProofOfPregnancyModel As Tormevo.Model.Lookup.ProofOfPregnancy)
            m_LookupBase = ProofOfPregnancyModel
        End Sub
#End Region

    End Class
End Namespace
