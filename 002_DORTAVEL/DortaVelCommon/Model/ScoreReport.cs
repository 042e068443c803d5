/*
 * A single flat record handed to the report renderer: ScoreReportFunctions.Render wraps one
 * instance in an array as the data source named ScoreReport, so each property name here is a field
 * name the .rdlc template reads. Renaming or removing a property breaks that binding in the
 * template. Every value is a string, numbers and scores included, so formatting is done before the
 * report is filled.
 */
namespace DortaVelCommon.Model
{
    /// <summary>The fields of a score report or check report, as the report templates name them.</summary>
    public class ScoreReport
    {
        public string ReportTitle { get; set; }
        /// <summary>
        /// The image and QR code fields are strings, so a report receives them as paths or text
        /// rather than as image bytes.
        /// </summary>
        public string BackgroundImagePath { get; set; }
        public string LOGOTitlePath { get; set; }
        public string FooterImagePath { get; set; }
        public string CourseName { get; set; }
        public string SKillName { get; set; }
        public string NoticeText { get; set; }
        public string ExamplaceName { get; set; }
        public string ExamDateTime { get; set; }
        public string ClassroomName { get; set; }
        public string SeatNo { get; set; }
        public string ItemName { get; set; }
        public string SubjectName { get; set; }
        public string ExamineeName { get; set; }
        public string ExamineeID { get; set; }
        public string TotalScore { get; set; }
        public string QRCodeFile { get; set; }
        public string CourseTitle { get; set; }
        /// <summary>
        /// Course counts are split into got, lost and none, each with its score, plus the sums.
        /// </summary>
        public string CourseGotNum { get; set; }
        public string CourseLostNum { get; set; }
        public string CourseNoneNum { get; set; }
        public string CourseGotScore { get; set; }
        public string CourseLostScore { get; set; }
        public string CourseSumNum { get; set; }
        public string CourseSumScore { get; set; }
        public string SkillTitle { get; set; }
        public string SkillScore { get; set; }
        public string SkillGot { get; set; }
        /// <summary>
        /// Skill results use twelve fixed Score/Got pairs, so a thirteenth skill needs new
        /// properties and new template fields.
        /// </summary>
        public string Skill1Score { get; set; }
        public string Skill1Got { get; set; }
        public string Skill2Score { get; set; }
        public string Skill2Got { get; set; }
        public string Skill3Score { get; set; }
        public string Skill3Got { get; set; }
        public string Skill4Score { get; set; }
        public string Skill4Got { get; set; }
        public string Skill5Score { get; set; }
        public string Skill5Got { get; set; }
        public string Skill6Score { get; set; }
        public string Skill6Got { get; set; }
        public string Skill7Score { get; set; }
        public string Skill7Got { get; set; }
        public string Skill8Score { get; set; }
        public string Skill8Got { get; set; }
        public string Skill9Score { get; set; }
        public string Skill9Got { get; set; }
        public string Skill10Score { get; set; }
        public string Skill10Got { get; set; }
        public string Skill11Score { get; set; }
        public string Skill11Got { get; set; }
        public string Skill12Score { get; set; }
        public string Skill12Got { get; set; }
        /// <summary>
        /// The fill-in group has the same got, lost, none and sum fields as the course group.
        /// </summary>
        public string FillBlankTitle { get; set; }
        public string FillBlankGotNum { get; set; }
        public string FillBlankGotScore { get; set; }
        public string FillBlankLostNum { get; set; }
        public string FillBlankLostScore { get; set; }
        public string FillBlankNoneNum { get; set; }
        public string FillBlankSumNum { get; set; }
        public string FillBlankSumScore { get; set; }
    }
}
