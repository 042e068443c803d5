namespace DORTAVEL
{
    partial class frmLogin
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

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmLogin));
            this.picSystemName = new System.Windows.Forms.PictureBox();
            this.labVersionNo = new System.Windows.Forms.Label();
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.labExamWorkerPWD = new System.Windows.Forms.Label();
            this.labExamWorker = new System.Windows.Forms.Label();
            this.labLoginID = new System.Windows.Forms.Label();
            this.txtExamWorkerPWD = new System.Windows.Forms.TextBox();
            this.txtExamWorker = new System.Windows.Forms.TextBox();
            this.txtLoginID = new System.Windows.Forms.TextBox();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            this.panel1 = new System.Windows.Forms.Panel();
            this.btnSetIP = new System.Windows.Forms.Button();
            this.txtWarning = new System.Windows.Forms.TextBox();
            this.labWarning = new System.Windows.Forms.Label();
            this.timer1 = new System.Windows.Forms.Timer(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.picSystemName)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // picSystemName
            // 
            this.picSystemName.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("picSystemName.BackgroundImage")));
            this.picSystemName.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom;
            this.picSystemName.Location = new System.Drawing.Point(41, 28);
            this.picSystemName.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.picSystemName.Name = "picSystemName";
            this.picSystemName.Size = new System.Drawing.Size(402, 66);
            this.picSystemName.TabIndex = 1;
            this.picSystemName.TabStop = false;
            // 
            // labVersionNo
            // 
            this.labVersionNo.AutoSize = true;
            this.labVersionNo.Font = new System.Drawing.Font("微軟正黑體", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.labVersionNo.Location = new System.Drawing.Point(318, 99);
            this.labVersionNo.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.labVersionNo.Name = "labVersionNo";
            this.labVersionNo.Size = new System.Drawing.Size(96, 19);
            this.labVersionNo.TabIndex = 2;
            this.labVersionNo.Text = "Ver:2018.00";
            // 
            // splitContainer1
            // 
            this.splitContainer1.IsSplitterFixed = true;
            this.splitContainer1.Location = new System.Drawing.Point(41, 148);
            this.splitContainer1.Name = "splitContainer1";
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.labExamWorkerPWD);
            this.splitContainer1.Panel1.Controls.Add(this.labExamWorker);
            this.splitContainer1.Panel1.Controls.Add(this.labLoginID);
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.txtExamWorkerPWD);
            this.splitContainer1.Panel2.Controls.Add(this.txtExamWorker);
            this.splitContainer1.Panel2.Controls.Add(this.txtLoginID);
            this.splitContainer1.Size = new System.Drawing.Size(380, 40);
            this.splitContainer1.SplitterDistance = 201;
            this.splitContainer1.SplitterWidth = 1;
            this.splitContainer1.TabIndex = 3;
            // 
            // labExamWorkerPWD
            // 
            this.labExamWorkerPWD.AutoSize = true;
            this.labExamWorkerPWD.Location = new System.Drawing.Point(13, 78);
            this.labExamWorkerPWD.Name = "labExamWorkerPWD";
            this.labExamWorkerPWD.Size = new System.Drawing.Size(40, 19);
            this.labExamWorkerPWD.TabIndex = 2;
            this.labExamWorkerPWD.Text = "pwd";
            this.labExamWorkerPWD.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.labExamWorkerPWD.Visible = false;
            // 
            // labExamWorker
            // 
            this.labExamWorker.AutoSize = true;
            this.labExamWorker.Location = new System.Drawing.Point(13, 45);
            this.labExamWorker.Name = "labExamWorker";
            this.labExamWorker.Size = new System.Drawing.Size(23, 19);
            this.labExamWorker.TabIndex = 1;
            this.labExamWorker.Text = "id";
            this.labExamWorker.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.labExamWorker.Visible = false;
            // 
            // labLoginID
            // 
            this.labLoginID.AutoSize = true;
            this.labLoginID.Location = new System.Drawing.Point(12, 12);
            this.labLoginID.Name = "labLoginID";
            this.labLoginID.Size = new System.Drawing.Size(24, 19);
            this.labLoginID.TabIndex = 0;
            this.labLoginID.Text = "ID";
            this.labLoginID.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // txtExamWorkerPWD
            // 
            this.txtExamWorkerPWD.Font = new System.Drawing.Font("微軟正黑體", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.txtExamWorkerPWD.Location = new System.Drawing.Point(2, 75);
            this.txtExamWorkerPWD.Name = "txtExamWorkerPWD";
            this.txtExamWorkerPWD.PasswordChar = '*';
            this.txtExamWorkerPWD.Size = new System.Drawing.Size(199, 27);
            this.txtExamWorkerPWD.TabIndex = 2;
            this.txtExamWorkerPWD.Visible = false;
            this.txtExamWorkerPWD.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtExamWorkerPWD_KeyDown);
            // 
            // txtExamWorker
            // 
            this.txtExamWorker.Font = new System.Drawing.Font("微軟正黑體", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.txtExamWorker.Location = new System.Drawing.Point(2, 42);
            this.txtExamWorker.Name = "txtExamWorker";
            this.txtExamWorker.Size = new System.Drawing.Size(199, 27);
            this.txtExamWorker.TabIndex = 1;
            this.txtExamWorker.TabStop = false;
            this.txtExamWorker.Visible = false;
            // 
            // txtLoginID
            // 
            this.txtLoginID.Font = new System.Drawing.Font("微軟正黑體", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.txtLoginID.Location = new System.Drawing.Point(3, 9);
            this.txtLoginID.Name = "txtLoginID";
            this.txtLoginID.Size = new System.Drawing.Size(172, 27);
            this.txtLoginID.TabIndex = 0;
            this.txtLoginID.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtLoginID_KeyDown);
            // 
            // btnCancel
            // 
            this.btnCancel.BackColor = System.Drawing.Color.White;
            this.btnCancel.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnCancel.BackgroundImage")));
            this.btnCancel.Font = new System.Drawing.Font("微軟正黑體", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.btnCancel.ForeColor = System.Drawing.Color.White;
            this.btnCancel.Location = new System.Drawing.Point(139, 6);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(95, 32);
            this.btnCancel.TabIndex = 7;
            this.btnCancel.UseVisualStyleBackColor = false;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnOK
            // 
            this.btnOK.BackColor = System.Drawing.Color.White;
            this.btnOK.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnOK.BackgroundImage")));
            this.btnOK.Font = new System.Drawing.Font("微軟正黑體", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.btnOK.ForeColor = System.Drawing.Color.White;
            this.btnOK.Location = new System.Drawing.Point(17, 6);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(95, 32);
            this.btnOK.TabIndex = 6;
            this.btnOK.UseVisualStyleBackColor = false;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.btnSetIP);
            this.panel1.Controls.Add(this.btnOK);
            this.panel1.Controls.Add(this.btnCancel);
            this.panel1.Location = new System.Drawing.Point(107, 239);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(365, 41);
            this.panel1.TabIndex = 10;
            // 
            // btnSetIP
            // 
            this.btnSetIP.BackColor = System.Drawing.Color.White;
            this.btnSetIP.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnSetIP.BackgroundImage")));
            this.btnSetIP.Font = new System.Drawing.Font("微軟正黑體", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.btnSetIP.ForeColor = System.Drawing.Color.White;
            this.btnSetIP.Location = new System.Drawing.Point(249, 6);
            this.btnSetIP.Name = "btnSetIP";
            this.btnSetIP.Size = new System.Drawing.Size(95, 32);
            this.btnSetIP.TabIndex = 8;
            this.btnSetIP.Text = "設定伺服器";
            this.btnSetIP.UseVisualStyleBackColor = false;
            this.btnSetIP.Visible = false;
            this.btnSetIP.Click += new System.EventHandler(this.btnSetIP_Click);
            // 
            // txtWarning
            // 
            this.txtWarning.BackColor = System.Drawing.Color.White;
            this.txtWarning.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.txtWarning.Cursor = System.Windows.Forms.Cursors.Default;
            this.txtWarning.Font = new System.Drawing.Font("微軟正黑體", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.txtWarning.ForeColor = System.Drawing.Color.Red;
            this.txtWarning.Location = new System.Drawing.Point(12, 286);
            this.txtWarning.Multiline = true;
            this.txtWarning.Name = "txtWarning";
            this.txtWarning.ReadOnly = true;
            this.txtWarning.Size = new System.Drawing.Size(456, 52);
            this.txtWarning.TabIndex = 11;
            this.txtWarning.TabStop = false;
            this.txtWarning.Enter += new System.EventHandler(this.txtWarning_Enter);
            // 
            // labWarning
            // 
            this.labWarning.AutoSize = true;
            this.labWarning.ForeColor = System.Drawing.Color.Red;
            this.labWarning.Location = new System.Drawing.Point(12, 346);
            this.labWarning.Name = "labWarning";
            this.labWarning.Size = new System.Drawing.Size(0, 19);
            this.labWarning.TabIndex = 12;
            // 
            // timer1
            // 
            this.timer1.Interval = 3000;
            this.timer1.Tick += new System.EventHandler(this.timer1_Tick);
            // 
            // frmLogin
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(9F, 19F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(484, 395);
            this.Controls.Add(this.labWarning);
            this.Controls.Add(this.txtWarning);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.splitContainer1);
            this.Controls.Add(this.labVersionNo);
            this.Controls.Add(this.picSystemName);
            this.DoubleBuffered = true;
            this.Font = new System.Drawing.Font("微軟正黑體", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.Name = "frmLogin";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "frmLogin";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmLogin_FormClosing);
            this.Load += new System.EventHandler(this.frmLogin_Load);
            this.Shown += new System.EventHandler(this.frmLogin_Shown);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.frmLogin_KeyDown);
            ((System.ComponentModel.ISupportInitialize)(this.picSystemName)).EndInit();
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel1.PerformLayout();
            this.splitContainer1.Panel2.ResumeLayout(false);
            this.splitContainer1.Panel2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).EndInit();
            this.splitContainer1.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.PictureBox picSystemName;
        private System.Windows.Forms.Label labVersionNo;
        private System.Windows.Forms.SplitContainer splitContainer1;
        private System.Windows.Forms.Label labLoginID;
        private System.Windows.Forms.TextBox txtLoginID;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Label labExamWorkerPWD;
        private System.Windows.Forms.Label labExamWorker;
        private System.Windows.Forms.TextBox txtExamWorkerPWD;
        private System.Windows.Forms.TextBox txtExamWorker;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.TextBox txtWarning;
        private System.Windows.Forms.Label labWarning;
        private System.Windows.Forms.Timer timer1;
        private System.Windows.Forms.Button btnSetIP;
    }
}
