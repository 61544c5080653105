' Stands in for the document server's web interface, the one ClassHTTP (003_ixtavia) posts to.
' Usage: ixserver <port> [folder]. Listens on http://127.0.0.1:<port>/ and works from the folder
' (default ./ixserver): users.txt ("login=password" lines), server.ini (only "arc=1" there, a
' test's own, licenses this client: without it every login answers "arc=0"), files/ (what
' fl=<name> gives), docs/<library>/<doctype>/<docid> (the documents).
' Every request is appended to requests.log (cookie, then the fields) so a caller can see it.
' a=uf job runs answer by the -reply word in the posted args: pdf, url, href, message, error,
' html, or anything else (sent as application/octet-stream).
Imports System.IO
Imports System.Net
Imports System.Text

''' <summary>
''' Answers one request at a time on a single thread. The posted body and the query string are
''' merged, logged, and then checked in a fixed order (fl, then login, then a=ob, a parse run, other
''' a=uf runs) to choose the reply. Sessions exist only in memory, so a restart forgets every
''' cookie. The login answer always reports the fixed version 9.0.
''' </summary>
Module IxServer
    Dim Latin1 As Encoding = Encoding.GetEncoding(1252)
    Dim Folder As String
    Dim Port As String
    Dim Sessions As New List(Of String)

    Sub Main(ByVal args() As String)
        Port = args(0)
        Folder = If(args.Length > 1, args(1), "ixserver")
        Dim l As New HttpListener
        l.Prefixes.Add("http://127.0.0.1:" & Port & "/")
        l.Start()
        Console.WriteLine("listening on " & Port)
        Do
            Dim c As HttpListenerContext = l.GetContext()
            Try
                Answer(c)
            Catch ex As Exception
                Console.WriteLine(ex.ToString())
            End Try
            c.Response.Close()
        Loop
    End Sub

    Sub Answer(ByVal c As HttpListenerContext)
        Dim body As String = New StreamReader(c.Request.InputStream, Latin1).ReadToEnd()
        Dim f = Web.HttpUtility.ParseQueryString(body, Latin1)
        f.Add(Web.HttpUtility.ParseQueryString(c.Request.Url.Query, Latin1))
        Dim cookie As String = "" & c.Request.Headers("Cookie")
        Dim logtext As String = "cookie=" & cookie & vbLf
        For Each k As String In f.AllKeys
            logtext &= k & "=" & f(k) & vbLf
        Next
        File.AppendAllText(Path.Combine(Folder, "requests.log"), logtext & vbLf, Latin1)
        Dim type As String = "text/plain"
        Dim reply As String
        Dim known As Boolean = Sessions.Contains(cookie.Replace("$sesid=", "")) OrElse (f("s_userid") > "" AndAlso UserOk(f("s_userid"), f("s_password")))
        If f("fl") > "" Then
            Dim p As String = Path.Combine(Folder, "files", Path.GetFileName(f("fl")))
            reply = If(File.Exists(p), File.ReadAllText(p, Latin1), "error: no file " & f("fl"))
            If p.EndsWith(".htm") Or p.EndsWith(".html") Then type = "text/html"
        ElseIf f("li") = "1" Or Not known Then
            If Not UserOk(f("s_userid"), f("s_password")) Then
                type = "text/html"
                reply = "<html><body><form method=""post"">Login <input name=""s_userid""> Password <input type=""password"" name=""s_password""><input type=""hidden"" name=""li"" value=""1""></form></body></html>"
            Else
                Dim id As String = Guid.NewGuid().ToString("N")
                Sessions.Add(id)
                c.Response.AppendHeader("Set-Cookie", "$sesid=" & id & "; path=/")
                reply = "version=9.0" & vbLf & If(Setting("arc") = "arc=1", "arc=1", "arc=0") & vbLf
            End If
        ElseIf f("a") = "ob" Then
            reply = DocsExist(f("o"), f("m"))
        ElseIf f("a") = "uf" And f("textonly") = "1" Then
            ' A parse run: the value's first line, trimmed and in capitals.
            reply = Split(f("parsevalue").Replace(vbCr, ""), vbLf)(0).Trim().ToUpper()
        ElseIf f("a") = "uf" Then
            Dim fields As String = "button=" & f("button") & vbLf & "selected=" & f("selected") & vbLf & "panel=" & f("panel") & vbLf & f("data").Replace(vbCr, "")
            Dim m = RegularExpressions.Regex.Match(f("args"), "-reply (\w+)")
            Select Case m.Groups(1).Value
                Case "pdf"
                    type = "application/pdf"
                    reply = Pdf(Split(fields, vbLf))
                Case "url"
                    reply = "http://127.0.0.1:" & Port & "/?fl=" & Web.HttpUtility.UrlEncode(f("selected"))
                Case "href"
                    type = "text/html"
                    reply = "<html><script>location.href='/ufcgi?fl=" & Web.HttpUtility.UrlEncode(f("selected")) & "'</script></html>"
                Case "message", "error"
                    reply = m.Groups(1).Value & ": " & fields.Replace(vbLf, "\n")
                Case "html"
                    type = "text/html"
                    reply = "<html><body><pre>" & Web.HttpUtility.HtmlEncode(fields) & "</pre></body></html>"
                Case Else
                    type = "application/octet-stream"
                    reply = fields
            End Select
        Else
            reply = "error: unknown request"
        End If
        Dim b As Byte() = Latin1.GetBytes(reply)
        c.Response.ContentType = type
        c.Response.ContentLength64 = b.Length
        c.Response.OutputStream.Write(b, 0, b.Length)
    End Sub

    Function UserOk(ByVal login As String, ByVal password As String) As Boolean
        Dim p As String = Path.Combine(Folder, "users.txt")
        Return File.Exists(p) AndAlso File.ReadAllLines(p).Contains(login & "=" & password)
    End Function

    Function Setting(ByVal name As String) As String
        Dim p As String = Path.Combine(Folder, "server.ini")
        If Not File.Exists(p) Then Return ""
        Return File.ReadAllLines(p).FirstOrDefault(Function(x) x.StartsWith(name & "="))
    End Function

    Function HasDoc(ByVal lb As String, ByVal doctype As String, ByVal docid As String) As String
        Return If(docid > "" AndAlso File.Exists(Path.Combine(Folder, "docs", lb, doctype, docid)), "1", "0")
    End Function

    ' docsexist$("lib\tdoctype\tid\n...") gives a 1 or 0 per line; docexists("doctype","id") with
    ' o=library,"lib" gives one.
    Function DocsExist(ByVal o As String, ByVal m As String) As String
        Dim args As String = Mid(m, m.IndexOf("(") + 3, m.Length - m.IndexOf("(") - 4).Replace("""""", """")
        If m.StartsWith("docexists(") Then
            Dim p() As String = Split(args, """,""")
            Return HasDoc(Mid(o, 10, o.Length - 10), p(0), p(1))
        End If
        Dim s As New StringBuilder, r As String = ""
        For i As Integer = 0 To args.Length - 1
            If args(i) = "\" And i < args.Length - 1 Then
                i += 1
                s.Append(If(args(i) = "t", vbTab, If(args(i) = "n", vbLf, args(i))))
            Else
                s.Append(args(i))
            End If
        Next
        For Each line As String In Split(s.ToString(), vbLf)
            Dim p() As String = Split(line, vbTab)
            If p.Length = 3 Then r &= HasDoc(p(0), p(1), p(2))
        Next
        Return r
    End Function

    ' A one-page PDF that lists the lines.
    Function Pdf(ByVal lines() As String) As String
        Dim text As String = "BT /F1 11 Tf 50 800 Td 14 TL"
        For Each l As String In lines
            text &= " (" & l.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)") & ") '"
        Next
        text &= " ET"
        Dim objs() As String = {"<< /Type /Catalog /Pages 2 0 R >>", "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
            "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 5 0 R >> >> /Contents 4 0 R >>",
            "<< /Length " & text.Length & " >>" & vbLf & "stream" & vbLf & text & vbLf & "endstream",
            "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>"}
        Dim s As String = "%PDF-1.4" & vbLf, xref As String = "0000000000 65535 f " & vbLf
        For i As Integer = 0 To objs.Length - 1
            xref &= s.Length.ToString("0000000000") & " 00000 n " & vbLf
            s &= (i + 1) & " 0 obj" & vbLf & objs(i) & vbLf & "endobj" & vbLf
        Next
        Return s & "xref" & vbLf & "0 6" & vbLf & xref & "trailer << /Size 6 /Root 1 0 R >>" & vbLf & "startxref" & vbLf & s.Length & vbLf & "%%EOF" & vbLf
    End Function
End Module
