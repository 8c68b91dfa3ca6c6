/*
 * Reads the three member files named by the INI into the form's tables, checks their numeric
 * columns and reports the counts; the Next button stays off while any error is listed. CardFile is
 * the helper all four steps share: it pairs each kind with its form table and fail file, splits
 * rows by failMsg, and builds the steps' labels and buttons. The failMsg column is the state that
 * runs through the wizard: Read fills it here, the sync step overwrites it from the service
 * replies, and the confirm and result steps count it. OpenInit must run before Next or Cancel is
 * clicked, since their handlers use the fields it sets.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using DataImport.CardBLL;

namespace DataImport.Card
{
    /// <summary>One of the three files the wizard moves, in posting order (categories and types before members).</summary>
    internal class CardFile
    {
        /// <summary>
        /// Kind picks the column dictionary in CardDao and is sent as the kind of each sync batch;
        /// FailFile is where the result step writes this kind's failed rows.
        /// </summary>
        public string Kind, Title, FailFile;
        /// <summary>
        /// The form's table for this kind; it is null when no file was named or reading failed, and
        /// Total and Rows then count no rows.
        /// </summary>
        public DataTable Table;

        /// <summary>
        /// Builds a fresh list on each call, so it always reflects the form's current tables; this
        /// order is the order the sync step posts in.
        /// </summary>
        public static List<CardFile> Of(frmZtCard frm)
        {
            return new List<CardFile>
            {
                new CardFile { Kind = "CardCls", Title = "会员类别档案", FailFile = DataImportParm.CardClsFile_Fail, Table = frm.dt_cardcls },
                new CardFile { Kind = "CardType", Title = "卡类型档案", FailFile = DataImportParm.CardTypeFile_Fail, Table = frm.dt_cardtype },
                new CardFile { Kind = "CardInfo", Title = "会员信息档案", FailFile = DataImportParm.CardInfoFile_Fail, Table = frm.dt_cardinfo },
            };
        }

        public int Total { get { return Table == null ? 0 : Table.Rows.Count; } }

        /// <summary>
        /// A row counts as failed when failMsg converts to a non-empty string; DBNull converts to
        /// "", so a null failMsg counts as good. Example: failMsg values "", "age:x", "" give
        /// Rows(false) 2 rows and Rows(true) 1 row.
        /// </summary>
        public List<DataRow> Rows(bool failed)
        {
            List<DataRow> rows = new List<DataRow>();
            if (Table != null)
                foreach (DataRow r in Table.Rows)
                    if ((Convert.ToString(r["failMsg"]) != "") == failed) rows.Add(r);
            return rows;
        }

        /// <summary>Shows one wizard step in the form's panel, hides the others and marks it in the header.</summary>
        public static void ShowStep(frmZtCard frm, UserControl step, int page)
        {
            // Only the step's siblings in the same parent are hidden, so the step must already be
            // added to the form's panel or Parent is null.
            foreach (Control c in step.Parent.Controls) c.Visible = c == step;
            step.Dock = DockStyle.Fill;
            frm.SetPage(page);
        }

        public static Label AddLabel(Control parent, string name, int x, int y, int w, int h)
        {
            // Uses 11 pt in the parent's font family, whatever the parent's own size is.
            Label l = new Label { Name = name, Location = new Point(x, y), Size = new Size(w, h), Font = new Font(parent.Font.FontFamily, 11F) };
            parent.Controls.Add(l);
            return l;
        }

        public static Button AddButton(Control parent, string name, string text, int x, int y, EventHandler click)
        {
            // Every button starts at 120 by 36; callers that need another width change it after
            // the call.
            Button b = new Button { Name = name, Text = text, Location = new Point(x, y), Size = new Size(120, 36) };
            b.Click += click;
            parent.Controls.Add(b);
            return b;
        }
    }

    /// <summary>
    /// Step 1 (member data): reads the card categories, member information and card types files the
    /// INI names, checks their numeric columns and shows each file's row count.
    /// </summary>
    public class CardInfo : UserControl
    {
        /// <summary>
        /// Set by OpenInit and used by the button handlers, which pass the later steps down the
        /// chain.
        /// </summary>
        frmZtCard _frm;
        CardSync _sync;
        CardConfirm _confirm;
        CardResult _result;
        readonly Label lbl_info;
        readonly Button btn_next;

        public CardInfo()
        {
            lbl_info = CardFile.AddLabel(this, "lbl_info", 40, 30, 900, 400);
            // Next hands on the same confirm and result steps, so one set of step controls is used
            // through the whole run.
            btn_next = CardFile.AddButton(this, "btn_next", "下一步", 700, 450, (s, e) => _sync.OpenInit(_frm, _confirm, _result));
            CardFile.AddButton(this, "btn_cancel", "取消", 840, 450, (s, e) => _frm.FunCan());
        }

        public void OpenInit(frmZtCard frm, CardInfo info, CardSync sync, CardConfirm confirm, CardResult result)
        {
            _frm = frm;
            _sync = sync;
            _confirm = confirm;
            _result = result;
            CardFile.ShowStep(frm, this, 1);

            // All three tables are replaced on each OpenInit, which drops any failMsg left from an
            // earlier pass.
            frm.dt_cardcls = Read("cardcls", DataImportParm.CardClsFile, DataImportParm.Arr_CardCls);
            frm.dt_cardtype = Read("cardtype", DataImportParm.CardTypeFile, DataImportParm.Arr_CardType);
            frm.dt_cardinfo = Read("cardinfo", DataImportParm.CardInfoFile, DataImportParm.Arr_CardInfo);

            string text = "";
            foreach (CardFile f in CardFile.Of(frm))
            {
                text += f.Title + "：共 " + f.Total + " 条";
                // Only rows that failed the numeric check are counted here, because no sync has
                // run yet.
                int bad = f.Rows(true).Count;
                text += (bad > 0 ? "，其中 " + bad + " 条数据有误，不同步" : "") + "\r\n";
            }
            // Err also holds the messages Read added for files it could not open; any message at
            // all keeps Next disabled.
            foreach (string err in DataImportParm.Err) text += err + "\r\n";
            lbl_info.Text = text;
            btn_next.Enabled = DataImportParm.Err.Count == 0;
        }

        /// <summary>Reads one file (none named: no rows); a value in a numeric column that is not a number fails its row.</summary>
        static DataTable Read(string kind, string file, string[] numeric)
        {
            // No file named: the kind gets no table, counts as zero rows and is skipped by the
            // sync.
            if (file == "")
            {
                return null;
            }
            try
            {
                DataTable dt = CardDao.AsposeImportExcel_Item(kind, file);
                // A file without transId gets one at column 0, numbered from 1 in row order (rows
                // 1, 2, 3 …); a file that has one keeps its own values.
                if (!dt.Columns.Contains("transId"))
                {
                    dt.Columns.Add("transId", typeof(string)).SetOrdinal(0);
                    for (int i = 0; i < dt.Rows.Count; i++) dt.Rows[i]["transId"] = (i + 1).ToString();
                }
                if (!dt.Columns.Contains("failMsg"))
                {
                    // failMsg is placed right after transId, in the same order as the first two
                    // dictionary entries.
                    dt.Columns.Add("failMsg", typeof(string)).SetOrdinal(1);
                }
                foreach (DataRow r in dt.Rows)
                {
                    string failMsg = "";
                    foreach (string col in numeric)
                    {
                        // Missing columns and empty cells are not checked, so only non-empty
                        // values can fail a row.
                        if (!dt.Columns.Contains(col) || BaseUtil.IsEmpty(r[col])) continue;
                        string msg;
                        BaseUtil.VarToDouble(r[col], out msg);
                        // A non-empty msg fails the value; messages for several columns are joined
                        // with no separator, for example "age:m1weight:m2".
                        if (msg != "") failMsg += col + ":" + msg;
                    }
                    // Written for every row, so a failMsg read from the file is replaced by this
                    // check's result.
                    r["failMsg"] = failMsg;
                }
                ImportLog.LogInfo(file + "读取行数:" + dt.Rows.Count);
                return dt;
            }
            catch (Exception ex)
            {
                // The message goes to Err, which disables Next, and the kind is left with no
                // table.
                DataImportParm.Err.Add(file + " 读取失败:" + ex.Message);
                ImportLog.LogError(file + " 读取失败:" + ex.Message);
                return null;
            }
        }
    }
}
