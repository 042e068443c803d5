using System.Collections.Generic;

namespace DORTAVEL.Model
{
    /// <summary>
    /// One multiple-choice item. The score report reads only StandardAnswer and ExamineeAnswer,
    /// compared as exact strings. An empty ExamineeAnswer means unanswered, and list order sets the
    /// order of answers in the QR text.
    /// </summary>
    class CSFSELTest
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
        public int SELNO { get; set; }

        /// <summary>
        /// 題目代號
        /// </summary>
        public string TNO { get; set; }

        /// <summary>
        /// 題目是否為圖片 0-文字 1-圖片
        /// </summary>
        public bool TBMP { get; set; }

        /// <summary>
        /// 題目
        /// </summary>
        public string TOPIC { get; set; }

        /// <summary>
        /// 選項
        /// </summary>
        public List<string> PROG { get; set; }

        /// <summary>
        /// 題目類型
        /// </summary>
        public int TYPE { get; set; }

        /// <summary>
        /// 正確答案
        /// </summary>
        public string StandardAnswer { get; set; }

        /// <summary>
        /// 作答答案
        /// </summary>
        public string ExamineeAnswer { get; set; }       

        /// <summary>
        /// 答錯扣分數
        /// </summary>
        public double ERRMinusScore { get; set; }

        /// <summary>
        /// 定擴分數分
        /// </summary>
        public double DefinedScore { get; set; }

        /// <summary>
        /// 得分
        /// </summary>
        public double FinalScore { get; set; }

        /// <summary>
        /// 作答時間 (秒)
        /// </summary>
        public int SPENDTIME { get; set; }

        /// <summary>
        /// 片語標記
        /// </summary>
        public bool bMark { get; set; }
    }
}
