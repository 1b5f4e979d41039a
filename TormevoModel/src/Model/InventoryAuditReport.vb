Namespace Tormevo.Model
    ''' <summary>
    ''' Inventory Audit Report record, as the view models read it.
    ''' </summary>
    Public Class InventoryAuditReport
        Inherits ModelBase

        Public Property InventoryAuditID As Integer
        Public Property ReportName As String
        Public Property CommentThreadID As Integer?
        Public Property ReportPath As String
    End Class
End Namespace
