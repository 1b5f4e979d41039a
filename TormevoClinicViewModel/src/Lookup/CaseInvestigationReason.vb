' Lookup wrapper for a case-investigation-reason model. The constructor puts the model in the
' inherited base, and CaseInvestigationReasonModel returns it cast to its own type, or Nothing.
Namespace Lookup
Public Class CaseInvestigationReason
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property CaseInvestigationReasonModel() As Tormevo.Model.Lookup.CaseInvestigationReason
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.CaseInvestigationReason)
		End Get
	End Property

#End Region
#Region " Constructors "

	Public Sub New(ByVal CaseInvestigationReasonModel As Tormevo.Model.Lookup.CaseInvestigationReason)
		m_LookupBase = CaseInvestigationReasonModel
	End Sub

#End Region
End Class
End Namespace
