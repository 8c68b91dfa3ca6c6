/*
 * Shows one sync report: a title, total, success and fail counts, and a read-only grid of rows
 * whose column headers are turned back into the Excel captions. In Excel mode the table and counts
 * come from the caller; in view mode OpenInit fetches them from the service for kind oper,
 * replacing what was passed, and sets frm.Returns to "" on success or to the error text. The
 * header renaming happens in the DataBindingComplete handler, which reads the dictionaries that
 * OpenInit collects just before binding, so that order must be kept.
 */
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DataImport.CardBLL;

namespace DataImport.Card
{
    /// <summary>
    /// The sync report inside frmZtCardView. "Excel" mode shows the given table (failed rows) and
    /// counts; "view" mode loads the last sync's report for kind oper from the service. Status "1"
    /// shows the merchant as already moved.
    /// </summary>
    public class CardReport : UserControl
    {
        frmZtCardView _frm;
        readonly Label lbl_title, lbl_total, lbl_success, lbl_fail, lbl_status;
        readonly DataGridView dgv_report;
        /// <summary>
        /// Filled by OpenInit before the grid is bound, because the binding handler searches these
        /// dictionaries.
        /// </summary>
        readonly List<Dictionary<string, string>> _dicts = new List<Dictionary<string, string>>();

        public CardReport()
        {
            lbl_title = CardFile.AddLabel(this, "lbl_title", 20, 10, 980, 26);
            lbl_total = CardFile.AddLabel(this, "lbl_total", 20, 40, 200, 26);
            lbl_success = CardFile.AddLabel(this, "lbl_success", 230, 40, 200, 26);
            lbl_fail = CardFile.AddLabel(this, "lbl_fail", 440, 40, 200, 26);
            lbl_status = CardFile.AddLabel(this, "lbl_status", 20, 70, 980, 26);
            dgv_report = new DataGridView
            {
                Name = "dgv_report", Location = new Point(20, 100), Size = new Size(980, 560),
                ReadOnly = true, AllowUserToAddRows = false, BackgroundColor = Color.White,
                AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells,
            };
            Controls.Add(dgv_report);
            dgv_report.DataBindingComplete += (s, e) =>
            {
                foreach (DataGridViewColumn col in dgv_report.Columns)
                {
                    // Headers as in the Excel files: the dictionary key whose value is the column.
                    KeyValuePair<string, string> kv = _dicts.SelectMany(d => d).FirstOrDefault(q => q.Value == col.DataPropertyName);
                    // An unmatched column gives a default pair whose Key is null, so it keeps its
                    // field name as header.
                    if (kv.Key != null) col.HeaderText = kv.Key;
                }
            };
            CardFile.AddButton(this, "btn_close", "关闭", 880, 670, (s, e) => _frm.FunOk());
        }

        public void OpenInit(frmZtCardView frm, string oper, string mode, DataTable dt, string modeName, string excelFile,
            string totalRow, string successRow, string failRow, string status)
        {
            _frm = frm;
            lbl_status.Text = status == "1" ? "当前商户已完成会员信息上云" : "";
            if (mode == "view")
            {
                string errmsg;
                // The passed dt and counts are overwritten here; on failure VipSyncReport leaves
                // dt null, so the grid shows no rows and the counts are empty.
                if (CardDao.VipSyncReport(oper, out dt, out totalRow, out successRow, out failRow, out errmsg) == 1)
                {
                    frm.Returns = "";
                }
                else
                {
                    frm.Returns = errmsg;
                    lbl_status.Text = errmsg;
                }
                // In view mode the passed modeName is ignored and the title names the kind.
                modeName = oper + " 最近一次同步报告";
            }
            else
            {
                modeName += "  " + excelFile;
            }
            lbl_title.Text = modeName;
            lbl_total.Text = "总条数：" + totalRow;
            lbl_success.Text = "成功：" + successRow;
            lbl_fail.Text = "失败：" + failRow;
            _dicts.Clear();
            // Each known oper adds just its own dictionary; any other value, including an empty
            // one, adds all three in the order member, category, type.
            if (oper != "CardCls" && oper != "CardType") _dicts.Add(CardDao.CardInfoDictionary);
            if (oper != "CardInfo" && oper != "CardType") _dicts.Add(CardDao.CardClsDictionary);
            if (oper != "CardInfo" && oper != "CardCls") _dicts.Add(CardDao.CardTypeDictionary);
            // Binding raises DataBindingComplete, which renames the headers with the dictionaries
            // filled above.
            dgv_report.DataSource = dt;
        }
    }
}
