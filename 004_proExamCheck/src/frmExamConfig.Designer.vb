<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExamConfig
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabGeneral = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.optInitialize = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.txtEXAMCENTER = New System.Windows.Forms.TextBox()
        Me.txtSCRcenter = New System.Windows.Forms.TextBox()
        Me.txtDATA = New System.Windows.Forms.TextBox()
        Me.txtTIMESERVER = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.optShowEnvironCheck = New System.Windows.Forms.ComboBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.optOfficeActivated = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtWIN_PASS = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.optEasyTestConnect = New System.Windows.Forms.ComboBox()
        Me.txtANSDIR = New System.Windows.Forms.TextBox()
        Me.txtZIP_PASS = New System.Windows.Forms.TextBox()
        Me.txtWIN_USER = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TabProject = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.cboBarcodeCrypt = New System.Windows.Forms.ComboBox()
        Me.cboShow_STD = New System.Windows.Forms.ComboBox()
        Me.cboShow_ANS = New System.Windows.Forms.ComboBox()
        Me.cboFileInformation = New System.Windows.Forms.ComboBox()
        Me.cboReturnCourseForm = New System.Windows.Forms.ComboBox()
        Me.cboSaveReport = New System.Windows.Forms.ComboBox()
        Me.cboScoreByRounding = New System.Windows.Forms.ComboBox()
        Me.cboPrintTranScripts = New System.Windows.Forms.ComboBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.cboProject = New System.Windows.Forms.ComboBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabGeneral.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.TabProject.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.StatusStrip1, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.TabControl1, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 1.981982!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 98.01802!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(625, 497)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 475)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(625, 22)
        Me.StatusStrip1.TabIndex = 0
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(17, 17)
        Me.ToolStripStatusLabel1.Text = "..."
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabGeneral)
        Me.TabControl1.Controls.Add(Me.TabProject)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(3, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(619, 454)
        Me.TabControl1.TabIndex = 1
        '
        'TabGeneral
        '
        Me.TabGeneral.Controls.Add(Me.TableLayoutPanel2)
        Me.TabGeneral.Location = New System.Drawing.Point(4, 22)
        Me.TabGeneral.Name = "TabGeneral"
        Me.TabGeneral.Padding = New System.Windows.Forms.Padding(3)
        Me.TabGeneral.Size = New System.Drawing.Size(611, 428)
        Me.TabGeneral.TabIndex = 0
        Me.TabGeneral.Text = "公用組態設定"
        Me.TabGeneral.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.Controls.Add(Me.GroupBox1, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.GroupBox2, 0, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.GroupBox3, 0, 3)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 5
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 1.960784!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 17.64706!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 39.21569!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 39.21569!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 1.960784!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(605, 422)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'GroupBox1
        '
        Me.GroupBox1.AutoSize = True
        Me.GroupBox1.Controls.Add(Me.optInitialize)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(3, 11)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(599, 68)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "測驗系統啟動參數"
        '
        'optInitialize
        '
        Me.optInitialize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.optInitialize.FormattingEnabled = True
        Me.optInitialize.Location = New System.Drawing.Point(150, 24)
        Me.optInitialize.Name = "optInitialize"
        Me.optInitialize.Size = New System.Drawing.Size(162, 20)
        Me.optInitialize.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(24, 27)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(120, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "測驗系統啟動LOGO："
        '
        'GroupBox2
        '
        Me.GroupBox2.AutoSize = True
        Me.GroupBox2.Controls.Add(Me.txtEXAMCENTER)
        Me.GroupBox2.Controls.Add(Me.txtSCRcenter)
        Me.GroupBox2.Controls.Add(Me.txtDATA)
        Me.GroupBox2.Controls.Add(Me.txtTIMESERVER)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Location = New System.Drawing.Point(3, 85)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(599, 159)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "管理端資訊"
        '
        'txtEXAMCENTER
        '
        Me.txtEXAMCENTER.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.txtEXAMCENTER.Enabled = False
        Me.txtEXAMCENTER.Location = New System.Drawing.Point(150, 123)
        Me.txtEXAMCENTER.Name = "txtEXAMCENTER"
        Me.txtEXAMCENTER.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtEXAMCENTER.Size = New System.Drawing.Size(400, 22)
        Me.txtEXAMCENTER.TabIndex = 9
        Me.txtEXAMCENTER.Text = "\DATA$\EXAMCENTER.BELVIFEN"
        '
        'txtSCRcenter
        '
        Me.txtSCRcenter.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.txtSCRcenter.Enabled = False
        Me.txtSCRcenter.Location = New System.Drawing.Point(150, 87)
        Me.txtSCRcenter.Name = "txtSCRcenter"
        Me.txtSCRcenter.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtSCRcenter.Size = New System.Drawing.Size(162, 22)
        Me.txtSCRcenter.TabIndex = 8
        Me.txtSCRcenter.Text = "\SCRcenter$"
        '
        'txtDATA
        '
        Me.txtDATA.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.txtDATA.Enabled = False
        Me.txtDATA.Location = New System.Drawing.Point(150, 53)
        Me.txtDATA.Name = "txtDATA"
        Me.txtDATA.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtDATA.Size = New System.Drawing.Size(162, 22)
        Me.txtDATA.TabIndex = 7
        Me.txtDATA.Text = "\DATA$"
        '
        'txtTIMESERVER
        '
        Me.txtTIMESERVER.Location = New System.Drawing.Point(150, 21)
        Me.txtTIMESERVER.Name = "txtTIMESERVER"
        Me.txtTIMESERVER.Size = New System.Drawing.Size(162, 22)
        Me.txtTIMESERVER.TabIndex = 6
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(55, 133)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(89, 12)
        Me.Label5.TabIndex = 5
        Me.Label5.Text = "試卷資料位置："
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(55, 97)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(89, 12)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "考生作答位置："
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(55, 63)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(89, 12)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "考生資料位置："
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(67, 28)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(77, 12)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "伺服器位置："
        '
        'GroupBox3
        '
        Me.GroupBox3.AutoSize = True
        Me.GroupBox3.Controls.Add(Me.optShowEnvironCheck)
        Me.GroupBox3.Controls.Add(Me.Label12)
        Me.GroupBox3.Controls.Add(Me.optOfficeActivated)
        Me.GroupBox3.Controls.Add(Me.Label11)
        Me.GroupBox3.Controls.Add(Me.txtWIN_PASS)
        Me.GroupBox3.Controls.Add(Me.Label10)
        Me.GroupBox3.Controls.Add(Me.optEasyTestConnect)
        Me.GroupBox3.Controls.Add(Me.txtANSDIR)
        Me.GroupBox3.Controls.Add(Me.txtZIP_PASS)
        Me.GroupBox3.Controls.Add(Me.txtWIN_USER)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Controls.Add(Me.Label8)
        Me.GroupBox3.Controls.Add(Me.Label7)
        Me.GroupBox3.Controls.Add(Me.Label6)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox3.Location = New System.Drawing.Point(3, 250)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(599, 159)
        Me.GroupBox3.TabIndex = 2
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "測驗端資訊"
        '
        'optShowEnvironCheck
        '
        Me.optShowEnvironCheck.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.optShowEnvironCheck.FormattingEnabled = True
        Me.optShowEnvironCheck.Items.AddRange(New Object() {"YES", "NO"})
        Me.optShowEnvironCheck.Location = New System.Drawing.Point(427, 96)
        Me.optShowEnvironCheck.Name = "optShowEnvironCheck"
        Me.optShowEnvironCheck.Size = New System.Drawing.Size(122, 20)
        Me.optShowEnvironCheck.TabIndex = 16
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(319, 99)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(113, 12)
        Me.Label12.TabIndex = 15
        Me.Label12.Text = "是否執行環境檢查："
        '
        'optOfficeActivated
        '
        Me.optOfficeActivated.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.optOfficeActivated.FormattingEnabled = True
        Me.optOfficeActivated.Items.AddRange(New Object() {"YES", "NO"})
        Me.optOfficeActivated.Location = New System.Drawing.Point(427, 64)
        Me.optOfficeActivated.Name = "optOfficeActivated"
        Me.optOfficeActivated.Size = New System.Drawing.Size(122, 20)
        Me.optOfficeActivated.TabIndex = 14
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(290, 67)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(142, 12)
        Me.Label11.TabIndex = 13
        Me.Label11.Text = "是否啟用Office驗證檢查："
        '
        'txtWIN_PASS
        '
        Me.txtWIN_PASS.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.txtWIN_PASS.Enabled = False
        Me.txtWIN_PASS.Location = New System.Drawing.Point(292, 23)
        Me.txtWIN_PASS.Name = "txtWIN_PASS"
        Me.txtWIN_PASS.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtWIN_PASS.Size = New System.Drawing.Size(122, 22)
        Me.txtWIN_PASS.TabIndex = 12
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(278, 26)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(8, 12)
        Me.Label10.TabIndex = 11
        Me.Label10.Text = "/"
        '
        'optEasyTestConnect
        '
        Me.optEasyTestConnect.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.optEasyTestConnect.FormattingEnabled = True
        Me.optEasyTestConnect.Items.AddRange(New Object() {"YES", "NO"})
        Me.optEasyTestConnect.Location = New System.Drawing.Point(150, 91)
        Me.optEasyTestConnect.Name = "optEasyTestConnect"
        Me.optEasyTestConnect.Size = New System.Drawing.Size(122, 20)
        Me.optEasyTestConnect.TabIndex = 9
        '
        'txtANSDIR
        '
        Me.txtANSDIR.Location = New System.Drawing.Point(150, 124)
        Me.txtANSDIR.Name = "txtANSDIR"
        Me.txtANSDIR.Size = New System.Drawing.Size(400, 22)
        Me.txtANSDIR.TabIndex = 10
        '
        'txtZIP_PASS
        '
        Me.txtZIP_PASS.Location = New System.Drawing.Point(150, 59)
        Me.txtZIP_PASS.Name = "txtZIP_PASS"
        Me.txtZIP_PASS.Size = New System.Drawing.Size(122, 22)
        Me.txtZIP_PASS.TabIndex = 8
        '
        'txtWIN_USER
        '
        Me.txtWIN_USER.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.txtWIN_USER.Enabled = False
        Me.txtWIN_USER.Location = New System.Drawing.Point(150, 23)
        Me.txtWIN_USER.Name = "txtWIN_USER"
        Me.txtWIN_USER.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtWIN_USER.Size = New System.Drawing.Size(122, 22)
        Me.txtWIN_USER.TabIndex = 7
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(79, 134)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(65, 12)
        Me.Label9.TabIndex = 6
        Me.Label9.Text = "作答位置："
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(7, 99)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(137, 12)
        Me.Label8.TabIndex = 5
        Me.Label8.Text = "是否啟用簡易測試連線："
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(55, 67)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(89, 12)
        Me.Label7.TabIndex = 4
        Me.Label7.Text = "備份資料密碼："
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(43, 33)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(101, 12)
        Me.Label6.TabIndex = 3
        Me.Label6.Text = "登錄帳號及密碼："
        '
        'TabProject
        '
        Me.TabProject.Controls.Add(Me.TableLayoutPanel3)
        Me.TabProject.Location = New System.Drawing.Point(4, 22)
        Me.TabProject.Name = "TabProject"
        Me.TabProject.Padding = New System.Windows.Forms.Padding(3)
        Me.TabProject.Size = New System.Drawing.Size(611, 428)
        Me.TabProject.TabIndex = 1
        Me.TabProject.Text = "專案組態設定"
        Me.TabProject.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 1
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.GroupBox4, 0, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.Panel1, 0, 1)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 4
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 2.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 86.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 2.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(605, 422)
        Me.TableLayoutPanel3.TabIndex = 0
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Label22)
        Me.GroupBox4.Controls.Add(Me.cboBarcodeCrypt)
        Me.GroupBox4.Controls.Add(Me.cboShow_STD)
        Me.GroupBox4.Controls.Add(Me.cboShow_ANS)
        Me.GroupBox4.Controls.Add(Me.cboFileInformation)
        Me.GroupBox4.Controls.Add(Me.cboReturnCourseForm)
        Me.GroupBox4.Controls.Add(Me.cboSaveReport)
        Me.GroupBox4.Controls.Add(Me.cboScoreByRounding)
        Me.GroupBox4.Controls.Add(Me.cboPrintTranScripts)
        Me.GroupBox4.Controls.Add(Me.Label21)
        Me.GroupBox4.Controls.Add(Me.Label20)
        Me.GroupBox4.Controls.Add(Me.Label19)
        Me.GroupBox4.Controls.Add(Me.Label18)
        Me.GroupBox4.Controls.Add(Me.Label17)
        Me.GroupBox4.Controls.Add(Me.Label16)
        Me.GroupBox4.Controls.Add(Me.Label15)
        Me.GroupBox4.Controls.Add(Me.Label13)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox4.Location = New System.Drawing.Point(3, 53)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(599, 356)
        Me.GroupBox4.TabIndex = 1
        Me.GroupBox4.TabStop = False
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.ForeColor = System.Drawing.Color.Red
        Me.Label22.Location = New System.Drawing.Point(326, 137)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(77, 12)
        Me.Label22.TabIndex = 16
        Me.Label22.Text = "僅適用純學科"
        '
        'cboBarcodeCrypt
        '
        Me.cboBarcodeCrypt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBarcodeCrypt.FormattingEnabled = True
        Me.cboBarcodeCrypt.Items.AddRange(New Object() {"YES", "NO"})
        Me.cboBarcodeCrypt.Location = New System.Drawing.Point(160, 267)
        Me.cboBarcodeCrypt.Name = "cboBarcodeCrypt"
        Me.cboBarcodeCrypt.Size = New System.Drawing.Size(160, 20)
        Me.cboBarcodeCrypt.TabIndex = 15
        '
        'cboShow_STD
        '
        Me.cboShow_STD.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboShow_STD.FormattingEnabled = True
        Me.cboShow_STD.Items.AddRange(New Object() {"ON", "OFF"})
        Me.cboShow_STD.Location = New System.Drawing.Point(203, 234)
        Me.cboShow_STD.Name = "cboShow_STD"
        Me.cboShow_STD.Size = New System.Drawing.Size(117, 20)
        Me.cboShow_STD.TabIndex = 14
        '
        'cboShow_ANS
        '
        Me.cboShow_ANS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboShow_ANS.FormattingEnabled = True
        Me.cboShow_ANS.Items.AddRange(New Object() {"ON", "OFF"})
        Me.cboShow_ANS.Location = New System.Drawing.Point(203, 199)
        Me.cboShow_ANS.Name = "cboShow_ANS"
        Me.cboShow_ANS.Size = New System.Drawing.Size(117, 20)
        Me.cboShow_ANS.TabIndex = 13
        '
        'cboFileInformation
        '
        Me.cboFileInformation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFileInformation.FormattingEnabled = True
        Me.cboFileInformation.Items.AddRange(New Object() {"TRUE", "FALSE"})
        Me.cboFileInformation.Location = New System.Drawing.Point(143, 164)
        Me.cboFileInformation.Name = "cboFileInformation"
        Me.cboFileInformation.Size = New System.Drawing.Size(177, 20)
        Me.cboFileInformation.TabIndex = 12
        '
        'cboReturnCourseForm
        '
        Me.cboReturnCourseForm.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboReturnCourseForm.FormattingEnabled = True
        Me.cboReturnCourseForm.Items.AddRange(New Object() {"YES", "NO"})
        Me.cboReturnCourseForm.Location = New System.Drawing.Point(253, 129)
        Me.cboReturnCourseForm.Name = "cboReturnCourseForm"
        Me.cboReturnCourseForm.Size = New System.Drawing.Size(67, 20)
        Me.cboReturnCourseForm.TabIndex = 11
        '
        'cboSaveReport
        '
        Me.cboSaveReport.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSaveReport.FormattingEnabled = True
        Me.cboSaveReport.Items.AddRange(New Object() {"YES", "NO"})
        Me.cboSaveReport.Location = New System.Drawing.Point(203, 92)
        Me.cboSaveReport.Name = "cboSaveReport"
        Me.cboSaveReport.Size = New System.Drawing.Size(117, 20)
        Me.cboSaveReport.TabIndex = 10
        '
        'cboScoreByRounding
        '
        Me.cboScoreByRounding.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboScoreByRounding.FormattingEnabled = True
        Me.cboScoreByRounding.Items.AddRange(New Object() {"YES", "NO"})
        Me.cboScoreByRounding.Location = New System.Drawing.Point(230, 54)
        Me.cboScoreByRounding.Name = "cboScoreByRounding"
        Me.cboScoreByRounding.Size = New System.Drawing.Size(90, 20)
        Me.cboScoreByRounding.TabIndex = 9
        '
        'cboPrintTranScripts
        '
        Me.cboPrintTranScripts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPrintTranScripts.FormattingEnabled = True
        Me.cboPrintTranScripts.Items.AddRange(New Object() {"0-不列印", "1-僅印成績單", "2-印成績單及簽收單"})
        Me.cboPrintTranScripts.Location = New System.Drawing.Point(131, 21)
        Me.cboPrintTranScripts.Name = "cboPrintTranScripts"
        Me.cboPrintTranScripts.Size = New System.Drawing.Size(189, 20)
        Me.cboPrintTranScripts.TabIndex = 8
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(24, 275)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(130, 12)
        Me.Label21.TabIndex = 7
        Me.Label21.Text = "QRCode是否加密處理："
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(24, 242)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(173, 12)
        Me.Label20.TabIndex = 6
        Me.Label20.Text = "自動評分時是否顯示考生作答："
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(24, 207)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(173, 12)
        Me.Label19.TabIndex = 5
        Me.Label19.Text = "自動評分時是否顯示正確答案："
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(24, 172)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(113, 12)
        Me.Label18.TabIndex = 4
        Me.Label18.Text = "是否啟動防弊程式："
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(24, 137)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(233, 12)
        Me.Label17.TabIndex = 3
        Me.Label17.Text = "是否允許學科測驗結束後再回到測驗畫面："
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(24, 100)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(173, 12)
        Me.Label16.TabIndex = 2
        Me.Label16.Text = "是否將印出的成績單存成檔案："
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(24, 62)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(209, 12)
        Me.Label15.TabIndex = 1
        Me.Label15.Text = "成績總分是否自動四捨五入進位處理："
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(24, 27)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(101, 12)
        Me.Label13.TabIndex = 0
        Me.Label13.Text = "是否列印成績單："
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.cboProject)
        Me.Panel1.Controls.Add(Me.Label14)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 11)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(599, 36)
        Me.Panel1.TabIndex = 0
        '
        'cboProject
        '
        Me.cboProject.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboProject.FormattingEnabled = True
        Me.cboProject.Location = New System.Drawing.Point(131, 7)
        Me.cboProject.Name = "cboProject"
        Me.cboProject.Size = New System.Drawing.Size(125, 20)
        Me.cboProject.TabIndex = 1
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(24, 10)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(101, 12)
        Me.Label14.TabIndex = 0
        Me.Label14.Text = "請選擇專案組態："
        '
        'frmExamConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(625, 497)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.MaximizeBox = False
        Me.Name = "frmExamConfig"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "測驗端組態設定工具"
        Me.TopMost = True
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabGeneral.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.TabProject.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabGeneral As System.Windows.Forms.TabPage
    Friend WithEvents TabProject As System.Windows.Forms.TabPage
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents optInitialize As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtEXAMCENTER As System.Windows.Forms.TextBox
    Friend WithEvents txtSCRcenter As System.Windows.Forms.TextBox
    Friend WithEvents txtDATA As System.Windows.Forms.TextBox
    Friend WithEvents txtTIMESERVER As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents optShowEnvironCheck As System.Windows.Forms.ComboBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents optOfficeActivated As System.Windows.Forms.ComboBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtWIN_PASS As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents optEasyTestConnect As System.Windows.Forms.ComboBox
    Friend WithEvents txtANSDIR As System.Windows.Forms.TextBox
    Friend WithEvents txtZIP_PASS As System.Windows.Forms.TextBox
    Friend WithEvents txtWIN_USER As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cboProject As System.Windows.Forms.ComboBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents cboBarcodeCrypt As System.Windows.Forms.ComboBox
    Friend WithEvents cboShow_STD As System.Windows.Forms.ComboBox
    Friend WithEvents cboShow_ANS As System.Windows.Forms.ComboBox
    Friend WithEvents cboFileInformation As System.Windows.Forms.ComboBox
    Friend WithEvents cboReturnCourseForm As System.Windows.Forms.ComboBox
    Friend WithEvents cboSaveReport As System.Windows.Forms.ComboBox
    Friend WithEvents cboScoreByRounding As System.Windows.Forms.ComboBox
    Friend WithEvents cboPrintTranScripts As System.Windows.Forms.ComboBox

End Class
