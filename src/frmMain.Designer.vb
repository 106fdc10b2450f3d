<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.btnSettings = New System.Windows.Forms.Button()
        Me.lblSelectedGameInfo = New System.Windows.Forms.Label()
        Me.lblEnvInfo = New System.Windows.Forms.Label()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.lstLogs = New System.Windows.Forms.ListBox()
        Me.btnClear = New System.Windows.Forms.Button()
        Me.gbxOptions = New System.Windows.Forms.GroupBox()
        Me.chkSetOnCourt = New System.Windows.Forms.CheckBox()
        Me.chkSaveLocalCopy = New System.Windows.Forms.CheckBox()
        Me.btnManualLoadTest = New System.Windows.Forms.Button()
        Me.tmrPolling = New System.Windows.Forms.Timer(Me.components)
        Me.ofdOpenJSONSample = New System.Windows.Forms.OpenFileDialog()
        Me.niTray = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.cmsTray = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiTrayOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiTraySep = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiTrayExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.gbxOptions.SuspendLayout()
        Me.cmsTray.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnSettings
        '
        Me.btnSettings.Location = New System.Drawing.Point(12, 12)
        Me.btnSettings.Name = "btnSettings"
        Me.btnSettings.Size = New System.Drawing.Size(616, 28)
        Me.btnSettings.TabIndex = 0
        Me.btnSettings.Text = "Settings / Select Game..."
        Me.btnSettings.UseVisualStyleBackColor = True
        '
        'lblSelectedGameInfo
        '
        Me.lblSelectedGameInfo.ForeColor = System.Drawing.Color.White
        Me.lblSelectedGameInfo.Location = New System.Drawing.Point(12, 46)
        Me.lblSelectedGameInfo.Name = "lblSelectedGameInfo"
        Me.lblSelectedGameInfo.Size = New System.Drawing.Size(616, 18)
        Me.lblSelectedGameInfo.TabIndex = 1
        Me.lblSelectedGameInfo.Text = "Selected Game ID: NOT SET"
        Me.lblSelectedGameInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblEnvInfo
        '
        Me.lblEnvInfo.ForeColor = System.Drawing.Color.Silver
        Me.lblEnvInfo.Location = New System.Drawing.Point(12, 66)
        Me.lblEnvInfo.Name = "lblEnvInfo"
        Me.lblEnvInfo.Size = New System.Drawing.Size(616, 18)
        Me.lblEnvInfo.TabIndex = 2
        Me.lblEnvInfo.Text = "..."
        Me.lblEnvInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btnStart
        '
        Me.btnStart.Enabled = False
        Me.btnStart.Location = New System.Drawing.Point(12, 90)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(616, 28)
        Me.btnStart.TabIndex = 3
        Me.btnStart.Text = "Start / Stop Polling..."
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'lstLogs
        '
        Me.lstLogs.BackColor = System.Drawing.Color.Black
        Me.lstLogs.ForeColor = System.Drawing.Color.White
        Me.lstLogs.FormattingEnabled = True
        Me.lstLogs.HorizontalScrollbar = True
        Me.lstLogs.ItemHeight = 15
        Me.lstLogs.Location = New System.Drawing.Point(12, 126)
        Me.lstLogs.Name = "lstLogs"
        Me.lstLogs.Size = New System.Drawing.Size(616, 304)
        Me.lstLogs.TabIndex = 4
        '
        'btnClear
        '
        Me.btnClear.Location = New System.Drawing.Point(12, 438)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(616, 23)
        Me.btnClear.TabIndex = 5
        Me.btnClear.Text = "Clear Log"
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'gbxOptions
        '
        Me.gbxOptions.Controls.Add(Me.chkSetOnCourt)
        Me.gbxOptions.Controls.Add(Me.chkSaveLocalCopy)
        Me.gbxOptions.Controls.Add(Me.btnManualLoadTest)
        Me.gbxOptions.ForeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.gbxOptions.Location = New System.Drawing.Point(12, 468)
        Me.gbxOptions.Name = "gbxOptions"
        Me.gbxOptions.Size = New System.Drawing.Size(616, 74)
        Me.gbxOptions.TabIndex = 6
        Me.gbxOptions.TabStop = False
        Me.gbxOptions.Text = "Options (Debugging)"
        '
        'chkSetOnCourt
        '
        Me.chkSetOnCourt.AutoSize = True
        Me.chkSetOnCourt.Location = New System.Drawing.Point(12, 22)
        Me.chkSetOnCourt.Name = "chkSetOnCourt"
        Me.chkSetOnCourt.Size = New System.Drawing.Size(133, 19)
        Me.chkSetOnCourt.TabIndex = 0
        Me.chkSetOnCourt.Text = "Force onCourt TRUE"
        Me.chkSetOnCourt.UseVisualStyleBackColor = True
        '
        'chkSaveLocalCopy
        '
        Me.chkSaveLocalCopy.AutoSize = True
        Me.chkSaveLocalCopy.Location = New System.Drawing.Point(12, 45)
        Me.chkSaveLocalCopy.Name = "chkSaveLocalCopy"
        Me.chkSaveLocalCopy.Size = New System.Drawing.Size(155, 19)
        Me.chkSaveLocalCopy.TabIndex = 1
        Me.chkSaveLocalCopy.Text = "Save local copy of JSON"
        Me.chkSaveLocalCopy.UseVisualStyleBackColor = True
        '
        'btnManualLoadTest
        '
        Me.btnManualLoadTest.ForeColor = System.Drawing.Color.Black
        Me.btnManualLoadTest.Location = New System.Drawing.Point(400, 26)
        Me.btnManualLoadTest.Name = "btnManualLoadTest"
        Me.btnManualLoadTest.Size = New System.Drawing.Size(200, 28)
        Me.btnManualLoadTest.TabIndex = 2
        Me.btnManualLoadTest.Text = "Manual File Test (JSON)"
        Me.btnManualLoadTest.UseVisualStyleBackColor = True
        '
        'tmrPolling
        '
        Me.tmrPolling.Interval = 5000
        '
        'ofdOpenJSONSample
        '
        Me.ofdOpenJSONSample.Filter = "JSON files|*.json|All files|*.*"
        Me.ofdOpenJSONSample.Title = "Open BoxScore JSON sample"
        '
        'niTray
        '
        Me.niTray.ContextMenuStrip = Me.cmsTray
        Me.niTray.Text = "MELTANIA Oasis Interface"
        Me.niTray.Visible = True
        '
        'cmsTray
        '
        Me.cmsTray.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiTrayOpen, Me.tsmiTraySep, Me.tsmiTrayExit})
        Me.cmsTray.Name = "cmsTray"
        Me.cmsTray.Size = New System.Drawing.Size(105, 54)
        '
        'tsmiTrayOpen
        '
        Me.tsmiTrayOpen.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.tsmiTrayOpen.Name = "tsmiTrayOpen"
        Me.tsmiTrayOpen.Size = New System.Drawing.Size(104, 22)
        Me.tsmiTrayOpen.Text = "Open"
        '
        'tsmiTraySep
        '
        Me.tsmiTraySep.Name = "tsmiTraySep"
        Me.tsmiTraySep.Size = New System.Drawing.Size(101, 6)
        '
        'tsmiTrayExit
        '
        Me.tsmiTrayExit.Name = "tsmiTrayExit"
        Me.tsmiTrayExit.Size = New System.Drawing.Size(104, 22)
        Me.tsmiTrayExit.Text = "Exit"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(640, 554)
        Me.Controls.Add(Me.gbxOptions)
        Me.Controls.Add(Me.btnClear)
        Me.Controls.Add(Me.lstLogs)
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.lblEnvInfo)
        Me.Controls.Add(Me.lblSelectedGameInfo)
        Me.Controls.Add(Me.btnSettings)
        Me.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "MELTANIA Oasis REST Interface"
        Me.gbxOptions.ResumeLayout(False)
        Me.gbxOptions.PerformLayout()
        Me.cmsTray.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnSettings As System.Windows.Forms.Button
    Friend WithEvents lblSelectedGameInfo As System.Windows.Forms.Label
    Friend WithEvents lblEnvInfo As System.Windows.Forms.Label
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents lstLogs As System.Windows.Forms.ListBox
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents gbxOptions As System.Windows.Forms.GroupBox
    Friend WithEvents chkSetOnCourt As System.Windows.Forms.CheckBox
    Friend WithEvents chkSaveLocalCopy As System.Windows.Forms.CheckBox
    Friend WithEvents btnManualLoadTest As System.Windows.Forms.Button
    Friend WithEvents tmrPolling As System.Windows.Forms.Timer
    Friend WithEvents ofdOpenJSONSample As System.Windows.Forms.OpenFileDialog
    Friend WithEvents niTray As System.Windows.Forms.NotifyIcon
    Friend WithEvents cmsTray As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmiTrayOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiTraySep As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiTrayExit As System.Windows.Forms.ToolStripMenuItem

End Class
