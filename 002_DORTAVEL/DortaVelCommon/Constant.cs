namespace DortaVelCommon
{
    public class Constant
    {
        /// <summary>The server's answer to a login (frmLogin: 0 success, -1 to -6 the refusals).</summary>
        public enum LoginResult
        {
            Success = 0,
            Failure = -1,
            NotExist = -2,
            ErrorExamTime = -3,
            LoginTwice = -4,
            /// <summary>Logged in on another PC: the exam number is reset, and the notice offers the last upload.</summary>
            ExamNoReset = -5,
            LoginSystemError = -6
        }

        /// <summary>The status a client reports; EndSkillExam is the literal 3 frmSkillExam sends.</summary>
        public enum ClientStatus
        {
            Login = 0,
            ViewNotice = 1,
            Examing = 2,
            EndSkillExam = 3,
            SkillScoring = 4,
            Finished = 5
        }
    }
}
