' Wraps an outreach organization site-type model as a lookup through the fully qualified base
' class. It also carries an integer public field beside the cast model property.
Namespace Lookup
Public Class OutreachOrganizationSiteType
    Inherits Tormevo.Clinic.ViewModel.Lookup.LookupBase

#Region "Properties"

	Public ReadOnly Property OutreachOrganizationSiteTypeModel() As Tormevo.Model.Lookup.OutreachOrganizationSiteType
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.OutreachOrganizationSiteType)
		End Get
	End Property
	''' <summary>
	''' This plain public field defaults to 0. Nothing here assigns it or ties it to the model.
	''' </summary>
	Public PropertyOutreachOrganizationSiteTypeID As Integer
#End Region

#Region "Constructors"
	Public Sub New(ByVal OutreachOrganizationSiteTypeModel As Tormevo.Model.Lookup.OutreachOrganizationSiteType)
		m_LookupBase = OutreachOrganizationSiteTypeModel
	End Sub
#End Region
End Class
End Namespace
