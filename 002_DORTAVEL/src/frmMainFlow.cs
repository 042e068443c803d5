/*測驗流程控制畫面
 */

using System;
using System.Linq;
using System.Windows.Forms;

using System.Security.Cryptography;
using System.IO;

using DortaVelCommon;
using DortaVelCommon.Filter;
using DORTAVEL.Model;
using System.Net.Sockets;

namespace DORTAVEL
{
    public partial class frmMainFlow : Form
    {
        public frmMainFlow()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Runs the whole exam session from this one handler: splash, course scoring and upload,
        /// the skill exam, the fill-blank exam, the end screen, then process exit. Each stage is
        /// gated by a subject flag. A failure in one stage is logged and recorded in bHaveError,
        /// and the later stages still run.
        /// </summary>
        private void frmMainFlow_Load(object sender, EventArgs e)
        {
            #region 初始化
            //Hide the form first!
            this.Hide();
            //Load Splash Screen during the period of Initialization
            frmSplash mySplash = new frmSplash();
            // Cancel on the splash ends the process through CloseSystem, and Environment.Exit
            // never returns, so no exam stage runs. Any other dialog result lets the flow
            // continue.
            if (mySplash.ShowDialog(this) == DialogResult.Cancel)
            {
                CloseSystem();
            }
            #endregion

            // Turns true as soon as any step fails. It starts false and is never reset.
            bool bHaveError = false;

            #region 學科測驗評分
            // No form is shown for the course exam here; the items already in ListCSFSELTest are
            // scored. Then the DAT file, the answers and the scores are uploaded in that order. An
            // exception in one upload skips the uploads after it.
            if (modSystem.mySubject.bHaveCourseExam == true )
            {
                try
                {
                    //學科測驗自動評分   
                    DoCourseScoring();

                    // Scoring runs first, so the lists uploaded below already carry the FinalScore
                    // values that DoCourseScoring set.
                    modSystem.examData.UploadDATFile(modSystem.examData.DATFileNameCourse, modSystem.myConfig.mUploadMethod);

                    modSystem.examData.UploadSELANS(modSystem.examData.ListCSFSELTest);
                    modSystem.examData.UploadSELSCORE(modSystem.examData.ListCSFSELTest);

                }
                catch (Exception ex)
                {
                    bHaveError = true;
                    modSystem.myLog.WriteLog("Error in processing the score of Course Exam : " + ex.Message);
                }
                
            }
            #endregion

            // Shared by the answer-upload and fill-blank progress dialogs. The score progress
            // dialog in the skill branch does not store its result here.
            DialogResult dialogResult;

            #region 操作測驗
            // Because of the short-circuit, the skill exam form is created only when the subject
            // has a skill exam. Any result other than OK skips both upload and scoring, and
            // bHaveError is not set.
            if (modSystem.mySubject.bHaveSkillExam == true && new frmSkillExam().ShowDialog(this) == DialogResult.OK)
            {
                #region 操作測驗-作答上傳
                // Only the network version uploads the answers, through a progress dialog opened
                // in mode 0.
                if (modSystem.myConfig.mTestVersion == (int)DortaVelCommon.myEnumerator.TestVersion.Network)
                {
                    try
                    {
                        GC.Collect();
                        frmProgress progress = new frmProgress(0, false);
                        dialogResult = progress.ShowDialog(this);
                        // A progress dialog that does not end with OK counts as an error, but the
                        // flow still goes on to skill scoring.
                        if (dialogResult != DialogResult.OK) bHaveError = true;
                        progress.Dispose();
                    }
                    catch (Exception ex)
                    {
                        bHaveError = true;
                        modSystem.myLog.WriteLog("Error in UploadANSFiles() of Skill Exam : " + ex.Message);
                    }
                }
                #endregion

                #region 操作測驗-測驗評分
                // Skill scoring runs only when the examinee's SkillAutoScore is set. This check is
                // independent of the upload result above.
                if (modSystem.examinee.SkillAutoScore == true)
                {
                    try
                    {
                        // DoSkillScoring logs most of its own failures. It throws only when the
                        // ANS.MDB upload failed all three tries, and that exception marks
                        // bHaveError here.
                        DoSkillScoring();
                        //do score progress bar
                        if (modSystem.myConfig.mTestVersion == (int)DortaVelCommon.myEnumerator.TestVersion.Network)
                        {
                            // This score progress dialog uses mode 1, and its result is not
                            // checked.
                            frmProgress frmScoreProgressBar = new frmProgress(1, false);
                            frmScoreProgressBar.ShowDialog(this);
                            frmScoreProgressBar.Dispose();
                        }
                    }
                    catch (Exception ex)
                    {
                        bHaveError = true;
                        modSystem.myLog.WriteLog("Error in processing the score of Skill Exam : " + ex.Message);
                    }
                }
                #endregion
            }
            #endregion

            #region 填空簡答題
            //填空測驗
            if (modSystem.mySubject.bHaveFillBlankExam == true && new frmFillBlankExam().ShowDialog(this) == DialogResult.OK)
            {
                #region 填空簡答題-評分
                try
                {
                    // Scoring runs before the progress dialog and the uploads, so the AP lists are
                    // uploaded with FinalScore already set.
                    DoFillBlankScoring();

                    //do score progress bar
                    if (modSystem.myConfig.mTestVersion == (int)DortaVelCommon.myEnumerator.TestVersion.Network)
                    {
                        frmProgress frmScoreProgressBar = new frmProgress(0, false);
                        dialogResult = frmScoreProgressBar.ShowDialog(this);
                        if (dialogResult != DialogResult.OK) bHaveError = true;
                        frmScoreProgressBar.Dispose();
                    }

                    // The fill-blank branch uploads the DAT file named by DATFileNameSkill.
                    modSystem.examData.UploadDATFile(modSystem.examData.DATFileNameSkill, modSystem.myConfig.mUploadMethod);

                    // These uploads still run when the progress dialog above did not return OK.
                    // That case only sets bHaveError.
                    modSystem.examData.UploadAPANS(modSystem.examData.ListCSFAPTest);
                    modSystem.examData.UploadAPSCORE(modSystem.examData.ListCSFAPTest);
                }
                catch (Exception ex)
                {
                    bHaveError = true;
                    modSystem.myLog.WriteLog("Error in processing the score of Fill-Blank Exam : " + ex.Message);
                }
                #endregion
            }
            #endregion

            #region 測驗結束
            // The end screen is told whether any stage failed.
            frmEnd frmEnd = new frmEnd(bHaveError);

            frmEnd.ShowDialog(this);
            #endregion

            #region 結束程式
            // CloseSystem exits the process, so this Load handler never returns normally.
            CloseSystem();
            #endregion
       }

        /// <summary>
        /// In other versions it stops the protection first, then the security proxy if it is
        /// configured, then calls SetFirewall(true). Every path then ends in Environment.Exit(0).
        /// </summary>
        private void CloseSystem()
        {
            // In the single version, protection, proxy and firewall are left as they are and the
            // program only exits. An exception in one restore step skips the steps after it, but
            // the exit still happens.
            if(modSystem.myConfig.mTestVersion != (int)DortaVelCommon.myEnumerator.TestVersion.Single)
            {
                try
                {
                    modSystem.myLog.WriteLog("CloseSystem():Stop Protect.exe");
                    // The log line above names this step as stopping Protect.exe.
                    modSystem.DoProtect(false, "");

                    if (modSystem.myConfig.bRunSecurityProxy == true)
                    {
                        modSystem.myLog.WriteLog("CloseSystem():Stop CSFSecurityProxy.exe()");
                        modSystem.SetProxy(false);
                    }

                    modSystem.SetFirewall(true);
                }
                catch (Exception x)
                {
                    modSystem.myLog.WriteLog("CloseSystem() error : " + x.Message);
                }
            }

            //Close program
            Environment.Exit(0);
        }

        /// <summary>
        /// Reports the SkillScoring status, then unlocks the answer folder and deletes the old
        /// score files. It runs AutoScore and unlocks the folder again. Outside the network version
        /// it copies the score log, then uploads ANS.MDB and loads the returned scores into
        /// examData.Skillscores. Only the final upload failure escapes to the caller.
        /// </summary>
        private void DoSkillScoring()
        {
            //Upload the ANS file to server : ANS.MDB
            //Do to scoring in Client Side
            modSystem.myLog.WriteLog("Reporting Status = SkillScoring.");
            ClientStatusFilter sFilter = new ClientStatusFilter();
            sFilter.sPID = modSystem.examinee.PID;
            sFilter.ID = modSystem.examinee.ID;
            sFilter.EXAMPLCNO = modSystem.examinee.EXAMPLCNO;
            sFilter.EXAMNO = modSystem.examinee.EXAMNO;
            sFilter.PCName = modSystem.myConfig.sLocalIP;
            sFilter.ClientStatus = (int)Constant.ClientStatus.SkillScoring;

            try
            {
                // A false return is turned into an exception, so it is logged the same way as a
                // thrown error. A failed status report never stops the scoring.
                if (!modSystem.examFlow.SendExamStatus(modSystem.myConfig.sReportClientStatus, sFilter))
                {
                    throw new Exception("SendExamStatus() return false.");
                }
            }
            catch (Exception ex)
            {
                modSystem.myLog.WriteLog("Fail to Report Status(SkillScoring) : " + ex.Message);
            }

            //UnlockFolder, in Case of Saver callcel the screen saver...
            modSystem.myLog.WriteLog("UnlockFolder(" + modSystem.examinee.FileRouteAdd + ") before scoring.");
            // The folder is unlocked before scoring and again after it. The comment above ties
            // this to the screen saver.
            modSystem.UnlockFolder(modSystem.examinee.FileRouteAdd);

            modSystem.myLog.WriteLog(string.Format("DeleteScoreFiles({0})", modSystem.mySubject.ScoreFile));
            // The old score files are removed before AutoScore runs.
            modSystem.examFlow.DeleteScoreFiles(modSystem.mySubject.ScoreFile);
            modSystem.mySubject.AutoScore(modSystem.examinee, modSystem.STDANSFolder);

            //UnlockFolder , in Case of Saver callcel the screen saver...
            modSystem.myLog.WriteLog("UnlockFolder(" + modSystem.examinee.FileRouteAdd + ") after scoring.");
            modSystem.UnlockFolder(modSystem.examinee.FileRouteAdd);
            
            //Copy Score.txt to FileRouteAdd
            try
            {
                // The copy happens only outside the network version, and only when FileRouteAdd is
                // non-empty and the directory exists.
                if (modSystem.myConfig.mTestVersion != (int)DortaVelCommon.myEnumerator.TestVersion.Network && modSystem.examinee.FileRouteAdd != "" &&  Directory.Exists(modSystem.examinee.FileRouteAdd))
                {
                    // The score log is read from the application's startup folder. If it is
                    // missing, nothing is copied and no error is logged.
                    var scoreLog = Path.Combine(Application.StartupPath, "T3OASCORE.LOG");
                    if (System.IO.File.Exists(scoreLog))
                    {
                        // A Score.txt from an earlier scoring is replaced.
                        System.IO.File.Copy(scoreLog, Path.Combine(modSystem.examinee.FileRouteAdd, "Score.txt"), true);
                    }
                } 
            }
            catch (Exception ex)
            {
                modSystem.myLog.WriteLog("Fail to Copy Score.txt : " + ex.Message);
            }
            

            // i only grows on failure, so there are at most three tries, one second apart. After
            // the third failure the scores are still fetched, then the failure is thrown.
            bool bUploaded = false;
            for (int i = 1; i <= 3; )
            {
                //上传ANS ：
                try
                {
                    modSystem.examData.UploadOAANSFile("ANS.MDB", modSystem.myConfig.mUploadMethod);
                    bUploaded = true;
                    break;
                }
                catch (Exception ex)
                {
                    modSystem.myLog.WriteLog("Fail to UploadOAANS(" + i.ToString() + ") : " + ex.Message);
                    i++;
                    System.Threading.Thread.Sleep(1000);
                    continue;
                }
            }

            try
            {
                // A fresh SKILLNUM-by-2 array replaces any earlier scores. It is built even when
                // the upload failed.
                modSystem.examData.Skillscores = new string[modSystem.examinee.SKILLNUM, 2];
                string[,] returnResult = modSystem.examFlow.ClientGetOAANS(modSystem.examinee.ID_ENC, modSystem.examinee.EXAMNO);
                //Default Value
                for (int i = 0; i < modSystem.examData.Skillscores.GetLength(0); i++)
                {
                    // Every row first gets a 1-based number and a score of "0". With SKILLNUM 3
                    // the rows are ("1","0"), ("2","0") and ("3","0").
                    modSystem.examData.Skillscores[i, 0] = (i + 1).ToString();
                    modSystem.examData.Skillscores[i, 1] = "0";
                }

                //Assign Value from Get SkillScore Result
                if (returnResult != null)
                {
                    // Column 0 of each returned row is a 1-based index. The row ("2","85") sets
                    // Skillscores[1,1] to "85". A non-numeric or out-of-range index throws, which
                    // is logged below and keeps the rows already filled.
                    for (int i = 0; i < returnResult.GetLength(0); i++)
                    {
                        //The first column is index
                        modSystem.examData.Skillscores[Convert.ToInt32(returnResult[i, 0]) - 1, 1] = returnResult[i, 1];
                    }
                }
            }
            catch (Exception ex)
            {
                modSystem.myLog.WriteLog("Fail to ClientGetOAANS : " + ex.Message);
            }

            // This check comes after the score fetch, so Skillscores is filled even when the
            // upload failed.
            if (!bUploaded)
            {
                throw new Exception("UploadOAANS failed three times.");
            }
        }

        /// <summary>
        /// Sets FinalScore on the fill-blank items in place. A correct answer gets DefinedScore,
        /// and a wrong one gets a penalty only when ERRDSCR is set. Otherwise FinalScore keeps
        /// whatever value it had before.
        /// </summary>
        private void DoFillBlankScoring()
        {
            try
            {
                // A null list means there is nothing to score, and nothing is logged.
                if (modSystem.examData.ListCSFAPTest == null) return;

                foreach (DORTAVEL.Model.CSFAPTest p in modSystem.examData.ListCSFAPTest)
                {
                    // One item that throws is logged and left unscored; the items after it are still scored.
                    try
                    {
                        // A blank or whitespace-only answer is skipped, so it gets no penalty. A
                        // null answer makes Trim throw, and the catch below logs it.
                        if (p.ExamineeAnswer.Trim() == "") continue;

                        //判斷考生答案是否等于正確答案
                        double dbStanAnswer=0;
                        // The numeric path is taken only when TYPE is "0" and both answers parse
                        // as double. Otherwise, for example when the standard answer is text, the
                        // trimmed text comparison is used.
                        double dbExamanswer=0;
                        //判断标准答案是否是数字型
                        if (p.TYPE.Trim() == "0" && double.TryParse(p.StandardAnswer, out dbStanAnswer) && double.TryParse(p.ExamineeAnswer, out dbExamanswer))
                        {
                            //两者相等，则直接判该题为做对了，给从该题满分
                            if (Convert.ToDecimal(dbExamanswer) == Convert.ToDecimal(dbStanAnswer))
                            {
                               // Comparing as decimal rounds each double to 15 significant digits, so
                               // 0.1+0.2 and 0.3 count as equal. A parsed value such as NaN or 1e30
                               // makes Convert.ToDecimal throw, which leaves this item unscored.
                               p.FinalScore = p.DefinedScore;
                               continue;
                            }
                            else
                            {
                                //容许误差大于0,且差额在误差范围以内
                                if (  (p.EPSILON>0)
                                   && (Convert.ToDecimal(dbExamanswer) >= Convert.ToDecimal(dbStanAnswer) - Convert.ToDecimal(p.EPSILON))  //没有 >=  会有问题
                                   && (Convert.ToDecimal(dbExamanswer) <= Convert.ToDecimal(dbStanAnswer) + Convert.ToDecimal(p.EPSILON)) )
                                {
                                    p.FinalScore = p.DefinedScore;
                                    continue;
                                }
                            }
                        }
                        else
                        {
                            //普通判断正确为给满分
                            if (p.ExamineeAnswer.ToUpper().Trim() == p.StandardAnswer.ToUpper().Trim())
                            {
                                // The text comparison ignores case and outer spaces, so " abc "
                                // matches "ABC".
                                p.FinalScore = p.DefinedScore;
                                continue;
                            }
                        }

                        //处理倒扣分数
                        if (p.ERRDSCR)
                        {
                            // A wrong answer loses a quarter of the item's score: DefinedScore 8
                            // gives a FinalScore of -2.
                            p.FinalScore = (-1) * p.DefinedScore / 4; 
                        }
                    }
                    catch (Exception ex)
                    {
                        modSystem.myLog.WriteLog("DoFillBlankScoring(" + p.ApNo + "):" + ex.Message);
                    }
                }
            }
            catch (Exception ex)
            {
                modSystem.myLog.WriteLog("DoFillBlankScoring():" + ex.Message);
            }
        }

        /// <summary>
        /// Scores the course items in place. Blank answers are left alone, and an exact match gets
        /// DefinedScore. A mismatch gets minus ERRMinusScore only when that value is positive.
        /// </summary>
        private void DoCourseScoring()
        {
            //只对单选题评分
            try
            {
                if (modSystem.examData.ListCSFSELTest == null) return;

                foreach (DORTAVEL.Model.CSFSELTest p in modSystem.examData.ListCSFSELTest)
                {
                    // Null and empty answers are skipped, but an answer made only of spaces is
                    // scored.
                    if (p.ExamineeAnswer == null || p.ExamineeAnswer == "") continue;

                    // The comparison is exact and case-sensitive with no trimming, so "a" does not
                    // match "A".
                    if (p.ExamineeAnswer == p.StandardAnswer)
                    {
                        p.FinalScore = p.DefinedScore;
                    }
                    else
                    {
                        // With ERRMinusScore zero or less, a wrong answer keeps its earlier
                        // FinalScore.
                        if (p.ERRMinusScore > 0)
                        {
                            p.FinalScore = (-1) * p.ERRMinusScore;
                        }
                    }

                }
            }
            catch (Exception ex)
            {
                // Unlike fill-blank scoring, there is no per-item catch, so one exception stops
                // scoring of the remaining items. It is logged and not rethrown, so the caller
                // still uploads.
                modSystem.myLog.WriteLog("DoCourseScoring():" + ex.Message);
            }
        }
    }
}
