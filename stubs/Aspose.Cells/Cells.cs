// Stand-in for Aspose.Cells (a paid library, not available): cell access, ranges and merges over an
// NPOI sheet.
using System;
using System.Collections.Generic;
using NPOI.SS.UserModel;
using NPOI.SS.Util;

namespace Aspose.Cells
{
    public class Cells
    {
        internal readonly ISheet Sheet;
        // Style of each cell that has one, keyed by (row, column); written to NPOI on Save.
        internal readonly Dictionary<long, Style> Styles = new Dictionary<long, Style>();

        internal Cells(ISheet sheet)
        {
            Sheet = sheet;
        }

        internal static long Key(int row, int column)
        {
            return ((long)row << 16) | (uint)column;
        }

        public Cell this[int row, int column]
        {
            get { return new Cell(this, row, column); }
        }

        public RowCollection Rows { get { return new RowCollection(Sheet); } }

        /// <summary>The last used row, with the highest used column of the sheet (both zero-based).</summary>
        public Cell LastCell
        {
            // On a sheet with no rows this stub still gives a cell at row 0, where Aspose.Cells
            // gives null.
            get
            {
                int maxCol = 0;
                for (int r = Sheet.FirstRowNum; r <= Sheet.LastRowNum; r++)
                {
                    IRow row = Sheet.GetRow(r);
                    if (row != null && row.LastCellNum > 0) maxCol = Math.Max(maxCol, row.LastCellNum - 1);
                }
                return new Cell(this, Math.Max(0, Sheet.LastRowNum), maxCol);
            }
        }

        public Row GetRow(int row)
        {
            return new Row(this, row);
        }

        public void Clear()
        {
            for (int r = Sheet.LastRowNum; r >= 0; r--)
            {
                IRow row = Sheet.GetRow(r);
                if (row != null) Sheet.RemoveRow(row);
            }
            for (int i = Sheet.NumMergedRegions - 1; i >= 0; i--) Sheet.RemoveMergedRegion(i);
            Styles.Clear();
        }

        public Range CreateRange(int firstRow, int firstColumn, int totalRows, int totalColumns)
        {
            return new Range(this, firstRow, firstColumn, totalRows, totalColumns);
        }

        public void Merge(int firstRow, int firstColumn, int totalRows, int totalColumns)
        {
            if (totalRows * totalColumns > 1)
            {
                Sheet.AddMergedRegion(new CellRangeAddress(firstRow, firstRow + totalRows - 1, firstColumn, firstColumn + totalColumns - 1));
            }
        }

        /// <summary>
        /// The mergeConflict argument is ignored in this stub, whereas Aspose.Cells uses it to
        /// decide how a merge that overlaps existing merged ranges is handled.
        /// </summary>
        public void Merge(int firstRow, int firstColumn, int totalRows, int totalColumns, bool mergeConflict)
        {
            Merge(firstRow, firstColumn, totalRows, totalColumns);
        }

        public void SetRowHeight(int row, double height)
        {
            IRow r = Sheet.GetRow(row) ?? Sheet.CreateRow(row);
            r.HeightInPoints = (float)height;
        }

        internal ICell GetOrCreate(int row, int column)
        {
            IRow r = Sheet.GetRow(row) ?? Sheet.CreateRow(row);
            return r.GetCell(column) ?? r.CreateCell(column);
        }

        internal void ApplyStyles(StyleWriter writer)
        {
            foreach (KeyValuePair<long, Style> kv in Styles)
            {
                GetOrCreate((int)(kv.Key >> 16), (int)(kv.Key & 0xFFFF)).CellStyle = writer.Get(kv.Value);
            }
        }
    }

    public class RowCollection
    {
        private readonly ISheet _sheet;

        internal RowCollection(ISheet sheet)
        {
            _sheet = sheet;
        }

        /// <summary>Number of rows up to the last one used.</summary>
        public int Count
        {
            get { return _sheet.PhysicalNumberOfRows == 0 ? 0 : _sheet.LastRowNum + 1; }
        }
    }

    public class Row
    {
        private readonly Cells _cells;
        private readonly int _row;

        internal Row(Cells cells, int row)
        {
            _cells = cells;
            _row = row;
        }

        public Cell GetCellOrNull(int column)
        {
            IRow r = _cells.Sheet.GetRow(_row);
            return r == null || r.GetCell(column) == null ? null : new Cell(_cells, _row, column);
        }
    }

    public class Cell
    {
        private readonly Cells _cells;
        public int Row { get; }
        public int Column { get; }

        internal Cell(Cells cells, int row, int column)
        {
            _cells = cells;
            Row = row;
            Column = column;
        }

        public string DisplayStringValue
        {
            get
            {
                IRow r = _cells.Sheet.GetRow(Row);
                ICell c = r == null ? null : r.GetCell(Column);
                return c == null ? "" : new DataFormatter().FormatCellValue(c);
            }
        }

        public void PutValue(string value)
        {
            _cells.GetOrCreate(Row, Column).SetCellValue(value);
        }

        public void PutValue(double value)
        {
            _cells.GetOrCreate(Row, Column).SetCellValue(value);
        }

        public void PutValue(DateTime value)
        {
            _cells.GetOrCreate(Row, Column).SetCellValue(value);
        }

        /// <summary>Numbers go in as numbers, dates as dates, anything else as its text.</summary>
        public void PutValue(object value)
        {
            if (value == null || value is DBNull) PutValue("");
            else if (value is DateTime) PutValue((DateTime)value);
            else if (value is int || value is long || value is short || value is double || value is float || value is decimal)
                PutValue(Convert.ToDouble(value));
            else if (value is bool) _cells.GetOrCreate(Row, Column).SetCellValue((bool)value);
            else PutValue(value.ToString());
        }

        public void SetStyle(Style style)
        {
            _cells.GetOrCreate(Row, Column);
            _cells.Styles[Cells.Key(Row, Column)] = style.Clone();
        }

        internal Style GetStyle()
        {
            Style s;
            return _cells.Styles.TryGetValue(Cells.Key(Row, Column), out s) ? s : new Style();
        }
    }

    /// <summary>
    /// Only these three parts of a style can be chosen here, whereas Aspose.Cells' StyleFlag has a
    /// flag for each part of a style, such as font size, number format and shading.
    /// </summary>
    public class StyleFlag
    {
        public bool Borders { get; set; }
        public bool FontName { get; set; }
        public bool HorizontalAlignment { get; set; }
    }

    public class Range
    {
        private readonly Cells _cells;
        private readonly int _row, _column, _rows, _columns;

        internal Range(Cells cells, int firstRow, int firstColumn, int totalRows, int totalColumns)
        {
            _cells = cells;
            _row = firstRow;
            _column = firstColumn;
            _rows = totalRows;
            _columns = totalColumns;
        }

        /// <summary>Copies only the parts of the style that the flag names onto every cell of the range.</summary>
        public void ApplyStyle(Style style, StyleFlag flag)
        {
            for (int r = _row; r < _row + _rows; r++)
            {
                for (int c = _column; c < _column + _columns; c++)
                {
                    Cell cell = _cells[r, c];
                    Style s = cell.GetStyle().Clone();
                    if (flag.Borders)
                    {
                        foreach (BorderType b in Enum.GetValues(typeof(BorderType))) s.Borders[b].LineStyle = style.Borders[b].LineStyle;
                    }
                    if (flag.FontName) s.Font.Name = style.Font.Name;
                    if (flag.HorizontalAlignment) s.HorizontalAlignment = style.HorizontalAlignment;
                    cell.SetStyle(s);
                }
            }
        }
    }
}
