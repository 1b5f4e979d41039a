' Wraps Model.Lookup.NutritionalEducationRefusedReason as a LookupBase item.
Imports Tormevo.Model

Namespace Lookup

    Public Class NutritionalEducationRefusedReason
        Inherits LookupBase

        Public ReadOnly Property NutritionalEducationRefusedReasonModel() As Model.Lookup.NutritionalEducationRefusedReason
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.NutritionalEducationRefusedReason)
            End Get
        End Property

        ''' <summary>
        ''' Stores the model by reference in the base field, which the inherited properties read on
        ''' each access, so later model edits show through.
        ''' </summary>
        Public Sub New(ByVal NutritionalEducationRefusedReasonModel As Model.Lookup.NutritionalEducationRefusedReason)
            MyBase.New()
            Me.m_LookupBase = NutritionalEducationRefusedReasonModel
        End Sub

    End Class

End Namespace
