/*
 * Tests how the client scores an exam and moves its archives. They check the multiple-choice
 * course score and how each exam model combines it with skill scores. They also check fill-in
 * answers, skill answers scored by an external scorer and uploaded, and answer and score archives
 * that the server pulls or the client pushes. Each test first calls Sit to set up a seated
 * examinee. The test then calls frmMainFlow's private scoring methods by reflection and reads the
 * results back through modSystem.examData.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DortaVelCommon;
using DORTAVEL;
using DORTAVEL.Model;
using Xunit;
using static CsTests.ClientDomain;

namespace CsTests
{
    public class ScoringTests : IClassFixture<ServerFixture>
    {
        public ScoringTests(ServerFixture fixture)
        {
            Set("store", fixture.Store);
        }

        static string Store => (string)AppDomain.CurrentDomain.GetData("store");
        static string App => AppDomain.CurrentDomain.BaseDirectory;

        /// <summary>
        /// Finds a non-public instance method by name and calls it with no arguments. An exception
        /// thrown inside it arrives wrapped in TargetInvocationException, which the AutoScore test
        /// relies on.
        /// </summary>
        static void CallPrivate(object target, string name) =>
            target.GetType().GetMethod(name, System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(target, null);

        [Fact]
        public void EachModelScoresRightWrongAndBlankAnswersWithTheDeduction() => Run(ModelScores);

        static void ModelScores()
        {
            Sit();
            // 2 points a right answer, 5 off a wrong one; the keys are 2, 3, 4, 1, 2.
            modSystem.examinee.COURSEDIS = "100,20,5";
            var questions = modSystem.examData.GetCSFSELTest(modSystem.examFlow.GetCSFSELData(modSystem.myConfig.sGetCSFSEL, new DortaVelCommon.Filter.ExamDataFilter { DIRADD = "TQC+WD6" }), null, null);
            string[] answers = { "2", "1", "", "1", "4" };
            // Compared with the keys, the answers are right, wrong, blank, right and wrong. That
            // gives 20, −5, 0, 20 and −5, a total of 30.
            for (int i = 0; i < 5; i++) questions[i].ExamineeAnswer = answers[i];
            modSystem.examData.ListCSFSELTest = questions;
            CallPrivate(new frmMainFlow(), "DoCourseScoring");
            Assert.Equal(new double[] { 20, -5, 0, 20, -5 }, questions.Select(q => q.FinalScore));
            double course = modSystem.examData.GetScore_Course(modSystem.examinee);
            Assert.Equal(30, course);

            string passed = modSystem.myResource.GetString("ScoreReport", "DEF_Passed"), failed = modSystem.myResource.GetString("ScoreReport", "DEF_Failed");
            // The arithmetic of the expected totals: 75 is 30 plus 45 and 80 is 30 plus 50. With
            // −10 and −3 the total is shown as 0.
            Assert.Equal(new[] { "30", failed }, modSystem.examData.GetFinalScore("11", course, 45, 50, false));
            Assert.Equal(new[] { "75", passed }, modSystem.examData.GetFinalScore("21", course, 45, 50, false));
            Assert.Equal(new[] { "45", failed }, modSystem.examData.GetFinalScore("22", course, 45, 50, false));
            Assert.Equal(new[] { "80", passed }, modSystem.examData.GetFinalScore("31", course, 45, 50, false));
            Assert.Equal(new[] { "0", failed }, modSystem.examData.GetFinalScore("32", -10, 45, -3, false));
            // Passing true with a skill score of 69.5 shows a total of 70, which still counts as
            // failed.
            Assert.Equal(new[] { "70", failed }, modSystem.examData.GetFinalScore("22", course, 69.5, 0, true));
            // Points that a float cannot hold exactly: 2 right at 0.7, 2 wrong at 0.1.
            modSystem.examinee.COURSEDIS = "100,0.7,0.1";
            // From the earlier answers, 2 × 0.7 − 2 × 0.1 = 1.2. The result is compared to 10
            // decimal places because doubles cannot hold these values exactly.
            Assert.Equal(1.2, modSystem.examData.GetScore_Course(modSystem.examinee), 10);
        }

        [Fact]
        public void TheFillInFormsAnswersReachTheScore() => Run(FillIn);

        static void FillIn()
        {
            Sit();
            modSystem.examData.ListCSFAPTest = modSystem.examData.GetCSFAPTest(modSystem.examFlow.GetCSFAPData(modSystem.myConfig.sGetCSFAP, new DortaVelCommon.Filter.ExamDataFilter { DIRADD = "TQC+WD6" }), null, null);
            modSystem.examData.ListCSFAPTest[0].TYPE = "0";
            modSystem.examData.ListCSFAPTest[1].ERRDSCR = true;
            var exam = new frmFillBlankExam();
            exam.Show();
            exam.Controls.Find("txtAnswer1", true)[0].Text = "3.135";
            exam.Controls.Find("txtAnswer2", true)[0].Text = "excel";
            // The finish button asks for confirmation, and Yes lets the form close with OK.
            using (var dialogs = new Dialogs(DialogResult.Yes))
            {
                ((Button)exam.Controls.Find("btnFinish", true)[0]).PerformClick();
                Assert.True(PumpUntil(() => exam.IsDisposed || !exam.Visible));
            }
            Assert.Equal(DialogResult.OK, exam.DialogResult);
            // Finishing writes the skill data file into the application folder.
            Assert.True(File.Exists(App + modSystem.examData.DATFileNameSkill));
            CallPrivate(new frmMainFlow(), "DoFillBlankScoring");
            // 3.135 is within 0.01 of 3.14; "excel" is wrong and costs a quarter of 20.
            Assert.Equal(new double[] { 20, -5 }, modSystem.examData.ListCSFAPTest.Select(t => t.FinalScore));
            // The two fill-in scores add up to the skill score: 20 − 5 = 15.
            Assert.Equal(15, modSystem.examData.GetScore_Skill3(modSystem.examinee));
            // An answer past decimal's range leaves its item unscored; the next is still scored.
            foreach (CSFAPTest t in modSystem.examData.ListCSFAPTest) t.FinalScore = 0;
            // 1e30 is larger than decimal's maximum of about 7.9e28, so converting the answer
            // fails.
            modSystem.examData.ListCSFAPTest[0].ExamineeAnswer = "1e30";
            CallPrivate(new frmMainFlow(), "DoFillBlankScoring");
            Assert.Equal(new double[] { 0, -5 }, modSystem.examData.ListCSFAPTest.Select(t => t.FinalScore));
        }

        [Fact]
        public void TheScorerScoresTheSkillAnswersIntoSkillscores() => Run(AutoScore);

        static void AutoScore()
        {
            Sit("ExamClient/UploadMethod=1");
            string answers = modSystem.examinee.FileRouteAdd + "/";
            // Only question 1 gets the standard answer, so it scores 20 and the other four score
            // 0.
            File.Copy(modSystem.STDANSFolder + "WDA01/WDA01.txt", answers + "WDA01/WDA01.txt", true);
            // The log is removed first, so the text checked below comes only from this scoring
            // run.
            File.Delete(App + "T3OASCORE.LOG");
            CallPrivate(new frmMainFlow(), "DoSkillScoring");
            // Skillscores holds pairs of question number and score for the five questions.
            Assert.Equal(new[] { "1", "20", "2", "0", "3", "0", "4", "0", "5", "0" }, modSystem.examData.Skillscores.Cast<string>());
            Assert.Contains("第1題 20/20", File.ReadAllText(App + "T3OASCORE.LOG"));
            Assert.True(File.Exists(Path.Combine(Store, "uploadoaans", "ANS.MDB")));
            Assert.Equal(20, modSystem.examData.GetScore_Skill(modSystem.examinee));

            // An upload that fails three times still leaves the scores, then reaches the caller.
            modSystem.myConfig.sUploadOAANS = "http://127.0.0.1:18099/api/FileAccess/UploadOAANS";
            Assert.Throws<System.Reflection.TargetInvocationException>(() => CallPrivate(new frmMainFlow(), "DoSkillScoring"));
            Assert.Equal(20, modSystem.examData.GetScore_Skill(modSystem.examinee));
        }

        [Fact]
        public void AnswerAndScoreArchivesArePulledOrPushedAndRetried() => Run(Uploads);

        static void Uploads()
        {
            // The client's local port is set to the one the file service below listens on.
            Sit("ExamClient/LocalPort=18086");
            string scr = Path.Combine(Store, "SCRCenter", "1151215", "TQC+WD6", "A123456789");
            var service = new DortaVelService(App, 18086);
            service.Start();
            try
            {
                // With upload method 0, the server pulls the answer archive from the client's
                // service into the SCRCenter folder.
                var pulled = new frmProgress(0, false);
                pulled.Show();
                Assert.True(PumpUntil(() => pulled.IsDisposed || !pulled.Visible));
                Assert.Equal(DialogResult.OK, pulled.DialogResult);
                Assert.True(File.Exists(Path.Combine(scr, "A123456789.7z")));
                Assert.Equal("off", File.ReadAllText(App + "firewall.state"));

                // Method 1 makes the client push the score archive itself.
                modSystem.myConfig.mUploadMethod = 1;
                var pushed = new frmProgress(1, false);
                pushed.Show();
                Assert.True(PumpUntil(() => pushed.IsDisposed || !pushed.Visible));
                Assert.Equal(DialogResult.OK, pushed.DialogResult);
                Assert.True(File.Exists(Path.Combine(scr, "A123456789Score.7z")));
            }
            finally
            {
                // The service is stopped even when an assertion fails, so later tests find the
                // port free.
                service.Stop();
            }

            // The client's file service is down, so the server cannot pull: the retry offered
            // after the failure sends the saved archive once the service is back.
            modSystem.myConfig.mUploadMethod = 0;
            // The archives are cleared, so the last assertion can only pass through the retry.
            foreach (string f in Directory.GetFiles(scr)) File.Delete(f);
            var retried = new frmProgress(0, false);
            var again = new DortaVelService(App, 18086);
            // The service is started as soon as the failure message appears. Answering Yes then
            // retries while it is running.
            using (var dialogs = new Dialogs(DialogResult.Yes) { OnMessage = m => again.Start() })
            {
                retried.Show();
                Assert.True(PumpUntil(() => retried.IsDisposed || !retried.Visible));
                // Exactly one message is shown: the answer upload failure.
                Assert.Equal(new[] { modSystem.myResource.GetString("FORM_Progress", "MSG_SKillANSFailure") }, dialogs.Seen);
            }
            again.Stop();
            Assert.Equal(DialogResult.OK, retried.DialogResult);
            Assert.True(File.Exists(Path.Combine(scr, "A123456789.7z")));
        }
    }
}
