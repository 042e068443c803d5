/*
 * Runs the screen that closes an exam session and then closes itself. Loading reads exam settings
 * that decide which buttons show and whether a score paper is made. Showing the form reports the
 * finished status, uploads the log in the network version, and generates, prints and uploads the
 * score paper. It then starts a one-second System.Threading.Timer whose TimerClose compares the
 * clock with _ENDTIME and marshals FinishExam to the UI thread. _bHaveError, _bScorePaperDone,
 * _ENDTIME and TimerWork are shared by the timer, the buttons, the F12 handler and FormClosing,
 * which deletes answer and temporary exam files.
 */
using CSEXAM;
using CSEXAM.Lib;
using DORTAVEL.Service;
using DortaVelCommon.Filter;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using TDCSmartPlatform.Models;

namespace DORTAVEL
{
    public class frmEnd : baseForm
    {
        #region 宣告與初始化
        /// <summary>
        /// 是否有發生錯誤
        /// </summary>
        private bool _bHaveError = false;

        /// <summary>
        /// Print ScorePaper(off line) is done
        /// </summary>
        private bool _bScorePaperDone = false;

        /// <summary>
        /// True when the PrintScorePaper setting is "1" or "2"; any other value leaves all score
        /// paper work off.
        /// </summary>
        private bool bGenerateScorePaper = false;
        /// <summary>
        /// True only for PrintScorePaper "2"; it adds a Print call and an empty .tmp marker file to
        /// the uploaded list.
        /// </summary>
        private bool bAutoPrintScorePaper = false;
        /// <summary>
        /// Filled only in frmEnd_Load and passed to Generate and Print; SetUILanguage declares its
        /// own local with the same name for the on-screen total.
        /// </summary>
        private bool bScoreByRounding = false;     // 當[作答時間]有小數時成績的換算方式(四捨=floor / 五入=round)
        /// <summary>
        /// Filled from PrintScorePaper_OnePage and passed unchanged to both Generate and Print.
        /// </summary>
        private bool bPrint_OnePage = false;

        /// <summary>
        /// 產生成績單的實體檔名集合
        /// </summary>
        private List<string> ScorePaperFiles;

        /// <summary>
        /// 要發生的時間
        /// </summary>
        private string _ENDTIME = "";
        
        /// <summary>
        /// Calls TimerClose on a thread-pool thread every second; each stop site disposes it and
        /// sets it to null, so the null check is the only "is running" test.
        /// </summary>
        private System.Threading.Timer TimerWork;

        /// <summary>
        /// 成績單的來源路徑
        /// </summary>
        private string _ScorePaperSource = "";

        public frmEnd(bool bHaveError)
        {
            InitializeComponent();

            // Must be stored before SetUILanguage runs, because that method picks the message text
            // from this flag.
            _bHaveError = bHaveError;

            SetUILanguage();
        }

        /// <summary>
        /// 讓此視窗會自然關閉，回到開始收卷的畫面
        /// </summary>
        private string GetENDTIME()
        {
            // The single version returns an empty string, so callers return early and no close
            // timer is created.
            if (modSystem.myConfig.mTestVersion == (int)DortaVelCommon.myEnumerator.TestVersion.Single)
                return "";

            string sEndTime;

            DateTime dtEnd = DateTime.Now;
            // The default is one minute from now, for example 15:58:10 becomes "15:59:10".
            dtEnd = dtEnd.AddMinutes(1);   // 1 min. than now
            sEndTime = dtEnd.ToString("HH:mm:ss");

            // For item classes not starting with "TQC", the scheduled session end replaces the
            // one-minute default when it is still in the future.
            if (!modSystem.examinee.ITEMCLASSNAME.StartsWith("TQC"))
            {   // 試場正常結束時間
                // Expects EXAMDATE to hold at least eight digits as year, month and day, and
                // ENDTIME to hold at least four as HHmm; ENDTIME "1630" yields "16:30", and
                // shorter strings make Substring throw.
                string sEndDate = modSystem.examinee.EXAMDATE.Substring(0, 4) + "/" + modSystem.examinee.EXAMDATE.Substring(4, 2) + "/" + modSystem.examinee.EXAMDATE.Substring(6, 2);
                string sEndTime1 = modSystem.examinee.ENDTIME.Substring(0, 2) + ":" + modSystem.examinee.ENDTIME.Substring(2, 2);

                // If the scheduled end has already passed, the one-minute default stays in place.
                if (Convert.ToDateTime(sEndDate + " " + sEndTime1) > DateTime.Now)  // 正常結束時間尚未到來 
                {
                    dtEnd = Convert.ToDateTime(sEndDate + " " + sEndTime1);
                    sEndTime = dtEnd.ToString("HH:mm:ss");
                }
            }

            // Only the time part is returned; TimerClose joins it to today's date again, so an end
            // time past midnight is read as earlier today.
            return sEndTime;
        }

        // 讓此視窗會自然關閉，回到開始收卷的畫面
        void TimerClose(object obj)
        {
            // An empty value means this tick does nothing and the timer keeps running.
            string sEndTime = "";

            try
            {
                // 若有傳送檔案或列印成績出現錯誤, 就不檢查要強制離開
                if (!_bHaveError)
                {
                    // When a score paper is required, the end time is only considered after the
                    // paper work is marked done; without one, the end time applies at once.
                    if (bGenerateScorePaper)
                    {
                        if (_bScorePaperDone)
                        {
                            // Joins today's date with _ENDTIME and reformats it; an unparsable
                            // _ENDTIME throws here and is only logged.
                            sEndTime = Convert.ToDateTime(string.Format("{0}/{1}/{2} {3}", DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, _ENDTIME)).ToString("HH:mm:ss");
                        }
                    }
                    else
                        sEndTime = Convert.ToDateTime(string.Format("{0}/{1}/{2} {3}", DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, _ENDTIME)).ToString("HH:mm:ss");
                }

                if (sEndTime != "")
                {
                    // Uses <= so the first tick at or after the end time closes the form, for
                    // example end 16:30:00 and a tick at 16:30:00.4.
                    if (Convert.ToDateTime(sEndTime) <= DateTime.Now)
                    {
                        if (TimerWork != null)
                        {
                            // Disposed before the close is posted, so later ticks stop firing
                            // while the form closes.
                            TimerWork.Dispose();
                            TimerWork = null;
                        }

                        // The timer runs off the UI thread, so Close has to be posted through
                        // BeginInvoke; it runs later on the UI thread in FinishExam.
                        this.BeginInvoke(new UpdateControl(FinishExam), this);
                    }
                }
            }
            catch (Exception ex)
            {
                // Errors are only logged; the timer stays alive and tries again on the next tick.
                modSystem.myLog.WriteLog("frmEnd: TimerClose(" + ex.Message + ")");
            }
        }

        /// <summary>
        /// Runs on the UI thread through BeginInvoke; it repeats the timer disposal for safety and
        /// closes the passed form, which triggers frmEnd_FormClosing.
        /// </summary>
        private void FinishExam(object Ctrl)
        {
            if (TimerWork != null)
            {
                TimerWork.Dispose();
                TimerWork = null;
            }

            modSystem.myLog.WriteLog("frmEnd: FinishExam()");
            ((System.Windows.Forms.Form)Ctrl).Close();
        }

        /// <summary>
        /// 設定UI語言
        /// </summary>
        private void SetUILanguage()
        {
            // Both labels are cleared first so the designer placeholder text never shows.
            labMessage.Text = "";
            labWarning.Text = "";

            // The total score is shown only outside the single version. It also requires ViewScoreOnEndUI to
            // be set, and for a model starting with "2" the skill part must be auto-scored.
            if (modSystem.myConfig.mTestVersion == (int)DortaVelCommon.myEnumerator.TestVersion.Single)
                labMessage.Text = modSystem.myResource.GetString("FORM_END", "MSG_FinishExam_Single");
            else if (modSystem.examinee.MODEL.StartsWith("2") && !modSystem.examinee.SkillAutoScore
                     || DortaVelCommon.Common.GetExamSetting(modSystem.mySubject.ItemClassNo, "ViewScoreOnEndUI", "NO") == "NO"
                    )
            {
                // Without a shown total, the text depends only on whether answer files were lost.
                if (_bHaveError)
                    labMessage.Text = modSystem.myResource.GetString("FORM_END", "MSG_FinishExam_LostAns");
                else
                    labMessage.Text = modSystem.myResource.GetString("FORM_END", "MSG_FinishExam");
            }
            else
            {
                // 算出總成績
                bool bScoreByRounding = false;
                // Each part score stays 0 when that part is absent, or, for skill, when it is not
                // auto-scored.
                double dCourseExamScore = 0;
                double dSkillScoreAuto = 0;
                double dFillBlankScoreAuto = 0;

                // Read here apart from frmEnd_Load, so the total on screen honors ScoreByRounding
                // even when no score paper is made.
                if (DortaVelCommon.Common.GetExamSetting(modSystem.mySubject.ItemClassNo, "ScoreByRounding", "NO") == "YES")
                {
                    bScoreByRounding = true;
                }


                if (modSystem.mySubject.bHaveCourseExam)
                {
                    dCourseExamScore = modSystem.examData.GetScore_Course(modSystem.examinee);
                }

                if (modSystem.mySubject.bHaveSkillExam)
                {
                    if (modSystem.examinee.SkillAutoScore)
                    {
                        dSkillScoreAuto = modSystem.examData.GetScore_Skill(modSystem.examinee);
                    }
                }

                //medel 3
                if (modSystem.mySubject.bHaveFillBlankExam)
                {
                    // The fill-blank part is scored through GetScore_Skill3 and passed as its own
                    // argument.
                    dFillBlankScoreAuto = modSystem.examData.GetScore_Skill3(modSystem.examinee);
                }

                // The result must hold at least two strings, because they fill {0} and {1} of the
                // DEF_TotalScore format.
                string[] totalScore = modSystem.examData.GetFinalScore(modSystem.examinee.MODEL, dCourseExamScore, dSkillScoreAuto, dFillBlankScoreAuto, bScoreByRounding);

                string sScore = string.Format(modSystem.myResource.GetString("FORM_END", "DEF_TotalScore"), totalScore[0], totalScore[1]);

                if (_bHaveError)
                    labMessage.Text = string.Format(modSystem.myResource.GetString("FORM_END", "MSG_ExamScore_LostAns"), sScore);
                else
                    labMessage.Text = string.Format(modSystem.myResource.GetString("FORM_END", "MSG_ExamScore"), sScore);
            }

            // Set in every branch; frmEnd_Shown clears it after the score paper work, and the
            // upload button sets and clears it again.
            labWarning.Text = modSystem.myResource.GetString("FORM_END", "MSG_WaitScorepaper");
            btnUploadScore.Text = modSystem.myResource.GetString("FORM_END", "BTN_UploadScore");
            btnViewScoreReport.Text = modSystem.myResource.GetString("FORM_END", "BTN_PrintScore");
            btnViewScore.Text = modSystem.myResource.GetString("FORM_END", "BTN_ViewScore");
        }
        #endregion

        #region 表單事件
        private void frmEnd_Load(object sender, EventArgs e)
        {
            modSystem.myLog.WriteLog("frmEnd()");
            // 初始設定
            if (modSystem.myConfig.mTestVersion == (int)DortaVelCommon.myEnumerator.TestVersion.Single)
            {
                // In the single version the window is a normal sizable tool window with a close box. Otherwise
                // it fills the screen.
                this.TopMost = false;
                this.WindowState = FormWindowState.Normal;
                this.FormBorderStyle = FormBorderStyle.SizableToolWindow;
                this.ControlBox = true;
            }
            else
                this.WindowState = FormWindowState.Maximized;

            // Defaults to "YES", so the button is hidden only by an explicit "NO".
            if (DortaVelCommon.Common.GetExamSetting(modSystem.mySubject.ItemClassNo, "ViewScoreDetail", "YES") == "NO")
            {
                btnViewScore.Visible = false;
            }

            // 產生成績單
            // 0=No;1=Yes,Print by Client;2=Yes,Print by Server
            string settingValue = DortaVelCommon.Common.GetExamSetting(modSystem.mySubject.ItemClassNo, "PrintScorePaper", "0");

            // "1" generates the paper; "2" also prints it automatically, as the check below shows.
            if (settingValue == "1" || settingValue == "2")
            {
                bGenerateScorePaper = true;

                if (settingValue == "2")
                {
                    bAutoPrintScorePaper = true;
                }

                if (DortaVelCommon.Common.GetExamSetting(modSystem.mySubject.ItemClassNo, "ScoreByRounding", "NO") == "YES")
                {
                    bScoreByRounding = true;
                }

                if (DortaVelCommon.Common.GetExamSetting(modSystem.mySubject.ItemClassNo, "PrintScorePaper_OnePage", "NO") == "YES")
                {
                    bPrint_OnePage = true;
                }

                // Read from the ExamClient section rather than the item class, so one folder
                // serves all subjects.
                _ScorePaperSource = DortaVelCommon.Common.GetExamSetting("ExamClient", "ReportSourceFolder", "");

                // 沒有設定的話, 就使用本機Resource目錄
                if (_ScorePaperSource == "" || !Directory.Exists(_ScorePaperSource))
                {
                    // Falls back to <base directory>\Resource\<sUILanguage>\.
                    _ScorePaperSource = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, @"Resource\" + modSystem.myConfig.sUILanguage + @"\");
                }
            }
            modSystem.myLog.WriteLog("frmEnd_Load()：bGenerateScorePaper=" + bGenerateScorePaper.ToString() + ", bAutoPrintScorePaper=" + bAutoPrintScorePaper.ToString());


            // The upload button appears only after an error, so the examinee can retry sending
            // answers.
            if (_bHaveError)
            {
                // With btnViewScore hidden, the upload button takes its spot, moving from x 13 to
                // x 265 in the panel.
                if (!this.btnViewScore.Visible)
                {
                    // 隱藏掉一個按件, 就移位
                    this.btnUploadScore.Left = this.btnViewScore.Left;
                }
                this.btnUploadScore.Visible = true;
            }
        }

        /// <summary>
        /// async void event handler; each await runs blocking work on the thread pool and resumes
        /// on the UI thread, so later control updates stay on it. Exceptions from SendEndExam and
        /// UploadLogFile are caught inside them.
        /// </summary>
        private async void frmEnd_Shown(object sender, EventArgs e)
        {
            // 回報系統狀態
            await Task.Run(() => SendEndExam());

            // 只有網路版才會執行工作
            if (modSystem.myConfig.mTestVersion == (int)DortaVelCommon.myEnumerator.TestVersion.Network)
            {
                // The network version uploads the log before the score paper work.
                await Task.Run(() => UploadLogFile());
            }



            modSystem.myLog.WriteLog("frmEnd_Shown()：bGenerateScorePaper=" + bGenerateScorePaper.ToString() +
                                     ", bAutoPrintScorePaper=" + bAutoPrintScorePaper.ToString());

            if (bGenerateScorePaper)
            { 
                // Same HistoryBackup\yyyy-MM-dd\ folder that UploadLogFile builds, so both sets of
                // files land together.
                string sTargetFolder = AppDomain.CurrentDomain.BaseDirectory + @"HistoryBackup\" + DateTime.Now.ToString("yyyy-MM-dd") + @"\";

                if (!Directory.Exists(sTargetFolder))
                {
                    Directory.CreateDirectory(sTargetFolder);
                }

                try
                {
                    modSystem.myLog.WriteLog("frmEnd_Shown()：Start to Generate ScorePaper");

                    // Generate may return null; the visibility check below allows for that.
                    List<string> lstFile = await Task.Run(() =>
                    {
                        return ScorePaperProcess.Generate(sTargetFolder, _ScorePaperSource, modSystem.examinee, bScoreByRounding, bPrint_OnePage);
                    });

                    ScorePaperFiles = lstFile;

                    // The report button is shown only when at least one file was produced. A
                    // null or empty list leaves it hidden.
                    if (lstFile != null && lstFile.Count > 0)
                    {
                        btnViewScoreReport.Visible = true;
                    }

                    if (bAutoPrintScorePaper)
                    {
                        // Printing finishes before the marker file is created, so the marker is
                        // only sent after Print returns.
                        await Task.Run(() =>
                        {
                            ScorePaperProcess.Print(_ScorePaperSource, modSystem.examinee, bScoreByRounding, bPrint_OnePage);
                        });

                        // 建立空白的暫存檔(*.tmp)傳出去, 作為伺服器端的檢查方式
                        string tmpFile = sTargetFolder + @"\" + modSystem.examinee.ID + ".tmp";
                        // An empty file named <ID>.tmp is created and closed at once; only its
                        // presence matters.
                        using (FileStream fs = File.Create(tmpFile))
                        { }
                        // The marker joins the list, so it is uploaded with the reports and stays
                        // in ScorePaperFiles.
                        lstFile.Add(tmpFile);
                    }

                    // 網路版才執行的工作
                    if (modSystem.myConfig.mTestVersion == (int)DortaVelCommon.myEnumerator.TestVersion.Network)
                    {
                        modSystem.myLog.WriteLog("frmEnd_Shown()：Start to Upload ScorePaper");
                        // In the network version the paper counts as done only after this upload
                        // returns. Outside it the flag stays false, so with a score paper required
                        // TimerClose never closes the form.
                        await Task.Run(() => modSystem.examData.UploadScoreReport(lstFile, modSystem.myConfig.mUploadMethod));

                        _bScorePaperDone = true;
                    }
                }
                catch (Exception ex3)
                {
                    modSystem.myLog.WriteLog("frmEnd_Shown: GenerateScorepaper() " + ex3.Message);
                    MessageBox.Show("GenerateScorepaper(): " + ex3.Message, modSystem.myResource.GetString("APPLICATION", "AppName"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    // A failed score paper is done with too, so the screen still closes.
                    if (modSystem.myConfig.mTestVersion == (int)DortaVelCommon.myEnumerator.TestVersion.Network) _bScorePaperDone = true;
                }
            }

            // Cleared only now, so the wait message stays up for all score paper work.
            labWarning.Text = "";

            // Computed after all uploads, so the one-minute grace starts once the work is
            // finished.
            this._ENDTIME = this.GetENDTIME();

            if (this._ENDTIME == "")
            {
                return;
            }

            modSystem.myLog.WriteLog("frmEnd_Shown: set Auto end time = " + _ENDTIME);

            System.Threading.TimerCallback tcb = new System.Threading.TimerCallback(this.TimerClose);
            // First tick after 1000 ms, then every 1000 ms until disposed.
            this.TimerWork = new System.Threading.Timer(tcb, null, 1000, 1000);
        }

        private void frmEnd_Resize(object sender, EventArgs e)
        {
            // Centers labMessage; a 1024-wide form with a 60-wide label gives Left 482.
            this.labMessage.Left = (this.Width - this.labMessage.Width) / 2;
            this.labMessage.Top = (this.Height - this.labMessage.Height) / 2;

            // Right-aligns the button panel under the right edge of labMessage.
            panel1.Left = labMessage.Left + labMessage.Width - panel1.Width;

            this.labWarning.Left = this.labMessage.Left;
            // Stacks labWarning 5 px under labMessage and the panel 10 px under labWarning.
            this.labWarning.Top = this.labMessage.Top + this.labMessage.Height + 5;

            panel1.Top = labWarning.Top + labWarning.Height + 10;
        }

        private void frmEnd_FormClosing(object sender, FormClosingEventArgs e)
        {
            // The timer is stopped before cleanup, so no tick posts another Close during it.
            if (TimerWork != null)
            {
                TimerWork.Dispose();
                TimerWork = null;
            }

            // 刪除「桌面路徑(D:)」上[ANS]
            if (modSystem.myConfig.mTestVersion == (int)DortaVelCommon.myEnumerator.TestVersion.Network)
            {
                try
                {
                    // Deletes the FileRouteAdd folder when it is set and exists, even if an error
                    // remains.
                    if (modSystem.examinee.FileRouteAdd != "" && Directory.Exists(modSystem.examinee.FileRouteAdd))
                        modSystem.DeleteFolder(modSystem.examinee.FileRouteAdd);

                    // The ANS.BAK folder on the same drive letter is deleted only when no error
                    // remains, so it stays on disk when answers were not sent; FileRouteAdd
                    // "D:\ANS" gives "D:\ANS.BAK".
                    if (!_bHaveError && modSystem.examinee.FileRouteAdd != "" && Directory.Exists(modSystem.examinee.FileRouteAdd.Substring(0, 1) + @":\ANS.BAK"))
                        modSystem.DeleteFolder(modSystem.examinee.FileRouteAdd.Substring(0, 1) + @":\ANS.BAK");
                }
                catch (Exception ex)
                {
                    modSystem.myLog.WriteLog("frmEnd_FormClosing()：" + ex.Message);
                    // The failure is shown, but closing goes on.
                    MessageBox.Show(modSystem.myResource.GetString("FORM_END", "MSG_DelANSFailure"),
                                    modSystem.myResource.GetString("General", "MSG_Title"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }

            // 刪除「試題檔案與應考影像」與「更新資料夾」
            try
            {
                // No file list is built; the exam paper file is deleted directly, so null is
                // passed for files.
                List<string> sFileList = null;
                List<string> sFolderList = null;

                //----- 刪除該試卷的試題檔 -----
                if (modSystem.examData.ExamPaperFile != "" && File.Exists(modSystem.examData.ExamPaperFile))
                    File.Delete(modSystem.examData.ExamPaperFile);

                //----- 刪除該試卷的影像檔 -----
                if (modSystem.examData.ExamImageFolder != "" && Directory.Exists(modSystem.examData.ExamImageFolder))
                {
                    // The list is created only when a folder exists, so DeleteLocalTempFiles may
                    // get null for folders too.
                    if (sFolderList == null)
                        sFolderList = new List<string>();
                    sFolderList.Add(modSystem.examData.ExamImageFolder);
                }

                //----- 刪除更新的檔案資料夾(應試端) -----
                if (modSystem.myConfig.sLocalUpdatePath != "" && Directory.Exists(modSystem.myConfig.sLocalUpdatePath))
                {
                    if (sFolderList == null)
                        sFolderList = new List<string>();
                    sFolderList.Add(modSystem.myConfig.sLocalUpdatePath);
                }

                modSystem.examFlow.DeleteLocalTempFiles(sFileList, sFolderList);
            }
            catch (Exception ex)
            {
                modSystem.myLog.WriteLog("frmEnd_FormClosing()：" + ex.Message);
            }
            finally
            {
                // Logged whether or not cleanup failed.
                modSystem.myLog.WriteLog(" Finish Program.");
            }
        }

        private void btnViewScore_Paint(object sender, PaintEventArgs e)
        {
        }

        private void btnViewScoreReport_Paint(object sender, PaintEventArgs e)
        {
        }

        /// <summary>
        /// 監聽鍵盤事件
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Control_KeyDown(object sender, KeyEventArgs e)
        {
            // 偵測Control鍵與F12鍵是否按下，讓主視窗關閉
            if (e.KeyCode == Keys.F12)
            {
                // F12 alone starts the check; the form closes only when Ctrl is also held, as
                // tested below.
                if (_bHaveError)
                {
                    // The default button is No, so an accidental Enter keeps the form open.
                    if (MessageBox.Show(modSystem.myResource.GetString("FORM_END", "MSG_ExitWithoutFiles"),
                                        modSystem.myResource.GetString("APPLICATION", "AppName"), MessageBoxButtons.YesNo,
                                        MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) == DialogResult.No)
                    {
                        return;
                    }
                }
                else
                {
                    if (bGenerateScorePaper)
                    {
                        if (!_bScorePaperDone)
                        {
                            // 若列印still not yet done, 就不可以離開, 改自動時間離開
                            _ENDTIME = DateTime.Now.ToString("HH:mm:ss");
                            // _ENDTIME is moved to now, so the next tick closes the form once
                            // _bScorePaperDone becomes true. If frmEnd_Shown has not reached
                            // GetENDTIME yet, that later call overwrites this value.
                            return;
                        }
                    }
                }

                // After the checks pass, Ctrl+F12 closes at once; plain F12 does nothing more.
                if (e.Control)
                    Close();
            }
        }
        #endregion
        #region 功能
        /// <summary>
        /// 回報考生已經結束考試
        /// </summary>
        private void SendEndExam()
        {
            // Runs on the thread pool from frmEnd_Shown and btnUploadScore_Click; any failure is
            // only logged, so the callers go on.
            try
            {
                modSystem.myLog.WriteLog("frmEnd:Reporting Status = Finished.");

                var filter = new ClientStatusFilter();
                filter.sPID = modSystem.examinee.PID;
                filter.ID = modSystem.examinee.ID;
                filter.EXAMPLCNO = modSystem.examinee.EXAMPLCNO;
                filter.EXAMNO = modSystem.examinee.EXAMNO;
                filter.PCName = modSystem.myConfig.sLocalIP;
                // Reports the Finished status, with the local IP sent as the PC name.
                filter.ClientStatus = (int)DortaVelCommon.Constant.ClientStatus.Finished;

                // A false result becomes an exception so it reaches the same log line as thrown
                // errors.
                if (!modSystem.examFlow.SendExamStatus(modSystem.myConfig.sReportClientStatus, filter))
                    throw new Exception("SendExamStatus() return false.");
            }
            catch (Exception ex)
            {
                modSystem.myLog.WriteLog("frmEnd:Fail to Report Status(Finished)：" + ex.Message);
            }
        }

        /// <summary>
        /// 上傳考生log檔，讓系統知道考生最後的狀態
        /// 上傳到反映伺服器的Share目錄
        /// </summary>
        private void UploadLogFile()
        {
            try
            {
                var filter = new UploadANSFilter();

                filter.PID = modSystem.examinee.PID;
                filter.ID = modSystem.examinee.ID;
                filter.ExamNo = modSystem.examinee.EXAMNO;
                filter.ExamPaperNo = modSystem.mySubject.ExamPaperNo;
                filter.DIRADD = modSystem.examinee.DIRADD;
                // File name is <ID>LOG_<sLocalIP>.7z, combined below with this machine's
                // HistoryBackup path to form the source URL.
                filter.FileName = filter.ID + "LOG_" + modSystem.myConfig.sLocalIP + ".7z";
                // An http URL on this machine's own IP and port; the file must sit in the matching
                // local HistoryBackup date folder for it to be served.
                filter.SourcePath = "http://" + modSystem.myConfig.sLocalIP + ":" + modSystem.myConfig.sLocalPort + @"/HistoryBackup/" +
                                    DateTime.Now.ToString("yyyy-MM-dd") + "/" + filter.FileName;

                // 這裡所指的[HistoryBackup]是前面程式訂"AppDomain.CurrentDomain.BaseDirectory + @"HistoryBackup\"
                // 是本機client的目錄, 而filter.SourcePath是個網址(因此會有"/"符號)
                // 網址要用Get的方式取回檔案, 就必須在本地創造出一個目錄供網址的檔名存取
                string sReportTargetFolder = AppDomain.CurrentDomain.BaseDirectory + @"HistoryBackup\" +
                                             DateTime.Now.ToString("yyyy-MM-dd") + @"\";

                if (!Directory.Exists(sReportTargetFolder))
                {
                    Directory.CreateDirectory(sReportTargetFolder);
                }

                // Takes the text after the last "/", which is filter.FileName, and places it in
                // the local date folder.
                string localFileName = sReportTargetFolder + filter.SourcePath.Substring(filter.SourcePath.LastIndexOf("/") + 1);
                modSystem.myLog.WriteLog("frmEnd:start to UploadLogFile from " + filter.SourcePath + " (local: " + localFileName + ")");

                // 開前端防火牆，讓伺服器端可以讀到log封包訊息
                try
                {
                    // A failure here is logged and the upload is still tried.
                    modSystem.SetFirewall(false);

                    modSystem.myLog.WriteLog("frmEnd:SetFirewall(false)");
                }
                catch (Exception ex)
                {
                    modSystem.myLog.WriteLog("frmEnd:SetFirewall(false) : " + ex.Message);
                }

                // A false result is turned into an exception and only logged, so callers do not
                // see the failure.
                if (!modSystem.examFlow.UploadLogFile(modSystem.myConfig.sUploadANSFile, filter, localFileName, modSystem.myConfig.mUploadMethod))
                    throw new Exception("UploadLogFile() return false.");
            }
            catch (Exception ex)
            {
                modSystem.myLog.WriteLog("frmEnd:Fail UploadLogFile：" + ex.Message);
            }
        }

        private void btnViewScoreReport_Click(object sender, EventArgs e)
        {
            // Null when no paper was generated or Generate failed before returning.
            if (ScorePaperFiles == null)
            {
                return;
            }

            // The close timer is stopped while reports are opened and started again afterwards
            // with a fresh end time.
            if (TimerWork != null)
            {
                TimerWork.Dispose();
                TimerWork = null;
            }

            foreach (string file in ScorePaperFiles)
            {
                try
                {
                    // 排除tmp檔案
                    if (file.ToLower().EndsWith(".tmp"))
                    {
                        continue;
                    }

                    if (File.Exists(file))
                    {
                        Process.Start("explorer.exe", "\"file:///" + file + "\"");
                    }
                }
                catch (Exception err)
                {
                    modSystem.myLog.WriteLog("frmEnd:Error in btnViewScoreReport_Click：" + err.Message);
                    MessageBox.Show(err.Message, modSystem.myResource.GetString("APPLICATION", "AppName"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
            }

            // The new end time counts from this click, so the examinee gets a fresh grace period.
            this._ENDTIME = this.GetENDTIME();

            if (this._ENDTIME == "")
            {
                return;
            }

            modSystem.myLog.WriteLog("btnViewScore_Click: set Auto end time = " + _ENDTIME);

            System.Threading.TimerCallback tcb = new System.Threading.TimerCallback(this.TimerClose);
            this.TimerWork = new System.Threading.Timer(tcb, null, 1000, 1000);
        }

        private void btnViewScore_Click(object sender, EventArgs e)
        {
            // ShowDialog blocks, so the timer is stopped for the whole dialog and started again
            // after it closes.
            if (TimerWork != null)
            {
                TimerWork.Dispose();
                TimerWork = null;
            }

            // ShowScoreSummary "YES" picks the summary form; any other value shows the score list.
            if (DortaVelCommon.Common.GetExamSetting(modSystem.mySubject.ItemClassNo, "ShowScoreSummary", "NO") == "YES")
            {
                frmScoreSummary objfrmScoreSummary = new frmScoreSummary(_bHaveError);
                objfrmScoreSummary.ShowDialog(this);
            }
            else
            {
                frmScoreList objfrmScoreList = new frmScoreList(_bHaveError);
                objfrmScoreList.ShowDialog(this);
            }

            this._ENDTIME = this.GetENDTIME();

            if (this._ENDTIME == "")
            {
                return;
            }

            modSystem.myLog.WriteLog("btnViewScore_Click: set Auto end time = " + _ENDTIME);

            System.Threading.TimerCallback tcb = new System.Threading.TimerCallback(this.TimerClose);
            this.TimerWork = new System.Threading.Timer(tcb, null, 1000, 1000);
        }

        /// <summary>
        /// 1.上傳應試者作答檔案
        /// 2.上傳術科作答成績
        /// 3.回報系統狀態
        /// 4.上傳log檔案
        /// 5.上傳成績單(如果需要)
        /// </summary>
        private async void btnUploadScore_Click(object sender, EventArgs e)
        {
            // The panel stays disabled during all awaits so no button can start a second upload;
            // it is enabled again on both success and failure.
            panel1.Enabled = false;

            try
            {
                labWarning.Text = modSystem.myResource.GetString("FORM_END", "MSG_WaitScorepaper");
                this.Cursor = Cursors.WaitCursor;
                if (modSystem.mySubject.bHaveCourseExam)
                {
                    // The three course uploads run one after another, each awaited before the next
                    // starts.
                    await Task.Run(() => modSystem.examData.UploadDATFile(modSystem.examData.DATFileNameCourse, modSystem.myConfig.mUploadMethod));
                    await Task.Run(() => modSystem.examData.UploadSELANS(modSystem.examData.ListCSFSELTest));
                    await Task.Run(() => modSystem.examData.UploadSELSCORE(modSystem.examData.ListCSFSELTest));
                }

                if (modSystem.mySubject.bHaveSkillExam)
                {
                    // A modal progress dialog does the skill upload; any result other than OK
                    // aborts through the catch below.
                    frmProgress frmProgress = new frmProgress(0, true);
                    if (frmProgress.ShowDialog(this) != DialogResult.OK)
                    {
                        frmProgress.Dispose();
                        throw new Exception("upload skill files");
                    }
                    frmProgress.Dispose();

                    // The score upload step runs only when the skill part is auto-scored.
                    if (modSystem.examinee.SkillAutoScore)
                    {
                        frmProgress = new frmProgress(1, true);
                        if (frmProgress.ShowDialog(this) != DialogResult.OK)
                        {
                            frmProgress.Dispose();
                            throw new Exception("upload skill score files");
                        }
                        frmProgress.Dispose();
                    }
                }

                //Mode3:填空作答
                if (modSystem.mySubject.bHaveFillBlankExam)
                {
                    await Task.Run(() => modSystem.examData.UploadDATFile(modSystem.examData.DATFileNameSkill, modSystem.myConfig.mUploadMethod));
                    await Task.Run(() => modSystem.examData.UploadAPANS(modSystem.examData.ListCSFAPTest));
                    await Task.Run(() => modSystem.examData.UploadAPSCORE(modSystem.examData.ListCSFAPTest));

                    frmProgress frmProgress = new frmProgress(0, true);
                    if (frmProgress.ShowDialog(this) != DialogResult.OK)
                    {
                        frmProgress.Dispose();
                        throw new Exception("upload skill(FillBlank) files");
                    }
                    frmProgress.Dispose();
                }

                // Status and log are sent again, now that the answers have been uploaded.
                await Task.Run(() => SendEndExam());
                await Task.Run(() => UploadLogFile());

                if (bGenerateScorePaper)
                {
                    // Uploads the list kept from frmEnd_Shown, .tmp marker included; nothing is
                    // sent when generation never produced a list.
                    if (ScorePaperFiles != null)
                    {
                        await Task.Run(() => modSystem.examData.UploadScoreReport(ScorePaperFiles, modSystem.myConfig.mUploadMethod));
                    }
                }

                // No new timer is started here; a timer already running from frmEnd_Shown or a
                // view button picks up this value.
                this._ENDTIME = this.GetENDTIME();
                modSystem.myLog.WriteLog("btnUploadScore_Click: set Auto end time = " + _ENDTIME);

                // Clearing the flag lets TimerClose close the form and stops F12 asking for
                // confirmation.
                _bHaveError = false;
                this.Cursor = Cursors.Default;

                labMessage.Text = modSystem.myResource.GetString("FORM_END", "MSG_FinishExam");
                MessageBox.Show(modSystem.myResource.GetString("FORM_END", "MSG_UploadANSSuccess"),
                                modSystem.myResource.GetString("APPLICATION", "AppName"), MessageBoxButtons.OK, MessageBoxIcon.Information);

                // Hidden only on success; after a failure the button stays for another try and
                // _bHaveError stays true.
                this.btnUploadScore.Visible = false;
            }
            catch (Exception ex)
            {
                modSystem.myLog.WriteLog("frmEnd:Error in btnUploadScore_Click：" + ex.Message);
                labMessage.Text = modSystem.myResource.GetString("FORM_END", "MSG_FinishExam_LostAns");
                this.Cursor = Cursors.Default;
                MessageBox.Show(modSystem.myResource.GetString("FORM_END", "MSG_UploadANSFailure"),
                                modSystem.myResource.GetString("APPLICATION", "AppName"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }

            // Runs after both the success and failure paths.
            labWarning.Text = "";
            panel1.Enabled = true;
        }

        private void labMessage_SizeChanged(object sender, EventArgs e)
        {
            // Same layout as frmEnd_Resize, so the layout follows when AutoSize changes the label
            // size after its text changes.
            this.labMessage.Left = (this.Width - this.labMessage.Width) / 2;
            this.labMessage.Top = (this.Height - this.labMessage.Height) / 2;

            panel1.Left = labMessage.Left + labMessage.Width - panel1.Width;

            this.labWarning.Left = this.labMessage.Left;
            this.labWarning.Top = this.labMessage.Top + this.labMessage.Height + 5;

            panel1.Top = labWarning.Top + labWarning.Height + 10;
        }

        private void labWarning_SizeChanged(object sender, EventArgs e)
        {
        }
        #endregion

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        #region 表單設計
        private System.ComponentModel.IContainer components = null;
        private System.ComponentModel.BackgroundWorker bkw;
        private System.Windows.Forms.Label labMessage;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Button btnViewScore;
        private System.Windows.Forms.Button btnViewScoreReport;
        private System.Windows.Forms.Button btnUploadScore;
        private System.Windows.Forms.Label labWarning;

        /// <summary>
        /// FinishExam takes object, yet binds here through parameter contravariance; TimerClose
        /// passes the form itself as Ctrl.
        /// </summary>
        private delegate void UpdateControl(System.Windows.Forms.Control Ctrl);

        /// <summary>
        /// Control_KeyDown is wired to the form and all three buttons, so F12 works whichever has
        /// focus. btnUploadScore and btnViewScoreReport start hidden until frmEnd_Load or
        /// frmEnd_Shown shows them.
        /// </summary>
        private void InitializeComponent()
        {
            this.bkw = new System.ComponentModel.BackgroundWorker();
            this.labMessage = new System.Windows.Forms.Label();
            this.panel1 = new System.Windows.Forms.Panel();
            this.btnUploadScore = new System.Windows.Forms.Button();
            this.btnViewScore = new System.Windows.Forms.Button();
            this.btnViewScoreReport = new System.Windows.Forms.Button();
            this.labWarning = new System.Windows.Forms.Label();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // bkw
            // 
            this.bkw.WorkerReportsProgress = true;
            this.bkw.WorkerSupportsCancellation = true;
            // 
            // labMessage
            // 
            this.labMessage.AutoSize = true;
            this.labMessage.Font = new System.Drawing.Font("微軟正黑體", 20.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.labMessage.ForeColor = System.Drawing.Color.MidnightBlue;
            this.labMessage.Location = new System.Drawing.Point(60, 291);
            this.labMessage.Name = "labMessage";
            this.labMessage.Size = new System.Drawing.Size(60, 35);
            this.labMessage.TabIndex = 0;
            this.labMessage.Text = "aaa";
            this.labMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.labMessage.SizeChanged += new System.EventHandler(this.labMessage_SizeChanged);
            // 
            // panel1
            // 
            this.panel1.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.panel1.Controls.Add(this.btnUploadScore);
            this.panel1.Controls.Add(this.btnViewScore);
            this.panel1.Controls.Add(this.btnViewScoreReport);
            this.panel1.Location = new System.Drawing.Point(447, 461);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(393, 63);
            this.panel1.TabIndex = 11;
            // 
            // btnUploadScore
            // 
            this.btnUploadScore.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnUploadScore.BackColor = System.Drawing.Color.IndianRed;
            this.btnUploadScore.Font = new System.Drawing.Font("微軟正黑體", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.btnUploadScore.ForeColor = System.Drawing.Color.White;
            this.btnUploadScore.Location = new System.Drawing.Point(13, 6);
            this.btnUploadScore.Name = "btnUploadScore";
            this.btnUploadScore.Size = new System.Drawing.Size(120, 43);
            this.btnUploadScore.TabIndex = 8;
            this.btnUploadScore.TabStop = false;
            this.btnUploadScore.Text = "上傳作答檔案";
            this.btnUploadScore.UseVisualStyleBackColor = false;
            this.btnUploadScore.Visible = false;
            this.btnUploadScore.Click += new System.EventHandler(this.btnUploadScore_Click);
            this.btnUploadScore.KeyDown += new System.Windows.Forms.KeyEventHandler(this.Control_KeyDown);
            // 
            // btnViewScore
            // 
            this.btnViewScore.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnViewScore.BackColor = System.Drawing.Color.White;
            this.btnViewScore.BackgroundImage = global::DORTAVEL.Properties.Resources.btnBGBlue;
            this.btnViewScore.Font = new System.Drawing.Font("微軟正黑體", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.btnViewScore.ForeColor = System.Drawing.Color.White;
            this.btnViewScore.Location = new System.Drawing.Point(265, 6);
            this.btnViewScore.Name = "btnViewScore";
            this.btnViewScore.Size = new System.Drawing.Size(120, 43);
            this.btnViewScore.TabIndex = 6;
            this.btnViewScore.TabStop = false;
            this.btnViewScore.Text = "檢視作答結果";
            this.btnViewScore.UseVisualStyleBackColor = false;
            this.btnViewScore.Click += new System.EventHandler(this.btnViewScore_Click);
            this.btnViewScore.Paint += new System.Windows.Forms.PaintEventHandler(this.btnViewScore_Paint);
            this.btnViewScore.KeyDown += new System.Windows.Forms.KeyEventHandler(this.Control_KeyDown);
            // 
            // btnViewScoreReport
            // 
            this.btnViewScoreReport.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnViewScoreReport.BackColor = System.Drawing.Color.White;
            this.btnViewScoreReport.BackgroundImage = global::DORTAVEL.Properties.Resources.btnBGBlue;
            this.btnViewScoreReport.Font = new System.Drawing.Font("微軟正黑體", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.btnViewScoreReport.ForeColor = System.Drawing.Color.White;
            this.btnViewScoreReport.Location = new System.Drawing.Point(139, 6);
            this.btnViewScoreReport.Name = "btnViewScoreReport";
            this.btnViewScoreReport.Size = new System.Drawing.Size(120, 43);
            this.btnViewScoreReport.TabIndex = 7;
            this.btnViewScoreReport.TabStop = false;
            this.btnViewScoreReport.Text = "檢視成績單";
            this.btnViewScoreReport.UseVisualStyleBackColor = false;
            this.btnViewScoreReport.Visible = false;
            this.btnViewScoreReport.Click += new System.EventHandler(this.btnViewScoreReport_Click);
            this.btnViewScoreReport.Paint += new System.Windows.Forms.PaintEventHandler(this.btnViewScoreReport_Paint);
            this.btnViewScoreReport.KeyDown += new System.Windows.Forms.KeyEventHandler(this.Control_KeyDown);
            // 
            // labWarning
            // 
            this.labWarning.AutoSize = true;
            this.labWarning.Font = new System.Drawing.Font("微軟正黑體", 15.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.labWarning.ForeColor = System.Drawing.Color.Red;
            this.labWarning.Location = new System.Drawing.Point(60, 337);
            this.labWarning.Name = "labWarning";
            this.labWarning.Size = new System.Drawing.Size(48, 26);
            this.labWarning.TabIndex = 12;
            this.labWarning.Text = "aaa";
            this.labWarning.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.labWarning.SizeChanged += new System.EventHandler(this.labWarning_SizeChanged);
            // 
            // frmEnd
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1024, 768);
            this.Controls.Add(this.labWarning);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.labMessage);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Name = "frmEnd";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmEnd_FormClosing);
            this.Load += new System.EventHandler(this.frmEnd_Load);
            this.Shown += new System.EventHandler(this.frmEnd_Shown);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.Control_KeyDown);
            this.Resize += new System.EventHandler(this.frmEnd_Resize);
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion
    }
}
