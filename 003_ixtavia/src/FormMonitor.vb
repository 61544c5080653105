Imports System.IO
Imports ManagedWinapi.Windows

''' <summary>
''' The program's hidden main form: logs in, splits the rule file into jobs, follows the foreground
''' window and shows the window of the job whose detects it meets. Its tray icon gives the
''' notifications and the way out of the program.
''' </summary>
Public Class FormMonitor
    Inherits System.Windows.Forms.Form
    Private WithEvents Tray As New NotifyIcon
    Private WithEvents MenuExit As New ToolStripMenuItem
    Private WithEvents TimerWatch As New Timer With {.Interval = 250}
    Private Jobs As New List(Of ClassJob)
    Private LastHwnd As IntPtr

    Public Sub New()
        Tray.Icon = My.Resources.unf80
        Tray.Text = Application.ProductName
        Tray.ContextMenuStrip = New ContextMenuStrip
        MenuExit.Text = GetMsg("Main", "menuExit", "Exit")
        Tray.ContextMenuStrip.Items.Add(MenuExit)
        Tray.Visible = True
        MyFormMonitorHwnd = Me.Handle.ToInt32
    End Sub

    Public Sub TryConnect()
        Dim rules As String = ""
        Connected = HTTPClient.TestConnection()
        If Not Connected Then Exit Sub
        If Not HTTPClient.GetRuleFile(rules) Then Exit Sub
        ' Each rule set starts with a "[name]" line.
        Dim job As ClassJob = Nothing
        For Each line As String In Split(Replace(rules, vbCr, ""), vbLf)
            If line.StartsWith("[") And line.TrimEnd().EndsWith("]") Then
                job = New ClassJob
                job.Name = Mid(line.TrimEnd(), 2, line.TrimEnd().Length - 2)
                Jobs.Add(job)
            ElseIf Not job Is Nothing Then
                job.RuleSet &= line & vbLf
            End If
        Next
        For Each job In Jobs
            job.ParseRuleSet()
            If My.Settings.LogDetail Then LogMsg(job.Name & ": " & job.GetDetects())
        Next
        TimerWatch.Start()
    End Sub

    ''' <summary>
    ''' A window of another program that a job takes gets that job's window; any other foreground
    ''' window hides them. The program's own windows change nothing.
    ''' </summary>
    Private Sub TimerWatch_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TimerWatch.Tick
        Dim fg As SystemWindow = SystemWindow.ForegroundWindow
        If fg.HWnd = LastHwnd Then Exit Sub
        LastHwnd = fg.HWnd
        If fg.HWnd = IntPtr.Zero Then Exit Sub
        For Each f As Form In Application.OpenForms
            If f.Handle = fg.HWnd Then Exit Sub
        Next
        Dim taken As ClassJob = Nothing
        For Each job As ClassJob In Jobs
            Try
                If taken Is Nothing AndAlso Not job.InActive AndAlso job.PerformDetects(fg) Then taken = job
            Catch ex As Exception
                LogMsg(job.Name & ": " & ex.Message)
            End Try
        Next
        For Each job As ClassJob In Jobs
            If job Is taken Then
                job.AttachedWindow.MonitorHwnd = fg.HWnd.ToInt32
                MyFormWindow = job.AttachedWindow
                MyFormWindowHwnd = MyFormWindow.Handle.ToInt32
                If Not MyFormWindow.Visible Then LogMsg(GetMsg("Main", "msgJobShown").Replace("@title", fg.Title).Replace("@job", job.Name))
                MyFormWindow.Show()
            ElseIf job.AttachedWindow.Visible Then
                job.AttachedWindow.Hide()
            End If
        Next
    End Sub

    ''' <summary>
    ''' The top-level windows that have a title, one "title TAB program" line each.
    ''' </summary>
    Public Shared Function AllValidWindows() As String
        Dim s As String = ""
        For Each w As SystemWindow In SystemWindow.AllToplevelWindows
            Try
                If w.Title > "" Then s &= w.Title & vbTab & w.Process.ProcessName & vbNewLine
            Catch ex As Exception
            End Try
        Next
        Return s
    End Function

    Public Sub ShowNotification(ByVal text As String, Optional ByVal title As String = "")
        If title = "" Then title = MessageTitle
        LogMsg(text)
        If My.Settings.ShowNotifications Then Tray.ShowBalloonTip(5000, title, text, ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' Appends a dated line to ixtavia.log in the user data folder.
    ''' </summary>
    Public Sub LogMsg(ByVal text As String)
        File.AppendAllText(UserDataPath & "\ixtavia.log", Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & text & vbCrLf, isoLatin1)
    End Sub

    Private Sub MenuExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuExit.Click
        TimerWatch.Stop()
        Tray.Visible = False
        Application.Exit()
    End Sub
End Class
