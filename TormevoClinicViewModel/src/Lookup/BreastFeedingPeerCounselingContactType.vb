' Wraps Model.Lookup.BreastFeedingPeerCounselingContactType as a LookupBase item.
Imports Tormevo.Model

Namespace Lookup

    Public Class BreastFeedingPeerCounselingContactType
        Inherits LookupBase

        Public ReadOnly Property PeerCounselingContactTypeModel() As Model.Lookup.BreastFeedingPeerCounselingContactType
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.BreastFeedingPeerCounselingContactType)
            End Get
        End Property

        ''' <summary>
        ''' Keeps a reference to the model; if it is Nothing, ID, Name, DisplayOrder and IsActive
        ''' return 0, empty, -1 and False.
        ''' </summary>
        Public Sub New(ByVal PeerCounselingContactTypeModel As Model.Lookup.BreastFeedingPeerCounselingContactType)
            MyBase.New()
            Me.m_LookupBase = PeerCounselingContactTypeModel
        End Sub

    End Class

End Namespace
