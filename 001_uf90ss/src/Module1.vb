' Runs a TCP support server on a background worker and holds the shared helpers around it. Main
' loads settings and message files, then acts on the first matching command-line switch: stop,
' start, restart, install or uninstall a service, or else just show the main window. The listener
' worker opens the port, writes its process id to the pid file and polls for clients, adding each
' accepted socket to the shared Connections list as a Connection until it is cancelled. StopServer
' either cancels that worker in this process or asks the process named in the pid file to close,
' killing it after about two seconds. INI access, messages, registry settings, window placement
' and the log are shared by the listener, its connections and the window.
Imports System.IO
Imports System.Text
Imports Microsoft.Win32
Imports System.Diagnostics.Process
Imports System.ComponentModel
Imports System.Net.Sockets
Imports System.Net

Public Module Module1

    ''' <summary>
    ''' Main creates this worker before acting on any switch, and StartServer, StopServer and
    ''' IsServerRunning rely on it being set.
    ''' </summary>
    Public WithEvents ListenerThread As BackgroundWorker
    Public WithEvents Listener As TcpListener

    Public WebStream As Stream


    Public CurrentSSN As String

    Public Language As String
    Public MsgsFile As String
    Public EngMsgsFile As String
    Public MessageTitle As String
    Public QuestionTitle As String
    Public ErrorTitle As String
    Public HelpFile As String
    Public MyProcessID As Integer

    Public Const QUOTE As Char = """"c

    ''' <summary>
    ''' Main fills this from the registry setting, but the listener worker replaces it with the INI
    ''' port, or 27291 when that value is missing, zero or unreadable.
    ''' </summary>
    Public ListenPort As Int32
    ''' <summary>
    ''' True when a sibling rt folder holds the runtime executable; install and uninstall switches
    ''' are then ignored and the window opens instead.
    ''' </summary>
    Public ChildOfServer As Boolean

    Public Connections As New List(Of Connection)

    ' iso-Latin-1 encoding
    Public isoLatin1 As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)

    ''' <summary>
    ''' Holds a full registry path that starts with the hive name, as Registry.SetValue and GetValue
    ''' expect; SaveWindow and RestoreWindow strip the hive part for CreateSubKey.
    ''' </summary>
    Public SettingsKeyRoot As String = ""
    Public debugmode As Boolean = False
    Public LogDetail As Boolean = False

    Private Sub ClientThread_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)

    End Sub

    Private Sub ListenerThread_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles ListenerThread.DoWork

        Dim addr As IPAddress = IPAddress.Any
        Dim conx As Connection

        ' Only one previous log is kept, as .bak, overwritten on each start; if the copy or delete
        ' fails, logging just appends to the old file.
        If System.IO.File.Exists(LogFile) Then
            Try
                System.IO.File.Copy(LogFile, LogFile & ".bak", True)
                System.IO.File.Delete(LogFile)
            Catch ex As Exception
            End Try
        End If


        LogMsg("UnForm Windows Support Server")
        LogMsg("Version " & Application.ProductVersion)
        LogMsg("INI: " & LocalINI)

        Try
            ' Val gives 0 for empty or non-numeric text, so "abc" falls to 27291, while "8080x"
            ' reads as 8080; a value too large for Int32 throws and is caught.
            ListenPort = Val(ReadINI(LocalINI, "Config", "port", ""))
            If ListenPort = 0 Then ListenPort = 27291
        Catch ex As Exception
            ListenPort = 27291
        End Try

        LogMsg(GetMsg("Main", "logstart").Replace("@port", ListenPort.ToString))
        Try
            ' IPAddress.Any listens on every interface; if the port cannot be bound the worker
            ' logs the error and ends without writing the pid file.
            Listener = New TcpListener(addr, ListenPort)
            Listener.Start()
        Catch ex As Exception
            LogMsg(GetMsg("Main", "logstarterr").Replace("@msg", ex.Message))
            Exit Sub
        End Try

        ' Written only after listening succeeds, so ServerPID and IsServerRunning in another
        ' instance find a server that is really listening.
        PutFile(PidFile, GetCurrentProcess.Id.ToString)

        ' Pending is polled instead of blocking in AcceptSocket so cancellation is seen within
        ' about 100 ms; the second Pending check lets a backlog of clients be accepted without
        ' sleeping between them.
        Do
            If ListenerThread.CancellationPending Then
                Exit Do
            End If
            If Listener.Pending Then
                conx = New Connection
                conx.Sock = Listener.AcceptSocket
                LogMsg(GetMsg("Main", "logconnect").Replace("@host", conx.Sock.RemoteEndPoint.ToString))
                Connections.Add(conx)
                conx.Start()
            End If
            If Not Listener.Pending Then
                Threading.Thread.Sleep(100)
            End If
        Loop

        ' Once cancelled, no more clients are accepted; every listed connection's socket is then
        ' closed and the list emptied.
        Listener.Stop()
        Listener = Nothing

        ' A copy is walked, since StopServer and the connections' own workers remove entries too.
        For Each conx In Connections.ToArray
            If conx.Sock.Connected Then
                conx.Sock.Close()
            End If
            Connections.Remove(conx)
            conx = Nothing
        Next

        LogMsg(GetMsg("Main", "logstopped"))

    End Sub

    Private Sub ListenerThread_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles ListenerThread.ProgressChanged

    End Sub

    ''' <summary>
    ''' Order matters: message files are written before GetMsg fills the titles, and the worker
    ''' exists before any switch can call StartServer or StopServer. The first matching switch wins,
    ''' so "-stop -start" only stops and "-start -restart" only starts.
    ''' </summary>
    <STAThread()>
    Public Sub Main()

        Initialize()

        Try
            ' If this fails, SettingsKeyRoot stays empty: every registry setting reads as its
            ' default, and writes and window-position calls do nothing.
            SettingsKeyRoot = DirName(Application.UserAppDataRegistry.Name)
        Catch ex As Exception
        End Try

        Language = "eng"
        MsgsFile = UserDataPath & "\msgs." & Language & ".ini"
        EngMsgsFile = UserDataPath & "\msgs.eng.ini" ' english always take precedence
        ' Both message files are rewritten from the built-in English text on every start, so edits
        ' to them on disk do not survive a restart.
        PutFile(MsgsFile, My.Resources.msgs_eng)
        PutFile(EngMsgsFile, My.Resources.msgs_eng)

        MessageTitle = GetMsg("Main", "MessageTitle")
        QuestionTitle = GetMsg("Main", "QuestionTitle")
        ErrorTitle = GetMsg("Main", "ErrorTitle")

        ' Only the exact text "1" turns detailed logging on.
        LogDetail = (ReadINI(LocalINI, "Config", "logdetail", "") = "1")

        HelpFile = HomeFolder & "\uf90_win.chm"

        My.User.InitializeWithWindowsUser()
        ListenPort = GetSetting("Default", "port", 27291.ToString)

        ChildOfServer = System.IO.File.Exists(HomeFolder & "\..\rt\uf90drun.exe")

        ListenerThread = New BackgroundWorker
        With ListenerThread
            .WorkerReportsProgress = True
            .WorkerSupportsCancellation = True
        End With

        If ArgExists("debug") Then
            debugmode = True
        End If

        If ArgExists("stop") Then
            StopServer()
            Exit Sub
        End If

        If ArgExists("start") Then
            StartServer()
            Application.Run(FormMain)
            Exit Sub
        End If

        If ArgExists("stop") Then
            StopServer()
            Application.Exit()
            Exit Sub
        End If

        If ArgExists("restart") Then
            StopServer()
            StartServer()
            Application.Run(FormMain)
            Exit Sub
        End If

        If ArgExists("install") And Not ChildOfServer Then
            InstallService()
            Application.Exit()
            Exit Sub
        End If

        If ArgExists("uninstall") And Not ChildOfServer Then
            UninstallService()
            Application.Exit()
            Exit Sub
        End If

        ' With no recognised switch the window opens without starting the server.
        Application.Run(FormMain)


    End Sub

    ''' <summary>
    ''' A leading - or / on argname is dropped, then each argument is compared case-insensitively
    ''' with both prefixed forms, so ArgExists("/Start") matches "-START"; an argument without a
    ''' prefix never matches.
    ''' </summary>
    Public Function ArgExists(ByVal argname As String) As Boolean

        ArgExists = False
        If InStr("-/", Left(argname, 1)) > 0 Then argname = Mid(argname, 2)
        argname = LCase(argname)

        For Each s As String In My.Application.CommandLineArgs
            If LCase(s) = "-" & argname Then
                Return True
            End If
            If LCase(s) = "/" & argname Then
                Return True
            End If
        Next s

    End Function

    ''' <summary>
    ''' Returns the argument after the first match, e.g. "-port 9000" gives "9000"; the loop stops
    ''' one short of the end because a name in last place has no value, and that case gives "".
    ''' </summary>
    Public Function ArgValue(ByVal argname As String) As String

        If My.Application.CommandLineArgs.Count < 2 Then Return ""
        If InStr("-/", Left(argname, 1)) > 0 Then argname = Mid(argname, 2)
        argname = LCase(argname)

        Dim s As String
        Dim i As Integer

        For i = 0 To My.Application.CommandLineArgs.Count - 2
            s = My.Application.CommandLineArgs.Item(i)
            If LCase(s) = "-" & argname Or LCase(s) = "/" & argname Then
                Return My.Application.CommandLineArgs.Item(i + 1)
            End If
        Next i

        Return ""

    End Function

    ''' <summary>
    ''' Removes the first element from Text, which keeps the rest, and returns it trimmed in
    ''' itemname. Any character of dlm ends the element outside quotes and braces, and inside them
    ''' it is stored as dlm's first character. With dlm "," and Text a,"b,c",d, the first call gives
    ''' "a", the second "b,c" and leaves "d".
    ''' </summary>
    Public Sub NextElement(ByRef Text As String, ByRef itemname As String, ByVal dlm As String, Optional ByVal WithQuotes As Boolean = False)

        Dim instring As Boolean
        Dim c As String
        Dim iscomplex As Boolean

        itemname = ""
        instring = False
        iscomplex = False

        ' Literal \t and \n sequences in the text become a tab and CRLF before splitting.
        Text = Replace(Text, "\t", vbTab)
        Text = Replace(Text, "\n", vbCrLf)

        ' An empty delimiter means whitespace: tabs become spaces and runs of spaces collapse, so
        ' "a   b" splits on the single space left.
        If dlm = "" Then
            Text = Replace(Text, vbTab, " ")
            Do While InStr(Text, "  ") > 0
                Text = Replace(Text, "  ", " ")
            Loop
            Text = Trim(Text)
            dlm = " "
        End If

        ' An element starting with "{" keeps delimiters and quotes up to the first "}", with no
        ' nesting.
        If Left(Text, 1) = "{" Then iscomplex = True

        Do While Text > ""
            c = Left(Text, 1)
            Text = Mid(Text, 2)
            If InStr(dlm, c) > 0 Then c = Left(dlm, 1)

            Select Case c
                Case Left(dlm, 1)
                    If instring Or iscomplex Then
                        itemname = itemname & c
                    Else
                        Exit Do
                    End If
                Case QUOTE
                    If Not iscomplex Then instring = Not instring
                    If WithQuotes Then itemname = itemname & c
                Case "}"
                    If iscomplex Then iscomplex = False
                    itemname = itemname & c
                Case Else
                    itemname = itemname & c
            End Select
        Loop

        itemname = Trim(itemname)

    End Sub

    ''' <summary>
    ''' Looks in the chosen-language file, then the English one, then defval; an empty value counts
    ''' as absent, so a message cannot be set to empty text.
    ''' </summary>
    Public Function GetMsg(ByVal section As String, ByVal name As String, Optional ByVal defval As String = "") As String

        GetMsg = ReadINI(MsgsFile, section, name, "")
        If GetMsg = "" Then GetMsg = ReadINI(EngMsgsFile, section, name, "")
        If GetMsg = "" Then GetMsg = defval

    End Function

    Private iniName As String
    ''' <summary>
    ''' The cached text keeps a leading CRLF so a section header on the file's first line is found
    ''' like any other.
    ''' </summary>
    Private iniContents As String
    Private ReadOnly IniLock As New Object

    ''' <summary>
    ''' The last file read is cached by name, so reading the same file again is served from memory
    ''' rather than reread from disk; reading a different file replaces the cache, and WriteINI
    ''' empties it. The listener, its connections and the window share it, one at a time.
    ''' </summary>
    Public Function ReadINI(ByVal filename As String, ByVal section As String, ByVal name As String, Optional ByVal defval As String = "") As String

        Dim part As String
        Dim tmp As String
        Dim p As Integer
        Dim i As Integer
        Dim lines As String()

        SyncLock IniLock
            ' A filename that names no file is itself parsed as INI text, and the cache is
            ' emptied.
            If System.IO.File.Exists(filename) Then
                If iniName <> filename Then
                    tmp = vbCrLf & GetFile(filename)
                Else
                    tmp = iniContents
                End If
                iniName = filename
                iniContents = tmp
            Else
                tmp = vbCrLf & filename
                iniName = ""
                iniContents = ""
            End If
        End SyncLock

        part = ""

        ' Section names match exactly and case-sensitively; part runs from the header line up to
        ' and including the CRLF before the next header, so lines(0) is the header and keys start
        ' at index 1.
        p = InStr(tmp, vbCrLf & "[" & section & "]")
        If p > 0 Then
            part = Mid(tmp, p + 2)
            p = InStr(part, vbCrLf & "[")
            If p > 0 Then part = Left(part, p + 1)

        Else
            ReadINI = defval : Exit Function
        End If

        If name > "" Then
            lines = Split(part, vbCrLf)
            If lines.Length > 0 Then
                For i = 1 To lines.Length - 1
                    ' A key matches case-insensitively only at the start of a line with "=" right
                    ' after it, so "port=1" matches name "port" but "port = 1" and "myport=1" do
                    ' not; the first match wins.
                    If InStr(LCase(lines(i)), LCase(name) & "=") = 1 Then
                        ' Everything after the first "=" is the value, with the \n, \r and \\
                        ' escapes written by WriteINI undone; \\ is held aside first, so "\\n"
                        ' gives back a backslash and an n.
                        ReadINI = Replace(Replace(Replace(Replace(Mid(lines(i), InStr(lines(i), "=") + 1), "\\", Chr(0)), "\n", vbLf), "\r", vbCr), Chr(0), "\")
                        Exit Function
                    End If
                Next i
            End If
            ReadINI = defval : Exit Function

        Else
            ' An empty name returns the whole section body after the header line, raw and without
            ' unescaping.
            part = Mid(part, InStr(part, vbCrLf) + 2)
            ReadINI = part
        End If

    End Function


    ''' <summary>
    ''' Splits the file into the text before the section, the section itself, and everything after
    ''' it. A key is replaced in place or appended, with backslash, CR and LF escaped so ReadINI can
    ''' undo them; an empty name replaces the whole body with value as is. A missing file starts a
    ''' new one holding just this section.
    ''' </summary>
    Public Sub WriteINI(ByVal filename As String, ByVal section As String, ByVal name As String, ByVal value As String)

        Dim content As String
        Dim part, last As String
        Dim p As Integer
        Dim i As Integer
        Dim found As Boolean
        Dim first As String
        Dim lines As String()

        content = vbCrLf & GetFile(filename)
        first = ""
        part = ""
        last = ""

        p = InStr(content, vbCrLf & "[" & section & "]")

        If p > 0 Then
            first = Left(content, p + 1)
            part = Mid(content, p + 2)
            p = InStr(part, vbCrLf & "[")

            If p > 0 Then
                last = Mid(part, p + 2)
                part = Left(part, p + 1)
            End If

        Else
            first = content
            part = "[" & section & "]" & vbCrLf
        End If

        If name > "" Then
            lines = Split(part, vbCrLf)
            found = False
            value = Replace(value, "\", "\\")
            value = Replace(value, vbCr, "\r")
            value = Replace(value, vbLf, "\n")
            If lines.Length > 0 Then
                For i = 1 To lines.Length - 1
                    If InStr(LCase(lines(i)), LCase(name) & "=") = 1 Then
                        lines(i) = name & "=" & value
                        found = True
                        Exit For
                    End If
                Next i
            End If
            If Not found Then
                ReDim Preserve lines(lines.Length)
                lines(lines.Length - 1) = name & "=" & value
            End If
            part = Join(lines, vbCrLf)
        Else
            part = "[" & section & "]" & vbCrLf & value
        End If

        ' Stray CR and LF at each join are trimmed so the pieces are separated by one CRLF and the
        ' file ends with exactly one.
        content = TrimCRLF(TrimCRLF(first, 3) & vbCrLf & TrimCRLF(part, 3) & vbCrLf & TrimCRLF(last, 3), 3) & vbCrLf
        PutFile(filename, content)
        ' The next ReadINI reads the file as written.
        iniName = ""

    End Sub

    ''' <summary>
    ''' A missing file reads as empty text.
    ''' </summary>
    Public Function GetFile(ByVal filename As String) As String
        GetFile = ""
        If File.Exists(filename) Then
            GetFile = isoLatin1.GetString(IO.File.ReadAllBytes(filename))
        End If
    End Function

    ''' <summary>
    ''' Replaces the whole file, creating it if needed.
    ''' </summary>
    Public Sub PutFile(ByVal filename As String, ByVal content As String)
        IO.File.WriteAllBytes(filename, isoLatin1.GetBytes(content))
    End Sub

    ''' <summary>
    ''' Mode 1 strips leading CR and LF, 2 trailing, 3 both; any other mode returns s unchanged.
    ''' Spaces are never removed.
    ''' </summary>
    Public Function TrimCRLF(ByVal s As String, ByVal mode As Integer) As String

        Dim ch As String

        If mode = 1 Or mode = 3 Then
            ch = Left(s, 1)
            Do While ch = vbCr Or ch = vbLf
                s = Mid(s, 2)
                ch = Left(s, 1)
            Loop
        End If

        If mode = 2 Or mode = 3 Then
            ch = Right(s, 1)
            Do While ch = vbCr Or ch = vbLf
                s = Left(s, s.Length - 1)
                ch = Right(s, 1)
            Loop
        End If

        Return s
    End Function

    ''' <summary>
    ''' Stores "left,top,width,height,state" under a key named after the form plus "-subid"; a
    ''' minimized form writes nothing, so the last normal placement is kept.
    ''' </summary>
    Public Sub SaveWindow(ByRef f As Form, Optional ByVal subid As String = "")

        Dim R As RegistryKey
        Dim wvals As String
        Dim p As String

        If SettingsKeyRoot <> "" Then
            If subid > "" Then subid = "-" & subid
            If f.WindowState <> FormWindowState.Minimized Then
                ' Mid skips the hive name and its backslash, e.g. "HKEY_CURRENT_USER\Software\X"
                ' becomes "Software\X".
                R = Registry.CurrentUser.CreateSubKey(Mid(SettingsKeyRoot, Len(Registry.CurrentUser.Name) + 2) & "\" & f.Name & subid)
                wvals = f.Left & "," & f.Top & "," & f.Width & "," & f.Height & "," & f.WindowState
                R.SetValue("window", wvals)

                For Each c As Control In f.Controls
                    p = LCase(c.GetType.Name)
                Next c

                R.Close()
            End If
        End If

    End Sub

    Public Sub RestoreWindow(ByRef f As Form, Optional ByVal subid As String = "")

        If SettingsKeyRoot = "" Then Exit Sub

        If subid > "" Then subid = "-" & subid

        Dim R As RegistryKey
        Dim wvals As String
        Dim part As String()
        Dim scrW As Integer
        Dim scrH As Integer

        ' SettingsKeyRoot starts with the hive's name, which the path below the hive leaves out.
        R = Registry.CurrentUser.CreateSubKey(Mid(SettingsKeyRoot, Len(Registry.CurrentUser.Name) + 2) & "\" & f.Name & subid)
        wvals = R.GetValue("window")
        ' The default's state field is 1, Minimized, which the steps below never apply, so the
        ' form then keeps its current state.
        If wvals = "" Then wvals = "100,100,640,480,1"

        scrW = Screen.GetWorkingArea(f).Width
        scrH = Screen.GetWorkingArea(f).Height

        ' Size is capped to the working area, negative positions move to 0, and a form whose
        ' centre falls off the right or bottom is pulled back so that edge meets the area's edge;
        ' e.g. width 1280, left 1000, form width 640 gives left 640. A short stored value throws
        ' here and leaves the fields set so far.
        Try
            f.SuspendLayout()
            part = Split(wvals, ",")
            f.Left = Val(part(0))
            f.Top = Val(part(1))
            f.Width = Val(part(2))
            f.Height = Val(part(3))
            If Val(part(4)) <> FormWindowState.Minimized Then f.WindowState = Val(part(4))
            If f.WindowState = FormWindowState.Minimized Then f.WindowState = FormWindowState.Normal
            f.Width = Math.Min(f.Width, scrW)
            f.Height = Math.Min(f.Height, scrH)
            If f.Left < 0 Then f.Left = 0
            If f.Top < 0 Then f.Top = 0
            If (f.Left + f.Width / 2) > scrW Then f.Left = (scrW - f.Width)
            If (f.Top + f.Height / 2) > scrH Then f.Top = (scrH - f.Height)
            f.ResumeLayout()
        Catch ex As Exception

        End Try

        R.Close()

        f.Icon = My.Resources.unform
        LoadCaptions(f, f.Name)

    End Sub

    ''' <summary>
    ''' Sets each named control's text from the message keyed by its name in the FormName section,
    ''' recursing through child controls; tool-strip items also get a tooltip from name_tip, and
    ''' grid columns get header text.
    ''' </summary>
    Public Sub LoadCaptions(ByRef Container As Control, ByVal FormName As String)

        Dim MF As String
        Dim c As String
        Dim tip As String

        MF = MsgsFile

        c = ""
        tip = ""

        If Container.Name > "" Then
            c = GetMsg(FormName, Container.Name)
            If c > "" Then Container.Text = c
            tip = GetMsg(FormName, Container.Name & "_tip", "")
            If tip > "" Then
                Select Case TypeName(Container).ToLower
                    Case "toolstripbutton"
                        Dim tb As New ToolStripButton
                        tb.ToolTipText = tip
                End Select
            End If
        End If

        For Each o As Control In Container.Controls

            LoadCaptions(o, FormName)

        Next o

        ' Matched by exact class name, so a control class derived from ToolStrip under another
        ' name is not handled here.
        Select Case TypeName(Container).ToLower
            Case "toolstrip", "menustrip", "statusstrip", "contextmenustrip"
                Dim ts As ToolStrip = CType(Container, ToolStrip)
                For Each o As ToolStripItem In ts.Items
                    If o.Name > "" Then
                        c = GetMsg(FormName, o.Name)
                        tip = GetMsg(FormName, o.Name & "_tip")
                        If c > "" Then o.Text = c
                        If tip > "" Then o.ToolTipText = tip
                    End If
                Next o

            Case "datagridview"
                Dim dgv As DataGridView = CType(Container, DataGridView)
                For Each dcol As DataGridViewColumn In dgv.Columns
                    If dcol.Name > "" Then dcol.HeaderText = GetMsg(FormName, dcol.Name)
                Next

        End Select

    End Sub

    ''' <summary>
    ''' An empty section maps to "Defaults"; nothing is written when SettingsKeyRoot is empty.
    ''' </summary>
    Public Sub PutSetting(ByVal section As String, ByVal name As String, ByVal value As String)

        If SettingsKeyRoot = "" Then Exit Sub

        If section = "" Then section = "Defaults"
        Registry.SetValue(SettingsKeyRoot & "\" & section, name, value)

    End Sub

    Public Function GetSetting(ByVal section As String, ByVal name As String, Optional ByVal defval As String = "") As String

        If SettingsKeyRoot = "" Then Return defval

        If section = "" Then section = "Defaults"
        ' Registry.GetValue gives Nothing when the key is absent and defval when only the value
        ' is, so both cases end as defval.
        Dim value As Object = Registry.GetValue(SettingsKeyRoot & "\" & section, name, defval)
        If value Is Nothing Then value = defval
        Return value.ToString

    End Function

    Public Sub ReadSettings()
        With My.Settings
        End With
    End Sub

    Public Sub WriteSettings()
        With My.Settings
        End With
    End Sub

    ''' <summary>
    ''' No pid file or an unreadable one means not running; this process's own id means the worker
    ''' is busy. Otherwise the process must exist and be the server executable; any lookup failure,
    ''' such as an exited process, gives False.
    ''' </summary>
    Public Function IsServerRunning() As Boolean

        Dim PID As Integer = ServerPID()
        Dim p As Process

        If PID = 0 Then
            Return False
        End If
        If PID = GetCurrentProcess.Id Then ' if ourself, check if server is running
            Return ListenerThread.IsBusy
        End If

        Try
            p = GetProcessById(PID)
            If p.MainModule.ModuleName = "uf90ss.exe" Then Return True
            ' Under Mono the main module is the runtime, so the command line names the program.
            If GetFile("/proc/" & PID & "/cmdline").Contains("uf90ss.exe") Then Return True
        Catch ex As Exception
        End Try

        Return False

    End Function

    Public Sub StartServer()

        With ListenerThread
            ' Calling it while the worker already runs does nothing.
            If Not .IsBusy Then .RunWorkerAsync()
        End With

    End Sub

    ''' <summary>
    ''' In this process it cancels the worker, waits 200 ms and closes and removes connections from
    ''' the front until the list is empty, returning without waiting for the worker to end. Another
    ''' process is asked to close its main window and killed if it has not exited after ten 200 ms
    ''' checks.
    ''' </summary>
    Public Sub StopServer()

        If ListenerThread.IsBusy Then       ' we're running in thread fashion
            LogMsg(GetMsg("Main", "logstopping"))
            ListenerThread.CancelAsync()
            Threading.Thread.Sleep(200)
            Do While Connections.Count > 0
                Try
                    Connections.Item(0).Sock.Close()
                    Connections.Remove(Connections.Item(0))
                Catch ex As Exception
                End Try
            Loop

            Exit Sub
        End If

        If Not IsServerRunning() Then
            Exit Sub
        End If

        Dim PID As Integer = ServerPID()
        Dim p As Process
        p = GetProcessById(PID)
        Dim ct As Integer = 0

        LogMsg("request process " & PID.ToString & " to stop")
        p.CloseMainWindow()
        Do Until p.HasExited Or ct >= 10
            System.Threading.Thread.Sleep(200)
            ct = ct + 1
        Loop

        If Not p.HasExited Then
            LogMsg("Killing process " & PID.ToString)
            p.Kill()
        End If

    End Sub

    Public Sub UninstallService()

        Dim cmd As String

        ' The server is stopped first, then the service wrapper is run hidden with /Remove and the
        ' service name, waiting until it finishes.
        If IsServerRunning() Then StopServer()
        ' *** for server
        cmd = Chr(34) & HomeFolder & "\uf90ss_svc.exe" & Chr(34)
        cmd = cmd & " /Remove"
        cmd = cmd & " " & Chr(34) & "UnForm 9.0 Support Server" & Chr(34)
        Shell(cmd, AppWinStyle.Hide, True)

    End Sub

    ''' <summary>
    ''' Registers this executable with the service wrapper for automatic start with the -start
    ''' argument, redirecting the wrapper's output to a temporary file; that output is shown if
    ''' there is any, otherwise the success message. The server is then started in this process
    ''' either way.
    ''' </summary>
    Public Sub InstallService()

        Dim s As String
        Dim cmd As String
        Dim errfile As String
        Dim msg As String

        If IsServerRunning() Then StopServer()

        s = Environ("COMSPEC")
        ' Without COMSPEC the command interpreter is found by its plain name.
        If s = "" Then s = "cmd.exe"

        cmd = Chr(34) & HomeFolder & "\uf90ss_svc.exe" & Chr(34)
        cmd = cmd & " /Install /Startup:A /Timeout:10000 /Interact:0"
        cmd = cmd & " /AbsName:" & Chr(34) & "UnForm 9.0 Support Server" & Chr(34)
        cmd = cmd & " /Description:" & Chr(34) & "Provides services to an UnForm server running on the network" & Chr(34)
        cmd = cmd & " /Directory:" & Chr(34) & HomeFolder & Chr(34)
        cmd = cmd & " /Arguments:" & Chr(34) & "-start" & Chr(34)
        cmd = cmd & " " & Chr(34) & HomeFolder & "\uf90ss.exe" & Chr(34)

        errfile = TempFolder & "\" & System.Guid.NewGuid().ToString() & ".err"
        cmd = cmd & " >" & Chr(34) & errfile & Chr(34)
        ' The whole command gets one more pair of quotes, since cmd.exe /c strips the outer pair
        ' when a line holds more than two quotes.
        Shell(s & " /c " & Chr(34) & cmd & Chr(34), AppWinStyle.Hide, True)

        msg = GetFile(errfile)
        If File.Exists(errfile) Then File.Delete(errfile)
        If msg = "" Then
            MsgBox(GetMsg("FormMain", "msgInstall").Replace("@name", "UnForm 9.0 Support Server"), , MessageTitle)
        Else
            MsgBox(msg, , MessageTitle)
        End If

        StartServer()

    End Sub

    Public Function IsService()

        ' A missing key gives Nothing, and Nothing > "" is False in VB, so only a present,
        ' non-empty DisplayName yields True.
        If (Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\AppToService_UnForm 9.0 Support Server", "DisplayName", "") > "") Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' A missing, empty or non-numeric pid file gives 0; surrounding whitespace such as a trailing
    ''' newline is accepted by Int32.Parse.
    ''' </summary>
    Public Function ServerPID() As Integer

        Dim pidText As String

        pidText = GetFile(PidFile)
        Try
            Return Int32.Parse(pidText)
        Catch ex As Exception
        End Try

        Return 0

    End Function

    Public Function DateToJul(ByVal dt As Date) As Long

        ' ToFileTime counts 100 ns ticks since 1601 in UTC; dividing by 864,000,000,000 gives
        ' days, which CInt rounds before the constant is added.
        Return (2305813 + CInt(dt.ToFileTime / (10000.0 * 1000 * 86400)))

    End Function

    ''' <summary>
    ''' Each line is prefixed with the local date and time and ended with CRLF. The append is
    ''' retried every 10 ms until it succeeds, so callers block while the file is held elsewhere.
    ''' </summary>
    Public Sub LogMsg(ByVal msg As String)

        msg = FormatDateTime(Now, DateFormat.GeneralDate) & " " & msg
        Dim buf() As Byte = {}
        buf = isoLatin1.GetBytes(msg.ToCharArray)
        Dim flog As Integer = FreeFile()

        Do
            Try
                ' FileShare.Read lets the log be viewed while it is being written.
                ' Using closes the file also when a write fails, before the next try.
                Using log As FileStream = File.Open(LogFile, FileMode.Append, FileAccess.Write, FileShare.Read)
                    log.Write(buf, 0, buf.Length)
                    log.WriteByte(13)
                    log.WriteByte(10)
                End Using
                Exit Do
            Catch ex As Exception
                Threading.Thread.Sleep(10)
            End Try
        Loop

    End Sub

    ''' <summary>
    ''' Packs val as four bytes, most significant first; e.g. 258 gives 0, 0, 1, 2.
    ''' </summary>
    Public Function Bin4(ByVal val As UInt32) As Byte()

        Dim b(3) As Byte
        Dim w As Integer = 0

        b(0) = Math.Floor(val / 16777216) : w = val Mod 16777216
        b(1) = Math.Floor(w / 65536) : w = w Mod 65536
        b(2) = Math.Floor(w / 256)
        b(3) = w Mod 256

        Return b

    End Function

    Public Function Dec4(ByVal b() As Byte) As UInt32

        If b.Length < 4 Then Return 0
        ' The first two products are done in Double because Byte times Integer is Integer, and 255
        ' * 16777216 overflows it; fewer than four bytes give 0, and extra bytes are ignored.
        Return (b(0) * 16777216.0) + (b(1) * 65536.0) + (b(2) * 256) + b(3)

    End Function

    Public Function Dec3(ByVal b() As Byte) As UInt32

        If b.Length < 3 Then Return 0
        ' Big-endian like Dec4; the largest result, 16777215, fits Integer without help.
        Return (b(0) * 65536) + (b(1) * 256) + b(2)

    End Function

    Public Function Dec2(ByVal b() As Byte) As UInt32

        If b.Length < 2 Then Return 0
        Return (b(0) * 256) + b(1)

    End Function


    Private Sub OnApplicationExit(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

End Module
