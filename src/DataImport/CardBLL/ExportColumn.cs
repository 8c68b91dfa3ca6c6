using System.Data;

namespace DataImport.CardBLL
{
    /// <summary>
    /// One column of an ExcelExporter2 export: Caption is the header text, Name the DataTable
    /// column, ColDataType one of string, number, decimal, date, datetime, bool or icon.
    /// </summary>
    public class ExportColumn
    {
        public string ColDataType { get; set; } = "string";
        public int Index { get; set; }
        public string Align { get; set; }
        public string Caption { get; set; }
        public string Caption2 { get; set; }
        public string Name { get; set; }
        public string FormatString { get; set; }
        public bool Visible { get; set; } = true;
        public bool IsNullable { get; set; }
    }

    /// <summary>
    /// Layout of an ExcelExporter2 export: which header blocks are written and their text;
    /// TotalData null means no totals row.
    /// </summary>
    public class ExcelFormat
    {
        public bool AppendIndex { get; set; }
        public bool AppendTitle { get; set; }
        public bool AppendExportInfo { get; set; }
        public bool AppendQueryCondin { get; set; }
        public bool AppendDataHead { get; set; } = true;
        public string Title { get; set; }
        public string OperName { get; set; }
        public string QueryParamStr { get; set; }
        public DataTable TotalData { get; set; }
    }
}
