/*
 * Turns a DataTable plus column descriptions into an Aspose.Cells workbook held in the fbook
 * field, which GetStream or SaveFile then writes out as xlsx. ExcelStream reshapes the table with
 * GetPrintData, writes the column header through BuildSheetTitle_ext, and fills rows through
 * FillSheetData and ConvertData. It then adds an optional total row, alignment, borders and column
 * widths, and spreads rows over several sheets when pagination is on and they do not fit on one.
 * ExcelStream1 instead loads an existing workbook from a path and fills its rows by matching a
 * transId column against the table. ConvertData and FillSheetData share the mutable style field:
 * conversion can set formats and colours on it, and the fill step applies it to the cell and then
 * replaces it with a fresh style.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;
using System.Data;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Spreadsheet;
using DocumentFormat.OpenXml;

using System.Drawing;
using NPOI.XSSF.Streaming;
using NPOI.XSSF.UserModel;
using NPOI.XSSF;
using NPOI.HSSF.UserModel;
using NPOI.HSSF;
using NPOI.HSSF.Util;
using NPOI.SS.UserModel;
using NPOI.SS.Util;

using System.Diagnostics;
using DocumentFormat.OpenXml.Validation;
using System.Threading;

using Newtonsoft.Json;
using System.Windows.Forms;
using System.Web;
using Aspose.Cells;
using System.Data.OleDb;
using System.Runtime.InteropServices;

namespace DataImport.CardBLL
{
    /// <summary>
    /// Holds one workbook per instance, and both fill methods write into it; Dispose does not touch
    /// the workbook but forces a collection and trims the process working set.
    /// </summary>
    public class ExcelExporter2 : IDisposable
    {
        /// <summary>
        /// Excel's per-cell text limit of 32,767 characters; FillSheetData truncates text to at
        /// most this length only when called with cellLengthFlag set.
        /// </summary>
        const int _cellLength = 32767;

        
        /// <summary>
        /// Windows API import used by Dispose to shrink the process working set; it is called only
        /// when the runtime is not Mono.
        /// </summary>
        [DllImport("kernel32.dll", EntryPoint = "SetProcessWorkingSetSize")]
        public static extern int SetProcessWorkingSetSize(IntPtr process, int minSize, int maxSize);
 
        /// <summary>
        /// 显示进度
        /// </summary>
        /// <param name="msg"></param>
        public delegate void ShowExportDelegate(string msg);
        /// <summary>
        /// 消息处理
        /// </summary>
        public event ShowExportDelegate ShowExportEvent;

        /// <summary>
        /// Shared scratch style: ConvertData may put a number format, fill colour or alignment on
        /// it for the current cell, and FillSheetData applies it and then swaps in a new instance
        /// so settings do not carry over to the next cell. AppendTotalData and FillSheetStyle also
        /// read or change it.
        /// </summary>
        Aspose.Cells.Style style = new Aspose.Cells.Style();
        /// <summary>
        /// Workbook that every export writes into; ExcelStream fills and renames its first
        /// worksheet, while ExcelStream1 replaces it with a workbook loaded from disk.
        /// </summary>
        Aspose.Cells.Workbook fbook = new Aspose.Cells.Workbook();
        /// <summary>
        /// 返回Excel文件流
        /// </summary>
        /// <param name="outputStream"></param>
        public void GetStream(System.IO.Stream outputStream)
        {
            // Writes the current workbook as xlsx into the caller's stream; it should follow
            // ExcelStream or ExcelStream1, otherwise the output is the blank starting workbook.
            fbook.Save(outputStream, SaveFormat.Xlsx);
        }

        /// <summary>
        /// Saves the workbook to the given path, raising a progress message before and after; the
        /// format is fixed to xlsx whatever extension the name carries.
        /// </summary>
        public void SaveFile(string fliename)
        {
            ShowMessage("数据转换完成，正在保存到文件");
            fbook.Save(fliename, SaveFormat.Xlsx);
            ShowMessage("导出完成");
        }
     
        /// <summary>
        /// Mutates its inputs: cols may gain an index column, and GetPrintData prunes and reorders
        /// dt in place. SingleRows is the row count per sheet including header rows, and the
        /// default equals Excel's 1,048,576-row sheet size.
        /// </summary>
        public void ExcelStream(DataTable dt, List<ExportColumn> cols, ExcelFormat excelFormat, bool isPagination = false, long SingleRows = 1048576L, bool cellLengthFlag = false)
        {
            // The start time only feeds the elapsed-seconds line written to the console at the
            // end.
            DateTime stratTime = DateTime.Now;
            //序号列
            if (excelFormat.AppendIndex)
            {
                // The index column is found by its caption. An existing one is renamed to the
                // reserved name _index__ so GetPrintData fills it with 1-based row numbers.
                // Otherwise a new one is added with Index -1, so it sorts first in the DataTable.
                ExportColumn indexCol = cols.Find(c => c.Caption == "序号");
                if (indexCol == null)
                {
                    cols.Add(new ExportColumn()
                    {
                        ColDataType = "string",
                        Index = -1,
                        Align = "center",
                        Caption = "序号",
                        Caption2 = "",
                        Name = "_index__",
                        Visible = true
                    });
                }
                else
                {
                    indexCol.Name = "_index__";
                }
            }
            //去掉不要导出的列
            cols = cols.Where(a => a.Visible).ToList();

            // This check runs after the visibility filter, so a list in which nothing is visible
            // throws here before any sheet is touched.
            if (cols.Count < 1)
            {
                throw new Exception("无任何需要导出的数据");
            }
            //去掉重复列
            Dictionary<string, ExportColumn> dic = new Dictionary<string, ExportColumn>();
            // Keys by Name and keeps the first column seen, so a later column with the same Name
            // is dropped even if its caption differs; the dictionary's values become the column
            // list used from here on.
            cols.ForEach(a =>
            {
                if (!dic.ContainsKey(a.Name))
                {
                    dic.Add(a.Name, a);
                }
            });

            ShowMessage("开始导出数据，进度0%");

            // Reshapes dt to exactly the exported columns; FillSheetData still writes cells in
            // dictionary order, not in DataTable ordinal order.
            dt = GetPrintData(dt, dic.Values.ToList(), excelFormat.AppendIndex);

            //填充数据
            int curindex = BuildSheetTitle_ext(fbook.Worksheets[0].Cells, dic.Values.ToList(), excelFormat);
            string msg = "";

            // Pagination applies only when the rows do not fit below the header on one sheet.
            // Example: 2,500,000 rows, one header row and SingleRows 1,048,576 give 1,048,575 rows
            // per sheet and ceil(2.384) = 3 sheets.
            if (isPagination && dt.Rows.Count > SingleRows - curindex)
            {
                int sheetNum = (int)Math.Ceiling((double)dt.Rows.Count / (double)(SingleRows - curindex));
                int searchCountIndex = 0;
                for (int p = 0; p < sheetNum; p++)
                {
                    msg = string.Format("正在生成第{0}/{1}页数据", p + 1, sheetNum);
                    string sheetName = string.Format("{0}(第{1}页)", excelFormat.Title, (p + 1).ToString());
                    if (p > 0)
                    {
                        //多sheet
                        fbook.Worksheets.Add(sheetName);
                    }
                    else
                    {
                        // The first sheet already exists, so it is renamed rather than added; each
                        // later sheet is appended and ends up at index p.
                        fbook.Worksheets[p].Name = sheetName;
                    }
                    var cells = fbook.Worksheets[p].Cells;
                    // Clears the header written before the loop so the header is rebuilt the same
                    // way on every sheet.
                    cells.Clear();
                    curindex = BuildSheetTitle_ext(cells, dic.Values.ToList(), excelFormat);
                    // Rows for this sheet, with the last page capped to what remains; in the
                    // example, the third sheet gets 2,500,000 − 2,097,150 = 402,850 rows.
                    int curpage = (int)(SingleRows - curindex);
                    if (curpage > dt.Rows.Count - searchCountIndex)
                    {
                        curpage = dt.Rows.Count - searchCountIndex;
                    }
                    // searchCountIndex is the DataTable row where this sheet starts, and curindex
                    // is the sheet row where its data starts.
                    FillSheetData(cells, dt, dic, curindex, searchCountIndex, curpage, cellLengthFlag, msg);
                    int finalRowindex = curpage + curindex;
                    // The total row goes only on the last sheet, directly below its data, and it
                    // extends the bordered range by one row.
                    if (p == sheetNum - 1)
                    {
                        if (excelFormat.TotalData != null)
                        {
                            //追加合计行
                            AppendTotalData(cells, dic, excelFormat.TotalData, curindex, finalRowindex);
                            finalRowindex++;
                        }
                    }

                    // Aligns only this sheet's data rows, starting at curindex.
                    SetHorizontalAlignment(cells, cols, curindex, curpage);

                    // Border and font are applied from row 0 through the last data or total row,
                    // across as many columns as dt has after GetPrintData.
                    var range = cells.CreateRange(0, 0, finalRowindex, dt.Columns.Count);
                    Aspose.Cells.Style style = GetBorderStyle();
                    range.ApplyStyle(style, new Aspose.Cells.StyleFlag() { Borders = true, FontName = true });
                    fbook.Worksheets[p].AutoFitColumns();
                    // Advances by a full page; after the last page the value is not read again.
                    searchCountIndex += (int)(SingleRows - curindex);
                }
            }
            else
            {
                //单sheet
                msg = "正在导出数据";
                Aspose.Cells.Cells firstCells = fbook.Worksheets[0].Cells;
                fbook.Worksheets[0].Name = string.Format("{0}", excelFormat.Title);
                FillSheetData(firstCells, dt, dic, curindex, 0, dt.Rows.Count, cellLengthFlag, msg);
                // rowtotalNum counts the header plus data rows, plus one more when a total row is
                // written, and bounds the bordered range.
                int rowtotalNum = curindex + dt.Rows.Count;
                if (excelFormat.TotalData != null)
                {
                    //追加合计行
                    AppendTotalData(firstCells, dic, excelFormat.TotalData, curindex, curindex + dt.Rows.Count);
                    rowtotalNum++;
                }
                ShowMessage("数据转换完成，正在应用全局样式");
                // Alignment starts at the last header row and spans it plus every data row. With
                // one header row that is rows 0 through dt.Rows.Count; with the two-row grouped
                // header it starts at row 1.
                SetHorizontalAlignment(firstCells, cols, Math.Max(curindex - 1, 0), dt.Rows.Count + 1);

                Aspose.Cells.Style style1 = GetBorderStyle();
                firstCells.CreateRange(0, 0, rowtotalNum, dt.Columns.Count).ApplyStyle(style1, new Aspose.Cells.StyleFlag() { Borders = true, FontName = true });

                fbook.Worksheets[0].AutoFitColumns();
            }
            // Recalculates any formulas in the workbook before it is saved.
            fbook.CalculateFormula(true);
            Console.WriteLine("转换保存所花时间："+ (DateTime.Now - stratTime).TotalSeconds.ToString());
            
        }

        /// <summary>
        /// excel导出=dt和列名的方法
        /// </summary>
        /// <param name="dt">要导出的数据集</param>
        /// <param name="cols">dt对应的列名集合</param>
        /// <param name="filename">导出excel文件路径</param>
        public void ExcelStream1(DataTable dt, Dictionary<string, string> cols, string filename,
            bool isPagination = false, long SingleRows = 1048576L, bool cellLengthFlag = false)
        {
            // Loads the workbook at filename into fbook, discarding the current one, and writes dt
            // values into its first sheet. It does not save, so SaveFile or GetStream must follow.
            // cols maps each header text in row 0 to a DataTable column name.
            DateTime stratTime = DateTime.Now;
            fbook = new Aspose.Cells.Workbook(filename); //工作簿
           
            //打开模版的工作sheet
            var sheet0 = fbook.Worksheets[0].Cells;  //工作簿中第一个sheet

            //获取模版的首行列名
            var title = sheet0.GetRow(0);

            //遍历模版的 总行/列
            var lcell = sheet0.LastCell;
            // Column holding the id; it stays 0 when no header cell reads exactly transId.
            int findFirstRow = 0;
            for (int i = 0; i <= lcell.Column; i++)
            {
                if (title.GetCellOrNull(i).DisplayStringValue == "transId")//找到首行TransID
                {
                    findFirstRow = i;
                    break;
                }
            }
            // Each sheet row after the header is matched to the DataTable by its id; rows without
            // a match are left as they are, apart from their height.
            for (int i = 1; i < sheet0.Rows.Count; i++)
            {
               var row = sheet0.GetRow(i);
                sheet0.SetRowHeight(i, 20.0);
                // The id cell must hold an integer: a blank or non-numeric value makes
                // Convert.ToInt32 throw and stops the fill.
                int transId = Convert.ToInt32(row.GetCellOrNull(findFirstRow).DisplayStringValue);
                
                // The filter compares transId as text, e.g. transId='42', and only the first
                // matching row is used.
                DataRow[] TransIds = dt.Select("transId='" + transId.ToString()+"'");
                
                if (TransIds.Length !=0)
                {
                    //有对应的ID号，可以写入
                    //遍历生成行数据到excel
                    for (int j = 0; j <= lcell.Column; j++)
                    {
                        var stitile = title.GetCellOrNull(j);//获取表头单元格

                        string ss="";
                        // Every header cell text must be a key in cols, or the dictionary lookup
                        // throws KeyNotFoundException; the mapped name must also be a column of
                        // dt.
                        ss = cols[stitile.DisplayStringValue];
                        object odata = TransIds[0][ss];

                        // The id column itself is never rewritten.
                        if (ss != "transId")
                        {
                            // Values are written by DataTable column type so that numbers and
                            // dates stay typed in Excel. int goes through Int64 to double, double
                            // and decimal become double, and DateTime becomes a date. DBNull
                            // becomes an empty string, and everything else is written as text.
                            if (odata is DBNull)
                            {
                                row.GetCellOrNull(j).PutValue("");
                            }
                            else if (TransIds[0].Table.Columns[ss].DataType == typeof(int))
                            {
                                row.GetCellOrNull(j).PutValue((double)Convert.ToInt64(odata));
                            }
                            else if (TransIds[0].Table.Columns[ss].DataType == typeof(double))
                            {
                                row.GetCellOrNull(j).PutValue(Convert.ToDouble(odata));
                            }
                            else if (TransIds[0].Table.Columns[ss].DataType == typeof(decimal))
                            {
                                row.GetCellOrNull(j).PutValue(Convert.ToDouble(odata));
                            }
                            else if (TransIds[0].Table.Columns[ss].DataType == typeof(DateTime))
                            {
                                row.GetCellOrNull(j).PutValue(Convert.ToDateTime(odata));
                            }
                            else
                            {
                                row.GetCellOrNull(j).PutValue(Convert.ToString(odata));
                            }
                        }
                    }
                    // Brief pause when the sheet row index is a multiple of 10,000, checked only
                    // on rows that matched.
                    if (i % 10000 == 0)
                    {
                        Thread.Sleep(10);
                    }

                    Console.WriteLine("m ："+i.ToString());
                }
            
            }
        }

        /// <summary>
        /// Walks cols in list order, so sheet column k gets the alignment of cols[k]: decimal and
        /// number columns right, every other type left. Only the alignment flag is applied, which
        /// leaves borders and formats already set in place.
        /// </summary>
        private void SetHorizontalAlignment(Cells cells, List<ExportColumn> cols, int firstRowIndex, int totalRowNum)
        {
            int iCurIndex = 0;
            foreach (var item in cols)
            {
                if (item.ColDataType == "decimal" || item.ColDataType == "number")
                {
                    cells.CreateRange(firstRowIndex, iCurIndex, totalRowNum, 1)
                    .ApplyStyle(GetTextAlignRightStyle(), new StyleFlag()
                    {
                        HorizontalAlignment = true
                    });
                }
                else
                {
                    cells.CreateRange(firstRowIndex, iCurIndex, totalRowNum, 1)
                    .ApplyStyle(GetTextAlignLeftStyle(), new StyleFlag()
                    {
                        HorizontalAlignment = true
                    });
                }
                iCurIndex++;
            }
        }

        /// <summary>
        /// Each call creates a new style from the workbook, so callers can change it without
        /// affecting other cells.
        /// </summary>
        private Aspose.Cells.Style GetTextAlignLeftStyle()
        {
            var style = fbook.CreateStyle();
            style.HorizontalAlignment = TextAlignmentType.Left;
            return style;
        }
        private Aspose.Cells.Style GetTextAlignRightStyle()
        {
            var style = fbook.CreateStyle();
            style.HorizontalAlignment = TextAlignmentType.Right;

            return style;
        }
        private Aspose.Cells.Style GetTextAlignCenterStyle()
        {
            var style = fbook.CreateStyle();
            style.HorizontalAlignment = TextAlignmentType.Center;
            return style;
        }


        /// <summary>
        ///  填充标题数据
        /// </summary>
        /// <param name="cells"></param>
        /// <param name="cols"></param>
        /// <param name="excelFormat"></param>
        /// <returns>开始行索引</returns>
        private int BuildSheetTitle(Aspose.Cells.Cells cells, List<ExportColumn> cols, ExcelFormat excelFormat)
        {
            // Optional rows stack in a fixed order: title, export info, query condition, column
            // header. curindex ends at the first data row. AppendTitle, AppendExportInfo and
            // AppendQueryCondin merge fixed rows 0, 1 and 2, which line up with the rows they
            // write only when every earlier optional row is present.
            int curindex = 0;
            //填充标题行
            if (excelFormat.AppendTitle)
            {
                AppendTitle(cells, cols.Count, excelFormat.Title, ref curindex);
            }
            //填充导出信息行
            if (excelFormat.AppendExportInfo)
            {
                AppendExportInfo(cells, cols.Count, excelFormat.OperName, ref curindex);
            }
            //追加查询条件行
            if (excelFormat.AppendQueryCondin)
            {
                AppendQueryCondin(cells, cols.Count, excelFormat.QueryParamStr, ref curindex);
            }
            //追加列头
            if (excelFormat.AppendDataHead)
            {
                AppendSheetDataHead(cells, cols, ref curindex);
            }
            return curindex;
        }

        /// <summary>
        /// Header builder used by ExcelStream. It writes only the column header when AppendDataHead
        /// is set and returns 0 without it, 1 for a flat header and 2 for a grouped header.
        /// </summary>
        private int BuildSheetTitle_ext(Aspose.Cells.Cells cells, List<ExportColumn> cols, ExcelFormat excelFormat)
        {
            int curindex = 0;
   
            //追加列头
            if (excelFormat.AppendDataHead)
            {
                AppendSheetDataHead(cells, cols, ref curindex);
            }
            return curindex;
        }

        /// <summary>
        /// 追加标题行
        /// </summary>
        /// <param name="cells"></param>
        /// <param name="col"></param>
        /// <param name="titleContent"></param>
        /// <param name="rowindex"></param>
        private void AppendTitle(Aspose.Cells.Cells cells, int col, string titleContent, ref int rowindex)
        {
            // Merges the first row across all col columns and writes the title there in centred
            // 28-point text with a row height of 30; rowindex is expected to be 0.
            cells.Merge(0, 0, 1, col);
            Aspose.Cells.Style style = GetBorderStyle();
            style.HorizontalAlignment = TextAlignmentType.Center;
            style.VerticalAlignment = TextAlignmentType.Center;
            style.Font.Size = 28;
            cells[rowindex, 0].SetStyle(style);
            cells[rowindex, 0].PutValue(titleContent);
            cells.SetRowHeight(0, 30);
            rowindex++;
        }

        /// <summary>
        /// 追加导出信息行
        /// </summary>
        /// <param name="cells"></param>
        /// <param name="col"></param>
        /// <param name="rowindex"></param>
        public void AppendExportInfo(Aspose.Cells.Cells cells, int col, string operName, ref int rowindex)
        {
            // Merges row 1 across the columns and writes the current timestamp and operator name
            // at rowindex, which is then advanced.
            cells.Merge(1, 0, 1, col);
            Aspose.Cells.Style style = GetBorderStyle();
            style.HorizontalAlignment = TextAlignmentType.Left;
            style.VerticalAlignment = TextAlignmentType.Center;
            string titleContent = "导出日期:" + DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + "; 操作员:" + operName;
            cells[rowindex, 0].SetStyle(style);
            cells[rowindex, 0].PutValue(titleContent);
            rowindex++;
        }

        /// <summary>
        /// 追加查询条件行
        /// </summary>
        /// <param name="cells"></param>
        /// <param name="col"></param>
        /// <param name="content"></param>
        /// <param name="rowindex"></param>
        public void AppendQueryCondin(Aspose.Cells.Cells cells, int col, string content, ref int rowindex)
        {
            // Same pattern for the query condition text, merged on row 2.
            cells.Merge(2, 0, 1, col);
            Aspose.Cells.Style style = GetBorderStyle();
            style.HorizontalAlignment = TextAlignmentType.Left;
            style.VerticalAlignment = TextAlignmentType.Center;
            string titleContent = "查询条件：" + content;
            cells[rowindex, 0].SetStyle(style);
            cells[rowindex, 0].PutValue(titleContent);
            rowindex++;
        }

        /// <summary>
        /// 追加数据列头
        /// </summary>
        /// <param name="cells"></param>
        /// <param name="cols"></param>
        /// <param name="rowindex"></param>
        public void AppendSheetDataHead(Aspose.Cells.Cells cells, List<ExportColumn> cols, ref int rowindex)
        {
            //生成表头列
            Aspose.Cells.Style curStyle = GetBorderStyle();
            // One bold, centred, bordered style is shared by every header cell.
            curStyle.HorizontalAlignment = TextAlignmentType.Center;
            curStyle.VerticalAlignment = TextAlignmentType.Center;
            curStyle.Font.IsBold = true;
            //是否有分组列
            if (cols.Where(a => !string.IsNullOrWhiteSpace(a.Caption2)).Count() > 0)
            {
                // Grouped header: a column with a Caption2 puts it in a top row merged over the
                // consecutive run sharing it, with its own caption in the row below. A column
                // without one gets its caption merged over both rows. rowName marks where the
                // current run began, sheight ends equal to cols.Count, and flag records that the
                // last run still needs its merge.
                string Caption2 = string.Empty;
                int rowName = -1;
                int sheight = 0;
                bool flag = false;
                for (int j = 0; j < cols.Count; j++)
                {
                    ExportColumn colbaseinfo = cols[j];
                    // Example: A (no group), B and C (group G), D (no group). At B the group
                    // changes, G goes into the top row at column 1 and rowName becomes 1. At D the
                    // change merges the top row from column 1 over 3 − 1 = 2 columns, so G spans B
                    // and C.
                    if (!Caption2.Equals(colbaseinfo.Caption2))
                    {
                        if (!string.IsNullOrWhiteSpace(colbaseinfo.Caption2))
                        {
                            cells[rowindex, j].PutValue(colbaseinfo.Caption2);
                            cells[rowindex, j].SetStyle(curStyle);
                        }
                        if (rowName != -1)
                        {
                            cells.Merge(rowindex, rowName, 1, j - rowName, true);
                            flag = false;
                        }
                        if (!string.IsNullOrWhiteSpace(colbaseinfo.Caption2))
                        {
                            flag = true;
                        }
                        rowName = j;
                    }
                    if (string.IsNullOrWhiteSpace(colbaseinfo.Caption2))
                    {
                        cells.Merge(rowindex, j, 2, 1);
                        cells[rowindex, j].PutValue(colbaseinfo.Caption);
                        cells[rowindex, j].SetStyle(curStyle);
                        rowName = j;
                    }
                    else
                    {
                        cells[rowindex + 1, j].PutValue(colbaseinfo.Caption);
                        cells[rowindex + 1, j].SetStyle(curStyle);
                    }
                    sheight++;
                    Caption2 = colbaseinfo.Caption2;
                }
                // The last run is merged here because no later column closes it; sheight − rowName
                // is its width.
                if (flag)
                {
                    cells.Merge(rowindex, rowName, 1, sheight - rowName, true);
                }
                // Grouped headers take two rows and flat ones take one.
                rowindex = rowindex + 2;
            }
            else
            {
                for (int j = 0; j < cols.Count; j++)
                {
                    ExportColumn col = cols[j];
                    cells[rowindex, j].PutValue(col.Caption);
                    cells[rowindex, j].SetStyle(curStyle);
                }
                rowindex = rowindex + 1;
            }
        }

        /// <summary>
        /// 追加合计行
        /// </summary>
        /// <param name="cells"></param>
        /// <param name="cols"></param>
        /// <param name="TotalData"></param>
        /// <param name="startrow"></param>
        /// <param name="endrow"></param>
        private void AppendTotalData(Aspose.Cells.Cells cells, Dictionary<string, ExportColumn> cols, DataTable TotalData, int startrow, int endrow)
        {
            // Writes the first row of TotalData at sheet row endrow, which callers set to the row
            // directly after the data; an empty table writes nothing. The label goes in column 0
            // and is overwritten if the first exported column also has a total.
            if (TotalData.Rows.Count == 0)
            {
                return;
            }
            cells[endrow, 0].PutValue("合计");
            int ix = 0;
            DataRow dataRow = TotalData.Rows[0];
            // ix counts every exported column whether or not it has a total, which keeps each
            // value under its own column; only columns whose name TotalData contains get a value.
            foreach (KeyValuePair<string, ExportColumn> item in cols)
            {
                if (TotalData.Columns.Contains(item.Key))
                {
                    // Converted through ConvertData with the shared style field, which is then
                    // applied to the cell as it stands.
                    object data = ConvertData(dataRow[item.Key], item.Value, style);
                    cells[endrow, ix].PutValue(data);
                    cells[endrow, ix].SetStyle(style);
                }
                ix++;
            }
        }

        /// <summary>
        /// Turns a 1-based column number into Excel column letters through ASCII codes (64 + n): 1
        /// gives A and 26 gives Z. For 28, (28 − 1) / 26 = 1 gives A and 28 − 26 = 2 gives B, so
        /// AB; 52 gives AZ. Zero or negative returns an empty string, and the two-letter branch
        /// covers 27 to 702 (ZZ).
        /// </summary>
        private String NunberToChar(int number)
        {
            if (number <= 0)
            {
                return "";
            }
            ASCIIEncoding aSCIIEncoding = new ASCIIEncoding();
            if (number >= 1 && number <= 26)
            {
                int i = number + 64;
                byte[] shiout = new byte[] { (byte)i };
                return aSCIIEncoding.GetString(shiout);
            }
            else
            {
                int shi = (number - 1) / 26;
                int i = shi + 64;
                byte[] shiout = new byte[] { (byte)i };
                string shistr = aSCIIEncoding.GetString(shiout);
                i = number - shi * 26 + 64;
                byte[] geout = new byte[] { (byte)i };
                string gestr = aSCIIEncoding.GetString(geout);
                return shistr + gestr;
            }
        }

        /// <summary>
        /// Returns a new workbook style with thin borders on all four sides and a fixed font name;
        /// callers add alignment or font settings to their own copy.
        /// </summary>
        private Aspose.Cells.Style GetBorderStyle()
        {
            var style = fbook.CreateStyle();
            style.Borders[BorderType.TopBorder].LineStyle = CellBorderType.Thin;
            style.Borders[BorderType.LeftBorder].LineStyle = CellBorderType.Thin;
            style.Borders[BorderType.RightBorder].LineStyle = CellBorderType.Thin;
            style.Borders[BorderType.BottomBorder].LineStyle = CellBorderType.Thin;
            style.Font.Name = "宋体";
            return style;
        }

        /// <summary>
        /// 往单元格填充数据
        /// </summary>
        /// <param name="cell">excel单元格</param>
        /// <param name="dt">datatable数据</param>
        /// <param name="cols">要倒出的列，需要dt里面存在</param>
        /// <param name="indexrow">excel行索引</param>
        /// <param name="dataindex">datatable开始数据索引</param>
        /// <param name="totleData">要填充的数据行数</param>
        /// <param name="cellLengthFlag">excel单元格长度限制标签，默认32767</param>
        /// <param name="msg">进度表示消息</param>
        /// <param name="excleTitle">excel标题</param>
        private void FillSheetData(Aspose.Cells.Cells cell, DataTable dt, Dictionary<string, ExportColumn> cols, int indexrow, int dataindex, int totleData, bool cellLengthFlag = false, string msg = "", string excleTitle = "")
        {
            // Copies totleData DataTable rows starting at dataindex to sheet rows starting at
            // indexrow, one column per dictionary entry present in dt. Example: dataindex
            // 2,097,150, totleData 402,850 and indexrow 1 fill table rows 2,097,150 to 2,499,999
            // into sheet rows 1 to 402,850.
            for (int i = dataindex; i < dataindex + totleData; i++)
            {
                int colIndex = 0;
                //生成行数据
                foreach (KeyValuePair<string, ExportColumn> item in cols)
                {
                    if (dt.Columns.Contains(item.Key))
                    {
                        // ConvertData returns the typed value and may put a number format, fill
                        // colour or alignment on the shared style for this cell.
                        object data = ConvertData(dt.Rows[i][item.Key], item.Value, style);
                        //decimal为空时清空数据
                        if (item.Value.ColDataType == "decimal" && string.IsNullOrEmpty(dt.Rows[i][item.Key].ToString()))
                        {
                            data = "";
                        }

                        // Default mode writes every value with the prepared style, then replaces
                        // the style so the next cell starts clean.
                        if (!cellLengthFlag)
                        {
                            cell[indexrow, colIndex].PutValue(data);
                            cell[indexrow, colIndex].SetStyle(style);
                            //重置样式
                            style = new Aspose.Cells.Style();
                        }
                        else
                        {
                            // Length-limited mode truncates text at or above the limit. It first
                            // writes 32,767 characters; if PutValue throws, it halves the length
                            // (16,383, 8,191 and so on) and retries until one succeeds. The style
                            // is not applied to such cells.
                            if (data.ToString().Length >= _cellLength)
                            {
                                bool success = false;
                                int length = _cellLength;
                                while (!success)
                                {
                                    try
                                    {
                                        cell[indexrow, colIndex].PutValue(data.ToString().Substring(0, length));
                                        success = true;
                                    }
                                    catch
                                    {
                                        success = false;
                                        length = length / 2;
                                    }
                                }
                            }
                            else
                            {
                                // Below the limit, the prepared style is applied only to number
                                // and decimal columns whose format does not start with P. Other
                                // cells get the value alone, so icon colours are not shown in this
                                // mode.
                                if (item.Value.ColDataType == "number" || item.Value.ColDataType == "decimal")
                                {
                                    if (!string.IsNullOrEmpty(item.Value.FormatString))
                                    {
                                        if (item.Value.FormatString.ToUpper().First() != 'P')
                                        {
                                            cell[indexrow, colIndex].PutValue(data);
                                            cell[indexrow, colIndex].SetStyle(style);
                                        }
                                        else
                                        {
                                            cell[indexrow, colIndex].PutValue(data);
                                        }
                                    }
                                    else
                                    {
                                        cell[indexrow, colIndex].PutValue(data);
                                    }
                                }
                                else
                                {
                                    cell[indexrow, colIndex].PutValue(data);
                                }
                            }
                            //重置样式
                            style = new Aspose.Cells.Style();
                        }
                        colIndex++;
                    }
                }
                //每1000行暂停
                if (indexrow % 1000 == 0)
                {
                    // Pauses 10 ms whenever the sheet row is a multiple of 1,000.
                    Thread.Sleep(10);
                }
                if (indexrow % 100000 == 0)
                {
                    // Progress divides the sheet row by the table's end row, rounds to four places
                    // and shows a percentage with two decimals. For example, row 100,000 with
                    // dataindex 0 and totleData 400,000 gives 0.25, shown as 25.00.
                    string curper = (Math.Round((double)indexrow / (double)(dataindex + totleData), 4) * 100d).ToString("f2");
                    ShowMessage(msg + ",进度" + curper + "%");
                }
                indexrow++;
            }
            // Sent once per call, so a paginated export reports 100% once per sheet.
            ShowMessage(msg + ",进度100%");
        }

        /// <summary>
        /// 设置列样式
        /// </summary>
        /// <param name="cell"></param>
        /// <param name="cols"></param>
        /// <param name="indexrow"></param>
        /// <param name="totleData"></param>
        private void FillSheetStyle(Aspose.Cells.Cells cell, Dictionary<string, ExportColumn> cols, int indexrow, int totleData)
        {
            // Builds a format per column on the shared style field and applies it over totleData
            // rows from indexrow, with a StyleFlag that selects horizontal alignment. The field is
            // not reset inside the loop, so each column starts from the previous column's
            // settings.
            int colindex = 0;
            foreach (KeyValuePair<string, ExportColumn> item in cols)
            {
                string ColDataType = item.Value.ColDataType;
                switch (ColDataType)
                {
                    case "number":
                    case "decimal":
                        if (!string.IsNullOrEmpty(item.Value.FormatString))
                        {
                            // An F format takes the digit count after the letter, so F2 gives
                            // 0.00. A non-numeric rest makes int.Parse throw, and more than 10
                            // digits makes Substring throw.
                            if (item.Value.FormatString.First() == 'f' || item.Value.FormatString.First() == 'F')
                            {
                                int num = int.Parse(item.Value.FormatString.Substring(1));
                                style.Number = 1;
                                style.Custom = "0.0000000000".Substring(0, num + 2);
                            }
                            else if (item.Value.FormatString.First() == 'p' || item.Value.FormatString.First() == 'P')
                            {
                                // A P format strips every occurrence of its first letter, so P1
                                // gives 0.0; a rest that does not parse leaves the format
                                // unchanged.
                                string str = item.Value.FormatString.Replace(item.Value.FormatString.First().ToString(), "");
                                int num = 0;
                                if (int.TryParse(str, out num))
                                {
                                    style.Number = 1;
                                    style.Custom = "0.0000000000".Substring(0, num + 2);
                                }
                            }
                        }
                        break;
                    case "date":
                        style.Custom = "yyyy-MM-dd";
                        break;
                    case "datetime":
                        style.Custom = string.IsNullOrWhiteSpace(item.Value.FormatString) ? "yyyy-MM-dd HH:mm:ss" : item.Value.FormatString;
                        break;
                    case "icon":
                        style.Pattern = BackgroundType.Solid;
                        style.Font.IsBold = true;
                        style.HorizontalAlignment = TextAlignmentType.Center;
                        break;
                    default:
                        break;
                }
                cell.CreateRange(indexrow, colindex, totleData, 1).ApplyStyle(style, new StyleFlag() { HorizontalAlignment = true });
                colindex++;
            }
        }

        /// <summary>
        /// 根据数据格式将导出数据转换类型，使导出excel格式更标准
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private object ConvertData(object data, ExportColumn info, Aspose.Cells.Style style)
        {
            // Maps a raw value to what Excel should receive, based on ColDataType. Numbers become
            // decimals, dates and date-times become formatted strings, bool becomes one of two
            // fixed labels, icon text stays unchanged and anything else becomes trimmed text. A
            // null value gives an empty string, while DBNull goes through its type's branch.
            if (data == null) return "";
            string strData = "";
            switch (info.ColDataType)
            {
                case "number":
                case "decimal":
                    // A nullable numeric column with an empty value becomes an empty cell rather
                    // than a number.
                    if (info.IsNullable && BaseUtil.IsEmpty(data))
                    {
                        return "";
                    }

                    if (!string.IsNullOrEmpty(info.FormatString))
                    {
                        int num;
                        // An F format such as F3 sets the shared style's custom format to 0.000,
                        // the first 3 + 2 characters of 0.0000000000. The digit count must parse
                        // and be at most 10, or int.Parse or Substring throws.
                        if (info.FormatString.First() == 'f' || info.FormatString.First() == 'F')
                        {
                            num = int.Parse(info.FormatString.Substring(1));
                            style.Number = 1;
                            style.Custom = "0.0000000000".Substring(0, num + 2);
                            return BaseUtil.VarToDecimal(data);
                        }
                        else if (info.FormatString.First() == 'p' || info.FormatString.First() == 'P')
                        {
                            // For a P format the value is returned as a decimal and the style is
                            // left as it was.
                            string str = info.FormatString.Replace(info.FormatString.First().ToString(), "");
                            num = 0;
                            int.TryParse(str, out num);
                        }
                    }
                    return BaseUtil.VarToDecimal(data);

                case "date":
                    // Dates are returned as formatted text, so the cell holds a string rather than
                    // an Excel date; the column's FormatString overrides the default pattern, and
                    // an empty value gives an empty string.
                    if (BaseUtil.VarToStr(data) != "")
                    {
                        DateTime dt = BaseUtil.VarToDate(data);
                        strData = string.IsNullOrWhiteSpace(info.FormatString) ? dt.ToString("yyyy-MM-dd") : dt.ToString(info.FormatString);
                    }
                    return strData;
                case "datetime":
                    if (BaseUtil.VarToStr(data) != "")
                    {
                        DateTime dt = BaseUtil.VarToDate(data);
                        strData = string.IsNullOrWhiteSpace(info.FormatString) ? dt.ToString("yyyy-MM-dd HH:mm:ss") : dt.ToString(info.FormatString);
                    }
                    return strData;
                case "bool":
                    // Trims the text before the boolean test and returns one of two fixed labels.
                    return BaseUtil.VarToBool(data.ToString().Trim()) ? "是" : "否";
                case "icon":
                    // Three specific values each get a solid red, green or orange fill with bold
                    // centred text on the shared style; any other value leaves the style
                    // unchanged, and the text is returned as it is.
                    switch (data.ToString())
                    {
                        case "缺":
                            style.ForegroundColor = System.Drawing.Color.Red;
                            style.Pattern = BackgroundType.Solid;
                            style.Font.IsBold = true;
                            style.HorizontalAlignment = TextAlignmentType.Center;
                            break;
                        case "拣":
                            style.ForegroundColor = System.Drawing.Color.Green;
                            style.Pattern = BackgroundType.Solid;
                            style.Font.IsBold = true;
                            style.HorizontalAlignment = TextAlignmentType.Center;
                            break;
                        case "漏":
                            style.ForegroundColor = System.Drawing.Color.Orange;
                            style.Pattern = BackgroundType.Solid;
                            style.Font.IsBold = true;
                            style.HorizontalAlignment = TextAlignmentType.Center;
                            break;
                    }
                    return data.ToString();
                default:
                    return data.ToString().Trim();
            }
        }

        /// <summary>
        /// 获取打印数据
        /// </summary>
        /// <param name="dt">要导出的数据</param>
        /// <param name="cols">要导出的列</param>
        /// <param name="appendIndex">是否设置序号</param>
        /// <returns></returns>
        private DataTable GetPrintData(DataTable dt, List<ExportColumn> cols, bool appendIndex)
        {
            //去掉不要的列
            cols = cols.Where(a => a.Visible).OrderBy(a => a.Index).ToList();
            // Works on the caller's DataTable in place and returns it. _index__ is added as a
            // string column up front; the removal pass below drops it again unless a visible
            // column uses that name.
            if (!dt.Columns.Contains("_index__"))
            {
                dt.Columns.Add("_index__");
            }
            //删除多余的列
            for (int i = 0; i < dt.Columns.Count; i++)
            {
                // Removing a column shifts the later ones down, so i is stepped back to examine
                // the column that moved into this slot.
                if (cols.Where(a => dt.Columns[i].ColumnName == a.Name).Count() == 0)
                {
                    dt.Columns.Remove(dt.Columns[i]);
                    i--;
                }
            }
            //修改DT列位置使其与需要导出的列位置一致
            for (int i = 0; i < cols.Count; i++)
            {
                // Orders columns by Index: with Code at 1, Name at 2 and the index column at -1,
                // the table becomes _index__, Code, Name. A visible column missing from dt is
                // added at its place as an empty string column.
                if (dt.Columns.Contains(cols[i].Name))
                {
                    dt.Columns[cols[i].Name].SetOrdinal(i);
                }
                else
                {
                    DataColumn colData = new DataColumn(cols[i].Name, typeof(string));
                    dt.Columns.Add(colData);
                    colData.SetOrdinal(i);
                }
            }
            if (appendIndex)
            {
                //序号值设置
                for (int i = 0; i < dt.Rows.Count; i++)
                {
                    // Row numbers start at 1 and follow the DataTable's current row order.
                    dt.Rows[i]["_index__"] = i + 1;
                }
            }
            return dt;
        }

        /// <summary>
        /// 消息显示
        /// </summary>
        /// <param name="message"></param>
        private void ShowMessage(string message)
        {
            // Raises the progress event only when a handler is attached.
            if (ShowExportEvent != null)
                ShowExportEvent(message);
        }

        /// <summary>
        /// 释放资源
        /// </summary>
        public void Dispose()
        {
            // Forces a full collection before asking Windows to trim the working set, so freed
            // memory can be returned to the system. The Windows call does not exist under Mono.
            GC.Collect();
            if (Type.GetType("Mono.Runtime") == null)
                SetProcessWorkingSetSize(Process.GetCurrentProcess().Handle, -1, -1);
        }
    }
}
