' Wraps Model.Lookup.HomelessStatus as a LookupBase item; HomelessStatusModel casts the stored
' model back, and ID, Name, ordering and activity come from the base.
Imports Tormevo.Model

Namespace Lookup

    Public Class HomelessStatus
        Inherits LookupBase

        Public ReadOnly Property HomelessStatusModel() As Model.Lookup.HomelessStatus
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.HomelessStatus)
            End Get
        End Property

        Public Sub New(ByVal HomelessStatusModel As Model.Lookup.HomelessStatus)
            MyBase.New()
            Me.m_LookupBase = HomelessStatusModel
        End Sub

    End Class

End Namespace
