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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMain))
        Me.Tabs = New System.Windows.Forms.TabControl()
        Me.tabStatus = New System.Windows.Forms.TabPage()
        Me.gridStatus = New System.Windows.Forms.DataGridView()
        Me.colProcess = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colStarted = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colInfo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tabActivate = New System.Windows.Forms.TabPage()
        Me.SplitterLicense = New System.Windows.Forms.SplitContainer()
        Me.grpLicenseDemo = New System.Windows.Forms.GroupBox()
        Me.grpLicDemoManual = New System.Windows.Forms.GroupBox()
        Me.btnLicManualDemo = New System.Windows.Forms.Button()
        Me.txtLicDemoK2 = New System.Windows.Forms.TextBox()
        Me.txtLicDemoK1 = New System.Windows.Forms.TextBox()
        Me.lblLicDemoK2 = New System.Windows.Forms.Label()
        Me.lblLicDemoK1 = New System.Windows.Forms.Label()
        Me.btnLicAutoDemo = New System.Windows.Forms.Button()
        Me.grpLicenseLive = New System.Windows.Forms.GroupBox()
        Me.grpLicLiveManual = New System.Windows.Forms.GroupBox()
        Me.btnLicLiveManual = New System.Windows.Forms.Button()
        Me.txtLicLiveK3 = New System.Windows.Forms.TextBox()
        Me.txtLicLiveK2 = New System.Windows.Forms.TextBox()
        Me.txtLicLiveK1 = New System.Windows.Forms.TextBox()
        Me.lblLicLiveK3 = New System.Windows.Forms.Label()
        Me.lblLicLiveK2 = New System.Windows.Forms.Label()
        Me.lblLicLiveK1 = New System.Windows.Forms.Label()
        Me.btnLicTemp = New System.Windows.Forms.Button()
        Me.btnLicPerm = New System.Windows.Forms.Button()
        Me.txtPIN = New System.Windows.Forms.TextBox()
        Me.txtSN = New System.Windows.Forms.TextBox()
        Me.lblPIN = New System.Windows.Forms.Label()
        Me.lblSN = New System.Windows.Forms.Label()
        Me.txtMachineClass = New System.Windows.Forms.TextBox()
        Me.lblMachineClass = New System.Windows.Forms.Label()
        Me.txtSystemID = New System.Windows.Forms.TextBox()
        Me.lblSystemID = New System.Windows.Forms.Label()
        Me.tabLicense = New System.Windows.Forms.TabPage()
        Me.lblAccepted = New System.Windows.Forms.Label()
        Me.btnAcceptLicense = New System.Windows.Forms.Button()
        Me.txtLicense = New System.Windows.Forms.RichTextBox()
        Me.Toolbar = New System.Windows.Forms.ToolStrip()
        Me.btnStart = New System.Windows.Forms.ToolStripButton()
        Me.btnStop = New System.Windows.Forms.ToolStripButton()
        Me.btnStopAll = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnServiceInstall = New System.Windows.Forms.ToolStripButton()
        Me.btnServiceUninstall = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnBrowseServer = New System.Windows.Forms.ToolStripButton()
        Me.btnManual = New System.Windows.Forms.ToolStripButton()
        Me.btnSS = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnVersion = New System.Windows.Forms.ToolStripButton()
        Me.TimerStatus = New System.Windows.Forms.Timer(Me.components)
        Me.Tabs.SuspendLayout()
        Me.tabStatus.SuspendLayout()
        CType(Me.gridStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabActivate.SuspendLayout()
        Me.SplitterLicense.Panel1.SuspendLayout()
        Me.SplitterLicense.Panel2.SuspendLayout()
        Me.SplitterLicense.SuspendLayout()
        Me.grpLicenseDemo.SuspendLayout()
        Me.grpLicDemoManual.SuspendLayout()
        Me.grpLicenseLive.SuspendLayout()
        Me.grpLicLiveManual.SuspendLayout()
        Me.tabLicense.SuspendLayout()
        Me.Toolbar.SuspendLayout()
        Me.SuspendLayout()
        '
        'Tabs
        '
        Me.Tabs.Controls.Add(Me.tabStatus)
        Me.Tabs.Controls.Add(Me.tabActivate)
        Me.Tabs.Controls.Add(Me.tabLicense)
        Me.Tabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Tabs.Location = New System.Drawing.Point(0, 31)
        Me.Tabs.Name = "Tabs"
        Me.Tabs.SelectedIndex = 0
        Me.Tabs.Size = New System.Drawing.Size(667, 337)
        Me.Tabs.TabIndex = 0
        '
        'tabStatus
        '
        Me.tabStatus.Controls.Add(Me.gridStatus)
        Me.tabStatus.Location = New System.Drawing.Point(4, 22)
        Me.tabStatus.Name = "tabStatus"
        Me.tabStatus.Size = New System.Drawing.Size(659, 311)
        Me.tabStatus.TabIndex = 2
        Me.tabStatus.Text = "tabStatus"
        Me.tabStatus.UseVisualStyleBackColor = True
        '
        'gridStatus
        '
        Me.gridStatus.AllowUserToAddRows = False
        Me.gridStatus.AllowUserToDeleteRows = False
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.gridStatus.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.gridStatus.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gridStatus.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colProcess, Me.colStarted, Me.colInfo})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.gridStatus.DefaultCellStyle = DataGridViewCellStyle2
        Me.gridStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridStatus.Location = New System.Drawing.Point(0, 0)
        Me.gridStatus.Name = "gridStatus"
        Me.gridStatus.ReadOnly = True
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.gridStatus.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.gridStatus.RowHeadersVisible = False
        Me.gridStatus.Size = New System.Drawing.Size(659, 311)
        Me.gridStatus.TabIndex = 7
        '
        'colProcess
        '
        Me.colProcess.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle4.Format = "N0"
        DataGridViewCellStyle4.NullValue = Nothing
        Me.colProcess.DefaultCellStyle = DataGridViewCellStyle4
        Me.colProcess.HeaderText = "colProcess"
        Me.colProcess.Name = "colProcess"
        Me.colProcess.ReadOnly = True
        Me.colProcess.Width = 82
        '
        'colStarted
        '
        Me.colStarted.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle5.Format = "G"
        DataGridViewCellStyle5.NullValue = Nothing
        Me.colStarted.DefaultCellStyle = DataGridViewCellStyle5
        Me.colStarted.HeaderText = "colStarted"
        Me.colStarted.Name = "colStarted"
        Me.colStarted.ReadOnly = True
        Me.colStarted.Width = 78
        '
        'colInfo
        '
        Me.colInfo.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colInfo.HeaderText = "colInfo"
        Me.colInfo.Name = "colInfo"
        Me.colInfo.ReadOnly = True
        '
        'tabActivate
        '
        Me.tabActivate.Controls.Add(Me.SplitterLicense)
        Me.tabActivate.Location = New System.Drawing.Point(4, 22)
        Me.tabActivate.Name = "tabActivate"
        Me.tabActivate.Padding = New System.Windows.Forms.Padding(3)
        Me.tabActivate.Size = New System.Drawing.Size(659, 311)
        Me.tabActivate.TabIndex = 1
        Me.tabActivate.Text = "tabActivate"
        Me.tabActivate.UseVisualStyleBackColor = True
        '
        'SplitterLicense
        '
        Me.SplitterLicense.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitterLicense.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitterLicense.Location = New System.Drawing.Point(3, 3)
        Me.SplitterLicense.Name = "SplitterLicense"
        '
        'SplitterLicense.Panel1
        '
        Me.SplitterLicense.Panel1.Controls.Add(Me.grpLicenseDemo)
        Me.SplitterLicense.Panel1MinSize = 240
        '
        'SplitterLicense.Panel2
        '
        Me.SplitterLicense.Panel2.Controls.Add(Me.grpLicenseLive)
        Me.SplitterLicense.Size = New System.Drawing.Size(653, 305)
        Me.SplitterLicense.SplitterDistance = 240
        Me.SplitterLicense.TabIndex = 0
        '
        'grpLicenseDemo
        '
        Me.grpLicenseDemo.Controls.Add(Me.grpLicDemoManual)
        Me.grpLicenseDemo.Controls.Add(Me.btnLicAutoDemo)
        Me.grpLicenseDemo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpLicenseDemo.Location = New System.Drawing.Point(0, 0)
        Me.grpLicenseDemo.Name = "grpLicenseDemo"
        Me.grpLicenseDemo.Size = New System.Drawing.Size(240, 305)
        Me.grpLicenseDemo.TabIndex = 0
        Me.grpLicenseDemo.TabStop = False
        Me.grpLicenseDemo.Text = "grpLicenseDemo"
        '
        'grpLicDemoManual
        '
        Me.grpLicDemoManual.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpLicDemoManual.Controls.Add(Me.btnLicManualDemo)
        Me.grpLicDemoManual.Controls.Add(Me.txtLicDemoK2)
        Me.grpLicDemoManual.Controls.Add(Me.txtLicDemoK1)
        Me.grpLicDemoManual.Controls.Add(Me.lblLicDemoK2)
        Me.grpLicDemoManual.Controls.Add(Me.lblLicDemoK1)
        Me.grpLicDemoManual.Location = New System.Drawing.Point(6, 69)
        Me.grpLicDemoManual.Name = "grpLicDemoManual"
        Me.grpLicDemoManual.Size = New System.Drawing.Size(228, 230)
        Me.grpLicDemoManual.TabIndex = 6
        Me.grpLicDemoManual.TabStop = False
        Me.grpLicDemoManual.Text = "grpLicDemoManual"
        '
        'btnLicManualDemo
        '
        Me.btnLicManualDemo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnLicManualDemo.Location = New System.Drawing.Point(6, 133)
        Me.btnLicManualDemo.Name = "btnLicManualDemo"
        Me.btnLicManualDemo.Size = New System.Drawing.Size(211, 25)
        Me.btnLicManualDemo.TabIndex = 3
        Me.btnLicManualDemo.Text = "btnLicManualDemo"
        Me.btnLicManualDemo.UseVisualStyleBackColor = True
        '
        'txtLicDemoK2
        '
        Me.txtLicDemoK2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLicDemoK2.Location = New System.Drawing.Point(6, 89)
        Me.txtLicDemoK2.Name = "txtLicDemoK2"
        Me.txtLicDemoK2.Size = New System.Drawing.Size(211, 20)
        Me.txtLicDemoK2.TabIndex = 2
        '
        'txtLicDemoK1
        '
        Me.txtLicDemoK1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLicDemoK1.Location = New System.Drawing.Point(6, 41)
        Me.txtLicDemoK1.Name = "txtLicDemoK1"
        Me.txtLicDemoK1.Size = New System.Drawing.Size(211, 20)
        Me.txtLicDemoK1.TabIndex = 1
        '
        'lblLicDemoK2
        '
        Me.lblLicDemoK2.AutoSize = True
        Me.lblLicDemoK2.Location = New System.Drawing.Point(6, 73)
        Me.lblLicDemoK2.Name = "lblLicDemoK2"
        Me.lblLicDemoK2.Size = New System.Drawing.Size(72, 13)
        Me.lblLicDemoK2.TabIndex = 7
        Me.lblLicDemoK2.Text = "lblLicDemoK2"
        '
        'lblLicDemoK1
        '
        Me.lblLicDemoK1.AutoSize = True
        Me.lblLicDemoK1.Location = New System.Drawing.Point(6, 25)
        Me.lblLicDemoK1.Name = "lblLicDemoK1"
        Me.lblLicDemoK1.Size = New System.Drawing.Size(72, 13)
        Me.lblLicDemoK1.TabIndex = 6
        Me.lblLicDemoK1.Text = "lblLicDemoK1"
        '
        'btnLicAutoDemo
        '
        Me.btnLicAutoDemo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnLicAutoDemo.Location = New System.Drawing.Point(12, 27)
        Me.btnLicAutoDemo.Name = "btnLicAutoDemo"
        Me.btnLicAutoDemo.Size = New System.Drawing.Size(212, 25)
        Me.btnLicAutoDemo.TabIndex = 0
        Me.btnLicAutoDemo.Text = "btnLicAutoDemo"
        Me.btnLicAutoDemo.UseVisualStyleBackColor = True
        '
        'grpLicenseLive
        '
        Me.grpLicenseLive.Controls.Add(Me.grpLicLiveManual)
        Me.grpLicenseLive.Controls.Add(Me.btnLicTemp)
        Me.grpLicenseLive.Controls.Add(Me.btnLicPerm)
        Me.grpLicenseLive.Controls.Add(Me.txtPIN)
        Me.grpLicenseLive.Controls.Add(Me.txtSN)
        Me.grpLicenseLive.Controls.Add(Me.lblPIN)
        Me.grpLicenseLive.Controls.Add(Me.lblSN)
        Me.grpLicenseLive.Controls.Add(Me.txtMachineClass)
        Me.grpLicenseLive.Controls.Add(Me.lblMachineClass)
        Me.grpLicenseLive.Controls.Add(Me.txtSystemID)
        Me.grpLicenseLive.Controls.Add(Me.lblSystemID)
        Me.grpLicenseLive.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpLicenseLive.Location = New System.Drawing.Point(0, 0)
        Me.grpLicenseLive.Name = "grpLicenseLive"
        Me.grpLicenseLive.Size = New System.Drawing.Size(409, 305)
        Me.grpLicenseLive.TabIndex = 0
        Me.grpLicenseLive.TabStop = False
        Me.grpLicenseLive.Text = "grpLicenseLive"
        '
        'grpLicLiveManual
        '
        Me.grpLicLiveManual.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpLicLiveManual.Controls.Add(Me.btnLicLiveManual)
        Me.grpLicLiveManual.Controls.Add(Me.txtLicLiveK3)
        Me.grpLicLiveManual.Controls.Add(Me.txtLicLiveK2)
        Me.grpLicLiveManual.Controls.Add(Me.txtLicLiveK1)
        Me.grpLicLiveManual.Controls.Add(Me.lblLicLiveK3)
        Me.grpLicLiveManual.Controls.Add(Me.lblLicLiveK2)
        Me.grpLicLiveManual.Controls.Add(Me.lblLicLiveK1)
        Me.grpLicLiveManual.Location = New System.Drawing.Point(9, 125)
        Me.grpLicLiveManual.Name = "grpLicLiveManual"
        Me.grpLicLiveManual.Size = New System.Drawing.Size(389, 173)
        Me.grpLicLiveManual.TabIndex = 10
        Me.grpLicLiveManual.TabStop = False
        Me.grpLicLiveManual.Text = "grpLicLiveManual"
        '
        'btnLicLiveManual
        '
        Me.btnLicLiveManual.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnLicLiveManual.Location = New System.Drawing.Point(272, 44)
        Me.btnLicLiveManual.Name = "btnLicLiveManual"
        Me.btnLicLiveManual.Size = New System.Drawing.Size(111, 25)
        Me.btnLicLiveManual.TabIndex = 11
        Me.btnLicLiveManual.Text = "btnLicLiveManual"
        Me.btnLicLiveManual.UseVisualStyleBackColor = True
        '
        'txtLicLiveK3
        '
        Me.txtLicLiveK3.Location = New System.Drawing.Point(6, 142)
        Me.txtLicLiveK3.Name = "txtLicLiveK3"
        Me.txtLicLiveK3.Size = New System.Drawing.Size(222, 20)
        Me.txtLicLiveK3.TabIndex = 10
        '
        'txtLicLiveK2
        '
        Me.txtLicLiveK2.Location = New System.Drawing.Point(6, 93)
        Me.txtLicLiveK2.Name = "txtLicLiveK2"
        Me.txtLicLiveK2.Size = New System.Drawing.Size(222, 20)
        Me.txtLicLiveK2.TabIndex = 9
        '
        'txtLicLiveK1
        '
        Me.txtLicLiveK1.Location = New System.Drawing.Point(6, 44)
        Me.txtLicLiveK1.Name = "txtLicLiveK1"
        Me.txtLicLiveK1.Size = New System.Drawing.Size(222, 20)
        Me.txtLicLiveK1.TabIndex = 8
        '
        'lblLicLiveK3
        '
        Me.lblLicLiveK3.AutoSize = True
        Me.lblLicLiveK3.Location = New System.Drawing.Point(6, 126)
        Me.lblLicLiveK3.Name = "lblLicLiveK3"
        Me.lblLicLiveK3.Size = New System.Drawing.Size(64, 13)
        Me.lblLicLiveK3.TabIndex = 9
        Me.lblLicLiveK3.Text = "lblLicLiveK3"
        Me.lblLicLiveK3.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblLicLiveK2
        '
        Me.lblLicLiveK2.AutoSize = True
        Me.lblLicLiveK2.Location = New System.Drawing.Point(6, 77)
        Me.lblLicLiveK2.Name = "lblLicLiveK2"
        Me.lblLicLiveK2.Size = New System.Drawing.Size(64, 13)
        Me.lblLicLiveK2.TabIndex = 8
        Me.lblLicLiveK2.Text = "lblLicLiveK2"
        '
        'lblLicLiveK1
        '
        Me.lblLicLiveK1.AutoSize = True
        Me.lblLicLiveK1.Location = New System.Drawing.Point(6, 28)
        Me.lblLicLiveK1.Name = "lblLicLiveK1"
        Me.lblLicLiveK1.Size = New System.Drawing.Size(64, 13)
        Me.lblLicLiveK1.TabIndex = 7
        Me.lblLicLiveK1.Text = "lblLicLiveK1"
        '
        'btnLicTemp
        '
        Me.btnLicTemp.Location = New System.Drawing.Point(106, 85)
        Me.btnLicTemp.Name = "btnLicTemp"
        Me.btnLicTemp.Size = New System.Drawing.Size(131, 25)
        Me.btnLicTemp.TabIndex = 7
        Me.btnLicTemp.Text = "btnLicTemp"
        Me.btnLicTemp.UseVisualStyleBackColor = True
        '
        'btnLicPerm
        '
        Me.btnLicPerm.Location = New System.Drawing.Point(106, 38)
        Me.btnLicPerm.Name = "btnLicPerm"
        Me.btnLicPerm.Size = New System.Drawing.Size(131, 25)
        Me.btnLicPerm.TabIndex = 6
        Me.btnLicPerm.Text = "btnLicPerm"
        Me.btnLicPerm.UseVisualStyleBackColor = True
        '
        'txtPIN
        '
        Me.txtPIN.Location = New System.Drawing.Point(9, 85)
        Me.txtPIN.Name = "txtPIN"
        Me.txtPIN.Size = New System.Drawing.Size(43, 20)
        Me.txtPIN.TabIndex = 5
        '
        'txtSN
        '
        Me.txtSN.Location = New System.Drawing.Point(9, 38)
        Me.txtSN.Name = "txtSN"
        Me.txtSN.Size = New System.Drawing.Size(91, 20)
        Me.txtSN.TabIndex = 4
        '
        'lblPIN
        '
        Me.lblPIN.AutoSize = True
        Me.lblPIN.Location = New System.Drawing.Point(6, 69)
        Me.lblPIN.Name = "lblPIN"
        Me.lblPIN.Size = New System.Drawing.Size(35, 13)
        Me.lblPIN.TabIndex = 5
        Me.lblPIN.Text = "lblPIN"
        '
        'lblSN
        '
        Me.lblSN.AutoSize = True
        Me.lblSN.Location = New System.Drawing.Point(9, 19)
        Me.lblSN.Name = "lblSN"
        Me.lblSN.Size = New System.Drawing.Size(32, 13)
        Me.lblSN.TabIndex = 4
        Me.lblSN.Text = "lblSN"
        '
        'txtMachineClass
        '
        Me.txtMachineClass.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMachineClass.Location = New System.Drawing.Point(306, 85)
        Me.txtMachineClass.Name = "txtMachineClass"
        Me.txtMachineClass.ReadOnly = True
        Me.txtMachineClass.Size = New System.Drawing.Size(93, 20)
        Me.txtMachineClass.TabIndex = 3
        '
        'lblMachineClass
        '
        Me.lblMachineClass.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMachineClass.AutoSize = True
        Me.lblMachineClass.Location = New System.Drawing.Point(303, 69)
        Me.lblMachineClass.Name = "lblMachineClass"
        Me.lblMachineClass.Size = New System.Drawing.Size(83, 13)
        Me.lblMachineClass.TabIndex = 2
        Me.lblMachineClass.Text = "lblMachineClass"
        '
        'txtSystemID
        '
        Me.txtSystemID.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSystemID.Location = New System.Drawing.Point(306, 38)
        Me.txtSystemID.Name = "txtSystemID"
        Me.txtSystemID.ReadOnly = True
        Me.txtSystemID.Size = New System.Drawing.Size(93, 20)
        Me.txtSystemID.TabIndex = 1
        '
        'lblSystemID
        '
        Me.lblSystemID.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSystemID.AutoSize = True
        Me.lblSystemID.Location = New System.Drawing.Point(303, 22)
        Me.lblSystemID.Name = "lblSystemID"
        Me.lblSystemID.Size = New System.Drawing.Size(62, 13)
        Me.lblSystemID.TabIndex = 0
        Me.lblSystemID.Text = "lblSystemID"
        '
        'tabLicense
        '
        Me.tabLicense.Controls.Add(Me.lblAccepted)
        Me.tabLicense.Controls.Add(Me.btnAcceptLicense)
        Me.tabLicense.Controls.Add(Me.txtLicense)
        Me.tabLicense.Location = New System.Drawing.Point(4, 22)
        Me.tabLicense.Name = "tabLicense"
        Me.tabLicense.Padding = New System.Windows.Forms.Padding(3)
        Me.tabLicense.Size = New System.Drawing.Size(659, 311)
        Me.tabLicense.TabIndex = 0
        Me.tabLicense.Text = "tabLicense"
        Me.tabLicense.UseVisualStyleBackColor = True
        '
        'lblAccepted
        '
        Me.lblAccepted.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblAccepted.AutoSize = True
        Me.lblAccepted.Location = New System.Drawing.Point(11, 270)
        Me.lblAccepted.Name = "lblAccepted"
        Me.lblAccepted.Size = New System.Drawing.Size(63, 13)
        Me.lblAccepted.TabIndex = 2
        Me.lblAccepted.Text = "lblAccepted"
        '
        'btnAcceptLicense
        '
        Me.btnAcceptLicense.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAcceptLicense.Location = New System.Drawing.Point(556, 268)
        Me.btnAcceptLicense.Name = "btnAcceptLicense"
        Me.btnAcceptLicense.Size = New System.Drawing.Size(99, 26)
        Me.btnAcceptLicense.TabIndex = 1
        Me.btnAcceptLicense.Text = "btnAcceptLicense"
        Me.btnAcceptLicense.UseVisualStyleBackColor = True
        '
        'txtLicense
        '
        Me.txtLicense.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLicense.Location = New System.Drawing.Point(0, 0)
        Me.txtLicense.Name = "txtLicense"
        Me.txtLicense.Size = New System.Drawing.Size(656, 255)
        Me.txtLicense.TabIndex = 0
        Me.txtLicense.Text = ""
        '
        'Toolbar
        '
        Me.Toolbar.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.Toolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnStart, Me.btnStop, Me.btnStopAll, Me.ToolStripSeparator1, Me.btnServiceInstall, Me.btnServiceUninstall, Me.ToolStripSeparator2, Me.btnBrowseServer, Me.btnManual, Me.btnSS, Me.ToolStripSeparator3, Me.btnVersion})
        Me.Toolbar.Location = New System.Drawing.Point(0, 0)
        Me.Toolbar.Name = "Toolbar"
        Me.Toolbar.Size = New System.Drawing.Size(667, 31)
        Me.Toolbar.TabIndex = 1
        Me.Toolbar.Text = "ToolStrip1"
        '
        'btnStart
        '
        Me.btnStart.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnStart.Image = Global.uf90_manager.My.Resources.Resources.Play_16
        Me.btnStart.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(28, 28)
        Me.btnStart.Text = "ToolStripButton1"
        '
        'btnStop
        '
        Me.btnStop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnStop.Image = Global.uf90_manager.My.Resources.Resources.Stop_16
        Me.btnStop.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(28, 28)
        Me.btnStop.Text = "ToolStripButton2"
        '
        'btnStopAll
        '
        Me.btnStopAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnStopAll.Image = Global.uf90_manager.My.Resources.Resources.Exclaim_16
        Me.btnStopAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnStopAll.Name = "btnStopAll"
        Me.btnStopAll.Size = New System.Drawing.Size(28, 28)
        Me.btnStopAll.Text = "btnStopAll"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 31)
        '
        'btnServiceInstall
        '
        Me.btnServiceInstall.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnServiceInstall.Image = Global.uf90_manager.My.Resources.Resources.Service_16
        Me.btnServiceInstall.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnServiceInstall.Name = "btnServiceInstall"
        Me.btnServiceInstall.Size = New System.Drawing.Size(28, 28)
        Me.btnServiceInstall.Text = "ToolStripButton1"
        '
        'btnServiceUninstall
        '
        Me.btnServiceUninstall.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnServiceUninstall.Image = Global.uf90_manager.My.Resources.Resources.Delete_16
        Me.btnServiceUninstall.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnServiceUninstall.Name = "btnServiceUninstall"
        Me.btnServiceUninstall.Size = New System.Drawing.Size(28, 28)
        Me.btnServiceUninstall.Text = "ToolStripButton1"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 31)
        '
        'btnBrowseServer
        '
        Me.btnBrowseServer.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnBrowseServer.Image = Global.uf90_manager.My.Resources.Resources.Browse_16
        Me.btnBrowseServer.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnBrowseServer.Name = "btnBrowseServer"
        Me.btnBrowseServer.Size = New System.Drawing.Size(28, 28)
        Me.btnBrowseServer.Text = "ToolStripButton1"
        '
        'btnManual
        '
        Me.btnManual.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnManual.Image = Global.uf90_manager.My.Resources.Resources.Help_16
        Me.btnManual.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnManual.Name = "btnManual"
        Me.btnManual.Size = New System.Drawing.Size(28, 28)
        Me.btnManual.Text = "btnManual"
        '
        'btnSS
        '
        Me.btnSS.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSS.Image = Global.uf90_manager.My.Resources.Resources.SS_16
        Me.btnSS.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSS.Name = "btnSS"
        Me.btnSS.Size = New System.Drawing.Size(28, 28)
        Me.btnSS.Text = "btnSS"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 31)
        '
        'btnVersion
        '
        Me.btnVersion.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnVersion.Image = Global.uf90_manager.My.Resources.Resources.Information_16
        Me.btnVersion.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnVersion.Name = "btnVersion"
        Me.btnVersion.Size = New System.Drawing.Size(28, 28)
        Me.btnVersion.Text = "btnVersion"
        '
        'TimerStatus
        '
        Me.TimerStatus.Enabled = True
        Me.TimerStatus.Interval = 500
        '
        'FormMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(667, 368)
        Me.Controls.Add(Me.Tabs)
        Me.Controls.Add(Me.Toolbar)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormMain"
        Me.Text = "FormMain"
        Me.Tabs.ResumeLayout(False)
        Me.tabStatus.ResumeLayout(False)
        CType(Me.gridStatus, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabActivate.ResumeLayout(False)
        Me.SplitterLicense.Panel1.ResumeLayout(False)
        Me.SplitterLicense.Panel2.ResumeLayout(False)
        Me.SplitterLicense.ResumeLayout(False)
        Me.grpLicenseDemo.ResumeLayout(False)
        Me.grpLicDemoManual.ResumeLayout(False)
        Me.grpLicDemoManual.PerformLayout()
        Me.grpLicenseLive.ResumeLayout(False)
        Me.grpLicenseLive.PerformLayout()
        Me.grpLicLiveManual.ResumeLayout(False)
        Me.grpLicLiveManual.PerformLayout()
        Me.tabLicense.ResumeLayout(False)
        Me.tabLicense.PerformLayout()
        Me.Toolbar.ResumeLayout(False)
        Me.Toolbar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Tabs As System.Windows.Forms.TabControl
    Friend WithEvents tabLicense As System.Windows.Forms.TabPage
    Friend WithEvents tabActivate As System.Windows.Forms.TabPage
    Friend WithEvents Toolbar As System.Windows.Forms.ToolStrip
    Friend WithEvents btnStart As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnStop As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnServiceInstall As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnServiceUninstall As System.Windows.Forms.ToolStripButton
    Friend WithEvents tabStatus As System.Windows.Forms.TabPage
    Friend WithEvents SplitterLicense As System.Windows.Forms.SplitContainer
    Friend WithEvents grpLicenseDemo As System.Windows.Forms.GroupBox
    Friend WithEvents grpLicenseLive As System.Windows.Forms.GroupBox
    Friend WithEvents btnLicAutoDemo As System.Windows.Forms.Button
    Friend WithEvents grpLicDemoManual As System.Windows.Forms.GroupBox
    Friend WithEvents btnLicManualDemo As System.Windows.Forms.Button
    Friend WithEvents txtLicDemoK2 As System.Windows.Forms.TextBox
    Friend WithEvents txtLicDemoK1 As System.Windows.Forms.TextBox
    Friend WithEvents lblLicDemoK2 As System.Windows.Forms.Label
    Friend WithEvents lblLicDemoK1 As System.Windows.Forms.Label
    Friend WithEvents txtMachineClass As System.Windows.Forms.TextBox
    Friend WithEvents lblMachineClass As System.Windows.Forms.Label
    Friend WithEvents txtSystemID As System.Windows.Forms.TextBox
    Friend WithEvents lblSystemID As System.Windows.Forms.Label
    Friend WithEvents txtPIN As System.Windows.Forms.TextBox
    Friend WithEvents txtSN As System.Windows.Forms.TextBox
    Friend WithEvents lblPIN As System.Windows.Forms.Label
    Friend WithEvents lblSN As System.Windows.Forms.Label
    Friend WithEvents grpLicLiveManual As System.Windows.Forms.GroupBox
    Friend WithEvents btnLicTemp As System.Windows.Forms.Button
    Friend WithEvents btnLicPerm As System.Windows.Forms.Button
    Friend WithEvents btnLicLiveManual As System.Windows.Forms.Button
    Friend WithEvents txtLicLiveK3 As System.Windows.Forms.TextBox
    Friend WithEvents txtLicLiveK2 As System.Windows.Forms.TextBox
    Friend WithEvents txtLicLiveK1 As System.Windows.Forms.TextBox
    Friend WithEvents lblLicLiveK3 As System.Windows.Forms.Label
    Friend WithEvents lblLicLiveK2 As System.Windows.Forms.Label
    Friend WithEvents lblLicLiveK1 As System.Windows.Forms.Label
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnBrowseServer As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnManual As System.Windows.Forms.ToolStripButton
    Friend WithEvents txtLicense As System.Windows.Forms.RichTextBox
    Friend WithEvents btnAcceptLicense As System.Windows.Forms.Button
    Friend WithEvents lblAccepted As System.Windows.Forms.Label
    Friend WithEvents TimerStatus As System.Windows.Forms.Timer
    Friend WithEvents gridStatus As System.Windows.Forms.DataGridView
    Friend WithEvents colProcess As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colStarted As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colInfo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btnStopAll As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSS As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnVersion As System.Windows.Forms.ToolStripButton

End Class
