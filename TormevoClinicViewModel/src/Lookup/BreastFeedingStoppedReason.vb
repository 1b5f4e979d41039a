' Wraps Model.Lookup.BreastFeedingStoppedReason as a LookupBase item; the base supplies ID, Name,
' DisplayOrder, IsActive and equality by ID, and the typed property casts the stored model back.
Imports Tormevo.Model

Namespace Lookup

    Public Class BreastFeedingStoppedReason
        Inherits LookupBase

        Public ReadOnly Property BreastFeedingStoppedReasonModel() As Model.Lookup.BreastFeedingStoppedReason
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.BreastFeedingStoppedReason)
            End Get
        End Property

        Public Sub New(ByVal BreastFeedingStoppedReasonModel As Model.Lookup.BreastFeedingStoppedReason)
            MyBase.New()
            Me.m_LookupBase = BreastFeedingStoppedReasonModel
        End Sub

    End Class

End Namespace
