' Wraps Model.Lookup.IdentityDocument as a LookupBase item; the base supplies common properties
' and equality by ID, and IdentityDocumentModel returns the concrete model.
Imports Tormevo.Model

Namespace Lookup

    Public Class IdentityDocument
        Inherits LookupBase

        Public ReadOnly Property IdentityDocumentModel() As Model.Lookup.IdentityDocument
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.IdentityDocument)
            End Get
        End Property

        Public Sub New(ByVal IdentityDocumentModel As Model.Lookup.IdentityDocument)
            MyBase.New()
            Me.m_LookupBase = IdentityDocumentModel
        End Sub

    End Class

End Namespace
