Namespace Tormevo.Model

    ''' <summary>
    ''' FNS798 report: result passed between the view models and the data services.
    ''' </summary>
    Public Class FNS798Report
        Inherits ModelBase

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

        Public Property ForecastModelID As Integer
        Public Property GeneratedByAppUser As AppUser
        Public Property GeneratedByAppUserID As Integer
        Public Property GeneratedDate As Date
        Public Property ServerName As String
        Public Property StateAgencyID As Integer

        ''' <summary>The reports made or imported for the participation month.</summary>
        Public Shared Function GetFNS798ReportByParticipationMonthID(ParticipationMonthID As Integer) As List(Of FNS798Report)
            Return DataServicesFactory.GetFinanceDataService().GetFNS798ReportByParticipationMonthID(ParticipationMonthID)
        End Function

        ''' <summary>Saves the report record with the content of its file; a new record takes its ID.</summary>
        Public Sub Save(Content As Byte())
            ID = DataServicesFactory.GetFinanceDataService().SaveFNS798Report(Me, Content)
        End Sub

        ''' <summary>Lets go of an Excel object the report was built in.</summary>
        Public Shared Sub releaseObject(ComObject As Object)
            If ComObject IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(ComObject) Then Runtime.InteropServices.Marshal.ReleaseComObject(ComObject)
        End Sub

        ''' <summary>Saves the report record (its comment, status...), keeping the stored file content.</summary>
        Public Sub Save()
            Save(Nothing)
        End Sub
    End Class

End Namespace
