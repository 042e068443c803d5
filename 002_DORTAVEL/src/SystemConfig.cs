/*
 * Loads the exam client's settings when it is constructed. It sets up the shared log, decrypts
 * DortaVel.ini from the application folder into a temporary file, reads each setting from that
 * copy through Common.GetExamSetting, and deletes the copy in a finally block. From those settings
 * it derives the background and logo image paths, the web API URLs (each built by prefixing a
 * route with the main URL), the dated local update folder, the assembly version and three lists of
 * per-skill entries taken from numbered INI sections. If the exam service's config file exists,
 * its RootDir and Port app settings are rewritten to match this client. SaveProxySettings
 * separately adds an IP exception to PAC.txt, which is decrypted and re-encrypted through
 * modSystem.DoCSFSRTools.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using System.IO;
using System.Reflection;
using TDCFunctions;
using DortaVelCommon;
using System.Configuration;
using DORTAVEL.Model;

namespace DORTAVEL
{
    /// <summary>
    /// Holds every client setting as a public property. All of them are filled by the constructor,
    /// so an instance is complete only once construction returns.
    /// </summary>
    class SystemConfig
    {
        /// <summary>
        /// One entry per [SkillAutoScoreN] section, filled at the end of the constructor while the
        /// decrypted copy still exists.
        /// </summary>
        public List<ScoreConfig> SkillScoreConfig;
        /// <summary>
        /// One entry per paper number listed in the [SkillScoreOnlineN] sections, so a single
        /// section can produce several entries.
        /// </summary>
        public List<ScoreOnlineConfig> SkillScoreOnlineConfig;
        /// <summary>
        /// One entry per subject number listed in the [SkillExamOnlineN] sections.
        /// </summary>
        public List<ExamOnlineConfig> SkillExamOnlineConfig;

        #region public properties
        public string sUILanguage { get; set; }
        /// <summary>
        /// Compared with myEnumerator.TestVersion.Network in SetSystemJPG to choose between the
        /// single-name and per-logo system name images.
        /// </summary>
        public int mTestVersion { get; set; }

        public string sDefaultLogo { get; set; }
        public string sLOGOFile { get; set; }
        public string sBackgroundImageFile { get; set; }
        public string sCourseBackground { get; set; }

        public int mUploadMethod { get; set; }

        /// <summary>
        /// Prefix for every endpoint property below. Routes are appended with no separator added,
        /// so the value needs its trailing "/".
        /// </summary>
        public string sServerURL { get; set; }
        public string sClientLogin { get; set; }

        public string sGetExamWorkerPWD { get; set; }
        public string sGetExamZipFile { get; set; }
        public string sGetImageZipFile { get; set; }
        public string sGetImageByFileName { get; set; }
        public string sGetANSZipFile { get; set; }
        public string sGetExamPaper { get; set; }
        public string sGetEmptyANSDB { get; set; }
        public string sLoginAvailable { get; set; }
        public string sReportClientStatus { get; set; }
        public string sUploadANSFile { get; set; }
        public string sUploadDATFile { get; set; }
        public string sUploadOAANS { get; set; }
        public string sUploadScoreReport { get; set; }
        public string sUploadCheckLog { get; set; }

        public string sGetSCRZipFile { get; set; }
        public string sIsLastSCRExisted { get; set; }
        public string sHaveNewSetting { get; set; }

        public string sGetExamSkillTBList { get; set; }

        public string sGetCSFAP { get; set; }
        public string sGetCSFSEL { get; set; }
        public string sGetSCRDATFile { get; set; }
        public string sGetSCRAPANS { get; set; }
        public string sGetSCRSELANS { get; set; }
        public string sUploadAPANS { get; set; }
        public string sUploadSELANS { get; set; }
        public string sUploadSCORE { get; set; }

        public string sHaveUpdateFile { get; set; }
        public string sGetUpdateZipFile { get; set; }
        public string sFilesUpdated { get; set; }

        public string sLogPath { get; set; }

        public string sLocalIP { get; set; }
        public string sLocalPort { get; set; }

        public string sCourseString { get; set; }
        public string sSkillString { get; set; }
        public string sVersionNo { get; set; }
        /// <summary>
        /// Fixed at "25" by the constructor rather than read from the INI file.
        /// </summary>
        public string sSKillNoticeTime { get; set; }

        public bool bCheckEnvironment { get; set; }
        public bool bBeforeRunProtect { get; set; }
        public bool bRunSecurityProxy { get; set; }

        public string sExamServiceName { get; set; }
        public string sExamServicePath { get; set; }
        public string sServiceConfigFile { get; set; }

        public string sLocalUpdatePath { get; set; }
        #endregion

        public SystemConfig()
        {
            // Set before anything else so the log folder is known even if reading the INI file
            // fails.
            sLogPath = AppDomain.CurrentDomain.BaseDirectory + @"DORTAVEL_Log\";
            // Replaces the shared modSystem.myLog, which SaveProxySettings later writes to.
            modSystem.myLog = new LOG();
            modSystem.myLog.LogDirectoryPath = sLogPath;

            // A missing DortaVel.ini throws here, before a temporary file has been created, so
            // nothing is left behind in the temp folder.
            string sC = File.ReadAllText(AppDomain.CurrentDomain.BaseDirectory + "DortaVel.ini", System.Text.Encoding.ASCII);
            // GetTempFileName creates an empty file on disk, so the try/finally that follows is
            // what removes it.
            string tmpFilePath = Path.GetTempFileName();
            try
            {
                // The decrypted text is written out because GetExamSetting reads settings from a
                // file path rather than from a string.
                File.WriteAllText(tmpFilePath, Common.StringDecrypt(sC), System.Text.Encoding.UTF8);

                // Convert.ToInt32 throws on non-numeric text. The finally block still deletes the
                // temporary copy, but construction fails.
                mTestVersion = Convert.ToInt32(Common.GetExamSetting("ExamClient", "TestVersion", "1", tmpFilePath));
                sUILanguage = Common.GetExamSetting("Initialize", "UILanguage", "zh-tw", tmpFilePath);
                sDefaultLogo = Common.GetExamSetting("ExamClient", "DefaultLogo", "TQC", tmpFilePath);
                // Must run after TestVersion, UILanguage and DefaultLogo are read, because
                // SetSystemJPG builds its paths from those three values.
                SetSystemJPG();

                // Read before MainURL, whose default is built from the local IP and port.
                sLocalIP = Common.GetLocalIP();
                sLocalPort = Common.GetExamSetting("ExamClient", "LocalPort", "80", tmpFilePath);
                sExamServiceName = Common.GetExamSetting("Initialize", "ExamServiceName", "DortaVelService", tmpFilePath);
                sExamServicePath = Common.GetExamSetting("Initialize", "ExamServicePath", @"C:\CSF\DortaVelService\", tmpFilePath);
                // Builds "<path>\<name>.exe.config"; with the defaults that gives
                // C:\CSF\DortaVelService\DortaVelService.exe.config.
                sServiceConfigFile = sExamServicePath;
                // Adds the separator only when it is missing, so "C:\X" and "C:\X\" both give
                // "C:\X\<name>.exe.config".
                if (!sServiceConfigFile.EndsWith("\\"))
                {
                    sServiceConfigFile += "\\";
                }
                sServiceConfigFile += sExamServiceName + ".exe.config";
                if (File.Exists(sServiceConfigFile))
                {
                    // The service config is updated only when it exists. Otherwise the service
                    // settings are left alone and construction continues.
                    SaveExamServiceSettings(sServiceConfigFile);
                }

                // The folder name carries today's date, e.g. ...\Temp\DortaVelUpdate20240105\, so a run
                // on another day uses a new folder.
                sLocalUpdatePath = Path.GetTempPath() + "DortaVelUpdate" + DateTime.Now.ToString("yyyyMMdd") + "\\";

                // Only the exact text "YES" turns a flag on. The comparison is case-sensitive, so
                // "yes" or a missing key gives false. The two flags below follow the same rule.
                if (Common.GetExamSetting("ExamClient", "CheckEnvironment", "NO", tmpFilePath) == "YES")
                { bCheckEnvironment = true; }
                else { bCheckEnvironment = false; }

                if (Common.GetExamSetting("ExamClient", "RunProtect", "NO", tmpFilePath) == "YES")
                { bBeforeRunProtect = true; }
                else { bBeforeRunProtect = false; }

                if (Common.GetExamSetting("ExamClient", "RunSecurityProxy", "NO", tmpFilePath) == "YES")
                { bRunSecurityProxy = true; }
                else { bRunSecurityProxy = false; }

                // Parsed as an integer, with 0 when the key is missing. Text that is not a number
                // throws, as with TestVersion.
                mUploadMethod = Convert.ToInt32(Common.GetExamSetting("ExamClient", "UploadMethod", "0", tmpFilePath));

                sServerURL = Common.GetExamSetting("WebAPI", "MainURL", "http://" + sLocalIP + ":" + sLocalPort + "/", tmpFilePath);
                sClientLogin = sServerURL + Common.GetExamSetting("WebAPI", "ClientLogin", "api/Login/ClientLogin/", tmpFilePath);
                sReportClientStatus = sServerURL + Common.GetExamSetting("WebAPI", "ReportClientStatus", "api/Login/ReportClientStatus/", tmpFilePath);

                sLoginAvailable = sServerURL + Common.GetExamSetting("WebAPI", "LoginAvailable", "api/Login/LoginAvailable", tmpFilePath);
                sGetExamWorkerPWD = sServerURL + Common.GetExamSetting("WebAPI", "GetExamWorkerPWD", "api/Login/GetExamWorkerPWD", tmpFilePath);

                sGetExamZipFile = sServerURL + Common.GetExamSetting("WebAPI", "GetExamZipFile", "api/FileAccess/GetExamZipFile", tmpFilePath);
                sGetImageZipFile = sServerURL + Common.GetExamSetting("WebAPI", "GetImageZipFile", "api/FileAccess/GetImageZipFile", tmpFilePath);
                sGetImageByFileName = sServerURL + Common.GetExamSetting("WebAPI", "GetImageByFileName", "api/FileAccess/GetImageByFileName", tmpFilePath);
                sGetANSZipFile = sServerURL + Common.GetExamSetting("WebAPI", "GetANSZipFile", "api/FileAccess/GetANSZipFile", tmpFilePath);
                // The property is filled from the INI key GetExamPDFFile, not from a key named
                // after the property.
                sGetExamPaper = sServerURL + Common.GetExamSetting("WebAPI", "GetExamPDFFile", "api/FileAccess/GetExamPDFFile", tmpFilePath);
                sGetEmptyANSDB = sServerURL + Common.GetExamSetting("WebAPI", "GetEmptyANSDB", "api/FileAccess/GetEmptyANSDB", tmpFilePath);

                sUploadANSFile = sServerURL + Common.GetExamSetting("WebAPI", "UploadANSFile", "api/FileAccess/UploadANSFile", tmpFilePath);
                sUploadDATFile = sServerURL + Common.GetExamSetting("WebAPI", "UploadDATFile", "api/FileAccess/UploadDATFile", tmpFilePath);
                sUploadOAANS = sServerURL + Common.GetExamSetting("WebAPI", "UploadOAANS", "api/FileAccess/UploadOAANS", tmpFilePath);
                sUploadScoreReport = sServerURL + Common.GetExamSetting("WebAPI", "UploadScoreReport", "api/FileAccess/UploadScoreReport", tmpFilePath);
                sIsLastSCRExisted = sServerURL + Common.GetExamSetting("WebAPI", "IsLastSCRExisted", "api/FileAccess/IsLastSCRExisted", tmpFilePath);
                sGetSCRZipFile = sServerURL + Common.GetExamSetting("WebAPI", "GetSCRZipFile", "api/FileAccess/GetSCRZipFile", tmpFilePath);
                sHaveNewSetting = sServerURL + Common.GetExamSetting("WebAPI", "HaveNewSetting", "api/FileAccess/HaveNewSetting", tmpFilePath);
                sGetExamSkillTBList = sServerURL + Common.GetExamSetting("WebAPI", "GetExamSkillTBList", "api/FileAccess/GetExamSkillTBList", tmpFilePath);
                sGetSCRDATFile = sServerURL + Common.GetExamSetting("WebAPI", "GetSCRDATFile", "api/FileAccess/GetSCRDATFile", tmpFilePath);
                sUploadCheckLog = sServerURL + Common.GetExamSetting("WebAPI", "UploadCheckLog", "api/FileAccess/UploadCheckLog", tmpFilePath);

                sGetCSFAP = sServerURL + Common.GetExamSetting("WebAPI", "GetCSFAP", "api/ExamData/GetCSFAP", tmpFilePath);
                sGetCSFSEL = sServerURL + Common.GetExamSetting("WebAPI", "GetCSFSEL", "api/ExamData/GetCSFSEL", tmpFilePath);
                sGetSCRAPANS = sServerURL + Common.GetExamSetting("WebAPI", "GetSCRAPANS", "api/ExamData/GetSCRAPANS", tmpFilePath);
                sGetSCRSELANS = sServerURL + Common.GetExamSetting("WebAPI", "GetSCRSELANS", "api/ExamData/GetSCRSELANS", tmpFilePath);
                // The INI keys UploadAPANS, UploadSELANS and UploadSCORE default to the UploadSCR…
                // routes, so key names and route names differ here.
                sUploadAPANS = sServerURL + Common.GetExamSetting("WebAPI", "UploadAPANS", "api/ExamData/UploadSCRAPANS", tmpFilePath);
                sUploadSELANS = sServerURL + Common.GetExamSetting("WebAPI", "UploadSELANS", "api/ExamData/UploadSCRSELANS", tmpFilePath);
                sUploadSCORE = sServerURL + Common.GetExamSetting("WebAPI", "UploadSCORE", "api/ExamData/UploadSCRSCORE", tmpFilePath);

                sHaveUpdateFile = sServerURL + Common.GetExamSetting("WebAPI", "HaveUpdateFile", "api/LocalUpdate/HaveUpdateFile", tmpFilePath);
                sGetUpdateZipFile = sServerURL + Common.GetExamSetting("WebAPI", "GetUpdateZipFile", "api/LocalUpdate/GetUpdateZipFile", tmpFilePath);
                sFilesUpdated = sServerURL + Common.GetExamSetting("WebAPI", "FilesUpdated", "api/LocalUpdate/FilesUpdated", tmpFilePath);

                // Comes from the executing assembly, not from the INI file.
                sVersionNo = GetVersion();
                sSKillNoticeTime = "25";

                // These three readers take the temporary path, so they must run inside the try,
                // before the finally block deletes the file.
                SkillScoreConfig = GetSkillScoreConfig(tmpFilePath);
                SkillScoreOnlineConfig = GetSkillScoreOnlineConfig(tmpFilePath);
                SkillExamOnlineConfig = GetSkillExamOnlineConfig(tmpFilePath);
            }
            finally
            {
                // The decrypted copy is removed once all settings are read, and also when reading
                // them throws.
                if (File.Exists(tmpFilePath))
                {
                    File.Delete(tmpFilePath);
                }
            }
        }
        /// <summary>
        /// Chooses the background and system name images. The background is taken from the
        /// user-defined image in BMP\UserDefined, then the logo's 1024x768 "Logo" image, then
        /// BMP\CSF.jpg. The logo is taken from the user-defined name image, then an image chosen by
        /// test version and UI language. Its two settings are read through the GetExamSetting
        /// overload that takes no file path.
        /// </summary>
        private void SetSystemJPG()
        {
            string GB = AppDomain.CurrentDomain.BaseDirectory + @"BMP\";

            sBackgroundImageFile = "";
            sCourseBackground = "";

            // An empty setting skips the user-defined lookup entirely.
            string sFile = Common.GetExamSetting("ExamClient", "SpecifiedBackgrondImage", "");
            if (sFile != "")
            {
                // Only the file name of the setting is kept: "D:\pics\bg.jpg" becomes
                // <base>\BMP\UserDefined\bg.jpg. A path that does not exist there leaves the
                // background empty.
                sFile = GB + @"UserDefined\" + Path.GetFileName(sFile);
                if (File.Exists(sFile)) { sBackgroundImageFile = sFile; }
            }
            // The course background is set only when no user-defined background was found.
            // Otherwise it stays "".
            if (sBackgroundImageFile == "")
            {
                // With DefaultLogo "TQC" the file checked is BMP\TQC\1024x768_TQCLogo.jpg.
                if (File.Exists(GB + sDefaultLogo + @"\1024x768_" + sDefaultLogo + "Logo.jpg"))
                {
                    sBackgroundImageFile = GB + sDefaultLogo + @"\1024x768_" + sDefaultLogo + "Logo.jpg";
                }
                // Checked independently of the previous check. With "TQC" this is
                // BMP\TQC\1024x768_TQC.jpg.
                if (File.Exists(GB + sDefaultLogo + @"\1024x768_" + sDefaultLogo + ".jpg"))
                {
                    sCourseBackground = GB + sDefaultLogo + @"\1024x768_" + sDefaultLogo + ".jpg";
                }
            }
            if (sBackgroundImageFile == "")
            {
                // The final fallback is assigned without checking that the file exists.
                sBackgroundImageFile = AppDomain.CurrentDomain.BaseDirectory + @"BMP\CSF.jpg";
            }

            sLOGOFile = "";

            sFile = Common.GetExamSetting("ExamClient", "SpecifiedSysNameImage", "");
            if (sFile != "")
            {
                sFile = GB + @"UserDefined\" + Path.GetFileName(sFile);
                if (File.Exists(sFile)) { sLOGOFile = sFile; }
            }
            // Outside the network version, the built-in single-name image is used in place of
            // the per-logo SystemName.jpg.
            if (mTestVersion != (int)DortaVelCommon.myEnumerator.TestVersion.Network && sLOGOFile == "")
            {
                // Any language other than exactly "zh-tw" gets the English image.
                if (sUILanguage != "zh-tw")
                {
                    sLOGOFile = AppDomain.CurrentDomain.BaseDirectory + @"BMP\SystemName_Single-en.jpg";
                }
                else
                {
                    sLOGOFile = AppDomain.CurrentDomain.BaseDirectory + @"BMP\SystemName_Single.jpg";
                }
            }
            else
            {
                // Reached for the network version, or when a user-defined name image was found. In
                // the second case both checks below are skipped and that image is kept.
                if (sLOGOFile == "")
                {
                    if (File.Exists(GB + sDefaultLogo + @"\SystemName.jpg"))
                    { sLOGOFile = GB + sDefaultLogo + @"\SystemName.jpg"; }
                }
                // The language-based image is assigned without checking that it exists, so
                // sLOGOFile is never left empty.
                if (sLOGOFile == "")
                {
                    if (sUILanguage != "zh-tw")
                    {
                        sLOGOFile = AppDomain.CurrentDomain.BaseDirectory + @"BMP\SystemName-en.jpg";
                    }
                    else
                    {
                        sLOGOFile = AppDomain.CurrentDomain.BaseDirectory + @"BMP\SystemName.jpg";
                    }
                }
            }
        }

        /// <summary>
        /// Win32 declaration for reading one key of one section of an INI file into a caller-sized
        /// buffer.
        /// </summary>
        [DllImport("kernel32", EntryPoint = "GetPrivateProfileString")]
        private static extern int GetPrivateProfileString(string section, string key, string def, StringBuilder retVal, int size, string filePath);

        private static string GetVersion()
        {
            string sVSNO = "";
            try
            {
                string fullName = Assembly.GetExecutingAssembly().GetName().Version.ToString();
                sVSNO = fullName.Substring(0, fullName.LastIndexOf("."));
            }
            catch (Exception ex)
            {
                throw ex;
            }

            return sVSNO;
        }

        /// <summary>
        /// Opens the given .exe.config as a mapped configuration and writes this client's base
        /// directory and local port into appSettings. Both keys must already exist, because the
        /// indexer returns no element for a missing key. Save writes the change back to sFilePath.
        /// </summary>
        public void SaveExamServiceSettings(string sFilePath)
        {
            var configMap = new ExeConfigurationFileMap { ExeConfigFilename = sFilePath };
            Configuration config = ConfigurationManager.OpenMappedExeConfiguration(configMap, ConfigurationUserLevel.None);
            AppSettingsSection appSection = (AppSettingsSection)config.GetSection("appSettings");

            appSection.Settings["RootDir"].Value = AppDomain.CurrentDomain.BaseDirectory;
            appSection.Settings["Port"].Value = sLocalPort;

            config.Save();
        }

        /// <summary>
        /// Adds "@@&lt;IP&gt;" to the userrules list in PAC.txt unless it is already there, then
        /// re-encrypts the file. PAC.txt is a relative path, so it is resolved against the current
        /// working directory, not the application folder.
        /// </summary>
        public void SaveProxySettings(string NewIP)
        {
            modSystem.myLog.WriteLog("SaveProxySettings() : Start to decrypt the config file.");
            modSystem.DoCSFSRTools("/DECRYPT");

            // Returns before any "/ENCRYPT" call when the decrypted file is absent.
            if (!File.Exists("PAC.txt"))
            {
                modSystem.myLog.WriteLog("SaveProxySettings() : The file PAC.txt does not exist.");
                return;
            }

            bool IsAdded = false;
            string[] sCIArray = File.ReadAllLines("PAC.txt", System.Text.Encoding.UTF8);
            bool FindUserRules = false;

            foreach (string item in sCIArray)
            {
                // The opening line must match exactly, with no surrounding spaces. The closing
                // "];" is compared after trimming.
                if (item == "var userrules = [")
                {
                    FindUserRules = true;
                }

                // Scanning stops at the end of the userrules block, so matching text elsewhere in
                // the file does not count as already added.
                if (FindUserRules && item.Trim() == "];")
                {
                    FindUserRules = false; break;
                }

                // The whole rule is matched, quotes included, so 10.0.0.1 is not taken for 10.0.0.12.
                if (FindUserRules && item.ToLower().Contains("\"@@" + NewIP.ToLower() + "\""))
                {
                    IsAdded = true; break;
                }
            }

            if (!IsAdded)
            {
                modSystem.myLog.WriteLog("SaveProxySettings() : Start to add " + NewIP + " to the config file.");

                StringBuilder SB = new StringBuilder();
                foreach (string item in sCIArray)
                {
                    SB.AppendLine(item);

                    // Every line equal to the opener gets a copy, so a file with two such blocks
                    // gains the rule in each.
                    if (item == "var userrules = [")
                    {
                        SB.AppendLine("    \"@@" + NewIP + "\",");
                    }
                }

                modSystem.myLog.WriteLog("SaveProxySettings() : Start to save and encrypt the config file.");
                File.WriteAllText("PAC.txt", SB.ToString(), System.Text.Encoding.UTF8);
                modSystem.DoCSFSRTools("/ENCRYPT");
            }
            // PAC.txt is deleted whether or not it was changed. Any failure to delete it is
            // ignored.
            try { modSystem.myLog.WriteLog("SaveProxySettings() : Start to delete PAC.txt"); File.Delete("PAC.txt"); } catch { }
        }

        #region SkillScoreConfig
        /// <summary>
        /// Reads Count from [SkillAutoScore] and then sections SkillAutoScore1 to SkillAutoScoreN;
        /// Count=2 reads SkillAutoScore1 and SkillAutoScore2. A missing Count gives 0 and an empty
        /// list. Each section yields exactly one entry, with missing keys left as "".
        /// </summary>
        private static List<ScoreConfig> GetSkillScoreConfig(string sTempFile)
        {
            List<ScoreConfig> tmpScoreConfig = new List<ScoreConfig>();

            string sSection = "SkillAutoScore";
            int mCount = Convert.ToInt32(Common.GetExamSetting(sSection, "Count", "0", sTempFile));
            // Read once from the base section and copied onto every entry.
            string tmpScoreFiles = Common.GetExamSetting(sSection, "ScoreFiles", "", sTempFile);
            for (int i = 1; i <= mCount; i++)
            {
                ScoreConfig tmpConfig = new ScoreConfig();

                tmpConfig.ItemClassNo = Common.GetExamSetting(sSection + i.ToString(), "ItemClassNo", "", sTempFile);
                tmpConfig.SubjectNo = Common.GetExamSetting(sSection + i.ToString(), "SubjectNo", "", sTempFile);
                tmpConfig.PaperNo = Common.GetExamSetting(sSection + i.ToString(), "PaperNo", "", sTempFile);
                tmpConfig.DirNo = Common.GetExamSetting(sSection + i.ToString(), "DirNo", "", sTempFile);
                tmpConfig.ScoreEXE = Common.GetExamSetting(sSection + i.ToString(), "ScoreEXE", "", sTempFile);
                tmpConfig.ScoreFiles = tmpScoreFiles;

                tmpScoreConfig.Add(tmpConfig);
            }

            return tmpScoreConfig;
        }
        #endregion
        #region SkillScoreOnlineConfig
        /// <summary>
        /// Reads Count from [SkillScoreOnline] and then each numbered section. A section with an
        /// empty PaperNo is skipped. Otherwise its PaperNo is split on '|' and each piece becomes
        /// its own entry sharing that section's other values, so "P1|P2" yields two entries.
        /// </summary>
        private static List<ScoreOnlineConfig> GetSkillScoreOnlineConfig(string sTempFile)
        {
            List<ScoreOnlineConfig> tmpOnlineConfig = new List<ScoreOnlineConfig>();

            string sSection = "SkillScoreOnline";
            int mCount = Convert.ToInt32(Common.GetExamSetting(sSection, "Count", "0", sTempFile));
            string tmpScoreFiles = Common.GetExamSetting(sSection, "ScoreFiles", "", sTempFile);
            for (int i = 1; i <= mCount; i++)
            {
                string tmpPaperNo = Common.GetExamSetting(sSection + i.ToString(), "PaperNo", "", sTempFile);
                if (tmpPaperNo != "")
                {
                    string[] tmpArray = tmpPaperNo.Split('|');
                    string tmpItemClassNo = Common.GetExamSetting(sSection + i.ToString(), "ItemClassNo", "", sTempFile);
                    string tmpScoreLIB = Common.GetExamSetting(sSection + i.ToString(), "ScoreLIB", "", sTempFile);
                    string tmpScoreOnlinePath = Common.GetExamSetting(sSection + i.ToString(), "ScoreOnlinePath", "", sTempFile);
                    string tmpScoreResult = Common.GetExamSetting(sSection + i.ToString(), "ScoreResult", "", sTempFile);
                    string tmpScoreClear = Common.GetExamSetting(sSection + i.ToString(), "ScoreClear", "", sTempFile);

                    foreach (string item in tmpArray)
                    {
                        // Skips empty pieces, so a leading, trailing or doubled bar ("P1||P2|")
                        // adds no blank entries.
                        if ((item??"") != "")
                        {
                            ScoreOnlineConfig tmpConfig = new ScoreOnlineConfig();
                            tmpConfig.ItemClassNo = tmpItemClassNo;
                            tmpConfig.PaperNo = item;
                            tmpConfig.ScoreLIB = tmpScoreLIB;
                            tmpConfig.ScoreOnlinePath = tmpScoreOnlinePath;
                            tmpConfig.ScoreResult = tmpScoreResult;
                            tmpConfig.ScoreClear = tmpScoreClear;
                            tmpConfig.ScoreFiles = tmpScoreFiles;

                            tmpOnlineConfig.Add(tmpConfig);
                        }
                    }
                }
            }

            return tmpOnlineConfig;
        }
        #endregion
        #region SkillExamOnlineConfig
        /// <summary>
        /// Works like the score-online reader, but splits SubjectNo on '|' and carries button
        /// image, exam path, HMAC key and use status instead of score files. Sections with an empty
        /// SubjectNo add nothing.
        /// </summary>
        private static List<ExamOnlineConfig> GetSkillExamOnlineConfig(string sTempFile)
        {
            List<ExamOnlineConfig> tmpOnlineConfig = new List<ExamOnlineConfig>();

            string sSection = "SkillExamOnline";
            int mCount = Convert.ToInt32(Common.GetExamSetting(sSection, "Count", "0", sTempFile));
            for (int i = 1; i <= mCount; i++)
            {
                string tmpSubjectNo = Common.GetExamSetting(sSection + i.ToString(), "SubjectNo", "", sTempFile);
                if (tmpSubjectNo != "")
                {
                    // "S1|S2" yields two entries with identical settings apart from SubjectNo.
                    string[] tmpArray = tmpSubjectNo.Split('|');
                    string tmpItemClassNo = Common.GetExamSetting(sSection + i.ToString(), "ItemClassNo", "", sTempFile);
                    string tmpButtonImage = Common.GetExamSetting(sSection + i.ToString(), "ButtonImage", "", sTempFile);
                    string tmpExamPath = Common.GetExamSetting(sSection + i.ToString(), "ExamPath", "", sTempFile);
                    string tmpHMACKey = Common.GetExamSetting(sSection + i.ToString(), "HMACKey", "", sTempFile);
                    string tmpUseStatus = Common.GetExamSetting(sSection + i.ToString(), "UseStatus", "", sTempFile);

                    foreach (string item in tmpArray)
                    {
                        if ((item??"") != "")
                        {
                            ExamOnlineConfig tmpConfig = new ExamOnlineConfig();
                            tmpConfig.ItemClassNo = tmpItemClassNo;
                            tmpConfig.SubjectNo = item;
                            tmpConfig.ButtonImage = tmpButtonImage;
                            tmpConfig.ExamPath = tmpExamPath;
                            tmpConfig.HMACKey = tmpHMACKey;
                            tmpConfig.UseStatus = tmpUseStatus;

                            tmpOnlineConfig.Add(tmpConfig);
                        }
                    }
                }
            }

            return tmpOnlineConfig;
        }
        #endregion
    }
}
