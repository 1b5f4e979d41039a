' Presents an algorithm-function model as a lookup entry. The model is kept in the inherited
' lookup base, and the typed property recovers it by a cast.
Namespace Lookup
Public Class AlgorithmFunction
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property AlgorithmFunctionModel() As Tormevo.Model.Lookup.AlgorithmFunction
		Get
			Return CType(m_LookupBase, Tormevo.Model.Lookup.AlgorithmFunction)
		End Get
	End Property

	Public Sub New(ByVal AlgorithmFunctionModel As Tormevo.Model.Lookup.AlgorithmFunction)
		m_LookupBase = AlgorithmFunctionModel
	End Sub
#End Region
End Class
End Namespace
