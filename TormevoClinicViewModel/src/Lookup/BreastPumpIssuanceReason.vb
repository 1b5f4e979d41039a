' Wraps Model.Lookup.BreastPumpIssuanceReason as a LookupBase item.
Imports Tormevo.Model

Namespace Lookup

    Public Class BreastPumpIssuanceReason
        Inherits LookupBase

        Public ReadOnly Property BreastPumpIssuanceReasonModel() As Model.Lookup.BreastPumpIssuanceReason
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.BreastPumpIssuanceReason)
            End Get
        End Property

        ''' <summary>
        ''' Stores the model in the base field that every inherited property reads at access time,
        ''' so later changes to the model show through.
        ''' </summary>
        Public Sub New(ByVal BreastPumpIssuanceReasonModel As Model.Lookup.BreastPumpIssuanceReason)
            MyBase.New()
            Me.m_LookupBase = BreastPumpIssuanceReasonModel
        End Sub

    End Class

End Namespace
