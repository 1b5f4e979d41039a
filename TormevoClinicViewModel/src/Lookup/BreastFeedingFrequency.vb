' Wraps Model.Lookup.BreastFeedingFrequency as a LookupBase item; ID, Name, DisplayOrder, IsActive
' and ID-based equality come from the base, and BreastFeedingFrequencyModel casts the stored model
' back.
Imports Tormevo.Model

Namespace Lookup

    Public Class BreastFeedingFrequency
        Inherits LookupBase

        Public ReadOnly Property BreastFeedingFrequencyModel() As Model.Lookup.BreastFeedingFrequency
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.BreastFeedingFrequency)
            End Get
        End Property

        Public Sub New(ByVal BreastFeedingFrequencyModel As Model.Lookup.BreastFeedingFrequency)
            MyBase.New()
            Me.m_LookupBase = BreastFeedingFrequencyModel
        End Sub

    End Class

End Namespace
