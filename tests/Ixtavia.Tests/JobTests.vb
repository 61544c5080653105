Imports System.IO
Imports Xunit

' One test per job, each starting ixtavia as a user does, against the ixserver stand-in.
<Collection("desk")>
Public Class JobTests
    ''' <summary>
    ''' Set once by the constructor; every helper and test here goes through this one instance.
    ''' </summary>
    Private D As Desk

    Public Sub New(ByVal desk As Desk)
        D = desk
    End Sub

    ''' <summary>
    ''' Waits for both the rule-file line and the "other: " job line, so the rules are parsed before
    ''' a test acts. The job lines are missing when logdetail is False, so a test that turns
    ''' logdetail off must call StartIx itself.
    ''' </summary>
    Private Function Started(Optional ByVal home As String = Nothing) As String
        If home Is Nothing Then home = D.NewHome()
        D.StartIx(home)
        Desk.WaitFor(Function() Desk.Log(home).Contains("Loaded rule file") AndAlso Desk.Log(home).Contains("other: "))
        Return home
    End Function

    ' A button of the job window, after the pointer brings the window up full size.
    ' A toolbar button of the job window w, x pixels from its left.
    Private Sub Tool(ByVal w As String, ByVal x As Integer)
        ' The fixed y of 13 lies inside the toolbar row, and the half-second pause lets the window
        ' respond to the pointer before the click lands.
        Desk.Xdo("mousemove --window " & w & " " & x & " 13 sleep 0.5 click 1")
    End Sub

    Private Sub Press(ByVal name As String)
        ' Hovers the job window before clicking, so the button is on screen when the click lands.
        D.Over("^Invoice lookup$", 300, 10)
        D.Click(name)
    End Sub

    <Fact>
    Public Sub ConfigureUntilSaved_PasswordEncrypted_CancelEnds_Windows()
        ' With an empty login, the program opens the Configuration dialog at start instead of
        ' logging in.
        Dim h As String = D.NewHome("login", "")
        D.StartIx(h)
        Dim w As String = D.Window("^Configuration$")
        ' 300,37 is the first field, and Tab moves on to login and then password. 578,15 is the
        ' button the later comment calls Save.
        Desk.Xdo("mousemove --window " & w & " 300 37 click 1 sleep 0.3 type --delay 20 " & D.Url)
        Desk.Xdo("key Tab sleep 0.3 type --delay 20 alice")
        Desk.Xdo("key Tab sleep 0.3 type --delay 20 secret")
        Desk.Xdo("mousemove --window " & w & " 578 15 click 1")
        Desk.WaitFor(Function() Desk.Log(h).Contains("Connected to " & D.Url))
        Dim reg As String = ""
        ' Rereads the values file until the URL appears, keeping the last text read in reg for the
        ' password check.
        Desk.WaitFor(Function()
                         reg = File.ReadAllText(Path.Combine(h, ".mono/registry/CurrentUser/software/ixtavia/ixtavia/defaults/values.xml"))
                         Return reg.Contains(D.Url)
                     End Function)
        ' The stored password must be at least 20 base64 characters, so the six-character plain
        ' text "secret" cannot match.
        Assert.Matches("name=""password""\s+type=""string"">[A-Za-z0-9+/=]{20,}<", reg)
        D.StopIx()
        ' -configure ends after its dialog: Save, and no login follows.
        Dim mark As Integer = D.Requests().Length
        ' mark is compared after exit, so any server request made after Save would fail the test.
        Dim c As Process = D.Run(Path.Combine(D.Root, "ixtavia"), Path.Combine(D.Repo, "003_ixtavia/src/bin/Debug/net48/ixtavia.exe") & " -configure", h)
        Desk.Xdo("mousemove --window " & D.Window("^Configuration$") & " 578 15 click 1")
        Assert.True(c.WaitForExit(15000))
        Assert.Equal(mark, D.Requests().Length)
        Dim p As Process = D.StartIx(D.NewHome("login", ""))
        ' 578,42 ends a normal start from the dialog, and the process must exit within 15 seconds.
        Desk.Xdo("mousemove --window " & D.Window("^Configuration$") & " 578 42 click 1")
        Assert.True(p.WaitForExit(15000))
        Assert.Contains("Rule Window 7" & vbTab & "xterm" & vbNewLine, ixtavia.FormMonitor.AllValidWindows())
    End Sub

    <Fact>
    Public Sub Connect_NotifiesAndSendsSessionCookie()
        ' Taken before the start, so the substring covers only this run's requests.
        Dim mark As Integer = D.Requests().Length
        Dim h As String = Started()
        Assert.Contains("Connected to " & D.Url, Desk.Log(h))
        Assert.Contains("cookie=$sesid=", D.Requests().Substring(mark))
        D.StopIx()
    End Sub

    <Fact>
    Public Sub RuleFile_FromServerIni_SplitIntoJobs()
        Dim log As String = Desk.Log(Started())
        Assert.Contains("Loaded rule file ix.rules", log)
        ' Each job line shows the job name, two numbers and its quoted pattern as read from the
        ' rule file.
        Assert.Contains("invoice: 0,1 ""~^ixjob""", log)
        Assert.Contains("other: 0,2 ""^XCLOCK""", log)
        D.StopIx()
    End Sub

    <Fact>
    Public Sub JobWindowFollowsForeground_ClosedStaysAway()
        Started()
        D.Over("^ixjob-a$")
        D.Window("^Invoice lookup$")
        D.Over("^plain-b$")
        ' Moving to another foreground window must hide the job window.
        Desk.WaitFor(Function() Not D.Shown("^Invoice lookup$"))
        D.Over("^ixjob-a$")
        D.CloseWindow("^Invoice lookup$")
        D.Window("^Ixtavia question$")
        D.Click("^Yes$")
        D.Over("^plain-b$")
        D.Over("^ixjob-a$")
        ' An absence has no event to wait for, so the test sleeps and then checks once.
        Threading.Thread.Sleep(1500)
        Assert.False(D.Shown("^Invoice lookup$"))
        D.StopIx()
    End Sub

    <Fact>
    Public Sub FieldsTakeCopiesTitleLookupsAndParsevalue()
        Dim h As String = Started()
        D.Over("^ixjob-a$")
        D.Window("^Invoice lookup$")
        D.Copy("12345")
        Desk.WaitFor(Function() Desk.Log(h).Contains("Lookup reply: 1"))
        D.Copy("abc")
        ' EndsWith makes sure reply 0 belongs to "abc" and not to the earlier reply for 12345.
        Desk.WaitFor(Function() Desk.Log(h).Contains("""abc""") AndAlso Desk.Log(h).EndsWith("Lookup reply: 0" & vbCrLf))
        Dim mark As Integer = D.Requests().Length
        Press("^PDF$")
        Desk.WaitFor(Function() D.Requests().Substring(mark).Contains("button=PDF"))
        ' Customer is sent as ABC although "abc" was copied. Carriage returns are stripped so the
        ' check does not depend on line endings.
        Assert.Contains("data=[*]" & vbLf & "Invoice=" & vbLf & "Digits=12345" & vbLf & "Customer=ABC" & vbLf & "Window=ixjob-a" & vbLf, D.Requests().Replace(vbCr, ""))
        D.StopIx()
    End Sub

    <Fact>
    Public Sub TextDroppedOnField_SentWithJob()
        Started()
        D.Over("^ixjob-a$")
        D.Over("^Invoice lookup$", 300, 10)
        ' The non-ASCII Ü checks that dropped text reaches the request unchanged.
        Assert.True(D.Drop("^Invoice lookup$", "^Dropped$", "drop 42 Ü"))
        Dim mark As Integer = D.Requests().Length
        Press("^PDF$")
        Desk.WaitFor(Function() D.Requests().Substring(mark).Contains("button=PDF"))
        Assert.Contains("Window=ixjob-a" & vbLf & "Dropped=drop 42 Ü" & vbLf, D.Requests().Substring(mark).Replace(vbCr, ""))
        D.StopIx()
    End Sub

    <Fact>
    Public Sub RunJob_PdfMessageErrorUnknown()
        Dim h As String = Started()
        D.Over("^ixjob-a$")
        D.Window("^Invoice lookup$")
        Press("^PDF$")
        Desk.WaitFor(Function() File.ReadAllText(D.Opened).Contains(".pdf"))
        ' The last .pdf line in D.Opened names the file that was opened, and that file must hold
        ' the request text.
        Dim pdf As String = File.ReadAllLines(D.Opened).Last(Function(l) l.EndsWith(".pdf"))
        Assert.Contains("(button=PDF)", File.ReadAllText(pdf))
        Press("^Message$")
        D.Window("^Ixtavia$")
        Assert.Contains("message: button=Message", Desk.Log(h))
        ' The message box has to be closed before the next button can be pressed.
        D.Click("^OK$")
        Press("^Error$")
        Desk.WaitFor(Function() Desk.Log(h).Contains("error: button=Error"))
        Press("^Other$")
        D.Window("^Ixtavia$")
        Assert.Contains("button=Other", D.Requests())
        D.StopIx()
    End Sub

    ' The unlocked window opens rolled up; once it expands, its named page shows the field.
    <Fact>
    Public Sub NamedPanelShownOnExpand_FieldRunsJob()
        Dim h As String = Started()
        D.Over("^ORDER 5001 Acme$")
        D.Over("^Run desk$", 300, 10)
        D.Copy("A-5001")
        ' Waits for the copied value to reach the field before clicking ">", which must open a URL
        ' carrying it.
        Desk.WaitFor(Function() Desk.Log(h).Contains("""A-5001"""))
        D.Click("^>$")
        Desk.WaitFor(Function() File.ReadAllText(D.Opened).Contains("/?fl=A-5001" & vbLf))
        D.StopIx()
    End Sub

    <Fact>
    Public Sub LockHelpBrowse()
        Dim h As String = Started()
        D.Over("^ixjob-a$")
        Dim w As String = D.Window("^Invoice lookup$")
        D.Over("^Invoice lookup$", 300, 10)
        Tool(w, 103)
        ' After the lock button, the pointer moves far away. A height of 100 pixels or more shows
        ' the window stayed full size.
        Desk.Xdo("mousemove 600 900 sleep 1")
        Assert.Matches("Geometry: [0-9]+x[1-9][0-9][0-9]", Desk.Xdo("getwindowgeometry " & w))
        Tool(w, 57)
        Desk.WaitFor(Function() File.ReadAllText(D.Opened).Contains(D.Url & vbLf))
        Tool(w, 80)
        D.Window("^Help: Invoice lookup$")
        D.CloseWindow("^Invoice lookup$")
        D.Click("^Yes$")
        ' Closing with Yes must store invoice-lock as True in the values file.
        Desk.WaitFor(Function() File.ReadAllText(Path.Combine(h, ".mono/registry/CurrentUser/software/ixtavia/ixtavia/defaults/values.xml")).Contains("invoice-lock"))
        Assert.Matches("invoice-lock""\s+type=""string"">True", File.ReadAllText(Path.Combine(h, ".mono/registry/CurrentUser/software/ixtavia/ixtavia/defaults/values.xml")))
        D.StopIx()
    End Sub

    <Fact>
    Public Sub NotificationsWhenEnabled_LogDetail()
        Started()
        D.Window("^Loaded rule file ix.rules$")
        D.StopIx()
        ' Waits for the first run's notification to go away, so the second run's check cannot see
        ' a leftover window.
        Desk.WaitFor(Function() Not D.Shown("^Loaded rule file ix.rules$"))
        ' NewHome takes name and value pairs, here turning off both notifications and log detail.
        Dim h As String = D.NewHome("serveraddress", D.Url, "login", "alice", "password", "secret", "shownotifications", "False", "logdetail", "False")
        D.StartIx(h)
        Desk.WaitFor(Function() Desk.Log(h).Contains("Loaded rule file"))
        Threading.Thread.Sleep(1500)
        Assert.False(D.Shown("^Loaded rule file ix.rules$"))
        Assert.DoesNotContain("invoice: ", Desk.Log(h))
        D.StopIx()
    End Sub

    <Fact>
    Public Sub SecondStartEnds()
        Dim h As String = Started()
        Dim second As Process = D.StartIx(h, True)
        Assert.True(second.WaitForExit(15000))
        ' The second start in the same home must exit by itself and leave exactly one ixtavia
        ' process running.
        Assert.True(D.Procs.Where(Function(p) p.StartInfo.FileName.EndsWith("ixtavia")).Count(Function(p) Not p.HasExited) = 1)
        D.StopIx()
    End Sub
End Class
