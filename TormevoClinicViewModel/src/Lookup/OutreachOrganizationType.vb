' Wraps an outreach organization type model as a lookup. It adds an integer ID property that is
' kept apart from the model.
Namespace Lookup
Public Class OutreachOrganizationType
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property OutreachOrganizationTypeModel() As Tormevo.Model.Lookup.OutreachOrganizationType
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.OutreachOrganizationType)
		End Get
	End Property

	''' <summary>
	''' This auto-property is not filled by the constructor or read from the model, so it holds 0
	''' unless set.
	''' </summary>
	Public Property OutreachOrganizationTypeID() As Integer

#End Region
#Region " Constructors "

	Public Sub New(ByVal OutreachOrganizationTypeModel As Tormevo.Model.Lookup.OutreachOrganizationType)
		m_LookupBase = OutreachOrganizationTypeModel
	End Sub

#End Region
End Class
End Namespace
