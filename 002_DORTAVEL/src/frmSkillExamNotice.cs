using System;
using System.Drawing;
using System.Windows.Forms;

namespace DORTAVEL
{
    /// <summary>
    /// The modal "time is up" notice at the end of the skill exam. It closes when the examinee
    /// presses OK, or by itself after the notice time (SystemConfig.sSKillNoticeTime seconds).
    /// </summary>
    public class frmSkillExamNotice : baseForm
    {
        private readonly Timer timerClose = new Timer();
        private readonly Label labMessage;
        private int mLeftSec;

        public frmSkillExamNotice()
        {
            SystemResource oSource = modSystem.myResource;
            Text = string.Format(oSource.GetString("FORM_SkillExam", "FRM_TEXT"), modSystem.myConfig.sSkillString);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            ControlBox = false;
            TopMost = true;
            ClientSize = new Size(420, 150);
            labMessage = new Label { Left = 20, Top = 20, Width = 380, Height = 70, Font = new Font(Font.FontFamily, 12f) };
            Button btnOK = new Button { Text = oSource.GetString("FORM_SkillExamNotice", "BTN_OK"), Left = 160, Top = 105, Width = 100, DialogResult = DialogResult.OK };
            Controls.Add(labMessage);
            Controls.Add(btnOK);
            AcceptButton = btnOK;

            int.TryParse(modSystem.myConfig.sSKillNoticeTime, out mLeftSec);
            ShowMessage();
            timerClose.Interval = 1000;
            timerClose.Tick += timerClose_Tick;
            Shown += (s, e) => timerClose.Start();
            FormClosed += (s, e) => timerClose.Dispose();
        }

        private void ShowMessage()
        {
            labMessage.Text = string.Format(modSystem.myResource.GetString("FORM_SkillExamNotice", "MSG_TimeUp"), modSystem.myConfig.sSkillString, mLeftSec);
        }

        private void timerClose_Tick(object sender, EventArgs e)
        {
            mLeftSec--;
            ShowMessage();
            if (mLeftSec <= 0)
            {
                timerClose.Stop();
                DialogResult = DialogResult.OK;
            }
        }
    }
}
