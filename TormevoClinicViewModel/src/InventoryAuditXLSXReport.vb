Imports System.IO
Imports System.IO.Compression
Imports System.Security

''' <summary>
''' The inventory audit spreadsheet: the audit's lines (UPC or food subcategory, quantities, prices and
''' totals) written into the first worksheet of the InventoryAudit.xlsx template, under its first row.
''' </summary>
Public Class InventoryAuditXLSXReport
    Implements IDisposable

    ''' <summary>
    ''' Sixteen headers in the same order as the values Generate puts in each data row; they are
    ''' written as sheet row 2, so a column added here must also be added to the row built for each
    ''' line, in the same position.
    ''' </summary>
    Private Shared ReadOnly s_Columns As String() = {"UPC / Subcategory", "Invoice Quantity", "Invoiced Price", "Invoiced Total", "Shelf Quantity 1", "Storage Quantity 1",
                                                     "Total Quantity 1", "Price 1", "Shelf Quantity 2", "Storage Quantity 2", "Total Quantity 2", "Price 2",
                                                     "Redeemed Price", "Redeemed Total", "Net Amount", "Over Redeemed Amount"}

    ''' <summary>
    ''' Holds a copy of the template; Generate rewrites it in place, ToArray returns its bytes, and
    ''' Dispose releases it.
    ''' </summary>
    Private ReadOnly m_Workbook As MemoryStream
    Private m_Audit As Tormevo.Model.InventoryAudit

    ''' <summary>Starts from the template's bytes; Audit is the audit already read (Nothing: Generate reads it).</summary>
    Public Sub New(ByVal Template As Byte(), ByVal Audit As Tormevo.Model.InventoryAudit)
        m_Workbook = New MemoryStream()
        m_Workbook.Write(Template, 0, Template.Length)
        m_Audit = Audit
    End Sub

    ''' <summary>Writes the lines of the audit into the workbook.</summary>
    Public Sub Generate(ByVal InventoryAuditID As Integer)
        ' The audit passed to the constructor is reused only when its ID matches; otherwise it is
        ' read again, and when that read gives Nothing only the header row is written.
        If m_Audit Is Nothing OrElse m_Audit.ID <> InventoryAuditID Then m_Audit = Tormevo.Model.InventoryAudit.GetInventoryAudit(InventoryAuditID)
        Dim rows As New List(Of Object())
        rows.Add(s_Columns)
        For Each _Detail In If(m_Audit Is Nothing OrElse m_Audit.InventoryAuditDetails Is Nothing, New List(Of Tormevo.Model.InventoryAuditDetail), m_Audit.InventoryAuditDetails)
            ' The first cell is the UPC code, else the subcategory description, else the
            ' subcategory ID as text.
            Dim name As String = If(_Detail.UPC IsNot Nothing, _Detail.UPC.Code, If(_Detail.FoodSubcategory IsNot Nothing, _Detail.FoodSubcategory.Description, _Detail.FoodSubCategoryID.ToString()))
            rows.Add(New Object() {name, _Detail.InvoiceQuantity, _Detail.InvoicedPrice, _Detail.InvoicedTotal, _Detail.ShelfQuantity1, _Detail.StorageQuantity1,
                                   _Detail.TotalQuantity1, _Detail.Price1, _Detail.ShelfQuantity2, _Detail.StorageQuantity2, _Detail.TotalQuantity2, _Detail.Price2,
                                   _Detail.RedeemedPrice, _Detail.RedeemedTotal, _Detail.NetAmount, _Detail.OverRedeemedAmount})
        Next
        ' The last argument keeps m_Workbook open after the archive is disposed, so ToArray can
        ' still read it; disposing the archive is what writes the updated entries back into the
        ' stream.
        Using archive As New ZipArchive(m_Workbook, ZipArchiveMode.Update, True)
            ' The template must contain this worksheet part; otherwise entry is Nothing and the
            ' Open call below throws.
            Dim entry = archive.GetEntry("xl/worksheets/sheet1.xml")
            Dim sheet As String
            Using reader As New StreamReader(entry.Open())
                sheet = reader.ReadToEnd()
            End Using
            sheet = WithRows(sheet, rows)
            ' The old entry is removed and a new one created under the same name, so the rewritten
            ' XML replaces the old content in full.
            entry.Delete()
            Using writer As New StreamWriter(archive.CreateEntry("xl/worksheets/sheet1.xml").Open())
                writer.Write(sheet)
            End Using
        End Using
    End Sub

    ''' <summary>The sheet XML with the rows (from row 2 on, the template's first row kept) as its data.</summary>
    Private Shared Function WithRows(ByVal Sheet As String, ByVal Rows As List(Of Object())) As String
        Dim xml As New Text.StringBuilder()
        For r = 0 To Rows.Count - 1
            ' Row numbers start at 2, so the headers in Rows(0) land in row 2 and the first audit
            ' line in row 3.
            xml.AppendFormat("<row r=""{0}"">", r + 2)
            For c = 0 To Rows(r).Length - 1
                Dim reference = ColumnName(c) & (r + 2)
                Dim value = Rows(r)(c)
                If TypeOf value Is String Then
                    ' Text goes in as an inline string, with XML special characters escaped so
                    ' descriptions cannot break the sheet markup.
                    xml.AppendFormat("<c r=""{0}"" t=""inlineStr""><is><t>{1}</t></is></c>", reference, SecurityElement.Escape(CStr(value)))
                Else
                    ' Numbers use the invariant culture so the decimal separator is always a
                    ' period; a value of Nothing becomes an empty <v/> cell.
                    xml.AppendFormat("<c r=""{0}""><v>{1}</v></c>", reference, Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))
                End If
            Next
            xml.Append("</row>")
        Next
        ' Finds the template's row 1, either self-closing or up to its first closing tag, so it
        ' can be put back ahead of the new rows.
        Dim first = Text.RegularExpressions.Regex.Match(Sheet, "<row [^>]*r=""1""[^>]*(/>|>.*?</row>)", Text.RegularExpressions.RegexOptions.Singleline)
        Dim kept = If(first.Success, first.Value, String.Empty)
        ' An empty sheetData holds no row 1, so only the new rows are written into it.
        If Sheet.Contains("<sheetData/>") Then Return Sheet.Replace("<sheetData/>", "<sheetData>" & xml.ToString() & "</sheetData>")
        ' The greedy match replaces everything inside sheetData; any template rows other than row
        ' 1 are dropped.
        Return Text.RegularExpressions.Regex.Replace(Sheet, "<sheetData>.*</sheetData>", Function(m) "<sheetData>" & kept & xml.ToString() & "</sheetData>", Text.RegularExpressions.RegexOptions.Singleline)
    End Function

    ''' <summary>
    ''' Zero-based index to a letter column name: 0 gives A, 25 gives Z; for 27, n=28 gives m=1
    ''' ("B"), then n=1 gives m=0 ("A"), so the result is "AB".
    ''' </summary>
    Private Shared Function ColumnName(ByVal Index As Integer) As String
        Dim name = String.Empty
        Dim n = Index + 1
        While n > 0
            Dim m = (n - 1) Mod 26
            name = Chr(65 + m) & name
            n = (n - m - 1) \ 26
        End While
        Return name
    End Function

    ''' <summary>The workbook's bytes.</summary>
    Public Function ToArray() As Byte()
        ' MemoryStream.ToArray copies the whole buffer regardless of the stream position.
        Return m_Workbook.ToArray()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Workbook.Dispose()
    End Sub

End Class
