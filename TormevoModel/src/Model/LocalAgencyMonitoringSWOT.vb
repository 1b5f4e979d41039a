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

        ''' <summary>The SWOT analysis of the monitoring; Nothing when none was written.</summary>
        Public Shared Function GetLocalAgencySWOTByLocalAgencyMonitoringID(LocalAgencyMonitoringID As Integer) As LocalAgencyMonitoringSWOT
            Return DataServicesFactory.GetCommonDataservice().GetLocalAgencyMonitoringSWOT(LocalAgencyMonitoringID)
        End Function

        ''' <summary>Stores the analysis; returns its ID.</summary>
        Public Shared Function AddOrUpdateLocalAgencyMonitoringSWOT(SWOT As LocalAgencyMonitoringSWOT) As Integer
            Return DataServicesFactory.GetCommonDataservice().SaveLocalAgencyMonitoringSWOT(SWOT)
        End Function
    End Class
End Namespace
