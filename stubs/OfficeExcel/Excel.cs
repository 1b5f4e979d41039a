// Stand-in for Microsoft.Office.Interop.Excel: the automation interfaces of Excel that the view
// models call (application, workbooks, worksheet page setup, PDF export) and the enumerations they
// pass. An Excel instance comes from COM (Marshal.GetTypeFromCLSID), which this machine lacks.
namespace Microsoft.Office.Interop.Excel
{
    public interface Application
    {
        bool ScreenUpdating { get; set; }
        bool DisplayAlerts { get; set; }
        bool Visible { get; set; }
        Workbooks Workbooks { get; }
        Workbook ActiveWorkbook { get; }
        void Quit();
    }

    public interface Workbooks
    {
        Workbook Open(string Filename);
        Workbook Add();
    }

    public interface Workbook
    {
        Sheets Sheets { get; }
        void SaveAs(object Filename);
        void Close();
        void ExportAsFixedFormat(XlFixedFormatType Type, object Filename);
    }

    public interface Sheets
    {
        object this[object Index] { get; }
        int Count { get; }
        object Add();
    }

    public interface Worksheet
    {
        PageSetup PageSetup { get; }
        string Name { get; set; }
        Range Cells { get; }
    }

    /// <summary>Cells of a worksheet: Cells[row, column] is the cell (a Range) at that place.</summary>
    public interface Range
    {
        object this[object RowIndex, object ColumnIndex] { get; }
        object Value { get; set; }
    }

    public interface PageSetup
    {
        XlPageOrientation Orientation { get; set; }
        XlPaperSize PaperSize { get; set; }
    }

    /// <summary>A named cell style of a workbook.</summary>
    public interface Style
    {
    }

    public enum XlFixedFormatType
    {
        xlTypePDF = 0,
        xlTypeXPS = 1
    }

    public enum XlPageOrientation
    {
        xlPortrait = 1,
        xlLandscape = 2
    }

    public enum XlPaperSize
    {
        xlPaperLetter = 1,
        xlPaperLegal = 5
    }
}
