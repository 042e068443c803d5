using System;
using System.Drawing;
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
        private readonly Timer timerExam = new Timer { Interval = 1000 };
        private readonly Label labTime = new Label { Dock = DockStyle.Top, Height = 30, TextAlign = ContentAlignment.MiddleCenter };
        private int mLeftSec;
        private bool bCloseSystem = false;

        public frmFillBlankExam()
        {
            StartPosition = FormStartPosition.CenterScreen;
            ClientSize = new Size(640, 480);
            MinimizeBox = false;
            MaximizeBox = false;
            mLeftSec = modSystem.examinee.SKILLTIME * 60 - modSystem.examinee.SPENDTIME;

            Panel panelItems = new Panel { Dock = DockStyle.Fill, AutoScroll = true };
            int iTop = 10;
            foreach (CSFAPTest item in modSystem.examData.ListCSFAPTest)
            {
                panelItems.Controls.Add(new Label { Text = string.Format(oSource.GetString("FORM_FillBlankExam", "LAB_Item"), item.ApNo), Left = 20, Top = iTop + 3, Width = 100 });
                TextBox txtAnswer = new TextBox { Name = "txtAnswer" + item.ApNo, Text = item.ExamineeAnswer, Tag = item, Left = 130, Top = iTop, Width = 460 };
                txtAnswer.TextChanged += (s, e) => ((CSFAPTest)((TextBox)s).Tag).ExamineeAnswer = ((TextBox)s).Text;
                txtAnswer.Leave += (s, e) => SaveAnswers();
                panelItems.Controls.Add(txtAnswer);
                iTop += 32;
            }
            Button btnFinish = new Button { Name = "btnFinish", Text = oSource.GetString("FORM_FillBlankExam", "BTN_Finish"), Dock = DockStyle.Bottom, Height = 36 };
            btnFinish.Click += btnFinish_Click;
            Controls.Add(panelItems);
            Controls.Add(labTime);
            Controls.Add(btnFinish);

            ShowTime();
            timerExam.Tick += timerExam_Tick;
            Shown += (s, e) => timerExam.Start();
            FormClosing += frmFillBlankExam_FormClosing;
            FormClosed += (s, e) => timerExam.Dispose();
        }

        private void ShowTime()
        {
            int mSec = Math.Max(mLeftSec, 0);
            Text = string.Format(oSource.GetString("FORM_FillBlankExam", "FRM_TEXT"), modSystem.myConfig.sSkillString, (mSec / 60).ToString("00") + ":" + (mSec % 60).ToString("00"));
            labTime.Text = Text;
        }

        /// <summary>Saves the answers to the fill-in DAT file, where a repeat login reads them back.</summary>
        private void SaveAnswers()
        {
            modSystem.examData.WriteDATData(modSystem.examData.ListCSFAPTest, modSystem.examData.DATFileNameSKill);
        }

        private void Finish()
        {
            timerExam.Stop();
            SaveAnswers();
            modSystem.examinee.SPENDTIME = modSystem.examinee.SKILLTIME * 60 - Math.Max(mLeftSec, 0);
            modSystem.myLog.WriteLog("frmFillBlankExam: hand in, SPENDTIME = " + modSystem.examinee.SPENDTIME);
            DialogResult = DialogResult.OK;
            bCloseSystem = true;
            Close();
        }

        private void timerExam_Tick(object sender, EventArgs e)
        {
            mLeftSec--;
            ShowTime();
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
    }
}
