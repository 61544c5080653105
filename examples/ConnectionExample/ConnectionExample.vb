' Connects to the document server's socket interface with ixtavia's ClassConnection and calls it.
' Usage: ConnectionExample [host] [port]   (defaults: localhost 27280)
Imports ixtavia, ixtavia.OpConBase

Module Module1
    Sub Main(args As String())
        Dim host = If(args.Length > 0, args(0), "localhost")
        Dim port = If(args.Length > 1, CInt(args(1)), 27280)
        Dim c As New ClassConnection, s = "", list() As String = Nothing

        Console.WriteLine("ImageManager handshake: " & c.Connect(host, port, enumConnectionType.ImageManager, 5) & " " & c.lastErrorMessage)
        If Not c.Connect(host, port, enumConnectionType.Info, 5) Then Console.WriteLine("Connect failed: " & c.lastErrorMessage) : Return
        Console.WriteLine("Connected, server PID " & c.ServerPID)
        c.GetVersion(s) : Console.WriteLine("Version: " & s)
        c.SetGbl("greeting", "hello") : c.GetGbl("greeting", s) : Console.WriteLine("Global greeting: " & s)
        Dim data = New String("x"c, 70000) & "end"
        Console.WriteLine("PutFile example.txt (" & data.Length & " bytes): " & c.PutFile("example.txt", data))
        Console.WriteLine("GetFile example.txt: " & c.GetFile("example.txt", s) & ", " & s.Length & " bytes, same: " & (s = data))
        c.GetDirectory("", list) : Console.WriteLine("Directory: " & String.Join(", ", list))
        Console.WriteLine("RenameFile to renamed.txt: " & c.RenameFile("example.txt", "renamed.txt"))
        c.GetDirectory("", list) : Console.WriteLine("Directory: " & String.Join(", ", list))
        Console.WriteLine("EraseFile renamed.txt: " & c.EraseFile("renamed.txt"))
        Console.WriteLine("GetFile renamed.txt: " & c.GetFile("renamed.txt", s) & " " & c.lastErrorMessage)
        c.Disconnect()
    End Sub
End Module
