' Stand-in for the licensing server (reached through http_proxy=http://127.0.0.1:<port>): on
' 127.0.0.1:<port> (default 18181) it answers every HTTP request with an "error:" line refusing
' the licence, and logs each request line to stdout. It never grants a licence.
Imports System.Net
Imports System.Net.Sockets
Module Licserver
    Sub Main(args() As String)
        Dim l As New TcpListener(IPAddress.Loopback, If(args.Length > 0, CInt(args(0)), 18181))
        l.Start()
        Do
            Using c As TcpClient = l.AcceptTcpClient(), s As NetworkStream = c.GetStream()
                Dim r As New StreamReader(s, Text.Encoding.ASCII)
                Dim line As String = r.ReadLine()
                Console.WriteLine(line)
                Do While Not String.IsNullOrEmpty(r.ReadLine())
                Loop
                Dim body As String = "error: Licence refused: this licensing server grants no licences." & vbCrLf
                Dim w() As Byte = Text.Encoding.ASCII.GetBytes("HTTP/1.0 200 OK" & vbCrLf & "Content-Type: text/plain" & vbCrLf & "Content-Length: " & body.Length & vbCrLf & vbCrLf & body)
                s.Write(w, 0, w.Length)
            End Using
        Loop
    End Sub
End Module
