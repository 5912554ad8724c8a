/*
 * Fixed-size progress dialog with a message label, a count label, a progress bar and a cancel
 * button, centred on screen with no control box and a wait cursor; the form itself only lays out
 * these controls.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace KiriToDotNetConvert
{
    public class FrmProgress : Form
    {
        public FrmProgress()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        private System.ComponentModel.IContainer components;
        internal System.Windows.Forms.Label lblCnt;
        internal System.Windows.Forms.Label lblMsg;
        internal System.Windows.Forms.ProgressBar ProgressBar;
        internal System.Windows.Forms.Button CmdCancel;

        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(FrmProgress));
            lblCnt = new System.Windows.Forms.Label();
            lblMsg = new System.Windows.Forms.Label();
            ProgressBar = new System.Windows.Forms.ProgressBar();
            CmdCancel = new System.Windows.Forms.Button();
            SuspendLayout();
            // 
            // lblCnt
            // 
            lblCnt.Location = new System.Drawing.Point(207, 61);
            lblCnt.Name = "lblCnt";
            lblCnt.Size = new System.Drawing.Size(156, 12);
            lblCnt.TabIndex = 5;
            lblCnt.Text = "0/0";
            lblCnt.TextAlign = ContentAlignment.MiddleRight;
            lblCnt.UseWaitCursor = true;
            // 
            // lblMsg
            // 
            lblMsg.AutoSize = true;
            lblMsg.Location = new System.Drawing.Point(27, 8);
            lblMsg.Name = "lblMsg";
            lblMsg.Size = new System.Drawing.Size(132, 12);
            lblMsg.TabIndex = 4;
            lblMsg.Text = "データをコンバートしてます。";
            lblMsg.UseWaitCursor = true;
            // 
            // ProgressBar
            // 
            ProgressBar.Location = new System.Drawing.Point(24, 28);
            ProgressBar.Name = "ProgressBar";
            ProgressBar.Size = new System.Drawing.Size(339, 30);
            ProgressBar.TabIndex = 3;
            ProgressBar.UseWaitCursor = true;
            // 
            // CmdCancel
            // 
            CmdCancel.Location = new System.Drawing.Point(288, 77);
            CmdCancel.Name = "CmdCancel";
            CmdCancel.Size = new System.Drawing.Size(75, 26);
            CmdCancel.TabIndex = 6;
            CmdCancel.Text = "キャンセル";
            CmdCancel.UseVisualStyleBackColor = true;
            CmdCancel.UseWaitCursor = true;
     
            // 
            // FrmProgress
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6.0F, 12.0F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(390, 113);
            ControlBox = false;
            this.Controls.Add(this.CmdCancel);
            this.Controls.Add(this.lblCnt);
            this.Controls.Add(this.lblMsg);
            this.Controls.Add(this.ProgressBar);
            FormBorderStyle = FormBorderStyle.FixedSingle;
            Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            Name = "FrmProgress";
            StartPosition = FormStartPosition.CenterScreen;
            Text = "処理状況";
            UseWaitCursor = true;
            ResumeLayout(false);
            PerformLayout();

        }
    }
}
