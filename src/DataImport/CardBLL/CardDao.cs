/*
 * Holds the column dictionaries, each mapping an Excel header to a field name, and moves tables
 * between files and DataTables. An import reads the first xlsx sheet with NPOI and names each
 * column by the kind's dictionary; an export does the reverse lookup so a file written from a
 * table carries the Excel headers again, which lets a failed-row file be read back under the same
 * field names. CardClsDictionayList must run before any import or export: until then the fields
 * are null, GetDictionary returns null for those kinds and the lookup in AsposeImportExcel_Item
 * throws.
 */
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using NPOI.SS.UserModel;
using NPOI.XSSF.UserModel;

namespace DataImport.CardBLL
{
    /// <summary>
    /// Files of the Excel/TXT jobs and the column dictionaries (key = Excel header, value = field
    /// name). The cloud-service methods are in CardDao.Service.cs.
    /// </summary>
    public partial class CardDao
    {
        /// <summary>
        /// All of these stay null until CardClsDictionayList assigns them.
        /// </summary>
        public static Dictionary<string, string> CardClsDictionary;
        public static Dictionary<string, string> CardInfoDictionary;
        public static Dictionary<string, string> CardTypeDictionary;
        public static Dictionary<string, string> ItemClsDictionary;
        public static Dictionary<string, string> ItemBrandDictionary;
        public static Dictionary<string, string> ClerDictionary;
        public static Dictionary<string, string> SupRegionDictionary;
        public static Dictionary<string, string> SupDictionary;
        public static Dictionary<string, string> CustRegionDictionary;
        public static Dictionary<string, string> CustDictionary;
        public static Dictionary<string, string> UnitDictionary;
        public static Dictionary<string, string> ItemDeptDictionary;
        public static Dictionary<string, string> ItemDictionary;
        public static Dictionary<string, string> ItemPriceDictionary;
        public static Dictionary<string, string> ItemSupDictionary;
        public static Dictionary<string, string> ItemBarDictionary;
        public static Dictionary<string, string> ItemUnitDictionary;
        public static Dictionary<string, string> BranchDictionary;
        public static Dictionary<string, string> ItemBranchRangeDictionary;
        public static Dictionary<string, string> ItemBranchSupPriceDictionary;
        public static Dictionary<string, string> CombeDictionary;
        public static Dictionary<string, string> SplitDictionary;
        public static Dictionary<string, string> StockDictionary;
        public static Dictionary<string, string> SysSettingDictionary;

        // Every dictionary starts with the record key and the failure text, then the kind's own
        // fields given as header, field pairs.
        private static Dictionary<string, string> Dict(params string[] pairs)
        {
            // Every kind gets these two entries first, so a failed-row file shows failMsg under
            // "失败原因" and reading that file back restores the failMsg column.
            Dictionary<string, string> d = new Dictionary<string, string> { { "transId", "transId" }, { "失败原因", "failMsg" } };
            // Arguments are read in pairs, header then field; an odd count throws on the last one,
            // and a repeated header throws from Add.
            for (int i = 0; i < pairs.Length; i += 2) d.Add(pairs[i], pairs[i + 1]);
            return d;
        }

        /// <summary>Builds every dictionary anew, so it is safe to call more than once.</summary>
        public static void CardClsDictionayList()
        {
            CardClsDictionary = Dict("折扣", "discount");
            // Headers must match the member file's header text exactly after trimming; a header
            // not listed here keeps its own text as the column name.
            CardInfoDictionary = Dict("年龄", "age", "品牌", "brand", "业务员编码", "bsalesmanCode", "卡类型", "cardType",
                "消费余额", "consumBalance", "创建时间", "createTime", "创建人编码", "creatorCode", "当前积分", "currentIntegral",
                "学历", "educateId", "邮箱", "email", "ERP用户编码", "erpUserCode", "ERP等级编码", "erpGradeCode",
                "过期时间", "expireTime", "赠送电子充值余额", "giveElectronRechargeBalance", "赠送充值余额", "giveRechargeBalance",
                "赠送累计充值余额", "giveTotalRechargeBalance", "成长值", "groupValue", "身份证号", "idCard", "婚否", "isMarry",
                "姓名", "name", "最近消费时间", "nearConsumTime", "昵称", "nickName", "密码", "password", "支付密码", "payPwd",
                "头像", "photo", "充值余额", "rechargeBalance", "性别", "sex", "来源", "source", "状态", "status",
                "门店编号", "storeCode", "手机号", "tel", "实际总余额", "totalActualBalance", "总余额", "totalBalance",
                "累计消费次数", "totalConsumTimes", "累计积分", "totalIntegral", "累计充值次数", "totalRechargeTimes",
                "修改人编码", "updateCode", "修改时间", "updateTime", "地址", "address", "生日", "birth", "城市", "city",
                "首次消费时间", "firstConsumTime", "身高", "height", "爱好", "hobby", "喜欢的品牌", "likeBrand",
                "省份", "province", "体重", "weight", "门店ID", "storeId", "同步标志", "syncFlag");
            CardTypeDictionary = Dict("换卡默认金额", "cardChangeDefaultMoney", "默认金额", "defaultMoney", "押金", "depositMoney",
                "赠送金额", "giveMoney", "总余额", "totalBalance", "消费余额", "consumBalance");
            // The brand dictionary below uses the same field names as this one, so both kinds
            // import into item_clsno, item_clsname and the flag columns.
            ItemClsDictionary = Dict("类别编码", "item_clsno", "类别名称", "item_clsname", "类别标志", "item_flag", "启用标志", "display_flag");
            ItemBrandDictionary = Dict("品牌编码", "item_clsno", "品牌名称", "item_clsname", "品牌标志", "item_flag", "启用标志", "display_flag");
            // A dictionary built with no pairs holds only transId and failMsg, so every other
            // header of that kind passes through as its own column name.
            ClerDictionary = Dict();
            SupRegionDictionary = Dict();
            SupDictionary = Dict("供应商编码", "supcust_no", "往来单位标志", "supcust_flag", "供应商名称", "sup_name", "区域编码", "region_no",
                "联系人", "sup_man", "地址", "sup_addr", "邮箱", "sup_email", "电话", "sup_tel", "传真", "sup_fax",
                "开户银行", "sup_acct_back", "银行账号", "sup_acct_no", "税号", "sup_tax_no", "启用标志", "display_flag",
                "经营方式", "check_out_falg");
            CustRegionDictionary = Dict();
            CustDictionary = Dict();
            UnitDictionary = Dict("单位名称", "unit_name", "启用标志", "display_flag");
            ItemDeptDictionary = Dict("部门编码", "item_dptno", "部门名称", "item_dptname", "机构编码", "organ");
            ItemDictionary = Dict("商品编码", "item_no", "商品条码", "item_subno", "商品名称", "item_name", "类别编码", "item_clsno",
                "品牌编码", "item_brand", "单位", "unitno", "规格", "itemsize", "进价", "price", "批发价", "base_price",
                "零售价", "sale_price", "状态", "status", "启用标志", "display_flag", "备注", "other1", "主供应商编码", "supno",
                "会员价", "vip_price", "商品性质", "pool_flag", "拼音码", "py_str", "计价方式", "flag2", "标志3", "flag3",
                "标志4", "flag4", "标志5", "flag5", "标志6", "flag6", "标志7", "flag7", "标志8", "flag8", "联营扣率", "ly_deuct",
                "联营进价", "join_price", "保质期天数", "valid_days", "产地", "product_area", "生产商编码", "product_supno");
            ItemPriceDictionary = Dict();
            ItemSupDictionary = Dict("商品编码", "item_no", "供应商编码", "sup_no", "标志", "flag", "进价", "in_price");
            ItemBarDictionary = Dict("商品编码", "item_no", "副条码", "item_barcode");
            ItemUnitDictionary = Dict("商品编码", "item_no", "机构编码", "branch_no", "单位", "unit_no", "包装类型", "flag",
                "包装系数", "unit_factor", "备注", "memo", "条码", "item_subno", "进价", "in_price", "批发价", "base_price",
                "零售价", "sale_price", "会员价", "vip_price");
            BranchDictionary = Dict("机构编码", "code", "机构名称", "name");
            ItemBranchRangeDictionary = Dict();
            ItemBranchSupPriceDictionary = Dict();
            CombeDictionary = Dict();
            SplitDictionary = Dict();
            StockDictionary = Dict();
            SysSettingDictionary = Dict();
        }

        /// <summary>The dictionary of a kind, any case ("ItemBand" is the brand kind).</summary>
        private static Dictionary<string, string> GetDictionary(string kind)
        {
            // ToLower makes the match case-insensitive, for example "CardCls" and "CARDCLS" both
            // reach "cardcls"; an unknown kind gets a new empty dictionary, so its headers pass
            // through unchanged.
            switch (kind.ToLower())
            {
                case "cardcls": return CardClsDictionary;
                case "cardinfo": return CardInfoDictionary;
                case "cardtype": return CardTypeDictionary;
                case "itemcls": return ItemClsDictionary;
                case "itemband": return ItemBrandDictionary;
                case "cler": return ClerDictionary;
                case "supregion": return SupRegionDictionary;
                case "sup": return SupDictionary;
                case "custregion": return CustRegionDictionary;
                case "cust": return CustDictionary;
                case "unit": return UnitDictionary;
                case "itemdept": return ItemDeptDictionary;
                case "item": return ItemDictionary;
                case "itemprice": return ItemPriceDictionary;
                case "itemsup": return ItemSupDictionary;
                case "itembar": return ItemBarDictionary;
                case "itemunit": return ItemUnitDictionary;
                case "branch": return BranchDictionary;
                case "itembranchrange": return ItemBranchRangeDictionary;
                case "itembranchsupprice": return ItemBranchSupPriceDictionary;
                case "combe": return CombeDictionary;
                case "split": return SplitDictionary;
                case "stock": return StockDictionary;
                case "syssetting": return SysSettingDictionary;
                default: return new Dictionary<string, string>();
            }
        }

        public static void CreateDirectory(string path)
        {
            if (!Directory.Exists(path))
            {
                // Also creates any missing parent folders of path.
                Directory.CreateDirectory(path);
            }
        }

        /// <summary>
        /// Reads the first sheet of an xlsx: row 0 holds the headers, each mapped to its field name
        /// through the kind's dictionary; every further row becomes a row of text.
        /// </summary>
        public static DataTable AsposeImportExcel_Item(string kind, string file)
        {
            Dictionary<string, string> dict = GetDictionary(kind);
            DataTable dt = new DataTable();
            IWorkbook book;
            // The stream is closed once the workbook is loaded; the workbook is then read from
            // memory.
            using (FileStream fs = new FileStream(file, FileMode.Open, FileAccess.Read))
            {
                book = new XSSFWorkbook(fs);
            }
            ISheet sheet = book.GetSheetAt(0);
            DataFormatter formatter = new DataFormatter();
            // Row 0 must exist, or head is null and the loop below throws.
            IRow head = sheet.GetRow(0);
            // LastCellNum is one past the last cell index, so c < LastCellNum covers every header
            // cell; two headers giving the same column name make Columns.Add throw.
            for (int c = 0; c < head.LastCellNum; c++)
            {
                // FormatCellValue gives the text as displayed, so a header of a number or date
                // keeps its displayed form.
                string caption = formatter.FormatCellValue(head.GetCell(c)).Trim();
                string name;
                dt.Columns.Add(dict.TryGetValue(caption, out name) ? name : caption, typeof(string));
            }
            // LastRowNum is the index of the last row, hence <=; rows that do not exist are
            // skipped, while blank rows that do exist become rows of empty text.
            for (int r = 1; r <= sheet.LastRowNum; r++)
            {
                IRow row = sheet.GetRow(r);
                if (row == null) continue;
                DataRow dr = dt.NewRow();
                // Only as many cells as there are header columns are read; cells to the right of
                // the last header are ignored.
                for (int c = 0; c < dt.Columns.Count; c++)
                {
                    // Values are stored as displayed text, so numeric checks later work on strings
                    // such as "1,200.00" rather than the cell's raw number.
                    dr[c] = formatter.FormatCellValue(row.GetCell(c));
                }
                dt.Rows.Add(dr);
            }
            return dt;
        }

        /// <summary>
        /// Writes dt to an xlsx through ExcelExporter2, each column under its header from the
        /// kind's dictionary. Returns 1 when the file is written.
        /// </summary>
        public static int AsposeExportExcel(string kind, DataTable dt, string file, out string path)
        {
            Dictionary<string, string> dict = GetDictionary(kind);
            List<ExportColumn> cols = new List<ExportColumn>();
            foreach (DataColumn column in dt.Columns)
            {
                // Reverse lookup: the first key whose value is the column name; a column with no
                // entry, such as one not in the dictionary, keeps its field name as caption.
                string caption = dict.Where(q => q.Value == column.ColumnName).Select(q => q.Key).FirstOrDefault() ?? column.ColumnName;
                // Index is the column's ordinal, so the exported columns follow the table's column
                // order.
                cols.Add(new ExportColumn { Caption = caption, Name = column.ColumnName, Index = column.Ordinal });
            }
            using (ExcelExporter2 exporter = new ExcelExporter2())
            {
                // The sheet title is the file name without folder or extension.
                exporter.ExcelStream(dt, cols, new ExcelFormat { Title = Path.GetFileNameWithoutExtension(file) });
                exporter.SaveFile(file);
            }
            // path is the same file name that was passed in.
            path = file;
            return 1;
        }

        /// <summary>
        /// Writes dt as tab-separated text: a header line of column names, then one line per row,
        /// in the encoding frmZtExcel.GetTxtTable reads. Returns 1 when the file is written.
        /// </summary>
        public static int ExportTxtFile(DataTable dt, string file)
        {
            // false overwrites any existing file rather than appending; Encoding.Default is the
            // system's ANSI code page on .NET Framework.
            using (StreamWriter sw = new StreamWriter(file, false, Encoding.Default))
            {
                sw.WriteLine(string.Join("\t", dt.Columns.Cast<DataColumn>().Select(c => c.ColumnName)));
                foreach (DataRow row in dt.Rows)
                {
                    // Values are written with ToString, so DBNull becomes an empty field.
                    sw.WriteLine(string.Join("\t", row.ItemArray.Select(v => v.ToString())));
                }
            }
            return 1;
        }
    }
}
