namespace DataImport
{
    partial class frmMain
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.lbl_msg = new System.Windows.Forms.Label();
            this.tm_close = new System.Windows.Forms.Timer(this.components);
            this.SuspendLayout();
            // 
            // lbl_msg
            // 
            this.lbl_msg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lbl_msg.Name = "lbl_msg";
            this.lbl_msg.Text = "正在从智慧海取数...";
            this.lbl_msg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // tm_close
            // 
            this.tm_close.Interval = 1500;
            this.tm_close.Tick += new System.EventHandler(this.tm_close_Tick);
            // 
            // frmMain
            // 
            this.ClientSize = new System.Drawing.Size(420, 120);
            this.Controls.Add(this.lbl_msg);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmMain";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "智慧海取数";
            this.Shown += new System.EventHandler(this.frmMain_Shown);
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.Label lbl_msg;
        private System.Windows.Forms.Timer tm_close;
    }
}
