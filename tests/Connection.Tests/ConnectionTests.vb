Imports System.Diagnostics, System.IO, System.Net, System.Net.Sockets, System.Text
Imports ixtavia, ixtavia.OpConBase
Imports Xunit

' Starts the docserver stand-in (stubs/docserver) on a free port with a folder of its own.
Public Class StandIn
    Implements IDisposable
    Public Port As Integer, Folder As String = Path.Combine(Path.GetTempPath(), "docserver" & Guid.NewGuid().ToString("N"))
    Public P As Process

    Public Sub New()
        Dim l As New TcpListener(IPAddress.Loopback, 0) : l.Start()
        Port = CType(l.LocalEndpoint, IPEndPoint).Port : l.Stop()
        P = Process.Start(New ProcessStartInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "docserver.exe"), Port & " " & Folder) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        P.StandardOutput.ReadLine()
    End Sub

    Public Function Open(Optional t As enumConnectionType = enumConnectionType.Info) As ClassConnection
        Dim c As New ClassConnection
        Assert.True(c.Connect("127.0.0.1", Port, t, 10), c.lastErrorMessage)
        Return c
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        P.Kill() : P.WaitForExit()
        Directory.Delete(Folder, True)
    End Sub
End Class

Public Class ConnectionTests
    Implements IClassFixture(Of StandIn)
    ReadOnly S As StandIn
    Shared ReadOnly Enc As Encoding = Encoding.GetEncoding(1252)

    Public Sub New(s As StandIn)
        Me.S = s
    End Sub

    ' Every byte value, so the 1252 text round trip is checked too.
    Shared Function Data(n As Integer) As String
        Dim b(n - 1) As Byte
        For i = 0 To n - 1 : b(i) = CByte((i * 7) Mod 256) : Next
        Return Enc.GetString(b)
    End Function

    Shared Function B4(n As Integer) As String
        Return Enc.GetString({CByte(n >> 24 And 255), CByte(n >> 16 And 255), CByte(n >> 8 And 255), CByte(n And 255)})
    End Function

    <Fact>
    Sub Commands_AsTheExampleCallsThem()
        Dim c = S.Open(), v = "", list() As String = Nothing
        Assert.Equal(S.P.Id, c.ServerPID)
        Assert.True(c.GetVersion(v)) : Assert.Equal("docserver stand-in 1.0", v)
        Assert.True(c.SetGbl("g1", "value one")) : Assert.True(c.GetGbl("g1", v)) : Assert.Equal("value one", v)
        Assert.True(c.GetGbl("never set", v)) : Assert.Equal("", v)
        Assert.True(c.PutFile("a.txt", "hello"))
        Assert.True(c.GetDirectory("", list)) : Assert.Contains("a.txt", list)
        Assert.True(c.RenameFile("a.txt", "b.txt"))
        Assert.True(c.GetFile("b.txt", v)) : Assert.Equal("hello", v)
        Assert.True(c.EraseFile("b.txt")) : Assert.False(File.Exists(Path.Combine(S.Folder, "b.txt")))
        c.Disconnect() : Assert.False(c.IsConnected)
    End Sub

    <Fact>
    Sub Framing_FiveDigitsAndPast99999()
        Dim c = S.Open(), r = "", d = Data(120000)
        ' A 120000-byte command goes out as "b" 00 01 D4 C0, and its read back comes the same way.
        Assert.True(c.docmd("xw" & B4(0) & B4(d.Length) & Chr(5) & "f.bin" & d, r))
        Assert.Equal(120000L, New FileInfo(Path.Combine(S.Folder, "f.bin")).Length)
        Assert.True(c.docmd("xr" & B4(0) & B4(200000) & Chr(5) & "f.bin", r))
        Assert.Equal(d, r)
        Assert.True(c.docmd("xr" & B4(119990) & B4(200000) & Chr(5) & "f.bin", r))
        Assert.Equal(d.Substring(119990), r)
    End Sub

    <Fact>
    Sub GetFile_ReadsIn30000BytePiecesUntilError2()
        Dim c = S.Open(), r = "", d = Data(90000)
        Assert.True(c.PutFile("c.bin", d))
        Assert.True(c.GetFile("c.bin", r)) : Assert.Equal(d, r)
        Assert.True(c.PutFile("c.bin", d.Substring(0, 30001)))
        Assert.True(c.GetFile("c.bin", r)) : Assert.Equal(d.Substring(0, 30001), r)
    End Sub

    ' Records hold each field of the template with a 2-byte length; keys read in byte order.
    <Fact>
    Sub Records_FieldsNextKeyStatsAndMissingRecord()
        Dim c = S.Open(), ch = 0, r = "", v() As String = Nothing, k = "", ks = 0, rs = 0, n = 0L
        Assert.True(c.StringFile("cust.dat"))
        Assert.True(c.FileOpen("cust.dat", ch))
        Assert.True(c.SetTmpl(ch, "name:c(20*),city:c(20*)"))
        Assert.True(c.WriteRec(ch, "B2", Chr(0) & Chr(3) & "Bob" & Chr(0) & Chr(4) & "Oslo"))
        Assert.True(c.WriteRec(ch, "A1", Chr(0) & Chr(3) & "Ann" & Chr(0) & Chr(4) & "Rome"))
        Assert.True(c.ReadFld(ch, "A1", 0, "city,name", v)) : Assert.Equal({"Rome", "Ann"}, v)
        Assert.True(c.ReadFldNext(ch, "name", k, v)) : Assert.Equal("B2", k) : Assert.Equal({"Bob"}, v)
        Assert.False(c.ReadFldNext(ch, "name", k, v)) : Assert.Equal(2, c.lastError)
        Assert.True(c.InfoStats(ch, ks, rs, n)) : Assert.Equal("2 11 2", ks & " " & rs & " " & n)
        ' A read of a missing key places the channel before the next key; the filter passes Ann's record by.
        Assert.True(c.SetFilter(CByte(ch), "Oslo"))
        Assert.False(c.ReadFld(ch, "", 0, "name", v)) : Assert.True(c.ReadFldNext(ch, "name", k, v)) : Assert.Equal("B2", k)
        Assert.Equal(-1L, c.ReadBinary(CByte(ch), 1, 2, r)) : Assert.Equal("A1", r)
        Assert.True(c.RemoveRec(ch, "A1"))
        Assert.False(c.ReadRec(ch, "A1", 0, r)) : Assert.Equal(6, c.lastError) : Assert.Equal("", r)
        Assert.True(c.ReadRec(ch, "B2", 0, r)) : Assert.Equal(Chr(0) & Chr(3) & "Bob" & Chr(0) & Chr(4) & "Oslo", r)
        Assert.True(c.FileClose(ch))
        Assert.False(c.ReadRec(ch, "B2", 0, r))
        Assert.True(c.CopyFile("cust.dat", "copy.dat")) : Assert.True(c.FileOpen("copy.dat", ch)) : Assert.True(c.ReadRec(ch, "B2", 0, r))
    End Sub

    <Fact>
    Sub Documents_AndJobsWithTheirHistory()
        Dim c = S.Open(), ch = 0, r = "", v() As String = Nothing, er = "", id = "", id2 = "", st = "", total = 0L, done = 0L, h = ""
        Assert.True(c.PutFile("in.pdf", "%PDF-1.4 doc"))
        Assert.True(c.PutDoc("lib1", "inv", "12345", "2026-12-16 10:00", "Invoice 12345", "ACME", "one" & vbLf & "two", "", "", "", "", "", "", "in.pdf", er))
        Assert.Equal("%PDF-1.4 doc", File.ReadAllText(Path.Combine(S.Folder, "docs/lib1/inv/12345")))
        Assert.True(c.OpenCat("lib1", ch)) : Assert.True(c.ReadFld(ch, "inv/12345", 0, "title,notes", v))
        Assert.Equal({"Invoice 12345", "one" & vbLf & "two"}, v)
        Assert.True(c.OpenDoc("lib1/inv", ch)) : Assert.True(c.ReadRec(ch, "12345", 0, r)) : Assert.Equal("%PDF-1.4 doc", r)
        Assert.True(c.OpenLib("lib1", ch)) : Assert.True(c.ReadRec(ch, "inv/12345", 0, r))
        Assert.False(c.OpenLib("nolib", ch)) : Assert.Equal(3, c.lastError)
        Assert.True(c.SetGbl("ruleset", "invoice")) : Assert.True(c.SetGbl("inputsize", "2048"))
        Assert.True(c.InitJob(id))
        Assert.True(c.GetJobStatus(st, total, done)) : Assert.Equal("I 2048 0", st & " " & total & " " & done)
        Assert.True(c.ExecJob())
        Assert.True(c.GetJobStatus(st, total, done)) : Assert.Equal("C 2048 2048", st & " " & total & " " & done)
        Assert.True(c.CloseJob()) : Assert.False(c.GetJobStatus(st, total, done))
        Assert.True(c.InitJob(id2)) : Assert.True(c.CancelJob(id2)) : Assert.Equal(CInt(id) + 1, CInt(id2))
        Assert.True(c.GetJobHistory(CULng(id), h))
        Assert.Equal({id, "2048", "2048", "C", "invoice", "127.0.0.1"}, h.Split(vbTab).Where(Function(x, i) {0, 4, 5, 7, 8, 11}.Contains(i)))
        Assert.True(c.GetJobsHistory(CULng(id), h))
        Dim rows = h.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(x) x.Split(vbTab))
        Assert.Equal({"status", "C", "X"}, rows.Select(Function(x) x(7)))
        Assert.Equal({"id", id, id2}, rows.Select(Function(x) x(0)))
        ' Job ids take six bytes: from 2^32 on, too.
        Assert.True(c.GetJobsHistory(4294967296UL, h)) : Assert.StartsWith("id" & vbTab, h)
    End Sub

    <Fact>
    Sub ErrorReplies()
        Dim c As New ClassConnection, r = "x"
        Assert.False(c.Connect("127.0.0.1", S.Port, enumConnectionType.ImageManager, 10))
        Assert.Equal(4, c.lastError) : Assert.Equal("Error 4", c.lastErrorMessage)
        c = S.Open()
        Assert.False(c.docmd("zz", r)) : Assert.Equal(1, c.lastError)
        Assert.False(c.GetFile("none.bin", r)) : Assert.Equal(3, c.lastError) : Assert.Equal("", r)
        Assert.False(c.RenameFile("none.bin", "n.bin")) : Assert.Equal(3, c.lastError)
        Assert.True(c.GetVersion(r))
        Dim l As New TcpListener(IPAddress.Loopback, 0) : l.Start()
        Dim free = CType(l.LocalEndpoint, IPEndPoint).Port : l.Stop()
        Assert.False(New ClassConnection().Connect("127.0.0.1", free, enumConnectionType.Info, 10))
        ' A server that closes before all of its announced reply has come: the command fails.
        l = New TcpListener(IPAddress.Loopback, 0) : l.Start()
        Threading.Tasks.Task.Run(Sub()
                                              Using sk = l.AcceptSocket()
                                                  Dim b(99) As Byte
                                                  sk.Receive(b) : sk.Send(Enc.GetBytes("b" & B4(1)))
                                                  sk.Receive(b) : sk.Send(Enc.GetBytes("00010abc"))
                                              End Using
                                          End Sub)
        c = New ClassConnection
        Assert.True(c.Connect("127.0.0.1", CType(l.LocalEndpoint, IPEndPoint).Port, enumConnectionType.Info, 0))
        Assert.True(Threading.Tasks.Task.Run(Function() c.docmd("uv", r)).Wait(10000))
        Assert.Equal(1024, c.lastError)
        l.Stop()
    End Sub
End Class
