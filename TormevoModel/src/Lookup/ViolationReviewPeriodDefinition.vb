Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Violation Review Period Definition lookup value, as the view models read it.
    ''' </summary>
    Public Class ViolationReviewPeriodDefinition
        Inherits LookupBase
    End Class
End Namespace
