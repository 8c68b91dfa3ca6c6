/*
 * Covers the file conversions started through OpenIni. export and cleanexcel turn tab-separated
 * txt into xlsx, and import turns xlsx back into txt. changetxt and cleantxt write the failed
 * records of a JSON reply as txt, and one test checks a missing input. Each test builds its inputs
 * under its own temp folder, writes oper_type, old_path and branch_no to DataImport.ini, runs
 * OpenIni, then checks the INI written back and the files produced.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using NPOI.SS.UserModel;
using NPOI.XSSF.UserModel;
using Xunit;

namespace DataImport.Tests
{
    // The Excel/TXT jobs of frmZtExcel, each started through ImportFun.OpenIni with an INI beside the host.
    public class ExcelJobTests : IDisposable
    {
        /// <summary>
        /// A unique folder per test instance, used as old_path; Dispose removes it with everything
        /// the run wrote.
        /// </summary>
        readonly string pos = Path.Combine(Path.GetTempPath(), "di" + Guid.NewGuid().ToString("N"));
        readonly string ini = Application.StartupPath + @"\DataImport.ini";

        public void Dispose()
        {
            if (Directory.Exists(pos)) Directory.Delete(pos, true);
        }

        // Runs oper_type; returns the INI written back.
        string Run(string oper, string branch = "")
        {
            // branch_no is empty unless a test passes one; CleanExcelWritesBranchFileInCleandata
            // passes "001" and expects it in the output file name.
            File.WriteAllText(ini, "[Card]\noper_type=" + oper + "\nold_path=" + pos + "\nbranch_no=" + branch + "\n");
            new ImportFun().OpenIni();
            return File.ReadAllText(ini);
        }

        /// <summary>
        /// Writes with Encoding.Default, the same encoding the assertions use to read txt output,
        /// so Chinese text survives the round trip.
        /// </summary>
        string Txt(string dir, string name, string text)
        {
            Directory.CreateDirectory(Path.Combine(pos, dir));
            string file = Path.Combine(pos, dir, name);
            File.WriteAllText(file, text, Encoding.Default);
            return file;
        }

        /// <summary>
        /// Reads the first sheet back as display text through DataFormatter, so numbers such as 0.9
        /// compare as strings. Each row's width comes from its own LastCellNum.
        /// </summary>
        static string[][] Sheet(string file)
        {
            using (FileStream fs = File.OpenRead(file))
            {
                ISheet s = new XSSFWorkbook(fs).GetSheetAt(0);
                DataFormatter f = new DataFormatter();
                return Enumerable.Range(0, s.LastRowNum + 1)
                    .Select(r => Enumerable.Range(0, s.GetRow(r).LastCellNum).Select(c => f.FormatCellValue(s.GetRow(r).GetCell(c))).ToArray()).ToArray();
            }
        }

        /// <summary>
        /// A reply with page 1 of totalPage 2 and two failed records; each record's serialNo is
        /// expected as transId and its failMsg as the second column.
        /// </summary>
        const string Json = "{\"code\":0,\"msg\":\"ok\",\"data\":{\"page\":1,\"totalPage\":2,\"results\":["
            + "{\"serialNo\":\"5\",\"item_no\":\"A1\",\"failMsg\":\"bad price\"},{\"serialNo\":\"6\",\"item_no\":\"A2\",\"failMsg\":\"no sup\"}]}}";

        [Fact]
        public void ExportTurnsTxtIntoXlsxWithHeaders()
        {
            Txt("xlstotxtfile", "会员卡类别档案.txt", "id\tname\tdiscount\n7\t金卡\t0.9\n8\t银卡\t0.95\n");
            Assert.Contains("ret=1", Run("export|CardCls"));
            string[][] rows = Sheet(Path.Combine(pos, "export", "会员卡类别档案.xlsx"));
            // The txt header id, name, discount is expected to become transId, an empty 失败原因
            // column, name kept as is, and discount shown as 折扣.
            Assert.Equal(new[] { "transId", "失败原因", "name", "折扣" }, rows[0]);
            Assert.Equal(new[] { "7", "", "金卡", "0.9" }, rows[1]);
            Assert.Equal(new[] { "8", "", "银卡", "0.95" }, rows[2]);
        }

        [Fact]
        public void CleanExcelWritesBranchFileInCleandata()
        {
            Txt("cleandata", "供货资格档案001.txt", "item_no\tsup_no\nA1\tS1\nA2\tS2\n");
            Assert.Contains("ret=1", Run("cleanexcel|ItemSup", "001"));
            string[][] rows = Sheet(Path.Combine(pos, "cleandata", "供货资格档案001.xlsx"));
            Assert.Equal(new[] { "transId", "失败原因", "商品编码", "供应商编码" }, rows[0]);
            // The txt has no id column, yet row 2 (A2) carries transId "2": the expected transId
            // is the record's position in the file.
            Assert.Equal(new[] { "2", "", "A2", "S2" }, rows[2]);
        }

        [Fact]
        public void ImportTurnsXlsxIntoTxt()
        {
            Directory.CreateDirectory(Path.Combine(pos, "export"));
            Directory.CreateDirectory(Path.Combine(pos, "xlstotxtfile"));
            XSSFWorkbook book = new XSSFWorkbook();
            ISheet s = book.CreateSheet("x");
            string[][] data = { new[] { "transId", "失败原因", "name", "折扣" }, new[] { "7", "", "金卡", "0.9" }, new[] { "8", "", "银卡", "0.95" } };
            for (int r = 0; r < data.Length; r++)
                for (int c = 0; c < data[r].Length; c++) (s.GetRow(r) ?? s.CreateRow(r)).CreateCell(c).SetCellValue(data[r][c]);
            using (FileStream fs = File.Create(Path.Combine(pos, "export", "会员卡类别档案.xlsx"))) book.Write(fs);
            Assert.Contains("ret=1", Run("import|CardCls"));
            // The reverse mapping: 失败原因 becomes failMsg and 折扣 becomes discount, tab-separated,
            // with the empty reason kept as an empty field.
            Assert.Equal(new[] { "transId\tfailMsg\tname\tdiscount", "7\t\t金卡\t0.9", "8\t\t银卡\t0.95" },
                File.ReadAllLines(Path.Combine(pos, "xlstotxtfile", "会员卡类别档案.txt"), Encoding.Default));
        }

        [Fact]
        public void ChangeTxtWritesFailedRecordsAndPaging()
        {
            Txt("xlstotxtfile", "josn.txt", Json);
            string back = Run("changetxt|ItemBar");
            Assert.Contains("ret=1", back);
            // page and totalPage from the JSON are expected to be written back into the INI.
            Assert.Contains("page=1", back);
            Assert.Contains("totalPage=2", back);
            // item_barcode is empty because the JSON records have no such field.
            Assert.Equal(new[] { "transId\tfailMsg\titem_no\titem_barcode", "5\tbad price\tA1\t", "6\tno sup\tA2\t" },
                File.ReadAllLines(Path.Combine(pos, "xlstotxtfile", "副条码档案.txt"), Encoding.Default));
        }

        [Fact]
        public void CleanTxtWritesFailedRecordsInCleandata()
        {
            Txt("cleandata", "josn.txt", Json);
            Assert.Contains("ret=1", Run("cleantxt|Unit"));
            // The Unit layout puts item_no last, so the record's only other field lands after two
            // empty columns.
            Assert.Equal(new[] { "transId\tfailMsg\tunit_name\tdisplay_flag\titem_no", "5\tbad price\t\t\tA1", "6\tno sup\t\t\tA2" },
                File.ReadAllLines(Path.Combine(pos, "cleandata", "单位档案.txt"), Encoding.Default));
        }

        [Fact]
        public void MissingTxtGivesRetMinusOneWithReason()
        {
            // No 单位档案.txt was created, so export fails, and the reason is expected to name the
            // missing file.
            string back = Run("export|Unit");
            Assert.Contains("ret=-1", back);
            Assert.Contains("ret_msg=Excel窗口初始化异常:", back);
            Assert.Contains("单位档案.txt", back);
        }
    }
}
