' Finds the teacher servers known to this client and connects to one of them. On load the form
' reads the client IP, sets up a TCP client (2-second timeout, port 999), reads TIMESERVER and
' Windows credentials from the INI file, and asks the socket for the server list. With no servers
' the form closes; with one it connects at once and closes; with more it lists them and preselects
' the one matching TIMESERVER. The OK button runs ConnectServer on a BackgroundWorker, and the
' completion handler closes on success or greys the row on failure. _colServer is shared by the
' load path, the worker and the completion handler.
Imports BELVIFEN_Socket



Public Class frmConnectTest

    ''' <summary>
    ''' The single TCP client used for both the server query and the connection; it is created in
    ''' Load, so GetServers and ConnectServer depend on Load having run first.
    ''' </summary>
    Dim objSocket As clsTCPClient

    ''' <summary>
    ''' Filled by GetDortaVelINI; they stay empty when the INI file is absent.
    ''' </summary>
    Dim sTIMESERVER As String = ""
    Dim sWIN_USER As String = ""
    Dim sWIN_PASS As String = ""
    Dim ClientIP As String = ""

    ''' <summary>
    ''' Servers copied from the socket's list; a server's sMessage stays empty until a connection to
    ''' it fails, and after that the server counts as failed for the life of the form.
    ''' </summary>
    Private _colServer As Collection

    Private Sub frmConnectTest_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        objSocket = Nothing
        _colServer = Nothing
        subExit()
    End Sub

    Private Sub frmConnectTest_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Pinning the maximum and minimum size to the current size stops the user from resizing
        ' the form.
        MaximumSize = New Size(Me.Size.Width, Me.Size.Height)
        MinimumSize = New Size(Me.Size.Width, Me.Size.Height)

        Dim WinVerInfo As TellaRex.clsWindowsVersionINFO
        Try

            WinVerInfo = New TellaRex.clsWindowsVersionINFO

            ' The first local IP reported, sent with both socket requests to identify this client.
            ClientIP = WinVerInfo.IP(0)
            WinVerInfo = Nothing

            objSocket = New clsTCPClient
            objSocket.mTimeoutSec = 2
            objSocket.ServerPort = 999

            Call GetDortaVelINI()

        Catch ex As Exception
            MessageBox.Show("自動偵測教師機於初始參數發生錯誤 : " & ex.Message, cExeProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.Close()
        End Try

        ' Created outside the Try blocks, so the Count check below still works when GetServers
        ' throws; an empty collection then closes the form.
        _colServer = New Collection
        Try
            Call GetServers()
        Catch ex As Exception
            MessageBox.Show("自動偵測教師機於取得教師機清單發生錯誤 : " & ex.Message, cExeProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        If _colServer.Count = 0 Then
            Me.Close()
        ElseIf _colServer.Count = 1 Then
            ' Collection items are 1-based, so Item(1) is the only server.
            Dim objServer As clsServer = _colServer.Item(1)

            Try
                Dim sResult As String = ConnectServer(objServer.ServerIP)
                If sResult <> "OK" Then
                    MessageBox.Show(sResult, cExeProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            Catch ex As Exception
                MessageBox.Show("自動連線教師機(" & objServer.ServerIP & ")發生錯誤 : " & ex.Message, cExeProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
            Me.Close()
        Else

            ToolStripStatusLabel1.Text = "請選擇教師機..."
            ListView1.View = View.Details
            Dim intColumnWidth As Integer

            ' The columns get 20, 30 and 50 percent of the width after a hidden zero-width first
            ' column; for example, a 400-pixel list gives 80, 120 and 200.
            intColumnWidth = ListView1.Width * 0.2
            ListView1.Columns.Add("", 0)
            ListView1.Columns.Add("項目", intColumnWidth, HorizontalAlignment.Center)

            intColumnWidth = ListView1.Width * 0.3
            ListView1.Columns.Add("教師機IP", intColumnWidth, HorizontalAlignment.Left)

            intColumnWidth = ListView1.Width * 0.5
            ListView1.Columns.Add("電腦名稱", intColumnWidth, HorizontalAlignment.Left)

            ' index is the 1-based number shown in the list, so index - 1 is the zero-based row
            ' just added.
            Dim index As Integer = 1
            For Each objServer As clsServer In _colServer
                Dim lvwItem As System.Windows.Forms.ListViewItem
                Dim aItemTexts(3) As String
                aItemTexts(0) = ""
                aItemTexts(1) = index.ToString
                aItemTexts(2) = objServer.ServerIP
                aItemTexts(3) = objServer.ServerName

                lvwItem = New ListViewItem(aItemTexts)
                ListView1.Items.Add(lvwItem)

                ' Either the IP or the name may match; for example, an INI value "\\PC01" is
                ' stored as "PC01" and matches by server name.
                If objServer.ServerIP = sTIMESERVER Or objServer.ServerName = sTIMESERVER Then
                    ListView1.Items.Item(index - 1).Selected = True
                End If

                lvwItem = Nothing
                index = index + 1
            Next

        End If

    End Sub

    Private Sub GetDortaVelINI()

        ' Without the file, all three settings keep their empty defaults.
        If System.IO.File.Exists(sDortaVelINI_FilePath) = False Then
            Exit Sub
        End If

        Dim strFromINI As String
        strFromINI = GetFromINI("Initialize", "TIMESERVER", sDortaVelINI_FilePath, True)
        ' A leading UNC-style double backslash is stripped, keeping the bare host from character 3
        ' on.
        If Mid(strFromINI, 1, 2) = "\\" Then
            sTIMESERVER = Mid(strFromINI, 3)
        Else
            sTIMESERVER = strFromINI
        End If

        sWIN_USER = GetFromINI("Initialize", "WIN_USER", sDortaVelINI_FilePath, True)
        sWIN_PASS = GetFromINI("Initialize", "WIN_PASS", sDortaVelINI_FilePath, True)

    End Sub

    Private Sub GetServers()

        Dim mGetResult As Integer = 0
        ' DoGetServer starts the query, and the loop polls until mDoGetServer_Finished returns
        ' nonzero; any nonzero value falls through to copying colServer.
        objSocket.DoGetServer(ClientIP, sTIMESERVER)
        While mGetResult = 0
            mGetResult = objSocket.mDoGetServer_Finished()
        End While

        For Each server As clsServer In objSocket.colServer
            _colServer.Add(server)
        Next

    End Sub

    Private Function ConnectServer(ByVal ServerIP As String) As String

        Dim sResult As String = ""
        Dim ConnectResult As String = ""

        Dim SendReadyDirectory() As String = {"DATA$", "SCRCenter$"}
        Dim SendReadyFile() As String = {"Examinee.mdb", "Scorepaper\\鑑定成績單(11_TQC_雙頁).doc"}

        ' The query selects servers with this IP, and Exit For uses only the first one. If no
        ' server matches, the empty string is returned, which callers treat as a failure.
        Dim colConnect = From theServer As clsServer In _colServer
         Where theServer.ServerIP = ServerIP _
                        Select theServer

        For Each objServer As clsServer In colConnect
            objSocket.DoConnectServer(ClientIP, _
                                      objServer, _
                                      sWIN_USER, _
                                      sWIN_PASS, _
                                      SendReadyDirectory, _
                                      SendReadyFile)
            ' Polls until the socket posts a result; from btnOK this runs on the worker thread,
            ' but on the single-server load path it blocks the UI thread.
            While ConnectResult = ""
                ConnectResult = objSocket.sConnectResult
            End While

            Select Case ConnectResult
                Case "OK"
                    ' On success the IP is saved as TIMESERVER, so the next launch preselects this
                    ' server.
                    Call WriteToINI("Initialize", "TIMESERVER", ServerIP, sDortaVelINI_FilePath, True)
                    sResult = "OK"
                Case Else
                    ' The stored message makes later picks of this server fail without
                    ' reconnecting; the result is the IP joined directly to the message.
                    objServer.sMessage = ConnectResult
                    sResult = ServerIP & ConnectResult
            End Select

            Exit For
        Next

        Return sResult

    End Function


    ''' <summary>
    ''' Carries the list row and IP into the worker, and carries the outcome back to the completion
    ''' handler.
    ''' </summary>
    Public Class StateObject

        Public mListIndex As Integer
        Public sServerIP As String

        Public bSuccess As Boolean
        Public sResultMessage As String

        Public Sub New(ByVal _Index As Integer, ByVal _IP As String)
            mListIndex = _Index
            sServerIP = _IP
        End Sub

    End Class

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' Only the first selected row is used; the list and button stay disabled until the
        ' completion handler re-enables them.
        If ListView1.SelectedItems.Count = 0 Then Exit Sub
        ListView1.Enabled = False
        btnOK.Enabled = False
        Dim SelectIndex As Integer = ListView1.SelectedIndices.Item(0)
        ' SubItems(2) is the IP column, after the hidden column and the number column.
        Dim ServerIP As String = ListView1.Items.Item(SelectIndex).SubItems(2).Text
        ToolStripStatusLabel1.Text = "教師機 " & ServerIP & " 取得連線確認中..."

        Dim objState As New StateObject(SelectIndex, ServerIP)
        Dim bw As ComponentModel.BackgroundWorker = New ComponentModel.BackgroundWorker()
        AddHandler bw.DoWork, AddressOf bgwSocket_DoWork
        AddHandler bw.RunWorkerCompleted, AddressOf bgwSocket_RunWorkerCompleted
        bw.WorkerReportsProgress = True
        bw.RunWorkerAsync(objState)

    End Sub

    Private Sub bgwSocket_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)

        Dim ob As StateObject = e.Argument
        ' Servers that failed before skip the socket entirely, and their stored message is reused.
        Dim colServerWithError = From theServer As clsServer In _colServer
                    Where theServer.ServerIP = ob.sServerIP And theServer.sMessage <> "" _
                         Select theServer
        If colServerWithError.Count > 0 Then
            For Each server As clsServer In colServerWithError
                ob.bSuccess = False
                ob.sResultMessage = ob.sServerIP & server.sMessage
            Next
        Else
            Dim sResult As String = ConnectServer(ob.sServerIP)
            If sResult = "OK" Then
                ob.bSuccess = True
                ob.sResultMessage = ""
            Else
                ob.bSuccess = False
                ob.sResultMessage = sResult
            End If
        End If
        e.Result = ob
    End Sub

    Private Sub bgwSocket_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)

        ' Re-enabled before any branch, so every exit path leaves the controls usable.
        ListView1.Enabled = True
        btnOK.Enabled = True

        ' A worker that failed has no result to read: its error is shown and the list stays open.
        If e.Error IsNot Nothing Then
            MessageBox.Show(e.Error.Message & "。", cExeProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ToolStripStatusLabel1.Text = "請選擇教師機..."
            Exit Sub
        End If

        Dim ob As StateObject = e.Result

        If ob.bSuccess Then
            ToolStripStatusLabel1.Text = " ...設定完成。"
            Me.Close()
        Else
            ' mListIndex is the zero-based row chosen in btnOK_Click; grey marks the failed
            ' server.
            ListView1.Items.Item(ob.mListIndex).BackColor = Color.Gray
            MessageBox.Show(ob.sResultMessage & "。", cExeProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ToolStripStatusLabel1.Text = "請選擇教師機..."

            ' When every server has a stored error there is nothing left to try, so the form
            ' closes.
            Dim colServerNormal = From theServer As clsServer In _colServer
                        Where theServer.sMessage = "" _
                             Select theServer

            If colServerNormal.Count = 0 Then Me.Close()

        End If

    End Sub
End Class
