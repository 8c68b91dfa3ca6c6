/*
 * Step 2 posts each kind's rows that have an empty failMsg to the service, kind by kind in
 * CardFile order, batchRow rows at a time, with batch numbers counting from 1 for each kind. The
 * reply for each record is written back into that row's failMsg, so after the run failMsg holds
 * both the read check's and the service's failures for the later steps to count. A batch that
 * throws gives all its rows the same message and adds it to Err. When every kind is done the
 * confirm step opens, whether or not any batch failed.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DataImport.CardBLL;
using DataImport.UIControl;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace DataImport.Card
{
    /// <summary>
    /// Step 2 (sync): posts the rows that passed step 1 to the service in batches of batchrow,
    /// categories and types as their rows, members as CardModel.CardInfo. Each record's reply marks
    /// it synced, or failed with the reply's description in failMsg.
    /// </summary>
    public class CardSync : UserControl
    {
        frmZtCard _frm;
        CardConfirm _confirm;
        CardResult _result;
        readonly Label lbl_info, lbl_progress;
        readonly ZdyProgressBar pb_sync;
        readonly Button btn_next;

        public CardSync()
        {
            lbl_info = CardFile.AddLabel(this, "lbl_info", 40, 30, 900, 120);
            // Maximum 1 is a placeholder; Sync sets it to the number of rows to send.
            pb_sync = new ZdyProgressBar { Name = "pb_sync", Location = new Point(40, 170), Size = new Size(900, 30), Minimum = 0, Maximum = 1 };
            Controls.Add(pb_sync);
            lbl_progress = CardFile.AddLabel(this, "lbl_progress", 40, 210, 900, 60);
            btn_next = CardFile.AddButton(this, "btn_next", "开始同步", 700, 450, (s, e) => Sync());
            CardFile.AddButton(this, "btn_cancel", "取消", 840, 450, (s, e) => _frm.FunCan());
        }

        public void OpenInit(frmZtCard frm, CardConfirm confirm, CardResult result)
        {
            _frm = frm;
            _confirm = confirm;
            _result = result;
            CardFile.ShowStep(frm, this, 2);
            string text = "";
            foreach (CardFile f in CardFile.Of(frm)) text += f.Title + "：待同步 " + f.Rows(false).Count + " 条\r\n";
            lbl_info.Text = text;
            pb_sync.Value = 0;
            lbl_progress.Text = "";
        }

        void Sync()
        {
            // Disabled while the loop runs on the UI thread, so a second click cannot start
            // another pass; the Refresh calls below repaint progress meanwhile.
            btn_next.Enabled = false;
            List<CardFile> files = CardFile.Of(_frm);
            // At least 1, so the bar keeps a valid range when there is nothing to send.
            pb_sync.Maximum = Math.Max(1, files.Sum(f => f.Rows(false).Count));
            int batchRow = Math.Max(1, DataImportParm.BatchRow);
            // Kinds with no table send no batch at all, not even the first one.
            foreach (CardFile f in files.Where(f => f.Table != null))
            {
                // Taken once before posting, so rows whose failMsg the replies set still belong to
                // this pass.
                List<DataRow> rows = f.Rows(false);
                // Batch 1 is always sent, even empty: it starts this kind's new sync at the service.
                for (int start = 0, batchNo = 1; start == 0 || start < rows.Count; start += batchRow, batchNo++)
                {
                    // Example: 250 rows with batchRow 100 make batches 1, 2 and 3 of 100, 100 and
                    // 50 rows; 0 rows make only batch 1, empty.
                    List<DataRow> batch = rows.Skip(start).Take(batchRow).ToList();
                    JArray records = new JArray();
                    foreach (DataRow r in batch) records.Add(Record(f.Kind, r));
                    try
                    {
                        // Replies are matched to the batch by position: the i-th reply belongs to
                        // the i-th record.
                        List<resp_vip> replies = CardDao.VipSync(f.Kind, batchNo, records);
                        for (int i = 0; i < batch.Count; i++)
                        {
                            // dataStatus "1" clears failMsg; any other status stores the reply's
                            // description as the failure.
                            batch[i]["failMsg"] = replies[i].dataStatus == "1" ? "" : replies[i].description;
                        }
                    }
                    catch (Exception ex)
                    {
                        string msg = f.Title + "同步失败:" + ex.Message;
                        ImportLog.LogError(msg);
                        DataImportParm.Err.Add(msg);
                        // Every row of the batch gets the same message, also rows already updated
                        // from replies before the exception, such as when there are fewer replies
                        // than records.
                        foreach (DataRow r in batch) r["failMsg"] = msg;
                    }
                    pb_sync.Value = Math.Min(pb_sync.Maximum, pb_sync.Value + batch.Count);
                    // Clamped to the row count, for example 250 rows and the batch from 200 giving
                    // 250 / 250.
                    lbl_progress.Text = f.Title + "：已同步 " + Math.Min(rows.Count, start + batch.Count) + " / " + rows.Count;
                    pb_sync.Refresh();
                    lbl_progress.Refresh();
                }
            }
            btn_next.Enabled = true;
            _confirm.OpenInit(_frm, _result);
        }

        /// <summary>A row as the JSON record posted: members through CardModel.CardInfo, the other kinds as their columns.</summary>
        static JObject Record(string kind, DataRow r)
        {
            // Every column goes in as text, transId and failMsg included.
            JObject o = new JObject();
            foreach (DataColumn c in r.Table.Columns) o[c.ColumnName] = Convert.ToString(r[c]);
            if (kind == "CardInfo")
            {
                // Member rows are passed through the model class, so with Json.NET's default
                // settings names the model lacks are dropped and null properties are left out of
                // the record.
                o = JObject.FromObject(o.ToObject<DataImport.CardModel.CardInfo>(),
                    JsonSerializer.Create(new JsonSerializerSettings { NullValueHandling = NullValueHandling.Ignore }));
            }
            return o;
        }
    }
}
