Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Local Agency And Clinic Analysis Report Type lookup value, as the view models read it.
    ''' </summary>
    Public Class LocalAgencyAndClinicAnalysisReportType
        Inherits LookupBase
    End Class
End Namespace
