using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using DortaVelCommon;
using DortaVelCommon.Interface;
using DortaVelCommon.Model;
using Microsoft.VisualBasic;

namespace DORTAVEL
{
    /// <summary>What the forms share: the settings, log, texts, examinee, exam data and exam flow, and the outside tools.</summary>
    static class modSystem
    {
        public static SystemConfig myConfig;
        public static LOG myLog;
        public static SystemResource myResource;
        public static Examinee examinee;
        public static ExamData examData;
        public static Subject mySubject;
        public static IExamFlow examFlow;
        /// <summary>The login's result when it was Constant.LoginResult.ExamNoReset.</summary>
        public static int mLoginResult;
        /// <summary>The folder of the standard answers (&lt;base&gt;ANS\).</summary>
        public static string STDANSFolder = "";
        /// <summary>The skill answer database (&lt;base&gt;TEMP\ANS.MDB).</summary>
        public static string SkillANSDB = "";

        public static void DeleteFolder(string sPath)
        {
            SYSAZAFunctions.modSystem.DeleteFolder(sPath);
        }

        public static void CopyFolder(string sSource, string sTarget, bool bOverwrite)
        {
            Directory.CreateDirectory(sTarget);
            foreach (string sFile in Directory.GetFiles(sSource))
                File.Copy(sFile, Path.Combine(sTarget, Path.GetFileName(sFile)), bOverwrite);
            foreach (string sDir in Directory.GetDirectories(sSource))
                CopyFolder(sDir, Path.Combine(sTarget, Path.GetFileName(sDir)), bOverwrite);
        }

        /// <summary>Starts a program, waiting for it to end when bWait.</summary>
        public static void Cmd(string sFile, string sArguments, bool bWait)
        {
            // Mono on Unix splits the arguments by shell rules, where a backslash escapes the next
            // character; doubled, each reaches the program as the one backslash Windows passes on.
            if (Environment.OSVersion.Platform == PlatformID.Unix)
                sArguments = sArguments.Replace("\\", "\\\\");
            using (Process p = Process.Start(new ProcessStartInfo(sFile, sArguments) { UseShellExecute = false, WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory }))
            {
                if (bWait)
                    p.WaitForExit();
            }
        }

        /// <summary>Runs a command line (program, then its arguments) and returns what it printed.</summary>
        public static string CmdReturn(string sCommandLine)
        {
            int i = sCommandLine.IndexOf(' ');
            var info = new ProcessStartInfo(i < 0 ? sCommandLine : sCommandLine.Substring(0, i), i < 0 ? "" : sCommandLine.Substring(i + 1))
            {
                UseShellExecute = false,
                RedirectStandardOutput = true
            };
            using (Process p = Process.Start(info))
            {
                string sOutput = p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                return sOutput;
            }
        }

        /// <summary>
        /// Stops every running copy of a program, by its name without ".exe". Under Mono a managed
        /// program runs as "mono", so there its command line is read for the program's file.
        /// </summary>
        private static void StopProgram(string sName)
        {
            foreach (Process p in Process.GetProcesses().Where(p => IsProgram(p, sName)))
            {
                try { p.Kill(); p.WaitForExit(5000); }
                catch (Exception ex) { myLog.WriteLog("StopProgram(" + sName + ") : " + ex.Message); }
            }
        }

        private static bool IsProgram(Process p, string sName)
        {
            try
            {
                if (p.ProcessName.Equals(sName, StringComparison.OrdinalIgnoreCase))
                    return true;
                string sCmdLine = "/proc/" + p.Id + "/cmdline";
                return File.Exists(sCmdLine) && File.ReadAllText(sCmdLine).Split('\0').Skip(1).Take(1)
                    .Any(a => Path.GetFileName(a.Replace('\\', '/')).Equals(sName + ".exe", StringComparison.OrdinalIgnoreCase));
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>Starts Protect.exe (the lock-down tool) for an item, or stops it.</summary>
        public static void DoProtect(bool bStart, string sItemName)
        {
            if (bStart)
                Cmd(AppDomain.CurrentDomain.BaseDirectory + "Protect.exe", sItemName, false);
            else
                StopProgram("Protect");
        }

        /// <summary>Starts or stops the security proxy.</summary>
        public static void SetProxy(bool bStart)
        {
            if (bStart)
                Cmd(AppDomain.CurrentDomain.BaseDirectory + "BELVIFENSecurityProxy.exe", "", false);
            else
                StopProgram("BELVIFENSecurityProxy");
        }

        /// <summary>
        /// Turns the firewall of the current profile (INetFwMgr.LocalPolicy.CurrentProfile) on or off,
        /// so the exam server can pull files. Bound late: Mono does not take a class of another
        /// assembly as the embedded NetFwTypeLib interfaces.
        /// </summary>
        public static void SetFirewall(bool bEnabled)
        {
            object oManager = Interaction.CreateObject("HNetCfg.FwMgr");
            object oProfile = Interaction.CallByName(Interaction.CallByName(oManager, "LocalPolicy", CallType.Get), "CurrentProfile", CallType.Get);
            Interaction.CallByName(oProfile, "FirewallEnabled", CallType.Let, bEnabled);
        }

        /// <summary>Runs the PAC tool, which decrypts (/DECRYPT) or encrypts (/ENCRYPT) PAC.txt in the working folder.</summary>
        public static void DoCSFSRTools(string sArgument)
        {
            Cmd(AppDomain.CurrentDomain.BaseDirectory + "CSFSRTools.exe", sArgument, true);
        }

        /// <summary>Frees a folder the screen saver or another program locked, through proExamCheck /unlock.</summary>
        public static void UnlockFolder(string sPath)
        {
            Cmd(AppDomain.CurrentDomain.BaseDirectory + "proExamCheck.exe", "/unlock \"" + sPath + "\"", true);
        }
    }
}
