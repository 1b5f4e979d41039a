' Wraps Model.Lookup.BreastFeedingPeerCounselingContactLocation as a LookupBase item whose common
' properties come from the base.
Imports Tormevo.Model

Namespace Lookup

    Public Class BreastFeedingPeerCounselingContactLocation
        Inherits LookupBase

        ''' <summary>
        ''' The cast holds because this class assigns the stored model only in its constructor, and
        ''' always with this type.
        ''' </summary>
        Public ReadOnly Property PeerCounselingContactLocationModel() As Model.Lookup.BreastFeedingPeerCounselingContactLocation
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.BreastFeedingPeerCounselingContactLocation)
            End Get
        End Property

        Public Sub New(ByVal PeerCounselingContactLocationModel As Model.Lookup.BreastFeedingPeerCounselingContactLocation)
            MyBase.New()
            Me.m_LookupBase = PeerCounselingContactLocationModel
        End Sub

    End Class

End Namespace
