/*
 * Client-side exam workflow against a web server. It covers downloading exam settings, answer and
 * exam archives, images, data files and updates; reporting client status; uploading answer
 * packages, score data, check logs and the day's logs; and reading scores from a local Access
 * answer database. Network calls go through ServerTransaction, while file transfer, 7z compression
 * and extraction go through Common. Folder copy and delete go through modSystem. The single shared
 * state is the injected LOG, which every method uses for tracing. Most download methods retry up
 * to three times: the first two failures are only logged, and the last goes to
 * WriteLogAndThrowException, so the caller sees an exception only after three failures.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading;
using DortaVelCommon;
using DortaVelCommon.Model;
using DortaVelCommon.Filter;
using DortaVelCommon.Interface;
using SYSAZAFunctions;
using SYSAZAFunctions.DB;
using NetworkExam.WebAPI;

namespace NetworkExam
{
    /// <summary>
    /// Implements IExamFlow. An instance holds nothing but the logger, so its methods can be called
    /// in any order; the order that matters lives in the file system, such as the TEMP folder and
    /// ANS.BAK folders under the application base directory.
    /// </summary>
    public class ExamFlow : IExamFlow
    {
        /// <summary>
        /// Logger used for every trace line and error in this class. UploadLogFile also reads its
        /// LogDirectoryPath to find the program logs to send.
        /// </summary>
        public LOG _Log { get; set; }

        public ExamFlow(LOG oLog)
        {
            this._Log = oLog;
        }

        /// <summary>
        /// Single attempt, with no retry. A zero-length download is treated as "not on the server":
        /// the empty file is removed, so callers can test File.Exists(sLocalFile) to learn whether
        /// settings were received.
        /// </summary>
        public void DownloadExamIni(string sUrl, string sLocalFile)
        {
            try
            {
                _Log.WriteLog("DownloadExamIni : (start) " + sUrl + " to " + sLocalFile);
                Common.DownloadFile(sUrl, sLocalFile);

                FileInfo oFile = new FileInfo(sLocalFile);
                // The length check expects DownloadFile to have created the file; if it did not,
                // FileInfo.Length throws and the catch below reports it.
                if (oFile.Length == 0)
                {
                    _Log.WriteLog("DownloadExamIni : (finish) The file does not exist.");
                    File.Delete(sLocalFile);
                }
                else
                    _Log.WriteLog("DownloadExamIni : (finish) " + sUrl + " to " + sLocalFile);
            }
            catch (Exception oExc)
            {
                // Every failure, including a download error or a failed delete, is passed to
                // WriteLogAndThrowException with the method name prefixed.
                _Log.WriteLogAndThrowException("DownloadExamIni : " + oExc.Message);
            }
        }

        public bool bManagerAvailable(string sUrl)
        {
            return ServerTransaction.IsManagerAvailable(sUrl);
        }

        public bool bEnabledClientLogin(string sUrl)
        {
            return ServerTransaction.IsLoginAvailable(sUrl);
        }

        /// <summary>
        /// Reports status with up to five attempts, one second apart, so a server that never
        /// answers costs about four seconds before false is returned. Only the fifth failure is
        /// logged; earlier ones are silent.
        /// </summary>
        public bool SendExamStatus(string sUrl, ClientStatusFilter oFilter)
        {
            bool ret = false;

            for (int i = 0; i < 5; i++)
            {
                try
                {
                    ServerTransaction.ReportClientStatus(sUrl, oFilter);
                    ret = true;
                    break;
                }
                catch (Exception e)
                {
                    // With i running 0 to 4, the sleep happens after attempts 0 to 3. Attempt 4
                    // does not sleep and logs the URL with the last exception message.
                    if (i < 4)
                    {
                        Thread.Sleep(1000);
                        continue;
                    }
                    else
                        _Log.WriteLog(sUrl + " " + e.Message);
                }
            }
            return ret;
        }

        /// <summary>
        /// mResultCode is set by ServerTransaction.ExamineeLogin; this method adds no handling of
        /// its own.
        /// </summary>
        public Examinee ExamineeLogin(string sUrl, LoginFilter oFilter,out int mResultCode)
        {
            return ServerTransaction.ExamineeLogin(sUrl, oFilter, out mResultCode);
        }

        public string GetExamWorkerPWD(string sUrl)
        {
            return ServerTransaction.GetExamWorkerPWD(sUrl);
        }

        /// <summary>
        /// Score file names are relative to the application base directory. A null array is
        /// ignored, as are empty names and missing files. Any delete error is swallowed per file,
        /// so one locked file does not stop the rest.
        /// </summary>
        public void DeleteScoreFiles(string[] ScoreFiles)
        {
            if (ScoreFiles == null)
                return;

            foreach (string scoreFile in ScoreFiles)
            {
                try
                {
                    // The base directory string is joined directly to the name, so a name must not
                    // start with a separator. For example "SCORE1.DAT" becomes BaseDirectory plus
                    // "SCORE1.DAT".
                    if (scoreFile != "" && File.Exists(AppDomain.CurrentDomain.BaseDirectory + scoreFile))
                        File.Delete(AppDomain.CurrentDomain.BaseDirectory + scoreFile);
                }
                catch { }
            }
        }

        /// <summary>
        /// Waits for the environment check log that another step writes, then sends the server a
        /// filter that points to where the log can be fetched over HTTP from this machine.
        /// </summary>
        public void UploadCheckLog(string sServerPath, string sLocalIP, string sLocalPort, string sClientVersion)
        {
            // The name is built from today's local date and the machine name, e.g.
            // "20240101_PC01_Environ.log" for a machine called PC01. A date that rolls over at
            // midnight between writing and uploading changes the expected name.
            string CheckLog = DateTime.Now.ToString("yyyyMMdd") + "_" + Environment.MachineName + "_Environ.log";
            int RetryCount = 0;
            // RetryCount 0 to 3 each sleep one second. At RetryCount 4 the missing file throws, so
            // there are five checks over about four seconds. The while condition is never what
            // ends the loop.
            do
            {
                if (File.Exists(AppDomain.CurrentDomain.BaseDirectory + CheckLog))
                {
                    ClientCheckFilter oFilter = new ClientCheckFilter();
                    oFilter.PCName = Environment.MachineName;
                    oFilter.IPAddress = sLocalIP;
                    oFilter.SourcePath = "http://" + sLocalIP + ":" + sLocalPort + "/" + CheckLog;
                    oFilter.ClientVersion = sClientVersion;
                    ServerTransaction.UploadCheckLog(sServerPath, oFilter);
                    return;
                }
                else if (RetryCount == 4)
                {
                    throw new Exception(CheckLog + " does not exist.");
                }
                else
                {
                    RetryCount++;
                    Thread.Sleep(1000);
                }
            }
            while (RetryCount < 5);
        }

        /// <summary>
        /// Same wait-and-retry pattern as UploadCheckLog: five checks, one second apart, then an
        /// exception. Here the file itself is pushed to the server instead of a URL pointing at it.
        /// </summary>
        public void UploadCheckLogAsync(string sServerPath, string sLocalIP, string sLocalPort, string sClientVersion)
        {
            string LocalFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, DateTime.Now.ToString("yyyyMMdd") + "_" + Environment.MachineName + "_Environ.log");
            // The server-side name uses machine and IP, e.g. "PC01_10.0.0.5.log", so one machine
            // at two addresses produces two remote files.
            string RemoteFileName = Environment.MachineName + "_" + sLocalIP + ".log";
            int RetryCount = 0;
            do
            {
                if (File.Exists(LocalFile))
                {
                    ServerTransaction.UploadCheckLogAsync(sServerPath, LocalFile, RemoteFileName, sClientVersion);
                    return;
                }
                else if (RetryCount == 4)
                {
                    throw new Exception(LocalFile + " does not exist.");
                }
                else
                {
                    RetryCount++;
                    Thread.Sleep(1000);
                }
            }
            while (RetryCount < 5);
        }

        /// <summary>
        /// Downloads the answer archive into a folder that is emptied first, then extracts it
        /// there. An empty sLocalPath means an ANS folder under the application base directory.
        /// </summary>
        public void DownloadANSFile(string sServerPath, string DIRADD, string sLocalPath)
        {
            for (int i = 0; i < 3; i++)
            {
                try
                {
                    // Only "+" is escaped in DIRADD, as "%2B", so that a plus sign reaches the
                    // server literally and is not read as a space. No other character is encoded.
                    string sUrl = sServerPath + "?DIRADD=" + DIRADD.Replace("+", "%2B");
                    string sPath = sLocalPath;
                    // The path always ends in a backslash after this, so "D:\\Work" becomes
                    // "D:\\Work\\". The file names appended below rely on that.
                    if (sPath == "")
                        sPath = AppDomain.CurrentDomain.BaseDirectory + "ANS\\";
                    else if (!sPath.EndsWith("\\"))
                        sPath += "\\";
                    // The target folder is deleted and recreated on every attempt, so anything
                    // already in it is lost even when the download then fails.
                    modSystem.DeleteFolder(sPath);
                    Directory.CreateDirectory(sPath);
                    _Log.WriteLog("DownloadANSFile : CreateDirectory => " + sPath);
                    string sLocalFile = sPath + "ANS.tmp";
                    _Log.WriteLog("DownloadANSFile : (start) " + sUrl + " to " + sLocalFile);
                    if (!System.IO.Directory.Exists(sPath)) System.IO.Directory.CreateDirectory(sPath);
                    Common.DownloadFile(sUrl, sLocalFile);

                    // The .tmp file is renamed to .7z before extraction. A zero-length archive is
                    // renamed and deleted without extracting, which leaves an empty folder.
                    // File.Move throws if an ANS.7z from earlier is still there, but the folder
                    // was just recreated.
                    if (File.Exists(sLocalFile))
                    {
                        File.Move(sLocalFile, sLocalFile.Replace("ANS.tmp", "ANS.7z"));
                        sLocalFile = sLocalFile.Replace("ANS.tmp", "ANS.7z");
                        _Log.WriteLog("DownloadANSFile : (finish) " + sLocalFile);
                        FileInfo oFile = new FileInfo(sLocalFile);
                        if (oFile.Length > 0)
                        {
                            Common.DoExtract(sLocalFile, sPath, "");
                            _Log.WriteLog("DownloadANSFile : (finish) unzip " + sLocalFile);
                        }

                        File.Delete(sLocalFile);
                    }

                    break;
                }
                catch (Exception oExc)
                {
                    // The first two failures are tried again; the third is thrown.
                    if (i < 2) _Log.WriteLog("DownloadANSFile : " + oExc.Message);
                    else _Log.WriteLogAndThrowException("DownloadANSFile : " + oExc.Message);
                }
            }
        }

        public bool bLastSCRExisted(string sUrl, UploadANSFilter oFilter)
        {
            return ServerTransaction.IsLastSCRExisted(sUrl, oFilter);
        }

        /// <summary>
        /// Downloads a zipped image set to a fresh temp file name and extracts it into sLocalPath.
        /// The file from GetTempFileName is deleted at once, so only its unique name is used.
        /// </summary>
        public void DownloadExamImageFile(string sServerPath, string sLocalPath)
        {
            for (int i = 0; i < 3; i++)
            {
                try
                {
                    string sUrl = sServerPath;
                    string sLocalFile = Path.GetTempFileName();
                    File.Delete(sLocalFile);
                    _Log.WriteLog("DownloadExamImageFile : (start) " + sUrl + " to " + sLocalFile);
                    Common.DownloadFile(sUrl, sLocalFile);
                    _Log.WriteLog("DownloadExamImageFile : (finish) " + sLocalFile);

                    // The destination folder is cleared only after a file arrived, so a failed
                    // download keeps the old images. A zero-length file still clears the folder
                    // and leaves it empty.
                    if (File.Exists(sLocalFile))
                    {
                        modSystem.DeleteFolder(sLocalPath);
                        Directory.CreateDirectory(sLocalPath);
                        FileInfo oFile = new FileInfo(sLocalFile);
                        if (oFile.Length > 0)
                        {
                            Common.DoExtract(sLocalFile, sLocalPath, "");
                            _Log.WriteLog("DownloadExamImageFile : (finish) unzip " + sLocalFile);
                        }
                        File.Delete(sLocalFile);
                    }

                    break;
                }
                catch (Exception oExc)
                {
                    if (i < 2) _Log.WriteLog("DownloadExamImageFile(Retry=" + i.ToString() + ") : " + oExc.Message);
                    else _Log.WriteLogAndThrowException("DownloadExamImageFile(Retry=" + i.ToString() + ") : " + oExc.Message);
                }
            }
        }

        /// <summary>
        /// Downloads one image file to the exact path sLocalPath, creating its parent folder when
        /// needed. Three attempts, as in the other downloads.
        /// </summary>
        public void DownloadExamImageByFileName(string sServerPath, string FileName, string sLocalPath)
        {
            for (int i = 0; i < 3; i++)
            {
                try
                {
                    // FileName is appended without any escaping, unlike DIRADD elsewhere.
                    string sUrl = sServerPath + "?DIRFile=" + FileName;
                    string sLocalFile = Path.GetTempFileName();
                    File.Delete(sLocalFile);
                    _Log.WriteLog("DownloadExamImageByFileName : (start) " + sUrl + " to " + sLocalFile);
                    Common.DownloadFile(sUrl, sLocalFile);
                    _Log.WriteLog("DownloadExamImageByFileName : (finish) " + sLocalFile);

                    if (File.Exists(sLocalFile))
                    {
                        // The parent folder is taken by removing the file name text, e.g.
                        // "C:\\Img\\a.png" gives "C:\\Img\\". Replace removes every match, so a
                        // folder name that contains the file name text is cut as well.
                        string sCheckFolder = sLocalPath.Replace(Path.GetFileName(sLocalPath), "");
                        if (!Directory.Exists(sCheckFolder)) Directory.CreateDirectory(sCheckFolder);
                        // File.Move throws when sLocalPath already exists; that counts as a failed
                        // attempt and is retried with a new download.
                        File.Move(sLocalFile, sLocalPath);
                        _Log.WriteLog("DownloadExamImageByFileName : (finish) move " + sLocalFile + " to sLocalPath");
                    }

                    break;
                }
                catch (Exception oExc)
                {
                    if (i < 2) _Log.WriteLog("DownloadExamImageByFileName(Retry=" + i.ToString() + ") : " + oExc.Message);
                    else _Log.WriteLogAndThrowException("DownloadExamImageByFileName(Retry=" + i.ToString() + ") : " + oExc.Message);
                }
            }
        }

        /// <summary>
        /// Same flow as DownloadANSFile but with EXAM.tmp and EXAM.7z, and an empty sLocalPath
        /// falls back to a fixed folder on drive C: rather than one under the base directory.
        /// </summary>
        public void DownloadExamFile(string sServerPath, string DIRADD, string sLocalPath)
        {
            for (int i = 0; i < 3; i++)
            {
                try
                {
                    string sUrl = sServerPath + "?DIRADD=" + DIRADD.Replace("+", "%2B");
                    string sPath = sLocalPath;
                    if (sPath == "")
                        sPath = "C:\\ANS.belvifen\\";
                    else if (!sPath.EndsWith("\\"))
                        sPath += "\\";
                    modSystem.DeleteFolder(sPath);
                    Directory.CreateDirectory(sPath);
                    string sLocalFile = sPath + "EXAM.tmp";
                    _Log.WriteLog("DownloadExamFile : (start) " + sUrl + " to " + sLocalFile);
                    if (!System.IO.Directory.Exists(sPath)) System.IO.Directory.CreateDirectory(sPath);
                    Common.DownloadFile(sUrl, sLocalFile);

                    if (File.Exists(sLocalFile))
                    {
                        File.Move(sLocalFile, sLocalFile.Replace("EXAM.tmp", "EXAM.7z"));
                        sLocalFile = sLocalFile.Replace("EXAM.tmp", "EXAM.7z");
                        _Log.WriteLog("DownloadExamFile : (finish) " + sLocalFile);
                        FileInfo oFile = new FileInfo(sLocalFile);
                        if (oFile.Length > 0)
                        {
                            Common.DoExtract(sLocalFile, sPath, "");
                            _Log.WriteLog("DownloadExamFile : (finish) unzip " + sLocalFile);
                        }
                        File.Delete(sLocalFile);
                    }
                    break;
                }
                catch (Exception oExc)
                {
                    if (i < 2) _Log.WriteLog("DownloadExamFile(Retry=" + i.ToString() + ") : " + oExc.Message);
                    else _Log.WriteLogAndThrowException("DownloadExamFile(Retry=" + i.ToString() + ") : " + oExc.Message);
                }
            }
        }

        /// <summary>
        /// Downloads to a temp file and swaps it into sLocalFile only when the download is
        /// non-empty. An empty response therefore leaves any existing sLocalFile untouched.
        /// </summary>
        public void DownloadDATFile(string sServerPath, string DIRADD, string sLocalFile)
        {
            for (int i = 0; i < 3; i++)
            {
                try
                {
                    string sUrl = sServerPath + "?DIRADD=" + DIRADD.Replace("+", "%2B");
                    string sTempFile = Path.GetTempFileName();
                    File.Delete(sTempFile);
                    _Log.WriteLog("DownloadDATFile : (start) " + sUrl + " to " + sTempFile);
                    Common.DownloadFile(sUrl, sTempFile);
                    _Log.WriteLog("DownloadDATFile : (finish) " + sTempFile);

                    FileInfo oFile = new FileInfo(sTempFile);
                    // Deleting the zero-length temp file here makes the File.Exists test below
                    // false, which is what skips the replace.
                    if (oFile.Length == 0) File.Delete(sTempFile);

                    if (File.Exists(sTempFile))
                    {
                        // The old file is removed first because File.Move will not overwrite an
                        // existing destination.
                        if (File.Exists(sLocalFile)) File.Delete(sLocalFile);
                        File.Move(sTempFile, sLocalFile);
                    }

                    break;
                }
                catch (Exception oExc)
                {
                    if (i < 2) _Log.WriteLog("DownloadDATFile(Retry=" + i.ToString() + ") : " + oExc.Message);
                    else _Log.WriteLogAndThrowException("DownloadDATFile(Retry=" + i.ToString() + ") : " + oExc.Message);
                }
            }
        }

        /// <summary>
        /// Restores the backup that UploadANSFile keeps. ANS.BAK at the root of the drive that
        /// sLocalPath names is copied into sLocalPath and then deleted. After that, every file
        /// directly inside sLocalPath is deleted, while subfolders and their contents stay.
        /// </summary>
        public void ReserveANSBAK(string sLocalPath)
        {
            try
            {
                // Only the first character of sLocalPath is used as the drive letter, e.g.
                // "D:\\ANS" gives "D:\\ANS.BAK". A relative or UNC path gives a meaningless drive.
                string SrcCopyPath = sLocalPath.Substring(0, 1) + ":\\ANS.BAK";
                modSystem.CopyFolder(SrcCopyPath, sLocalPath, _Log);
                modSystem.DeleteFolder(SrcCopyPath);

                // Each delete failure is ignored, so a locked file stays and the loop goes on.
                foreach (string f in Directory.GetFiles(sLocalPath, "*.*", SearchOption.TopDirectoryOnly))
                {
                    try { File.Delete(f); }
                    catch { }
                }
            }
            catch (Exception oExc)
            {
                _Log.WriteLogAndThrowException("ReserveANSBAK : " + oExc.Message);
            }
        }

        /// <summary>
        /// Builds the same DIRADD query as the downloads, with "+" sent as "%2B", and returns the
        /// server's text unchanged.
        /// </summary>
        public string GetExamSkillTBList(string sServerPath, string DIRADD)
        {
            string sUrl = sServerPath + "?DIRADD=" + DIRADD.Replace("+", "%2B");
            return ServerTransaction.GetExamSkillTBList(sUrl);
        }

        /// <summary>
        /// Single attempt; log lines use the name DownloadPDFFile. A zero-length download is
        /// deleted, so the file exists afterwards only when content came back.
        /// </summary>
        public void DownloadExamPaper(string sServerPath, string DIRADD, string sLocalFile)
        {
            try
            {
                string sUrl = sServerPath + "?DIRADD=" + DIRADD.Replace("+", "%2B");
                _Log.WriteLog("DownloadPDFFile : (start) " + sUrl + " to " + sLocalFile);
                Common.DownloadFile(sUrl, sLocalFile);

                _Log.WriteLog("DownloadPDFFile : (finish) " + sUrl + " to " + sLocalFile);
                FileInfo oFile = new FileInfo(sLocalFile);
                if (oFile.Length == 0) File.Delete(sLocalFile);
            }
            catch (Exception oExc)
            {
                _Log.WriteLogAndThrowException("DownloadPDFFile : " + oExc.Message);
            }
        }

        /// <summary>
        /// DIRADD is not used; the file is fetched from sServerPath as given. A zero-length result
        /// is deleted, as in DownloadExamPaper.
        /// </summary>
        public void DownloadEmptyANSDB(string sServerPath, string DIRADD, string sLocalFile)
        {
            try
            {
                string sUrl = sServerPath;
                _Log.WriteLog("DownloadEmptyANSDB : (start) " + sUrl + " to " + sLocalFile);
                Common.DownloadFile(sUrl, sLocalFile);

                _Log.WriteLog("DownloadEmptyANSDB : (finish) " + sUrl + " to " + sLocalFile);
                FileInfo oFile = new FileInfo(sLocalFile);
                if (oFile.Length == 0) File.Delete(sLocalFile);
            }
            catch (Exception oExc)
            {
                _Log.WriteLogAndThrowException("DownloadEmptyANSDB : " + oExc.Message);
            }
        }

        /// <summary>
        /// This and the three methods after it wrap one ServerTransaction query each. Errors go to
        /// WriteLogAndThrowException with the method name, and the list stays null only if that
        /// call returns.
        /// </summary>
        public List<SELANS> GetSCRSELANSData(string sServerPath, ExamDataFilter oFilter)
        {
            List<SELANS> lstData = null;
            try
            {
                lstData = ServerTransaction.GetSCRSELANS(sServerPath, oFilter);
            }
            catch (Exception oExc)
            {
                _Log.WriteLogAndThrowException("GetSCRSELANSData : " + oExc.Message);
            }
            return lstData;
        }

        public List<APANS> GetSCRAPANSData(string sServerPath, ExamDataFilter oFilter)
        {
            List<APANS> lstData = null;
            try
            {
                lstData = ServerTransaction.GetSCRAPANS(sServerPath, oFilter);
            }
            catch (Exception oExc)
            {
                _Log.WriteLogAndThrowException("GetSCRAPANSData : " + oExc.Message);
            }
            return lstData;
        }

        public List<CSFAP> GetCSFAPData(string sServerPath, ExamDataFilter oFilter)
        {
            List<CSFAP> lstData = null;
            try
            {
                lstData = ServerTransaction.GetCSFAP(sServerPath, oFilter);
            }
            catch (Exception oExc)
            {
                _Log.WriteLogAndThrowException("GetCSFAPData : " + oExc.Message);
            }
            return lstData;
        }

        public List<CSFSEL> GetCSFSELData(string sServerPath, ExamDataFilter oFilter)
        {
            List<CSFSEL> lstData = null;
            try
            {
                lstData = ServerTransaction.GetCSFSEL(sServerPath, oFilter);
            }
            catch (Exception oExc)
            {
                _Log.WriteLogAndThrowException("GetCSFSELData : " + oExc.Message);
            }
            return lstData;
        }

        public bool UploadFileAsync(string sServerPath, UploadANSFilter oFilter, string sLocalFile)
        {
            bool ret = false;
            string sUrl = sServerPath;
            if (sUrl.EndsWith("/"))
                sUrl = sUrl.Substring(0, sUrl.Length - 1);
            sUrl += "Async";
            try
            {
                ServerTransaction.UploadFileAsync(sUrl, oFilter, sLocalFile);
                ret = true;
            }
            catch (Exception oExc)
            {
                _Log.WriteLog("Fail to UploadFileAsync(" + oFilter.SourcePath + ") to " + sUrl + " : " + oExc.Message);
            }

            return ret;
        }

        /// <summary>
        /// UploadScoreReport, UploadDATFile and the later Upload methods turn any exception into a
        /// log line and a false result.
        /// </summary>
        public bool UploadScoreReport(string sServerPath, UploadANSFilter oFilter)
        {
            bool ret = false;
            try
            {
                ServerTransaction.UploadScoreReport(sServerPath, oFilter);
                ret = true;
            }
            catch (Exception oExc)
            {
                _Log.WriteLog("Fail to UploadScoreReport(" + oFilter.SourcePath + ") : " + oExc.Message);
            }

            return ret;
        }

        public bool UploadDATFile(string sServerPath, UploadANSFilter oFilter)
        {
            bool ret = false;

            try
            {
                ServerTransaction.UploadDATFile(sServerPath, oFilter);
                ret = true;
            }
            catch (Exception oExc)
            {
                _Log.WriteLog("Fail to UploadDATFile(" + oFilter.SourcePath + ") : " + oExc.Message);
            }

            return ret;
        }

        /// <summary>
        /// Collects today's .log files from the logger's folder and the base directory, compresses
        /// them into sZipFile and uploads it. mUploadMethod 1 uses the Async endpoint; any other
        /// value uses ServerTransaction.UploadANSFile. Returns true only when a zip exists and the
        /// upload did not throw.
        /// </summary>
        public bool UploadLogFile(string sServerPath, UploadANSFilter oFilter, string sZipFile, int mUploadMethod = 0)
        {
            bool bResult = false;

            if (File.Exists(sZipFile))
                File.Delete(sZipFile);

            // Keys are bare file names. If both folders hold a same-named log created today,
            // Dictionary.Add throws, and since this runs outside the try, the exception leaves the
            // method. Only the creation date is compared, so a log created yesterday and written
            // today is left out.
            Dictionary<string, string> fileLists = new Dictionary<string, string>();

            //Program log
            IEnumerable<string> lst = from file in new DirectoryInfo(_Log.LogDirectoryPath).GetFiles("*.log")
                                      where file.CreationTime.Date == DateTime.Now.Date
                                      select file.FullName;
            if (lst != null)
            {
                foreach (string programFile in lst)
                {
                    fileLists.Add(Path.GetFileName(programFile), programFile);
                }
            }

            //Import log
            lst = from file in new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory).GetFiles("*.log")
                  where file.CreationTime.Date == DateTime.Now.Date
                  select file.FullName;
            if (lst != null)
            {
                foreach (string importFile in lst)
                {
                    fileLists.Add(Path.GetFileName(importFile), importFile);
                }
            }

            // With no logs from today, nothing is compressed, no zip exists, and the method
            // returns false without contacting the server.
            if (fileLists.Count > 0)
            {
                //DoCompress
                Common.DoCompress(sZipFile, fileLists, "", 3);
            }

            if (File.Exists(sZipFile))
            {
                try
                {
                    if (mUploadMethod == 1)
                    {
                        if (!UploadFileAsync(sServerPath, oFilter, sZipFile))
                            throw new Exception("UploadFileAsync() return false.");
                    }
                    else
                        ServerTransaction.UploadANSFile(sServerPath, oFilter);
                    bResult = true;
                }
                catch (Exception oExc)
                {
                    _Log.WriteLog("Fail to UploadLogFile(" + sZipFile + ") : " + oExc.Message);
                }
            }
            fileLists.Clear();

            return bResult;
        }

        /// <summary>
        /// Resends an already built zip. bResult is set after the if, so a missing zip returns true
        /// with nothing uploaded; only an upload exception or a false from UploadFileAsync gives
        /// false.
        /// </summary>
        public bool UploadANSFileRetry(string sServerPath, UploadANSFilter oFilter, string sZipFile, int mUploadMethod = 0)
        {
            bool bResult = false;

            //Upload ANS
            try
            {
                if (File.Exists(sZipFile))
                {
                    _Log.WriteLog("Start to UploadANSFileRetry by " + sServerPath);
                    if (mUploadMethod == 1)
                    {
                        if (!UploadFileAsync(sServerPath, oFilter, sZipFile))
                            throw new Exception("UploadFileAsync() return false.");
                    }
                    else
                        ServerTransaction.UploadANSFile(sServerPath, oFilter);
                }
                bResult = true;
            }
            catch (Exception oExc)
            {
                _Log.WriteLog("Fail to UploadANSFileRetry(" + sZipFile + ") : " + oExc.Message);
            }

            return bResult;
        }

        /// <summary>
        /// Deletes any earlier zip, builds a new one according to ProgressProcessType and uploads it
        /// by the chosen method.
        /// </summary>
        public bool UploadANSFile(string sServerPath, UploadANSFilter oFilter, string sZipFile, string sANSFilePath, int ProgressProcessType, string[] ScoreFiles, int mUploadMethod = 0)
        {
            bool bResult = false;

            if (File.Exists(sZipFile))
                File.Delete(sZipFile);

            // Type 0 sends the whole answer folder. It is first copied to ANS.BAK on the same
            // drive, and the zip is built from that copy, not from sANSFilePath.
            if (ProgressProcessType == 0)
            {
                string SrcCopyPath = sANSFilePath.Substring(0, 1) + ":\\ANS.BAK";
                modSystem.CopyFolder(sANSFilePath, SrcCopyPath, _Log);

                _Log.WriteLog("Start to DoCompressDir(" + SrcCopyPath + " to " + sZipFile + ")");
                // A compress result other than 1 is only logged. The upload step below then simply
                // finds no zip.
                if (Common.DoCompressDir(SrcCopyPath, sZipFile, "", "", 3, true) != 1)
                {
                    _Log.WriteLog("Compress Folder return 0 => " + SrcCopyPath);
                }

                try
                {
                    if (File.Exists(sZipFile))
                    {
                        if (mUploadMethod == 1)
                        {
                            _Log.WriteLog("Start to UploadFileAsync by " + sServerPath);
                            if (!UploadFileAsync(sServerPath, oFilter, sZipFile))
                                throw new Exception("UploadFileAsync() return false.");
                        }
                        else
                        {
                            _Log.WriteLog("Start to UploadANSFile by " + sServerPath);
                            ServerTransaction.UploadANSFile(sServerPath, oFilter);
                        }
                    }

                    // Reached whenever no exception was raised, so a compress that produced no zip
                    // still returns true in this branch.
                    bResult = true;
                }
                catch (Exception oExc)
                {
                    _Log.WriteLog("Fail to UploadANSFile(" + sZipFile + ")" + oExc.Message);
                }
            }
            else if (ProgressProcessType == 1)
            {
                // Type 1 sends only the TEMP\ANS.MDB answer database and the named score files
                // that exist, each stored in the zip under its bare name.
                Dictionary<string, string> fileLists = new Dictionary<string, string>();
                if (File.Exists(AppDomain.CurrentDomain.BaseDirectory + "TEMP\\ANS.MDB"))
                    fileLists.Add("ANS.MDB", AppDomain.CurrentDomain.BaseDirectory + "TEMP\\ANS.MDB");

                if (ScoreFiles != null)
                {
                    foreach (string scoreFile in ScoreFiles)
                    {
                        if (scoreFile != "" && File.Exists(AppDomain.CurrentDomain.BaseDirectory + scoreFile))
                            fileLists.Add(scoreFile, AppDomain.CurrentDomain.BaseDirectory + scoreFile);
                    }
                }

                // Without any file there is no zip, and bResult stays false.
                if (fileLists.Count > 0)
                {
                    //DoCompress
                    _Log.WriteLog("Start to DoCompress " + fileLists.Count + " Files to " + sZipFile);
                    Common.DoCompress(sZipFile, fileLists, "", 3);
                }

                if (File.Exists(sZipFile))
                {
                    try
                    {
                        if (File.Exists(sZipFile))
                        {
                            if (mUploadMethod == 1)
                            {
                                _Log.WriteLog("Start to UploadFileAsync by " + sServerPath);
                                if (!UploadFileAsync(sServerPath, oFilter, sZipFile))
                                    throw new Exception("UploadFileAsync() return false.");
                            }
                            else
                            {
                                _Log.WriteLog("Start to UploadANSFile by " + sServerPath);
                                ServerTransaction.UploadANSFile(sServerPath, oFilter);
                            }
                        }

                        bResult = true;
                    }
                    catch (Exception oExc)
                    {
                        _Log.WriteLog("Fail to UploadANSFile(" + sZipFile + ") : " + oExc.Message);
                    }
                }

                //Copy file to ANS.BAK
                foreach (KeyValuePair<string, string> item in fileLists)
                {
                    try
                    {
                        File.Copy(item.Value, sANSFilePath.Substring(0, 1) + ":\\ANS.BAK\\" + Path.GetFileName(item.Value), true);
                        File.Delete(item.Value);
                    }
                    catch
                    {
                    }
                }

                fileLists.Clear();
            }

            return bResult;
        }

        public bool UploadOAANS(string sServerPath, UploadANSFilter oFilter)
        {
            bool ret = false;

            try
            {
                ServerTransaction.UploadOAANS(sServerPath, oFilter);
                ret = true;
            }
            catch (Exception oExc)
            {
                _Log.WriteLog("Fail to UploadOAANS(" + oFilter.SourcePath + ") : " + oExc.Message);
            }

            return ret;
        }

        public bool UploadAPANS(string sServerPath, ExamDataFilter oFilter)
        {
            bool ret = false;

            try
            {
                ServerTransaction.UploadAPANS(sServerPath, oFilter);
                ret = true;
            }
            catch (Exception oExc)
            {
                _Log.WriteLog("Fail to UploadAPANS() : " + oExc.Message);
            }

            return ret;
        }

        public bool UploadSELANS(string sServerPath, ExamDataFilter oFilter)
        {
            bool ret = false;

            try
            {
                ServerTransaction.UploadSELANS(sServerPath, oFilter);
                ret = true;
            }
            catch (Exception oExc)
            {
                _Log.WriteLog("Fail to UploadSELANS() : " + oExc.Message);
            }

            return ret;
        }

        public bool UploadSCORE(string sServerPath, ExamDataFilter oFilter)
        {
            bool ret = false;

            try
            {
                ServerTransaction.UploadSCORE(sServerPath, oFilter);
                ret = true;
            }
            catch (Exception oExc)
            {
                _Log.WriteLog("Fail to UploadSCORE() : " + oExc.Message);
            }

            return ret;
        }

        /// <summary>
        /// The client name is added as a ClientName query value without escaping;
        /// HaveUpdateFileManual passes the URL unchanged.
        /// </summary>
        public bool HaveUpdateFile(string sServerPath, string sClientName)
        {
            return ServerTransaction.HaveUpdateFile(sServerPath + "?ClientName=" + sClientName);
        }

        public bool HaveUpdateFileManual(string sServerPath)
        {
            return ServerTransaction.HaveUpdateFile(sServerPath);
        }

        /// <summary>
        /// The client name travels in the Message field of a clsMessage body.
        /// </summary>
        public void FilesUpdated(string sUrl, string sClientName)
        {
            var oResult = new clsMessage();
            oResult.Message = sClientName;
            ServerTransaction.FilesUpdated(sUrl, oResult);
        }

        /// <summary>
        /// Same temp-file, clear, extract flow as DownloadExamImageFile. The target folder is
        /// replaced only when a download arrived, and a zero-length archive leaves it empty.
        /// </summary>
        public void DownloadUpdateFile(string sUrl, string sLocalPath)
        {
            for (int i = 0; i < 3; i++)
            {
                try
                {
                    string sLocalFile = Path.GetTempFileName();
                    File.Delete(sLocalFile);
                    _Log.WriteLog("DownloadUpdateFile : (start) " + sUrl + " to " + sLocalFile);
                    Common.DownloadFile(sUrl, sLocalFile);
                    _Log.WriteLog("DownloadUpdateFile : (finish) " + sLocalFile);

                    if (File.Exists(sLocalFile))
                    {
                        modSystem.DeleteFolder(sLocalPath);
                        Directory.CreateDirectory(sLocalPath);
                        FileInfo oFile = new FileInfo(sLocalFile);
                        if (oFile.Length > 0)
                        {
                            Common.DoExtract(sLocalFile, sLocalPath, "");
                            _Log.WriteLog("DownloadUpdateFile : (finish) unzip " + sLocalFile);
                        }
                        File.Delete(sLocalFile);
                    }

                    break;
                }
                catch (Exception oExc)
                {
                    if (i < 2) _Log.WriteLog("DownloadUpdateFile(Retry=" + i.ToString() + ") : " + oExc.Message);
                    else _Log.WriteLogAndThrowException("DownloadUpdateFile(Retry=" + i.ToString() + ") : " + oExc.Message);
                }
            }
        }

        public void DeleteLocalANSFiles(List<string> lstFile, List<string> lstDirectory)
        {
        }

        /// <summary>
        /// Returns a new unique folder path in the user temp directory on every call, ending in a
        /// backslash. The folder is not created here.
        /// </summary>
        public string GetLocalExamImageFolder()
        {
            return Path.GetTempPath() + "DortaVelImage." + Guid.NewGuid().ToString() + "\\";
        }

        /// <summary>
        /// Null lists, empty entries and missing paths are skipped. Unlike DeleteScoreFiles, a
        /// failed delete is not caught and stops the remaining deletions.
        /// </summary>
        public void DeleteLocalTempFiles(List<string> lstFile, List<string> lstDirectory)
        {
            if (lstFile != null)
            {
                foreach (string file in lstFile)
                {
                    if (file != "" && File.Exists(file))
                        File.Delete(file);
                }
            }

            if (lstDirectory != null)
            {
                foreach (string directory in lstDirectory)
                {
                    if (directory != "" && Directory.Exists(directory))
                        modSystem.DeleteFolder(directory);
                }
            }
        }

        /// <summary>
        /// Reads OAANS scores for one ID and exam number from TEMP\ANS.MDB under the base
        /// directory. It returns null when that file is absent, and otherwise an n by 2 array of
        /// [ExamID, Score] strings, trimmed and ordered by ExamID.
        /// </summary>
        public string[,] ClientGetOAANS(string sID, string ExamNo)
        {
            string[,] pQueryResults = null;
            int pCheckDBRecordCounts;

            string ansFile = AppDomain.CurrentDomain.BaseDirectory + "TEMP\\ANS.MDB";
            if (!File.Exists(ansFile))
                return pQueryResults;

            IDatabase oDB = DBFunction.GetDBObject(DBFunction.DBType.Access);
            oDB.sConnectionString = "Provider=Microsoft.Jet.Oledb.4.0;Data Source=" + ansFile + ";Jet OLEDB:Database Password=YOUR_DB_PASSWORD";

            // Single quotes in both values are doubled before being put in the SQL text, so O'Neil
            // becomes O''Neil. A null value is treated as an empty string.
            string sSQL = "select ExamID,Score from OAANS where ID='" + (sID ?? "").Replace("'", "''") + "' and ExamNo='" + (ExamNo ?? "").Replace("'", "''") + "' order by ExamID";
            try
            {
                oDB.SetConnection();
                System.Data.DataRowCollection pScoreHistory;
                oDB.ExecSQL(sSQL, out pCheckDBRecordCounts, out pScoreHistory);
                // The array is sized from the record count that ExecSQL reports, and the loop
                // fills one row per DataRow. The two must agree, or the index runs past the end.
                pQueryResults = new string[pCheckDBRecordCounts, 2];

                int rowIdx = 0;
                foreach (System.Data.DataRow scoreRow in pScoreHistory)
                {
                    pQueryResults[rowIdx, 0] = scoreRow["ExamID"].ToString().Trim();
                    pQueryResults[rowIdx, 1] = scoreRow["Score"].ToString().Trim();
                    rowIdx++;
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                // The connection is closed in finally, so it is released on success and when the
                // query throws.
                oDB.CloseConnection();
                oDB = null;
            }

            return pQueryResults;
        }
    }
}
