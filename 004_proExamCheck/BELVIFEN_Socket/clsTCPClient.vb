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
        Dim t As New Thread(Sub()
                                Dim found As New List(Of clsServer)
                                Dim state As Integer = 1
                                Try
                                    For Each line In Request(sTimeServer, {"GETSERVER", ClientIP})
                                        Dim f = line.Split(ControlChars.Tab)
                                        If f.Length >= 2 Then found.Add(New clsServer With {.ServerIP = f(0), .ServerName = f(1)})
                                    Next
                                Catch ex As Exception
                                    state = -1
                                End Try
                                SyncLock Me
                                    _colServer = found
                                End SyncLock
                                Thread.VolatileWrite(_GetServerState, state)
                            End Sub)
        t.IsBackground = True
        t.Start()
    End Sub

    ''' <summary>Asks the teacher machine whether the shares and files are ready for this user.</summary>
    Public Sub DoConnectServer(ByVal ClientIP As String, ByVal objServer As clsServer, ByVal sUser As String, ByVal sPass As String, ByVal sDirectory() As String, ByVal sFile() As String)
        SyncLock Me
            _ConnectResult = ""
        End SyncLock
        Dim t As New Thread(Sub()
                                Dim result As String
                                Try
                                    Dim lines = Request(objServer.ServerIP, {"CONNECT", ClientIP, sUser, sPass, String.Join(";", sDirectory), String.Join(";", sFile)})
                                    result = If(lines.Count > 0 AndAlso lines(0) <> "", lines(0), "：教師機沒有回應")
                                Catch ex As Exception
                                    result = "：無法連線(" & ex.Message & ")"
                                End Try
                                SyncLock Me
                                    _ConnectResult = result
                                End SyncLock
                            End Sub)
        t.IsBackground = True
        t.Start()
    End Sub

    ''' <summary>Sends one request and returns the answer lines; throws when the server is not reached in time.</summary>
    Private Function Request(ByVal sHost As String, ByVal fields() As String) As List(Of String)
        Dim lines As New List(Of String)
        Using client As New TcpClient()
            Dim ar = client.BeginConnect(sHost, ServerPort, Nothing, Nothing)
            If Not ar.AsyncWaitHandle.WaitOne(mTimeoutSec * 1000) Then Throw New TimeoutException("連線逾時")
            client.EndConnect(ar)
            client.ReceiveTimeout = mTimeoutSec * 1000
            Dim stream = client.GetStream()
            Dim writer As New StreamWriter(stream, New Text.UTF8Encoding(False))
            writer.Write(String.Join(ControlChars.Tab, fields) & vbLf)
            writer.Flush()
            Dim reader As New StreamReader(stream, Text.Encoding.UTF8)
            Dim line = reader.ReadLine()
            While line IsNot Nothing
                lines.Add(line)
                line = reader.ReadLine()
            End While
        End Using
        Return lines
    End Function
End Class
