// Stand-in for the Excel interop assembly: an Application whose workbooks hold worksheets with
// cells, bold/size fonts and a standard column width, saved to a file through ClosedXML (always
// in the Open XML workbook format, whatever the extension). Only the members 010_BralaVel calls.
// Its objects are plain .NET objects, not COM objects: mono makes one only through CoCreateInstance
// of ole32.dll, which it looks for in its own and the system's folders alone.
using System.IO;
using ClosedXML.Excel;

namespace Microsoft.Office.Interop.Excel
{
    public enum XlFileFormat { xlWorkbookNormal = -4143 }

    public enum XlSaveAsAccessMode { xlExclusive = 3 }

    public class Application
    {
        public Workbooks Workbooks { get; } = new Workbooks();

        public void Quit() { }
    }

    public class ApplicationClass : Application { }

    public class Workbooks
    {
        public Workbook Add(object oTemplate)
        {
            return new Workbook();
        }
    }

    public class Workbook
    {
        private readonly XLWorkbook m_cBook = new XLWorkbook();

        public Workbook()
        {
            Worksheets = new Sheets(m_cBook.Worksheets.Add("Foglio1"));
        }

        public Sheets Worksheets { get; }

        public void SaveAs(object oFilename, object oFileFormat, object oPassword, object oWriteResPassword, object oReadOnlyRecommended,
            object oCreateBackup, XlSaveAsAccessMode kAccessMode, object oConflictResolution, object oAddToMru, object oTextCodepage,
            object oTextVisualLayout, object oLocal)
        {
            using (FileStream cFile = File.Create((string)oFilename))
                m_cBook.SaveAs(cFile);
        }

        public void Close(object oSaveChanges, object oFilename, object oRouteWorkbook)
        {
            m_cBook.Dispose();
        }
    }

    public class Sheets
    {
        private readonly Worksheet m_cFirst;

        internal Sheets(IXLWorksheet cSheet)
        {
            m_cFirst = new Worksheet(cSheet);
        }

        public object get_Item(object oIndex)
        {
            return (int)oIndex == 1 ? m_cFirst : null;
        }
    }

    public class Worksheet
    {
        private readonly IXLWorksheet m_cSheet;

        internal Worksheet(IXLWorksheet cSheet)
        {
            m_cSheet = cSheet;
            Cells = new Range(cSheet.Range(1, 1, 1, 1), cSheet);
        }

        public Range Cells { get; }

        public double StandardWidth
        {
            get { return m_cSheet.ColumnWidth; }
            set { m_cSheet.ColumnWidth = value; }
        }

        public Range get_Range(object oCell1, object oCell2)
        {
            return new Range(m_cSheet.Range((string)oCell1 + ":" + (string)oCell2), m_cSheet);
        }
    }

    public class Range
    {
        private readonly IXLRange m_cRange;
        private readonly IXLWorksheet m_cSheet;

        internal Range(IXLRange cRange, IXLWorksheet cSheet)
        {
            m_cRange = cRange;
            m_cSheet = cSheet;
        }

        public object this[object oRow, object oColumn]
        {
            get { return m_cSheet.Cell((int)oRow, (int)oColumn).Value; }
            set { m_cSheet.Cell((int)oRow, (int)oColumn).Value = value == null ? string.Empty : value.ToString(); }
        }

        public Font Font { get { return new Font(m_cRange.Style.Font); } }
    }

    public class Font
    {
        private readonly IXLFont m_cFont;

        internal Font(IXLFont cFont)
        {
            m_cFont = cFont;
        }

        public object Bold
        {
            get { return m_cFont.Bold; }
            set { m_cFont.Bold = System.Convert.ToBoolean(value); }
        }

        public object Size
        {
            get { return m_cFont.FontSize; }
            set { m_cFont.FontSize = System.Convert.ToDouble(value); }
        }
    }
}
