Namespace Tormevo.Model
    ''' <summary>
    ''' Reports record, as the view models read it.
    ''' </summary>
    Public Class Reports
        Inherits ModelBase

        ''' <summary>Reports the screens find by name (Reports.Name is the member's string value).</summary>

        ''' <summary>The reports the screens open by name; each one's StringValue is the name the report is kept under.</summary>
        Public Enum ReportName
            <Framework.Attributes.StringEnumValue("Generate Invoice EBCI")> GenerateInvoiceEBCI
            <Framework.Attributes.StringEnumValue("Manual Food Instrument FIs")> ManualFoodInstrumentFIs
            <Framework.Attributes.StringEnumValue("State Level EBT EBCI Report")> State_Level_EBT_EBCI_Report
        End Enum
        Public Property IsActive As Boolean
        Public Property Name As String
        Public Property DisplayName As String
        Public Property ReportsToctNavModule As New List(Of ReportsToctNavModule)
        Public Property IsOnReportServer As Boolean
        Public Property ReportTypeID As Integer
        Public Property ReportsToAppPermission As New List(Of ReportsToAppPermission)
        Public Property ReportNotes As String
        Public Property Description As String
        Public Property ReportType As ReportType
        Public Property HasPermission As Boolean

        Public Shared Function GetAllReports() As List(Of Reports)
            Return DataServicesFactory.GetCommonDataservice().GetReports()
        End Function

        ''' <summary>The reports published on the report server, the ones the maintenance screen keeps.</summary>
        Public Shared Function GetAllServerReports() As List(Of Reports)
            Return GetAllReports().Where(Function(r) r.IsOnReportServer).ToList()
        End Function

        ''' <summary>The report of that name (case ignored); Nothing when there is none.</summary>
        Public Shared Function GetReportByName(Name As String) As Reports
            Return GetAllReports().FirstOrDefault(Function(r) String.Equals(r.Name, Name, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Shared Function AddOrUpdateReports(ReportList As List(Of Reports)) As Boolean
            Return DataServicesFactory.GetCommonDataservice().SaveReports(ReportList)
        End Function

        Public Shared Function GetAllReportTypes() As List(Of ReportType)
            Return DataServicesFactory.GetCommonDataservice().GetReportTypes()
        End Function
    End Class
End Namespace
