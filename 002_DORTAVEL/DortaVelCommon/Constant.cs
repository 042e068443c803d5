namespace DortaVelCommon
{
    public class Constant
    {
        /// <summary>The server's answer to a login (frmLogin: 0 success, -1 to -6 the refusals).</summary>
        public enum LoginResult
        {
            Failure = -1,
            NotExist = -2,
            ErrorExamTime = -3,
            LoginTwice = -4,
            /// <summary>Logged in on another PC: the exam number is reset, and the notice offers the last upload.</summary>
            ExamNoReset = -5
        }

        /// <summary>The status a client reports (3, the end of the skill exam, frmSkillExam sends as a literal).</summary>
        public enum ClientStatus
        {
            ViewNotice = 1,
            Examing = 2,
            SkillScoring = 4,
            Finished = 5
        }
    }
}
