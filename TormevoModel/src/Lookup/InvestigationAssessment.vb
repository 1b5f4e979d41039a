Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Investigation Assessment lookup value, as the view models read it.
    ''' </summary>
    Public Class InvestigationAssessment
        Inherits LookupBase
    End Class
End Namespace
