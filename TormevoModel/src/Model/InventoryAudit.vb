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
        Public Property IsEnabled As Boolean



        Public Property SelectedInventoryAuditAssessment As Object

        Public Property CommentThreadID As Integer

        Public Property InvestigationID As Integer
    End Class
End Namespace
