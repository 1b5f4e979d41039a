' Lookup wrapper for an inventory audit price-factor level model. It is marked Serializable for
' runtime serializers, and the constructor stores the model that the typed property casts back.
Namespace Lookup
<Global.System.Serializable()>
Public Class InventoryAuditPriceFactorLevels
	Inherits LookupBase

	Public ReadOnly Property InventoryAuditPriceFactorLevelsModel() As Tormevo.Model.Lookup.InventoryAuditPriceFactorLevels
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.InventoryAuditPriceFactorLevels)
		End Get
	End Property

	Public Sub New(InventoryAuditPriceFactorLevelsModel As Tormevo.Model.Lookup.InventoryAuditPriceFactorLevels)
		m_LookupBase = InventoryAuditPriceFactorLevelsModel
	End Sub

End Class
End Namespace
