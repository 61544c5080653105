' Stand-in for uf90drun.exe, the document server's runtime. It holds no licence.
'  uf90drun.exe <ini> <home>\prog\uflist.pv      the server: refused, as this runtime holds no
'                                                licence. Only where a test has put the file
'                                                "licensed" beside this stand-in it serves: stays
'                                                up until uf90d.die appears in the home, then
'                                                removes it and ends. Meanwhile its native twin
'                                                proc/uf90drun.exe (twin.c) runs; it ends too
'                                                when that is killed.
'  uf90drun.exe <ini> <home>\prog\ufaa.pv|cpaa.pv -arg <outfile> ...   activation: writes an
'                                                "error:" line refusing it; it activates nothing.
'  uf90drun.exe -i <ini> <name> <description> 1 <home> '-bkg <program>' [""] [login] [password]
'                                                installs the service key HKLM\SYSTEM\
'                                                CurrentControlSet\Services\<name>: DisplayName,
'                                                ImagePath (this runtime on <ini> <program>),
'                                                ObjectName (login).
'  uf90drun.exe -u <name>                        removes that key.
Module Uf90drun
    Const SERVICES As String = "SYSTEM\CurrentControlSet\Services"

    Function Main(args() As String) As Integer
        If args.Length >= 2 AndAlso args(0).ToLower = "-u" Then
            Registry.LocalMachine.CreateSubKey(SERVICES).DeleteSubKeyTree(args(1), False)
            Return 0
        End If
        If args.Length >= 7 AndAlso args(0).ToLower = "-i" Then
            ' '-bkg "<program>"' reaches here split in two words: take what follows -bkg
            Dim rest As String = String.Join(" ", args.Skip(6)).Replace("'", "")
            Dim bkg As String = rest.Substring(rest.IndexOf("-bkg") + 4).Trim().Split(" "c)(0)
            Dim k As RegistryKey = Registry.LocalMachine.CreateSubKey(SERVICES & "\" & args(2))
            k.SetValue("DisplayName", args(3))
            k.SetValue("ImagePath", """" & Reflection.Assembly.GetExecutingAssembly().Location & """ """ & args(1) & """ """ & bkg & """")
            Dim login As String = If(args.Length >= 10, args(args.Length - 2), "LocalSystem")
            k.SetValue("ObjectName", login)
            Return 0
        End If
        If args.Length < 2 Then Console.Error.WriteLine("usage: uf90drun <ini> <program> [-arg ...]") : Return 1
        Dim prog As String = args(1).Replace("\", "/")
        Dim progArgs() As String = args.SkipWhile(Function(a) a <> "-arg").Skip(1).ToArray()
        Dim rt As String = Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location.Replace("\", "/"))
        Select Case Path.GetFileName(prog).ToLower
            Case "uflist.pv"
                If Not File.Exists(rt & "/licensed") Then Console.Error.WriteLine(prog & ": refused: this runtime holds no licence.") : Return 1
                Dim die As String = Path.Combine(Path.GetDirectoryName(Path.GetDirectoryName(prog)), "uf90d.die")
                Dim twin As Process = Process.Start(rt & "/proc/uf90drun.exe", String.Join(" ", args.Select(Function(a) """" & a.Replace("\", "\\") & """")))
                Do Until File.Exists(die) OrElse twin.HasExited
                    Threading.Thread.Sleep(500)
                Loop
                If File.Exists(die) Then File.Delete(die)
                If Not twin.HasExited Then twin.Kill()
            Case "ufaa.pv", "cpaa.pv"
                If progArgs.Length > 0 Then File.WriteAllText(progArgs(0), "error: Activation refused: this runtime activates no licence." & vbCrLf)
            Case Else
                Console.Error.WriteLine(prog & ": program not available") : Return 1
        End Select
        Return 0
    End Function
End Module
