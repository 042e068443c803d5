namespace DORTAVEL
{
    partial class frmSkillExam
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmSkillExam));
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.tslExamInfo = new System.Windows.Forms.ToolStripLabel();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.tslUserInfo = new System.Windows.Forms.ToolStripLabel();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.tslExamTime = new System.Windows.Forms.ToolStripLabel();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.tsbViewPaper = new System.Windows.Forms.ToolStripButton();
            this.tsbOpenANSFolder = new System.Windows.Forms.ToolStripButton();
            this.tsbReloadFiles = new System.Windows.Forms.ToolStripButton();
            this.tsbCodeJudge = new System.Windows.Forms.ToolStripButton();
            this.tsbAppInventor = new System.Windows.Forms.ToolStripButton();
            this.tsbExit = new System.Windows.Forms.ToolStripButton();
            this.bkw = new System.ComponentModel.BackgroundWorker();
            this.toolStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // toolStrip1
            // 
            this.toolStrip1.BackColor = System.Drawing.Color.LightSlateGray;
            this.toolStrip1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.toolStrip1.ImageScalingSize = new System.Drawing.Size(32, 32);
            this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tslExamInfo,
            this.toolStripSeparator1,
            this.tslUserInfo,
            this.toolStripSeparator2,
            this.tslExamTime,
            this.toolStripSeparator3,
            this.tsbViewPaper,
            this.tsbOpenANSFolder,
            this.tsbReloadFiles,
            this.tsbCodeJudge,
            this.tsbAppInventor,
            this.tsbExit});
            this.toolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow;
            this.toolStrip1.Location = new System.Drawing.Point(0, 0);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Padding = new System.Windows.Forms.Padding(0, 0, 2, 0);
            this.toolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System;
            this.toolStrip1.Size = new System.Drawing.Size(964, 40);
            this.toolStrip1.TabIndex = 0;
            this.toolStrip1.Text = "toolStrip1";
            // 
            // tslExamInfo
            // 
            this.tslExamInfo.BackColor = System.Drawing.SystemColors.Control;
            this.tslExamInfo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.tslExamInfo.Font = new System.Drawing.Font("微軟正黑體", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.tslExamInfo.ForeColor = System.Drawing.Color.White;
            this.tslExamInfo.Name = "tslExamInfo";
            this.tslExamInfo.Size = new System.Drawing.Size(396, 37);
            this.tslExamInfo.Text = "基礎物件導向視窗及資料庫程式設計(Visual Basic 2010實用級)";
            this.tslExamInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 40);
            // 
            // tslUserInfo
            // 
            this.tslUserInfo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.tslUserInfo.Font = new System.Drawing.Font("微軟正黑體", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.tslUserInfo.ForeColor = System.Drawing.Color.White;
            this.tslUserInfo.Name = "tslUserInfo";
            this.tslUserInfo.Size = new System.Drawing.Size(293, 37);
            this.tslUserInfo.Text = "A234567890, abcdefghijklmnopqrstuvwxyz";
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(6, 40);
            // 
            // tslExamTime
            // 
            this.tslExamTime.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.tslExamTime.Font = new System.Drawing.Font("微軟正黑體", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.tslExamTime.ForeColor = System.Drawing.Color.White;
            this.tslExamTime.Name = "tslExamTime";
            this.tslExamTime.Size = new System.Drawing.Size(92, 37);
            this.tslExamTime.Text = "88:88 / 88:88";
            this.tslExamTime.TextChanged += new System.EventHandler(this.tslExamTime_TextChanged);
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            this.toolStripSeparator3.Size = new System.Drawing.Size(6, 40);
            // 
            // tsbViewPaper
            // 
            this.tsbViewPaper.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbViewPaper.Image = ((System.Drawing.Image)(resources.GetObject("tsbViewPaper.Image")));
            this.tsbViewPaper.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.tsbViewPaper.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbViewPaper.Name = "tsbViewPaper";
            this.tsbViewPaper.Size = new System.Drawing.Size(36, 37);
            this.tsbViewPaper.Click += new System.EventHandler(this.tsbViewPaper_Click);
            // 
            // tsbOpenANSFolder
            // 
            this.tsbOpenANSFolder.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbOpenANSFolder.Image = ((System.Drawing.Image)(resources.GetObject("tsbOpenANSFolder.Image")));
            this.tsbOpenANSFolder.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbOpenANSFolder.Name = "tsbOpenANSFolder";
            this.tsbOpenANSFolder.Size = new System.Drawing.Size(36, 37);
            this.tsbOpenANSFolder.Click += new System.EventHandler(this.tsbOpenANSFolder_Click);
            // 
            // tsbReloadFiles
            // 
            this.tsbReloadFiles.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbReloadFiles.Image = ((System.Drawing.Image)(resources.GetObject("tsbReloadFiles.Image")));
            this.tsbReloadFiles.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbReloadFiles.Name = "tsbReloadFiles";
            this.tsbReloadFiles.Size = new System.Drawing.Size(36, 37);
            this.tsbReloadFiles.Visible = false;
            this.tsbReloadFiles.Click += new System.EventHandler(this.tsbReloadFiles_Click);
            // 
            // tsbCodeJudge
            // 
            this.tsbCodeJudge.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbCodeJudge.Image = ((System.Drawing.Image)(resources.GetObject("tsbCodeJudge.Image")));
            this.tsbCodeJudge.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbCodeJudge.Name = "tsbCodeJudge";
            this.tsbCodeJudge.Size = new System.Drawing.Size(36, 37);
            this.tsbCodeJudge.Visible = false;
            this.tsbCodeJudge.Click += new System.EventHandler(this.tsbCodeJudge_Click);
            // 
            // tsbAppInventor
            // 
            this.tsbAppInventor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbAppInventor.Image = ((System.Drawing.Image)(resources.GetObject("tsbAppInventor.Image")));
            this.tsbAppInventor.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbAppInventor.Name = "tsbAppInventor";
            this.tsbAppInventor.Size = new System.Drawing.Size(36, 37);
            this.tsbAppInventor.Visible = false;
            this.tsbAppInventor.Click += new System.EventHandler(this.tsbAppInventor_Click);
            // 
            // tsbExit
            // 
            this.tsbExit.BackColor = System.Drawing.Color.PowderBlue;
            this.tsbExit.Font = new System.Drawing.Font("微軟正黑體", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.tsbExit.ForeColor = System.Drawing.SystemColors.ControlText;
            this.tsbExit.Image = ((System.Drawing.Image)(resources.GetObject("tsbExit.Image")));
            this.tsbExit.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbExit.Name = "tsbExit";
            this.tsbExit.Size = new System.Drawing.Size(105, 36);
            this.tsbExit.Text = "結束測驗";
            this.tsbExit.Click += new System.EventHandler(this.tsbExit_Click);
            // 
            // bkw
            // 
            this.bkw.WorkerReportsProgress = true;
            this.bkw.WorkerSupportsCancellation = true;
            this.bkw.DoWork += new System.ComponentModel.DoWorkEventHandler(this.bkw_DoWork);
            this.bkw.RunWorkerCompleted += new System.ComponentModel.RunWorkerCompletedEventHandler(this.bkw_RunWorkerCompleted);
            // 
            // frmSkillExam
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(9F, 19F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.Control;
            this.ClientSize = new System.Drawing.Size(964, 40);
            this.Controls.Add(this.toolStrip1);
            this.DoubleBuffered = true;
            this.Font = new System.Drawing.Font("微軟正黑體", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.Name = "frmSkillExam";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmSkillExam_FormClosing);
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.frmSkillExam_FormClosed);
            this.Load += new System.EventHandler(this.frmSkillExam_Load);
            this.Shown += new System.EventHandler(this.frmSkillExam_Shown);
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        private System.Windows.Forms.ToolStrip toolStrip1;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripButton tsbViewPaper;
        private System.Windows.Forms.ToolStripButton tsbReloadFiles;
        private System.Windows.Forms.ToolStripButton tsbAppInventor;
        private System.Windows.Forms.ToolStripButton tsbOpenANSFolder;
        private System.Windows.Forms.ToolStripButton tsbExit;
        private System.Windows.Forms.ToolStripLabel tslExamInfo;
        private System.ComponentModel.BackgroundWorker bkw;
        private System.Windows.Forms.ToolStripLabel tslUserInfo;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStripLabel tslExamTime;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator3;
        private System.Windows.Forms.ToolStripButton tsbCodeJudge;
    }
}
