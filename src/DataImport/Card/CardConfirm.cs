using System.Windows.Forms;
using DataImport.CardBLL;

namespace DataImport.Card
{
    /// <summary>
    /// Step 3 (confirm): the sync's totals, and the confirmation that tells the service the move is
    /// complete (from then on VipChangeStatus gives 1 and the wizard no longer opens).
    /// </summary>
    public class CardConfirm : UserControl
    {
        frmZtCard _frm;
        CardResult _result;
        readonly Label lbl_info;

        public CardConfirm()
        {
            lbl_info = CardFile.AddLabel(this, "lbl_info", 40, 30, 900, 400);
            CardFile.AddButton(this, "btn_next", "确认上云", 700, 450, (s, e) => Confirm());
            CardFile.AddButton(this, "btn_cancel", "取消", 840, 450, (s, e) => _frm.FunCan());
        }

        public void OpenInit(frmZtCard frm, CardResult result)
        {
            _frm = frm;
            _result = result;
            CardFile.ShowStep(frm, this, 3);
            string text = "";
            foreach (CardFile f in CardFile.Of(frm))
            {
                text += f.Title + "：共 " + f.Total + " 条，成功 " + f.Rows(false).Count + " 条，失败 " + f.Rows(true).Count + " 条\r\n";
            }
            lbl_info.Text = text + "\r\n确认上云后，当前商户不能再次同步会员信息。";
        }

        void Confirm()
        {
            string errmsg;
            if (CardDao.VipChangeComplete(out errmsg) == 1)
            {
                _result.OpenInit(_frm);
            }
            else
            {
                DataImportParm.Err.Add(errmsg);
                lbl_info.Text += "\r\n" + errmsg;
            }
        }
    }
}
