Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Xunit

''' <summary>
''' Starts "uf90ss -start" from a copy of the built program in a temp folder, with its own
''' appdata\UnForm_9.0\config.ini (free port, Ghostscript, an SQLite ODBC source) and fax outbox;
''' also gives tif files the print association the fax job asks the registry for.
''' </summary>
Public Class SsServer
    Implements IDisposable
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "ss" & Guid.NewGuid.ToString("N"))
    Public Port As Integer
    Private Proc As Process

    Public Sub New()
        ' A free port below the ephemeral range, so no early connect can meet itself there.
        Do
            Port = New Random().Next(20000, 30000)
            Try
                Dim L As New TcpListener(IPAddress.Any, Port)
                L.Start() : L.Stop()
                Exit Do
            Catch ex As SocketException
            End Try
        Loop
        Directory.CreateDirectory(Dir & "/UnForm_9.0")
        Directory.CreateDirectory(Dir & "/outbox")
        For Each F As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            File.Copy(F, Path.Combine(Dir, Path.GetFileName(F)))
        Next
        File.WriteAllText(Dir & "/UnForm_9.0/config.ini", String.Join(vbCrLf, "[Config]", "port=" & Port, "ghostscript=gs",
            "[DataSources]", "main=Driver=SQLite3;Database=" & Dir & "/t.db", "broken=Driver=NoSuchDriver", ""))
        Microsoft.Win32.Registry.SetValue("HKEY_CLASSES_ROOT\.tif", "", "tiffile")
        Microsoft.Win32.Registry.SetValue("HKEY_CLASSES_ROOT\tiffile\shell\printto\command", "", "lp -d ""%2"" ""%1""")
        Dim Psi As New ProcessStartInfo("mono", "uf90ss.exe -start") With {.UseShellExecute = False, .WorkingDirectory = Dir}
        Psi.EnvironmentVariables("appdata") = Dir
        Psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Psi.EnvironmentVariables("FAX_OUTBOX") = Dir & "/outbox"
        Proc = Process.Start(Psi)
        For i As Integer = 1 To 300
            Try
                Using C As New TcpClient("127.0.0.1", Port)
                End Using
                Exit For
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    ''' <summary>Sends each transaction as one frame (job number = its place) and returns the replies.</summary>
    Public Function Ask(ParamArray Trans As String()) As String()
        Dim Replies As New List(Of String)
        Using C As New TcpClient("127.0.0.1", Port) With {.ReceiveTimeout = 60000}, S As NetworkStream = C.GetStream
            For i As Integer = 0 To Trans.Length - 1
                Dim T As Byte() = Latin1.GetBytes(Be4(Trans(i).Length + 4) & Be4(i + 1) & Trans(i))
                S.Write(T, 0, T.Length)
                Dim N As Byte() = Recv(S, 4)
                Replies.Add(Latin1.GetString(Recv(S, N(0) * 16777216 + N(1) * 65536 + N(2) * 256 + N(3))))
            Next
        End Using
        Return Replies.ToArray
    End Function

    Public Shared Latin1 As Text.Encoding = Text.Encoding.GetEncoding(28591)

    Public Shared Function Be4(N As Integer) As String
        Return ChrW(N >> 24 And 255) & ChrW(N >> 16 And 255) & ChrW(N >> 8 And 255) & ChrW(N And 255)
    End Function

    Private Function Recv(S As NetworkStream, N As Integer) As Byte()
        Dim B(N - 1) As Byte, Got As Integer
        While Got < N
            Dim R As Integer = S.Read(B, Got, N - Got)
            If R = 0 Then Throw New EndOfStreamException
            Got += R
        End While
        Return B
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Proc.HasExited Then Proc.Kill()
        Proc.WaitForExit(5000)
        Try
            Directory.Delete(Dir, True)
        Catch ex As Exception
        End Try
    End Sub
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
        Dim R = Srv.Ask(Hdr("c", "main"), Hdr("e", "main") & "select 6*7", Hdr("c", "nosuch"), Hdr("c", "broken"))
        Assert.Equal({"", "42"}, R.Take(2))
        Assert.Equal("Error: 3 Unknown data source: nosuch", R(2))
        Assert.StartsWith("Error: 4 ", R(3))
        Assert.Contains("NoSuchDriver", R(3))
    End Sub

    <Fact>
    Public Sub ExecuteJoinsRows()
        Dim R = Srv.Ask(Hdr("c", "main"), Hdr("e", "main") & "create table if not exists t(id integer, name text, bal real)",
            Hdr("e", "main") & "delete from t", Hdr("e", "main") & "insert into t values (1, 'Ann', 2.5), (2, null, null), (3, 'Bo', -1)",
            Hdr("e", "main") & "select id, name, bal from t order by id", Hdr("e", "main", "|", ";") & "select id, name from t where id > 1 order by id")
        Assert.Equal({"", "", "", "", "1" & vbTab & "Ann" & vbTab & "2.5" & vbCrLf & "2" & vbTab & vbTab & vbCrLf & "3" & vbTab & "Bo" & vbTab & "-1", "2|;3|Bo"}, R)
    End Sub

    <Fact>
    Public Sub ExecuteErrors()
        Dim R = Srv.Ask(Hdr("e", "main") & "select 1", Hdr("c", "main"), Hdr("e", "main") & "select nosuch from sqlite_master")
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
