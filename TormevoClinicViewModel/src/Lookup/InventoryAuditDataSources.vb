' Wraps an inventory audit data-source model as a lookup. The class is marked Serializable so that
' runtime serializers accept it, and the typed property casts the stored base back to the model.
Namespace Lookup
<Global.System.Serializable()> _
Public Class InventoryAuditDataSources
    Inherits LookupBase

    Public ReadOnly Property InventoryAuditDataSourcesModel() As Tormevo.Model.Lookup.InventoryAuditDataSources
        Get
            Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.InventoryAuditDataSources)
        End Get
    End Property

    Public Sub New(InventoryAuditDataSourcesModel As Tormevo.Model.Lookup.InventoryAuditDataSources)
        m_LookupBase = InventoryAuditDataSourcesModel
    End Sub

End Class
End Namespace
