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
        private readonly TextBox txtPage = new TextBox { Dock = DockStyle.Fill, Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Vertical };

        public frmScoreOnline(string sURL)
        {
            sPageURL = sURL;
            Text = modSystem.myResource.GetString("FORM_SkillExam", "BTN_CodeJudge");
            StartPosition = FormStartPosition.CenterScreen;
            Width = 800;
            Height = 600;
            Controls.Add(txtPage);
            Shown += (s, e) => ShowPage();
        }

        /// <summary>Loads the page and shows its text.</summary>
        private void ShowPage()
        {
            try
            {
                using (WebClient client = new WebClient { Encoding = Encoding.UTF8 })
                {
                    string sHtml = client.DownloadString(sPageURL);
                    string sText = Regex.Replace(Regex.Replace(sHtml, @"<(br|/p|/h\d|/tr|/li|/div)\s*/?>", Environment.NewLine, RegexOptions.IgnoreCase), "<[^>]*>", "");
                    txtPage.Text = WebUtility.HtmlDecode(sText).Trim();
                }
            }
            catch (Exception ex)
            {
                modSystem.myLog.WriteLog("frmScoreOnline: fail to open the page : " + ex.Message);
                txtPage.Text = ex.Message;
            }
        }
    }
}
