/*
 * Builds one label and one text box per fill-in item when the form is created, and counts down the
 * skill time once a second after the form is shown. Typing writes straight into the item's
 * ExamineeAnswer. Leaving a box rewrites the whole DAT file. Finish is the only way out: it runs
 * on a confirmed hand-in or when the count reaches zero. It stops the timer, saves the answers,
 * records the seconds used in SPENDTIME, and closes with OK.
 */
using System;
using System.Windows.Forms;
using DORTAVEL.Model;

namespace DORTAVEL
{
    /// <summary>
    /// The fill-in exam: one answer box for each fill-in item of examData.ListCSFAPTest, within the
    /// skill time (SKILLTIME minutes less the seconds already spent). Each answer is kept in the
    /// item's ExamineeAnswer, where DoFillBlankScoring reads it, and saved to the fill-in DAT file as
    /// it is left. Hand in, or the end of the time, closes the form with OK.
    /// </summary>
    public class frmFillBlankExam : baseForm
    {
        private readonly SystemResource oSource = modSystem.myResource;
        private int mLeftSec;
        private bool bCloseSystem = false;

        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Timer timerExam;
        private System.Windows.Forms.Panel panelItems;
        private System.Windows.Forms.Label labTime;
        private System.Windows.Forms.Button btnFinish;

        public frmFillBlankExam()
        {
            InitializeComponent();
            // The seconds still left after a repeat login. For example, SKILLTIME 30 and SPENDTIME
            // 125 give 1800 - 125 = 1675 seconds, shown as 27:55.
            mLeftSec = modSystem.examinee.SKILLTIME * 60 - modSystem.examinee.SPENDTIME;

            // The rows are stacked 32 pixels apart from the top of the scrolling panel, in the
            // order of ListCSFAPTest.
            int iTop = 10;
            foreach (CSFAPTest item in modSystem.examData.ListCSFAPTest)
            {
                Label labItem = new Label();
                labItem.Text = string.Format(oSource.GetString("FORM_FillBlankExam", "LAB_Item"), item.ApNo);
                labItem.Left = 20;
                labItem.Top = iTop + 3;
                labItem.Width = 100;
                panelItems.Controls.Add(labItem);
                TextBox txtAnswer = new TextBox();
                txtAnswer.Name = "txtAnswer" + item.ApNo;
                txtAnswer.Text = item.ExamineeAnswer;
                // The Tag ties each box to its item, so both handlers below can serve every box.
                txtAnswer.Tag = item;
                txtAnswer.Left = 130;
                txtAnswer.Top = iTop;
                txtAnswer.Width = 460;
                txtAnswer.TextChanged += new System.EventHandler(this.txtAnswer_TextChanged);
                // Saving on leave means a crash loses at most the box being typed in.
                txtAnswer.Leave += new System.EventHandler(this.txtAnswer_Leave);
                panelItems.Controls.Add(txtAnswer);
                iTop += 32;
            }
            btnFinish.Text = oSource.GetString("FORM_FillBlankExam", "BTN_Finish");

            ShowTime();
        }

        private void txtAnswer_TextChanged(object sender, EventArgs e)
        {
            ((CSFAPTest)((TextBox)sender).Tag).ExamineeAnswer = ((TextBox)sender).Text;
        }

        private void txtAnswer_Leave(object sender, EventArgs e)
        {
            SaveAnswers();
        }

        private void frmFillBlankExam_Shown(object sender, EventArgs e)
        {
            // The countdown starts only once the form is visible, so time spent building the form
            // is not charged.
            timerExam.Start();
        }

        private void frmFillBlankExam_FormClosed(object sender, FormClosedEventArgs e)
        {
            timerExam.Dispose();
        }

        private void ShowTime()
        {
            // Clamped so the caption never shows a negative time.
            int mSec = Math.Max(mLeftSec, 0);
            Text = string.Format(oSource.GetString("FORM_FillBlankExam", "FRM_TEXT"), modSystem.myConfig.sSkillString, (mSec / 60).ToString("00") + ":" + (mSec % 60).ToString("00"));
            labTime.Text = Text;
        }

        /// <summary>Saves the answers to the fill-in DAT file, where a repeat login reads them back.</summary>
        private void SaveAnswers()
        {
            modSystem.examData.WriteDATData(modSystem.examData.ListCSFAPTest, modSystem.examData.DATFileNameSkill);
        }

        private void Finish()
        {
            timerExam.Stop();
            SaveAnswers();
            // Seconds used, capped at the full time. For example, 1000 seconds left of 1800 gives
            // 800; a timeout gives 1800.
            modSystem.examinee.SPENDTIME = modSystem.examinee.SKILLTIME * 60 - Math.Max(mLeftSec, 0);
            modSystem.myLog.WriteLog("frmFillBlankExam: hand in, SPENDTIME = " + modSystem.examinee.SPENDTIME);
            DialogResult = DialogResult.OK;
            // bCloseSystem must be true before the close runs: a Close() from code also reports
            // UserClosing, and the FormClosing handler would cancel it.
            bCloseSystem = true;
            Close();
        }

        private void timerExam_Tick(object sender, EventArgs e)
        {
            mLeftSec--;
            ShowTime();
            // Finish stops the timer, so this runs once. A start at zero or below hands in on the
            // first tick.
            if (mLeftSec <= 0)
                Finish();
        }

        private void btnFinish_Click(object sender, EventArgs e)
        {
            if (MessageBox.Show(oSource.GetString("FORM_FillBlankExam", "MSG_Finish"), oSource.GetString("General", "MSG_Title"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                Finish();
        }

        /// <summary>Only hand in or the end of the time closes the exam; a user's close is refused.</summary>
        private void frmFillBlankExam_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (!bCloseSystem && e.CloseReason == CloseReason.UserClosing)
                e.Cancel = true;
        }

        /// <summary>
        /// 清除任何使用中的資源。
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form 設計工具產生的程式碼
        /// <summary>
        /// 此為設計工具支援所需的方法 - 請勿使用程式碼編輯器修改這個方法的內容。
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.timerExam = new System.Windows.Forms.Timer(this.components);
            this.panelItems = new System.Windows.Forms.Panel();
            this.labTime = new System.Windows.Forms.Label();
            this.btnFinish = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // timerExam
            // 
            this.timerExam.Interval = 1000;
            this.timerExam.Tick += new System.EventHandler(this.timerExam_Tick);
            // 
            // panelItems
            // 
            this.panelItems.AutoScroll = true;
            this.panelItems.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelItems.Name = "panelItems";
            this.panelItems.TabIndex = 0;
            // 
            // labTime
            // 
            this.labTime.Dock = System.Windows.Forms.DockStyle.Top;
            this.labTime.Name = "labTime";
            this.labTime.Size = new System.Drawing.Size(640, 30);
            this.labTime.TabIndex = 1;
            this.labTime.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // btnFinish
            // 
            this.btnFinish.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.btnFinish.Name = "btnFinish";
            this.btnFinish.Size = new System.Drawing.Size(640, 36);
            this.btnFinish.TabIndex = 2;
            this.btnFinish.Click += new System.EventHandler(this.btnFinish_Click);
            // 
            // frmFillBlankExam
            // 
            this.ClientSize = new System.Drawing.Size(640, 480);
            this.Controls.Add(this.panelItems);
            this.Controls.Add(this.labTime);
            this.Controls.Add(this.btnFinish);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmFillBlankExam";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmFillBlankExam_FormClosing);
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.frmFillBlankExam_FormClosed);
            this.Shown += new System.EventHandler(this.frmFillBlankExam_Shown);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
