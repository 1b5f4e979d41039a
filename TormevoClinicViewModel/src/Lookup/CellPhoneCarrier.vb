' Gives a cell-phone-carrier model the common lookup form. The model is stored in the inherited
' base and read back by CellPhoneCarrierModel through a cast.
Namespace Lookup
Public Class CellPhoneCarrier
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property CellPhoneCarrierModel() As Tormevo.Model.Lookup.CellPhoneCarrier
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.CellPhoneCarrier)
		End Get
	End Property

#End Region
#Region " Constructors "

	Public Sub New(ByVal CellPhoneCarrierModel As Tormevo.Model.Lookup.CellPhoneCarrier)
		m_LookupBase = CellPhoneCarrierModel
	End Sub

#End Region
End Class
End Namespace
