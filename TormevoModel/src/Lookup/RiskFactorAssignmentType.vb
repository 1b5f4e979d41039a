Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Risk Factor Assignment Type lookup value, as the view models read it.
    ''' </summary>
    Public Class RiskFactorAssignmentType
        Inherits LookupBase
    End Class
End Namespace
