' A Windows Forms window for managing a local server: it gates the status and activation tabs
' behind license acceptance, turns a serial number and PIN into activation keys, starts, stops and
' installs the server as a service, and polls its processes into a grid. Most text box edits run
' EnableButtons, and EnableToolbar runs from EnableTabs and every TimerStatus tick, so button
' states follow input and server state. The activation buttons share one route: keys are written
' into the live key boxes, then btnLicLiveManual is clicked in code to activate and write the
' license file.
Imports System.Management
Imports Microsoft.Win32
Imports System.Web

Public Class FormMain

    Dim INIEditor As New Process

    ''' <summary>
    ''' Re-evaluates the license buttons each time the window regains focus, covering state that
    ''' changed while another window was active.
    ''' </summary>
    Private Sub FormMain_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        EnableButtons()
    End Sub

    Private Sub FormMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        SaveWindow(Me, "")
    End Sub

    Private Sub txtLicDemoK1_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtLicDemoK1.TextChanged
        EnableButtons()
    End Sub

    ''' <summary>
    ''' A comparison against "" is true only for non-empty text. Serial must be at least 5
    ''' characters and PIN exactly 4, both after the trimming done in their TextChanged handlers.
    ''' </summary>
    Private Sub EnableButtons()
        btnLicAutoDemo.Enabled = True
        btnLicManualDemo.Enabled = (txtLicDemoK1.Text > "" And txtLicDemoK2.Text > "")
        btnLicPerm.Enabled = (txtSN.Text.Length >= 5 And txtPIN.Text.Length = 4)
        btnLicTemp.Enabled = btnLicPerm.Enabled
        btnLicLiveManual.Enabled = (txtLicLiveK1.Text > "" And txtLicLiveK2.Text > "" And txtLicLiveK3.Text > "")
    End Sub

    Private Sub txtLicDemoK2_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtLicDemoK2.TextChanged
        EnableButtons()
    End Sub

    Private Sub txtLicLiveK1_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtLicLiveK1.TextChanged
        EnableButtons()
    End Sub

    Private Sub txtLicLiveK2_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtLicLiveK2.TextChanged
        EnableButtons()
    End Sub

    Private Sub txtLicLiveK3_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtLicLiveK3.TextChanged
        EnableButtons()
    End Sub

    Private Sub txtSN_LostFocus(sender As Object, e As System.EventArgs) Handles txtSN.LostFocus
        ' Keeps only the digits, with a leading "0" so the empty case still parses. For example,
        ' "uf-123" gives "0123", which becomes 123 and then "UF0000123". An empty box becomes
        ' "UF0000000".
        Dim n As String = "0"
        If txtSN.Text > "" Then
            For j As Integer = 1 To txtSN.TextLength Step 1
                If InStr("0123456789", Mid(txtSN.Text, j, 1)) > 0 Then
                    n &= Mid(txtSN.Text, j, 1)
                End If
            Next
        End If
        txtSN.Text = "UF" & Format(CInt(n), "0000000")
    End Sub

    Private Sub txtSN_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtSN.TextChanged
        ' Assigning the trimmed value raises TextChanged again only if it differs, and the second
        ' pass changes nothing, so the recursion stops after one round.
        txtSN.Text = Trim(txtSN.Text)
        EnableButtons()
    End Sub

    Private Sub txtPIN_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtPIN.TextChanged
        txtPIN.Text = Trim(txtPIN.Text)
        EnableButtons()
    End Sub

    Private Sub FormMain_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        ' Enforces a minimum window size of 640 by 480 on every resize.
        If Me.Width < 640 Then
            Me.Width = 640
        End If
        If Me.Height < 480 Then
            Me.Height = 480
        End If
    End Sub

    Private Sub btnLicAutoDemo_Click(sender As System.Object, e As System.EventArgs) Handles btnLicAutoDemo.Click
        ' Uses a fixed built-in key pair, so the automatic demo needs no user input, unlike
        ' btnLicManualDemo.
        Dim k1 As String = ""
        Dim k2 As String = ""
        k1 = "5C4Y0-R38LR-PQXG3-X1SG1-B8Z6W"
        k2 = "5C4Y0-4XHNN-S75FR-PCPAY-TS174"
        DoActivation(k1, k2)
    End Sub

    Private Sub btnLicManualDemo_Click(sender As System.Object, e As System.EventArgs) Handles btnLicManualDemo.Click
        DoActivation(txtLicDemoK1.Text, txtLicDemoK2.Text)
    End Sub

    Private Sub EnableToolbar()
        ' IsServerRunning is queried once so all toolbar states come from the same reading. Start
        ' and the running-only buttons are always opposites.
        Dim IsRunning As Boolean = IsServerRunning()
        btnStart.Enabled = Not (IsRunning)
        btnStop.Enabled = IsRunning
        btnStopAll.Enabled = IsRunning
        btnBrowseServer.Enabled = IsRunning
        btnVersion.Enabled = IsRunning
        ' Exactly one of install and uninstall is enabled, depending on whether IsService reports
        ' the service as present.
        If IsService() Then
            btnServiceUninstall.Enabled = True
            btnServiceInstall.Enabled = False
        Else
            btnServiceInstall.Enabled = True
            btnServiceUninstall.Enabled = False
        End If
    End Sub

    Private Sub btnStart_Click(sender As System.Object, e As System.EventArgs) Handles btnStart.Click
        ' Mid(..., 3) drops the first two characters, such as the "UF" prefix. Because the rest is
        ' a fixed 7-digit string, string order matches numeric order: "UF0191234" yields
        ' "0191234", which passes. Any value outside the range shows msgNeedLicense and stops.
        If Mid(CurrentSSN, 3) < "0190000" Or Mid(CurrentSSN, 3) > "0199999" Then
            MsgBox(GetMsg(Me.Name, "msgNeedLicense", ""), MsgBoxStyle.Information, MessageTitle)
            Exit Sub
        End If
        ' These are disabled before StartServer, and later EnableToolbar calls set them again from
        ' the actual running state.
        btnStart.Enabled = False
        btnBrowseServer.Enabled = False

        StartServer()
    End Sub

    Private Sub btnStop_Click(sender As System.Object, e As System.EventArgs) Handles btnStop.Click
        ' The wait cursor is shown only around StopServer, which runs synchronously on the UI
        ' thread.
        If MsgBox(GetMsg(Me.Name, "msgStopConfirm", ""), MsgBoxStyle.YesNo, QuestionTitle) = MsgBoxResult.Yes Then
            btnStop.Enabled = False
            btnStopAll.Enabled = False
            btnBrowseServer.Enabled = False
            Me.Cursor = Cursors.WaitCursor
            StopServer()
            Me.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub FormMain_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' The window position is restored before captions are loaded. SaveWindow in FormClosing
        ' uses the same empty key.
        RestoreWindow(Me, "")
        LoadCaptions(Me, Me.Name)

        ' Toolbar buttons stay off until EnableTabs, once the license is accepted, calls
        ' EnableToolbar.
        btnStart.Enabled = False
        btnStop.Enabled = False
        btnServiceInstall.Enabled = False
        btnServiceUninstall.Enabled = False


        Dim txt1 As String = ""
        Dim txt2 As String = ""
        ' GetSystemID fills both strings through its ByRef parameters.
        GetSystemID(txt1, txt2)
        txtSystemID.Text = txt1
        txtMachineClass.Text = txt2

        txtLicense.Text = My.Resources.licensew
        txtSN.Text = GetCurrentSN()
        EnableTabs()

        grpLicDemoManual.Visible = False

    End Sub

    Private Sub btnBrowseServer_Click(sender As System.Object, e As System.EventArgs) Handles btnBrowseServer.Click
        ' Reads the port and TLS flag from the server INI file, defaulting to 8284 and plain http.
        ' Only a secure value of exactly "1" selects https.
        Dim port As String = ReadINI(HomeFolder & "\" & SERVERINI, "apache", "port", "8284")
        OpenDocument(CStr(IIf(ReadINI(HomeFolder & "\" & SERVERINI, "apache", "secure", "0") <> "1", "http://", "https://")) & _
                                                                      "127.0.0.1" & _
                                                                      ":" & port)
    End Sub

    Private Sub btnLicPerm_Click(sender As System.Object, e As System.EventArgs) Handles btnLicPerm.Click
        Dim k1 As String = ""
        Dim k2 As String = ""
        Dim k3 As String = ""
        ' The True or False argument is the only difference from btnLicTemp. Here the keys are
        ' applied only when k1 comes back non-empty.
        GetActivationKeys(txtSN.Text, txtPIN.Text, False, k1, k2, k3)
        If k1 <> "" Then
            ' Setting these boxes runs EnableButtons through their TextChanged handlers, which
            ' enables btnLicLiveManual before PerformClick.
            txtLicLiveK1.Text = k1
            txtLicLiveK2.Text = k2
            txtLicLiveK3.Text = k3
            btnLicLiveManual.PerformClick()
            MsgBox(GetMsg(Me.Name, "msgActivated", ""), MsgBoxStyle.Information, MessageTitle)
        End If
    End Sub

    Private Sub btnLicTemp_Click(sender As System.Object, e As System.EventArgs) Handles btnLicTemp.Click
        Dim k1 As String = ""
        Dim k2 As String = ""
        Dim k3 As String = ""
        GetActivationKeys(txtSN.Text, txtPIN.Text, True, k1, k2, k3)
        txtLicLiveK1.Text = k1
        txtLicLiveK2.Text = k2
        txtLicLiveK3.Text = k3
        btnLicLiveManual.PerformClick()
    End Sub

    Private Sub btnLicLiveManual_Click(sender As System.Object, e As System.EventArgs) Handles btnLicLiveManual.Click
        ' Key 1 and key 2 go to DoActivation, and key 3 is stored with the serial by WriteLicFile.
        DoActivation(txtLicLiveK1.Text, txtLicLiveK2.Text)
        WriteLicFile(txtSN.Text, "", txtLicLiveK3.Text)
    End Sub

    Private Sub btnServiceInstall_Click(sender As System.Object, e As System.EventArgs) Handles btnServiceInstall.Click
        ' This is the same license-range check as btnStart_Click.
        If Mid(CurrentSSN, 3) < "0190000" Or Mid(CurrentSSN, 3) > "0199999" Then
            MsgBox(GetMsg(Me.Name, "msgNeedLicense", ""), MsgBoxStyle.Information, MessageTitle)
            Exit Sub
        End If
        ' The form comes from My.Forms, so after Dispose and Nothing, the next access creates a
        ' fresh instance with empty login fields.
        Dim frm As FormSvcInstall = My.Forms.FormSvcInstall
        If frm.ShowDialog() = DialogResult.OK Then
            Me.Cursor = Cursors.WaitCursor
            InstallService(frm.txtLogin.Text, frm.txtPassword.Text)
            Me.Cursor = Cursors.Default
        End If
        frm.Dispose()
        frm = Nothing
    End Sub

    Private Sub btnServiceUninstall_Click(sender As System.Object, e As System.EventArgs) Handles btnServiceUninstall.Click
        ' With a /Force command-line argument, OrElse skips the confirmation box entirely.
        If ArgExists("/Force") OrElse MsgBox(GetMsg(Me.Name, "msgConfirmUninstall", ""), MsgBoxStyle.YesNo, QuestionTitle) = MsgBoxResult.Yes Then
            Me.Cursor = Cursors.WaitCursor
            UninstallService()
            Me.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub btnHelp_Click(sender As System.Object, e As System.EventArgs)
        Help.ShowHelp(Me, HelpFile, HelpNavigator.Topic, "/Main_Window.htm")
    End Sub

    Private Sub btnManual_Click(sender As System.Object, e As System.EventArgs) Handles btnManual.Click
        OpenDocument(HomeFolder & "\web\en-us\documentation\index.html")
    End Sub

    Private Sub btnAcceptLicense_Click(sender As System.Object, e As System.EventArgs) Handles btnAcceptLicense.Click
        ' The acceptance timestamp is written to a file so acceptance persists across runs.
        ' EnableTabs then restores the hidden tabs.
        PutFile(LicenseAccFile, Now().ToString)
        LicenseAccepted = True
        EnableTabs()
    End Sub

    Private Sub EnableTabs()

        If Not LicenseAccepted Then
            ' Until acceptance, only the license tab remains, so activation and server controls
            ' cannot be reached.
            Tabs.TabPages.Remove(tabActivate)
            Tabs.TabPages.Remove(tabStatus)
            lblAccepted.Text = ""
            btnAcceptLicense.Enabled = True
            tabLicense.Show()
            Tabs.SelectTab("tabLicense")
        Else
            ' The Contains checks prevent duplicate pages when EnableTabs runs again. Inserting at
            ' 0 and then 1 puts Status first and Activate second.
            If Not Tabs.TabPages.Contains(tabStatus) Then
                Tabs.TabPages.Insert(0, tabStatus)
            End If
            If Not Tabs.TabPages.Contains(tabActivate) Then
                Tabs.TabPages.Insert(1, tabActivate)
            End If
            lblAccepted.Text = GetMsg("FormMain", "msgAccepted", "").Replace("@1", GetFile(HomeFolder & "\licacc.txt"))
            btnAcceptLicense.Enabled = False
            EnableToolbar()
        End If
    End Sub

    Private Sub Toolbar_ItemClicked(sender As System.Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles Toolbar.ItemClicked

    End Sub

    Private Sub TimerStatus_Tick(sender As System.Object, e As System.EventArgs) Handles TimerStatus.Tick

        ' The Static local keeps the previous output between ticks, so the grid is rebuilt only
        ' when GetProcesses returns something different.
        Static lastInfo As String = ""

        Dim info As String = GetProcesses()
        If info <> lastInfo Then
            lastInfo = info

            With gridStatus
                .Rows.Clear()
                If info > "" Then
                    ' Rows are separated by LF and columns by tab. Lines with no tab, or whose
                    ' first tab is at position 0, are skipped.
                    Dim lines() As String = info.Split(Chr(10))
                    For j As Integer = 0 To lines.Length - 1 Step 1
                        If lines(j).IndexOf(vbTab) > 0 Then
                            Dim fields() As String = lines(j).Split(Chr(9))
                            .Rows.Add(fields)
                        End If
                    Next
                End If

            End With
        End If
        ' This runs on every tick, even when the grid is unchanged, so the toolbar follows the
        ' server state.
        EnableToolbar()

    End Sub

    Private Sub btnStopAll_Click(sender As System.Object, e As System.EventArgs) Handles btnStopAll.Click
        If MsgBox(GetMsg(Me.Name, "msgStopAllConfirm", ""), MsgBoxStyle.YesNo, QuestionTitle) = MsgBoxResult.Yes Then
            btnStart.Enabled = False
            btnStop.Enabled = False
            btnStopAll.Enabled = False
            btnBrowseServer.Enabled = False
            Me.Cursor = Cursors.WaitCursor
            StopServerAll()
            Me.Cursor = Cursors.Default
            ' This refreshes only the license buttons. The toolbar is re-enabled by the next
            ' TimerStatus tick through EnableToolbar.
            EnableButtons()
        End If
    End Sub

    Private Sub btnSS_Click(sender As System.Object, e As System.EventArgs) Handles btnSS.Click
        Process.Start(HomeFolder & "\supserver\uf90ss.exe")
    End Sub

    Private Sub btnVersion_Click(sender As System.Object, e As System.EventArgs) Handles btnVersion.Click
        ' Wait is False, so the version command starts in its own window and this handler returns
        ' at once.
        Shell(HomeFolder & "\uf90c.exe" & " -v", AppWinStyle.NormalFocus, False, -1)
    End Sub

End Class
