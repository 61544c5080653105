<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormConfigure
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormConfigure))
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.ButtonHelp = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.ButtonOK = New System.Windows.Forms.Button
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.LabelServer = New System.Windows.Forms.Label
        Me.TextBoxServerAddress = New System.Windows.Forms.TextBox
        Me.LabelLogin = New System.Windows.Forms.Label
        Me.TextBoxLogin = New System.Windows.Forms.TextBox
        Me.TextBoxPassword = New System.Windows.Forms.TextBox
        Me.LabelPassword = New System.Windows.Forms.Label
        Me.CheckBoxShowPassword = New System.Windows.Forms.CheckBox
        Me.CheckBoxNotifications = New System.Windows.Forms.CheckBox
        Me.CheckBoxLogDetail = New System.Windows.Forms.CheckBox
        Me.LabelRuleFile = New System.Windows.Forms.Label
        Me.TextBoxRuleFile = New System.Windows.Forms.TextBox
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPageConfigure = New System.Windows.Forms.TabPage
        Me.TabPageUtilities = New System.Windows.Forms.TabPage
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel
        Me.LinkLabelBrowser = New System.Windows.Forms.LinkLabel
        Me.LinkLabelShowWindows = New System.Windows.Forms.LinkLabel
        Me.LinkLabelUser = New System.Windows.Forms.LinkLabel
        Me.TimerFgWindow = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel1.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPageConfigure.SuspendLayout()
        Me.TabPageUtilities.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ButtonHelp)
        Me.Panel1.Controls.Add(Me.ButtonCancel)
        Me.Panel1.Controls.Add(Me.ButtonOK)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel1.Location = New System.Drawing.Point(313, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(3)
        Me.Panel1.Size = New System.Drawing.Size(93, 242)
        Me.Panel1.TabIndex = 0
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Dock = System.Windows.Forms.DockStyle.Top
        Me.ButtonHelp.Location = New System.Drawing.Point(3, 53)
        Me.ButtonHelp.Name = "ButtonHelp"
        Me.ButtonHelp.Size = New System.Drawing.Size(87, 25)
        Me.ButtonHelp.TabIndex = 2
        Me.ButtonHelp.Text = "Help"
        Me.ButtonHelp.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Dock = System.Windows.Forms.DockStyle.Top
        Me.ButtonCancel.Location = New System.Drawing.Point(3, 28)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(87, 25)
        Me.ButtonCancel.TabIndex = 1
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'ButtonOK
        '
        Me.ButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOK.Dock = System.Windows.Forms.DockStyle.Top
        Me.ButtonOK.Location = New System.Drawing.Point(3, 3)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(87, 25)
        Me.ButtonOK.TabIndex = 0
        Me.ButtonOK.Text = "Save"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.LabelServer, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxServerAddress, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.LabelLogin, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxLogin, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxPassword, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.LabelPassword, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.CheckBoxShowPassword, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.CheckBoxNotifications, 1, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.CheckBoxLogDetail, 1, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.LabelRuleFile, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxRuleFile, 1, 3)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 8
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(299, 210)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'LabelServer
        '
        Me.LabelServer.AutoSize = True
        Me.LabelServer.Location = New System.Drawing.Point(3, 0)
        Me.LabelServer.Name = "LabelServer"
        Me.LabelServer.Size = New System.Drawing.Size(82, 13)
        Me.LabelServer.TabIndex = 0
        Me.LabelServer.Text = "Server Address:"
        '
        'TextBoxServerAddress
        '
        Me.TextBoxServerAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxServerAddress.Location = New System.Drawing.Point(91, 3)
        Me.TextBoxServerAddress.Name = "TextBoxServerAddress"
        Me.TextBoxServerAddress.Size = New System.Drawing.Size(205, 20)
        Me.TextBoxServerAddress.TabIndex = 2
        '
        'LabelLogin
        '
        Me.LabelLogin.AutoSize = True
        Me.LabelLogin.Location = New System.Drawing.Point(3, 26)
        Me.LabelLogin.Name = "LabelLogin"
        Me.LabelLogin.Size = New System.Drawing.Size(33, 13)
        Me.LabelLogin.TabIndex = 3
        Me.LabelLogin.Text = "Login"
        '
        'TextBoxLogin
        '
        Me.TextBoxLogin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxLogin.Location = New System.Drawing.Point(91, 29)
        Me.TextBoxLogin.Name = "TextBoxLogin"
        Me.TextBoxLogin.Size = New System.Drawing.Size(205, 20)
        Me.TextBoxLogin.TabIndex = 4
        '
        'TextBoxPassword
        '
        Me.TextBoxPassword.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxPassword.Location = New System.Drawing.Point(91, 55)
        Me.TextBoxPassword.Name = "TextBoxPassword"
        Me.TextBoxPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBoxPassword.Size = New System.Drawing.Size(205, 20)
        Me.TextBoxPassword.TabIndex = 6
        '
        'LabelPassword
        '
        Me.LabelPassword.AutoSize = True
        Me.LabelPassword.Location = New System.Drawing.Point(3, 52)
        Me.LabelPassword.Name = "LabelPassword"
        Me.LabelPassword.Size = New System.Drawing.Size(53, 13)
        Me.LabelPassword.TabIndex = 5
        Me.LabelPassword.Text = "Password"
        '
        'CheckBoxShowPassword
        '
        Me.CheckBoxShowPassword.AutoSize = True
        Me.CheckBoxShowPassword.Location = New System.Drawing.Point(91, 107)
        Me.CheckBoxShowPassword.Name = "CheckBoxShowPassword"
        Me.CheckBoxShowPassword.Size = New System.Drawing.Size(145, 17)
        Me.CheckBoxShowPassword.TabIndex = 7
        Me.CheckBoxShowPassword.Text = "Check to show password"
        Me.CheckBoxShowPassword.UseVisualStyleBackColor = True
        '
        'CheckBoxNotifications
        '
        Me.CheckBoxNotifications.AutoSize = True
        Me.CheckBoxNotifications.Location = New System.Drawing.Point(91, 130)
        Me.CheckBoxNotifications.Name = "CheckBoxNotifications"
        Me.CheckBoxNotifications.Size = New System.Drawing.Size(112, 17)
        Me.CheckBoxNotifications.TabIndex = 8
        Me.CheckBoxNotifications.Text = "Show notifications"
        Me.CheckBoxNotifications.UseVisualStyleBackColor = True
        '
        'CheckBoxLogDetail
        '
        Me.CheckBoxLogDetail.AutoSize = True
        Me.CheckBoxLogDetail.Location = New System.Drawing.Point(91, 153)
        Me.CheckBoxLogDetail.Name = "CheckBoxLogDetail"
        Me.CheckBoxLogDetail.Size = New System.Drawing.Size(77, 17)
        Me.CheckBoxLogDetail.TabIndex = 9
        Me.CheckBoxLogDetail.Text = "Log details"
        Me.CheckBoxLogDetail.UseVisualStyleBackColor = True
        '
        'LabelRuleFile
        '
        Me.LabelRuleFile.AutoSize = True
        Me.LabelRuleFile.Location = New System.Drawing.Point(3, 78)
        Me.LabelRuleFile.Name = "LabelRuleFile"
        Me.LabelRuleFile.Size = New System.Drawing.Size(48, 13)
        Me.LabelRuleFile.TabIndex = 10
        Me.LabelRuleFile.Text = "Rule File"
        '
        'TextBoxRuleFile
        '
        Me.TextBoxRuleFile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxRuleFile.Location = New System.Drawing.Point(91, 81)
        Me.TextBoxRuleFile.Name = "TextBoxRuleFile"
        Me.TextBoxRuleFile.Size = New System.Drawing.Size(205, 20)
        Me.TextBoxRuleFile.TabIndex = 6
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPageConfigure)
        Me.TabControl1.Controls.Add(Me.TabPageUtilities)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(313, 242)
        Me.TabControl1.TabIndex = 2
        '
        'TabPageConfigure
        '
        Me.TabPageConfigure.Controls.Add(Me.TableLayoutPanel1)
        Me.TabPageConfigure.Location = New System.Drawing.Point(4, 22)
        Me.TabPageConfigure.Name = "TabPageConfigure"
        Me.TabPageConfigure.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageConfigure.Size = New System.Drawing.Size(305, 216)
        Me.TabPageConfigure.TabIndex = 0
        Me.TabPageConfigure.Text = "Configuration"
        Me.TabPageConfigure.UseVisualStyleBackColor = True
        '
        'TabPageUtilities
        '
        Me.TabPageUtilities.Controls.Add(Me.TableLayoutPanel2)
        Me.TabPageUtilities.Location = New System.Drawing.Point(4, 22)
        Me.TabPageUtilities.Name = "TabPageUtilities"
        Me.TabPageUtilities.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageUtilities.Size = New System.Drawing.Size(305, 216)
        Me.TabPageUtilities.TabIndex = 1
        Me.TabPageUtilities.Text = "Utilities"
        Me.TabPageUtilities.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.LinkLabelBrowser, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.LinkLabelShowWindows, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.LinkLabelUser, 0, 2)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 5
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(299, 210)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'LinkLabelBrowser
        '
        Me.LinkLabelBrowser.AutoSize = True
        Me.LinkLabelBrowser.Location = New System.Drawing.Point(3, 0)
        Me.LinkLabelBrowser.Name = "LinkLabelBrowser"
        Me.LinkLabelBrowser.Size = New System.Drawing.Size(161, 13)
        Me.LinkLabelBrowser.TabIndex = 0
        Me.LinkLabelBrowser.TabStop = True
        Me.LinkLabelBrowser.Text = "Open document archive browser"
        '
        'LinkLabelShowWindows
        '
        Me.LinkLabelShowWindows.AutoSize = True
        Me.LinkLabelShowWindows.Location = New System.Drawing.Point(3, 30)
        Me.LinkLabelShowWindows.Name = "LinkLabelShowWindows"
        Me.LinkLabelShowWindows.Size = New System.Drawing.Size(123, 13)
        Me.LinkLabelShowWindows.TabIndex = 1
        Me.LinkLabelShowWindows.TabStop = True
        Me.LinkLabelShowWindows.Text = "Show available windows"
        '
        'LinkLabelUser
        '
        Me.LinkLabelUser.AutoSize = True
        Me.LinkLabelUser.Location = New System.Drawing.Point(3, 60)
        Me.LinkLabelUser.Name = "LinkLabelUser"
        Me.LinkLabelUser.Size = New System.Drawing.Size(131, 13)
        Me.LinkLabelUser.TabIndex = 2
        Me.LinkLabelUser.TabStop = True
        Me.LinkLabelUser.Text = "Show active user identifier"
        '
        'TimerFgWindow
        '
        '
        'FormConfigure
        '
        Me.AcceptButton = Me.ButtonOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(406, 242)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Panel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "FormConfigure"
        Me.Text = "Configuration"
        Me.Panel1.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPageConfigure.ResumeLayout(False)
        Me.TabPageUtilities.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelServer As System.Windows.Forms.Label
    Friend WithEvents TextBoxServerAddress As System.Windows.Forms.TextBox
    Friend WithEvents LabelLogin As System.Windows.Forms.Label
    Friend WithEvents TextBoxLogin As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxPassword As System.Windows.Forms.TextBox
    Friend WithEvents LabelPassword As System.Windows.Forms.Label
    Friend WithEvents CheckBoxShowPassword As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxNotifications As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxLogDetail As System.Windows.Forms.CheckBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPageConfigure As System.Windows.Forms.TabPage
    Friend WithEvents TabPageUtilities As System.Windows.Forms.TabPage
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelRuleFile As System.Windows.Forms.Label
    Friend WithEvents TextBoxRuleFile As System.Windows.Forms.TextBox
    Friend WithEvents TimerFgWindow As System.Windows.Forms.Timer
    Friend WithEvents LinkLabelBrowser As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabelShowWindows As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabelUser As System.Windows.Forms.LinkLabel
    Friend WithEvents ButtonHelp As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
