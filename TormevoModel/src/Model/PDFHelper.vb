Namespace Tormevo.Model

    ''' <summary>
    ''' Handling of the PDF documents the screens show.
    ''' </summary>
    Public NotInheritable Class PDFHelper

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Saves the PDF document at Source (a path or URL) to Destination. False, and nothing
        ''' written, when what Source holds is not a PDF document.
        ''' </summary>
        Public Shared Function CopyToLocalFile(Source As String, Destination As String) As Boolean
            Dim data As Byte()
            Using client As New Net.WebClient()
                data = client.DownloadData(Source)
            End Using
            If data.Length < 5 OrElse Text.Encoding.ASCII.GetString(data, 0, 5) <> "%PDF-" Then Return False
            IO.File.WriteAllBytes(Destination, data)
            Return True
        End Function

        ''' <summary>
        ''' Copies the picked PDF document (several are joined, in order) to a new isolated storage
        ''' file; returns that file's path.
        ''' </summary>
        Public Shared Function CreateFileBytesToIsolatedStorageFile(FilePaths As String()) As String
            Dim bytes As Byte()
            If FilePaths.Length = 1 Then
                bytes = IO.File.ReadAllBytes(FilePaths(0))
            Else
                Using output As New IO.MemoryStream()
                    Dim document As New iTextSharp.text.Document()
                    Dim copy As New iTextSharp.text.pdf.PdfCopy(document, output)
                    document.Open()
                    For Each path In FilePaths
                        Dim reader As New iTextSharp.text.pdf.PdfReader(IO.File.ReadAllBytes(path))
                        For page = 1 To reader.NumberOfPages
                            copy.AddPage(copy.GetImportedPage(reader, page))
                        Next
                    Next
                    document.Close()
                    bytes = output.ToArray()
                End Using
            End If
            Return New Framework.FileStorage().ImportBytesToIsolatedStorageFile(bytes, ".pdf")
        End Function

        ''' <summary>
        ''' Makes one PDF document of the scanned page images, a page each, fitted to a letter page,
        ''' in a new isolated storage file; returns that file's path.
        ''' </summary>
        Public Shared Function CreateScannedPDF(ImagePaths As String()) As String
            Using output As New IO.MemoryStream()
                Dim document As New iTextSharp.text.Document(iTextSharp.text.PageSize.Letter, 18, 18, 18, 18)
                iTextSharp.text.pdf.PdfWriter.GetInstance(document, output).CloseStream = False
                document.Open()
                For Each path In ImagePaths
                    Dim image = iTextSharp.text.Image.GetInstance(IO.File.ReadAllBytes(path))
                    image.ScaleToFit(document.PageSize.Width - 36, document.PageSize.Height - 36)
                    document.NewPage()
                    document.Add(image)
                Next
                document.Close()
                Return New Framework.FileStorage().ImportBytesToIsolatedStorageFile(output.ToArray(), ".pdf")
            End Using
        End Function

    End Class

End Namespace
