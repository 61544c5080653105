' Stands in for the document server's socket interface, the one ClassConnection (003_ixtavia) speaks.
' Usage: docserver <port> [folder]. Listens on 127.0.0.1 and works on the folder (default ./docs).
' Handshake: "c" and the connection type; answers the PID (Print, Info, Design) or "e0004".
' Frames both ways: a 5-byte header (five digits, or "b" and a 4-byte big-endian length), then the
' data; a reply of "e" and four digits is an error: 1 unknown command, 2 end of file, 3 no such
' file or folder, 4 connection type not served, 5 any other failure.
Imports System.IO, System.Net, System.Net.Sockets, System.Text, System.Threading

Module Module1
    ReadOnly Enc As Encoding = Encoding.GetEncoding(1252)
    ReadOnly Globals As New Dictionary(Of String, String)
    Dim Root As String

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
            Do
                m = Take(s, 5)
                If m Is Nothing Then Return
                m = Take(s, If(m(0) = 98, Num(m, 1, 4), CLng(Enc.GetString(m))))
                If m Is Nothing Then Return
                Dim r = "", e As Integer
                Try
                    e = Run(m, r)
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

    Function Run(m As Byte(), ByRef r As String) As Integer
        Dim p = 2, f As String
        Select Case Enc.GetString(m, 0, Math.Min(2, m.Length))
            Case "uv"
                r = "docserver stand-in 1.0"
            Case "gs"
                f = Cut(m, p, Num(m, p, 1))
                Dim v = Cut(m, p, Num(m, p, 2))
                SyncLock Globals : Globals(f) = v : End SyncLock
            Case "gg"
                f = Cut(m, p, Num(m, p, 1))
                SyncLock Globals : Globals.TryGetValue(f, r) : End SyncLock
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
            Case Else
                Return 1
        End Select
        Return 0
    End Function
End Module
