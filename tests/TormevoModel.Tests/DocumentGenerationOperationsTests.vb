Imports System.IO
Imports System.IO.Compression
Imports System.Text

<Collection("DataServices")>
Public Class DocumentGenerationOperationsTests

    Private ReadOnly m_Client As DocumentGenerationOperationsClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of DocumentGenerationOperationsClient)()
    End Sub

    <Fact>
    Public Sub WordTemplateBecomesAPdfHoldingTheFilledText()
        ' The helper writes these two paragraphs into a Word document, then fills it, replacing
        ' [FirstName] with Ann and [Date] with 12/01/2026.
        Dim pdf As Byte() = m_Client.LetterAsPdf("Dear [FirstName],", "Your appointment is on [Date].")
        ' PDF files start with the ASCII header "%PDF", so the first four bytes show that the
        ' generator returned a PDF and not the Word bytes.
        Assert.Equal("%PDF", Encoding.ASCII.GetString(pdf, 0, 4))
        Dim text As String = PageText(pdf)
        Assert.Contains("Dear Ann,", text)
        Assert.Contains("Your appointment is on 12/01/2026.", text)
    End Sub

    ''' <summary>The text of the PDF's content streams (inflated where they are compressed).</summary>
    Private Shared Function PageText(Pdf As Byte()) As String
        ' ISO-8859-1 maps each byte to exactly one character, so a string index equals a byte
        ' offset and the positions found in the text can be used to slice the byte array.
        Dim latin As Encoding = Encoding.GetEncoding("ISO-8859-1")
        Dim raw As String = latin.GetString(Pdf)
        Dim text As New StringBuilder()
        ' The lookbehind stops "endstream" plus a line break from also counting as the start of a
        ' stream; each match ends where a stream's data begins.
        For Each found As RegularExpressions.Match In RegularExpressions.Regex.Matches(raw, "(?<!end)stream\r?\n")
            ' The data runs from just after the stream keyword's line break up to the next
            ' "endstream".
            Dim start As Integer = found.Index + found.Length, finish As Integer = raw.IndexOf("endstream", start, StringComparison.Ordinal)
            Dim data As Byte() = Pdf.Skip(start).Take(finish - start).ToArray()
            Try
                ' Compressed PDF streams carry a two-byte zlib header, which DeflateStream can't
                ' read, so the header is skipped and the raw deflate data is inflated.
                Using inflated As New DeflateStream(New MemoryStream(data, 2, data.Length - 2), CompressionMode.Decompress), reader As New StreamReader(inflated, latin)
                    text.Append(reader.ReadToEnd())
                End Using
            Catch ex As InvalidDataException
                ' If inflating throws InvalidDataException, the stream is taken to be uncompressed
                ' and its bytes are appended as text.
                text.Append(latin.GetString(data))
            End Try
        Next
        Return text.ToString()
    End Function

End Class

''' <summary>The document generation calls of the tests, made in the client's domain.</summary>
Public Class DocumentGenerationOperationsClient
    Inherits MarshalByRefObject

    ''' <summary>Uploads a Word letter of these paragraphs and has it filled (first name Ann, a date) as a PDF.</summary>
    Public Function LetterAsPdf(ParamArray Paragraphs As String()) As Byte()
        ' The template is uploaded under a fixed name, and generation then looks it up by that
        ' same name.
        Dim service = DataServicesFactory.GetDocumentGenerationDataService()
        service.UploadWordTemplate(WordDocument(Paragraphs), "Letter.docx")
        ' The dictionary keys include the brackets, so the text is replaced as a whole, e.g.
        ' "[Date]" becomes "12/01/2026".
        Return service.GeneratePDFFromWord("Letter.docx", New Dictionary(Of String, String) From {{"[FirstName]", "Ann"}, {"[Date]", "12/01/2026"}})
    End Function

    ''' <summary>A minimal .docx: word/document.xml with one paragraph a string.</summary>
    Friend Shared Function WordDocument(Paragraphs As String()) As Byte()
        Dim w As XNamespace = "http://schemas.openxmlformats.org/wordprocessingml/2006/main"
        ' Each string becomes one w:p holding one w:r holding one w:t.
        Dim body As New XElement(w + "body", Paragraphs.Select(Function(p) New XElement(w + "p", New XElement(w + "r", New XElement(w + "t", p)))))
        Using buffer As New MemoryStream()
            ' leaveOpen is True so the MemoryStream is still readable after the archive is
            ' disposed. Disposing the archive first writes the zip's central directory.
            Using archive As New ZipArchive(buffer, ZipArchiveMode.Create, True)
                Using entry As Stream = archive.CreateEntry("word/document.xml").Open()
                    Call New XDocument(New XElement(w + "document", body)).Save(entry)
                End Using
            End Using
            ' ToArray runs only after the archive's Using block has closed, so the bytes form a
            ' complete zip.
            Return buffer.ToArray()
        End Using
    End Function

End Class
