/*
 * Card sync form. On load it asks VipChangeStatus whether member data was already uploaded (1) or
 * whether the check failed (-1), and in either case it stores a message in Returns and calls FunOk
 * without ever becoming visible. Any other result makes it visible and hands it and its four card
 * panels to cardInfo1.OpenInit. OpenIni reads Returns after the dialog ends.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using DataImport;
using Lib_Common;

namespace DataImport
{
    public partial class frmZtCard : ImportParentForm
    {
        IniHelper _ini;
   

        public DataTable dt_cardcls;
        public DataTable dt_cardinfo;
        public DataTable dt_cardtype;

        public frmZtCard()
        {
            InitializeComponent();
            SetForeform(this.Handle);
            this.Activate();
            this.Location = new Point(DataImportParm.FromPositionX, DataImportParm.FromPositionY);
        }



        public void SetPage(int page)
        {
            uc_title.PageDisplay(page);
        }

        public frmZtCard(string oper)
        {
            InitializeComponent();
            // Starts invisible; only the continue branch of Load sets Opacity to 1.
            this.Opacity = 0;
            SetForeform(this.Handle);
            this.Activate();
            this.Location = new Point(DataImportParm.FromPositionX, DataImportParm.FromPositionY);
        }

       

        private void frmZtCard_Load(object sender, EventArgs e)
        {
            try
            {

                // Changes the shared IniFile value, so later readers see the newtools copy rather
                // than the startup one. This _ini is separate from ImportFun._ini.
                DataImportParm.IniFile = DataImportParm.RunPath + @"\DataImport.ini";

                _ini = new IniHelper(DataImportParm.IniFile);

                ret = DataImport.CardBLL.CardDao.VipChangeStatus(out errmsg);

                if (ret == 1)
                {

                    ImportLog.LogInfo("当前商户已完成会员信息上云，不能再继续上云！");

                    Returns = "当前商户已完成会员信息上云，不能再继续上云!";

                    FunOk();

                }
                else if (ret == -1)
                {

                    Returns = errmsg;
                    FunOk();

                }
                else
                {
                    this.Opacity = 1;


                    DataImportParm.Err = new List<string>();


                    uc_title.Dock = DockStyle.Top;
                    pl_main.Dock = DockStyle.Top;


                    cardInfo1.OpenInit(this, cardInfo1
                        , cardSync1
                        , cardConfirm1
                        , cardResult1);

                }
               
            }
            catch (Exception ex) 
            {
                ImportLog.LogInfo("界面初始化失败!" + ex.Message); 
                // errmsg may still be empty here, and the closing handler turns empty into "1",
                // so the exception message is used instead.
                Returns = string.IsNullOrEmpty(errmsg) ? "界面初始化失败!" + ex.Message : errmsg;
                FunOk();
            }




        }

        private void frmZtCard_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Only an empty string becomes "1". A Returns that was never assigned stays null, and
            // OpenIni records it as a failure.
            if (Returns == "")
            {
                Returns = "1";
            }
           
        }

        public string Returns { get; set; }

        public string errmsg = "";
        
        public int ret;
       

        /// <summary>
        /// Clears Returns before the base cancel logic. If the form then closes with Returns still
        /// empty, the closing handler reports "1".
        /// </summary>
        public override void FunCan()
        {
            Returns = "";
            base.FunCan();
        }

        private void frmZtCard_Shown(object sender, EventArgs e)
        {
            // Clicks at the form's horizontal centre, 20 px below its top edge; at (0,0) with
            // width 1024 that is (512,20).
            SetMouseClick(Location.X+this.Width/2, Location.Y+20);
        }

    }




}
