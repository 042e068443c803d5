/*
 * Runs the skill exam as a borderless toolbar pinned to the top of the screen: it counts down the
 * remaining exam time, opens the exam paper, answer folder and optional tools, and reports the end
 * of the exam to the server. Load computes the time left and sizes the form, Shown starts a
 * one-second thread-pool timer, and each tick marshals label updates back to the UI thread with
 * BeginInvoke. The exam ends when the time runs out, when Exit is clicked, or when the user closes
 * the form. FinishExam then starts bkw, whose completion handler closes the form after
 * SendEndExamStatus has reported the spent time.
 */
using System;
using System.Windows.Forms;
using DortaVelCommon.Filter;
using DortaVelCommon.Model;
using System.Threading;
using System.ComponentModel;

namespace DORTAVEL
{
    public partial class frmSkillExam : baseForm
    {
        /// <summary>
        /// Used with BeginInvoke to queue UpdateFormText and FinishExam on the UI thread; those
        /// methods take an Object, which binds to this Control parameter.
        /// </summary>
        private delegate void UpdateControl(Control Ctrl);
        Examinee objExaminee;
        SystemResource oSource;
        DateTime dStart;
        DateTime dEnd;

        /// <summary>
        /// Total minutes shown after the slash, e.g. "/ 90:00"; it never changes after Load.
        /// </summary>
        int mTotalMin = 0;
        /// <summary>
        /// Seconds remaining. The timer thread decrements it, and the UI thread reads it for the
        /// reminder and the spent-time calculation.
        /// </summary>
        int mLeftSec = 0;
        /// <summary>
        /// Once true, timer ticks do nothing and the exit and close prompts are skipped.
        /// </summary>
        bool bEndExam = false;
        frmScoreOnline objScoreOnline = null;
        System.Threading.Timer TimerShow = null;
        /// <summary>
        /// Stays empty unless reload is enabled, and the cleanup code checks for that empty value
        /// before deleting anything.
        /// </summary>
        string sTempReloadFolder = "";
        /// <summary>
        /// Starts true so that the label text set during Load cannot trigger the reminder; Load
        /// clears it when it finishes.
        /// </summary>
        bool bRemindTimeout = true;

        public frmSkillExam()
        {
            InitializeComponent();
            objExaminee = modSystem.examinee;
            oSource = modSystem.myResource;
            this.SetUILanguage();
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
        }

        /// <summary>
        /// Only tooltips and the Exit caption are localised here; the label texts are filled in by
        /// Load and by the timer.
        /// </summary>
        private void SetUILanguage()
        {
            this.tslExamInfo.ToolTipText = oSource.GetString("FORM_SkillExam", "LAB_ExamInfo");
            this.tslUserInfo.ToolTipText = oSource.GetString("FORM_SkillExam", "LAB_UserInfo");
            this.tslExamTime.ToolTipText = oSource.GetString("FORM_SkillExam", "LAB_ExamTime");

            this.tsbViewPaper.ToolTipText = oSource.GetString("FORM_SkillExam", "BTN_ViewPaper");
            this.tsbOpenANSFolder.ToolTipText = oSource.GetString("FORM_SkillExam", "BTN_OpenANSFolder");
            this.tsbCodeJudge.ToolTipText = oSource.GetString("FORM_SkillExam", "BTN_CodeJudge");
            this.tsbAppInventor.ToolTipText = oSource.GetString("FORM_SkillExam", "BTN_APPInventor");
            this.tsbReloadFiles.ToolTipText = oSource.GetString("FORM_SkillExam", "BTN_ReloadFiles");
            this.tsbExit.ToolTipText = oSource.GetString("FORM_SkillExam", "BTN_Exit");
            this.tsbExit.Text = oSource.GetString("FORM_CourseExam", "BTN_Exit");
        }

        private void frmSkillExam_Load(object sender, EventArgs e)
        {
            this.CenterToScreen();
            this.Top = 0;
            // Both time budgets are pooled, and the time already spent on each is taken off.
            // Example: skill 60 + course 30 = 90 min; 5400 − 600 − 1200 = 3600 s left, shown as
            // "60:00 / 90:00".
            mTotalMin = objExaminee.SKILLTIME + objExaminee.COURSETIME;
            mLeftSec = mTotalMin * 60 - objExaminee.SPENDTIME - objExaminee.CourseSPENDTIME;

            tslExamInfo.Text = objExaminee.SUBNAME;
            tslUserInfo.Text = objExaminee.ID + " / " + objExaminee.NAME;
            tslExamTime.Text = string.Format("{0}:{1} / {2}:00", (mLeftSec / 60).ToString("00"), (mLeftSec % 60).ToString("00"), mTotalMin);
            this.UpdateFormText(this);

            int tWidth;
            if (modSystem.mySubject.bShowBrowser)
            {
                if (modSystem.mySubject.sBrowserButtonImage != "")
                {
                    // A copy of the image is kept, so it needs neither the stream nor the file once
                    // they are closed.
                    using (System.IO.FileStream fs = System.IO.File.OpenRead(modSystem.mySubject.sBrowserButtonImage))
                    {
                        this.tsbAppInventor.Image = new System.Drawing.Bitmap(System.Drawing.Image.FromStream(fs));
                        fs.Close();
                    }
                }
                this.tsbAppInventor.Visible = true;
            }

            if (modSystem.mySubject.bShowReloadFiles)
            {
                sTempReloadFolder = System.IO.Path.GetTempPath() + @"CSFReload\";
                this.tsbReloadFiles.Visible = true;
            }

            if (modSystem.mySubject.bShowScoreOnline)
            {
                this.tsbCodeJudge.Visible = true;
            }

            // The width is the sum of the visible items only, so the hidden optional buttons take
            // no space; the extra 32 pixels are padding. Fixing both MaximumSize and MinimumSize
            // to this size prevents resizing.
            tWidth = 0;
            foreach (ToolStripItem item in toolStrip1.Items)
            {
                if (item.Visible)
                {
                    tWidth += item.Width;
                }
            }

            this.Width = tWidth+32;
            this.MaximumSize = this.Size;
            this.MinimumSize = this.Size;
            bRemindTimeout = false;
        }

        private void frmSkillExam_Shown(object sender, EventArgs e)
        {
            // The first tick runs at once on the UI thread, so the display updates without waiting
            // a second; it also removes one second from mLeftSec before the timer starts.
            TimerShowTask(null);
            TimerCallback timerDelegate = new TimerCallback(TimerShowTask);
            // The callbacks run on thread-pool threads, which is why TimerShowTask touches
            // controls only through BeginInvoke.
            TimerShow = new System.Threading.Timer(timerDelegate,null, 1000, 1000);
            dStart = DateTime.Now;
            modSystem.myLog.WriteLog("frmSkillExam:Start to Exam = " + dStart.ToString("yyyy-MM-dd HH:mm:ss.fff") + ".");

            // Enabled tools open automatically when the exam starts, just as if the user had
            // clicked them.
            if (tsbAppInventor.Visible) this.tsbAppInventor.PerformClick();
            if (tsbCodeJudge.Visible) this.tsbCodeJudge.PerformClick();
        }

        /// <summary>
        /// Shared by timeout, Exit and user close; callers set bEndExam first. It stops the timer,
        /// closes the scoring window and disables the toolbar passed as Ctrl. It then logs the end
        /// time, which SendEndExamStatus uses, and starts bkw; the form closes when bkw completes.
        /// </summary>
        private void FinishExam(Object Ctrl)
        {
            if (TimerShow != null)
            {
                TimerShow.Dispose();
                TimerShow = null;
            }
            if (objScoreOnline != null)
            {
                objScoreOnline.Close();
                objScoreOnline.Dispose();
            }

            ((ToolStrip)Ctrl).Enabled = false;
            dEnd = DateTime.Now;
            modSystem.myLog.WriteLog("frmSkillExam:End to Exam = " + dEnd.ToString("yyyy-MM-dd HH:mm:ss.fff") + ".");
            // The notice dialog is modal, so on timeout the status report starts only after it is
            // dismissed.
            if (mLeftSec <= 0)
            {
                frmSkillExamNotice objNotice = new frmSkillExamNotice();
                objNotice.ShowDialog(this);
            }
            this.bkw.RunWorkerAsync();

            // The temporary reload folder is removed here, after bkw has been started.
            if (this.sTempReloadFolder != "" && System.IO.Directory.Exists(this.sTempReloadFolder))
            {
                modSystem.DeleteFolder(this.sTempReloadFolder);
            }
        }

        /// <summary>
        /// The window title is the localised format string followed by the current countdown text,
        /// so it tracks tslExamTime.
        /// </summary>
        private void UpdateFormText(Object Ctrl)
        {
            ((frmSkillExam)Ctrl).Text = string.Format(oSource.GetString("FORM_SkillExam", "FRM_TEXT"), modSystem.myConfig.sSkillString) + tslExamTime.Text;
        }

        /// <summary>
        /// Timer callback. The try block only decrements and detects expiry; the finally block,
        /// which also runs after the returns, queues every UI update, so the display refreshes on
        /// normal ticks as well as after an error.
        /// </summary>
        private void TimerShowTask(Object obj)
        {
            if (bEndExam) return;

            try
            {
                mLeftSec--;
                if (mLeftSec <= 0)
                {
                    // Set before the timer is disposed, so any tick that is already queued returns
                    // at the guard.
                    bEndExam = true;
                    if (TimerShow != null)
                    {
                        TimerShow.Dispose();
                        TimerShow = null;
                    }
                }
                return;

            }
            catch (Exception e)
            {
                modSystem.myLog.WriteLog("frmSkillExam: TimerShowTask error(1): " + e.Message);
                return;
            }
            finally
            {
                try
                {
                    if (mLeftSec <= 0)
                    {
                        modSystem.myLog.WriteLog("frmSkillExam: TimerShowTask() Time's up.");
                        // The labels are set on the UI thread, where their TextChanged handler runs.
                        this.BeginInvoke((MethodInvoker)delegate
                        {
                            tslExamInfo.Text = objExaminee.SUBNAME;
                            tslUserInfo.Text = objExaminee.ID +" / "+ objExaminee.NAME;
                            tslExamTime.Text = string.Format("00:00 / {0}:00", mTotalMin);
                        });
                        // The three BeginInvoke calls run in order on the UI thread, so the title
                        // already shows 00:00 before FinishExam disables the toolbar.
                        this.BeginInvoke(new UpdateControl(UpdateFormText), new object[] { this });
                        this.BeginInvoke(new UpdateControl(FinishExam), new object[] { toolStrip1 });
                    }
                    else
                    {
                        // Minutes and seconds are zero-padded; e.g. 125 s left of 90 min gives
                        // "02:05 / 90:00".
                        string sExamTime = string.Format("{0}:{1} / {2}:00", (mLeftSec/60).ToString("00"), (mLeftSec % 60).ToString("00") , mTotalMin);
                        this.BeginInvoke((MethodInvoker)delegate
                        {
                            tslExamInfo.Text = objExaminee.SUBNAME;
                            tslUserInfo.Text = objExaminee.ID + " / " + objExaminee.NAME;
                            tslExamTime.Text = sExamTime;
                        });
                        this.BeginInvoke(new UpdateControl(UpdateFormText), new object[] { this });
                    }
                }
                catch (Exception e)
                {
                    modSystem.myLog.WriteLog("frmSkillExam: TimerShowTask error(2) : " + e.Message);
                }
            }
        }

        private void frmSkillExam_FormClosing(object sender, FormClosingEventArgs e)
        {
            // On system shutdown or Task Manager close, bkw cannot be relied on, so the end status
            // is sent synchronously here. Failures are only logged and the close goes ahead
            // without a prompt.
            if (e.CloseReason == CloseReason.TaskManagerClosing || e.CloseReason == CloseReason.WindowsShutDown)
            {
                modSystem.myLog.WriteLog("frmSkillExam: Form_Close with TaskManagerClosing or WindowsShutDown");
                // The end is taken now, since FinishExam may not have run.
                dEnd = DateTime.Now;
                if (this.sTempReloadFolder != "" && System.IO.Directory.Exists(this.sTempReloadFolder))
                {
                    modSystem.DeleteFolder(this.sTempReloadFolder);
                }
                try
                {
                    if (!this.SendEndExamStatus())
                    {
                        throw new Exception("SendEndExamStatus() return false.");
                    }

                }
                catch (Exception eSendEnd)
                {
                    modSystem.myLog.WriteLog("frmSkillExam_FormClosing() Fail to Send EndSkillExam Status: " + eSendEnd.Message);
                }
                return;
            }

            // Only a user close before the exam has ended asks for confirmation; No cancels the
            // close. Closes after bEndExam is set, such as the one from bkw_RunWorkerCompleted,
            // skip this block.
            if (!bEndExam && e.CloseReason == CloseReason.UserClosing)
            {
                if (MessageBox.Show(oSource.GetString("FORM_SkillExam", "MSG_Exit"), oSource.GetString("APPLICATION", "AppName"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
                {
                    e.Cancel = true;
                    return;
                }
                bEndExam = true;
                this.FinishExam(toolStrip1);
            }
        }

        private void frmSkillExam_FormClosed(object sender, FormClosedEventArgs e)
        {
            // The caller of ShowDialog receives OK no matter how the exam ended.
            this.DialogResult = DialogResult.OK;
        }

        private void tslExamTime_TextChanged(object sender, EventArgs e)
        {
            // Fires once, when fewer than 2 whole minutes remain; integer division means 119 s
            // gives 1 and triggers it, while 120 s gives 2 and does not. The label turns red and
            // an information box is shown.
            if (!bRemindTimeout && mLeftSec / 60 < 2)
            {
                bRemindTimeout = true;
                this.tslExamTime.ForeColor = System.Drawing.Color.Red;
                MessageBox.Show(string.Format(modSystem.myResource.GetString("FORM_SkillExam", "MSG_RemindTimeout"), modSystem.myConfig.sSkillString), modSystem.myResource.GetString("APPLICATION", "AppName"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        private void tsbViewPaper_Click(object sender, EventArgs e)
        {
            string sFilePath = modSystem.examData.ExamPaperFile;
            try
            {
                if (System.IO.File.Exists(sFilePath))
                    System.Diagnostics.Process.Start("explorer.exe", "file:///" + sFilePath);
            }
            catch (System.Exception eFile)
            {
                modSystem.myLog.WriteLog("frmSkillExam tsbViewPaper_Click() Fail to Open Exam Paper: " + eFile.Message);
            }
        }

        private void tsbOpenANSFolder_Click(object sender, EventArgs e)
        {
            string sFilePath = objExaminee.FileRouteAdd;
            try
            {
                // If the answer folder is missing, the root of its path, typically the drive, is
                // opened instead. The path is quoted so that spaces survive.
                if (!System.IO.Directory.Exists(sFilePath))
                {
                    sFilePath = System.IO.Path.GetPathRoot(sFilePath);
                }
                System.Diagnostics.Process.Start("explorer.exe", "\"" + sFilePath + "\"");
            }
            catch (System.Exception eFile)
            {
                modSystem.myLog.WriteLog("frmSkillExam tsbOpenANSFolder_Click() Fail to Open " + sFilePath + ": " + eFile.Message);
            }
        }

        private void tsbReloadFiles_Click(object sender, EventArgs e)
        {
            modSystem.myLog.WriteLog("frmReload_Load() SKILLNUM=" + objExaminee.SKILLNUM.ToString());
            // Opens a modal dialog with the skill number, directory setting, temporary reload
            // folder and answer path.
            frmReload Reload = new frmReload(objExaminee.SKILLNUM, objExaminee.DIRADD, this.sTempReloadFolder, objExaminee.FileRouteAdd);
            Reload.ShowDialog(this);
        }

        private void tsbCodeJudge_Click(object sender, EventArgs e)
        {
            // Only one scoring window may exist at a time; a closed and disposed one may be
            // replaced.
            if (objScoreOnline != null && !objScoreOnline.IsDisposed) return;
            // Without a table list the scoring page cannot be built, so the user is told which
            // setting is missing and no window opens.
            if (modSystem.mySubject.sScoreOnlineTBList == "")
            {
                modSystem.myLog.WriteLog("tsbCodeJudge_Click() sScoreOnlineTBList is empty.");
                MessageBox.Show(string.Format(oSource.GetString("FORM_SkillExam", "MSG_LostSetting"), "TBLList"));
                return;
            }
            string pageURL = modSystem.mySubject.sScoreOnlinePath + "?ExamPlaceNo=" + objExaminee.EXAMPLCNO;
            pageURL = pageURL + "&PaperNo=" + modSystem.mySubject.ExamPaperNo;
            pageURL = pageURL + "&PersonalID=" + objExaminee.ID;
            pageURL = pageURL + "&ExamDate=" + objExaminee.EXAMDATE;
            pageURL = pageURL + "&TBLList=" + modSystem.mySubject.sScoreOnlineTBList;
            // The base path is removed from the logged URL, so the log shows only the query
            // parameters.
            modSystem.myLog.WriteLog("frmSkillExam_Load() Open " + pageURL.Replace(modSystem.mySubject.sScoreOnlinePath,""));
            objScoreOnline = new frmScoreOnline(pageURL);
            objScoreOnline.Show();
        }

        private void tsbAppInventor_Click(object sender, EventArgs e)
        {
            // Fallback address, used when signing is disabled or fails.
            string sAppInventorURL = "http://127.0.0.1:8888/login";
            string sOpenURL = "";
            try {
                // A signed URL is built only when online testing is on and an HMAC key is
                // configured.
                if (modSystem.mySubject.UseOnlineTest && modSystem.mySubject.sHMACKey != "")
                {
                    try
                    {
                        string sHMACRequest = "username=" + objExaminee.ID;
                        sHMACRequest = sHMACRequest + "&exam-id=" + objExaminee.EXAMNO;
                        sHMACRequest = sHMACRequest + "&pid=" + modSystem.mySubject.ExamPaperNo;
                        sHMACRequest = sHMACRequest + "&examdate=" + objExaminee.EXAMDATE;
                        // A new GUID is added to each request, so no two signed queries for the
                        // same examinee are identical.
                        sHMACRequest = sHMACRequest + "&nonce=" + System.Guid.NewGuid().ToString();

                        CSFAPPLib.clsHMAC hmac = new CSFAPPLib.clsHMAC();
                        string sHMAC = hmac.GetHMACwithSHA256(modSystem.mySubject.sHMACKey, sHMACRequest);
                        sOpenURL = modSystem.mySubject.sBrowserPath;
                        // Ensures exactly one '?' sits between the browser path and the query; a
                        // path that already ends with '?' gets none added.
                        if (!sOpenURL.EndsWith("?")) sOpenURL = sOpenURL + "?";
                        sOpenURL = sOpenURL + sHMACRequest + "&hmac=" + sHMAC;
                    }
                    catch (Exception ex)
                    {
                        modSystem.myLog.WriteLog("frmSkillExam tsbAppInventor_Click() Fail to Get Url (" + sOpenURL + "): " + ex.Message);
                        // Clearing the URL after a signing error makes the next step fall back to
                        // the local address, so the button still opens something.
                        sOpenURL = "";
                    }
                }
                if(sOpenURL == "") sOpenURL = sAppInventorURL;
                System.Diagnostics.Process.Start("explorer.exe", "\"" + sOpenURL + "\"");
            }
            catch (System.Exception eFile)
            {
                modSystem.myLog.WriteLog("frmSkillExam tsbAppInventor_Click() Fail to Open " + sOpenURL + ": " + eFile.Message);
            }
        }

        private void tsbExit_Click(object sender, EventArgs e)
        {
            // Confirmation is skipped once the exam has ended, so clicking after a timeout just
            // runs FinishExam again.
            if (!bEndExam)
            {
                if (MessageBox.Show(oSource.GetString("FORM_SkillExam", "MSG_Exit"), oSource.GetString("APPLICATION", "AppName"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
                {
                    return;
                }
            }
            bEndExam = true;
            this.FinishExam(toolStrip1);
        }

        /// <summary>
        /// Runs on a worker thread. Result is an empty string on success, otherwise the error
        /// message, which RunWorkerCompleted reads.
        /// </summary>
        private void bkw_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                if (!SendEndExamStatus())
                {
                    throw new Exception("SendEndExamStatus() return false.");
                }
                e.Result = "";

            }
            catch (Exception ex)
            {
                e.Result = ex.Message;
            }

        }

        private void bkw_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // A non-empty string means the report failed. Any exception reported in e.Error takes
            // the place of that message.
            string mEndException = (string)e.Result;

            if (e.Error != null)
            {
                mEndException = e.Error.ToString();
            }

            if (mEndException != "")
            {
                modSystem.myLog.WriteLog("frmSkillExam:Fail to run EndSkillExam(). " + mEndException);
                MessageBox.Show(string.Format(oSource.GetString("FORM_SkillExam", "MSG_EndSkillExamFailure"), modSystem.myConfig.sSkillString), oSource.GetString("General", "MSG_Title"), MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

            // The form closes whether or not the report succeeded; by then bEndExam is true, so
            // FormClosing does not ask again.
            this.Close();
        }

        /// <summary>
        /// Reports client status 3 with the examinee keys, this PC's IP and the seconds spent.
        /// Returns false or throws when the report does not go through.
        /// </summary>
        bool SendEndExamStatus()
        {
            modSystem.myLog.WriteLog("frmSkillExam:Reporting Status = EndSkillExam.");
            ClientStatusFilter mClientFilter = new ClientStatusFilter();

            mClientFilter.sPID = objExaminee.PID;
            mClientFilter.ID = objExaminee.ID;
            mClientFilter.EXAMPLCNO = objExaminee.EXAMPLCNO;
            mClientFilter.EXAMNO = objExaminee.EXAMNO;
            mClientFilter.PCName = modSystem.myConfig.sLocalIP;
            mClientFilter.ClientStatus = 3;

            int mSpendTime = 0;
            // On timeout the full skill time is reported, even though the countdown also pooled
            // the course time.
            if (mLeftSec <= 0)
            {
                mSpendTime = objExaminee.SKILLTIME * 60;
            }
            else
            {
                // Otherwise the earlier skill spend plus this session's wall-clock seconds,
                // rounded by Convert.ToInt32, capped at the skill limit. Example: SKILLTIME 60,
                // SPENDTIME 600, 1500.4 s elapsed → 2100; 3200 s elapsed → 3800, capped to 3600.
                TimeSpan mSpendTimeSpan = dEnd - dStart;
                mSpendTime = objExaminee.SPENDTIME + Convert.ToInt32(mSpendTimeSpan.TotalSeconds);
                if (mSpendTime > (objExaminee.SKILLTIME * 60))
                {
                    mSpendTime = objExaminee.SKILLTIME * 60;
                }
            }

            mClientFilter.SPENDTIME = mSpendTime.ToString();

            return modSystem.examFlow.SendExamStatus(modSystem.myConfig.sReportClientStatus, mClientFilter);
        }



    }

}
