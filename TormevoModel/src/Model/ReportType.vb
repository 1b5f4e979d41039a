Namespace Tormevo.Model
    ''' <summary>
    ''' A kind of report, chosen when a report is maintained.
    ''' </summary>
    Public Class ReportType
        Inherits ModelBase

        Public Property Name As String
    End Class
End Namespace
