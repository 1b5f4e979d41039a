' Collects a report name and optional comments for one inventory audit, then on close builds an
' XLSX report and attaches it to that audit. ReportName is checked in OnPropertyChangedValidate,
' and OnClosePopup does its work only when that check passes. The comment thread view model is
' created on first access and marks the page dirty when comments are edited or deleted. Closing
' saves the comment thread and fills the workbook template with the audit's data. It then stores
' the file as Base64 in the report's path, adds the report to the audit's reports and saves the
' audit.
Imports Tormevo.Model

Public Class InventoryAuditGenerateReportPopUp
  Inherits PopupBase

  Private Property InventoryAudit As InventoryAudit

  Public Sub New(InventoryAudit As InventoryAudit)
    MyBase.New()
    Me.InventoryAudit = InventoryAudit
  End Sub

  Private m_ReportName As String
  Public Property ReportName As String
    Get
      Return m_ReportName
    End Get
    Set(value As String)
      If Not Object.Equals(m_ReportName, value) Then
        m_ReportName = value
        ProcessPropertyChanged(True, "ReportName")
      End If
    End Set
  End Property

  Private m_CommentThreadID As Integer?
  Private m_ThreadedCommentsVM As ThreadedComments
  Public ReadOnly Property ThreadedCommentsVM As ThreadedComments
    Get
      ' The thread view model is built once and cached, so its two handlers are attached only at
      ' creation and never twice.
      If (m_ThreadedCommentsVM Is Nothing) Then
        If m_CommentThreadID.HasValue Then
          m_ThreadedCommentsVM = New ThreadedComments(New CommentThread With {.ID = m_CommentThreadID.Value})
        Else
          m_ThreadedCommentsVM = New ThreadedComments(New CommentThread)
        End If
        AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
        AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
      End If

      Return m_ThreadedCommentsVM
    End Get
  End Property

  Private Sub NotifyThreadedCommentsUpdated(commentItem As CommentItem)
    PageIsDirty = True
  End Sub

  Protected Overrides Sub OnClosePopup(Optional value As Object = Nothing)
    If ValidateProperties("ReportName") Then
      Try
        Dim _InventoryAuditReport As New Model.InventoryAuditReport
        _InventoryAuditReport.ID = 0
        _InventoryAuditReport.ReportName = m_ReportName
        ' The comment thread is saved before the report is linked to it. If the save returns
        ' False, CommentThreadID stays unset and the report is still generated.
        Dim result As Boolean = ThreadedCommentsVM.SaveCommentThread(False)
        If (result) Then
          _InventoryAuditReport.CommentThreadID = ThreadedCommentsVM.CommentThreadID
        End If
        _InventoryAuditReport.InventoryAuditID = InventoryAudit.ID
        Dim _DocumentGenerationDataService = DataServicesFactory.GetDocumentGenerationDataService()

        ' The template is downloaded by name and handed to the generator, which is disposed once
        ' its bytes have been taken.
        Using _Generator As New InventoryAuditXLSXReport(_DocumentGenerationDataService.DownloadWordTemplate("InventoryAudit.xlsx"), Nothing)
          _Generator.Generate(_InventoryAuditReport.InventoryAuditID)
          ' The workbook bytes are kept inline as Base64 behind a BASE64: prefix, so ReportPath
          ' holds the file content itself rather than a location.
          _InventoryAuditReport.ReportPath = "BASE64:" & Convert.ToBase64String(_Generator.ToArray)
        End Using

        InventoryAudit.Base.InventoryAuditReports.Add(_InventoryAuditReport)
      Finally
        ' The popup closes even when generation throws; in that case the exception also skips the
        ' Save below.
        MyBase.OnClosePopup()
      End Try
      ' The audit is saved only after the popup has closed, and this is what stores the new report
      ' with it.
      InventoryAudit.Save()
    End If
  End Sub

  Protected Overrides Sub OnPropertyChangedValidate(e As System.ComponentModel.PropertyChangedEventArgs)
    MyBase.OnPropertyChangedValidate(e)
    Select Case e.PropertyName
      Case "ReportName"
        If String.IsNullOrWhiteSpace(Me.ReportName) Then
          AddValidationError(e.PropertyName, "File Name is a required field.", MessageType.Erratum)
        End If
    End Select
  End Sub
End Class
