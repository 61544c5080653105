' Starts the client program and holds the state and helpers that its forms share. Main either
' shows only the configuration dialog for a "-configure" run, or, when no other copy runs in this
' Windows session, sets up paths and the message files, loads settings from the registry, asks for
' a server address until one is given, creates the monitor form, starts its connection and runs a
' message loop with no main form. The path fields set in Main (SettingsKeyRoot, UserDataPath,
' MsgsFile, EngMsgsFile) must be filled before the INI, message, setting and window helpers are
' used. Events raised by the HTTP client become notifications whose text comes from the message
' files.
Imports System.IO
Imports System.Text
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports Microsoft.Win32
Imports System.Security.Cryptography
Imports System.Deployment.Application
Imports ManagedWinapi
Imports ManagedWinapi.Windows

Module Module1
    Public JobDefs As String

    Public WebStream As System.IO.Stream

    ''' <summary>
    ''' Full registry path of the settings key, hive name included, as set in Main from the parent
    ''' of the per-version user key.
    ''' </summary>
    Public SettingsKeyRoot As String
    Public UserDataPath As String
    Public LocalINI As String
    Public TempFolder As String

    Public Language As String
    Public ServerVersion As String = "8.0"

    Public MsgsFile As String
    Public EngMsgsFile As String
    Public MessageTitle As String
    Public QuestionTitle As String
    Public ErrorTitle As String

    Public HelpFile As String

    Public MyProcessID As Integer

    Public MyFormMonitor As FormMonitor
    Public MyFormMonitorHwnd As Integer

    Public MyFormWindow As FormWindow
    Public MyFormWindowHwnd As Integer

    Public MyFormBrowser As FormBrowser

    Public WithEvents MyBrowser As System.Windows.Forms.WebBrowser
    Public WorkBrowser As System.Windows.Forms.WebBrowser

    Public WithEvents HTTPClient As ClassHTTP

    Public RuleFileName As String

    Public Connected As Boolean
    Public IsOCRAvailable As Boolean

    Public MySesID As String

    Public HaveBrowserResponse As Boolean

    ''' <summary>
    ''' Every INI and message file is read and written through this code page, so text keeps the
    ''' same encoding in both directions.
    ''' </summary>
    Public isoLatin1 As Encoding = System.Text.Encoding.GetEncoding(1252)

    Public Sub Main()
        ' Command() is the raw command line, so "-configure" matches anywhere in it; the key root
        ' is set first because ReadSettings reads from it.
        If Command().Contains("-configure") Then
            SettingsKeyRoot = DirName(Application.UserAppDataRegistry.Name)
            ReadSettings()
            FormConfigure.ShowDialog()
            System.Windows.Forms.Application.Exit()
            Exit Sub
        End If

        MyProcessID = Process.GetCurrentProcess().Id

        ' Only processes with this process's name and in the same logon session are counted, so
        ' each signed-in user can run one copy.
        Dim MyProcesses() As Process = System.Diagnostics.Process.GetProcessesByName(Process.GetCurrentProcess().ProcessName)

        Dim col As New Collection
        For Each p As Process In MyProcesses
            If p.SessionId = Process.GetCurrentProcess().SessionId Then
                col.Add(p)
            End If
        Next
        MyProcesses = Nothing


        ' The count includes this process, so more than one means another copy runs; that copy's
        ' main window is brought to the front, errors such as a missing window handle are ignored,
        ' and this copy exits before any message loop starts.
        If col.Count > 1 Then
            For Each p As Process In col
                If p.Id <> MyProcessID Then
                    Try
                        Dim twin As New ManagedWinapi.Windows.SystemWindow(p.MainWindowHandle)
                        SystemWindow.ForegroundWindow = twin
                    Catch ex As Exception
                    End Try
                End If
            Next
            Application.Exit()
        Else
            col = Nothing


            ' UserAppDataRegistry ends in a version key, and taking its parent keeps settings
            ' under the product key for every version.
            SettingsKeyRoot = DirName(Application.UserAppDataRegistry.Name)
            UserDataPath = Environ("appdata") & "\UnForm\" & Application.ProductName
            If Directory.Exists(UserDataPath) = False Then
                Directory.CreateDirectory(UserDataPath)
            End If

            Language = "eng"
            MsgsFile = UserDataPath & "\msgs." & Language & ".ini"
            EngMsgsFile = UserDataPath & "\msgs.eng.ini"

            LocalINI = UserDataPath & "\config.ini"

            ' Both message files are rewritten from the embedded English text at every start, so
            ' changes made to them on disk do not survive a restart.
            PutFile(MsgsFile, My.Resources.Msgs_eng)
            PutFile(EngMsgsFile, My.Resources.Msgs_eng)

            MessageTitle = GetMsg("Main", "MessageTitle")
            QuestionTitle = GetMsg("Main", "QuestionTitle")
            ErrorTitle = GetMsg("Main", "ErrorTitle")

            TempFolder = System.IO.Path.GetTempPath()

            HelpFile = Application.StartupPath & "\DTC_Help.chm"

            ReadSettings()

            My.User.InitializeWithWindowsUser()

            ' The configure dialog is shown again until a server address is saved; Cancel ends the
            ' program.
            Do While My.Settings.ServerAddress = ""

                If FormConfigure.ShowDialog() = System.Windows.Forms.DialogResult.Cancel Then
                    Application.Exit()
                    Exit Sub
                End If
            Loop

            MyBrowser = New System.Windows.Forms.WebBrowser

            HTTPClient = New ClassHTTP

            MyFormMonitor = New FormMonitor

            MyFormMonitor.TryConnect()

            ' Running with no form keeps the process alive until some code calls Application.Exit.
            Application.Run()
        End If
    End Sub

    ''' <summary>
    ''' Matches a switch without regard to case and adds the leading dash if it is missing, so
    ''' ArgExists("debug") finds "-DEBUG".
    ''' </summary>
    Public Function ArgExists(ByVal argname As String) As Boolean
        If Left(argname, 1) <> "-" Then
            argname = "-" & argname
        End If
        argname = LCase(argname)
        For Each ar As String In My.Application.CommandLineArgs
            If LCase(ar) = argname Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns the argument that follows the named switch; for the args "-rule x.rul",
    ''' ArgValue("rule") gives "x.rul".
    ''' </summary>
    Public Function ArgValue(ByVal argname As String) As String
        If My.Application.CommandLineArgs.Count < 2 Then Return ""

        If Left(argname, 1) <> "-" Then
            argname = "-" & argname
        End If
        argname = LCase(argname)
        ' Stops one before the last argument so that i + 1 is always in range; a switch given last
        ' therefore yields "".
        For i As Integer = 0 To My.Application.CommandLineArgs.Count - 2
            Dim ar As String = My.Application.CommandLineArgs(i)
            If LCase(ar) = argname Then Return My.Application.CommandLineArgs(i + 1)
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Cuts the next item off the front of Text and leaves the rest in Text, so repeated calls walk
    ''' a line; for Text = a "b c" d with no delimiter, calls give a, then b c (quotes dropped
    ''' unless WithQuotes), then d.
    ''' </summary>
    Public Sub NextElement(ByRef Text As String, ByRef itemname As String, ByVal dlm As String, Optional ByVal WithQuotes As Boolean = False)
        itemname = ""
        Dim inquotes As Boolean = False
        Dim inBraces As Boolean = False
        ' The two-character sequences \t and \n are first turned into a real tab and CRLF.
        Text = Replace(Text, "\t", vbTab)
        Text = Replace(Text, "\n", vbCrLf)
        ' An empty delimiter means whitespace: tabs become spaces, runs of spaces shrink to one,
        ' and the ends are trimmed.
        If dlm = "" Then
            Text = Replace(Text, vbTab, " ")
            Do While InStr(Text, "  ") > 0
                Text = Replace(Text, "  ", " ")
            Loop
            Text = Trim(Text)
            dlm = " "
        End If
        ' Braces are only recognised when the text starts with "{"; until the closing "}",
        ' delimiters and quotes are kept as plain characters.
        If Left(Text, 1) = "{" Then inBraces = True
        Dim c As String
        While Text > ""
            c = Left(Text, 1)
            Text = Mid(Text, 2)
            Select Case c
                Case dlm
                    If inquotes = False And inBraces = False Then Exit While
                    itemname &= c
                Case """"
                    If inBraces = False Then
                        inquotes = Not inquotes
                    End If
                    If WithQuotes Then
                        itemname &= c
                    End If
                Case "}"
                    If inBraces = True Then
                        inBraces = False
                    End If
                    itemname &= c
                Case Else
                    itemname &= c
            End Select
        End While
        itemname = Trim(itemname)
    End Sub

    ''' <summary>
    ''' Looks in the current language's file, then the English file, then falls back to defval.
    ''' </summary>
    Public Function GetMsg(ByVal section As String, ByVal name As String, Optional ByVal defval As String = "") As String
        Dim msg = ReadINI(MsgsFile, section, name)
        If msg = "" Then msg = ReadINI(EngMsgsFile, section, name)
        If msg = "" Then msg = defval
        Return msg
    End Function

    ''' <summary>
    ''' Returns one key's value, or the whole body of the section when name is empty; a file holding
    ''' CRLF "[Main]" CRLF "A=x\ny" gives "x", a line feed and "y" for ("Main", "a").
    ''' </summary>
    Public Function ReadINI(ByVal filename As String, ByVal section As String, ByVal name As String, Optional ByVal defval As String = "") As String
        ' Contents of the last file read are kept between calls and reused as long as the same
        ' filename is asked for again.
        Static iniContents As String
        Static iniName As String
        Dim INIData As String
        If File.Exists(filename) Then
            If iniName <> filename Then
                INIData = vbCrLf & GetFile(filename)
            Else
                INIData = iniContents
            End If
            iniName = filename
            iniContents = INIData
        Else
            ' When no file exists at that path, the argument itself is searched as INI text and
            ' the cache is cleared.
            INIData = vbCrLf & filename
            iniName = ""
            iniContents = ""
        End If
        Dim iniSection As String = ""
        ' The leading CRLF added to the data lets a header on the first line match the same
        ' CRLF-prefixed pattern.
        Dim i As Integer = InStr(INIData, vbCrLf & "[" & section & "]")
        If i > 0 Then
            iniSection = Mid(INIData, i + 2)
            i = InStr(iniSection, vbCrLf & "[")
            If i > 0 Then
                ' Keeps up to and including the CRLF that ends the section's last line.
                iniSection = Left(iniSection, i + 1)
            End If
        Else
            Return defval
        End If
        If name > "" Then
            Dim lines() As String = Split(iniSection, vbCrLf)
            If lines.Length > 0 Then
                For j As Integer = 1 To lines.Length - 1
                    If InStr(LCase(lines(j)), LCase(name) & "=") <> 1 Then Continue For
                    Dim value As String = Mid(lines(j), InStr(lines(j), "=") + 1)
                    ' \\ is held aside while \n and \r are undone, so "\\n" gives back a
                    ' backslash and an n.
                    value = Replace(value, "\\", Chr(0))
                    value = Replace(value, "\n", vbLf)
                    value = Replace(value, "\r", vbCr)
                    value = Replace(value, Chr(0), "\")
                    Return value
                Next
            End If
            Return defval
        End If
        ' With no name, everything after the header line is returned.
        iniSection = Mid(iniSection, InStr(iniSection, vbCrLf) + 2)
        Return iniSection
    End Function

    ''' <summary>
    ''' Splits the file into the text before the section, the section itself and the text after it,
    ''' changes or adds the key in the middle part, then joins the three again.
    ''' </summary>
    Public Sub WriteINI(ByVal filename As String, ByVal section As String, ByVal name As String, ByVal value As String)
        Dim filedata As String = vbCrLf & GetFile(filename)
        Dim Part1 As String = ""
        Dim Part2 As String = ""
        Dim Part3 As String = ""
        Dim i As Integer
        i = InStr(filedata, vbCrLf & "[" & section & "]")
        If i > 0 Then
            Part1 = Left(filedata, i + 1)
            Part2 = Mid(filedata, i + 2)
            i = InStr(Part2, vbCrLf & "[")
            If i > 0 Then
                Part3 = Mid(Part2, i + 2)
                Part2 = Left(Part2, i + 1)
            End If
        Else
            Part1 = filedata
            Part2 = "[" & section & "]" & vbCrLf
        End If
        If name > "" Then
            Dim lines() As String = Split(Part2, vbCrLf)
            Dim replacedone As Boolean = False
            Dim savekey As String = ""
            Dim savevalue As String = ""
            ' Backslashes are doubled first so the ones added for \r and \n are not doubled again;
            ' ReadINI undoes these steps in reverse.
            value = Replace(value, "\", "\\")
            value = Replace(value, vbCr, "\r")
            value = Replace(value, vbLf, "\n")
            If lines.Length > 0 Then
                For j As Integer = 1 To lines.Length - 1
                    If InStr(LCase(lines(j)), LCase(name) & "=") <> 1 Then Continue For
                    lines(j) = name & "=" & value
                    replacedone = True
                    Exit For
                Next
            End If
            If Not replacedone Then
                ' A key not found is appended after the section's last line.
                ReDim Preserve lines(lines.Length)
                lines(lines.Length - 1) = name & "=" & value
            End If
            Part2 = Join(lines, vbCrLf)
        Else
            ' An empty name replaces the whole section body with value, which is written without
            ' escaping.
            Part2 = "[" & section & "]" & vbCrLf & value
        End If
        ' Each part is stripped of CR and LF at both ends and joined by a single CRLF, so blank
        ' lines between sections are dropped and the file ends in exactly one CRLF.
        filedata = TrimCRLF(TrimCRLF(Part1, 3) & vbCrLf & TrimCRLF(Part2, 3) & vbCrLf & TrimCRLF(Part3, 3), 3) & vbCrLf
        PutFile(filename, filedata)
    End Sub

    ''' <summary>
    ''' A missing file reads as "".
    ''' </summary>
    Public Function GetFile(ByVal filename As String) As String
        If File.Exists(filename) Then
            Return isoLatin1.GetString(File.ReadAllBytes(filename))
        End If
        Return ""
    End Function

    Public Sub PutFile(ByVal filename As String, ByVal content As String)
        File.WriteAllBytes(filename, isoLatin1.GetBytes(content))
    End Sub

    ''' <summary>
    ''' Mode 1 strips leading CR and LF characters, 2 trailing, 3 both; any other mode returns s
    ''' unchanged.
    ''' </summary>
    Public Function TrimCRLF(ByVal s As String, ByVal mode As Integer) As String
        Dim b As String
        If mode = 1 Or mode = 3 Then
            b = Left(s, 1)
            Do While b = vbCr Or b = vbLf
                s = Mid(s, 2)
                b = Left(s, 1)
            Loop
        End If
        If mode = 2 Or mode = 3 Then
            b = Right(s, 1)
            Do While b = vbCr Or b = vbLf
                s = Left(s, s.Length - 1)
                b = Right(s, 1)
            Loop
        End If
        Return s
    End Function

    ''' <summary>
    ''' subid gives one form several saved placements, stored under "&lt;form
    ''' name&gt;-&lt;subid&gt;".
    ''' </summary>
    Public Sub SaveWindow(ByRef f As System.Windows.Forms.Form, Optional ByVal subid As String = "")
        Dim i As String
        If subid > "" Then
            subid = "-" & subid
        End If
        ' A minimized form is not saved, so the last normal or maximized placement stays stored.
        If f.WindowState = FormWindowState.Minimized Then Exit Sub
        ' SettingsKeyRoot starts with the hive's name, which the path below the hive leaves out.
        Dim k As RegistryKey = Registry.CurrentUser.CreateSubKey(Mid(SettingsKeyRoot, Len(Registry.CurrentUser.Name) + 2) & "\" & f.Name & subid)
        ' WindowState is stored as its number, which RestoreWindow reads back with Val.
        Dim value As String = CStr(f.Left) & "," & CStr(f.Top) & "," & CStr(f.Width) & "," & CStr(f.Height) & "," & CStr(f.WindowState)
        k.SetValue("window", value)
        For Each c As System.Windows.Forms.Control In f.Controls
            i = LCase(c.GetType().Name)
        Next
        k.Close()
    End Sub

    Public Sub RestoreWindow(ByRef f As System.Windows.Forms.Form, Optional ByVal subid As String = "")
        If subid > "" Then
            subid = "-" & subid
        End If
        ' CreateSubKey opens or creates the key, so on first use the value is missing and the
        ' default below applies.
        Dim k As RegistryKey = Registry.CurrentUser.CreateSubKey(Mid(SettingsKeyRoot, Len(Registry.CurrentUser.Name) + 2) & "\" & f.Name & subid)
        Dim value As String = CType(k.GetValue("window"), String)
        ' The default's state 1 is Minimized, which the next step does not apply, so the form
        ' keeps its current state.
        If value = "" Then value = "100,100,640,480,1"
        Dim w As Integer = Screen.GetWorkingArea(f).Width
        Dim h As Integer = Screen.GetWorkingArea(f).Height
        Try
            f.SuspendLayout()
            Dim p() As String = Split(value, ",")
            f.Left = CInt(Val(p(0)))
            f.Top = CInt(Val(p(1)))
            f.Width = CInt(Val(p(2)))
            f.Height = CInt(Val(p(3)))
            If Val(p(4)) <> FormWindowState.Minimized Then
                f.WindowState = CInt(Val(p(4)))
            End If
            If f.WindowState = FormWindowState.Minimized Then
                f.WindowState = FormWindowState.Normal
            End If
            ' Size is first capped to the working area and the form then moved back when over half
            ' of it is off screen; with width 1920, a form 800 wide at left 1600 has 1600 + 400 >
            ' 1920, so left becomes 1120.
            f.Width = Math.Min(f.Width, w)
            f.Height = Math.Min(f.Height, h)
            If f.Left < 0 Then f.Left = 0
            If f.Top < 0 Then f.Top = 0
            If f.Left + (f.Width / 2) > w Then f.Left = w - f.Width
            If f.Top + (f.Height / 2) > h Then f.Top = h - f.Height
            f.ResumeLayout()
        Catch ex As Exception

        End Try
        ' A stored value with fewer than five parts throws during indexing and the rest of the
        ' placement is skipped, but the key is still closed and the icon and captions are still
        ' applied.
        k.Close()
        f.Icon = My.Resources.unf80
        LoadCaptions(f, f.Name)
    End Sub

    ''' <summary>
    ''' Walks the control tree recursively, taking each named control's text from the message
    ''' section named after the form and its tooltip from the key with "_tip" appended.
    ''' </summary>
    Private Sub LoadCaptions(ByRef Container As System.Windows.Forms.Control, ByVal FormName As String)
        Dim MsgFile As String = MsgsFile
        Dim i As String = ""
        Dim s As String = ""
        Dim t As String = ""
        If Container.Name > "" Then
            s = GetMsg(FormName, Container.Name, "")
            If s > "" Then
                Container.Text = s
            End If
            t = GetMsg(FormName, Container.Name & "_tip", "")
            If t > "" Then
                Dim tname As String = TypeName(Container).ToLower()
                If tname = "toolstripbutton" Then
                    Dim x As New ToolStripButton
                    x.ToolTipText = t
                End If
            End If
        End If
        For Each c As System.Windows.Forms.Control In Container.Controls
            LoadCaptions(c, FormName)
        Next
        ' Tool strip items are not child controls, so their text and tooltips are set here from
        ' the same section.
        Select Case TypeName(Container).ToLower()
            Case "toolstrip", "menustrip", "statusstrip", "contextmenustrip"
                Dim ts As ToolStrip = Container
                For Each tsi As ToolStripItem In ts.Items
                    If tsi.Name > "" Then
                        s = GetMsg(FormName, tsi.Name, "")
                        t = GetMsg(FormName, tsi.Name & "_tip", "")
                        If s > "" Then
                            tsi.Text = s
                        End If
                        If t > "" Then
                            tsi.ToolTipText = t
                        End If
                    End If
                Next
        End Select
    End Sub

    ''' <summary>
    ''' An empty section stands for the "Defaults" subkey under SettingsKeyRoot.
    ''' </summary>
    Public Sub PutSetting(ByVal section As String, ByVal name As String, ByVal value As String)
        If section = "" Then section = "Defaults"
        Registry.SetValue(SettingsKeyRoot & "\" & section, name, value)
    End Sub

    Public Function GetSetting(ByVal section As String, ByVal name As String, Optional ByVal defval As String = "") As String
        If section = "" Then section = "Defaults"
        Dim v As Object = Registry.GetValue(SettingsKeyRoot & "\" & section, name, defval)
        ' Registry.GetValue gives Nothing when the key itself is missing, and defval only when the
        ' value is missing.
        If v Is Nothing Then
            v = defval
        End If
        Return v.ToString()
    End Function

    ''' <summary>
    ''' Copies registry values into My.Settings; the stored "true" defaults are converted to Boolean
    ''' on assignment.
    ''' </summary>
    Public Sub ReadSettings()
        Dim s As My.MySettings = My.Settings
        s.ServerAddress = GetSetting("", "serveraddress")
        s.Login = GetSetting("", "login")
        s.Password = GetSetting("", "password")
        s.RuleFile = GetSetting("", "rulefile")
        s.ShowNotifications = GetSetting("", "shownotifications", "true")
        s.LogDetail = GetSetting("", "logdetail", "true")
        ' If decryption throws, the password stays as the text read from the registry.
        Try
            s.Password = DecryptStr(s.Password)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Reverse of ReadSettings; booleans are written as "True" or "False" through ToString and
    ''' converted back on reading.
    ''' </summary>
    Public Sub WriteSettings()
        Dim s As My.MySettings = My.Settings
        PutSetting("", "serveraddress", s.ServerAddress)
        PutSetting("", "login", s.Login)
        PutSetting("", "password", EncryptStr(s.Password))
        PutSetting("", "rulefile", s.RuleFile)
        PutSetting("", "shownotifications", s.ShowNotifications.ToString)
        PutSetting("", "logdetail", s.LogDetail.ToString)
    End Sub

    ''' <summary>
    ''' UTF-8 bytes are protected with DPAPI for the current Windows user and returned as Base64;
    ''' empty input gives "".
    ''' </summary>
    Private Function EncryptStr(ByVal s As String) As String
        Dim utf8 As New UTF8Encoding
        Dim ArrayText() As Byte
        Dim ArrayCrypted() As Byte
        Dim ArrayAleatoire As Byte()
        If s = "" Then
            Return ""
        End If
        ArrayText = utf8.GetBytes(s)
        'Array obligatoire, DataProtectionScope.CurrentUser indique pour qui est créé le fichier
        ArrayAleatoire = New Byte() {}
        'Cryptage
        ArrayCrypted = ProtectedData.Protect(ArrayText, ArrayAleatoire, DataProtectionScope.CurrentUser)
        Return Convert.ToBase64String(ArrayCrypted)
    End Function

    ''' <summary>
    ''' Reverse of EncryptStr; it throws for text that is not Base64 or was protected for another
    ''' user, which ReadSettings catches.
    ''' </summary>
    Private Function DecryptStr(ByVal s As String) As String
        Dim utf8 As New UTF8Encoding
        Dim ArrayCrypted() As Byte
        Dim ArrayText() As Byte
        Dim ArrayAleatoire As Byte()
        If s = "" Then
            Return ""
        End If
        ArrayCrypted = Convert.FromBase64String(s)
        'Array obligatoire
        ArrayAleatoire = New Byte() {}
        'Décryptage
        ArrayText = ProtectedData.Unprotect(ArrayCrypted, ArrayAleatoire, DataProtectionScope.CurrentUser)
        Return utf8.GetString(ArrayText)
    End Function
    ''' <summary>
    ''' The last "/" is used if any exists, otherwise the last "\"; "C:\a\b.txt" gives "b.txt" and a
    ''' path with neither gives the whole path.
    ''' </summary>
    Public Function BaseName(ByVal path As String) As String
        Dim i As Integer = InStrRev(path, "/")
        If i = 0 Then
            i = InStrRev(path, "\")
        End If
        Return Mid(path, i + 1)
    End Function
    ''' <summary>
    ''' Same separator rule as BaseName; a path with no separator gives "".
    ''' </summary>
    Public Function DirName(ByVal path As String) As String
        Dim i As Integer = InStrRev(path, "/")
        If i = 0 Then
            i = InStrRev(path, "\")
        End If
        If i > 0 Then
            Return Mid(path, 1, i - 1)
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Text after the last dot, lowercased, so "Report.PDF" gives "pdf".
    ''' </summary>
    Public Function FileExtension(ByVal path As String) As String
        Dim i As Integer = InStrRev(path, ".")
        If i > 0 Then
            Return LCase(Mid(path, i + 1))
        End If
        Return ""
    End Function
    ''' <summary>
    ''' "a.txt" with "pdf" or ".pdf" gives "a.pdf", and "a" gives "a.pdf".
    ''' </summary>
    Public Function ForceExtension(ByVal path As String, ByVal extension As String) As String
        Dim i As Integer = InStrRev(path, ".")
        If Left(extension, 1) = "." Then
            extension = Mid(extension, 2)
        End If
        If i > 0 Then
            Return Mid(path, 1, i) & extension
        End If
        Return path & "." & extension
    End Function
    ''' <summary>
    ''' Only the last extension is removed, so "a.b.c" gives "a.b".
    ''' </summary>
    Public Function TrimExtension(ByVal path As String) As String
        Dim i As Integer = InStrRev(path, ".")
        If i > 0 Then
            Return Left(path, i - 1)
        End If
        Return path
    End Function

    Private Sub HTTPClient_BadLogin() Handles HTTPClient.BadLogin
        Module1.MyFormMonitor.ShowNotification(GetMsg("Main", "msgBadLogin"), "")
    End Sub

    Private Sub HTTPClient_BadRuleFile(ByVal rulefilename As String) Handles HTTPClient.BadRuleFile
        Dim s As String = GetMsg("Main", "msgBadRuleFile")

        s = s.Replace("@rulefile", rulefilename)

        Module1.MyFormMonitor.ShowNotification(s, "")
    End Sub

    Private Sub HTTPClient_Connected() Handles HTTPClient.Connected
        Dim s As String = GetMsg("Main", "msgConnected")

        s = s.Replace("@server", My.Settings.ServerAddress)
        ' @username is filled with the Windows account name of the current process.
        s = s.Replace("@username", System.Security.Principal.WindowsIdentity.GetCurrent().Name)

        Module1.MyFormMonitor.ShowNotification(s, "")
    End Sub

    Private Sub HTTPClient_ConnectionError(ByVal ErrorMsg As String) Handles HTTPClient.ConnectionError
        Dim s As String = GetMsg("Main", "msgBadServer")

        s = s.Replace("@server", My.Settings.ServerAddress)
        s = s.Replace("@error", ErrorMsg)

        Module1.MyFormMonitor.ShowNotification(s, "")
    End Sub

    Private Sub HTTPClient_LoadedRulefile(ByVal rulefilename As String) Handles HTTPClient.LoadedRulefile
        Dim s As String = GetMsg("Main", "msgLoadedRulefile")

        s = s.Replace("@rulefile", rulefilename)

        Module1.MyFormMonitor.ShowNotification(s, "")
    End Sub

    Private Sub HTTPClient_NotLicensed() Handles HTTPClient.NotLicensed
        Module1.MyFormMonitor.ShowNotification(GetMsg("Main", "msgNotLicensed"), "")
    End Sub

    ''' <summary>
    ''' Opens a document or web address with the desktop's opener. Mono's Process.Start of a
    ''' document or address fails on Linux without running xdg-open, so that is then run itself.
    ''' </summary>
    Public Sub OpenDocument(ByVal target As String)
        Try
            Process.Start(target)
        Catch ex As System.ComponentModel.Win32Exception
            ' The target is quoted so that a path with spaces reaches xdg-open as one argument.
            Process.Start("xdg-open", """" & target & """")
        End Try
    End Sub

End Module
