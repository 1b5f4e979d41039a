Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Inventory Audit Assessment lookup value, as the view models read it.
    ''' </summary>
    Public Class InventoryAuditAssessment
        Inherits LookupBase
        Public Property AssessmentTypeID As Integer
    End Class
End Namespace
