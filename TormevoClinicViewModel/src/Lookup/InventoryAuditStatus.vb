' Wraps an InventoryAuditStatus model. The constructor stores it in the inherited m_LookupBase
' field without a check, and InventoryAuditStatusModel returns that field.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class InventoryAuditStatus
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property InventoryAuditStatusModel() As Tormevo.Model.Lookup.InventoryAuditStatus
            Get
                Return m_LookupBase
            End Get
        End Property

#End Region
        Public Sub New(ByVal InventoryAuditStatusModel As Tormevo.Model.Lookup.InventoryAuditStatus)
            m_LookupBase = InventoryAuditStatusModel
        End Sub

    End Class
End Namespace
