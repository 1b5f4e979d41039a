Namespace Tormevo.Model

    ''' <summary>
    ''' FNS798 report: result passed between the view models and the data services.
    ''' </summary>
    Public Class FNS798Report

        ''' <summary>
        ''' Folder under the user's temp directory where the report files are written.
        ''' </summary>
        Public Const ReportFolder As String = "FNS798"

        Public Property Comment As String
        Public Property Description As String
        Public Property Filename As String
        Public Property ForecastModel As ForecastModel
        Public Property IsExported As Boolean
        Public Property IsImported As Boolean
        Public Property ParticipationMonthID As Integer
        Public Property Version As String
        Public Property ctReportStatusID As Integer

    End Class

End Namespace
