Imports System.Threading

''' <summary>
''' Each test drives proExamCheck by a command-line switch. It either runs the program and checks
''' that it ends (Run with Ends) or reads what its windows show (Shows).
''' </summary>
Public Class SwitchTests
    Const POLICY As String = HKLM & "SOFTWARE\Microsoft\Windows\CurrentVersion\Policies\System"
    Const OFFICE As String = HKLM & "SOFTWARE\Microsoft\Office"
    Const DHTML_CLSID As String = "{2D360200-FFF5-11D1-8D03-00A0C959BC0A}"

    ''' <summary>A machine whose every check passes: UAC off, DHTMLed, the configured components.</summary>
    Private Sub PassingMachine()
        ' Clearing all of HKLM\SOFTWARE\Wow6432Node drops the 32-bit entries earlier tests left,
        ' so only the native keys written below count.
        ClearKey(OFFICE) : ClearKey(POLICY) : ClearKey(HKLM & "SOFTWARE\Wow6432Node")
        SetValue(HKCR & "DHTMLEdit.DHTMLEdit\CLSID", "", DHTML_CLSID)
        SetValue(HKCR & "CLSID\" & DHTML_CLSID, "", "DHTML Edit Control Safe for Scripting for IE5")
        SetValue(HKCR & "CLSID\" & DHTML_CLSID & "\Version", "", "1.0")
        SetValue(HKCR & "CLSID\" & DHTML_CLSID & "\InprocServer32", "", "C:\Program Files\Common Files\microsoft shared\Triedit\dhtmled.ocx")
        ' These two values let the component checks pass; the log test expects VC2010=YES and
        ' AccessDatabaseEngine=YES from them.
        SetValue(HKLM & "SOFTWARE\Microsoft\VisualStudio\10.0\VC\VCRedist\x86", "Version", "v10.0.40219.325")
        SetValue(HKLM & "SOFTWARE\Microsoft\Office\14.0\Access Connectivity Engine\Engines", "SystemDB", "system.mdw")
    End Sub

    Private Function EnvironLog() As String
        ' The log name is the current date as yyyyMMdd, the machine name and "_Environ.log", so a
        ' read after midnight looks for a different file than /getlog wrote.
        Return IO.Path.Combine(AppDir, Format(Now, "yyyyMMdd") & "_" & Environment.MachineName & "_Environ.log")
    End Function

    <Fact>
    Public Sub NoSwitchShowsItsMessage()
        ' Shows with no arguments starts the program with no switch at all.
        Assert.Equal("未輸入執行參數", Shows().Trim())
    End Sub

    <Fact>
    Public Sub GetLogWritesTheEnvironmentLogAndEnds()
        FreshIni()
        PassingMachine()
        SetValue(OFFICE & "\16.0\Common\InstallRoot", "Path", "C:\Program Files\Microsoft Office\root\Office16\")
        SetValue(OFFICE & "\16.0\Word\InstallRoot", "Path", "C:\Program Files\Microsoft Office\root\Office16\")
        SetValue(OFFICE & "\16.0\Registration\{90160000-0011-0000-1000-0000000FF1CE}", "DigitalProductID", New Byte() {1})
        Assert.True(Ends(Run("/getlog"), 20000))
        Dim log = IO.File.ReadAllText(EnvironLog())
        Assert.Contains("[HardINFO]" & Environment.NewLine & "PCName=" & Environment.MachineName, log)
        Assert.Contains("Windows_EnabledUAC=NO", log)
        ' Edition 16.0 sits in the native view and the test expects "(x64)"; Word has an
        ' InstallRoot and Excel has none, giving YES and NO.
        Assert.Contains("[Office 2016]" & Environment.NewLine & "Office_Version=Microsoft Office 2016 (x64)" & Environment.NewLine & "Office_Word=YES" & Environment.NewLine & "Office_Excel=NO", log)
        Assert.Contains("Office_Activation=YES", log)
        Assert.Contains("[Component]" & Environment.NewLine & "DHTMLed=YES", log)
        Assert.Contains("VC2010=YES" & Environment.NewLine & "AccessDatabaseEngine=YES", log)
    End Sub

    <Fact>
    Public Sub GetLogShowsItsResultsWhenAskedOrWhenACheckFailsAndTheIniSaysSo()
        FreshIni()
        PassingMachine()
        Environment.CurrentDirectory = AppDir
        ' ENABLEDENVIRONCHECK=YES lets a failing check show its results; with every check passing,
        ' /getlog still ends by itself.
        WriteToINI("Initialize", "ENABLEDENVIRONCHECK", "YES", AppIni, True)
        Assert.True(Ends(Run("/getlog"), 20000))
        ' /show asks for the result window even though every check passes.
        Assert.Contains("UAC是否啟用： NO", Shows("/getlog", "/show"))
        ' Setting ConsentPromptBehaviorAdmin to 5 turns the UAC result to YES, so /getlog shows
        ' its results without /show and logs the new value.
        SetValue(POLICY, "ConsentPromptBehaviorAdmin", 5)
        Assert.Contains("UAC是否啟用： YES", Shows("/getlog"))
        Assert.Contains("Windows_EnabledUAC=YES", IO.File.ReadAllText(EnvironLog()))
        ' With ENABLEDENVIRONCHECK=NO the same UAC result no longer keeps a window open.
        WriteToINI("Initialize", "ENABLEDENVIRONCHECK", "NO", AppIni, True)
        Assert.True(Ends(Run("/getlog"), 20000))
    End Sub

    <Fact>
    Public Sub UnlockStartsTheUnlockerWithTheLowercasedPath()
        Dim log = IO.Path.Combine(AppDir, "Unlocker", "x64", "Unlocker.log")
        IO.File.Delete(log)
        ' Run wraps each argument in single quotes, so the path with a space reaches the program
        ' as one argument.
        Assert.True(Ends(Run("/unlock", "C:\Exam Files\ANS\Q01"), 20000))
        ' The started unlocker may write its log after proExamCheck has ended, so the test polls
        ' up to 50 × 100 ms = 5 s.
        For i = 1 To 50
            If IO.File.Exists(log) Then Exit For
            Thread.Sleep(100)
        Next
        ' The unlocker receives the path lowercased, followed by " /S".
        Assert.Equal("c:\exam files\ans\q01 /S", IO.File.ReadAllText(log).Trim())
    End Sub

    <Fact>
    Public Sub OfficeActivatedSpeaksOnlyForAnActivatedEdition()
        ClearKey(OFFICE)
        SetValue(OFFICE & "\16.0\Common\InstallRoot", "Path", "C:\Program Files\Microsoft Office\root\Office16\")
        SetValue(OFFICE & "\16.0\Word\InstallRoot", "Path", "C:\Program Files\Microsoft Office\root\Office16\")
        ' Without a DigitalProductID the edition is not activated, and the program ends without a
        ' message window.
        Assert.True(Ends(Run("/officeactivated"), 20000))
        SetValue(OFFICE & "\16.0\Registration\{90160000-0011-0000-1000-0000000FF1CE}", "DigitalProductID", New Byte() {1})
        Assert.Equal("Microsoft Office 2016 已啟用", Shows("/officeactivated").Trim())
    End Sub
End Class

''' <summary>
''' Opens frmExamConfig in this process against a fresh INI copy and checks both what it shows and
''' what it writes back.
''' </summary>
Public Class ConfigFormTests
    <Fact>
    Public Sub ShowsTheIniAndWritesBackWhatTheUserChanges()
        Environment.CurrentDirectory = AppDir
        ' The form works on the temp copy that FreshIni returns, through sDortaVelINI_FilePath,
        ' not on AppIni.
        sDortaVelINI_FilePath = FreshIni()
        Dim f As New frmExamConfig
        f.Show()
        Assert.Equal("TQC", f.optInitialize.Text)
        Assert.Equal("127.0.0.1", f.txtTIMESERVER.Text)
        Assert.Equal("zip1234", f.txtZIP_PASS.Text)
        Assert.Equal("NO", f.optShowEnvironCheck.Text)
        Assert.Equal({"TQC", "ITE"}, f.cboProject.Items.Cast(Of String)())

        ' In WinForms, setting SelectedIndex in code does not raise SelectionChangeCommitted, so
        ' Raise calls OnSelectionChangeCommitted as a user's choice would.
        f.cboProject.SelectedIndex = 1
        Raise(f.cboProject, "OnSelectionChangeCommitted")
        Assert.Equal(0, f.cboPrintTranScripts.SelectedIndex)
        ' Choosing project index 1 loads that project's section into every combo box.
        Assert.Equal({"NO", "NO", "YES", "FALSE", "OFF", "ON", "NO"}, {f.cboScoreByRounding.Text, f.cboSaveReport.Text, f.cboReturnCourseForm.Text, f.cboFileInformation.Text, f.cboShow_ANS.Text, f.cboShow_STD.Text, f.cboBarcodeCrypt.Text})

        f.cboPrintTranScripts.SelectedIndex = 2
        Raise(f.cboPrintTranScripts, "OnSelectionChangeCommitted")
        ' Index 2 is stored as the text "2" under the ITE section, the project now selected.
        Assert.Equal("2", GetFromINI("ITE", "PRINTTRANSCRIPTS", sDortaVelINI_FilePath, True))
        f.optShowEnvironCheck.SelectedIndex = 0
        Raise(f.optShowEnvironCheck, "OnSelectionChangeCommitted")
        Assert.Equal("YES", GetFromINI("Initialize", "ENABLEDENVIRONCHECK", sDortaVelINI_FilePath, True))
        f.txtTIMESERVER.Text = "TEACHER01"
        ' On losing focus, a bare name is stored with a "\\" prefix, and SYSDIR is set from it, as
        ' "\\TEACHER01\SCRcenter$".
        Raise(f.txtTIMESERVER, "OnLostFocus")
        Assert.Equal("\\TEACHER01", GetFromINI("Initialize", "TIMESERVER", sDortaVelINI_FilePath, True))
        Assert.Equal("\\TEACHER01\SCRcenter$", GetFromINI("Initialize", "SYSDIR", sDortaVelINI_FilePath, True))
        f.Hide()
    End Sub
End Class
