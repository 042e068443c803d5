/*
 * Declares the contract between the exam client and the server side: availability and login
 * checks; downloads of settings, papers, images and answer databases; status reports; and uploads
 * of answers, logs and scores. Most members take the server address (sUrl or sServerPath) first,
 * then an exam folder DIRADD or a filter object, and the Filter and Model classes are the shapes
 * that travel. The answer, file and data uploads report success as a bool, while the downloads and
 * the check-log uploads return nothing.
 */
using System.Collections.Generic;
using DortaVelCommon.Filter;
using DortaVelCommon.Model;

namespace DortaVelCommon.Interface
{
    /// <summary>Every call the exam client makes to the exam server, its archives and its local answer database.</summary>
    public interface IExamFlow
    {
        bool bManagerAvailable(string sUrl);
        bool bEnabledClientLogin(string sUrl);
        /// <summary>
        /// The out code gives the login's outcome beside the Examinee; Constant.LoginResult lists
        /// the refusals as negative numbers, with 0 meaning success.
        /// </summary>
        Examinee ExamineeLogin(string sUrl, LoginFilter oFilter, out int mResultCode);
        string GetExamWorkerPWD(string sUrl);
        bool HaveUpdateFile(string sServerPath, string sClientName);
        void DownloadExamIni(string sUrl, string sLocalFile);
        void UploadCheckLog(string sServerPath, string sLocalIP, string sLocalPort, string sClientVersion);
        void UploadCheckLogAsync(string sServerPath, string sLocalIP, string sLocalPort, string sClientVersion);
        bool SendExamStatus(string sUrl, ClientStatusFilter oFilter);
        bool bLastSCRExisted(string sUrl, UploadANSFilter oFilter);
        /// <summary>
        /// DeleteLocalANSFiles and DeleteLocalTempFiles take the same pair of lists, files first
        /// and directories second.
        /// </summary>
        void DeleteLocalANSFiles(List<string> lstFile, List<string> lstDirectory);
        void DownloadDATFile(string sServerPath, string DIRADD, string sLocalFile);
        List<CSFSEL> GetCSFSELData(string sServerPath, ExamDataFilter oFilter);
        List<SELANS> GetSCRSELANSData(string sServerPath, ExamDataFilter oFilter);
        List<CSFAP> GetCSFAPData(string sServerPath, ExamDataFilter oFilter);
        List<APANS> GetSCRAPANSData(string sServerPath, ExamDataFilter oFilter);
        string GetLocalExamImageFolder();
        void DownloadExamImageFile(string sServerPath, string sLocalPath);
        string GetExamSkillTBList(string sServerPath, string DIRADD);
        void DownloadExamFile(string sServerPath, string DIRADD, string sLocalPath);
        void ReserveANSBAK(string sLocalPath);
        void DownloadExamPaper(string sServerPath, string DIRADD, string sLocalFile);
        void DownloadEmptyANSDB(string sServerPath, string DIRADD, string sLocalFile);
        void DownloadANSFile(string sServerPath, string DIRADD, string sLocalPath);
        /// <summary>
        /// mUploadMethod defaults to 0, the method in which the server pulls the file from the
        /// filter's SourcePath URL.
        /// </summary>
        bool UploadANSFile(string sServerPath, UploadANSFilter oFilter, string sZipFile, string sANSFilePath, int ProgressProcessType, string[] ScoreFiles, int mUploadMethod = 0);
        bool UploadANSFileRetry(string sServerPath, UploadANSFilter oFilter, string sZipFile, int mUploadMethod = 0);
        void DeleteScoreFiles(string[] ScoreFiles);
        /// <summary>
        /// Returns a two-dimensional string table and, unlike the other calls, takes no server
        /// address.
        /// </summary>
        string[,] ClientGetOAANS(string sID, string ExamNo);
        bool UploadLogFile(string sServerPath, UploadANSFilter oFilter, string sZipFile, int mUploadMethod = 0);
        void DeleteLocalTempFiles(List<string> lstFile, List<string> lstDirectory);
        bool UploadFileAsync(string sServerPath, UploadANSFilter oFilter, string sLocalFile);
        bool UploadDATFile(string sServerPath, UploadANSFilter oFilter);
        bool UploadScoreReport(string sServerPath, UploadANSFilter oFilter);
        bool UploadOAANS(string sServerPath, UploadANSFilter oFilter);
        bool UploadAPANS(string sServerPath, ExamDataFilter oFilter);
        bool UploadSELANS(string sServerPath, ExamDataFilter oFilter);
        bool UploadSCORE(string sServerPath, ExamDataFilter oFilter);
    }
}
