using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DataImport
{
    partial class frmZtCard
    {
        /// <summary>
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private UIControl.UCTitile uc_title;
        private Card.CardSync cardSync1;
        private Card.CardResult cardResult1;
        private Card.CardInfo cardInfo1;
        private Card.CardConfirm cardConfirm1;
        private System.Windows.Forms.Panel pl_main;
    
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
        /// 设计器支持所需的方法 - 不要修改
        /// 使用代码编辑器修改此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.cardConfirm1 = new Card.CardConfirm();
            this.cardInfo1 = new Card.CardInfo();
            this.cardResult1 = new Card.CardResult();
            this.cardSync1 = new Card.CardSync();
            this.uc_title = new DataImport.UIControl.UCTitile();
            this.pl_main = new System.Windows.Forms.Panel();
            this.pl_main.SuspendLayout();
            this.SuspendLayout();
            // 
            // cardConfirm1
            // 
            this.cardConfirm1.BackColor = System.Drawing.Color.White;
            this.cardConfirm1.Location = new System.Drawing.Point(142, 48);
            this.cardConfirm1.Name = "cardConfirm1";
            this.cardConfirm1.Size = new System.Drawing.Size(306, 182);
            this.cardConfirm1.TabIndex = 4;
            // 
            // cardInfo1
            // 
            this.cardInfo1.BackColor = System.Drawing.Color.White;
            this.cardInfo1.Location = new System.Drawing.Point(124, 266);
            this.cardInfo1.Name = "cardInfo1";
            this.cardInfo1.Size = new System.Drawing.Size(385, 234);
            this.cardInfo1.TabIndex = 2;
            // 
            // cardResult1
            // 
            this.cardResult1.BackColor = System.Drawing.Color.White;
            this.cardResult1.Location = new System.Drawing.Point(515, 101);
            this.cardResult1.Name = "cardResult1";
            this.cardResult1.Size = new System.Drawing.Size(284, 197);
            this.cardResult1.TabIndex = 5;
            // 
            // cardSync1
            // 
            this.cardSync1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cardSync1.BackColor = System.Drawing.Color.White;
            this.cardSync1.Location = new System.Drawing.Point(442, 155);
            this.cardSync1.Name = "cardSync1";
            this.cardSync1.Size = new System.Drawing.Size(435, 252);
            this.cardSync1.TabIndex = 3;
            // 
            // uc_title
            // 
            this.uc_title.BackColor = System.Drawing.Color.White;
            this.uc_title.Dock = System.Windows.Forms.DockStyle.Top;
            this.uc_title.Location = new System.Drawing.Point(0, 0);
            this.uc_title.Name = "uc_title";
            this.uc_title.Size = new System.Drawing.Size(1024, 90);
            this.uc_title.TabIndex = 1;
            // 
            // pl_main
            // 
            this.pl_main.Controls.Add(this.cardConfirm1);
            this.pl_main.Controls.Add(this.cardResult1);
            this.pl_main.Controls.Add(this.cardInfo1);
            this.pl_main.Controls.Add(this.cardSync1);
            this.pl_main.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pl_main.Location = new System.Drawing.Point(0, 90);
            this.pl_main.Name = "pl_main";
            this.pl_main.Size = new System.Drawing.Size(1024, 678);
            this.pl_main.TabIndex = 6;
            // 
            // frmZtCard
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(1024, 768);
            this.ControlBox = false;
            this.Controls.Add(this.pl_main);
            this.Controls.Add(this.uc_title);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Location = new System.Drawing.Point(0, 0);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmZtCard";
            this.ShowIcon = false;
            this.Text = "数据导入工具【会员同步】";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmZtCard_FormClosing);
            this.Load += new System.EventHandler(this.frmZtCard_Load);
            this.Shown += new System.EventHandler(this.frmZtCard_Shown);
            this.pl_main.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion
    }
}
