' Wraps a Medicaid verification response model as a lookup entry. The constructor stores the model
' in the inherited base, and MedicaidVerificationResponseModel returns it cast to the concrete
' type, or Nothing.
Namespace Lookup
Public Class MedicaidVerificationResponse
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property MedicaidVerificationResponseModel() As Tormevo.Model.Lookup.MedicaidVerificationResponse
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.MedicaidVerificationResponse)
		End Get
	End Property

#End Region
#Region " Constructors "

	Public Sub New(ByVal MedicaidVerificationResponse As Tormevo.Model.Lookup.MedicaidVerificationResponse)
		m_LookupBase = MedicaidVerificationResponse
	End Sub

#End Region
End Class
End Namespace
