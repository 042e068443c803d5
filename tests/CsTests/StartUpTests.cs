/*
 * Tests the splash start-up, which reads the settings file into modSystem. It checks the service
 * addresses, the scorer, the logo path, the exam flow type and the UI texts. It then checks that
 * changing the language and test version changes the texts and the logo. It also checks that a
 * setting that cannot be read makes SystemConfig throw without leaving any temporary file behind.
 */
using System;
using System.IO;
using System.Linq;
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

            // Switching to en-us and test version 2 gives the English login text and another logo.
            PrepareIni("Initialize/UILanguage=en-us", "ExamClient/TestVersion=2");
            frmSplash.Initialize();
            Assert.Equal("Login", modSystem.myResource.GetString("FORM_Login", "BTN_OK"));
            Assert.EndsWith("SystemName_Single-en.jpg", modSystem.myConfig.sLOGOFile);

            // A setting that cannot be read fails the start-up and leaves no decrypted copy behind.
            string[] temp = Directory.GetFiles(Path.GetTempPath());
            PrepareIni("ExamClient/TestVersion=one");
            Assert.Throws<FormatException>(() => new SystemConfig());
            Assert.Empty(Directory.GetFiles(Path.GetTempPath()).Except(temp));
        }
    }
}
