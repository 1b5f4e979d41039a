Imports System.IO

''' <summary>
''' The compliance buy worksheets: the log an investigator fills in during a compliance buy, and
''' the register of the food instruments generated for it.
''' </summary>
Partial Public Module Worksheets

    ''' <summary>Number of blank item lines on the compliance buy log.</summary>
    Public Const ComplianceBuyLogItemLines As Integer = 20

    ''' <summary>The compliance buy log (for the current vendor, with blank item lines) as PDF bytes.</summary>
    Public Function PrintComplianceBuyLog() As Byte()
        Using _Document As New PdfSharp.Wrapper.FlowDocument()
            _Document.Paragraphs.Add("Compliance Buy Log")
            If VendorShell.CurrentVendor IsNot Nothing Then
                _Document.Paragraphs.Add(String.Format("Vendor: {0} ({1})", VendorShell.CurrentVendor.Name, VendorShell.CurrentVendor.ID))
            End If
            _Document.Paragraphs.Add("Date: ____________    Investigator: ______________________    Mock participant: ______________________")
            For _Line As Integer = 1 To ComplianceBuyLogItemLines
                _Document.Paragraphs.Add(String.Format("{0}. Item: ______________________________  Quantity: ______  Price: ________", _Line))
            Next
            _Document.Paragraphs.Add("Comments")
            Using _Stream As New MemoryStream()
                PdfSharp.Wrapper.MediumHelper.Save(_Document, PdfSharp.Wrapper.FlowDocumentMimeType.PDF, _Stream)
                Return _Stream.ToArray()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The register of the food instruments generated for a compliance buy as PDF bytes: the serial
    ''' number range, then each generated food instrument.
    ''' </summary>
    Public Function PrintComplianceBuyRegister(ByVal FoodInstrumentGeneration As VendorFoodInstrumentGeneration) As Byte()
        Using _Document As New PdfSharp.Wrapper.FlowDocument()
            _Document.Paragraphs.Add("Compliance Buy Register")
            _Document.Paragraphs.Add(String.Format("Serial numbers {0} to {1}", FoodInstrumentGeneration.StartingSerialNumber, FoodInstrumentGeneration.EndingSerialNumber))
            For Each _FoodInstrument In If(FoodInstrumentGeneration.FoodInstrumentList, New List(Of Model.FoodInstrument))
                _Document.Paragraphs.Add(String.Format("{0}  {1:d}", _FoodInstrument.SerialNumber, _FoodInstrument.ExpirationDate))
            Next
            Using _Stream As New MemoryStream()
                PdfSharp.Wrapper.MediumHelper.Save(_Document, PdfSharp.Wrapper.FlowDocumentMimeType.PDF, _Stream)
                Return _Stream.ToArray()
            End Using
        End Using
    End Function

End Module
