Imports System.IO
Imports Xunit

<Collection("uf90ss db and fax")>
Public Class FaxTests
    ''' <summary>
    ''' The shared server fixture; the test writes its PostScript and PDF under Srv.Dir and reads
    ''' the outbox and the log from there.
    ''' </summary>
    Private ReadOnly Srv As SsServer

    Public Sub New(Srv As SsServer)
        Me.Srv = Srv
    End Sub

    ' "f", then a 2-byte length and the recipient, tag and file fields (each a 2-byte length
    ' and its text), then the file's bytes.
    Private Function Fax(Recips As String, Tags As String, FileName As String, Body As String) As String
        ' A big-endian 2-byte length prefixes the three fields together, and each field also
        ' carries its own 2-byte length.
        Dim Fields As String = L2(Recips) & L2(Tags) & L2(FileName)
        Return "f" & L2(Fields) & Body
    End Function

    Private Function L2(S As String) As String
        ' Length as two chars, high then low; a 300-char string gives ChrW(1) & ChrW(44), since 1
        ' * 256 + 44 = 300.
        Return ChrW(S.Length >> 8) & ChrW(S.Length And 255) & S
    End Function

    Private Function Pdf() As String
        ' WaitForExit makes sure Ghostscript has finished writing p.pdf before it is read, and
        ' Latin-1 turns each byte into one char so the PDF travels in the string frame unchanged.
        Dim Ps As String = Path.Combine(Srv.Dir, "p.ps"), Out As String = Path.Combine(Srv.Dir, "p.pdf")
        File.WriteAllText(Ps, "%!PS" & vbLf & "/Helvetica findfont 20 scalefont setfont 72 700 moveto (Page one) show showpage" & vbLf)
        Process.Start("gs", "-q -dBATCH -dNOPAUSE -sDEVICE=pdfwrite -sOutputFile=" & Out & " " & Ps).WaitForExit()
        Return Ss.L1.GetString(File.ReadAllBytes(Out))
    End Function

    <Fact>
    Public Sub FaxQueuesPdfAsTiff()
        Dim Outbox As String = Path.Combine(Srv.Dir, "outbox")
        ' The expected lines show how the fields are read: toname replaces Ann's name, Bob's
        ' second number becomes a third recipient with no name, and "\n" in the note becomes a
        ' line break.
        Dim R = Srv.AskAll(Fax("Ann=5551234;Bob=5555678,5550001", "subject=Report,note=One\nTwo,time=2027-01-02 10:30,receipt=a@b.org," &
            "cover=std.cov,fromname=Carl,city=Town,toname=Ann Smith,attachfax,bogus=1", "report.pdf", Pdf()))
        ' A single reply with an empty body means the job was queued.
        Assert.Equal({""}, R)
        Dim Sent As String = File.ReadAllText(Directory.GetFiles(Outbox, "*.txt").Single)
        For Each Line In {"Recipient1=5551234;Ann Smith", "Recipient2=5555678;Bob", "Recipient3=5550001;", "SenderName=Carl",
                "SenderCity=Town", "ReceiptType=frtMAIL", "ReceiptAddress=a@b.org", "AttachFaxToReceipt=True", "CoverPageType=fcptSERVER",
                "CoverPage=std.cov", "ScheduleType=fstSPECIFIC_TIME", "ScheduleTime=2027-01-02 10:30:00", "Subject=Report", "Note=One" & vbCrLf & "Two"}
            Assert.Contains(Line, Sent)
        Next
        Assert.StartsWith("II*", Ss.L1.GetString(File.ReadAllBytes(Directory.GetFiles(Outbox, "*.tif").Single)))
        ' The pause gives the server time to write the log line; ReadWrite sharing lets the read
        ' open the file even if it is still open for writing elsewhere.
        Threading.Thread.Sleep(300)
        Dim Log As String
        Using S As New FileStream(Path.Combine(Srv.Dir, "UnForm_9.0/uf90ss.log"), FileMode.Open, FileAccess.Read, FileShare.ReadWrite), Rd As New StreamReader(S)
            Log = Rd.ReadToEnd
        End Using
        Assert.Contains("Unknown fax tag: bogus", Log)
    End Sub

    <Fact>
    Public Sub FaxErrors()
        ' Each error carries its request's position, 1 to 3, in the order the frames were sent.
        Dim R = Srv.AskAll(Fax("5550000", "time=soon", "a.tif", "II*"), Fax("5550000", "", "a.xyz", "text"), Fax("5550000", "", "a.pdf", "not a pdf"))
        Assert.Equal("Error: 1 Invalid time value", R(0))
        Assert.Equal("Error: 2 No print association for file type xyz", R(1))
        Assert.Equal("Error: 3 The PDF file could not be converted to TIFF for faxing", R(2))
    End Sub
End Class
