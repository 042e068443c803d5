using System;
using System.IO;
using System.Linq;
using System.Reflection;
using DortaVelCommon;

namespace CsTests
{
    /// <summary>
    /// Runs test bodies in an AppDomain whose base folder ends with a separator, as the exam
    /// client's own does (it builds its paths as BaseDirectory + name), with the client's files
    /// beside it and its DortaVel.ini pointing at the exam server stand-in of the tests.
    /// </summary>
    public static class ClientDomain
    {
        static AppDomain domain;

        public static void Run(CrossAppDomainDelegate body)
        {
            if (domain == null)
            {
                var setup = new AppDomainSetup
                {
                    ApplicationBase = AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/') + "/",
                    ConfigurationFile = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile
                };
                domain = AppDomain.CreateDomain("DORTAVEL", null, setup);
            }
            domain.SetData("failure", null);
            domain.DoCallBack(new Body { Test = body }.Call);
            domain.DoCallBack(StopTools);
            if (domain.GetData("failure") is string failure)
                throw new Xunit.Sdk.XunitException(failure);
        }

        /// <summary>In the client domain: stops the lock-down tool and the security proxy a login started.</summary>
        static void StopTools()
        {
            if (DORTAVEL.modSystem.myConfig == null) return;
            DORTAVEL.modSystem.DoProtect(false, "");
            DORTAVEL.modSystem.SetProxy(false);
        }

        /// <summary>The running processes whose command line names this program.</summary>
        public static System.Diagnostics.Process[] Processes(string sProgram) =>
            System.Diagnostics.Process.GetProcesses().Where(p => { try { return File.ReadAllText("/proc/" + p.Id + "/cmdline").Contains(sProgram); } catch (Exception) { return false; } }).ToArray();

        /// <summary>Carries a test body into the client domain and its failure, as text, back out.</summary>
        [Serializable]
        class Body
        {
            public CrossAppDomainDelegate Test;

            public void Call()
            {
                try { Test(); }
                catch (Exception e) { AppDomain.CurrentDomain.SetData("failure", e.ToString()); }
            }
        }

        /// <summary>Hands a value to the test bodies in the client domain (AppDomain.GetData there).</summary>
        public static void Set(string name, object value)
        {
            Run(() => { });
            domain.SetData(name, value);
        }

        /// <summary>In the client domain: the start-up, then the examinee logged in through frmLogin.</summary>
        public static void LogIn(string sLoginID)
        {
            DORTAVEL.frmSplash.Initialize();
            var login = new DORTAVEL.frmLogin();
            login.Show();
            Field<System.Windows.Forms.TextBox>(login, "txtLoginID").Text = sLoginID;
            Handler(login, "btnOK_Click");
            // A repeated login is let through with the supervisor's password, as a supervisor would.
            if (Field<System.Windows.Forms.TextBox>(login, "txtExamWorkerPWD").Visible)
            {
                Field<System.Windows.Forms.TextBox>(login, "txtExamWorkerPWD").Text = "1234";
                Handler(login, "btnOK_Click");
            }
            login.Dispose();
        }

        /// <summary>
        /// In the client domain: with the settings given, logs in A123456789 and runs the notice
        /// until its Start button is enabled, answering its questions as given.
        /// </summary>
        public static DORTAVEL.frmNotice LoadNotice(System.Windows.Forms.DialogResult answer, params string[] settings)
        {
            PrepareIni(settings);
            LogIn("A123456789");
            var notice = new DORTAVEL.frmNotice();
            using (new Dialogs(answer))
            {
                notice.Show();
                Xunit.Assert.True(PumpUntil(() => Field<System.Windows.Forms.Button>(notice, "btnOK").Enabled));
            }
            return notice;
        }

        /// <summary>In the client domain: a fresh sitting (no local backup to restore), with the settings given.</summary>
        public static void Sit(params string[] settings)
        {
            if (Directory.Exists("/:/ANS.BAK/")) Directory.Delete("/:/ANS.BAK/", true);
            LoadNotice(System.Windows.Forms.DialogResult.Yes, settings).Dispose();
        }

        /// <summary>In the client domain: puts back the shipped DortaVel.ini with MainURL on the tests' server and the given changes ("section/key=value").</summary>
        public static void PrepareIni(params string[] changes)
        {
            string ini = AppDomain.CurrentDomain.BaseDirectory + "DortaVel.ini";
            string plain = Path.GetTempFileName();
            File.WriteAllText(plain, Common.StringDecrypt(File.ReadAllText(ini + ".shipped")));
            Common.SetExamSetting("WebAPI", "MainURL", ServerFixture.Url, plain);
            Common.SetExamSetting("SkillScoreOnline1", "ScoreOnlinePath", ServerFixture.Url + "api/CodeJudge", plain);
            foreach (string change in changes)
            {
                string[] parts = change.Split(new[] { '/', '=' }, 3);
                Common.SetExamSetting(parts[0], parts[1], parts[2], plain);
            }
            File.WriteAllText(ini, Common.StringEncrypt(File.ReadAllText(plain)));
            File.Delete(plain);
        }

        /// <summary>
        /// In the client domain: answers every message box (and closes every form of the given
        /// types) that opens until disposed, as a user would; Seen holds the messages.
        /// </summary>
        public sealed class Dialogs : IDisposable
        {
            public readonly System.Collections.Generic.List<string> Seen = new System.Collections.Generic.List<string>();
            readonly System.Threading.Timer timer;
            readonly System.Collections.Generic.HashSet<System.Windows.Forms.Form> handled = new System.Collections.Generic.HashSet<System.Windows.Forms.Form>();

            /// <summary>Run with each message before it is answered.</summary>
            public Action<string> OnMessage;

            /// <summary>When set, run on the UI thread with each open form of the given types instead of closing it.</summary>
            public Action<System.Windows.Forms.Form> OnForm;

            public Dialogs(System.Windows.Forms.DialogResult answer, params Type[] closeForms)
            {
                timer = new System.Threading.Timer(_ =>
                {
                    foreach (System.Windows.Forms.Form f in System.Linq.Enumerable.ToList(System.Linq.Enumerable.Cast<System.Windows.Forms.Form>(System.Windows.Forms.Application.OpenForms)))
                    {
                        bool box = f.GetType().Name == "MessageBoxForm";
                        if (!box && Array.IndexOf(closeForms, f.GetType()) < 0) continue;
                        if (box)
                        {
                            string text = (string)f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f);
                            lock (handled)
                                if (!handled.Add(f)) continue;
                            lock (Seen) Seen.Add(text);
                            OnMessage?.Invoke(text);
                        }
                        f.BeginInvoke((System.Windows.Forms.MethodInvoker)(() =>
                        {
                            if (box || OnForm == null) f.DialogResult = box ? answer : System.Windows.Forms.DialogResult.OK;
                            else if (f.Visible) OnForm(f);
                        }));
                    }
                }, null, 300, 300);
            }

            public void Dispose() => timer.Dispose();
        }

        /// <summary>Lets the forms work (timers, background workers) until the condition holds or the time is up.</summary>
        public static bool PumpUntil(Func<bool> condition, int seconds = 30)
        {
            DateTime end = DateTime.Now.AddSeconds(seconds);
            while (!condition() && DateTime.Now < end)
            {
                System.Windows.Forms.Application.DoEvents();
                System.Threading.Thread.Sleep(20);
            }
            return condition();
        }

        /// <summary>A private field of a form, such as a control the designer made.</summary>
        public static T Field<T>(object target, string name) =>
            (T)target.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(target);

        /// <summary>Calls a form's private event handler as the control's event would.</summary>
        public static void Handler(object target, string name) =>
            target.GetType().GetMethod(name, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(target, new object[] { null, EventArgs.Empty });
    }
}
