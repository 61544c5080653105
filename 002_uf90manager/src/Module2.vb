' Holds the program's shared file and service names, the folder and file paths that Initialize
' fills in, and string helpers for splitting paths and changing extensions. The path globals stay
' empty until Initialize runs, so it has to be called before anything reads them.
Imports System.IO
Module Module2
    Public Const RUNTIME As String = "uf90drun.exe"
    Public Const REGEXE As String = "pxpreg.exe"
    Public Const LICFILE As String = "uf90d.lic"
    Public Const DIEFILE As String = "uf90d.die"
    Public Const PIDFILE As String = "uf90d.pid"
    Public Const SERVERINI As String = "uf90d.ini"
    Public Const SERVICENAME As String = "UnForm_9.0"
    Public Const SERVICEDESC As String = "UnForm 9.0 Server"
    Public Const SERVICENAME_A As String = "UnForm_9.0_Apache"
    Public Const SERVICEDESC_A As String = "UnForm 9.0 Web Service (Apache)"


    ''' <summary>
    ''' Set only by Initialize: LocalINI and LogFile sit under UserDataPath, and RuntimeFolder sits
    ''' under HomeFolder.
    ''' </summary>
    Public HomeFolder As String, TempFolder As String, RuntimeFolder As String, LocalINI As String, UserDataPath As String
    Public ComSpec As String
    Public LogFile As String
    Private myexe As String

    Public Sub Initialize()
        ComSpec = Environ("ComSpec")
        ' Environ returns an empty string when the variable is unset, so this falls back to the
        ' bare shell name.
        If ComSpec = "" Then ComSpec = "cmd.exe"
        UserDataPath = Environ("appdata") & "\UnForm_9.0"
        ' Creates the per-user folder up front so that later writes to config.ini and the log have
        ' a place to go.
        If Not Directory.Exists(UserDataPath) Then Directory.CreateDirectory(UserDataPath)
        TempFolder = IO.Path.GetTempPath()
        HomeFolder = DirName(Application.ExecutablePath)

        ' this hack only necessary when debugging/running
        ' within Visual Studio. Will have no effect if
        ' application actually running from its installed location.
        If InStr(HomeFolder, "Visual Studio 2010") > 0 Then HomeFolder = "c:\tornerio\uf90\server"

        RuntimeFolder = HomeFolder & "\rt"
        LocalINI = UserDataPath & "\config.ini"
        LogFile = UserDataPath & "\uf90ss.log"
    End Sub

    ''' <summary>
    ''' Opens a web address or document with the desktop's opener. Mono's Process.Start hands
    ''' neither to xdg-open, so xdg-open is run directly when it fails, with a file path in this
    ''' system's form.
    ''' </summary>
    Public Sub OpenDocument(ByVal target As String)
        Try
            Process.Start(target)
        Catch ex As System.ComponentModel.Win32Exception
            ' Web addresses are left as they are, and only file paths have their backslashes
            ' turned into this system's separator.
            If Not target.Contains("://") Then target = target.Replace("\", Path.DirectorySeparatorChar)
            Process.Start("xdg-open", QUOTE & target & QUOTE)
        End Try
    End Sub

    Public Function BaseName(ByVal path As String) As String
        Dim i As Integer
        ' A forward slash wins, and a backslash is looked for only if there is no slash at all.
        ' For "c:\x\y.txt", i=5 gives "y.txt". With no separator, i=0 and the whole string is
        ' returned.
        i = InStrRev(path, "/")
        If i = 0 Then i = InStrRev(path, "\")
        Return Mid(path, i + 1)
    End Function

    Public Function DirName(ByVal path As String) As String
        Dim i As Integer
        ' Uses the same separator search as BaseName, but a name with no separator gives "" here.
        i = InStrRev(path, "/")
        If i = 0 Then i = InStrRev(path, "\")
        If i > 0 Then
            Return Mid(path, 1, i - 1)
        Else
            Return ""
        End If
    End Function

    Public Function FileExtension(ByVal path As String) As String
        Dim i As Integer
        ' Takes the last dot anywhere in the string, so "v1.2\file" yields "2\file".
        i = InStrRev(path, ".")
        If i > 0 Then
            Return LCase(Mid(path, i + 1)) ' lcase added 3/22/06
        Else
            Return ""
        End If
    End Function

    Public Function ForceExtension(ByVal path As String, ByVal extension As String) As String
        Dim i As Integer
        i = InStrRev(path, ".")
        ' Either "pdf" or ".pdf" is accepted. For "a.txt", Mid keeps "a." and then adds "pdf".
        If Left(extension, 1) = "." Then extension = Mid(extension, 2)
        If i > 0 Then
            Return Mid(path, 1, i) & extension
        Else
            Return path & "." & extension
        End If
    End Function

    Public Function TrimExtension(ByVal path As String) As String
        Dim i As Integer
        i = InStrRev(path, ".")
        If i > 0 Then
            ' Only the last extension is cut, so "report.tar.gz" becomes "report.tar".
            Return Left(path, i - 1)
        Else
            Return path
        End If
    End Function

End Module
