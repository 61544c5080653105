' Connects to the document server's socket interface with ixtavia's ClassConnection and calls it.
' Usage: ConnectionExample [host] [port]   (defaults: localhost 27280)
Imports ixtavia, ixtavia.OpConBase

Module Module1
    Sub Main(args As String())
        Dim host = If(args.Length > 0, args(0), "localhost")
        ' A port argument that is not a number makes CInt throw, which ends the program before any
        ' connection is made.
        Dim port = If(args.Length > 1, CInt(args(1)), 27280)
        Dim c As New ClassConnection, s = "", list() As String = Nothing

        ' The result of the ImageManager handshake is only printed. The program goes on either
        ' way, and every call below comes after the Info connect.
        Console.WriteLine("ImageManager handshake: " & c.Connect(host, port, enumConnectionType.ImageManager, 5) & " " & c.lastErrorMessage)
        If Not c.Connect(host, port, enumConnectionType.Info, 5) Then Console.WriteLine("Connect failed: " & c.lastErrorMessage) : Return
        Console.WriteLine("Connected, server PID " & c.ServerPID)
        c.GetVersion(s) : Console.WriteLine("Version: " & s)
        c.SetGbl("greeting", "hello") : c.GetGbl("greeting", s) : Console.WriteLine("Global greeting: " & s)
        ' The string is 70003 characters long: 70000 x's and the tail "end". The equality test
        ' after GetFile therefore fails if any part comes back different, including the last three
        ' characters.
        Dim data = New String("x"c, 70000) & "end"
        Console.WriteLine("PutFile example.txt (" & data.Length & " bytes): " & c.PutFile("example.txt", data))
        Console.WriteLine("GetFile example.txt: " & c.GetFile("example.txt", s) & ", " & s.Length & " bytes, same: " & (s = data))
        ' String.Join needs GetDirectory to have set list. If list is left Nothing, String.Join
        ' throws ArgumentNullException.
        c.GetDirectory("", list) : Console.WriteLine("Directory: " & String.Join(", ", list))
        Console.WriteLine("RenameFile to renamed.txt: " & c.RenameFile("example.txt", "renamed.txt"))
        c.GetDirectory("", list) : Console.WriteLine("Directory: " & String.Join(", ", list))
        Console.WriteLine("EraseFile renamed.txt: " & c.EraseFile("renamed.txt"))
        Console.WriteLine("GetFile renamed.txt: " & c.GetFile("renamed.txt", s) & " " & c.lastErrorMessage)

        ' A keyed file whose records hold two fields, each with a 2-byte length.
        Dim ch As Integer, v() As String = Nothing, k = ""
        c.EraseFile("people.dat") : c.StringFile("people.dat") : c.FileOpen("people.dat", ch)
        c.SetTmpl(ch, "name:c(20*),city:c(20*)")
        ' Each value is the field's length in two bytes, high byte first, followed by its text. So
        ' "Ann" is Chr(0) & Chr(3) & "Ann", and a 300-character name would start with Chr(1) &
        ' Chr(44).
        Console.WriteLine("WriteRec 1, 2: " & c.WriteRec(ch, "1", Chr(0) & Chr(3) & "Ann" & Chr(0) & Chr(4) & "Rome") & " " & c.WriteRec(ch, "2", Chr(0) & Chr(3) & "Bob" & Chr(0) & Chr(4) & "Oslo"))
        c.ReadFld(ch, "1", 0, "city,name", v) : Console.WriteLine("ReadFld 1 city,name: " & String.Join(", ", v))
        c.ReadFldNext(ch, "name", k, v) : Console.WriteLine("ReadFldNext name: key " & k & ", " & String.Join(", ", v))
        Console.WriteLine("RemoveRec 1: " & c.RemoveRec(ch, "1") & "; ReadRec 1: " & c.ReadRec(ch, "1", 0, s) & " " & c.lastErrorMessage)
        c.FileClose(ch)

        ' A document put into library lib1, then a job and its history.
        c.PutFile("doc.txt", "document text")
        Console.WriteLine("PutDoc lib1/txt/doc1: " & c.PutDoc("lib1", "txt", "doc1", Now.ToString("yyyy-MM-dd HH:mm"), "Example", "", "", "", "", "", "", "", "", "doc.txt", s))
        ' OpenDoc takes the library and the type that were given to PutDoc, and ReadRec reads the
        ' document by the key doc1. The channel ch is reused here after FileClose.
        c.OpenDoc("lib1/txt", ch) : c.ReadRec(ch, "doc1", 0, s) : Console.WriteLine("OpenDoc lib1/txt, ReadRec doc1: " & s)
        Dim id = "", st = "", total, done As Long
        c.SetGbl("ruleset", "example") : c.InitJob(id) : c.ExecJob() : c.GetJobStatus(st, total, done) : c.CloseJob()
        Console.WriteLine("Job " & id & ": status " & st & ", " & done & " of " & total & " bytes")
        ' CULng throws if InitJob left id empty or not a number.
        c.GetJobHistory(CULng(id), s) : Console.WriteLine("History: " & s)
        c.Disconnect()
    End Sub
End Module
