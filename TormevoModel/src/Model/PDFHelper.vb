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

    End Class

End Namespace
