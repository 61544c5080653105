Imports Microsoft.Win32

' One test per job, run as a user runs the manager.
Public Class JobTests
    Implements IClassFixture(Of Stage)
    Private ReadOnly S As Stage
    ''' <summary>
    ''' The registry key of the service that ServiceInstallAndUninstall creates; its ObjectName
    ''' value holds the account given with -login.
    ''' </summary>
    Private Const SVC As String = "HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\UnForm_9.0"

    Public Sub New(stage As Stage)
        S = stage
    End Sub

    <Fact>
    Public Sub StartupCopiesDefaultsAndWritesMessages()
        Dim h As String = S.NewHome()
        File.WriteAllText(h & "/uf90d.ini", "[apache]" & vbCrLf & "port=9999" & vbCrLf)
        S.Manager(h, "-stop")
        For Each f In {"deliver.ini", "forms.ini", "email.ini", "subst", "ufparam.txt", "prog/mailcall.ini"}
            Assert.True(File.Exists(h & "/" & f), f)
        Next
        Assert.Contains("9999", File.ReadAllText(h & "/uf90d.ini"))
        ' One messages text for the manager and the support server.
        Assert.Contains("logstart=", File.ReadAllText(h & "/appdata/UnForm_9.0/msgs.eng.ini"))
    End Sub

    <Fact>
    Public Sub AcceptRecordsTheLicenceAcceptance()
        Dim h As String = S.NewHome()
        Dim g As Gui = S.Gui(h)
        g.Click(567, 416)
        Assert.True(S.WaitFor(Function() File.Exists(h & "/licacc.txt")))
        Assert.True(IsDate(File.ReadAllText(h & "/licacc.txt")))
    End Sub

    <Fact>
    Public Sub DemoAndServerActivationsAreRefused()
        Dim h As String = S.NewHome(True)
        Dim g As Gui = S.Gui(h)
        g.Click(79, 43)
        g.Click(125, 99)
        Assert.True(g.Dialog("Error"))
        g.Click(313, 108) : S.Keys("type ab12c") : S.Keys("key Tab")
        g.Click(286, 158) : S.Keys("type 1234")
        g.Click(451, 162)
        Assert.True(g.Dialog("Error"))
        Assert.Contains(S.Requests, Function(r) r.Contains("/lic/uf9.cgi?aa&serial_no=UF0000012&pin=1234&temp=y"))
        Assert.False(File.Exists(h & "/uf90d.lic"))
    End Sub

    <Fact>
    Public Sub StartStopAndSwitches()
        Dim h As String = S.NewHome(True)
        Dim g As Gui = S.Gui(h)
        g.Click(20, 16)
        Assert.True(g.Dialog("Document Server", 1))
        Assert.False(IsServerRunning())
        ' The runtime holds no licence: it refuses to serve.
        S.Manager(h, "-start")
        Threading.Thread.Sleep(3000)
        Assert.False(IsServerRunning())
        File.WriteAllText(h & "/rt/licensed", "")
        S.Manager(h, "-start")
        Assert.True(S.WaitFor(AddressOf IsServerRunning))
        Threading.Thread.Sleep(1000)
        g.Click(46, 16)
        Assert.True(g.Dialog("Please confirm"))
        Assert.True(S.WaitFor(Function() Not IsServerRunning()))
        S.Manager(h, "-start")
        Assert.True(S.WaitFor(AddressOf IsServerRunning))
        ' A restart is detected by a changed process id, not just by the server running.
        Dim first As Integer = Process.GetProcessesByName("uf90drun")(0).Id
        S.Manager(h, "-restart")
        Assert.True(S.WaitFor(Function() IsServerRunning() AndAlso Process.GetProcessesByName("uf90drun")(0).Id <> first))
        S.Manager(h, "-stop")
        Assert.True(S.WaitFor(Function() Not IsServerRunning()))
        S.Manager(h, "-start")
        ' The home path in the command line lets Stage.Dispose find and kill this process if the
        ' test fails. -stopall must also end the process whose id is in apache.pid.
        Dim web As Process = Process.Start("bash", "-c 'sleep 300; : " & h & "'")
        File.WriteAllText(h & "/apache.pid", web.Id & vbCrLf)
        Assert.True(S.WaitFor(AddressOf IsServerRunning))
        S.Manager(h, "-stopall")
        Assert.True(S.WaitFor(Function() web.HasExited And Not IsServerRunning()))
    End Sub

    <Fact>
    Public Sub StatusListsTheServerProcesses()
        Dim h As String = S.NewHome(licensed:=True)
        HomeFolder = h
        S.Manager(h, "-start")
        Assert.True(S.WaitFor(Function() GetProcesses().Contains("uf90drun.exe uflist (")))
        Dim row() As String = GetProcesses().Split(vbTab)
        Assert.Equal(Process.GetProcessesByName("uf90drun")(0).Id.ToString, row(0))
        Assert.True(IsDate(row(1)))
        S.Manager(h, "-stop")
        Assert.True(S.WaitFor(Function() GetProcesses() = ""))
    End Sub

    <Fact>
    Public Sub ServiceInstallAndUninstall()
        Dim h As String = S.NewHome(True, True)
        Dim net As String = "mono " & S.Root & "/stubs/net/bin/Debug/net48/net.exe stop UnForm_9.0"
        Try
            Assert.False(IsService())
            Dim g As Gui = S.Gui(h)
            g.Click(106, 16)
            Assert.True(g.Dialog("Document Server", 1))
            S.Manager(h, "-install -login U -password P")
            Assert.True(IsService())
            Assert.Equal("U", Registry.GetValue(SVC, "ObjectName", ""))
            Assert.True(S.WaitFor(AddressOf IsServerRunning))
            ' A new Gui is opened because Stage.Gui kills the previous window before starting
            ' another.
            g = S.Gui(h)
            g.Click(132, 16)
            Assert.True(g.Dialog("Please confirm"))
            ' After the uninstall is confirmed, "net stop" is expected to answer with text
            ' containing "invalid", which shows the service is gone.
            Assert.True(S.WaitFor(Function() S.Run("bash", "-c '" & net & "'").Contains("invalid")))
            Assert.True(S.WaitFor(Function() Not IsServerRunning()))
            S.Manager(h, "-install")
            Assert.True(S.WaitFor(AddressOf IsServerRunning))
            S.Manager(h, "-uninstall")
            Assert.Contains("invalid", S.Run("bash", "-c '" & net & "'"))
            Assert.True(S.WaitFor(Function() Not IsServerRunning()))
        Finally
            S.Run("mono", h & "/rt/uf90drun.exe -u UnForm_9.0")
        End Try
    End Sub

    <Fact>
    Public Sub ToolbarOpensAddressManualAndVersion()
        Dim h As String = S.NewHome(True, True)
        File.WriteAllText(h & "/uf90d.ini", "[apache]" & vbCrLf & "port=9443" & vbCrLf & "secure=1" & vbCrLf)
        S.Manager(h, "-start")
        Dim g As Gui = S.Gui(h)
        g.Click(170, 16)
        g.Click(198, 16)
        Assert.True(S.WaitFor(Function() File.Exists(h & "/opened.txt") AndAlso File.ReadAllLines(h & "/opened.txt").Length = 2))
        Assert.Equal({"https://127.0.0.1:9443", h & "/web/en-us/documentation/index.html"}, File.ReadAllLines(h & "/opened.txt"))
        g.Click(260, 16)
        Assert.True(S.WaitFor(Function() S.Windows("uf90c") = 1))
        ' The support server button is tried only when the home contains uf90ss.exe.
        If File.Exists(h & "/supserver/uf90ss.exe") Then
            g.Click(226, 16)
            Assert.True(S.WaitFor(Function() Process.GetProcesses().Any(Function(p) p.Id > 0 AndAlso CmdLine(p.Id).Contains(h & "\supserver\uf90ss.exe"))))
            ' Its window has the manager's caption; it goes before the next manager starts.
            Process.GetProcesses().First(Function(p) p.Id > 0 AndAlso CmdLine(p.Id).Contains(h & "\supserver\uf90ss.exe")).Kill()
        End If
        S.Manager(h, "-stop")
    End Sub

    ''' <summary>
    ''' /proc/&lt;pid&gt;/cmdline holds the arguments separated by NUL characters, and Contains
    ''' searches that raw text. A process that has ended or cannot be read gives "".
    ''' </summary>
    Private Function CmdLine(pid As Integer) As String
        Try
            Return File.ReadAllText("/proc/" & pid & "/cmdline")
        Catch ex As Exception
            Return ""
        End Try
    End Function
End Class
