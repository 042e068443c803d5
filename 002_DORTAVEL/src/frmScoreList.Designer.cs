namespace DORTAVEL
{
    partial class frmScoreList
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmScoreList));
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle4 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle5 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle6 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle7 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle8 = new System.Windows.Forms.DataGridViewCellStyle();
            this.panel1 = new System.Windows.Forms.Panel();
            this.labID = new System.Windows.Forms.Label();
            this.labEXAMNO = new System.Windows.Forms.Label();
            this.panel3 = new System.Windows.Forms.Panel();
            this.btnOK = new System.Windows.Forms.Button();
            this.panelSkill = new System.Windows.Forms.Panel();
            this.txtFileList = new System.Windows.Forms.TextBox();
            this.labSkillScore = new System.Windows.Forms.Label();
            this.panelFillBlank = new System.Windows.Forms.Panel();
            this.txtAutoScore = new System.Windows.Forms.TextBox();
            this.dgvFillBlank = new System.Windows.Forms.DataGridView();
            this.dataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn2 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.labFillBlankQCount = new System.Windows.Forms.Label();
            this.labFillBlankScore = new System.Windows.Forms.Label();
            this.panelCourse = new System.Windows.Forms.Panel();
            this.dgvCourse = new System.Windows.Forms.DataGridView();
            this.Column1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Column2 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.labCourseQCount = new System.Windows.Forms.Label();
            this.labCourseScore = new System.Windows.Forms.Label();
            this.panelScoreSum = new System.Windows.Forms.Panel();
            this.labScoreSum = new System.Windows.Forms.Label();
            this.labSkillSum = new System.Windows.Forms.Label();
            this.labCourseSum = new System.Windows.Forms.Label();
            this.panel1.SuspendLayout();
            this.panel3.SuspendLayout();
            this.panelSkill.SuspendLayout();
            this.panelFillBlank.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvFillBlank)).BeginInit();
            this.panelCourse.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvCourse)).BeginInit();
            this.panelScoreSum.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.BackColor = System.Drawing.Color.SteelBlue;
            this.panel1.Controls.Add(this.labID);
            this.panel1.Controls.Add(this.labEXAMNO);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(596, 73);
            this.panel1.TabIndex = 0;
            // 
            // labID
            // 
            this.labID.AutoSize = true;
            this.labID.Font = new System.Drawing.Font("微軟正黑體", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.labID.ForeColor = System.Drawing.Color.White;
            this.labID.Location = new System.Drawing.Point(16, 44);
            this.labID.Name = "labID";
            this.labID.Size = new System.Drawing.Size(129, 19);
            this.labID.TabIndex = 2;
            this.labID.Text = "身分證統一編號：";
            // 
            // labEXAMNO
            // 
            this.labEXAMNO.AutoSize = true;
            this.labEXAMNO.Font = new System.Drawing.Font("微軟正黑體", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.labEXAMNO.ForeColor = System.Drawing.Color.White;
            this.labEXAMNO.Location = new System.Drawing.Point(14, 12);
            this.labEXAMNO.Name = "labEXAMNO";
            this.labEXAMNO.Size = new System.Drawing.Size(84, 19);
            this.labEXAMNO.TabIndex = 0;
            this.labEXAMNO.Text = "梯次編號：";
            // 
            // panel3
            // 
            this.panel3.Controls.Add(this.btnOK);
            this.panel3.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panel3.Location = new System.Drawing.Point(0, 652);
            this.panel3.Name = "panel3";
            this.panel3.Size = new System.Drawing.Size(596, 48);
            this.panel3.TabIndex = 3;
            // 
            // btnOK
            // 
            this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOK.BackColor = System.Drawing.Color.White;
            this.btnOK.BackgroundImage = global::DORTAVEL.Properties.Resources.btnBGBlue;
            this.btnOK.Font = new System.Drawing.Font("微軟正黑體", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.btnOK.ForeColor = System.Drawing.Color.White;
            this.btnOK.Location = new System.Drawing.Point(247, 3);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(116, 39);
            this.btnOK.TabIndex = 0;
            this.btnOK.Text = "離   開";
            this.btnOK.UseVisualStyleBackColor = false;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // panelSkill
            // 
            this.panelSkill.BackColor = System.Drawing.Color.LightSteelBlue;
            this.panelSkill.Controls.Add(this.txtFileList);
            this.panelSkill.Controls.Add(this.labSkillScore);
            this.panelSkill.Location = new System.Drawing.Point(0, 513);
            this.panelSkill.Name = "panelSkill";
            this.panelSkill.Size = new System.Drawing.Size(594, 139);
            this.panelSkill.TabIndex = 10;
            this.panelSkill.Visible = false;
            // 
            // txtFileList
            // 
            this.txtFileList.Cursor = System.Windows.Forms.Cursors.Default;
            this.txtFileList.Font = new System.Drawing.Font("微軟正黑體", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.txtFileList.Location = new System.Drawing.Point(0, 44);
            this.txtFileList.Multiline = true;
            this.txtFileList.Name = "txtFileList";
            this.txtFileList.ReadOnly = true;
            this.txtFileList.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtFileList.Size = new System.Drawing.Size(594, 95);
            this.txtFileList.TabIndex = 2;
            this.txtFileList.TabStop = false;
            this.txtFileList.Text = "[LO01]包含9個檔案\r\n[LO02]包含8個檔案\r\n[LO03]包含8個檔案";
            this.txtFileList.Enter += new System.EventHandler(this.txtFileList_Enter);
            // 
            // labSkillScore
            // 
            this.labSkillScore.AutoSize = true;
            this.labSkillScore.Font = new System.Drawing.Font("微軟正黑體", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.labSkillScore.ForeColor = System.Drawing.Color.Black;
            this.labSkillScore.Location = new System.Drawing.Point(16, 15);
            this.labSkillScore.Name = "labSkillScore";
            this.labSkillScore.Size = new System.Drawing.Size(84, 19);
            this.labSkillScore.TabIndex = 1;
            this.labSkillScore.Text = "術科部分：";
            // 
            // panelFillBlank
            // 
            this.panelFillBlank.BackColor = System.Drawing.Color.LightSteelBlue;
            this.panelFillBlank.Controls.Add(this.txtAutoScore);
            this.panelFillBlank.Controls.Add(this.dgvFillBlank);
            this.panelFillBlank.Controls.Add(this.labFillBlankQCount);
            this.panelFillBlank.Controls.Add(this.labFillBlankScore);
            this.panelFillBlank.Location = new System.Drawing.Point(0, 232);
            this.panelFillBlank.Name = "panelFillBlank";
            this.panelFillBlank.Size = new System.Drawing.Size(594, 275);
            this.panelFillBlank.TabIndex = 9;
            this.panelFillBlank.Visible = false;
            // 
            // txtAutoScore
            // 
            this.txtAutoScore.Cursor = System.Windows.Forms.Cursors.Default;
            this.txtAutoScore.Font = new System.Drawing.Font("微軟正黑體", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.txtAutoScore.Location = new System.Drawing.Point(0, 66);
            this.txtAutoScore.Multiline = true;
            this.txtAutoScore.Name = "txtAutoScore";
            this.txtAutoScore.ReadOnly = true;
            this.txtAutoScore.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtAutoScore.Size = new System.Drawing.Size(594, 209);
            this.txtAutoScore.TabIndex = 4;
            this.txtAutoScore.TabStop = false;
            this.txtAutoScore.Text = resources.GetString("txtAutoScore.Text");
            this.txtAutoScore.Visible = false;
            this.txtAutoScore.Enter += new System.EventHandler(this.txtAutoScore_Enter);
            // 
            // dgvFillBlank
            // 
            this.dgvFillBlank.AllowUserToAddRows = false;
            this.dgvFillBlank.AllowUserToDeleteRows = false;
            this.dgvFillBlank.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells;
            this.dgvFillBlank.BackgroundColor = System.Drawing.Color.White;
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle1.BackColor = System.Drawing.Color.DarkGray;
            dataGridViewCellStyle1.Font = new System.Drawing.Font("微軟正黑體", 11.25F);
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvFillBlank.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
            this.dgvFillBlank.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvFillBlank.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.dataGridViewTextBoxColumn1,
            this.dataGridViewTextBoxColumn2});
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle2.Font = new System.Drawing.Font("微軟正黑體", 11.25F);
            dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvFillBlank.DefaultCellStyle = dataGridViewCellStyle2;
            this.dgvFillBlank.Location = new System.Drawing.Point(0, 66);
            this.dgvFillBlank.Name = "dgvFillBlank";
            this.dgvFillBlank.ReadOnly = true;
            this.dgvFillBlank.RowHeadersVisible = false;
            this.dgvFillBlank.RowTemplate.Height = 24;
            this.dgvFillBlank.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgvFillBlank.Size = new System.Drawing.Size(594, 209);
            this.dgvFillBlank.TabIndex = 3;
            // 
            // dataGridViewTextBoxColumn1
            // 
            dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            this.dataGridViewTextBoxColumn1.DefaultCellStyle = dataGridViewCellStyle3;
            this.dataGridViewTextBoxColumn1.HeaderText = "題號";
            this.dataGridViewTextBoxColumn1.Name = "dataGridViewTextBoxColumn1";
            this.dataGridViewTextBoxColumn1.ReadOnly = true;
            this.dataGridViewTextBoxColumn1.Width = 64;
            // 
            // dataGridViewTextBoxColumn2
            // 
            dataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            this.dataGridViewTextBoxColumn2.DefaultCellStyle = dataGridViewCellStyle4;
            this.dataGridViewTextBoxColumn2.HeaderText = "考生作答";
            this.dataGridViewTextBoxColumn2.Name = "dataGridViewTextBoxColumn2";
            this.dataGridViewTextBoxColumn2.ReadOnly = true;
            this.dataGridViewTextBoxColumn2.Width = 94;
            // 
            // labFillBlankQCount
            // 
            this.labFillBlankQCount.AutoSize = true;
            this.labFillBlankQCount.Font = new System.Drawing.Font("微軟正黑體", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.labFillBlankQCount.ForeColor = System.Drawing.Color.Black;
            this.labFillBlankQCount.Location = new System.Drawing.Point(16, 43);
            this.labFillBlankQCount.Name = "labFillBlankQCount";
            this.labFillBlankQCount.Size = new System.Drawing.Size(91, 19);
            this.labFillBlankQCount.TabIndex = 2;
            this.labFillBlankQCount.Text = "總題數：20 ";
            // 
            // labFillBlankScore
            // 
            this.labFillBlankScore.AutoSize = true;
            this.labFillBlankScore.Font = new System.Drawing.Font("微軟正黑體", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.labFillBlankScore.ForeColor = System.Drawing.Color.Black;
            this.labFillBlankScore.Location = new System.Drawing.Point(16, 15);
            this.labFillBlankScore.Name = "labFillBlankScore";
            this.labFillBlankScore.Size = new System.Drawing.Size(99, 19);
            this.labFillBlankScore.TabIndex = 1;
            this.labFillBlankScore.Text = "操作題部分：";
            // 
            // panelCourse
            // 
            this.panelCourse.BackColor = System.Drawing.Color.LightSteelBlue;
            this.panelCourse.Controls.Add(this.dgvCourse);
            this.panelCourse.Controls.Add(this.labCourseQCount);
            this.panelCourse.Controls.Add(this.labCourseScore);
            this.panelCourse.Location = new System.Drawing.Point(0, 73);
            this.panelCourse.Name = "panelCourse";
            this.panelCourse.Size = new System.Drawing.Size(594, 440);
            this.panelCourse.TabIndex = 8;
            this.panelCourse.Visible = false;
            // 
            // dgvCourse
            // 
            this.dgvCourse.AllowUserToAddRows = false;
            this.dgvCourse.AllowUserToDeleteRows = false;
            this.dgvCourse.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells;
            this.dgvCourse.BackgroundColor = System.Drawing.Color.White;
            dataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle5.BackColor = System.Drawing.Color.DarkGray;
            dataGridViewCellStyle5.Font = new System.Drawing.Font("微軟正黑體", 11.25F);
            dataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvCourse.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle5;
            this.dgvCourse.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvCourse.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.Column1,
            this.Column2});
            dataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle6.Font = new System.Drawing.Font("微軟正黑體", 11.25F);
            dataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvCourse.DefaultCellStyle = dataGridViewCellStyle6;
            this.dgvCourse.Location = new System.Drawing.Point(0, 66);
            this.dgvCourse.Name = "dgvCourse";
            this.dgvCourse.ReadOnly = true;
            this.dgvCourse.RowHeadersVisible = false;
            this.dgvCourse.RowTemplate.Height = 24;
            this.dgvCourse.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgvCourse.Size = new System.Drawing.Size(594, 371);
            this.dgvCourse.TabIndex = 3;
            // 
            // Column1
            // 
            dataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            this.Column1.DefaultCellStyle = dataGridViewCellStyle7;
            this.Column1.HeaderText = "題號";
            this.Column1.Name = "Column1";
            this.Column1.ReadOnly = true;
            this.Column1.Width = 64;
            // 
            // Column2
            // 
            dataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            this.Column2.DefaultCellStyle = dataGridViewCellStyle8;
            this.Column2.HeaderText = "考生作答";
            this.Column2.Name = "Column2";
            this.Column2.ReadOnly = true;
            this.Column2.Width = 94;
            // 
            // labCourseQCount
            // 
            this.labCourseQCount.AutoSize = true;
            this.labCourseQCount.Font = new System.Drawing.Font("微軟正黑體", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.labCourseQCount.ForeColor = System.Drawing.Color.Black;
            this.labCourseQCount.Location = new System.Drawing.Point(16, 43);
            this.labCourseQCount.Name = "labCourseQCount";
            this.labCourseQCount.Size = new System.Drawing.Size(314, 19);
            this.labCourseQCount.TabIndex = 2;
            this.labCourseQCount.Text = "總題數：20   已作答題數：20  未作答題數：0";
            // 
            // labCourseScore
            // 
            this.labCourseScore.AutoSize = true;
            this.labCourseScore.Font = new System.Drawing.Font("微軟正黑體", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.labCourseScore.ForeColor = System.Drawing.Color.Black;
            this.labCourseScore.Location = new System.Drawing.Point(16, 15);
            this.labCourseScore.Name = "labCourseScore";
            this.labCourseScore.Size = new System.Drawing.Size(99, 19);
            this.labCourseScore.TabIndex = 1;
            this.labCourseScore.Text = "測驗題部分：";
            // 
            // panelScoreSum
            // 
            this.panelScoreSum.BackColor = System.Drawing.Color.LightSteelBlue;
            this.panelScoreSum.Controls.Add(this.labScoreSum);
            this.panelScoreSum.Controls.Add(this.labSkillSum);
            this.panelScoreSum.Controls.Add(this.labCourseSum);
            this.panelScoreSum.Location = new System.Drawing.Point(0, 556);
            this.panelScoreSum.Name = "panelScoreSum";
            this.panelScoreSum.Size = new System.Drawing.Size(594, 96);
            this.panelScoreSum.TabIndex = 11;
            this.panelScoreSum.Visible = false;
            // 
            // labScoreSum
            // 
            this.labScoreSum.AutoSize = true;
            this.labScoreSum.Font = new System.Drawing.Font("微軟正黑體", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.labScoreSum.ForeColor = System.Drawing.Color.Black;
            this.labScoreSum.Location = new System.Drawing.Point(16, 65);
            this.labScoreSum.Name = "labScoreSum";
            this.labScoreSum.Size = new System.Drawing.Size(70, 19);
            this.labScoreSum.TabIndex = 3;
            this.labScoreSum.Text = "總    計：";
            this.labScoreSum.Visible = false;
            // 
            // labSkillSum
            // 
            this.labSkillSum.AutoSize = true;
            this.labSkillSum.Font = new System.Drawing.Font("微軟正黑體", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.labSkillSum.ForeColor = System.Drawing.Color.Black;
            this.labSkillSum.Location = new System.Drawing.Point(16, 40);
            this.labSkillSum.Name = "labSkillSum";
            this.labSkillSum.Size = new System.Drawing.Size(84, 19);
            this.labSkillSum.TabIndex = 2;
            this.labSkillSum.Text = "術科小計：";
            this.labSkillSum.Visible = false;
            // 
            // labCourseSum
            // 
            this.labCourseSum.AutoSize = true;
            this.labCourseSum.Font = new System.Drawing.Font("微軟正黑體", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.labCourseSum.ForeColor = System.Drawing.Color.Black;
            this.labCourseSum.Location = new System.Drawing.Point(16, 15);
            this.labCourseSum.Name = "labCourseSum";
            this.labCourseSum.Size = new System.Drawing.Size(99, 19);
            this.labCourseSum.TabIndex = 1;
            this.labCourseSum.Text = "測驗題小計：";
            this.labCourseSum.Visible = false;
            // 
            // frmScoreList
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(9F, 19F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(596, 700);
            this.Controls.Add(this.panelScoreSum);
            this.Controls.Add(this.panelSkill);
            this.Controls.Add(this.panelFillBlank);
            this.Controls.Add(this.panelCourse);
            this.Controls.Add(this.panel3);
            this.Controls.Add(this.panel1);
            this.DoubleBuffered = true;
            this.Font = new System.Drawing.Font("微軟正黑體", 11.25F);
            this.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.Name = "frmScoreList";
            this.Text = "frmScoreList";
            this.Load += new System.EventHandler(this.frmScoreList_Load);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.panel3.ResumeLayout(false);
            this.panelSkill.ResumeLayout(false);
            this.panelSkill.PerformLayout();
            this.panelFillBlank.ResumeLayout(false);
            this.panelFillBlank.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvFillBlank)).EndInit();
            this.panelCourse.ResumeLayout(false);
            this.panelCourse.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvCourse)).EndInit();
            this.panelScoreSum.ResumeLayout(false);
            this.panelScoreSum.PerformLayout();
            this.ResumeLayout(false);

        }

        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Label labEXAMNO;
        private System.Windows.Forms.Label labID;
        private System.Windows.Forms.Panel panel3;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Panel panelSkill;
        private System.Windows.Forms.Label labSkillScore;
        private System.Windows.Forms.Panel panelFillBlank;
        private System.Windows.Forms.Label labFillBlankQCount;
        private System.Windows.Forms.Label labFillBlankScore;
        private System.Windows.Forms.Panel panelCourse;
        private System.Windows.Forms.Label labCourseQCount;
        private System.Windows.Forms.Label labCourseScore;
        private System.Windows.Forms.DataGridView dgvFillBlank;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn1;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn2;
        private System.Windows.Forms.DataGridView dgvCourse;
        private System.Windows.Forms.DataGridViewTextBoxColumn Column1;
        private System.Windows.Forms.DataGridViewTextBoxColumn Column2;
        private System.Windows.Forms.TextBox txtFileList;
        private System.Windows.Forms.TextBox txtAutoScore;
        private System.Windows.Forms.Panel panelScoreSum;
        private System.Windows.Forms.Label labScoreSum;
        private System.Windows.Forms.Label labSkillSum;
        private System.Windows.Forms.Label labCourseSum;
    }
}
