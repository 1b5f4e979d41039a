' Wraps Model.Lookup.LanguageRead as a LookupBase item; LanguageReadModel casts the stored model
' back, and the other members come from LookupBase.
Imports Tormevo.Model

Namespace Lookup

    Public Class LanguageRead
        Inherits LookupBase

        Public ReadOnly Property LanguageReadModel() As Model.Lookup.LanguageRead
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.LanguageRead)
            End Get
        End Property

        Public Sub New(ByVal LanguageReadModel As Model.Lookup.LanguageRead)
            MyBase.New()
            Me.m_LookupBase = LanguageReadModel
        End Sub

    End Class

End Namespace
