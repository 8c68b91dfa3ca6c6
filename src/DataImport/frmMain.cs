using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using DataImport.CardBLL;
using Lib_Common;
using MySqlConnector;

namespace DataImport
{
    /// <summary>
    /// 智慧海取数: product "oper" runs the Import_zh query of the kind after "|" (for example
    /// "zh|Item") on the source database ([Card] zh_conn) and writes the rows as the txt that
    /// export reads, then shows how many rows it wrote and closes.
    /// </summary>
    public partial class frmMain : Form
    {
        public string _oper = "";

        // Kind → txt name (as frmZtExcel names it) and query. ItemSup's and ItemPrice's names carry branch_no.
        private static readonly Dictionary<string, string[]> Kinds = new Dictionary<string, string[]>
        {
            { "CardInfo", new[] { "会员信息档案", Import_zh.GetVipInfo() } },
            { "Branch", new[] { "机构信息", Import_zh.GetBranchInfo() } },
            { "ItemCls", new[] { "类别档案", Import_zh.GetCls() } },
            { "ItemBand", new[] { "品牌档案", Import_zh.GetBrand() } },
            { "Unit", new[] { "单位档案", Import_zh.GetUnit() } },
            { "ItemDept", new[] { "部门档案", Import_zh.GetDept() } },
            { "Sup", new[] { "供应商档案", Import_zh.GetSup() } },
            { "ItemUnit", new[] { "多包装档案", Import_zh.GetItemUnit() } },
            { "Item", new[] { "商品档案", Import_zh.GetItems() } },
            { "ItemBar", new[] { "副条码档案", Import_zh.GetItemBar() } },
            { "ItemSup", new[] { "供货资格档案", Import_zh.GetItemSup() } },
            { "ItemPrice", new[] { "门店价格档案", Import_zh.GetItemPrice() } },
        };

        public frmMain(string oper)
        {
            InitializeComponent();
            if (oper.Contains("|"))
            {
                _oper = oper.Substring(oper.IndexOf("|") + 1);
            }
        }

        /// <summary>
        /// Runs the kind's query into its txt and returns the text shown to the user.
        /// </summary>
        public string Extract()
        {
            if (!Kinds.ContainsKey(_oper))
            {
                return _oper + " 没有智慧海取数SQL，未生成文件";
            }
            string name = Kinds[_oper][0] + (_oper == "ItemSup" || _oper == "ItemPrice" ? DataImportParm.branch_no : "") + ".txt";
            string conn = new IniHelper(DataImportParm.IniFile).ReadString("Card", "zh_conn", "");
            DataTable dt = new DataTable();
            using (MySqlDataAdapter da = new MySqlDataAdapter(Kinds[_oper][1], conn))
            {
                da.Fill(dt);
            }
            CardDao.CreateDirectory(DataImportParm.TxtPath);
            if (CardDao.ExportTxtFile(dt, DataImportParm.TxtPath + @"\" + name) != 1)
            {
                return "生成" + name + "失败";
            }
            return name + " 已写入 " + dt.Rows.Count + " 行";
        }

        private void frmMain_Shown(object sender, EventArgs e)
        {
            try
            {
                lbl_msg.Text = Extract();
            }
            catch (Exception ex)
            {
                lbl_msg.Text = "取数异常:" + ex.Message;
            }
            ImportLog.LogInfo(lbl_msg.Text);
            // The count stays on screen a moment, then the window closes by itself.
            tm_close.Start();
        }

        private void tm_close_Tick(object sender, EventArgs e)
        {
            tm_close.Stop();
            Close();
        }
    }
}
