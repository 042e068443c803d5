namespace DortaVelCommon
{
    public class myEnumerator
    {
        /// <summary>DortaVel.ini [ExamClient] TestVersion.</summary>
        public enum TestVersion { Network = 1, Single = 2 }

        /// <summary>The page frmConfig opens on: the whole settings page, or the server address alone.</summary>
        public enum ConfigFormStartPage { Normal = 0, ManagerIP = 1 }

        public enum LoginRole { Examinee = 0 }
    }
}
