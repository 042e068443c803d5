Imports System.IO
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' Talks to the teacher machine's service on TCP. One request line, fields separated by tabs, then the
''' answer lines until the server closes:
'''   GETSERVER, client IP           -> one line "IP, name" per teacher machine, the asked one first
'''   CONNECT, client IP, user, password, share;share, file;file -> "OK" or the reason it is not ready
''' Both requests run on their own thread; the caller polls mDoGetServer_Finished and sConnectResult.
''' </summary>
Public Class clsTCPClient
    ''' <summary>連線逾時秒數</summary>
    Public mTimeoutSec As Integer = 2
    ''' <summary>教師機服務埠</summary>
    Public ServerPort As Integer = 999

    Private _colServer As New List(Of clsServer)
    Private _GetServerState As Integer = 0
    Private _ConnectResult As String = ""

    ''' <summary>The teacher machines found by the last DoGetServer; empty when none answered.</summary>
    Public ReadOnly Property colServer As List(Of clsServer)
        Get
            SyncLock Me
                Return New List(Of clsServer)(_colServer)
            End SyncLock
        End Get
    End Property

    ''' <summary>0 while DoGetServer runs; 1 when it finished with an answer, -1 when it failed.</summary>
    Public Function mDoGetServer_Finished() As Integer
        Return Thread.VolatileRead(_GetServerState)
    End Function

    ''' <summary>"" while DoConnectServer runs, then "OK" or the reason.</summary>
    Public ReadOnly Property sConnectResult As String
        Get
            SyncLock Me
                Return _ConnectResult
            End SyncLock
        End Get
    End Property

    ''' <summary>Asks the teacher machine sTimeServer for the teacher machines it knows.</summary>
    Public Sub DoGetServer(ByVal ClientIP As String, ByVal sTimeServer As String)
        SyncLock Me
            _colServer.Clear()
        End SyncLock
        Thread.VolatileWrite(_GetServerState, 0)
        Dim objThread As New Thread(Sub()
                                        Dim lvFound As New List(Of clsServer)
                                        Dim iState As Integer = 1
                                        Try
                                            For Each sLine As String In Request(sTimeServer, {"GETSERVER", ClientIP})
                                                Dim sFields() As String = sLine.Split(ControlChars.Tab)
                                                If sFields.Length >= 2 Then lvFound.Add(New clsServer With {.ServerIP = sFields(0), .ServerName = sFields(1)})
                                            Next
                                        Catch ex As Exception
                                            iState = -1
                                        End Try
                                        SyncLock Me
                                            _colServer = lvFound
                                        End SyncLock
                                        Thread.VolatileWrite(_GetServerState, iState)
                                    End Sub)
        objThread.IsBackground = True
        objThread.Start()
    End Sub

    ''' <summary>Asks the teacher machine whether the shares and files are ready for this user.</summary>
    Public Sub DoConnectServer(ByVal ClientIP As String, ByVal objServer As clsServer, ByVal sUser As String, ByVal sPass As String, ByVal sDirectory() As String, ByVal sFile() As String)
        SyncLock Me
            _ConnectResult = ""
        End SyncLock
        Dim objThread As New Thread(Sub()
                                        Dim sResult As String
                                        Try
                                            Dim lvLines As List(Of String) = Request(objServer.ServerIP, {"CONNECT", ClientIP, sUser, sPass, String.Join(";", sDirectory), String.Join(";", sFile)})
                                            sResult = If(lvLines.Count > 0 AndAlso lvLines(0) <> "", lvLines(0), "：教師機沒有回應")
                                        Catch ex As Exception
                                            sResult = "：無法連線(" & ex.Message & ")"
                                        End Try
                                        SyncLock Me
                                            _ConnectResult = sResult
                                        End SyncLock
                                    End Sub)
        objThread.IsBackground = True
        objThread.Start()
    End Sub

    ''' <summary>Sends one request and returns the answer lines; throws when the server is not reached in time.</summary>
    Private Function Request(ByVal sHost As String, ByVal sFields() As String) As List(Of String)
        Dim lvLines As New List(Of String)
        Using objClient As New TcpClient()
            Dim objConnect As IAsyncResult = objClient.BeginConnect(sHost, ServerPort, Nothing, Nothing)
            If Not objConnect.AsyncWaitHandle.WaitOne(mTimeoutSec * 1000) Then Throw New TimeoutException("連線逾時")
            objClient.EndConnect(objConnect)
            objClient.ReceiveTimeout = mTimeoutSec * 1000
            Dim objStream As NetworkStream = objClient.GetStream()
            Dim objWriter As New StreamWriter(objStream, New Text.UTF8Encoding(False))
            objWriter.Write(String.Join(ControlChars.Tab, sFields) & vbLf)
            objWriter.Flush()
            Dim objReader As New StreamReader(objStream, Text.Encoding.UTF8)
            Dim sLine As String = objReader.ReadLine()
            While sLine IsNot Nothing
                lvLines.Add(sLine)
                sLine = objReader.ReadLine()
            End While
        End Using
        Return lvLines
    End Function
End Class
