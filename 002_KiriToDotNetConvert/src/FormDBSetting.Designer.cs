namespace KiriToDotNetConvert
{
    partial class FormDBSetting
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormDBSetting));
            this.CmdRefDB = new System.Windows.Forms.Button();
            this.label5 = new System.Windows.Forms.Label();
            this.tbDBPath = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.CmdEnd = new System.Windows.Forms.Button();
            this.CmdSave = new System.Windows.Forms.Button();
            this.ofd = new System.Windows.Forms.OpenFileDialog();
            this.SuspendLayout();
            // 
            // CmdRefDB
            // 
            this.CmdRefDB.Location = new System.Drawing.Point(575, 55);
            this.CmdRefDB.Name = "CmdRefDB";
            this.CmdRefDB.Size = new System.Drawing.Size(55, 22);
            this.CmdRefDB.TabIndex = 11;
            this.CmdRefDB.Text = "参照";
            this.CmdRefDB.UseVisualStyleBackColor = true;
            this.CmdRefDB.Click += new System.EventHandler(this.CmdRefDB_Click);
            // 
            // label5
            // 
            this.label5.BackColor = System.Drawing.Color.YellowGreen;
            this.label5.Font = new System.Drawing.Font("MS UI Gothic", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label5.ForeColor = System.Drawing.Color.White;
            this.label5.Location = new System.Drawing.Point(31, 9);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(312, 27);
            this.label5.TabIndex = 12;
            this.label5.Text = "School PRO学校会計データベース設定";
            this.label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // tbDBPath
            // 
            this.tbDBPath.Font = new System.Drawing.Font("MS UI Gothic", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.tbDBPath.Location = new System.Drawing.Point(199, 54);
            this.tbDBPath.Name = "tbDBPath";
            this.tbDBPath.Size = new System.Drawing.Size(372, 22);
            this.tbDBPath.TabIndex = 10;
            // 
            // label1
            // 
            this.label1.Font = new System.Drawing.Font("MS UI Gothic", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.label1.Location = new System.Drawing.Point(74, 50);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(123, 27);
            this.label1.TabIndex = 9;
            this.label1.Text = "データベースパス：";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // CmdEnd
            // 
            this.CmdEnd.Font = new System.Drawing.Font("ＭＳ ゴシック", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.CmdEnd.Location = new System.Drawing.Point(540, 97);
            this.CmdEnd.Name = "CmdEnd";
            this.CmdEnd.Size = new System.Drawing.Size(90, 30);
            this.CmdEnd.TabIndex = 14;
            this.CmdEnd.Text = "終　了";
            this.CmdEnd.UseVisualStyleBackColor = true;
            this.CmdEnd.Click += new System.EventHandler(this.CmdEnd_Click);
            // 
            // CmdSave
            // 
            this.CmdSave.Font = new System.Drawing.Font("ＭＳ ゴシック", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.CmdSave.Location = new System.Drawing.Point(417, 97);
            this.CmdSave.Name = "CmdSave";
            this.CmdSave.Size = new System.Drawing.Size(90, 30);
            this.CmdSave.TabIndex = 13;
            this.CmdSave.Text = "保　存";
            this.CmdSave.UseVisualStyleBackColor = true;
            this.CmdSave.Click += new System.EventHandler(this.CmdSave_Click);
            // 
            // ofd
            // 
            this.ofd.FileName = "openFileDialog1";
            // 
            // FormDBSetting
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(651, 151);
            this.Controls.Add(this.CmdEnd);
            this.Controls.Add(this.CmdSave);
            this.Controls.Add(this.CmdRefDB);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.tbDBPath);
            this.Controls.Add(this.label1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormDBSetting";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "データベース設定";
            this.Load += new System.EventHandler(this.FormDBSetting_Load);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        private System.Windows.Forms.Button CmdRefDB;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.TextBox tbDBPath;
        private System.Windows.Forms.Label label1;
        internal System.Windows.Forms.Button CmdEnd;
        internal System.Windows.Forms.Button CmdSave;
        private System.Windows.Forms.OpenFileDialog ofd;
    }
}
