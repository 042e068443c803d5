Public Class ConnectionTests
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own GUID-named folder under
    ''' the temp path.
    ''' </summary>
    Private ReadOnly Root As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString())

    ''' <summary>A teacher-machine stand-in on loopback port 999 whose root holds the shares and files frmConnectTest asks for.</summary>
    Private Function Teacher(ip As String, name As String, pass As String, ParamArray peers() As String) As TeacherServer
        ' The share folders end in "$" and the two files are written empty, so the server only has
        ' to find them present.
        IO.Directory.CreateDirectory(IO.Path.Combine(Root, "DATA$", "Scorepaper"))
        IO.Directory.CreateDirectory(IO.Path.Combine(Root, "SCRCenter$"))
        IO.File.WriteAllText(IO.Path.Combine(Root, "DATA$", "Examinee.mdb"), "")
        IO.File.WriteAllText(IO.Path.Combine(Root, "DATA$", "Scorepaper", "鑑定成績單(11_TQC_雙頁).doc"), "")
        Dim s As New TeacherServer With {.IP = ip, .Name = name, .Root = Root, .User = "examuser", .Password = pass}
        For Each p In peers
            s.Peers.Add(New Collections.Generic.KeyValuePair(Of String, String)(p.Split("="c)(0), p.Split("="c)(1)))
        Next
        s.Start()
        Return s
    End Function

    <Fact>
    Public Sub OneTeacherMachineIsConnectedAtOnceAndBecomesTheTimeServer()
        FreshIni()
        Dim s = Teacher("127.0.0.1", "TEACHER01", "exampass")
        Try
            ' Ends kills the process and returns False if it is still running after 20 s, so True
            ' means the form closed by itself.
            Assert.True(Ends(Run("/connectiontest"), 20000))
        Finally
            s.Stop()
        End Try
        Environment.CurrentDirectory = AppDir
        Assert.Equal("127.0.0.1", GetFromINI("Initialize", "TIMESERVER", AppIni, True))
    End Sub

    <Fact>
    Public Sub WithNoAnswerTheFormClosesAndNothingIsWritten()
        FreshIni()
        Assert.True(Ends(Run("/connectiontest"), 20000))
        Environment.CurrentDirectory = AppDir
        ' No server listens here, so TIMESERVER keeps the value FreshIni restored, with its
        ' leading "\\".
        Assert.Equal("\\127.0.0.1", GetFromINI("Initialize", "TIMESERVER", AppIni, True))
    End Sub

    <Fact>
    Public Sub SeveralTeacherMachinesAreListedWithTheTimeServerSelected()
        Environment.CurrentDirectory = AppDir
        sDortaVelINI_FilePath = FreshIni()
        WriteToINI("Initialize", "TIMESERVER", "\\127.0.0.2", sDortaVelINI_FilePath, True)
        Dim s1 = Teacher("127.0.0.2", "TEACHER01", "exampass", "127.0.0.3=TEACHER02")
        Try
            CreateTellaRexObjects()
            Dim f As New frmConnectTest
            f.Show()
            ' SubItems(2) holds the IP; the asked server is listed first and its peer after it.
            Assert.Equal({"127.0.0.2", "127.0.0.3"}, f.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(2).Text))
            Assert.Equal(0, f.ListView1.SelectedIndices(0))
            Assert.Equal(1, f.ListView1.SelectedIndices.Count)
            f.Hide()
        Finally
            s1.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub ATeacherMachineThatRefusesShowsItsReasonAndNothingIsWritten()
        FreshIni()
        Dim s = Teacher("127.0.0.1", "TEACHER01", "otherpass")
        Try
            ' The server's password differs from the "exampass" that lets the first test connect,
            ' so the form shows the server's reason after its IP.
            Assert.Equal("127.0.0.1：帳號或密碼錯誤", Shows("/connectiontest").Trim())
        Finally
            s.Stop()
        End Try
        Environment.CurrentDirectory = AppDir
        Assert.Equal("\\127.0.0.1", GetFromINI("Initialize", "TIMESERVER", AppIni, True))
    End Sub
End Class
