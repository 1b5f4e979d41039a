' Lookup view model for a compliance-buy status. The constructor stores the model in the inherited
' base, and ComplianceBuyStatusModel returns it cast, or Nothing.
Namespace Lookup
Public Class ComplianceBuyStatus
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property ComplianceBuyStatusModel() As Tormevo.Model.Lookup.ComplianceBuyStatus
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.ComplianceBuyStatus)
		End Get
	End Property

#End Region
#Region " Constructors "

	Public Sub New(ByVal ComplianceBuyStatusModel As Tormevo.Model.Lookup.ComplianceBuyStatus)
		m_LookupBase = ComplianceBuyStatusModel
	End Sub

#End Region
End Class
End Namespace
