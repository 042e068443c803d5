using System;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using DortaVelCommon;
using DORTAVEL;
using Xunit;
using static CsTests.ClientDomain;

namespace CsTests
{
    public class LoginSettingsTests : IClassFixture<ServerFixture>
    {
        readonly ServerFixture fx;

        public LoginSettingsTests(ServerFixture fixture) { fx = fixture; }

        [Fact]
        public void EachLoginResultShowsItsMessage() => Run(LoginResults);

        static void LoginResults()
        {
            PrepareIni();
            frmSplash.Initialize();
            SystemResource r = modSystem.myResource;
            var cases = new[]
            {
                ("F123456789", r.GetString("FORM_Login", "MSG_Failure"), false),
                ("Z000000000", r.GetString("FORM_Login", "MSG_NotExist"), false),
                ("C123456789", r.GetString("FORM_Login", "MSG_LoginTwice"), true),
                ("D123456789", r.GetString("FORM_Login", "MSG_LoginTwiceOnOtherPC"), true),
                ("E123456789", r.GetString("FORM_Login", "MSG_LoginSystemError"), true),
            };
            LogIn("C123456789");
            foreach (var (id, message, supervisor) in cases)
            {
                modSystem.mLoginResult = 0;
                var login = new frmLogin();
                login.Show();
                Field<TextBox>(login, "txtLoginID").Text = id;
                Handler(login, "btnOK_Click");
                Assert.Equal(message, Field<TextBox>(login, "txtWarning").Text);
                Assert.Equal(supervisor, Field<TextBox>(login, "txtExamWorkerPWD").Visible);
                Assert.Equal(id == "D123456789" ? (int)Constant.LoginResult.ExamNoReset : 0, modSystem.mLoginResult);
                if (supervisor)
                {
                    Assert.Equal("W001", Field<TextBox>(login, "txtExamWorker").Text);
                    Field<TextBox>(login, "txtExamWorkerPWD").Text = "1234";
                    Handler(login, "btnOK_Click");
                    Assert.Equal(DialogResult.OK, login.DialogResult);
                }
                login.Dispose();
            }

            var single = new frmLogin();
            Assert.Equal(r.GetString("FORM_Login", "LAB_LoginID"), Field<Label>(single, "labLoginID").Text);
            PrepareIni("ExamClient/TestVersion=2");
            frmSplash.Initialize();
            single = new frmLogin();
            Assert.Equal(r.GetString("FORM_Login", "LAB_LoginSingle"), Field<Label>(single, "labLoginID").Text);
            Field<TextBox>(single, "txtLoginID").Text = "A123456789";
            Handler(single, "btnOK_Click");
            Assert.Equal(DialogResult.OK, single.DialogResult);
        }

        [Fact]
        public void SavedSettingsReachTheIniTheProxyAndTheService() => Run(SaveSettings);

        static void SaveSettings()
        {
            string app = AppDomain.CurrentDomain.BaseDirectory;
            Environment.CurrentDirectory = app;
            // DortaVelService as installed where the shipped settings say, run by the service control stand-in.
            Directory.CreateDirectory("/opt/CSF/DortaVelService");
            foreach (string f in new[] { "DortaVelService.exe", "DortaVelService.exe.config" })
                File.Copy(app + f, "/opt/CSF/DortaVelService/" + f, true);
            File.Delete(app + "PAC.dat");
            PrepareIni();
            frmSplash.Initialize();
            string image = Path.Combine(Path.GetTempPath(), "school.png");
            File.Copy(app + "BMP/CSF.jpg", image, true);

            var config = new frmConfig((int)myEnumerator.ConfigFormStartPage.Normal);
            config.Show();
            Field<TextBox>(config, "txtPort").Text = "18083";
            Field<TextBox>(config, "txtSpecifiedBackgrond").Text = image;
            Handler(config, "btnOK_Click");

            string ini = Path.GetTempFileName();
            File.WriteAllText(ini, Common.StringDecrypt(File.ReadAllText(app + "DortaVel.ini")));
            Assert.Equal("18083", Common.GetExamSetting("ExamClient", "LocalPort", "", ini));
            Assert.Equal(ServerFixture.Url, Common.GetExamSetting("WebAPI", "MainURL", "", ini));
            Assert.True(File.Exists(app + "BMP/UserDefined/school.png"));
            Assert.Equal(app + "BMP\\UserDefined\\school.png", modSystem.myConfig.sBackgroundImageFile);
            Assert.Contains("\"@@127.0.0.1\",", Common.StringDecrypt(File.ReadAllText(app + "PAC.dat")));
            Assert.False(File.Exists(app + "PAC.txt"));
            string service = File.ReadAllText("/opt/CSF/DortaVelService/DortaVelService.exe.config");
            Assert.Contains("value=\"" + app + "\"", service);
            Assert.Contains("value=\"18083\"", service);
            Assert.True(WSFunctions.IsServiceRunning("DortaVelService"));
            WSFunctions.StopService("DortaVelService");
            Assert.False(WSFunctions.IsServiceRunning("DortaVelService"));
            File.Delete(app + "BMP/UserDefined/school.png");
        }

        [Fact]
        public void TheEnvironmentCheckRunsAtStartUpAndItsLogIsUploaded()
        {
            Run(EnvironmentCheck);
            string log = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, DateTime.Now.ToString("yyyyMMdd") + "_" + Environment.MachineName + "_Environ.log"));
            Assert.StartsWith("\uFEFF[HardINFO]", log);
            Assert.Equal(log, File.ReadAllText(Path.Combine(fx.Store, "uploadchecklog", Environment.MachineName + "_127.0.0.1.log")));
            Assert.Equal(log, File.ReadAllText(Path.Combine(fx.Store, "uploadchecklog", Environment.MachineName + "_127.0.0.1.log")));
        }

        static void EnvironmentCheck()
        {
            string app = AppDomain.CurrentDomain.BaseDirectory;
            string log = app + DateTime.Now.ToString("yyyyMMdd") + "_" + Environment.MachineName + "_Environ.log";
            File.Delete(log);
            var service = new DortaVelService(app, 18084);
            service.Start();
            try
            {
                PrepareIni("ExamClient/CheckEnvironment=YES", "ExamClient/LocalPort=18084");
                frmSplash.Initialize();
                Assert.True(File.Exists(log));
                modSystem.examFlow.UploadCheckLog(modSystem.myConfig.sUploadCheckLog, modSystem.myConfig.sLocalIP, modSystem.myConfig.sLocalPort, modSystem.myConfig.sVersionNo);
                modSystem.examFlow.UploadCheckLogAsync(modSystem.myConfig.sServerURL + "/api/FileAccess/UploadCheckLogAsync", modSystem.myConfig.sLocalIP, modSystem.myConfig.sLocalPort, modSystem.myConfig.sVersionNo);
            }
            finally
            {
                service.Stop();
            }
        }
    }
}
