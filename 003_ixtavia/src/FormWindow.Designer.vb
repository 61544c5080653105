<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormWindow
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
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.ToolStripButtonPasteAll = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButtonClearAll = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButtonArchiveBrowse = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButtonHelp = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButtonLock = New System.Windows.Forms.ToolStripButton
        Me.PanelForms = New System.Windows.Forms.Panel
        Me.TimerStatus = New System.Timers.Timer
        Me.BackgroundFocus = New System.ComponentModel.BackgroundWorker
        Me.BackgroundClipboard = New System.ComponentModel.BackgroundWorker
        Me.BackgroundTitle = New System.ComponentModel.BackgroundWorker
        Me.ToolStrip1.SuspendLayout()
        CType(Me.TimerStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButtonPasteAll, Me.ToolStripButtonClearAll, Me.ToolStripButtonArchiveBrowse, Me.ToolStripButtonHelp, Me.ToolStripButtonLock})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(305, 25)
        Me.ToolStrip1.TabIndex = 0
        '
        'ToolStripButtonPasteAll
        '
        Me.ToolStripButtonPasteAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonPasteAll.Image = My.Resources.Resources.Paste16
        Me.ToolStripButtonPasteAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonPasteAll.Name = "ToolStripButtonPasteAll"
        Me.ToolStripButtonPasteAll.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButtonPasteAll.Text = "Paste All"
        '
        'ToolStripButtonClearAll
        '
        Me.ToolStripButtonClearAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonClearAll.Image = My.Resources.Resources.Delete16
        Me.ToolStripButtonClearAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonClearAll.Name = "ToolStripButtonClearAll"
        Me.ToolStripButtonClearAll.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButtonClearAll.Text = "Clear All"
        '
        'ToolStripButtonArchiveBrowse
        '
        Me.ToolStripButtonArchiveBrowse.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonArchiveBrowse.Image = My.Resources.Resources.Browse16
        Me.ToolStripButtonArchiveBrowse.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonArchiveBrowse.Name = "ToolStripButtonArchiveBrowse"
        Me.ToolStripButtonArchiveBrowse.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButtonArchiveBrowse.Text = "Open document browser"
        '
        'ToolStripButtonHelp
        '
        Me.ToolStripButtonHelp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonHelp.Image = My.Resources.Resources.Help16
        Me.ToolStripButtonHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonHelp.Name = "ToolStripButtonHelp"
        Me.ToolStripButtonHelp.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButtonHelp.Text = "Help on this form"
        '
        'ToolStripButtonLock
        '
        Me.ToolStripButtonLock.CheckOnClick = True
        Me.ToolStripButtonLock.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonLock.Image = My.Resources.Resources.Lock16
        Me.ToolStripButtonLock.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonLock.Name = "ToolStripButtonLock"
        Me.ToolStripButtonLock.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButtonLock.Text = "ToolStripButton1"
        '
        'PanelForms
        '
        Me.PanelForms.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelForms.Location = New System.Drawing.Point(0, 25)
        Me.PanelForms.Name = "PanelForms"
        Me.PanelForms.Size = New System.Drawing.Size(305, 232)
        Me.PanelForms.TabIndex = 1
        '
        'TimerStatus
        '
        Me.TimerStatus.Interval = 31
        Me.TimerStatus.SynchronizingObject = Me
        '
        'BackgroundFocus
        '
        Me.BackgroundFocus.WorkerReportsProgress = True
        Me.BackgroundFocus.WorkerSupportsCancellation = True
        '
        'BackgroundClipboard
        '
        Me.BackgroundClipboard.WorkerReportsProgress = True
        Me.BackgroundClipboard.WorkerSupportsCancellation = True
        '
        'BackgroundTitle
        '
        Me.BackgroundTitle.WorkerReportsProgress = True
        Me.BackgroundTitle.WorkerSupportsCancellation = True
        '
        'FormWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.ClientSize = New System.Drawing.Size(305, 257)
        Me.Controls.Add(Me.PanelForms)
        Me.Controls.Add(Me.ToolStrip1)
        Me.DoubleBuffered = True
        Me.MaximizeBox = False
        Me.Name = "FormWindow"
        Me.Text = "Window Monitor"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.TimerStatus, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButtonPasteAll As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonClearAll As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents PanelForms As System.Windows.Forms.Panel
    Friend WithEvents ToolStripButtonArchiveBrowse As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonLock As System.Windows.Forms.ToolStripButton
    Friend WithEvents TimerStatus As System.Timers.Timer
    Friend WithEvents BackgroundFocus As System.ComponentModel.BackgroundWorker
    Friend WithEvents BackgroundClipboard As System.ComponentModel.BackgroundWorker
    Friend WithEvents BackgroundTitle As System.ComponentModel.BackgroundWorker

End Class
