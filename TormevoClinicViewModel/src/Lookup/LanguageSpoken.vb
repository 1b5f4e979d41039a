' Wraps Model.Lookup.LanguageSpoken as a LookupBase item whose ID, Name, order and activity are
' read from the stored model, which LanguageSpokenModel returns as its concrete type.
Imports Tormevo.Model

Namespace Lookup

    Public Class LanguageSpoken
        Inherits LookupBase

        Public ReadOnly Property LanguageSpokenModel() As Model.Lookup.LanguageSpoken
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.LanguageSpoken)
            End Get
        End Property

        Public Sub New(ByVal LanguageSpokenModel As Model.Lookup.LanguageSpoken)
            MyBase.New()
            Me.m_LookupBase = LanguageSpokenModel
        End Sub

    End Class

End Namespace
