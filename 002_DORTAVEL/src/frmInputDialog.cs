using System;
using System.Windows.Forms;

namespace DORTAVEL
{
    /// <summary>Asks for the supervisor password; OK only when it is the expected one.</summary>
    public class frmInputDialog : baseForm
    {
        private readonly string sExpected;
        private readonly TextBox txtPassword = new TextBox { PasswordChar = '*', Left = 12, Top = 36, Width = 260 };
        private readonly Label labMessage = new Label { Left = 12, Top = 64, Width = 260, ForeColor = System.Drawing.Color.Red };

        public frmInputDialog(string sExpectedPassword)
        {
            sExpected = sExpectedPassword;
            SystemResource oSource = modSystem.myResource;
            Text = oSource.GetString("General", "MSG_Title");
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MaximizeBox = false;
            MinimizeBox = false;
            ClientSize = new System.Drawing.Size(284, 124);
            Button btnOK = new Button { Text = oSource.GetString("FORM_Login", "BTN_OK"), Left = 116, Top = 90 };
            Button btnCancel = new Button { Text = oSource.GetString("FORM_Login", "BTN_Cancel"), Left = 197, Top = 90, DialogResult = DialogResult.Cancel };
            btnOK.Click += btnOK_Click;
            Controls.Add(new Label { Text = oSource.GetString("FORM_Login", "LAB_ExamWorkePassword"), Left = 12, Top = 12, Width = 260 });
            Controls.AddRange(new Control[] { txtPassword, labMessage, btnOK, btnCancel });
            AcceptButton = btnOK;
            CancelButton = btnCancel;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            if (txtPassword.Text == sExpected)
            {
                DialogResult = DialogResult.OK;
                return;
            }
            labMessage.Text = modSystem.myResource.GetString("FORM_Login", "MSG_InputCardPassword");
            txtPassword.SelectAll();
            txtPassword.Focus();
        }
    }
}
