Imports Excel = Microsoft.Office.Interop.Excel

Namespace Tormevo.Model
    ''' <summary>
    ''' What the report models share to build a workbook in Excel (through automation): starting Excel
    ''' with a new workbook, and writing a cell.
    ''' </summary>
    Friend Module ExcelReport

        ''' <summary>A new, hidden Excel instance holding one new workbook; Nothing where Excel is not installed.</summary>
        Friend Function StartExcelWithNewWorkbook() As Excel.Application
            Dim excelType As Type = Type.GetTypeFromProgID("Excel.Application")
            If excelType Is Nothing Then Return Nothing
            Dim app = CType(Activator.CreateInstance(excelType), Excel.Application)
            app.Visible = False
            app.DisplayAlerts = False
            app.Workbooks.Add()
            Return app
        End Function

        ''' <summary>The workbook's worksheet at that (1-based) position, adding worksheets up to it.</summary>
        Friend Function Sheet(App As Excel.Application, Position As Integer, Name As String) As Excel.Worksheet
            While App.ActiveWorkbook.Sheets.Count < Position
                App.ActiveWorkbook.Sheets.Add()
            End While
            Dim ws = CType(App.ActiveWorkbook.Sheets(Position), Excel.Worksheet)
            ws.Name = Name
            Return ws
        End Function

        ''' <summary>Writes the value into the cell at that (1-based) row and column.</summary>
        Friend Sub SetCell(Sheet As Excel.Worksheet, Row As Integer, Column As Integer, Value As Object)
            CType(Sheet.Cells(Row, Column), Excel.Range).Value = Value
        End Sub

    End Module
End Namespace
