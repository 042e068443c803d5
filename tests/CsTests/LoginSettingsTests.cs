/*
 * Tests the client's login form, its settings and its start-up tasks against the fixture's server,
 * mostly inside the client domain through Run. Each client-side test writes DortaVel.ini with
 * PrepareIni and then reruns frmSplash.Initialize, so the forms see the new settings. Forms are
 * driven by setting private controls and calling their handlers. Outer test methods put
 * server-side state in place before Run and undo it in finally, and they hand values into the
 * domain with Set. Closing down ends its process, so that case runs in a separate process. It is
 * judged by its exit code and by the files and processes it leaves.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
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
            // Starts from the shipped settings, so changes made by earlier tests do not carry
            // over.
            PrepareIni();
            frmSplash.Initialize();
            SystemResource r = modSystem.myResource;
            // Each case gives the ID to log in, the warning expected, and whether the supervisor
            // password box must appear.
            var cases = new[]
            {
                ("F123456789", r.GetString("FORM_Login", "MSG_Failure"), false),
                ("Z000000000", r.GetString("FORM_Login", "MSG_NotExist"), false),
                ("B123456789", string.Format(r.GetString("FORM_Login", "MSG_ErrorExamTime"), Environment.NewLine + "20251215 0000~2359"), false),
                ("C123456789", r.GetString("FORM_Login", "MSG_LoginTwice"), true),
                ("D123456789", r.GetString("FORM_Login", "MSG_LoginTwiceOnOtherPC"), true),
                ("E123456789", r.GetString("FORM_Login", "MSG_LoginSystemError"), true),
            };
            // C123456789 logs in once here, so its case below is a second login.
            LogIn("C123456789");
            foreach (var (id, message, supervisor) in cases)
            {
                // Reset on each case, so a result left by an earlier case cannot pass the check
                // below.
                modSystem.mLoginResult = 0;
                var login = new frmLogin();
                login.Show();
                Field<TextBox>(login, "txtLoginID").Text = id;
                Handler(login, "btnOK_Click");
                Assert.Equal(message, Field<TextBox>(login, "txtWarning").Text);
                Assert.Equal(supervisor, Field<TextBox>(login, "txtExamWorkerPWD").Visible);
                // Only the D case must leave ExamNoReset; every other case must leave 0.
                Assert.Equal(id == "D123456789" ? (int)Constant.LoginResult.ExamNoReset : 0, modSystem.mLoginResult);
                if (supervisor)
                {
                    // W001 is the supervisor shown, and 1234 is accepted, closing the form with
                    // OK.
                    Assert.Equal("W001", Field<TextBox>(login, "txtExamWorker").Text);
                    Field<TextBox>(login, "txtExamWorkerPWD").Text = "1234";
                    Handler(login, "btnOK_Click");
                    Assert.Equal(DialogResult.OK, login.DialogResult);
                }
                login.Dispose();
            }

            var single = new frmLogin();
            Assert.Equal(r.GetString("FORM_Login", "LAB_LoginID"), Field<Label>(single, "labLoginID").Text);
            // Initialize must run again after PrepareIni, because PrepareIni only rewrites the
            // file.
            PrepareIni("ExamClient/TestVersion=2");
            frmSplash.Initialize();
            single = new frmLogin();
            Assert.Equal(r.GetString("FORM_Login", "LAB_LoginSingle"), Field<Label>(single, "labLoginID").Text);
            Field<TextBox>(single, "txtLoginID").Text = "A123456789";
            // In the single version, the ID alone logs in, even on a form that was never shown.
            Handler(single, "btnOK_Click");
            Assert.Equal(DialogResult.OK, single.DialogResult);

            // A server that fails the supervisor password request still lets the login start.
            PrepareIni("WebAPI/GetExamWorkerPWD=api/Login/Missing");
            // The supervisor password request now goes to a route the server does not have.
            frmSplash.Initialize();
            var lost = new frmLogin();
            lost.Show();
            // OK is enabled once the form's start-up work ends, even though the password request
            // failed.
            Assert.True(PumpUntil(() => Field<Button>(lost, "btnOK").Enabled));
            lost.Dispose();
        }

        [Fact]
        public void TheLoginTakesTheServersNewerSettings()
        {
            // The server's data folder gets an encrypted ini built from the shipped one, with
            // MainURL on the test server and LocalPort 18089.
            string plain = Path.GetTempFileName(), newer = Path.Combine(fx.Server.Data, "DortaVel.ini");
            File.WriteAllText(plain, Common.StringDecrypt(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DortaVel.ini.shipped"))));
            Common.SetExamSetting("WebAPI", "MainURL", ServerFixture.Url, plain);
            Common.SetExamSetting("ExamClient", "LocalPort", "18089", plain);
            File.WriteAllText(newer, Common.StringEncrypt(File.ReadAllText(plain)));
            // The server ini is deleted in finally, so later logins are not offered it.
            try { Run(SettingsUpdate); }
            finally { File.Delete(newer); }
        }

        static void SettingsUpdate()
        {
            PrepareIni();
            frmSplash.Initialize();
            string background = null;
            var login = new frmLogin();
            login.ChangeBackground += sFile => background = sFile;
            login.Show();
            // The form fetches the server's settings after Show; the warning turns to
            // MSG_ConfigUpdated once they are applied.
            Assert.True(PumpUntil(() => Field<TextBox>(login, "txtWarning").Text == modSystem.myResource.GetString("FORM_Login", "MSG_ConfigUpdated")));
            Assert.Equal(modSystem.myConfig.sBackgroundImageFile, background);
            // The port can only be 18089 if the server's ini was taken in.
            Assert.Equal("18089", modSystem.myConfig.sLocalPort);
            login.Dispose();
            // Stops DortaVelService after the check.
            WSFunctions.StopService("DortaVelService");
        }

        [Fact]
        public void AnAcceptedClientUpdateStartsTheUpdater()
        {
            // The server reports an update and has an update folder; finally clears the flag even
            // if the test fails.
            fx.Server.Server.HaveUpdateFile = true;
            Directory.CreateDirectory(Path.Combine(fx.Server.Data, "update"));
            try { Run(ClientUpdate); }
            finally { fx.Server.Server.HaveUpdateFile = false; }
        }

        static void ClientUpdate()
        {
            PrepareIni();
            frmSplash.Initialize();
            // The configured path uses backslashes, turned into slashes here; the old log is
            // removed so the wait below sees only a new one.
            string log = modSystem.myConfig.sLogPath.Replace('\\', '/') + "DortaVelUpdate.log";
            File.Delete(log);
            var login = new frmLogin();
            using (var dialogs = new Dialogs(DialogResult.Yes))
            {
                login.Show();
                // After Yes to the update question, the login closes with Cancel.
                Assert.True(PumpUntil(() => login.DialogResult == DialogResult.Cancel));
                // The update question must be the only message shown.
                Assert.Equal(new[] { modSystem.myResource.GetString("FORM_Login", "MSG_IfUpdate") }, dialogs.Seen);
            }
            Assert.True(PumpUntil(() => File.Exists(log)));
            // The first 20 characters of the log are skipped; the rest must begin with start, the
            // base folder without its trailing slash, and the files-updated setting.
            Assert.StartsWith("start ," + AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/') + "," + modSystem.myConfig.sFilesUpdated + ",", File.ReadAllText(log).Substring(20));
            // Ends the updater processes the login started.
            foreach (Process p in Processes("DortaVelUpdate.exe"))
                p.Kill();
        }

        [Fact]
        public void CancelAtLoginAsksForTheSupervisorPasswordBeforeItStopsTheTools() => Run(CancelWithPassword);

        static void CancelWithPassword()
        {
            // Both tools are turned on, so the login starts them.
            PrepareIni("ExamClient/RunProtect=YES", "ExamClient/RunSecurityProxy=YES");
            frmSplash.Initialize();
            var login = new frmLogin();
            login.Show();
            // Waits until the form has loaded the supervisor password 1234 and both tool processes
            // are running.
            Assert.True(PumpUntil(() => Field<string>(login, "sExamWorkerPWD") == "1234" && Processes("Protect.exe").Any() && Processes("BELVIFENSecurityProxy.exe").Any()));
            var messages = new System.Collections.Generic.List<string>();
            using (new Dialogs(DialogResult.OK, typeof(frmInputDialog)) { OnForm = f =>
            {
                // A wrong password first: the prompt stays with its message; then the right one.
                Field<TextBox>(f, "txtPassword").Text = messages.Count == 0 ? "9999" : "1234";
                Handler(f, "btnOK_Click");
                messages.Add(Field<Label>(f, "labMessage").Text);
            } })
                Handler(login, "btnCancel_Click");
            // After the wrong password, the prompt's label must read MSG_InputCardPassword; only
            // that first message is checked.
            Assert.Equal(new[] { modSystem.myResource.GetString("FORM_Login", "MSG_InputCardPassword") }, messages.Take(1));
            Assert.Equal(DialogResult.Cancel, login.DialogResult);
            // Only after the right password does the cancel stop both tools.
            Assert.Empty(Processes("Protect.exe"));
            Assert.Empty(Processes("BELVIFENSecurityProxy.exe"));
        }

        [Fact]
        public void ClosingDownStopsTheToolsAndTurnsTheFirewallBackOn()
        {
            // CloseSystem ends its process, so it runs in a process of its own (ProcessHost).
            string app = AppDomain.CurrentDomain.BaseDirectory;
            // ProcessHost loads CsTests.dll and calls LoginSettingsTests.CloseDown in a mono
            // process of its own, given up to 60 seconds.
            using (var p = Process.Start(new ProcessStartInfo("mono", "ProcessHost.exe CsTests.dll CsTests.LoginSettingsTests CloseDown") { WorkingDirectory = app, UseShellExecute = false }))
            {
                Assert.True(p.WaitForExit(60000));
                // Code 0 is expected from the close down, while CloseDown exits with 2 when the
                // tools never start.
                Assert.Equal(0, p.ExitCode);
            }
            // The firewall state file in the base folder must read on after closing.
            Assert.Equal("on", File.ReadAllText(Path.Combine(app, "firewall.state")));
            Assert.Empty(Processes("Protect.exe"));
            Assert.Empty(Processes("BELVIFENSecurityProxy.exe"));
        }

        /// <summary>In ProcessHost: the exam client with its tools running and the firewall off closes down.</summary>
        public static void CloseDown()
        {
            PrepareIni("ExamClient/RunProtect=YES", "ExamClient/RunSecurityProxy=YES");
            frmSplash.Initialize();
            // Starts both tools and turns the firewall off, the state that CloseSystem must undo.
            modSystem.DoProtect(true, "電腦軟體應用");
            modSystem.SetProxy(true);
            modSystem.SetFirewall(false);
            if (!PumpUntil(() => Processes("Protect.exe").Any() && Processes("BELVIFENSecurityProxy.exe").Any())) Environment.Exit(2);
            // CloseSystem is private and is called on a new main flow form; it ends this process.
            typeof(frmMainFlow).GetMethod("CloseSystem", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(new frmMainFlow(), null);
        }

        [Fact]
        public void SavedSettingsReachTheIniTheProxyAndTheService() => Run(SaveSettings);

        static void SaveSettings()
        {
            string app = AppDomain.CurrentDomain.BaseDirectory;
            Environment.CurrentDirectory = app;
            // DortaVelService as installed where the shipped settings say, run by the service control stand-in.
            Directory.CreateDirectory("/opt/CSF/DortaVelService");
            // Copies the service and its config to where the shipped settings put them; true
            // overwrites copies left by earlier runs.
            foreach (string f in new[] { "DortaVelService.exe", "DortaVelService.exe.config" })
                File.Copy(app + f, "/opt/CSF/DortaVelService/" + f, true);
            // A rule already listed for 127.0.0.10, whose text begins with the server's 127.0.0.1.
            File.WriteAllText(app + "PAC.dat", Common.StringEncrypt("var userrules = [\n    \"@@127.0.0.10\",\n];\n"));
            // A server address with a path.
            PrepareIni("WebAPI/MainURL=" + ServerFixture.Url + "exam/");
            frmSplash.Initialize();
            string image = Path.Combine(Path.GetTempPath(), "學校.png");
            // A background image with a non-ASCII name, copied from the shipped CSF.jpg into the
            // temp folder.
            File.Copy(app + "BMP/CSF.jpg", image, true);

            var config = new frmConfig((int)myEnumerator.ConfigFormStartPage.Normal);
            config.Show();
            Field<TextBox>(config, "txtPort").Text = "18083";
            Field<TextBox>(config, "txtSpecifiedBackground").Text = image;
            // OK saves port 18083 and the chosen background.
            Handler(config, "btnOK_Click");

            string ini = Path.GetTempFileName();
            // The ini is stored encrypted, so it is decrypted into a temp file before its settings
            // are read.
            File.WriteAllText(ini, Common.StringDecrypt(File.ReadAllText(app + "DortaVel.ini")));
            Assert.Equal("18083", Common.GetExamSetting("ExamClient", "LocalPort", "", ini));
            // The path part of the server address must survive the save.
            Assert.Equal(ServerFixture.Url + "exam/", Common.GetExamSetting("WebAPI", "MainURL", "", ini));
            Assert.True(File.Exists(app + "BMP/UserDefined/學校.png"));
            // The image is copied under BMP/UserDefined, while the config keeps a backslash path
            // to it.
            Assert.Equal(app + "BMP\\UserDefined\\學校.png", modSystem.myConfig.sBackgroundImageFile);
            Assert.Contains("\"@@127.0.0.1\",", Common.StringDecrypt(File.ReadAllText(app + "PAC.dat")));
            Assert.False(File.Exists(app + "PAC.txt"));
            string service = File.ReadAllText("/opt/CSF/DortaVelService/DortaVelService.exe.config");
            // The service config must carry the base folder and the new port.
            Assert.Contains("value=\"" + app + "\"", service);
            Assert.Contains("value=\"18083\"", service);
            // Saving must leave the service running; it is then stopped and the copied image is
            // removed.
            Assert.True(WSFunctions.IsServiceRunning("DortaVelService"));
            WSFunctions.StopService("DortaVelService");
            File.Delete(app + "BMP/UserDefined/學校.png");
        }

        [Fact]
        public void TheEnvironmentCheckRunsAtStartUpAndItsLogIsUploaded()
        {
            // Set creates the client domain if needed and hands it the path where the server
            // stores the uploaded check log.
            Set("uploaded", Path.Combine(fx.Store, "uploadchecklog", Environment.MachineName + "_127.0.0.1.log"));
            Run(EnvironmentCheck);
        }

        static void EnvironmentCheck()
        {
            string app = AppDomain.CurrentDomain.BaseDirectory;
            // The log is named by today's date and the machine name; deleting it means the check
            // must write it again.
            string log = app + DateTime.Now.ToString("yyyyMMdd") + "_" + Environment.MachineName + "_Environ.log";
            File.Delete(log);
            // A file service on 18084 serves the base folder, and LocalPort is set to match so the
            // server can pull the log from it.
            var service = new DortaVelService(app, 18084);
            service.Start();
            try
            {
                PrepareIni("ExamClient/CheckEnvironment=YES", "ExamClient/LocalPort=18084");
                frmSplash.Initialize();
                // With CheckEnvironment on, Initialize writes the log, which starts with a byte
                // order mark and then [HardINFO].
                Assert.StartsWith("\uFEFF[HardINFO]", File.ReadAllText(log));
                // Pulled by the server from the client's file service, then pushed by the client.
                string uploaded = (string)AppDomain.CurrentDomain.GetData("uploaded");
                modSystem.examFlow.UploadCheckLog(modSystem.myConfig.sUploadCheckLog, modSystem.myConfig.sLocalIP, modSystem.myConfig.sLocalPort, modSystem.myConfig.sVersionNo);
                // The stored copy must equal the local log; it is deleted so the async call below
                // must store it again.
                Assert.Equal(File.ReadAllText(log), File.ReadAllText(uploaded));
                File.Delete(uploaded);
                modSystem.examFlow.UploadCheckLogAsync(modSystem.myConfig.sServerURL + "/api/FileAccess/UploadCheckLogAsync", modSystem.myConfig.sLocalIP, modSystem.myConfig.sLocalPort, modSystem.myConfig.sVersionNo);
                Assert.Equal(File.ReadAllText(log), File.ReadAllText(uploaded));
            }
            finally
            {
                // Stopped in finally, so port 18084 is freed even when a check fails.
                service.Stop();
            }
        }
    }
}
