/*
 * Wraps the exam server's web API, one static method per route. Each JSON call gets a new
 * WebClient from NewClient, which is set to UTF-8 with a JSON content type. The call serializes
 * the filter or model with the one shared serializer and deserializes the answer into the type the
 * caller expects. The push methods send a local file's raw bytes as the body, with the filter's
 * fields escaped into the query string. Only IsManagerAvailable turns a failure into a result; in
 * every other method a WebException or a JSON error reaches the caller.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Text;
using System.Web.Script.Serialization;
using DortaVelCommon;
using DortaVelCommon.Filter;
using DortaVelCommon.Model;

namespace NetworkExam.WebAPI
{
    /// <summary>
    /// The exam server's web API. Filters and models travel as JSON; a file travels as the request
    /// body with the filter's fields in the query string. A call that does not succeed throws.
    /// </summary>
    public static class ServerTransaction
    {
        /// <summary>The login answer: the server's result code (0 success, -1 to -6 refusals) and the examinee.</summary>
        public class LoginResult
        {
            public int ResultCode { get; set; }
            public Examinee Examinee { get; set; }
        }

        /// <summary>
        /// Lifting MaxJsonLength past the serializer's default limit lets long record lists, such
        /// as the CSFAP and CSFSEL answers, be read and written without a length exception.
        /// </summary>
        private static readonly JavaScriptSerializer oJson = new JavaScriptSerializer { MaxJsonLength = int.MaxValue };

        private static string Escape(string sValue)
        {
            // A null field becomes an empty value ("FileName=") rather than an
            // ArgumentNullException; other text is percent-encoded, so "a b&c" travels as
            // "a%20b%26c" and cannot split the query string.
            return Uri.EscapeDataString(sValue ?? "");
        }

        private static WebClient NewClient()
        {
            // A new client per call keeps headers from carrying over between calls. The UTF-8
            // encoding makes UploadString send the body and DownloadString read the answer as
            // UTF-8, matching the charset in the header.
            WebClient client = new WebClient { Encoding = Encoding.UTF8 };
            client.Headers[HttpRequestHeader.ContentType] = "application/json; charset=utf-8";
            return client;
        }

        private static T Get<T>(string sUrl)
        {
            // A non-success status makes DownloadString throw a WebException before anything is
            // deserialized.
            using (WebClient client = NewClient())
                return oJson.Deserialize<T>(client.DownloadString(sUrl));
        }

        private static T Post<T>(string sUrl, object oBody)
        {
            // The answer text is read as JSON of type T, so a server answer of "true" gives
            // Post<bool> the value true.
            using (WebClient client = NewClient())
                return oJson.Deserialize<T>(client.UploadString(sUrl, "POST", oJson.Serialize(oBody)));
        }

        private static void Post(string sUrl, object oBody)
        {
            // The answer body is ignored; only a failed status, which throws, tells the caller
            // anything.
            using (WebClient client = NewClient())
                client.UploadString(sUrl, "POST", oJson.Serialize(oBody));
        }

        /// <summary>True when the server answers at all; false, not a throw, when it is down.</summary>
        public static bool IsManagerAvailable(string sUrl)
        {
            // Any exception counts as "down", including a malformed URL, not only a refused
            // connection.
            try
            {
                using (WebClient client = NewClient())
                    client.DownloadString(sUrl);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>Whether the server lets examinees log in now.</summary>
        public static bool IsLoginAvailable(string sUrl)
        {
            return Get<bool>(sUrl);
        }

        public static void ReportClientStatus(string sUrl, ClientStatusFilter oFilter)
        {
            Post(sUrl, oFilter);
        }

        public static Examinee ExamineeLogin(string sUrl, LoginFilter oFilter, out int mResultCode)
        {
            // Properties missing from the answer keep their defaults: ResultCode 0 and Examinee
            // null.
            LoginResult oResult = Post<LoginResult>(sUrl, oFilter);
            mResultCode = oResult.ResultCode;
            return oResult.Examinee;
        }

        public static string GetExamWorkerPWD(string sUrl)
        {
            return Get<string>(sUrl);
        }

        public static void UploadCheckLog(string sUrl, ClientCheckFilter oFilter)
        {
            Post(sUrl, oFilter);
        }

        /// <summary>Sends the log file itself, stored by the server as sRemoteFileName.</summary>
        public static void UploadCheckLogAsync(string sUrl, string sLocalFile, string sRemoteFileName, string sClientVersion)
        {
            // This does not use NewClient because the body is raw file bytes, not JSON. A missing
            // local file throws before any request is made, and UploadData blocks until the server
            // answers.
            using (WebClient client = new WebClient())
                client.UploadData(sUrl + "?FileName=" + Escape(sRemoteFileName) + "&ClientVersion=" + Escape(sClientVersion), "POST", System.IO.File.ReadAllBytes(sLocalFile));
        }

        public static bool IsLastSCRExisted(string sUrl, UploadANSFilter oFilter)
        {
            return Post<bool>(sUrl, oFilter);
        }

        public static string GetExamSkillTBList(string sUrl)
        {
            return Get<string>(sUrl);
        }

        public static List<SELANS> GetSCRSELANS(string sUrl, ExamDataFilter oFilter)
        {
            return Post<List<SELANS>>(sUrl, oFilter);
        }

        public static List<APANS> GetSCRAPANS(string sUrl, ExamDataFilter oFilter)
        {
            return Post<List<APANS>>(sUrl, oFilter);
        }

        public static List<CSFAP> GetCSFAP(string sUrl, ExamDataFilter oFilter)
        {
            return Post<List<CSFAP>>(sUrl, oFilter);
        }

        public static List<CSFSEL> GetCSFSEL(string sUrl, ExamDataFilter oFilter)
        {
            return Post<List<CSFSEL>>(sUrl, oFilter);
        }

        /// <summary>Pushes a file: the body is the file, the query string the filter.</summary>
        public static void UploadFileAsync(string sUrl, UploadANSFilter oFilter, string sLocalFile)
        {
            // For example, PID "A1" and ID "x y" give "?PID=A1&ID=x%20y&…"; null fields are sent
            // empty.
            string sQuery = "?PID=" + Escape(oFilter.PID) + "&ID=" + Escape(oFilter.ID)
                + "&ExamNo=" + Escape(oFilter.ExamNo) + "&ExamPaperNo=" + Escape(oFilter.ExamPaperNo)
                + "&DIRADD=" + Escape(oFilter.DIRADD) + "&FileName=" + Escape(oFilter.FileName);
            using (WebClient client = new WebClient())
                client.UploadData(sUrl + sQuery, "POST", System.IO.File.ReadAllBytes(sLocalFile));
        }

        /// <summary>The server pulls the report from oFilter.SourcePath.</summary>
        public static void UploadScoreReport(string sUrl, UploadANSFilter oFilter)
        {
            Post(sUrl, oFilter);
        }

        public static void UploadDATFile(string sUrl, UploadANSFilter oFilter)
        {
            Post(sUrl, oFilter);
        }

        /// <summary>
        /// Only the JSON filter is sent, as in UploadScoreReport.
        /// </summary>
        public static void UploadANSFile(string sUrl, UploadANSFilter oFilter)
        {
            Post(sUrl, oFilter);
        }

        public static void UploadOAANS(string sUrl, UploadANSFilter oFilter)
        {
            Post(sUrl, oFilter);
        }

        /// <summary>
        /// These send the ExamDataFilter as JSON, with the records carried inside it.
        /// </summary>
        public static void UploadAPANS(string sUrl, ExamDataFilter oFilter)
        {
            Post(sUrl, oFilter);
        }

        public static void UploadSELANS(string sUrl, ExamDataFilter oFilter)
        {
            Post(sUrl, oFilter);
        }

        public static void UploadSCORE(string sUrl, ExamDataFilter oFilter)
        {
            Post(sUrl, oFilter);
        }

        public static bool HaveUpdateFile(string sUrl)
        {
            return Get<bool>(sUrl);
        }

        public static void FilesUpdated(string sUrl, clsMessage oMessage)
        {
            Post(sUrl, oMessage);
        }
    }
}
