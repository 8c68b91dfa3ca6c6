namespace DataImport
{
    partial class frmZtExcel
    {
        /// <summary>
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// 清理所有正在使用的资源。
        /// </summary>
        /// <param name="disposing">如果应释放托管资源，为 true；否则为 false。</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows 窗体设计器生成的代码

        /// <summary>
        /// 设计器支持所需的方法
        /// </summary>
        private void InitializeComponent()
        {
            this.label1 = new System.Windows.Forms.Label();
            this.dvg_report = new System.Windows.Forms.DataGridView();
            ((System.ComponentModel.ISupportInitialize)(this.dvg_report)).BeginInit();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("宋体", 24F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.label1.ForeColor = System.Drawing.Color.Red;
            this.label1.Location = new System.Drawing.Point(52, 107);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(415, 33);
            this.label1.TabIndex = 1;
            this.label1.Text = "Excel 和 Txt 交互服务窗口";
            // 
            // dvg_report
            // 
            this.dvg_report.AllowUserToAddRows = false;
            this.dvg_report.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dvg_report.Location = new System.Drawing.Point(743, 530);
            this.dvg_report.Name = "dvg_report";
            this.dvg_report.RowTemplate.Height = 23;
            this.dvg_report.Size = new System.Drawing.Size(15, 10);
            this.dvg_report.TabIndex = 0;
            // 
            // frmZtExcel
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.Window;
            this.ClientSize = new System.Drawing.Size(10, 10);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.dvg_report);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Location = new System.Drawing.Point(0, 0);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmZtExcel";
            this.ShowIcon = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Excel处理";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmZtExcel_FormClosing);
            this.Load += new System.EventHandler(this.frmZtExcel_Load);
            this.Shown += new System.EventHandler(this.frmZtExcel_Shown);
            ((System.ComponentModel.ISupportInitialize)(this.dvg_report)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.DataGridView dvg_report;
        private System.Windows.Forms.Label label1;
    }
}
