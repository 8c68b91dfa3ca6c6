/*
 * Runs the member-sync wizard and its report end to end. Each test writes a [Card] section to
 * DataImport.ini beside the host, calls ImportFun.OpenIni, and reads the INI back to check its ret
 * and ret_msg. A CloudServer on a free loopback port starts in the constructor and stops in
 * Dispose; tests read what the wizard posted through ShopOf. While OpenIni runs, a WinForms timer
 * clicks whichever step button is visible and enabled.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Windows.Forms;
using Cloud;
using NPOI.SS.UserModel;
using NPOI.XSSF.UserModel;
using Xunit;

namespace DataImport.Tests
{
    // The member-sync wizard (card) and its report (view) through ImportFun.OpenIni against the Cloud
    // stand-in; a WinForms timer presses the shown step's own button, as a user would.
    public class CardWizardTests : IDisposable
    {
        /// <summary>
        /// A fresh folder for each test instance, used as old_path and deleted in Dispose, so a
        /// test never reads another test's files.
        /// </summary>
        readonly string pos = Path.Combine(Path.GetTempPath(), "dc" + Guid.NewGuid().ToString("N"));
        readonly string ini = Application.StartupPath + @"\DataImport.ini";
        readonly int port = FreePort();
        readonly CloudServer cloud;

        public CardWizardTests()
        {
            cloud = new CloudServer(port);
            cloud.Start();
        }

        public void Dispose()
        {
            cloud.Stop();
            if (Directory.Exists(pos)) Directory.Delete(pos, true);
        }

        /// <summary>
        /// Binding port 0 makes the system pick an unused port, which is read back and released.
        /// ServiceNotAnsweringGivesRetMinusOne uses this as a port where nothing listens.
        /// </summary>
        static int FreePort()
        {
            TcpListener l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            int p = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            return p;
        }

        // Runs oper_type against the service at port; before each press, look sees the open form.
        string Run(string oper, int port, Action<Form> look = null)
        {
            // certificate and shopAdminId are non-empty, so CloudServer's first checks pass.
            // shopAdminId 9 with shopId 1 gives the shop key "9/1", which the test later reads
            // with ShopOf("9", "1").
            File.WriteAllText(ini, "[Card]\noper_type=" + oper + "\nold_path=" + pos + "\nys_url=http://127.0.0.1:" + port
                + "/\ncertificate=c1\nshopAdminId=9\nshopId=1\nbatchrow=2\ninfo_file=" + Path.Combine(pos, "会员.xlsx") + "\n");
            // This timer ticks on the UI thread's message loop, so it only fires while the
            // wizard's form is pumping messages.
            Timer t = new Timer { Interval = 100 };
            t.Tick += (s, e) =>
            {
                // The last open ImportParentForm is taken as the current step. btn_next is tried
                // before btn_close, and only a visible, enabled one is pressed; otherwise the tick
                // waits for the next one.
                Form f = Application.OpenForms.Cast<Form>().LastOrDefault(x => x is ImportParentForm);
                Button b = f?.Controls.Find("btn_next", true).Concat(f.Controls.Find("btn_close", true))
                    .OfType<Button>().FirstOrDefault(x => x.Visible && x.Enabled);
                if (b == null) return;
                // look runs before the click, so it sees the step as it is shown.
                look?.Invoke(f);
                b.PerformClick();
            };
            t.Start();
            // The finally block disposes the timer even when OpenIni throws, so it cannot keep
            // clicking into a later test.
            try { new ImportFun().OpenIni(); }
            finally { t.Dispose(); }
            return File.ReadAllText(ini);
        }

        [Fact]
        public void WizardMovesMembersAndViewShowsReport()
        {
            Directory.CreateDirectory(pos);
            XSSFWorkbook book = new XSSFWorkbook();
            ISheet s = book.CreateSheet("会员");
            // The second member has an empty name, so Check refuses it with 会员姓名不能为空, while the
            // other two are held.
            string[][] data = { new[] { "姓名", "手机号", "总余额" }, new[] { "张三", "13800000001", "10" },
                new[] { "", "13800000002", "0" }, new[] { "李四", "13800000003", "5.5" } };
            for (int r = 0; r < data.Length; r++)
                for (int c = 0; c < 3; c++) (s.GetRow(r) ?? s.CreateRow(r)).CreateCell(c).SetCellValue(data[r][c]);
            using (FileStream fs = File.Create(Path.Combine(pos, "会员.xlsx"))) book.Write(fs);

            Assert.Contains("ret=1", Run("card", port));
            Assert.Equal(new[] { "张三", "李四" }, cloud.ShopOf("9", "1").Kind("CardInfo").Held.Select(h => (string)h["name"]));
            using (FileStream fs = File.OpenRead(DataImportParm.CardInfoFile_Fail))
            {
                ISheet fail = new XSSFWorkbook(fs).GetSheetAt(0);
                // LastRowNum 1 means a header plus exactly one row: the one refused member.
                Assert.Equal(1, fail.LastRowNum);
                string row = string.Join("|", fail.GetRow(1).Cells.Select(c => c.ToString()));
                Assert.Contains("13800000002", row);
                Assert.Contains("会员姓名不能为空", row);
            }

            string[] counts = null;
            Assert.Contains("ret=1", Run("view|CardInfo", port, f => counts = new[] { "lbl_total", "lbl_success", "lbl_fail" }
                .Select(n => f.Controls.Find(n, true)[0].Text).ToArray()));
            // The report counts come from the server: total 3 = 2 held + 1 refused.
            Assert.Equal(new[] { "总条数：3", "成功：2", "失败：1" }, counts);

            // After the first run, a further card run on the same shop is expected to end with
            // this refusal text.
            Assert.Contains("ret_msg=当前商户已完成会员信息上云，不能再继续上云!", Run("card", port));
        }

        [Fact]
        public void ServiceNotAnsweringGivesRetMinusOne()
        {
            string back = Run("card", FreePort());
            Assert.Contains("ret=-1", back);
            Assert.Contains("ret_msg=会员上云状态查询失败:", back);
        }
    }
}
