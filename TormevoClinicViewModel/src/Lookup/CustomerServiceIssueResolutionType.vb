' Wraps a customer-service issue resolution type model as a lookup. The constructor stores the
' model in the inherited base, and the typed property casts that base back to the resolution type.
Namespace Lookup
Public Class CustomerServiceIssueResolutionType
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property CustomerServiceIssueResolutionTypeModel() As Tormevo.Model.Lookup.CustomerServiceIssueResolutionType
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.CustomerServiceIssueResolutionType)
		End Get
	End Property

#End Region
#Region " Constructors "

	Public Sub New(ByVal CustomerServiceIssueTypeModel As Tormevo.Model.Lookup.CustomerServiceIssueResolutionType)
		m_LookupBase = CustomerServiceIssueTypeModel
	End Sub

#End Region
End Class
End Namespace
