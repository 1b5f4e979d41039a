' Wraps Model.Lookup.IncomeSource as a LookupBase item; common properties and ID-based equality
' come from the base, and IncomeSourceModel casts the model back.
Imports Tormevo.Model

Namespace Lookup

    Public Class IncomeSource
        Inherits LookupBase

        Public ReadOnly Property IncomeSourceModel() As Model.Lookup.IncomeSource
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.IncomeSource)
            End Get
        End Property

        Public Sub New(ByVal IncomeSourceModel As Model.Lookup.IncomeSource)
            MyBase.New()
            Me.m_LookupBase = IncomeSourceModel
        End Sub

    End Class

End Namespace
