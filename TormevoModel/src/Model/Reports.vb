Namespace Tormevo.Model
    ''' <summary>
    ''' Reports record, as the view models read it.
    ''' </summary>
    Public Class Reports
        Inherits ModelBase

        Public Enum ReportName
            GenerateInvoiceEBCI
            ManualFoodInstrumentFIs
            State_Level_EBT_EBCI_Report
        End Enum
        Public Property IsActive As Boolean
        Public Property Name As String
        Public Property DisplayName As String
        Public Property ReportsToctNavModule As Lookup.NavModule
        Public Property IsOnReportServer As Boolean
        Public Property ReportTypeID As Integer
        Public Property ReportsToAppPermission As AppPermission
        Public Property ReportNotes As String
        Public Property Description As String
        Public Property ReportType As ReportType
        Public Property HasPermission As Boolean
    End Class
End Namespace
