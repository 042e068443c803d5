using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using DortaVelCommon;
using DortaVelCommon.Filter;
using NetworkExam;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace CsTests
{
    /// <summary>The exam server stand-in with its sample data, and the client's file service it pulls from.</summary>
    public sealed class ServerFixture : IDisposable
    {
        public const string Url = "http://127.0.0.1:18080/";
        public readonly string Store = NewFolder();
        public readonly string ClientRoot = NewFolder();
        public readonly ExamServer Server;
        readonly DortaVelService service;

        public ServerFixture()
        {
            // A copy of the sample data in which the sample exam day is today, as the start script makes.
            string sample = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data"), data = NewFolder() + "data";
            foreach (string file in Directory.GetFiles(sample, "*", SearchOption.AllDirectories))
            {
                Directory.CreateDirectory(Path.GetDirectoryName(data + file.Substring(sample.Length)));
                File.Copy(file, data + file.Substring(sample.Length));
            }
            File.WriteAllText(Path.Combine(data, "roster.json"), File.ReadAllText(Path.Combine(sample, "roster.json")).Replace("\"EXAMDATE\": \"20261215\"", "\"EXAMDATE\": \"" + DateTime.Now.ToString("yyyyMMdd") + "\""));
            Server = new ExamServer(18080, data, Store);
            Server.Start();
            service = new DortaVelService(ClientRoot, 18081);
            service.Start();
        }

        public static string NewFolder()
        {
            string folder = Path.Combine(Path.GetTempPath(), "CsTests." + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder);
            return folder;
        }

        public void Dispose()
        {
            Server.Stop();
            service.Stop();
        }
    }

    public class ExamFlowTests : IClassFixture<ServerFixture>
    {
        readonly ServerFixture fx;
        readonly ExamFlow flow;
        readonly string url = ServerFixture.Url;

        public ExamFlowTests(ServerFixture fixture)
        {
            fx = fixture;
            flow = new ExamFlow(new LOG { LogDirectoryPath = ServerFixture.NewFolder() });
        }

        static UploadANSFilter Filter(string fileName, string source = "") =>
            new UploadANSFilter { PID = "P123456789", ID = "A123456789", ExamNo = "1151215", ExamPaperNo = "WD6", DIRADD = "TQC+WD6", FileName = fileName, SourcePath = source };

        [Fact]
        public void AServerThatIsDownIsReportedNotThrown()
        {
            Assert.False(flow.bManagerAvailable("http://127.0.0.1:18099/api/Login/LoginAvailable"));
            Assert.False(flow.SendExamStatus("http://127.0.0.1:18099/api/Login/ReportClientStatus/", new ClientStatusFilter { ID = "A123456789" }));
            // A push upload (method 1) of the score archive to a stopped server fails the call.
            Directory.CreateDirectory(AppDomain.CurrentDomain.BaseDirectory + "TEMP");
            File.WriteAllText(AppDomain.CurrentDomain.BaseDirectory + "TEMP\\ANS.MDB", "database");
            string zip = Path.Combine(ServerFixture.NewFolder(), "A123456789Score_0932.7z");
            Assert.False(flow.UploadANSFile("http://127.0.0.1:18099/api/FileAccess/UploadANSFile", Filter("A123456789Score_0932.7z"), zip, fx.ClientRoot, 1, null, 1));
            Assert.True(File.Exists(zip));
            Assert.True(flow.bManagerAvailable(url + "api/Login/LoginAvailable"));
            Assert.True(flow.SendExamStatus(url + "api/Login/ReportClientStatus/", new ClientStatusFilter { ID = "A123456789", ClientStatus = 2 }));
            Assert.Contains("A123456789\t", File.ReadAllText(Path.Combine(fx.Store, "status.log")));
        }

        [Fact]
        public void TheExamPackageIsDownloadedAndExtractedIntoTheAnswerFolder()
        {
            string folder = ServerFixture.NewFolder();
            File.WriteAllText(folder + "old.txt", "from an earlier package");
            flow.DownloadExamFile(url + "api/FileAccess/GetExamZipFile", "TQC+WD6", folder);
            Assert.Equal("第3題的原始檔", File.ReadAllText(Path.Combine(folder, "WDA03", "WDA03.txt")).Trim());
            Assert.False(File.Exists(folder + "old.txt"));
            Assert.False(File.Exists(folder + "EXAM.7z"));

            string ans = ServerFixture.NewFolder();
            flow.DownloadANSFile(url + "api/FileAccess/GetANSZipFile", "TQC+WD6", ans);
            Assert.True(File.Exists(Path.Combine(ans, "WDA05", "WDA05.txt")));
            Assert.Equal("WDA01|WDA02|WDA03|WDA04|WDA05", flow.GetExamSkillTBList(url + "api/FileAccess/GetExamSkillTBList", "TQC+WD6"));
        }

        [Fact]
        public void AnEmptyDownloadLeavesNoFileAndKeepsTheLocalDatFile()
        {
            string paper = Path.Combine(ServerFixture.NewFolder(), "paper.pdf");
            flow.DownloadExamPaper(url + "api/FileAccess/GetExamPDFFile", "NOSUCH", paper);
            Assert.False(File.Exists(paper));
            flow.DownloadExamPaper(url + "api/FileAccess/GetExamPDFFile", "TQC+WD6", paper);
            Assert.StartsWith("%PDF", File.ReadAllText(paper));

            string dat = Path.Combine(ServerFixture.NewFolder(), "20261215course.dat");
            File.WriteAllText(dat, "local answers");
            flow.DownloadDATFile(url + "api/FileAccess/GetSCRDATFile", "1151215\\A123456789_20261215course.dat", dat);
            Assert.Equal("local answers", File.ReadAllText(dat));

            File.WriteAllText(Path.Combine(fx.ClientRoot, "20261215course.dat"), "uploaded answers");
            Assert.True(flow.UploadDATFile(url + "api/FileAccess/UploadDATFile", Filter("A123456789_20261215course.dat", "http://127.0.0.1:18081/20261215course.dat")));
            flow.DownloadDATFile(url + "api/FileAccess/GetSCRDATFile", "1151215\\A123456789_20261215course.dat", dat);
            Assert.Equal("uploaded answers", File.ReadAllText(dat));
        }

        [Fact]
        public void RecordListsComeFromTheServer()
        {
            var filter = new ExamDataFilter { ItemClassNo = "TQC", ExamNo = "1151215", ID = "A123456789", ExamPaperNo = "WD6", DIRADD = "TQC+WD6" };
            var questions = flow.GetCSFSELData(url + "api/ExamData/GetCSFSEL", filter);
            Assert.Equal(5, questions.Count);
            Assert.Equal("第2題：下列何者正確？", questions[1].TOPIC);
            Assert.Equal("3.14", flow.GetCSFAPData(url + "api/ExamData/GetCSFAP", filter)[0].ANSWER);

            filter.uploadSELANS = new List<DortaVelCommon.Model.SELANS> { new DortaVelCommon.Model.SELANS { ID = "A123456789", EXAMNO = "1151215", TNO = "1", ANSWER = "2" } };
            Assert.True(flow.UploadSELANS(url + "api/ExamData/UploadSCRSELANS", filter));
            Assert.Equal("2", flow.GetSCRSELANSData(url + "api/ExamData/GetSCRSELANS", filter).Single().ANSWER);
            Assert.Empty(flow.GetSCRAPANSData(url + "api/ExamData/GetSCRAPANS", filter));
        }

        [Fact]
        public void UploadsArePushedOrPulled()
        {
            string local = Path.Combine(ServerFixture.NewFolder(), "ANS.MDB");
            File.WriteAllText(local, "pushed");
            Assert.True(flow.UploadFileAsync(url + "api/FileAccess/UploadOAANS", Filter("ANS.MDB"), local));
            Assert.Equal("pushed", File.ReadAllText(Path.Combine(fx.Store, "uploadoaans", "ANS.MDB")));

            Directory.CreateDirectory(Path.Combine(fx.ClientRoot, "TEMP"));
            File.WriteAllText(Path.Combine(fx.ClientRoot, "TEMP", "ANS.MDB"), "pulled");
            Assert.True(flow.UploadOAANS(url + "api/FileAccess/UploadOAANS", Filter("ANS.MDB", "http://127.0.0.1:18081/TEMP/ANS.MDB")));
            Assert.Equal("pulled", File.ReadAllText(Path.Combine(fx.Store, "uploadoaans", "ANS.MDB")));

            Assert.False(flow.UploadOAANS(url + "api/FileAccess/UploadOAANS", Filter("ANS.MDB", "http://127.0.0.1:18081/TEMP/MISSING.MDB")));
        }

        [Fact]
        public void AnswerArchivesOfBothTypesReachTheServerAndRestore()
        {
            // Type 0: the answer folder, backed up to <drive>:\ANS.BAK and packed from there, pulled by the
            // server. Here the "drive" of an absolute path is "/", so ANS.BAK is /:/ANS.BAK.
            string answers = fx.ClientRoot + "ans" + Path.DirectorySeparatorChar;
            string ansBak = "/:/ANS.BAK/";
            if (Directory.Exists(ansBak)) Directory.Delete(ansBak, true);
            Directory.CreateDirectory(Path.Combine(answers, "WDA01"));
            File.WriteAllText(Path.Combine(answers, "WDA01", "answer.docx"), "my answer");
            string day = Path.Combine(fx.ClientRoot, "HistoryBackup", "2026-12-15");
            Directory.CreateDirectory(day);
            string zip = Path.Combine(day, "A123456789_0930.7z");
            Assert.True(flow.UploadANSFile(url + "api/FileAccess/UploadANSFile", Filter("A123456789_0930.7z", "http://127.0.0.1:18081/HistoryBackup/2026-12-15/A123456789_0930.7z"), zip, answers, 0, null));
            Assert.True(File.Exists(ansBak + "WDA01/answer.docx"));
            Assert.True(flow.bLastSCRExisted(url + "api/FileAccess/IsLastSCRExisted", Filter("")));

            string restored = ServerFixture.NewFolder();
            flow.DownloadExamFile(url + "api/FileAccess/GetSCRZipFile", "1151215\\WD6\\A123456789", restored);
            Assert.Equal("my answer", File.ReadAllText(Path.Combine(restored, "WDA01", "answer.docx")));

            // Type 1: TEMP\ANS.MDB and the score files beside the program, pushed. (The test's
            // BaseDirectory has no trailing separator; the names are built the way ExamFlow builds them.)
            string baseDir = AppDomain.CurrentDomain.BaseDirectory;
            Directory.CreateDirectory(baseDir + "TEMP");
            File.WriteAllText(baseDir + "TEMP\\ANS.MDB", "database");
            File.WriteAllText(baseDir + "T3OASCORE.LOG", "scores");
            string scoreZip = Path.Combine(day, "A123456789Score_0931.7z");
            Assert.True(flow.UploadANSFile(url + "api/FileAccess/UploadANSFile", Filter("A123456789Score_0931.7z"), scoreZip, answers, 1, new[] { "T3OASCORE.LOG", "" }, 1));
            string uploaded = Path.Combine(fx.Store, "SCRCenter", "1151215", "WD6", "A123456789", "A123456789Score_0931.7z");
            string unpacked = ServerFixture.NewFolder();
            Common.DoExtract(uploaded, unpacked, "");
            Assert.Equal(new[] { "ANS.MDB", "T3OASCORE.LOG" }, Directory.GetFiles(unpacked).Select(Path.GetFileName).OrderBy(n => n));
            Assert.False(File.Exists(baseDir + "T3OASCORE.LOG"));
            Assert.True(File.Exists(ansBak + Path.GetFileName(baseDir + "T3OASCORE.LOG")));
        }

        [Fact]
        public void TodaysLogsArePackedAndUploaded()
        {
            var log = new LOG { LogDirectoryPath = ServerFixture.NewFolder() };
            log.WriteLog("a line of today");
            var logFlow = new ExamFlow(log);
            string zip = Path.Combine(fx.ClientRoot, "A123456789LOG_127.0.0.1.7z");
            Assert.True(logFlow.UploadLogFile(url + "api/FileAccess/UploadANSFile", Filter("A123456789LOG_127.0.0.1.7z"), zip, 1));
            string unpacked = ServerFixture.NewFolder();
            Common.DoExtract(Path.Combine(fx.Store, "SCRCenter", "1151215", "WD6", "A123456789", "A123456789LOG_127.0.0.1.7z"), unpacked, "");
            Assert.Contains("a line of today", File.ReadAllText(Directory.GetFiles(unpacked, "DORTAVEL_*.log").Single()));
        }

        [Fact]
        public void OAANSRowsAreReadFromTheAnswerDatabase()
        {
            string db = AppDomain.CurrentDomain.BaseDirectory + "TEMP\\ANS.MDB";
            if (File.Exists(db)) File.Delete(db);
            Assert.Null(flow.ClientGetOAANS("A123456789", "1151215"));

            Directory.CreateDirectory(AppDomain.CurrentDomain.BaseDirectory + "TEMP");
            flow.DownloadEmptyANSDB(url + "api/FileAccess/GetEmptyANSDB", "", db);
            using (var c = new Mono.Data.Sqlite.SqliteConnection("Data Source=" + db.Replace('\\', '/')))
            {
                c.Open();
                var cmd = c.CreateCommand();
                cmd.CommandText = "insert into OAANS values ('A123456789','1151215','2','18'),('A123456789','1151215','1','20'),('B123456789','1151215','1','5')";
                cmd.ExecuteNonQuery();
            }
            string[,] rows = flow.ClientGetOAANS("A123456789", "1151215");
            Assert.Equal(new[,] { { "1", "20" }, { "2", "18" } }, rows);
        }

        [Fact]
        public void TemporaryFilesAndFoldersAreDeleted()
        {
            string folder = ServerFixture.NewFolder();
            string file = Path.Combine(folder, "exam.pdf");
            File.WriteAllText(file, "");
            string images = ServerFixture.NewFolder();
            File.WriteAllText(Path.Combine(images, "1.png"), "");
            flow.DeleteLocalTempFiles(new List<string> { file, "", Path.Combine(folder, "missing") }, new List<string> { images, "" });
            Assert.False(File.Exists(file));
            Assert.False(Directory.Exists(images));
            flow.DeleteLocalTempFiles(null, null);
        }
    }
}
