Imports System.IO
Imports Xunit
Imports ixtavia
Imports ManagedWinapi.Windows

' The rules the jobs rest on, called in this process against the same stand-in and windows.
<Collection("desk")>
Public Class RuleTests
    ''' <summary>
    ''' The shared "desk" fixture; the tests read its Url, Root, Srv, Requests and Opened members.
    ''' </summary>
    Private D As Desk
    Private Http As ClassHTTP

    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test starts from these settings: the
    ''' fixture's server address, an empty RuleFile and LogDetail off. ServerVersion is preset to
    ''' "9.0", which Login_Replies later expects TestConnection to restore from the server's reply.
    ''' </summary>
    Public Sub New(ByVal desk As Desk)
        D = desk
        With ixtavia.My.MySettings.Default
            .ServerAddress = D.Url : .Login = "alice" : .Password = "secret" : .RuleFile = "" : .LogDetail = False
        End With
        Module1.TempFolder = D.Root & "/"
        Module1.ServerVersion = "9.0"
        Http = New ClassHTTP
    End Sub

    ''' <summary>
    ''' Each call builds a fresh ClassJob, so detect lines never carry over between calls. The
    ''' result is PerformDetects on the first top-level window titled "Rule Window 7"; First throws
    ''' if that window is not open.
    ''' </summary>
    Private Function Detects(ByVal ParamArray lines() As String) As Boolean
        Dim j As New ClassJob
        For Each l As String In lines
            j.AddDetect(l)
        Next
        Return j.PerformDetects(SystemWindow.AllToplevelWindows.First(Function(w) w.Title = "Rule Window 7"))
    End Function

    <Fact>
    Public Sub Detects_PlainRegexCaseInsensitive()
        ' The full title matches but the bare prefix "Rule Window" does not. A leading ^ makes the
        ' text a case-insensitive pattern. Two detects on one line must both hold, and two lines
        ' fail together when either fails.
        Assert.True(Detects("detect 0,1,""Rule Window 7"""))
        Assert.False(Detects("detect 0,1,""Rule Window"""))
        Assert.True(Detects("detect 0,1,""^rule WINDOW 7"""))
        Assert.True(Detects("detect 0,0,""~^xterm Rule W"""))
        Assert.True(Detects("detect 0,2,""~^xter"", detect 0,3,""alice"""))
        Assert.False(Detects("detect 0,1,""Rule Window 7""", "detect 0,2,""ixtavia"""))
        Assert.False(Detects("detect 0,9,""Rule Window 7"""))
        ' A case-insensitive regex keeps the meaning of its upper-case escapes.
        Assert.True(Detects("detect 0,1,""^~^RULE WINDOW \S$"""))
    End Sub

    ''' <summary>
    ''' A "button" line yields a DragDropTarget, and style=nbtext sets NoButton. The written width 1
    ''' is expected back as 3. The comma inside the quoted match survives, and a bare parsevalue
    ''' becomes "*".
    ''' </summary>
    <Fact>
    Public Sub ButtonLines_Parse()
        Dim j As New ClassJob
        j.AddButton("button ""Cust"",style=nbtext,width=1,match=""^a,b$"",parsevalue", "P")
        ' A "dtcbutton" line yields an ActionButton: its first token is the caption, and the
        ' quotes around args are removed.
        j.AddButton("dtcbutton Go,name=go1,style=button,args=""-reply pdf"",tip=""a \""b\""""", "P")
        Dim b As ClassJob.UserButton = j.Buttons(0)
        Assert.Equal(ClassJob.UserButtonTypes.DragDropTarget, b.ButtonType)
        Assert.True(b.NoButton)
        Assert.Equal(3, b.Width)
        Assert.Equal("^a,b$", b.Match)
        Assert.Equal("*", b.ParseValue)
        b = j.Buttons(1)
        Assert.Equal(ClassJob.UserButtonTypes.ActionButton, b.ButtonType)
        Assert.Equal("Go", b.Caption)
        Assert.Equal("go1", b.Name)
        Assert.Equal("-reply pdf", b.Args)
    End Sub

    ''' <summary>
    ''' Each handler appends one word, so the final string checks both the order of the replies and
    ''' that each event fires exactly once.
    ''' </summary>
    <Fact>
    Public Sub Login_Replies()
        Dim seen As String = ""
        AddHandler Http.Connected, Sub() seen &= "connected "
        AddHandler Http.BadLogin, Sub() seen &= "badlogin "
        AddHandler Http.NotLicensed, Sub() seen &= "notlicensed "
        AddHandler Http.ConnectionError, Sub(m) seen &= "error "
        Module1.ServerVersion = "8.0"
        Assert.True(Http.TestConnection())
        Assert.Equal("9.0", Module1.ServerVersion)
        ixtavia.My.MySettings.Default.Password = "wrong"
        Assert.False(Http.TestConnection())
        ixtavia.My.MySettings.Default.Password = "secret"
        ' Removing the server's server.ini makes the connect report notlicensed. It is rewritten
        ' at once because the other tests in the collection share this fixture.
        File.Delete(Path.Combine(D.Srv, "server.ini"))
        Assert.False(Http.TestConnection())
        File.WriteAllText(Path.Combine(D.Srv, "server.ini"), "arc=1")
        ' Nothing listens on loopback port 1, so the connect fails and raises ConnectionError.
        ixtavia.My.MySettings.Default.ServerAddress = "http://127.0.0.1:1/ufcgi"
        Assert.False(Http.TestConnection())
        Assert.Equal("connected badlogin notlicensed error ", seen)
    End Sub

    ''' <summary>
    ''' With the RuleFile setting empty, the rule file name comes from the server, here "ix.rules",
    ''' and s receives content beginning "[invoice]".
    ''' </summary>
    <Fact>
    Public Sub RuleFile_FromIniOrSetting_MissingReported()
        Dim bad As String = ""
        AddHandler Http.BadRuleFile, Sub(n) bad = n
        Dim s As String = ""
        Assert.True(Http.GetRuleFile(s))
        Assert.Equal("ix.rules", Module1.RuleFileName)
        ' The INI value is written with doubled backslashes; ReadINI is expected to return them
        ' single.
        File.WriteAllText(D.Root & "/a.ini", "[dtc]" & vbCrLf & "airule=C:\\rules\\new.rules" & vbCrLf)
        Assert.Equal("C:\rules\new.rules", Module1.ReadINI(D.Root & "/a.ini", "dtc", "airule"))
        Assert.StartsWith("[invoice]", s)
        ' A rule file named in the setting that cannot be found makes GetRuleFile return False and
        ' passes that name to BadRuleFile.
        ixtavia.My.MySettings.Default.RuleFile = "missing.rules"
        Assert.False(Http.GetRuleFile(s))
        Assert.Equal("missing.rules", bad)
        ixtavia.My.MySettings.Default.RuleFile = ""
        ixtavia.My.MySettings.Default.ServerAddress = "http://127.0.0.1:1/ufcgi"
        ' With no setting and no reachable server, BadRuleFile gets "<no uf90.ini>" instead.
        Assert.False(Http.GetRuleFile(s))
        Assert.Equal("<no uf90.ini>", bad)
    End Sub

    <Fact>
    Public Sub Lookups_OneCall_Cached_Parsevalue()
        ' Split on "docsexist$(" returns one more piece than there are occurrences. Only the
        ' difference between two counts is used, so that extra piece cancels out.
        Dim count = Function() D.Requests().Split({"docsexist$("}, StringSplitOptions.None).Length
        Dim before As Integer = count()
        ' Two ids for the same library and doctype go out as one request, and the booleans come
        ' back in the order asked.
        Dim r() As Boolean = Http.DocsExists({"lib1", "lib1"}, {"inv", "inv"}, {"12345", "77"})
        Assert.Equal({True, False}, r)
        Assert.Equal(before + 1, count())
        ' The same ids in reverse order send no new request, yet the answers still follow the new
        ' order.
        Assert.Equal({False, True}, Http.DocsExists({"lib1", "lib1"}, {"inv", "inv"}, {"77", "12345"}))
        Assert.Equal(before + 1, count())
        ' Two fields with the same library and doctype take the same id: asked for once.
        Assert.Equal({False, False}, Http.DocsExists({"lib1", "lib1"}, {"inv", "inv"}, {"88", "88"}))
        Assert.True(Http.DocExists("lib1", "inv", "12345"))
        Dim b As New ClassJob.UserButton With {.Caption = "C", .ParseValue = "*"}
        ' The expected value shows ParseValue keeping only the first line, trimmed and
        ' upper-cased: " abc" followed by "x" gives "ABC".
        Assert.Equal("ABC", Http.ParseValue(New ClassJob With {.Name = "invoice"}, b, "*", " abc" & vbLf & "x"))
    End Sub

    <Fact>
    Public Sub RunJob_AddressReplies_Opened()
        Dim job As New ClassJob With {.Name = "invoice"}
        ' Both "-reply url" and "-reply href" are expected to open an address, and each open is
        ' appended to the fixture's Opened file.
        Assert.True(Http.RunJob(job, New ClassJob.UserButton With {.Caption = "U", .Args = "-reply url"}, "[*]" & vbCrLf, "doc 1", "*"))
        Assert.True(Http.RunJob(job, New ClassJob.UserButton With {.Caption = "H", .Args = "-reply href"}, "[*]" & vbCrLf, "doc2", "*"))
        ' The open happens asynchronously, so the test waits for the later doc2 line; the space in
        ' "doc 1" shows up as "+".
        Desk.WaitFor(Function() File.ReadAllText(D.Opened).Contains(D.Url & "?fl=doc2" & vbLf))
        Assert.Contains("/?fl=doc+1" & vbLf, File.ReadAllText(D.Opened))
    End Sub
End Class
