' Wraps Model.Lookup.IssuanceFrequency as a LookupBase item; the base gives ID, Name,
' DisplayOrder, IsActive and equality by ID, and IssuanceFrequencyModel returns the concrete
' model.
Imports Tormevo.Model

Namespace Lookup

    Public Class IssuanceFrequency
        Inherits LookupBase

        Public ReadOnly Property IssuanceFrequencyModel() As Model.Lookup.IssuanceFrequency
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.IssuanceFrequency)
            End Get
        End Property

        Public Sub New(ByVal IssuanceFrequencyModel As Model.Lookup.IssuanceFrequency)
            MyBase.New()
            Me.m_LookupBase = IssuanceFrequencyModel
        End Sub

    End Class

End Namespace
