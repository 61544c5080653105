Imports System.IO
Imports System.Net.Sockets
Imports Xunit

''' <summary>
''' "uf90ss -start" with an SQLite ODBC source, a broken one and a fax outbox; also gives tif and pdf
''' files the print associations the fax job asks the registry for.
''' </summary>
Public Class SsServer
    Inherits Ss

    Public Sub New()
        Directory.CreateDirectory(Dir & "/outbox")
        Config("ghostscript=gs", "[DataSources]", "main=Driver=SQLite3;Database=" & Dir & "/t.db", "broken=Driver=NoSuchDriver")
        ' The print associations, written by faxreg as the README has a user do once.
        Run(Root & "/stubs/faxreg/bin/Debug/net48/faxreg.exe", "mono").WaitForExit()
        Environment.SetEnvironmentVariable("FAX_OUTBOX", Dir & "/outbox")
        Run("-start")
        Until(AddressOf Listening)
    End Sub

    ''' <summary>Sends each transaction as one frame on one connection (job number = its place) and returns the replies.</summary>
    Public Function AskAll(ParamArray Trans As String()) As String()
        Dim Replies As New List(Of String)
        Using C As New TcpClient("127.0.0.1", Port) With {.ReceiveTimeout = 60000}, S As NetworkStream = C.GetStream
            For i As Integer = 0 To Trans.Length - 1
                Dim T As Byte() = L1.GetBytes(B(Trans(i).Length + 4, 4) & B(i + 1, 4) & Trans(i))
                S.Write(T, 0, T.Length)
                Replies.Add(L1.GetString(Recv(S, CInt(Module1.Dec4(Recv(S, 4))))))
            Next
        End Using
        Return Replies.ToArray
    End Function
End Class

<CollectionDefinition("uf90ss db and fax")>
Public Class SsServerCollection
    Implements ICollectionFixture(Of SsServer)
End Class

<Collection("uf90ss db and fax")>
Public Class DbTests
    Private ReadOnly Srv As SsServer

    Public Sub New(Srv As SsServer)
        Me.Srv = Srv
    End Sub

    ' Header: c/e, name (20), timeout (4), then for "e" column and row separators (4 each), to 50.
    Private Function Hdr(Kind As String, Name As String, Optional Col As String = "", Optional Row As String = "") As String
        Return (Kind & Name.PadRight(20) & "5   " & Col.PadRight(4) & Row.PadRight(4)).PadRight(50)
    End Function

    <Fact>
    Public Sub ConnectOpensNamedSource()
        Dim R = Srv.AskAll(Hdr("c", "main"), Hdr("e", "main") & "select 6*7", Hdr("c", "nosuch"), Hdr("c", "broken"))
        Assert.Equal({"", "42"}, R.Take(2))
        Assert.Equal("Error: 3 Unknown data source: nosuch", R(2))
        Assert.StartsWith("Error: 4 ", R(3))
        Assert.Contains("NoSuchDriver", R(3))
    End Sub

    <Fact>
    Public Sub ExecuteJoinsRows()
        Dim R = Srv.AskAll(Hdr("c", "main"), Hdr("e", "main") & "create table if not exists t(id integer, name text, bal real)",
            Hdr("e", "main") & "delete from t", Hdr("e", "main") & "insert into t values (1, 'Ann', 2.5), (2, null, null), (3, 'Bo', -1)",
            Hdr("e", "main") & "select id, name, bal from t order by id", Hdr("e", "main", "|", ";") & "select id, name from t where id > 1 order by id")
        Assert.Equal({"", "", "", "", "1" & vbTab & "Ann" & vbTab & "2.5" & vbCrLf & "2" & vbTab & vbTab & vbCrLf & "3" & vbTab & "Bo" & vbTab & "-1", "2|;3|Bo"}, R)
    End Sub

    <Fact>
    Public Sub ExecuteErrors()
        Dim R = Srv.AskAll(Hdr("e", "main") & "select 1", Hdr("c", "main"), Hdr("e", "main") & "select nosuch from sqlite_master")
        Assert.Equal("Error: 1 The data source is not connected", R(0))
        Assert.StartsWith("Error: 3 ", R(2))
        Assert.Contains("no such column", R(2))
    End Sub
End Class

''' <summary>The "..." button of a data source row, in this process (with the window tests, one form at a time).</summary>
<Collection("uf90ss jobs")>
Public Class DataLinkTests
    <Fact>
    Public Sub DataLinkButtonFillsRowOrLeavesItOnCancel()
        Using F As New FormMain
            F.DataSources.Rows.Add("main", "old")
            For Each Ok As Boolean In {False, True}
                Dim T As New Windows.Forms.Timer With {.Interval = 200}
                AddHandler T.Tick, Sub()
                                       Dim D = Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).FirstOrDefault(Function(W) W.Text = "Data Link Properties")
                                       If D Is Nothing Then Exit Sub
                                       T.Stop()
                                       D.Controls("txtConnectionString").Text = "Driver=SQLite3;Database=/x.db"
                                       D.DialogResult = If(Ok, Windows.Forms.DialogResult.OK, Windows.Forms.DialogResult.Cancel)
                                   End Sub
                T.Start()
                GetType(FormMain).GetMethod("DataSources_CellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(F, {Nothing, New Windows.Forms.DataGridViewCellEventArgs(2, 0)})
                Assert.Equal(If(Ok, "Driver=SQLite3;Database=/x.db", "old"), F.DataSources.Rows(0).Cells(1).Value)
            Next
        End Using
    End Sub
End Class
