namespace DORTAVEL.Model
{
    //地端系統的設定檔欄位
    class ScoreOnlineConfig
    {
        /// <summary>
        /// 職類代號
        /// </summary>
        public string ItemClassNo { get; set; }

        /// <summary>
        /// 試卷代號
        /// </summary>
        public string PaperNo { get; set; }

        /// <summary>
        /// 材料庫設置
        /// </summary>
        public string ScoreLIB { get; set; }

        /// <summary>
        /// 網路帳密登入路徑
        /// </summary>
        public string ScoreOnlinePath { get; set; }

        /// <summary>
        /// 正確答案程式路徑
        /// </summary>
        public string ScoreResult { get; set; }

        /// <summary>
        /// Kept as a raw string. Nothing in this class checks or parses it, so any format rule
        /// lives with the code that reads the config.
        /// </summary>
        public string ScoreClear { get; set; }

        /// <summary>
        /// 地端系統所使用到的程式關聯DLL
        /// </summary>
        public string ScoreFiles { get; set; }
    }
}
