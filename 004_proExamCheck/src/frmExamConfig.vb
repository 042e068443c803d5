''' <summary>
''' Edits the exam client's INI configuration file. On load it scans the file for section headers
''' and treats every section except Initialize, ExUser and System as a project; it then fills the
''' global settings from the Initialize section. Choosing a project reads that project's section
''' into the combo boxes in GroupBox4. Each change is written straight back to the file, one key at
''' a time, by shared handlers that pick the key from the sender's control Name: combo boxes on
''' SelectionChangeCommitted and text boxes on LostFocus. The IsLoading flag is set while the UI is
''' being filled, so loaded values are not echoed back to the file.
''' </summary>
Public Class frmExamConfig
    '載入測驗端組態設定工具
    Private Sub GetDortaVelINItoUI()
        '載入UI
        If Not IO.File.Exists(sDortaVelINI_FilePath) Then Exit Sub
        ' The file is read line by line here because GetFromINI only reads one key at a time, and
        ' this step needs the list of every section name.
        Dim EXAMINIFileStream As IO.StreamReader
        '專案代號
        Dim sDefaultLogo As String = UCase(GetFromINI("Initialize", "DefaultLogo", sDortaVelINI_FilePath, True))
        ' Encoding.Default is the system ANSI code page, so section names saved in the local code
        ' page come back readable.
        EXAMINIFileStream = My.Computer.FileSystem.OpenTextFileReader(sDortaVelINI_FilePath, System.Text.Encoding.Default)
        Try
            Do While EXAMINIFileStream.EndOfStream = False
                Dim line As String = Trim(EXAMINIFileStream.ReadLine & "")
                If line <> "" Then
                    ' A line counts as a header only when, after trimming, it starts with "[" and
                    ' ends with "]"; a bare "[" is one character long and also passes this test.
                    If Mid(line, 1, 1) = "[" And Mid(line, Len(line), 1) = "]" Then
                        ' Drops the two brackets, so "[TQC]" gives "TQC".
                        Dim SECTIONNAME As String = Mid(line, 2, Len(line) - 2)
                        ' Reserved section names are matched case-insensitively, so "[INITIALIZE]"
                        ' is skipped too, while project names keep their original case in both
                        ' lists.
                        Select Case LCase(SECTIONNAME)
                            Case "initialize"
                            Case "exuser"
                            Case "system"
                            Case Else
                                cboProject.Items.Add(SECTIONNAME)
                                optInitialize.Items.Add(SECTIONNAME)
                                ' Both names are compared uppercased, so a section header in any case
                                ' preselects the startup logo.
                                If sDefaultLogo = UCase(SECTIONNAME) Then
                                    optInitialize.Text = SECTIONNAME
                                End If
                        End Select
                    End If
                End If
            Loop
        Catch ex As Exception
            ' The exception goes up to the Load handler, which shows it in a message box; the
            ' Finally block still closes the reader first.
            Throw ex
        Finally
            EXAMINIFileStream.Close()
            EXAMINIFileStream = Nothing
        End Try
        'TIMESERVER
        sDefaultLogo = GetFromINI("Initialize", "TIMESERVER", sDortaVelINI_FilePath, True)
        ' TIMESERVER is stored with a leading UNC "\\" that the text box leaves out. For example,
        ' "\\srv01" is shown as "srv01", and the LostFocus handler adds the prefix back when
        ' saving.
        If Mid(sDefaultLogo, 1, 2) = "\\" Then
            txtTIMESERVER.Text = Mid(sDefaultLogo, 3)
        Else
            txtTIMESERVER.Text = sDefaultLogo
        End If
        'WIN_USER
        txtWIN_USER.Text = GetFromINI("Initialize", "WIN_USER", sDortaVelINI_FilePath, True)
        'WIN_PASS
        txtWIN_PASS.Text = GetFromINI("Initialize", "WIN_PASS", sDortaVelINI_FilePath, True)
        'ZIP_PASS
        txtZIP_PASS.Text = GetFromINI("Initialize", "ZIP_PASS", sDortaVelINI_FilePath, True)
        'ANSDIR
        txtANSDIR.Text = GetFromINI("Initialize", "ANSDIR", sDortaVelINI_FilePath, True)
        'USEEASYTESTCONNECT
        sDefaultLogo = GetFromINI("Initialize", "USEEASYTESTCONNECT", sDortaVelINI_FilePath, True)
        ' Only YES, in any case, shows YES; any other stored value shows NO.
        If UCase(sDefaultLogo) = "YES" Then
            optEasyTestConnect.Text = "YES"
        Else
            optEasyTestConnect.Text = "NO"
        End If
        'ENABLEDENVIRONCHECK
        sDefaultLogo = GetFromINI("Initialize", "ENABLEDENVIRONCHECK", sDortaVelINI_FilePath, True)
        If UCase(sDefaultLogo) = "YES" Then
            optShowEnvironCheck.Text = "YES"
        Else
            optShowEnvironCheck.Text = "NO"
        End If
        'OFFICEACTIVATED
        sDefaultLogo = GetFromINI("Initialize", "OFFICEACTIVATED", sDortaVelINI_FilePath, True)
        ' Here the default is the other way round: only NO shows NO, and anything else, including
        ' an unexpected value, shows YES.
        If UCase(sDefaultLogo) = "NO" Then
            optOfficeActivated.Text = "NO"
        Else
            optOfficeActivated.Text = "YES"
        End If
    End Sub

    ''' <summary>
    ''' One dispatcher serves every combo box and picks the INI key from the sender's Name, so
    ''' renaming a control in the designer silently stops it from saving. It does not check
    ''' IsLoading, because SelectionChangeCommitted is raised only by a user's selection and not
    ''' when code sets Text or SelectedIndex.
    ''' </summary>
    Private Sub ComboBox_SelectionChangeCommitted(sender As Object, e As EventArgs)
        Dim c As ComboBox = sender
        ' Per-project keys go to the section named by the project currently chosen in cboProject.
        Dim sProj As String = cboProject.Text
        Try
            Select Case c.Name
                Case "optInitialize"
                    WriteToINI("Initialize", "DefaultLogo", c.Text, sDortaVelINI_FilePath, True)
                Case "optEasyTestConnect"
                    WriteToINI("Initialize", "USEEASYTESTCONNECT", c.Text, sDortaVelINI_FilePath, True)
                Case "optOfficeActivated"
                    WriteToINI("Initialize", "OFFICEACTIVATED", c.Text, sDortaVelINI_FilePath, True)
                Case "optShowEnvironCheck"
                    WriteToINI("Initialize", "EnabledEnvironCheck", c.Text, sDortaVelINI_FilePath, True)
                Case "cboPrintTranScripts"
                    ' Only the part of the item text before the first hyphen is stored, so "1-xxx"
                    ' saves "1". Text with no hyphen gives a negative length to Mid, and the
                    ' resulting exception ends up in the message box below.
                    Dim sID As String = Mid(c.Text, 1, InStr(c.Text, "-") - 1)
                    WriteToINI(sProj, "PRINTTRANSCRIPTS", sID, sDortaVelINI_FilePath, True)
                Case "cboScoreByRounding"
                    WriteToINI(sProj, "SCOREBYROUNDING", c.Text, sDortaVelINI_FilePath, True)
                Case "cboSaveReport"
                    WriteToINI(sProj, "SAVEREPORT", c.Text, sDortaVelINI_FilePath, True)
                Case "cboReturnCourseForm"
                    WriteToINI(sProj, "RETURNCOURSEFORM", c.Text, sDortaVelINI_FilePath, True)
                Case "cboFileInformation"
                    WriteToINI(sProj, "FILEINFORMATION", c.Text, sDortaVelINI_FilePath, True)
                Case "cboShow_ANS"
                    WriteToINI(sProj, "SHOW_ANS", c.Text, sDortaVelINI_FilePath, True)
                Case "cboShow_STD"
                    WriteToINI(sProj, "SHOW_STD", c.Text, sDortaVelINI_FilePath, True)
                Case "cboBarcodeCrypt"
                    WriteToINI(sProj, "BARCODECRYPT", c.Text, sDortaVelINI_FilePath, True)
            End Select
        Catch ex As Exception
            ' The error is shown and not rethrown, so after a failed write the combo box shows the
            ' new choice while the file keeps the old value.
            MessageBox.Show("儲存測驗組態資料發生錯誤 : " & ex.Message, cExeProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

    Private Sub TextBox_LostFocus(sender As Object, e As EventArgs)
        ' The guard skips saving while values are being filled in programmatically.
        If IsLoading Then Exit Sub
        Dim t As TextBox = sender
        Try
            Select Case t.Name
                Case "txtTIMESERVER"
                    ' The three paths are built by plain concatenation with no separator added.
                    ' With server "srv01" and txtDATA "\EXAM", EXAM becomes "\\srv01\EXAM", so
                    ' each suffix box must supply its own leading backslash.
                    Dim sEXAM As String = "\\" & t.Text & txtDATA.Text
                    Dim sSYSDIR As String = "\\" & t.Text & txtSCRcenter.Text
                    Dim sSERVERNAME As String = "\\" & t.Text & txtEXAMCENTER.Text
                    WriteToINI("Initialize", "TIMESERVER", "\\" & t.Text, sDortaVelINI_FilePath, True)
                    WriteToINI("Initialize", "EXAM", sEXAM, sDortaVelINI_FilePath, True)
                    WriteToINI("Initialize", "SYSDIR", sSYSDIR, sDortaVelINI_FilePath, True)
                    WriteToINI("Initialize", "SERVERNAME", sSERVERNAME, sDortaVelINI_FilePath, True)
                Case "txtZIP_PASS"
                    WriteToINI("Initialize", "ZIP_PASS", t.Text, sDortaVelINI_FilePath, True)
                Case "txtANSDIR"
                    WriteToINI("Initialize", "ANSDIR", t.Text, sDortaVelINI_FilePath, True)
            End Select
        Catch ex As Exception
            MessageBox.Show("儲存測驗組態資料發生錯誤 : " & ex.Message, cExeProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

    Private Sub TextBox_TextChanged(sender As Object, e As EventArgs)
        If IsLoading Then Exit Sub
        Dim t As TextBox = sender
        Try
            Select Case t.Name
                Case "txtTIMESERVER"
                    Dim sEXAM As String = "\\" & t.Text & txtDATA.Text
                    Dim sSYSDIR As String = "\\" & t.Text & txtSCRcenter.Text
                    Dim sSERVERNAME As String = "\\" & t.Text & txtEXAMCENTER.Text
                    WriteToINI("Initialize", "TIMESERVER", "\\" & t.Text, sDortaVelINI_FilePath, True)
                    WriteToINI("Initialize", "EXAM", sEXAM, sDortaVelINI_FilePath, True)
                    WriteToINI("Initialize", "SYSDIR", sSYSDIR, sDortaVelINI_FilePath, True)
                    WriteToINI("Initialize", "SERVERNAME", sSERVERNAME, sDortaVelINI_FilePath, True)
                Case "txtZIP_PASS"
                    WriteToINI("Initialize", "ZIP_PASS", t.Text, sDortaVelINI_FilePath, True)
                Case "txtANSDIR"
                    WriteToINI("Initialize", "ANSDIR", t.Text, sDortaVelINI_FilePath, True)
            End Select
        Catch ex As Exception
            MessageBox.Show("儲存測驗組態資料發生錯誤 : " & ex.Message, cExeProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

    Private Sub frmExamConfig_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        subExit()
    End Sub

    Private Sub frmExamConfig_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Text box edits reach the file only through LostFocus, so where focus sits at closing
        ' time decides whether the last edit is saved.
        Me.Focus()
    End Sub

    Private Sub frmExamConfig_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Setting the minimum and maximum size to the current size fixes the form at its designer
        ' size.
        MaximumSize = New Drawing.Size(Me.Size.Width, Me.Size.Height)
        MinimumSize = New Drawing.Size(Me.Size.Width, Me.Size.Height)
        ' These handlers are attached in code, after designer initialization, and before the UI is
        ' filled below.
        AddHandler optInitialize.SelectionChangeCommitted, AddressOf ComboBox_SelectionChangeCommitted
        AddHandler optEasyTestConnect.SelectionChangeCommitted, AddressOf ComboBox_SelectionChangeCommitted
        AddHandler optOfficeActivated.SelectionChangeCommitted, AddressOf ComboBox_SelectionChangeCommitted
        AddHandler optShowEnvironCheck.SelectionChangeCommitted, AddressOf ComboBox_SelectionChangeCommitted

        AddHandler txtTIMESERVER.LostFocus, AddressOf TextBox_LostFocus
        AddHandler txtZIP_PASS.LostFocus, AddressOf TextBox_LostFocus
        AddHandler txtANSDIR.LostFocus, AddressOf TextBox_LostFocus

        AddHandler cboPrintTranScripts.SelectionChangeCommitted, AddressOf ComboBox_SelectionChangeCommitted
        AddHandler cboScoreByRounding.SelectionChangeCommitted, AddressOf ComboBox_SelectionChangeCommitted
        AddHandler cboSaveReport.SelectionChangeCommitted, AddressOf ComboBox_SelectionChangeCommitted
        AddHandler cboReturnCourseForm.SelectionChangeCommitted, AddressOf ComboBox_SelectionChangeCommitted
        AddHandler cboFileInformation.SelectionChangeCommitted, AddressOf ComboBox_SelectionChangeCommitted
        AddHandler cboShow_ANS.SelectionChangeCommitted, AddressOf ComboBox_SelectionChangeCommitted
        AddHandler cboShow_STD.SelectionChangeCommitted, AddressOf ComboBox_SelectionChangeCommitted
        AddHandler cboBarcodeCrypt.SelectionChangeCommitted, AddressOf ComboBox_SelectionChangeCommitted

        ' The flag stays set while the file is loaded, so the text-box handler does not write
        ' values back as they are loaded. A load error is reported here and the form stays open.
        IsLoading = True
        Try
            GetDortaVelINItoUI()
        Catch ex As Exception
            MessageBox.Show("載入測驗端組態設定工具發生錯誤 : " & ex.Message, cExeProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
        IsLoading = False
    End Sub
    ''' <summary>
    ''' This flag is shared by the load routines and the text-box handler; it is true only while
    ''' code is filling controls.
    ''' </summary>
    Dim IsLoading As Boolean = False

    Private Sub cboProject_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles cboProject.SelectionChangeCommitted
        '選擇下拉式專案名稱
        cboProject.Enabled = False
        IsLoading = True
        Dim sProj As String = cboProject.Text
        Select Case UCase(sProj)
            Case "TQC"
                GroupBox4.Text = cboProject.Text & " 測驗組態資料(TQC與TQC+請設定此項)"
            Case "ITE"
                GroupBox4.Text = cboProject.Text & " 測驗組態資料(ITE與EEC請設定此項)"
            Case Else
                GroupBox4.Text = cboProject.Text & " 測驗組態資料"
        End Select
        Try
            ' Every combo box in the group is cleared first, so a setting that the code below does
            ' not match cannot keep showing the previous project's value.
            For Each c As Control In GroupBox4.Controls
                ' Comparing the full type name matches plain ComboBox controls only, not
                ' subclasses.
                If c.GetType.ToString = "System.Windows.Forms.ComboBox" Then
                    CType(c, ComboBox).SelectedIndex = -1
                End If
            Next
            Dim PRINTTRANSCRIPTS As String = GetFromINI(sProj, "PRINTTRANSCRIPTS", sDortaVelINI_FilePath, True)
            Dim SCOREBYROUNDING As String = UCase(GetFromINI(sProj, "SCOREBYROUNDING", sDortaVelINI_FilePath, True))
            Dim SAVEREPORT As String = UCase(GetFromINI(sProj, "SAVEREPORT", sDortaVelINI_FilePath, True))
            Dim RETURNCOURSEFORM As String = UCase(GetFromINI(sProj, "RETURNCOURSEFORM", sDortaVelINI_FilePath, True))
            Dim FILEINFORMATION As String = UCase(GetFromINI(sProj, "FILEINFORMATION", sDortaVelINI_FilePath, True))
            Dim SHOW_ANS As String = UCase(GetFromINI(sProj, "SHOW_ANS", sDortaVelINI_FilePath, True))
            Dim SHOW_STD As String = UCase(GetFromINI(sProj, "SHOW_STD", sDortaVelINI_FilePath, True))
            Dim BARCODECRYPT As String = UCase(GetFromINI(sProj, "BARCODECRYPT", sDortaVelINI_FilePath, True))

            ' PRINTTRANSCRIPTS is compared without uppercasing because it holds a digit: "1" and
            ' "2" select the item with that index, and any other value selects item 0. Reading
            ' back what the dispatcher saved therefore relies on items 1 and 2 starting with those
            ' digits.
            Select Case PRINTTRANSCRIPTS
                Case "1"
                    cboPrintTranScripts.SelectedIndex = 1
                Case "2"
                    cboPrintTranScripts.SelectedIndex = 2
                Case Else
                    cboPrintTranScripts.SelectedIndex = 0
            End Select

            ' This and the following settings default to the positive choice and show the negative
            ' one only on an exact match, after uppercasing, of NO, FALSE or OFF.
            If SCOREBYROUNDING = "NO" Then
                cboScoreByRounding.Text = "NO"
            Else
                cboScoreByRounding.Text = "YES"
            End If

            If SAVEREPORT = "NO" Then
                cboSaveReport.Text = "NO"
            Else
                cboSaveReport.Text = "YES"
            End If

            If RETURNCOURSEFORM = "NO" Then
                cboReturnCourseForm.Text = "NO"
            Else
                cboReturnCourseForm.Text = "YES"
            End If

            ' FILEINFORMATION uses TRUE/FALSE, not YES/NO, so its combo box items must use the
            ' same words.
            If FILEINFORMATION = "FALSE" Then
                cboFileInformation.Text = "FALSE"
            Else
                cboFileInformation.Text = "TRUE"
            End If

            ' SHOW_ANS and SHOW_STD use ON/OFF.
            If SHOW_ANS = "OFF" Then
                cboShow_ANS.Text = "OFF"
            Else
                cboShow_ANS.Text = "ON"
            End If

            If SHOW_STD = "OFF" Then
                cboShow_STD.Text = "OFF"
            Else
                cboShow_STD.Text = "ON"
            End If

            If BARCODECRYPT = "NO" Then
                cboBarcodeCrypt.Text = "NO"
            Else
                cboBarcodeCrypt.Text = "YES"
            End If
        Catch ex As Exception
            MessageBox.Show("顯示測驗組態資料發生錯誤 : " & ex.Message, cExeProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
        ' The list is enabled again and the flag cleared even when an error was caught above, so
        ' the form remains usable.
        cboProject.Enabled = True
        IsLoading = False
    End Sub
End Class
