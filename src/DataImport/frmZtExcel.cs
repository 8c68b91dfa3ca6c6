/*
 * Converts one archive between a tab-separated txt file and an xlsx file, or rebuilds a txt file
 * from the failed records in a JSON reply file, while keeping its own window out of sight. The
 * constructor splits its argument into a mode (_type) and an archive kind (_oper). Loading the
 * form runs OpenInit, which picks both file paths from _oper and fills the shared table dt_temp
 * according to the mode. It then writes dt_temp out as Excel for export and cleanexcel, or as txt
 * for every other mode. The outcome goes back through the inherited Returns, "1" on success or an
 * error text, followed by FunOk or FunCan.
 */
using System;
using System.Data;
using System.IO;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Drawing;
using System.Windows.Forms;
using DataImport.CardBLL;
using NPOI.HSSF.Util;
namespace DataImport
{
    public partial class frmZtExcel : ImportParentForm
    {
        #region 变量
        /// <summary>
        /// Mode taken from the text before the first "|": OpenInit acts on export, cleanexcel,
        /// import, changetxt and cleantxt.
        /// </summary>
        public string _type = "";
        /// <summary>
        /// Archive kind taken from the text after the first "|"; OpenInit compares it
        /// case-sensitively, and GetFailData and the Excel import receive it in lower case.
        /// </summary>
        public string _oper = "";
        /// <summary>
        /// Set by OpenInit from _oper. It is the source file for export and cleanexcel and the
        /// target file for the other modes.
        /// </summary>
        public string txtfile = "";
        /// <summary>
        /// Set by OpenInit from _oper. It is the target file for export and cleanexcel and the
        /// source file for import.
        /// </summary>
        public string xlsfile = "";
        /// <summary>
        /// Table shared between the loading step and the saving step of OpenInit; SaveToExcle and
        /// SaveToTxt both write this field, so it must be filled first.
        /// </summary>
        public DataTable dt_temp;
        #endregion
        #region 初始方法
        /// <summary>
        /// Leaves _type and _oper empty, so OpenInit matches no path and no mode when this
        /// constructor is used.
        /// </summary>
        public frmZtExcel()
        {
            InitializeComponent();
            // Places the form at the coordinates kept in DataImportParm.
            this.Location = new Point(DataImportParm.FromPositionX, DataImportParm.FromPositionY);
        }
        /// <summary>
        /// Expects "mode|kind". Without a "|", both fields stay empty.
        /// </summary>
        public frmZtExcel(string oper)
        {
            InitializeComponent();
            if ((oper).Contains("|"))
            {
                // Takes everything before the first "|", e.g. "export|Item" gives "export".
                _type = oper.Substring(0, oper.IndexOf("|"));
                // Takes everything after the first "|" to the end, e.g. "export|Item" gives
                // "Item"; any later "|" characters stay in _oper.
                _oper = oper.Substring(oper.IndexOf("|") + 1, oper.Length - oper.IndexOf("|") - 1);
            }
            this.Location = new Point(DataImportParm.FromPositionX, DataImportParm.FromPositionY);

        }
        #endregion
        #region 打开时初始化信息数据
        /// <summary>
        /// 打开时初始化信息数据
        /// </summary>
        public void OpenInit()
        {
            // Result of the save step; only the value 1 is treated as success further down.
            int iCount = 0;

            #region 匹配路径
            // An _oper that matches none of these branches leaves txtfile and xlsfile as they
            // were, which is "" for a new form.
            if (_oper == "CardCls")
            {
                txtfile = DataImportParm.TxtPath + @"\会员卡类别档案.txt";
                xlsfile = DataImportParm.ExcelCheckPath + @"\会员卡类别档案.xlsx";
            }
            else if (_oper == "CardInfo")
            {
                txtfile = DataImportParm.TxtPath + @"\会员信息档案.txt";
                xlsfile = DataImportParm.ExcelCheckPath + @"\会员信息档案.xlsx";
            }
            else if (_oper == "CardType")
            {
                txtfile = DataImportParm.TxtPath + @"\卡类型档案.txt";
                xlsfile = DataImportParm.ExcelCheckPath + @"\卡类型档案.xlsx";
            }
            else if (_oper == "ItemCls")
            {
                txtfile = DataImportParm.TxtPath + @"\类别档案.txt";
                xlsfile = DataImportParm.ExcelCheckPath + @"\类别档案.xlsx";
            }
            else if (_oper == "Sup")
            {
                txtfile = DataImportParm.TxtPath + @"\供应商档案.txt";
                xlsfile = DataImportParm.ExcelCheckPath + @"\供应商档案.xlsx";
            }
            else if (_oper == "Item")//商品主档
            {
                txtfile = DataImportParm.TxtPath + @"\商品档案.txt";
                xlsfile = DataImportParm.ExcelCheckPath + @"\商品档案.xlsx";
            }
            else if (_oper == "Cler")
            {
                txtfile = DataImportParm.TxtPath + @"\营业员档案.txt";
                xlsfile = DataImportParm.ExcelCheckPath + @"\营业员档案.xlsx";

            }
            else if (_oper == "SupRegion")
            {
                txtfile = DataImportParm.TxtPath + @"\供应商区域档案.txt";
                xlsfile = DataImportParm.ExcelCheckPath + @"\供应商区域档案.xlsx";

            }
            else if (_oper == "CustRegion")
            {
                txtfile = DataImportParm.TxtPath + @"\客户区域档案.txt";
                xlsfile = DataImportParm.ExcelCheckPath + @"\客户区域档案.xlsx";
            }
            else if (_oper == "Unit")
            {
                txtfile = DataImportParm.TxtPath + @"\单位档案.txt";
                xlsfile = DataImportParm.ExcelCheckPath + @"\单位档案.xlsx";

            }
            else if (_oper == "ItemBand")
            {
                txtfile = DataImportParm.TxtPath + @"\品牌档案.txt";
                xlsfile = DataImportParm.ExcelCheckPath + @"\品牌档案.xlsx";

            }
            else if (_oper == "ItemUnit")
            {
                txtfile = DataImportParm.TxtPath + @"\多包装档案.txt";
                xlsfile = DataImportParm.ExcelCheckPath + @"\多包装档案.xlsx";

            }
            else if (_oper == "ItemBar")
            {
                txtfile = DataImportParm.TxtPath + @"\副条码档案.txt";
                xlsfile = DataImportParm.ExcelCheckPath + @"\副条码档案.xlsx";

            }
            else if (_oper == "ItemSup")
            {
                // Per-branch archives (ItemSup, ItemPrice, ItemBranchRange, ItemBranchSupPrice,
                // Stock) append DataImportParm.branch_no to the file name just before the
                // extension, so each branch reads and writes its own pair of files.
                txtfile = DataImportParm.TxtPath + @"\供货资格档案" +
                DataImportParm.branch_no + ".txt";
                xlsfile = DataImportParm.ExcelCheckPath + @"\供货资格档案" +
                DataImportParm.branch_no + ".xlsx";

            }
            else if (_oper == "ItemPrice")
            {
                txtfile = DataImportParm.TxtPath + @"\门店价格档案" +
                 DataImportParm.branch_no + ".txt";
                xlsfile = DataImportParm.ExcelCheckPath + @"\门店价格档案" +
                 DataImportParm.branch_no + ".xlsx";
            }
            else if (_oper == "Cust")
            {
                txtfile = DataImportParm.TxtPath + @"\客户档案.txt";
                xlsfile = DataImportParm.ExcelCheckPath + @"\客户档案.xlsx";
            }
            else if (_oper == "ItemDept")
            {
                txtfile = DataImportParm.TxtPath + @"\部门档案.txt";
                xlsfile = DataImportParm.ExcelCheckPath + @"\部门档案.xlsx";
            }
            else if (_oper == "ItemBranchRange")
            {
                txtfile = DataImportParm.TxtPath + @"\经营范围档案" +
                 DataImportParm.branch_no + ".txt";
                xlsfile = DataImportParm.ExcelCheckPath + @"\经营范围档案" +
                 DataImportParm.branch_no + ".xlsx";
            }
            else if (_oper == "ItemBranchSupPrice")
            {
                txtfile = DataImportParm.TxtPath + @"\门店供应商进价档案" +
                DataImportParm.branch_no + ".txt";
                xlsfile = DataImportParm.ExcelCheckPath + @"\门店供应商进价档案" +
                 DataImportParm.branch_no + ".xlsx";
            }
            else if (_oper == "Branch")
            {
                txtfile = DataImportParm.TxtPath + @"\机构信息.txt";
                xlsfile = DataImportParm.ExcelCheckPath + @"\机构信息.xlsx";
            }
            else if (_oper == "Combe")
            {
                txtfile = DataImportParm.TxtPath + @"\组合商品关系.txt";
                xlsfile = DataImportParm.ExcelCheckPath + @"\组合商品关系.xlsx";
            }
            else if (_oper == "Split")
            {
                txtfile = DataImportParm.TxtPath + @"\拆分商品关系.txt";
                xlsfile = DataImportParm.ExcelCheckPath + @"\拆分商品关系.xlsx";
            }
            else if (_oper == "Stock")
            {
                txtfile = DataImportParm.TxtPath + @"\商品库存" +
                 DataImportParm.branch_no + ".txt";
                xlsfile = DataImportParm.ExcelCheckPath + @"\商品库存" +
                 DataImportParm.branch_no +".xlsx";
            }
            else if (_oper == "SysSetting")
            {
                txtfile = DataImportParm.TxtPath + @"\系统参数.txt";
                xlsfile = DataImportParm.ExcelCheckPath + @"\系统参数.xlsx";
            }
            #endregion
            #region 判断导入或导出的属性
            // The form is hidden, made fully transparent and minimized before any work starts, so
            // nothing is shown while the files are processed.
            this.Hide();
            //透明度 
            this.Opacity = 0;
            //最小化
            this.WindowState = FormWindowState.Minimized;
            // Export and cleanexcel both read the generated txt file and add the two bookkeeping
            // columns in front before it goes to Excel.
            if (_type == "export" || _type == "cleanexcel")
            {
                ImportLog.LogInfo(_oper + "开始读取txt数据");
                dt_temp = GetTxtTable(txtfile);
                ImportLog.LogInfo(_oper + "读取txt数据行数:" + dt_temp.Rows.Count.ToString());
                // transId exists already when GetTxtTable renamed a serialNo or id header;
                // otherwise rows are numbered from 1, e.g. three rows get "1", "2", "3".
                if (!dt_temp.Columns.Contains("transId"))
                {
                    dt_temp.Columns.Add("transId", typeof(string));
                    dt_temp.Columns["transId"].SetOrdinal(0);
                    for (int i = 0; i < dt_temp.Rows.Count; i++)
                    {
                        dt_temp.Rows[i]["transId"] = (i + 1).ToString();
                    }
                }
                // failMsg is placed second, right after transId, and is left empty for every row.
                if (!dt_temp.Columns.Contains("failMsg"))
                {
                    dt_temp.Columns.Add("failMsg", typeof(string));
                    dt_temp.Columns["failMsg"].SetOrdinal(1);
                }
            }
            else if (_type == "import")
            {
                ImportLog.LogInfo(_oper + "开始读取excel数据");
                // The Excel reader is given the lower-case kind, e.g. "ItemPrice" becomes
                // "itemprice", together with the xlsx path chosen above.
                dt_temp = CardDao.AsposeImportExcel_Item(_oper.ToLower(), xlsfile);
            }
            else if (_type == "changetxt" || _type == "cleantxt")
            {
                // Rebuilds the table from the JSON reply file rather than from a spreadsheet.
                dt_temp = GetFailData(_oper.ToLower());
            }
            // Any other _type leaves dt_temp unassigned on a new form; the exception from this
            // access then reaches the catch in frmZtExcel_Load.
            ImportLog.LogInfo(_oper + "窗口读取档案数据行数:" + dt_temp.Rows.Count.ToString());
            if (_type == "export" || _type=="cleanexcel")
            {
                // Returns is given the failure text before the outcome is known, and it is
                // replaced by "1" only when the save reports exactly 1.
                iCount = SaveToExcle();
                Returns = "生成Excel文件失败！请查看日志=》" + DataImportParm.RunPath + "\\ImportData_log";
            }
            else
            {
                // All modes except export and cleanexcel end by writing dt_temp to txtfile,
                // including import, which turns the spreadsheet back into text.
                iCount = SaveToTxt();
                Returns = "生成txt文件失败！请查看日志=》" + DataImportParm.RunPath + "\\ImportData_log";
            }

            // Any result other than 1, such as 0 or a negative value, goes to the failure branch
            // and keeps the message set above.
            if (iCount == 1)
            {
                // The success log names xlsfile only when _type is export; for every other mode it
                // names txtfile.
                string file = _type == "export" ? xlsfile : txtfile;
                ImportLog.LogInfo("生成" + file + "成功！");
                Returns = "1";
                // Returns must be "1" before FunOk is called, so the closing handler and the
                // caller see success.
                FunOk();
            }
            else
            {
                ImportLog.LogInfo(Returns);
                // The logged text is the failure message chosen by the save step above.
                FunCan();
            }
            #endregion

        }
        #endregion
        #region 从文本文件中读取数据（导出功能中，读取txt（生成的））
        /// <summary>
        /// 导出功能中，读取txt（生成的）
        /// </summary>
        /// <returns></returns>
        public DataTable GetTxtTable(string _file)
        {
            // Every column added here is a string column, because Columns.Add is given only a
            // name.
            DataTable table = new DataTable();

            // Reads with the system's default ANSI code page, so the txt file must have been
            // written in that encoding.
            using (StreamReader sr = new StreamReader(_file, System.Text.Encoding.Default))
            {
                // The first line holds the tab-separated headers. An empty file makes ReadLine
                // return null, so Split then throws.
                string[] headerRows = sr.ReadLine().Split('\t');
                foreach (string headerItem in headerRows)
                {
                    // serialNo always becomes transId. For Branch, CardCls, CardInfo, CardType and
                    // SysSetting an id header does too. Two headers mapped to transId would be
                    // rejected as a duplicate name by Columns.Add.
                    if (headerItem == "serialNo" || ((_oper == "Branch" || _oper == "CardCls" || _oper == "CardInfo" || _oper == "CardType" || _oper =="SysSetting") && headerItem =="id"))
                    {
                        table.Columns.Add("transId");
                    }
                    else
                    {
                        table.Columns.Add(headerItem);
                    }
                }

                string text;
                // Each later line becomes one row, with fields matched to columns by position.
                while ((text = sr.ReadLine()) != null)
                {
                    DataRow dr = table.NewRow();
                    string[] bodyRow = text.Split('\t');
                    // A line with fewer fields than headers leaves the remaining cells DBNull; a
                    // line with more fields makes the indexer throw.
                    for (int i = 0; i < bodyRow.Length; i++)
                    {
                        dr[i] = bodyRow[i];
                    }
                    table.Rows.Add(dr);
                }
            }
            return table;
        }
        #endregion
        #region 保存数据到excel（导出功能中用）
        /// <summary>
        /// 保存数据到excel
        /// </summary>
        /// <returns></returns>
        public Int32 SaveToExcle()
        {
            string path = "";
            // The path passed back through out is discarded; only the returned count matters to
            // OpenInit.
            return CardDao.AsposeExportExcel(_oper, dt_temp, xlsfile, out path);
        }
        #endregion
        #region 保存数据到文本TXT（导入功能中用）
        /// <summary>
        /// 保存数据到文本TXT（导入功能中用）
        /// </summary>
        /// <returns></returns>
        public Int32 SaveToTxt()
        {
            // The returned value is compared with 1 in OpenInit to decide success.
            return CardDao.ExportTxtFile(dt_temp, txtfile);
        }
        #endregion
        #region 根据结构创建Datagridview
        /// <summary>
        /// 根据结构创建Datagridview
        /// </summary>
        /// <param name="dt"></param>
        /// <param name="type"></param>
        public void CreateDataGridView(DataTable dt, string type)
        {
            // Clearing first keeps repeated calls from appending a second set of columns.
            dvg_report.Columns.Clear();
            foreach (DataColumn column in dt.Columns)
            {
                string name;
                //导出时添加dataGrid的列
                if (_type == "export")
                {
                    if (type == "CardCls")
                    {
                        // The dictionaries map display name (key) to column name (value), so the
                        // key whose value equals this column becomes the header. A column with no
                        // matching value makes [0] throw, and the first match wins if several
                        // entries share a value.
                        var item = CardDao.CardClsDictionary.Where(q => q.Value.Equals(column.ColumnName)).ToList()[0];
                        name = item.Key;
                    }
                    else if (type == "CardInfo")
                    {
                        var item = CardDao.CardInfoDictionary.Where(q => q.Value.Equals(column.ColumnName)).ToList()[0];
                        name = item.Key;
                    }
                    else if (type == "CardType")
                    {
                        var item = CardDao.CardTypeDictionary.Where(q => q.Value.Equals(column.ColumnName)).ToList()[0];
                        name = item.Key;
                    }
                    else if (type == "ItemCls")
                    {
                        var item = CardDao.ItemClsDictionary.Where(q => q.Value.Equals(column.ColumnName)).ToList()[0];
                        name = item.Key;
                    }
                    else if (type == "ItemBand")
                    {
                        var item = CardDao.ItemBrandDictionary.Where(q => q.Value.Equals(column.ColumnName)).ToList()[0];
                        name = item.Key;
                    }
                    else if (type == "Cler")
                    {
                        var item = CardDao.ClerDictionary.Where(q => q.Value.Equals(column.ColumnName)).ToList()[0];
                        name = item.Key;
                    }

                    else if (type == "SupRegion")
                    {
                        var item = CardDao.SupRegionDictionary.Where(q => q.Value.Equals(column.ColumnName)).ToList()[0];
                        name = item.Key;
                    }
                    else if (type == "Sup")
                    {
                        var item = CardDao.SupDictionary.Where(q => q.Value.Equals(column.ColumnName)).ToList()[0];
                        name = item.Key;
                    }
                    else if (type == "CustRegion")
                    {
                        var item = CardDao.CustRegionDictionary.Where(q => q.Value.Equals(column.ColumnName)).ToList()[0];
                        name = item.Key;
                    }
                    else if (type == "Cust")
                    {
                        var item = CardDao.CustDictionary.Where(q => q.Value.Equals(column.ColumnName)).ToList()[0];
                        name = item.Key;
                    }

                    else if (type == "Unit")
                    {
                        var item = CardDao.UnitDictionary.Where(q => q.Value.Equals(column.ColumnName)).ToList()[0];
                        name = item.Key;
                    }
                    else if (type == "ItemDept")
                    {
                        var item = CardDao.ItemDeptDictionary.Where(q => q.Value.Equals(column.ColumnName)).ToList()[0];
                        name = item.Key;
                    }

                    else if (type == "Item")
                    {
                        var item = CardDao.ItemDictionary.Where(q => q.Value.Equals(column.ColumnName)).ToList()[0];
                        name = item.Key;
                    }
                    else if (type == "ItemPrice")
                    {
                        var item = CardDao.ItemPriceDictionary.Where(q => q.Value.Equals(column.ColumnName)).ToList()[0];
                        name = item.Key;
                    }
                    else if (type == "ItemSup")
                    {
                        var item = CardDao.ItemSupDictionary.Where(q => q.Value.Equals(column.ColumnName)).ToList()[0];
                        name = item.Key;
                    }
                    else if (type == "ItemBar")
                    {
                        var item = CardDao.ItemBarDictionary.Where(q => q.Value.Equals(column.ColumnName)).ToList()[0];
                        name = item.Key;
                    }
                    else if (type == "ItemUnit")
                    {
                        var item = CardDao.ItemUnitDictionary.Where(q => q.Value.Equals(column.ColumnName)).ToList()[0];
                        name = item.Key;
                    }
                    else
                    {
                        // Kinds without a dictionary branch here, such as Branch or Stock, keep
                        // their raw column names even in export mode.
                        name = column.ColumnName;
                    }
                }
                else
                {
                    name = column.ColumnName;
                }
                DataGridViewColumn col = new DataGridViewTextBoxColumn();
                col.HeaderText = name;
                // Name stays the data column name, so cells can still be addressed by it while
                // HeaderText shows the translated text.
                col.Name = column.ColumnName;
                col.ValueType = column.DataType;
                // The row number and the sync flag are centred and made read-only.
                if (column.ColumnName == "transId" || column.ColumnName == "syncFlag")
                {
                    col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
                    col.ReadOnly = true;
                }
                dvg_report.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
                dvg_report.Columns.Add(col);
            }
            // Turns on double buffering for the form. The grid's DoubleBuffered property is not
            // public, so the next statement sets it through reflection.
            this.SetStyle(ControlStyles.ResizeRedraw | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
            this.UpdateStyles();
            dvg_report.GetType().GetProperty("DoubleBuffered",
                       System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).SetValue(dvg_report, true, null);
            // Rows are added from ItemArray by position, which lines up because the grid columns
            // were built from dt.Columns in the same order.
            dvg_report.Rows.Clear();
            //添加一行一行数据
            foreach (DataRow row in dt.Rows)
            {
                dvg_report.Rows.Add(row.ItemArray);
            }
            dvg_report.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
        }
        #endregion


        #region 取出json格式的错误档案信息
        public DataTable GetFailData(string type)
        {
            DataTable tableFail = new DataTable();
            #region 匹配根据类型，从json文件匹配数据
            // The JSON reply is read from a fixed file name in TxtPath. A missing or unreadable
            // file makes ReadTxt return "", so parsing is skipped and the table starts empty.
            string strJson = ReadTxt(DataImportParm.TxtPath + @"\josn.txt");
            // ReadTxt has already joined the lines.
            strJson = strJson.Replace("\r\n", "");
            if (strJson.Length > 0)
            {
                // The reply must carry code, msg and data at the top level; a missing key makes
                // the ToString call on the null token throw.
                Newtonsoft.Json.Linq.JObject JsonDataRes = Newtonsoft.Json.JsonConvert.DeserializeObject<Newtonsoft.Json.Linq.JObject>(strJson);
                string code = JsonDataRes["code"].ToString();
                string msg = JsonDataRes["msg"].ToString();
                // data is parsed again from its text form, which works whether it holds a nested
                // object or a string containing JSON. It must contain page, totalPage and results.
                Newtonsoft.Json.Linq.JObject JsonDataResData = Newtonsoft.Json.JsonConvert.DeserializeObject<Newtonsoft.Json.Linq.JObject>(JsonDataRes["data"].ToString());
                string page = JsonDataResData["page"].ToString();
                string totalPage = JsonDataResData["totalPage"].ToString();
                // The results array is converted by DataTableHelper; the null check further down
                // covers a null result.
                tableFail = DataTableHelper.JsonToTable(JsonDataResData["results"].ToString().Replace("\r\n", ""));
                // Overwrites the shared ini path with DataImport.ini in the startup folder before
                // writing, so later users of DataImportParm.IniFile see this path too.
                DataImportParm.IniFile = Application.StartupPath + @"\DataImport.ini";
                Lib_Common.IniHelper iniHelper = new Lib_Common.IniHelper(DataImportParm.IniFile);
                // Paging and status values from the reply are stored in the Card section, where
                // other code can read them after this form closes.
                iniHelper.WriteString("Card", "page", page);
                iniHelper.WriteString("Card", "totalPage", totalPage);
                iniHelper.WriteString("Card", "code", code);
                iniHelper.WriteString("Card", "msg", msg);

            }
            // Selects the column list for the lower-case kind. An unmatched kind leaves this null,
            // and the loop over dtName.Values below then throws.
            Dictionary<string, string> dtName = null;
            if (type == "cardcls")
            {
                dtName = CardDao.CardClsDictionary;
            }
            else if (type == "cardinfo")
            {
                dtName = CardDao.CardInfoDictionary;
            }
            else if (type == "cardtype")
            {
                dtName = CardDao.CardTypeDictionary;
            }
            else if (type == "branch")
            {
                dtName = CardDao.BranchDictionary;
            }
            else if (type == "cler")
            {
                dtName = CardDao.ClerDictionary;
            }
            else if (type == "supregion")
            {
                dtName = CardDao.SupRegionDictionary;
            }
            else if (type == "sup")
            {
                dtName = CardDao.SupDictionary;
            }
            else if (type == "custregion")
            {
                dtName = CardDao.CustRegionDictionary;
            }
            else if (type == "cust")
            {
                dtName = CardDao.CustDictionary;
            }
            else if (type == "itemdept")
            {
                dtName = CardDao.ItemDeptDictionary;
            }
            else if (type == "unit")
            {
                dtName = CardDao.UnitDictionary;
            }
            else if (type == "item")
            {
                dtName = CardDao.ItemDictionary;
            }
            else if (type == "itemcls")
            {
                dtName = CardDao.ItemClsDictionary;
            }
            else if (type == "itemband")
            {
                dtName = CardDao.ItemBrandDictionary;
            }

            else if (type == "itemprice")
            {
                dtName = CardDao.ItemPriceDictionary;
            }
            else if (type == "itemsup")
            {
                dtName = CardDao.ItemSupDictionary;
            }

            else if (type == "itembar")
            {
                dtName = CardDao.ItemBarDictionary;
            }
            else if (type == "itemunit")
            {
                dtName = CardDao.ItemUnitDictionary;
            }
            else if (type == "itembranchrange")
            {
                dtName = CardDao.ItemBranchRangeDictionary;
            }
            else if (type == "itembranchsupprice")
            {
                dtName = CardDao.ItemBranchSupPriceDictionary;
            }
            else if (type == "combe")
            {
                dtName = CardDao.CombeDictionary;
            }
            else if (type == "split")
            {
                dtName = CardDao.SplitDictionary;
            }
            else if (type == "stock")
            {
                dtName = CardDao.StockDictionary;
            }
            else if (type == "syssetting")
            {
                dtName = CardDao.SysSettingDictionary;
            }


            if (tableFail == null)
            {
                tableFail = new DataTable();
            }
            if (!tableFail.Columns.Contains("transId"))
            {
                // An existing serialNo column is moved to the front and renamed, so its values
                // become the transId values unchanged.
                if (tableFail.Columns.Contains("serialNo"))
                {
                    tableFail.Columns["serialNo"].SetOrdinal(0);
                    tableFail.Columns[0].ColumnName = "transId";
                }
                else
                {
                    // Without serialNo, rows are numbered from 1 in their current order.
                    tableFail.Columns.Add("transId", typeof(string));
                    tableFail.Columns["transId"].SetOrdinal(0);
                    for (int i = 0; i < tableFail.Rows.Count; i++)
                    {

                        tableFail.Rows[i]["transId"] = (i + 1).ToString();
                    }
                }
            }
            if (!tableFail.Columns.Contains("failMsg"))
            {
                tableFail.Columns.Add("failMsg", typeof(string));
                // failMsg goes second, after transId, matching the layout built for export in
                // OpenInit.
                tableFail.Columns["failMsg"].SetOrdinal(1);
            }
            // Moves the dictionary's columns, in the order the dictionary enumerates its values,
            // to the front starting at position 0, adding empty string columns for missing ones.
            // For example, values [a, b] with columns [transId, failMsg, b]: a is added at 0,
            // giving [a, transId, failMsg, b]; then position 1 holds transId, not b, so b moves
            // there, giving [a, b, transId, failMsg]. Columns not named in the dictionary end up
            // after the listed ones.
            int index = 0;
            foreach (string value in dtName.Values)
            {
                if (!tableFail.Columns.Contains(value))
                {
                    tableFail.Columns.Add(value, typeof(string));
                    tableFail.Columns[value].SetOrdinal(index);
                }
                else
                {
                    // Only a column that is not already at its target position is moved.
                    if (tableFail.Columns[index].ToString() != value)
                    {
                        tableFail.Columns[value].SetOrdinal(index);
                    }
                }
                index++;
            }
            #endregion
            return tableFail;
        }
        #endregion

        #region 读取文件
        /// <summary>        
        /// 读取文本文件        
        /// </summary>        
        /// <param name="file">文件路径</param>        
        /// <returns>返回读取数据</returns>
        public static string ReadTxt(String file)
        {
            // Any error, such as a missing file, is logged and turned into an empty string, which
            // GetFailData treats as no data.
            try
            {
                String ret = "";
                using (StreamReader sr =
                    new StreamReader(file, System.Text.Encoding.Default))
                {
                    String text;
                    StringBuilder sb = new StringBuilder();
                    // Lines are joined with no separator, so line breaks vanish and the last token
                    // of one line runs straight into the first token of the next.
                    while ((text = sr.ReadLine()) != null)
                    {
                        sb.Append(text);
                    }
                    ret = sb.ToString();
                    sr.Close();
                }
                return ret;
            }
            catch (Exception Ex)
            {
                ImportLog.LogInfo("读取文本错误:" + file + Ex.Message);
                return "";
            }
        }
        #endregion
        #region 窗口属性
        #region 窗口关闭时事件
        /// <summary>
        /// 窗口关闭时事件
        /// </summary>
        private void frmZtExcel_FormClosing(object sender, FormClosingEventArgs e)
        {

            // Closing with an empty Returns reports "1"; the failure paths in OpenInit keep their
            // text.
            if (Returns == "")
            {
                Returns = "1";
            }
        }
        #endregion
        #region 窗口加载事件
        /// <summary>
        /// 窗口加载事件
        /// </summary>
        private void frmZtExcel_Load(object sender, EventArgs e)
        {
            // All the form's work happens during Load through OpenInit; any exception it throws
            // becomes the Returns text and a FunCan call.
            try
            {
                ImportLog.LogInfo("Excel窗口初始化");
                OpenInit();
            }
            catch (Exception ex)
            {
                ImportLog.LogInfo("Excel窗口初始化异常:" + ex.Message);
                Returns = "Excel窗口初始化异常:" + ex.Message;
                FunCan();
            }
        }
        #endregion
        #region 窗口显示事件
        /// <summary>
        /// 窗口显示事件
        /// </summary>
        private void frmZtExcel_Shown(object sender, EventArgs e)
        {
            // Passes the form's horizontal centre and a point 20 pixels below its top edge; for
            // example, Location (100, 50) with Width 400 gives (300, 70).
            SetMouseClick(Location.X + Width / 2, Location.Y + 20);
        }
        #endregion
        #endregion
    }
}
