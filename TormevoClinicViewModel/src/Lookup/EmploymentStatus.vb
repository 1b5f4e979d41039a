' Wraps Model.Lookup.EmploymentStatus as a LookupBase item; EmploymentStatusModel casts the stored
' base model back to that type, and everything else comes from LookupBase.
Imports Tormevo.Model

Namespace Lookup

    Public Class EmploymentStatus
        Inherits LookupBase

        Public ReadOnly Property EmploymentStatusModel() As Model.Lookup.EmploymentStatus
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.EmploymentStatus)
            End Get
        End Property

        Public Sub New(ByVal EmploymentStatusModel As Model.Lookup.EmploymentStatus)
            MyBase.New()
            Me.m_LookupBase = EmploymentStatusModel
        End Sub

    End Class

End Namespace
