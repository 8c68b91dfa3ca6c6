/*
 * Step 4 shows each file's success and fail counts, writes every file's failed rows, failMsg
 * included, to its fail xlsx and enables that file's view button. A view button rebuilds the
 * failed rows from the form's table and shows them in a modal report in Excel mode. Finish sets
 * the form's Returns to "1" before closing through FunOk.
 */
using System.Data;
using System.Windows.Forms;
using DataImport.CardBLL;

namespace DataImport.Card
{
    /// <summary>
    /// Step 4 (result): totals of success and failure per file; the failed rows with their reason
    /// are written to the *_Fail xlsx files, and each file's button opens them in the report.
    /// </summary>
    public class CardResult : UserControl
    {
        frmZtCard _frm;
        readonly Label lbl_info;
        /// <summary>
        /// One button per file, matched by index to the order of CardFile.Of.
        /// </summary>
        readonly Button[] btn_view = new Button[3];

        public CardResult()
        {
            lbl_info = CardFile.AddLabel(this, "lbl_info", 40, 30, 700, 400);
            for (int i = 0; i < btn_view.Length; i++)
            {
                // A copy made for each pass so each handler keeps its own index rather than the
                // loop variable.
                int n = i;
                btn_view[i] = CardFile.AddButton(this, "btn_view" + (i + 1), "", 40 + i * 210, 450, (s, e) => View(n));
                btn_view[i].Width = 200;
            }
            CardFile.AddButton(this, "btn_next", "完成", 840, 450, (s, e) => { _frm.Returns = "1"; _frm.FunOk(); });
        }

        public void OpenInit(frmZtCard frm)
        {
            _frm = frm;
            CardFile.ShowStep(frm, this, 4);
            string text = "";
            int i = 0;
            foreach (CardFile f in CardFile.Of(frm))
            {
                int fail = f.Rows(true).Count;
                // Example: 10 rows with 3 failed shows 10, success 7, fail 3.
                text += f.Title + "：共 " + f.Total + " 条，成功 " + (f.Total - fail) + " 条，失败 " + fail + " 条\r\n";
                btn_view[i].Text = "查看失败:" + f.Title;
                btn_view[i++].Enabled = fail > 0;
                // A file with no failures writes no file and its button stays disabled.
                if (fail == 0) continue;
                // Clone copies only the columns; ImportRow then copies each failed row, so the
                // file keeps transId and the failure reason.
                DataTable dt = f.Table.Clone();
                foreach (DataRow r in f.Rows(true)) dt.ImportRow(r);
                string path;
                if (CardDao.AsposeExportExcel(f.Kind, dt, f.FailFile, out path) == 1)
                {
                    text += "    失败数据已导出:" + f.FailFile + "\r\n";
                }
                else
                {
                    // A failed export is only listed with the messages below.
                    DataImportParm.Err.Add(f.FailFile + " 导出失败");
                }
            }
            // Err can still hold messages from the read and sync steps, so they show here too.
            foreach (string err in DataImportParm.Err) text += err + "\r\n";
            lbl_info.Text = text;
        }

        /// <summary>Opens the report in Excel mode on one file's failed rows.</summary>
        void View(int i)
        {
            // The rows are taken from the table at click time, not read back from the exported
            // file.
            CardFile f = CardFile.Of(_frm)[i];
            DataTable dt = f.Table.Clone();
            foreach (DataRow r in f.Rows(true)) dt.ImportRow(r);
            int fail = dt.Rows.Count;
            new frmZtCardView(dt, "Excel", f.Title, f.FailFile, f.Total.ToString(), (f.Total - fail).ToString(), fail.ToString()).ShowDialog();
        }
    }
}
