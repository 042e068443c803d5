using System;
using System.IO;
using System.Windows.Forms;
using System.Linq;
using DortaVelCommon;
using DortaVelCommon.Model;

namespace DORTAVEL
{
    /// <summary>
    /// The subject an examinee sits: its item class, paper and MODEL, which says which parts it has
    /// (11 course; 21 course and skill; 22 skill; 31 course and fill-in; 32 fill-in), and the
    /// settings of its skill tools.
    /// </summary>
    public class Subject
    {
        public Subject(string ITEMCLASSNAME)
        {
            // TQC+ shares TQC's settings and EEC shares ITE's, as the settings tool says.
            string sName = (ITEMCLASSNAME ?? "").Trim().ToUpper().TrimEnd('+');
            ItemClassNo = sName == "EEC" ? "ITE" : sName;
        }

        public string ItemClassNo { get; }
        public string SubjectNo { get; set; }
        public string ExamPaperNo { get; set; }
        public string MODEL { get; set; }

        public bool bHaveCourseExam
        {
            get { return MODEL == "11" || MODEL == "21" || MODEL == "31"; }
        }
        public bool bHaveSkillExam
        {
            get { return MODEL == "21" || MODEL == "22"; }
        }
        public bool bHaveFillBlankExam
        {
            get { return MODEL == "31" || MODEL == "32"; }
        }

        /// <summary>The reload-originals button, per item class: [&lt;ItemClassNo&gt;] ShowReloadFiles=YES in DortaVel.ini.</summary>
        public bool bShowReloadFiles
        {
            get { return Common.GetExamSetting(ItemClassNo, "ShowReloadFiles", "NO").ToUpper() == "YES"; }
        }

        public bool bShowBrowser { get; set; }
        public string sBrowserButtonImage { get; set; } = "";
        public string sBrowserPath { get; set; } = "";
        public string sHMACKey { get; set; } = "";
        public bool UseOnlineTest { get; set; }

        public bool bShowScoreOnline { get; set; }
        public string sScoreOnlinePath { get; set; } = "";
        public string sScoreOnlineTBList { get; set; } = "";

        public string sScoreClear { get; set; } = "";
        public string sScoreResult { get; set; } = "";
        public string sScoreLIB { get; set; } = "";
        /// <summary>The scorer's output files, names relative to the program folder, separated by "|".</summary>
        public string sScoreFiles { get; set; } = "";
        public string sScoreDirName { get; set; } = "";
        public string sScoreEXE { get; set; } = "";

        /// <summary>sScoreFiles as a list.</summary>
        public string[] ScoreFile
        {
            get { return (sScoreFiles ?? "").Split(new[] { '|' }, StringSplitOptions.RemoveEmptyEntries).Select(s => s.Trim()).ToArray(); }
        }

        /// <summary>
        /// Scores the skill answers: runs the scorer of [SkillAutoScore&lt;i&gt;] (sScoreEXE, with the
        /// folder code sScoreDirName) once for each question, on the answer folder against the
        /// standard answers, with the question's full score from SKILLDIS ("full,1,s1,2,s2,...").
        /// The scorer writes T3OASCORE.LOG, the score files and the OAANS rows of TEMP\ANS.MDB.
        /// frmProgress's scoring page shows the questions done.
        /// </summary>
        public void AutoScore(Examinee oExaminee, string sSTDANSFolder)
        {
            string sScorer = Path.IsPathRooted(sScoreEXE) ? sScoreEXE : AppDomain.CurrentDomain.BaseDirectory + sScoreEXE;
            string[] sSkillDis = (oExaminee.SKILLDIS ?? "").Split(',');
            using (frmProgress oProgress = new frmProgress(2, false))
            {
                oProgress.Show();
                oProgress.ProgressMax = oExaminee.SKILLNUM;
                for (int i = 1; i <= oExaminee.SKILLNUM; i++)
                {
                    string[] sArguments = { sScoreDirName, oExaminee.FileRouteAdd.TrimEnd('\\', '/'), sSTDANSFolder.TrimEnd('\\', '/'), i.ToString(),
                        sSkillDis.Length > i * 2 ? sSkillDis[i * 2] : "0", oExaminee.ID_ENC, oExaminee.EXAMNO };
                    modSystem.myLog.WriteLog("AutoScore : " + sScorer + " " + string.Join(" ", sArguments));
                    modSystem.Cmd(sScorer, "\"" + string.Join("\" \"", sArguments) + "\"", true);
                    oProgress.ProgressValue = i;
                    Application.DoEvents();
                }
                oProgress.Close();
            }
        }
    }
}
