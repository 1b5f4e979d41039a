' Wraps Model.Lookup.MaterialGiven as a LookupBase item, exposing it through MaterialGivenModel
' and inheriting ID, Name, ordering, activity and ID equality.
Imports Tormevo.Model

Namespace Lookup

    Public Class MaterialGiven
        Inherits LookupBase

        Public ReadOnly Property MaterialGivenModel() As Model.Lookup.MaterialGiven
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.MaterialGiven)
            End Get
        End Property

        Public Sub New(ByVal MaterialGivenModel As Model.Lookup.MaterialGiven)
            MyBase.New()
            Me.m_LookupBase = MaterialGivenModel
        End Sub

    End Class

End Namespace
