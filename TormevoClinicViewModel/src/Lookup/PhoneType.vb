' Wraps Model.Lookup.PhoneType as a LookupBase item; PhoneTypeModel casts the stored model back,
' and the remaining members come from LookupBase.
Imports Tormevo.Model

Namespace Lookup

    Public Class PhoneType
        Inherits LookupBase

        Public ReadOnly Property PhoneTypeModel() As Model.Lookup.PhoneType
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.PhoneType)
            End Get
        End Property

        Public Sub New(ByVal PhoneTypeModel As Model.Lookup.PhoneType)
            MyBase.New()
            Me.m_LookupBase = PhoneTypeModel
        End Sub

    End Class

End Namespace
