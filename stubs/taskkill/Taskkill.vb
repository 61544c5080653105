' Stand-in for taskkill.exe: "/f /t /pid N" ends process N and, with /t, the processes it started
' (parent ids read from /proc/<pid>/stat).
Module Taskkill
    Function Main(args() As String) As Integer
        Dim i As Integer = Array.FindIndex(args, Function(a) a.ToLower = "/pid")
        Dim pid As Integer
        If i < 0 OrElse i + 1 >= args.Length OrElse Not Integer.TryParse(args(i + 1), pid) Then
            Console.Error.WriteLine("ERROR: Invalid syntax.") : Return 1
        End If
        If Not Directory.Exists("/proc/" & pid) Then Console.Error.WriteLine("ERROR: The process """ & pid & """ not found.") : Return 128
        If args.Any(Function(a) a.ToLower = "/t") Then KillChildren(pid)
        ' Ends the process outright even without /f, unlike taskkill, which without /f only asks
        ' it to close.
        Process.GetProcessById(pid).Kill()
        Console.WriteLine("SUCCESS: The process with PID " & pid & " has been terminated.")
        Return 0
    End Function

    Sub KillChildren(pid As Integer)
        For Each d In Directory.GetDirectories("/proc")
            Dim c As Integer
            If Not Integer.TryParse(Path.GetFileName(d), c) Then Continue For
            Try
                Dim st As String = File.ReadAllText(d & "/stat")
                If CInt(st.Substring(st.LastIndexOf(")"c) + 2).Split(" "c)(1)) = pid Then KillChildren(c) : Process.GetProcessById(c).Kill()
            Catch ex As Exception
            End Try
        Next
    End Sub
End Module
