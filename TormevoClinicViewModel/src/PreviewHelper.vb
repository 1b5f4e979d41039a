#Region " Imports "

Imports System.IO
Imports Tormevo.Framework
Imports Tormevo.Logging
Imports Tormevo.Model

#End Region ' Imports

#Region " PreviewHelper "

''' <summary>
''' Provides the global services to preview a file or combined stream.
''' </summary>
Public NotInheritable Class PreviewHelper

    Public Shared Sub PreviewFile(ByVal FileName As String, Optional ByVal Extension As String = Nothing)

        ' Appending to String.Empty turns Nothing into "", so the ToUpper calls below cannot
        ' fail on a missing extension.
        Extension = String.Empty & Extension

        If String.IsNullOrWhiteSpace(Extension) Then
            If Not String.IsNullOrWhiteSpace(FileName) Then
                ' Example: "report.pdf" gives ".pdf", which becomes "PDF". The extension is
                ' used only to label the log entry; the file is opened by name either way.
                Extension = System.IO.Path.GetExtension(FileName)
                Extension = Extension.ToUpper.Replace(".", "")
            End If
        End If

        Try
            RawPrinterHelper.OpenToPrintDocument(FileName)

        Catch ex As Exception
            'Log the exception as a bug item, then notify them the file failed to open
            'display the message on the screen not as a popup
            ExceptionLog.AddEntry(Trim(Extension.ToUpper() + " Preview Error"), ex)

            StatusMessageHelper.Post("There was an error displaying the document.", Events.StatusMessageTypeEnum.Warning)

        End Try

    End Sub

    ''' <summary>
    ''' The bytes are first written to an isolated storage file, and that file's name is what
    ''' gets opened.
    ''' </summary>
    Public Shared Sub PreviewFile(ByVal contents As Byte(), ByVal Extension As String)

        Extension = String.Empty & Extension

        Dim store As New FileStorage()
        Dim fileName = store.ImportBytesToIsolatedStorageFile(contents, Extension)

        Try
            RawPrinterHelper.OpenToPrintDocument(fileName)

        Catch ex As Exception
            'Log the exception as a bug item, then notify them the file failed to open
            'add in trim around the string to avoid a space before pdf preview extension
            ExceptionLog.AddEntry(Trim(Extension.ToUpper() + " Preview Error"), ex)

            'display the error message on the screen rather than a popup.
            StatusMessageHelper.Post(StringTable.ConfigurationSettings.ErrorMessages.ErrorDisplayingPDF, Events.StatusMessageTypeEnum.Warning)

        End Try
    End Sub

    Public Shared Sub PreviewFile(ByVal flowDocument As PdfSharp.Wrapper.IFlowDocument)
        Using pdfStream As New MemoryStream()
            PdfSharp.Wrapper.MediumHelper.Save(flowDocument, PdfSharp.Wrapper.FlowDocumentMimeType.PDF, pdfStream)
            pdfStream.Seek(0, SeekOrigin.Begin)
            PreviewFile(pdfStream.ToArray(), ".pdf")
        End Using
    End Sub

    Public Shared Sub LinkToCheck(ByVal FoodInstrument As Model.FoodInstrument)
        Dim imageBytes = Model.FoodInstrumentDetail.GetCheckImage(FoodInstrument)
        ' Both tuple items must be present. Otherwise a status message is posted instead, and
        ' it is dropped if there is no current view model.
        If (Not imageBytes Is Nothing) AndAlso (Not imageBytes.Item1 Is Nothing) AndAlso (Not imageBytes.Item2 Is Nothing) Then
            Using ms As New Tormevo.Model.PDFDocumentStream()
                ms.Add(New Tormevo.Model.PDFRedeemedCheckPreviewTable(imageBytes.Item1, imageBytes.Item2))
                ms.Close()
                PreviewFile(ms.ToArray(), ".pdf")
            End Using
        Else
            Dim viewModel = NavigationManager.CurrentViewModel
            If Not viewModel Is Nothing Then
                viewModel.PostStatusMessage(StringTable.CheckImage.InformationalMessages.ImagenotAvailable)
            End If
        End If
    End Sub

End Class

#End Region '  PreviewHelper
