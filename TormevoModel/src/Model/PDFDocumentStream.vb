Namespace Tormevo.Model

    ''' <summary>
    ''' A stream that becomes a PDF document of the tables added to it: Close writes the document
    ''' into the stream, and ToArray then gives its bytes.
    ''' </summary>
    Public Class PDFDocumentStream
        Inherits IO.MemoryStream

        Private ReadOnly m_Tables As New List(Of PDFRedeemedCheckPreviewTable)
        Private m_Written As Boolean

        ''' <summary>Adds a table to the document.</summary>
        Public Sub Add(Table As PDFRedeemedCheckPreviewTable)
            m_Tables.Add(Table)
        End Sub

        ''' <summary>Writes the document of the tables added (once), then closes the stream.</summary>
        Public Overrides Sub Close()
            If Not m_Written Then
                m_Written = True
                Dim document As New iTextSharp.text.Document(iTextSharp.text.PageSize.Letter)
                iTextSharp.text.pdf.PdfWriter.GetInstance(document, Me).CloseStream = False
                document.Open()
                For Each table In m_Tables
                    document.Add(table.ToPdfTable())
                Next
                If m_Tables.Count = 0 Then document.Add(New iTextSharp.text.Paragraph(" "))
                document.Close()
            End If
            MyBase.Close()
        End Sub

    End Class

    ''' <summary>
    ''' The preview of a redeemed check: its front and back images, one under the other, each
    ''' under its caption.
    ''' </summary>
    Public Class PDFRedeemedCheckPreviewTable

        Public ReadOnly Property FrontImage As Byte()
        Public ReadOnly Property BackImage As Byte()

        Public Sub New(FrontImage As Byte(), BackImage As Byte())
            Me.FrontImage = FrontImage
            Me.BackImage = BackImage
        End Sub

        ''' <summary>The table as the PDF document holds it.</summary>
        Friend Function ToPdfTable() As iTextSharp.text.pdf.PdfPTable
            Dim table As New iTextSharp.text.pdf.PdfPTable(1) With {.WidthPercentage = 100}
            For Each side In {Tuple.Create("Front", FrontImage), Tuple.Create("Back", BackImage)}
                table.AddCell(New iTextSharp.text.Phrase(side.Item1))
                table.AddCell(New iTextSharp.text.pdf.PdfPCell(iTextSharp.text.Image.GetInstance(side.Item2), True))
            Next
            Return table
        End Function

    End Class

End Namespace
