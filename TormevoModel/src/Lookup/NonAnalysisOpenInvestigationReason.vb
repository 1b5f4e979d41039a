Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Non Analysis Open Investigation Reason lookup value, as the view models read it.
    ''' </summary>
    Public Class NonAnalysisOpenInvestigationReason
        Inherits LookupBase
    End Class
End Namespace
