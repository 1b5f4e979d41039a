Namespace Tormevo.Model
    ''' <summary>
    ''' An inventory audit of a vendor, one of the actions of an investigation, with the reports
    ''' generated for it.
    ''' </summary>
    Public Class InventoryAudit
        Inherits ModelBase

        Public Property InventoryAuditAssessment As Lookup.InventoryAuditAssessment
        Public Property CompletedDate As Date
        Public Property CompletedByAppUserID As Integer?
        Public Property InventoryAuditReports As List(Of InventoryAuditReport)
        Public Property CommentThreadID As Integer
        Public Property InvestigationID As Integer
        ''' <summary>Dates of the first and second visits; empty until that visit is recorded.</summary>
        Public Property Date1 As Date?
        Public Property Date2 As Date?

        Public Shared Function GetInventoryAudit(InventoryAuditID As Integer) As InventoryAudit
            Return DataServicesFactory.GetInventoryDataService().GetInventoryAudit(InventoryAuditID)
        End Function

        ''' <summary>Adds the audit, or updates it when it has an ID.</summary>
        Public Sub Save()
            ID = DataServicesFactory.GetInventoryDataService().SaveInventoryAudit(Me)
        End Sub

        ''' <summary>The comments of the audit's comment thread.</summary>
        Public Function GetComments() As List(Of Comment)
            Return DataServicesFactory.GetVendorDataService().GetComments(CommentThreadID)
        End Function

        ''' <summary>The vendor violations assessed by the audit.</summary>
        Public Function GetAssessedVendorViolations() As List(Of VendorViolation)
            Return DataServicesFactory.GetVendorDataService().GetAssessedVendorViolations(ID)
        End Function
    End Class
End Namespace
