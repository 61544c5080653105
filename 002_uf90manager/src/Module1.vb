Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Text
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.Threading
Imports System.Reflection
Imports System.Net
Imports System.Diagnostics
Imports System.IO
Imports System.Web


Module Module1
    ''' <summary>
    ''' Allocates a 1024-character buffer, lets GetShortPathNameW fill it and returns its text.
    ''' Callers create the file first, because the API only resolves paths that exist. The short
    ''' form has no spaces, so the path can go unquoted into the command lines built below.
    ''' </summary>
    Public Function GetShortPathname(ByVal longname As String) As String
        Dim shortname As StringBuilder = New StringBuilder(1024)
        shortname.Length = 1024
        APIGetShortPathName(longname, shortname, shortname.Length)
        Return shortname.ToString()
    End Function
    ''' <summary>
    ''' The empty body is never run: DllImport binds the call to the Unicode entry point in
    ''' kernel32. The return value, the length written, is ignored by GetShortPathname.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("kernel32.dll", EntryPoint:="GetShortPathNameW", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True)> _
    Public Function APIGetShortPathName(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef _
    longPath As String, _
    <MarshalAs(UnmanagedType.LPTStr)> _
    shortPath As StringBuilder, _
    <MarshalAs(UnmanagedType.U4)> _
    bufferSize As Integer) As Integer

    End Function
    '========================================================================================
    ' iso-latin-1 char encoding to deal with Windows-1252 codepage
    '========================================================================================
    Public isoLatin1 As Encoding = Encoding.GetEncoding(1252)


    ''' <summary>
    ''' Wraps paths and arguments in the command lines below, so parts that contain spaces stay one
    ''' argument each.
    ''' </summary>
    Public Const QUOTE As Char = """"c

    ''' <summary>
    ''' Set in Main from whether licacc.txt exists in HomeFolder, not from the file's contents.
    ''' </summary>
    Public LicenseAccepted As Boolean

    Public LicenseAccFile As String

    Public WebStream As Stream

    ''' <summary>
    ''' Filled by GetSystemID as "UF" followed by seven digits, e.g. a serial of 1234 becomes
    ''' UF0001234.
    ''' </summary>
    Public CurrentSSN As String 'serial no

    '========================================================================================
    ' Language settings
    '========================================================================================
    Public SettingsKeyRoot As String

    ''' <summary>
    ''' Main fixes this to "eng", so MsgsFile and EngMsgsFile name the same file and GetMsg's
    ''' fallback reads that file again.
    ''' </summary>
    Public Language As String
    Public MsgsFile As String
    Public EngMsgsFile As String
    Public MessageTitle As String
    Public QuestionTitle As String
    Public ErrorTitle As String
    Public HelpFile As String

    Public MyProcessID As Integer
    ''' <summary>
    ''' Set by the -debug or /debug switch; when on, the license routines show their intermediate
    ''' values in message boxes.
    ''' </summary>
    Public debugmode As Boolean = False

    ''' <summary>
    ''' Handles one command-line switch and exits, or opens the main form. Stop switches are checked
    ''' before start, restart, install and uninstall, so a line holding both -stop and -start only
    ''' stops.
    ''' </summary>
    Sub Main()
        Initialize()
        CopySdsFiles()

        LicenseAccFile = HomeFolder & "\licacc.txt"

        LicenseAccepted = File.Exists(LicenseAccFile)


        ' Holds the full key name, including the hive name. PutSetting and GetSetting pass it as
        ' is, while SaveWindow and RestoreWindow strip the hive part.
        SettingsKeyRoot = DirName(Application.UserAppDataRegistry.Name)

        Language = "eng"

        MsgsFile = UserDataPath & "\msgs." & Language & ".ini"
        EngMsgsFile = UserDataPath & "\msgs.eng.ini"
        LocalINI = UserDataPath & "\config.ini"


        ' Both message files are overwritten from the embedded English resource on every launch,
        ' so edits made to them on disk last only until the next start.
        PutFile(MsgsFile, My.Resources.msgs_eng)
        PutFile(EngMsgsFile, My.Resources.msgs_eng)

        ' These titles become the captions of the message boxes shown across the module; they can
        ' only be read after the files above are written.
        MessageTitle = GetMsg("Main", "MessageTitle")
        QuestionTitle = GetMsg("Main", "QuestionTitle")
        ErrorTitle = GetMsg("Main", "ErrorTitle")
        HelpFile = HomeFolder & "\uf90_win.chm"

        ReadSettings()

        My.User.InitializeWithWindowsUser()

        If ArgExists("debug") Then
            debugmode = True
        End If

        ' Or evaluates both calls. Stopping the server comes before killing the other copies of
        ' this program.
        If ArgExists("stop") Or ArgExists("stopall") Then
            If ArgExists("stopall") Then
                StopServerAll()
            Else
                StopServer()
            End If
            'kill the other running instances of this program
            Dim P As Process
            ' Matches every process with this executable's name and skips only the current one.
            ' Kill failures, such as a process that already exited or access being denied, are
            ' ignored.
            For Each P In Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName)
                If P.Id <> Process.GetCurrentProcess.Id Then
                    Try
                        P.Kill()
                    Catch ex As Exception
                    End Try
                End If
            Next P

            ' Application.Run has not been called yet, so Main simply returns and the process
            ' ends.
            Application.Exit()

        ElseIf ArgExists("start") Then
            StartServer()
            Application.Exit()
        ElseIf ArgExists("restart") Then
            ' In non-service mode StopServer sleeps three seconds before returning, which gives
            ' the old server time to exit before the new one starts.
            StopServer()
            StartServer()
            Application.Exit()
        ElseIf ArgExists("install") Then
            ' A missing -login or -password value comes back as "", and InstallService then adds
            ' no account arguments.
            InstallService(ArgValue("login"), ArgValue("password"))
            Application.Exit()
        ElseIf ArgExists("uninstall") Then
            UninstallService()
            Application.Exit()
        Else
            ' No recognized switch: the main form runs the message loop until it closes.
            Application.Run(FormMain)

        End If

    End Sub

    '========================================================================================
    ' Command line functions
    '========================================================================================
    Function ArgExists(ByVal argname As String) As Boolean
        'accepts arguments that start with a "-" or a "/", but the argument name cannot contain these characters
        'so: -argname or /argname (it doesn't matter we use a "-" or "/" to find the argument name)
        If InStr("-/", Left(argname, 1)) > 0 Then argname = Mid(argname, 2)
        ' Matching is case-insensitive and compares the whole argument, so "-Debug" matches
        ' "debug" but "-debug=1" does not.
        argname = LCase(argname)
        For Each S As String In My.Application.CommandLineArgs
            If LCase(S) = "-" & argname Then
                Return True
            ElseIf LCase(S) = "/" & argname Then
                Return True
            End If
        Next
        Return False
    End Function
    Function ArgValue(ByVal argname As String) As String
        'accepts arguments that start with a "-" or a "/", but the argument name cannot contain these characters
        'so: -argname or /argname (it doesn't matter we use a "-" or "/" to find the argument name)
        If My.Application.CommandLineArgs.Count < 2 Then
            ' A name-value pair needs at least two arguments.
            Return ""
        End If
        If InStr("-/", Left(argname, 1)) > 0 Then argname = Mid(argname, 2)
        argname = LCase(argname)
        ' The loop stops at the next-to-last argument, so reading I + 1 stays in range. A matching
        ' name given as the last argument yields "". The first match wins, and the value is taken
        ' even if it starts with "-".
        For I As Integer = 0 To My.Application.CommandLineArgs.Count - 2
            Dim S As String
            S = My.Application.CommandLineArgs(I)
            If LCase(S) = "-" & argname Or LCase(S) = "/" & argname Then
                Return My.Application.CommandLineArgs(I + 1)
            End If
        Next
        Return ""
    End Function

    '========================================================================================
    ' gets the next element from a list of delimited strings
    '========================================================================================
    Sub NextElement(ByRef Text As String, ByRef itemname As String, ByVal dlm As String, Optional ByVal WithQuotes As Boolean = False)

        ' Consumes Text from the front up to the first unquoted delimiter. It returns the token in
        ' itemname and leaves the rest in Text for the next call. Example: with dlm "" and Text a
        ' "b c" d, the first call gives a. The second call gives b c, without quotes unless
        ' WithQuotes is set, because the space between the quotes is kept. Text is then d.
        Dim ch As String
        Dim InQuotes As Boolean
        Dim InBraces As Boolean

        itemname = ""
        InQuotes = False
        InBraces = False

        ' The two-character sequences \t and \n in the text become a real tab and CR/LF before
        ' scanning. With an empty delimiter, the tabs are then turned into spaces.
        Text = Replace(Text, "\t", vbTab)
        Text = Replace(Text, "\n", vbCrLf)


        ' An empty delimiter means whitespace-separated. Tabs become spaces, runs of spaces shrink
        ' to one and the ends are trimmed, so empty tokens never appear between words.
        If dlm = "" Then
            Text = Replace(Text, vbTab, " ")
            Do Until InStr(Text, "  ") = 0
                Text = Replace(Text, "  ", " ")
            Loop
            Text = Trim(Text)
            dlm = " "
        End If

        ' Braces count only when the text starts with "{". Delimiters and quotes inside are kept
        ' literally until "}", and the braces stay in the item.
        If Left(Text, 1) = "{" Then InBraces = True

        ' Characters are compared one at a time, so a delimiter longer than one character never
        ' matches and the whole text becomes one item. Empty Text gives an empty item.
        Do
            ch = Left(Text, 1)
            Text = Mid(Text, 2)
            Select Case ch
                ' A delimiter that ends an item is consumed, so Text starts just after it.
                Case dlm
                    If InQuotes Or InBraces Then
                        itemname &= ch
                    Else
                        Exit Do
                    End If
                Case QUOTE
                    If Not InBraces Then
                        InQuotes = Not InQuotes
                    End If
                    If WithQuotes Then
                        itemname &= ch
                    End If
                Case "}"
                    If InBraces Then
                        InBraces = False
                    End If
                    itemname &= ch
                Case Else
                    itemname &= ch
            End Select

        Loop Until Text = ""

        itemname = Trim(itemname)


    End Sub

    '========================================================================================
    ' Language functions
    '========================================================================================
    Function GetMsg(ByVal section As String, ByVal name As String, Optional ByVal defval As String = "") As String
        'loads a message from ini file
        Dim Msg As String
        ' Lookup order: the current language file, then the English file, then defval. An empty
        ' value in a file counts as missing, so it falls through to the next source.
        Msg = ReadINI(MsgsFile, section, name)
        If Msg = "" Then
            Msg = ReadINI(EngMsgsFile, section, name)
        End If
        If Msg = "" Then Msg = defval
        GetMsg = Msg

    End Function

    ''' <summary>
    ''' A one-file cache of the last INI text read. ReadINI reuses it when the same file name is
    ''' asked for again, and WriteINI clears it after writing.
    ''' </summary>
    Private LastReadFileName As String
    Private LastReadBuf As String

    ''' <summary>
    ''' With a name, returns that key's unescaped value from the section. With an empty name,
    ''' returns the section's whole body. Returns defval when the section or key is not found.
    ''' </summary>
    Function ReadINI(ByVal filename As String, ByVal section As String, ByVal name As String, Optional ByVal defval As String = "") As String
        Dim AllText As String = ""
        Dim SectionText As String
        Dim NewPos As Integer
        Dim lines() As String
        Dim line As Integer

        ' For the same file name the cached text is used, so changes made to the file other than
        ' by WriteINI are not seen until another file is read in between.
        If File.Exists(filename) Then
            If LastReadFileName <> filename Then
                ' The leading CR/LF lets a section header on the file's first line match the same
                ' CR/LF-plus-bracket pattern as headers further down.
                AllText = vbCrLf & GetFile(filename)
            Else
                AllText = LastReadBuf
            End If
            LastReadFileName = filename
            LastReadBuf = AllText
        Else
            AllText = vbCrLf & filename
            ' A missing file also empties the cache.
            LastReadFileName = ""
            LastReadBuf = ""
        End If

        SectionText = ""
        ' Section names match exactly and case-sensitively, and the header must start a line:
        ' [Main] does not match [main] or " [Main]".
        NewPos = InStr(AllText, vbCrLf & "[" & section & "]")
        If NewPos > 0 Then
            ' Adding 2 skips the CR/LF, so SectionText starts at its header. The cut below keeps
            ' the CR/LF that ends the section's last line.
            SectionText = Mid(AllText, NewPos + 2)
            NewPos = InStr(SectionText, vbCrLf & "[")
            If NewPos > 0 Then
                SectionText = Left(SectionText, NewPos + 1)
            End If
        Else
            ReadINI = defval
            Exit Function
        End If

        ' Element 0 is the header line, so the scan starts at 1. A key matches case-insensitively
        ' only when "name=" starts the line, so "name = x" is not found. The first match wins, and
        ' the value is everything after the first "=", untrimmed.
        If name > "" Then
            lines = Split(SectionText, vbCrLf)
            If lines.Length > 0 Then
                For line = 1 To lines.Length - 1
                    If InStr(LCase(lines(line)), LCase(name) & "=") = 1 Then
                        ' \\ is held aside while \n and \r are undone, so "\\n" gives back a backslash and an n
                        ReadINI = Replace(Replace(Replace(Replace(Mid(lines(line), InStr(lines(line), "=") + 1), "\\", Chr(0)), "\n", vbLf), "\r", vbCr), Chr(0), "\")
                        Exit Function
                    End If
                Next
            End If
            ReadINI = defval
        Else
            ' With no name, everything after the header line is returned, including the trailing
            ' line break.
            SectionText = Mid(SectionText, InStr(SectionText, vbCrLf) + 2)
            ReadINI = SectionText
        End If

    End Function

    ''' <summary>
    ''' Splits the file into the text before, inside and after the target section. It replaces or
    ''' appends the key, then rejoins and rewrites the whole file. A missing section is added at the
    ''' end.
    ''' </summary>
    Sub WriteINI(ByVal filename As String, ByVal section As String, ByVal name As String, ByVal value As String)
        Dim AllText As String
        Dim BeforeText As String
        Dim SectionText As String
        Dim AfterText As String
        Dim NewPos As Integer
        Dim lines() As String
        Dim line As Integer
        Dim found As Boolean

        ' Reads from disk rather than from ReadINI's cache; a missing file gives "" and is created
        ' by the write.
        AllText = vbCrLf & GetFile(filename)

        BeforeText = ""
        SectionText = ""
        AfterText = ""
        NewPos = InStr(AllText, vbCrLf & "[" & section & "]")
        If NewPos > 0 Then
            ' BeforeText keeps everything up to and including the CR/LF in front of the header.
            BeforeText = Left(AllText, NewPos + 1)
            SectionText = Mid(AllText, NewPos + 2)
            NewPos = InStr(SectionText, vbCrLf & "[")
            If NewPos > 0 Then
                AfterText = Mid(SectionText, NewPos + 2)
                SectionText = Left(SectionText, NewPos + 1)
            End If
        Else
            BeforeText = AllText
            ' A new section gets a header here and lands after all the existing text.
            SectionText = "[" & section & "]" & vbCrLf
        End If

        If name > "" Then
            lines = Split(SectionText, vbCrLf)
            found = False
            ' Backslashes are doubled first, so the backslashes added next for CR and LF are not
            ' doubled. ReadINI undoes this in reverse. Example: C:\a followed by a line feed is
            ' stored as C:\\a\n.
            value = Replace(value, "\", "\\")
            value = Replace(value, vbCr, "\r")
            value = Replace(value, vbLf, "\n")
            If lines.Length > 0 Then
                For line = 1 To lines.Length - 1
                    If InStr(LCase(lines(line)), LCase(name) & "=") = 1 Then
                        ' The key is written with the caller's spelling, so an existing key's
                        ' letter case may change.
                        lines(line) = name & "=" & value
                        found = True
                        Exit For
                    End If
                Next
            End If
            If Not found Then
                ' An unknown key is appended as the section's last line.
                ReDim Preserve lines(lines.Length)
                lines(lines.Length - 1) = name & "=" & value
            End If
            SectionText = Join(lines, vbCrLf)
        Else
            ' An empty name replaces the whole section body with value, written as given without
            ' escaping.
            SectionText = "[" & section & "]" & vbCrLf & value
        End If

        ' Each part has its CR/LF stripped at both ends and the parts are joined with single CR/LF
        ' pairs. The file ends with exactly one CR/LF, and blank lines at the edges of the section
        ' are dropped.
        AllText = TrimCRLF(TrimCRLF(BeforeText, 3) _
                    & vbCrLf & TrimCRLF(SectionText, 3) _
                    & vbCrLf & TrimCRLF(AfterText, 3), 3) _
                    & vbCrLf

        PutFile(filename, AllText)
        ' the next ReadINI reads the file as written
        LastReadFileName = ""

    End Sub

    '========================================================================================
    ' File functions
    '========================================================================================

    Function GetFile(ByVal filename As String) As String

        ' Bytes are decoded as Windows-1252, one character per byte, so text read here and written
        ' with PutFile keeps its bytes. A missing file gives "".
        If File.Exists(filename) Then
            Return isoLatin1.GetString(File.ReadAllBytes(filename))
        Else
            Return ""
        End If

    End Function
    Sub PutFile(ByVal filename As String, ByVal content As String)
        ' Replaces the whole file. Characters outside code page 1252 are written as "?" by the
        ' encoder's default fallback.
        File.WriteAllBytes(filename, isoLatin1.GetBytes(content))

    End Sub

    ''' <summary>
    ''' Any mode other than 1, 2 or 3 returns s unchanged. The loops stop on an empty string,
    ''' because Left and Right then return "". Example: CR LF a b CR LF with mode 3 gives ab.
    ''' </summary>
    Function TrimCRLF(ByVal s As String, ByVal mode As Integer) As String
        'deletes CR/LF characters at end (mode=2) and begin(mode=1) and both(mode=3) of a string
        Dim ch As String
        If (mode = 1) Or (mode = 3) Then
            ch = Left(s, 1)
            Do Until Not (ch = vbCr Or ch = vbLf)
                s = Mid(s, 2)
                ch = Left(s, 1)
            Loop
        End If
        If (mode = 2) Or (mode = 3) Then
            ch = Right(s, 1)
            Do Until Not (ch = vbCr Or ch = vbLf)
                s = Left(s, s.Length - 1)
                ch = Right(s, 1)
            Loop
        End If
        Return s
    End Function

    ''' <summary>
    ''' Nothing is saved while the form is minimized, so the stored state is never a minimized one.
    ''' </summary>
    Sub SaveWindow(ByRef f As Form, Optional ByVal subid As String = "")
        '========================================================================================
        ' saves position, size, visibility of dialog to windows registry
        '========================================================================================

        Dim wSettings As String
        Dim R As RegistryKey

        If subid > "" Then
            subid = "-" & subid
        End If

        If f.WindowState <> FormWindowState.Minimized Then
            ' Cutting the hive name plus its backslash from SettingsKeyRoot gives the path below
            ' HKEY_CURRENT_USER. Each form, or each form plus "-subid", gets its own subkey.
            R = Registry.CurrentUser.CreateSubKey(Mid(SettingsKeyRoot, Len(Registry.CurrentUser.Name) + 2) & "\" & f.Name & subid)
            ' Stored as left,top,width,height,state, with the state as the enum's number;
            ' RestoreWindow reads the fields in this order.
            wSettings = f.Left & "," & f.Top & "," & f.Width & "," & f.Height & "," & f.WindowState
            R.SetValue("window", wSettings)
            For Each obj As Control In f.Controls
                Dim cn As String
                cn = LCase(obj.GetType().Name)

            Next
            R.Close()
        End If

    End Sub
    ''' <summary>
    ''' Reads the saved bounds, keeps the form within the screen's working area, then sets the icon
    ''' and the localized captions. The key is created if it does not exist.
    ''' </summary>
    Sub RestoreWindow(ByRef f As Form, Optional ByVal subid As String = "")
        '========================================================================================
        ' restore position, size, visibility of dialog from windows registry
        '========================================================================================

        Dim wSettings As String
        Dim R As RegistryKey

        Dim scw As Integer
        Dim sch As Integer

        If subid > "" Then
            subid = "-" & subid
        End If

        ' SettingsKeyRoot starts with the hive's name, which the path below the hive leaves out
        R = Registry.CurrentUser.CreateSubKey(Mid(SettingsKeyRoot, Len(Registry.CurrentUser.Name) + 2) & "\" & f.Name & subid)

        ' A missing value comes back as Nothing, which compares equal to "". The default's state
        ' field is 1, which is FormWindowState.Minimized, so the check below leaves the form's
        ' current state unchanged.
        wSettings = R.GetValue("window")
        If wSettings = "" Then wSettings = "100,100,640,480,1"

        scw = Screen.GetWorkingArea(f).Width
        sch = Screen.GetWorkingArea(f).Height

        ' A malformed value, for example one with fewer than five fields, raises an exception that
        ' is swallowed. Fields applied before the bad one keep their new values.
        Try
            f.SuspendLayout()
            Dim wSetarray() As String = Split(wSettings, ",")
            f.Left = Val(wSetarray(0))
            f.Top = Val(wSetarray(1))
            f.Width = Val(wSetarray(2))
            f.Height = Val(wSetarray(3))
            If Val(wSetarray(4)) <> FormWindowState.Minimized Then f.WindowState = Val(wSetarray(4))
            If f.WindowState = FormWindowState.Minimized Then
                f.WindowState = FormWindowState.Normal
            End If
            ' Size is capped at the working area. A form more than half off the right or bottom
            ' edge is moved back. Example: working width 1920, width 800, left 1600: 1600 + 400 >
            ' 1920, so left becomes 1120.
            f.Width = Math.Min(f.Width, scw)
            f.Height = Math.Min(f.Height, sch)
            If f.Left < 0 Then f.Left = 0
            If f.Top < 0 Then f.Top = 0
            If f.Left + (f.Width / 2) > scw Then f.Left = scw - f.Width
            If f.Top + (f.Height / 2) > sch Then f.Top = sch - f.Height
            f.ResumeLayout()
        Catch ex As Exception
        End Try
        R.Close()
        f.Icon = My.Resources.uf90
        ' Captions are applied on every restore, so a form that calls RestoreWindow needs no
        ' separate caption call.
        LoadCaptions(f, f.Name)

    End Sub
    '========================================================================================
    ' Control fcts
    '========================================================================================
    Sub LoadCaptions(ByRef Container As Control, ByVal FormName As String)
        ' Walks the control tree recursively. Each control's Name is looked up as a key in the
        ' section named after the form, and Name plus "_tip" gives its tooltip.
        Dim Caption As String
        Dim ToolTip As String
        Dim obj As Control

        Caption = ""
        ToolTip = ""
        If Container.Name > "" Then
            ' A control's text is replaced only when a message exists, so controls without entries
            ' keep their designer text.
            Caption = GetMsg(FormName, Container.Name)
            If Caption > "" Then Container.Text = Caption
            ToolTip = GetMsg(FormName, Container.Name + "_tip")
            If ToolTip > "" Then
                Dim Tn As String
                Tn = TypeName(Container).ToLower
                If Tn = "toolstripbutton" Then
                    Dim tb As New ToolStripButton
                    tb.ToolTipText = ToolTip
                End If

            End If
        End If

        ' Children are handled before the container's item collections; every level passes down
        ' the same FormName, so the whole form uses one section.
        For Each obj In Container.Controls
            LoadCaptions(obj, FormName)
        Next
        Select Case LCase(TypeName(Container))
            Case "toolstrip", "menustrip", "statusstrip", "contextmenustrip"
                Dim ts As ToolStrip = Container
                ' Only the strip's top-level items are visited; items in dropdowns below them keep
                ' their text.
                For Each tsi As ToolStripItem In ts.Items
                    If tsi.Name > "" Then
                        Caption = GetMsg(FormName, tsi.Name)
                        ToolTip = GetMsg(FormName, tsi.Name + "_tip")
                        If Caption > "" Then tsi.Text = Caption
                        If ToolTip > "" Then tsi.ToolTipText = ToolTip
                    End If
                Next
            Case "datagridview"
                Dim dgv As DataGridView = Container
                For Each col As DataGridViewColumn In dgv.Columns
                    If col.Name > "" Then
                        ' Unlike the other cases, the header is set even when no message exists,
                        ' so a column without an entry gets an empty header.
                        col.HeaderText = GetMsg(FormName, col.Name)
                    End If
                Next
            Case Else
        End Select
    End Sub
    '========================================================================================
    ' Registry access fcts
    '========================================================================================
    Sub PutSetting(ByVal section As String, ByVal name As String, ByVal value As String)
        ' An empty section goes to the "Defaults" subkey. Registry.SetValue takes the full key
        ' name including the hive and creates missing keys, and the value is stored as a string.
        If section = "" Then section = "Defaults"
        Registry.SetValue(SettingsKeyRoot & "\" & section, name, value)
    End Sub

    Function GetSetting(ByVal section As String, ByVal name As String, Optional ByVal defval As String = "") As String
        Dim ret As Object
        If section = "" Then section = "Defaults"
        ' GetValue returns Nothing when the key is missing and defval when only the value is
        ' missing; both cases end as defval.
        ret = Registry.GetValue(SettingsKeyRoot & "\" & section, name, defval)
        If ret Is Nothing Then
            ret = defval
        End If
        Return ret.ToString
    End Function


    Sub ReadSettings()
        Dim S = My.Settings
    End Sub

    Sub WriteSettings()
        Dim S = My.Settings
    End Sub

    '========================================================================================
    ' Activation functions
    '========================================================================================
    Function IsRuntimeExpired() As Boolean
        'returns True if expiration date <= today
        'if not, returns false
        Dim SNOutput As String
        Dim STDOutput As String
        Dim runlog As String
        Dim runlogline() As String
        Dim itm As String
        Dim pxpreg As String
        Dim today As String
        Dim expire As String

        Dim myDate As DateTime
        Dim dia As Integer

        ' The temp file is named after the process id. NeverActivated, GetSystemID,
        ' GetActivationKeysX and DoActivation use the same path, so these calls must not overlap,
        ' and each deletes the file when done.
        dia = Process.GetCurrentProcess().Id
        SNOutput = TempFolder & dia.ToString & ".tmp"
        pxpreg = RuntimeFolder & "\pxpreg.exe"


        ' Year-month-day strings sort like the dates they hold, so the plain string comparison at
        ' the end orders them correctly.
        today = Format(Now, "yyyy-MM-dd")

        ' The file must exist before its short name can be taken.
        File.Create(SNOutput).Close
        SNOutput = GetShortPathname(SNOutput)
        pxpreg = GetShortPathname(pxpreg)

        ' Standard input comes from NUL so the tool cannot wait for input, its output goes to the
        ' temp file, and Shell waits for it to finish.
        Shell(ComSpec & " /c " & pxpreg & " -v <NUL > " & SNOutput, AppWinStyle.Hide, True)
        runlogline = File.ReadAllLines(SNOutput)
        ' Without an "Exp: " line the far-future default applies, so the runtime counts as not
        ' expired.
        expire = "9999-12-31"
        For I As Integer = runlogline.GetLowerBound(0) To runlogline.GetUpperBound(0)
            If InStr(runlogline(I), "Exp: ") > 0 Then
                ' The ten characters after "Exp: " are read as yyyy-MM-dd. Year, month and day are
                ' then cut from fixed positions, and a non-numeric part makes CInt throw to the
                ' caller.
                itm = Mid(runlogline(I), InStr(runlogline(I), "Exp: ") + 5)
                itm = Mid(itm, 1, 10)
                expire = itm
                Exit For
            End If
        Next I

        myDate = New Date(CInt(Mid(expire, 1, 4)), CInt(Mid(expire, 6, 2)), CInt(Mid(expire, 9, 2)))
        ' The date is moved nine days earlier, e.g. day 20 of a month becomes day 11.
        myDate = myDate.AddDays(-9)
        expire = Format(myDate, "yyyy-MM-dd")
        If debugmode Then MsgBox("expire=" & expire)

        Try
            Kill(SNOutput)
        Catch ex As Exception
        End Try

        ' Expired only when the shifted date is strictly before today; a shifted date equal to
        ' today returns False.
        If expire < today Then
            Return True
        Else
            Return False
        End If

    End Function

    Function NeverActivated() As Boolean
        Dim SNOutput As String
        Dim runlogline() As String
        Dim itm As String
        Dim pxpreg As String
        Dim dia As Integer
        Dim b As Boolean

        ' Runs the same query as IsRuntimeExpired and returns True if any output line contains the
        ' phrase, in any letter case.
        dia = Process.GetCurrentProcess().Id
        SNOutput = TempFolder & dia.ToString & ".tmp"
        pxpreg = RuntimeFolder & "\pxpreg.exe"
        b = False

        File.Create(SNOutput).Close
        SNOutput = GetShortPathname(SNOutput)
        pxpreg = GetShortPathname(pxpreg)

        Shell(ComSpec & " /c " & pxpreg & " -v <NUL > " & SNOutput, AppWinStyle.Hide, True)

        runlogline = File.ReadAllLines(SNOutput)
        For I As Integer = runlogline.GetLowerBound(0) To runlogline.GetUpperBound(0)
            itm = LCase(runlogline(I))
            If InStr(itm, "no key information found") > 0 Then
                b = True
            End If
        Next I

        Try
            Kill(SNOutput)
        Catch ex As Exception
        End Try

        Return b

    End Function

    Public Sub GetSystemID(ByRef systemid As String, ByRef machineclass As String)

        Dim SNOutput As String
        Dim runlog As StreamReader
        Dim itm As String
        Dim pxpreg As String

        ' Leaves systemid and machineclass empty when the runtime is expired or the output file is
        ' missing. The file created here is deleted by the two calls below, and the output
        ' redirect later recreates it.
        SNOutput = TempFolder & Process.GetCurrentProcess.Id.ToString & ".tmp"
        pxpreg = RuntimeFolder & "\pxpreg.exe"

        File.Create(SNOutput).Close
        Dim SNOutputLow As String
        SNOutputLow = GetShortPathname(SNOutput)
        pxpreg = GetShortPathname(pxpreg)

        systemid = ""
        machineclass = ""

        If NeverActivated() Then
            ' A first registration is run before the expiry check; its output is discarded.
            Shell(ComSpec & " /c " & pxpreg & " -n UnForm -i -d <NUL >NUL", AppWinStyle.Hide, True)
            If debugmode Then MsgBox("never activated")
        End If


        ' When expired, a running server is stopped and no ID is read.
        If IsRuntimeExpired() Then
            If debugmode Then MsgBox("runtime expired")
            If IsServerRunning() Then
                StopServer()
            End If
        Else

            If debugmode Then MsgBox(ComSpec & " /c " & pxpreg & " -v >" & SNOutputLow)
            Shell(ComSpec & " /c " & pxpreg & " -v >" & SNOutputLow, AppWinStyle.Hide, True)

            If Not File.Exists(SNOutput) Then
                If debugmode Then MsgBox("failed to create " & SNOutput)
                Exit Sub
            End If

            runlog = My.Computer.FileSystem.OpenTextFileReader(SNOutput, System.Text.Encoding.ASCII)

            Dim line As String = ""

            Do
                line = runlog.ReadLine
                If line Is Nothing Then
                    Exit Do
                Else
                    If InStr(LCase(line), "system id:") > 0 Then
                        systemid = Trim(Mid(line, InStr(line, ":") + 1))
                    End If
                    If InStr(LCase(line), "class:") > 0 Then
                        ' The class is read as a number and padded to three digits, so "Class: 7"
                        ' gives 007.
                        machineclass = Format(Val(Trim(Mid(line, InStr(line, ":") + 1))), "000")
                    End If
                    Dim w As Integer
                    ' The spaces around "serial" keep the search from matching inside other words.
                    ' The number runs up to the first comma after it, so "serial 1234, ..." gives
                    ' UF0001234. A line without that comma makes Mid raise an exception.
                    w = InStr(LCase(line), " serial ")
                    If w > 0 Then
                        CurrentSSN = Trim(Mid(line, w + 8))
                        CurrentSSN = Mid(CurrentSSN, 1, InStr(CurrentSSN, ",") - 1)
                        CurrentSSN = "UF" & Format(Val(CurrentSSN), "0000000")
                    End If
                End If

            Loop

            runlog.Close()

            Kill(SNOutput)

            If debugmode Then MsgBox("current ssn=" & CurrentSSN & ", systemid=" & systemid & ", machineclass=" & machineclass)

        End If

    End Sub

    '========================================================================================
    ' calls to server programs
    '========================================================================================
    Sub RunProgram(ByVal program As String, ByVal args() As String, Optional ByVal wait As Boolean = False)
        'runs the program with the list of arguments
        If IsRuntimeExpired() Then
            ' The expiry check runs on every call, so each program start also runs the external
            ' query.
            MsgBox(GetMsg("License", "msgExpired"), MsgBoxStyle.OkOnly, ErrorTitle)
            Exit Sub
        End If

        ' Programs are looked up in HomeFolder\prog and passed to the runner together with its
        ' runtime.ini, each path in quotes.
        program = QUOTE & HomeFolder & "\prog\" & program & QUOTE
        Dim uf90drun As String = QUOTE & RuntimeFolder & "\uf90drun.exe" & QUOTE
        Dim uf90drun_ini As String = QUOTE & RuntimeFolder & "\runtime.ini" & QUOTE
        Dim cmd As String

        cmd = uf90drun & " " & uf90drun_ini & " " & program

        ' Arguments follow "-arg", each quoted with embedded quotes escaped by a backslash: {a b,
        ' x"y} becomes -arg "a b" "x\"y". An empty array adds nothing.
        If args.Length > 0 Then
            cmd = cmd & " -arg"
            For I As Integer = 0 To args.Length - 1
                cmd = cmd & " " & QUOTE & Replace(args(I), QUOTE, "\" & QUOTE) & QUOTE
            Next
        End If
        ' By default Shell returns at once; callers that read the program's output file pass wait
        ' = True.
        Shell(cmd, AppWinStyle.Hide, wait)

    End Sub

    Sub GetActivationKeys(ByVal sn As String, ByVal pin As String, ByVal temp As Boolean,
                      ByRef ak1 As String, ByRef ak2 As String, ByRef ak3 As String)
        'sn is serial number
        'pin is pin number
        Dim URL As String
        ' Builds a GET query: a demo key when sn is empty, otherwise the URL-encoded serial and
        ' pin with a temp or perm flag. Perm also sends the system id and class from GetSystemID,
        ' which can stop the server if the runtime is expired.
        Dim req As HttpWebRequest
        Dim snr As String = ""
        Dim jul As String = ""
        Dim errmsg As String

        URL = "http://licensing.example/lic/uf9.cgi?aa"

        Dim systemid As String = ""
        Dim machineclass As String = ""
        ak1 = ""
        ak2 = ""
        ak3 = ""
        errmsg = ""


        If sn = "" Then
            URL = URL & "&demokey=y"
        Else


            URL = URL & "&serial_no=" & System.Web.HttpUtility.UrlEncode(sn)
            URL = URL & "&pin=" & System.Web.HttpUtility.UrlEncode(pin)
            If temp Then
                URL = URL & "&temp=y"
            Else
                URL = URL & "&perm=y"
                GetSystemID(systemid, machineclass)
                URL = URL & "&system_id=" & System.Web.HttpUtility.UrlEncode(systemid)
                URL = URL & "&class=" & System.Web.HttpUtility.UrlEncode(machineclass)
            End If

        End If

        ' Create returns a WebRequest, assigned to the HttpWebRequest variable by implicit
        ' conversion.
        req = HttpWebRequest.Create(URL)

        Try
            Dim resp As HttpWebResponse = req.GetResponse()



            Dim reader As StreamReader
            reader = New StreamReader(resp.GetResponseStream, System.Text.Encoding.ASCII)
            Dim line As String
            line = ""
            ' Each response line is checked for every tag, case-insensitively and anywhere in the
            ' line, with the value taken after the first colon. Later matching lines overwrite
            ' earlier ones.
            Do Until reader.EndOfStream
                line = reader.ReadLine
                If InStr(LCase(line), "sn:") > 0 Then
                    snr = Trim(Mid(line, InStr(line, ":") + 1))
                End If
                If InStr(LCase(line), "ak1:") > 0 Then
                    ak1 = Trim(Mid(line, InStr(line, ":") + 1))
                End If
                If InStr(LCase(line), "ak2:") > 0 Then
                    ak2 = Trim(Mid(line, InStr(line, ":") + 1))
                End If
                If InStr(LCase(line), "ak3:") > 0 Then
                    ak3 = Trim(Mid(line, InStr(line, ":") + 1))
                End If
                If InStr(LCase(line), "jul:") > 0 Then
                    jul = Trim(Mid(line, InStr(line, ":") + 1))
                End If
                If InStr(LCase(line), "error:") > 0 Then
                    errmsg = Trim(Mid(line, InStr(line, ":") + 1))
                End If
            Loop
            reader.Close()

        Catch ex As Exception
            ' Connection and HTTP failures end up in the same message path as an "error:" line
            ' from the server.
            errmsg = ex.Message
        End Try

        ' On an error, nothing is written to the license file, but ak1 to ak3 keep whatever was
        ' read before the error line.
        If errmsg > "" Then
            MsgBox(errmsg, MsgBoxStyle.Exclamation, ErrorTitle)
            Exit Sub
        End If

        ' For a demo key the serial field is left empty; otherwise the serial echoed by the server
        ' is stored, not the one passed in. ak3 is stored as the key field.
        If sn = "" And pin = "" Then
            WriteLicFile("", jul, ak3)
        Else
            WriteLicFile(snr, jul, ak3)
        End If

    End Sub
    Sub GetActivationKeysX(ByVal sn As String, ByVal pin As String, ByVal temp As Boolean,
                     ByRef ak1 As String, ByRef ak2 As String)
        'sn is serial number
        'pin is pin number
        Dim SNOutput As String
        Dim pxpreg As String
        Dim snr As String
        Dim jul As String
        Dim errmsg As String

        ' The temp file's short path is handed to cpaa.pv, which writes tagged key lines into it;
        ' the program runs to completion before the file is read.
        SNOutput = TempFolder & Process.GetCurrentProcess.Id.ToString & ".tmp"
        pxpreg = RuntimeFolder & "\pxpreg.exe"
        File.Create(SNOutput).Close
        SNOutput = GetShortPathname(SNOutput)
        pxpreg = GetShortPathname(pxpreg)

        ak1 = ""
        ak2 = ""
        snr = ""
        jul = ""
        Dim std As String = ""
        errmsg = ""

        RunProgram("cpaa.pv", New String() {SNOutput, sn, pin, IIf(temp, "temp", "perm")}, True)
        'at this point one set of keys is in SNOutput, if everything goes well.
        If Not File.Exists(SNOutput) Then
            'This method failed, let's try another
            Shell(ComSpec & " /c " & pxpreg & " -n UnForm i -d <NUL > " & SNOutput, AppWinStyle.Hide, True)
            ' The file was created beforehand, so this retry runs only if the first program run
            ' removed it.
            RunProgram("cpaa.pv", New String() {SNOutput, sn, pin, IIf(temp, "temp", "perm")}, True)
        End If

        Dim runlog As StreamReader
        ' An error line is reported only after the whole file is read and deleted; in that case no
        ' license file is written.
        runlog = My.Computer.FileSystem.OpenTextFileReader(SNOutput, System.Text.Encoding.ASCII)

        Dim line As String = ""

        Do
            line = runlog.ReadLine
            If line Is Nothing Then
                Exit Do
            Else
                If InStr(LCase(line), "sn:") > 0 Then
                    snr = Trim(Mid(line, InStr(line, ":") + 1))
                End If
                If InStr(LCase(line), "ak1:") > 0 Then
                    ak1 = Trim(Mid(line, InStr(line, ":") + 1))
                End If
                If InStr(LCase(line), "ak2:") > 0 Then
                    ak2 = Trim(Mid(line, InStr(line, ":") + 1))
                End If
                ' The std value, not ak1 or ak2, is what gets stored in the license file.
                If InStr(LCase(line), "std:") > 0 Then
                    std = Trim(Mid(line, InStr(line, ":") + 1))
                End If
                If InStr(LCase(line), "jul:") > 0 Then
                    jul = Trim(Mid(line, InStr(line, ":") + 1))
                End If
                If InStr(LCase(line), "error:") > 0 Then
                    errmsg = Trim(Mid(line, InStr(line, ":") + 1))
                End If
            End If

        Loop

        runlog.Close()

        Kill(SNOutput)

        If errmsg > "" Then
            MsgBox(errmsg, MsgBoxStyle.Exclamation, ErrorTitle)
            Exit Sub
        End If

        If sn = "" And pin = "" Then
            WriteLicFile("", jul, std)
        Else
            WriteLicFile(snr, jul, std)
        End If

    End Sub

    Public Sub DoActivation(ByVal ak1 As String, ByVal ak2 As String)

        Dim SNOutput As String
        Dim pxpreg As String

        ' Applies the two keys with the tool, then runs ufaa.pv, which writes error: and exp:
        ' lines to the temp file. Afterwards the expiry date is shown and CurrentSSN is refreshed.
        SNOutput = TempFolder & Process.GetCurrentProcess.Id.ToString & ".tmp"
        pxpreg = RuntimeFolder & "\pxpreg.exe"
        File.Create(SNOutput).Close
        SNOutput = GetShortPathname(SNOutput)
        pxpreg = GetShortPathname(pxpreg)

        ' Quotes are removed from each key so it stays a single quoted argument; the tool's output
        ' is discarded.
        Shell(ComSpec & " /c " & pxpreg & " -i -n UnForm -k " & QUOTE & Replace(ak1, QUOTE, "") & QUOTE & " >NUL", AppWinStyle.Hide, True)
        'replace NUL with the name of a file to debug the output of these calls
        Shell(ComSpec & " /c " & pxpreg & " -k " & QUOTE & Replace(ak2, QUOTE, "") & QUOTE & " >NUL", AppWinStyle.Hide, True)

        RunProgram("ufaa.pv", New String() {SNOutput, "ids"}, True)

        ' The file was created beforehand, so it is missing only if ufaa.pv removed it.
        If Not File.Exists(SNOutput) Then
            MsgBox(GetMsg("License", "msgBadActivation"), MsgBoxStyle.Exclamation, ErrorTitle)
            Exit Sub
        End If


        Dim runlog As StreamReader
        runlog = My.Computer.FileSystem.OpenTextFileReader(SNOutput, System.Text.Encoding.ASCII)

        Dim line As String
        Dim errmsg As String
        Dim exp As String
        errmsg = ""
        exp = ""

        Do
            line = runlog.ReadLine
            If line Is Nothing Then
                Exit Do
            Else
                If InStr(LCase(line), "error:") > 0 Then
                    errmsg = Trim(Mid(line, InStr(line, ":") + 1))
                End If
                If InStr(LCase(line), "exp:") > 0 Then
                    exp = Trim(Mid(line, InStr(line, ":") + 1))
                End If
            End If

        Loop

        runlog.Close()

        Kill(SNOutput)

        If errmsg > "" Then
            ' An error is shown, but the expiry message and the ID refresh still follow.
            MsgBox(errmsg, MsgBoxStyle.Exclamation, ErrorTitle)

        End If


        ' The expiry is compared as a string and parsed as yyyyMMdd without dashes, unlike the
        ' format read in IsRuntimeExpired. Any value sorting after "2000" is parsed, and a
        ' non-numeric part makes CInt throw.
        If exp > "2000" Then
            Dim myDate As DateTime
            myDate = New Date(CInt(Mid(exp, 1, 4)), CInt(Mid(exp, 5, 2)), CInt(Mid(exp, 7, 2)))
            myDate = myDate.AddDays(-9)
            ' Shows the date nine days before the reported one, placed where @1 appears in the
            ' msgExpires text.
            MsgBox(Replace(GetMsg("License", "msgExpires"), "@1", FormatDateTime(CDate(myDate.ToShortDateString), DateFormat.GeneralDate)), MsgBoxStyle.Information, MessageTitle)
        End If

        Dim systemid As String = ""
        Dim machineclass As String = ""
        ' Called only for its side effect of updating CurrentSSN; the two IDs it returns are
        ' discarded.
        GetSystemID(systemid, machineclass)

    End Sub

    Sub WriteLicFile(ByVal sn As String, ByVal jul As String, ByVal stdkey As String)
        Dim licfile As String
        Dim wlicfile As String
        Dim installed As String
        Dim sn_prev As String
        Dim stdkey_prev As String

        ' The license file holds one line of four space-separated fields: installed, activated,
        ' serial, key. None of them may contain a space, or the fields read back shift.
        licfile = HomeFolder & "\uf90d.lic"

        If jul = "" Then
            Dim tmpl As Long
            ' With no day number given, today's value from DateToJul is used.
            tmpl = DateToJul(Now)
            jul = tmpl.ToString
        End If

        ' "na" stands for an empty field, so the line always has four fields; ReadLicFile turns
        ' "na" back into "".
        If sn = "" Then
            sn = "na"
        End If
        If stdkey = "" Then
            stdkey = "na"
        End If

        installed = ""
        sn_prev = ""
        Dim activated As String = ""
        stdkey_prev = ""

        ReadLicFile(installed, activated, sn_prev, stdkey_prev)

        wlicfile = ""

        If installed = "" Then installed = jul


        wlicfile = installed & " " & jul & " " & sn & " " & stdkey

        File.WriteAllText(licfile, wlicfile)

    End Sub

    Sub ReadLicFile(ByRef installed As String, ByRef activated As String,
                    ByRef sn As String, ByRef stdkey As String)
        Dim licfile As String
        Dim licfilea() As String
        licfile = HomeFolder & "\uf90d.lic"

        ' Starts as an empty array so the length check below also works when the file is missing
        ' or unreadable.
        ReDim licfilea(-1)
        installed = ""
        activated = ""
        sn = ""
        stdkey = ""

        Try
            If File.Exists(licfile) Then
                ' Only the first line is used. An empty file makes the (0) index throw, which is
                ' caught, so all fields stay empty.
                licfilea = Split(File.ReadAllLines(licfile)(0), " ")
            End If
        Catch ex As Exception
        End Try

        ' A line with fewer than four fields leaves all four outputs empty.
        If licfilea.Length > 3 Then
            installed = licfilea(0)
            activated = licfilea(1)
            sn = licfilea(2)
            stdkey = licfilea(3)
        End If

        If installed = "na" Then installed = ""
        If activated = "na" Then activated = ""
        If sn = "na" Then sn = ""
        If stdkey = "na" Then stdkey = ""

    End Sub

    '========================================================================================
    ' Server functions
    '========================================================================================

    Public Function IsServerRunning() As Boolean
        ' Any process with the runtime's name counts, whichever folder it runs from.
        Return (Process.GetProcessesByName(Replace(RUNTIME, ".exe", "")).Length > 0)
    End Function
    Public Sub StartServer()
        If IsService() Then
            Shell(ComSpec & " /c net start """ & SERVICENAME & """", AppWinStyle.Hide, True)
        Else
            ' Without a registered service, the list program is started in the background and not
            ' waited for. If the runtime is expired, RunProgram shows a message instead.
            RunProgram("uflist.pv", New String() {})
        End If
    End Sub
    Public Sub StopServer()

        If IsService() Then
            Shell(ComSpec & " /c net stop """ & SERVICENAME & """", AppWinStyle.Hide, True)
        Else
            ' The server is asked to stop by creating a file in HomeFolder. The fixed three-second
            ' wait does not confirm that it exited.
            File.Create(HomeFolder + "\" + DIEFILE).Close()
            Threading.Thread.Sleep(3000)
        End If
    End Sub
    Public Sub StopServerAll()

        StopServer()

        ' Everything but digits is stripped from the pid file's text; a missing file gives an
        ' empty pid. taskkill /t also ends the process's child tree.
        Dim pid = GetFile(HomeFolder + "\apache.pid")

        pid = pid.Replace(vbCr, "")
        pid = pid.Replace(vbLf, "")
        pid = New String(pid.Where(AddressOf Char.IsDigit).ToArray())
        Shell(Environ("COMSPEC") & " /c taskkill /f /t /pid " & pid, AppWinStyle.Hide, True)

        Shell(QUOTE & HomeFolder & "\supserver\uf90ss.exe" & QUOTE & " /stop", AppWinStyle.Hide, True)

        Dim P() As Process
        ' Every uf90drun process on the machine is ended, not only those under HomeFolder. If Kill
        ' fails, taskkill is started without waiting.
        P = Process.GetProcessesByName("uf90drun")
        If P.Length > 0 Then
            For I As Integer = 0 To P.Length - 1
                Try
                    P(I).Kill()
                Catch ex As Exception
                    Shell(Environ("COMSPEC") & " /c taskkill /f /t /pid " & P(I).Id.ToString, AppWinStyle.Hide, False)
                End Try
            Next
        End If

    End Sub
    Public Sub UninstallService()
        If IsServerRunning() Then
            StopServer()
        End If
        ' The runtime in HomeFolder\rt removes the service with -u and the service name.
        Shell(QUOTE + HomeFolder + "\rt\" + RUNTIME + QUOTE + " -u " + " """ & SERVICENAME & """", AppWinStyle.Hide, True)
    End Sub

    Public Sub InstallService(ByVal user As String, ByVal password As String)

        If IsServerRunning() Then
            StopServer()
        End If

        Dim cmd As String

        cmd = ""
        ' The install command passes the runtime's ini file, service name and description, the
        ' home folder, and the background program in single quotes.
        cmd = QUOTE + HomeFolder + "\rt\" + RUNTIME + QUOTE

        cmd = cmd + " -i "
        cmd = cmd + QUOTE + HomeFolder + "\rt\uf90drun.ini" + QUOTE

        cmd = cmd + " """ & SERVICENAME & """"
        cmd = cmd + " """ & SERVICEDESC & """"

        cmd = cmd + " " & "1 "

        cmd = cmd + " " + QUOTE + HomeFolder + QUOTE

        cmd = cmd + " '-bkg " + QUOTE + HomeFolder + "\prog\uflist.pv" + QUOTE + "'"

        ' An account is added only when both a user and a password are given. An empty quoted
        ' argument comes first, and quotes are removed from both values.
        If user > "" And password > "" Then
            cmd = cmd + " """""
            cmd = cmd + " """ & Replace(user, QUOTE, "") & """"
            cmd = cmd + " """ & Replace(password, QUOTE, "") & """"
        End If

        Shell(cmd, AppWinStyle.Hide, True)
        ' The new service is started right away; with a service now registered, StartServer uses
        ' net start.
        StartServer()
    End Sub
    Function IsService()
        'returns true if it is a service, false if not
        Dim ServiceString As String
        'the service's display name, read from the registry

        ServiceString = Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\" & SERVICENAME,
                                          "DisplayName", "")

        ' A registered service is recognized by a non-empty DisplayName. When the key is missing,
        ' GetValue returns Nothing, which compares as "" here, giving False.
        If ServiceString > "" Then
            Return True
        Else
            Return False
        End If


    End Function

    ''' <summary>
    ''' ToFileTime counts 100-nanosecond ticks since 1601 in UTC, and 864000000000 ticks make one
    ''' day. The quotient is a fractional day count that rounds when converted to Long, plus a fixed
    ''' offset. Each later day gives a value one higher.
    ''' </summary>
    Public Function DateToJul(ByVal dt As DateTime) As Long
        'transforms a date in a Julian-like number to make calulations easier (can add/substract days)
        Return 2305813 + dt.ToFileTime / 864000000000

    End Function

    Private Sub CopySdsFiles()
        'copies the default files where they are missing

        If Not File.Exists(HomeFolder & "\deliver.ini") Then
            ' Existing files are never overwritten. FileCopy throws if the source file is missing,
            ' and the exception propagates into Main.
            FileCopy(HomeFolder & "\deliver.ini.sds", HomeFolder & "\deliver.ini")
        End If


        If Not File.Exists(HomeFolder & "\forms.ini") Then
            FileCopy(HomeFolder & "\forms.ini.sds", HomeFolder & "\forms.ini")
        End If

        If Not File.Exists(HomeFolder & "\email.ini") Then
            FileCopy(HomeFolder & "\email.ini.sds", HomeFolder & "\email.ini")
        End If

        If Not File.Exists(HomeFolder & "\subst") Then
            FileCopy(HomeFolder & "\subst.sds", HomeFolder & "\subst")
        End If

        If Not File.Exists(HomeFolder & "\uf90d.ini") Then
            FileCopy(HomeFolder & "\uf90d.ini.sds", HomeFolder & "\uf90d.ini")
        End If

        If Not File.Exists(HomeFolder & "\ufparam.txt") Then
            FileCopy(HomeFolder & "\ufparam.txt.sds", HomeFolder & "\ufparam.txt")
        End If

        If Not File.Exists(HomeFolder & "\prog\mailcall.ini") Then
            ' This default file is named mailcall.sds, without the .ini part that the other
            ' sources keep.
            FileCopy(HomeFolder & "\prog\mailcall.sds", HomeFolder & "\prog\mailcall.ini")
        End If

    End Sub

    Private Sub InstallApacheAsService()

    End Sub

    Private Sub UninstallApacheAsService()

    End Sub

    Public Function GetProcesses() As String

        ' Static, so the map of process id to label survives between calls. WMI is queried only
        ' once for each new id, and the map is pruned at the end of each call.
        Static ProcessMap As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)

        Dim result As String = ""
        Dim resultline As String = ""
        ' All uf90drun processes are listed. httpd and uf90ss are listed only when their
        ' executable lies under HomeFolder. Processes whose module cannot be read throw and are
        ' skipped.
        Dim myprocs() As Process = Process.GetProcessesByName("uf90drun")
        Dim httpdProcs() As Process = Process.GetProcessesByName("httpd")
        Dim mySS() As Process = Process.GetProcessesByName("uf90ss")

        For Each P As Process In httpdProcs

            Try
                If P.MainModule.FileName.ToLower.StartsWith(HomeFolder.ToLower) Then
                    ReDim Preserve myprocs(myprocs.Length)
                    myprocs(myprocs.Length - 1) = P
                End If
            Catch ex As Exception

            End Try

        Next

        For Each P As Process In mySS

            Try
                If P.MainModule.FileName.ToLower.StartsWith(HomeFolder.ToLower) Then
                    ReDim Preserve myprocs(myprocs.Length)
                    myprocs(myprocs.Length - 1) = P
                End If
            Catch ex As Exception

            End Try

        Next


        ' With nothing to list, the map is emptied and "" is returned.
        If myprocs.Length = 0 Then
            ProcessMap.Clear()
            GetProcesses = ""
            Exit Function
        End If

        For Each P As Process In myprocs
            Try

                'if it is not in the map, we need to record it
                If Not ProcessMap.ContainsKey(P.Id) Then
                    ' If WMI returns no row or no command line for the id, no label is stored. The
                    ' later Item lookup or the lowercasing then throws, and the outer catch drops
                    ' the process from this call's result.
                    Dim searcher As New System.Management.ManagementObjectSearcher(
                            "SELECT CommandLine FROM Win32_Process WHERE ProcessID=" & P.Id.ToString)

                    For Each wmiProcess As System.Management.ManagementObject In searcher.Get()
                        'NOTE: the ByRef means this function will modify the CommandLine attribute
                        'storing the result there (usually as a shorter name
                        'if it recognizes it
                        ProcessMap.Add(P.Id, InfoFromCommandLine(wmiProcess("CommandLine")))

                    Next
                    searcher.Dispose()

                End If
                If P.HasExited Then Continue For

                ' One line per process: id, tab, start time, tab, label, then the CPU time in
                ' parentheses, ending with a line feed.
                resultline = P.Id.ToString & vbTab & CType(P.StartTime, String)

                resultline = resultline & vbTab & ProcessMap.Item(P.Id)
                resultline = resultline & " " & "(" & P.TotalProcessorTime.ToString & ")"
                result = result & resultline & vbLf

            Catch ex As Exception
                'it is perfectly possible that the P does not exist anymore
                ' when you process it
            End Try

        Next
        ' A bit of cleanup in the map... If it has exited,
        'we should remove it from the map so that dictionary does not
        'grow forever
        Dim keymap(-1) As Integer
        ' Keys are copied to an array first, because a Dictionary cannot be changed while its keys
        ' are enumerated. GetProcessById throws for ids no longer running, which removes them.
        Array.Resize(keymap, ProcessMap.Count)
        ProcessMap.Keys.CopyTo(keymap, 0)
        For Each ikey As Integer In keymap
            Try
                Dim P As Process = Process.GetProcessById(ikey)
                'if we find it, then keep it in the map
                'if not, generate an exception and eliminate the process from the map
            Catch ex As Exception
                ProcessMap.Remove(ikey)
            End Try

        Next

        Return result
    End Function

    Private Function InfoFromCommandLine(ByRef s As String) As String
        Dim result As String

        result = ""

        ' ByRef, so the caller's string is lowercased and cut down as well.
        s = s.ToLower

        ' If several names appear, the later checks win: uf90ss over httpd over uf90drun.
        If s.Contains("uf90drun.exe") Then
            result = "uf90drun.exe"
        End If

        If s.Contains("httpd.exe") Then
            result = "httpd.exe"

        End If

        If s.Contains("uf90ss.exe") Then
            result = "uf90ss.exe"

        End If

        If result = "" Then
            Return ""
        End If

        'if it is a UnForm DB server process, we can be even more specific.
        If result = "uf90drun.exe" Then
            s = s.Substring(s.IndexOf("prog") + 5)
            s = s.Replace(".pv" & QUOTE, "")
            result = result & " " & s

        End If

        If result = "httpd.exe" Then
            ' Appends what follows "httpd.exe" and the next character. Example: httpd.exe" -k
            ' runservice gives httpd.exe -k runservice.
            result = result & s.Substring(s.IndexOf("httpd.exe") + 10)
        End If


        Return result
    End Function
    Function GetCurrentSN() As String
        Dim licfile As String()

        Dim result As String
        result = ""
        If File.Exists(HomeFolder & "\uf90d.lic") Then
            ' Returns the third field of the license file's first line, or "" when it is "na", the
            ' line is too short or the file is missing. An empty file makes the (0) index throw to
            ' the caller.
            licfile = File.ReadAllLines(HomeFolder & "\uf90d.lic")(0).Split(" ")

            If licfile.Length > 2 Then
                If licfile(2) <> "na" Then
                    result = licfile(2)

                End If
            End If
        End If

        Return (result)

    End Function


End Module
