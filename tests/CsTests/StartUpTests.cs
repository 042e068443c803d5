using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DORTAVEL;
using Xunit;
using static CsTests.ClientDomain;

namespace CsTests
{
    public class StartUpTests : IClassFixture<ServerFixture>
    {
        public StartUpTests(ServerFixture fixture) { }

        [Fact]
        public void SplashLoadsSettingsTextsAndTheExamFlow() => Run(SplashLoads);

        static void SplashLoads()
        {
            PrepareIni();
            frmSplash.Initialize();
            Assert.Equal(1, modSystem.myConfig.mTestVersion);
            Assert.Equal(ServerFixture.Url + "api/Login/LoginAvailable", modSystem.myConfig.sLoginAvailable);
            Assert.Equal("Score.exe", modSystem.myConfig.SkillScoreConfig[0].ScoreEXE);
            Assert.True(File.Exists(modSystem.myConfig.sLOGOFile));
            Assert.EndsWith("BMP/TQC/SystemName.jpg", modSystem.myConfig.sLOGOFile.Replace('\\', '/'));
            Assert.IsType<NetworkExam.ExamFlow>(modSystem.examFlow);
            Assert.Equal("登入", modSystem.myResource.GetString("FORM_Login", "BTN_OK"));

            PrepareIni("Initialize/UILanguage=en-us", "ExamClient/TestVersion=2");
            frmSplash.Initialize();
            Assert.Equal("Login", modSystem.myResource.GetString("FORM_Login", "BTN_OK"));
            Assert.EndsWith("SystemName_Single-en.jpg", modSystem.myConfig.sLOGOFile);
        }

        [Fact]
        public void TextsAreLookedUpByLanguageSectionAndKey() => Run(TextLookups);

        static void TextLookups()
        {
            var zh = new SystemResource("zh-tw");
            Assert.Equal("無法連線伺服器", zh.GetString("FORM_Login", "MSG_Disconnect"));
            Assert.Null(zh.GetString("FORM_Login", "NoSuchKey"));
            Assert.Null(zh.GetString("NoSuchSection", "BTN_OK"));
            Assert.Equal(new[] { "一", "九", "十", "十二", "二十", "九十九" }, new[] { 1, 9, 10, 12, 20, 99 }.Select(n => zh.GetNumToC(n, false)));
            var ex = Assert.Throws<Exception>(() => new SystemResource("xx-yy"));
            Assert.StartsWith("Lost Folder", ex.Message);
        }

        [Fact]
        public void TheModelSaysWhichPartsASubjectHas()
        {
            var parts = new[] { "11", "21", "22", "31", "32", "99" }.Select(m =>
            {
                var s = new Subject("TQC") { MODEL = m };
                return (s.bHaveCourseExam ? "C" : "") + (s.bHaveSkillExam ? "S" : "") + (s.bHaveFillBlankExam ? "F" : "");
            });
            Assert.Equal(new[] { "C", "CS", "S", "CF", "F", "" }, parts);
            Assert.Equal("TQC", new Subject("TQC+").ItemClassNo);
            Assert.Equal("ITE", new Subject("EEC").ItemClassNo);
            Assert.Equal(new[] { "T3OASCORE.LOG", "Score\\a.txt" }, new Subject("TQC") { sScoreFiles = "T3OASCORE.LOG| Score\\a.txt|" }.ScoreFile);
        }

        [Fact]
        public void LoginTakesTheServersAnswer() => Run(Login);

        static void Login()
        {
            PrepareIni();
            frmSplash.Initialize();

            var refused = new frmLogin();
            Field<TextBox>(refused, "txtLoginID").Text = "B123456789";
            Handler(refused, "btnOK_Click");
            Assert.Contains("20251215 0000~2359", Field<TextBox>(refused, "txtWarning").Text);
            Assert.NotEqual(DialogResult.OK, refused.DialogResult);
        }
    }
}
