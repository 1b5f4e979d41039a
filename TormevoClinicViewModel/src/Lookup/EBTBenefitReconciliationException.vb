' Presents an EBT benefit reconciliation exception model as a lookup entry. The constructor stores
' the model in the inherited base, and the typed property casts it back, throwing if another type
' is present.
Namespace Lookup
Public Class EBTBenefitReconciliationException
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property EBTBenefitReconciliationExceptionModel() As Tormevo.Model.Lookup.EBTBenefitReconciliationException
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.EBTBenefitReconciliationException)
		End Get
	End Property


#End Region

#Region " Constructors "

	Public Sub New(ByVal ebtBenefitReconciliationException As Tormevo.Model.Lookup.EBTBenefitReconciliationException)
		m_LookupBase = ebtBenefitReconciliationException
	End Sub


#End Region
End Class
End Namespace
