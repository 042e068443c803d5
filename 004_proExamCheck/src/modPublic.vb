' Starts the program from command-line switches and holds the state its forms share. Main reads
' the product name and version, creates the Windows, Office and component objects, and loads
' TellaRex_Config.xml into the module's framework, Office and component arrays through GetConfig.
' It then dispatches on the first argument to open a form, start Unlocker or report Office
' activation. The INI helpers read and write values through the Win32 profile API and can pass
' them through the external CSF_Encryption.exe, whose answer is taken from a stdout line that
' starts with ExecResult=. WriteLog appends timestamped lines to a daily log file.
Imports TellaRex
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Diagnostics

Module modPublic
    ''' <summary>建立一個Windows版本資訊物件。</summary>
    Public objCSF_W As clsWindowsVersionINFO
    ''' <summary>建立一個Office版本資訊物件。</summary>
    Public objCSF_O As clsOfficeVersionINFO
    ''' <summary>建立一個共用元件偵測物件。</summary>
    Public objCSF_C As clsComponentChecker

    ''' <summary>
    ''' Built from the startup folder when the module is first used, so it follows the executable's
    ''' location rather than the working directory.
    ''' </summary>
    Public sDortaVelINI_FilePath As String = Application.StartupPath & "\DortaVel.ini"

    ''' <summary>
    ''' Filled by Main with the assembly version minus its last part.
    ''' </summary>
    Public cExeVersion As String = ""
    Public cExeProductName As String = ""
    ''' <summary>
    ''' Set by the /getlog switch before frmLocalChecker runs; it is True only when there are
    ''' exactly two arguments and the second is /show.
    ''' </summary>
    Public _bShowfrmLocalChecker As Boolean = False

    ''' <summary>
    ''' Each count is the length of the array below it, and GetConfig fills both. A count of 0 comes
    ''' with a zero-length array, or with Nothing when the config file is missing.
    ''' </summary>
    Public _ConfigFrameworkCount As Integer = 0
    Public _ConfigFrameworkArray() As typeFramework
    Public _ConfigOfficeCount As Integer = 0
    Public _ConfigOfficeArray() As typeOffice
    Public _ConfigComponentCount As Integer = 0
    Public _ConfigComponentArray() As typeComponent

    Public Structure typeComponent
        Public FullName As String
        Public Name As String
        Public ToolsPath As String
    End Structure

    Public Structure typeFramework
        Public Version As String
        Public ToolsPath As String
        Public T3 As String
        Public LV As String
        Public SV As String
        Public EN As String
    End Structure

    ''' <summary>
    ''' bCheckActivated is True when the OfficeVersion element has any CheckActivated child,
    ''' whatever its text.
    ''' </summary>
    Public Structure typeOffice
        Public Version As String
        Public bCheckActivated As Boolean
    End Structure


    '取得INI檔資料
    Public Function GetFromINI(ByVal sSection As String, ByVal sKey As String, ByVal sINIFile As String, Optional ByVal bCrypto As Boolean = False) As String
        Dim sValue As String, uValue As UInt32

        ' Any empty argument returns an empty string without touching the file, so a missing key
        ' and a bad call look the same to callers.
        If sINIFile = "" Or sSection = "" Or sKey = "" Then Return ""

        ' The buffer and nSize are both 512, and the profile API cuts longer values to fit, so
        ' values over 511 characters come back truncated.
        Dim Buffer As New StringBuilder(512)
        Dim length As UInt32 = 512
        Try
            uValue = GetPrivateProfileString(sSection, sKey, "", Buffer, length, sINIFile)
            sValue = Trim(Buffer.ToString())
            Buffer.Length = 0
            Buffer = Nothing

            ' Decryption runs on the trimmed text, so the stored ciphertext must not rely on
            ' leading or trailing spaces.
            If bCrypto = True Then
                sValue = RunEncryption(sValue, False)
            End If

            Return sValue
        Catch ex As Exception
            Buffer = Nothing
            ' Errors, including those of the external decryptor, are rethrown with a GetFromINI:
            ' prefix, and only the message is kept.
            Throw New Exception("GetFromINI:" + ex.Message)
        End Try
    End Function

    '寫入INI檔資料
    Public Sub WriteToINI(ByVal sSection As String, ByVal sKey As String, ByVal sValue As String, ByVal sINIFile As String, Optional ByVal bCrypto As Boolean = False)
        Dim sTmpValue As String = sValue, uValue As UInt32

        If sINIFile = "" Or sSection = "" Or sKey = "" Then Return

        Try
            ' The untrimmed value is encrypted, while GetFromINI trims before it decrypts.
            If bCrypto = True Then sTmpValue = RunEncryption(sValue, True)
            uValue = WritePrivateProfileString(sSection, sKey, sTmpValue, sINIFile)
            ' A return of 0 means the write failed. The exception thrown here is caught by the
            ' Catch below, so the caller's message carries the WriteToINI: prefix in front of this
            ' text.
            If uValue = 0 Then
                Dim nError As Integer = Marshal.GetLastWin32Error
                Throw New Exception("WriteToINI 無法回寫的Windows系統錯誤代碼: " & CStr(nError))
            End If
        Catch ex As Exception
            Throw New Exception("WriteToINI:" + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Runs CSF_Encryption.exe with the value and True to encrypt or False to decrypt. It returns
    ''' the text after ExecResult= on the first output line that starts with it, so ExecResult=abc
    ''' gives abc; with no such line the result is an empty string.
    ''' </summary>
    Private Function RunEncryption(ByVal sValue As String, ByVal bEncrypt As Boolean) As String
        Dim Proc As New Process
        Dim sRet As String = ""

        Proc.StartInfo.FileName = "CSF_Encryption.exe"
        Proc.StartInfo.Arguments = QuoteArgument(sValue) & If(bEncrypt, " True", " False")
        Proc.StartInfo.UseShellExecute = False
        Proc.StartInfo.RedirectStandardInput = True
        Proc.StartInfo.RedirectStandardOutput = True
        Proc.StartInfo.CreateNoWindow = True
        Proc.Start()
        ' Closing stdin right away gives the child end-of-input, so it cannot wait on a console
        ' read.
        Proc.StandardInput.Close()

        Dim sResult As String
        Do While Not Proc.StandardOutput.EndOfStream
            sResult = Proc.StandardOutput.ReadLine()
            If Mid$(sResult, 1, 11) = "ExecResult=" Then
                sRet = Mid$(sResult, 12)
                Exit Do
            End If
        Loop
        ' The rest of the output is drained before WaitForExit, so the child never blocks on a
        ' full stdout pipe.
        Proc.StandardOutput.ReadToEnd()
        Proc.WaitForExit()
        Proc.Close()

        Return sRet
    End Function

    ''' <summary>
    ''' Builds one command-line token so that a value with spaces or quotes reaches the child as a
    ''' single argument. An empty value yields nothing, which leaves only the True or False word on
    ''' the command line.
    ''' </summary>
    Private Function QuoteArgument(ByVal sArg As String) As String
        If sArg = "" Then Return ""
        ' Mono on Unix splits the arguments by shell rules, where only single quotes keep every
        ' character, backslashes included, as it is.
        If Environment.OSVersion.Platform = PlatformID.Unix Then Return "'" & sArg.Replace("'", "'\''") & "'"
        ' On Windows, text without a space, tab or double quote needs no quoting.
        If sArg.IndexOfAny(New Char() {" "c, ControlChars.Tab, """"c}) < 0 Then Return sArg
        Dim sb As New StringBuilder("""")
        Dim nSlashes As Integer = 0
        For Each c As Char In sArg
            ' Backslashes are counted and held back, because how many to write depends on what
            ' follows them.
            If c = "\"c Then
                nSlashes += 1
            ElseIf c = """"c Then
                ' Before a quote, each held backslash is doubled and one more escapes the quote
                ' itself.
                sb.Append("\"c, nSlashes * 2 + 1)
                sb.Append(c)
                nSlashes = 0
            Else
                sb.Append("\"c, nSlashes)
                sb.Append(c)
                nSlashes = 0
            End If
        Next
        ' Trailing backslashes are doubled so the closing quote is not escaped; for example, a"b
        ' c\ becomes "a\"b c\\".
        sb.Append("\"c, nSlashes * 2)
        sb.Append(""""c)
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Sends Command to a hidden cmd.exe, followed by exit, and waits for it to end. It then
    ''' returns the text after ExecResult= from the first stdout line that starts with it, or an
    ''' empty string.
    ''' </summary>
    Private Function Cmd(ByVal Command As String) As String
        Dim Proc As New Process
        Dim strResult As String = ""

        Proc.StartInfo.FileName = "cmd.exe"
        Proc.StartInfo.UseShellExecute = False
        Proc.StartInfo.RedirectStandardInput = True
        Proc.StartInfo.RedirectStandardOutput = True
        Proc.StartInfo.RedirectStandardError = True
        Proc.StartInfo.CreateNoWindow = True
        Proc.Start()
        Proc.StandardInput.WriteLine(Command)
        Proc.StandardInput.WriteLine("exit")
        Proc.WaitForExit()

        Dim sResult As String = ""
        Dim sRet As String = ""
        Do
            sResult = Proc.StandardOutput.ReadLine()
            If Mid$(sResult, 1, 11) = "ExecResult=" Then
                sRet = Mid$(sResult, 12)
                Exit Do
            End If
        Loop Until Proc.StandardOutput.EndOfStream
        Proc.Close()

        Return sRet
    End Function
#Region "Local Function"

    ''' <summary>
    ''' Reads TellaRex_Config.xml from beside the executable into the framework, Office and
    ''' component arrays. A missing file leaves the counts at 0 and the arrays as they were.
    ''' </summary>
    Private Sub GetConfig()
        Dim LoadFile = Application.StartupPath & "\TellaRex_Config.xml"
        Dim xmlNodeList As Xml.XmlNodeList
        Dim i As Integer

        If Not System.IO.File.Exists(LoadFile) Then Exit Sub
        Dim xmlDoc As New Xml.XmlDocument
        Try
            Try
                ' With no resolver, no DTD or external entity is fetched while the file loads.
                xmlDoc.XmlResolver = Nothing
                xmlDoc.Load(LoadFile)
            Catch ex As Exception
                ' A load failure is only reported. Parsing goes on against the empty document, so
                ' every list comes back with a count of 0.
                MessageBox.Show("無法載入設定檔 TellaRex_Config.xml，原因是：" & ex.Message, cExeProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try

            _ConfigFrameworkCount = 0
            xmlNodeList = xmlDoc.SelectNodes("//FrameworkList/Framework")
            If Not IsNothing(xmlNodeList) Then
                _ConfigFrameworkCount = xmlNodeList.Count
                _ConfigFrameworkArray = Nothing
                ' For a count of 0 this is ReDim(-1), a zero-length array, so the loop over Count
                ' - 1 does not run.
                ReDim _ConfigFrameworkArray(_ConfigFrameworkCount - 1)
                For i = 0 To _ConfigFrameworkCount - 1
                    ' Fields whose element is absent stay Nothing, and present ones are trimmed.
                    If Not xmlNodeList(i).SelectSingleNode("./Version") Is Nothing Then
                        _ConfigFrameworkArray(i).Version = Trim(xmlNodeList(i).SelectSingleNode("./Version").InnerText & "")
                    End If
                    If Not xmlNodeList(i).SelectSingleNode("./ToolsPath") Is Nothing Then
                        _ConfigFrameworkArray(i).ToolsPath = Trim(xmlNodeList(i).SelectSingleNode("./ToolsPath").InnerText & "")
                    End If
                    If Not xmlNodeList(i).SelectSingleNode("./T3") Is Nothing Then
                        _ConfigFrameworkArray(i).T3 = Trim(xmlNodeList(i).SelectSingleNode("./T3").InnerText & "")
                    End If
                    If Not xmlNodeList(i).SelectSingleNode("./LV") Is Nothing Then
                        _ConfigFrameworkArray(i).LV = Trim(xmlNodeList(i).SelectSingleNode("./LV").InnerText & "")
                    End If
                    If Not xmlNodeList(i).SelectSingleNode("./SV") Is Nothing Then
                        _ConfigFrameworkArray(i).SV = Trim(xmlNodeList(i).SelectSingleNode("./SV").InnerText & "")
                    End If
                    If Not xmlNodeList(i).SelectSingleNode("./EN") Is Nothing Then
                        _ConfigFrameworkArray(i).EN = Trim(xmlNodeList(i).SelectSingleNode("./EN").InnerText & "")
                    End If
                Next
                xmlNodeList = Nothing
            End If

            _ConfigOfficeCount = 0
            xmlNodeList = xmlDoc.SelectNodes("//OfficeList/OfficeVersion")
            If Not IsNothing(xmlNodeList) Then
                _ConfigOfficeCount = xmlNodeList.Count
                _ConfigOfficeArray = Nothing
                ReDim _ConfigOfficeArray(_ConfigOfficeCount - 1)
                For i = 0 To _ConfigOfficeCount - 1
                    If Not xmlNodeList(i).SelectSingleNode("./Version") Is Nothing Then
                        _ConfigOfficeArray(i).Version = Trim(xmlNodeList(i).SelectSingleNode("./Version").InnerText & "")
                    End If
                    _ConfigOfficeArray(i).bCheckActivated = False
                    If Not xmlNodeList(i).SelectSingleNode("./CheckActivated") Is Nothing Then
                        _ConfigOfficeArray(i).bCheckActivated = True
                    End If
                Next
                xmlNodeList = Nothing
            End If

            _ConfigComponentCount = 0
            xmlNodeList = xmlDoc.SelectNodes("//ComponentList/Component")
            If Not IsNothing(xmlNodeList) Then
                _ConfigComponentCount = xmlNodeList.Count
                _ConfigComponentArray = Nothing
                ReDim _ConfigComponentArray(_ConfigComponentCount - 1)
                For i = 0 To _ConfigComponentCount - 1
                    If Not xmlNodeList(i).SelectSingleNode("./ComponentName") Is Nothing Then
                        _ConfigComponentArray(i).Name = Trim(xmlNodeList(i).SelectSingleNode("./ComponentName").InnerText & "")
                    End If
                    If Not xmlNodeList(i).SelectSingleNode("./ComponentFullName") Is Nothing Then
                        _ConfigComponentArray(i).FullName = Trim(xmlNodeList(i).SelectSingleNode("./ComponentFullName").InnerText & "")
                    End If
                    If Not xmlNodeList(i).SelectSingleNode("./ToolsPath") Is Nothing Then
                        _ConfigComponentArray(i).ToolsPath = Trim(xmlNodeList(i).SelectSingleNode("./ToolsPath").InnerText & "")
                    End If
                Next
                xmlNodeList = Nothing
            End If
        Catch ex As Exception
            ' Errors while reading the lists are shown with the file path and do not stop Main.
            MessageBox.Show("載入設定檔發生意外錯誤：" & LoadFile & "," & ex.Message, cExeProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            xmlDoc = Nothing
        End Try
    End Sub
#End Region

#Region "GetWriteINI"
    ''' <summary>
    ''' The ANSI entry points are used, so the section, key, value and path all go through the
    ''' system code page.
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As UInteger, ByVal lpFileName As String) As UInteger
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpReturnedString As String, ByVal lpFileName As String) As UInteger


#End Region

    ''' <summary>系統起始點。</summary>
    Sub Main(ByVal args() As String)
        Dim cLCaseArgs As String
        Dim x As Integer, y As Integer

        cExeProductName = My.Application.Info.ProductName
        cExeVersion = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
        cExeVersion = Mid$(cExeVersion, 1, InStrRev(cExeVersion, ".") - 1)

        ' With no switch, the program shows a notice and ends the process with End.
        If args.Length = 0 Then
            MessageBox.Show("未輸入執行參數", cExeProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End
        End If

        ' A failure here is only reported and Main goes on. A switch that then uses an unset
        ' object ends in the error message below.
        Try
            objCSF_W = New clsWindowsVersionINFO
            objCSF_O = New clsOfficeVersionINFO
            objCSF_C = New clsComponentChecker
        Catch ex As Exception
            MessageBox.Show("初始TellaRex元件發生意外錯誤 : " & ex.Message, cExeProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        GetConfig()

        Try
            ' Switches are compared in lower case. /autotest and any unknown switch do nothing,
            ' and Main returns.
            Select Case args(0).ToLower
                Case "/autotest"
                Case "/config"
                    Application.Run(New frmExamConfig)
                Case "/getlog"
                    _bShowfrmLocalChecker = False
                    If args.Length = 2 Then
                        If args(1).ToLower = "/show" Then _bShowfrmLocalChecker = True
                    End If
                    Application.Run(New frmLocalChecker)
                Case "/unlock"
                    Dim sUnlockerPath As String = ""
                    ' The target is the last argument in lower case, so with /unlock alone the
                    ' target is /unlock itself.
                    cLCaseArgs = LCase(args(UBound(args)))
                    If cLCaseArgs <> "" Then
                        ' Picks the Unlocker build that matches the OS bitness reported by
                        ' objCSF_W.
                        If objCSF_W.IS_x64_OS Then
                            sUnlockerPath = Application.StartupPath & "\Unlocker\x64\Unlocker.exe"
                        Else
                            sUnlockerPath = Application.StartupPath & "\Unlocker\x86\Unlocker.exe"
                        End If
                        If sUnlockerPath <> "" AndAlso My.Computer.FileSystem.FileExists(sUnlockerPath) Then
                            ' Unlocker is started hidden with /S, and this program does not wait
                            ' for it. The path is quoted, so one with spaces stays one argument.
                            Shell("""" & sUnlockerPath & """ """ & cLCaseArgs & """ /S", AppWinStyle.Hide, False)
                        End If
                    End If
                Case "/officeactivated"
                    ' For each configured Office version marked CheckActivated, every product
                    ' index from 0 through OfficeVersionCount inclusive is checked if its name
                    ' contains that version text. A message appears only for products that pass
                    ' both BeInstall and BeOfficeActivated; nothing is shown otherwise.
                    For x = 0 To _ConfigOfficeCount - 1
                        If _ConfigOfficeArray(x).bCheckActivated Then
                            For y = 0 To objCSF_O.OfficeVersionCount
                                If InStr(objCSF_O.ProductName(y), _ConfigOfficeArray(x).Version) > 0 Then
                                    If objCSF_O.BeInstall(y, 1) Then
                                        If objCSF_O.BeOfficeActivated(y) Then
                                            MessageBox.Show(objCSF_O.ProductName(y) & " 已啟用", cExeProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Next
                Case "/connectiontest"
                    Application.Run(New frmConnectTest)
            End Select
        Catch ex As Exception
            MessageBox.Show("執行指定功能(" & args(0).ToLower & ")發生意外錯誤 : " & ex.Message, cExeProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>結束程式與釋放所有配置來的記憶體</summary>
    Public Sub subExit()
        ' The Try block is empty. End then stops the process at once, without raising form closing
        ' events.
        Try
        Catch ex As Exception
        End Try
        End
    End Sub
    ''' <summary>
    ''' Appends one line, stamped to the millisecond, to a per-day file in the AssemblyName_Log
    ''' folder beside the executable, creating the folder on first use. Any error is swallowed, so
    ''' logging never throws to its callers.
    ''' </summary>
    Public Sub WriteLog(ByVal sMessage As String)
        Dim cLogDir As String, cLogFile As String
        Try
            cLogDir = Application.StartupPath & "\" & My.Application.Info.AssemblyName & "_Log\"
            If My.Computer.FileSystem.DirectoryExists(cLogDir) = False Then My.Computer.FileSystem.CreateDirectory(cLogDir)
            cLogFile = cLogDir & My.Application.Info.AssemblyName & "_" & Format(Now, "yyyyMMdd") & ".log"

            ' The line is appended rather than overwriting the file, and it is written in the
            ' system's default ANSI code page.
            My.Computer.FileSystem.WriteAllText(cLogFile, Format(Now, "yyyy-MM-dd HH:mm:ss.fff - ") & sMessage & vbCrLf, True, System.Text.Encoding.Default)

        Catch ex As Exception
        End Try
    End Sub
End Module
