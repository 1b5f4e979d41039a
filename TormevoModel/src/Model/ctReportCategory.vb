Namespace Tormevo.Model
    ''' <summary>
    ''' A report category of the reports menu. Its ID is the navigation module ID that reports
    ''' are linked to (ReportsToctNavModule.ctNavModuleID).
    ''' </summary>
    Public Class ctReportCategory
        Inherits Lookup.LookupBase
    End Class
End Namespace
