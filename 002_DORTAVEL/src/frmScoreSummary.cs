using System;
using System.Drawing;
using System.Windows.Forms;

namespace DORTAVEL
{
    /// <summary>
    /// The results in short, shown instead of frmScoreList when [&lt;ItemClassNo&gt;] ShowScoreSummary=YES:
    /// the examinee, the score of each part the subject has, and the total with its pass or fail,
    /// as frmEnd works them out.
    /// </summary>
    public class frmScoreSummary : baseForm
    {
        private readonly bool _bHaveError;
        private readonly ListView lvScore = new ListView { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true, GridLines = true };
        private bool bCloseSystem = false;

        public frmScoreSummary(bool bHaveError)
        {
            _bHaveError = bHaveError;
            SystemResource oSource = modSystem.myResource;
            Text = oSource.GetString("FORM_ScoreList", "FRM_TEXT");
            StartPosition = FormStartPosition.CenterScreen;
            ClientSize = new Size(480, 260);
            MinimizeBox = false;
            MaximizeBox = false;
            Label labTitle = new Label
            {
                Dock = DockStyle.Top,
                Height = 30,
                TextAlign = ContentAlignment.MiddleCenter,
                Text = string.Format(oSource.GetString("FORM_ScoreList", modSystem.myConfig.mTestVersion == 2 ? "LAB_LoginSingle" : "LAB_EXAMNO"), modSystem.examinee.ID) + "　" + modSystem.examinee.NAME
            };
            Button btnOK = new Button { Text = oSource.GetString("FORM_ScoreList", "BTN_OK"), Dock = DockStyle.Bottom, Height = 36 };
            btnOK.Click += (s, e) =>
            {
                DialogResult = DialogResult.OK;
                bCloseSystem = true;
                Close();
            };
            lvScore.Columns.Add(oSource.GetString("FORM_ScoreList", "DGV_Column1"), 240);
            lvScore.Columns.Add(oSource.GetString("FORM_ScoreList", "DGV_Column4"), 200);
            Controls.Add(lvScore);
            Controls.Add(labTitle);
            Controls.Add(btnOK);
            AcceptButton = btnOK;
            FormClosing += (s, e) => { if (!bCloseSystem && e.CloseReason == CloseReason.UserClosing) e.Cancel = true; };
            ShowScores();
        }

        private void ShowScores()
        {
            SystemResource oSource = modSystem.myResource;
            string sNone = oSource.GetString("FORM_ScoreList", "LAB_NoneScore");
            double dCourse = 0, dSkill = 0, dFillBlank = 0;
            if (modSystem.mySubject.bHaveCourseExam)
            {
                dCourse = modSystem.examData.GetScore_Course(modSystem.examinee);
                lvScore.Items.Add(new ListViewItem(new[] { modSystem.myConfig.sCourseString, dCourse.ToString() }));
            }
            if (modSystem.mySubject.bHaveSkillExam)
            {
                if (modSystem.examinee.SkillAutoScore)
                    dSkill = modSystem.examData.GetScore_Skill(modSystem.examinee);
                lvScore.Items.Add(new ListViewItem(new[] { modSystem.myConfig.sSkillString, modSystem.examinee.SkillAutoScore ? dSkill.ToString() : sNone }));
            }
            if (modSystem.mySubject.bHaveFillBlankExam)
            {
                dFillBlank = modSystem.examData.GetScore_Skill3(modSystem.examinee);
                lvScore.Items.Add(new ListViewItem(new[] { modSystem.myConfig.sSkillString, dFillBlank.ToString() }));
            }
            // The total is only known when nothing is left to manual scoring.
            if (modSystem.examinee.MODEL.StartsWith("2") && !modSystem.examinee.SkillAutoScore)
            {
                lvScore.Items.Add(new ListViewItem(new[] { oSource.GetString("FORM_ScoreList", "LAB_ScoreSum"), sNone }));
                return;
            }
            bool bScoreByRounding = DortaVelCommon.Common.GetExamSetting(modSystem.mySubject.ItemClassNo, "ScoreByRounding", "NO") == "YES";
            string[] sTotal = modSystem.examData.GetFinalScore(modSystem.examinee.MODEL, dCourse, dSkill, dFillBlank, bScoreByRounding);
            lvScore.Items.Add(new ListViewItem(new[] { oSource.GetString("FORM_ScoreList", "LAB_ScoreSum"), sTotal[0] + " (" + sTotal[1] + ")" }));
            if (_bHaveError)
                lvScore.Items.Add(new ListViewItem(new[] { "", oSource.GetString("FORM_END", "MSG_UploadANSFailure") }));
        }
    }
}
