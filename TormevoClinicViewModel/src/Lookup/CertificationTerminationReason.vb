' Wraps Model.Lookup.CertificationTerminationReason as a LookupBase item.
Imports Tormevo.Model

Namespace Lookup

    Public Class CertificationTerminationReason
        Inherits LookupBase

        Public ReadOnly Property CertificationTerminationReasonModel() As Model.Lookup.CertificationTerminationReason
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.CertificationTerminationReason)
            End Get
        End Property

        ''' <summary>
        ''' Holds the given model by reference; with Nothing, the inherited properties fall back to
        ''' 0, empty, -1 and False.
        ''' </summary>
        Public Sub New(ByVal CertificationTerminationReasonModel As Model.Lookup.CertificationTerminationReason)
            MyBase.New()
            Me.m_LookupBase = CertificationTerminationReasonModel
        End Sub

    End Class

End Namespace
