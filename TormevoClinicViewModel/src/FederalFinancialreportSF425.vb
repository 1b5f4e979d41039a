' Collects a fund, federal fiscal year, report type and reporting period end date, then builds an
' SF-425 Excel report. On the generate command the inputs are validated and a model is built from
' them. The user picks a save path, and a background task saves the workbook there and passes the
' file's contents to the model. Multi-award reports also get an "_425A" attachment saved beside
' it. The model and file-name fields are set on the UI thread before the background task reads
' them.
Option Explicit On
Option Strict On
Imports Tormevo.Model
Imports Microsoft.Win32.SafeHandles
Imports Tormevo.Model.FNS798Report
Imports Tormevo.Framework
Imports Tormevo.Framework.FileStorage
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Tormevo.Model.SecurityManager

Public Class FederalFinancialreportSF425
    Inherits ViewModelBase
#Region "Private Variables"
    ''' <summary>
    ''' Created on first read of FundSelector, so the constructor's first access builds it with this
    ''' page's permission code.
    ''' </summary>
    Private m_FundSelector As FundSelector
    ''' <summary>
    ''' Set from the save dialog in OnGenerateCommand and read by the background task; the
    ''' attachment step replaces it with the attachment's path.
    ''' </summary>
    Private m_FileName As String
    ''' <summary>
    ''' Nothing means no period end is chosen; validation tests HasValue rather than the key.
    ''' </summary>
    Private m_SelectedRPEndDate As KeyValuePair(Of DateTime, String)?
    ''' <summary>
    ''' Key 1 to 4 as listed in ReportTypes; Nothing means no selection and fails validation.
    ''' </summary>
    Private m_SelectedReportType As KeyValuePair(Of Integer, String)?
    Private m_RPEndDates As Dictionary(Of DateTime, String)
    ''' <summary>
    ''' Rebuilt on each valid generate click and then used by both background save routines.
    ''' </summary>
    Private m_FederalFinancialReportSF425 As Tormevo.Model.FederalFinancialReportSF425
#End Region

#Region "Init"

    ''' <summary>
    ''' Class constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Hides the agency choice and fixes the fiscal year type to FFY, so only the fiscal year
        ' and fund can be changed.
        Me.FundSelector.AgencySelectionVisible = False
        Me.FundSelector.FiscalYearSelectionVisible = True
        Me.FundSelector.FiscalYearTypesVisible = False
        Me.FundSelector.SelectedFiscalYearType = "FFY"
        Me.FundSelector.SelectedFiscalYearLabelvisible = True
        Me.FundSelector.IsFiscalYearEnabled = True
    End Sub

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Public backing value for HelpLink; an empty value makes HelpLink fall back to the SF-425
    ''' default link.
    ''' </summary>
    Public Property m_HelpLink As String

    ''' <summary>
    ''' Gets the HelpLink for the current page
    ''' </summary>
    Public Overrides Property HelpLink As String
        Get
            ' Null or empty is replaced by the default on read, so HelpLink never returns an empty
            ' value once generated.
            If String.IsNullOrEmpty(m_HelpLink) Then
                m_HelpLink = Help.Generate_SF425_Report
            End If
            Return m_HelpLink
        End Get
        Set(ByVal value As String)
            m_HelpLink = value
            Me.RaisePropertyChanged("HelpLink")
        End Set
    End Property

    ''' <summary>
    ''' The list is rebuilt on every read, and each read clears all validation errors. Key 1
    ''' gives four period ends, key 2 gives two and key 3 gives one. All of them fall within the
    ''' selected fiscal year. Key 4 gives none and clears the
    ''' selected end date. With no report type selected the list is empty.
    ''' </summary>
    Public ReadOnly Property RPEndDates() As Dictionary(Of DateTime, String)
        Get
            ' Clearing errors here matters because a change to SelectedReportType raises
            ' "RPEndDates", and the binding re-reads this list.
            ClearAllValidationErrors()
            m_RPEndDates = New Dictionary(Of DateTime, String)
            If SelectedReportType.HasValue Then
                If SelectedReportType.Value.Key = 1 Then
                    ' With a fiscal year ending in year Y, quarterly gives 12/31 of Y-1, then
                    ' 03/31, 06/30 and 09/30 of Y.
                    m_RPEndDates.Add(New DateTime(Me.FundSelector.SelectedFiscalYear.EndDate.Year - 1, 12, 31), "12/31")
                    m_RPEndDates.Add(New DateTime(Me.FundSelector.SelectedFiscalYear.EndDate.Year, 3, 31), "03/31")
                    m_RPEndDates.Add(New DateTime(Me.FundSelector.SelectedFiscalYear.EndDate.Year, 6, 30), "06/30")
                    m_RPEndDates.Add(New DateTime(Me.FundSelector.SelectedFiscalYear.EndDate.Year, 9, 30), "09/30")
                ElseIf SelectedReportType.Value.Key = 2 Then
                    m_RPEndDates.Add(New DateTime(Me.FundSelector.SelectedFiscalYear.EndDate.Year, 3, 31), "03/31")
                    m_RPEndDates.Add(New DateTime(Me.FundSelector.SelectedFiscalYear.EndDate.Year, 9, 30), "09/30")
                ElseIf SelectedReportType.Value.Key = 3 Then
                    m_RPEndDates.Add(New DateTime(Me.FundSelector.SelectedFiscalYear.EndDate.Year, 9, 30), "09/30")
                ElseIf SelectedReportType.Value.Key = 4 Then
                    ' Setting Nothing runs Validate, which passes because IsFinalReport is already
                    ' true once the type is stored.
                    SelectedRPEndDate = Nothing
                End If

            End If
            Return m_RPEndDates
        End Get
    End Property

    Public Property SelectedRPEndDate() As KeyValuePair(Of DateTime, String)?
        Get
            Return m_SelectedRPEndDate
        End Get
        Set(ByVal value As KeyValuePair(Of DateTime, String)?)
            ' The value is stored before Validate runs, so validation checks the new selection.
            m_SelectedRPEndDate = value
            Me.Validate("SelectedRPEndDate")
            Me.RaisePropertyChanged("SelectedRPEndDate")
        End Set
    End Property

    ''' <summary>
    ''' A new dictionary is built on each read; its keys are the codes tested by RPEndDates,
    ''' IsFinalReport and passed to the model.
    ''' </summary>
    Public ReadOnly Property ReportTypes() As Dictionary(Of Integer, String)
        Get
            Dim ReportTypesComboItems As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)
            ReportTypesComboItems.Add(1, "Quarterly")
            ReportTypesComboItems.Add(2, "Semi-Annually")
            ReportTypesComboItems.Add(3, "Annually")
            ReportTypesComboItems.Add(4, "Final")
            Return ReportTypesComboItems
        End Get
    End Property

    Public Property SelectedReportType() As KeyValuePair(Of Integer, String)?
        Get
            Return m_SelectedReportType
        End Get
        Set(ByVal value As KeyValuePair(Of Integer, String)?)
            m_SelectedReportType = value
            Me.Validate("SelectedReportType")
            ' Raising all three names makes the bindings reload the end-date list and refresh
            ' anything that depends on IsFinalReport.
            Me.RaisePropertyChanged(New String() {"SelectedReportType", "IsFinalReport", "RPEndDates"})
        End Set
    End Property

    Public Property FundSelector() As FundSelector
        Get
            If (m_FundSelector Is Nothing) Then
                m_FundSelector = New FundSelector(Me.AppPermissionCode())
            End If
            Return m_FundSelector
        End Get
        Set(ByVal value As FundSelector)
            m_FundSelector = value
            Me.RaisePropertyChanged("FundSelector")
        End Set
    End Property

    ''' <summary>
    ''' True only for key 4, "Final"; a final report needs no period end date.
    ''' </summary>
    Public ReadOnly Property IsFinalReport() As Boolean
        Get
            Return If(Me.SelectedReportType.HasValue AndAlso Me.SelectedReportType.Value.Key = 4, True, False)
        End Get
    End Property

    Public ReadOnly Property GenerateCommand() As Windows.Input.ICommand
        Get
            ' A new RelayCommand is returned on each read; it can run only when the user has
            ' update access for the permission code checked below.
            Return New RelayCommand(New Action(Of Object)(AddressOf Me.OnGenerateCommand), New Predicate(Of Object)(AddressOf generateCommand_canExecute))
        End Get
    End Property

    Private Function generateCommand_canExecute(ByVal sender As Object) As Boolean
        Return HasUpdateAccess(50076, True)
    End Function

    Private Sub OnGenerateCommand(ByVal e As Object)
        ' Clears old errors and then revalidates all three inputs, so IsValid reflects the current
        ' selections only.
        ClearAllValidationErrors()
        CheckPreSaveValidation()
        If (IsValid) Then
            ' A final report with no end date passes DateTime.MinValue as the period end.
            m_FederalFinancialReportSF425 = New Tormevo.Model.FederalFinancialReportSF425(AppUser.GetStateAgencyID(), Me.FundSelector.SelectedFundID, Me.FundSelector.SelectedFiscalYear, SelectedReportType.Value.Key, If(SelectedRPEndDate.HasValue, SelectedRPEndDate.Value.Key, DateTime.MinValue))
            'after checking the validation. set the m_SF425 to call the methods, properties insid the model.
            If Not m_FederalFinancialReportSF425.GrantsInfo Is Nothing AndAlso m_FederalFinancialReportSF425.GrantsInfo.Count = 0 Then
                ' Runs only when GrantsInfo is an empty list; a Nothing GrantsInfo goes on to the
                ' save step.
                ShowMessageBox($"There is no grant allocated to {Me.FundSelector.SelectedFundName} Fund for fiscal year {Me.FundSelector.SelectedFiscalYear.EndDate.Year}. Report cannot be generated", "Generate Report", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
                Return
            Else
                ' A name built from local time, e.g. a save at 14:05:09 ends in "140509_SF425.xls"
                ' after the eight-digit date.
                Dim fileName = Format(Now, "yyyyMMdd") & Format(Now, "HHmmss") & "_SF425.xls"
                'pass the name of the file and display the save as LOV to select the appropriate location.
                m_FileName = SavetoSelectedFileLocation(".xls", fileName, "Save SF-425 Report As")
                ' An empty name from the dialog is treated as a cancel, and nothing is generated.
                If m_FileName Is String.Empty Then
                    PostStatusMessage(StringTable.Finance.SF425Report.InformationalMessages.ValidFile)
                    Return
                End If
                ' The loading flag is set here and cleared on each path in OnThreadedSearch.
                IsPageLoading = True
                StartAsynchronousTasks(New System.Tuple(Of Action(Of Object), Object)(New Action(Of Object)(AddressOf OnThreadedSearch), e))
            End If
        Else
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    Private Sub OnThreadedSearch(ByVal e As Object)
        ' Returns an Excel Application with the report as its active workbook, or Nothing if
        ' generation failed.
        Dim m_Report As Microsoft.Office.Interop.Excel.Application = m_FederalFinancialReportSF425.GenerateReport
        If m_Report Is Nothing Then
            PostStatusMessage(StringTable.Finance.Generate798Report.InformationalMessages.GenerateFailed)
            IsPageLoading = False
        Else
            Try
                ' The order matters: the workbook is saved and closed, and Excel quits and is
                ' released, before ReadFile reads the same file.
                m_Report.ActiveWorkbook.SaveAs(m_FileName)
                m_Report.ActiveWorkbook.Close()
                m_Report.Quit()
                Tormevo.Model.FNS798Report.releaseObject(m_Report)
                '  Option to save the report details in database.
                ' Generate the file stream object for saving the Generated report.
                m_FederalFinancialReportSF425.Save(ReadFile(m_FileName), False)
                ' The SF-425A attachment runs only for multi-award reports, on the same background
                ' thread.
                If (Not m_FederalFinancialReportSF425.IsSingleAwardReport) Then
                    OnThreadedSearchForSF425A()
                End If
                ' Cleared after the attachment step, so the page stays busy until both files are
                ' saved.
                IsPageLoading = False
                PostStatusMessage(StringTable.Finance.SF425Report.InformationalMessages.GenerateSuccess)
            Catch ex As Exception
                IsPageLoading = False
                ' Any exception in the save sequence posts the file-already-open message, and
                ' Excel is quit and released.
                PostStatusMessage(StringTable.Finance.Generate798Report.InformationalMessages.FileAlreadyOpen)
                m_Report.Quit()
                Tormevo.Model.FNS798Report.releaseObject(m_Report)
                m_Report = Nothing
            End Try


        End If
    End Sub

    ''' <summary>
    ''' Leaves IsPageLoading alone; OnThreadedSearch clears it after this returns.
    ''' </summary>
    Private Sub OnThreadedSearchForSF425A()
        Dim m_Report As Microsoft.Office.Interop.Excel.Application = m_FederalFinancialReportSF425.GenerateFFRAttachmentReport
        If m_Report Is Nothing Then
            PostStatusMessage(StringTable.Finance.SF425Report.InformationalMessages.AttachmntGenerateFailed)
        Else
            Try
                Dim dPath As String = System.IO.Path.GetDirectoryName(m_FileName)
                Dim filename As String = System.IO.Path.GetFileNameWithoutExtension(m_FileName)
                ' Builds the attachment path in the same folder, e.g. "X_SF425.xls" becomes
                ' "X_SF425_425A.xls"; this overwrites m_FileName.
                m_FileName = dPath & "\" & filename & "_425A.xls"
                m_Report.ActiveWorkbook.SaveAs(m_FileName)
                m_Report.ActiveWorkbook.Close()
                m_Report.Quit()
                Tormevo.Model.FNS798Report.releaseObject(m_Report)
                ' Generate the file stream object for saving the Generated report.
                m_FederalFinancialReportSF425.Save(ReadFile(m_FileName), True)

            Catch ex As Exception
                ' Errors are caught here, so OnThreadedSearch still posts its success message
                ' after this returns.
                PostStatusMessage(StringTable.Finance.Generate798Report.InformationalMessages.FileAlreadyOpen)
                m_Report.Quit()
                Tormevo.Model.FNS798Report.releaseObject(m_Report)
                m_Report = Nothing
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Peforms presave validation on the SF-425 Report screen.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        ' Validates all three inputs, so every missing selection is reported at once.
        Me.Validate("SelectedReportType")
        Me.Validate("SelectedRPEndDate")
        Me.Validate("FundSelector")
    End Sub

    ''' <summary>
    ''' Common method to perform validations.
    ''' </summary>
    ''' <param name="propertyName">The name of the property to validate.</param>
    ''' <remarks></remarks>
    Private Sub Validate(ByVal propertyName As String)
        ' Hides the summary on each check; OnGenerateCommand shows it again when IsValid is false.
        Me.ClearValidationErrors(propertyName)
        Me.IsValidationErrorSummaryVisible = False
        Select Case propertyName
            Case "SelectedReportType"
                If Not Me.SelectedReportType.HasValue Then
                    Me.AddValidationError(propertyName, StringTable.SF425.ValidationErrorMessages.SelectedReportType, MessageType.Erratum)
                End If
                Exit Select
            Case "SelectedRPEndDate"
                ' A period end is required unless the report type is Final.
                If Not Me.IsFinalReport AndAlso Not Me.SelectedRPEndDate.HasValue Then
                    Me.AddValidationError(propertyName, StringTable.SF425.ValidationErrorMessages.SelectedRPEndDate, MessageType.Erratum)
                End If
                Exit Select
            Case "FundSelector"
                ' A fund ID of 0 means no fund is selected.
                If Me.FundSelector.SelectedFundID = 0 Then Me.AddValidationError(propertyName, StringTable.SF425.ValidationErrorMessages.SelectedFund, MessageType.Erratum)
                Exit Select
        End Select
        ' Raised after the errors change, so bound controls refresh their error display.
        Me.RaisePropertyChanged(propertyName)
    End Sub
#End Region

End Class
