namespace DORTAVEL.Model
{
    /// <summary>
    /// One fill-in item. The score report reads only FinalScore and ExamineeAnswer. A positive
    /// FinalScore counts right, zero with an empty answer counts blank, and other answered items
    /// count wrong.
    /// </summary>
    class CSFAPTest
    {
        /// <summary>
        /// 報名分署代號
        /// </summary>
        public string EXAMPLCNO { get; set; }

        /// <summary>
        /// 期別序號
        /// </summary>
        public string EXAMNO { get; set; }

        /// <summary>
        /// 身分證字號
        /// </summary>
        public string ID { get; set; }

        /// <summary>
        /// 題號
        /// </summary>
        public int ApNo { get; set; }

        /// <summary>
        /// 題型
        /// </summary>
        public string TYPE { get; set; }

        /// <summary>
        /// 標準答案
        /// </summary>
        public string StandardAnswer { get; set; }

        /// <summary>
        /// 忍受誤差
        /// </summary>
        public double EPSILON { get; set; }

        /// <summary>
        /// 是否扣分
        /// </summary>
        public bool ERRDSCR { get; set; }

        /// <summary>
        /// 作答答案
        /// </summary>
        public string ExamineeAnswer { get; set; }

        /// <summary>
        /// 定擴分數
        /// </summary>
        public double DefinedScore { get; set; }

        /// <summary>
        /// 得分
        /// </summary>
        public double FinalScore { get; set; }
    }
}
