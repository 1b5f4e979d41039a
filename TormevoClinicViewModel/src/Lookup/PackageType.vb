' Gives a package-type model the lookup form. The constructor stores the model in the inherited
' base, and PackageTypeModel returns it cast, or Nothing.
Namespace Lookup
Public Class PackageType
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property PackageTypeModel() As Tormevo.Model.Lookup.PackageType
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.PackageType)
		End Get
	End Property

#End Region
#Region " Constructors "

	Public Sub New(ByVal PackageTypeModel As Tormevo.Model.Lookup.PackageType)

		m_LookupBase = PackageTypeModel


	End Sub

#End Region
End Class
End Namespace
