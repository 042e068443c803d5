/*
 * Sets up the exam server and the client's file service, then tests ExamFlow's network calls
 * against them. ServerFixture copies the sample data into a new temp folder, with the roster's
 * exam date made today. It starts ExamServer on port 18080 with its store folder and
 * DortaVelService on 18081 serving ClientRoot, and stops both on Dispose. Each test class that
 * takes the fixture gets its own instance on those same fixed ports, so the assembly runs tests
 * one at a time. ExamFlowTests covers failing calls to an address with no server, downloads, pull
 * and push uploads, and local cleanup.
 */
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
        /// <summary>
        /// The server writes what it receives here, so tests read uploads and status.log from this
        /// folder.
        /// </summary>
        public readonly string Store = NewFolder();
        /// <summary>
        /// DortaVelService on 18081 serves this folder, so the server can pull files placed in it.
        /// </summary>
        public readonly string ClientRoot = NewFolder();
        public readonly ExamServer Server;
        readonly DortaVelService service;

        public ServerFixture()
        {
            // A copy of the sample data in which the sample exam day is today, as the start script makes.
            string sample = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data"), data = NewFolder() + "data";
            foreach (string file in Directory.GetFiles(sample, "*", SearchOption.AllDirectories))
            {
                // The relative path is the file path minus the sample folder's prefix; its folders
                // are created before the copy.
                Directory.CreateDirectory(Path.GetDirectoryName(data + file.Substring(sample.Length)));
                File.Copy(file, data + file.Substring(sample.Length));
            }
            // Only this exact text is replaced, so the roster's spacing must match it for the date
            // to change.
            File.WriteAllText(Path.Combine(data, "roster.json"), File.ReadAllText(Path.Combine(sample, "roster.json")).Replace("\"EXAMDATE\": \"20261215\"", "\"EXAMDATE\": \"" + DateTime.Now.ToString("yyyyMMdd") + "\""));
            Server = new ExamServer(18080, data, Store);
            Server.Start();
            service = new DortaVelService(ClientRoot, 18081);
            service.Start();
        }

        public static string NewFolder()
        {
            // A GUID name keeps folders apart, and the trailing separator lets callers append file
            // names directly.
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

        /// <summary>
        /// Uploads are filed by the server under these values: examinee A123456789, exam 1151215,
        /// paper WD6.
        /// </summary>
        static UploadANSFilter Filter(string fileName, string source = "") =>
            new UploadANSFilter { PID = "P123456789", ID = "A123456789", ExamNo = "1151215", ExamPaperNo = "WD6", DIRADD = "TQC+WD6", FileName = fileName, SourcePath = source };

        [Fact]
        public void AServerThatIsDownIsReportedNotThrown()
        {
            // No server in these tests listens on 18099, so each call must return false rather
            // than throw.
            Assert.False(flow.bManagerAvailable("http://127.0.0.1:18099/api/Login/LoginAvailable"));
            Assert.False(flow.SendExamStatus("http://127.0.0.1:18099/api/Login/ReportClientStatus/", new ClientStatusFilter { ID = "A123456789" }));
            // A push upload (method 1) of the score archive to a stopped server fails the call.
            Directory.CreateDirectory(AppDomain.CurrentDomain.BaseDirectory + "TEMP");
            File.WriteAllText(AppDomain.CurrentDomain.BaseDirectory + "TEMP\\ANS.MDB", "database");
            string zip = Path.Combine(ServerFixture.NewFolder(), "A123456789Score_0932.7z");
            // Method 1 pushes the archive; after the failed send, the archive is still expected to
            // exist, and the retry below uses the same path.
            Assert.False(flow.UploadANSFile("http://127.0.0.1:18099/api/FileAccess/UploadANSFile", Filter("A123456789Score_0932.7z"), zip, fx.ClientRoot, 1, null, 1));
            Assert.True(File.Exists(zip));
            // So do the push retry of that archive and the push of today's logs.
            Assert.False(flow.UploadANSFileRetry("http://127.0.0.1:18099/api/FileAccess/UploadANSFile", Filter("A123456789Score_0932.7z"), zip, 1));
            var log = new LOG { LogDirectoryPath = ServerFixture.NewFolder() };
            log.WriteLog("a line of today");
            Assert.False(new ExamFlow(log).UploadLogFile("http://127.0.0.1:18099/api/FileAccess/UploadANSFile", Filter("A123456789LOG_127.0.0.1.7z"), Path.Combine(ServerFixture.NewFolder(), "A123456789LOG_127.0.0.1.7z"), 1));
            // Against the running server the same calls succeed, and the status appears in the
            // store's status.log as the ID followed by a tab.
            Assert.True(flow.bManagerAvailable(url + "api/Login/LoginAvailable"));
            Assert.True(flow.SendExamStatus(url + "api/Login/ReportClientStatus/", new ClientStatusFilter { ID = "A123456789", ClientStatus = 2 }));
            Assert.Contains("A123456789\t", File.ReadAllText(Path.Combine(fx.Store, "status.log")));
        }

        [Fact]
        public void AnEmptyDownloadLeavesNoFileAndKeepsTheLocalDatFile()
        {
            string paper = Path.Combine(ServerFixture.NewFolder(), "paper.pdf");
            // An unknown paper key writes no file.
            flow.DownloadExamPaper(url + "api/FileAccess/GetExamPDFFile", "NOSUCH", paper);
            Assert.False(File.Exists(paper));
            flow.DownloadExamPaper(url + "api/FileAccess/GetExamPDFFile", "TQC+WD6", paper);
            Assert.StartsWith("%PDF", File.ReadAllText(paper));

            string dat = Path.Combine(ServerFixture.NewFolder(), "20261215course.dat");
            File.WriteAllText(dat, "local answers");
            // The server has no such DAT file yet, so the local copy must stay untouched.
            flow.DownloadDATFile(url + "api/FileAccess/GetSCRDATFile", "1151215\\A123456789_20261215course.dat", dat);
            Assert.Equal("local answers", File.ReadAllText(dat));

            File.WriteAllText(Path.Combine(fx.ClientRoot, "20261215course.dat"), "uploaded answers");
            // The server pulls the file from SourcePath on the client's file service, which serves
            // ClientRoot, so the next download replaces the local text.
            Assert.True(flow.UploadDATFile(url + "api/FileAccess/UploadDATFile", Filter("A123456789_20261215course.dat", "http://127.0.0.1:18081/20261215course.dat")));
            flow.DownloadDATFile(url + "api/FileAccess/GetSCRDATFile", "1151215\\A123456789_20261215course.dat", dat);
            Assert.Equal("uploaded answers", File.ReadAllText(dat));
        }

        [Fact]
        public void AnAnswerPackageWithoutALocalPathGoesToTheDefaultFolder()
        {
            // With an empty local path, the package is unpacked under ANS in the base folder.
            flow.DownloadANSFile(url + "api/FileAccess/GetANSZipFile", "TQC+WD6", "");
            Assert.True(File.Exists(AppDomain.CurrentDomain.BaseDirectory + "ANS\\WDA01\\WDA01.txt"));
        }

        [Fact]
        public void TodaysLogsArePackedAndUploaded()
        {
            var log = new LOG { LogDirectoryPath = ServerFixture.NewFolder() };
            log.WriteLog("a line of today");
            var logFlow = new ExamFlow(log);
            string zip = Path.Combine(fx.ClientRoot, "A123456789LOG_127.0.0.1.7z");
            // The server files the log archive under SCRCenter by exam number, paper and ID, which
            // is the path read back below.
            Assert.True(logFlow.UploadLogFile(url + "api/FileAccess/UploadANSFile", Filter("A123456789LOG_127.0.0.1.7z"), zip, 1));
            string unpacked = ServerFixture.NewFolder();
            // The archive is extracted with an empty password, and exactly one DORTAVEL_*.log must
            // come out.
            Common.DoExtract(Path.Combine(fx.Store, "SCRCenter", "1151215", "WD6", "A123456789", "A123456789LOG_127.0.0.1.7z"), unpacked, "");
            Assert.Contains("a line of today", File.ReadAllText(Directory.GetFiles(unpacked, "DORTAVEL_*.log").Single()));
        }

        [Fact]
        public void TemporaryFilesAndFoldersAreDeleted()
        {
            string folder = ServerFixture.NewFolder();
            string file = Path.Combine(folder, "exam.pdf");
            File.WriteAllText(file, "");
            string images = ServerFixture.NewFolder();
            File.WriteAllText(Path.Combine(images, "1.png"), "");
            // The lists mix real entries with an empty string and a missing path; the real ones
            // are removed, and the others must not throw.
            flow.DeleteLocalTempFiles(new List<string> { file, "", Path.Combine(folder, "missing") }, new List<string> { images, "" });
            Assert.False(File.Exists(file));
            Assert.False(Directory.Exists(images));
            // Null lists must be accepted without an exception.
            flow.DeleteLocalTempFiles(null, null);
        }
    }
}
