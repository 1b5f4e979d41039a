' Wraps Model.Lookup.ManufacturerType as a LookupBase item; common properties and equality by ID
' come from the base, and ManufacturerTypeModel casts the stored model back.
Imports Tormevo.Model

Namespace Lookup

    Public Class ManufacturerType
        Inherits LookupBase
        Public ReadOnly Property ManufacturerTypeModel() As Model.Lookup.ManufacturerType
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.ManufacturerType)
            End Get
        End Property

        Public Sub New(ByVal ManufacturerTypeModel As Model.Lookup.ManufacturerType)
            MyBase.New()
            Me.m_LookupBase = ManufacturerTypeModel
        End Sub
    End Class

End Namespace
