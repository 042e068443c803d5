<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLocalChecker
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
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

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Me.GroupBox1 = New System.Windows.Forms.GroupBox()
    Me.ListView1 = New System.Windows.Forms.ListView()
    Me.dvResult = New System.Windows.Forms.DataGridView()
    Me.ItemName = New System.Windows.Forms.DataGridViewTextBoxColumn()
    Me.ItemResult = New System.Windows.Forms.DataGridViewTextBoxColumn()
    Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
    Me.ssStatus = New System.Windows.Forms.StatusStrip()
    Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
    Me.GroupBox1.SuspendLayout()
    CType(Me.dvResult, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.TableLayoutPanel1.SuspendLayout()
    Me.ssStatus.SuspendLayout()
    Me.SuspendLayout()
    '
    'GroupBox1
    '
    Me.GroupBox1.Controls.Add(Me.ListView1)
    Me.GroupBox1.Controls.Add(Me.dvResult)
    Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.GroupBox1.Location = New System.Drawing.Point(3, 13)
    Me.GroupBox1.Name = "GroupBox1"
    Me.GroupBox1.Size = New System.Drawing.Size(799, 414)
    Me.GroupBox1.TabIndex = 0
    Me.GroupBox1.TabStop = False
    Me.GroupBox1.Text = "檢測結果檢視"
    '
    'ListView1
    '
    Me.ListView1.CausesValidation = False
    Me.ListView1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.ListView1.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.ListView1.FullRowSelect = True
    Me.ListView1.GridLines = True
    Me.ListView1.Location = New System.Drawing.Point(3, 18)
    Me.ListView1.Name = "ListView1"
    Me.ListView1.Size = New System.Drawing.Size(793, 393)
    Me.ListView1.TabIndex = 1
    Me.ListView1.UseCompatibleStateImageBehavior = False
    Me.ListView1.View = System.Windows.Forms.View.Details
    '
    'dvResult
    '
    Me.dvResult.AllowUserToAddRows = False
    Me.dvResult.AllowUserToDeleteRows = False
    Me.dvResult.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
    Me.dvResult.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ItemName, Me.ItemResult})
    Me.dvResult.Location = New System.Drawing.Point(9, 336)
    Me.dvResult.Name = "dvResult"
    Me.dvResult.ReadOnly = True
    Me.dvResult.RowHeadersVisible = False
    Me.dvResult.RowTemplate.Height = 24
    Me.dvResult.Size = New System.Drawing.Size(642, 112)
    Me.dvResult.TabIndex = 0
    Me.dvResult.Visible = False
    '
    'ItemName
    '
    Me.ItemName.HeaderText = "檢測項目"
    Me.ItemName.Name = "ItemName"
    Me.ItemName.ReadOnly = True
    Me.ItemName.Width = 150
    '
    'ItemResult
    '
    Me.ItemResult.HeaderText = "檢測結果"
    Me.ItemResult.Name = "ItemResult"
    Me.ItemResult.ReadOnly = True
    Me.ItemResult.Width = 500
    '
    'TableLayoutPanel1
    '
    Me.TableLayoutPanel1.ColumnCount = 1
    Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
    Me.TableLayoutPanel1.Controls.Add(Me.ssStatus, 0, 2)
    Me.TableLayoutPanel1.Controls.Add(Me.GroupBox1, 0, 1)
    Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
    Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
    Me.TableLayoutPanel1.RowCount = 3
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 2.355072!))
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 97.64493!))
    Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
    Me.TableLayoutPanel1.Size = New System.Drawing.Size(805, 453)
    Me.TableLayoutPanel1.TabIndex = 1
    '
    'ssStatus
    '
    Me.ssStatus.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
    Me.ssStatus.Location = New System.Drawing.Point(0, 431)
    Me.ssStatus.Name = "ssStatus"
    Me.ssStatus.Size = New System.Drawing.Size(805, 22)
    Me.ssStatus.TabIndex = 1
    Me.ssStatus.Text = "StatusStrip1"
    '
    'ToolStripStatusLabel1
    '
    Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
    Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(89, 17)
    Me.ToolStripStatusLabel1.Text = "檢測執行時間 : "
    Me.ToolStripStatusLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'frmLocalChecker
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(805, 453)
    Me.Controls.Add(Me.TableLayoutPanel1)
    Me.MaximizeBox = False
    Me.Name = "frmLocalChecker"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "測驗端環境檢查工具"
    Me.TopMost = True
    Me.GroupBox1.ResumeLayout(False)
    CType(Me.dvResult, System.ComponentModel.ISupportInitialize).EndInit()
    Me.TableLayoutPanel1.ResumeLayout(False)
    Me.TableLayoutPanel1.PerformLayout()
    Me.ssStatus.ResumeLayout(False)
    Me.ssStatus.PerformLayout()
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
  Friend WithEvents dvResult As System.Windows.Forms.DataGridView
  Friend WithEvents ItemName As System.Windows.Forms.DataGridViewTextBoxColumn
  Friend WithEvents ItemResult As System.Windows.Forms.DataGridViewTextBoxColumn
  Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents ssStatus As System.Windows.Forms.StatusStrip
  Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
  Friend WithEvents ListView1 As System.Windows.Forms.ListView
End Class
