Namespace Tormevo.Model
    ''' <summary>
    ''' A report category of the reports menu. Its ID is the navigation module ID that reports
    ''' are linked to (ReportsToctNavModule.ctNavModuleID).
    ''' </summary>
    Public Class ctReportCategory
        Inherits Lookup.LookupBase
        ''' <summary>Every report category, as the configuration lists them.</summary>
        Public Shared Function GetAllctReportCategory() As List(Of ctReportCategory)
            Return If(Configuration.Current.ReportCategories, New List(Of ctReportCategory)).ToList()
        End Function

    End Class
End Namespace
