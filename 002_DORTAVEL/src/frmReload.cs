/*
 * Lets the user pick questions to reload and copies their files from a temporary download folder
 * into the exam folder. The constructor builds one checkbox per question and labels each with the
 * matching local folder plus \reload when one exists, then sizes the layout to fit. btnOK runs
 * DoReload off the UI thread. DoReload downloads the exam files if the temp folder is missing or
 * empty, then copies each checked question's folder into a reload subfolder under _fileRoute. The
 * dialog ends with OK, or with Cancel on failure or on btnCancel, and refuses user closes until
 * bCloseSystem is set.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace DORTAVEL
{
	public class frmReload : baseForm
	{
        private int _questioncount = 0;
        private CheckBox[] chkQuestion;
        private bool bCloseSystem = false;
        /// <summary>
        /// Given a trailing backslash before use, so the prefix swap in DoReload yields a
        /// well-formed target path.
        /// </summary>
        private string _fileRoute;
        private string _tempReloadFolder;
        private string _diradd;

        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Label labNotice;
        private System.Windows.Forms.Label labNoticeTitle;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.StatusStrip statusStrip1;
        private System.Windows.Forms.ToolStripStatusLabel toolStripStatusLabel1;

		/// <summary>
		/// sFileRoute must be an existing directory, since Directory.GetDirectories throws
		/// otherwise. A QuestionCount of 0 leaves only an empty group box 40 pixels high.
		/// </summary>
		public frmReload(int QuestionCount, string DIRADD, string sTempReloadFolder, string sFileRoute)
		{
			//
			// Windows Form 設計工具支援的必要項
			//
			InitializeComponent();
            _diradd = DIRADD;
            _fileRoute = sFileRoute;
            _tempReloadFolder = sTempReloadFolder;

            _questioncount = QuestionCount;
            // Accumulates the group box height: 40 plus one checkbox height per question, e.g. 40
            // + 3h for three questions of height h.
            int iTop = 40;
            chkQuestion = new CheckBox[QuestionCount];
            for (int i = 0; i < _questioncount; i++)
            {
                chkQuestion[i] = new CheckBox();
                chkQuestion[i].Name = "chkQuestion" + (i + 1);
                // The 1-based question number is passed through GetNumToC before being formatted
                // into the label.
                chkQuestion[i].Text = string.Format(modSystem.myResource.GetString("FORM_Reload", "CHK_Item"), modSystem.myResource.GetNumToC(i + 1, false));

                //檢查本機考古題檔案是否存在
                var sLocalExamFile = Directory.GetDirectories(sFileRoute, "*" + (i + 1).ToString("00")).FirstOrDefault() ?? "";
                // Question folders are matched by a two-digit suffix, so question 3 matches any
                // subfolder whose name ends in 03. When a match exists, the label shows it plus
                // \reload, the same place DoReload copies a same-named downloaded folder to.
                if (sLocalExamFile != "")
                {
                    // This normalisation only matters later in DoReload; the label path comes from
                    // GetDirectories and is unaffected.
                    if (_fileRoute.EndsWith("\\") == false)
                        _fileRoute += "\\";
                    sLocalExamFile += "\\reload";
                    chkQuestion[i].Text += "(" + sLocalExamFile + ")";
                }
                groupBox1.Controls.Add(chkQuestion[i]);
                // Checkboxes stack from 25 pixels below the group box top, one checkbox height
                // apart.
                chkQuestion[i].Top = 25 + chkQuestion[i].Height * i;
                chkQuestion[i].Left = 25;
                chkQuestion[i].AutoSize = true;
                iTop += chkQuestion[i].Height;
            }
            // panel1 and panel2 each follow with a 6-pixel gap, and the form height adds 68 to the
            // bottom of panel2.
            groupBox1.Height = iTop;
            panel1.Top = groupBox1.Top + groupBox1.Height + 6;
            panel2.Top = panel1.Top + panel1.Height + 6;
            Height = panel2.Top + panel2.Height + 68;

            SetUILanguage();
		}
        private void SetUILanguage()
        {
            //設定 UI 語系
            Text = modSystem.myResource.GetString("FORM_Reload", "FRM_TEXT");
            labNoticeTitle.Text = modSystem.myResource.GetString("FORM_Reload", "LAB_NoticeTitle");
            labNotice.Text = modSystem.myResource.GetString("FORM_Reload", "LAB_Notice");
            btnOK.Text= modSystem.myResource.GetString("FORM_Reload", "BTN_OK");
            btnCancel.Text = modSystem.myResource.GetString("FORM_Reload", "BTN_Cancel");
        }
        private void Button_Paint(object sender, PaintEventArgs e)
        {
        }
		/// <summary>
		/// 清除任何使用中的資源。
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && (components != null) )
			{
                components.Dispose();
            }
			base.Dispose( disposing );
		}

		#region Windows Form 設計工具產生的程式碼
		/// <summary>
		/// 此為設計工具支援所需的方法 - 請勿使用程式碼編輯器修改這個方法的內容。
		/// </summary>
		private void InitializeComponent()
		{
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.labNotice = new System.Windows.Forms.Label();
            this.labNoticeTitle = new System.Windows.Forms.Label();
            this.panel1 = new System.Windows.Forms.Panel();
            this.panel2 = new System.Windows.Forms.Panel();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.statusStrip1 = new System.Windows.Forms.StatusStrip();
            this.toolStripStatusLabel1 = new System.Windows.Forms.ToolStripStatusLabel();
            this.panel1.SuspendLayout();
            this.panel2.SuspendLayout();
            this.statusStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox1
            // 
            this.groupBox1.Font = new System.Drawing.Font("微軟正黑體", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.groupBox1.Location = new System.Drawing.Point(9, 11);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(509, 118);
            this.groupBox1.TabIndex = 0;
            this.groupBox1.TabStop = false;
            // 
            // labNotice
            // 
            this.labNotice.AutoSize = true;
            this.labNotice.Font = new System.Drawing.Font("微軟正黑體", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.labNotice.ForeColor = System.Drawing.SystemColors.ControlText;
            this.labNotice.Location = new System.Drawing.Point(5, 34);
            this.labNotice.Name = "labNotice";
            this.labNotice.Size = new System.Drawing.Size(51, 19);
            this.labNotice.TabIndex = 2;
            this.labNotice.Text = "label2";
            // 
            // labNoticeTitle
            // 
            this.labNoticeTitle.AutoSize = true;
            this.labNoticeTitle.Font = new System.Drawing.Font("微軟正黑體", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.labNoticeTitle.ForeColor = System.Drawing.Color.Red;
            this.labNoticeTitle.Location = new System.Drawing.Point(5, 5);
            this.labNoticeTitle.Name = "labNoticeTitle";
            this.labNoticeTitle.Size = new System.Drawing.Size(51, 19);
            this.labNoticeTitle.TabIndex = 1;
            this.labNoticeTitle.Text = "label1";
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.labNotice);
            this.panel1.Controls.Add(this.labNoticeTitle);
            this.panel1.Location = new System.Drawing.Point(9, 135);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(508, 112);
            this.panel1.TabIndex = 3;
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.btnOK);
            this.panel2.Controls.Add(this.btnCancel);
            this.panel2.Location = new System.Drawing.Point(143, 253);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(253, 41);
            this.panel2.TabIndex = 11;
            // 
            // btnOK
            // 
            this.btnOK.BackColor = System.Drawing.Color.White;
            this.btnOK.BackgroundImage = global::DORTAVEL.Properties.Resources.btnBGBlue;
            this.btnOK.Font = new System.Drawing.Font("微軟正黑體", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.btnOK.ForeColor = System.Drawing.Color.White;
            this.btnOK.Location = new System.Drawing.Point(17, 6);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(95, 32);
            this.btnOK.TabIndex = 6;
            this.btnOK.UseVisualStyleBackColor = false;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            this.btnOK.Paint += new System.Windows.Forms.PaintEventHandler(this.Button_Paint);
            // 
            // btnCancel
            // 
            this.btnCancel.BackColor = System.Drawing.Color.White;
            this.btnCancel.BackgroundImage = global::DORTAVEL.Properties.Resources.btnBGBlue;
            this.btnCancel.Font = new System.Drawing.Font("微軟正黑體", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.btnCancel.ForeColor = System.Drawing.Color.White;
            this.btnCancel.Location = new System.Drawing.Point(142, 6);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(95, 32);
            this.btnCancel.TabIndex = 7;
            this.btnCancel.UseVisualStyleBackColor = false;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            this.btnCancel.Paint += new System.Windows.Forms.PaintEventHandler(this.Button_Paint);
            // 
            // statusStrip1
            // 
            this.statusStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripStatusLabel1});
            this.statusStrip1.Location = new System.Drawing.Point(0, 301);
            this.statusStrip1.Name = "statusStrip1";
            this.statusStrip1.Size = new System.Drawing.Size(526, 22);
            this.statusStrip1.TabIndex = 12;
            this.statusStrip1.Text = "statusStrip1";
            // 
            // toolStripStatusLabel1
            // 
            this.toolStripStatusLabel1.Name = "toolStripStatusLabel1";
            this.toolStripStatusLabel1.Size = new System.Drawing.Size(0, 17);
            // 
            // frmReload
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(526, 323);
            this.Controls.Add(this.statusStrip1);
            this.Controls.Add(this.panel2);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.groupBox1);
            this.Name = "frmReload";
            this.Text = "frmReload";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmReload_FormClosing);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.panel2.ResumeLayout(false);
            this.statusStrip1.ResumeLayout(false);
            this.statusStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

		}
        #endregion
        //**選擇重考題**//
        private async void btnOK_Click(object sender, EventArgs e)
        {
            // Controls stay disabled and the buttons grey for the whole download, and the finally
            // block restores them whether or not DoReload throws.
            var sQuestions = "";
            var result = DialogResult.OK;
            groupBox1.Enabled = false;
            panel1.Enabled = false;
            panel2.Enabled = false;
            btnOK.BackgroundImage = DORTAVEL.Properties.Resources.btnBGGray;
            btnCancel.BackgroundImage = DORTAVEL.Properties.Resources.btnBGGray;
            this.Cursor = Cursors.WaitCursor;
            toolStripStatusLabel1.Text = modSystem.myResource.GetString("FORM_Reload", "MSG_Downloading");
            try
            {
                // Task.Run keeps the download and copy off the UI thread. An exception inside
                // DoReload is rethrown at the await and handled by the catch below.
                sQuestions = await Task.Run(() =>
                {
                    return DoReload();
                });
                // The cursor is reset before each message box is shown.
                this.Cursor = Cursors.Default;
                MessageBox.Show(string.Format(modSystem.myResource.GetString("FORM_Reload", "MSG_FinishDownload"), sQuestions), modSystem.myResource.GetString("APPLICATION", "AppName"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            catch (Exception ex)
            {
                this.Cursor = Cursors.Default;
                modSystem.myLog.WriteLog("frmReload:Fail to DoReload() " + ex.Message);
                MessageBox.Show(string.Format(modSystem.myResource.GetString("FORM_Reload", "MSG_FailDownload"), ex.Message), modSystem.myResource.GetString("APPLICATION", "AppName"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                result = DialogResult.Cancel;
            }
            finally
            {
                toolStripStatusLabel1.Text = "";
                groupBox1.Enabled = true;
                panel1.Enabled = true;
                panel2.Enabled = true;
                btnOK.BackgroundImage = DORTAVEL.Properties.Resources.btnBGBlue;
                btnCancel.BackgroundImage = DORTAVEL.Properties.Resources.btnBGBlue;
            }
            // Reached after success and after failure alike; a failure returns Cancel.
            this.DialogResult = result;
            // Set before Close() so frmReload_FormClosing lets this close through.
            bCloseSystem = true;
            this.Close();
        } //private void btnOK_Click(object sender, EventArgs e)

        private string DoReload()
        {
            string sQuestions = "";

            //**無時重考題檔先下載**//
            if (!System.IO.Directory.Exists(_tempReloadFolder) || System.IO.Directory.GetDirectories(_tempReloadFolder).Length == 0)
            {
                // Downloads only when the temp folder is missing or has no subfolders, so an
                // earlier download is reused. The download happens even if no question is checked.
                modSystem.myLog.WriteLog("frmReload:Start to download exam files to " + _tempReloadFolder);
                modSystem.examFlow.DownloadExamFile(modSystem.myConfig.sGetExamZipFile, _diradd, _tempReloadFolder);
            }
            for (int i = 0; i < _questioncount; i++)
            {
                if (chkQuestion[i].Checked)
                {
                    // Builds the list shown in the finish message: checked items in question
                    // order, joined by ", ".
                    if (sQuestions != "") sQuestions += ", ";
                    sQuestions += modSystem.myResource.GetNumToC(i + 1, false);
                    var sReloadFolder = Directory.GetDirectories(_tempReloadFolder, "*" + (i + 1).ToString("00")).FirstOrDefault() ?? "";
                    // A checked question with no matching downloaded folder is still listed, but
                    // nothing is copied for it.
                    if (sReloadFolder != "")
                    {
                        if (_fileRoute.EndsWith("\\") == false)
                            _fileRoute += "\\";

                        //添加reload資料夾
                        var sTargetFolder = sReloadFolder.Replace(_tempReloadFolder,_fileRoute) +  "\\reload";
                        // The target swaps the temp-folder prefix for _fileRoute and appends
                        // \reload. With temp C:\tmp\ and route D:\exam\, C:\tmp\Q03 becomes
                        // D:\exam\Q03\reload.
                        modSystem.myLog.WriteLog("frmReload: Copy exam files from " + sReloadFolder + " to " + sTargetFolder);
                        modSystem.CopyFolder(sReloadFolder, sTargetFolder, true);
                    }
                } //if (chkQuestion[i].Checked)
            }

            return sQuestions;
        }
        //**取消重考**//
        private void btnCancel_Click(object sender, EventArgs e)
        {
            // Sets bCloseSystem before Close() for the same reason as btnOK.
            DialogResult = DialogResult.Cancel;
            bCloseSystem = true;
            Close();
        }
        private void frmReload_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Same rule as frmProgress_FormClosing: shutdown and Task Manager closes are logged
            // and allowed, and other user closes are cancelled until bCloseSystem is set.
            if (e.CloseReason == CloseReason.TaskManagerClosing || e.CloseReason == CloseReason.WindowsShutDown)
            {
                modSystem.myLog.WriteLog("frmReload: Form_Close with TaskManagerClosing or WindowsShutDown");
            }
            else if ((!bCloseSystem) && (e.CloseReason == CloseReason.UserClosing))
            {
                modSystem.myLog.WriteLog("frmReload: Form_Close with UserClosing->Cancel");
                e.Cancel = true;
            }
        }
    } //public class frmReload : System.Windows.Forms.Form
} //namespace DORTAVEL
