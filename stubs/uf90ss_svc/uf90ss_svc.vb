' Stand-in for uf90ss_svc.exe, the wrapper that runs a program as a Windows service.
' /Install ... /AbsName:"<name>" /Description:"<text>" /Arguments:"<args>" "<exe>" writes the service key
' HKLM\SYSTEM\CurrentControlSet\Services\AppToService_<name> (DisplayName, Description, and ImagePath,
' the command line that net start runs); /Remove "<name>" deletes it. Prints only on failure.
Imports Microsoft.Win32
Module Svc
    Const ROOT As String = "SYSTEM\CurrentControlSet\Services\AppToService_"

    Function Main(args() As String) As Integer
        ' The command shell may hand quoted values on split at spaces, so the line is rejoined.
        Dim line As String = String.Join(" ", args)
        Try
            If args.Length > 1 AndAlso args(0).ToLower = "/install" Then
                Dim exe As String = args(args.Length - 1).Trim(""""c)
                line = String.Join(" ", args, 0, args.Length - 1)
                Dim name As String = Opt(line, "AbsName")
                Dim k As RegistryKey = Registry.LocalMachine.CreateSubKey(ROOT & name)
                k.SetValue("DisplayName", name)
                k.SetValue("Description", Opt(line, "Description"))
                k.SetValue("ImagePath", """" & exe & """ " & Opt(line, "Arguments"))
                k.Close()
            ElseIf args.Length > 1 AndAlso args(0).ToLower = "/remove" Then
                Registry.LocalMachine.DeleteSubKeyTree(ROOT & line.Substring(8).Trim(""""c, " "c))
            Else
                Console.WriteLine("Usage: uf90ss_svc /Install ... /AbsName:""name"" ""program"" | /Remove ""name""")
                Return 1
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Return 1
        End Try
        Return 0
    End Function

    ' The value of /name:, up to the next switch.
    Function Opt(line As String, name As String) As String
        Dim i As Integer = line.IndexOf("/" & name & ":", StringComparison.OrdinalIgnoreCase)
        If i < 0 Then Return ""
        Dim v As String = line.Substring(i + name.Length + 2)
        Dim j As Integer = v.IndexOf(" /")
        If j >= 0 Then v = v.Substring(0, j)
        Return v.Trim().Trim(""""c)
    End Function
End Module
