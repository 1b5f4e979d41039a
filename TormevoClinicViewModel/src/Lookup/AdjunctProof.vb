' Wraps a Model.Lookup.AdjunctProof as a LookupBase item and also keeps its AdjunctProgramID.
Imports Tormevo.Model

Namespace Lookup

    Public Class AdjunctProof
        Inherits LookupBase

        Public ReadOnly Property AdjunctProofModel() As Model.Lookup.AdjunctProof
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.AdjunctProof)
            End Get
        End Property

        Public Property AdjunctProgramID As Integer

        Public Sub New(ByVal AdjunctProofModel As Model.Lookup.AdjunctProof)
            MyBase.New()
            Me.m_LookupBase = AdjunctProofModel
            ' The ID is copied once here, so a later change to this property never reaches the
            ' model, and a later change to the model never shows up here.
            Me.AdjunctProgramID = AdjunctProofModel.AdjunctProgramID
        End Sub

    End Class

End Namespace
