using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace DORTAVEL
{
    /// <summary>
    /// The full-screen background shown while the exam client starts: it loads the settings, the
    /// log, the texts, the exam data and the exam flow, then runs the login and the notice on top
    /// of itself. OK when both were passed; Cancel when either was cancelled.
    /// </summary>
    public class frmSplash : Form
    {
        public frmSplash()
        {
            InitializeComponent();
            Bounds = Screen.PrimaryScreen.Bounds;
        }

        /// <summary>Shows an image file as the background; a missing file leaves the background as it is.</summary>
        private void ShowBackground(string sFile)
        {
            if (!File.Exists(sFile)) return;
            using (FileStream fs = File.OpenRead(sFile))
                BackgroundImage = Image.FromStream(fs);
        }

        /// <summary>
        /// The start-up nothing else does: settings (and with them the log), the environment check
        /// when CheckEnvironment=YES (proExamCheck /getlog writes the Environ.log the login uploads),
        /// texts, exam data and exam flow.
        /// </summary>
        public static void Initialize()
        {
            // SystemConfig also creates modSystem.myLog.
            modSystem.myConfig = new SystemConfig();
            if (modSystem.myConfig.bCheckEnvironment)
            {
                modSystem.myLog.WriteLog("frmSplash: run proExamCheck.exe /getlog");
                modSystem.Cmd(AppDomain.CurrentDomain.BaseDirectory + "proExamCheck.exe", "/getlog", true);
            }
            modSystem.myResource = new SystemResource(modSystem.myConfig.sUILanguage);
            modSystem.examData = new ExamData();
            modSystem.examFlow = new NetworkExam.ExamFlow(modSystem.myLog);
        }

        private void frmSplash_Shown(object sender, EventArgs e)
        {
            Refresh();
            try
            {
                Initialize();
                Text = modSystem.myResource.GetString("APPLICATION", "AppName");
                ShowBackground(modSystem.myConfig.sBackgroundImageFile);
            }
            catch (Exception ex)
            {
                modSystem.myLog.WriteLog("frmSplash: fail to start : " + ex.Message);
                MessageBox.Show(ex.Message, "DORTAVEL", MessageBoxButtons.OK, MessageBoxIcon.Error);
                Environment.Exit(1);
            }

            using (frmLogin oLogin = new frmLogin())
            {
                oLogin.ChangeBackground += ShowBackground;
                if (oLogin.ShowDialog(this) != DialogResult.OK)
                {
                    DialogResult = DialogResult.Cancel;
                    return;
                }
            }
            using (frmNotice oNotice = new frmNotice())
            {
                if (oNotice.ShowDialog(this) != DialogResult.OK)
                {
                    DialogResult = DialogResult.Cancel;
                    return;
                }
            }
            DialogResult = DialogResult.OK;
        }

        #region Windows Form 設計工具產生的程式碼
        /// <summary>
        /// 此為設計工具支援所需的方法 - 請勿使用程式碼編輯器修改這個方法的內容。
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // frmSplash
            // 
            this.BackColor = System.Drawing.Color.White;
            this.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Name = "frmSplash";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Shown += new System.EventHandler(this.frmSplash_Shown);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
