<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMain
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
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.TimerLog = New System.Windows.Forms.Timer(Me.components)
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.btnStart = New System.Windows.Forms.ToolStripButton()
        Me.btnStop = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnInstall = New System.Windows.Forms.ToolStripButton()
        Me.btnUninstall = New System.Windows.Forms.ToolStripButton()
        Me.btnHelp = New System.Windows.Forms.ToolStripButton()
        Me.Tabs = New System.Windows.Forms.TabControl()
        Me.tabLog = New System.Windows.Forms.TabPage()
        Me.txtLog = New System.Windows.Forms.TextBox()
        Me.tabConfig = New System.Windows.Forms.TabPage()
        Me.chkLogDetail = New System.Windows.Forms.CheckBox()
        Me.SourcesPanel = New System.Windows.Forms.GroupBox()
        Me.DataSources = New System.Windows.Forms.DataGridView()
        Me.colDSID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDSSource = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDSBrowse = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.colDSDelete = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.btnIMBrowse = New System.Windows.Forms.Button()
        Me.btnGSBrowse = New System.Windows.Forms.Button()
        Me.lblMagick = New System.Windows.Forms.LinkLabel()
        Me.lblGhostscript = New System.Windows.Forms.LinkLabel()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.txtMagick = New System.Windows.Forms.TextBox()
        Me.txtGhostscript = New System.Windows.Forms.TextBox()
        Me.txtPort = New System.Windows.Forms.TextBox()
        Me.lblPort = New System.Windows.Forms.Label()
        Me.TimerConfig = New System.Timers.Timer()
        Me.ToolStrip1.SuspendLayout()
        Me.Tabs.SuspendLayout()
        Me.tabLog.SuspendLayout()
        Me.tabConfig.SuspendLayout()
        Me.SourcesPanel.SuspendLayout()
        CType(Me.DataSources, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TimerConfig, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TimerLog
        '
        Me.TimerLog.Interval = 1000
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnStart, Me.btnStop, Me.ToolStripSeparator1, Me.btnInstall, Me.btnUninstall, Me.btnHelp})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(686, 25)
        Me.ToolStrip1.TabIndex = 3
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'btnStart
        '
        Me.btnStart.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnStart.Image = My.Resources.Resources.Play_16
        Me.btnStart.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(23, 22)
        Me.btnStart.Text = "ToolStripButton1"
        '
        'btnStop
        '
        Me.btnStop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnStop.Image = My.Resources.Resources.Stop_16
        Me.btnStop.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(23, 22)
        Me.btnStop.Text = "ToolStripButton2"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'btnInstall
        '
        Me.btnInstall.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnInstall.Image = My.Resources.Resources.Service_16
        Me.btnInstall.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnInstall.Name = "btnInstall"
        Me.btnInstall.Size = New System.Drawing.Size(23, 22)
        Me.btnInstall.Text = "ToolStripButton1"
        '
        'btnUninstall
        '
        Me.btnUninstall.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnUninstall.Image = My.Resources.Resources.Delete_16
        Me.btnUninstall.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnUninstall.Name = "btnUninstall"
        Me.btnUninstall.Size = New System.Drawing.Size(23, 22)
        Me.btnUninstall.Text = "ToolStripButton2"
        '
        'btnHelp
        '
        Me.btnHelp.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.btnHelp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnHelp.Image = My.Resources.Resources.Help_16
        Me.btnHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(23, 22)
        Me.btnHelp.Text = "ToolStripButton1"
        '
        'Tabs
        '
        Me.Tabs.Controls.Add(Me.tabLog)
        Me.Tabs.Controls.Add(Me.tabConfig)
        Me.Tabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Tabs.Location = New System.Drawing.Point(0, 25)
        Me.Tabs.Name = "Tabs"
        Me.Tabs.SelectedIndex = 0
        Me.Tabs.Size = New System.Drawing.Size(686, 259)
        Me.Tabs.TabIndex = 4
        '
        'tabLog
        '
        Me.tabLog.Controls.Add(Me.txtLog)
        Me.tabLog.Location = New System.Drawing.Point(4, 22)
        Me.tabLog.Name = "tabLog"
        Me.tabLog.Padding = New System.Windows.Forms.Padding(3)
        Me.tabLog.Size = New System.Drawing.Size(678, 233)
        Me.tabLog.TabIndex = 0
        Me.tabLog.Text = "tabLog"
        Me.tabLog.UseVisualStyleBackColor = True
        '
        'txtLog
        '
        Me.txtLog.BackColor = System.Drawing.SystemColors.Window
        Me.txtLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtLog.Location = New System.Drawing.Point(3, 3)
        Me.txtLog.Multiline = True
        Me.txtLog.Name = "txtLog"
        Me.txtLog.ReadOnly = True
        Me.txtLog.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtLog.Size = New System.Drawing.Size(672, 227)
        Me.txtLog.TabIndex = 3
        Me.txtLog.WordWrap = False
        '
        'tabConfig
        '
        Me.tabConfig.Controls.Add(Me.chkLogDetail)
        Me.tabConfig.Controls.Add(Me.SourcesPanel)
        Me.tabConfig.Controls.Add(Me.btnIMBrowse)
        Me.tabConfig.Controls.Add(Me.btnGSBrowse)
        Me.tabConfig.Controls.Add(Me.lblMagick)
        Me.tabConfig.Controls.Add(Me.lblGhostscript)
        Me.tabConfig.Controls.Add(Me.btnSave)
        Me.tabConfig.Controls.Add(Me.txtMagick)
        Me.tabConfig.Controls.Add(Me.txtGhostscript)
        Me.tabConfig.Controls.Add(Me.txtPort)
        Me.tabConfig.Controls.Add(Me.lblPort)
        Me.tabConfig.Location = New System.Drawing.Point(4, 22)
        Me.tabConfig.Name = "tabConfig"
        Me.tabConfig.Padding = New System.Windows.Forms.Padding(3)
        Me.tabConfig.Size = New System.Drawing.Size(678, 233)
        Me.tabConfig.TabIndex = 1
        Me.tabConfig.Text = "tabConfig"
        Me.tabConfig.UseVisualStyleBackColor = True
        '
        'chkLogDetail
        '
        Me.chkLogDetail.AutoSize = True
        Me.chkLogDetail.Location = New System.Drawing.Point(95, 122)
        Me.chkLogDetail.Name = "chkLogDetail"
        Me.chkLogDetail.Size = New System.Drawing.Size(89, 17)
        Me.chkLogDetail.TabIndex = 18
        Me.chkLogDetail.Text = "chkLogDetail"
        Me.chkLogDetail.UseVisualStyleBackColor = True
        '
        'SourcesPanel
        '
        Me.SourcesPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.SourcesPanel.Controls.Add(Me.DataSources)
        Me.SourcesPanel.Location = New System.Drawing.Point(11, 146)
        Me.SourcesPanel.Name = "SourcesPanel"
        Me.SourcesPanel.Size = New System.Drawing.Size(539, 84)
        Me.SourcesPanel.TabIndex = 22
        Me.SourcesPanel.TabStop = False
        Me.SourcesPanel.Text = "SourcesPanel"
        '
        'DataSources
        '
        Me.DataSources.AllowUserToAddRows = False
        Me.DataSources.AllowUserToDeleteRows = False
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataSources.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.DataSources.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataSources.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colDSID, Me.colDSSource, Me.colDSBrowse, Me.colDSDelete})
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataSources.DefaultCellStyle = DataGridViewCellStyle6
        Me.DataSources.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataSources.Location = New System.Drawing.Point(3, 16)
        Me.DataSources.Name = "DataSources"
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataSources.RowHeadersDefaultCellStyle = DataGridViewCellStyle7
        Me.DataSources.RowHeadersVisible = False
        Me.DataSources.Size = New System.Drawing.Size(533, 65)
        Me.DataSources.TabIndex = 0
        '
        'colDSID
        '
        Me.colDSID.HeaderText = "colDSID"
        Me.colDSID.Name = "colDSID"
        '
        'colDSSource
        '
        Me.colDSSource.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colDSSource.HeaderText = "colDSSource"
        Me.colDSSource.Name = "colDSSource"
        '
        'colDSBrowse
        '
        Me.colDSBrowse.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.colDSBrowse.HeaderText = "colDSBrowse"
        Me.colDSBrowse.Name = "colDSBrowse"
        Me.colDSBrowse.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colDSBrowse.Text = "Browse"
        Me.colDSBrowse.Width = 75
        '
        'colDSDelete
        '
        Me.colDSDelete.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.colDSDelete.HeaderText = "colDSDelete"
        Me.colDSDelete.Name = "colDSDelete"
        Me.colDSDelete.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colDSDelete.Width = 71
        '
        'btnIMBrowse
        '
        Me.btnIMBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnIMBrowse.Location = New System.Drawing.Point(483, 89)
        Me.btnIMBrowse.Name = "btnIMBrowse"
        Me.btnIMBrowse.Size = New System.Drawing.Size(64, 25)
        Me.btnIMBrowse.TabIndex = 16
        Me.btnIMBrowse.Text = "btnIMBrowse"
        Me.btnIMBrowse.UseVisualStyleBackColor = True
        '
        'btnGSBrowse
        '
        Me.btnGSBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnGSBrowse.Location = New System.Drawing.Point(483, 50)
        Me.btnGSBrowse.Name = "btnGSBrowse"
        Me.btnGSBrowse.Size = New System.Drawing.Size(64, 25)
        Me.btnGSBrowse.TabIndex = 14
        Me.btnGSBrowse.Text = "btnGSBrowse"
        Me.btnGSBrowse.UseVisualStyleBackColor = True
        '
        'lblMagick
        '
        Me.lblMagick.AutoSize = True
        Me.lblMagick.Location = New System.Drawing.Point(8, 88)
        Me.lblMagick.Name = "lblMagick"
        Me.lblMagick.Size = New System.Drawing.Size(52, 13)
        Me.lblMagick.TabIndex = 21
        Me.lblMagick.TabStop = True
        Me.lblMagick.Text = "lblMagick"
        '
        'lblGhostscript
        '
        Me.lblGhostscript.AutoSize = True
        Me.lblGhostscript.Location = New System.Drawing.Point(8, 50)
        Me.lblGhostscript.Name = "lblGhostscript"
        Me.lblGhostscript.Size = New System.Drawing.Size(70, 13)
        Me.lblGhostscript.TabIndex = 20
        Me.lblGhostscript.TabStop = True
        Me.lblGhostscript.Text = "lblGhostscript"
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Location = New System.Drawing.Point(587, 6)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(85, 30)
        Me.btnSave.TabIndex = 17
        Me.btnSave.Text = "btnSave"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'txtMagick
        '
        Me.txtMagick.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMagick.Location = New System.Drawing.Point(94, 89)
        Me.txtMagick.Name = "txtMagick"
        Me.txtMagick.Size = New System.Drawing.Size(383, 20)
        Me.txtMagick.TabIndex = 15
        '
        'txtGhostscript
        '
        Me.txtGhostscript.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtGhostscript.Location = New System.Drawing.Point(94, 49)
        Me.txtGhostscript.Name = "txtGhostscript"
        Me.txtGhostscript.Size = New System.Drawing.Size(383, 20)
        Me.txtGhostscript.TabIndex = 13
        '
        'txtPort
        '
        Me.txtPort.Location = New System.Drawing.Point(94, 12)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(71, 20)
        Me.txtPort.TabIndex = 11
        '
        'lblPort
        '
        Me.lblPort.AutoSize = True
        Me.lblPort.Location = New System.Drawing.Point(8, 15)
        Me.lblPort.Name = "lblPort"
        Me.lblPort.Size = New System.Drawing.Size(36, 13)
        Me.lblPort.TabIndex = 12
        Me.lblPort.Text = "lblPort"
        '
        'TimerConfig
        '
        Me.TimerConfig.AutoReset = False
        Me.TimerConfig.Interval = 500
        Me.TimerConfig.SynchronizingObject = Me
        '
        'FormMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(686, 284)
        Me.Controls.Add(Me.Tabs)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "FormMain"
        Me.Text = "FormMain"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.Tabs.ResumeLayout(False)
        Me.tabLog.ResumeLayout(False)
        Me.tabLog.PerformLayout()
        Me.tabConfig.ResumeLayout(False)
        Me.tabConfig.PerformLayout()
        Me.SourcesPanel.ResumeLayout(False)
        CType(Me.DataSources, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TimerConfig, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TimerLog As System.Windows.Forms.Timer
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents btnStart As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnStop As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnInstall As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnUninstall As System.Windows.Forms.ToolStripButton
    Friend WithEvents Tabs As System.Windows.Forms.TabControl
    Friend WithEvents tabLog As System.Windows.Forms.TabPage
    Friend WithEvents txtLog As System.Windows.Forms.TextBox
    Friend WithEvents tabConfig As System.Windows.Forms.TabPage
    Friend WithEvents chkLogDetail As System.Windows.Forms.CheckBox
    Friend WithEvents SourcesPanel As System.Windows.Forms.GroupBox
    Friend WithEvents DataSources As System.Windows.Forms.DataGridView
    Friend WithEvents colDSID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDSSource As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDSBrowse As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents colDSDelete As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents btnIMBrowse As System.Windows.Forms.Button
    Friend WithEvents btnGSBrowse As System.Windows.Forms.Button
    Friend WithEvents lblMagick As System.Windows.Forms.LinkLabel
    Friend WithEvents lblGhostscript As System.Windows.Forms.LinkLabel
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents txtMagick As System.Windows.Forms.TextBox
    Friend WithEvents txtGhostscript As System.Windows.Forms.TextBox
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents lblPort As System.Windows.Forms.Label
    Friend WithEvents TimerConfig As System.Timers.Timer
    Friend WithEvents btnHelp As System.Windows.Forms.ToolStripButton
End Class
