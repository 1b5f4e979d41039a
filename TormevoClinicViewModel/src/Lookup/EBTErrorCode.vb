' Lookup view model for an EBT error code. The constructor stores the model in the inherited base,
' and EBTErrorCodeModel recovers it by a cast.
Namespace Lookup
Public Class EBTErrorCode
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property EBTErrorCodeModel() As Tormevo.Model.Lookup.EBTErrorCode
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.EBTErrorCode)
		End Get
	End Property

#End Region

#Region " Constructors "

	Public Sub New(ByVal EBTErrorCodeModel As Tormevo.Model.Lookup.EBTErrorCode)
		m_LookupBase = EBTErrorCodeModel
	End Sub


#End Region
End Class
End Namespace
