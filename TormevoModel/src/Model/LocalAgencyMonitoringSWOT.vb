Namespace Tormevo.Model
    ''' <summary>
    ''' Local Agency Monitoring SWOT record, as the view models read it.
    ''' </summary>
    Public Class LocalAgencyMonitoringSWOT
        Inherits ModelBase

        Public Property Strengths As String
        Public Property Weaknesses As String
        Public Property Opportunities As String
        Public Property Threats As String
        Public Property LocalAgencyMonitoringID As Integer
    End Class
End Namespace
