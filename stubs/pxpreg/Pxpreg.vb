' Stand-in for pxpreg.exe, the server runtime's licence tool. "-v" reports this machine's system
' ID (from /etc/machine-id, else the host name) and machine class (from the processor count), and
' that no key is held. Installing ("-i", "-d") and keys ("-k KEY") grant nothing: it never holds a key.
Module Pxpreg
    Function Main(args() As String) As Integer
        Dim a As String = " " & String.Join(" ", args).ToLower & " "
        If a.Contains(" -k ") Then
            Console.WriteLine("Key not accepted: no licence can be installed on this runtime.")
            Return 1
        ElseIf a.Contains(" -v ") Then
            Dim seed As String = If(File.Exists("/etc/machine-id"), File.ReadAllText("/etc/machine-id").Trim(), Environment.MachineName)
            Dim h() As Byte = Security.Cryptography.MD5.Create().ComputeHash(Text.Encoding.ASCII.GetBytes(seed))
            Dim id As String = BitConverter.ToString(h, 0, 6).Replace("-", "")
            Console.WriteLine("System ID: " & id.Substring(0, 4) & "-" & id.Substring(4, 4) & "-" & id.Substring(8, 4))
            Console.WriteLine("Machine class: " & Math.Min(Environment.ProcessorCount, 999))
            Console.WriteLine("No key information found")
        ElseIf a.Contains(" -i ") Then
            Console.WriteLine("No key information found: nothing installed.")
        End If
        Return 0
    End Function
End Module
