' Checks the local machine's environment, writes the results as INI-style sections to a daily log
' file, and shows selected items as rows in a three-column ListView. The Load handler sets up the
' grid and calls GetLocalEnviron. From its Boolean result and an INI switch, the handler then
' either shows the form or calls subExit. GetLocalEnviron sends every item through WriteResult,
' which can write a key=value line to the log buffer, add a labelled row through AddGrid, or do
' both. The objCSF_W, objCSF_O and objCSF_C objects supply the Windows, Office and component facts
' being checked.
Imports System.Text

Public Class frmLocalChecker
  ''' <summary>
  ''' The first cell is left empty because the Load handler gives the first column zero width, so
  ''' the name and value appear in the visible second and third columns.
  ''' </summary>
  Private Sub AddGrid(ByVal cItemName As String, ByVal cItemValue As String)
    Dim lv As ListViewItem
    lv = New ListViewItem(New String() {"", cItemName, cItemValue})
    Me.ListView1.Items.Add(lv)
  End Sub
  ''' <summary>
  ''' A non-empty log key writes "key=value" and an empty key with an empty value writes a blank
  ''' separator line. An empty key with a non-empty value writes nothing to the log, so strResult
  ''' may be Nothing only in that case; the UI-only calls below rely on this.
  ''' </summary>
  Private Sub WriteResult(ByVal bShowUI As Boolean, ByRef strResult As StringBuilder, ByVal cItemName_str As String, ByVal cItemName_UI As String, ByVal cItemValue As String)
    If cItemName_str <> "" Then
      strResult.AppendLine(cItemName_str & "=" & cItemValue)
    ElseIf cItemName_str = "" And cItemValue = "" Then
      strResult.AppendLine("")
    End If
    If bShowUI Then
      AddGrid(cItemName_UI, cItemValue)
    End If
  End Sub
  ''' <summary>
  ''' Returns False when UAC is on, a checked Office edition is not activated, x64 Windows has x86
  ''' Access OLEDB, DHTMLed is missing or a configured component is missing. The IE version and .NET
  ''' Framework results never change the return value, and any failure is rethrown as a new
  ''' Exception carrying the original message.
  ''' </summary>
  Private Function GetLocalEnviron() As Boolean
    Dim bShow As Boolean = True 'True時直接顯示在UI，False時只輸出LOG
    Dim bResult As Boolean = True
    Dim sOfficeVersion() As String

    Dim bCheckOfficeActivated As Boolean
    Dim bCheckAccessOLEDBBit As Boolean
    Dim bDHTMLed As Boolean
    ' Stays True unless an edition whose activation is checked is not activated.
    Dim bBeActivated As Boolean = True

    Dim iLoop As Integer
    Dim sbInput As StringBuilder

    Dim cLogFileName As String
    Dim cCapText As String

    ' The name is the current date as yyyyMMdd, an underscore, the computer name and
    ' "_Environ.log", so a rerun on the same day replaces that machine's log.
    cLogFileName = Application.StartupPath & "\" & Format(Now, "yyyyMMdd") & "_" & objCSF_W.ComputerName & "_Environ.log"
    Try
      If My.Computer.FileSystem.FileExists(cLogFileName) Then My.Computer.FileSystem.DeleteFile(cLogFileName)
    Catch ex As Exception
      Throw New Exception("GetLocalEnviron()刪除前次記錄檔時發生意外錯誤 : 檔案路徑=" & cLogFileName & ", " & ex.Message)
    End Try
    cCapText = ""
    sbInput = New StringBuilder

    bCheckAccessOLEDBBit = True
    bCheckOfficeActivated = True

    ' Read once here to control the suggestion list; the per-edition loop reads the same key again
    ' to decide what to log.
    If UCase(GetFromINI("Initialize", "OFFICEACTIVATED", sDortaVelINI_FilePath, True)) = "NO" Then
      '不檢測Office Activated
      bCheckOfficeActivated = False
    End If
    Try
      sbInput.AppendLine("[HardINFO]")
      Me.WriteResult(bShow, sbInput, "PCName", "PCName：", objCSF_W.ComputerName)
      Me.WriteResult(bShow, sbInput, "IPAddress", "IPAddress：", objCSF_W.IP(0))
      Me.WriteResult(bShow, sbInput, "Processor_Architecture", "Processor Architecture：", IIf(objCSF_W.IS_x64_OS, "x64", "x86"))
      ' With bShow True, the empty key and value also add an empty spacer row to the grid.
      Me.WriteResult(bShow, sbInput, "", "", "")
      sbInput.AppendLine("[WindowsINFO]")
      Me.WriteResult(bShow, sbInput, "Windows_Version", "Windows Version：", objCSF_W.OSProductName & IIf(objCSF_W.IS_x64_OS, " (x64)", " (x86)"))
      Me.WriteResult(bShow, sbInput, "Windows_EnabledUAC", "UAC是否啟用：", IIf(objCSF_W.bEnabledUAC, "YES", "NO"))
      Me.WriteResult(bShow, sbInput, "Windows_LAN Manager 驗證等級", "LAN Manager 驗證等級：", objCSF_W.LMCompatibilityLevel)
      Me.WriteResult(False, sbInput, "Windows_Architecture", "", IIf(objCSF_W.IS_x64_OS, "x64", "x86"))
      Me.WriteResult(bShow, sbInput, "", "", "")
      ' UAC being enabled alone fails the check.
      If objCSF_W.bEnabledUAC Then bResult = False
      ' A single edition is taken as the whole OfficeVersionList string, while several are split
      ' on "|". Position iLoop in that list is also the index passed to InstallRootPath,
      ' ProductName, BeInstall and the other per-edition members.
      If objCSF_O.OfficeVersionCount > 0 Then
        If objCSF_O.OfficeVersionCount = 1 Then
          ReDim sOfficeVersion(0)
          sOfficeVersion(0) = objCSF_O.OfficeVersionList
        Else
          sOfficeVersion = objCSF_O.OfficeVersionList.Split("|")
        End If
        For iLoop = 0 To sOfficeVersion.Length - 1
          ' Editions with no install root get no section at all.
          If objCSF_O.InstallRootPath(iLoop) = "" Then Continue For
          sbInput.AppendLine("[Office " & sOfficeVersion(iLoop) & "]")
          'Office_Version
          Dim cTmpPath() As String
          ' cTmpPath(1) is the folder just below the drive, e.g. "Program Files (x86)" for
          ' C:\Program Files (x86)\...; containing "x86" labels the edition (x86), anything else
          ' (x64). The suffix is added only on x64 Windows.
          cTmpPath = Split(objCSF_O.InstallRootPath(iLoop), "\")
          If objCSF_W.IS_x64_OS Then
            Me.WriteResult(False, sbInput, "Office_Version", "", objCSF_O.ProductName(iLoop) & IIf(InStrRev(cTmpPath(1), "x86") > 0, " (x86)", " (x64)"))
          Else
            Me.WriteResult(False, sbInput, "Office_Version", "", objCSF_O.ProductName(iLoop))
          End If
          ' Indices 1 to 4 are Word, Excel, PowerPoint and Access, as the log keys show; the PIA
          ' checks use the same indices, and all of these go to the log only.
          Me.WriteResult(False, sbInput, "Office_Word", "", IIf(objCSF_O.BeInstall(iLoop, 1), "YES", "NO"))
          Me.WriteResult(False, sbInput, "Office_Excel", "", IIf(objCSF_O.BeInstall(iLoop, 2), "YES", "NO"))
          Me.WriteResult(False, sbInput, "Office_PowerPoint", "", IIf(objCSF_O.BeInstall(iLoop, 3), "YES", "NO"))
          Me.WriteResult(False, sbInput, "Office_Access", "", IIf(objCSF_O.BeInstall(iLoop, 4), "YES", "NO"))
          Me.WriteResult(False, sbInput, "Office_WordPIA", "", IIf(objCSF_O.BePIAInstall(iLoop, 1), "YES", "NO"))
          Me.WriteResult(False, sbInput, "Office_ExcelPIA", "", IIf(objCSF_O.BePIAInstall(iLoop, 2), "YES", "NO"))
          Me.WriteResult(False, sbInput, "Office_PowerpointPIA", "", IIf(objCSF_O.BePIAInstall(iLoop, 3), "YES", "NO"))
          Me.WriteResult(False, sbInput, "Office_AccessPIA", "", IIf(objCSF_O.BePIAInstall(iLoop, 4), "YES", "NO"))
          If bShow Then
            cCapText = ""
            If objCSF_O.BeInstall(iLoop, 1) Then cCapText = cCapText & "Word/"
            If objCSF_O.BeInstall(iLoop, 2) Then cCapText = cCapText & "Excel/"
            If objCSF_O.BeInstall(iLoop, 3) Then cCapText = cCapText & "PowerPoint/"
            If objCSF_O.BeInstall(iLoop, 4) Then cCapText = cCapText & "Access/"
            ' Example: Word and Excel installed give "Word/Excel/", and dropping the last slash
            ' yields " (Word/Excel)"; with nothing installed the suffix stays empty.
            If cCapText <> "" Then cCapText = " (" & Mid(cCapText, 1, Len(cCapText) - 1) & ")"
            If objCSF_W.IS_x64_OS Then
              ' Nothing is acceptable here because the key is empty and the value is not, so only
              ' a grid row is added.
              Me.WriteResult(bShow, Nothing, "", "Office Version：", objCSF_O.ProductName(iLoop) & " " & IIf(InStrRev(cTmpPath(1), "x86") > 0, "(x86)", "(x64)") & cCapText)
            Else
              Me.WriteResult(bShow, Nothing, "", "Office Version：", objCSF_O.ProductName(iLoop) & " " & cCapText)
            End If
          End If
          ' When the check is turned off, both log and grid show 取消檢查, and bBeActivated and
          ' bResult are left untouched.
          If UCase(GetFromINI("Initialize", "OFFICEACTIVATED", sDortaVelINI_FilePath, True)) = "NO" Then
            Me.WriteResult(False, sbInput, "Office_Activation", "", "取消檢查")
            ' An empty key with a value adds a grid row only; the log line comes from the call
            ' above.
            Me.WriteResult(bShow, sbInput, "", "Office Activation：", "取消檢查")
          Else
            Dim bActivated As Boolean = objCSF_O.BeOfficeActivated(iLoop)
            Me.WriteResult(False, sbInput, "Office_Activation", "", IIf(bActivated, "YES", "NO"))
            Me.WriteResult(bShow, sbInput, "", "Office Activation：", IIf(bActivated, "已啟用", "未啟用"))
            ' bBeActivated and bResult keep any edition that is not activated.
            If bActivated = False Then
              bBeActivated = False
              bResult = False
            End If
          End If
          'AccessOLEDB_BitVersion是否"相符"
          If objCSF_W.IS_x64_OS And objCSF_O.AccessOLEDB_BitVersion = "x64" Then
            ' x64 Windows with x64 OLEDB and 32-bit Windows with x86 OLEDB count as matches, and
            ' x64 Windows with x86 as a mismatch. Any other combination writes no row and changes
            ' no flag.
            Me.WriteResult(bShow, sbInput, "AccessOLEDB_BitVersion", "Access位元版本是否相符：", "YES")
          ElseIf objCSF_W.IS_x64_OS And objCSF_O.AccessOLEDB_BitVersion = "x86" Then
            Me.WriteResult(bShow, sbInput, "AccessOLEDB_BitVersion", "Access位元版本是否相符：", "NO")
            bCheckAccessOLEDBBit = False
          ElseIf Not objCSF_W.IS_x64_OS And objCSF_O.AccessOLEDB_BitVersion = "x86" Then
            Me.WriteResult(bShow, sbInput, "AccessOLEDB_BitVersion", "Access位元版本是否相符：", "YES")
          End If
          ' bCheckAccessOLEDBBit is never reset, so a mismatch found in one pass keeps bResult
          ' False through every later edition.
          If bCheckAccessOLEDBBit = False Then bResult = False
          Me.WriteResult(bShow, sbInput, "", "", "")
        Next
      End If

      ' .NET Framework versions come from the configured list and are log-only; they add no grid
      ' row and do not affect the result.
      If _ConfigFrameworkCount > 0 Then
        sbInput.AppendLine("[NET Framework]")
        For iLoop = 0 To _ConfigFrameworkCount - 1
          Me.WriteResult(False, sbInput, _ConfigFrameworkArray(iLoop).Version, "", IIf(objCSF_C.FrameworkBeInstall(_ConfigFrameworkArray(iLoop).Version), "YES", "NO"))
        Next
        Me.WriteResult(False, sbInput, "", "", "")
      End If
      sbInput.AppendLine("[Component]")
      'DHTMLed元件版本檢查
      If objCSF_C.DHTMLedProductName <> "" And objCSF_C.DHTMLedVersion <> "" And objCSF_C.DHTMLedInstallPath <> "" Then
        Me.WriteResult(bShow, sbInput, "DHTMLed", "DHTMLed：", "YES")
        bDHTMLed = True
      Else
        Me.WriteResult(bShow, sbInput, "DHTMLed", "DHTMLed：", "NO")
        bResult = False
      End If
      'IE版本/元件檢查
      Me.WriteResult(bShow, sbInput, "InternetExplorerVersion", "Internet Explorer 版本：", objCSF_C.IEVersion)
      If _ConfigComponentCount > 0 Then
        For iLoop = 0 To _ConfigComponentCount - 1
          ' Each configured component name serves as both log key and grid label, and a missing
          ' one fails the check.
          If objCSF_C.ComponentBeInstall(_ConfigComponentArray(iLoop).Name) Then
            Me.WriteResult(bShow, sbInput, _ConfigComponentArray(iLoop).Name, _ConfigComponentArray(iLoop).Name & "：", "YES")
          Else
            Me.WriteResult(bShow, sbInput, _ConfigComponentArray(iLoop).Name, _ConfigComponentArray(iLoop).Name & "：", "NO")
            bResult = False
          End If
        Next
      End If

      ' Replaces any existing content, using Encoding.Default rather than UTF-8.
      My.Computer.FileSystem.WriteAllText(cLogFileName, sbInput.ToString, False, System.Text.Encoding.Default)
    Catch ex As Exception
      Throw New Exception("GetLocalEnviron() 發生意外錯誤 : " & ex.Message)
    Finally
      ' From here sbInput is Nothing, so each suggestion call below must pass an empty key with a
      ' non-empty value to stay grid-only.
      sbInput.Length = 0
      sbInput = Nothing
    End Try
    If bShow = True Then
      ' Missing configured components fail the result but add no suggestion line.
      If objCSF_W.bEnabledUAC Or Not bBeActivated Or Not bDHTMLed Or Not bCheckAccessOLEDBBit Then
        Me.WriteResult(bShow, sbInput, "", "建議事項", "==================================================================")
        If objCSF_W.bEnabledUAC Then
          Me.WriteResult(bShow, sbInput, "", "●", "請關閉UAC功能，以避免系統因權限不足而無法運行。")
        End If
        If bCheckOfficeActivated And Not bBeActivated Then
          Me.WriteResult(bShow, sbInput, "", "●", "Offices尚未啟用，可能造成評分發生問題，請先啟用Office。")
        End If
        If Not bDHTMLed Then
          Me.WriteResult(bShow, sbInput, "", "●", "尚未安裝DHTMLed元件，發生問題，請啟動。")
        End If
        If Not bCheckAccessOLEDBBit Then
          Me.WriteResult(bShow, sbInput, "", "●", "AccessOLEDB與作業系統的位元版本不相符，請確認位元版本必須相同。")
        End If
        Me.WriteResult(bShow, sbInput, "", "", "==================================================================")
      End If
    End If
    Return bResult
  End Function

  Private Sub frmLocalChecker_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
    subExit()
  End Sub

  Private Sub frmLocalChecker_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' The form stays hidden while the checks run, and setting minimum and maximum to the current
    ' size stops resizing.
    Me.Hide()
    Me.MaximumSize = New System.Drawing.Size(Me.Size.Width, Me.Size.Height)
    Me.MinimumSize = New System.Drawing.Size(Me.Size.Width, Me.Size.Height)

    Me.ListView1.View = View.Details
    Dim iWidth As Integer
    ' The Double product is converted to Integer on assignment. Example: a 500-pixel list gives
    ' 150 for the item column and 350 for the result column.
    iWidth = Me.ListView1.Width * 0.3
    Me.ListView1.Columns.Add("", 0)
    Me.ListView1.Columns.Add("檢測項目", iWidth, HorizontalAlignment.Right)
    iWidth = Me.ListView1.Width - iWidth
    Me.ListView1.Columns.Add("檢測結果", iWidth, HorizontalAlignment.Left)
    Try
      ' This handler sets _bShowfrmLocalChecker only when the check fails and ENABLEDENVIRONCHECK
      ' is YES. An exception is shown in a message box and leaves the flag unchanged.
      If Not GetLocalEnviron() Then
        If UCase(GetFromINI("Initialize", "ENABLEDENVIRONCHECK", sDortaVelINI_FilePath, True)) = "YES" Then _bShowfrmLocalChecker = True
      End If
    Catch ex As Exception
      MessageBox.Show("載入測驗端環境檢查工具錯誤 : " & ex.Message, cExeProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Try
    If _bShowfrmLocalChecker = True Then
      ' The status bar records when this scan ran, just before the form becomes visible.
      Me.ToolStripStatusLabel1.Text = "掃描執行時間 : " & Format(Now, "yyyy-MM-dd HH:mm:ss")
      Me.Show()
    Else
      subExit()
    End If
  End Sub
End Class
