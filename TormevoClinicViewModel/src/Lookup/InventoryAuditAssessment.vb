' Wraps an InventoryAuditAssessment model. The constructor stores it in the inherited m_LookupBase
' field without a check, and InventoryAuditAssessmentModel returns that field.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class InventoryAuditAssessment
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property InventoryAuditAssessmentModel() As Tormevo.Model.Lookup.InventoryAuditAssessment
            Get
                Return m_LookupBase
            End Get
        End Property

#End Region
        Public Sub New(ByVal InventoryAuditAssessmentModel As Tormevo.Model.Lookup.InventoryAuditAssessment)
            m_LookupBase = InventoryAuditAssessmentModel
        End Sub

    End Class
End Namespace
