/*
 * The countdown is read from the configured notice time when the form is created. It starts when
 * the form is shown and ticks once a second, redrawing the message. At zero it sets DialogResult,
 * and baseForm closes the modal form. With ControlBox off, OK or the timer are the only ways out.
 */
using System;
using System.Windows.Forms;

namespace DORTAVEL
{
    /// <summary>
    /// The modal "time is up" notice at the end of the skill exam. It closes when the examinee
    /// presses OK, or by itself after the notice time (SystemConfig.sSKillNoticeTime seconds).
    /// </summary>
    public class frmSkillExamNotice : baseForm
    {
        private int mLeftSec;

        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Timer timerClose;
        private System.Windows.Forms.Label labMessage;
        private System.Windows.Forms.Button btnOK;

        public frmSkillExamNotice()
        {
            InitializeComponent();
            SystemResource oSource = modSystem.myResource;
            Text = string.Format(oSource.GetString("FORM_SkillExamNotice", "FRM_TEXT"), modSystem.myConfig.sSkillString);
            btnOK.Text = oSource.GetString("FORM_SkillExamNotice", "BTN_OK");

            // A notice time that does not parse leaves 0, so the first tick closes the form after
            // about one second.
            int.TryParse(modSystem.myConfig.sSKillNoticeTime, out mLeftSec);
            ShowMessage();
        }

        private void frmSkillExamNotice_Shown(object sender, EventArgs e)
        {
            timerClose.Start();
        }

        private void frmSkillExamNotice_FormClosed(object sender, FormClosedEventArgs e)
        {
            timerClose.Dispose();
        }

        private void ShowMessage()
        {
            labMessage.Text = string.Format(modSystem.myResource.GetString("FORM_SkillExamNotice", "MSG_TimeUp"), modSystem.myConfig.sSkillString, mLeftSec);
        }

        private void timerClose_Tick(object sender, EventArgs e)
        {
            mLeftSec--;
            ShowMessage();
            // For example, a notice time of 5 shows 5, then 4 to 0, and closes after about 5
            // seconds.
            if (mLeftSec <= 0)
            {
                // Stopped first, so no further tick arrives while baseForm's deferred close is
                // pending.
                timerClose.Stop();
                DialogResult = DialogResult.OK;
            }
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
            this.timerClose = new System.Windows.Forms.Timer(this.components);
            this.labMessage = new System.Windows.Forms.Label();
            this.btnOK = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // timerClose
            // 
            this.timerClose.Interval = 1000;
            this.timerClose.Tick += new System.EventHandler(this.timerClose_Tick);
            // 
            // labMessage
            // 
            this.labMessage.Font = new System.Drawing.Font(this.Font.FontFamily, 12F);
            this.labMessage.Location = new System.Drawing.Point(20, 20);
            this.labMessage.Name = "labMessage";
            this.labMessage.Size = new System.Drawing.Size(380, 70);
            this.labMessage.TabIndex = 0;
            // 
            // btnOK
            // 
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.Location = new System.Drawing.Point(160, 105);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(100, 23);
            this.btnOK.TabIndex = 1;
            // 
            // frmSkillExamNotice
            // 
            this.AcceptButton = this.btnOK;
            this.ClientSize = new System.Drawing.Size(420, 150);
            this.ControlBox = false;
            this.Controls.Add(this.labMessage);
            this.Controls.Add(this.btnOK);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "frmSkillExamNotice";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.TopMost = true;
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.frmSkillExamNotice_FormClosed);
            this.Shown += new System.EventHandler(this.frmSkillExamNotice_Shown);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
