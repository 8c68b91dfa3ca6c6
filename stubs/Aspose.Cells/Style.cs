// Stand-in for Aspose.Cells (a paid library, not available): a cell style as plain data, turned
// into NPOI cell styles (one per distinct look) when the workbook is saved.
using System.Collections.Generic;
using NPOI.SS.UserModel;
using NPOI.XSSF.UserModel;

namespace Aspose.Cells
{
    public class Font
    {
        public string Name { get; set; }
        public double Size { get; set; }
        public bool IsBold { get; set; }
    }

    public class Border
    {
        public CellBorderType LineStyle { get; set; }
    }

    public class BorderCollection
    {
        private readonly Dictionary<BorderType, Border> _borders = new Dictionary<BorderType, Border>();

        public Border this[BorderType type]
        {
            get
            {
                Border b;
                if (!_borders.TryGetValue(type, out b)) _borders[type] = b = new Border();
                return b;
            }
        }
    }

    public class Style
    {
        public TextAlignmentType HorizontalAlignment { get; set; }
        public TextAlignmentType VerticalAlignment { get; set; }
        public Font Font { get; private set; } = new Font();
        public BorderCollection Borders { get; private set; } = new BorderCollection();
        /// <summary>Built-in number format index (1 = "0").</summary>
        public int Number { get; set; }
        /// <summary>Custom number format; wins over Number when set.</summary>
        public string Custom { get; set; }
        public BackgroundType Pattern { get; set; }
        public System.Drawing.Color ForegroundColor { get; set; }

        internal Style Clone()
        {
            Style s = (Style)MemberwiseClone();
            s.Font = new Font { Name = Font.Name, Size = Font.Size, IsBold = Font.IsBold };
            s.Borders = new BorderCollection();
            foreach (BorderType b in System.Enum.GetValues(typeof(BorderType))) s.Borders[b].LineStyle = Borders[b].LineStyle;
            return s;
        }

        internal string Signature()
        {
            return string.Join("|", HorizontalAlignment, VerticalAlignment, Font.Name, Font.Size, Font.IsBold,
                Borders[BorderType.TopBorder].LineStyle, Borders[BorderType.LeftBorder].LineStyle,
                Borders[BorderType.RightBorder].LineStyle, Borders[BorderType.BottomBorder].LineStyle,
                Number, Custom, Pattern, ForegroundColor.ToArgb());
        }
    }

    internal class StyleWriter
    {
        private readonly XSSFWorkbook _book;
        private readonly Dictionary<string, ICellStyle> _made = new Dictionary<string, ICellStyle>();

        internal StyleWriter(XSSFWorkbook book)
        {
            _book = book;
        }

        private static HorizontalAlignment ToNpoiHorizontal(TextAlignmentType t)
        {
            switch (t)
            {
                case TextAlignmentType.Left: return NPOI.SS.UserModel.HorizontalAlignment.Left;
                case TextAlignmentType.Center: return NPOI.SS.UserModel.HorizontalAlignment.Center;
                case TextAlignmentType.Right: return NPOI.SS.UserModel.HorizontalAlignment.Right;
                default: return NPOI.SS.UserModel.HorizontalAlignment.General;
            }
        }

        private static VerticalAlignment ToNpoiVertical(TextAlignmentType t)
        {
            switch (t)
            {
                case TextAlignmentType.Left: return NPOI.SS.UserModel.VerticalAlignment.Top;
                case TextAlignmentType.Center: return NPOI.SS.UserModel.VerticalAlignment.Center;
                default: return NPOI.SS.UserModel.VerticalAlignment.Bottom;
            }
        }

        private static BorderStyle ToNpoiBorder(CellBorderType t)
        {
            // Only CellBorderType.Thin is drawn in this stub and every other value gives no
            // border, whereas Aspose.Cells draws each of its border types.
            return t == CellBorderType.Thin ? BorderStyle.Thin : BorderStyle.None;
        }

        internal ICellStyle Get(Style s)
        {
            string sig = s.Signature();
            ICellStyle cs;
            if (_made.TryGetValue(sig, out cs)) return cs;
            XSSFCellStyle x = (XSSFCellStyle)_book.CreateCellStyle();
            x.Alignment = ToNpoiHorizontal(s.HorizontalAlignment);
            x.VerticalAlignment = ToNpoiVertical(s.VerticalAlignment);
            x.BorderTop = ToNpoiBorder(s.Borders[BorderType.TopBorder].LineStyle);
            x.BorderLeft = ToNpoiBorder(s.Borders[BorderType.LeftBorder].LineStyle);
            x.BorderRight = ToNpoiBorder(s.Borders[BorderType.RightBorder].LineStyle);
            x.BorderBottom = ToNpoiBorder(s.Borders[BorderType.BottomBorder].LineStyle);
            if (!string.IsNullOrEmpty(s.Custom)) x.DataFormat = _book.CreateDataFormat().GetFormat(s.Custom);
            else if (s.Number != 0) x.DataFormat = (short)s.Number;
            // Only a solid background is written here and any other BackgroundType leaves the cell
            // unfilled, whereas Aspose.Cells draws the chosen pattern.
            if (s.Pattern == BackgroundType.Solid)
            {
                System.Drawing.Color c = s.ForegroundColor;
                x.SetFillForegroundColor(new XSSFColor(new byte[] { c.R, c.G, c.B }));
                x.FillPattern = FillPattern.SolidForeground;
            }
            if (s.Font.Name != null || s.Font.Size > 0 || s.Font.IsBold)
            {
                IFont f = _book.CreateFont();
                if (s.Font.Name != null) f.FontName = s.Font.Name;
                if (s.Font.Size > 0) f.FontHeightInPoints = s.Font.Size;
                f.IsBold = s.Font.IsBold;
                x.SetFont(f);
            }
            _made[sig] = x;
            return x;
        }
    }
}
