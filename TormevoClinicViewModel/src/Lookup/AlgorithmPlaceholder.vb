' Adapts an algorithm-placeholder model to the lookup base class. Construction stores the model,
' and AlgorithmPlaceholderModel casts it back, returning Nothing when the constructor was given
' Nothing.
Namespace Lookup
Public Class AlgorithmPlaceholder
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property AlgorithmPlaceholderModel() As Tormevo.Model.Lookup.AlgorithmPlaceholder
		Get
			Return CType(m_LookupBase, Tormevo.Model.Lookup.AlgorithmPlaceholder)
		End Get
	End Property

	Public Sub New(ByVal AlgorithmPlaceholderModel As Tormevo.Model.Lookup.AlgorithmPlaceholder)
		m_LookupBase = AlgorithmPlaceholderModel
	End Sub

#End Region
End Class
End Namespace
