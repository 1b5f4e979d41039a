' Exposes an alternate-funding-source model through the common lookup base. The constructor keeps
' the model in the inherited field, and AlternateFundingSourceModel returns it cast to its
' concrete type, or Nothing.
Namespace Lookup
Public Class AlternateFundingSource 
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property AlternateFundingSourceModel() As Tormevo.Model.Lookup.AlternateFundingSource
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.AlternateFundingSource)
		End Get
	End Property

#End Region
#Region " Constructors "

	Public Sub New(ByVal AlternateFundingSource As Tormevo.Model.Lookup.AlternateFundingSource)
		m_LookupBase = AlternateFundingSource
	End Sub

#End Region
End Class
End Namespace
