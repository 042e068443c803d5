/*
 * Fills the list at construction with one row per part the subject's MODEL includes, then a total
 * row. The total is computed by GetFinalScore from the part scores, with rounding chosen by the
 * ScoreByRounding setting. The OK button is the only way to close the form.
 */
using System;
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
        /// <summary>
        /// Set only by OK, so the FormClosing handler lets that close through.
        /// </summary>
        private bool bCloseSystem = false;

        private System.Windows.Forms.Label labTitle;
        private System.Windows.Forms.ListView lvScore;
        private System.Windows.Forms.Button btnOK;

        public frmScoreSummary(bool bHaveError)
        {
            InitializeComponent();
            _bHaveError = bHaveError;
            SystemResource oSource = modSystem.myResource;
            Text = oSource.GetString("FORM_ScoreList", "FRM_TEXT");
            // Single-version tests use the single-login caption for the identifier.
            labTitle.Text = string.Format(oSource.GetString("FORM_ScoreList", modSystem.myConfig.mTestVersion == (int)DortaVelCommon.myEnumerator.TestVersion.Single ? "LAB_LoginSingle" : "LAB_ID"), modSystem.examinee.ID) + "　" + modSystem.examinee.NAME;
            btnOK.Text = oSource.GetString("FORM_ScoreList", "BTN_OK");
            lvScore.Columns.Add(oSource.GetString("FORM_ScoreList", "DGV_Column1"), 240);
            lvScore.Columns.Add(oSource.GetString("FORM_ScoreList", "DGV_Column4"), 200);
            ShowScores();
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.OK;
            bCloseSystem = true;
            Close();
        }

        private void frmScoreSummary_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (!bCloseSystem && e.CloseReason == CloseReason.UserClosing)
                e.Cancel = true;
        }

        private void ShowScores()
        {
            SystemResource oSource = modSystem.myResource;
            string sNone = oSource.GetString("FORM_ScoreList", "LAB_NoneScore");
            // A part the subject lacks stays 0 when it goes into GetFinalScore.
            double dCourse = 0, dSkill = 0, dFillBlank = 0;
            if (modSystem.mySubject.bHaveCourseExam)
            {
                dCourse = modSystem.examData.GetScore_Course(modSystem.examinee);
                lvScore.Items.Add(new ListViewItem(new[] { modSystem.myConfig.sCourseString, dCourse.ToString() }));
            }
            if (modSystem.mySubject.bHaveSkillExam)
            {
                // Without auto-scoring, the skill row shows the no-score text and dSkill stays 0.
                if (modSystem.examinee.SkillAutoScore)
                    dSkill = modSystem.examData.GetScore_Skill(modSystem.examinee);
                lvScore.Items.Add(new ListViewItem(new[] { modSystem.myConfig.sSkillString, modSystem.examinee.SkillAutoScore ? dSkill.ToString() : sNone }));
            }
            if (modSystem.mySubject.bHaveFillBlankExam)
            {
                dFillBlank = modSystem.examData.GetScore_Skill3(modSystem.examinee);
                // The fill-in row is also labelled with the skill string.
                lvScore.Items.Add(new ListViewItem(new[] { modSystem.myConfig.sSkillString, dFillBlank.ToString() }));
            }
            // The total is only known when nothing is left to manual scoring.
            if (modSystem.examinee.MODEL.StartsWith("2") && !modSystem.examinee.SkillAutoScore)
            {
                lvScore.Items.Add(new ListViewItem(new[] { oSource.GetString("FORM_ScoreList", "LAB_ScoreSum"), sNone }));
                // Returning here skips the total and the upload-error row.
                return;
            }
            // Only an exact upper-case "YES" turns rounding on.
            bool bScoreByRounding = DortaVelCommon.Common.GetExamSetting(modSystem.mySubject.ItemClassNo, "ScoreByRounding", "NO") == "YES";
            string[] sTotal = modSystem.examData.GetFinalScore(modSystem.examinee.MODEL, dCourse, dSkill, dFillBlank, bScoreByRounding);
            // Shown as "total (second element)", e.g. "85 (pass-or-fail text)".
            lvScore.Items.Add(new ListViewItem(new[] { oSource.GetString("FORM_ScoreList", "LAB_ScoreSum"), sTotal[0] + " (" + sTotal[1] + ")" }));
            // The upload-failure line appears only under a computed total.
            if (_bHaveError)
                lvScore.Items.Add(new ListViewItem(new[] { "", oSource.GetString("FORM_END", "MSG_UploadANSFailure") }));
        }

        #region Windows Form 設計工具產生的程式碼
        /// <summary>
        /// 此為設計工具支援所需的方法 - 請勿使用程式碼編輯器修改這個方法的內容。
        /// </summary>
        private void InitializeComponent()
        {
            this.labTitle = new System.Windows.Forms.Label();
            this.lvScore = new System.Windows.Forms.ListView();
            this.btnOK = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // labTitle
            // 
            this.labTitle.Dock = System.Windows.Forms.DockStyle.Top;
            this.labTitle.Name = "labTitle";
            this.labTitle.Size = new System.Drawing.Size(480, 30);
            this.labTitle.TabIndex = 0;
            this.labTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lvScore
            // 
            this.lvScore.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lvScore.FullRowSelect = true;
            this.lvScore.GridLines = true;
            this.lvScore.Name = "lvScore";
            this.lvScore.TabIndex = 1;
            this.lvScore.View = System.Windows.Forms.View.Details;
            // 
            // btnOK
            // 
            this.btnOK.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(480, 36);
            this.btnOK.TabIndex = 2;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // frmScoreSummary
            // 
            this.AcceptButton = this.btnOK;
            this.ClientSize = new System.Drawing.Size(480, 260);
            this.Controls.Add(this.lvScore);
            this.Controls.Add(this.labTitle);
            this.Controls.Add(this.btnOK);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmScoreSummary";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmScoreSummary_FormClosing);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
