/*
 * Runs the login dialog for an examinee. It takes a login ID and, after some server results, also
 * an exam-worker card ID and password, calls modSystem.examFlow to log in, and closes with
 * DialogResult.OK or Cancel. In modes other than Single, a timer polls the manager every three
 * seconds. While the manager answers, each tick fetches the exam-worker password, checks once for
 * a local update and a new settings file, uploads a check log until that succeeds, and enables OK.
 * Shared state lives in modSystem, whose myConfig is replaced when settings reload. OK and Cancel
 * set bCloseSystem so the form may close; Cancel also stops the protect and proxy steps begun on
 * Shown.
 */
using System;
using System.IO;
using System.Windows.Forms;
using DortaVelCommon.Filter;
using System.Drawing;
using System.Threading.Tasks;
using DortaVelCommon;

namespace DORTAVEL
{
    public partial class frmLogin : baseForm
    {
        /// <summary>
        /// Exam-worker password fetched from the server by the timer. Empty means none is known.
        /// When set, Cancel must first pass frmInputDialog built from it. It is cleared on
        /// disconnect and before closing paths that should skip that prompt.
        /// </summary>
        private string sExamWorkerPWD = "";

        

        /// <summary>
        /// Localized string source taken from modSystem.myResource in the constructor; every
        /// caption and message is looked up by section and key through it.
        /// </summary>
        private SystemResource oSource;
        /// <summary>
        /// Raised with the new background image path after a settings update succeeds; the owner of
        /// this form is expected to subscribe.
        /// </summary>
        public event ChangeBackgroundFile ChangeBackground;
        /// <summary>
        /// Set after the first connected tick so the update check and settings download run once
        /// per form, whether or not they succeeded.
        /// </summary>
        private bool SettingsbeUpdated=false;
        /// <summary>
        /// Stays false until a check-log upload finishes without throwing, so a failed upload is
        /// retried on later connected ticks.
        /// </summary>
        private bool CheckLogbeUploaded = false;
        /// <summary>
        /// Limits the firewall and Path diagnostic dump to the first failed upload.
        /// </summary>
        private bool bFirstConnecting = true;
        /// <summary>
        /// Only true after OK or Cancel; frmLogin_FormClosing cancels user-initiated closes while
        /// it is false.
        /// </summary>
        private bool bCloseSystem = false;

        public frmLogin()
        {
            // The designer's logo is replaced below with the file named in config.
            InitializeComponent();
            bFirstConnecting = true;

            // The image is copied into a new Bitmap because an Image made by Image.FromStream
            // needs its stream kept open; the copy lets the file be closed and later overwritten
            // by a settings update.
            using (FileStream fs = File.OpenRead(modSystem.myConfig.sLOGOFile))
            {
                picSystemName.BackgroundImage = new Bitmap(Image.FromStream(fs));
                fs.Close();
            }

             // oSource must be set before SetUILanguage, which reads every caption from it.
             oSource = modSystem.myResource;
            SetUILanguage();          
        }

        #region Events

        private void frmLogin_Load(object sender, EventArgs e)
        {
            // Outside Single mode, OK stays disabled and a connecting message shows until the
            // first timer tick reaches the manager.
            if(modSystem.myConfig.mTestVersion != (int)DortaVelCommon.myEnumerator.TestVersion.Single)
            {
                labWarning.Text = oSource.GetString("FORM_Login", "MSG_Connecting");
                btnOK.Enabled = false;
            }

            txtWarning.Text = "";
            // Replaces the designer's fixed version text with the configured version.
            labVersionNo.Text = "Ver:" + modSystem.myConfig.sVersionNo;

            modSystem.myLog.WriteLog("frmLogin_Load() VersionNo = " + labVersionNo.Text);
        }

        private void frmLogin_Shown(object sender, EventArgs e)
        {
            // Labels are still AutoSize here, so their widths reflect the localized text set in
            // the constructor. The widest one sets the splitter: widths 24, 23 and 40 give tWidth
            // 40 and SplitterDistance 41.
            int tWidth = labLoginID.Width;
            if (labExamWorker.Width > tWidth) tWidth = labExamWorker.Width;
            if (labExamWorkerPWD.Width > tWidth) tWidth = labExamWorkerPWD.Width;

            splitContainer1.SplitterDistance = tWidth + 1;
            // Text boxes fill the right panel less a 5-pixel margin after the splitter moves.
            txtLoginID.Width = splitContainer1.Panel2.Width - 5;
            txtExamWorker.Width = splitContainer1.Panel2.Width - 5;
            txtExamWorkerPWD.Width = splitContainer1.Panel2.Width - 5;

            // AutoSize is turned off so the labels keep the common width and their MiddleRight
            // alignment lines them up against the splitter.
            labLoginID.AutoSize = false;
            labExamWorker.AutoSize = false;
            labExamWorkerPWD.AutoSize = false;
            labLoginID.Width = tWidth;
            labExamWorker.Width = tWidth;
            labExamWorkerPWD.Width = tWidth;

            if (modSystem.myConfig.mTestVersion != (int)DortaVelCommon.myEnumerator.TestVersion.Single)
            {
                // A 1 ms interval makes the first connection check run almost at once; timer1_Tick
                // then resets it to 3000.
                timer1.Interval = 1;
                timer1.Enabled = true;

                if (modSystem.myConfig.bRunSecurityProxy)
                {
                    modSystem.myLog.WriteLog("frmLogin_Shown():Ready to Run BELVIFENSecurityProxy.exe()");
                    modSystem.SetProxy(true);
                }

                // Protect is started with an empty item name here; btnOK_Click restarts it with
                // the examinee's item name after login.
                if (modSystem.myConfig.bBeforeRunProtect)        //Open protect.exe
                {
                    modSystem.myLog.WriteLog("frmLogin_Shown():Ready to Run Protect.exe()");
                    modSystem.DoProtect(true, "");
                }
            }
        }

        private void frmLogin_KeyDown(object sender, KeyEventArgs e)
        {
            // F10 opens the config dialog only in Network mode. An OK result closes the login
            // through Cancel so the caller can act on the new settings.
            if (e.KeyCode == Keys.F10 && modSystem.myConfig.mTestVersion == (int)DortaVelCommon.myEnumerator.TestVersion.Network)
            {
                frmConfig dlgConfig = new frmConfig((int)myEnumerator.ConfigFormStartPage.Normal);
                if (dlgConfig.ShowDialog(this) == DialogResult.OK)
                {
                    btnCancel.PerformClick();
                }
                dlgConfig.Dispose();
            }
        }

        #endregion

        #region Setting Controllers
        /// <summary>
        /// Single mode uses a different login label; every other caption is the same across modes.
        /// </summary>
        private void SetUILanguage()
        {
            if (modSystem.myConfig.mTestVersion == (int)DortaVelCommon.myEnumerator.TestVersion.Single)
            {
                labLoginID.Text = oSource.GetString("FORM_Login", "LAB_LoginSingle");
            }
            else
            {
                labLoginID.Text = oSource.GetString("FORM_Login", "LAB_LoginID");
            }

            labExamWorker.Text = oSource.GetString("FORM_Login", "LAB_ExamWorkerID");
            labExamWorkerPWD.Text = oSource.GetString("FORM_Login", "LAB_ExamWorkePassword");

            btnOK.Text = oSource.GetString("FORM_Login", "BTN_OK");
            btnCancel.Text = oSource.GetString("FORM_Login", "BTN_Cancel");
            btnSetIP.Text = oSource.GetString("FORM_Login", "BTN_SetIP");
        }

        /// <summary>
        /// 顯示監評人員卡號及密碼輸入介面
        /// </summary>
        /// <param name="sCardID"></param>
        private void ShowExamWorker(string sCardID)
        {
            // The visibility guard makes repeated calls only refill nothing: the card fields, the
            // 26-pixel shifts and the height change happen once per form.
            if (labExamWorker.Visible)
                return;
            labExamWorker.Visible = true;
            txtExamWorker.Visible = true;
            labExamWorkerPWD.Visible = true;
            txtExamWorkerPWD.Visible = true;

            txtExamWorker.Text = sCardID;
            txtExamWorkerPWD.Text = "";

            // The split container grows from its designer height of 40 to 110 to show the two
            // extra rows. The buttons, warnings and the form move down 26 pixels, and MaximumSize
            // is pinned so the border-less form cannot grow further.
            this.splitContainer1.Height = 110;
            panel1.Top += 26;
            txtWarning.Top += 26;
            labWarning.Top += 26;
            this.Height += 26;
            this.MaximumSize = this.Size;
            Refresh();

            // Focus goes to the password because the card ID is already filled from the server
            // result.
            txtExamWorkerPWD.Focus();
        }

        #endregion

        #region Button Events
        private void txtLoginID_KeyDown(object sender, KeyEventArgs e)
        {
            // Enter submits only when OK is enabled, so it does nothing before the first
            // successful connection check.
            if (e.KeyCode == Keys.Enter && btnOK.Enabled)
            {
                btnOK.PerformClick();
            }
            else if (e.KeyCode == Keys.F10 && modSystem.myConfig.mTestVersion == (int)DortaVelCommon.myEnumerator.TestVersion.Network)
            {
                frmConfig dlgConfig = new frmConfig((int)myEnumerator.ConfigFormStartPage.Normal);
                if (dlgConfig.ShowDialog(this) == DialogResult.OK)
                {
                    // Clearing the password first lets the following Cancel skip the
                    // frmInputDialog prompt.
                    sExamWorkerPWD = "";
                    btnCancel.PerformClick();
                }
                dlgConfig.Dispose();
            }
        }
        private void txtExamWorkerPWD_KeyDown(object sender, KeyEventArgs e)
        {
            // Enter in the password box submits the same way as in the login ID box.
            if (e.KeyCode == Keys.Enter && btnOK.Enabled)
            {
                btnOK.PerformClick();
            }
        }

        /// <summary>
        /// 登入系統
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnOK_Click(object sender, EventArgs e)
        {
            txtWarning.Text = "";

            try
            {
                // While the disconnect message is shown, OK does nothing; the timer clears that
                // text once the manager answers again.
                if (labWarning.Text == oSource.GetString("FORM_Login", "MSG_Disconnect"))
                {
                    return;
                }

                if (txtLoginID.Text.Trim() == "")
                {
                    //應試號碼空白
                    if (modSystem.myConfig.mTestVersion == (int)DortaVelCommon.myEnumerator.TestVersion.Single)
                    {
                        MessageBox.Show(oSource.GetString("FORM_Login", "MSG_InputLoginSingle"),  oSource.GetString("General", "MSG_Title"), MessageBoxButtons.OK, MessageBoxIcon.Information);
                    }
                    else
                    {
                        MessageBox.Show(oSource.GetString("FORM_Login", "MSG_InputLoginID"), oSource.GetString("General", "MSG_Title"), MessageBoxButtons.OK, MessageBoxIcon.Information);
                    }
                    return;
                }

                // The card ID and password are only required once ShowExamWorker has made them
                // visible after a LoginTwice, ExamNoReset or -6 result.
                if (txtExamWorker.Visible == true && txtExamWorker.Text.Trim() == "")
                {
                    MessageBox.Show(oSource.GetString("FORM_Login", "MSG_InputCardID"), oSource.GetString("General", "MSG_Title"), MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return;
                }

                if (txtExamWorkerPWD.Visible == true && txtExamWorkerPWD.Text.Trim() == "")
                {
                    MessageBox.Show(oSource.GetString("FORM_Login", "MSG_InputCardPassword"), oSource.GetString("General", "MSG_Title"), MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return;
                }

                bool bisEnable = false;
                try
                {
                    // An exception here counts as lost connection. It sets the disconnect message,
                    // which blocks later OK clicks until the timer reconnects.
                    bisEnable = modSystem.examFlow.bEnabledClientLogin(modSystem.myConfig.sLoginAvailable);
                }
                catch
                {
                    labWarning.Text = oSource.GetString("FORM_Login", "MSG_Disconnect");
                    return;
                }
                if (bisEnable==false)
                {
                    txtWarning.Text = oSource.GetString("FORM_Login", "MSG_WaitExam");
                    return;
                }

                Cursor = Cursors.WaitCursor;
                txtWarning.Text = " " + oSource.GetString("FORM_Login", "MSG_Login");
                // Card fields default to empty strings and are filled only when visible, so a
                // first attempt sends only the trimmed login ID.
                LoginFilter login = new LoginFilter
                {
                    mTestVersion = modSystem.myConfig.mTestVersion,
                    mLoginRole = (int)(myEnumerator.LoginRole.Examinee),
                    sCardID = "",
                    sCardPass = "",
                    sLoginID = txtLoginID.Text.Trim()
                };

                if (txtExamWorker.Visible)
                {
                    login.sCardID = txtExamWorker.Text;
                }
                if (txtExamWorkerPWD.Visible)
                {
                    login.sCardPass = txtExamWorkerPWD.Text;
                }

                // examinee is cleared so a failed login leaves no earlier examinee behind.
                modSystem.examinee = null;
                // Starts as Failure, so a call that throws before setting the result reports the
                // generic failure message.
                int iLoginResult = (int)Constant.LoginResult.Failure;
                try
                {
                    modSystem.examinee = modSystem.examFlow.ExamineeLogin(modSystem.myConfig.sClientLogin, login, out iLoginResult);
                }
                catch (Exception ex)
                {
                    modSystem.myLog.WriteLog("frmLogin_btnOK() Fail to Login:"+ex.Message);
                }

                string errMsg = "";
                // Result 0 leaves errMsg empty and login goes on; every other value builds a
                // message. The three repeat-login results also reveal the card fields, filled with
                // the card ID the server returned.
                switch (iLoginResult)
                {
                    case (int)Constant.LoginResult.Failure:
                        errMsg = oSource.GetString("FORM_Login", "MSG_Failure");
                        break;
                    case (int)Constant.LoginResult.NotExist:
                        errMsg = oSource.GetString("FORM_Login", "MSG_NotExist");
                        break;
                    case (int)Constant.LoginResult.ErrorExamTime:
                        errMsg = string.Format(oSource.GetString("FORM_Login", "MSG_ErrorExamTime"), Environment.NewLine + modSystem.examinee.EXAMDATE + " " + modSystem.examinee.BGNTIME + "~" + modSystem.examinee.ENDTIME);
                        break;
                    case (int)Constant.LoginResult.LoginTwice:
                        errMsg = oSource.GetString("FORM_Login", "MSG_LoginTwice");
                        ShowExamWorker(modSystem.examinee.CARDID);
                        break;
                    case (int)Constant.LoginResult.ExamNoReset:
                        // Only this result is recorded in modSystem.mLoginResult for later use.
                        modSystem.mLoginResult = iLoginResult;
                        errMsg = oSource.GetString("FORM_Login", "MSG_LoginTwiceOnOtherPC");
                        ShowExamWorker(modSystem.examinee.CARDID);
                        break;
                    case -6:
                        errMsg = oSource.GetString("FORM_Login", "MSG_LoginSystemError");
                        ShowExamWorker(modSystem.examinee.CARDID);
                        break;
                    case 0:
                        break;
                    default:
                        errMsg = "Result = " + iLoginResult.ToString();
                        break;
                }

                // Errors are thrown so the outer catch resets the cursor, shows the message in
                // txtWarning and logs it in one place.
                if (errMsg != "")
                {
                    throw new Exception(errMsg);
                }

                Cursor = Cursors.Default;

                // The course and skill labels depend on the examinee's item class and are stored
                // in shared config.
                if (modSystem.examinee.ITEMCLASSNAME == "TQC+")
                {
                    modSystem.myConfig.sCourseString = oSource.GetString("General", "DEF_ProCourseName");
                    modSystem.myConfig.sSkillString = oSource.GetString("General", "DEF_ProSkillName");
                }
                else
                {
                    modSystem.myConfig.sCourseString = oSource.GetString("General", "DEF_CourseName");
                    modSystem.myConfig.sSkillString = oSource.GetString("General", "DEF_SkillName");
                }

                if (modSystem.myConfig.mTestVersion != (int)DortaVelCommon.myEnumerator.TestVersion.Single)
                {
                    try
                    {
                        // Protect is stopped and restarted with the examinee's item name. A
                        // failure is only logged and does not block login.
                        if (modSystem.myConfig.bBeforeRunProtect)        //Close protect.exe
                        {
                            modSystem.myLog.WriteLog("frmLogin_btnOK():Stop Protect.exe");
                            modSystem.DoProtect(false, "");
                        }

                        modSystem.myLog.WriteLog("frmLogin_btnOK():Ready to Run Protect.exe(" + modSystem.examinee.ITEMNAME + ")");
                        modSystem.DoProtect(true, modSystem.examinee.ITEMNAME);
                    }
                    catch (Exception ex)
                    {
                        modSystem.myLog.WriteLog("frmLogin_btnOK():error to run Protect.exe : "+ex.Message);
                    }
                }

                // bCloseSystem must be set before Close, or frmLogin_FormClosing could cancel the
                // close.
                DialogResult = DialogResult.OK;
                bCloseSystem = true;
                this.Close();

            }
            catch (Exception ex)
            {
                Cursor = Cursors.Default;
                txtWarning.Text = ex.Message ?? "";
                modSystem.myLog.WriteLog("frmLogin_btnOK():"+ex.Message);
            }
        }
        private void btnCancel_Click(object sender, EventArgs e)
        {
            modSystem.myLog.WriteLog("frmLogin_btnCancel()");
            if (modSystem.myConfig.mTestVersion != (int)DortaVelCommon.myEnumerator.TestVersion.Single)
            {
                // When a password has been fetched, closing requires frmInputDialog to return OK;
                // any other result aborts the cancel and keeps the form open.
                if (modSystem.myConfig.bBeforeRunProtect)
                {
                    if (sExamWorkerPWD != "")
                    {
                        using (frmInputDialog dlg = new frmInputDialog(sExamWorkerPWD))
                        {
                            if (dlg.ShowDialog() != DialogResult.OK)
                                return;
                        }
                    }

                    try
                    {
                        modSystem.myLog.WriteLog("frmLogin_btnCancel():Stop Protect.exe");
                        modSystem.DoProtect(false,"");
                    }
                    catch (Exception ex)
                    {
                        modSystem.myLog.WriteLog("btnCancel_Click():error to stop Protect.exe : "+ ex.Message);
                    }
                 }

                // The proxy is stopped here whatever the protect step did, mirroring the start in
                // frmLogin_Shown.
                if (modSystem.myConfig.bRunSecurityProxy)
                {
                    modSystem.myLog.WriteLog("btnCancel_Click():Stop BELVIFENSecurityProxy.exe()");
                    modSystem.SetProxy(false);
                }
            }

            DialogResult = DialogResult.Cancel;
            bCloseSystem = true;
            this.Close();
        }
        private async void timer1_Tick(object sender, EventArgs e)
        {
            // The timer is off while the tick awaits, so slow server calls never overlap; it is
            // turned back on at the end, except after the update path closes the form.
            timer1.Enabled = false;

            if (timer1.Interval == 1)
            {
                timer1.Interval = (3 * 1000);
            }

            // The manager check runs on a worker thread so the UI stays responsive; the await
            // resumes on the UI thread before touching controls.
            Task<bool> tIsManager = Task.Run(()=> { return modSystem.examFlow.bManagerAvailable(modSystem.myConfig.sLoginAvailable); });
            
            if (!await tIsManager)
            {
                // On disconnect, the server-address button appears and the password is dropped, so
                // Cancel needs no password while offline.
                labWarning.Text = oSource.GetString("FORM_Login", "MSG_Disconnect");
                btnSetIP.Visible = true;
                sExamWorkerPWD = "";
            }
            else
            {
                btnSetIP.Visible = false;

                labWarning.Text = "";  
                if (sExamWorkerPWD == "")
                {
                    // A server lost since the check above is logged; the next tick asks again.
                    try
                    {
                        sExamWorkerPWD = modSystem.examFlow.GetExamWorkerPWD(modSystem.myConfig.sGetExamWorkerPWD);
                    }
                    catch (Exception ex)
                    {
                        modSystem.myLog.WriteLog("error in GetExamWorkerPWD() : " + ex.Message);
                    }
                }

                if (SettingsbeUpdated==false)
                {
                    try
                    {
                        //檢查更新
                        string sClientName = Environment.MachineName + "_" + modSystem.myConfig.sLocalIP.Substring(modSystem.myConfig.sLocalIP.LastIndexOf(".") + 1);

                        Task<bool> tIsNewLocalUpdate = Task.Run(() => { return modSystem.examFlow.HaveUpdateFile(modSystem.myConfig.sHaveUpdateFile, sClientName); });

                        if (await tIsNewLocalUpdate)
                        {
                            // If the user accepts, the updater runs, the password is cleared so
                            // Cancel does not prompt, and the form closes through Cancel.
                            if (MessageBox.Show(oSource.GetString("FORM_Login", "MSG_IfUpdate"), oSource.GetString("General", "MSG_Title"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                            {
                                sExamWorkerPWD = "";
                                await Task.Run(() => { DoLocalUpdate(); });
                                btnCancel.PerformClick();
                                return;
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        modSystem.myLog.WriteLog("error in DoLocalUpdate() : " + ex.Message);
                    }

                    try
                    {
                        // UpdateSetting runs on a worker thread. On true, the owner is told to
                        // reload the background and the logo is reloaded from the possibly new
                        // file.
                        Task<bool> tIsNewSetting = Task.Run(()=> { return UpdateSetting(); });

                        if (await tIsNewSetting)
                        {
                            ChangeBackground(modSystem.myConfig.sBackgroundImageFile);
                            using (FileStream fs = File.OpenRead(modSystem.myConfig.sLOGOFile))
                            {
                                picSystemName.BackgroundImage = new Bitmap(Image.FromStream(fs));
                                fs.Close();
                            }

                            txtWarning.Text = oSource.GetString("FORM_Login", "MSG_ConfigUpdated");                            
                        }
                    }
                    catch (Exception ex)
                    {
                        modSystem.myLog.WriteLog("error in UpdateSetting() : " + ex.Message);
                    }
                    
                    // Set even after an exception, so the update and settings checks are not
                    // retried on later ticks.
                    SettingsbeUpdated = true;
                }

                if (CheckLogbeUploaded == false) 
                {
                    try
                    {
                        // mUploadMethod 1 posts to a fixed API path under sServerURL; any other
                        // value uses the configured sUploadCheckLog address.
                        if (modSystem.myConfig.mUploadMethod == 1)
                        {
                            await Task.Run(() => { modSystem.examFlow.UploadCheckLogAsync(modSystem.myConfig.sServerURL + "/api/FileAccess/UploadCheckLogAsync", modSystem.myConfig.sLocalIP, modSystem.myConfig.sLocalPort, modSystem.myConfig.sVersionNo); });
                        }
                        else
                        {
                            await Task.Run(()=> { modSystem.examFlow.UploadCheckLog(modSystem.myConfig.sUploadCheckLog, modSystem.myConfig.sLocalIP, modSystem.myConfig.sLocalPort, modSystem.myConfig.sVersionNo); });
                        }
                        CheckLogbeUploaded = true;
                    }
                    catch (Exception ex)
                    {
                        modSystem.myLog.WriteLog("error in UploadCheckLog() : " + ex.Message);
                        try
                        {
                            // Dumps netsh firewall profiles and the Path variable once, to help
                            // diagnose the first upload failure; errors from the dump itself are
                            // ignored.
                            if (bFirstConnecting)
                            {               
                                modSystem.myLog.WriteLog("***[firewall allprofiles]***:" + Environment.NewLine + modSystem.CmdReturn(@"C:\Windows\System32\netsh.exe advfirewall show allprofiles")
                                                  + Environment.NewLine + "***[Path of Environment]***:" + Environment.NewLine + Environment.GetEnvironmentVariable("Path") + Environment.NewLine);
                                bFirstConnecting = false;
                            }
                        }
                        catch 
                        {
                        }
                    }                    
                }

                // OK is enabled and the ID box focused only on the first connected tick, ending
                // the disabled state set in frmLogin_Load.
                if (btnOK.Enabled==false)
                {
                    btnOK.Enabled = true;
                    txtLoginID.Focus(); 
                }             
            }

            timer1.Enabled = true;
        }
        /// <summary>
        /// Downloads a new DortaVel.ini into a temporary file. If one arrives, it swaps it in,
        /// keeping the old file with a date suffix, then reloads the config and restarts the exam
        /// service. Returns true only when all of that succeeds. It runs on a worker thread.
        /// </summary>
        private bool UpdateSetting()
        {
            // Any leftover temp file is deleted first, so its presence after the download means
            // the server sent a new file.
            bool bResult = false;
            string sNEW = AppDomain.CurrentDomain.BaseDirectory + "DortaVel.initmp";
            if (File.Exists(sNEW))
            {
                File.Delete(sNEW);
            }

            modSystem.examFlow.DownloadExamIni(modSystem.myConfig.sHaveNewSetting, sNEW);

            if (File.Exists(sNEW))
            {
                string sOLD = AppDomain.CurrentDomain.BaseDirectory + "DortaVel.ini." + DateTime.Now.ToString("yyyyMMdd");
                string sINI = AppDomain.CurrentDomain.BaseDirectory + "DortaVel.ini";

                modSystem.myLog.WriteLog("Ready to Update DORTAVEL.INI");
                // A same-day backup is deleted first because File.Move throws when the destination
                // exists; the live ini is then moved aside and the download moved into its place.
                if (File.Exists(sOLD)) File.Delete(sOLD);
                File.Move(sINI, sOLD);
                File.Move(sNEW, sINI);

                try
                {
                    bool bOldRunProtect = modSystem.myConfig.bBeforeRunProtect;
                    bool bOldSecurityProxy = modSystem.myConfig.bRunSecurityProxy;

                    modSystem.myLog.WriteLog("frmLogin.UpdateSetting(): Ready to Reload DORTAVEL.INI");
                    // A new SystemConfig replaces the shared one, so later reads of
                    // modSystem.myConfig see the downloaded settings; the two flags above keep the
                    // old values for comparison.
                    modSystem.myConfig = new SystemConfig();

                    modSystem.myLog.WriteLog("frmLogin.UpdateSetting(): Save " + modSystem.myConfig.sServiceConfigFile);
                    modSystem.myConfig.SaveExamServiceSettings(modSystem.myConfig.sServiceConfigFile);
                    modSystem.myLog.WriteLog("frmLogin.UpdateSetting(): Restart " + modSystem.myConfig.sExamServiceName);

                    // The service is stopped only if running, then started, so it picks up the
                    // saved service settings.
                    if (WSFunctions.IsServiceRunning(modSystem.myConfig.sExamServiceName))
                        WSFunctions.StopService(modSystem.myConfig.sExamServiceName);
                    WSFunctions.StartService(modSystem.myConfig.sExamServiceName);

                    string sURL = modSystem.myConfig.sServerURL;
                    if (sURL != "")
                    {
                        sURL = sURL.Replace("http://", "");
                        if (sURL.EndsWith("/"))
                            sURL = sURL.Substring(0, sURL.Length-1);
                        if (sURL != "" && sURL.LastIndexOf(":") > 0)
                            sURL=sURL.Substring(0, sURL.LastIndexOf(":"));
                        if (sURL != "")
                        {
                            modSystem.myLog.WriteLog("frmLogin.UpdateSetting(): Add " + sURL + " to the script file of BELVIFENSecurityProxy.");
                            if (bOldSecurityProxy) modSystem.SetProxy(false);
                            modSystem.myConfig.SaveProxySettings(sURL);
                            if (modSystem.myConfig.bRunSecurityProxy) modSystem.SetProxy(true);
                        }
                    }

                    // Protect is started or stopped only when the flag changed between the old and
                    // new config.
                    if (bOldRunProtect  && !modSystem.myConfig.bBeforeRunProtect)
                    {
                        modSystem.myLog.WriteLog("frmLogin.UpdateSetting(): bBeforeRunProtect => false. Stop Protect.exe");
                        modSystem.DoProtect(false, "");
                    }
                    else if (!bOldRunProtect  && modSystem.myConfig.bBeforeRunProtect)
                    {
                        modSystem.myLog.WriteLog("frmLogin.UpdateSetting(): bBeforeRunProtect => true. Start Protect.exe");
                        modSystem.DoProtect(true, "");
                    }

                    bResult = true;
                    modSystem.myLog.WriteLog("frmLogin.UpdateSetting(): Done.");
                }
                catch (Exception ex)
                {
                    modSystem.myLog.WriteLog("frmLogin.UpdateSetting(): fail to update. " + ex.Message);

                    // On any failure after the swap, the new ini is removed and the backup moved
                    // back, and the method returns false.
                    if (File.Exists(sINI)) File.Delete(sINI);
                    File.Move(sOLD, sINI);
                }
            }

            return bResult;
        }
        /// <summary>
        /// Runs on a worker thread from timer1_Tick; the tick closes the form through Cancel
        /// afterwards.
        /// </summary>
        private void DoLocalUpdate()
        {
            string sPara = "";
            // Arguments are comma-joined with a leading comma, for example
            // ",C:\App,<files>,C:\App\DORTAVEL.exe,<log path>". The base directory's trailing
            // backslash is removed.
            sPara = sPara + "," + AppDomain.CurrentDomain.BaseDirectory.Substring(0, AppDomain.CurrentDomain.BaseDirectory.Length - 1);
            sPara = sPara + "," + modSystem.myConfig.sFilesUpdated;
            sPara = sPara + "," + Application.ExecutablePath;
            sPara = sPara + "," + modSystem.myConfig.sLogPath;

            modSystem.myLog.WriteLog("frmLogin_UpdateSetting():Start to run DortaVelUpdate.exe " + sPara);
            // Starts the updater executable next to this program with the comma-joined arguments
            // built above.
            modSystem.Cmd(AppDomain.CurrentDomain.BaseDirectory + "DortaVelUpdate.exe", sPara,false);
        }
        private void txtWarning_Enter(object sender, EventArgs e)
        {
            // Moves focus off the read-only warning box whenever it is entered.
            labWarning.Focus();
        }
        private void btnSetIP_Click(object sender, EventArgs e)
        {
            frmConfig dlgConfig = new frmConfig((int)myEnumerator.ConfigFormStartPage.ManagerIP);
            if (dlgConfig.ShowDialog(this) == DialogResult.OK)
            {
                // Restarting the timer at 1 ms makes the next connection check use the new manager
                // address at once.
                timer1.Enabled = false;
                timer1.Interval = 1;
                timer1.Enabled = true;
            }
            dlgConfig.Dispose();
        }
        private void frmLogin_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Shutdown and Task Manager closes are only logged and always allowed.
            if (e.CloseReason == CloseReason.TaskManagerClosing || e.CloseReason == CloseReason.WindowsShutDown)
            {
                modSystem.myLog.WriteLog("frmLogin: Form_Close with TaskManagerClosing or WindowsShutDown");
                return;
            }
            if (bCloseSystem == false)
            {
                // Only user closes are cancelled while bCloseSystem is false; other close reasons
                // pass through.
                if (e.CloseReason == CloseReason.UserClosing)
                {
                    modSystem.myLog.WriteLog("frmLogin: Form_Close with UserClosing->Cancel");
                    e.Cancel = true;
                } 
            }
        }
        #endregion
    }
}
