using System;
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

        public bool bHaveCourseExam => MODEL == "11" || MODEL == "21" || MODEL == "31";
        public bool bHaveSkillExam => MODEL == "21" || MODEL == "22";
        public bool bHaveFillBlankExam => MODEL == "31" || MODEL == "32";

        /// <summary>The reload-originals button, per item class: [&lt;ItemClassNo&gt;] ShowReloadFiles=YES in DortaVel.ini.</summary>
        public bool bShowReloadFiles => Common.GetExamSetting(ItemClassNo, "ShowReloadFiles", "NO").ToUpper() == "YES";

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
        public string[] ScoreFile => (sScoreFiles ?? "").Split(new[] { '|' }, StringSplitOptions.RemoveEmptyEntries).Select(s => s.Trim()).ToArray();

        /// <summary>Scores the skill answers (comes with the scoring work).</summary>
        public void AutoScore(Examinee oExaminee, string sSTDANSFolder)
        {
            throw new NotImplementedException("AutoScore");
        }
    }
}
