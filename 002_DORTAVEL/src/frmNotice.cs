/*
 * Shows the examinee's notice text while loading that examinee's exam materials in the background,
 * and lets the examinee start only once loading succeeds. The constructor reads the shared
 * examinee and resources from modSystem. Load fills the title and notice and keeps OK disabled.
 * Shown builds modSystem.mySubject, may ask where earlier answer files should come from, and
 * starts the worker. DoWork reports status, clears old local answer files and downloads the
 * subject's data into modSystem, and RunWorkerCompleted either closes with Cancel or enables OK.
 * The bCloseSystem flag decides whether a user close gets through FormClosing.
 */
using System;
using System.IO;                        //Directory、Path、MemoryStream
using System.Collections.Generic;       //IEnumerable
using System.IO.Compression;
using System.Linq;
using System.Windows.Forms;
using System.ComponentModel;            //BackgroundWorker
using DORTAVEL.Model;
using DortaVelCommon.Model;
using DortaVelCommon.Filter;
using System.Threading.Tasks;

namespace DORTAVEL {
    public partial class frmNotice : baseForm {

        /// <summary>
        /// oExaminee and oSource must be assigned before SetUILanguage runs, because it reads
        /// oSource; swapping these lines would give a null reference.
        /// </summary>
        public frmNotice() {
            InitializeComponent();
            oExaminee = modSystem.examinee;
            oSource = modSystem.myResource;
            SetUILanguage();
        }

        #region "Method"
        /// <summary>
        /// Replaces the designer's fixed button caption with the text from the FORM_Notice resource
        /// section.
        /// </summary>
        private void SetUILanguage() {
            btnOK.Text = oSource.GetString("FORM_Notice", "BTN_OK");
        }
        #endregion

        #region "Event"

        /// <summary>
        /// Setting MaximumSize and MinimumSize to the current size stops the user from resizing the
        /// window.
        /// </summary>
        private void frmNotice_Load(object sender, EventArgs e) {
            this.MaximumSize = this.Size;
            this.MinimumSize = this.Size;
            this.Text = string.Format(oSource.GetString("FORM_Notice", "FRM_TEXT"), oExaminee.SUBNAME);
            // Picks one of three title formats: the single-machine format, a TQC format (matched
            // by item class name prefix, ignoring case) that adds the paper directory, or the
            // default format.
            if (modSystem.myConfig.mTestVersion == (int)DortaVelCommon.myEnumerator.TestVersion.Single)
                labTitle.Text = string.Format(oSource.GetString("FORM_Notice", "LAB_TitleSingle"), oExaminee.ID, oExaminee.NAME);
            else if (oExaminee.ITEMCLASSNAME.ToUpper().StartsWith("TQC")) {
                // Takes the text after the last backslash of DIRADD and trims it, so "X\Y\P01 "
                // gives "P01". With no backslash, LastIndexOf returns -1 and the whole string is
                // used.
                String sTQCPaperDir = oExaminee.DIRADD.Substring(oExaminee.DIRADD.LastIndexOf('\\') + 1).Trim();
                labTitle.Text = string.Format(oSource.GetString("FORM_Notice", "LAB_TitleTQCP"), oExaminee.ID, oExaminee.NAME, sTQCPaperDir);
            }
            else
                labTitle.Text = string.Format(oSource.GetString("FORM_Notice", "LAB_Title"), oExaminee.ID, oExaminee.NAME);

            string sNOTICE;

            // Joins the nine remark fields with a blank line between each. A null remark adds
            // nothing to the text, because C# string concatenation treats null as empty.
            sNOTICE = oExaminee.REMARK1 + Environment.NewLine + Environment.NewLine +
                oExaminee.REMARK2 + Environment.NewLine + Environment.NewLine +
                oExaminee.REMARK3 + Environment.NewLine + Environment.NewLine +
                oExaminee.REMARK4 + Environment.NewLine + Environment.NewLine +
                oExaminee.REMARK5 + Environment.NewLine + Environment.NewLine +
                oExaminee.REMARK6 + Environment.NewLine + Environment.NewLine +
                oExaminee.REMARK7 + Environment.NewLine + Environment.NewLine +
                oExaminee.REMARK8 + Environment.NewLine + Environment.NewLine +
                oExaminee.REMARK9;

            txtNotice.Text = sNOTICE;
            txtNotice.SelectionStart = 0;
            // OK stays disabled with the gray image until bkw_RunWorkerCompleted finds no error.
            btnOK.Enabled = false;
            btnOK.BackgroundImage = DORTAVEL.Properties.Resources.btnBGGray;

            modSystem.myLog.WriteLog("frmNotice_Load() LoginID = " + oExaminee.ID);
        }
        /// <summary>
        /// Runs once the form is displayed. It must fill modSystem.mySubject before RunWorkerAsync,
        /// because bkw_DoWork reads ItemClassNo, ExamPaperNo and the exam-type flags from it.
        /// </summary>
        private void frmNotice_Shown(object sender, EventArgs e) {
            tsStatusLabel.Text = oSource.GetString("FORM_Notice", "MSG_LoadPapers");
            modSystem.mySubject = new Subject(oExaminee.ITEMCLASSNAME);
            modSystem.mySubject.SubjectNo = oExaminee.SubjectNo;
            // Uses the same last-segment-of-DIRADD rule as the TQC title, so "X\Y\P01" gives
            // "P01".
            modSystem.mySubject.ExamPaperNo = oExaminee.DIRADD.Substring(oExaminee.DIRADD.LastIndexOf('\\') + 1).Trim();
            modSystem.mySubject.MODEL = oExaminee.MODEL;
            // Both flags are cleared first, so single-machine exams, and subjects without skill or
            // fill-blank parts, always get a fresh download in DoWork.
            bFromLastSCR = false;
            bFromANSBAK = false;
            //如果是單機考試，不需詢問由ANS.BAK或SCRCenter取回檔案
            if (modSystem.myConfig.mTestVersion != (int)DortaVelCommon.myEnumerator.TestVersion.Single) {
                bool bHaveLastSCR = false;
                //有技能或填充考科，檢查上次繳交檔才是有需意義
                if (modSystem.mySubject.bHaveSkillExam || modSystem.mySubject.bHaveFillBlankExam) {
                    UploadANSFilter filter = new UploadANSFilter();
                    filter.PID = oExaminee.PID;
                    filter.ID = oExaminee.ID;
                    filter.ExamNo = oExaminee.EXAMNO;
                    filter.ExamPaperNo = oExaminee.DIRADD.Substring(oExaminee.DIRADD.LastIndexOf('\\') + 1).Trim();
                    filter.DIRADD = oExaminee.DIRADD;
                    filter.FileName = filter.ID + ".7z";
                    //檢查SCRCenter是否有該考生的前次繳交檔
                    try {
                        // If this check throws, an error box is shown and bHaveLastSCR stays
                        // false, so only the ANS.BAK question can still be asked.
                        bHaveLastSCR = modSystem.examFlow.bLastSCRExisted(modSystem.myConfig.sIsLastSCRExisted, filter);
                    }
                    catch (Exception ex) {
                        modSystem.myLog.WriteLog("frmNotice:Fail to Check If Last SCRFiles Exist : " + ex.Message);
                        MessageBox.Show(modSystem.myResource.GetString("FORM_Notice", "MSG_GetLastSCRFailure"), modSystem.myResource.GetString("General", "MSG_Title"),
                            MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }

                    // The ANS.BAK question takes precedence over the SCRCenter one. It is skipped
                    // when the login result is ExamNoReset or when FileRouteAdd is empty. The
                    // else-if means at most one of bFromANSBAK and bFromLastSCR is set. Answering
                    // No is what sets either flag.
                    if (modSystem.mLoginResult != (int)DortaVelCommon.Constant.LoginResult.ExamNoReset
                        && modSystem.examinee.FileRouteAdd != "" && System.IO.Directory.Exists(modSystem.examinee.FileRouteAdd.Substring(0, 1) + ":\\ANS.BAK"))
                    {
                        if (MessageBox.Show(string.Format(oSource.GetString("FORM_Notice", "MSG_LoadPapersFromBAK"), modSystem.myConfig.sSkillString), oSource.GetString("General", "MSG_Title"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
                            bFromANSBAK = true;
                    }
                    else if (bHaveLastSCR)
                    {
                        if (MessageBox.Show(string.Format(oSource.GetString("FORM_Notice", "MSG_LoadPapersFromSCR"), modSystem.myConfig.sSkillString), oSource.GetString("General", "MSG_Title"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
                            bFromLastSCR = true;
                    }
                }
            }
            bkw.RunWorkerAsync();
        }
        /// <summary>
        /// The status report runs on the thread pool through Task.Run, so the UI is not blocked. A
        /// false result is turned into an exception so that both kinds of failure reach the same
        /// catch.
        /// </summary>
        private async void btnOK_Click(object sender, EventArgs e) {
            modSystem.myLog.WriteLog("frmNotice:Reporting Status = Examing.");
            ClientStatusFilter oFilter = new ClientStatusFilter();
            oFilter.sPID = oExaminee.PID;
            oFilter.ID = oExaminee.ID;
            oFilter.EXAMPLCNO = oExaminee.EXAMPLCNO;
            oFilter.EXAMNO = oExaminee.EXAMNO;
            oFilter.PCName = modSystem.myConfig.sLocalIP;
            oFilter.ClientStatus = (int)DortaVelCommon.Constant.ClientStatus.Examing;
            try {
                if (!await Task.Run(() => {
                    return modSystem.examFlow.SendExamStatus(modSystem.myConfig.sReportClientStatus, oFilter);
                })) {
                    throw new Exception("SendExamStatus() return false.");
                }
            }
            catch (Exception ex) {
                // A failed report is only logged and shown to the user. Execution then continues,
                // and the form still closes with DialogResult.OK.
                modSystem.myLog.WriteLog("frmNotice:Fail to Report Status(Examing) : " + ex.Message);
                MessageBox.Show(modSystem.myResource.GetString("General", "MSG_ReturnStatusFailure"), modSystem.myResource.GetString("General", "MSG_Title"),
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

            this.DialogResult = DialogResult.OK;
            // bCloseSystem has to be set before Close, or frmNotice_FormClosing would cancel this
            // close as a user close.
            bCloseSystem = true;
            this.Close();
        }

        #region "BackgroundWorker"

        /// <summary>
        /// Runs on the worker thread. Every exception is caught into oStateObject.sMessage, and the
        /// finally block always sets e.Result, so the completed handler always gets a StateObject.
        /// Whatever step fails first ends the remaining steps.
        /// </summary>
        private void bkw_DoWork(object sender, DoWorkEventArgs e) {
            StateObject oStateObject = new StateObject();
            try {
                #region "Report Exam Status"
                modSystem.myLog.WriteLog("frmNotice:Reporting Status = ViewNotice.");
                ClientStatusFilter SendStatusFilter = new ClientStatusFilter();
                SendStatusFilter.sPID = oExaminee.PID;
                SendStatusFilter.ID = oExaminee.ID;
                SendStatusFilter.EXAMPLCNO = oExaminee.EXAMPLCNO;
                SendStatusFilter.EXAMNO = oExaminee.EXAMNO;
                SendStatusFilter.PCName = modSystem.myConfig.sLocalIP;
                SendStatusFilter.ClientStatus = (int)DortaVelCommon.Constant.ClientStatus.ViewNotice;
                try {
                    modSystem.myLog.WriteLog("frmNotice:Start to Report Status(ViewNotice)");
                    if (!modSystem.examFlow.SendExamStatus(modSystem.myConfig.sReportClientStatus, SendStatusFilter))
                        throw new Exception("SendExamStatus() return false.");
                }
                catch (Exception ex) { //失敗了，不能再顯示訊息框，會造成無窮迴圈
                    modSystem.myLog.WriteLog("frmNotice:Fail to Report Status(ViewNotice) : " + ex.Message);
                    // The exception is rethrown with a prefix so the outer catch records it and
                    // all later loading steps are skipped, which turns a failed ViewNotice report
                    // into a load failure.
                    throw new Exception("Fail to Report Status(ViewNotice) : " + ex.Message);
                }
                #endregion

                // This one filter is used for both the course question and answer queries and the
                // fill-blank queries below.
                ExamDataFilter GetExamDataFilter = new ExamDataFilter();
                GetExamDataFilter.ItemClassNo = modSystem.mySubject.ItemClassNo;
                GetExamDataFilter.ExamPlaceNo = oExaminee.EXAMPLCNO;
                GetExamDataFilter.ExamNo = oExaminee.EXAMNO;
                GetExamDataFilter.ExamPaperNo = modSystem.mySubject.ExamPaperNo;
                GetExamDataFilter.ID = oExaminee.ID;
                GetExamDataFilter.DIRADD = oExaminee.DIRADD;

                // Collects the course and skill DAT files in the application base folder, plus the
                // examinee's answer folder, and passes them to DeleteLocalANSFiles. Each list
                // stays null when nothing matched. Failures in this block are only logged and do
                // not stop the load.
                try {
                    List<String> fileList = null;
                    List<String> folderList = null;
                    String dirPath = AppDomain.CurrentDomain.BaseDirectory + modSystem.examData.DATFileNameCourse;
                    if (File.Exists(dirPath)) {
                        if (fileList == null)
                            fileList = new List<String>();
                        fileList.Add(dirPath);
                    }
                    dirPath = AppDomain.CurrentDomain.BaseDirectory + modSystem.examData.DATFileNameSkill;
                    if (File.Exists(dirPath)) {
                        if (fileList == null)
                            fileList = new List<String>();
                        fileList.Add(dirPath);
                    }
                    if (modSystem.examinee.FileRouteAdd != "" && Directory.Exists(modSystem.examinee.FileRouteAdd)) {
                        if (folderList == null)
                            folderList = new List<String>();
                        folderList.Add(modSystem.examinee.FileRouteAdd);
                    }
                    // ANS.BAK always sits at the root of the drive that holds FileRouteAdd, e.g.
                    // "D:\Exam\X" gives "D:\ANS.BAK". The FileRouteAdd != "" test must come first,
                    // because Substring(0, 1) throws on an empty string. It is kept when the
                    // examinee chose to restore from it.
                    if (!bFromANSBAK && modSystem.examinee.FileRouteAdd != "" && Directory.Exists(modSystem.examinee.FileRouteAdd.Substring(0, 1) + ":\\ANS.BAK")) {
                        if (folderList == null)
                            folderList = new List<String>();
                        folderList.Add(modSystem.examinee.FileRouteAdd.Substring(0, 1) + ":\\ANS.BAK");
                    }
                    // Besides being listed in folderList, the ANS.BAK folder is deleted directly
                    // here with the same condition, so it is removed unless the examinee chose to
                    // restore from it.
                    if (!bFromANSBAK && modSystem.examinee.FileRouteAdd != "" && Directory.Exists(modSystem.examinee.FileRouteAdd.Substring(0, 1) + ":\\ANS.BAK"))
                        modSystem.DeleteFolder(modSystem.examinee.FileRouteAdd.Substring(0, 1) + ":\\ANS.BAK");
                    modSystem.examFlow.DeleteLocalANSFiles(fileList, folderList);
                }
                catch (Exception ex) {
                    modSystem.myLog.WriteLog("Fail to DeleteLocalANSFiles：" + ex.Message);
                }

                #region "有課科才下載課科題庫 需fileRoute"
                // Course branch: downloads this examinee's course DAT file, then merges the course
                // questions, the stored answers and any local DAT answers into
                // examData.ListCSFSELTest.
                if (modSystem.mySubject.bHaveCourseExam) {
                    string sDATPath = oExaminee.EXAMNO + "\\" + oExaminee.ID + "_" + modSystem.examData.DATFileNameCourse;
                    modSystem.examFlow.DownloadDATFile(modSystem.myConfig.sGetSCRDATFile, sDATPath, modSystem.examData.DATFileNameCourse);
                    modSystem.myLog.WriteLog("frmNotice:Start to download course exam data");
                    List<CSFSEL> listCSFSEL = modSystem.examFlow.GetCSFSELData(modSystem.myConfig.sGetCSFSEL, GetExamDataFilter);
                    List<SELANS> listSELANS = modSystem.examFlow.GetSCRSELANSData(modSystem.myConfig.sGetSCRSELANS, GetExamDataFilter);
                    List<Model.CSFSELTest> listCSFSELTest = null;
                    // Local DAT answers are read only when LoginTime has a value; a null LoginTime
                    // counts as empty through ?? "". Otherwise null is passed to GetCSFSELTest.
                    if ((oExaminee.LoginTime ?? "") != "") {
                        listCSFSELTest = modSystem.examData.GetSELDATData(modSystem.examinee.EXAMPLCNO, modSystem.examinee.EXAMNO, modSystem.examinee.ID, modSystem.examData.DATFileNameCourse);
                    }
                    modSystem.examData.ListCSFSELTest = modSystem.examData.GetCSFSELTest(listCSFSEL, listSELANS, listCSFSELTest);
                    // Time already used is rebuilt only when CourseSPENDTIME is still 0. It is the
                    // sum of SPENDTIME over all items, capped at COURSETIME * 60. For example,
                    // COURSETIME 50 gives a cap of 3000, so a sum of 3120 is stored as 3000.
                    if ((oExaminee.LoginTime ?? "") != "" && modSystem.examinee.CourseSPENDTIME == 0) {
                        int iSpendTime = modSystem.examData.ListCSFSELTest.Sum((x) => x.SPENDTIME);
                        if (iSpendTime > (modSystem.examinee.COURSETIME * 60))
                            iSpendTime = (modSystem.examinee.COURSETIME * 60);
                        modSystem.examinee.CourseSPENDTIME = iSpendTime;
                    }

                    // ExamImageFolder is stored in examData before the image download, so later
                    // code can read the same path.
                    modSystem.examData.ExamImageFolder = modSystem.examFlow.GetLocalExamImageFolder();
                    modSystem.myLog.WriteLog("frmNotice:Start to download image files of course-exam to " + modSystem.examData.ExamImageFolder);
                    modSystem.examFlow.DownloadExamImageFile(modSystem.myConfig.sGetImageZipFile, modSystem.examData.ExamImageFolder);
                }
                #endregion

                #region "有填充考科才下載填充DB題庫"
                // Fill-blank branch: the stored answers are fetched only when LoginTime has a
                // value, but local DAT answers are always read. All three lists are merged into
                // examData.ListCSFAPTest.
                if (modSystem.mySubject.bHaveFillBlankExam) {
                    string sDATPath = oExaminee.EXAMNO + "\\" + oExaminee.ID + "_" + modSystem.examData.DATFileNameSkill;
                    modSystem.examFlow.DownloadDATFile(modSystem.myConfig.sGetSCRDATFile, sDATPath, modSystem.examData.DATFileNameSkill);
                    modSystem.myLog.WriteLog("frmNotice:Start to download fill-blank exam data");
                    //將其簡單答案檔叫回來
                    List<DortaVelCommon.Model.CSFAP> listCSFAP = modSystem.examFlow.GetCSFAPData(modSystem.myConfig.sGetCSFAP, GetExamDataFilter);
                    List<APANS> listAPANS = null;
                    if ((oExaminee.LoginTime ?? "") != "") {
                        listAPANS = modSystem.examFlow.GetSCRAPANSData(modSystem.myConfig.sGetSCRAPANS, GetExamDataFilter);
                    }
                    List<CSFAPTest> listCSFAPTest = modSystem.examData.GetAPDATData(modSystem.examinee.EXAMPLCNO, modSystem.examinee.EXAMNO, modSystem.examinee.ID, modSystem.examData.DATFileNameSkill);
                    modSystem.examData.ListCSFAPTest = modSystem.examData.GetCSFAPTest(listCSFAP, listAPANS, listCSFAPTest);
                }
                #endregion

                #region "有技能考科才下載技能檔"
                // Skill branch: each of the three config lists is searched for its first match. A
                // list with no match leaves the matching mySubject fields unchanged, so the
                // defaults set by the Subject constructor remain.
                if (modSystem.mySubject.bHaveSkillExam) {
                    //取得技能考科的瀏覽器配置資訊
                    ExamOnlineConfig oExamOnlineConfig = modSystem.myConfig.SkillExamOnlineConfig
                        .Where(x => x.ItemClassNo == modSystem.mySubject.ItemClassNo
                            && x.SubjectNo == modSystem.mySubject.SubjectNo).FirstOrDefault();
                    if (oExamOnlineConfig != null) {
                        modSystem.mySubject.bShowBrowser = true;
                        modSystem.mySubject.sBrowserButtonImage = oExamOnlineConfig.ButtonImage;
                        modSystem.mySubject.sBrowserPath = oExamOnlineConfig.ExamPath;
                        modSystem.mySubject.sHMACKey = oExamOnlineConfig.HMACKey;
                        // UseOnlineTest is true only when UseStatus is exactly "YES"; the
                        // comparison is case-sensitive.
                        modSystem.mySubject.UseOnlineTest = oExamOnlineConfig.UseStatus == "YES";
                        modSystem.myLog.WriteLog("frmNotice:Finish to get examOnlineConfig(SubjectNo=" + modSystem.mySubject.SubjectNo + ")");
                    }
                    //取得技能考科的評分配置資訊
                    ScoreOnlineConfig oScoreOnlineConfig = modSystem.myConfig.SkillScoreOnlineConfig
                        .Where(x => x.ItemClassNo == modSystem.mySubject.ItemClassNo
                        && x.PaperNo.ToUpper() == modSystem.mySubject.ExamPaperNo.Substring(0, 3).ToUpper()).FirstOrDefault();
                    // The paper match uses the first three characters of ExamPaperNo, ignoring
                    // case, so "abc123" matches PaperNo "ABC". An ExamPaperNo shorter than three
                    // characters makes Substring throw, and the outer catch turns that into a load
                    // failure.
                    if (oScoreOnlineConfig != null) {
                        modSystem.mySubject.bShowScoreOnline = true;
                        modSystem.mySubject.sScoreClear = oScoreOnlineConfig.ScoreClear;
                        modSystem.mySubject.sScoreResult = oScoreOnlineConfig.ScoreResult;
                        modSystem.mySubject.sScoreOnlinePath = oScoreOnlineConfig.ScoreOnlinePath;
                        modSystem.mySubject.sScoreLIB = oScoreOnlineConfig.ScoreLIB;
                        modSystem.mySubject.sScoreFiles = oScoreOnlineConfig.ScoreFiles;
                        modSystem.mySubject.sScoreOnlineTBList = modSystem.examFlow.GetExamSkillTBList(modSystem.myConfig.sGetExamSkillTBList, oExaminee.DIRADD);
                        modSystem.myLog.WriteLog("frmNotice:Finish to get scoreOnlineConfig(ExampaperNo=" + modSystem.mySubject.ExamPaperNo.Substring(0, 3) + ")");
                    }
                    //取得技能考科的評分配置資訊
                    ScoreConfig oScoreConfig = modSystem.myConfig.SkillScoreConfig
                            .Where(x => x.ItemClassNo == modSystem.mySubject.ItemClassNo
                            && x.SubjectNo.ToUpper() == oExaminee.SubjectNo.ToUpper()
                            && x.PaperNo.ToUpper() == modSystem.mySubject.ExamPaperNo.Substring(0, 3).ToUpper()).FirstOrDefault();
                    if (oScoreConfig != null) {
                        modSystem.mySubject.sScoreDirName = oScoreConfig.DirNo;
                        modSystem.mySubject.sScoreEXE = oScoreConfig.ScoreEXE;
                        // sScoreFiles is also set in the score-online block above. This assignment
                        // runs later, so when both configs match, this value is the one kept.
                        modSystem.mySubject.sScoreFiles = oScoreConfig.ScoreFiles;
                        modSystem.myLog.WriteLog("frmNotice:Finish to get scoreConfig(SubjectNo=" + modSystem.mySubject.SubjectNo + ", ExampaperNo=" + modSystem.mySubject.ExamPaperNo.Substring(0, 3) + ")");
                    }
                }
                #endregion
                //2.1.7 技能題目檔與鎖定比對檔改成放在考場的ANS.BAK
                if (modSystem.mySubject.bHaveSkillExam || modSystem.mySubject.bHaveFillBlankExam) {
                    // The flags set in frmNotice_Shown pick the source of the exam files. The
                    // previous submission comes from SCRCenter under EXAMNO\ExamPaperNo\ID,
                    // ANS.BAK is restored into FileRouteAdd, or, when neither flag is set, a fresh
                    // package is downloaded from DIRADD.
                    if (bFromLastSCR) {
                        modSystem.myLog.WriteLog("frmNotice:Start to Copy exam files from [SCRCenter] to " + oExaminee.FileRouteAdd);
                        string sSCRZipFilePath = oExaminee.EXAMNO + "\\" +
                                            modSystem.mySubject.ExamPaperNo + "\\" +
                                            oExaminee.ID;
                        modSystem.examFlow.DownloadExamFile(modSystem.myConfig.sGetSCRZipFile, sSCRZipFilePath, oExaminee.FileRouteAdd);
                    }
                    else if (bFromANSBAK) {
                        modSystem.myLog.WriteLog("frmNotice:Start to Copy exam files from [ANS.BAK] to " + oExaminee.FileRouteAdd);
                        modSystem.examFlow.ReserveANSBAK(oExaminee.FileRouteAdd);
                    }
                    else {
                        modSystem.myLog.WriteLog("frmNotice:Start to download exam files to " + oExaminee.FileRouteAdd);
                        modSystem.examFlow.DownloadExamFile(modSystem.myConfig.sGetExamZipFile, oExaminee.DIRADD, oExaminee.FileRouteAdd);                        
                    }
                    //下載考科PDF檔
                    modSystem.examData.ExamPaperFile = Path.GetTempFileName();
                    // GetTempFileName creates an empty .tmp file. It is deleted and only its name
                    // is reused, with ".tmp" changed to ".PDF", as the target for the exam paper
                    // download.
                    File.Delete(modSystem.examData.ExamPaperFile);
                    modSystem.examData.ExamPaperFile = modSystem.examData.ExamPaperFile.Replace(".tmp", ".PDF");
                    modSystem.myLog.WriteLog("frmNotice:Start to download exam pdf files to " + modSystem.examData.ExamPaperFile);
                    modSystem.examFlow.DownloadExamPaper(modSystem.myConfig.sGetExamPaper, oExaminee.DIRADD, modSystem.examData.ExamPaperFile);
                }

                #region "技能考科，要自動評分"
                //技能考科，要自動評分
                if (modSystem.mySubject.bHaveSkillExam && oExaminee.SkillAutoScore) {
                    //TEMP路徑不存在就建立
                    string sTempPath = AppDomain.CurrentDomain.BaseDirectory + "TEMP\\";
                    // CreateDirectory is called only when the TEMP folder is missing under the
                    // application base folder.
                    if (!Directory.Exists(sTempPath))
                        Directory.CreateDirectory(sTempPath);
                    //下載ANS.mdb到TEMP目錄
                    modSystem.SkillANSDB = sTempPath + "ANS.MDB";
                    //技能考科，下載考科答案庫檔
                    modSystem.myLog.WriteLog("frmNotice:Start to download empty ANS.MDB to " + modSystem.SkillANSDB);
                    // A failure of the empty ANS.MDB download reaches the outer catch and fails
                    // the whole load.
                    modSystem.examFlow.DownloadEmptyANSDB(modSystem.myConfig.sGetEmptyANSDB, oExaminee.DIRADD, modSystem.SkillANSDB);
                    //下載ANS檔到ANS目錄
                    try {
                        modSystem.STDANSFolder = AppDomain.CurrentDomain.BaseDirectory + "ANS\\";
                        modSystem.myLog.WriteLog("frmNotice:Start to download ANS files to " + modSystem.STDANSFolder);
                        // Unlike the ANS.MDB download, a failure here is caught and only logged,
                        // so the load still counts as successful.
                        modSystem.examFlow.DownloadANSFile(modSystem.myConfig.sGetANSZipFile, oExaminee.DIRADD, modSystem.STDANSFolder);
                    }
                    catch (Exception ex) {
                        modSystem.myLog.WriteLog("frmNotice:Fail to download ANS files to " + ex.Message);
                    }
                }
                #endregion
            }
            catch (Exception ex) {
                oStateObject.sMessage = ex.Message;
            }
            finally {
                // Assigned in finally so the completed handler receives a StateObject on both the
                // success and the failure paths.
                e.Result = oStateObject;
            }
        }
        private void bkw_ProgressChanged(object sender, ProgressChangedEventArgs e) {
        }
        /// <summary>
        /// Runs on the UI thread. An error from either the worker's own exception or
        /// StateObject.sMessage closes the form with DialogResult.Cancel. An empty message enables
        /// OK.
        /// </summary>
        private void bkw_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e) {
            StateObject oStateObject = (StateObject)e.Result;
            string sMessage = "";
            if (e.Error != null) {
                sMessage = e.Error.ToString();
            }
            else if (oStateObject.sMessage != "") {
                sMessage = oStateObject.sMessage;
            }
            if (sMessage != "") {
                modSystem.myLog.WriteLog("frmNotice:Fail to download exam files. " + sMessage);
                MessageBox.Show(oSource.GetString("FORM_Notice", "MSG_LoadFailure") + " : " + sMessage, oSource.GetString("General", "MSG_Title"),
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
                this.DialogResult = DialogResult.Cancel;
                // Set before Close so frmNotice_FormClosing lets this close through; otherwise the
                // window would stay open with OK disabled.
                bCloseSystem = true;
                this.Close();
                return;
            }
            modSystem.myLog.WriteLog("frmNotice:Finished to download exam files.");
            tsStatusLabel.Text = oSource.GetString("FORM_Notice", "MSG_LoadFinished");
            btnOK.Enabled = true;
            btnOK.BackgroundImage = DORTAVEL.Properties.Resources.btnBGBlue;
            // Refresh repaints the button right away, so the new enabled state and blue image show
            // at once.
            btnOK.Refresh();
        }

        #endregion
        /// <summary>
        /// Moving focus to the panel keeps the read-only notice box from holding focus or a caret,
        /// even when clicked.
        /// </summary>
        private void txtNotice_Enter(object sender, EventArgs e) {
            panel1.Focus();
        }

        //按下X只有在工作管理員結束才關閉，否則return，取消關閉
        private void frmNotice_FormClosing(object sender, FormClosingEventArgs e) {
            // Closes from Task Manager or a Windows shutdown are always allowed, whatever
            // bCloseSystem holds.
            if (e.CloseReason == CloseReason.TaskManagerClosing || e.CloseReason == CloseReason.WindowsShutDown) {
                modSystem.myLog.WriteLog("frmNotice: Form_Close with TaskManagerClosing or WindowsShutDown");
                return;
            }
            // Only UserClosing is cancelled, and only while bCloseSystem is false. Close reasons
            // other than the three tested here go through unchanged.
            if (this.bCloseSystem == false && e.CloseReason== CloseReason.UserClosing)
            {
                modSystem.myLog.WriteLog("frmNotice: Form_Close with UserClosing->Cancel");
                e.Cancel = true;
            }
        }
        /// <summary>
        /// Carries the worker's error message to bkw_RunWorkerCompleted. An empty string, set in
        /// the constructor, means loading succeeded.
        /// </summary>
        private class StateObject {
            public string sMessage { get; set; }
            public StateObject() {
                sMessage = "";
            }
        }
        #endregion
    }
}
