' Wraps a FormulaGivenAmount model. MaterialGivenModel returns it, typed as FormulaGivenAmount,
' from the inherited m_LookupBase field that the constructor fills.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class FormulaGivenAmount
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property MaterialGivenModel() As Tormevo.Model.Lookup.FormulaGivenAmount
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal FormulaGivenAmountModel As Tormevo.Model.Lookup.FormulaGivenAmount)
            m_LookupBase = FormulaGivenAmountModel
        End Sub
    End Class
End Namespace
