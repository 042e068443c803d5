/*
 * The texts come from the resource at construction. OK compares the typed text with the expected
 * password by exact, case-sensitive match. A match sets DialogResult, which closes the modal form
 * once the handler returns. A mismatch shows a message and selects the text for retyping. Cancel
 * closes through its button's DialogResult.
 */
using System;
using System.Windows.Forms;

namespace DORTAVEL
{
    /// <summary>Asks for the supervisor password; OK only when it is the expected one.</summary>
    public class frmInputDialog : baseForm
    {
        private readonly string sExpected;

        private System.Windows.Forms.Label labPassword;
        private System.Windows.Forms.TextBox txtPassword;
        private System.Windows.Forms.Label labMessage;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;

        public frmInputDialog(string sExpectedPassword)
        {
            InitializeComponent();
            sExpected = sExpectedPassword;
            SystemResource oSource = modSystem.myResource;
            Text = oSource.GetString("General", "MSG_Title");
            labPassword.Text = oSource.GetString("FORM_Login", "LAB_ExamWorkePassword");
            btnOK.Text = oSource.GetString("FORM_Login", "BTN_OK");
            btnCancel.Text = oSource.GetString("FORM_Login", "BTN_Cancel");
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // A null expected password never matches, because the box text is never null.
            if (txtPassword.Text == sExpected)
            {
                DialogResult = DialogResult.OK;
                // The return skips the error message; baseForm closes the form after this handler
                // ends.
                return;
            }
            labMessage.Text = modSystem.myResource.GetString("FORM_Login", "MSG_InputCardPassword");
            txtPassword.SelectAll();
            txtPassword.Focus();
        }

        #region Windows Form 設計工具產生的程式碼
        /// <summary>
        /// 此為設計工具支援所需的方法 - 請勿使用程式碼編輯器修改這個方法的內容。
        /// </summary>
        private void InitializeComponent()
        {
            this.labPassword = new System.Windows.Forms.Label();
            this.txtPassword = new System.Windows.Forms.TextBox();
            this.labMessage = new System.Windows.Forms.Label();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // labPassword
            // 
            this.labPassword.Location = new System.Drawing.Point(12, 12);
            this.labPassword.Name = "labPassword";
            this.labPassword.Size = new System.Drawing.Size(260, 23);
            this.labPassword.TabIndex = 0;
            // 
            // txtPassword
            // 
            this.txtPassword.Location = new System.Drawing.Point(12, 36);
            this.txtPassword.Name = "txtPassword";
            this.txtPassword.PasswordChar = '*';
            this.txtPassword.Size = new System.Drawing.Size(260, 20);
            this.txtPassword.TabIndex = 1;
            // 
            // labMessage
            // 
            this.labMessage.ForeColor = System.Drawing.Color.Red;
            this.labMessage.Location = new System.Drawing.Point(12, 64);
            this.labMessage.Name = "labMessage";
            this.labMessage.Size = new System.Drawing.Size(260, 23);
            this.labMessage.TabIndex = 2;
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(116, 90);
            this.btnOK.Name = "btnOK";
            this.btnOK.TabIndex = 3;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(197, 90);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.TabIndex = 4;
            // 
            // frmInputDialog
            // 
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(284, 124);
            this.Controls.Add(this.labPassword);
            this.Controls.Add(this.txtPassword);
            this.Controls.Add(this.labMessage);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmInputDialog";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
    }
}
