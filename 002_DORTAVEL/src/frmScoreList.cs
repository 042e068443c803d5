/*
 * Shows one examinee's result sheet after an exam, in one of two layouts picked by the configured
 * test version. The load handler first sizes and stacks the hidden panels with
 * AdjustLocation_Single or AdjustLocation, then fills them with LoadScore_Single or LoadScore,
 * which turn on each section's panel. Both paths read the same shared state: the subject flags,
 * examinee and exam data on modSystem. Only the single-version path adds up subtotals and a final
 * score. The other path instead lists the examinee's answer folders and counts their files.
 */
using System;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using CSFAPPLib;
using DortaVelCommon;
using DORTAVEL.Model;
using DORTAVEL.Properties;

namespace DORTAVEL
{
    public partial class frmScoreList : baseForm
    {
        /// <summary>
        /// When true, the file-list sections keep only their title line and never scan the
        /// examinee's folder.
        /// </summary>
        private bool _bHaveError;
        /// <summary>
        /// Set once in the constructor. Only the non-single layout and loading code reads it.
        /// </summary>
        private bool _bHaveUploadFile;

        /// <summary>
        /// Runs InitializeComponent before anything else, because the folder check and
        /// SetUILanguage write to designer-created labels and fields.
        /// </summary>
        public frmScoreList(bool bHaveError)
        {
            InitializeComponent();

            _bHaveError = bHaveError;
            // Builds HistoryBackup\<today as yyyy-MM-dd>\ under the application base folder, using
            // the date at the moment the form is constructed.
            string sToday = AppDomain.CurrentDomain.BaseDirectory + @"HistoryBackup\" + DateTime.Now.ToString("yyyy-MM-dd") + @"\";
            // A match needs at least one file named <examinee ID>_<anything>.7z in that folder. A
            // missing folder leaves the flag false without throwing.
            if (Directory.Exists(sToday) && Directory.GetFiles(sToday, modSystem.examinee.ID + "_*.7z").Length > 0)
            {
                _bHaveUploadFile = true;
            }

            SetUILanguage();
        }

        /// <summary>
        /// Fills the header labels and the button from the FORM_ScoreList resource section, putting
        /// the batch number and examinee ID into the resource format strings.
        /// </summary>
        private void SetUILanguage()
        {
            labEXAMNO.Text = string.Format(modSystem.myResource.GetString("FORM_ScoreList", "LAB_EXAMNO"), modSystem.examinee.EXAMNO);
            // The single version uses a different resource key for the ID label, with the same ID
            // as argument.
            if (modSystem.myConfig.mTestVersion == (int)DortaVelCommon.myEnumerator.TestVersion.Single)
            {
                labID.Text = string.Format(modSystem.myResource.GetString("FORM_ScoreList", "LAB_LoginSingle"), modSystem.examinee.ID);
            }
            else
            {
                labID.Text = string.Format(modSystem.myResource.GetString("FORM_ScoreList", "LAB_ID"), modSystem.examinee.ID);
            }
            btnOK.Text = modSystem.myResource.GetString("FORM_ScoreList", "BTN_OK");
        }

        /// <summary>
        /// Runs the layout step and then the loading step for the configured version. The layout
        /// step sets heights and picks between the grid and the text box, and the loading step only
        /// fills content and shows panels.
        /// </summary>
        private void frmScoreList_Load(object sender, EventArgs e)
        {
            this.Text = modSystem.myResource.GetString("FORM_ScoreList", "FRM_TEXT");

            // Pins the window to its current size. Every layout height is worked out once from
            // this.Height, so resizing would leave the panels out of step with the window.
            this.MinimumSize = this.Size;
            this.MaximumSize = this.Size;

            try
            {
                bool bShowSTDAns = false;
                bool bShowScore = false;

                // A missing setting falls back to "NO". Only the exact string "YES" turns the
                // standard-answer column or the score columns on.
                if (Common.GetExamSetting(modSystem.mySubject.ItemClassNo, "ShowAnswer", "NO") == "YES")
                {
                    bShowSTDAns = true;
                }
                if (Common.GetExamSetting(modSystem.mySubject.ItemClassNo, "ShowScore", "NO") == "YES")
                {
                    bShowScore = true;
                }

                // The single version uses its own layout, which has a score summary panel.
                // Other versions use the panel for uploaded files and show no totals.
                if (modSystem.myConfig.mTestVersion == (int)DortaVelCommon.myEnumerator.TestVersion.Single)
                {
                    AdjustLocation_Single(bShowScore);
                    LoadScore_Single(bShowSTDAns, bShowScore);
                }
                else
                {
                    AdjustLocation(bShowScore);
                    LoadScore(bShowSTDAns, bShowScore);
                }

                modSystem.myLog.WriteLog("frmScoreList_Load()");
            }
            catch (Exception ex)
            {
                // Errors are logged but not shown. Anything filled in before the failure stays on
                // screen, and the panels after it stay hidden.
                modSystem.myLog.WriteLog("frmScoreList_Load():" + ex.Message);
            }
        }

        /// <summary>
        /// Logs the close and closes the form. It returns no dialog result.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            modSystem.myLog.WriteLog("frmScoreList():Close");

            this.Close();
        }

        /// <summary>
        /// Rebuilds a grid's columns to match the flags, clearing the designer-made columns. The
        /// order is number, examinee answer, optional standard answer, then two optional score
        /// columns. For example, both flags true give 5 columns and both false give 2.
        /// </summary>
        private void SetDataGridViewCols(DataGridView dgView, bool ShowSTDAns, bool ShowScore)
        {
            int ColCount = 2;
            if (ShowSTDAns)
            {
                ColCount += 1;
            }
            if (ShowScore)
            {
                ColCount += 2;
            }

            // Clearing before setting ColumnCount means the grid holds only the columns built
            // here, so the row builders can fill cells by position.
            dgView.Columns.Clear();
            dgView.ColumnCount = ColCount;

            dgView.Columns[0].Name = modSystem.myResource.GetString("FORM_ScoreList", "DGV_Column1");
            dgView.Columns[1].Name = modSystem.myResource.GetString("FORM_ScoreList", "DGV_Column2");
            // ColPosition follows the same order as the count above, so with ShowSTDAns false the
            // score columns start at index 2.
            int ColPosition = 2;
            if (ShowSTDAns)
            {
                dgView.Columns[ColPosition].Name = modSystem.myResource.GetString("FORM_ScoreList", "DGV_Column3");
                ColPosition += 1;
            }
            if (ShowScore)
            {
                dgView.Columns[ColPosition].Name = modSystem.myResource.GetString("FORM_ScoreList", "DGV_Column4");
                ColPosition += 1;
                dgView.Columns[ColPosition].Name = modSystem.myResource.GetString("FORM_ScoreList", "DGV_Column5");
                ColPosition += 1;
            }

            // Fill sizing shares the grid width among the columns, and turning sorting off keeps
            // rows in the order they were added.
            foreach (DataGridViewColumn dgvC in dgView.Columns)
            {
                dgvC.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                dgvC.SortMode = DataGridViewColumnSortMode.NotSortable;
            }
        }

        /// <summary>
        /// Two-column layout used when skill scores reuse dgvFillBlank: item number and the
        /// DGV_Column4 resource name.
        /// </summary>
        private void SetDataGridViewCols_Skill(DataGridView dgView)
        {
            int ColCount = 2;

            dgView.Columns.Clear();
            dgView.ColumnCount = ColCount;

            dgView.Columns[0].Name = modSystem.myResource.GetString("FORM_ScoreList", "DGV_Column1");
            dgView.Columns[1].Name = modSystem.myResource.GetString("FORM_ScoreList", "DGV_Column4");
        }

        /// <summary>
        /// Adds one row per entry in ListCSFSELTest. Cell positions must match SetDataGridViewCols
        /// called with the same flags, because CreateCells copies the grid's current columns.
        /// </summary>
        private void Add2GridView_Course(DataGridView dgView, bool ShowSTDAns, bool ShowScore)
        {
            DataGridViewRow dgvRow = null;
            try
            {
                foreach (CSFSELTest objData in modSystem.examData.ListCSFSELTest)
                {
                    dgvRow = new DataGridViewRow();
                    // CreateCells sizes the row from dgView's columns, so the columns must already
                    // be set up.
                    dgvRow.CreateCells(dgView);

                    // Zero-padded to three digits, for example 7 becomes "007".
                    dgvRow.Cells[0].Value = objData.SELNO.ToString("000");
                    // Answers pass through AnswersToString, which shifts each character code up by
                    // 16.
                    dgvRow.Cells[1].Value = AnswersToString(objData.ExamineeAnswer);

                    // nPos marks the last filled cell and moves forward only for the columns that
                    // exist. With ShowSTDAns false, the first score goes to index 2.
                    int nPos = 1;
                    if (ShowSTDAns)
                    {
                        nPos += 1;
                        dgvRow.Cells[nPos].Value = AnswersToString(objData.StandardAnswer);
                    }
                    if (ShowScore)
                    {
                        nPos += 1;
                        // Zero and negative final scores show as 0 in the score column.
                        if (objData.FinalScore > 0)
                        {
                            dgvRow.Cells[nPos].Value = objData.FinalScore;
                        }
                        else
                        {
                            dgvRow.Cells[nPos].Value = 0;
                        }
                        nPos += 1;
                        // The deduction column shows ERRMinusScore only when the final score is
                        // negative and that value is positive. For example, FinalScore -1 with
                        // ERRMinusScore 1 shows 0 and 1, and FinalScore 0 shows 0 and 0.
                        if ((objData.FinalScore < 0) && (objData.ERRMinusScore > 0))
                        {
                            dgvRow.Cells[nPos].Value = objData.ERRMinusScore;
                        }
                        else
                        {
                            dgvRow.Cells[nPos].Value = 0;
                        }
                    }

                    dgView.Rows.Add(dgvRow);
                    dgvRow.Dispose();
                }
            }
            catch (Exception ex)
            {
                // Rethrows with the grid name and flags added. Only the inner message is kept, and
                // it ends up in the load handler's log.
                throw new Exception("Add2GridView_Course(" + dgView.Name + "," + ShowSTDAns.ToString() + "," + ShowScore.ToString() + "):" + ex.Message);
            }
            finally
            {
                if (dgvRow != null)
                    dgvRow.Dispose();
            }
        }

        /// <summary>
        /// Same row layout as the course grid, but it reads ListCSFAPTest and shows the answers as
        /// stored, without the character shift.
        /// </summary>
        private void Add2GridView_FillBlank(DataGridView dgView, bool ShowSTDAns, bool ShowScore)
        {
            DataGridViewRow dgvRow = null;
            try
            {
                foreach (CSFAPTest objData in modSystem.examData.ListCSFAPTest)
                {
                    dgvRow = new DataGridViewRow();
                    dgvRow.CreateCells(dgView);

                    // The item number is padded to three digits, for example 12 becomes "012".
                    dgvRow.Cells[0].Value = objData.ApNo.ToString("000");
                    dgvRow.Cells[1].Value = objData.ExamineeAnswer;

                    int nPos = 1;
                    if (ShowSTDAns)
                    {
                        nPos += 1;
                        dgvRow.Cells[nPos].Value = objData.StandardAnswer;
                    }
                    if (ShowScore)
                    {
                        nPos += 1;
                        if (objData.FinalScore > 0)
                        {
                            dgvRow.Cells[nPos].Value = objData.FinalScore;
                        }
                        else
                        {
                            // The zero case writes the string "0", while the positive case writes
                            // the numeric score.
                            dgvRow.Cells[nPos].Value = "0";
                        }
                        nPos += 1;
                        // The deduction is the negated final score when ERRDSCR is set. For
                        // example, FinalScore -2 shows "0" and 2. FinalScore 0 with ERRDSCR shows
                        // 0 in the deduction column.
                        if ((objData.FinalScore <= 0) && (objData.ERRDSCR == true))
                        {
                            dgvRow.Cells[nPos].Value = (objData.FinalScore * (-1));
                        }
                        else
                        {
                            dgvRow.Cells[nPos].Value = "0";
                        }
                    }

                    dgView.Rows.Add(dgvRow);
                    dgvRow.Dispose();
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Add2GridView_FillBlank(" + dgView.Name + "," + ShowSTDAns.ToString() + "," + ShowScore.ToString() + "):" + ex.Message);
            }
            finally
            {
                if (dgvRow != null)
                    dgvRow.Dispose();
            }
        }

        /// <summary>
        /// Fills the two-column skill grid from the two-dimensional Skillscores array, one row for
        /// each first-dimension index.
        /// </summary>
        private void Add2GridView_Skill(DataGridView dgView)
        {
            DataGridViewRow dgvRow = null;
            try
            {
                string[] ArySkillDis = modSystem.examinee.SKILLDIS.Split(',');

                // GetUpperBound(0) is the last row index, so a 3-row array gives i = 0, 1 and 2.
                for (int i = 0; i <= modSystem.examData.Skillscores.GetUpperBound(0); i++)
                {
                    dgvRow = new DataGridViewRow();
                    dgvRow.CreateCells(dgView);

                    // Rows are numbered from 1 with two digits ("01", "02", …), and the value
                    // comes from the second slot of each row.
                    dgvRow.Cells[0].Value = (i + 1).ToString("00");
                    dgvRow.Cells[1].Value = modSystem.examData.Skillscores[i, 1];

                    dgView.Rows.Add(dgvRow);
                    dgvRow.Dispose();
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Add2GridView_Skill(" + dgView.Name + "):" + ex.Message);
            }
            finally
            {
                if (dgvRow != null)
                    dgvRow.Dispose();
            }
        }

        /// <summary>
        /// Lays out the single-version panels. They stack downward from panelCourse.Top in a fixed
        /// order, each section's share is taken from H, and panelScoreSum gets what is left.
        /// </summary>
        private void AdjustLocation_Single(bool ShowScore)
        {
            // H is the height between the top and bottom docked panels, less a fixed 39 pixels.
            // For example, a form Height of 760 gives 760 - 39 - 73 - 48 = 600.
            int H = this.Height - 39 - panel1.Height - panel3.Height;
            int pH = 0;

            // The branch order matters. A subject flagged for course plus skill takes this branch
            // even if its fill-in flag is also set.
            if (modSystem.mySubject.bHaveCourseExam == true && modSystem.mySubject.bHaveSkillExam == true)
            {
                if ((modSystem.examinee.SkillAutoScore == true) && (ShowScore == true))
                {
                    // 有測驗科與檢定科，且有計分
                    pH = Convert.ToInt32(H * 0.35);
                    panelCourse.Height = pH;
                    dgvCourse.Height = panelCourse.Height - dgvCourse.Top - 1;

                    panelFillBlank.Top = panelCourse.Top + panelCourse.Height;
                    pH = Convert.ToInt32(H * 0.50);
                    panelFillBlank.Height = pH;

                    txtAutoScore.Height = panelFillBlank.Height - txtAutoScore.Top - 1;
                    txtAutoScore.Visible = true;

                    // When the practical part is auto-scored, panelFillBlank shows the Score.txt
                    // text box instead of the grid.
                    dgvFillBlank.Visible = false;

                    // Giving the summary panel the remainder makes the three heights add up to
                    // exactly H. With H = 600 that is 210 + 300 + 90.
                    panelScoreSum.Height = H - panelCourse.Height - panelFillBlank.Height;
                    panelScoreSum.Top = panelFillBlank.Top + panelFillBlank.Height;


                    labCourseSum.Visible = true;
                    labSkillSum.Visible = true;
                    labScoreSum.Visible = true;
                }
                else
                {
                    // 有測驗科與檢定科
                    pH = Convert.ToInt32(H * 0.90);
                    panelCourse.Height = pH;
                    dgvCourse.Height = panelCourse.Height - dgvCourse.Top - 1;

                    // With H = 600 the course panel gets 540 and the summary panel 60. The total
                    // line stays hidden here because only labCourseSum is turned on.
                    panelScoreSum.Height = H - panelCourse.Height;
                    panelScoreSum.Top = panelCourse.Top + panelCourse.Height;

                    labCourseSum.Visible = true;
                }
            }
            else if (modSystem.mySubject.bHaveCourseExam == true && modSystem.mySubject.bHaveFillBlankExam == true)
            {
                //has Exam and FillBlank exam
                pH = Convert.ToInt32(H * 0.35);
                panelCourse.Height = pH;
                dgvCourse.Height = panelCourse.Height - dgvCourse.Top - 1;

                panelFillBlank.Top = panelCourse.Top + panelCourse.Height;
                pH = Convert.ToInt32(H * 0.50);
                panelFillBlank.Height = pH;
                dgvFillBlank.Height = panelFillBlank.Height - dgvFillBlank.Top - 1;

                txtAutoScore.Visible = false;
                dgvFillBlank.Visible = true;

                panelScoreSum.Height = H - panelCourse.Height - panelFillBlank.Height;
                panelScoreSum.Top = panelFillBlank.Top + panelFillBlank.Height;

                labCourseSum.Visible = true;
                labSkillSum.Visible = true;
                labScoreSum.Visible = true;
            }
            else if (modSystem.mySubject.bHaveCourseExam == true)
            {
                //only Exam
                pH = Convert.ToInt32(H * 0.85);
                panelCourse.Height = pH;
                dgvCourse.Height = panelCourse.Height - dgvCourse.Top - 1;

                panelScoreSum.Height = H - panelCourse.Height;
                panelScoreSum.Top = panelCourse.Top + panelCourse.Height;

                // Moves the total line up into the slot the designer gave the skill subtotal (Top
                // 40), so no blank line is left.
                labScoreSum.Top = labSkillSum.Top;
                labScoreSum.Visible = true;
                labCourseSum.Visible = true;
            }
            else if (modSystem.mySubject.bHaveSkillExam == true)
            {
                if ((modSystem.examinee.SkillAutoScore == true) && (ShowScore == true))
                {
                    // 只有檢定科且有計分
                    pH = Convert.ToInt32(H * 0.85);
                    panelFillBlank.Height = pH;
                    panelFillBlank.Top = panelCourse.Top;

                    txtAutoScore.Height = panelFillBlank.Height - txtAutoScore.Top - 1;
                    txtAutoScore.Visible = true;

                    dgvFillBlank.Visible = false;

                    panelScoreSum.Height = H - panelFillBlank.Height;
                    panelScoreSum.Top = panelFillBlank.Top + panelFillBlank.Height;

                    labScoreSum.Top = labSkillSum.Top;
                    labScoreSum.Visible = true;
                    // With no course section, the skill subtotal moves into the first slot (Top
                    // 15), and the total moves into the second.
                    labSkillSum.Top = labCourseSum.Top;
                    labSkillSum.Visible = true;
                }
                else
                {
                    // 只有檢定科
                    panelScoreSum.Top = panelCourse.Top;
                    panelScoreSum.Height = H;

                    // No grid is shown in this case, so the first summary label reports that no
                    // score is available.
                    labCourseSum.Text = modSystem.myResource.GetString("FORM_ScoreList", "LAB_NoneScore");
                    labCourseSum.Visible = true;

                }
            }
            else if (modSystem.mySubject.bHaveFillBlankExam == true)
            {
                // 只有操作題
                pH = Convert.ToInt32(H * 0.85);
                panelFillBlank.Height = pH;
                panelFillBlank.Top = panelCourse.Top;
                dgvFillBlank.Height = panelFillBlank.Height - dgvFillBlank.Top - 1;

                txtAutoScore.Visible = false;
                dgvFillBlank.Visible = true;

                panelScoreSum.Height = H - panelFillBlank.Height;
                panelScoreSum.Top = panelFillBlank.Top + panelFillBlank.Height;

                labScoreSum.Top = labSkillSum.Top;
                labScoreSum.Visible = true;
                labSkillSum.Top = labCourseSum.Top;
                labSkillSum.Visible = true;
            }
        }

        /// <summary>
        /// Fills the single-version panels and adds up the subtotals. A section that is absent, or
        /// a skill section without auto-scoring or ShowScore, adds 0.00 to GetFinalScore.
        /// </summary>
        private void LoadScore_Single(bool ShowSTDAns, bool ShowScore)
        {
            double dCourseScore = 0.00;
            double dSkillScore = 0.00;
            double dFillBlankScore = 0.00;

            if (modSystem.mySubject.bHaveCourseExam)
            {
                modSystem.myLog.WriteLog("frmScoreList()-Load Score of CourseExam");

                labCourseScore.Text = string.Format(modSystem.myResource.GetString("FORM_ScoreList", "LAB_CourseScore"), modSystem.myConfig.sCourseString, "");
                // Counts answered and unanswered questions by comparing ExamineeAnswer with the
                // empty string.
                labCourseQCount.Text = string.Format(modSystem.myResource.GetString("FORM_ScoreList", "LAB_CourseQCount"), modSystem.examData.ListCSFSELTest.Count.ToString(),
                    modSystem.examData.ListCSFSELTest.Where(x => x.ExamineeAnswer != "").Count().ToString(), modSystem.examData.ListCSFSELTest.Where(x => x.ExamineeAnswer == "").Count().ToString());

                SetDataGridViewCols(dgvCourse, ShowSTDAns, ShowScore);
                Add2GridView_Course(dgvCourse, ShowSTDAns, ShowScore);
                panelCourse.Visible = true;

                // The course subtotal is added to the formatted label with default double
                // formatting.
                dCourseScore = modSystem.examData.GetScore_Course(modSystem.examinee);
                labCourseSum.Text = string.Format(modSystem.myResource.GetString("FORM_ScoreList", "LAB_CourseSum"), modSystem.myConfig.sCourseString, "") + dCourseScore;
            }

            if (modSystem.mySubject.bHaveSkillExam)
            {
                modSystem.myLog.WriteLog("frmScoreList()-Load Score of SkillExam");

                labSkillScore.Text = string.Format(modSystem.myResource.GetString("FORM_ScoreList", "LAB_SkillScore"), modSystem.myConfig.sSkillString, "");
                // As AdjustLocation_Single lays it out, the skill score panel needs ShowScore too.
                if (modSystem.examinee.SkillAutoScore && ShowScore)
                {
                    // Reuses the fill-in panel's labels for the skill section. Its content is the
                    // Score.txt text box that AdjustLocation_Single has already made visible in
                    // place of the grid.
                    labFillBlankScore.Text = string.Format(modSystem.myResource.GetString("FORM_ScoreList", "LAB_SkillScore"), modSystem.myConfig.sSkillString, "");
                    labFillBlankQCount.Text = string.Format(modSystem.myResource.GetString("FORM_ScoreList", "LAB_FillBlankQCount"), (modSystem.examData.Skillscores.GetUpperBound(0) + 1).ToString());

                    // Score.txt is read with the system default ANSI code page. A missing or
                    // unreadable file leaves the designer text in place.
                    if (File.Exists(Path.Combine(modSystem.examinee.FileRouteAdd, "Score.txt")))
                    {
                        try
                        {
                            // Encoding.Default is the system ANSI code page. Setting
                            // SelectionStart to 0 keeps the box scrolled to the top.
                            txtAutoScore.Text = File.ReadAllText(Path.Combine(modSystem.examinee.FileRouteAdd, "Score.txt"), Encoding.Default);
                            txtAutoScore.SelectionStart = 0;
                        }
                        catch { }
                    }

                    panelFillBlank.Visible = true;

                    // The skill subtotal is worked out only in this branch, so it is 0.00
                    // otherwise.
                    dSkillScore = modSystem.examData.GetScore_Skill(modSystem.examinee);
                    labSkillSum.Text = string.Format(modSystem.myResource.GetString("FORM_ScoreList", "LAB_SkillSum"), modSystem.myConfig.sSkillString, "") + dSkillScore;
                }
            }

            if (modSystem.mySubject.bHaveFillBlankExam)
            {
                modSystem.myLog.WriteLog("frmScoreList()-Load Score of FillBlankExam");

                labFillBlankScore.Text = string.Format(modSystem.myResource.GetString("FORM_ScoreList", "LAB_FillBlankScore"), modSystem.myConfig.sSkillString, "");
                labFillBlankQCount.Text = string.Format(modSystem.myResource.GetString("FORM_ScoreList", "LAB_FillBlankQCount"), modSystem.examData.ListCSFAPTest.Count.ToString());

                SetDataGridViewCols(dgvFillBlank, ShowSTDAns, ShowScore);
                Add2GridView_FillBlank(dgvFillBlank, ShowSTDAns, ShowScore);
                panelFillBlank.Visible = true;

                dFillBlankScore = modSystem.examData.GetScore_Skill3(modSystem.examinee);
                // The fill-in block runs after the skill block and writes the same labSkillSum and
                // fill-in labels, so if both flags are set its text is what shows.
                labSkillSum.Text = string.Format(modSystem.myResource.GetString("FORM_ScoreList", "LAB_SkillSum"), modSystem.myConfig.sSkillString, "") + dFillBlankScore;
            }


            bool bScoreByRounding = false; //計分時不作四捨五入
            if (Common.GetExamSetting(modSystem.mySubject.ItemClassNo, "ScoreByRounding", "NO") == "YES")
            {
                bScoreByRounding = true;
            }

            // Only the first element of the array returned by GetFinalScore is shown.
            string sFinalScore = modSystem.examData.GetFinalScore(modSystem.examinee.MODEL, dCourseScore, dSkillScore, dFillBlankScore, bScoreByRounding)[0];
            labScoreSum.Text = modSystem.myResource.GetString("FORM_ScoreList", "LAB_ScoreSum") + sFinalScore;
            panelScoreSum.Visible = true;
        }

        /// <summary>
        /// Lays out the non-single panels in the same stacking order from panelCourse.Top. Here
        /// panelSkill, holding the file list, takes the remainder instead of a score summary, and
        /// no total is shown.
        /// </summary>
        private void AdjustLocation(bool ShowScore)
        {
            // Same available height as the single layout. For example, H = 600 with the 0.35/0.35
            // split gives 210, 210 and 180.
            int H = this.Height - 39 - panel1.Height - panel3.Height;
            int pH = 0;

            // Course plus skill is checked first, so a subject with all three flags is laid out by
            // this branch.
            if (modSystem.mySubject.bHaveCourseExam == true && modSystem.mySubject.bHaveSkillExam == true)
            {
                if ((modSystem.examinee.SkillAutoScore == true) && (ShowScore == true))
                {
                    pH = Convert.ToInt32(H * 0.35);
                    panelCourse.Height = pH;

                    panelFillBlank.Top = panelCourse.Top + panelCourse.Height;
                    pH = Convert.ToInt32(H * 0.35);
                    panelFillBlank.Height = pH;

                    panelSkill.Top = panelFillBlank.Top + panelFillBlank.Height;
                    panelSkill.Height = H - panelCourse.Height - panelFillBlank.Height;

                    dgvCourse.Height = panelCourse.Height - dgvCourse.Top - 1;
                    dgvFillBlank.Height = panelFillBlank.Height - dgvFillBlank.Top - 1;
                    txtFileList.Height = panelSkill.Height - txtFileList.Top - 1;
                }
                else
                {
                    pH = Convert.ToInt32(H * 0.75);
                    panelCourse.Height = pH;

                    panelSkill.Top = panelCourse.Top + panelCourse.Height;
                    panelSkill.Height = H - panelCourse.Height;

                    dgvCourse.Height = panelCourse.Height - dgvCourse.Top - 1;
                    txtFileList.Height = panelSkill.Height - txtFileList.Top - 1;
                }
            }
            else if (modSystem.mySubject.bHaveCourseExam == true && modSystem.mySubject.bHaveFillBlankExam == true)
            {
                // The file-list panel gets space here only when the constructor found today's
                // archive for this examinee. Otherwise the course and fill-in panels split H
                // 50/50.
                if (_bHaveUploadFile == true)
                {
                    pH = Convert.ToInt32(H * 0.35);
                    panelCourse.Height = pH;

                    panelFillBlank.Top = panelCourse.Top + panelCourse.Height;
                    pH = Convert.ToInt32(H * 0.35);
                    panelFillBlank.Height = pH;

                    panelSkill.Top = panelFillBlank.Top + panelFillBlank.Height;
                    panelSkill.Height = H - panelCourse.Height - panelFillBlank.Height;

                    dgvCourse.Height = panelCourse.Height - dgvCourse.Top - 1;
                    dgvFillBlank.Height = panelFillBlank.Height - dgvFillBlank.Top - 1;
                    txtFileList.Height = panelSkill.Height - txtFileList.Top - 1;
                }
                else
                {
                    pH = Convert.ToInt32(H * 0.50);
                    panelCourse.Height = pH;

                    panelFillBlank.Top = panelCourse.Top + panelCourse.Height;
                    panelFillBlank.Height = H - panelCourse.Height;

                    dgvCourse.Height = panelCourse.Height - dgvCourse.Top - 1;
                    dgvFillBlank.Height = panelFillBlank.Height - dgvFillBlank.Top - 1;
                }
            }
            else if (modSystem.mySubject.bHaveCourseExam == true)
            {
                // Course-only subjects give the whole height to the course grid.
                panelCourse.Height = H;
                dgvCourse.Height = panelCourse.Height - dgvCourse.Top - 1;
            }
            else if (modSystem.mySubject.bHaveSkillExam == true)
            {
                // Auto-scored skill with ShowScore puts the skill grid (dgvFillBlank) above the
                // file list and splits H evenly. Otherwise the file list fills it all.
                if ((modSystem.examinee.SkillAutoScore == true) && (ShowScore == true))
                {
                    // 只有檢定科且有計分
                    pH = Convert.ToInt32(H * 0.50);
                    panelFillBlank.Height = pH;
                    panelFillBlank.Top = panelCourse.Top;

                    panelSkill.Top = panelFillBlank.Top + panelFillBlank.Height;
                    panelSkill.Height = H - panelFillBlank.Height;

                    dgvFillBlank.Height = panelFillBlank.Height - dgvFillBlank.Top - 1;
                    txtFileList.Height = panelSkill.Height - txtFileList.Top - 1;
                }
                else
                {
                    // 只有檢定科
                    panelSkill.Top = panelCourse.Top;
                    panelSkill.Height = H;

                    txtFileList.Height = panelSkill.Height - txtFileList.Top - 1;
                }
            }
            else if (modSystem.mySubject.bHaveFillBlankExam == true)
            {
                // Fill-in-only subjects show the file list below a 75% grid only when the archive
                // exists.
                if (_bHaveUploadFile == true)
                {
                    // 只有操作題
                    pH = Convert.ToInt32(H * 0.75);
                    panelFillBlank.Height = pH;
                    panelFillBlank.Top = panelCourse.Top;

                    panelSkill.Top = panelFillBlank.Top + panelFillBlank.Height;
                    panelSkill.Height = H - panelFillBlank.Height;

                    dgvFillBlank.Height = panelFillBlank.Height - dgvFillBlank.Top - 1;
                    txtFileList.Height = panelSkill.Height - txtFileList.Top - 1;
                }
                else
                {
                    // 只有操作題
                    panelFillBlank.Top = panelCourse.Top;
                    panelFillBlank.Height = H;
                    dgvFillBlank.Height = panelFillBlank.Height - dgvFillBlank.Top - 1;
                }
            }
        }

        /// <summary>
        /// Fills the non-single panels. It shows answers and optional scores in the grids, plus a
        /// file list for skill exams and, when the archive exists, for fill-in exams. No subtotals
        /// are computed.
        /// </summary>
        private void LoadScore(bool ShowSTDAns, bool ShowScore)
        {
            if (modSystem.mySubject.bHaveCourseExam)
            {
                modSystem.myLog.WriteLog("frmScoreList()-Load Score of CourseExam");

                labCourseScore.Text = string.Format(modSystem.myResource.GetString("FORM_ScoreList", "LAB_CourseScore"), modSystem.myConfig.sCourseString, "");
                labCourseQCount.Text = string.Format(modSystem.myResource.GetString("FORM_ScoreList", "LAB_CourseQCount"), modSystem.examData.ListCSFSELTest.Count.ToString(),
                    modSystem.examData.ListCSFSELTest.Where(x => x.ExamineeAnswer != "").Count(), modSystem.examData.ListCSFSELTest.Where(x => x.ExamineeAnswer == "").Count());

                SetDataGridViewCols(dgvCourse, ShowSTDAns, ShowScore);
                Add2GridView_Course(dgvCourse, ShowSTDAns, ShowScore);
                panelCourse.Visible = true;
            }

            if (modSystem.mySubject.bHaveSkillExam)
            {
                modSystem.myLog.WriteLog("frmScoreList()-Load Score of SkillExam");

                labSkillScore.Text = string.Format(modSystem.myResource.GetString("FORM_ScoreList", "LAB_SkillScore"), modSystem.myConfig.sSkillString, "");
                if (modSystem.examinee.SkillAutoScore && ShowScore)
                {
                    labFillBlankScore.Text = string.Format(modSystem.myResource.GetString("FORM_ScoreList", "LAB_SkillScore"), modSystem.myConfig.sSkillString, "");
                    labFillBlankQCount.Text = string.Format(modSystem.myResource.GetString("FORM_ScoreList", "LAB_FillBlankQCount"), (modSystem.examData.Skillscores.GetUpperBound(0) + 1).ToString());

                    // The auto-scored skill section borrows dgvFillBlank with a two-column layout.
                    // If the fill-in flag is also set, the later block rebuilds that grid's
                    // columns and adds the fill-in rows.
                    SetDataGridViewCols_Skill(dgvFillBlank);
                    Add2GridView_Skill(dgvFillBlank);

                    panelFillBlank.Visible = true;
                }

                // The list always starts with the title line, so it is never empty even when
                // scanning is skipped or fails.
                StringBuilder sbFileList = new StringBuilder();

                sbFileList.AppendLine(modSystem.myResource.GetString("FORM_ScoreList", "LAB_FileListTitle"));
                try
                {
                    if (!_bHaveError)
                    {
                        DirectoryInfo Infos = new DirectoryInfo(modSystem.examinee.FileRouteAdd);
                        // Only the direct subfolders of FileRouteAdd get a line. Files directly in
                        // that folder are not listed.
                        foreach (DirectoryInfo Info in Infos.GetDirectories())
                        {
                            // Each count includes files in nested subfolders because of
                            // SearchOption.AllDirectories.
                            sbFileList.AppendLine(string.Format(modSystem.myResource.GetString("FORM_ScoreList", "LAB_FileList"), Info.Name, Info.GetFiles("*.*", SearchOption.AllDirectories).Length.ToString()));
                        }
                    }
                }
                catch { }
                // Any error while scanning is swallowed, so the box shows the lines built before
                // the failure. Setting SelectionStart to 0 keeps the view at the top.
                txtFileList.Text = sbFileList.ToString();
                txtFileList.SelectionStart = 0;
                sbFileList.Clear();

                panelSkill.Visible = true;
            }

            if (modSystem.mySubject.bHaveFillBlankExam)
            {
                modSystem.myLog.WriteLog("frmScoreList()-Load Score of FillBlankExam");

                labFillBlankScore.Text = string.Format(modSystem.myResource.GetString("FORM_ScoreList", "LAB_FillBlankScore"), modSystem.myConfig.sSkillString, "");
                labFillBlankQCount.Text = string.Format(modSystem.myResource.GetString("FORM_ScoreList", "LAB_FillBlankQCount"), modSystem.examData.ListCSFAPTest.Count.ToString());

                SetDataGridViewCols(dgvFillBlank, ShowSTDAns, ShowScore);
                Add2GridView_FillBlank(dgvFillBlank, ShowSTDAns, ShowScore);
                panelFillBlank.Visible = true;

                // The same file-list building as the skill block, run for fill-in exams only when
                // the constructor found today's archive. It also gives the skill header its label.
                if (_bHaveUploadFile == true)
                {
                    modSystem.myLog.WriteLog("frmScoreList()-Load UploadFiles of FillBlankExam");

                    labSkillScore.Text = string.Format(modSystem.myResource.GetString("FORM_ScoreList", "LAB_SkillScore"), modSystem.myConfig.sSkillString, "");

                    StringBuilder sbFileList = new StringBuilder();

                    sbFileList.AppendLine(modSystem.myResource.GetString("FORM_ScoreList", "LAB_FileListTitle"));
                    try
                    {
                        if (!_bHaveError)
                        {
                            DirectoryInfo Infos = new DirectoryInfo(modSystem.examinee.FileRouteAdd);
                            foreach (DirectoryInfo Info in Infos.GetDirectories())
                            {
                                sbFileList.AppendLine(string.Format(modSystem.myResource.GetString("FORM_ScoreList", "LAB_FileList"), Info.Name, Info.GetFiles("*.*", SearchOption.AllDirectories).Length.ToString()));

                            }
                        }
                    }
                    catch { }
                    txtFileList.Text = sbFileList.ToString();
                    txtFileList.SelectionStart = 0;
                    sbFileList.Clear();

                    panelSkill.Visible = true;
                }
            }
        }

        /// <summary>
        /// Turns each character into the one 16 code points higher. For example, "13" becomes "AC"
        /// because '1' (49) maps to 'A' (65) and '3' (51) maps to 'C' (67). Null or empty input
        /// returns "".
        /// </summary>
        private string AnswersToString(string sInput)
        {
            string strReturn = "";
            if ((sInput ?? "") != "")
            {
                foreach (char c in sInput.ToCharArray())
                {
                    strReturn += Convert.ToString((Char)(c + 16));
                }
            }
            return strReturn;
        }

        /// <summary>
        /// When the read-only score text box gets focus, focus is sent on to its panel.
        /// </summary>
        private void txtAutoScore_Enter(object sender, EventArgs e)
        {
            panelFillBlank.Focus();
        }

        /// <summary>
        /// Does the same for the read-only file list, sending focus to panelSkill.
        /// </summary>
        private void txtFileList_Enter(object sender, EventArgs e)
        {
            panelSkill.Focus();
        }
    }
}
