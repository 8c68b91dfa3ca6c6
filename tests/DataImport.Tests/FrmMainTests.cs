/*
 * Checks the zh operation, which reads one kind from a MariaDB database and writes the txt that
 * export later reads. The static constructor rebuilds zh_test from zh_source.sql once per test
 * run. Each test writes prodeuct=oper and oper_type=zh|kind, runs OpenIni, and parses the
 * resulting txt into one header-to-value map per row. The expected values come from the rows
 * zh_source.sql loads.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using MySqlConnector;
using Xunit;

namespace DataImport.Tests
{
    // prodeuct=oper: frmMain pulls a kind from the 智慧海 source database (MariaDB on 127.0.0.1,
    // user zh/zh, started by .ci/run) into the txt that export reads.
    public class FrmMainTests
    {
        /// <summary>
        /// No database is named here: the constructor connects before zh_test exists, and Run
        /// appends Database=zh_test for the program.
        /// </summary>
        const string Server = "Server=127.0.0.1;Port=3306;User ID=zh;Password=zh";

        // A fresh database from zh_source.sql, once per run; no server makes every test fail.
        static FrmMainTests()
        {
            using (MySqlConnection c = new MySqlConnection(Server))
            {
                c.Open();
                // One batch does everything: dropping first lets a rerun start clean, and USE
                // makes the script's tables land in zh_test.
                new MySqlCommand("DROP DATABASE IF EXISTS zh_test; CREATE DATABASE zh_test CHARACTER SET utf8mb4; USE zh_test;"
                    + File.ReadAllText(SourceDir() + "/zh_source.sql"), c).ExecuteNonQuery();
            }
        }

        /// <summary>
        /// CallerFilePath is filled in at build time with this source file's path, so zh_source.sql
        /// is found beside the test source rather than beside the built assembly.
        /// </summary>
        static string SourceDir([CallerFilePath] string me = "") => Path.GetDirectoryName(me);

        /// <summary>
        /// Joins every file in ImportData_log; callers count a message before and after a run, so
        /// older log content does not matter.
        /// </summary>
        static string Log()
        {
            string dir = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ImportData_log");
            return Directory.Exists(dir) ? string.Concat(Directory.GetFiles(dir).Select(File.ReadAllText)) : "";
        }

        // Runs oper_type zh|kind through OpenIni; returns the txt's rows as header → value maps (null: no file).
        static List<Dictionary<string, string>> Run(string kind, string file)
        {
            string ini = Application.StartupPath + @"\DataImport.ini", pos = Path.Combine(Path.GetTempPath(), "zh" + Guid.NewGuid().ToString("N"));
            File.WriteAllText(ini, "[Card]\nprodeuct=oper\noper_type=zh|" + kind + "\nold_path=" + pos + "\nzh_conn=" + Server + ";Database=zh_test\n");
            new ImportFun().OpenIni();
            // A successful zh run is expected to write no ret key back at all.
            Assert.DoesNotContain("ret=", File.ReadAllText(ini));
            // DataImportParm.TxtPath is set by the run, so it is read only after OpenIni returns.
            string txt = DataImportParm.TxtPath + @"\" + file;
            string[] lines = File.Exists(txt) ? File.ReadAllLines(txt, Encoding.Default) : null;
            Directory.Delete(pos, true);
            if (lines == null) return null;
            string[] head = lines[0].Split('\t');
            // Zip pairs each header with its field and stops at the shorter of the two, so a short
            // line gives a map with fewer keys.
            return lines.Skip(1).Select(l => head.Zip(l.Split('\t'), (h, v) => new { h, v }).ToDictionary(p => p.h, p => p.v)).ToList();
        }

        [Fact]
        public void ItemsWriteEveryItemNotDeleted()
        {
            var rows = Run("Item", "商品档案.txt");
            // Sorting makes the check independent of the order the program writes items in.
            Assert.Equal(new[] { "1001", "1002", "2001", "2002" }, rows.Select(r => r["item_no"]).OrderBy(s => s));
            var disabled = rows.Single(r => r["item_no"] == "1002");
            // A disabled item still appears, with display_flag 0.
            Assert.Equal("0", disabled["display_flag"]);
            Assert.Equal("6902", disabled["item_subno"]);
            Assert.Equal("雪碧", disabled["item_name"]);
        }

        [Fact]
        public void ItemUnitsGiveDefaultUnitForNullUnit()
        {
            var rows = Run("ItemUnit", "多包装档案.txt");
            Assert.Equal("箱", rows.Single(r => r["item_no"] == "1001")["unit_no"]);
            Assert.Equal("件", rows.Single(r => r["item_no"] == "1002")["unit_no"]);
        }

        [Fact]
        public void ItemPricesCarryEachItemsPrices()
        {
            var price = Run("ItemPrice", "门店价格档案.txt").Single(r => r["item_no"] == "1001");
            // Prices are expected as text with two decimals, exactly as written to the txt.
            Assert.Equal("2.50", price["in_price"]);
            Assert.Equal("3.50", price["sale_price"]);
            Assert.Equal("3.20", price["vip_price"]);
        }

        [Fact]
        public void MembersBalanceIsCardMoneyLessCashierChange()
        {
            var rows = Run("CardInfo", "会员信息档案.txt");
            Assert.Equal(2, rows.Count);
            var v1 = rows.Single(r => r["card_id"] == "V001");
            Assert.Equal("100.00", v1["card_balance"]);
            Assert.Equal("20.00", v1["deposit_dibs"]);
            // The member start date is expected in yyyy-MM-dd HH:mm:ss form.
            Assert.Equal("2024-03-05 15:30:00", v1["vip_start_date"]);
            Assert.Equal("80.00", rows.Single(r => r["card_id"] == "V002")["card_balance"]);
        }

        [Fact]
        public void KindWithoutQueryWritesNoFileAndSaysSo()
        {
            string said = "Cler 没有智慧海取数SQL，未生成文件";
            int before = Regex.Matches(Log(), said).Count;
            // Cler has no query, so no txt appears and Run returns null; the log must gain exactly
            // one new line with the reason.
            Assert.Null(Run("Cler", "营业员档案.txt"));
            Assert.Equal(before + 1, Regex.Matches(Log(), said).Count);
        }
    }
}
