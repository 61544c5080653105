Imports System.Net
Imports System.Net.Sockets
Imports System.Windows.Forms
Imports Xunit
Imports uf90ss

''' <summary>
''' Runs the built uf90ss.exe with its own appdata (config.ini on a free port) and working folder
''' (the PID file), and talks to it with the frame the server reads: 4-byte length, 4-byte job, body.
''' </summary>
Public Class Ss
    Implements IDisposable
    ''' <summary>
    ''' Bin is the test output folder; Root climbs five levels from it and is used to find the tools
    ''' built under stubs.
    ''' </summary>
    Public Shared ReadOnly Bin As String = AppDomain.CurrentDomain.BaseDirectory
    Public Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(Bin, "../../../../.."))
    ''' <summary>
    ''' Code page 28591 is ISO-8859-1, where each char from 0 to 255 maps to the byte of the same
    ''' value, so strings built with ChrW carry binary data unchanged.
    ''' </summary>
    Public Shared ReadOnly L1 As Text.Encoding = Text.Encoding.GetEncoding(28591)
    ''' <summary>
    ''' Each instance gets a new temp folder, so the settings, the log and the PID file of one
    ''' instance never mix with another's.
    ''' </summary>
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "uft" & Guid.NewGuid.ToString("N"))
    Public Port As Integer
    Private ReadOnly Procs As New List(Of Process)

    Public Sub New()
        ' Picks a random port from 20000 to 29999 (the upper bound of Next is excluded) and keeps
        ' it once a listener can bind it; a SocketException means it is taken, so another is
        ' drawn.
        Do
            Port = New Random().Next(20000, 30000)
            Try
                Dim L As New TcpListener(IPAddress.Any, Port)
                L.Start() : L.Stop()
                Exit Do
            Catch ex As SocketException
            End Try
        Loop
        ' The program's settings folder under Dir, which Config and the log tests use.
        Directory.CreateDirectory(Dir & "/UnForm_9.0")
        Config("magick=/usr/bin/convert", "ghostscript=/usr/bin/gs")
    End Sub

    Public Sub Config(ParamArray Lines As String())
        ' Rewrites the whole file each time with the port first, so Config() with no lines leaves
        ' only the port and no tool paths.
        File.WriteAllText(Dir & "/UnForm_9.0/config.ini", "[Config]" & vbCrLf & "port=" & Port & vbCrLf & String.Join(vbCrLf, Lines) & vbCrLf)
    End Sub

    Public Function Read(Name As String) As String
        ' ReadWrite sharing lets the log or PID file be read while the server may still have it
        ' open; Latin-1 keeps the bytes as they are.
        Using S As New FileStream(Path.Combine(Dir, Name), FileMode.Open, FileAccess.Read, FileShare.ReadWrite), R As New StreamReader(S, L1)
            Return R.ReadToEnd
        End Using
    End Function

    ''' <summary>Runs the program, or (Exe given) another one, in Dir with the stand-ins' environment.</summary>
    Public Function Run(Args As String, Optional Exe As String = Nothing) As Process
        ' With no Exe, the built uf90ss.exe runs under mono with its path quoted; with Exe given
        ' (the cmd.exe under stubs), Args are passed as they are.
        If Exe Is Nothing Then Args = """" & Path.Combine(Bin, "uf90ss.exe") & """ " & Args : Exe = "mono"
        Dim Psi As New ProcessStartInfo(Exe, Args) With {.UseShellExecute = False, .WorkingDirectory = Dir, .RedirectStandardOutput = True}
        ' appdata points the program at Dir; ComSpec is set in both spellings to the cmd.exe under
        ' stubs; the net tool's folder goes first on PATH so that "net" resolves there.
        For Each V In {"appdata=" & Dir, "MONO_IOMAP=all", "ComSpec=" & Cmd, "COMSPEC=" & Cmd,
                "PATH=" & Root & "/stubs/net/bin/Debug/net48:" & Environment.GetEnvironmentVariable("PATH")}
            ' Only the first "=" splits name from value, so a value that contains "=" is kept
            ' whole.
            Psi.EnvironmentVariables(V.Split("="c)(0)) = V.Substring(V.IndexOf("=") + 1)
        Next
        Dim P As Process = Process.Start(Psi)
        ' Every started process is recorded so that Dispose can kill any that is still running.
        Procs.Add(P)
        Return P
    End Function

    Public Shared ReadOnly Property Cmd As String
        Get
            Return Root & "/stubs/cmd/bin/Debug/net48/cmd.exe"
        End Get
    End Property

    Public Function Listening() As Boolean
        ' True when a TCP connect to the port succeeds; used with Until to wait for the server to
        ' start or stop.
        Try
            Using C As New TcpClient("127.0.0.1", Port)
            End Using
            Return True
        Catch ex As SocketException
            Return False
        End Try
    End Function

    Public Shared Sub Until(Cond As Func(Of Boolean), Optional Secs As Integer = 30)
        ' Polls every 100 ms and throws TimeoutException once Secs (30 by default) have passed
        ' without Cond turning true.
        Dim T As Date = Now.AddSeconds(Secs)
        Do Until Cond()
            If Now > T Then Throw New TimeoutException
            Threading.Thread.Sleep(100)
        Loop
    End Sub

    ''' <summary>
    ''' Writes N as W big-endian bytes held in chars; B(260, 3) gives chars 0, 1 and 4, because 260
    ''' = 1 * 256 + 4.
    ''' </summary>
    Public Shared Function B(N As Long, W As Integer) As String
        Dim S As String = ""
        For i As Integer = W - 1 To 0 Step -1
            S &= ChrW(CInt((N >> (8 * i)) And 255))
        Next
        Return S
    End Function

    ''' <summary>Sends one frame (in pieces of Piece bytes when given) and returns the reply's body.</summary>
    Public Function Ask(Trans As String, Optional Job As Integer = 7, Optional Piece As Integer = 0) As Byte()
        Using C As New TcpClient("127.0.0.1", Port), S As NetworkStream = C.GetStream
            C.ReceiveTimeout = 60000
            ' The length counts the 4-byte job field plus the body; for body "abc" and job 7, the
            ' frame is 00 00 00 07, then 00 00 00 07, then "abc".
            Dim F As Byte() = L1.GetBytes(B(Trans.Length + 4, 4) & B(Job, 4) & Trans)
            ' With Piece 0 the frame goes out in one write; otherwise, for example, Piece 150 on a
            ' 420-byte frame writes 150, 150 and 120 bytes with 300 ms pauses, so the server has
            ' to join partial reads.
            If Piece = 0 Then Piece = F.Length
            For i As Integer = 0 To F.Length - 1 Step Piece
                S.Write(F, i, Math.Min(Piece, F.Length - i))
                If Piece < F.Length Then Threading.Thread.Sleep(300)
            Next
            ' The reply is a 4-byte big-endian length followed by that many bytes of body.
            Dim N As Byte() = Recv(S, 4)
            Return Recv(S, CInt(Module1.Dec4(N)))
        End Using
    End Function

    Protected Shared Function Recv(S As NetworkStream, N As Integer) As Byte()
        ' Read may return fewer bytes than asked, so the loop goes on until N arrive; a return of
        ' 0 means the peer closed early, and that throws EndOfStreamException.
        Dim Buf(N - 1) As Byte, Got As Integer
        While Got < N
            Dim R As Integer = S.Read(Buf, Got, N - Got)
            If R = 0 Then Throw New EndOfStreamException
            Got += R
        End While
        Return Buf
    End Function

    ''' <summary>Splits pages joined with 4-byte lengths.</summary>
    Public Shared Function Pages(D As Byte()) As List(Of Byte())
        ' Each page is a 4-byte length and then its bytes; 00 00 00 02 "ab" 00 00 00 00 splits
        ' into "ab" and an empty page, and Take stops at the end of short data.
        Dim L As New List(Of Byte()), i As Integer
        While i < D.Length
            Dim N As Integer = CInt(Module1.Dec4(D.Skip(i).Take(4).ToArray))
            L.Add(D.Skip(i + 4).Take(N).ToArray)
            i += 4 + N
        End While
        Return L
    End Function

    ''' <summary>Runs a shell command in Dir and returns the file it made.</summary>
    Public Function Made(Args As String, Optional Name As String = Nothing) As String
        ' Args is wrapped in single quotes for sh -c, so it must not hold a single quote; the
        ' named result file is read back as a Latin-1 string, or "" when no name is given.
        Dim P As Process = Process.Start(New ProcessStartInfo("sh", "-c '" & Args & "'") With {.WorkingDirectory = Dir, .UseShellExecute = False})
        P.WaitForExit()
        Return If(Name Is Nothing, "", L1.GetString(File.ReadAllBytes(Path.Combine(Dir, Name))))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kills each process still running, then deletes Dir and ignores any failure, for example
        ' files that are still held.
        For Each P In Procs
            If Not P.HasExited Then P.Kill()
        Next
        Try
            Directory.Delete(Dir, True)
        Catch ex As Exception
        End Try
    End Sub
End Class

''' <summary>
''' A class fixture that starts the server and returns only once its port accepts connections.
''' </summary>
Public Class SsStarted
    Inherits Ss
    Public Sub New()
        Run("-start")
        Until(AddressOf Listening)
    End Sub
End Class

' Run one after another: the service and window tests press keys on the display.
<Collection("uf90ss jobs")>
Public Class SsTransactionTests
    Implements IClassFixture(Of SsStarted)
    Private ReadOnly Srv As SsStarted

    Public Sub New(Srv As SsStarted)
        Me.Srv = Srv
    End Sub

    ''' <summary>
    ''' Fits S to exactly N chars, cutting or padding with spaces; P("150", 5) gives "150  ".
    ''' </summary>
    Private Shared Function P(S As String, N As Integer) As String
        Return Left(S, N).PadRight(N)
    End Function

    ' "1": file name (64), output type (5), width, height (3 each), zlib, depth (2), resolution (5),
    ' units (4), multiple, template (200), to 400.
    Private Function Magick(Data As String, Inf As String, Outf As String, Template As String, Optional W As Integer = 0, Optional H As Integer = 0, Optional Cmp As String = "0", Optional Multi As String = "0") As String
        ' W and H are 3-byte big-endian, depth is fixed at 8 in 2 bytes, resolution is "150" and
        ' units "1"; the header is padded to 400 chars before the data.
        Return ("1" & P(Inf, 64) & P(Outf, 5) & Ss.B(W, 3) & Ss.B(H, 3) & Cmp & Ss.B(8, 2) & P("150", 5) & P("1", 4) & Multi & P(Template, 200)).PadRight(400) & Data
    End Function

    ' "2": device (10), multipage, resolution (4), fit width and height (2 each, or blanks), zlib, page (5), to 50.
    Private Function Gs(Data As String, Device As String, Multi As String, Res As Integer, Optional Fit As Integer = 0, Optional Cmp As String = "0", Optional Page As String = "") As String
        ' A Fit above 0 is sent twice as 2-byte width and height (a square), otherwise four
        ' spaces; the header is padded to 50.
        Return ("2" & P(Device, 10) & Multi & P(CStr(Res), 4) & If(Fit > 0, Ss.B(Fit, 2) & Ss.B(Fit, 2), "    ") & Cmp & P(Page, 5)).PadRight(50) & Data
    End Function

    ' "t": font file (128), width, height (3 each), zlib, density (2), colour (20), point size (6), to 200.
    Private Function Txt(Data As String, W As Integer, H As Integer, Color As String, Cmp As String) As String
        ' The font is a fixed DejaVu path, with density 72 and point size "18"; the header is
        ' padded to 200.
        Return ("t" & P("/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf", 128) & Ss.B(W, 3) & Ss.B(H, 3) & Cmp & Ss.B(72, 2) & P(Color, 20) & P("18", 6)).PadRight(200) & Data
    End Function

    Private Function Pdf() As String
        ' Two empty pages of 144 x 72 points; at 36 dpi each becomes 144 * 36 / 72 = 72 by 72 * 36
        ' / 72 = 36 pixels.
        File.WriteAllText(Path.Combine(Srv.Dir, "two.ps"), "%!PS" & vbLf & "<< /PageSize [144 72] >> setpagedevice" & vbLf & "showpage showpage" & vbLf)
        Return Srv.Made("gs -q -dBATCH -dNOPAUSE -sDEVICE=pdfwrite -sOutputFile=two.pdf two.ps", "two.pdf")
    End Function

    ' Width and height of a PNG (big-endian in IHDR), GIF or BMP (little-endian).
    Private Shared Function Size(I As Byte()) As String
        ' PNG starts with 0x89 and stores width and height at bytes 16 and 20 of IHDR; GIF uses
        ' 16-bit values at 6 and 8; otherwise BMP, with width at 18, height at 22 and bits per
        ' pixel at 28, giving "WxHxBPP".
        If I(0) = &H89 Then Return Module1.Dec4(I.Skip(16).ToArray) & "x" & Module1.Dec4(I.Skip(20).ToArray)
        If I(0) = AscW("G") Then Return BitConverter.ToInt16(I, 6) & "x" & BitConverter.ToInt16(I, 8)
        Return BitConverter.ToInt32(I, 18) & "x" & BitConverter.ToInt32(I, 22) & "x" & BitConverter.ToInt16(I, 28)
    End Function

    <Fact>
    Public Sub MagickConvertsByTemplate()
        Dim Png As String = Srv.Made("convert -size 40x30 xc:red in.png", "in.png")
        ' The template's %x and %y take the requested 20 and 15, and "!" makes the resize exact,
        ' ignoring the 40x30 aspect.
        Dim R As Byte() = Srv.Ask(Magick(Png, "in.png", "gif", "-density %gx%g -depth %d %i -resize %xx%y! %o", 20, 15))
        Assert.Equal("GIF8", Ss.L1.GetString(R, 0, 4))
        Assert.Equal("20x15", Size(R))
        Dim Tif As Byte() = Ss.L1.GetBytes(Srv.Made("convert -size 30x20 xc:red xc:blue two.tif", "two.tif"))
        ' Cmp "1" zlib-compresses the body both ways, and Multi "1" returns each frame of the
        ' two-frame TIFF as a page in the Pages format.
        R = Srv.Ask(Magick(Ss.L1.GetString(Ionic.Zlib.ZlibStream.CompressBuffer(Tif)), "two.tif", "png", "%i %o", Cmp:="1", Multi:="1"))
        Dim Pg = Ss.Pages(Ionic.Zlib.ZlibStream.UncompressBuffer(R))
        Assert.Equal({"30x20", "30x20"}, Pg.Select(AddressOf Size))
    End Sub

    <Fact>
    Public Sub GhostscriptRendersPdf()
        ' Multipage "1" at 36 dpi returns both pages, each 72x36.
        Dim Pg = Ss.Pages(Srv.Ask(Gs(Pdf(), "pnggray", "1", 36)))
        Assert.Equal({"72x36", "72x36"}, Pg.Select(AddressOf Size))
        ' Compressed input, Fit 100 at 72 dpi, and page "2" with multipage "0" give one 100x100
        ' image.
        Dim R As Byte() = Srv.Ask(Gs(Ss.L1.GetString(Ionic.Zlib.ZlibStream.CompressBuffer(Ss.L1.GetBytes(Pdf()))), "png16m", "0", 72, 100, "1", "2"))
        Assert.Equal({"100x100"}, Ss.Pages(Ionic.Zlib.ZlibStream.UncompressBuffer(R)).Select(AddressOf Size))
        ' A single page that Ghostscript could not render still gets its reply, with no page.
        Assert.Empty(Srv.Ask(Gs("not a pdf", "png16m", "0", 72)))
    End Sub

    <Fact>
    Public Sub TextBecomesBitmap()
        ' Per the asserts, a blue text bitmap comes back as a 24-bit BMP, and with no colour and
        ' zlib on it comes back as a 1-bit BMP.
        Assert.Equal("200x60x24", Size(Srv.Ask(Txt("Hello", 200, 60, "blue", "0"))))
        Assert.Equal("100x40x1", Size(Ionic.Zlib.ZlibStream.UncompressBuffer(Srv.Ask(Txt("Hi", 100, 40, "", "1")))))
    End Sub

    <Fact>
    Public Sub FrameInPiecesAndErrorReply()
        Dim Png As String = Srv.Made("convert -size 8x8 xc:red in8.png", "in8.png")
        ' Job 42 sent in 150-byte pieces still gets the whole image back.
        Assert.Equal("8x8", Size(Srv.Ask(Magick(Png, "in8.png", "gif", "%i %o"), 42, 150)))
        ' A header length below the job field's 4 bytes fails in the parser, which answers with the job.
        Assert.StartsWith("Error: 0 ", Ss.L1.GetString(Srv.Ask("", 0)))
        ' Data that is not an image fails, and the error reply names job 43.
        Assert.StartsWith("Error: 43 ", Ss.L1.GetString(Srv.Ask(Magick("not an image", "x.png", "gif", "%i %o"), 43)))
    End Sub

    <Fact>
    Public Sub ErrorRepliesWhenToolsAreMissing_AndCommandLineGhostscriptStderr()
        Try
            ' With no lines, Config keeps only the port, so every request reports its tool as not
            ' configured, tagged with its job number.
            Srv.Config()
            Assert.Equal("Error: 1 ImageMagick is required but is not configured", Ss.L1.GetString(Srv.Ask(Magick("x", "a.png", "gif", "%i %o"), 1)))
            Assert.Equal("Error: 2 Ghostscript is required but is not configured", Ss.L1.GetString(Srv.Ask(Gs("x", "png16m", "0", 72), 2)))
            Assert.Equal("Error: 3 ImageMagick is not configured", Ss.L1.GetString(Srv.Ask(Txt("x", 10, 10, "", "0"), 3)))
            ' A Ghostscript whose name holds "c.exe" runs through the command shell and its stderr comes back.
            Srv.Made("ln -s /usr/bin/gs gswin64c.exe")
            ' Points ghostscript at the symlink in Dir, whose name holds "c.exe".
            Srv.Config("ghostscript=" & Srv.Dir & "/gswin64c.exe")
            Dim R As String = Ss.L1.GetString(Srv.Ask(Gs("%!PS" & vbLf & "nosuchop" & vbLf, "png16m", "0", 72), 4))
            Assert.StartsWith("Error: 4 ", R)
            Assert.Contains("Unrecoverable error", R)
        Finally
            ' Puts the fixture's tool paths back, since the server in this class's fixture is
            ' shared by the other tests.
            Srv.Config("magick=/usr/bin/convert", "ghostscript=/usr/bin/gs")
        End Try
    End Sub

    <Fact>
    Public Sub FrameNumbersAreBigEndian()
        ' Bin4 and Dec4 are big-endian; Dec3 reads only the first three bytes, 1 * 65536 + 2 * 256
        ' + 3 = 66051, and per the last assert Dec2 of a single byte gives 0.
        Assert.Equal(New Byte() {241, 2, 3, 4}, Module1.Bin4(&HF1020304UI))
        Assert.Equal(&HF1020304UI, Module1.Dec4(New Byte() {241, 2, 3, 4}))
        Assert.Equal(66051UI, Module1.Dec3(New Byte() {1, 2, 3, 9}))
        Assert.Equal(0UI, Module1.Dec2(New Byte() {1}))
    End Sub
End Class

<Collection("uf90ss jobs")>
Public Class SsProgramTests
    <Fact>
    Public Sub StartRestartStopFromOtherProcesses()
        Using S As New Ss
            Dim First As Process = S.Run("-start")
            Ss.Until(AddressOf S.Listening)
            Ss.Until(Function() File.Exists(S.Dir & "/uf90d.pid"))
            ' The PID file holds the ID of the process started with -start.
            Assert.Equal(CStr(First.Id), S.Read("uf90d.pid"))
            Assert.Contains("Starting server on port " & S.Port, S.Read("UnForm_9.0/uf90ss.log"))
            ' A second process asks the first to stop and takes over; the first run's log ends up
            ' in the .bak file, and the PID file then names the second process.
            Dim Second As Process = S.Run("-restart")
            Assert.True(First.WaitForExit(15000))
            Ss.Until(Function() S.Listening AndAlso S.Read("uf90d.pid") = CStr(Second.Id))
            Assert.Contains("request process " & First.Id & " to stop", S.Read("UnForm_9.0/uf90ss.log.bak"))
            ' -stop from a third process ends the second, and the port stops accepting
            ' connections.
            Assert.True(S.Run("-stop").WaitForExit(30000))
            Assert.True(Second.WaitForExit(15000))
            Assert.False(S.Listening)
        End Using
    End Sub

    <Fact>
    Public Sub InstallServiceThenNetStartStopThenUninstall()
        ' The name is quoted because it holds spaces when passed to net through cmd.
        Const Name As String = """UnForm 9.0 Support Server"""
        Using S As New Ss
            Try
                Dim Inst As Process = S.Run("-install")
                ' The install ends with a message box in the middle of the screen; Return answers it there.
                Ss.Until(Function()
                             ' Each try moves the pointer and presses Return, then waits 500 ms
                             ' for the installer to exit, for up to 60 seconds.
                             Process.Start("xdotool", "mousemove 640 500 key Return").WaitForExit()
                             Return Inst.WaitForExit(500)
                         End Function, 60)
                Assert.True(Module1.IsService)
                ' net runs through the cmd.exe under stubs, with the PATH that Run sets.
                Assert.Contains("started successfully", S.Run("/c net start " & Name, Ss.Cmd).StandardOutput.ReadToEnd)
                Ss.Until(AddressOf S.Listening)
                Assert.Contains("stopped successfully", S.Run("/c net stop " & Name, Ss.Cmd).StandardOutput.ReadToEnd)
                Ss.Until(Function() Not S.Listening)
            Finally
                ' Uninstalling in Finally keeps a failed run from leaving the service installed;
                ' after that, net start reports the name as invalid.
                S.Run("-uninstall").WaitForExit()
            End Try
            Assert.Contains("service name is invalid", S.Run("/c net start " & Name, Ss.Cmd).StandardOutput.ReadToEnd)
        End Using
    End Sub
End Class

''' <summary>The window's code run in this process: appdata is a temp folder, the form is not shown unless asked.</summary>
<Collection("uf90ss jobs")>
Public Class SsWindowTests
    Private Shared Sub Fire(F As FormMain, Name As String, Optional E As EventArgs = Nothing)
        ' Calls a private handler of the form by reflection with a Nothing sender, so timer ticks
        ' and clicks run without any input.
        GetType(FormMain).GetMethod(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(F, {Nothing, E})
    End Sub

    Private Shared Function Init(S As Ss) As String
        ' The environment is set for this process: the settings under Dir, a file that records
        ' opened targets, and the xdg-open under Root for help and links.
        Environment.SetEnvironmentVariable("appdata", S.Dir)
        Environment.SetEnvironmentVariable("XDG_OPEN_LOG", S.Dir & "/opened.txt")
        Environment.SetEnvironmentVariable("MONO_HELP_VIEWER", Ss.Root & "/stubs/xdg-open/xdg-open")
        Environment.SetEnvironmentVariable("PATH", Ss.Root & "/stubs/xdg-open:" & Environment.GetEnvironmentVariable("PATH"))
        Module2.Initialize()
        ' Points both message files at Dir and writes the English messages there from the
        ' program's resources; the return value is the settings folder with a trailing slash.
        Module1.MsgsFile = S.Dir & "/msgs.eng.ini"
        Module1.EngMsgsFile = Module1.MsgsFile
        Module1.PutFile(Module1.MsgsFile, uf90ss.My.Resources.msgs_eng)
        Return S.Dir & "/UnForm_9.0/"
    End Function

    <Fact>
    Public Sub LogTabShowsAndFollowsTheLog()
        Using S As New Ss, F As New FormMain
            Dim Log As String = Init(S) & "uf90ss.log"
            File.WriteAllText(Log, "first" & vbCrLf)
            Fire(F, "TimerLog_Tick")
            Assert.StartsWith("first" & vbCrLf, F.txtLog.Text)
            File.AppendAllText(Log, "second" & vbCrLf)
            ' Moves the write time forward so the second tick sees a different time from the
            ' first, even if both writes fall within the same timestamp.
            File.SetLastWriteTime(Log, Now.AddSeconds(5))
            Fire(F, "TimerLog_Tick")
            Assert.StartsWith("first" & vbCrLf & "second" & vbCrLf, F.txtLog.Text)
            ' Over 100000 bytes, only the end is shown, from the first whole line.
            File.WriteAllText(Log, String.Concat(Enumerable.Range(10000, 15000).Select(Function(i) "line " & i & vbCrLf)))
            Fire(F, "TimerLog_Tick")
            Assert.InRange(F.txtLog.TextLength, 99000, 100000)
            Assert.StartsWith("line ", F.txtLog.Text)
            ' TrimEnd drops the trailing NUL, CR and LF chars before checking the last line.
            Assert.EndsWith("line 24999", F.txtLog.Text.TrimEnd(ChrW(0), vbCr, vbLf))
        End Using
    End Sub

    <Fact>
    Public Sub ConfigTabLoadsDeletesSavesAndLinks()
        Using S As New Ss, F As New FormMain
            Dim Ini As String = Init(S) & "config.ini"
            File.WriteAllText(Ini, "[Config]" & vbCrLf & "port=1234" & vbCrLf & "magick=/x/convert" & vbCrLf & "logdetail=1" & vbCrLf &
                "[DataSources]" & vbCrLf & "a=DSN=A" & vbCrLf & "b=Driver=X;Database=/y.db" & vbCrLf)
            ' Showing the form fills the fields from config.ini; a missing ghostscript key reads
            ' as "".
            F.Show()
            Assert.Equal({"1234", "/x/convert", ""}, {F.txtPort.Text, F.txtMagick.Text, F.txtGhostscript.Text})
            Assert.True(F.chkLogDetail.Checked)
            ' The third row is the grid's empty new row, whose cell holds Nothing.
            Assert.Equal({"a", "b", Nothing}, F.DataSources.Rows.Cast(Of DataGridViewRow).Select(Function(R) R.Cells(0).Value))
            ' A click in column 3 of row 0 removes entry "a", as the saved file later shows only
            ' "b".
            Fire(F, "DataSources_CellClick", New DataGridViewCellEventArgs(3, 0))
            F.txtPort.Text = "4321"
            F.txtGhostscript.Text = "C:\gs\new\gswin64c.exe"
            F.chkLogDetail.Checked = False
            ' A request reads the config, the window saves it, and the next request reads what was saved.
            Assert.Equal("1234", Module1.ReadINI(Ini, "Config", "port"))
            Fire(F, "btnSave_Click")
            Assert.Equal({"4321", "C:\gs\new\gswin64c.exe"}, {Module1.ReadINI(Ini, "Config", "port"), Module1.ReadINI(Ini, "Config", "ghostscript")})
            Dim Saved As String = File.ReadAllText(Ini)
            Assert.Contains("port=4321" & vbCrLf, Saved)
            Assert.Contains("logdetail=0" & vbCrLf, Saved)
            Assert.EndsWith("[DataSources]" & vbCrLf & "b=Driver=X;Database=/y.db" & vbCrLf, Saved)
            Fire(F, "lblGhostscript_LinkClicked")
            Ss.Until(Function() File.Exists(S.Dir & "/opened.txt"))
            Assert.Equal("http://ghostscript.com", File.ReadAllText(S.Dir & "/opened.txt").Trim)
        End Using
    End Sub

    <Fact>
    Public Sub PlacementAndCaptionsComeBack_HelpOpens()
        Using S As New Ss, F1 As New FormMain, F2 As New FormMain
            Init(S)
            ' Settings go under a test registry key, which is deleted in Finally and then cleared
            ' so later reads fall back to defaults.
            Module1.SettingsKeyRoot = "HKEY_CURRENT_USER\Software\uf90ss.Tests"
            Try
                F1.SetBounds(200, 150, 700, 500)
                ' Bounds saved from one form come back in a second form.
                Module1.SaveWindow(F1)
                Module1.RestoreWindow(F2)
                Assert.Equal(New Drawing.Rectangle(200, 150, 700, 500), F2.Bounds)
                ' Captions come from the messages file that Init wrote.
                Assert.Equal({"Document Server", "Start", "Name", "Build", "Delete"}, {F2.Text, F2.btnStart.Text, F2.colDSID.HeaderText, F2.colDSBrowse.HeaderText, F2.colDSDelete.HeaderText})
                ' One messages text for both programs: the manager's messages are there too.
                Assert.Equal("Stop the server?", Module1.GetMsg("FormMain", "msgStopConfirm"))
                Assert.NotNull(F2.Icon)
            Finally
                Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\uf90ss.Tests", False)
                Module1.SettingsKeyRoot = ""
            End Try
            ' With no settings key the registry settings read as their defaults (the port in Main).
            Assert.Equal("27291", Module1.GetSetting("Default", "port", "27291"))
            ' The help button opens the .chm file, recorded in opened.txt through the xdg-open
            ' under Root.
            Fire(F2, "btnHelp_Click")
            Ss.Until(Function() File.Exists(S.Dir & "/opened.txt"))
            Assert.EndsWith("/uf90ss.chm", File.ReadAllText(S.Dir & "/opened.txt").Trim)
        End Using
    End Sub
End Class
