using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Text;
using SharpCompress.Archives;
using SharpCompress.Common;
using SharpCompress.Readers;

namespace DortaVelCommon
{
    /// <summary>
    /// Settings, encryption, the local address, downloads and 7z archives shared by the exam client and ExamFlow.
    /// </summary>
    public static class Common
    {
        private static readonly byte[] CryptoKey = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes("DortaVelCommon.Common"));
        private static readonly Encoding IniEncoding = new UTF8Encoding(false);

        #region ini
        /// <summary>Reads a key of the program's own DortaVel.ini, which is stored wholly encrypted.</summary>
        public static string GetExamSetting(string sSection, string sKey, string sDefault)
        {
            string sFile = AppDomain.CurrentDomain.BaseDirectory + "DortaVel.ini";
            if (!File.Exists(sFile))
                return sDefault;
            string sText = StringDecrypt(File.ReadAllText(sFile, Encoding.ASCII));
            return FindValue(sText.Replace("\r\n", "\n").Split('\n'), sSection, sKey) ?? sDefault;
        }

        /// <summary>Reads a key of a plain ini file; section and key match without regard to case.</summary>
        public static string GetExamSetting(string sSection, string sKey, string sDefault, string sIniFile)
        {
            if (!File.Exists(sIniFile))
                return sDefault;
            return FindValue(File.ReadAllLines(sIniFile, IniEncoding), sSection, sKey) ?? sDefault;
        }

        /// <summary>Writes a key of a plain ini file, adding the key, the section or the file as needed.</summary>
        public static void SetExamSetting(string sSection, string sKey, string sValue, string sIniFile)
        {
            List<string> lines = File.Exists(sIniFile) ? File.ReadAllLines(sIniFile, IniEncoding).ToList() : new List<string>();
            string sLine = sKey + "=" + sValue;
            int mSection = lines.FindIndex(l => SectionName(l) != null && SectionName(l).Equals(sSection, StringComparison.OrdinalIgnoreCase));
            if (mSection < 0)
            {
                lines.Add("[" + sSection + "]");
                lines.Add(sLine);
            }
            else
            {
                int mEnd = mSection + 1;
                while (mEnd < lines.Count && SectionName(lines[mEnd]) == null)
                    mEnd++;
                int mKey = lines.FindIndex(mSection + 1, mEnd - mSection - 1, l => KeyName(l) != null && KeyName(l).Equals(sKey, StringComparison.OrdinalIgnoreCase));
                if (mKey >= 0)
                    lines[mKey] = sLine;
                else
                {
                    // After the section's last non-empty line.
                    while (mEnd > mSection + 1 && lines[mEnd - 1].Trim() == "")
                        mEnd--;
                    lines.Insert(mEnd, sLine);
                }
            }
            File.WriteAllText(sIniFile, string.Join("\r\n", lines) + "\r\n", IniEncoding);
        }

        private static string SectionName(string sLine)
        {
            string s = sLine.Trim();
            return s.StartsWith("[") && s.EndsWith("]") ? s.Substring(1, s.Length - 2).Trim() : null;
        }

        private static string KeyName(string sLine)
        {
            int i = sLine.IndexOf('=');
            return i < 0 || sLine.TrimStart().StartsWith(";") ? null : sLine.Substring(0, i).Trim();
        }

        private static string FindValue(IEnumerable<string> lines, string sSection, string sKey)
        {
            bool bIn = false;
            foreach (string sLine in lines)
            {
                string sName = SectionName(sLine);
                if (sName != null)
                    bIn = sName.Equals(sSection, StringComparison.OrdinalIgnoreCase);
                else if (bIn && sKey.Equals(KeyName(sLine), StringComparison.OrdinalIgnoreCase))
                    return sLine.Substring(sLine.IndexOf('=') + 1).Trim();
            }
            return null;
        }
        #endregion

        #region crypto
        /// <summary>Encrypts text (AES) into Base64, so the result is plain ASCII.</summary>
        public static string StringEncrypt(string sText)
        {
            using (Aes aes = NewAes())
            {
                byte[] plain = Encoding.UTF8.GetBytes(sText ?? "");
                return Convert.ToBase64String(aes.CreateEncryptor().TransformFinalBlock(plain, 0, plain.Length));
            }
        }

        public static string StringDecrypt(string sText)
        {
            using (Aes aes = NewAes())
            {
                byte[] cipher = Convert.FromBase64String((sText ?? "").Trim());
                return Encoding.UTF8.GetString(aes.CreateDecryptor().TransformFinalBlock(cipher, 0, cipher.Length));
            }
        }

        private static Aes NewAes()
        {
            Aes aes = Aes.Create();
            aes.Key = CryptoKey;
            aes.IV = new byte[16];
            return aes;
        }
        #endregion

        /// <summary>
        /// The address the exam server reaches this client at: [ExamClient] LocalIP of the program's
        /// own DortaVel.ini when it is set, else the first IPv4 address the machine's name resolves to.
        /// </summary>
        public static string GetLocalIP()
        {
            string sSetting = GetExamSetting("ExamClient", "LocalIP", "");
            if (sSetting != "")
                return sSetting;
            IPAddress ip = Dns.GetHostAddresses(Dns.GetHostName()).FirstOrDefault(a => a.AddressFamily == AddressFamily.InterNetwork);
            return (ip ?? IPAddress.Loopback).ToString();
        }

        /// <summary>Saves the answer to sUrl as sLocalFile; an empty answer still leaves an empty file.</summary>
        public static void DownloadFile(string sUrl, string sLocalFile)
        {
            using (WebClient client = new WebClient())
            {
                File.WriteAllBytes(sLocalFile, client.DownloadData(sUrl));
            }
        }

        #region 7z
        /// <summary>Extracts every entry of an archive (7z, zip, ...) into sPath, with the password when one is given.</summary>
        public static void DoExtract(string sArchive, string sPath, string sPassword)
        {
            ReaderOptions options = new ReaderOptions { Password = string.IsNullOrEmpty(sPassword) ? null : sPassword };
            Directory.CreateDirectory(sPath);
            using (IArchive archive = ArchiveFactory.Open(sArchive, options))
            {
                foreach (IArchiveEntry entry in archive.Entries.Where(e => !e.IsDirectory))
                {
                    string sTarget = Path.Combine(sPath, entry.Key.Replace('\\', Path.DirectorySeparatorChar));
                    Directory.CreateDirectory(Path.GetDirectoryName(sTarget));
                    entry.WriteToFile(sTarget, new ExtractionOptions { Overwrite = true });
                }
            }
        }

        /// <summary>Packs the files (entry name, file path) into a new 7z archive at compression level mLevel.</summary>
        public static void DoCompress(string sZipFile, Dictionary<string, string> fileLists, string sPassword, int mLevel)
        {
            string sStage = NewStage();
            try
            {
                foreach (KeyValuePair<string, string> item in fileLists)
                {
                    string sTarget = Path.Combine(sStage, "files", item.Key.Replace('\\', Path.DirectorySeparatorChar));
                    Directory.CreateDirectory(Path.GetDirectoryName(sTarget));
                    File.Copy(item.Value, sTarget, true);
                }
                Run7z(sStage, sZipFile, sPassword, mLevel);
            }
            finally
            {
                Directory.Delete(sStage, true);
            }
        }

        /// <summary>
        /// Packs the files of sSourceDir matching sFileFilter ("" for all), with its subfolders when
        /// bIncludeSubDir, into a new 7z archive; returns 1 on success and 0 otherwise.
        /// </summary>
        public static int DoCompressDir(string sSourceDir, string sZipFile, string sFileFilter, string sPassword, int mLevel, bool bIncludeSubDir)
        {
            string sStage = NewStage();
            try
            {
                string sRoot = Path.GetFullPath(sSourceDir).TrimEnd('\\', '/');
                foreach (string sFile in Directory.GetFiles(sRoot, sFileFilter == "" ? "*" : sFileFilter, bIncludeSubDir ? SearchOption.AllDirectories : SearchOption.TopDirectoryOnly))
                {
                    string sTarget = Path.Combine(sStage, "files", sFile.Substring(sRoot.Length + 1));
                    Directory.CreateDirectory(Path.GetDirectoryName(sTarget));
                    File.Copy(sFile, sTarget, true);
                }
                Run7z(sStage, sZipFile, sPassword, mLevel);
                return 1;
            }
            catch (Exception)
            {
                return 0;
            }
            finally
            {
                Directory.Delete(sStage, true);
            }
        }

        private static string NewStage()
        {
            string sStage = Path.Combine(Path.GetTempPath(), "DortaVel7z." + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(sStage, "files"));
            return sStage;
        }

        /// <summary>
        /// Runs 7-Zip on a staged copy (sStage/files) and moves the archive to sZipFile, so the
        /// program's own paths never reach the native tool.
        /// </summary>
        private static void Run7z(string sStage, string sZipFile, string sPassword, int mLevel)
        {
            string sArchive = Path.Combine(sStage, "out.7z");
            ProcessStartInfo info = new ProcessStartInfo("7z", "a -t7z -bd -y -mx=" + mLevel + (string.IsNullOrEmpty(sPassword) ? "" : " -mhe=on \"-p" + sPassword.Replace("\"", "\\\"") + "\"") + " \"" + sArchive + "\" .")
            {
                WorkingDirectory = Path.Combine(sStage, "files"),
                UseShellExecute = false,
                RedirectStandardOutput = true,
                RedirectStandardError = true
            };
            using (Process p = Process.Start(info))
            {
                string sOutput = p.StandardOutput.ReadToEnd() + p.StandardError.ReadToEnd();
                p.WaitForExit();
                if (p.ExitCode != 0)
                    throw new Exception("7z: " + sOutput);
            }
            if (File.Exists(sZipFile))
                File.Delete(sZipFile);
            File.Move(sArchive, sZipFile);
        }
        #endregion
    }
}
