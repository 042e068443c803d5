/*
 * Tests the exam client's end of a sitting, each test running inside the client domain through
 * Run. Sitting sets up the state every test starts from: a fresh sitting, the TQC+WD6 course
 * questions with the given answers, the scoring "100,20,5", and skill points. The tests then build
 * frmEnd, frmScoreList or the report code on that state. They reach private controls, timers and
 * handlers by reflection. By the expected totals, a right answer gains 20 points and a wrong one
 * loses 5.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using DortaVelCommon.Model;
using DORTAVEL;
using DORTAVEL.Service;
using Xunit;
using static CsTests.ClientDomain;

namespace CsTests
{
    public class EndTests : IClassFixture<ServerFixture>
    {
        public EndTests(ServerFixture fixture) { }

        /// <summary>A sitting of A123456789 (MODEL 21): the course answers given, 20 points for skill question 1.</summary>
        static void Sitting(params string[] courseAnswers)
        {
            // Sit logs A123456789 in through the notice with no backup to restore; the lines after
            // it set the scoring and answers the checks rely on.
            Sit();
            modSystem.examinee.COURSEDIS = "100,20,5";
            modSystem.examData.ListCSFSELTest = modSystem.examData.GetCSFSELTest(modSystem.examFlow.GetCSFSELData(modSystem.myConfig.sGetCSFSEL, new DortaVelCommon.Filter.ExamDataFilter { DIRADD = "TQC+WD6" }), null, null);
            // Each call must pass at least five answers; an empty string leaves a question
            // unanswered, which scores 0.
            for (int i = 0; i < 5; i++) modSystem.examData.ListCSFSELTest[i].ExamineeAnswer = courseAnswers[i];
            // Only question 1 has skill points, so every total below is the course score plus 20.
            modSystem.examData.Skillscores = new[,] { { "1", "20" }, { "2", "0" }, { "3", "0" }, { "4", "0" }, { "5", "0" } };
        }

        [Fact]
        public void TheEndScreenShowsThePassedOrFailedTotal() => Run(EndTotal);

        static void EndTotal()
        {
            // Four right at 20 each is 80, plus 20 skill points gives 100, shown as passed.
            Sitting("2", "3", "4", "1", "");   // 4 right: 80 + 20
            Assert.Equal("測驗結束。總分：100（合格）", Field<Label>(new frmEnd(false), "labMessage").Text);
            // One right (20) less one wrong (5) is 15, plus 20 skill points is 35, failed;
            // frmEnd(true) also names the failed upload.
            Sitting("2", "1", "", "", "");     // 1 right, 1 wrong: 15 + 20
            Assert.Equal("測驗結束，但作答檔案上傳失敗。總分：35（不合格）", Field<Label>(new frmEnd(true), "labMessage").Text);
        }

        [Fact]
        public void TheEndScreenOffersTheScoreReportsAndClosesWhenTheyFail() => Run(EndScreen);

        static void EndScreen()
        {
            Sitting("2", "3", "4", "1", "");
            var end = new frmEnd(false);
            end.Show();
            // An empty warning label marks the end of the form's background work, which PumpUntil
            // waits for up to 30 seconds.
            Assert.True(PumpUntil(() => Field<Label>(end, "labWarning").Text == ""));
            Assert.True(Field<Button>(end, "btnViewScoreReport").Visible);
            // The timer field may be null; disposing it stops its callbacks before the next part
            // of the test.
            Field<System.Threading.Timer>(end, "TimerWork")?.Dispose();
            end.Hide();

            // Report templates that are missing: after the message, Ctrl+F12 still closes the screen.
            PrepareIni("ExamClient/ReportSourceFolder=" + ServerFixture.NewFolder());
            var failed = new frmEnd(false);
            using (var dialogs = new Dialogs(DialogResult.OK))
            {
                failed.Show();
                Assert.True(PumpUntil(() => Field<Label>(failed, "labWarning").Text == ""));
                // The missing templates must raise exactly one message box, which Dialogs answers
                // with OK.
                Assert.Single(dialogs.Seen);
            }
            failed.GetType().GetMethod("Control_KeyDown", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(failed, new object[] { null, new KeyEventArgs(Keys.F12 | Keys.Control) });
            Assert.True(failed.IsDisposed || !failed.Visible);
        }

        [Fact]
        public void TheScoreListShowsEachAnswerAsALetter() => Run(ScoreList);

        static void ScoreList()
        {
            Sitting("2", "1", "", "1", "4");
            // Runs the main flow's private course scoring, which fills the points the score list
            // shows.
            var frmMain = new frmMainFlow();
            frmMain.GetType().GetMethod("DoCourseScoring", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(frmMain, null);
            var list = new frmScoreList(false);
            list.Show();
            var rows = Field<DataGridView>(list, "dgvCourse").Rows.Cast<DataGridViewRow>()
                .Select(r => string.Join(",", r.Cells.Cast<DataGridViewCell>().Select(c => Convert.ToString(c.Value)))).ToArray();
            // Each row is number, given answer, right answer, points got and points lost; digits
            // map to letters (1 to A, 4 to D), so question 2, answered 1 against C, loses 5.
            Assert.Equal(new[] { "001,B,B,20,0", "002,A,C,0,5", "003,,D,0,0", "004,A,A,20,0", "005,D,B,0,5" }, rows);
            list.Hide();

            // The single version with scores hidden keeps the skill score panel hidden too.
            PrepareIni("TQC/ShowScore=NO");
            // PrepareIni only rewrites the file and leaves modSystem.myConfig as it was, so the
            // single version is set on it directly.
            modSystem.myConfig.mTestVersion = 2;
            var single = new frmScoreList(false);
            single.Show();
            Assert.False(Field<Panel>(single, "panelFillBlank").Visible);
            single.Hide();
        }

        [Fact]
        public void TheResultButtonShowsTheScoreSummaryWhenTheSettingsAskForIt() => Run(Summary);

        static void Summary()
        {
            Sitting("2", "3", "4", "1", "");
            PrepareIni("TQC/ShowScoreSummary=YES");
            var end = new frmEnd(false);
            string[] rows = null;
            // Dialogs hands each score summary or score list to OnForm on the UI thread; OnForm
            // keeps the summary's rows as name=value and presses OK on both forms, which lets the
            // click below return.
            using (new Dialogs(DialogResult.OK, typeof(frmScoreSummary), typeof(frmScoreList)) { OnForm = f =>
            {
                if (f is frmScoreSummary)
                    rows = Field<ListView>(f, "lvScore").Items.Cast<ListViewItem>().Select(i => i.SubItems[0].Text + "=" + i.SubItems[1].Text).ToArray();
                Handler(f, "btnOK_Click");
            } })
                Handler(end, "btnViewScore_Click");
            Field<System.Threading.Timer>(end, "TimerWork")?.Dispose();
            // 80 course points from four right answers, 20 skill points, then their total of 100,
            // in the list's order.
            Assert.Equal(new[] { "學科=80", "術科=20", "總分=100 (合格)" }, rows);
        }

        [Fact]
        public void TheScoreReportCarriesTheSittingsFieldsAndQRCode() => Run(Report);

        static void Report()
        {
            // Two right, two wrong and one blank: 40 less 10 is 30 course points, plus 20 skill
            // points is 50, failed.
            Sitting("2", "1", "", "1", "4");
            string resource = AppDomain.CurrentDomain.BaseDirectory + "Resource/zh-tw/";
            MethodInfo getReport = typeof(ScorePaperProcess).GetMethod("GetScoreReport", BindingFlags.NonPublic | BindingFlags.Static);
            var report = (ScoreReport)getReport.Invoke(null, new object[] { modSystem.examinee, resource, false });
            Assert.Equal("王小明", report.ExamineeName);
            Assert.Equal(new[] { "2", "2", "1" }, new[] { report.CourseGotNum, report.CourseLostNum, report.CourseNoneNum });
            Assert.Equal("20", report.Skill1Got);
            Assert.Equal("總分：50（不合格）", report.TotalScore);
            // ZXing decodes the QR image file the report wrote, and its text must match exactly.
            using (var qr = new Bitmap(report.QRCodeFile))
                Assert.Equal("A123456789_1151215_A01_2_1__1_4", new ZXing.BarcodeReader().Decode(qr).Text);

            string folder = Path.Combine(Path.GetTempPath(), "report." + Guid.NewGuid().ToString("N")) + "/";
            Directory.CreateDirectory(folder);
            // The folder must end with a separator, since the expected PDF paths are built by
            // plain concatenation.
            var files = ScorePaperProcess.Generate(folder, resource, modSystem.examinee, false, false);
            Assert.Equal(new[] { folder + "A123456789成績單.PDF", folder + "A123456789簽收單.PDF" }, files);
            Assert.All(files, f => Assert.StartsWith("%PDF", File.ReadAllText(f)));

            string spool = Path.Combine(Path.GetTempPath(), "spool." + Guid.NewGuid().ToString("N"));
            // Print output goes to the PRINTER_SPOOL folder, and the opener folder is put first on
            // PATH so its programs are found before installed ones.
            Environment.SetEnvironmentVariable("PRINTER_SPOOL", spool);
            Environment.SetEnvironmentVariable("PATH", AppDomain.CurrentDomain.BaseDirectory + "opener:" + Environment.GetEnvironmentVariable("PATH"));
            ScorePaperProcess.Print(resource, modSystem.examinee, false, false);
            // Only the part of each spooled name after the second underscore is compared, sorted,
            // so the leading parts may vary.
            Assert.Equal(new[] { "21_Check_autoscore", "21_Score_autoscore" }, Directory.GetFiles(spool).Select(f => Path.GetFileNameWithoutExtension(f).Split(new[] { '_' }, 3)[2]).OrderBy(n => n));

            // Points that a float cannot hold exactly: 2 right at 0.7, 2 wrong at 0.1.
            modSystem.examinee.COURSEDIS = "100,0.7,0.1";
            // 2 × 0.7 − 2 × 0.1 = 1.4 − 0.2 = 1.2; the report must show exactly 1.2, with no float
            // rounding tail.
            Assert.Equal("1.2", ((ScoreReport)getReport.Invoke(null, new object[] { modSystem.examinee, resource, false })).CourseSumScore);
        }

        [Fact]
        public void ClosingTheEndScreenCleansUpTheExamFiles() => Run(CleanUp);

        static void CleanUp()
        {
            Sitting("2", "3", "4", "1", "");
            Directory.CreateDirectory("/:/ANS.BAK/WDA01");
            // The paths are read before closing, so the checks after it can prove that each one is
            // gone.
            string paper = modSystem.examData.ExamPaperFile, images = modSystem.examData.ExamImageFolder, answers = modSystem.examinee.FileRouteAdd;
            Assert.True(File.Exists(paper) && Directory.Exists(images) && Directory.Exists(answers));
            var end = new frmEnd(false);
            end.GetType().GetMethod("frmEnd_FormClosing", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(end, new object[] { null, new FormClosingEventArgs(CloseReason.UserClosing, false) });
            Assert.False(File.Exists(paper));
            Assert.False(Directory.Exists(images));
            Assert.False(Directory.Exists(answers));
            Assert.False(Directory.Exists("/:/ANS.BAK"));
        }
    }
}
