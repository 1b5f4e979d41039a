' Wraps a residence-proof model: the constructor stores the given model, Nothing included, in the
' inherited m_LookupBase field, and ResidenceProofModel returns that same instance typed as the
' model.
Imports System.ComponentModel
Imports Tormevo.Utilities
Imports System.ComponentModel.DataAnnotations

Namespace Lookup
    Public Class ResidenceProof
        Inherits LookupBase

#Region "Constructor"
        Public Shadows ReadOnly Property ResidenceProofModel As Tormevo.Model.Lookup.ResidenceProof
            Get
                Return m_LookupBase
            End Get
        End Property

        Public Sub New(ByVal ResidenceProofModel As Tormevo.Model.Lookup.ResidenceProof)
            m_LookupBase = ResidenceProofModel
        End Sub
#End Region
    End Class
End Namespace
