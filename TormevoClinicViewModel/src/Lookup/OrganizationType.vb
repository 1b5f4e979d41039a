' Wraps an organization-type model as a lookup. The constructor stores it in the inherited base,
' and OrganizationTypeModel casts it back.
Namespace Lookup
Public Class OrganizationType
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property OrganizationTypeModel() As Tormevo.Model.Lookup.OrganizationType
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.OrganizationType)
		End Get
	End Property

	Public Sub New(ByVal OrganizationTypeModel As Tormevo.Model.Lookup.OrganizationType)
		m_LookupBase = OrganizationTypeModel
	End Sub



#End Region
End Class
End Namespace
