/*
 * Shows the sync report in cardReport1. It is used either for a view operation, where the upload
 * status comes from VipChangeStatus, or with results passed to the seven-argument constructor,
 * which fills the report immediately. The string constructor keeps the text after the first "|" as
 * _oper. Load runs OpenInit with that value unless Mode is "Excel", a value only the result
 * constructor here assigns.
 */
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using DataImport;


namespace DataImport
{
    public partial class frmZtCardView : ImportParentForm
    {
        public string Returns { get; set; }

        public string TotalRow = "";
        public string SuccessRow = "";
        public string FailRow = "";
        public string ModeName = "";
        public string Mode = "";
        public string Excelfile = "";
        public string _oper = "";

        public DataTable dt_temp;

        public frmZtCardView()
        {
            InitializeComponent();
            SetForeform(this.Handle);
            this.Activate();
            this.Location = new Point(DataImportParm.FromPositionX, DataImportParm.FromPositionY);
        }

        public frmZtCardView(string oper)
        {
            InitializeComponent();
            SetForeform(this.Handle);
            this.Activate();
            if (oper.Contains("|") == true)
            {

                // For example, "view|CardInfo" gives "CardInfo", and "a|b|c" gives "b|c". Without
                // a "|", _oper stays "".
                _oper = oper.Substring(oper.IndexOf("|") + 1, oper.Length - oper.IndexOf("|") - 1);

            }

            this.Location = new Point(DataImportParm.FromPositionX, DataImportParm.FromPositionY);
        }
        public frmZtCardView(DataTable dt, string mode, string fname, string file, string totalRow, string successRow, string failRow)
        {
            InitializeComponent();
            SetForeform(this.Handle);
            this.Location = new Point(DataImportParm.FromPositionX, DataImportParm.FromPositionY);
            dt_temp = dt;
            Mode = mode;
            ModeName = fname;
            TotalRow = totalRow;
            SuccessRow = successRow;
            FailRow = failRow;
            Excelfile = file;
            cardReport1.Dock = DockStyle.Fill;

            cardReport1.Visible = true;

            // _oper is still "" at this point, and status is passed as "".
            cardReport1.OpenInit(this, _oper, mode, dt_temp, fname, file, totalRow, successRow, failRow, "");

        }

        /// <summary>
        /// Keeps the form hidden while the status query runs, then shows the report in "view" mode
        /// with no table and the count fields as they stand, which are empty unless set.
        /// </summary>
        public void OpenInit(string oper)
        {

            DataImport.CardBLL.CardDao.CardClsDictionayList();



            this.Visible = false;
            this.Opacity = 0;

            string errrmsg = "";
            string status = "";

            int ret = DataImport.CardBLL.CardDao.VipChangeStatus(out errrmsg);

            // Only 1 sets status to "1"; any other result, including -1, leaves it empty.
            if (ret == 1)
            {

              
                status="1";
            }

            
            this.Visible = true;
            this.Opacity = 1;

            cardReport1.Dock = DockStyle.Fill;

            cardReport1.Visible = true;

            cardReport1.OpenInit(this,oper ,"view", null, ModeName, Excelfile, TotalRow, SuccessRow, FailRow,status);


        }

        private void frmZtCardView_Load(object sender, EventArgs e)
        {
            if (Mode != "Excel")
            {
                OpenInit(_oper);
            }

            this.TopMost = true;

        }

        private void frmZtCardView_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Null or empty becomes "1", so closing without a result reports success to OpenIni.
            if (string.IsNullOrEmpty(Returns))
            {
                Returns = "1";
            }
        }

        private void frmZtCardView_Shown(object sender, EventArgs e)
        {
            SetMouseClick(Location.X + this.Width / 2, Location.Y + 20);

        }

        private void cardReport1_Load(object sender, EventArgs e)
        {

        }



    }
}
