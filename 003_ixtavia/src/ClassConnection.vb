' Talks to a server over one blocking TCP socket using a length-prefixed request/reply protocol.
' Connect must run first: it opens the socket, sends a handshake with the connection type, and
' records the server's process id. After that, each public command method builds a two-letter
' opcode plus its fields and hands the string to docmd, which sends it and reads the whole reply
' before returning. Strings become bytes through code page 1252, and binary lengths and numbers
' are big-endian. Failures are returned as False, with the code and text left in lastError and
' lastErrorMessage for the caller to read.
Imports System.Net.Sockets, System.Text
Imports ixtavia.OpConBase

Public Class ClassConnection

    ''' <summary>
    ''' Holds the server's own error number from an "e" reply, 1024 after a socket exception, or
    ''' 1057 after any other exception. It is overwritten only on failure, so after a success it
    ''' still shows the previous error.
    ''' </summary>
    Public lastError As Integer
    Public lastErrorMessage As String

    ''' <summary>
    ''' Shared by every command. A reply is read on the same call that sent its command, so only one
    ''' command can be outstanding on this socket at a time.
    ''' </summary>
    Private mySocket As Socket = New Socket(System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp)

    ''' <summary>
    ''' Code page 1252 maps each character it covers to a single byte, so string lengths and byte
    ''' counts match in the length prefixes the commands build.
    ''' </summary>
    Private isoLatin1 As Encoding = System.Text.Encoding.GetEncoding(1252)

    Private myByte(-1) As Byte

    Private myConnectionType As OpConBase.enumConnectionType

    Private myHostName As String = "localhost"
    Private myPort As Integer = 27280
    ''' <summary>
    ''' Seconds; Connect multiplies it by 1000 for the socket's send and receive timeouts.
    ''' </summary>
    Private myTimeout As Single

    Private myInFile As String
    Private myOutFile As String
    Private myErrFile As String

    ''' <summary>
    ''' Set only by a successful Connect, from the handshake reply; otherwise it stays 0.
    ''' </summary>
    Private myServerPID As Long

    Public Sub New()
        ' NoDelay sends small command packets at once instead of holding them to coalesce, and
        ' Blocking makes Receive wait for data up to the timeout.
        With mySocket
            .NoDelay = True
            .Blocking = True
        End With
    End Sub

    Public ReadOnly Property IsConnected() As Boolean
        Get
            Return mySocket.Connected
        End Get
    End Property

    Public Property ConnectionType() As OpConBase.enumConnectionType
        Get
            Return myConnectionType
        End Get
        Set(ByVal Value As OpConBase.enumConnectionType)
            myConnectionType = Value
        End Set
    End Property

    Public Property HostName() As String
        Get
            Return myHostName

        End Get
        Set(ByVal Value As String)
            myHostName = Value

        End Set
    End Property

    Public Property Port() As Integer
        Get
            Return myPort
        End Get
        Set(ByVal Value As Integer)
            myPort = Value
        End Set
    End Property

    Public Property TimeOut() As Single
        Get
            Return myTimeout
        End Get
        Set(ByVal Value As Single)
            myTimeout = Value
        End Set
    End Property

    Public Property InputFile() As String
        Get
            Return myInFile
        End Get
        Set(ByVal Value As String)
            myInFile = Value
        End Set
    End Property

    Public Property OutputFile() As String
        Get
            Return myOutFile
        End Get
        Set(ByVal Value As String)
            myOutFile = Value
        End Set
    End Property

    Public Property ErrorFile() As String
        Get
            Return myErrFile
        End Get
        Set(ByVal Value As String)
            myErrFile = Value
        End Set
    End Property

    Public ReadOnly Property ServerPID() As Long
        Get
            Return myServerPID
        End Get
    End Property

    ''' <summary>
    ''' Builds only a generic text from the number, e.g. 2 gives "Error 2"; no server text is
    ''' available for server errors.
    ''' </summary>
    Private Function ErrorMessage(ByVal errnum As Integer) As String
        Return "Error " & errnum
    End Function

    ' Connect to the server
    Public Function Connect() As Boolean
        ' Reuses the stored host, port, type and timeout, which default to localhost and 27280
        ' unless properties were set.
        Return Connect(myHostName, myPort, myConnectionType, myTimeout)
    End Function

    ''' <summary>
    ''' Overwrites the stored settings before trying, so they reflect the last attempt even if it
    ''' fails.
    ''' </summary>
    Public Function Connect(ByVal HostName As String, ByVal Port As Integer, ByVal ConnectionType As OpConBase.enumConnectionType, ByVal Timeout As Single) As Boolean

        myHostName = HostName
        myPort = Port
        myConnectionType = ConnectionType
        myTimeout = Timeout

        Try
            With mySocket
                ' A Timeout of 0 gives socket timeouts of 0, which .NET treats as no timeout, so
                ' Receive can wait indefinitely.
                .ReceiveTimeout = Timeout * 1000
                .SendTimeout = Timeout * 1000
                .Connect(HostName, Port)
            End With
            Try
                Dim b(4) As Byte
                With mySocket
                    ' Handshake is "c" followed by the enum's integer value as decimal text, e.g.
                    ' type 2 sends "c2".
                    .Send(isoLatin1.GetBytes("c" + Convert.ToString(CInt(ConnectionType))))
                    .Receive(b)
                End With
                ' The first reply byte chooses the format: "e" plus four digits of an error
                ' number, "b" plus a four-byte big-endian process id, or else five decimal digits
                ' of process id.
                Select Case Convert.ToChar(b(0))
                    Case "e"c
                        ' E.g. reply "e0007" gives lastError 7 and lastErrorMessage "Error 7".
                        lastError = Val(isoLatin1.GetString(b, 1, 4))
                        lastErrorMessage = ErrorMessage(lastError)
                        ' Disconnect(True) leaves the socket reusable, so a later Connect can use
                        ' the same mySocket object.
                        mySocket.Disconnect(True)
                        Return False
                    Case "b"c
                        myServerPID = dec(b, 1, 4)
                        Return True
                    Case Else ' C/C++ client
                        myServerPID = Val(isoLatin1.GetString(b, 0, 5))
                        Return True
                End Select
            Catch ex As System.Net.Sockets.SocketException

                ' Failures after the TCP connect close the connection; the outer handler below
                ' does not, because a failure there can come before any connection exists.
                lastError = 1024
                lastErrorMessage = ex.Message
                mySocket.Disconnect(True)
                Return False
            Catch ex As Exception
                lastError = 1057
                lastErrorMessage = ex.Message
                mySocket.Disconnect(True)
                Return False
            End Try
        Catch ex As Exception
            lastError = 1057
            ' Keeps the full exception text, stack included, unlike the inner handlers, which keep
            ' only the message.
            lastErrorMessage = ex.ToString
            Return False
        End Try
    End Function

    ' Disconnect from the server
    Public Sub Disconnect()
        Try
            If mySocket.Connected Then
                ' Shutdown comes first so both directions close before the socket is disconnected
                ' for reuse; any exception is swallowed, so this never reports failure.
                mySocket.Shutdown(SocketShutdown.Both)
                mySocket.Disconnect(True)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ' Function to execute the command, and pick up the output if the command should return
    ' any.
    Public Function docmd(ByVal s As String, ByRef r As String, Optional ByVal SendLengthHeader As Boolean = True) As Boolean
        ' Sends one command and fills r with the reply body. It returns False with lastError set
        ' on a server "e" reply or any exception, and r stays empty in those cases.
        r = "" : Dim replyHeader(4) As Byte : Dim replyLength As UInt32 : Dim b() As Byte
        Dim cmd As Byte() = isoLatin1.GetBytes(s)
        Dim cmdLen(4) As Byte
        Dim totRead As Long
        ' The length header is always five bytes: up to 99999 it is zero-padded decimal text (42
        ' becomes "00042"); above that it is "b" plus four big-endian bytes (150000 becomes "b",
        ' 0, 2, 73, 240).
        If cmd.Length > 99999 Then
            cmdLen(0) = CByte(Asc("b"))
            Array.Copy(bin4(CType(cmd.Length, UInt32)), 0, cmdLen, 1, 4)
        Else
            cmdLen = isoLatin1.GetBytes(String.Format("{0:d5}", cmd.Length))
        End If

        Try
            ' With False only the raw command bytes go out, so the server must be able to tell its
            ' length without the header.
            If SendLengthHeader Then mySocket.Send(cmdLen)
            mySocket.Send(cmd)

            ' Get the return value
            mySocket.Receive(replyHeader)

            ' Determine the length and/or errorstring of the returned results
            Select Case Convert.ToChar(replyHeader(0))
                ' The reply header uses the same five-byte forms as the request header, plus the
                ' "e" form carrying a four-digit error number instead of a length.
                Case "e"c
                    lastError = Val(isoLatin1.GetString(replyHeader, 1, 4))
                    lastErrorMessage = ErrorMessage(lastError)
                    Return False
                Case "b"c
                    replyLength = dec(replyHeader, 1, 4)
                Case Else ' C/C++ client
                    ' Val reads the leading digits of the five-character text, e.g. "00012" gives
                    ' 12.
                    replyLength = Val(isoLatin1.GetString(replyHeader))
            End Select
            ' Read until the expected number of bytes has arrived.
            If replyLength > 0 Then
                ' Sizes the buffer to exactly replyLength so the loop below knows when the whole
                ' body has arrived.
                ReDim b(replyLength - 1)
                ' Receive blocks until data comes, within the socket's ReceiveTimeout; a server
                ' that closes before all of it has come ends the command with a socket error.
                While totRead < replyLength
                    Dim n As Integer = mySocket.Receive(b, totRead, replyLength - totRead, SocketFlags.None)
                    If n = 0 Then Throw New SocketException(SocketError.ConnectionReset)
                    totRead += n
                End While
                ' Decoded with the same code page, so each byte becomes one character and r.Length
                ' equals replyLength.
                r = isoLatin1.GetString(b)
            End If
            ' A zero-length reply counts as success with r left as "".
            Return True
        Catch ex As System.Net.Sockets.SocketException
            lastError = 1024
            lastErrorMessage = ex.ToString
            Return False
        Catch ex As Exception
            lastError = 1057
            lastErrorMessage = ex.ToString
            Return False
        End Try
    End Function

    ' Convert the first 4 chars of a 4 byte string to an integer
    Private Function dec(ByVal b() As Byte) As UInt32
        ' Reads up to four bytes as a big-endian number based on the array's size; an empty array
        ' (UBound -1) or more than four bytes gives 0.
        Select Case UBound(b)
            Case 0 : Return b(0)
            Case 1 : Return b(0) * 256 + b(1)
            ' The Double literals keep the larger products out of Integer arithmetic, where 128 *
            ' 16777216 would overflow before the result is converted to UInt32.
            Case 2 : Return b(0) * 65536.0 + b(1) * 256 + b(2)
            Case 3 : Return b(0) * 16777216.0 + b(1) * 65536.0 + b(2) * 256 + b(3)
            Case Else : Return 0
        End Select
    End Function

    ''' <summary>
    ''' Same big-endian decoding, taken from numBytes bytes starting at startIdx, e.g. bytes 0, 0,
    ''' 1, 4 at startIdx 1 give 260.
    ''' </summary>
    Private Function dec(ByVal b() As Byte, ByVal startIdx As Integer, ByVal numBytes As Integer) As UInt32
        Select Case numBytes - 1
            Case 0 : Return b(startIdx)
            Case 1 : Return b(startIdx) * 256 + b(startIdx + 1)
            Case 2 : Return b(startIdx) * 65536.0 + b(1 + startIdx) * 256 + b(startIdx + 2)
            Case 3 : Return b(startIdx) * 16777216.0 + b(1 + startIdx) * 65536.0 + b(startIdx + 2) * 256 + b(startIdx + 3)
            Case Else : Return 0
        End Select
    End Function

    Private Function dec(ByVal s As String) As UInt32
        ' Encodes the string first, so each character supplies one byte, e.g. the two characters
        ' with codes 1 and 0 give 256.
        Return dec(isoLatin1.GetBytes(s))
    End Function

    ' Create a 2 char string from the low 2 byte integer
    Private Function bin2(ByVal n As UInt16) As Byte()
        ' High byte first, e.g. 300 gives bytes 1 and 44 (1 * 256 + 44).
        Dim b(1) As Byte : b(0) = Int(n / 256)
        b(1) = n Mod 256
        Return b
    End Function

    Private Function bin2str(ByVal n As UInt16) As String
        Return isoLatin1.GetString(bin2(n))
    End Function

    ' Create a 4 char string from the low 4 byte integer
    Private Function bin4(ByVal n As UInt32) As Byte()
        ' Peels off bytes from the most significant down, e.g. 150000 gives 0, 2, 73, 240.
        Dim b(3) As Byte : b(0) = Int(n / 16777216.0) : Dim l As UInt32 = n Mod 16777216.0
        b(1) = Int(l / 65536.0) : l = l Mod 65536.0
        b(2) = Int(l / 256) : l = l Mod 256
        b(3) = l
        Return b
    End Function

    Private Function bin4str(ByVal n As UInt32) As String
        Return isoLatin1.GetString(bin4(n))
    End Function

    ' Create a 6 char string from the low 6 byte integer
    Private Function bin6(ByVal n As UInt64) As Byte()
        ' Same scheme for six bytes, dividing by 2^40, 2^32, 2^24, 2^16 and 256 in turn, so only
        ' the low 48 bits of n are represented.
        Dim b(5) As Byte : b(0) = Int(n / 1099511627776.0) : Dim l As UInt64 = n Mod 1099511627776.0
        b(1) = Int(l / 4294967296.0) : l = l Mod 4294967296.0
        b(2) = Int(l / 16777216.0) : l = l Mod 16777216.0
        b(3) = Int(l / 65536.0) : l = l Mod 65536.0
        b(4) = Int(l / 256) : l = l Mod 256
        b(5) = l
        Return b
    End Function

    Private Function bin6str(ByVal n As UInt64) As String
        Return isoLatin1.GetString(bin6(n))
    End Function

    ' Commands
    ' a1 - Open library - Execute when OpenLib is called
    ' a2 - Open catalog - Execute when OpenCat is called
    ' a3 - Open document storage - Execute when OpenDoc is called
    ' dr - Directory - Execute when GetDirectory is called
    ' gg - Get global - Execute when GetGbl is called
    ' is - Information statistics - Execute when InfoStats is called
    ' tm - Template - Execute when SetTmpl is called
    ' xr - Read file - Execute when GetFile is called
    ' u1 - Init job - Execute when InitJob is called
    ' u2 - Run job - Execute when ExecJob is called
    ' u3 - Job status - Execute when GetJobStatus is called
    ' ur - Rename file - Execute when RenameFile is called
    ' ue - Erase file - Execute when EraseFile is called
    ' up - Put document
    Public Function GetVersion(ByRef message As String) As Boolean
        ' Sends the bare opcode with no fields; the whole reply body is returned as the message.
        Return docmd("uv", message)
    End Function

    Public Function GetGbl(ByVal GblName As String, ByRef Value As String) As Boolean
        ' The name is prefixed with its length as a single character, so names must be shorter
        ' than 256 characters for the prefix to hold the length.
        Value = ""
        ' gg - global_get
        Dim cmd As String = "gg" & Chr(Len(GblName)) & GblName
        Return docmd(cmd, Value)
    End Function

    ' SetGbl
    ' Set a named global to the value passed
    '
    ' gs<CHR:vlen><VAR:name><SHORT:vlen><VAR:value>
    ' <CHR:1 byte length>Global name<INT16:2 byte length>Global value
    '
    ' Returns status accordingly
    Public Function SetGbl(ByVal GblName As String, ByVal Value As String) As Boolean
        ' Passing "" to docmd's ByRef parameter gives it a temporary variable, so the reply is
        ' discarded and only the success flag is returned. bin2str takes a UInt16, so a value
        ' longer than 65535 characters cannot be converted.
        Dim cmd As String = "gs" & Chr(Len(GblName)) & GblName & bin2str(Len(Value)) & Value
        Return docmd(cmd, "")
    End Function

    ' FileOpen
    ' Open a file and get the FileID for that file
    '
    ' op<CHR:vlen><VAR:FileName>
    '
    ' Returns
    '     <CHR:1byte>FileID
    Public Function FileOpen(ByVal FileName As String, ByRef Chan As Integer) As Boolean
        Dim Value As String = ""
        Chan = 0
        Dim cmd As String = "op" & Chr(Len(FileName)) & FileName
        If docmd(cmd, Value) Then
            ' The channel is the character code of the reply's first character, so the reply must
            ' not be empty.
            Chan = Asc(Value)
            Return True
        Else
            Return False
        End If
    End Function

    ' FileClose
    ' Close the designated file
    '
    ' cl<CHR:file number>
    '
    ' Returns status accordingly
    Public Function FileClose(ByVal chan As Integer) As Boolean
        Dim ret As String = ""
        ' The channel is sent as one character, so only channel numbers 0 to 255 are meaningful.
        Dim cmd As String = "cl" & Chr(chan)
        If docmd(cmd, ret) Then Return True Else Return False
    End Function

    ' SetTmpl
    Public Function SetTmpl(ByVal chan As Integer, ByVal tmpl As String) As Boolean
        Dim ret As String = ""
        ' Layout is one-character channel, two-byte big-endian template length, then the template.
        Dim cmd As String = "tm" & Chr(chan) & bin2str(Len(tmpl)) & tmpl
        If docmd(cmd, ret) Then Return True Else Return False
    End Function

    'ReadFld reads a multi-value field that is not involved in index linked list and return
    'values in an array.
    Public Function ReadFld(ByVal chan As Integer, ByVal ky As String, ByVal knum As Integer, ByVal flds As String, ByRef values() As String) As Boolean
        Dim ret As String = ""
        Dim vsize As Integer
        Dim idx As Integer
        ReDim values(-1)
        idx = 0
        ' Layout: channel, key number, one-character key length, key, two-byte length of the field
        ' list, field list. Results come back in one reply.
        Dim cmd As String = "fr" & Chr(chan) & Chr(knum) & Chr(Len(ky)) & ky & bin2str(Len(flds)) & flds
        If docmd(cmd, ret) Then
            ' The reply is a run of two-byte big-endian lengths, each followed by its value. E.g.
            ' 0,3,"abc",0,1,"x" gives {"abc","x"}: after the first value, ret restarts at Mid(ret,
            ' 6).
            While ret > ""
                vsize = dec(Left(ret, 2))
                ReDim Preserve values(idx)
                values(idx) = Mid(ret, 3, vsize)
                idx += 1
                ret = Mid(ret, 3 + vsize)
            End While
            Return True
        End If
        Return False
    End Function

    Public Function ReadFldNext(ByVal chan As Integer, ByVal flds As String, ByRef ky As String, ByRef values() As String) As Boolean
        Dim ret As String = ""
        Dim vsize As Integer
        Dim idx As Integer
        ReDim values(-1)
        idx = 0
        Dim cmd As String = "fn" & Chr(chan) & bin2str(Len(flds)) & flds
        If docmd(cmd, ret) Then
            ' This reply starts with a one-character key length and the key, which is handed back
            ' in ky; the field values follow in the same form ReadFld parses.
            vsize = Asc(Left(ret, 1))
            ky = Mid(ret, 2, vsize)
            ret = Mid(ret, 2 + vsize)
            While ret > ""
                vsize = dec(Left(ret, 2))
                ReDim Preserve values(idx)
                values(idx) = Mid(ret, 3, vsize)
                idx += 1
                ret = Mid(ret, 3 + vsize)
            End While
            Return True
        End If
        Return False
    End Function


    Public Function ReadBinary(ByVal chan As Byte, ByVal Offset As UInt32, ByVal Length As UInt16, ByRef Value As String) As Long
        Dim ret As String = ""
        ' Offset and Length are both sent as four big-endian bytes. The return is a Long: -1 on
        ' success and 0 on failure.
        Dim cmd As String = "br" & Chr(chan) & bin4str(Offset) & bin4str(Length)
        Value = ""
        If docmd(cmd, ret) Then
            Value = ret
            Return -1
        Else
            Return 0
        End If
    End Function

    Public Function CancelJob(ByVal jobid As String) As Boolean
        Dim ret As String = ""
        ' The job id is not length-prefixed; it runs to the end of the command, and docmd's header
        ' marks that end.
        Dim cmd As String = "j2" & jobid
        If docmd(cmd, ret) Then Return True Else Return False
    End Function

    Public Function EraseFile(ByVal FileName As String) As Boolean
        Dim ret As String = ""
        ' Same unprefixed layout as CancelJob, with the file name filling the rest of the command.
        Dim cmd As String = "ue" & FileName
        If docmd(cmd, ret) Then Return True Else Return False
    End Function

    Public Function StringFile(ByVal FileName As String) As Boolean
        Dim ret As String = ""
        Dim cmd As String = "us" & FileName
        If docmd(cmd, ret) Then Return True Else Return False
    End Function

    Public Function CopyFile(ByVal FromFile As String, ByVal ToFile As String) As Boolean
        Dim ret As String = ""
        ' Each name carries its own one-character length prefix, so both names must fit a
        ' single-byte length.
        Dim cmd As String = "uc" & Chr(Len(FromFile)) & FromFile & Chr(Len(ToFile)) & ToFile
        If docmd(cmd, ret) Then Return True Else Return False
    End Function

    Public Function RenameFile(ByVal FromFile As String, ByVal ToFile As String) As Boolean
        Dim ret As String = ""
        Dim cmd As String = "ur" & Chr(Len(FromFile)) & FromFile & Chr(Len(ToFile)) & ToFile
        If docmd(cmd, ret) Then Return True Else Return False
    End Function

    ' OpenLib
    ' Open a Library to be able to access a collection of files
    Public Function OpenLib(ByVal FileName As String, ByRef DatChan As Integer) As Boolean
        Dim ret As String = ""
        DatChan = 0
        Dim cmd As String = "a1" & Chr(Len(FileName)) & FileName
        If docmd(cmd, ret) Then
            ' Same channel rule as FileOpen: the code of the reply's first character.
            DatChan = Asc(ret)
            Return True
        Else
            Return False
        End If
    End Function

    ' OpenCat
    ' Open the ufd catalog
    Public Function OpenCat(ByVal FileName As String, ByRef CatChan As Integer) As Boolean
        Dim ret As String = ""
        CatChan = 0
        Dim cmd As String = "a2" & Chr(Len(FileName)) & FileName
        If docmd(cmd, ret) Then
            CatChan = Asc(ret)
            Return True
        Else
            Return False
        End If
    End Function

    Public Function OpenDoc(ByVal FileName As String, ByRef DocChan As Integer) As Boolean
        Dim ret As String = ""
        DocChan = 0
        Dim cmd As String = "a3" & Chr(Len(FileName)) & FileName
        If docmd(cmd, ret) Then
            DocChan = Asc(ret)
            Return True
        Else
            Return False
        End If
    End Function

    Public Function SetFilter(ByVal chan As Byte, ByVal filter As String) As Boolean
        Dim ret As String = ""
        Dim cmd As String = "sf" & Chr(chan) & bin2str(Len(filter)) & filter
        If docmd(cmd, ret) Then Return True Else Return False
    End Function

    Public Function PutDoc(ByVal LibPath As String, _
                           ByVal DocType As String, _
                           ByVal DocID As String, _
                           ByVal DTM As String, _
                           ByVal Title As String, _
                           ByVal EntityID As String, _
                           ByVal Notes As String, _
                           ByVal Categories As String, _
                           ByVal Keywords As String, _
                           ByVal Links As String, _
                           ByVal SubID As String, _
                           ByVal SubTitle As String, _
                           ByVal SubDTM As String, _
                           ByVal PathName As String, _
                           ByRef ErrMsg As String) As Boolean
        ' ErrMsg is only cleared here; failure details are left in lastError and lastErrorMessage.
        ErrMsg = ""
        Dim ret As String = ""
        Dim cmd As String = "up" & Chr(Len(LibPath)) & LibPath
        cmd &= Chr(Len(DocType)) & DocType
        cmd &= Chr(Len(DocID)) & DocID
        cmd &= Chr(Len(DTM)) & DTM
        cmd &= Chr(Len(Title)) & Title
        cmd &= Chr(Len(EntityID)) & EntityID
        ' The four free-text fields get two-byte lengths, so they can run up to 65535 characters,
        ' while the others are limited to single-byte lengths.
        cmd &= bin2str(Len(Notes)) & Notes
        cmd &= bin2str(Len(Categories)) & Categories
        cmd &= bin2str(Len(Keywords)) & Keywords
        cmd &= bin2str(Len(Links)) & Links
        cmd &= Chr(Len(SubID)) & SubID
        cmd &= Chr(Len(SubTitle)) & SubTitle
        cmd &= Chr(Len(SubDTM)) & SubDTM
        cmd &= Chr(Len(PathName)) & PathName

        If docmd(cmd, ret) Then Return True Else Return False

    End Function

    ' GetFile
    Public Function GetFile(ByVal FileName As String, ByRef FileData As String) As Boolean
        Dim ret As String = ""
        Dim offset As Long = 0
        ' The file is read in requests of up to 30000 characters, each command giving offset,
        ' size, then the name.
        Dim size As Long = 30000
        Dim sb As StringBuilder = New StringBuilder
        FileData = ""
        Do While 1 = 1
            Dim cmd As String = "xr" & bin4str(offset) & bin4str(size) & Chr(Len(FileName)) & FileName
            If Not docmd(cmd, ret) Then
                ' The loop ends only through an error reply. Code 2 ends a complete read; any
                ' other error returns False and FileData stays "".
                If lastError = 2 Then      ' Error 2 is EOF, all OK
                    Exit Do
                Else                ' Some other error - return false
                    Return False
                End If
            Else
                sb.Append(ret)
                ' Advances by the characters actually returned, so a short chunk is followed by a
                ' request at the next unread offset.
                offset += ret.Length
            End If
        Loop
        ' Return the file if desired
        FileData = sb.ToString
        Return True
    End Function

    ' PutFile
    Public Function PutFile(ByVal FileName As String, ByVal FileData As String) As Boolean
        Dim ret As String = ""
        Dim size As Long = 30000
        Dim chunk As String
        Dim offset As Long = 0
        chunk = ""
        Dim cmd As String
        ' Chunks start at 1-based positions 1, 30001, ..., and each is sent with a 0-based offset
        ' of i - 1. E.g. 65000 characters go as 30000 at 0, 30000 at 30000 and 5000 at 60000. An
        ' empty FileData sends nothing and returns True.
        For i As Long = 1 To Len(FileData) Step size
            chunk = Mid(FileData, i, size)
            cmd = "xw" & bin4str(i - 1) & bin4str(Len(chunk)) & Chr(Len(FileName)) & FileName
            cmd &= chunk
            If Not docmd(cmd, ret) Then
                Return False
            End If
        Next
        Return True
    End Function

    ' GetDirectory
    ' Returns file list for designated folder
    Public Function GetDirectory(ByVal DirectoryName As String, ByRef FileList() As String) As Boolean
        Dim ret As String = ""
        Dim cmd As String = "dr" & Chr(Len(DirectoryName)) & DirectoryName
        ReDim FileList(-1)
        If docmd(cmd, ret) Then
            ' Entries are separated by line feeds. An empty reply gives an array with one empty
            ' string rather than an empty array.
            FileList = Split(ret, vbLf)
            Return True
        End If
        Return False
    End Function

    ' ReadRec
    ' gets the record pointed to by the key passed
    '
    ' rr<
    '    <CHR:file number>
    '    <CHR:key number>
    '    <CHR:keylength>
    '    <VAR:Key>
    ' <
    '    <INT16:record length>
    '    <VAR:record>
    ' returns True if record found, False if record not found
    Public Function ReadRec(ByVal chan As Integer, ByVal Key As String, ByVal knum As Integer, ByRef record As String) As Boolean
        ' The key number selects which key the server looks the record up by.
        Dim cmd As String = "rr" & Chr(chan) & Chr(knum) & Chr(Len(Key)) & Key
        record = ""
        Dim ret As String = ""
        If docmd(cmd, ret) Then
            record = ret
            Return True
        End If
        Return False
    End Function

    ' WriteRec
    Public Function WriteRec(ByVal chan As Integer, ByVal Key As String, ByVal record As String) As Boolean
        ' The key gets a one-character length and the record a two-byte length, so records are
        ' limited to 65535 characters.
        Dim cmd As String = "wr" & Chr(chan) & Chr(Len(Key)) & Key & bin2str(Len(record)) & record
        Dim ret As String = ""
        If docmd(cmd, ret) Then Return True Else Return False
    End Function

    ' RemoveRec
    Public Function RemoveRec(ByVal chan As Integer, ByVal Key As String) As Boolean
        Dim cmd As String = "rm" & Chr(chan) & Chr(Len(Key)) & Key
        Dim ret As String = ""
        If docmd(cmd, ret) Then Return True Else Return False
    End Function

    ' InitJob
    Public Function InitJob(ByRef jobid As String) As Boolean
        Dim ret As String = ""
        Dim cmd As String = "u1"
        jobid = ""
        If docmd(cmd, ret) Then
            ' The whole reply body is kept as the job id, unparsed.
            jobid = ret
            Return True
        Else
            Return False
        End If
    End Function

    ' Get information about the file/record count
    Public Function InfoStats(ByVal chan As Integer, ByRef KeySize As Integer, ByRef RecSize As Integer, ByRef BytesOrRecs As Long) As Boolean
        Dim ret As String = ""
        Dim cmd As String = "is" & Chr(chan)
        If docmd(cmd, ret) Then
            ' The reply holds three fields, each a one-character length followed by decimal text.
            ' E.g. 2,"32",3,"128",1,"5" gives KeySize 32, RecSize 128 and BytesOrRecs 5.
            KeySize = Val(Mid(ret, 2, Asc(Left(ret, 1))))
            ret = Mid(ret, 2 + Asc(Left(ret, 1)))
            RecSize = Val(Mid(ret, 2, Asc(Left(ret, 1))))
            ret = Mid(ret, 2 + Asc(Left(ret, 1)))
            BytesOrRecs = Val(Mid(ret, 2, Asc(Left(ret, 1))))
            Return True
        Else
            Return False
        End If
    End Function

    ' ExecJob
    Public Function ExecJob() As Boolean
        Dim ret As String = ""
        Dim cmd As String = "u2"
        If docmd(cmd, ret) Then Return True Else Return False
    End Function

    ' GetJobStatus
    Public Function GetJobStatus(ByRef JobStatusCode As String, ByRef TotalBytes As Long, ByRef ProcessedBytes As Long) As Boolean
        Dim ret As String = ""
        Dim cmd As String = "u3"
        If docmd(cmd, ret) Then
            JobStatusCode = Left(ret, 1)
            ' Characters 2 to 5 and 6 to 9 are four-byte big-endian counts. A shorter reply lets
            ' dec decode fewer bytes, and none gives 0.
            TotalBytes = dec(Mid(ret, 2, 4))
            ProcessedBytes = dec(Mid(ret, 6, 4))
            Return True
        Else
            Return False
        End If
    End Function

    ' CloseJob
    Public Function CloseJob() As Boolean
        Dim ret As String = ""
        Dim cmd As String = "u4"
        If docmd(cmd, ret) Then Return True Else Return False
    End Function

    ''' <summary>
    ''' The Boolean results convert to the Long return, so success is -1 and failure is 0; callers
    ''' test it as nonzero.
    ''' </summary>
    Public Function OpenJobHistory(ByRef chan As Byte) As Long
        Dim ret As String = ""
        Dim cmd As String = "j1"
        chan = 0
        If docmd(cmd, ret) Then
            chan = Asc(ret)
            Return True
        Else
            Return False
        End If
    End Function

    ' Get a listing of the jobs history
    Public Function GetJobsHistory(ByVal StartingJob As UInt64, ByRef History As String) As Boolean
        Dim chan As Byte
        Dim ky As String
        Dim v() As String = {}
        ' The same list serves as the field request to the server and as the header row of
        ' History.
        Dim fields As String = "id,date,time,clientuser,inputsize,inputread,page,status,ruleset,driver,clientname,clientip,msg"
        History = Replace(fields, ",", vbTab) & vbCrLf
        ' The job number is sent as a six-byte big-endian key.
        ky = bin6str(StartingJob)
        If OpenJobHistory(chan) Then
            ' The first row comes from a keyed read on key number 0; ReadFldNext then follows from
            ' there until it fails. Each row is tab-joined and ends with CRLF.
            If ReadFld(chan, ky, 0, fields, v) Then History &= String.Join(vbTab, v) & vbCrLf
            While ReadFldNext(chan, fields, ky, v)
                History &= String.Join(vbTab, v) & vbCrLf
            End While
            ' The channel is closed before returning True, even when no rows were read; History
            ' then holds just the header row.
            FileClose(chan)
            Return True
        Else
            Return False
        End If
    End Function

    ' Get a listing of jobs history for job ID (normally one)
    Public Function GetJobHistory(ByVal JobID As UInt64, ByRef History As String) As Boolean
        Dim chan As Byte
        Dim ky As String
        Dim v() As String = {}
        Dim fields As String = "id,date,time,clientuser,inputsize,inputread,page,status,ruleset,driver,clientname,clientip,msg"
        ky = bin6str(JobID)
        If OpenJobHistory(chan) Then
            ' Only the record for this key is read. If the read fails, History is left with
            ' whatever the caller passed in, yet True is still returned.
            If ReadFld(chan, ky, 0, fields, v) Then History = String.Join(vbTab, v)
            FileClose(chan)
            Return True
        Else
            History = ""
            Return False
        End If
    End Function
End Class
