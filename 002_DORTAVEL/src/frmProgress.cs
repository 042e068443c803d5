/*
 * Runs one upload step behind a fixed-size progress window and reports the outcome through
 * DialogResult. For process types 0 (answer archive) and 1 (score archive), Shown calls
 * SetFirewall(false) and starts the BackgroundWorker. DoWork picks a .7z file in today's
 * HistoryBackup folder, hands it to examFlow, and returns an empty string or an error message.
 * RunWorkerCompleted turns that into OK, a user-chosen retry that reruns the worker with _bRetry
 * set, or Cancel. It then sets bCloseSystem so FormClosing lets the form's own Close() through.
 * Type 2 starts no work here and only shows the bar, which callers set through ProgressMax and
 * ProgressValue.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows.Forms;

using DortaVelCommon;
using DortaVelCommon.Filter;

namespace DORTAVEL
{	
    /// <summary>
    /// frmProgress 的摘要描述。
    /// </summary>
    public class frmProgress : baseForm
    {
        private int _ProcessType = 0;  //0:Upload ANS, 1:Upload Score, 2:Scoring
        /// <summary>
        /// When true, DoWork first looks for the newest existing backup archive for this examinee
        /// instead of naming a new one. The constructor sets it, and it is set again when the user
        /// accepts a retry after a failure.
        /// </summary>
        private bool _bRetry = false;
        /// <summary>
        /// Set just before the form closes itself. Until then FormClosing cancels any close with
        /// CloseReason.UserClosing, so the window cannot be dismissed while work is pending.
        /// </summary>
        private bool bCloseSystem = false;

        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Label labMessage;
        private System.Windows.Forms.ProgressBar progressBar1;
        private System.ComponentModel.BackgroundWorker bkw;
        private System.Windows.Forms.PictureBox picProgress;

        /// <summary>
        /// Write-only setter that replaces the message label's text from outside the form.
        /// </summary>
        public string LABMessage
        {
            set { labMessage.Text = value; }
        }

        /// <summary>
        /// Sets the bar's upper bound, which both ProgressValue and bkw_ProgressChanged depend on.
        /// </summary>
        public int ProgressMax
        {
            set { progressBar1.Maximum = value; }
        }

        /// <summary>
        /// Passes the value straight to the ProgressBar, which throws ArgumentOutOfRangeException
        /// outside Minimum..Maximum. Unlike bkw_ProgressChanged it does not clamp, so set
        /// ProgressMax first.
        /// </summary>
        public int ProgressValue
        {
            set { progressBar1.Value = value; }
        }

		/// <summary>
		/// ProcessType selects the branch taken in Load, Shown and DoWork, and bRetry seeds _bRetry
		/// for the first run.
		/// </summary>
		public frmProgress(int ProcessType, bool bRetry)
        {
            InitializeComponent();
            _ProcessType = ProcessType;
            _bRetry = bRetry;
        }

        /// <summary>
        /// 表單載入時設定表單UI語系
        /// </summary>
        private void frmProgress_Load(object sender, EventArgs e)
        {
            // Pinning MaximumSize and MinimumSize to the designer size keeps the window from being
            // resized.
            MaximumSize = Size;
            MinimumSize = Size;

            //設定 UI 語系
            Text = modSystem.myResource.GetString("FORM_Progress", "FRM_TEXT");
            if (_ProcessType == 2)
            {
                // Type 2 is placed at 10% of the working area's height and 25% of its width
                // instead of centred. On a 1920×1040 working area this gives Top = 104 and Left =
                // 480.
                Top = Convert.ToInt32(Screen.PrimaryScreen.WorkingArea.Height * 0.1);
                Left = Convert.ToInt32(Screen.PrimaryScreen.WorkingArea.Width * 0.25);
                labMessage.Text = modSystem.myResource.GetString("FORM_Progress", "LAB_MSG_Scoring1");
                // Type 2 shows the progress bar and hides the picture, while the upload types do
                // the opposite.
                picProgress.Visible = false;
                progressBar1.Visible = true;
            }
            else
            {
                CenterToScreen();
                labMessage.Text = modSystem.myResource.GetString("FORM_Progress", "LAB_MSG_Upload");
                picProgress.Visible = true;
                progressBar1.Visible = false;
            }
        }
        //表單啟動後啟動傳送與計分
        private void frmProgress_Shown(object sender, EventArgs e)
        {
            // Shown fires after the window is first displayed, so the upload starts only once the
            // window is visible.
            progressBar1.Value = 0;
            if (_ProcessType != 2)
            {
                // A failing SetFirewall call is only logged, and the upload is started regardless.
                try
                {
                    modSystem.SetFirewall(false);
                    modSystem.myLog.WriteLog("frmProgress(ProcessType(" + _ProcessType + "), bRetry(" + _bRetry + ")): SetFirewall(false)");
                }
                catch (Exception ex)
                {
                    modSystem.myLog.WriteLog("frmProgress(ProcessType(" + _ProcessType + "), bRetry(" + _bRetry + ")): SetFirewall(false) : " + ex.Message);
                }

                // This is the only place besides a retry that starts the worker. Type 2 never
                // reaches it, so bkw_RunWorkerCompleted never runs for that type.
                bkw.RunWorkerAsync();
            }
        }

        /// <summary>
        /// 取得重傳的本機檔
        /// </summary>
        /// <param name="sDir">HistoryBackup/[日期]/</param>
        /// <param name="sFileTitle">準考證號</param>
        /// <returns>sFileTitle開頭的最新本機檔</returns>
        private string GetRetryFile(string sDir, string sFileTitle)
        {
            // Returns the full path of the newest top-level .7z file whose name starts with
            // sFileTitle, or null when none matches. Newest means largest by name, which works
            // because names end in an HHmm stamp: for prefix "A1_", "A1_1405.7z" wins over
            // "A1_0930.7z". The trailing separator in the prefix keeps "A1_" from matching "A12_…"
            // or "A1Score_…". sDir must exist; DoWork creates it beforehand.
            DirectoryInfo dirinfo = new DirectoryInfo(sDir);
            return dirinfo.GetFiles("*.7z", SearchOption.TopDirectoryOnly)
                .Where(file => file.Name.StartsWith(sFileTitle))
                .OrderByDescending(file => file.Name)
                .Select(file => file.FullName)
                .FirstOrDefault();
        }

        /// <summary>
        /// 執行非同步工作(傳送、重試傳送)
        /// </summary>
        private void bkw_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                modSystem.myLog.WriteLog("frmProgress:ProcessType(" + _ProcessType + ") start:");
                // Backups go to a per-day folder, <base>HistoryBackup\yyyy-MM-dd\, under the
                // application directory. The folder is created here if missing, which GetRetryFile
                // relies on.
                string sToday = System.AppDomain.CurrentDomain.BaseDirectory + "HistoryBackup\\" + DateTime.Now.ToString("yyyy-MM-dd") + "\\";

                //Create Folder "HistoryBackup" for store back-up file.
                if (!Directory.Exists(sToday))
                {
                    Directory.CreateDirectory(sToday);
                }

                // sFile is the local archive path, and sZipFile is its bare name, which also ends
                // the SourcePath URL.
                string sFile = "", sZipFile = "";
                switch (_ProcessType)
                {
                    case 0://Upload ANS files.
                        UploadANSFilter filterUpload = new UploadANSFilter();
                        filterUpload.PID = modSystem.examinee.PID;
                        filterUpload.ID = modSystem.examinee.ID;
                        filterUpload.ExamNo = modSystem.examinee.EXAMNO;
                        filterUpload.ExamPaperNo = modSystem.mySubject.ExamPaperNo;
                        filterUpload.DIRADD = modSystem.examinee.DIRADD;
                        // FileName stays ID.7z regardless of the time-stamped local name chosen
                        // below.
                        filterUpload.FileName = filterUpload.ID + ".7z";
                        //檔案準備: 
                        //Retry->準考證尋找最近的ANS本機檔
                        //Normal->再以本機檔名為準備傳送的檔
                        if (_bRetry)
                        {
                            // On retry, reuse the newest earlier answer archive. The ID_ prefix
                            // keeps IDScore_ archives out of the search.
                            sFile = GetRetryFile(sToday, filterUpload.ID + "_");
                        }
                        // Used when there is no retry, or when the retry search found nothing: a
                        // new archive is named from the current time. For example, ID A1 at 14:05
                        // gives A1_1405.7z in today's folder.
                        if (string.IsNullOrEmpty(sFile))
                        {
                            sZipFile = filterUpload.ID + "_" + DateTime.Now.ToString("HHmm") + ".7z";
                            sFile = Path.Combine(sToday, sZipFile);
                        }
                        else
                        {
                            sZipFile = Path.GetFileName(sFile);
                        }
                        // The URL mirrors the local layout: the configured local IP and port, then
                        // /HistoryBackup/<day>/<sZipFile>.
                        filterUpload.SourcePath = "http://" + modSystem.myConfig.sLocalIP + ":" + modSystem.myConfig.sLocalPort + "/HistoryBackup/" + DateTime.Now.ToString("yyyy-MM-dd") + "/" + sZipFile;
                        // Retry upload runs only when the chosen file exists. A retry that found
                        // nothing falls through to the normal upload with the freshly named file.
                        if (_bRetry && File.Exists(sFile))
                        {
                            modSystem.myLog.WriteLog("frmProgress:start to UploadANSFileRetry from " + filterUpload.SourcePath + " (local: " + sFile + ")");
                            if (modSystem.examFlow.UploadANSFileRetry(modSystem.myConfig.sUploadANSFile, filterUpload, sFile, modSystem.myConfig.mUploadMethod) == false)
                                throw new Exception("UploadANSFileRetry return false.");
                        }
                        else
                        {
                            modSystem.myLog.WriteLog("frmProgress:start to UploadANSFile from " + filterUpload.SourcePath + " (local: " + sFile + ")");
                            // A false return is turned into an exception so its message reaches
                            // bkw_RunWorkerCompleted. The 0 argument marks the answer upload.
                            if (modSystem.examFlow.UploadANSFile(modSystem.myConfig.sUploadANSFile, filterUpload, sFile, modSystem.examinee.FileRouteAdd, 0, modSystem.mySubject.ScoreFile, modSystem.myConfig.mUploadMethod) == false)
                                throw new Exception("UploadANSFile return false.");
                        }

                        break;


                    // Same steps as case 0, with Score in every name: remote name IDScore.7z,
                    // local name IDScore_HHmm.7z, and retry lookup by prefix IDScore_.
                    case 1://Upload Score files.
                        UploadANSFilter filterScore = new UploadANSFilter();                        
                        filterScore.PID = modSystem.examinee.PID;
                        filterScore.ID = modSystem.examinee.ID;
                        filterScore.ExamNo = modSystem.examinee.EXAMNO;
                        filterScore.ExamPaperNo = modSystem.mySubject.ExamPaperNo;
                        filterScore.DIRADD = modSystem.examinee.DIRADD;
                        filterScore.FileName = filterScore.ID + "Score.7z";

                        //檔案準備: 
                        //Retry->準考證尋找最近的Score本機檔
                        //Normal->再以本機檔名為準備傳送的檔
                        if (_bRetry)
                        {
                            sFile = GetRetryFile(sToday, filterScore.ID + "Score_");
                        }
                        if (string.IsNullOrEmpty(sFile))
                        {
                            sZipFile = filterScore.ID + "Score_" + DateTime.Now.ToString("HHmm") + ".7z";
                            sFile = Path.Combine(sToday, sZipFile);
                        }
                        else
                        {
                            sZipFile = Path.GetFileName(sFile);
                        }
                        filterScore.SourcePath = "http://" + modSystem.myConfig.sLocalIP + ":" + modSystem.myConfig.sLocalPort + "/HistoryBackup/" + DateTime.Now.ToString("yyyy-MM-dd") + "/" + sZipFile;
                        if (_bRetry && File.Exists(sFile))
                        {
                            modSystem.myLog.WriteLog("frmProgress:start to UploadANSFileRetry from " + filterScore.SourcePath + " (local: " + sFile + ")");
                            if (modSystem.examFlow.UploadANSFileRetry(modSystem.myConfig.sUploadANSFile, filterScore, sFile, modSystem.myConfig.mUploadMethod) == false)
                                throw new Exception("UploadANSFileRetry return false.");
                        }
                        else
                        {
                            modSystem.myLog.WriteLog("frmProgress:start to UploadANSFile from " + filterScore.SourcePath + " (local: " + sFile + ")");
                            // Passes 1 where the answer branch passes 0.
                            if (modSystem.examFlow.UploadANSFile(modSystem.myConfig.sUploadANSFile, filterScore, sFile, modSystem.examinee.FileRouteAdd, 1, modSystem.mySubject.ScoreFile, modSystem.myConfig.mUploadMethod) == false)
                                throw new Exception("UploadANSFile return false.");
                        }

                        break;
                }
                // An empty string is the success signal that bkw_RunWorkerCompleted tests; any
                // exception's message takes its place.
                e.Result = "";
                
            }
            catch (Exception ex)
            {
                e.Result = ex.Message;
            }
        }

        private void bkw_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            // Clamps reports above Maximum, because ProgressBar.Value would throw on them. For
            // example, 120 against a maximum of 100 shows 100.
            if (e.ProgressPercentage <= progressBar1.Maximum)
                progressBar1.Value = e.ProgressPercentage;
            else
                progressBar1.Value = progressBar1.Maximum;
        }

        /// <summary>
        /// 非同步工作完成
        /// </summary>
        private void bkw_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // A non-empty message from DoWork, or an exception in e.Error, counts as failure.
            string sResult = (string)e.Result;
            if (e.Error != null)
            {
                sResult = e.Error.ToString();
            }
            if (sResult != "")
            {
                modSystem.myLog.WriteLog("frmProgress:Fail to run ProcessType(" + _ProcessType + "). " + sResult);

                // Yes retries, and _bRetry makes DoWork reuse the newest existing archive. Calling
                // RunWorkerAsync here is allowed because the worker is no longer busy when this
                // event fires. The early return keeps the window open.
                if (MessageBox.Show(modSystem.myResource.GetString("FORM_Progress", "MSG_SKillANSFailure"), modSystem.myResource.GetString("General", "MSG_Title"), MessageBoxButtons.YesNo, MessageBoxIcon.Error) == DialogResult.Yes)
                {
                    _bRetry = true;
                    modSystem.myLog.WriteLog("frmProgress: Retry to upload files.");

                    progressBar1.Value = 0;
                    bkw.RunWorkerAsync();
                    return;
                }
                else
                {
                    // No ends the dialog with Cancel, while success below returns OK.
                    DialogResult = DialogResult.Cancel;
                }
            }
            else
            {
                modSystem.myLog.WriteLog("frmProgress:ProcessType(" + _ProcessType + ") done.");
                DialogResult = DialogResult.OK;
            }

            // Must be set before Close() so FormClosing does not cancel this close.
            bCloseSystem = true;
            Close();
        }

        private void frmProgress_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Task Manager and Windows shutdown closes are logged and allowed. Other user closes
            // are cancelled until bCloseSystem is set, and any other reason passes untouched.
            if (e.CloseReason == CloseReason.TaskManagerClosing || e.CloseReason == CloseReason.WindowsShutDown)
            {
                modSystem.myLog.WriteLog("frmProgress: Form_Close with TaskManagerClosing or WindowsShutDown");
            }
            else if ((!bCloseSystem) && (e.CloseReason == CloseReason.UserClosing))
            {
                modSystem.myLog.WriteLog("frmProgress: Form_Close with UserClosing->Cancel");
                e.Cancel = true;
            }
        }

        /// <summary>
        /// 清除任何使用中的資源。
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form 設計工具產生的程式碼
        /// <summary>
        /// 此為設計工具支援所需的方法 - 請勿使用程式碼編輯器修改這個方法的內容。
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmProgress));
            this.labMessage = new System.Windows.Forms.Label();
            this.progressBar1 = new System.Windows.Forms.ProgressBar();
            this.bkw = new System.ComponentModel.BackgroundWorker();
            this.picProgress = new System.Windows.Forms.PictureBox();
            ((System.ComponentModel.ISupportInitialize)(this.picProgress)).BeginInit();
            this.SuspendLayout();
            // 
            // labMessage
            // 
            this.labMessage.AutoSize = true;
            this.labMessage.Font = new System.Drawing.Font("微軟正黑體", 18F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.labMessage.ForeColor = System.Drawing.Color.Red;
            this.labMessage.Location = new System.Drawing.Point(70, 22);
            this.labMessage.Name = "labMessage";
            this.labMessage.Size = new System.Drawing.Size(0, 30);
            this.labMessage.TabIndex = 0;
            // 
            // progressBar1
            // 
            this.progressBar1.Location = new System.Drawing.Point(12, 68);
            this.progressBar1.Name = "progressBar1";
            this.progressBar1.Size = new System.Drawing.Size(607, 23);
            this.progressBar1.TabIndex = 1;
            this.progressBar1.Visible = false;
            // 
            // bkw
            // 
            this.bkw.WorkerReportsProgress = true;
            this.bkw.WorkerSupportsCancellation = true;
            this.bkw.DoWork += new System.ComponentModel.DoWorkEventHandler(this.bkw_DoWork);
            this.bkw.ProgressChanged += new System.ComponentModel.ProgressChangedEventHandler(this.bkw_ProgressChanged);
            this.bkw.RunWorkerCompleted += new System.ComponentModel.RunWorkerCompletedEventHandler(this.bkw_RunWorkerCompleted);
            // 
            // picProgress
            // 
            this.picProgress.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.picProgress.Image = ((System.Drawing.Image)(resources.GetObject("picProgress.Image")));
            this.picProgress.Location = new System.Drawing.Point(24, 24);
            this.picProgress.Name = "picProgress";
            this.picProgress.Size = new System.Drawing.Size(40, 38);
            this.picProgress.TabIndex = 6;
            this.picProgress.TabStop = false;
            // 
            // frmProgress
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(631, 101);
            this.Controls.Add(this.picProgress);
            this.Controls.Add(this.progressBar1);
            this.Controls.Add(this.labMessage);
            this.DoubleBuffered = true;
            this.Name = "frmProgress";
            this.Text = "frmProgress";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmProgress_FormClosing);
            this.Load += new System.EventHandler(this.frmProgress_Load);
            this.Shown += new System.EventHandler(this.frmProgress_Shown);
            ((System.ComponentModel.ISupportInitialize)(this.picProgress)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
    }//public class frmProgress : System.Windows.Forms.Form
}
