/*
 * The filter classes are plain property bags that carry request data to the IExamFlow calls:
 * logins, client status, answer uploads, exam data and client checks. None of them hold logic.
 */
using System.Collections.Generic;
using DortaVelCommon.Model;

namespace DortaVelCommon.Filter
{
    public class ClientStatusFilter
    {
        public string sPID { get; set; }
        public string ID { get; set; }
        public string EXAMPLCNO { get; set; }
        public string EXAMNO { get; set; }
        public string PCName { get; set; }
        /// <summary>
        /// SPENDTIME is a string here, while Examinee and SELANS hold it as an int, so a value
        /// taken from them needs converting.
        /// </summary>
        public string SPENDTIME { get; set; }
        /// <summary>
        /// Takes the numbers of Constant.ClientStatus as a plain int, which also lets the literal 3
        /// for the skill exam's end be sent.
        /// </summary>
        public int ClientStatus { get; set; }
    }

    public class LoginFilter
    {
        public int mTestVersion { get; set; }
        public int mLoginRole { get; set; }
        public string sCardID { get; set; }
        public string sCardPass { get; set; }
        public string sLoginID { get; set; }
    }

    /// <summary>SourcePath is the URL the server pulls the file from (UploadMethod 0).</summary>
    public class UploadANSFilter
    {
        public string PID { get; set; }
        public string ID { get; set; }
        public string ExamNo { get; set; }
        public string ExamPaperNo { get; set; }
        public string DIRADD { get; set; }
        public string FileName { get; set; }
        public string SourcePath { get; set; }
    }

    public class ExamDataFilter
    {
        public string ItemClassNo { get; set; }
        public string ExamPlaceNo { get; set; }
        public string ExamNo { get; set; }
        public string ExamPaperNo { get; set; }
        public string ID { get; set; }
        public string DIRADD { get; set; }
        /// <summary>
        /// UploadAPANS, UploadSELANS and UploadSCORE each take an ExamDataFilter, so this one type
        /// carries the answer lists of all three calls.
        /// </summary>
        public List<APANS> uploadAPANS { get; set; }
        public List<SELANS> uploadSELANS { get; set; }
        public List<SCORE> uploadSCORE { get; set; }
    }

    public class ClientCheckFilter
    {
        public string PCName { get; set; }
        public string IPAddress { get; set; }
        public string SourcePath { get; set; }
        public string ClientVersion { get; set; }
    }
}
