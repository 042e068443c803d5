using System;
using System.IO;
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
            if (domain.GetData("failure") is string failure)
                throw new Xunit.Sdk.XunitException(failure);
        }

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

        /// <summary>In the client domain: puts back the shipped DortaVel.ini with MainURL on the tests' server and the given changes ("section/key=value").</summary>
        public static void PrepareIni(params string[] changes)
        {
            string ini = AppDomain.CurrentDomain.BaseDirectory + "DortaVel.ini";
            if (!File.Exists(ini + ".orig")) File.Copy(ini, ini + ".orig");
            string plain = Path.GetTempFileName();
            File.WriteAllText(plain, Common.StringDecrypt(File.ReadAllText(ini + ".orig")));
            Common.SetExamSetting("WebAPI", "MainURL", ServerFixture.Url, plain);
            foreach (string change in changes)
            {
                string[] parts = change.Split(new[] { '/', '=' }, 3);
                Common.SetExamSetting(parts[0], parts[1], parts[2], plain);
            }
            File.WriteAllText(ini, Common.StringEncrypt(File.ReadAllText(plain)));
            File.Delete(plain);
        }

        /// <summary>A private field of a form, such as a control the designer made.</summary>
        public static T Field<T>(object target, string name) =>
            (T)target.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(target);

        /// <summary>Calls a form's private event handler as the control's event would.</summary>
        public static void Handler(object target, string name) =>
            target.GetType().GetMethod(name, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(target, new object[] { null, EventArgs.Empty });
    }
}
