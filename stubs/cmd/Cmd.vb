' Stand-in for cmd.exe, the Windows command shell that ComSpec names. It runs "/c <command line>"
' with the redirections <NUL, < file, >NUL, > file, >> file, 2> file, 2>&1. A managed .exe runs
' through mono; any other program is taken as a path, else looked up on PATH (as given, then .exe).
' "/c "prog args"" (the whole command quoted) reaches here as arguments holding spaces: they are
' joined and split again at spaces.
Module Cmd
    Function Main(args() As String) As Integer
        Dim i As Integer = Array.FindIndex(args, Function(a) a.ToLower = "/c")
        ' Without /c, or with nothing after it, this stub returns 0 at once, while cmd.exe would
        ' start an interactive shell.
        If i < 0 OrElse i = args.Length - 1 Then Return 0
        Dim toks As New List(Of String)(args.Skip(i + 1))
        If toks(0).Contains(" ") Then toks = String.Join(" ", toks).Replace("""", "").Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries).ToList()
        Dim words As New List(Of String), fin As String = Nothing, fout As String = Nothing, ferr As String = Nothing
        Dim append As Boolean, errToOut As Boolean
        Dim j As Integer = 0
        While j < toks.Count
            Dim t As String = toks(j), kind As String = Nothing
            For Each op In {"2>&1", "2>", ">>", "1>", ">", "<"}
                If t.StartsWith(op) Then kind = op : t = t.Substring(op.Length) : Exit For
            Next
            If kind Is Nothing Then
                words.Add(t)
            ElseIf kind = "2>&1" Then
                errToOut = True
            Else
                If t = "" AndAlso j + 1 < toks.Count Then j += 1 : t = toks(j)
                Select Case kind
                    Case "<" : fin = t
                    Case "2>" : ferr = t
                    Case Else : fout = t : append = (kind = ">>")
                End Select
            End If
            j += 1
        End While
        If words.Count = 0 Then Return 0
        ' Built-in commands such as echo or dir, pipes and && are not handled here as cmd.exe
        ' handles them: the first word is always started as a program.
        Dim prog As String = Resolve(words(0))
        Dim psi As New ProcessStartInfo(prog, String.Join(" ", words.Skip(1).Select(AddressOf Q)))
        If IsManaged(prog) Then psi.FileName = "mono" : psi.Arguments = Q(prog) & " " & psi.Arguments
        psi.UseShellExecute = False
        psi.RedirectStandardInput = fin IsNot Nothing
        psi.RedirectStandardOutput = fout IsNot Nothing
        psi.RedirectStandardError = ferr IsNot Nothing Or errToOut
        Dim p As Process
        Try
            p = Process.Start(psi)
        Catch ex As Exception
            Console.Error.WriteLine("'" & words(0) & "' is not recognized as an internal or external command.")
            Return 9009
        End Try
        Dim jobs As New List(Of Threading.Tasks.Task)
        Dim outS As Stream = Nothing
        If fout IsNot Nothing Then
            outS = Sink(fout, append)
            jobs.Add(p.StandardOutput.BaseStream.CopyToAsync(outS))
        End If
        If ferr IsNot Nothing Then
            jobs.Add(p.StandardError.BaseStream.CopyToAsync(Sink(ferr, False)))
        ElseIf errToOut Then
            jobs.Add(p.StandardError.BaseStream.CopyToAsync(If(outS, Console.OpenStandardOutput())))
        End If
        If fin IsNot Nothing Then
            If fin.ToUpper <> "NUL" Then p.StandardInput.BaseStream.Write(File.ReadAllBytes(fin), 0, CInt(New FileInfo(fin).Length))
            p.StandardInput.Close()
        End If
        p.WaitForExit()
        Threading.Tasks.Task.WaitAll(jobs.ToArray())
        If outS IsNot Nothing Then outS.Close()
        Return p.ExitCode
    End Function

    Function Sink(name As String, append As Boolean) As Stream
        If name.ToUpper = "NUL" Then Return Stream.Null
        Return New FileStream(name, If(append, FileMode.Append, FileMode.Create))
    End Function

    ' Quoted for mono's splitting of ProcessStartInfo.Arguments.
    Function Q(a As String) As String
        Return """" & a.Replace("\", "\\").Replace("""", "\""") & """"
    End Function

    Function Resolve(name As String) As String
        Dim p As String = name.Replace("\", "/")
        If File.Exists(p) OrElse p.Contains("/") Then Return p
        For Each d In Environment.GetEnvironmentVariable("PATH").Split(":"c)
            For Each c In {Path.Combine(d, p), Path.Combine(d, p & ".exe")}
                If File.Exists(c) Then Return c
            Next
        Next
        Return p
    End Function

    Function IsManaged(prog As String) As Boolean
        Try
            Using f As FileStream = File.OpenRead(prog)
                Return f.ReadByte() = AscW("M") AndAlso f.ReadByte() = AscW("Z")
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function
End Module
