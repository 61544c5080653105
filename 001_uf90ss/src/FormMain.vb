''' <summary>
''' Configuration and log window for a background server, which runs headless when the "start"
''' argument is present. Otherwise, on load it restores the window, fills the fields and data-source
''' grid from the local INI file, and starts two timers. TimerLog polls the log file and shows its
''' tail, while TimerConfig keeps the button states current and keeps a blank grid row available.
''' Start and Stop either run net start/stop for the installed service or call Module1's in-process
''' server routines. Save writes the fields and complete grid rows back to the INI in the same
''' formats that load reads.
''' </summary>
Public Class FormMain
    Private Sub FormMain_FormClosed(sender As System.Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Geometry is saved only in interactive mode, matching the restore on load; in "start"
        ' mode the form is minimized and hidden, so that state is never recorded.
        If Not Module1.ArgExists("start") Then
            Call Module1.SaveWindow(Me, "")
        End If
    End Sub
    Private Sub FormMain_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' A running listener is stopped before the form goes away, so closing the window also
        ' shuts down the in-process server.
        If Module1.ListenerThread.IsBusy Then Call Module1.StopServer()
    End Sub
    Private Sub FormMain_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        Const Delimiters As String = vbCrLf
        Dim Row As DataGridViewRow
        Dim Source As String
        Dim ConnectionString As String
        Dim Marker As Integer
        ' In "start" mode nothing is loaded and neither timer is enabled, so the log view and
        ' buttons are never refreshed.
        If Module1.ArgExists("start") Then
            Me.WindowState = FormWindowState.Minimized
        Else
            Call Module1.RestoreWindow(Me, "")
            Call Me.EnableButtons()
            ' The port falls back to 27291 when the INI has no value.
            Me.txtPort.Text = Module1.ReadINI(Module2.LocalINI, "Config", "port", 27291.ToString)
            Me.txtGhostscript.Text = Module1.ReadINI(Module2.LocalINI, "Config", "ghostscript", "")
            Me.txtMagick.Text = Module1.ReadINI(Module2.LocalINI, "Config", "magick", "")
            ' Only the exact string "1" checks the box; btnSave writes "1" or "0".
            Me.chkLogDetail.Checked = Module1.ReadINI(Module2.LocalINI, "Config", "logdetail", "") = "1"
            Dim DataSources() As String = New String() {}
            ' The whole DataSources section is read as one value (empty key) and split on CRLF
            ' into name=connection lines, the layout btnSave writes.
            DataSources = Split(Module1.ReadINI(Module2.LocalINI, "DataSources", "", ""), Delimiters)
            For Each Item In DataSources
                ' IndexOf > 0 needs at least one character before the first '='. For example,
                ' "Sales=Provider=X;Data Source=Y" splits at index 5 into "Sales" and
                ' "Provider=X;Data Source=Y", so connection strings may contain '='.
                If Item.IndexOf("=") > 0 Then
                    Marker = Item.IndexOf("=")
                    Source = Item.Substring(0, Marker)
                    ConnectionString = Item.Substring(Marker + 1)
                    Row = New DataGridViewRow
                    Row.CreateCells(Me.DataSources)
                    Row.Cells(0).Value = Source
                    Row.Cells(1).Value = ConnectionString
                    Me.DataSources.Rows.Add(Row)
                End If
            Next
            ' Appends the empty row users type new sources into.
            Call Me.ForceAvailableRow()
            Me.Tabs.SelectTab("tabLog")
            Me.TimerConfig.Enabled = True
            Me.TimerLog.Enabled = True
        End If
    End Sub
    Private Sub TimerLog_Tick(sender As System.Object, e As System.EventArgs) Handles TimerLog.Tick
        ' Static keeps the last seen write time across ticks, so the file is reread only after it
        ' changes.
        Static LastLogWrite As Date
        Dim LogData As String = ""
        Dim Stream As System.IO.FileStream
        Dim Data() As Byte = {}
        Dim Truncated As Boolean = False
        ' Buttons are refreshed on every tick, even when the log is unchanged.
        Call Me.EnableButtons()
        If System.IO.File.Exists(Module2.LogFile) Then
            If System.IO.File.GetLastWriteTime(Module2.LogFile) <> LastLogWrite Then
                Try
                    Stream = System.IO.File.OpenRead(Module2.LogFile)
                    If Stream.Length > 100000 Then
                        ReDim Data(0 To 99999)
                        ' Logs over 100000 bytes are shown only from their last 100000 bytes, so
                        ' the text box never holds more than that.
                        Stream.Seek(-100000, System.IO.SeekOrigin.End)
                        Stream.Read(Data, 0, 100000)
                        Truncated = True
                    Else
                        ReDim Data(0 To Stream.Length)
                        Stream.Read(Data, 0, Stream.Length)
                    End If
                    Stream.Close()
                    ' Module1.isoLatin1 converts the raw bytes to text.
                    LogData = Module1.isoLatin1.GetChars(Data)
                    ' A cut tail usually starts mid-line, so the text up to the first LF is
                    ' dropped; with no LF, InStr gives 0 and Mid keeps everything.
                    If Truncated Then LogData = Mid(LogData, InStr(LogData, vbLf) + 1)
                    Me.txtLog.Text = LogData
                    ' Moving the caret to the end and scrolling keeps the newest entries in view.
                    Me.txtLog.SelectionStart = Me.txtLog.TextLength
                    Me.txtLog.ScrollToCaret()
                    ' The time is stored only after a successful read; failures are swallowed, and
                    ' the next tick retries because LastLogWrite is unchanged.
                    LastLogWrite = System.IO.File.GetLastWriteTime(Module2.LogFile)
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub
    Private Sub btnStart_Click(sender As System.Object, e As System.EventArgs) Handles btnStart.Click
        Dim SrvResult As Integer
        ' Disabled at once so the button can't be clicked twice while starting; EnableButtons then
        ' sets it from the actual server state.
        Me.btnStart.Enabled = False
        If Module1.IsService Then
            ' For the installed service, a hidden command shell runs net start and the call waits
            ' for it; the returned value is not used.
            SrvResult = Shell(Module2.ComSpec & " /c net start ""UnForm 9.0 Support Server""", vbHide, True)
        Else
            Call Module1.StartServer()
        End If
        Call Me.EnableButtons()
    End Sub
    Private Sub btnStop_Click(sender As System.Object, e As System.EventArgs) Handles btnStop.Click
        Dim SrvResult As Integer
        Me.btnStop.Enabled = False
        If Module1.IsService Then
            SrvResult = Shell(Module2.ComSpec & " /c net stop ""UnForm 9.0 Support Server""", vbHide, True)
        Else
            Call Module1.StopServer()
        End If
        Call Me.EnableButtons()
    End Sub
    Private Sub btnSave_Click(sender As System.Object, e As System.EventArgs) Handles btnSave.Click
        Call Module1.WriteINI(Module2.LocalINI, "Config", "port", Me.txtPort.Text)
        Call Module1.WriteINI(Module2.LocalINI, "Config", "ghostscript", Me.txtGhostscript.Text)
        Call Module1.WriteINI(Module2.LocalINI, "Config", "magick", Me.txtMagick.Text)
        Call Module1.WriteINI(Module2.LocalINI, "Config", "logdetail", IIf(Me.chkLogDetail.Checked, "1", "0"))
        ' The flag is also copied to Module1.LogDetail, not only written to the INI.
        Module1.LogDetail = Me.chkLogDetail.Checked
        Dim Sources As String = ""
        ' Rows missing either cell, including the blank new row, are skipped; the joined lines
        ' replace the section as one value.
        For Each Row As DataGridViewRow In Me.DataSources.Rows
            If Row.Cells(0).Value > "" And Row.Cells(1).Value > "" Then
                Sources += Row.Cells(0).Value + "=" + Row.Cells(1).Value + vbCrLf
            End If
        Next
        Call Module1.WriteINI(Module2.LocalINI, "DataSources", "", Sources)
    End Sub
    Private Sub btnGSBrowse_Click(sender As System.Object, e As System.EventArgs) Handles btnGSBrowse.Click
        Dim Dlg As System.Windows.Forms.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Dlg.CheckFileExists = True
        Dlg.FileName = Me.txtGhostscript.Text
        ' With no current path, browsing starts under Program Files; otherwise it starts in the
        ' folder of the current path.
        If Dlg.FileName = "" Then
            Dlg.InitialDirectory = Environ("ProgramFiles")
        Else
            Dlg.InitialDirectory = Module2.DirName(Dlg.FileName)
        End If
        ' The filter description comes from the message table, and the pattern is *.exe.
        Dlg.Filter = Module1.GetMsg(Me.Name, "EXEFilter", "") + "|*.exe"
        Dlg.Title = Module1.GetMsg(Me.Name, "GSBrowse", "")
        If Dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.txtGhostscript.Text = Dlg.FileName
        End If
        Dlg = Nothing
    End Sub
    Private Sub btnIMBrowse_Click(sender As System.Object, e As System.EventArgs) Handles btnIMBrowse.Click
        ' Same as the Ghostscript browse, but for txtMagick and with its own title message.
        Dim Dlg As System.Windows.Forms.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Dlg.CheckFileExists = True
        Dlg.FileName = Me.txtMagick.Text
        If Dlg.FileName = "" Then
            Dlg.InitialDirectory = Environ("ProgramFiles")
        Else
            Dlg.InitialDirectory = Module2.DirName(Dlg.FileName)
        End If
        Dlg.Filter = Module1.GetMsg(Me.Name, "EXEFilter", "") + "|*.exe"
        Dlg.Title = Module1.GetMsg(Me.Name, "IMBrowse", "")
        If Dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.txtMagick.Text = Dlg.FileName
        End If
        Dlg = Nothing
    End Sub
    ''' <summary>
    ''' A blank row is added only when every existing row has both cells filled, or when the grid
    ''' has no rows. It runs on load and on each TimerConfig tick, so a new blank row appears soon
    ''' after one is filled; errors from Add are ignored.
    ''' </summary>
    Private Sub ForceAvailableRow()
        Dim SafeToAdd As Boolean = True
        For Each Row As DataGridViewRow In Me.DataSources.Rows
            If Row.Cells(0).Value = "" Or Row.Cells(1).Value = "" Then SafeToAdd = False
        Next
        If SafeToAdd Then
            Try
                Me.DataSources.Rows.Add()
            Catch Ex As Exception
                ' Do nothing
            End Try
        End If
    End Sub
    Private Sub DataSources_RowsAdded(sender As System.Object, e As System.Windows.Forms.DataGridViewRowsAddedEventArgs) Handles DataSources.RowsAdded
        With Me.DataSources
            ' Every added row gets "..." in column 2 (connection builder) and "X" in column 3
            ' (delete), including blank rows from Rows.Add().
            .Rows(e.RowIndex).Cells(2).Value = "..."
            .Rows(e.RowIndex).Cells(3).Value = "X"
        End With
    End Sub
    Private Sub DataSources_CellClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataSources.CellClick
        ' Header clicks report RowIndex -1 and are ignored.
        If e.RowIndex < 0 Then Exit Sub
        With Me.DataSources
            Select Case e.ColumnIndex
                Case 2
                    ' The OLE DB Data Link dialog builds a connection string; PromptNew returns
                    ' Nothing on cancel, leaving the cell unchanged.
                    Dim objDlg As MSDASC.DataLinks = New MSDASC.DataLinks()
                    Dim objCon As ADODB.Connection = New ADODB.Connection()
                    objCon = objDlg.PromptNew
                    If objCon IsNot Nothing Then .Rows(e.RowIndex).Cells(1).Value = objCon.ConnectionString
                    objCon = Nothing
                Case 3
                    ' Deleting affects only the grid until Save is clicked; ForceAvailableRow
                    ' restores a blank row on a later tick if needed.
                    .Rows.RemoveAt(e.RowIndex)
            End Select
        End With
    End Sub
    ''' <summary>
    ''' The periodic refresh picks up server state changes made outside this form, such as by the
    ''' service.
    ''' </summary>
    Private Sub TimerConfig_Elapsed(sender As System.Object, e As System.Timers.ElapsedEventArgs) Handles TimerConfig.Elapsed
        Call Me.EnableButtons()
        Call Me.ForceAvailableRow()
    End Sub
    Private Sub lblGhostscript_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblGhostscript.LinkClicked
        OpenDocument("http://ghostscript.com")
    End Sub
    Private Sub lblMagick_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblMagick.LinkClicked
        OpenDocument("http://imagemagick.net")
    End Sub
    Private Sub EnableButtons()
        ' When running as a child of the server, all four service buttons stay disabled.
        If Module1.ChildOfServer Then
            Me.btnStart.Enabled = False
            Me.btnStop.Enabled = False
            Me.btnInstall.Enabled = False
            Me.btnUninstall.Enabled = False
        Else
            ' Start and Stop are kept mutually exclusive through IsServerRunning, and Install and
            ' Uninstall through IsService.
            Me.btnStop.Enabled = Module1.IsServerRunning
            Me.btnStart.Enabled = Not Me.btnStop.Enabled
            Me.btnUninstall.Enabled = Module1.IsService
            Me.btnInstall.Enabled = Not Me.btnUninstall.Enabled
        End If
    End Sub
    Private Sub btnHelp_Click(sender As System.Object, e As System.EventArgs) Handles btnHelp.Click
        ' The help file is expected in Module2.HomeFolder.
        Help.ShowHelp(Me, Module2.HomeFolder & "\uf90ss.chm")
    End Sub
    Private Sub btnInstall_Click(sender As System.Object, e As System.EventArgs) Handles btnInstall.Click
        ' "@name" in the confirmation message is replaced with the service name, and only Yes
        ' installs.
        If MsgBox(Module1.GetMsg("FormMain", "msgVerifyInstall", "").Replace("@name", "UnForm 9.0 Support Server"), MsgBoxStyle.Question + MsgBoxStyle.YesNo, Module1.QuestionTitle) = MsgBoxResult.Yes Then Call Module1.InstallService()
    End Sub
    Private Sub btnUninstall_Click(sender As System.Object, e As System.EventArgs) Handles btnUninstall.Click
        If MsgBox(Module1.GetMsg("FormMain", "msgVerifyUninstall", "").Replace("@name", "UnForm 9.0 Support Server"), MsgBoxStyle.Question + MsgBoxStyle.YesNo, Module1.QuestionTitle) = MsgBoxResult.Yes Then Call Module1.UninstallService()
    End Sub
    Private Sub FormMain_VisibleChanged(sender As System.Object, e As System.EventArgs) Handles Me.VisibleChanged
        ' Each time the form becomes visible in "start" mode it is hidden again, keeping it off
        ' screen.
        If Module1.ArgExists("start") Then
            Me.Visible = False
        End If
    End Sub
    Private Sub tabConfig_Click(sender As System.Object, e As System.EventArgs) Handles tabConfig.Click
    End Sub
End Class
