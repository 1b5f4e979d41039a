' Lookup wrapper for an algorithm-operator model. Whatever the constructor stores in the inherited
' base is read back through AlgorithmOperatorModel, which throws if the base holds another type.
Namespace Lookup
Public Class AlgorithmOperator
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property AlgorithmOperatorModel() As Tormevo.Model.Lookup.AlgorithmOperator
		Get
			Return CType(m_LookupBase, Tormevo.Model.Lookup.AlgorithmOperator)
		End Get
	End Property

	Public Sub New(ByVal AlgorithmOperatorModel As Tormevo.Model.Lookup.AlgorithmOperator)
		m_LookupBase = AlgorithmOperatorModel
	End Sub
#End Region
End Class
End Namespace
