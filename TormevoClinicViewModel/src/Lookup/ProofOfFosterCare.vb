' Wraps a foster-care proof model: the constructor stores the given model, Nothing included, in
' the inherited m_LookupBase field, and ProofOfFosterCareModel returns that same instance typed as
' the model.
Imports System.ComponentModel
Imports Tormevo.Utilities
Imports System.ComponentModel.DataAnnotations

Namespace Lookup
    Public Class ProofOfFosterCare
        Inherits LookupBase

#Region "Constructor"
        Public Shadows ReadOnly Property ProofOfFosterCareModel As Tormevo.Model.Lookup.ProofOfFosterCare
            Get
                Return m_LookupBase
            End Get
        End Property

        Public Sub New(ByVal ProofOfFosterCareModel As Tormevo.Model.Lookup.ProofOfFosterCare)
            m_LookupBase = ProofOfFosterCareModel
        End Sub
#End Region

    End Class
End Namespace
