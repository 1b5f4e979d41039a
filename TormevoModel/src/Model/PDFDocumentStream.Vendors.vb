Namespace Tormevo.Model

    ''' <summary>
    ''' The parts of the PDF document stream the vendor communications use: whole PDF documents
    ''' and price survey overpayment tables appended, page by page, to what the stream holds.
    ''' Once something is appended the stream holds the document; tables added with Add
    ''' (PDFRedeemedCheckPreviewTable) before it come first.
    ''' </summary>
    Partial Public Class PDFDocumentStream

        ''' <summary>Appends the pages of that PDF (opened with the password when one is given).</summary>
        Public Sub AddPDF(Pdf As Byte(), Password As String)
            Dim _Parts As New List(Of iTextSharp.text.pdf.PdfReader)
            If m_Written AndAlso Length > 0 Then _Parts.Add(New iTextSharp.text.pdf.PdfReader(ToArray()))
            If m_Tables.Count > 0 Then
                _Parts.Add(New iTextSharp.text.pdf.PdfReader(TablesDocument()))
                m_Tables.Clear()
            End If
            _Parts.Add(If(String.IsNullOrEmpty(Password), New iTextSharp.text.pdf.PdfReader(Pdf), New iTextSharp.text.pdf.PdfReader(Pdf, Text.Encoding.UTF8.GetBytes(Password))))
            Dim _Merged As Byte()
            Using _Out As New IO.MemoryStream()
                Dim _Document As New iTextSharp.text.Document()
                Dim _Copy As New iTextSharp.text.pdf.PdfCopy(_Document, _Out)
                _Document.Open()
                For Each _Reader In _Parts
                    For _Page As Integer = 1 To _Reader.NumberOfPages
                        _Copy.AddPage(_Copy.GetImportedPage(_Reader, _Page))
                    Next
                Next
                _Document.Close()
                _Merged = _Out.ToArray()
            End Using
            SetLength(0)
            Write(_Merged, 0, _Merged.Length)
            m_Written = True
        End Sub

        ''' <summary>Appends the price survey overpayment table.</summary>
        Public Sub Add(Table As PDFPriceSurveyOverpaymentTable)
            Using _Out As New IO.MemoryStream()
                Dim _Document As New iTextSharp.text.Document(iTextSharp.text.PageSize.Letter)
                iTextSharp.text.pdf.PdfWriter.GetInstance(_Document, _Out).CloseStream = False
                _Document.Open()
                _Document.Add(Table.ToPdfTable())
                _Document.Close()
                AddPDF(_Out.ToArray(), Nothing)
            End Using
        End Sub

        ''' <summary>The tables added so far as a PDF document of their own.</summary>
        Private Function TablesDocument() As Byte()
            Using _Out As New IO.MemoryStream()
                Dim _Document As New iTextSharp.text.Document(iTextSharp.text.PageSize.Letter)
                iTextSharp.text.pdf.PdfWriter.GetInstance(_Document, _Out).CloseStream = False
                _Document.Open()
                For Each _Table In m_Tables
                    _Document.Add(_Table.ToPdfTable())
                Next
                _Document.Close()
                Return _Out.ToArray()
            End Using
        End Function

    End Class

    ''' <summary>
    ''' The food instruments a vendor was overpaid for, one row each: serial number, paid date,
    ''' amount presented and amount over the price survey, with the total overpaid.
    ''' </summary>
    Public Class PDFPriceSurveyOverpaymentTable

        Public ReadOnly Property FoodInstrumentOverpayments As List(Of FoodInstrumentOverpayment)

        Public Sub New(FoodInstrumentOverpayments As List(Of FoodInstrumentOverpayment))
            Me.FoodInstrumentOverpayments = If(FoodInstrumentOverpayments, New List(Of FoodInstrumentOverpayment))
        End Sub

        ''' <summary>The table as the PDF document holds it.</summary>
        Friend Function ToPdfTable() As iTextSharp.text.pdf.PdfPTable
            Dim _Table As New iTextSharp.text.pdf.PdfPTable(4) With {.WidthPercentage = 100}
            For Each _Heading In {"Serial Number", "Paid Date", "Amount Presented", "Amount Over Price Survey"}
                _Table.AddCell(New iTextSharp.text.Phrase(_Heading))
            Next
            For Each _Item In FoodInstrumentOverpayments
                _Table.AddCell(New iTextSharp.text.Phrase(_Item.SerialNumber.ToString()))
                _Table.AddCell(New iTextSharp.text.Phrase(If(_Item.PaidDate.HasValue, _Item.PaidDate.Value.ToShortDateString(), String.Empty)))
                _Table.AddCell(New iTextSharp.text.Phrase(_Item.PresentmentAmount.GetValueOrDefault().ToString("C")))
                _Table.AddCell(New iTextSharp.text.Phrase(_Item.AmountOverPS.GetValueOrDefault().ToString("C")))
            Next
            _Table.AddCell(New iTextSharp.text.pdf.PdfPCell(New iTextSharp.text.Phrase("Total")) With {.Colspan = 3})
            _Table.AddCell(New iTextSharp.text.Phrase(FoodInstrumentOverpayments.Sum(Function(_Item) _Item.AmountOverPS.GetValueOrDefault()).ToString("C")))
            Return _Table
        End Function

    End Class

End Namespace
