<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormActiveWindows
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
        Me.DataGridViewList = New System.Windows.Forms.DataGridView
        Me.ColumnEXEName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ColumnTitle = New System.Windows.Forms.DataGridViewTextBoxColumn
        CType(Me.DataGridViewList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DataGridViewList
        '
        Me.DataGridViewList.AllowUserToAddRows = False
        Me.DataGridViewList.AllowUserToDeleteRows = False
        Me.DataGridViewList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewList.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnEXEName, Me.ColumnTitle})
        Me.DataGridViewList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridViewList.Location = New System.Drawing.Point(0, 0)
        Me.DataGridViewList.MultiSelect = False
        Me.DataGridViewList.Name = "DataGridViewList"
        Me.DataGridViewList.ReadOnly = True
        Me.DataGridViewList.RowHeadersVisible = False
        Me.DataGridViewList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridViewList.Size = New System.Drawing.Size(292, 273)
        Me.DataGridViewList.TabIndex = 0
        '
        'ColumnEXEName
        '
        Me.ColumnEXEName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColumnEXEName.HeaderText = "Program"
        Me.ColumnEXEName.Name = "ColumnEXEName"
        Me.ColumnEXEName.ReadOnly = True
        Me.ColumnEXEName.Width = 71
        '
        'ColumnTitle
        '
        Me.ColumnTitle.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColumnTitle.HeaderText = "Title"
        Me.ColumnTitle.Name = "ColumnTitle"
        Me.ColumnTitle.ReadOnly = True
        '
        'FormActiveWindows
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 273)
        Me.Controls.Add(Me.DataGridViewList)
        Me.Name = "FormActiveWindows"
        Me.Text = "Active Windows"
        CType(Me.DataGridViewList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DataGridViewList As System.Windows.Forms.DataGridView
    Friend WithEvents ColumnEXEName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnTitle As System.Windows.Forms.DataGridViewTextBoxColumn

End Class
