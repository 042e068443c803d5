<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test writes the registry values it needs before building the class under test, so the
''' expected results depend only on values written here.
''' </summary>
Public Class ComponentCheckerTests
    Const NDP As String = HKLM & "SOFTWARE\Microsoft\NET Framework Setup\NDP"
    Const VC As String = HKLM & "SOFTWARE\Microsoft\VisualStudio\10.0\VC\VCRedist\x86"
    Const ACE As String = HKLM & "SOFTWARE\Microsoft\Office\14.0\Access Connectivity Engine"

    <Fact>
    Public Sub FrameworksAndComponentsFollowTheirRegistryValues()
        ' Clearing all three keys first removes values left by earlier runs, so the lists and
        ' counts below reflect only what this test writes.
        ClearKey(NDP) : ClearKey(VC) : ClearKey(ACE)
        SetValue(NDP & "\v3.5", "Install", 1)
        SetValue(NDP & "\v3.5", "SP", 1)
        SetValue(NDP & "\v3.5", "Version", "3.5.30729.01")
        SetValue(NDP & "\v4\Full", "Install", 1)
        SetValue(NDP & "\v4\Full", "Version", "4.8.04084")
        SetValue(NDP & "\v4\Full", "InstallPath", "C:\Windows\Microsoft.NET\Framework64\v4.0.30319\")
        SetValue(VC, "Version", "v10.0.40219.325")
        ' SystemDB is written as an empty string, and the test expects AccessDatabaseEngine to
        ' count as not installed, while VC2010 with a Version value counts as installed.
        SetValue(ACE & "\Engines", "SystemDB", "")

        Dim c As New clsComponentChecker
        ' The expected list "3.5|4.0" follows the v3.5 and v4\Full keys written above, not their
        ' full Version strings.
        Assert.Equal("3.5|4.0", c.FrameworkVersionList)
        ' The SP value of 1 appears as the "(SP1)" suffix on the product name.
        Assert.Equal(".NET Framework 3.5.30729.01 (SP1)", c.FrameworkProductName(0))
        Assert.Equal(".NET Framework 4.8.04084", c.FrameworkProductName(1))
        Assert.Equal("C:\Windows\Microsoft.NET\Framework64\v4.0.30319\", c.FrameworkInstallPath("4.8.04084"))
        ' An index past the two listed frameworks is expected to give an empty string rather than
        ' throw.
        Assert.Equal("", c.FrameworkProductName(2))
        Assert.Equal("1", c.ComponentCount)
        Assert.True(c.ComponentBeInstall("VC2010"))
        Assert.Equal("v10.0.40219.325", c.ComponentKeyNodeValue("VC2010"))
        Assert.False(c.ComponentBeInstall("AccessDatabaseEngine"))

        SetValue(NDP & "\v3.5", "Install", 0)
        ' The checker is rebuilt after Install drops to 0, and 3.5 is then expected to be gone
        ' from the list and its install path lookup to throw.
        c = New clsComponentChecker
        Assert.Equal("4.0", c.FrameworkVersionList)
        Assert.False(c.FrameworkBeInstall("3.5"))
        Assert.Throws(Of Exception)(Function() c.FrameworkInstallPath("3.5.30729.01"))
    End Sub

    <Fact>
    Public Sub MissingConfigFileStopsConstruction()
        Dim dir = IO.Path.GetDirectoryName(GetType(clsComponentChecker).Assembly.Location)
        Dim cfg = IO.Path.Combine(dir, "TellaRex_Config.xml")
        ' The config file beside the assembly is renamed away and restored in Finally, so later
        ' tests still find it even if the assertion fails.
        IO.File.Move(cfg, cfg & ".bak")
        Try
            Dim ex = Assert.Throws(Of Exception)(Function() New clsComponentChecker)
            Assert.StartsWith("clsComponentChecker初始化發生意外錯誤:找不到設定檔：", ex.Message)
        Finally
            IO.File.Move(cfg & ".bak", cfg)
        End Try
    End Sub
End Class

Public Class WindowsVersionInfoTests
    Const POLICY As String = HKLM & "SOFTWARE\Microsoft\Windows\CurrentVersion\Policies\System"
    Const LSA As String = HKLM & "SYSTEM\CurrentControlSet\Control\Lsa"

    <Fact>
    Public Sub UacIsOffOnlyWhenBothPromptsAreZero()
        ' With no policy values the result is expected False. With ConsentPromptBehaviorAdmin at
        ' 0, PromptOnSecureDesktop decides it: 1 gives True and 0 gives False.
        ClearKey(POLICY)
        Assert.False(New clsWindowsVersionINFO().bEnabledUAC)
        SetValue(POLICY, "ConsentPromptBehaviorAdmin", 0)
        SetValue(POLICY, "PromptOnSecureDesktop", 1)
        Assert.True(New clsWindowsVersionINFO().bEnabledUAC)
        SetValue(POLICY, "PromptOnSecureDesktop", 0)
        Assert.False(New clsWindowsVersionINFO().bEnabledUAC)
    End Sub

    <Theory>
    <InlineData(Nothing, "")>
    <InlineData(0, "傳送LM和NTLM回應")>
    <InlineData(3, "只傳送NTLMv2回應")>
    <InlineData(5, "只傳送NTLMv2回應。拒絕LM和NTLM")>
    Public Sub LMCompatibilityLevelIsDescribed(level As Object, expected As String)
        ClearKey(LSA)
        ' A Nothing level leaves the value unwritten after the clear, and the description is then
        ' expected to be empty.
        If level IsNot Nothing Then SetValue(LSA, "LMCompatibilityLevel", level)
        Assert.Equal(expected, New clsWindowsVersionINFO().LMCompatibilityLevel)
    End Sub
End Class
