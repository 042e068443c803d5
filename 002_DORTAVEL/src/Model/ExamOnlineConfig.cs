namespace DORTAVEL.Model
{
    //應考系統的設定檔欄位
    class ExamOnlineConfig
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
        /// 抓取ClickOnceBootstrapper路徑上Button.PNG ，作為student.exe Button 圖示
        /// </summary>
        public string ButtonImage { get; set; }

        /// <summary>
        /// 應考系統所在路徑
        /// </summary>
        public string ExamPath { get; set; }

        /// <summary>
        /// 收到加密要求的訊號檔時要回傳 HMACSHA256(訊號檔, Student.Key) 。
        /// </summary>
        public string HMACKey { get; set; }

        /// <summary>
        /// 啟用狀態 Y/N
        /// </summary>
        public string UseStatus { get; set; }
    }
}
