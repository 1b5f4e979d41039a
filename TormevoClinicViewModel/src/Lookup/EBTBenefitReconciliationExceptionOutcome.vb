' Wraps an EBT benefit reconciliation exception outcome model as a lookup. The model passed to the
' constructor becomes the inherited base, and EBTBenefitReconciliationExceptionOutcomeModel
' returns it cast to its concrete type, or Nothing.
Namespace Lookup
Public Class EBTBenefitReconciliationExceptionOutcome
	Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property EBTBenefitReconciliationExceptionOutcomeModel() As Tormevo.Model.Lookup.EBTBenefitReconciliationExceptionOutcome
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.EBTBenefitReconciliationExceptionOutcome)
		End Get
	End Property


#End Region

#Region " Constructors "

	Public Sub New(ByVal ebtBenefitReconciliationExceptionOutCome As Tormevo.Model.Lookup.EBTBenefitReconciliationExceptionOutcome)
		m_LookupBase = ebtBenefitReconciliationExceptionOutCome
	End Sub


#End Region
End Class
End Namespace
