<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.objStatus = New System.Windows.Forms.StatusStrip()
        Me.objProgressBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.lblMessageStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lstLog = New System.Windows.Forms.ListBox()
        Me.panPostgreSQL = New System.Windows.Forms.Panel()
        Me.txtNpgSQLPort = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.txtNpgSQLDbName = New System.Windows.Forms.TextBox()
        Me.txtNpgSQLPassword = New System.Windows.Forms.TextBox()
        Me.txtNpgSQLUserName = New System.Windows.Forms.TextBox()
        Me.txtNpgSQLHostName = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.cmdPostgreSQLClear = New System.Windows.Forms.Button()
        Me.cmdPostgreSQLOpenDBlist = New System.Windows.Forms.Button()
        Me.cmdPostgreSQLConnect = New System.Windows.Forms.Button()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.cmdOpenFolderPut = New System.Windows.Forms.Button()
        Me.txtFolderPut = New System.Windows.Forms.TextBox()
        Me.panObject = New System.Windows.Forms.Panel()
        Me.chkFolderYMD = New System.Windows.Forms.CheckBox()
        Me.txtScheama = New System.Windows.Forms.TextBox()
        Me.cmdPutFile = New System.Windows.Forms.Button()
        Me.lstObject = New System.Windows.Forms.ListBox()
        Me.cmdDisConnect = New System.Windows.Forms.Button()
        Me.lstDbList = New System.Windows.Forms.ListBox()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.txtFolderDeleteYMD = New System.Windows.Forms.TextBox()
        Me.objToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.objStatus.SuspendLayout()
        Me.panPostgreSQL.SuspendLayout()
        Me.panObject.SuspendLayout()
        Me.SuspendLayout()
        '
        'objStatus
        '
        Me.objStatus.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.objProgressBar, Me.lblMessageStatus})
        Me.objStatus.Location = New System.Drawing.Point(0, 411)
        Me.objStatus.Name = "objStatus"
        Me.objStatus.Size = New System.Drawing.Size(1126, 22)
        Me.objStatus.TabIndex = 0
        Me.objStatus.Text = "StatusStrip1"
        '
        'objProgressBar
        '
        Me.objProgressBar.Name = "objProgressBar"
        Me.objProgressBar.Size = New System.Drawing.Size(100, 16)
        '
        'lblMessageStatus
        '
        Me.lblMessageStatus.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblMessageStatus.ForeColor = System.Drawing.Color.White
        Me.lblMessageStatus.Name = "lblMessageStatus"
        Me.lblMessageStatus.Size = New System.Drawing.Size(12, 17)
        Me.lblMessageStatus.Text = "-"
        '
        'lstLog
        '
        Me.lstLog.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lstLog.FormattingEnabled = True
        Me.lstLog.Location = New System.Drawing.Point(5, 196)
        Me.lstLog.Name = "lstLog"
        Me.lstLog.Size = New System.Drawing.Size(212, 212)
        Me.lstLog.TabIndex = 37
        Me.lstLog.TabStop = False
        '
        'panPostgreSQL
        '
        Me.panPostgreSQL.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.panPostgreSQL.Controls.Add(Me.txtNpgSQLPort)
        Me.panPostgreSQL.Controls.Add(Me.Label19)
        Me.panPostgreSQL.Controls.Add(Me.txtNpgSQLDbName)
        Me.panPostgreSQL.Controls.Add(Me.txtNpgSQLPassword)
        Me.panPostgreSQL.Controls.Add(Me.txtNpgSQLUserName)
        Me.panPostgreSQL.Controls.Add(Me.txtNpgSQLHostName)
        Me.panPostgreSQL.Controls.Add(Me.Label20)
        Me.panPostgreSQL.Controls.Add(Me.Label21)
        Me.panPostgreSQL.Controls.Add(Me.Label22)
        Me.panPostgreSQL.Controls.Add(Me.Label23)
        Me.panPostgreSQL.Controls.Add(Me.Label24)
        Me.panPostgreSQL.Controls.Add(Me.cmdPostgreSQLClear)
        Me.panPostgreSQL.Controls.Add(Me.cmdPostgreSQLOpenDBlist)
        Me.panPostgreSQL.Controls.Add(Me.cmdPostgreSQLConnect)
        Me.panPostgreSQL.Location = New System.Drawing.Point(5, 5)
        Me.panPostgreSQL.Name = "panPostgreSQL"
        Me.panPostgreSQL.Size = New System.Drawing.Size(212, 188)
        Me.panPostgreSQL.TabIndex = 36
        '
        'txtNpgSQLPort
        '
        Me.txtNpgSQLPort.Location = New System.Drawing.Point(75, 53)
        Me.txtNpgSQLPort.MaxLength = 6
        Me.txtNpgSQLPort.Name = "txtNpgSQLPort"
        Me.txtNpgSQLPort.Size = New System.Drawing.Size(68, 20)
        Me.txtNpgSQLPort.TabIndex = 401
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.ForeColor = System.Drawing.Color.Green
        Me.Label19.Location = New System.Drawing.Point(41, 57)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(35, 13)
        Me.Label19.TabIndex = 309
        Me.Label19.Text = "Port"
        '
        'txtNpgSQLDbName
        '
        Me.txtNpgSQLDbName.Location = New System.Drawing.Point(75, 125)
        Me.txtNpgSQLDbName.Name = "txtNpgSQLDbName"
        Me.txtNpgSQLDbName.Size = New System.Drawing.Size(127, 20)
        Me.txtNpgSQLDbName.TabIndex = 404
        '
        'txtNpgSQLPassword
        '
        Me.txtNpgSQLPassword.Location = New System.Drawing.Point(75, 101)
        Me.txtNpgSQLPassword.Name = "txtNpgSQLPassword"
        Me.txtNpgSQLPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtNpgSQLPassword.Size = New System.Drawing.Size(127, 20)
        Me.txtNpgSQLPassword.TabIndex = 403
        '
        'txtNpgSQLUserName
        '
        Me.txtNpgSQLUserName.Location = New System.Drawing.Point(75, 77)
        Me.txtNpgSQLUserName.Name = "txtNpgSQLUserName"
        Me.txtNpgSQLUserName.Size = New System.Drawing.Size(127, 20)
        Me.txtNpgSQLUserName.TabIndex = 402
        '
        'txtNpgSQLHostName
        '
        Me.txtNpgSQLHostName.Location = New System.Drawing.Point(75, 29)
        Me.txtNpgSQLHostName.Name = "txtNpgSQLHostName"
        Me.txtNpgSQLHostName.Size = New System.Drawing.Size(127, 20)
        Me.txtNpgSQLHostName.TabIndex = 400
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.ForeColor = System.Drawing.Color.Green
        Me.Label20.Location = New System.Drawing.Point(16, 129)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(56, 13)
        Me.Label20.TabIndex = 308
        Me.Label20.Text = "DB Name"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.ForeColor = System.Drawing.Color.Green
        Me.Label21.Location = New System.Drawing.Point(14, 105)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(63, 13)
        Me.Label21.TabIndex = 307
        Me.Label21.Text = "Password"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.ForeColor = System.Drawing.Color.Green
        Me.Label22.Location = New System.Drawing.Point(6, 81)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(70, 13)
        Me.Label22.TabIndex = 306
        Me.Label22.Text = "User name"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.ForeColor = System.Drawing.Color.Green
        Me.Label23.Location = New System.Drawing.Point(6, 32)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(70, 13)
        Me.Label23.TabIndex = 305
        Me.Label23.Text = "Host name"
        '
        'Label24
        '
        Me.Label24.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label24.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label24.Location = New System.Drawing.Point(3, 3)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(202, 23)
        Me.Label24.TabIndex = 108
        Me.Label24.Text = "PostgreSQL"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdPostgreSQLClear
        '
        Me.cmdPostgreSQLClear.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdPostgreSQLClear.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdPostgreSQLClear.Location = New System.Drawing.Point(149, 153)
        Me.cmdPostgreSQLClear.Name = "cmdPostgreSQLClear"
        Me.cmdPostgreSQLClear.Size = New System.Drawing.Size(53, 28)
        Me.cmdPostgreSQLClear.TabIndex = 105
        Me.cmdPostgreSQLClear.TabStop = False
        Me.cmdPostgreSQLClear.Text = "クリア"
        Me.cmdPostgreSQLClear.UseVisualStyleBackColor = False
        '
        'cmdPostgreSQLOpenDBlist
        '
        Me.cmdPostgreSQLOpenDBlist.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdPostgreSQLOpenDBlist.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdPostgreSQLOpenDBlist.Location = New System.Drawing.Point(5, 155)
        Me.cmdPostgreSQLOpenDBlist.Name = "cmdPostgreSQLOpenDBlist"
        Me.cmdPostgreSQLOpenDBlist.Size = New System.Drawing.Size(29, 23)
        Me.cmdPostgreSQLOpenDBlist.TabIndex = 12
        Me.cmdPostgreSQLOpenDBlist.TabStop = False
        Me.cmdPostgreSQLOpenDBlist.Text = "▼"
        Me.cmdPostgreSQLOpenDBlist.UseVisualStyleBackColor = False
        '
        'cmdPostgreSQLConnect
        '
        Me.cmdPostgreSQLConnect.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPostgreSQLConnect.Location = New System.Drawing.Point(75, 153)
        Me.cmdPostgreSQLConnect.Name = "cmdPostgreSQLConnect"
        Me.cmdPostgreSQLConnect.Size = New System.Drawing.Size(68, 28)
        Me.cmdPostgreSQLConnect.TabIndex = 3
        Me.cmdPostgreSQLConnect.TabStop = False
        Me.cmdPostgreSQLConnect.Text = "接続"
        Me.cmdPostgreSQLConnect.UseVisualStyleBackColor = False
        '
        'lblMessage
        '
        Me.lblMessage.BackColor = System.Drawing.Color.Yellow
        Me.lblMessage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMessage.Location = New System.Drawing.Point(647, 47)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(321, 30)
        Me.lblMessage.TabIndex = 38
        Me.lblMessage.Text = "-"
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdOpenFolderPut
        '
        Me.cmdOpenFolderPut.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOpenFolderPut.Location = New System.Drawing.Point(317, 321)
        Me.cmdOpenFolderPut.Name = "cmdOpenFolderPut"
        Me.cmdOpenFolderPut.Size = New System.Drawing.Size(43, 26)
        Me.cmdOpenFolderPut.TabIndex = 426
        Me.cmdOpenFolderPut.TabStop = False
        Me.cmdOpenFolderPut.Text = "開く"
        Me.cmdOpenFolderPut.UseVisualStyleBackColor = False
        '
        'txtFolderPut
        '
        Me.txtFolderPut.BackColor = System.Drawing.Color.Navy
        Me.txtFolderPut.ForeColor = System.Drawing.Color.White
        Me.txtFolderPut.Location = New System.Drawing.Point(1, 320)
        Me.txtFolderPut.Multiline = True
        Me.txtFolderPut.Name = "txtFolderPut"
        Me.txtFolderPut.ReadOnly = True
        Me.txtFolderPut.Size = New System.Drawing.Size(313, 46)
        Me.txtFolderPut.TabIndex = 425
        Me.txtFolderPut.TabStop = False
        '
        'panObject
        '
        Me.panObject.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.panObject.Controls.Add(Me.chkFolderYMD)
        Me.panObject.Controls.Add(Me.txtScheama)
        Me.panObject.Controls.Add(Me.cmdPutFile)
        Me.panObject.Controls.Add(Me.lstObject)
        Me.panObject.Controls.Add(Me.cmdDisConnect)
        Me.panObject.Controls.Add(Me.txtFolderPut)
        Me.panObject.Controls.Add(Me.cmdOpenFolderPut)
        Me.panObject.Location = New System.Drawing.Point(223, 36)
        Me.panObject.Name = "panObject"
        Me.panObject.Size = New System.Drawing.Size(367, 372)
        Me.panObject.TabIndex = 427
        '
        'chkFolderYMD
        '
        Me.chkFolderYMD.AutoSize = True
        Me.chkFolderYMD.Location = New System.Drawing.Point(13, 36)
        Me.chkFolderYMD.Name = "chkFolderYMD"
        Me.chkFolderYMD.Size = New System.Drawing.Size(194, 17)
        Me.chkFolderYMD.TabIndex = 432
        Me.chkFolderYMD.Text = "日付毎のフォルダーに出力"
        Me.chkFolderYMD.UseVisualStyleBackColor = True
        '
        'txtScheama
        '
        Me.txtScheama.Location = New System.Drawing.Point(127, 8)
        Me.txtScheama.Name = "txtScheama"
        Me.txtScheama.Size = New System.Drawing.Size(127, 20)
        Me.txtScheama.TabIndex = 431
        Me.txtScheama.TabStop = False
        Me.txtScheama.Text = "public"
        '
        'cmdPutFile
        '
        Me.cmdPutFile.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdPutFile.Location = New System.Drawing.Point(3, 5)
        Me.cmdPutFile.Name = "cmdPutFile"
        Me.cmdPutFile.Size = New System.Drawing.Size(118, 25)
        Me.cmdPutFile.TabIndex = 430
        Me.cmdPutFile.Text = "ファイル出力"
        Me.cmdPutFile.UseVisualStyleBackColor = False
        '
        'lstObject
        '
        Me.lstObject.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lstObject.FormattingEnabled = True
        Me.lstObject.Location = New System.Drawing.Point(3, 57)
        Me.lstObject.Name = "lstObject"
        Me.lstObject.Size = New System.Drawing.Size(357, 264)
        Me.lstObject.TabIndex = 428
        Me.lstObject.TabStop = False
        '
        'cmdDisConnect
        '
        Me.cmdDisConnect.BackColor = System.Drawing.Color.Silver
        Me.cmdDisConnect.Location = New System.Drawing.Point(282, 3)
        Me.cmdDisConnect.Name = "cmdDisConnect"
        Me.cmdDisConnect.Size = New System.Drawing.Size(78, 29)
        Me.cmdDisConnect.TabIndex = 427
        Me.cmdDisConnect.TabStop = False
        Me.cmdDisConnect.Text = "接続解除"
        Me.cmdDisConnect.UseVisualStyleBackColor = False
        '
        'lstDbList
        '
        Me.lstDbList.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lstDbList.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lstDbList.FormattingEnabled = True
        Me.lstDbList.Location = New System.Drawing.Point(647, 226)
        Me.lstDbList.Name = "lstDbList"
        Me.lstDbList.Size = New System.Drawing.Size(497, 121)
        Me.lstDbList.TabIndex = 428
        Me.lstDbList.TabStop = False
        Me.objToolTip.SetToolTip(Me.lstDbList, "HostName : dbName : UserName")
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.Color.Silver
        Me.cmdClose.Location = New System.Drawing.Point(507, 4)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(78, 29)
        Me.cmdClose.TabIndex = 429
        Me.cmdClose.TabStop = False
        Me.cmdClose.Text = "閉じる"
        Me.cmdClose.UseVisualStyleBackColor = False
        '
        'txtFolderDeleteYMD
        '
        Me.txtFolderDeleteYMD.BackColor = System.Drawing.Color.Red
        Me.txtFolderDeleteYMD.ForeColor = System.Drawing.Color.White
        Me.txtFolderDeleteYMD.Location = New System.Drawing.Point(647, 95)
        Me.txtFolderDeleteYMD.Name = "txtFolderDeleteYMD"
        Me.txtFolderDeleteYMD.Size = New System.Drawing.Size(164, 20)
        Me.txtFolderDeleteYMD.TabIndex = 430
        Me.txtFolderDeleteYMD.TabStop = False
        Me.txtFolderDeleteYMD.Visible = False
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(1126, 433)
        Me.Controls.Add(Me.txtFolderDeleteYMD)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.lstDbList)
        Me.Controls.Add(Me.panObject)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.lstLog)
        Me.Controls.Add(Me.panPostgreSQL)
        Me.Controls.Add(Me.objStatus)
        Me.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.Text = "aldafenPostgreSQL Export Object"
        Me.objStatus.ResumeLayout(False)
        Me.objStatus.PerformLayout()
        Me.panPostgreSQL.ResumeLayout(False)
        Me.panPostgreSQL.PerformLayout()
        Me.panObject.ResumeLayout(False)
        Me.panObject.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents objStatus As StatusStrip
    Friend WithEvents objProgressBar As ToolStripProgressBar
    Friend WithEvents lblMessageStatus As ToolStripStatusLabel
    Friend WithEvents lstLog As ListBox
    Friend WithEvents panPostgreSQL As Panel
    Friend WithEvents txtNpgSQLPort As TextBox
    Friend WithEvents Label19 As Label
    Friend WithEvents txtNpgSQLDbName As TextBox
    Friend WithEvents txtNpgSQLPassword As TextBox
    Friend WithEvents txtNpgSQLUserName As TextBox
    Friend WithEvents txtNpgSQLHostName As TextBox
    Friend WithEvents Label20 As Label
    Friend WithEvents Label21 As Label
    Friend WithEvents Label22 As Label
    Friend WithEvents Label23 As Label
    Friend WithEvents Label24 As Label
    Friend WithEvents cmdPostgreSQLClear As Button
    Friend WithEvents cmdPostgreSQLOpenDBlist As Button
    Friend WithEvents cmdPostgreSQLConnect As Button
    Friend WithEvents lblMessage As Label
    Friend WithEvents cmdOpenFolderPut As Button
    Friend WithEvents txtFolderPut As TextBox
    Friend WithEvents panObject As Panel
    Friend WithEvents lstDbList As ListBox
    Friend WithEvents cmdDisConnect As Button
    Friend WithEvents lstObject As ListBox
    Friend WithEvents cmdPutFile As Button
    Friend WithEvents cmdClose As Button
    Friend WithEvents txtScheama As TextBox
    Friend WithEvents chkFolderYMD As CheckBox
    Friend WithEvents txtFolderDeleteYMD As TextBox
    Friend WithEvents objToolTip As ToolTip
End Class
