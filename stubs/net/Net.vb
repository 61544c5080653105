' Stand-in for net.exe's "net start <service>" and "net stop <service>". A service is the key
' HKLM\SYSTEM\CurrentControlSet\Services\<name> (or the key whose DisplayName is <name>); its
' ImagePath value is the command line to run (program first, double quotes group, a managed .exe
' runs through mono). Start runs it detached and keeps its process id in the value Pid (a service
' that ends within three seconds could not be started; its error output is net's); stop ends that
' process and removes Pid.
Imports Microsoft.Win32
Module Net
    Const ROOT As String = "SYSTEM\CurrentControlSet\Services"

    Function Main(args() As String) As Integer
        If args.Length < 2 Then Console.WriteLine("NET START | STOP service") : Return 1
        Dim svc As RegistryKey = FindService(args(1))
        If svc Is Nothing Then Console.WriteLine("The service name is invalid.") : Return 2
        Dim name As String = svc.GetValue("DisplayName", args(1)).ToString
        Dim pid As Integer = CInt(svc.GetValue("Pid", 0))
        Dim running As Boolean = pid > 0 AndAlso Directory.Exists("/proc/" & pid)
        If args(0).ToLower = "start" Then
            If running Then Console.WriteLine("The requested service has already been started.") : Return 2
            Dim line As String = svc.GetValue("ImagePath", "").ToString
            Dim words As New List(Of String), w As String = Nothing, inq As Boolean
            For Each ch As Char In line & " "
                If ch = """"c Then
                    inq = Not inq : w &= ""
                ElseIf ch = " "c And Not inq Then
                    If w IsNot Nothing Then words.Add(w) : w = Nothing
                Else
                    w &= ch
                End If
            Next
            If words.Count = 0 Then Console.WriteLine("The service has no ImagePath.") : Return 2
            words(0) = words(0).Replace("\", "/")
            If File.Exists(words(0)) AndAlso File.ReadAllBytes(words(0)).Take(2).SequenceEqual({77, 90}) Then words.Insert(0, "mono")
            Dim psi As New ProcessStartInfo("/bin/sh", "-c " & Q(String.Join(" ", words.Select(Function(s) "'" & s.Replace("'", "'\''") & "'")) & " </dev/null >/dev/null & echo $!"))
            psi.UseShellExecute = False
            psi.RedirectStandardOutput = True
            Dim sh As Process = Process.Start(psi)
            pid = CInt(Val(sh.StandardOutput.ReadToEnd()))
            sh.WaitForExit()
            For i As Integer = 1 To 30
                If Not Directory.Exists("/proc/" & pid) Then Console.WriteLine("The " & name & " service could not be started.") : Return 2
                Threading.Thread.Sleep(100)
            Next
            svc.SetValue("Pid", pid)
            Console.WriteLine("The " & name & " service was started successfully.")
        ElseIf args(0).ToLower = "stop" Then
            If Not running Then Console.WriteLine("The " & name & " service is not started.") : Return 2
            Try
                Process.GetProcessById(pid).Kill()
            Catch ex As Exception
            End Try
            svc.DeleteValue("Pid", False)
            Console.WriteLine("The " & name & " service was stopped successfully.")
        End If
        Return 0
    End Function

    Function FindService(name As String) As RegistryKey
        Dim all As RegistryKey = Registry.LocalMachine.OpenSubKey(ROOT)
        If all Is Nothing Then Return Nothing
        For Each k In all.GetSubKeyNames()
            Dim s As RegistryKey = all.OpenSubKey(k, True)
            If k.ToLower = name.ToLower OrElse CStr(s.GetValue("DisplayName", "")).ToLower = name.ToLower Then Return s
        Next
        Return Nothing
    End Function

    Function Q(a As String) As String
        Return """" & a.Replace("\", "\\").Replace("""", "\""") & """"
    End Function
End Module
