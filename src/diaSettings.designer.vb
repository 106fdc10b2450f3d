<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class diaSettings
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(diaSettings))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.gbxAPI = New System.Windows.Forms.GroupBox()
        Me.rbtnProd = New System.Windows.Forms.RadioButton()
        Me.rbtnNonProd = New System.Windows.Forms.RadioButton()
        Me.lblUser = New System.Windows.Forms.Label()
        Me.txtUsername = New System.Windows.Forms.TextBox()
        Me.lblPass = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.btnLogin = New System.Windows.Forms.Button()
        Me.lblTokenStatus = New System.Windows.Forms.Label()
        Me.gbxGame = New System.Windows.Forms.GroupBox()
        Me.lblLeague = New System.Windows.Forms.Label()
        Me.cboLeagues = New System.Windows.Forms.ComboBox()
        Me.btnLoadLeagues = New System.Windows.Forms.Button()
        Me.lblFrom = New System.Windows.Forms.Label()
        Me.dtpFrom = New System.Windows.Forms.DateTimePicker()
        Me.lblTo = New System.Windows.Forms.Label()
        Me.dtpTo = New System.Windows.Forms.DateTimePicker()
        Me.btnLoadGames = New System.Windows.Forms.Button()
        Me.lstGames = New System.Windows.Forms.ListBox()
        Me.lblGameId = New System.Windows.Forms.Label()
        Me.txtGameId = New System.Windows.Forms.TextBox()
        Me.lblGameHint = New System.Windows.Forms.Label()
        Me.gbxPolling = New System.Windows.Forms.GroupBox()
        Me.lblPoll = New System.Windows.Forms.Label()
        Me.nudPollInterval = New System.Windows.Forms.NumericUpDown()
        Me.lblExport = New System.Windows.Forms.Label()
        Me.txtExportFolder = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.gbxAPI.SuspendLayout()
        Me.gbxGame.SuspendLayout()
        Me.gbxPolling.SuspendLayout()
        CType(Me.nudPollInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(562, 566)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 3
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'gbxAPI
        '
        Me.gbxAPI.Controls.Add(Me.rbtnProd)
        Me.gbxAPI.Controls.Add(Me.rbtnNonProd)
        Me.gbxAPI.Controls.Add(Me.lblUser)
        Me.gbxAPI.Controls.Add(Me.txtUsername)
        Me.gbxAPI.Controls.Add(Me.lblPass)
        Me.gbxAPI.Controls.Add(Me.txtPassword)
        Me.gbxAPI.Controls.Add(Me.btnLogin)
        Me.gbxAPI.Controls.Add(Me.lblTokenStatus)
        Me.gbxAPI.ForeColor = System.Drawing.Color.White
        Me.gbxAPI.Location = New System.Drawing.Point(12, 12)
        Me.gbxAPI.Name = "gbxAPI"
        Me.gbxAPI.Size = New System.Drawing.Size(696, 112)
        Me.gbxAPI.TabIndex = 0
        Me.gbxAPI.TabStop = False
        Me.gbxAPI.Text = "Oasis REST API"
        '
        'rbtnProd
        '
        Me.rbtnProd.AutoSize = True
        Me.rbtnProd.Checked = True
        Me.rbtnProd.Location = New System.Drawing.Point(12, 22)
        Me.rbtnProd.Name = "rbtnProd"
        Me.rbtnProd.Size = New System.Drawing.Size(143, 17)
        Me.rbtnProd.TabIndex = 0
        Me.rbtnProd.TabStop = True
        Me.rbtnProd.Text = "Production (api.meltania.com)"
        Me.rbtnProd.UseVisualStyleBackColor = True
        '
        'rbtnNonProd
        '
        Me.rbtnNonProd.AutoSize = True
        Me.rbtnNonProd.Location = New System.Drawing.Point(250, 22)
        Me.rbtnNonProd.Name = "rbtnNonProd"
        Me.rbtnNonProd.Size = New System.Drawing.Size(187, 17)
        Me.rbtnNonProd.TabIndex = 1
        Me.rbtnNonProd.Text = "Non-Production (api-dev.meltania.com)"
        Me.rbtnNonProd.UseVisualStyleBackColor = True
        '
        'lblUser
        '
        Me.lblUser.AutoSize = True
        Me.lblUser.Location = New System.Drawing.Point(12, 52)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.Size = New System.Drawing.Size(58, 13)
        Me.lblUser.TabIndex = 2
        Me.lblUser.Text = "Username:"
        '
        'txtUsername
        '
        Me.txtUsername.ForeColor = System.Drawing.Color.Black
        Me.txtUsername.Location = New System.Drawing.Point(90, 49)
        Me.txtUsername.Name = "txtUsername"
        Me.txtUsername.Size = New System.Drawing.Size(300, 20)
        Me.txtUsername.TabIndex = 3
        '
        'lblPass
        '
        Me.lblPass.AutoSize = True
        Me.lblPass.Location = New System.Drawing.Point(400, 52)
        Me.lblPass.Name = "lblPass"
        Me.lblPass.Size = New System.Drawing.Size(56, 13)
        Me.lblPass.TabIndex = 4
        Me.lblPass.Text = "Password:"
        '
        'txtPassword
        '
        Me.txtPassword.ForeColor = System.Drawing.Color.Black
        Me.txtPassword.Location = New System.Drawing.Point(470, 49)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(210, 20)
        Me.txtPassword.TabIndex = 5
        '
        'btnLogin
        '
        Me.btnLogin.ForeColor = System.Drawing.Color.Black
        Me.btnLogin.Location = New System.Drawing.Point(12, 78)
        Me.btnLogin.Name = "btnLogin"
        Me.btnLogin.Size = New System.Drawing.Size(150, 24)
        Me.btnLogin.TabIndex = 6
        Me.btnLogin.Text = "Login / Get Token"
        Me.btnLogin.UseVisualStyleBackColor = True
        '
        'lblTokenStatus
        '
        Me.lblTokenStatus.Location = New System.Drawing.Point(170, 83)
        Me.lblTokenStatus.Name = "lblTokenStatus"
        Me.lblTokenStatus.Size = New System.Drawing.Size(510, 18)
        Me.lblTokenStatus.TabIndex = 7
        Me.lblTokenStatus.Text = "No token"
        '
        'gbxGame
        '
        Me.gbxGame.Controls.Add(Me.lblLeague)
        Me.gbxGame.Controls.Add(Me.cboLeagues)
        Me.gbxGame.Controls.Add(Me.btnLoadLeagues)
        Me.gbxGame.Controls.Add(Me.lblFrom)
        Me.gbxGame.Controls.Add(Me.dtpFrom)
        Me.gbxGame.Controls.Add(Me.lblTo)
        Me.gbxGame.Controls.Add(Me.dtpTo)
        Me.gbxGame.Controls.Add(Me.btnLoadGames)
        Me.gbxGame.Controls.Add(Me.lstGames)
        Me.gbxGame.Controls.Add(Me.lblGameId)
        Me.gbxGame.Controls.Add(Me.txtGameId)
        Me.gbxGame.Controls.Add(Me.lblGameHint)
        Me.gbxGame.ForeColor = System.Drawing.Color.White
        Me.gbxGame.Location = New System.Drawing.Point(12, 132)
        Me.gbxGame.Name = "gbxGame"
        Me.gbxGame.Size = New System.Drawing.Size(696, 332)
        Me.gbxGame.TabIndex = 1
        Me.gbxGame.TabStop = False
        Me.gbxGame.Text = "League / Game"
        '
        'lblLeague
        '
        Me.lblLeague.AutoSize = True
        Me.lblLeague.Location = New System.Drawing.Point(12, 25)
        Me.lblLeague.Name = "lblLeague"
        Me.lblLeague.Size = New System.Drawing.Size(46, 13)
        Me.lblLeague.TabIndex = 0
        Me.lblLeague.Text = "League:"
        '
        'cboLeagues
        '
        Me.cboLeagues.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLeagues.FormattingEnabled = True
        Me.cboLeagues.Location = New System.Drawing.Point(90, 22)
        Me.cboLeagues.Name = "cboLeagues"
        Me.cboLeagues.Size = New System.Drawing.Size(400, 21)
        Me.cboLeagues.TabIndex = 1
        '
        'btnLoadLeagues
        '
        Me.btnLoadLeagues.ForeColor = System.Drawing.Color.Black
        Me.btnLoadLeagues.Location = New System.Drawing.Point(500, 20)
        Me.btnLoadLeagues.Name = "btnLoadLeagues"
        Me.btnLoadLeagues.Size = New System.Drawing.Size(180, 24)
        Me.btnLoadLeagues.TabIndex = 2
        Me.btnLoadLeagues.Text = "Load Leagues"
        Me.btnLoadLeagues.UseVisualStyleBackColor = True
        '
        'lblFrom
        '
        Me.lblFrom.AutoSize = True
        Me.lblFrom.Location = New System.Drawing.Point(12, 57)
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.Size = New System.Drawing.Size(33, 13)
        Me.lblFrom.TabIndex = 3
        Me.lblFrom.Text = "From:"
        '
        'dtpFrom
        '
        Me.dtpFrom.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFrom.Location = New System.Drawing.Point(90, 53)
        Me.dtpFrom.Name = "dtpFrom"
        Me.dtpFrom.Size = New System.Drawing.Size(130, 20)
        Me.dtpFrom.TabIndex = 4
        '
        'lblTo
        '
        Me.lblTo.AutoSize = True
        Me.lblTo.Location = New System.Drawing.Point(230, 57)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(23, 13)
        Me.lblTo.TabIndex = 5
        Me.lblTo.Text = "To:"
        '
        'dtpTo
        '
        Me.dtpTo.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpTo.Location = New System.Drawing.Point(260, 53)
        Me.dtpTo.Name = "dtpTo"
        Me.dtpTo.Size = New System.Drawing.Size(130, 20)
        Me.dtpTo.TabIndex = 6
        '
        'btnLoadGames
        '
        Me.btnLoadGames.ForeColor = System.Drawing.Color.Black
        Me.btnLoadGames.Location = New System.Drawing.Point(500, 51)
        Me.btnLoadGames.Name = "btnLoadGames"
        Me.btnLoadGames.Size = New System.Drawing.Size(180, 24)
        Me.btnLoadGames.TabIndex = 7
        Me.btnLoadGames.Text = "Load Games"
        Me.btnLoadGames.UseVisualStyleBackColor = True
        '
        'lstGames
        '
        Me.lstGames.FormattingEnabled = True
        Me.lstGames.HorizontalScrollbar = True
        Me.lstGames.Location = New System.Drawing.Point(12, 84)
        Me.lstGames.Name = "lstGames"
        Me.lstGames.Size = New System.Drawing.Size(668, 199)
        Me.lstGames.TabIndex = 8
        '
        'lblGameId
        '
        Me.lblGameId.AutoSize = True
        Me.lblGameId.Location = New System.Drawing.Point(12, 298)
        Me.lblGameId.Name = "lblGameId"
        Me.lblGameId.Size = New System.Drawing.Size(52, 13)
        Me.lblGameId.TabIndex = 9
        Me.lblGameId.Text = "Game ID:"
        '
        'txtGameId
        '
        Me.txtGameId.Location = New System.Drawing.Point(90, 295)
        Me.txtGameId.Name = "txtGameId"
        Me.txtGameId.Size = New System.Drawing.Size(200, 20)
        Me.txtGameId.TabIndex = 10
        '
        'lblGameHint
        '
        Me.lblGameHint.AutoSize = True
        Me.lblGameHint.ForeColor = System.Drawing.Color.Black
        Me.lblGameHint.Location = New System.Drawing.Point(300, 298)
        Me.lblGameHint.Name = "lblGameHint"
        Me.lblGameHint.Size = New System.Drawing.Size(257, 13)
        Me.lblGameHint.TabIndex = 11
        Me.lblGameHint.Text = "(select a game above, or type the Game ID manually)"
        '
        'gbxPolling
        '
        Me.gbxPolling.Controls.Add(Me.lblPoll)
        Me.gbxPolling.Controls.Add(Me.nudPollInterval)
        Me.gbxPolling.Controls.Add(Me.lblExport)
        Me.gbxPolling.Controls.Add(Me.txtExportFolder)
        Me.gbxPolling.ForeColor = System.Drawing.Color.White
        Me.gbxPolling.Location = New System.Drawing.Point(12, 472)
        Me.gbxPolling.Name = "gbxPolling"
        Me.gbxPolling.Size = New System.Drawing.Size(696, 84)
        Me.gbxPolling.TabIndex = 2
        Me.gbxPolling.TabStop = False
        Me.gbxPolling.Text = "Polling / Export"
        '
        'lblPoll
        '
        Me.lblPoll.AutoSize = True
        Me.lblPoll.Location = New System.Drawing.Point(12, 25)
        Me.lblPoll.Name = "lblPoll"
        Me.lblPoll.Size = New System.Drawing.Size(70, 13)
        Me.lblPoll.TabIndex = 0
        Me.lblPoll.Text = "Poll every (s):"
        '
        'nudPollInterval
        '
        Me.nudPollInterval.Location = New System.Drawing.Point(110, 22)
        Me.nudPollInterval.Maximum = New Decimal(New Integer() {3600, 0, 0, 0})
        Me.nudPollInterval.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudPollInterval.Name = "nudPollInterval"
        Me.nudPollInterval.Size = New System.Drawing.Size(60, 20)
        Me.nudPollInterval.TabIndex = 1
        Me.nudPollInterval.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'lblExport
        '
        Me.lblExport.AutoSize = True
        Me.lblExport.Location = New System.Drawing.Point(12, 53)
        Me.lblExport.Name = "lblExport"
        Me.lblExport.Size = New System.Drawing.Size(72, 13)
        Me.lblExport.TabIndex = 2
        Me.lblExport.Text = "Export Folder:"
        '
        'txtExportFolder
        '
        Me.txtExportFolder.Location = New System.Drawing.Point(110, 50)
        Me.txtExportFolder.Name = "txtExportFolder"
        Me.txtExportFolder.Size = New System.Drawing.Size(570, 20)
        Me.txtExportFolder.TabIndex = 3
        '
        'diaSettings
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(720, 607)
        Me.Controls.Add(Me.gbxPolling)
        Me.Controls.Add(Me.gbxGame)
        Me.Controls.Add(Me.gbxAPI)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "diaSettings"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "MELTANIA Oasis - Settings"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.gbxAPI.ResumeLayout(False)
        Me.gbxAPI.PerformLayout()
        Me.gbxGame.ResumeLayout(False)
        Me.gbxGame.PerformLayout()
        Me.gbxPolling.ResumeLayout(False)
        Me.gbxPolling.PerformLayout()
        CType(Me.nudPollInterval, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents gbxAPI As System.Windows.Forms.GroupBox
    Friend WithEvents rbtnProd As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnNonProd As System.Windows.Forms.RadioButton
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents txtUsername As System.Windows.Forms.TextBox
    Friend WithEvents lblPass As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents btnLogin As System.Windows.Forms.Button
    Friend WithEvents lblTokenStatus As System.Windows.Forms.Label
    Friend WithEvents gbxGame As System.Windows.Forms.GroupBox
    Friend WithEvents lblLeague As System.Windows.Forms.Label
    Friend WithEvents cboLeagues As System.Windows.Forms.ComboBox
    Friend WithEvents btnLoadLeagues As System.Windows.Forms.Button
    Friend WithEvents lblFrom As System.Windows.Forms.Label
    Friend WithEvents dtpFrom As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblTo As System.Windows.Forms.Label
    Friend WithEvents dtpTo As System.Windows.Forms.DateTimePicker
    Friend WithEvents btnLoadGames As System.Windows.Forms.Button
    Friend WithEvents lstGames As System.Windows.Forms.ListBox
    Friend WithEvents lblGameId As System.Windows.Forms.Label
    Friend WithEvents txtGameId As System.Windows.Forms.TextBox
    Friend WithEvents lblGameHint As System.Windows.Forms.Label
    Friend WithEvents gbxPolling As System.Windows.Forms.GroupBox
    Friend WithEvents lblPoll As System.Windows.Forms.Label
    Friend WithEvents nudPollInterval As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblExport As System.Windows.Forms.Label
    Friend WithEvents txtExportFolder As System.Windows.Forms.TextBox

End Class
