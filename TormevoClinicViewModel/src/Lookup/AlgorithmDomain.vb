' Wraps an algorithm-domain model as a lookup view model. The constructor stores it in the
' inherited base, and AlgorithmDomainModel casts it back.
Namespace Lookup
Public Class AlgorithmDomain
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property AlgorithmDomainModel() As Tormevo.Model.Lookup.AlgorithmDomain
		Get
			Return CType(m_LookupBase, Tormevo.Model.Lookup.AlgorithmDomain)
		End Get
	End Property

	Public Sub New(ByVal AlgorithmDomainModel As Tormevo.Model.Lookup.AlgorithmDomain)
		m_LookupBase = AlgorithmDomainModel
	End Sub
#End Region
End Class
End Namespace
