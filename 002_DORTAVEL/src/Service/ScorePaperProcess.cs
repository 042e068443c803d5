using System;
using System.Collections.Generic;
using System.Text;
using System.Drawing;
using System.Drawing.Imaging;
using ZXing;
using ZXing.QrCode.Internal;


namespace DORTAVEL.Service
{
    /// <summary>
    /// Builds the score and check reports for one examinee. All methods are static and read answers
    /// and skill scores from modSystem.examData, so that data must belong to the examinee passed
    /// in.
    /// </summary>
    class ScorePaperProcess
    {
        /// <summary>
        /// 取得範本名稱
        /// </summary>
        /// <param name="examinee"></param>
        /// <param name="mReportType">1 成績單 0 核對單</param>
        /// <param name="sScorepaper"></param>
        /// <returns></returns>
        private static string GetTemplate(DortaVelCommon.Model.Examinee examinee, int mReportType, string sScorepaper)
        {
            // The template path is folder + MODEL + report kind + skill layout + ".rdlc".
            // sScorepaper is joined as is, so it must end with a path separator. Example: MODEL
            // "21", type 1, auto-scored with 8 skills gives "<folder>21_Score_autoscore12.rdlc".
            string sTemplateRDLC = sScorepaper + examinee.MODEL;

            // Any value other than 1 selects the check report.
            if (mReportType == 1)
            {
                sTemplateRDLC += "_Score";
            }
            else
            {
                sTemplateRDLC += "_Check";
            }

            // Only models starting with "2" get a skill layout suffix. "11", "31" and "32" use the
            // plain name.
            if (examinee.MODEL.StartsWith("2"))
            {
                // The over-6 test must come first, or 7 to 12 skills would fall into the shorter
                // auto-score layout.
                if (examinee.SkillAutoScore && examinee.SKILLNUM > 6)
                {
                    sTemplateRDLC += "_autoscore12";
                }
                else if (examinee.SkillAutoScore)
                {
                    sTemplateRDLC += "_autoscore";
                }
                else
                {
                    sTemplateRDLC += "_manual";
                }
            }

            sTemplateRDLC += ".rdlc";

            // A missing template throws here, and neither Generate nor Print catches it.
            if (System.IO.File.Exists(sTemplateRDLC) == false)
            {
                throw new Exception(sTemplateRDLC + " does not exist.");
            }

            return sTemplateRDLC;
        }

        /// <summary>
        /// 測試日期時間
        /// </summary>
        /// <param name="ExamDate"></param>
        /// <param name="BGNTime"></param>
        /// <param name="ENDTime"></param>
        /// <returns></returns>
        private static string GetExamDateTime(string ExamDate, string BGNTime, string ENDTime)
        {
            string rtnDateTime = "";

            // Expects ExamDate as yyyyMMdd and times as HHmm. The year minus 1911 gives the ROC
            // year: "20170621", "0900", "1030" pass "106", "06", "21" and "09:00~10:30" to the
            // format.
            try
            {
                //測試日期( 西元年轉國字年 20170621)
                rtnDateTime = string.Format(modSystem.myResource.GetString("ScoreReport", "DEF_ExamDate")
                                             , (Convert.ToInt32(ExamDate.Substring(0, 4)) - 1911).ToString(), ExamDate.Substring(4, 2), ExamDate.Substring(6, 2), BGNTime.Substring(0, 2) + ":" + BGNTime.Substring(2, 2) + "~" + ENDTime.Substring(0, 2) + ":" + ENDTime.Substring(2, 2));

            }
            catch (Exception ex)
            {
                // Short, null or non-numeric input lands here. The raw values are shown
                // unformatted so the report still prints.
                rtnDateTime = ExamDate + " " + BGNTime + "~" + ENDTime;
                modSystem.myLog.WriteLog("x ScorePaperProcess.GetExamDateTime(" + rtnDateTime + ") : " + ex.Message);
            }

            return rtnDateTime;
        }

        /// <summary>
        /// 取得最後成績
        /// </summary>
        /// <param name="Model"></param>
        /// <param name="nCourseScore"></param>
        /// <param name="nSkillScore"></param>
        /// <param name="nSkill3Score"></param>
        /// <param name="bScoreByRounding">成績計分方式。四捨五入</param>
        /// <returns></returns>
        private static string[] GetFinalScore(string Model, double nCourseScore, double nSkillScore, double nSkill3Score, bool bScoreByRounding)
        {
            // Returns [0] the score text and [1] the pass/fail text. Both stay "" if a resource
            // lookup throws.
            string[] rtnScore = new string[2];
            rtnScore[0] = "";
            rtnScore[1] = "";

            double finalScore = 0;

            try
            {
                // The model picks which parts count: "11" written only, "21" written plus skill,
                // "22" skill only, "31" written plus fill-in, "32" fill-in only. Any other model
                // scores 0 and fails.
                switch (Model)
                {
                    case "11":
                        finalScore = nCourseScore;
                        break;
                    case "21":
                        finalScore = nCourseScore + nSkillScore;
                        break;
                    case "22":
                        finalScore = nSkillScore;
                        break;
                    case "31":
                        finalScore = nCourseScore + nSkill3Score;
                        break;
                    case "32":
                        finalScore = nSkill3Score;
                        break;
                    default:
                        break;
                }

                //成績 < 0 轉為 0
                if (finalScore < 0)
                    finalScore = 0;

                //0分不及格
                if (finalScore == 0)
                {
                    // Negative totals were clamped to 0 above, so they also land here. Zero is
                    // settled in this branch because the "#" format below would render 0 as an
                    // empty string.
                    rtnScore[0] = "0";
                    rtnScore[1] = modSystem.myResource.GetString("ScoreReport", "DEF_Failed");
                }
                else
                {
                    //四捨五入
                    if (bScoreByRounding == true)
                    {
                        //四捨五入
                        rtnScore[0] = finalScore.ToString("#");

                    }
                    else
                    {
                        // Without rounding the full double text is shown, so 72.4 stays "72.4".
                        // With rounding it becomes "72".
                        rtnScore[0] = finalScore.ToString();
                    }

                    // The pass mark of 70 is tested on the unrounded total, not on the text above.
                    if (finalScore >= 70)
                    {
                        rtnScore[1] = modSystem.myResource.GetString("ScoreReport", "DEF_Passed");
                    }
                    else
                    {
                        rtnScore[1] = modSystem.myResource.GetString("ScoreReport", "DEF_Failed");
                    }
                }

            }
            catch (Exception ex)
            {
                modSystem.myLog.WriteLog("x ScorePaperProcess.GetFinalScore : " + ex.Message);
            }

            return rtnScore;
        }

        /// <summary>
        /// Returns a 212x212 QR bitmap, which the caller owns and must dispose. Level L keeps the
        /// least error correction, leaving the most room for the long answer string.
        /// </summary>
        private static Bitmap GetQRCode(string sText)
        {
            var writer = new ZXing.BarcodeWriter();
            writer.Format = ZXing.BarcodeFormat.QR_CODE;
            writer.Options = new ZXing.QrCode.QrCodeEncodingOptions
            {
                Height = 212,
                Width = 212,
                CharacterSet = "UTF-8",
                ErrorCorrection = ZXing.QrCode.Internal.ErrorCorrectionLevel.L
            };
            return writer.Write(sText);
        }

        /// <summary>
        /// 取得QR Code檔案路徑
        /// </summary>
        /// <param name="sID"></param>
        /// <param name="sText"></param>
        /// <returns></returns>
        private static string GetQRCodeFile(string sID, string sText)
        {
            // One file per examinee ID in the program folder. An older file is deleted first so
            // the new code replaces it. On any failure "" is returned and logged, and the report
            // gets no QR image.
            string rtnImageFile = "";

            try
            {
                //取得 QR code 影像
                string sImagePath = System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "qrcode" + sID + ".bmp");
                //刪除已存在的檔案
                if (System.IO.File.Exists(sImagePath))
                {
                    System.IO.File.Delete(sImagePath);
                }
                //產生 QR code
                var img = GetQRCode(sText);
                img.Save(sImagePath, ImageFormat.Bmp);
                img.Dispose();
                rtnImageFile = sImagePath;
            }
            catch (Exception ex)
            {
                modSystem.myLog.WriteLog("x ScorePaperProcess.GetQRCodeFile(" + sText + ") : " + ex.Message);
            }

            return rtnImageFile;
        }

        private static double GetAndFillScore_Course(DortaVelCommon.Model.ScoreReport score, DortaVelCommon.Model.Examinee examinee)
        {
            // Written part. COURSEDIS is "full marks,points per right,points per wrong". Fewer
            // than three fields throws; this is logged, 0 is returned, and the report fields stay
            // unset.
            double rtnScore = 0;
            double dCoursePoints = 0;
            double mCourseRightPoints = 0;
            double mCourseWrongPoints = 0;

            // The QR text is ID_EXAMNO_EXAMPLCNO followed by every answer in list order, with
            // blanks as empty segments. Example: "A1_02_03_B__D" for answers B, blank, D.
            string qrCode = examinee.ID + "_" + examinee.EXAMNO + "_" + examinee.EXAMPLCNO;

            try
            {
                //循序為 滿分 對 錯;
                string[] splitCourseDis = examinee.COURSEDIS.Split(new char[] { ',' });

                dCoursePoints = Convert.ToDouble(splitCourseDis[0]);
                mCourseRightPoints = Convert.ToDouble(splitCourseDis[1]);
                mCourseWrongPoints = Convert.ToDouble(splitCourseDis[2]);

                int iCourseGot = 0;
                int iCourseLost = 0;
                int iCourseNone = 0;
                double dCourseGotScore = 0;
                double dCourseLostScore = 0;

                foreach (DORTAVEL.Model.CSFSELTest mCSFSELTest in modSystem.examData.ListCSFSELTest)
                {
                    qrCode = qrCode + "_" + mCSFSELTest.ExamineeAnswer;

                    // An empty answer counts as unanswered. A null one is not "" and is counted
                    // wrong. Matching is an exact, case-sensitive string compare.
                    if (mCSFSELTest.ExamineeAnswer != "")
                    {
                        if (mCSFSELTest.ExamineeAnswer == mCSFSELTest.StandardAnswer)
                        {
                            iCourseGot += 1;
                        }
                        else
                        {
                            iCourseLost += 1;
                        }
                    }
                    else
                    {
                        iCourseNone += 1;
                    }
                }

                // Right answers add, wrong ones subtract, and blanks count nothing. With
                // "100,1.25,0.5", 60 right and 10 wrong give 75 − 5 = 70. Full marks is only
                // displayed and never caps the score.
                dCourseGotScore = iCourseGot * mCourseRightPoints;
                dCourseLostScore = iCourseLost * mCourseWrongPoints;

                rtnScore = dCourseGotScore - dCourseLostScore;

                score.CourseTitle = string.Format(modSystem.myResource.GetString("ScoreReport", "DEF_CourseTitle"), examinee.COURSENUM.ToString(), mCourseRightPoints.ToString(), mCourseWrongPoints.ToString(), dCoursePoints.ToString());
                score.CourseGotNum = iCourseGot.ToString();
                score.CourseLostNum = iCourseLost.ToString();
                score.CourseNoneNum = iCourseNone.ToString();
                score.CourseGotScore = dCourseGotScore.ToString();
                score.CourseLostScore = @"-" + dCourseLostScore.ToString();
                score.CourseSumNum = examinee.COURSENUM.ToString();
                score.CourseSumScore = rtnScore.ToString();

                // Only the written part creates the QR file, so models "22" and "32" leave
                // QRCodeFile unset.
                score.QRCodeFile = GetQRCodeFile(examinee.ID, qrCode);
            }
            catch (Exception ex)
            {
                modSystem.myLog.WriteLog("x ScorePaperProcess.GetAndFillScore_Course : " + ex.Message);
            }

            return rtnScore;
        }

        private static double GetAndFillScore_Skill(DortaVelCommon.Model.ScoreReport score, DortaVelCommon.Model.Examinee examinee)
        {
            // Auto-scored skill part. SKILLDIS is full marks followed by pairs of (item number,
            // item points). Skillscores row k−1, column 1, holds the points earned on skill k.
            double rtnScore = 0;

            double mSkillPoints = 0;

            try
            {

                //循序為 滿分 答對 答錯;
                string[] splitSkillDis = examinee.SKILLDIS.Split(new char[] { ',' });

                mSkillPoints = Convert.ToSingle(splitSkillDis[0]);

                score.SkillTitle = string.Format(modSystem.myResource.GetString("ScoreReport", "DEF_SkillTitle"), examinee.SKILLNUM.ToString(), mSkillPoints.ToString());
                score.SkillScore = mSkillPoints.ToString();

                //兩兩分開，第一個為題目編號(不需要先忽略)，第二個為得分

                int i2 = 1;
                int i3 = 0;  //by(0)

                #region 1
                i2 = 1;
                i3 = 0;

                #region i2

                // Skill k reads its points from index 2k. Example: "30,1,10,2,10,3,10" gives 10
                // for skills 1 to 3 and skips the rest.
                if (i2 < splitSkillDis.Length)
                {
                    score.Skill1Score = splitSkillDis[i2 + 1].ToString();
                }

                #endregion

                #region i3

                // A skill whose row is past the array's upper bound is left blank and adds nothing
                // to the total.
                if (i3 <= modSystem.examData.Skillscores.GetUpperBound(0))
                {
                    score.Skill1Got = modSystem.examData.Skillscores[i3, 1].ToString();
                    rtnScore += Convert.ToSingle(modSystem.examData.Skillscores[i3, 1]);
                }

                #endregion

                #endregion 1

                #region 2
                i2 = i2 + 2;
                i3 = i3 + 1; //by(1)

                #region i2

                if (i2 < splitSkillDis.Length)
                {
                    score.Skill2Score = splitSkillDis[i2 + 1].ToString();
                }

                #endregion

                #region i3

                if (i3 <= modSystem.examData.Skillscores.GetUpperBound(0))
                {
                    score.Skill2Got = modSystem.examData.Skillscores[i3, 1].ToString();
                    rtnScore += Convert.ToSingle(modSystem.examData.Skillscores[i3, 1]);
                }

                #endregion

                #endregion 2

                #region 3
                i2 = i2 + 2;
                i3 = i3 + 1;  //by(2)

                #region i2

                if (i2 < splitSkillDis.Length)
                {
                    score.Skill3Score = splitSkillDis[i2 + 1].ToString();
                }

                #endregion

                #region i3

                if (i3 <= modSystem.examData.Skillscores.GetUpperBound(0))
                {
                    score.Skill3Got = modSystem.examData.Skillscores[i3, 1].ToString();
                    rtnScore += Convert.ToSingle(modSystem.examData.Skillscores[i3, 1]);
                }

                #endregion

                #endregion 3

                #region 4
                i2 = i2 + 2;
                i3 = i3 + 1; //by(3)

                #region i2

                if (i2 < splitSkillDis.Length)
                {
                    score.Skill4Score = splitSkillDis[i2 + 1].ToString();
                }

                #endregion

                #region i3

                if (i3 <= modSystem.examData.Skillscores.GetUpperBound(0))
                {
                    score.Skill4Got = modSystem.examData.Skillscores[i3, 1].ToString();
                    rtnScore += Convert.ToSingle(modSystem.examData.Skillscores[i3, 1]);
                }

                #endregion

                #endregion 4

                #region 5
                i2 = i2 + 2;
                i3 = i3 + 1; //by(4)

                #region i2

                if (i2 < splitSkillDis.Length)
                {
                    score.Skill5Score = splitSkillDis[i2 + 1].ToString();
                }

                #endregion

                #region i3

                if (i3 <= modSystem.examData.Skillscores.GetUpperBound(0))
                {
                    score.Skill5Got = modSystem.examData.Skillscores[i3, 1].ToString();
                    rtnScore += Convert.ToSingle(modSystem.examData.Skillscores[i3, 1]);
                }

                #endregion

                #endregion 5

                #region 6
                i2 = i2 + 2;
                i3 = i3 + 1; //by(5)

                #region i2

                if (i2 < splitSkillDis.Length)
                {
                    score.Skill6Score = splitSkillDis[i2 + 1].ToString();
                }

                #endregion

                #region i3

                if (i3 <= modSystem.examData.Skillscores.GetUpperBound(0))
                {
                    score.Skill6Got = modSystem.examData.Skillscores[i3, 1].ToString();
                    rtnScore += Convert.ToSingle(modSystem.examData.Skillscores[i3, 1]);
                }

                #endregion

                #endregion 6

                #region 7
                i2 = i2 + 2;
                i3 = i3 + 1;    //by(6)

                #region i2
                if (i2 < splitSkillDis.Length)
                {
                    score.Skill7Score = splitSkillDis[i2 + 1].ToString();
                }
                #endregion

                #region i3
                if (i3 <= modSystem.examData.Skillscores.GetUpperBound(0))
                {
                    score.Skill7Got = modSystem.examData.Skillscores[i3, 1].ToString();
                    rtnScore += Convert.ToSingle(modSystem.examData.Skillscores[i3, 1]);
                }
                #endregion

                #endregion 7

                #region 8
                i2 = i2 + 2;
                i3 = i3 + 1;    //by(7)

                #region i2
                if (i2 < splitSkillDis.Length)
                {
                    score.Skill8Score = splitSkillDis[i2 + 1].ToString();
                }
                #endregion

                #region i3
                if (i3 <= modSystem.examData.Skillscores.GetUpperBound(0))
                {
                    score.Skill8Got = modSystem.examData.Skillscores[i3, 1].ToString();
                    rtnScore += Convert.ToSingle(modSystem.examData.Skillscores[i3, 1]);
                }
                #endregion

                #endregion 8

                #region 9
                i2 = i2 + 2;
                i3 = i3 + 1;

                #region i2
                if (i2 < splitSkillDis.Length)
                {
                    score.Skill9Score = splitSkillDis[i2 + 1].ToString();
                }
                #endregion

                #region i3
                if (i3 <= modSystem.examData.Skillscores.GetUpperBound(0))
                {
                    score.Skill9Got = modSystem.examData.Skillscores[i3, 1].ToString();
                    rtnScore += Convert.ToSingle(modSystem.examData.Skillscores[i3, 1]);
                }
                #endregion

                #endregion 9

                #region 10
                i2 = i2 + 2;
                i3 = i3 + 1;

                #region i2
                if (i2 < splitSkillDis.Length)
                {
                    score.Skill10Score = splitSkillDis[i2 + 1].ToString();
                }
                #endregion

                #region i3
                if (i3 <= modSystem.examData.Skillscores.GetUpperBound(0))
                {
                    score.Skill10Got = modSystem.examData.Skillscores[i3, 1].ToString();
                    rtnScore += Convert.ToSingle(modSystem.examData.Skillscores[i3, 1]);
                }
                #endregion

                #endregion 10

                #region 11
                i2 = i2 + 2;
                i3 = i3 + 1;

                #region i2
                if (i2 < splitSkillDis.Length)
                {
                    score.Skill11Score = splitSkillDis[i2 + 1].ToString();
                }
                #endregion

                #region i3
                if (i3 <= modSystem.examData.Skillscores.GetUpperBound(0))
                {
                    score.Skill11Got = modSystem.examData.Skillscores[i3, 1].ToString();
                    rtnScore += Convert.ToSingle(modSystem.examData.Skillscores[i3, 1]);
                }
                #endregion

                #endregion 11

                #region 12
                i2 = i2 + 2;
                i3 = i3 + 1;

                #region i2
                if (i2 < splitSkillDis.Length)
                {
                    score.Skill12Score = splitSkillDis[i2 + 1].ToString();
                }
                #endregion

                #region i3
                if (i3 <= modSystem.examData.Skillscores.GetUpperBound(0))
                {
                    score.Skill12Got = modSystem.examData.Skillscores[i3, 1].ToString();
                    rtnScore += Convert.ToSingle(modSystem.examData.Skillscores[i3, 1]);
                }
                #endregion

                #endregion 12

                // Only Skill1 to Skill12 exist, so rows after the twelfth are neither shown nor
                // counted. The first SKILLDIS field is shown as full marks and not used as a cap.
                score.SkillGot = rtnScore.ToString();
            }
            catch (Exception ex)
            {
                modSystem.myLog.WriteLog("x ScorePaperProcess.GetAndFillScore_Skill : " + ex.Message);
            }

            return rtnScore;
        }

        private static double GetAndFillScore_Skill3(DortaVelCommon.Model.ScoreReport score, DortaVelCommon.Model.Examinee examinee)
        {
            // Fill-in part, summed from each item's FinalScore.
            double rtnScore = 0;
            double mSkillPoints = 0;
            double mFillBlankGotScore = 0;
            double mFillBlankLostScore = 0;

            try
            {
                //循序為 滿分 答對 答錯;
                string[] splitSkillDis = examinee.SKILLDIS.Split(new char[] { ',' });
                mSkillPoints = Convert.ToSingle(splitSkillDis[0]);

                int iFillBlankGot = 0;
                int iFillBlankLost = 0;
                int iFillBlankNone = 0;
                int iFillBlankSum = 0;

                foreach (DORTAVEL.Model.CSFAPTest mCSFAPTest in modSystem.examData.ListCSFAPTest)
                {
                    // A positive score counts right. Zero or negative with an answer counts wrong
                    // and adds its score, so penalties lower the total. Zero with an empty answer
                    // counts blank. A negative score with an empty answer fits no branch and is
                    // left out of counts and total.
                    if (mCSFAPTest.FinalScore > 0)
                    {
                        iFillBlankGot += 1;
                        mFillBlankGotScore += mCSFAPTest.FinalScore;
                    }
                    else if (mCSFAPTest.FinalScore <= 0 && mCSFAPTest.ExamineeAnswer != "")
                    {
                        iFillBlankLost += 1;
                        mFillBlankLostScore += mCSFAPTest.FinalScore;
                    }
                    else if (mCSFAPTest.FinalScore == 0 && mCSFAPTest.ExamineeAnswer == "")
                    {
                        iFillBlankNone += 1;
                    }
                }

                // Example: answered items at 5, 5 and −2 plus one blank give 2 right (10), 1 wrong
                // (−2), 1 blank, total 8.
                rtnScore = mFillBlankGotScore + mFillBlankLostScore;
                iFillBlankSum = iFillBlankGot + iFillBlankLost + iFillBlankNone;

                // Reuses the skill title text with SKILLNUM and the first SKILLDIS field.
                score.FillBlankTitle = string.Format(modSystem.myResource.GetString("ScoreReport", "DEF_SkillTitle"), examinee.SKILLNUM.ToString(), mSkillPoints.ToString());
                score.FillBlankGotNum = iFillBlankGot.ToString();
                score.FillBlankGotScore = mFillBlankGotScore.ToString();
                score.FillBlankLostNum = iFillBlankLost.ToString();
                score.FillBlankLostScore = mFillBlankLostScore.ToString();
                score.FillBlankNoneNum = iFillBlankNone.ToString();
                score.FillBlankSumNum = iFillBlankSum.ToString();
                score.FillBlankSumScore = rtnScore.ToString();
            }
            catch (Exception ex)
            {
                modSystem.myLog.WriteLog("x ScorePaperProcess.GetAndFillScore_Skill3 : " + ex.Message);
            }

            return rtnScore;
        }

        /// <summary>
        /// 產生成績單報表物件
        /// </summary>
        /// <param name="examinee"></param>
        /// <param name="sScorepaper"></param>
        /// <returns></returns>
        private static DortaVelCommon.Model.ScoreReport GetScoreReport(DortaVelCommon.Model.Examinee examinee, string sScorepaper, bool bScoreByRounding)
        {
            // Gathers all report fields. Each part is filled only for models that include it, and
            // parts not filled keep their defaults.
            DortaVelCommon.Model.ScoreReport rtnScore = new DortaVelCommon.Model.ScoreReport();

            double dCourseScore = 0;
            double dSkillScore = 0;
            double dSkill3Score = 0;

            //背景
            if (System.IO.File.Exists(sScorepaper + @"Images\" + examinee.ITEMCLASSNAME + "Background.png"))
            {
                // Images are named <folder>Images\<ITEMCLASSNAME>Background.png, and likewise LOGO
                // and Footer. A missing file leaves the path unset rather than raising an error.
                rtnScore.BackgroundImagePath = sScorepaper + @"Images\" + examinee.ITEMCLASSNAME + "Background.png";
            }

            //Logo
            if (System.IO.File.Exists(sScorepaper + @"Images\" + examinee.ITEMCLASSNAME + "LOGO.png"))
            {
                rtnScore.LOGOTitlePath = sScorepaper + @"Images\" + examinee.ITEMCLASSNAME + "LOGO.png";
            }

            //Footer
            if (System.IO.File.Exists(sScorepaper + @"Images\" + examinee.ITEMCLASSNAME + "Footer.png"))
            {
                rtnScore.FooterImagePath = sScorepaper + @"Images\" + examinee.ITEMCLASSNAME + "Footer.png";
            }

            //Course Name
            if (examinee.ITEMCLASSNAME == "TQC+")
            {
                rtnScore.CourseName = modSystem.myResource.GetString("ScoreReport", "DEF_ProCourseName");
                rtnScore.SKillName = modSystem.myResource.GetString("ScoreReport", "DEF_ProSkillName");

            }
            else
            {
                rtnScore.CourseName = modSystem.myResource.GetString("ScoreReport", "DEF_CourseName");
                rtnScore.SKillName = modSystem.myResource.GetString("ScoreReport", "DEF_SkillName");
            }

            //NoticeText 不同類別的NoticeText
            if (examinee.ITEMCLASSNAME == "ITE" && examinee.MODEL == "21")
            {
                // Class "ITE" with model "21" uses the NoticeManual text; all others use Notice. A
                // missing text becomes "".
                rtnScore.NoticeText = modSystem.myResource.GetString("ScoreReport", examinee.ITEMCLASSNAME + "NoticeManual") ?? "";
            }
            else
            {
                rtnScore.NoticeText = modSystem.myResource.GetString("ScoreReport", examinee.ITEMCLASSNAME + "Notice") ?? "";
            }

            if (rtnScore.NoticeText != "")
            {
                // "^^" in the resource text marks a line break.
                rtnScore.NoticeText = rtnScore.NoticeText.Replace("^^", Environment.NewLine);
            }

            rtnScore.ExamplaceName = examinee.EXAMPLCNAME;
            rtnScore.ExamDateTime = GetExamDateTime(examinee.EXAMDATE, examinee.BGNTIME, examinee.ENDTIME);
            rtnScore.ClassroomName = examinee.CLASSROOMNAME;
            rtnScore.SeatNo = examinee.SEATNO.ToString();

            rtnScore.ItemName = examinee.ITEMNAME;
            // Drops the "(<ITEMCLASSNAME>專業級)" tag from the subject name and leaves other text as
            // is.
            rtnScore.SubjectName = examinee.SUBNAME.Replace("(" + examinee.ITEMCLASSNAME + "專業級)", "");
            rtnScore.ExamineeName = examinee.NAME;
            rtnScore.ExamineeID = examinee.ID;

            if (examinee.MODEL == "11" || examinee.MODEL == "21" || examinee.MODEL == "31")
            {
                dCourseScore = GetAndFillScore_Course(rtnScore, examinee);
            }

            if (examinee.MODEL == "21" || examinee.MODEL == "22")
            {
                // Manual skill scoring adds nothing here, so a manual model "21" totals the
                // written part only.
                if (examinee.SkillAutoScore)
                {
                    dSkillScore = GetAndFillScore_Skill(rtnScore, examinee);
                }
            }

            if (examinee.MODEL == "31" || examinee.MODEL == "32")
            {
                dSkill3Score = GetAndFillScore_Skill3(rtnScore, examinee);
            }

            string[] finalScore = GetFinalScore(examinee.MODEL, dCourseScore, dSkillScore, dSkill3Score, bScoreByRounding);

            //人工判分卷 -- > 不用顯示得分及是否通過文字 
            if (!(examinee.MODEL == "22" && examinee.SkillAutoScore == false))
            {
                rtnScore.TotalScore = string.Format(modSystem.myResource.GetString("ScoreReport", "DEF_TotalScore"), finalScore[0], finalScore[1]);
            }

            return rtnScore;
        }

        /// <summary>
        /// 列印應試人的成績單及核對單
        /// </summary>
        /// <param name="sTargetFolder"></param>
        /// <param name="sScorepaperSource"></param>
        /// <param name="examinee"></param>
        /// <param name="bScoreByRounding">成績計分方式。四捨五入</param>
        /// <param name="bPrint_OnePage">成績表列印頁面。列印一頁，且空白資訊填滿</param>
        /// <returns></returns>
        public static List<string> Generate(string sTargetFolder, string sScorepaperSource, DortaVelCommon.Model.Examinee examinee, bool bScoreByRounding, bool bPrint_OnePage)
        {
            // Writes PDFs and returns their paths in render order. bPrint_OnePage true writes only
            // the check report. False writes the score report first, then the check report.
            List<string> rtnFiles = new List<string>();
            //產生報表數據
            DortaVelCommon.Model.ScoreReport mScoreReport = GetScoreReport(examinee, sScorepaperSource, bScoreByRounding);

            string pdfFullFile = "";
            string mTemplate = "";
            int mReportType = 0;

            //列印成績單
            if (bPrint_OnePage == false)
            {
                mReportType = 1;

                //報表Title
                mScoreReport.ReportTitle = modSystem.myResource.GetString("ScoreReport", examinee.ITEMCLASSNAME + "ScoreReportTitle");

                mTemplate = GetTemplate(examinee, mReportType, sScorepaperSource);
                // The file name is sTargetFolder + ID + resource suffix + ".PDF", so sTargetFolder
                // must end with a separator.
                pdfFullFile = sTargetFolder + examinee.ID + modSystem.myResource.GetString("ScoreReport", "DEF_ScoreReport") + ".PDF";
                DortaVelCommon.ScoreReportFunctions.ToPDF(mScoreReport, mTemplate, pdfFullFile);
                rtnFiles.Add(pdfFullFile);
            }

            //列印核對單
            mReportType = 0;

            //報表Title
            mScoreReport.ReportTitle = modSystem.myResource.GetString("ScoreReport", examinee.ITEMCLASSNAME + "CheckReportTitle");

            // The same report object is reused with only ReportTitle changed, so the score PDF
            // must be written before the title is replaced. A missing check template throws after
            // the score PDF is already on disk.
            mTemplate = GetTemplate(examinee, mReportType, sScorepaperSource);
            pdfFullFile = sTargetFolder + examinee.ID + modSystem.myResource.GetString("ScoreReport", "DEF_ScoreReportCheck") + ".PDF";
            DortaVelCommon.ScoreReportFunctions.ToPDF(mScoreReport, mTemplate, pdfFullFile);
            rtnFiles.Add(pdfFullFile);

            return rtnFiles;
        }

        /// <summary>
        /// Opens the folder in the shell only if it exists; otherwise nothing happens.
        /// </summary>
        public static void View(string sTargetFolder, DortaVelCommon.Model.Examinee examinee)
        {
            if (System.IO.Directory.Exists(sTargetFolder))
            {
                System.Diagnostics.Process.Start("explorer.exe", "\"" + sTargetFolder + "\"");
            }
        }

        /// <summary>
        /// 報印應試人的成績單及核對單
        /// </summary>
        /// <param name="sScorepaperSource"></param>
        /// <param name="examinee"></param>
        /// <param name="bScoreByRounding"></param>
        /// <param name="bPrint_OnePage"></param>
        public static void Print(string sScorepaperSource, DortaVelCommon.Model.Examinee examinee, bool bScoreByRounding, bool bPrint_OnePage)
        {
            //產生報表數據
            DortaVelCommon.Model.ScoreReport mScoreReport = GetScoreReport(examinee, sScorepaperSource, bScoreByRounding);

            // Same flow as Generate, sent to the printer instead of to PDF files.
            string sTemplate = "";
            // Starts at 1 so the first template fetched is the score report.
            int iType = 1;

            //iType: 1 - 成績單 0 - 核對單

            //列印成績單
            if (bPrint_OnePage == false)
            {
                //報表Title
                mScoreReport.ReportTitle = modSystem.myResource.GetString("ScoreReport", examinee.ITEMCLASSNAME + "ScoreReportTitle");

                sTemplate = GetTemplate(examinee, iType, sScorepaperSource);
                DortaVelCommon.ScoreReportFunctions.PrintOut(mScoreReport, sTemplate, null);
            }

            //列印核對單
            iType = 0;

            //報表Title
            mScoreReport.ReportTitle = modSystem.myResource.GetString("ScoreReport", examinee.ITEMCLASSNAME + "CheckReportTitle");

            sTemplate = GetTemplate(examinee, iType, sScorepaperSource);
            DortaVelCommon.ScoreReportFunctions.PrintOut(mScoreReport, sTemplate, null);
        }
    }
}
