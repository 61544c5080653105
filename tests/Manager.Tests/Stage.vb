Imports System.Collections.Concurrent
Imports System.Net

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Test fixture: its own licensing-server stand-in (reached through http_proxy) and stand-in homes
' laid out by stubs/home/home.sh; what the tests start there is ended and removed at the end.
' Window tests run under $DISPLAY (CI: Xvfb :99) and click at places in the 640x480 window.
Public Class Stage
    Implements IDisposable
    Public ReadOnly Root As String
    Public ReadOnly Requests As New ConcurrentQueue(Of String)
    Private ReadOnly Port As Integer
    Private ReadOnly Lic As Process
    Private ReadOnly Homes As New List(Of String)
    Private Last As Process

    Public Sub New()
        Root = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Root & "/build.sh")
            Root = Path.GetDirectoryName(Root)
        Loop
        Dim l As New Sockets.TcpListener(IPAddress.Loopback, 0)
        l.Start() : Port = CType(l.LocalEndpoint, IPEndPoint).Port : l.Stop()
        Lic = Process.Start(New ProcessStartInfo("mono", Root & "/stubs/licserver/bin/Debug/net48/licserver.exe " & Port) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        AddHandler Lic.OutputDataReceived, Sub(s, e) If e.Data > "" Then Requests.Enqueue(e.Data)
        Lic.BeginOutputReadLine()
        Threading.Thread.Sleep(1500)
    End Sub

    ' licensed: the runtime stand-in's state, set only by this call, lets it serve.
    Public Function NewHome(Optional accepted As Boolean = False, Optional licensed As Boolean = False) As String
        Dim h As String = Path.GetTempPath() & "mgr" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Homes.Add(h)
        Run("bash", Root & "/stubs/home/home.sh " & h)
        If accepted Then File.WriteAllText(h & "/licacc.txt", Now.ToString)
        If licensed Then File.WriteAllText(h & "/rt/licensed", "")
        Return h
    End Function

    ' The manager with switches, started as the README says.
    Public Sub Manager(home As String, switches As String)
        Run("bash", Root & "/stubs/home/home.sh " & home & " run " & switches, False)
    End Sub

    ' Output is read only when asked: a server it starts would hold the pipe open.
    Public Function Run(file As String, args As String, Optional read As Boolean = True) As String
        Dim psi As New ProcessStartInfo(file, args) With {.UseShellExecute = False, .RedirectStandardOutput = read}
        psi.EnvironmentVariables("LICPORT") = Port.ToString
        Using p As Process = Process.Start(psi)
            Dim o As String = If(read, p.StandardOutput.ReadToEnd(), "")
            p.WaitForExit()
            Return o
        End Using
    End Function

    Public Function WaitFor(cond As Func(Of Boolean), Optional secs As Integer = 30) As Boolean
        Dim t As Date = Now.AddSeconds(secs)
        Do Until cond()
            If Now > t Then Return False
            Threading.Thread.Sleep(300)
        Loop
        Return True
    End Function

    Public Function Windows(name As String) As Integer
        Return Run("xdotool", "search --name ""^" & name & "$""").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Length
    End Function

    Public Sub Keys(args As String)
        Run("xdotool", args) : Threading.Thread.Sleep(400)
    End Sub

    ' The manager's window; Click is relative to its top left corner.
    Public Function Gui(home As String) As Gui
        If Last IsNot Nothing AndAlso Not Last.HasExited Then Last.Kill()
        Assert.True(WaitFor(Function() Windows("Document Server") = 0))
        ' A pointer left over the toolbar of the last window would eat the new window's first click.
        Run("xdotool", "mousemove 0 0")
        Dim g As New Gui With {.S = Me}
        Dim psi As New ProcessStartInfo("bash", Root & "/stubs/home/home.sh " & home & " run") With {.UseShellExecute = False}
        psi.EnvironmentVariables("LICPORT") = Port.ToString
        g.P = Process.Start(psi)
        Last = g.P
        Assert.True(WaitFor(Function() Windows("Document Server") = 1))
        Dim geo As String = Run("xdotool", "search --name ""^Document Server$"" getwindowgeometry --shell")
        g.X = CInt(Text.RegularExpressions.Regex.Match(geo, "X=(\d+)").Groups(1).Value)
        g.Y = CInt(Text.RegularExpressions.Regex.Match(geo, "Y=(\d+)").Groups(1).Value)
        Threading.Thread.Sleep(1500)
        Return g
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each d In Directory.GetDirectories("/proc")
            Try
                Dim cmd As String = File.ReadAllText(d & "/cmdline")
                If Homes.Any(Function(h) cmd.Contains(h)) Then Process.GetProcessById(CInt(Path.GetFileName(d))).Kill()
            Catch ex As Exception
            End Try
        Next
        Lic.Kill()
        For Each h In Homes
            Directory.Delete(h, True)
        Next
    End Sub
End Class

Public Class Gui
    Public S As Stage, P As Process, X As Integer, Y As Integer

    Public Sub Click(rx As Integer, ry As Integer)
        S.Keys("mousemove " & (X + rx) & " " & (Y + ry) & " click 1")
    End Sub

    ' A message box titled name comes up (besides already open windows of that name); Return closes it.
    Public Function Dialog(name As String, Optional already As Integer = 0) As Boolean
        If Not S.WaitFor(Function() S.Windows(name) > already) Then Return False
        S.Keys("key Return")
        Return S.WaitFor(Function() S.Windows(name) = already)
    End Function
End Class
