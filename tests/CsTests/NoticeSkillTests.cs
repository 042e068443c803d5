/*
 * Tests for the skill exam client. They cover the notice form that loads the exam and restores
 * earlier answers, the timed skill exam form, its toolbar, and reloading a question's original
 * files. Each test body is static and is handed to Run. The bodies reach the fixture's store
 * folder through the current AppDomain's data under "store", which the constructor sets, not
 * through the fx field. Most tests call LoadNotice first, so modSystem already holds the examinee,
 * the exam data and the answer folder that later assertions read.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DortaVelCommon;
using DORTAVEL;
using Xunit;
using static CsTests.ClientDomain;

namespace CsTests
{
    public class NoticeSkillTests : IClassFixture<ServerFixture>
    {
        readonly ServerFixture fx;

        public NoticeSkillTests(ServerFixture fixture)
        {
            fx = fixture;
            // This must happen before any test body runs, because Store reads the value back from
            // AppDomain data.
            Set("store", fx.Store);
        }

        static string Store => (string)AppDomain.CurrentDomain.GetData("store");
        /// <summary>
        /// This is the local answer backup folder. Tests delete it so that nothing is restored, or
        /// seed it to check a restore.
        /// </summary>
        const string AnsBak = "/:/ANS.BAK/";

        [Fact]
        public void TheNoticeShowsTheExamineeAndLoadsTheExam() => Run(NoticeLoads);

        static void NoticeLoads()
        {
            // Removing a backup left by another test keeps the Yes answer below from meeting a
            // restore offer in an unexpected state.
            if (Directory.Exists(AnsBak)) Directory.Delete(AnsBak, true);
            var notice = LoadNotice(DialogResult.Yes);
            Assert.Equal("准考證號碼：A123456789　姓名：王小明　試卷：TQC+WD6", Field<Label>(notice, "labTitle").Text);
            Assert.Contains("注意事項 9", Field<TextBox>(notice, "txtNotice").Text);
            // GetDirectories gives no order, so the names are sorted before they are compared with
            // the five question folders.
            Assert.Equal(new[] { "WDA01", "WDA02", "WDA03", "WDA04", "WDA05" }, Directory.GetDirectories(modSystem.examinee.FileRouteAdd).Select(Path.GetFileName).OrderBy(n => n));
            Assert.StartsWith("%PDF", File.ReadAllText(modSystem.examData.ExamPaperFile));
            // The configured path uses backslashes, so they are turned into '/' before File.Exists
            // checks it on this host.
            Assert.True(File.Exists(modSystem.SkillANSDB.Replace('\\', '/')));
            Assert.True(File.Exists(modSystem.STDANSFolder + "WDA01/WDA01.txt"));
            Assert.Equal(5, modSystem.examData.ListCSFSELTest.Count);
            Assert.Equal("WDA01|WDA02|WDA03|WDA04|WDA05", modSystem.mySubject.sScoreOnlineTBList);
            Assert.Equal("TQC", modSystem.mySubject.ItemClassNo);

            Handler(notice, "btnOK_Click");
            // The OK button closes or hides the notice, so the test pumps messages until one of
            // those is true.
            Assert.True(PumpUntil(() => notice.IsDisposed || !notice.Visible));
            Assert.Equal(DialogResult.OK, notice.DialogResult);
            // A status line is appended with the examinee, the exam id 1151215, the address and
            // the status field 2.
            Assert.Contains("A123456789\t1151215\t127.0.0.1\t2\t", File.ReadAllText(Path.Combine(Store, "status.log")));
        }

        [Fact]
        public void AnswersAreRestoredFromTheLocalBackupOrTheLastUpload() => Run(Restores);

        static void Restores()
        {
            // The local ANS.BAK, offered first: "No" (do not start over) restores it.
            if (Directory.Exists(AnsBak)) Directory.Delete(AnsBak, true);
            // Seeds one backed-up answer under WDA01 so that its restore can be traced.
            Directory.CreateDirectory(AnsBak + "WDA01");
            File.WriteAllText(AnsBak + "WDA01/mine.docx", "backed up");
            LoadNotice(DialogResult.No);
            Assert.Equal("backed up", File.ReadAllText(modSystem.examinee.FileRouteAdd + "/WDA01/mine.docx"));
            // After the restore, the backup folder is gone. The second LoadNotice below therefore
            // finds no local backup and falls back to the server.
            Assert.False(Directory.Exists(AnsBak));

            // The last upload on the server.
            string upload = Path.Combine(Path.GetTempPath(), "upload." + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(upload, "WDA02"));
            File.WriteAllText(Path.Combine(upload, "WDA02", "last.docx"), "uploaded");
            // The server keeps the last upload under SCRCenter, in folders for the exam id, the
            // paper and then the examinee.
            string scr = Path.Combine(Store, "SCRCenter", "1151215", "TQC+WD6", "A123456789");
            Directory.CreateDirectory(scr);
            // DoCompressDir is expected to return 1 when it has packed the upload folder into the
            // archive the notice looks for.
            Assert.Equal(1, Common.DoCompressDir(upload, Path.Combine(scr, "A123456789_1010.7z"), "", "", 3, true));
            LoadNotice(DialogResult.No);
            Assert.Equal("uploaded", File.ReadAllText(modSystem.examinee.FileRouteAdd + "/WDA02/last.docx"));
            // The answer folder is rebuilt from the upload, so the file restored earlier from
            // ANS.BAK is no longer there.
            Assert.False(File.Exists(modSystem.examinee.FileRouteAdd + "/WDA01/mine.docx"));
        }

        [Fact]
        public void TheSkillExamEndsWhenTheTimeIsUp() => Run(TimeUp);

        static void TimeUp()
        {
            PrepareIni();
            LogIn("A123456789");
            modSystem.mySubject = new Subject("TQC") { MODEL = "21", ExamPaperNo = "TQC+WD6", SubjectNo = "WD" };
            // Only 3 seconds of the allowed time are left. The minute totals are turned into
            // seconds, so 50 plus 10 minutes gives 3600 − 3 = 3597.
            modSystem.examinee.SPENDTIME = (modSystem.examinee.SKILLTIME + modSystem.examinee.COURSETIME) * 60 - 3;
            var exam = new frmSkillExam();
            // The clock, and the two-minute reminder its change raises, stay on the UI thread.
            var threads = new System.Collections.Generic.HashSet<int>();
            // Records the id of every thread that changes the clock label. The assertion after the
            // exam then checks that all of them were the test's own UI thread.
            Field<ToolStripLabel>(exam, "tslExamTime").TextChanged += (s, e) => threads.Add(System.Threading.Thread.CurrentThread.ManagedThreadId);
            // The reminder form raised near the end is answered OK automatically, so the exam can
            // run out its time without input.
            using (var dialogs = new Dialogs(DialogResult.OK, typeof(frmSkillExamNotice)))
            {
                exam.Show();
                Assert.True(PumpUntil(() => exam.IsDisposed || !exam.Visible, 40));
            }
            Assert.Equal(DialogResult.OK, exam.DialogResult);
            Assert.Equal(new[] { System.Threading.Thread.CurrentThread.ManagedThreadId }, threads);
            string status = Path.Combine(Store, "status.log");
            Assert.Matches("A123456789\t1151215\t127.0.0.1\t3\t\\d+", File.ReadAllText(status));

            // A shutdown while time remains still reports the end of the skill exam.
            modSystem.examinee.SPENDTIME = 0;
            // Counts the status lines already written, so exactly one new line can be checked for.
            int reported = File.ReadAllLines(status).Length;
            var shutDown = new frmSkillExam();
            shutDown.Show();
            // The closing handler is only called once the form's clock timer exists, so that the
            // shutdown happens while the exam is running.
            Assert.True(PumpUntil(() => Field<System.Threading.Timer>(shutDown, "TimerShow") != null));
            // Calls the closing handler directly with a Windows shutdown reason and a null sender,
            // without closing the form.
            shutDown.GetType().GetMethod("frmSkillExam_FormClosing", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(shutDown, new object[] { null, new FormClosingEventArgs(CloseReason.WindowsShutDown, false) });
            Assert.Equal(reported + 1, File.ReadAllLines(status).Length);
            // The form was not closed normally, so its timer and the form itself are disposed
            // here.
            Field<System.Threading.Timer>(shutDown, "TimerShow").Dispose();
            shutDown.Dispose();
        }

        [Fact]
        // The online exam opens by itself when the toolbar is shown.
        public void TheToolbarOpensThePaperTheFolderTheJudgeAndTheOnlineExam() => Run(Toolbar);

        static void Toolbar()
        {
            string opened = Path.GetTempFileName();
            // Each opener program found through PATH writes the target it was given to the file
            // named by OPENER_LOG.
            Environment.SetEnvironmentVariable("OPENER_LOG", opened);
            // The opener folder is put first in PATH, with ':' as the separator, so it is found
            // before any system opener.
            Environment.SetEnvironmentVariable("PATH", AppDomain.CurrentDomain.BaseDirectory + "opener:" + Environment.GetEnvironmentVariable("PATH"));
            if (Directory.Exists(AnsBak)) Directory.Delete(AnsBak, true);
            LoadNotice(DialogResult.Yes);
            var exam = new frmSkillExam();
            exam.Show();
            Handler(exam, "tsbViewPaper_Click");
            Handler(exam, "tsbOpenANSFolder_Click");
            Handler(exam, "tsbCodeJudge_Click");
            // The code judge button opens exactly one score form. Single fails if there is none or
            // more than one.
            var judge = Application.OpenForms.OfType<frmScoreOnline>().Single();
            // The score form fills its first control's text later, so the test waits for it before
            // checking the examinee and the table list.
            Assert.True(PumpUntil(() => judge.Controls[0].Text != ""));
            Assert.Contains("examinee A123456789", judge.Controls[0].Text);
            Assert.Contains("Tables: WDA01|WDA02|WDA03|WDA04|WDA05", judge.Controls[0].Text);
            judge.Close();
            // Three lines are expected: the paper, the answer folder and the online exam address.
            // If they do not arrive, the message lists what was opened.
            Assert.True(PumpUntil(() => File.ReadAllLines(opened).Length == 3, 10), "opened: " + string.Join(" | ", File.ReadAllLines(opened)));
            string[] lines = File.ReadAllLines(opened);
            Assert.Contains("file:///" + modSystem.examData.ExamPaperFile, lines);
            Assert.Contains(modSystem.examinee.FileRouteAdd, lines);
            // Only the nonce and the 64-hex-digit hmac vary. The '+' in the paper id is escaped,
            // and the date is today's in yyyyMMdd form.
            Assert.Single(lines, l => System.Text.RegularExpressions.Regex.IsMatch(l, "^http://127.0.0.1:8888/exam\\?username=A123456789&exam-id=1151215&pid=TQC\\+WD6&examdate=" + DateTime.Now.ToString("yyyyMMdd") + "&nonce=[-0-9a-f]+&hmac=[0-9a-f]{64}$"));
            exam.Hide();
        }

        [Fact]
        public void AQuestionsOriginalsAreReloaded() => Run(Reload);

        static void Reload()
        {
            if (Directory.Exists(AnsBak)) Directory.Delete(AnsBak, true);
            LoadNotice(DialogResult.Yes);
            // Each run uses its own temporary folder, so downloads from earlier runs cannot
            // satisfy the assertions.
            string temp = Path.GetTempPath() + "CSFReload." + Guid.NewGuid().ToString("N") + "\\";
            var reload = new frmReload(5, modSystem.examinee.DIRADD, temp, modSystem.examinee.FileRouteAdd);
            reload.Show();
            // The third box, index 2, selects question WDA03, the one named in the expected
            // message.
            Field<CheckBox[]>(reload, "chkQuestion")[2].Checked = true;
            using (var dialogs = new Dialogs(DialogResult.OK))
            {
                Handler(reload, "btnOK_Click");
                Assert.True(PumpUntil(() => reload.IsDisposed || !reload.Visible));
                Assert.Equal(new[] { "第三題原始檔已下載完成。" }, dialogs.Seen);
            }
            Assert.Equal("第3題的原始檔", File.ReadAllText(modSystem.examinee.FileRouteAdd + "/WDA03/reload/WDA03.txt").Trim());
            // WDA02 was not checked, so no reload folder may be created for it.
            Assert.False(Directory.Exists(modSystem.examinee.FileRouteAdd + "/WDA02/reload"));

            // With the server's package address down, the reload says so and returns Cancel.
            modSystem.myConfig.sGetExamZipFile = "http://127.0.0.1:18099/api/FileAccess/GetExamZipFile";
            var failed = new frmReload(5, modSystem.examinee.DIRADD, temp + "failed\\", modSystem.examinee.FileRouteAdd);
            failed.Show();
            using (var dialogs = new Dialogs(DialogResult.OK))
            {
                Handler(failed, "btnOK_Click");
                Assert.True(PumpUntil(() => failed.IsDisposed || !failed.Visible));
                Assert.StartsWith("原始檔下載失敗：", dialogs.Seen.Single());
            }
            Assert.Equal(DialogResult.Cancel, failed.DialogResult);
        }
    }
}
