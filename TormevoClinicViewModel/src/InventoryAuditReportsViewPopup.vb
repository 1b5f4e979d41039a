' Lists the stored reports of one inventory audit and, when the popup closes, exports the selected
' report to an Excel file the user picks. The constructor wraps each model report in an
' InventoryAuditReportVM and preselects the first. OnClosePopup asks for a path and fetches the
' report's bytes from the vendor data service by ID. It calls the base close only after the file
' is written, so having no selection, cancelling the dialog or a failed export all leave it
' uncalled.
Imports System.IO

Public Class InventoryAuditReportsViewPopup
    Inherits PopupBase

    Public Sub New(InventoryAudit As InventoryAuditVM)
        ' An audit with no reports gives an empty list, and FirstOrDefault then leaves the
        ' selection Nothing, so closing does nothing.
        m_InventoryAuditReports = InventoryAudit.Base.InventoryAuditReports.Select(Function(r) New InventoryAuditReportVM(r)).ToList
        m_SelectedInventoryAuditReport = m_InventoryAuditReports.FirstOrDefault
    End Sub

    Private m_InventoryAuditReports As List(Of InventoryAuditReportVM)
    Public Property InventoryAuditReports As List(Of InventoryAuditReportVM)
        Get
            Return m_InventoryAuditReports
        End Get
        Set(ByVal value As List(Of InventoryAuditReportVM))
            If (m_InventoryAuditReports Is value) Then Return
            m_InventoryAuditReports = value
            RaisePropertyChanged("InventoryAuditReports")
        End Set
    End Property

    Private m_SelectedInventoryAuditReport As InventoryAuditReportVM
    Public Property SelectedInventoryAuditReport As InventoryAuditReportVM
        Get
            Return m_SelectedInventoryAuditReport
        End Get
        Set(ByVal value As InventoryAuditReportVM)
            If (m_SelectedInventoryAuditReport Is value) Then Return
            m_SelectedInventoryAuditReport = value
            RaisePropertyChanged("SelectedInventoryAuditReport")
        End Set
    End Property

    Protected Overrides Sub OnClosePopup(Optional ByVal value As Object = Nothing)
        If SelectedInventoryAuditReport Is Nothing Then Return

        ' The suggested file name is taken from the stored path; for example, a ReportPath of
        ' "C:\r\a.xlsx" suggests "a.xlsx".
        Dim exportPath = MessageBoxHelper.ShowSaveFileDialog("Export", ".xlsx", "Excel File (*.xlsx)|*.xlsx", IO.Path.GetFileName(SelectedInventoryAuditReport.ReportPath))

        If Not String.IsNullOrWhiteSpace(exportPath) Then

            Try
                If File.Exists(exportPath) Then File.Delete(exportPath)

                File.WriteAllBytes(exportPath, Tormevo.Model.DataServicesFactory.GetVendorDataservice.GetInventoryAuditReportContentById(SelectedInventoryAuditReport.ID))
                MyBase.OnClosePopup(value)
            Catch ex As Exception
                ' A failure in the delete, the fetch or the write lands here, so the user can pick
                ' another path and try again.
                PostStatusMessage("Unable to export to " & IO.Path.GetFileName(exportPath) & ".")
            End Try

        End If
    End Sub
End Class
