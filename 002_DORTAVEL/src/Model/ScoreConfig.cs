namespace DORTAVEL.Model
{
    //閱卷系統的設定檔欄位
    class ScoreConfig
    {
        /// <summary>
        /// 職類代號
        /// </summary>
        public string ItemClassNo { get; set; }

        /// <summary>
        /// 項目代號
        /// </summary>
        public string SubjectNo { get; set; }

        /// <summary>
        /// 試卷代號
        /// </summary>
        public string PaperNo { get; set; }

        /// <summary>
        /// 傳進 Score.exe 要讀取考生資料或考生照片的磁碟目錄代號
        /// </summary>
        public string DirNo { get; set; }

        /// <summary>
        /// 閱卷系統 Score.exe 所在的路徑
        /// </summary>
        public string ScoreEXE { get; set; }

        /// <summary>
        /// 閱卷系統的程式關聯DLL
        /// </summary>
        public string ScoreFiles { get; set; }
    }
}
