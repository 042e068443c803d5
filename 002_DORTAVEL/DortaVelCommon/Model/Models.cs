/*
 * Data shapes for an examinee's login record, the questions and standard answers of an exam, and
 * the examinee's answers and scores. All are plain property bags. Most fields are strings even
 * where they hold numbers or dates, so parsing is left to the code that reads them.
 */
using System.Collections.Generic;

namespace DortaVelCommon.Model
{
    /// <summary>An examinee as the server's login answers; dates yyyyMMdd, times HHmm.</summary>
    public class Examinee
    {
        public string ID { get; set; }
        public string ID_ENC { get; set; }
        public string NAME { get; set; }
        public string PID { get; set; }
        public string EXAMNO { get; set; }
        public string EXAMPLCNO { get; set; }
        public string EXAMPLCNAME { get; set; }
        public string EXAMDATE { get; set; }
        public string BGNTIME { get; set; }
        public string ENDTIME { get; set; }
        public string ITEMCLASSNAME { get; set; }
        public string ITEMNAME { get; set; }
        public string SUBNAME { get; set; }
        public string SubjectNo { get; set; }
        public string MODEL { get; set; }
        public string DIRADD { get; set; }
        public string FileRouteAdd { get; set; }
        public string CARDID { get; set; }
        public string LoginTime { get; set; }
        public string REMARK1 { get; set; }
        public string REMARK2 { get; set; }
        public string REMARK3 { get; set; }
        public string REMARK4 { get; set; }
        public string REMARK5 { get; set; }
        public string REMARK6 { get; set; }
        public string REMARK7 { get; set; }
        public string REMARK8 { get; set; }
        public string REMARK9 { get; set; }
        /// <summary>"full,1,score1,2,score2,..."</summary>
        public string SKILLDIS { get; set; }
        /// <summary>"full,perRight,perWrong"</summary>
        public string COURSEDIS { get; set; }
        public string CLASSROOMNAME { get; set; }
        /// <summary>
        /// The counts and times from here on are ints, while EXAMDATE, BGNTIME and ENDTIME above
        /// stay strings.
        /// </summary>
        public int SKILLNUM { get; set; }
        public int SKILLTIME { get; set; }
        public int COURSETIME { get; set; }
        public int SPENDTIME { get; set; }
        public int CourseSPENDTIME { get; set; }
        public int COURSENUM { get; set; }
        public string SEATNO { get; set; }
        public bool SkillAutoScore { get; set; }
    }

    /// <summary>A course (multiple-choice) question.</summary>
    public class CSFSEL
    {
        /// <summary>
        /// SELANS has a TNO field too, so a course answer can be matched to its question by this
        /// number.
        /// </summary>
        public string TNO { get; set; }
        public string TOPIC { get; set; }
        /// <summary>
        /// PROG1 to PROG4 are four fixed text slots rather than a list, so more slots would need
        /// new properties.
        /// </summary>
        public string PROG1 { get; set; }
        public string PROG2 { get; set; }
        public string PROG3 { get; set; }
        public string PROG4 { get; set; }
        public string ANSWER { get; set; }
        public bool TBMP { get; set; }
        public int TYPE { get; set; }
    }

    /// <summary>An examinee's course answer.</summary>
    public class SELANS
    {
        public string EXAMPLCNO { get; set; }
        public string EXAMNO { get; set; }
        public string ID { get; set; }
        public string TNO { get; set; }
        public string ANSWER { get; set; }
        public int EXAMID { get; set; }
        public int SPENDTIME { get; set; }
    }

    /// <summary>A fill-in question's standard answer; EPSILON "" means 0.</summary>
    public class CSFAP
    {
        /// <summary>
        /// TYPE is a string here, whereas CSFSEL.TYPE is an int.
        /// </summary>
        public string TYPE { get; set; }
        public string ANSWER { get; set; }
        public string EPSILON { get; set; }
        public bool ERRDSCR { get; set; }
    }

    /// <summary>An examinee's fill-in answer.</summary>
    public class APANS
    {
        /// <summary>
        /// Unlike SELANS, APANS has no TNO or SPENDTIME, so EXAMID is its only per-answer number
        /// field.
        /// </summary>
        public string EXAMPLCNO { get; set; }
        public string EXAMNO { get; set; }
        public string ID { get; set; }
        public string ANSWER { get; set; }
        public int EXAMID { get; set; }
    }

    /// <summary>One scored question; TypeNo "1" course, "2" fill-in; updatedt "yyyy/MM/dd HH:mm:ss".</summary>
    public class SCORE
    {
        public string cardid { get; set; }
        public string examno { get; set; }
        public string examplaceno { get; set; }
        /// <summary>
        /// TypeNo holds its codes as text, and score is the only floating-point field, so
        /// fractional points can be kept.
        /// </summary>
        public string TypeNo { get; set; }
        public string tno { get; set; }
        public string answer { get; set; }
        public string ans { get; set; }
        public string updatedt { get; set; }
        public string updateid { get; set; }
        public string errflag { get; set; }
        public int SerialNo { get; set; }
        public double score { get; set; }
    }
}
