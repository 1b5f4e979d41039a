' Wraps Model.Lookup.ImmunizationStatus as a LookupBase item whose inherited properties read the
' stored model live, with ImmunizationStatusModel giving it back as its concrete type.
Imports Tormevo.Model

Namespace Lookup

    Public Class ImmunizationStatus
        Inherits LookupBase

        Public ReadOnly Property ImmunizationStatusModel() As Model.Lookup.ImmunizationStatus
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.ImmunizationStatus)
            End Get
        End Property

        Public Sub New(ByVal ImmunizationStatusModel As Model.Lookup.ImmunizationStatus)
            MyBase.New()
            Me.m_LookupBase = ImmunizationStatusModel
        End Sub

    End Class

End Namespace
