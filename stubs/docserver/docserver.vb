' Stands in for the document server's socket interface, the one ClassConnection (003_ixtavia) speaks.
' Usage: docserver <port> [folder]. Listens on 127.0.0.1 and works on the folder (default ./docs).
' Handshake: "c" and the connection type; answers the PID (Print, Info, Design) or "e0004".
' Frames both ways: a 5-byte header (five digits, or "b" and a 4-byte big-endian length), then the
' data; a reply of "e" and four digits is an error: 1 unknown command, 2 end of file, 3 no such
' file or folder, 4 connection type not served, 5 any other failure, 6 no such record.
' Keyed files: a file of records (1-byte key length, key, 2-byte record length, record) in key
' order, opened on a channel ("op"); a template ("tm") names the fields of a record, which holds
' each field with a 2-byte length. A library is the folder docs/<library> (its records are its
' files, keyed <doctype>/<docid>; "a1", and "a3" for a <library>/<doctype>), its catalog is the
' keyed file docs/<library>.cat ("a2"), filled by "up". Jobs ("u1".."u4", "j2") are kept in the
' keyed file jobs.hist ("j1"), keyed by the 6-byte job id; a new job takes its fields from the
' globals of the same names.
Imports System.IO, System.Net, System.Net.Sockets, System.Text, System.Threading

Module Module1
    ReadOnly Enc As Encoding = Encoding.GetEncoding(1252)
    ReadOnly Globals As New Dictionary(Of String, String)
    ReadOnly CATALOG() As String = {"doctype", "docid", "dtm", "title", "entityid", "notes", "categories", "keywords", "links", "subid", "subtitle", "subdtm"}
    ReadOnly HISTORY() As String = {"id", "date", "time", "clientuser", "inputsize", "inputread", "page", "status", "ruleset", "driver", "clientname", "clientip", "msg"}
    Dim Root As String

    ' An open file: its records' file (or folder), the field names of its template, the key last
    ' read (the next read gives the key after it) and the text its next records must hold.
    Class Chan
        Public File As String, InFolder As Boolean, Fields() As String = {}, Last As String = "", Filter As String = ""
    End Class

    Class Conn
        Public Chans As New Dictionary(Of Integer, Chan), Job As Long, Ip As String
    End Class

    ' Keys sort by their bytes.
    Class ByBytes
        Implements IComparer(Of String)
        Public Function Compare(a As String, b As String) As Integer Implements IComparer(Of String).Compare
            Dim x = Enc.GetBytes(a), y = Enc.GetBytes(b)
            For i = 0 To Math.Min(x.Length, y.Length) - 1
                If x(i) <> y(i) Then Return x(i).CompareTo(y(i))
            Next
            Return x.Length.CompareTo(y.Length)
        End Function
    End Class

    Sub Main(args As String())
        Root = Path.GetFullPath(If(args.Length > 1, args(1), "docs"))
        Directory.CreateDirectory(Root)
        Dim l As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        l.Start()
        Console.WriteLine("docserver listening on 127.0.0.1:" & args(0) & ", folder " & Root)
        Do
            Dim c = l.AcceptSocket()
            Dim t As New Thread(Sub() Serve(c)) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub

    ' Exactly n bytes, or Nothing when the client has gone.
    Function Take(s As Socket, n As Integer) As Byte()
        Dim b(n - 1) As Byte, got = 0
        While got < n
            Dim r = s.Receive(b, got, n - got, SocketFlags.None)
            If r = 0 Then Return Nothing
            got += r
        End While
        Return b
    End Function

    Function Head(n As Long) As Byte()
        If n <= 99999 Then Return Enc.GetBytes(n.ToString("00000"))
        Return {CByte(98), CByte(n >> 24 And 255), CByte(n >> 16 And 255), CByte(n >> 8 And 255), CByte(n And 255)}
    End Function

    Function Num(m As Byte(), ByRef p As Integer, w As Integer) As Long
        Dim v As Long
        For i = 1 To w : v = v * 256 + m(p) : p += 1 : Next
        Return v
    End Function

    Function Cut(m As Byte(), ByRef p As Integer, w As Integer) As String
        Cut = Enc.GetString(m, p, w) : p += w
    End Function

    ' A name with a 1-byte length, as a path in the folder.
    Function Name(m As Byte(), ByRef p As Integer) As String
        Dim n = Num(m, p, 1)
        Return Path.Combine(Root, Cut(m, p, n))
    End Function

    Sub Serve(s As Socket)
        Try
            Dim m = Take(s, 2)
            If m Is Nothing Then Return
            If m(0) <> 99 OrElse m(1) > 50 Then s.Send(Enc.GetBytes("e0004")) : Return
            s.Send(Head(Process.GetCurrentProcess().Id))
            Dim c As New Conn With {.Ip = CType(s.RemoteEndPoint, IPEndPoint).Address.ToString}
            Do
                m = Take(s, 5)
                If m Is Nothing Then Return
                m = Take(s, If(m(0) = 98, Num(m, 1, 4), CLng(Enc.GetString(m))))
                If m Is Nothing Then Return
                Dim r = "", e As Integer
                Try
                    SyncLock Globals : e = Run(m, r, c) : End SyncLock
                Catch ex As Exception
                    e = 5
                End Try
                Dim b = Enc.GetBytes(r)
                s.Send(If(e > 0, Enc.GetBytes("e" & e.ToString("0000")), Head(b.Length).Concat(b).ToArray()))
            Loop
        Catch ex As SocketException ' the client went away
        Finally
            s.Close()
        End Try
    End Sub

    ' n as w big-endian bytes.
    Function Bin(n As Long, w As Integer) As String
        Return Enc.GetString(Enumerable.Range(1, w).Select(Function(i) CByte(n >> (8 * (w - i)) And 255)).ToArray())
    End Function

    Function Recs(ch As Chan) As SortedDictionary(Of String, String)
        Dim d As New SortedDictionary(Of String, String)(New ByBytes)
        If ch.InFolder Then
            For Each f In Directory.GetFiles(ch.File, "*", SearchOption.AllDirectories)
                d(f.Substring(ch.File.Length + 1).Replace("\", "/")) = Enc.GetString(File.ReadAllBytes(f))
            Next
        ElseIf File.Exists(ch.File) Then
            Dim b = File.ReadAllBytes(ch.File), p = 0
            While p < b.Length
                Dim k = Cut(b, p, Num(b, p, 1))
                d(k) = Cut(b, p, Num(b, p, 2))
            End While
        End If
        Return d
    End Function

    ' Writes the record of the key, or removes it (v Nothing).
    Sub Store(ch As Chan, k As String, v As String)
        If ch.InFolder Then
            Dim f = Path.Combine(ch.File, k)
            If v Is Nothing Then File.Delete(f) Else Directory.CreateDirectory(Path.GetDirectoryName(f)) : File.WriteAllBytes(f, Enc.GetBytes(v))
            Return
        End If
        Dim d = Recs(ch)
        If v Is Nothing Then d.Remove(k) Else d(k) = v
        File.WriteAllBytes(ch.File, Enc.GetBytes(String.Concat(d.Select(Function(x) Bin(Enc.GetByteCount(x.Key), 1) & x.Key & Bin(Enc.GetByteCount(x.Value), 2) & x.Value))))
    End Sub

    Function Vals(rec As String) As List(Of String)
        Dim b = Enc.GetBytes(rec), p = 0, l As New List(Of String)
        While p < b.Length : l.Add(Cut(b, p, Num(b, p, 2))) : End While
        Return l
    End Function

    Function Rec(v As IEnumerable(Of String)) As String
        Return String.Concat(v.Select(Function(x) Bin(Enc.GetByteCount(x), 2) & x))
    End Function

    ' The fields of a record that names (comma-separated) asks for, by the channel's template.
    Function Pick(ch As Chan, r As String, names As String) As String
        Dim v = Vals(r), l As New List(Of String)
        For Each n In names.Split(","c)
            Dim i = Array.IndexOf(ch.Fields, n.Trim().ToLower())
            If i < 0 Then Throw New ArgumentException("no field " & n)
            l.Add(If(i < v.Count, v(i), ""))
        Next
        Return Rec(l)
    End Function

    Function Open(c As Conn, ch As Chan) As String
        Dim n = Enumerable.Range(1, 255).First(Function(i) Not c.Chans.ContainsKey(i))
        c.Chans(n) = ch
        Return Bin(n, 1)
    End Function

    ' Updates a job's history record (a new one from the globals) with name, value pairs.
    Function Job(id As Long, ParamArray kv() As String) As List(Of String)
        Dim h As New Chan With {.File = Path.Combine(Root, "jobs.hist")}, d = Recs(h)
        Dim v = If(d.ContainsKey(Bin(id, 6)), Vals(d(Bin(id, 6))), HISTORY.Select(Function(n) If(Globals.ContainsKey(n), Globals(n), "")).ToList())
        For i = 0 To kv.Length - 2 Step 2 : v(Array.IndexOf(HISTORY, kv(i))) = kv(i + 1) : Next
        Store(h, Bin(id, 6), Rec(v))
        Return v
    End Function

    Function Run(m As Byte(), ByRef r As String, c As Conn) As Integer
        Dim p = 2, f As String, ch As Chan = Nothing, k As String
        Dim cmd = Enc.GetString(m, 0, Math.Min(2, m.Length))
        If "cl tm sf fr rr fn br wr rm is".Contains(cmd) Then ch = c.Chans(m(2)) : p = 3
        Select Case cmd
            Case "uv"
                r = "docserver stand-in 1.0"
            Case "gs"
                f = Cut(m, p, Num(m, p, 1))
                Dim v = Cut(m, p, Num(m, p, 2))
                SyncLock Globals : Globals(f) = v : End SyncLock
            Case "gg"
                f = Cut(m, p, Num(m, p, 1))
                SyncLock Globals : If Not Globals.TryGetValue(f, r) Then r = ""
                End SyncLock
            Case "xw"
                Dim o = Num(m, p, 4), n = Num(m, p, 4)
                f = Name(m, p)
                Using fs As New FileStream(f, If(o = 0, FileMode.Create, FileMode.OpenOrCreate))
                    fs.Position = o : fs.Write(m, p, n)
                End Using
            Case "xr"
                Dim o = Num(m, p, 4), n = Num(m, p, 4)
                f = Name(m, p)
                If Not File.Exists(f) Then Return 3
                Using fs As New FileStream(f, FileMode.Open, FileAccess.Read)
                    If o >= fs.Length Then Return 2
                    Dim b(Math.Min(n, fs.Length - o) - 1) As Byte
                    fs.Position = o : fs.Read(b, 0, b.Length)
                    r = Enc.GetString(b)
                End Using
            Case "dr"
                f = Name(m, p)
                If Not Directory.Exists(f) Then Return 3
                r = String.Join(vbLf, Directory.GetFileSystemEntries(f).Select(Function(x) Path.GetFileName(x)).OrderBy(Function(x) x))
            Case "ur"
                f = Name(m, p)
                If Not File.Exists(f) Then Return 3
                File.Move(f, Name(m, p))
            Case "ue"
                f = Path.Combine(Root, Cut(m, p, m.Length - 2))
                If Not File.Exists(f) Then Return 3
                File.Delete(f)
            Case "op", "a1", "a2", "a3"
                f = Path.Combine(If(cmd = "op", Root, Path.Combine(Root, "docs")), Cut(m, p, Num(m, p, 1)) & If(cmd = "a2", ".cat", ""))
                If Not (File.Exists(f) OrElse Directory.Exists(f) And cmd <> "op") Then Return 3
                r = Open(c, New Chan With {.File = f, .InFolder = Directory.Exists(f), .Fields = If(cmd = "a2", CATALOG, {})})
            Case "j1"
                r = Open(c, New Chan With {.File = Path.Combine(Root, "jobs.hist"), .Fields = HISTORY})
            Case "cl"
                c.Chans.Remove(m(2))
            Case "tm"
                ch.Fields = Cut(m, p, Num(m, p, 2)).Split(","c).Select(Function(x) x.Split(":"c)(0).Trim().ToLower()).ToArray()
            Case "sf"
                ch.Filter = Cut(m, p, Num(m, p, 2))
            Case "fr", "rr"
                p += 1 ' the key number: these files have one key
                k = Cut(m, p, Num(m, p, 1))
                ch.Last = k
                Dim d = Recs(ch)
                If Not d.ContainsKey(k) Then Return 6
                r = If(cmd = "rr", d(k), Pick(ch, d(k), Cut(m, p, Num(m, p, 2))))
            Case "fn"
                Dim x = Recs(ch).FirstOrDefault(Function(y) New ByBytes().Compare(y.Key, ch.Last) > 0 AndAlso y.Value.Contains(ch.Filter))
                If x.Key Is Nothing Then Return 2
                ch.Last = x.Key
                r = Bin(Enc.GetByteCount(x.Key), 1) & x.Key & Pick(ch, x.Value, Cut(m, p, Num(m, p, 2)))
            Case "br"
                Dim b = File.ReadAllBytes(ch.File), o = Num(m, p, 4), n = Num(m, p, 4)
                If o >= b.Length Then Return 2
                r = Enc.GetString(b, o, Math.Min(n, b.Length - o))
            Case "wr"
                k = Cut(m, p, Num(m, p, 1))
                Store(ch, k, Cut(m, p, Num(m, p, 2)))
            Case "rm"
                k = Cut(m, p, Num(m, p, 1))
                If Not Recs(ch).ContainsKey(k) Then Return 6
                Store(ch, k, Nothing)
            Case "is" ' key size, record size, records
                Dim d = Recs(ch)
                r = String.Concat({d.Keys.Select(AddressOf Enc.GetByteCount).DefaultIfEmpty().Max(), d.Values.Select(AddressOf Enc.GetByteCount).DefaultIfEmpty().Max(), d.Count}.Select(Function(x) Bin(CStr(x).Length, 1) & x))
            Case "us"
                f = Path.Combine(Root, Cut(m, p, m.Length - 2))
                If File.Exists(f) Then Return 5
                File.WriteAllBytes(f, {})
            Case "uc"
                f = Name(m, p)
                If Not File.Exists(f) Then Return 3
                File.Copy(f, Name(m, p), True)
            Case "up" ' library, doctype, docid, dtm, title, entity id, notes, categories, keywords, links, sub id, sub title, sub dtm, file
                Dim v = {1, 1, 1, 1, 1, 1, 2, 2, 2, 2, 1, 1, 1, 1}.Select(Function(w) Cut(m, p, Num(m, p, w))).ToArray()
                f = Path.Combine(Root, v(13))
                If Not File.Exists(f) Then Return 3
                Directory.CreateDirectory(Path.Combine(Root, "docs", v(0), v(1)))
                File.Copy(f, Path.Combine(Root, "docs", v(0), v(1), v(2)), True)
                Store(New Chan With {.File = Path.Combine(Root, "docs", v(0) & ".cat")}, v(1) & "/" & v(2), Rec(v.Skip(1).Take(12)))
            Case "u1"
                Dim d = Recs(New Chan With {.File = Path.Combine(Root, "jobs.hist")})
                c.Job = d.Keys.Select(Function(x) Num(Enc.GetBytes(x), 0, 6)).DefaultIfEmpty().Max() + 1
                Job(c.Job, "id", CStr(c.Job), "date", Now.ToString("yyyy-MM-dd"), "time", Now.ToString("HH:mm:ss"), "inputread", "0", "status", "I", "clientip", c.Ip)
                r = CStr(c.Job)
            Case "u2", "u3", "u4"
                If c.Job = 0 Then Return 5
                Dim v = Job(c.Job)
                If cmd = "u2" Then Job(c.Job, "inputread", v(4), "status", If(v(7) = "X", "X", "C"))
                If cmd = "u3" Then r = Left(v(7), 1) & Bin(Val(v(4)), 4) & Bin(Val(v(5)), 4)
                If cmd = "u4" Then c.Job = 0
            Case "j2"
                Dim id = CLng(Val(Cut(m, p, m.Length - 2)))
                If Not Recs(New Chan With {.File = Path.Combine(Root, "jobs.hist")}).ContainsKey(Bin(id, 6)) Then Return 6
                Job(id, "status", "X")
            Case Else
                Return 1
        End Select
        Return 0
    End Function
End Module
