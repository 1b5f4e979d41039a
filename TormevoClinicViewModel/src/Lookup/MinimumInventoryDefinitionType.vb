' Lookup wrapper for a minimum-inventory definition type model. The constructor stores it in the
' inherited base, and the typed property casts it back, throwing if the base holds another model
' type.
Namespace Lookup
Public Class MinimumInventoryDefinitionType
    Inherits LookupBase

    Public ReadOnly Property MinimumInventoryDefinitionTypeModel() As Tormevo.Model.Lookup.MinimumInventoryDefinitionType
        Get
            Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.MinimumInventoryDefinitionType)
        End Get
    End Property

    Public Sub New(MinimumInventoryDefinitionTypeModel As Tormevo.Model.Lookup.MinimumInventoryDefinitionType)
        m_LookupBase = MinimumInventoryDefinitionTypeModel
    End Sub

End Class
End Namespace
