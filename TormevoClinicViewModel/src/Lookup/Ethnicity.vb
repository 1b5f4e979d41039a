' Wraps Model.Lookup.Ethnicity as a LookupBase item; common properties and equality by ID come
' from the base, and EthnicityModel casts the stored model back.
Imports Tormevo.Model

Namespace Lookup

    Public Class Ethnicity
        Inherits LookupBase

        Public ReadOnly Property EthnicityModel() As Model.Lookup.Ethnicity
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.Ethnicity)
            End Get
        End Property

        Public Sub New(ByVal EthnicityModel As Model.Lookup.Ethnicity)
            MyBase.New()
            Me.m_LookupBase = EthnicityModel
        End Sub

    End Class

End Namespace
