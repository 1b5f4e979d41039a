' Wraps Model.Lookup.BreastfeedingTopic as a LookupBase item, so it can be filtered, sorted and
' resolved by the shared LookupBase helpers and compared by ID.
Imports Tormevo.Model

Namespace Lookup

    Public Class BreastfeedingTopic
        Inherits LookupBase

        Public ReadOnly Property BreastfeedingTopicModel() As Model.Lookup.BreastfeedingTopic
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.BreastfeedingTopic)
            End Get
        End Property

        Public Sub New(ByVal BreastfeedingTopicModel As Model.Lookup.BreastfeedingTopic)
            MyBase.New()
            Me.m_LookupBase = BreastfeedingTopicModel
        End Sub

    End Class

End Namespace
