/*
 * Builds per-question records for an examinee's written (CSFSEL) and skill (CSFAP) parts from the
 * answer keys, fills in answers from server rows and from locally saved encrypted dat files,
 * scores them, and sends answers, scores and files to the server through modSystem.examFlow.
 * Examinee, subject and config values come from modSystem, and failures are logged through
 * modSystem.myLog. The dat readers feed the Get*Test builders. Their returned lists must be stored
 * in modSystem.examData before GetScore_Course or GetScore_Skill3 runs, because those methods read
 * them from there. GetFinalScore then combines the part scores, and DeleteANSFiles removes the
 * local answer files.
 */
using DortaVelCommon.Filter;
using DortaVelCommon.Model;
using DortaVelCommon.Service;
using DORTAVEL.Model;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Web;
using System.Web.Script.Serialization;
namespace DORTAVEL
{
    #region 考生資料服務

    /// <summary>
    /// Holds one examinee's question lists and local answer-file names. Most methods read the
    /// current examinee from modSystem. The scoring methods instead take an Examinee, but use it
    /// only for its score-distribution string.
    /// </summary>
    class ExamData
    {
        #region 成員

        /// <summary>
        /// Written-test items. GetScore_Course iterates this list through modSystem.examData, so it
        /// must be filled there before scoring.
        /// </summary>
        public List<CSFSELTest> ListCSFSELTest;
        /// <summary>
        /// Skill-test items whose FinalScore values GetScore_Skill3 adds up.
        /// </summary>
        public List<CSFAPTest> ListCSFAPTest;
        /// <summary>
        /// GetScore_Skill adds the value in column 1 of each row, so every row needs at least two
        /// columns and a numeric second entry.
        /// </summary>
        public string[,] Skillscores;// 技能術科分數
        public String ExamPaperFile = "";
        public String ExamImageFolder = "";
        /// <summary>
        /// Names of the local dat files holding written and skill answers, relative to the
        /// application base directory.
        /// </summary>
        public String DATFileNameCourse = "";
        public String DATFileNameSkill = "";

        #endregion 成員


        #region 建構子

        public ExamData() {
            // The names take the date at construction time, as yyyyMMdd followed by course.dat or
            // skill.dat. They stay fixed if the object outlives that day, so DeleteANSFiles
            // removes the files named here.
            DATFileNameCourse = DateTime.Now.ToString("yyyyMMdd") + "course.dat";
            DATFileNameSkill = DateTime.Now.ToString("yyyyMMdd") + "skill.dat";
        }

        #endregion 建構子

        #region 作業程序

        // 資訊處理技能-術科 CSFAPTest
        public List<CSFAPTest> GetCSFAPTest(List<CSFAP> ListCSFAP,
                                            List<APANS> ListAPANS,
                                            List<CSFAPTest> ListDatANS) {
            // Returns an empty list, not null, when there are no key rows or the examinee's
            // SKILLDIS is empty.
            List<CSFAPTest> ListCSFAPTest = new List<CSFAPTest>();

            if (ListCSFAP != null && ListCSFAP.Count != 0 &&
                modSystem.examinee.SKILLDIS != "") {
                // Question n reads its points from entry 2n of this list: question 1 from index 2,
                // question 2 from index 4. So n questions need at least 2n+1 entries, or the
                // lookup throws out of this method, which has no catch.
                string[] ScoreList = modSystem.examinee.SKILLDIS.Split(',');

                // Questions are numbered 1, 2, 3 by their position in ListCSFAP. That number is
                // the key used to match answers, and it becomes ApNo and EXAMID in uploads.
                int tmpAPNo = 0;
                foreach (CSFAP dataCSFAP in ListCSFAP) {
                    CSFAPTest tempCSFAPTest = new CSFAPTest();
                    tmpAPNo = tmpAPNo + 1;
                    tempCSFAPTest.EXAMPLCNO = modSystem.examinee.EXAMPLCNO;
                    tempCSFAPTest.EXAMNO = modSystem.examinee.EXAMNO;
                    tempCSFAPTest.ID = modSystem.examinee.ID;
                    tempCSFAPTest.ApNo = tmpAPNo;
                    tempCSFAPTest.TYPE = dataCSFAP.TYPE;
                    tempCSFAPTest.StandardAnswer = dataCSFAP.ANSWER;
                    // An empty tolerance string becomes 0.
                    tempCSFAPTest.EPSILON = Convert.ToDouble((dataCSFAP.EPSILON == "") ? "0" : dataCSFAP.EPSILON);
                    tempCSFAPTest.ERRDSCR = dataCSFAP.ERRDSCR;
                    tempCSFAPTest.DefinedScore = Convert.ToDouble(ScoreList[tmpAPNo * 2]);
                    tempCSFAPTest.FinalScore = 0;
                    // Defaults to an empty answer, which the scoring methods treat as unanswered.
                    tempCSFAPTest.ExamineeAnswer = "";

                    // 查給考生作答內容
                    if (ListAPANS != null && ListAPANS.Count != 0) {
                        // Matches the server answer row whose EXAMID equals the question number;
                        // only the first match is used.
                        var read = ListAPANS.Where(x => x.EXAMID == tmpAPNo).FirstOrDefault();
                        if (read != null) {
                            tempCSFAPTest.ExamineeAnswer = read.ANSWER;
                        }
                    }

                    // 考生 dat 檔的考生作答內容
                    if (ListDatANS != null) {
                        // Runs after the server lookup, so an answer saved in the local dat file
                        // replaces any server answer for the same question.
                        var read = ListDatANS.Where(x => x.ApNo == tmpAPNo).FirstOrDefault();
                        if (read != null) {
                            tempCSFAPTest.ExamineeAnswer = read.ExamineeAnswer;
                        }
                    }

                    ListCSFAPTest.Add(tempCSFAPTest);
                }
            }

            return ListCSFAPTest;
        }

        // 資訊處理技能-學科 CSFSELTest
        public List<CSFSELTest> GetCSFSELTest(List<CSFSEL> ListCSFSEL,
                                              List<SELANS> ListSELANS,
                                              List<CSFSELTest> ListDatANS) {
            // Returns an empty list, not null, when there are no key rows or COURSEDIS is empty.
            List<CSFSELTest> ListCSFSELTest = new List<CSFSELTest>();

            if (ListCSFSEL != null && ListCSFSEL.Count != 0 &&
                modSystem.examinee.COURSEDIS != "") {
                // Entry 1 is the points per question and entry 2 the deduction per wrong answer.
                // Every question gets the same pair, so COURSEDIS needs at least three entries.
                string[] ScoreList = modSystem.examinee.COURSEDIS.Split(',');

                int tmpSELNo = 0;
                foreach (CSFSEL dataCSFSEL in ListCSFSEL) {
                    CSFSELTest tempCSFSELTest = new CSFSELTest();
                    tmpSELNo = tmpSELNo + 1;

                    tempCSFSELTest.EXAMPLCNO = modSystem.examinee.EXAMPLCNO;
                    tempCSFSELTest.EXAMNO = modSystem.examinee.EXAMNO;
                    tempCSFSELTest.ID = modSystem.examinee.ID;
                    tempCSFSELTest.SELNO = tmpSELNo;
                    tempCSFSELTest.TNO = dataCSFSEL.TNO;
                    tempCSFSELTest.TBMP = dataCSFSEL.TBMP;
                    tempCSFSELTest.TOPIC = dataCSFSEL.TOPIC;
                    // Options are added in order until the first empty one after PROG1, and PROG1
                    // is always added. For example, PROG1 to PROG3 filled with PROG4 empty gives
                    // three options, while an empty PROG2 stops at one option even if PROG3 is
                    // filled.
                    tempCSFSELTest.PROG = new List<string>();
                    tempCSFSELTest.PROG.Add(dataCSFSEL.PROG1);
                    if (!string.IsNullOrEmpty(dataCSFSEL.PROG2)) {
                        tempCSFSELTest.PROG.Add(dataCSFSEL.PROG2);
                        if (!string.IsNullOrEmpty(dataCSFSEL.PROG3)) {
                            tempCSFSELTest.PROG.Add(dataCSFSEL.PROG3);
                            if (!string.IsNullOrEmpty(dataCSFSEL.PROG4))
                                tempCSFSELTest.PROG.Add(dataCSFSEL.PROG4);
                        }
                    }
                    tempCSFSELTest.TYPE = dataCSFSEL.TYPE;
                    tempCSFSELTest.StandardAnswer = dataCSFSEL.ANSWER;
                    tempCSFSELTest.ERRMinusScore = Convert.ToDouble(ScoreList[2]);
                    tempCSFSELTest.DefinedScore = Convert.ToDouble(ScoreList[1]);
                    tempCSFSELTest.FinalScore = 0;
                    tempCSFSELTest.SPENDTIME = 0;
                    tempCSFSELTest.ExamineeAnswer = "";

                    //依資料表查給考生作答內容
                    if (ListSELANS != null && ListSELANS.Count != 0) {
                        // The server row supplies both the answer and the time spent.
                        var read = ListSELANS.Where(x => x.EXAMID == tmpSELNo).FirstOrDefault();
                        if (read != null) {
                            tempCSFSELTest.ExamineeAnswer = read.ANSWER;
                            tempCSFSELTest.SPENDTIME = read.SPENDTIME;
                        }
                    }
                    // The local dat entry wins for the answer and is the only source of bMark,
                    // while SPENDTIME keeps the server value.
                    if (ListDatANS != null) {
                        var read = ListDatANS.Where(x => x.SELNO == tmpSELNo).FirstOrDefault();
                        if (read != null) {
                            tempCSFSELTest.ExamineeAnswer = read.ExamineeAnswer;
                            tempCSFSELTest.bMark = read.bMark;
                        }
                    }

                    ListCSFSELTest.Add(tempCSFSELTest);
                }
            }

            return ListCSFSELTest;
        }

        /// <summary>
        /// 資訊處理技能-術科答案上傳
        /// </summary>
        /// <param name="tempList"></param>
        public void UploadAPANS(List<CSFAPTest> tempList) {
            try {
                // A null or empty list returns without contacting the server.
                if (tempList == null || tempList.Count == 0)
                    return;

                // Each item maps to an answer row keyed by its question number.
                List<APANS> iList = new List<APANS>();
                foreach (CSFAPTest ti in tempList) {
                    APANS t = new APANS();
                    t.EXAMPLCNO = ti.EXAMPLCNO;//test place(e.g.007)
                    t.EXAMNO = ti.EXAMNO;
                    t.ID = ti.ID;
                    t.EXAMID = ti.ApNo;//test sample no.(e.g.01)
                    t.ANSWER = ti.ExamineeAnswer;
                    iList.Add(t);

                }

                // Exam identifiers come from the current modSystem examinee and subject, not from
                // the items.
                ExamDataFilter vFilter = new ExamDataFilter();
                vFilter.ItemClassNo = modSystem.mySubject.ItemClassNo;
                vFilter.ExamPlaceNo = modSystem.examinee.EXAMPLCNO;
                vFilter.ExamNo = modSystem.examinee.EXAMNO;
                vFilter.ExamPaperNo = modSystem.mySubject.ExamPaperNo;
                vFilter.ID = modSystem.examinee.ID;
                vFilter.DIRADD = modSystem.examinee.DIRADD;
                vFilter.uploadAPANS = iList;

                modSystem.myLog.WriteLog("start to UploadAPANS: " + modSystem.myConfig.sUploadAPANS);

                // A false return from the service is turned into an exception so it reaches the
                // catch below.
                if (!modSystem.examFlow.UploadAPANS(modSystem.myConfig.sUploadAPANS, vFilter))
                    throw new Exception("UploadAPANS return false.");
            }
            catch (Exception e) {
                // Every failure, including the false return above, is rethrown as a new exception
                // whose message starts with the method name, so callers must catch it.
                throw new Exception("UploadAPANS() : " + e.Message);
            }
        }

        /// <summary>
        /// 資訊處理技能-學科答案上傳
        /// </summary>
        /// <param name="tempList"></param>
        public void UploadSELANS(List<CSFSELTest> tempList) {
            try {
                if (tempList == null || tempList.Count == 0)
                    return;

                // Same mapping as UploadAPANS, plus the question's TNO and the time spent.
                List<SELANS> iList = new List<SELANS>();
                foreach (CSFSELTest ti in tempList) {
                    SELANS t = new SELANS();
                    t.EXAMPLCNO = ti.EXAMPLCNO;//test place(e.g.007)
                    t.EXAMNO = ti.EXAMNO;
                    t.ID = ti.ID;
                    t.EXAMID = ti.SELNO;//test sample no.(e.g.01)
                    t.TNO = ti.TNO;
                    t.ANSWER = ti.ExamineeAnswer;
                    t.SPENDTIME = ti.SPENDTIME;
                    iList.Add(t);
                }

                ExamDataFilter vFilter = new ExamDataFilter();
                vFilter.ItemClassNo = modSystem.mySubject.ItemClassNo;
                vFilter.ExamPlaceNo = modSystem.examinee.EXAMPLCNO;
                vFilter.ExamNo = modSystem.examinee.EXAMNO;
                vFilter.ExamPaperNo = modSystem.mySubject.ExamPaperNo;
                vFilter.ID = modSystem.examinee.ID;
                vFilter.DIRADD = modSystem.examinee.DIRADD;
                vFilter.uploadSELANS = iList;
                modSystem.myLog.WriteLog("start to UploadSELANS: " + modSystem.myConfig.sUploadSELANS);

                if (!modSystem.examFlow.UploadSELANS(modSystem.myConfig.sUploadSELANS, vFilter))
                    throw new Exception("UploadSELANS return false.");
            }
            catch (Exception e) {
                throw new Exception("UploadSELANS() : " + e.Message);
            }
        }

        // 資訊處理技能-術科評分上傳
        public void UploadAPSCORE(List<CSFAPTest> tempList) {
            try {
                if (tempList == null || tempList.Count == 0)
                    return;

                // Each score row sends the key, the examinee's answer and the score already held
                // in FinalScore; this method does no grading.
                List<SCORE> iList = new List<SCORE>();
                foreach (CSFAPTest ti in tempList) {
                    SCORE t = new SCORE();
                    t.cardid = ti.ID;
                    t.examno = ti.EXAMNO;
                    t.examplaceno = ti.EXAMPLCNO;
                    t.SerialNo = ti.ApNo;//apno
                    // TypeNo 2 marks skill rows. UploadSELSCORE sends 1 for written rows to the
                    // same sUploadSCORE endpoint.
                    t.TypeNo = "2";
                    t.answer = ti.StandardAnswer;
                    t.ans = ti.ExamineeAnswer;
                    t.score = ti.FinalScore;
                    // The timestamp is local time in the yyyy/MM/dd HH:mm:ss layout.
                    t.updatedt = DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss");
                    t.updateid = "";
                    t.errflag = "0";
                    iList.Add(t);
                }

                ExamDataFilter vFilter = new ExamDataFilter();
                vFilter.ItemClassNo = modSystem.mySubject.ItemClassNo;
                vFilter.ExamPlaceNo = modSystem.examinee.EXAMPLCNO;
                vFilter.ExamNo = modSystem.examinee.EXAMNO;
                vFilter.ExamPaperNo = modSystem.mySubject.ExamPaperNo;
                vFilter.ID = modSystem.examinee.ID;
                vFilter.DIRADD = modSystem.examinee.DIRADD;
                vFilter.uploadSCORE = iList;

                modSystem.myLog.WriteLog("start to UploadAPSCORE: " + modSystem.myConfig.sUploadSCORE);

                if (!modSystem.examFlow.UploadSCORE(modSystem.myConfig.sUploadSCORE, vFilter))
                    throw new Exception("UploadAPSCORE return false;");
            }
            catch (Exception e) {
                // Errors are rethrown with the method name prefixed, as in the answer uploads.
                throw new Exception("UploadAPSCORE() : " + e.Message);
            }
        }

        // 資訊處理技能-學科評分上傳
        public void UploadSELSCORE(List<CSFSELTest> tempList) {
            try {
                if (tempList == null || tempList.Count == 0)
                    return;

                List<SCORE> iList = new List<SCORE>();
                foreach (CSFSELTest ti in tempList) {
                    SCORE t = new SCORE();
                    t.cardid = ti.ID;
                    t.examno = ti.EXAMNO;
                    t.examplaceno = ti.EXAMPLCNO;
                    // SerialNo is the question number and tno the question's TNO, so written rows
                    // carry both.
                    t.SerialNo = ti.SELNO;//selno
                    t.TypeNo = "1";
                    t.tno = ti.TNO;
                    t.answer = ti.StandardAnswer;
                    t.ans = ti.ExamineeAnswer;
                    t.score = ti.FinalScore;
                    t.updatedt = DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss");
                    t.updateid = "";
                    t.errflag = "0";
                    iList.Add(t);
                }

                ExamDataFilter vFilter = new ExamDataFilter();
                vFilter.ItemClassNo = modSystem.mySubject.ItemClassNo;
                vFilter.ExamPlaceNo = modSystem.examinee.EXAMPLCNO;
                vFilter.ExamNo = modSystem.examinee.EXAMNO;
                vFilter.ExamPaperNo = modSystem.mySubject.ExamPaperNo;
                vFilter.ID = modSystem.examinee.ID;
                vFilter.DIRADD = modSystem.examinee.DIRADD;
                vFilter.uploadSCORE = iList;

                modSystem.myLog.WriteLog("start to UploadSELSCORE: " + modSystem.myConfig.sUploadSCORE);

                if (!modSystem.examFlow.UploadSCORE(modSystem.myConfig.sUploadSCORE, vFilter))
                    throw new Exception("UploadSELSCORE return false;");
            }
            catch (Exception e) {
                throw new Exception("UploadSELSCORE() : " + e.Message);
            }
        }

        /// <summary>
        /// 讀取數配box的結果
        /// </summary>
        public List<CSFAPTest> GetAPDATData(string EXAMPLCNO, string EXAMNO, string examineeID, String sFileName) {
            // Stays null when the file is missing or reading fails, and the Get*Test builders
            // accept null as no local answers.
            List<CSFAPTest> datList = null;
            string sSavePath = AppDomain.CurrentDomain.BaseDirectory + sFileName;
            if (File.Exists(sSavePath)) {
                try {
                    JavaScriptSerializer jsSerializer = new JavaScriptSerializer();
                    using (StreamReader str = new StreamReader(sSavePath)) {
                        string strReadToEnd = str.ReadToEnd();
                        // The file holds encrypted JSON as written by WriteDATData. It is
                        // decrypted, read as skill items, then filtered to this examinee's place,
                        // exam number and ID.
                        strReadToEnd = DortaVelCommon.Common.StringDecrypt(strReadToEnd);
                        datList = jsSerializer.Deserialize<List<CSFAPTest>>(strReadToEnd)
                                            .Where(x => x.EXAMPLCNO == EXAMPLCNO
                                                     && x.EXAMNO == EXAMNO
                                                     && x.ID == examineeID).ToList();
                    }
                }
                catch (Exception e) {
                    // Any read, decrypt or parse failure is only logged, and the method then
                    // returns null.
                    modSystem.myLog.WriteLog("GetAPDATData(" + EXAMPLCNO + "," + EXAMNO + "," + examineeID + ") : " + e.Message);
                }
            }

            return datList;
        }

        /// <summary>
        /// 讀取數配box的結果
        /// </summary>
        public List<CSFSELTest> GetSELDATData(string EXAMPLCNO, string EXAMNO, string examineeID, String sFileName) {
            List<CSFSELTest> datList = null;
            string sSavePath = AppDomain.CurrentDomain.BaseDirectory + sFileName;
            if (File.Exists(sSavePath)) {
                try {
                    JavaScriptSerializer jsSerializer = new JavaScriptSerializer();
                    using (StreamReader str = new StreamReader(sSavePath)) {
                        string strReadToEnd = str.ReadToEnd();
                        strReadToEnd = DortaVelCommon.Common.StringDecrypt(strReadToEnd);
                        // Same steps as GetAPDATData, reading written-test items instead.
                        datList = jsSerializer.Deserialize<List<CSFSELTest>>(strReadToEnd)
                                            .Where(x => x.EXAMPLCNO == EXAMPLCNO
                                                     && x.EXAMNO == EXAMNO
                                                     && x.ID == examineeID).ToList();
                    }
                }
                catch (Exception e) {
                    modSystem.myLog.WriteLog("GetSELDATData(" + EXAMPLCNO + "," + EXAMNO + "," + examineeID + ") : " + e.Message);
                }
            }

            return datList;
        }

        /// <summary>
        /// 將ANS寫入dat檔案(for software)
        /// </summary>
        public void WriteDATData(Object tmpList, String sFileName) {
            // 先加密後再寫入
            if (tmpList == null)
                return;

            // Serializes the given object to JSON, encrypts it and overwrites the file under the
            // base directory. A null object writes nothing and leaves any existing file as it is.
            // The readers expect a JSON list, so callers pass the whole answer list.
            try {
                string sSavePath = AppDomain.CurrentDomain.BaseDirectory + sFileName;

                JavaScriptSerializer jsSerializer = new JavaScriptSerializer();
                using (StreamWriter sw = new StreamWriter(sSavePath)) {
                    string sTargetJson = jsSerializer.Serialize(tmpList);
                    string strEncrypt = DortaVelCommon.Common.StringEncrypt(sTargetJson);
                    sw.Write(strEncrypt);
                }
            }
            catch (Exception e) {
                // Write failures are logged, not thrown, so callers are not told the file was not
                // saved.
                modSystem.myLog.WriteLog("WriteDATData() : " + e.Message);
            }
        }

        /// <summary>
        /// 上傳數配box的結果.dat
        /// </summary>
        public void UploadDATFile(String sFileName, int mUploadMethod = 0) {
            try {
                //檢查是否存在dat檔,否則不上傳
                string filePath = AppDomain.CurrentDomain.BaseDirectory + sFileName;
                // A missing file is skipped without logging.
                if (!File.Exists(filePath))
                    return;

                UploadANSFilter vFilter = new UploadANSFilter();
                vFilter.PID = modSystem.examinee.PID;
                vFilter.ID = modSystem.examinee.ID;
                vFilter.ExamNo = modSystem.examinee.EXAMNO;
                vFilter.ExamPaperNo = modSystem.mySubject.ExamPaperNo;
                vFilter.DIRADD = modSystem.examinee.DIRADD;
                // The stored name is prefixed with the examinee ID, so ID X1 and file course.dat
                // give X1_course.dat.
                vFilter.FileName = vFilter.ID + "_" + sFileName;
                // URL built from the configured local IP and port plus the file name. It is used
                // only by the non-1 upload path, which sends this URL instead of the file.
                vFilter.SourcePath = @"http://" + modSystem.myConfig.sLocalIP + ":" + modSystem.myConfig.sLocalPort + @"/" + sFileName;
            
                // Method 1 pushes the local file itself; any other value sends only the URL.
                if (mUploadMethod == 1) {
                    modSystem.myLog.WriteLog("start to UploadFileAsync() from " + filePath);
                    if (!modSystem.examFlow.UploadFileAsync(modSystem.myConfig.sUploadDATFile, vFilter, filePath))
                        throw new Exception("UploadFileAsync() return false.");
                }
                else {
                    modSystem.myLog.WriteLog("start to UploadDATFile() from " + vFilter.SourcePath + " (local: " + filePath + ")");
                    if (!modSystem.examFlow.UploadDATFile(modSystem.myConfig.sUploadDATFile, vFilter)) {
                        throw new Exception("UploadDATFile() return false.");
                    }
                }
            }
            catch (Exception e) {
                // Unlike UploadOAANSFile, failures here are logged and not rethrown.
                modSystem.myLog.WriteLog("Fail to UploadDATFile：" + e.Message);
            }
        }

        /// <summary>
        /// 上傳成績單
        /// </summary>
        /// <param name="lstFile"></param>
        /// <param name="mUploadMethod"></param>
        public void UploadScoreReport(List<String> lstFile, int mUploadMethod = 0) {
            // Each file is tried on its own: a missing file is skipped, and a failure is logged
            // before moving on to the next file.
            foreach (String sFilePath in lstFile) {
                try {
                    //檢查是否存在成績單檔案,否則不上傳
                    if (!File.Exists(sFilePath))
                        continue;

                    String sFileName = Path.GetFileName(sFilePath);

                    UploadANSFilter vFilter = new UploadANSFilter();
                    vFilter.PID = modSystem.examinee.PID;
                    vFilter.ID = modSystem.examinee.ID;
                    vFilter.ExamNo = modSystem.examinee.EXAMNO;
                    vFilter.ExamPaperNo = modSystem.mySubject.ExamPaperNo;
                    vFilter.DIRADD = modSystem.examinee.DIRADD;
                    vFilter.FileName = sFileName;
                    vFilter.SourcePath = @"http://" + modSystem.myConfig.sLocalIP + ":" + modSystem.myConfig.sLocalPort + @"/HistoryBackup/" + DateTime.Now.ToString("yyyy-MM-dd") + @"/" +vFilter.FileName;

                    if (mUploadMethod == 1) {
                        modSystem.myLog.WriteLog("start to UploadFileAsync() from " + sFilePath);
                        if (!modSystem.examFlow.UploadFileAsync(modSystem.myConfig.sUploadScoreReport, vFilter, sFilePath))
                            throw new Exception("UploadFileAsync() return false.");
                    }
                    else {
                        if (!modSystem.examFlow.UploadScoreReport(modSystem.myConfig.sUploadScoreReport, vFilter))
                            throw new Exception("UploadScoreReport() return false.");
                        // Logged only after the service call succeeds.
                        modSystem.myLog.WriteLog("v UploadScoreReport from " + vFilter.SourcePath + " (local: " + sFilePath + ")");
                    }
                }
                catch (Exception e) {
                    modSystem.myLog.WriteLog("Fail to UploadScoreReport(" + sFilePath + ")：" + e.Message);
                }
            }

        }

        /// <summary>
        /// 以 CSF 預設公式 計算學科分數 - 同一份試卷
        /// </summary>
        public double GetScore_Course(Examinee examinee) {
            // Any exception, such as a COURSEDIS with fewer than three entries or a non-numeric
            // entry, is logged and the method returns 0.
            double tmpScore = 0, tmpErrMinusScore = 0, tmpDefinedScore = 0;
            //根據公式計分
            try {
                string[] ScoreList = examinee.COURSEDIS.Split(',');
                // The first entry is only parsed as a number; if parsing fails, the catch returns
                // 0.
                Convert.ToSingle(ScoreList[0]);
                tmpDefinedScore = Convert.ToDouble(ScoreList[1]);
                tmpErrMinusScore = Convert.ToDouble(ScoreList[2]);

                int nOkItem = 0, nNgItem = 0, nNoItem = 0;
                double tmpErrMinus = 0;

                // Reads the list through modSystem.examData. Answers are compared to the key as
                // exact strings, and an empty answer neither earns nor loses points.
                foreach (CSFSELTest check in modSystem.examData.ListCSFSELTest) {
                    if (check.ExamineeAnswer != "") {
                        if (check.ExamineeAnswer == check.StandardAnswer) {// 符合正確答案
                            nOkItem++;
                        }
                        else {// 不符合正確答案
                            nNgItem++;
                        }
                    }
                    else {
                        nNoItem++;
                    }
                }

                // Example: with 2 points per correct answer and 1 point deducted per wrong one, 40
                // correct and 5 wrong give 80 − 5 = 75. The result can be negative.
                Double tmpOkScore = nOkItem * tmpDefinedScore;
                tmpErrMinus = nNgItem * tmpErrMinusScore;
                tmpScore = tmpOkScore - tmpErrMinus;
            }
            catch (Exception ex) {
                modSystem.myLog.WriteLog("x GetScore_Course : " + ex.Message);
            }

            return tmpScore;
        }

        /// <summary>
        /// 以 CSF 預設公式 計算術科分數 - 不同試卷
        /// </summary>
        public double GetScore_Skill(Examinee examinee) {
            // Sums column 1 of Skillscores. SKILLDIS only needs a numeric first entry.
            double tmpScore = 0;
            // 根據公式計分
            try {
                string[] ScoreList = examinee.SKILLDIS.Split(',');
                Convert.ToSingle(ScoreList[0]);

                // GetUpperBound(0) is the last row index, so the loop visits every row; column-1
                // values 10 and 15.5 give 25.5.
                for (int i = 0; i <= modSystem.examData.Skillscores.GetUpperBound(0); i++) {
                    tmpScore += Convert.ToSingle(modSystem.examData.Skillscores[i, 1]);
                }
            }
            catch (Exception ex) {
                // A null array or a non-numeric entry is logged, and the sum up to the failing row
                // is returned.
                modSystem.myLog.WriteLog("x GetScore_Skill : " + ex.Message);
            }

            return tmpScore;
        }

        /// <summary>
        /// 以 CSF 預設公式 計算術科分數 - 同一份試卷
        /// </summary>
        public double GetScore_Skill3(Examinee examinee) {
            // Grading is already done here: the method adds up the FinalScore of the skill items
            // in modSystem.examData.ListCSFAPTest.
            double tmpScore = 0, tmpOKCnt = 0, tmpNGCnt = 0, tmpNoCnt = 0;
            double tmpOkScore = 0, tmpNgScore = 0;

            //根據公式計分
            try {
                string[] ScoreList = examinee.SKILLDIS.Split(',');
                Convert.ToSingle(ScoreList[0]);

                // Adds positive scores and the zero-or-negative scores of answered items; an
                // unanswered item with a negative score adds nothing. For example, answered items
                // scored 8 and -2 plus an unanswered 0 give 6.
                foreach (CSFAPTest check in modSystem.examData.ListCSFAPTest) {
                    if (check.FinalScore > 0) {
                        tmpOkScore += check.FinalScore;
                        tmpOKCnt += 1;
                    }
                    else if (check.FinalScore <= 0 && check.ExamineeAnswer != "") {
                        tmpNgScore += check.FinalScore;
                        tmpNGCnt += 1;
                    }
                    else if (check.FinalScore == 0 && check.ExamineeAnswer == "") {
                        tmpNoCnt += 1;
                    }
                }

                tmpScore = tmpOkScore + tmpNgScore;
            }
            catch (Exception ex) {
                modSystem.myLog.WriteLog("x GetScore_Skill3 : " + ex.Message);
            }

            return tmpScore;
        }

        /// <summary>
        ///  根據評分模式與公式,計算最終總分與合格資訊
        /// </summary>
        public string[] GetFinalScore(String Model, double nCourseScore, double nSkillScore, double nSkill3Score, Boolean bScoreByRounding) {

            // Index 0 holds the score text and index 1 the pass or fail text. Both stay empty if
            // an exception occurs before they are set.
            string[] sFRet = new string[2]; // Return Value
            sFRet[0] = "";
            sFRet[1] = "";

            //1.Get Final Score By Model
            double tmpTotalScore = 0;
            try {
                // 11 uses the written score, 21 written plus GetScore_Skill, 22 GetScore_Skill
                // alone, 31 written plus GetScore_Skill3, and 32 GetScore_Skill3 alone. Any other
                // code leaves 0, which reports a fail.
                switch (Model) {
                    case "11":
                        tmpTotalScore = nCourseScore;
                        break;
                    case "21":
                        tmpTotalScore = nCourseScore + nSkillScore;
                        break;
                    case "22":
                        tmpTotalScore = nSkillScore;
                        break;
                    case "31":
                        tmpTotalScore = nCourseScore + nSkill3Score;
                        break;
                    case "32":
                        tmpTotalScore = nSkill3Score;
                        break;
                }

                // Negative totals, possible when deductions exceed earned points, are clamped to 0
                // and so fail.
                if (tmpTotalScore < 0) {
                    tmpTotalScore = 0;
                }

                if (tmpTotalScore == 0) {
                    sFRet[0] = "0";
                    sFRet[1] = modSystem.myResource.GetString("ScoreReport", "DEF_Failed");
                }
                else {
                    if (bScoreByRounding) {// 取整數
                        // The custom format rounds to a whole number, so 72.6 becomes 73. The
                        // 70-point check below still uses the unrounded total.
                        sFRet[0] = tmpTotalScore.ToString("#");
                    }
                    else {
                        sFRet[0] = tmpTotalScore.ToString();
                    }

                    // The pass threshold is 70 on the total, whatever the model.
                    if (tmpTotalScore >= 70) {
                        sFRet[1] = modSystem.myResource.GetString("ScoreReport", "DEF_Passed");
                    }
                    else {
                        sFRet[1] = modSystem.myResource.GetString("ScoreReport", "DEF_Failed");
                    }
                }
            }
            catch (Exception ex) {
                modSystem.myLog.WriteLog("x GetFinalScore : " + ex.Message);
            }

            return sFRet;
        }

        /// <summary>
        /// 上傳OAANS(無人監評系統採用)
        /// </summary>
        /// <param name="sFileName"></param>
        /// <param name="mUploadMethod"></param>
        public void UploadOAANSFile(string sFileName, int mUploadMethod = 0) {
            try {
                //檢查是否存在TEMP\OAANS,否則不上傳
                string filePath = AppDomain.CurrentDomain.BaseDirectory + @"TEMP\" + sFileName;
                if (!File.Exists(filePath))
                    return;

                UploadANSFilter vFilter = new UploadANSFilter();
                vFilter.PID = modSystem.examinee.PID;
                vFilter.ID = modSystem.examinee.ID;
                vFilter.ExamNo = modSystem.examinee.EXAMNO;
                vFilter.ExamPaperNo = modSystem.mySubject.ExamPaperNo;
                vFilter.DIRADD = modSystem.examinee.DIRADD;
                vFilter.FileName = sFileName;
                vFilter.SourcePath = @"http://" + modSystem.myConfig.sLocalIP + ":" + modSystem.myConfig.sLocalPort + @"/TEMP/" + sFileName;

                // Method 1 pushes the file; any other value sends SourcePath.
                if (mUploadMethod == 1) {
                    modSystem.myLog.WriteLog("start to UploadFileAsync() from " + filePath);
                    if (!modSystem.examFlow.UploadFileAsync(modSystem.myConfig.sUploadOAANS, vFilter, filePath))
                        throw new Exception("UploadFileAsync() return false.");
                }
                else {
                    modSystem.myLog.WriteLog("start to UploadOAANS() from " + vFilter.SourcePath + " (local: " + filePath + ")");
                    if (!modSystem.examFlow.UploadOAANS(modSystem.myConfig.sUploadOAANS, vFilter)) {
                        throw new Exception("UploadOAANS return false.");
                    }
                }

            }
            catch (Exception e) {
                // Failures are logged and passed on, so the caller can try again.
                modSystem.myLog.WriteLog("Fail to UploadOAANSFile：" + e.Message);
                throw;
            }
        }

        public void DeleteANSFiles() {
            // 刪除檔案
            try {
                // Deletes the two dat names fixed in the constructor, then the examinee's answer
                // folder and its backup folder.
                string filePath = AppDomain.CurrentDomain.BaseDirectory + DATFileNameCourse;
                if (File.Exists(filePath)) {
                    File.Delete(filePath);
                }
                filePath = AppDomain.CurrentDomain.BaseDirectory + DATFileNameSkill;
                if (File.Exists(filePath)) {
                    File.Delete(filePath);
                }

                if (modSystem.examinee.FileRouteAdd != "" && Directory.Exists(modSystem.examinee.FileRouteAdd)) {
                    modSystem.DeleteFolder(modSystem.examinee.FileRouteAdd);
                }
                // The backup folder sits on the same drive as FileRouteAdd, taken from its first
                // character, so D:\ANS\X1 gives D:\ANS.BAK.
                if (modSystem.examinee.FileRouteAdd != "" && Directory.Exists(modSystem.examinee.FileRouteAdd.Substring(0, 1) + @":\ANS.BAK")) {
                    modSystem.DeleteFolder(modSystem.examinee.FileRouteAdd.Substring(0, 1) + @":\ANS.BAK");
                }
            }
            catch (Exception ex) {
                // One try covers all steps, so a failure stops the later deletions and is only
                // logged.
                modSystem.myLog.WriteLog("Fail to DeleteANSFiles：" + ex.Message);
            }
        }

        #endregion 作業程序
    }
    #endregion 考生資料服務
}
