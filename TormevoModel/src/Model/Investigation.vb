Namespace Tormevo.Model
    ''' <summary>
    ''' Investigation record, as the view models read it.
    ''' </summary>
    Public Class Investigation
        Inherits ModelBase

        Public Property ClosedDate As Date
        Public Property ClosedByAppUserID As Integer
        Public Property CommentThreadID As Integer?
        Public Property CaseNumber As String
        Public Property OpenedDate As Date
        Public Property ctInvestigationAssessmentID As Integer
        Public Property MonitoringVisits As List(Of MonitoringVisit)
        Public Property InventoryAudits As List(Of InventoryAudit)
        Public Property ComplianceBuys As String
        Public Property VendorID As Integer
        Public Property lkInvestigationStatusID As Integer
    End Class
End Namespace
