''' <summary>
''' Stand-in for the document-generation service: Word templates kept in the store by name; the text
''' of a filled template is read from its word/document.xml, one line a paragraph. Nothing served
''' converts Word, so the PDF of a filled template is a plain one holding that text, a paragraph a line
''' (written by the PdfSharpWrapper stand-in over the served iTextSharp).
''' </summary>
Public Class DocumentGenerationService
    Implements IDocumentGenerationDataService

    Public Function DownloadWordTemplate(FileName As String) As Byte() Implements IDocumentGenerationDataService.DownloadWordTemplate
        Dim content As Byte() = Nothing
        WordTemplates.TryGetValue(FileName, content)
        Return content
    End Function

    Public Function UploadWordTemplate(Content As Byte(), FileName As String) As Boolean Implements IDocumentGenerationDataService.UploadWordTemplate
        WordTemplates(FileName) = Content
        Return True
    End Function

    Public Function GeneratePDFFromWord(TemplateLocation As String, DataDictionary As Dictionary(Of String, String)) As Byte() Implements IDocumentGenerationDataService.GeneratePDFFromWord
        Dim document As New PdfSharp.Wrapper.FlowDocument()
        For Each line In GenerateTextFromWord(TemplateLocation, DataDictionary).Split({Environment.NewLine}, StringSplitOptions.None)
            document.Paragraphs.Add(line)
        Next
        Using pdf As New MemoryStream()
            PdfSharp.Wrapper.MediumHelper.Save(document, PdfSharp.Wrapper.FlowDocumentMimeType.PDF, pdf)
            Return pdf.ToArray()
        End Using
    End Function

    Public Function GenerateTextFromWord(TemplateLocation As String, DataDictionary As Dictionary(Of String, String)) As String Implements IDocumentGenerationDataService.GenerateTextFromWord
        Dim template As Byte() = DownloadWordTemplate(TemplateLocation)
        If template Is Nothing Then Throw New FaultException("No template named " & TemplateLocation)
        Dim w As XNamespace = "http://schemas.openxmlformats.org/wordprocessingml/2006/main"
        Using archive As New ZipArchive(New MemoryStream(template))
            Dim document = XDocument.Load(archive.GetEntry("word/document.xml").Open())
            Dim text As String = String.Join(Environment.NewLine, document.Descendants(w + "p").Select(Function(p) String.Concat(p.Descendants(w + "t").Select(Function(t) t.Value))))
            For Each field In DataDictionary
                text = text.Replace(field.Key, field.Value)
            Next
            Return text
        End Using
    End Function

End Class
