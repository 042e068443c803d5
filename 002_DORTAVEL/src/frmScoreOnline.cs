using System;
using System.Windows.Forms;

namespace DORTAVEL
{
    /// <summary>The online code judge's page, in a window of its own beside the skill exam toolbar.</summary>
    public class frmScoreOnline : baseForm
    {
        public frmScoreOnline(string sURL)
        {
            Text = modSystem.myResource.GetString("FORM_SkillExam", "BTN_CodeJudge");
            StartPosition = FormStartPosition.CenterScreen;
            Width = 1000;
            Height = 700;
            WebBrowser oBrowser = new WebBrowser { Dock = DockStyle.Fill, ScriptErrorsSuppressed = true };
            Controls.Add(oBrowser);
            oBrowser.Navigate(sURL);
        }
    }
}
