' View model for a screen that lists the FNS-798 reports stored for a chosen participation month
' and lets the user generate a new report as an Excel workbook, export the month's data as XML,
' import an existing spreadsheet as a report, or upload a spreadsheet to the database. Selecting a
' month reloads the report list through OnParticipationMonthChanged and CreateHelpers, which also
' reset the next version number; CreateFNS798Report hands out that number and increments it.
' Generation flows from OnGenerate to PromptForFileAndGenerate, which stores the save path, then
' to OnThreadedSearch on a background task, which saves the workbook and records it through
' SaveAndUploadReportToServer. Report edits arrive as FNS798ReportChangeEvent and mark the page
' dirty, and OnSave persists only the dirty helpers. The constructor subscribes to that event and
' Unload unsubscribes, so Unload must run to release the subscription.
Imports Tormevo.Clinic.ViewModel.MessageBoxVM
Imports Tormevo.Clinic.ViewModel.StringTable
Imports Tormevo.Framework
Imports Tormevo.Model
Imports Tormevo.Model.FNS798Report
Imports Microsoft.Practices.Composite.Presentation.Commands
Imports System.IO
Imports System.Xml

Public Class GenerateFNS798
    Inherits ViewModelBase

    ' open excel spreadsheet construction instance variables
    Private m_FilePath As String
    Private ColumnHeaderStyle As Microsoft.Office.Interop.Excel.Style
    Private HeaderStyle As Microsoft.Office.Interop.Excel.Style
    Private MonthStyle As Microsoft.Office.Interop.Excel.Style
    Private m_recentlyClosedMonth As MonthEndClose
    ''' <summary>
    ''' Save path chosen in PromptForFileAndGenerate and read by OnThreadedSearch once the
    ''' asynchronous task runs.
    ''' </summary>
    Private m_FileName As String

    ''' <summary>
    ''' Forecast model cached by CreateFNS798Report on first use; it is only assigned while still
    ''' Nothing, so later month changes keep the first model found.
    ''' </summary>
    Private m_798Model As ForecastModel
    ''' <summary>
    ''' Next version number to assign; CreateHelpers resets it from the loaded reports and
    ''' CreateFNS798Report increments it after each use.
    ''' </summary>
    Private m_version As Integer

    ''' <summary>
    ''' Forced to False by PromptForFileAndGenerate whenever a monthly report is generated.
    ''' </summary>
    Dim m_IncludeAddendum As Boolean
    Dim m_SelectedReport As Fns798ReporthelperClass
    Public Sub New()

        Initialize()

        EventAggregatorservice.EventService.GetEvent(Of FNS798ReportChangeEvent)().Subscribe(AddressOf OnFNS798ReportValueChanged)


    End Sub

    Public Overrides Sub Unload()
        MyBase.Unload()

        EventAggregatorservice.EventService.GetEvent(Of FNS798ReportChangeEvent)().Unsubscribe(AddressOf OnFNS798ReportValueChanged)
    End Sub

    Public Property SelectedReport() As Fns798ReporthelperClass
        Get
            Return m_SelectedReport
        End Get
        Set(ByVal value As Fns798ReporthelperClass)
            m_SelectedReport = value
        End Set
    End Property

    Public Property IncludeAddendum() As Boolean
        Get
            Return m_IncludeAddendum
        End Get
        Set(ByVal value As Boolean)
            m_IncludeAddendum = value
            RaisePropertyChanged("IncludeAddendum")
        End Set
    End Property

    ''' <summary>
    ''' True only while a month is selected; the SelectedYearMonth setter raises the change
    ''' notification for it.
    ''' </summary>
    Public ReadOnly Property IsEnabled() As Boolean
        Get
            If Not SelectedYearMonth Is Nothing Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property ImportToDBAvailable() As Boolean
        Get
            Return SecurityManager.HasAccess(SecurityEventIdType.IsForcast798Enabled, True)
        End Get
    End Property

    Public ReadOnly Property GridHeader() As String
        Get
            If Not SelectedYearMonth Is Nothing Then
                ' For month 3 the header reads "FNS-798 Reports for March" followed by the year,
                ' using the locale's month name.
                Return "FNS-798 Reports for " & MonthName(SelectedYearMonth.Month) & " " & SelectedYearMonth.Year
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public Property MonthsClosedinCurrentFiscalYear() As List(Of Integer)

    Public Property CurrentFiscalYear() As FiscalYear

    Public Property ParticipationMonthsinCurrentFiscalyear() As List(Of ParticipationMonth)

    Public Property YearMonths() As List(Of ParticipationMonth)
        Get
            Return m_YearMonths
        End Get
        Set(value As List(Of ParticipationMonth))
            m_YearMonths = value
        End Set
    End Property

    Public Property SelectedYearMonth() As ParticipationMonth
        Get
            Return m_SelectedYearMonth
        End Get
        Set(value As ParticipationMonth)
            ' The field is set before the reload because OnParticipationMonthChanged reads
            ' SelectedYearMonth.ID; the value must not be Nothing for the same reason.
            m_SelectedYearMonth = value
            OnParticipationMonthChanged()
            ' Notifications are raised after the reload so bound controls see the new report list,
            ' header and enabled state together.
            RaisePropertyChanged("SelectedYearMonth", "CurrentFiscalYear", "ParticipationMonthsinCurrentFiscalyear", "MonthsClosedinCurrentFiscalYear", "GridHeader", "IsEnabled")

        End Set
    End Property

    Private m_YearMonths As List(Of ParticipationMonth)
    Private m_SelectedYearMonth As ParticipationMonth
    Private m_FNS798Reports As ThreadSafeObservableCollection(Of Fns798ReporthelperClass)

    Public Property FNS798Reports() As ThreadSafeObservableCollection(Of Fns798ReporthelperClass)
        Get
            ' Created lazily so Clear and Add in CreateHelpers always have a collection to work
            ' on.
            If m_FNS798Reports Is Nothing Then
                m_FNS798Reports = New ThreadSafeObservableCollection(Of Fns798ReporthelperClass)()
            End If
            Return m_FNS798Reports
        End Get
        Set(value As ThreadSafeObservableCollection(Of Fns798ReporthelperClass))
            m_FNS798Reports = value
            RaisePropertyChanged("FNS798Reports")
        End Set
    End Property

    Private m_ImportFilePopup As ImportFilePopup
    Public Property ImportFilePopup() As ImportFilePopup
        Get
            Return m_ImportFilePopup
        End Get
        Set(value As ImportFilePopup)
            m_ImportFilePopup = value
            RaisePropertyChanged("ImportFilePopup")
        End Set
    End Property

    Private m_MonthlyAnnualPopup As MonthlyAnnualPopup
    Public Property MonthlyAnnualPopup() As MonthlyAnnualPopup
        Get
            Return m_MonthlyAnnualPopup
        End Get
        Set(value As MonthlyAnnualPopup)
            m_MonthlyAnnualPopup = value
            RaisePropertyChanged("MonthlyAnnualPopup")
        End Set
    End Property

    ''' <summary>
    ''' Set by OnGenerate or the monthly/annual popup buttons, then read by PromptForFileAndGenerate
    ''' and OnThreadedSearch.
    ''' </summary>
    Private MonthlyReport As Boolean

#Region "Commands"

    Public ReadOnly Property ImportToDatabase() As System.Windows.Input.ICommand
        Get
            ' Each read builds a new RelayCommand; the can-execute check disables the command on
            ' read-only pages, while OnCancel has no such check.
            Return New RelayCommand(AddressOf OnImportToDB, Function(a) Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property OnImportCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnImport, Function(a) Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property OnGenerateCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnGenerate, Function(a) Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property OnCreateXmlCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCreateXml, Function(a) Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property OnSaveCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSave, Function(a) Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property OnCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

#Region "Private Functions"
    Private Sub OnImportToDB(ByVal Obj As Object)
        Dim ofd As New System.Windows.Forms.OpenFileDialog
        ofd.Filter = "Excel File|*.xls"
        ofd.ShowDialog()

        m_FilePath = ofd.FileName

        If m_FilePath Is String.Empty Then
            Return
        ElseIf Path.GetExtension(m_FilePath).ToLower.Equals(".xls") = False Then
            ShowMessageBox("Invalid file format extension. Must be .xls", "Upload Validation", MessageBoxButton.OK, MessageBoxImage.Error, Nothing, False)
            m_FilePath = Nothing
            Return
        End If

        'threaded load
        IsPageLoading = True
        ' IsPageLoading was set just before and is cleared by OnUpload798FileToDB once the upload
        ' returns.
        StartAsynchronousTasks(New System.Tuple(Of Action(Of Object), Object)(AddressOf OnUpload798FileToDB, Nothing))

    End Sub

    Private Sub OnUpload798FileToDB(ByVal Obj As Object)
        ' Whatever Upload798Report returns is shown directly as the status message.
        PostStatusMessage(Report798.Upload798Report(m_FilePath))
        IsPageLoading = False
    End Sub

    Private Sub OnFNS798ReportValueChanged(ByVal Value As Object)
        ' Any change event from a report helper marks the page dirty so OnSave has work to do.
        PageIsDirty = True
    End Sub

#End Region

#Region "Helper Methods"

    Private Sub Initialize()
        ' Builds the selectable month list, whose upper bound runs into the year after
        ' TormevoDate.Year.
        YearMonths = ParticipationMonth.GetInRange(1, 2009, 12, TormevoDate.Year + 1)

        m_recentlyClosedMonth = MonthEndClose.GetLastClosedMonth(AppUser.GetStateAgencyID)
        If m_recentlyClosedMonth IsNot Nothing Then
            ' SingleOrDefault yields Nothing when no month carries that ID and throws if more than
            ' one does.
            Dim month As ParticipationMonth = YearMonths.Where(Function(_Item) _Item.ID = m_recentlyClosedMonth.ParticipationMonthID).SingleOrDefault
            If month IsNot Nothing Then
                ' Setting the property already reloads the reports through
                ' OnParticipationMonthChanged, so the next two lines load them again;
                ' CreateHelpers clears first, so no duplicates result.
                SelectedYearMonth = month
                Dim fnsReports As List(Of FNS798Report) = FNS798Report.GetFNS798ReportByParticipationMonthID(SelectedYearMonth.ID)
                CreateHelpers(fnsReports)
            End If
        Else
            ' With no closed month nothing is selected, leaving IsEnabled False and GridHeader
            ' empty.
            PostStatusMessage(StringTable.Finance.Generate798Report.InformationalMessages.NoClosedMonth)
        End If
        HelpLink = Help.Generate_FNS798_Report
    End Sub

    Private Sub CreateHelpers(ByVal Reports As List(Of FNS798Report))
        ' Cleared first so the list holds only the reports passed in.
        FNS798Reports.Clear()
        If Reports IsNot Nothing AndAlso Reports.Count > 0 Then

            For Each _report As FNS798Report In Reports
                FNS798Reports.Add(New Fns798ReporthelperClass(_report))
            Next

            ' Stored versions 1, 2 and 4 give a next version of 5.
            m_version = Reports.Select(Function(_report) _report.Version).Max() + 1
        Else
            ' A Nothing or empty list starts numbering at 1.
            m_version = 1
        End If

    End Sub

    Private Sub OnParticipationMonthChanged()
        FNS798Reports.Clear()
        ' Reads SelectedYearMonth.ID, so a month must be selected before this runs.
        Dim fnsReports As List(Of FNS798Report) = FNS798Report.GetFNS798ReportByParticipationMonthID(SelectedYearMonth.ID)
        CreateHelpers(fnsReports)
    End Sub

    Private Sub OnImport(ByVal e As Object)
        ' The popup is seeded with the selected month's year, and the handler is attached to each
        ' newly created popup.
        Me.ImportFilePopup = New ImportFilePopup(SelectedYearMonth.Year)
        Me.ImportFilePopup.ShowPopup = True
        AddHandler Me.ImportFilePopup.ImportButtonPressed, AddressOf OnImportFilePopup
    End Sub

    Private Sub OnGenerate(ByVal e As Object)
        ' Only month 9 asks whether to build a monthly or annual report; every other month goes
        ' straight to a monthly one.
        If m_SelectedYearMonth.Month = 9 Then
            Me.MonthlyAnnualPopup = New MonthlyAnnualPopup
            Me.MonthlyAnnualPopup.ShowPopup = True
            ' The popup handlers call PromptForFileAndGenerate with Nothing rather than the
            ' command parameter.
            AddHandler Me.MonthlyAnnualPopup.AnnualButtonPressed, AddressOf OnAnnualButtonPressed
            AddHandler Me.MonthlyAnnualPopup.MonthlyButtonPressed, AddressOf OnMonthlyButtonPressed
            AddHandler Me.MonthlyAnnualPopup.CancelButtonPressed, AddressOf OnMonthlyAnnualPopupCancel
        Else
            ' Don't popup and ask.  Make it always monthly.
            MonthlyReport = True
            PromptForFileAndGenerate(e)
        End If

    End Sub

    Private Sub OnCreateXml(ByVal e As Object)
        ' The suggested name is the current timestamp in yyyyMMddHHmmss form followed by
        ' _798Report.xml.
        Dim suggestedFileName As String = Format(Now, "yyyyMMdd") & Format(Now, "HHmmss") & "_798Report.xml"
        Dim _FileName As String = FileStorage.SavetoSelectedFileLocation(".xml", suggestedFileName, "Save As")

        If _FileName IsNot String.Empty Then

            Dim foodReport As New FNS798Report
            ' The returned DataSet is indexed by table number, matching the indexes passed to the
            ' map builders below.
            Dim dataset As DataSet = foodReport.GenerateReport(AppUser.GetStateAgencyID, SelectedYearMonth)

            Dim maps As New List(Of TableMap)
            Dim allDataPoints As New List(Of DataPoint)
            ' Counts non-zero cells in the first row of table 2 after skipping its first column,
            ' treating DBNull as zero; a row of label, 5, 0, DBNull, 3 gives 2.
            Dim countItems = dataset.Tables(2).Rows(0).ItemArray.Skip(1).Where(Function(value) If(value.GetType() Is GetType(DBNull), "0", value.ToString()) <> "0").Count()
            ' The integer argument is the table index, which each map carries as TableId for the
            ' loop below.
            maps.Add(FNS798MapBuilder.Build798FoodObligationEstimatesMap(0))
            maps.Add(FNS798MapBuilder.BuildActualFoodOutlaysMap(1))
            maps.Add(FNS798MapBuilder.BuildFederalParticipationMap(2, countItems))
            maps.Add(FNS798MapBuilder.BuildYearToDateNSACostsMap(3))
            maps.Add(FNS798MapBuilder.BuildTransactionMap(4))
            For Each m In maps
                Dim dataPoints = DataTableParser.CreateDataPointsFromDataTableAndDataMap(dataset.Tables(m.TableId), m)
                ' Only Item1 of the returned tuple is used.
                allDataPoints.AddRange(dataPoints.Item1)
            Next

            Dim fns798DataForm As New FNS798DataForm
            fns798DataForm.SubmissionId = "0"
            ' The "s" format gives the sortable ISO 8601 date and time without a time zone.
            fns798DataForm.SubmissionTimestamp = DateTime.Now.ToString("s")
            fns798DataForm.Form = "798"
            fns798DataForm.FormVersion = "201109"
            fns798DataForm.Program = "PROGRAM"
            fns798DataForm.DistributionAgency = "1234"
            ' PadLeft turns month 3 into 03, so both year-month fields are a four-digit year
            ' followed by two month digits.
            fns798DataForm.OnCalendarYearMonth = $"{DateTime.Now.Year}{DateTime.Now.Month.ToString.PadLeft(2, "0"c)}"
            fns798DataForm.ForCalendarYearMonth = $"{SelectedYearMonth.Year}{SelectedYearMonth.Month.ToString.PadLeft(2, "0"c)}"
            fns798DataForm.SubmissionType = "INITIAL"
            fns798DataForm.Revision = "0"
            fns798DataForm.LastUpdateUser = String.Empty
            fns798DataForm.JournalId = "0"
            fns798DataForm.Status = "P"
            fns798DataForm.UpdatedSinceLastLoad = "false"
            fns798DataForm.DataPoints.AddRange(allDataPoints)

            Dim xmlGenerator = New FNS798XmlGenerator
            Dim xmlDoc = xmlGenerator.CreateXml(fns798DataForm, "http://fprs.fns.usda.gov")
            ' UTF-8 output with a declaration, two-space indentation, and newlines normalised on
            ' write.
            Dim xmlSettings = New XmlWriterSettings With {
                .Encoding = System.Text.Encoding.UTF8,
                .ConformanceLevel = System.Xml.ConformanceLevel.Document,
                .OmitXmlDeclaration = False,
                .CloseOutput = True,
                .Indent = True,
                .IndentChars = "  ",
                .NewLineHandling = System.Xml.NewLineHandling.Replace
            }

            ' CreateText overwrites an existing file; CloseOutput makes the XmlWriter close the
            ' StreamWriter too, and the nested Using blocks dispose in reverse order.
            Using filewriter As StreamWriter = IO.File.CreateText(_FileName)
                Using w As XmlWriter = XmlWriter.Create(filewriter, xmlSettings)
                    xmlDoc.WriteContentTo(w)
                    w.Close()
                End Using
            End Using
        End If

    End Sub

    Private Sub PromptForFileAndGenerate(ByVal e As Object)

        If MonthlyReport = True Then
            ' Setting the property rather than the field raises PropertyChanged so the addendum
            ' checkbox clears as well.
            IncludeAddendum = False
        End If

        Dim suggestedFileName As String = Format(Now, "yyyyMMdd") & Format(Now, "HHmmss") & "_798Report.xls"

        ' Kept in a field because OnThreadedSearch runs later on another task and reads it from
        ' there.
        m_FileName = FileStorage.SavetoSelectedFileLocation(".xls", suggestedFileName, "Save As")

        If m_FileName IsNot String.Empty Then
            IsPageLoading = True
            ' The parameter is passed through to OnThreadedSearch, which does not read it.
            StartAsynchronousTasks(New System.Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedSearch, e))
        End If

    End Sub
    Private Sub OnAnnualButtonPressed()
        MonthlyReport = False
        PromptForFileAndGenerate(Nothing)
    End Sub

    Private Sub OnMonthlyButtonPressed()
        MonthlyReport = True
        PromptForFileAndGenerate(Nothing)
    End Sub

    Private Sub OnMonthlyAnnualPopupCancel()
        Return
    End Sub
    Private Sub OnThreadedSearch(ByVal e As Object)
        Dim foodReport As New FNS798Report
        ' call the Generate 798 Report button
        Dim app As Microsoft.Office.Interop.Excel.Application = foodReport.Generate798Report(AppUser.GetStateAgencyID, SelectedYearMonth, IncludeAddendum, MonthlyReport)
        ' The loading indicator is cleared before the save, so it is already off while the file is
        ' written and uploaded.
        IsPageLoading = False

        If app Is Nothing Then
            PostStatusMessage(StringTable.Finance.Generate798Report.InformationalMessages.GenerateFailed)
            Return
        End If

        Try
            ' The workbook is saved before Close and Quit so its content reaches disk before Excel
            ' shuts down.
            app.ActiveWorkbook.SaveAs(m_FileName)

            app.ActiveWorkbook.Close()
            app.Quit()
            releaseObject(app)

            ' The saved file is read back and stored as a new, non-imported report, which is then
            ' added to the grid.
            SaveAndUploadReportToServer(m_FileName, False)


            PostStatusMessage(StringTable.Finance.Generate798Report.InformationalMessages.GenerateSuccess)

        Catch ex As Exception
            ' Any failure while saving or uploading posts the file-open message, shuts Excel down
            ' and rethrows.
            PostStatusMessage(StringTable.Finance.Generate798Report.InformationalMessages.FileAlreadyOpen)
            app.Quit()
            releaseObject(app)
            app = Nothing
            Throw ex
        End Try
    End Sub

    Private Sub SaveAndUploadReportToServer(ByVal FilePath As String, ByVal IsImport As Boolean)
        ' CreateFNS798Report assigns the version and advances m_version before the report is
        ' saved.
        Dim fnsReport As FNS798Report = Me.CreateFNS798Report(IsImport)
        ' The file's contents, read through FileStorage, are passed to Save.
        fnsReport.Save(FileStorage.ReadFile(FilePath))
        ' The model and user objects are attached after Save so the new grid helper can show them.
        fnsReport.ForecastModel = m_798Model
        fnsReport.GeneratedByAppUser = AppUser.LoggedInUser
        FNS798Reports.Add(New Fns798ReporthelperClass(fnsReport))
    End Sub

    Private Function CreateFNS798Report(ByVal IsImport As Boolean) As FNS798Report
        ' Resolved once: the first listed report's model if any reports exist, otherwise the
        ' agency's 798 model.
        If m_798Model Is Nothing Then
            If FNS798Reports IsNot Nothing AndAlso FNS798Reports.Count <> 0 Then
                m_798Model = FNS798Reports(0).FnsReport.ForecastModel
            Else
                m_798Model = Model.ForecastModel.Get798Model(AppUser.GetStateAgencyID)
            End If
        End If

        Dim report As New FNS798Report
        With report
            .ctReportStatusID = 1
            .ServerName = String.Empty
            .ForecastModelID = m_798Model.ID
            .GeneratedByAppUserID = AppUser.LoggedInUser.ID
            .GeneratedDate = TormevoDateTime.Now
            .IsExported = False
            .IsImported = IsImport
            .ParticipationMonthID = SelectedYearMonth.ID
            .StateAgencyID = AppUser.GetStateAgencyID
            .Version = m_version
        End With
        ' After a reload with a highest stored version of 2, the first report created gets 3 and
        ' the next gets 4.
        m_version += 1
        Return report
    End Function
#End Region
    Private Sub OnImportFilePopup()
        Try
            ' Import accepts .xls or .xlsx in any letter case, while OnImportToDB accepts only
            ' .xls.
            If Not (Path.GetExtension(ImportFilePopup.SelectedPath).ToLower.Equals(".xls") Or Path.GetExtension(ImportFilePopup.SelectedPath).ToLower.Equals(".xlsx")) Then
                ShowMessageBox(StringTable.Finance.Generate798Report.ValidationErrorMessages.FileFormat, "Upload Validation", MessageBoxButton.OK, MessageBoxImage.Error, Nothing, False)
                Return
            End If

            SaveAndUploadReportToServer(ImportFilePopup.SelectedPath, True)
            ' The popup closes only after a successful save; on failure it stays open and a status
            ' message is posted.
            ImportFilePopup.ShowPopup = False
        Catch ex As Exception
            PostStatusMessage(StringTable.Finance.Generate798Report.InformationalMessages.ImportFailed)
        End Try
    End Sub

    Private Sub OnSave(ByVal e As Object)
        Try
            ' Only dirty helpers are saved and reset; an exception stops the loop, leaving later
            ' helpers unsaved and PageIsDirty still True.
            If FNS798Reports.Count <> 0 Then
                For Each helper As Fns798ReporthelperClass In FNS798Reports
                    If helper.PageIsDirty Then
                        helper.FnsReport.Save()
                        helper.PageIsDirty = False
                    End If
                Next
            End If
            PageIsDirty = False
            PostStatusMessage(StringTable.Finance.Generate798Report.InformationalMessages.SaveSuccess)
        Catch ex As Exception
            PostStatusMessage(StringTable.Finance.Generate798Report.InformationalMessages.SaveFiled)
        End Try
    End Sub

    Private Sub OnCancel(ByVal e As Object)
        ' Navigates back by publishing the event with no payload, without checking PageIsDirty.
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub

End Class
