/*
 * Downloads the page once when the form is shown and reduces it to plain text. Line-ending tags
 * become newlines, then every tag is removed and entities are decoded. A download failure is
 * logged and its message is shown in the box instead.
 */
using System;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace DORTAVEL
{
    /// <summary>The online code judge's page for the examinee, in a window of its own beside the skill exam toolbar.</summary>
    public class frmScoreOnline : baseForm
    {
        private readonly string sPageURL;

        private System.Windows.Forms.TextBox txtPage;

        public frmScoreOnline(string sURL)
        {
            InitializeComponent();
            sPageURL = sURL;
            Text = modSystem.myResource.GetString("FORM_SkillExam", "BTN_CodeJudge");
        }

        /// <summary>Loads the page and shows its text.</summary>
        private void frmScoreOnline_Shown(object sender, EventArgs e)
        {
            try
            {
                using (WebClient client = new WebClient { Encoding = Encoding.UTF8 })
                {
                    string sHtml = client.DownloadString(sPageURL);
                    // For example, "<p>A</p>B<br/>C" becomes "A", "B" and "C" on separate lines.
                    string sText = Regex.Replace(Regex.Replace(sHtml, @"<(br|/p|/h\d|/tr|/li|/div)\s*/?>", Environment.NewLine, RegexOptions.IgnoreCase), "<[^>]*>", "");
                    // Entities are decoded after the tags are stripped, so an encoded "&lt;b&gt;"
                    // is shown as text rather than removed as a tag.
                    txtPage.Text = WebUtility.HtmlDecode(sText).Trim();
                }
            }
            catch (Exception ex)
            {
                modSystem.myLog.WriteLog("frmScoreOnline: fail to open the page : " + ex.Message);
                txtPage.Text = ex.Message;
            }
        }

        #region Windows Form 設計工具產生的程式碼
        /// <summary>
        /// 此為設計工具支援所需的方法 - 請勿使用程式碼編輯器修改這個方法的內容。
        /// </summary>
        private void InitializeComponent()
        {
            this.txtPage = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // txtPage
            // 
            this.txtPage.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtPage.Multiline = true;
            this.txtPage.Name = "txtPage";
            this.txtPage.ReadOnly = true;
            this.txtPage.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtPage.TabIndex = 0;
            // 
            // frmScoreOnline
            // 
            this.Size = new System.Drawing.Size(800, 600);
            this.Controls.Add(this.txtPage);
            this.Name = "frmScoreOnline";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Shown += new System.EventHandler(this.frmScoreOnline_Shown);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
    }
}
