// Stand-in for Aspose.Cells (a paid library, not available): the Workbook, Worksheet, Cells, Row,
// Cell, Range and Style members that DataImport's ExcelExporter2 calls, writing and reading xlsx
// files through NPOI's XSSF classes. Styles are kept per cell and turned into NPOI styles on Save.
using System;
using System.Collections.Generic;
using System.IO;
using NPOI.SS.UserModel;
using NPOI.SS.Util;
using NPOI.XSSF.UserModel;

namespace Aspose.Cells
{
    public enum SaveFormat { Xlsx }
    public enum TextAlignmentType { General, Left, Center, Right }
    public enum BorderType { TopBorder, LeftBorder, RightBorder, BottomBorder }
    public enum CellBorderType { None, Thin }
    public enum BackgroundType { None, Solid }

    public class Workbook
    {
        internal readonly XSSFWorkbook Book;
        public WorksheetCollection Worksheets { get; }

        public Workbook()
        {
            Book = new XSSFWorkbook();
            Book.CreateSheet("Sheet1");
            Worksheets = new WorksheetCollection(this);
        }

        public Workbook(string file)
        {
            using (FileStream fs = new FileStream(file, FileMode.Open, FileAccess.Read))
            {
                // Only xlsx files are read here, since XSSFWorkbook parses nothing else; Aspose's
                // file constructor detects the format and also opens xls and other types.
                Book = new XSSFWorkbook(fs);
            }
            if (Book.NumberOfSheets == 0) Book.CreateSheet("Sheet1");
            Worksheets = new WorksheetCollection(this);
        }

        public Style CreateStyle()
        {
            return new Style();
        }

        public void CalculateFormula(bool ignoreError)
        {
            try
            {
                XSSFFormulaEvaluator.EvaluateAllFormulaCells(Book);
            }
            catch (Exception)
            {
                if (!ignoreError) throw;
            }
        }

        public void Save(string file, SaveFormat format)
        {
            using (FileStream fs = new FileStream(file, FileMode.Create, FileAccess.Write))
            {
                Save(fs, format);
            }
        }

        public void Save(Stream stream, SaveFormat format)
        {
            StyleWriter writer = new StyleWriter(Book);
            foreach (Worksheet ws in Worksheets.All) ws.Cells.ApplyStyles(writer);
            // XSSFWorkbook.Write closes the stream it writes to; the caller's stream stays open.
            MemoryStream ms = new MemoryStream();
            Book.Write(ms, true);
            byte[] bytes = ms.ToArray();
            stream.Write(bytes, 0, bytes.Length);
        }
    }

    public class WorksheetCollection
    {
        private readonly Workbook _book;
        private readonly List<Worksheet> _sheets = new List<Worksheet>();

        internal WorksheetCollection(Workbook book)
        {
            _book = book;
            for (int i = 0; i < book.Book.NumberOfSheets; i++) _sheets.Add(new Worksheet(book, i));
        }

        internal IEnumerable<Worksheet> All { get { return _sheets; } }

        public Worksheet this[int index] { get { return _sheets[index]; } }

        public int Count { get { return _sheets.Count; } }

        public int Add(string name)
        {
            _book.Book.CreateSheet(name);
            _sheets.Add(new Worksheet(_book, _sheets.Count));
            return _sheets.Count - 1;
        }
    }

    public class Worksheet
    {
        private readonly Workbook _book;
        private readonly int _index;
        public Cells Cells { get; }

        internal Worksheet(Workbook book, int index)
        {
            _book = book;
            _index = index;
            Cells = new Cells(book.Book.GetSheetAt(index));
        }

        public string Name
        {
            get { return _book.Book.GetSheetName(_index); }
            set { _book.Book.SetSheetName(_index, value); }
        }

        /// <summary>Widens each column to its longest displayed text (a wide character counts twice).</summary>
        public void AutoFitColumns()
        {
            ISheet sheet = Cells.Sheet;
            DataFormatter formatter = new DataFormatter();
            Dictionary<int, int> widths = new Dictionary<int, int>();
            for (int r = sheet.FirstRowNum; r <= sheet.LastRowNum; r++)
            {
                IRow row = sheet.GetRow(r);
                if (row == null) continue;
                foreach (ICell cell in row.Cells)
                {
                    int len = 0;
                    foreach (char ch in formatter.FormatCellValue(cell)) len += ch > 0xFF ? 2 : 1;
                    int w;
                    if (!widths.TryGetValue(cell.ColumnIndex, out w) || len > w) widths[cell.ColumnIndex] = len;
                }
            }
            foreach (KeyValuePair<int, int> kv in widths)
            {
                // The width is set in 1/256 of a character, with two characters of padding and a
                // cap of 255. For example, a longest text of 4 wide characters counts as 8 and
                // gets 10*256 = 2560. Aspose's AutoFitColumns measures the text in its font rather
                // than counting characters.
                sheet.SetColumnWidth(kv.Key, Math.Min(255, kv.Value + 2) * 256);
            }
        }
    }
}
