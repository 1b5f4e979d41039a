' Wraps one FNS798Report model object for display and editing, passing property reads and writes
' straight through to it. Edits to submission state, description and comments mark the page dirty
' and publish an FNS798ReportChangeEvent so other listeners can react. The print command reuses
' the report's workbook from a temp folder, or downloads it there from the finance data service
' first. Excel then exports it to a PDF, which opens in the shell's default viewer. Excel objects
' are closed, quit and released in a Finally block whether or not the export succeeds.
Imports System.IO
Imports Tormevo.Model
Imports Tormevo.Framework.ViewModels
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Framework.Events
Imports System.Windows.Input
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Runtime.InteropServices


Public Class Fns798ReporthelperClass
    Inherits ViewModelBase

#Region "Member Declaration"
    ''' <summary>
    ''' The wrapped report; every property getter dereferences it, so it must be set before any
    ''' member is read.
    ''' </summary>
    Private m_fns798report As Model.FNS798Report
#End Region

#Region "Constructor & Clean up"


    Public Sub New(ByVal fns798report As Model.FNS798Report)
        m_fns798report = fns798report
    End Sub

#End Region

#Region "Properties"
    Public Property IsSubmitted() As Boolean
        Get
            ' Submission is encoded in the status id: only the value 3 reads as True, so status 1
            ' or 2 both read as False.
            Return m_fns798report.ctReportStatusID = 3
        End Get
        Set(ByVal value As Boolean)
            ' True stores 3 and False stores 1, so clearing the flag on a report with any other
            ' status resets it to 1 rather than restoring the earlier value.
            m_fns798report.ctReportStatusID = If(value, 3, 1)
            PageIsDirty = True
            ' The event carries a Nothing payload, so subscribers learn only that some report
            ' changed, not which one or which field.
            EventAggregatorservice.EventService.GetEvent(Of FNS798ReportChangeEvent).Publish(Nothing)

        End Set
    End Property
    Public Property Description() As String
        Get
            Return m_fns798report.Description
        End Get

        Set(ByVal value As String)
            m_fns798report.Description = value
            PageIsDirty = True
            EventAggregatorservice.EventService.GetEvent(Of FNS798ReportChangeEvent).Publish(Nothing)
        End Set
    End Property

    Public Property Comments() As String
        Get
            Return m_fns798report.Comment
        End Get

        Set(ByVal value As String)
            m_fns798report.Comment = value
            PageIsDirty = True
            ' Unlike Description and IsSubmitted, this setter also raises PropertyChanged, so
            ' bindings to Comments refresh immediately.
            Me.RaisePropertyChanged("Comments")
            EventAggregatorservice.EventService.GetEvent(Of FNS798ReportChangeEvent).Publish(Nothing)
        End Set
    End Property

    Public Property Version() As Integer
        Get
            Return m_fns798report.Version
        End Get

        Set(ByVal value As Integer)
            ' This writes through without marking the page dirty or publishing a change event,
            ' unlike the editable fields above.
            m_fns798report.Version = value
        End Set
    End Property

    Public ReadOnly Property FnsReport As FNS798Report
        Get
            Return m_fns798report
        End Get
    End Property
    Public Property GeneratedDate() As Date
        Get
            Return m_fns798report.GeneratedDate
        End Get

        Set(ByVal value As Date)
            m_fns798report.GeneratedDate = value
        End Set
    End Property

    Public Property GeneratedByAppUser() As String
        Get
            ' Both accessors go through the linked user object, so the setter renames that object
            ' rather than pointing the report at another user.
            Return m_fns798report.GeneratedByAppUser.UserName
        End Get

        Set(ByVal value As String)
            m_fns798report.GeneratedByAppUser.UserName = value
        End Set
    End Property

    Public Property ForecastModel() As String
        Get
            Return m_fns798report.ForecastModel.Name
        End Get

        Set(ByVal value As String)
            m_fns798report.ForecastModel.Name = value
        End Set
    End Property

    Public Property IsImported() As Boolean
        Get
            Return m_fns798report.IsImported
        End Get

        Set(ByVal value As Boolean)
            m_fns798report.IsImported = value
        End Set
    End Property
    Public Property ActionDescription() As String
        Get
            ' Imported takes precedence: a report flagged both imported and exported shows
            ' "Imported".
            If m_fns798report.IsImported Then
                Return "Imported"

            ElseIf (m_fns798report.IsExported) Then
                Return "Exported"
            Else
                Return "Generated"
            End If

        End Get


        Set(ByVal value As String)
            If m_fns798report.IsImported Then
                value = "Imported"
            ElseIf (m_fns798report.IsExported) Then
                value = "Exported"
            Else
                value = "Generated"
            End If
        End Set
    End Property

    Public Property CommentTitle() As String
        Get
            Return "Comment: "
        End Get
        Set(value As String)

        End Set
    End Property

    Public ReadOnly Property PrintCommand() As ICommand
        Get
            ' A new RelayCommand is built on every read, so two reads return distinct command
            ' instances.
            Return New RelayCommand(AddressOf OnPrint)

        End Get
    End Property

#End Region


    Private Sub OnPrint(ByVal Param As Object)


        Try


            ' The cache path is Temp, then ReportFolder, then Filename; an existing file there is
            ' printed as it is, without downloading again.
            Dim tempPath As String = System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, FNS798Report.ReportFolder)
            Dim downloadedReportPath As String = System.IO.Path.Combine(tempPath, FnsReport.Filename)
            If Not System.IO.File.Exists(downloadedReportPath) Then
                System.IO.Directory.CreateDirectory(System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, FNS798Report.ReportFolder))


                ' The download is keyed by participation month and file name, and the returned
                ' bytes are written in one call.
                Dim downloadedReportStream() As Byte = Model.DataServicesFactory.GetFinanceDataService().GetFNS798Report(FnsReport.ParticipationMonthID, FnsReport.Filename)
                System.IO.File.WriteAllBytes(downloadedReportPath, downloadedReportStream)
            End If

            ExportWorkbookToPDF(downloadedReportPath)

        Catch ex As Exception
            ' Any failure in download or export, including the exception ExportWorkbookToPDF
            ' throws for a missing file, becomes an informational status message instead of
            ' propagating.
            Dim e As New StatusMessageEventArgs(ex.Message, StatusMessageTypeEnum.Informational)
            EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent).Publish(e)

        End Try

    End Sub

    Private Sub ExportWorkbookToPDF(ByVal workbook As String)

        ' File.Exists returns False for a null or empty path, so evaluating both operands here
        ' does not throw.
        If String.IsNullOrEmpty(workbook) Or (Not File.Exists(workbook)) Then
            Throw New Exception("Invalid File Location : " + workbook)
        End If

        ' Excel is created from a class id and cast; this runs before the Try, so if creation
        ' fails the Finally cleanup never runs.
        Dim obj As System.Type = System.Runtime.InteropServices.Marshal.GetTypeFromCLSID(New System.Guid("00024500-0000-0000-C000-000000000046"))
        Dim oXL As Excel.Application = CType(Activator.CreateInstance(obj), Excel.Application)
        Dim wb As Excel.Workbook = Nothing

        Try
            oXL.ScreenUpdating = False
            oXL.DisplayAlerts = False
            oXL.Visible = False    'This is really nice to watch, but it's distracting.

            wb = oXL.Workbooks.Open(workbook)

            If wb Is Nothing Then
                Throw New NullReferenceException("Cannot create new Excel workbook.")
            End If
            ' GetTempFileName creates an empty placeholder file whose name plus ".pdf" gives a
            ' unique PDF path; the placeholder is deleted after export.
            Dim tempFile As String = System.IO.Path.GetTempFileName
            Dim pdfPath As String = tempFile + ".pdf"
            ' Page setup is changed only on the first sheet before the workbook is exported.
            Dim ws As Excel.Worksheet = DirectCast(wb.Sheets(1), Excel.Worksheet)

            ws.PageSetup.Orientation = Microsoft.Office.Interop.Excel.XlPageOrientation.xlLandscape
            ws.PageSetup.PaperSize = Microsoft.Office.Interop.Excel.XlPaperSize.xlPaperLegal
            wb.ExportAsFixedFormat(Microsoft.Office.Interop.Excel.XlFixedFormatType.xlTypePDF, pdfPath)
            System.IO.File.Delete(tempFile)


            Dim proc As New Process()
            proc.StartInfo.CreateNoWindow = False
            proc.StartInfo.Verb = "open"
            proc.StartInfo.FileName = pdfPath
            ' The PDF is deleted once the viewer exits, so it is not deleted while it is still
            ' open.
            proc.EnableRaisingEvents = True
            ' The Process object outlives this method, so it is disposed here; an IOException from
            ' a still-locked PDF is swallowed and the file is left behind.
            AddHandler proc.Exited, Sub(sender As Object, args As EventArgs)
                                        Try
                                            System.IO.File.Delete(pdfPath)
                                        Catch ex As IOException
                                        End Try
                                        proc.Dispose()
                                    End Sub
            proc.Start()


        Finally
            ' The workbook is closed before Quit, and DisplayAlerts was turned off earlier, so no
            ' save prompt can block the hidden Excel instance.
            If wb IsNot Nothing Then
                wb.Close()

            End If

            If oXL IsNot Nothing Then
                oXL.Quit()
            End If
            ' The application is released before the workbook, each call forcing its own
            ' collection.
            ReleaseObject(oXL)
            ReleaseObject(wb)

        End Try

    End Sub

    Private Sub ReleaseObject(ByVal obj As Object)
        Try
            Try
                System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
                obj = Nothing

            Catch ex As Exception
                obj = Nothing
            End Try

        Finally
            ' A full collection runs after every release so leftover COM wrappers are finalized
            ' and Excel can exit, which happens twice per export.
            GC.Collect()

        End Try
    End Sub
End Class
