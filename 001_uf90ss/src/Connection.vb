Imports System.Net.Sockets
Imports System.IO
Imports System.Text
Imports System.ComponentModel
Imports Microsoft.Win32
Imports Ionic.Zlib


Public Class Connection
    Private txtbox As System.Windows.Forms.TextBox
    Private DBConnections As New Dictionary(Of String, ADODB.Connection)

    Public WithEvents Sock As Socket

    Public WithEvents Bkg As BackgroundWorker
    Private buf(-1) As Byte
    Private jobno As Integer
    Private deflatehdr As Byte()


    Public Sub ParseBuffer(ByRef buf() As Byte)
        'Parse the buffer
        'We need at least the length and the command char
        Dim starttime As Date
        Try
            Dim hdrlen As UInt32
            Dim remaining As UInt32
            Dim jobBytes(-1) As Byte
            Dim trans(-1) As Byte

            hdrlen = 0

            If buf.Length < 4 Then
                Exit Sub
            End If
            hdrlen = Dec4(buf)
            If buf.Length < hdrlen + 4 Then Exit Sub

            ReDim Preserve jobBytes(3)
            System.Buffer.BlockCopy(buf, 4, jobBytes, 0, 4)
            jobno = Dec4(jobBytes)

            ReDim Preserve trans(hdrlen - 5)
            System.Buffer.BlockCopy(buf, 8, trans, 0, hdrlen - 4)
            If buf.Length > 4 + hdrlen Then
                remaining = buf.Length - hdrlen - 4
                Buffer.BlockCopy(buf, 4 + hdrlen, buf, 0, remaining)
                ReDim Preserve buf(remaining - 1)
            Else
                ReDim Preserve buf(-1)
            End If

            'Parse the transaction.
            'First starts with a character that tells us the transaction.
            If LogDetail Then
                starttime = Now
            End If
            Select Case New String(Encoding.ASCII.GetChars(trans, 0, 1))
                Case "1"
                    DoMagick(trans)
                Case "2"
                    DoGhostscript(trans)
                Case "f"
                    DoMsFax(trans)
                Case "t"
                    DoTextImage(trans)
                Case "c"
                    DoDBConnect(trans)
                Case "e"
                    DoDBExecute(trans)
            End Select
            If LogDetail Then
                Dim elapsed As TimeSpan = Now.Subtract(starttime)
                LogMsg(GetMsg("Main", "logtimer", "").Replace("@seconds", elapsed.TotalSeconds.ToString))
            End If

        Catch ex As Exception
            ErrorReply(ex.Message)
        End Try

    End Sub

    Public Sub New()
    End Sub

    Public Sub Start()
        '
        'Create the background worker thread
        '
        Bkg = New BackgroundWorker
        Bkg.WorkerReportsProgress = True  'We will post messages to the main display
        Bkg.WorkerSupportsCancellation = True
        Bkg.RunWorkerAsync()
    End Sub

    Private Sub Bkg_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles Bkg.DoWork
        Dim worker As BackgroundWorker = sender
        Dim bytesreceived As Integer
        Dim recvbuffer(-1) As Byte
        Dim clientSocket As Socket

        '
        'We will sit in here and receive data from the socket
        '
        While True

            If Bkg.CancellationPending Then
                Exit While
            End If
            clientSocket = Sock
            If Not clientSocket.Connected Then
                Exit While
            End If
            ReDim recvbuffer(clientSocket.ReceiveBufferSize)
            Try
                bytesreceived = clientSocket.Receive(recvbuffer)
                If bytesreceived = 0 Then
                    Exit While
                End If
            Catch ex As Exception
                Continue While
            End Try
            'Parse the received data
            '
            ReDim Preserve buf(buf.Length - 1 + bytesreceived)
            ReDim Preserve recvbuffer(bytesreceived - 1)
            recvbuffer.CopyTo(buf, buf.Length - bytesreceived)
            'One receive may hold more than one whole frame: each is parsed in turn
            Dim before As Integer
            Do
                before = buf.Length
                ParseBuffer(buf)
            Loop While buf.Length > 0 And buf.Length < before
            clientSocket = Nothing
            Threading.Thread.Sleep(100)
        End While
        Try
            '
            'The other end wants to be disconnected
            '
            Sock.Close()

            '
            'Close any open connections to databases
            '
            For Each conn As ADODB.Connection In DBConnections.Values
                conn.Close()
            Next
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Bkg_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles Bkg.ProgressChanged
        If e.ProgressPercentage = 1 Then
            LogMsg(e.UserState.ToString)
        End If
        If e.ProgressPercentage = 99 Then
            MsgBox("Closing socket")
        End If
    End Sub

    Private Sub Bkg_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles Bkg.RunWorkerCompleted
        '
        'Remove this connection from the list
        '
        Connections.Remove(Me)
    End Sub
    Private Sub SplitTrans(buf() As Byte, hdrlen As Integer, ByRef hdr As String, ByRef content() As Byte)
        Dim buflen As Integer = buf.Length
        Dim byteheader(-1) As Byte

        ReDim Preserve byteheader(hdrlen - 1)
        ReDim Preserve content(buflen - hdrlen - 1)

        Buffer.BlockCopy(buf, 0, byteheader, 0, hdrlen)
        Buffer.BlockCopy(buf, hdrlen, content, 0, buflen - hdrlen)

        'The header is a String
        hdr = isoLatin1.GetString(byteheader)
    End Sub

    Private Function Compress(ucp() As Byte) As Byte()
        Return ZlibStream.CompressBuffer(ucp)
    End Function

    Private Function Decompress(cmp() As Byte) As Byte()
        Return ZlibStream.UncompressBuffer(cmp)
    End Function

    Private Sub Reply(buf() As Byte)
        'Send a reply back.  We send the UInt32 length followed by the data
        Try
            Sock.Send(Bin4(buf.Length))
            Sock.Send(buf)
        Catch ex As Exception
            LogMsg(GetMsg("Main", "logsenderr", "").Replace("@msg", ex.Message))
        End Try

    End Sub
    Private Sub ErrorReply(msg As String)
        'Send back an error reply as a string
        Dim errmsg As String = "Error: " & jobno & " " & msg
        LogMsg(errmsg)

        Try
            Sock.Send(Bin4(Len(errmsg)))
            Sock.Send(isoLatin1.GetBytes(errmsg.ToCharArray))

        Catch ex As Exception
            LogMsg(GetMsg("Main", "logsenderr", "").Replace("@msg", ex.Message))
        End Try

    End Sub
    Private Sub DoMagick(trans() As Byte)
        '
        ' Calls ImageMagick to convert the input file to ouput files
        '
        'command lines may look like:
        ' c:\imagemagick\convert.exe -density 200x200 %i %o
        ' c:\imagemagick\convert.exe +antialias -density 200x200 -geometry 1536x1536 %i %o
        'The template input file has name %i and the output file(s) have name %o.
        'If %o is "somename-%d.tif" then we have multiple output files, one for each page of the input
        'In this case we read all the output files and consolidate them into one stream to send back
        Dim inbuffer(-1) As Byte
        Dim hdr As String = ""
        Dim infilename As String
        Dim outfilename As String
        SplitTrans(trans, 400, hdr, inbuffer)

        '
        Dim infile As String = Trim(Mid(hdr, 2, 64))
        Dim outtype As String = Trim(Mid(hdr, 66, 5))
        Dim MagickType As Byte() = isoLatin1.GetBytes(Mid(hdr, 1, 3).ToCharArray)
        Dim width As Long = Dec3(isoLatin1.GetBytes(Mid(hdr, 71, 3).ToCharArray))
        Dim height As Long = Dec3(isoLatin1.GetBytes(Mid(hdr, 74, 3).ToCharArray))
        Dim cmp As String = Mid(hdr, 77, 1)
        Dim Depth As Integer = Dec2(isoLatin1.GetBytes(Mid(hdr, 78, 2).ToCharArray))
        Dim resolution As Double = Val(Mid(hdr, 80, 5))
        Dim units As Integer = Val(Mid(hdr, 85, 4))
        Dim template As String
        Dim multiple As Boolean = Val(Mid(hdr, 89, 1))
        Dim idx As Integer

        template = Trim(Mid(hdr, 90, 200))

        Dim convertPath As String = ""
        convertPath = ReadINI(LocalINI, "Config", "magick", "")
        If convertPath = "" Then
            ErrorReply(GetMsg("Main", "logmagickreq", ""))
            Exit Sub
        End If

        LogMsg(jobno & ":" & infile & "=" & outtype & "," & width & "x" & height)

        Try

            If cmp = "1" Then inbuffer = Decompress(inbuffer)

            'We will replace contents of the input file with our transmission data
            infilename = FileExtension(infile)
            If infilename = "" Then
                infilename = "dat"
            End If
            infilename = TempFolder & Guid.NewGuid.ToString & "." & infilename

            'Now write the data into the input file

            File.WriteAllBytes(infilename, inbuffer)

            'The output file could be temporary.  Let's build a name for it
            If multiple Then
                outfilename = TempFolder & Guid.NewGuid.ToString & "-%d." & outtype
            Else
                outfilename = TempFolder & Guid.NewGuid.ToString & "." & outtype
            End If

            'Make sure the template does not contain redirection.
            'If some one wants to capture the stderr tlevel data
            'then allow it in the INPUT.INI file, but don't
            'just pass it through from the web app.
            idx = template.IndexOf("2>")
            If idx > 0 Then
                template = template.Substring(0, idx - 1)
            End If
            idx = template.IndexOf(">")
            If idx > 0 Then
                template = template.Substring(0, idx - 1)
            End If

            'Swap in the tokens for the command line arguments
            template = template.Replace("%d", Depth.ToString)   'depth
            template = template.Replace("%i", infilename)
            template = template.Replace("%o", outfilename)
            template = template.Replace("%x", width.ToString)   'x dimension
            template = template.Replace("%y", height.ToString)  'y dimension
            template = template.Replace("%r", units.ToString)
            template = template.Replace("%g", resolution.ToString)


            Shell(convertPath & " " & template, AppWinStyle.Hide, True)

            'We no longer need the input file
            File.Delete(infilename)
            Dim answer() As Byte
            If Not multiple Then
                'Pick up the results file and send it back
                answer = File.ReadAllBytes(outfilename)
                'It is probably a TIFF file.  Since it was potentially a temporary file we should delete it

                File.Delete(outfilename)
                '
                'Compress it if we were asked to
                '
                If cmp = "1" Then
                    answer = Compress(answer)
                End If
                Reply(answer)
            Else
                'Multiple output files.  Concatenate them together and return them all in a single response
                '
                Dim multiBuffer(-1) As Byte
                Dim multiData(-1) As Byte
                Dim pagecnt As Integer = 0
                Dim offset As Integer = 0
                Dim filename As String = ""

                Do
                    filename = outfilename.Replace("%d", pagecnt.ToString)
                    'Does this file exist?
                    If Not File.Exists(filename) Then Exit Do
                    multiData = File.ReadAllBytes(filename)
                    ReDim Preserve multiBuffer(offset + 4 + multiData.Length - 1)
                    Buffer.BlockCopy(Bin4(multiData.Length), 0, multiBuffer, offset, 4)
                    Buffer.BlockCopy(multiData, 0, multiBuffer, offset + 4, multiData.Length)
                    offset += 4 + multiData.Length
                    File.Delete(filename)
                    pagecnt += 1


                Loop

                'We have processed all of the files
                '
                'Compress it if we were asked to
                '
                If cmp = "1" Then
                    multiBuffer = Compress(multiBuffer)
                End If
                Reply(multiBuffer)
            End If


        Catch ex As Exception
            ErrorReply(ex.Message)

        End Try

    End Sub

    Private Sub DoGhostscript(trans() As Byte)
        Dim hdr As String = ""
        Dim inbuffer(-1) As Byte
        'Decode the first part of the transmission
        SplitTrans(trans, 50, hdr, inbuffer)

        'Copy out the header structure
        Dim device As String = Trim(Mid(hdr, 2, 10))
        Dim multipage As Boolean = Mid(hdr, 12, 1)
        Dim resolution As Integer = Val(Mid(hdr, 13, 4))
        Dim width As Long = 0
        Dim height As Long = 0
        If Mid(hdr, 17, 2) <> "  " Then
            width = Dec2(isoLatin1.GetBytes(Mid(hdr, 17, 2).ToCharArray))
            'Width is now in hundreths of an inch
            height = Dec2(isoLatin1.GetBytes(Mid(hdr, 19, 2).ToCharArray))
            'Height is now in hundreths of an inch
        End If
        Dim cmp As String = Mid(hdr, 21, 1)
        Dim pagenum As Long = Val(Mid(hdr, 22, 5))

        Dim gstempname As String
        Dim gstempfilename As String
        Dim pdffilename As String
        Dim Ghostscript As String
        Dim ext As String
        Dim template As String
        Dim output(-1) As Byte

        Ghostscript = ReadINI(LocalINI, "Config", "ghostscript", "")
        If Ghostscript = "" Then
            ErrorReply(GetMsg("Main", "loggsreq", ""))
            Exit Sub
        End If


        'Uncompress the data if we were asked to
        If cmp = "1" Then inbuffer = Decompress(inbuffer)

        'The ext is the file extension.  An ext of  %d is special ..it specifies writing multiple files,
        'one for each page of the rendering.
        If multipage Then
            ext = "-%d"
        Else
            ext = ""
        End If


        'Horray for plan 9 from outer space.  We will write the incoming PDF to a file
        'then call Ghostscript to do the rendering.
        gstempname = TempFolder & Guid.NewGuid.ToString
        gstempfilename = gstempname & ext & ".tmp"
        pdffilename = gstempname & ".pdf"
        'Ghostscript.exe -dQUIET -dNOPAUSE -sDEVICE=pngalpha -dGraphicsAlphaBITS=4 -r76 -dNOPAUSE -dDEVICEWIDTHPOINTS=171 -dDEVICEHEIGHTPOINTS=171 -sOutputFile=%z.thmx tempfile.pdf


        'OK, break down the transmission and call Ghostscript with the converted
        '
        'First, save the PDF to a disk file
        If File.Exists(pdffilename) Then File.Delete(pdffilename)
        If ext > "" Then
            'multi-page.  Any leftover files from the last run would be confusing.
            'Delete any old files before we create more
            Dim pageno As Integer = 1
            Dim filename As String
            filename = Replace(gstempfilename, "%d", pageno)
            Do While (File.Exists(filename))
                File.Delete(filename)
                pageno += 1
                filename = Replace(gstempfilename, "%d", pageno)
            Loop

        Else
            If File.Exists(gstempfilename) Then File.Delete(gstempfilename)
        End If

        'Write it out
        File.WriteAllBytes(pdffilename, inbuffer)

        'Now, build the command line

        template = "-dQUIET -dBATCH -dNOPAUSE -sDEVICE=" & device

        template = template & " -r" & resolution
        template = template & " -dCOLORSCREEN=0 -dDITHERPPI=" & (resolution \ 2)
        'If we are resizing to a certain pixel size then we let
        'the PDF renderer fit the page into the correct dimensions
        If width > 0 And height > 0 Then
            template = template & " -dPDFFitPage" &
                    " -dDEVICEWIDTHPOINTS=" & Int(width / resolution * 72.0) &
                    " -dDEVICEHEIGHTPOINTS=" & Int(height / resolution * 72.0)

        End If
        If pagenum > 0 Then
            template = template & " -dFirstPage=" & pagenum &
                        " -dLastPage=" & pagenum
        End If
        If device = "pdfwrite" Then
            template = template & " -dCompatibilityLevel=1.4"
        End If

        template = template & " -sOutputFile=" & Chr(34) & gstempfilename & Chr(34)
        template = template & " " & Chr(34) & pdffilename & Chr(34)


        Ghostscript = Chr(34) & Ghostscript & Chr(34)  'Put quotes around the ghostscript path
        LogMsg(jobno & ":GhostScript=" & device & "," & multipage & "," & resolution)
        Try

            'Reroute stderr to a file so we can return error messages.
            '
            If Ghostscript.ToLower.Contains("c.exe") Then
                'Only capture error messages if we are using the command line version.
                'It runs with its own argument list, not through the command shell, so no
                'field of the request is read by a shell.
                '
                Dim gsproc As Process = Process.Start(New ProcessStartInfo(Ghostscript.Trim(Chr(34)), template) With {.UseShellExecute = False, .CreateNoWindow = True, .RedirectStandardError = True, .StandardErrorEncoding = isoLatin1})
                Dim errstr As String = gsproc.StandardError.ReadToEnd
                gsproc.WaitForExit()
                If errstr > "" Then
                    ErrorReply(errstr)
                    File.Delete(pdffilename)
                    Exit Sub
                End If
            Else
                Shell(Ghostscript & " " & template, vbHide, True)
            End If
            'We no longer need the input file
            File.Delete(pdffilename)

            'Pick up all output files and send them back
            If ext > "" Then
                'Multipage
                Dim data(-1) As Byte
                Dim pageno As Integer = 1
                Dim filename As String
                Dim offset As Integer = 0
                filename = gstempfilename.Replace("%d", CStr(pageno))
                Do While (File.Exists(filename))

                    data = File.ReadAllBytes(filename)
                    ReDim Preserve output(offset + 4 + data.Length - 1)
                    Buffer.BlockCopy(Bin4(data.Length), 0, output, offset, 4)
                    Buffer.BlockCopy(data, 0, output, offset + 4, data.Length)
                    offset += 4 + data.Length
                    File.Delete(filename)
                    pageno += 1
                    filename = gstempfilename.Replace("%d", CStr(pageno))
                Loop
                If cmp = "1" Then
                    output = Compress(output)
                End If

                Reply(output)

            Else
                'Everything went into one file
                If File.Exists(gstempfilename) Then
                    'It is probably a TIFF file.  Since it was potentially a temporary file we should delete it
                    Dim rgbData() As Byte = File.ReadAllBytes(gstempfilename)
                    File.Delete(gstempfilename)

                    ReDim Preserve output(4 + rgbData.Length - 1)
                    Buffer.BlockCopy(Bin4(rgbData.Length), 0, output, 0, 4)
                    Buffer.BlockCopy(rgbData, 0, output, 4, rgbData.Length)
                    If cmp = "1" Then
                        output = Compress(output)
                    End If

                    Reply(output)
                Else
                    'No page came out: the reply holds no pages, as for a multi-page run
                    Reply(output)
                End If
            End If


        Catch ex As Exception

            ErrorReply(ex.Message)
        End Try
    End Sub

    Private Sub DoMsFax(trans() As Byte)
        '
        ' Call the Microsoft Fax COM server to send our stuff to the fax server
        '
        '

        Try
            '
            'Parse the fields from the transmission
            '
            Dim RecipName As String
            Dim tags As String
            Dim filename As String
            Dim fieldlen As Integer
            Dim Item As String = ""
            Dim GS As String = ReadINI(LocalINI, "Config", "ghostscript", "")
            Dim FaxServer As String = ""
            Dim Ext As String
            Dim Tempfile As String
            Dim data As String

            data = isoLatin1.GetString(trans)

            ' Recipient field
            data = Mid(data, 2)
            fieldlen = Dec2(isoLatin1.GetBytes(Left(data, 2).ToCharArray))
            Dim recipdata As String = Mid(data, 3, fieldlen)

            data = Mid(data, 3 + fieldlen)
            fieldlen = Dec2(isoLatin1.GetBytes(Left(recipdata, 2).ToCharArray))
            RecipName = Mid(recipdata, 3, fieldlen)
            recipdata = Mid(recipdata, 3 + fieldlen)
            fieldlen = Dec2(isoLatin1.GetBytes(Left(recipdata, 2).ToCharArray))

            'Tag field
            tags = Mid(recipdata, 3, fieldlen)
            recipdata = Mid(recipdata, 3 + fieldlen)

            'File field
            fieldlen = Dec2(isoLatin1.GetBytes(Left(recipdata, 2).ToCharArray))
            filename = Mid(recipdata, 3, fieldlen)
            recipdata = Mid(recipdata, 3 + fieldlen)

            LogMsg(jobno & ":fax=" & filename & "," & RecipName & ", tags=" & tags)
            '
            'Write the file out to our temp folder
            '
            Ext = FileExtension(filename)
            If Ext = "" Then Ext = "tmp"
            Tempfile = TempFolder & Guid.NewGuid.ToString & "." & Ext
            File.WriteAllBytes(Tempfile, isoLatin1.GetBytes(data.ToCharArray))

            'Convert a PDF to TIF if we were told to
            If LCase(Ext) = "pdf" AndAlso GS > "" Then
                Dim newfilename As String = TempFolder & Guid.NewGuid.ToString & ".tif"
                Dim template As String
                'Call Ghostscripts to convert it to TIF
                template = "-dQUIET -dBATCH -dNOPAUSE -sDEVICE=tiffg3 -r200"
                template = template & " -sOutputFile=" & Chr(34) & newfilename & Chr(34)
                template = template & " " & Chr(34) & Tempfile & Chr(34)
                Shell(GS & " " & template, vbHide, True)
                File.Delete(Tempfile)
                Tempfile = newfilename
                If Not File.Exists(Tempfile) Then
                    ErrorReply(GetMsg("Main", "logfaxpdf", ""))
                    Exit Sub

                End If
            End If

            Try
                Dim extreg As String
                Dim cmdreg As String
                extreg = Registry.GetValue("HKEY_CLASSES_ROOT\." & FileExtension(Tempfile), "", Nothing)
                cmdreg = Registry.GetValue("HKEY_CLASSES_ROOT\" & extreg & "\shell\printto\command", "", Nothing)
                If cmdreg Is Nothing Or cmdreg = "" Then
                    ErrorReply(GetMsg("Main", "logfaxreg", "").Replace("@type", FileExtension(Tempfile)))
                    Exit Sub
                End If
            Catch ex As Exception
                ErrorReply(GetMsg("Main", "logfaxreg", "").Replace("@type", FileExtension(Tempfile)))
                Exit Sub
            End Try
            '
            'Set the file properties.
            '
            Dim objFax As New FAXCOMEXLib.FaxDocument
            Dim objConnection As New FAXCOMEXLib.FaxServer

            objFax.Body = Tempfile

            'Load up the  basic info about the sender parsed from the user settings
            'Will use the info saved when you entered your fax parameters through the
            'FAX app or control panel.
            objFax.Sender.LoadDefaultSender()

            objFax.ReceiptType = FAXCOMEXLib.FAX_RECEIPT_TYPE_ENUM.frtNONE
            objFax.CoverPageType = FAXCOMEXLib.FAX_COVERPAGE_TYPE_ENUM.fcptNONE

            NextElement(RecipName, Item, ";,", False)
            Dim eqsign As Integer
            Dim tag As String
            Dim value As String

            While Item > ""
                eqsign = InStr(Item, "=")
                If eqsign > 0 Then
                    tag = Left(Item, eqsign - 1)
                    value = Mid(Item, eqsign + 1)
                Else
                    tag = ""
                    value = Item
                End If
                If value > "" Then
                    objFax.Recipients.Add(value, tag)
                End If
                NextElement(RecipName, Item, ";,", False)
            End While

            ' Configure the FAX component with all of the settable parameters
            'This can be specified directly on the calling parameters.
            'Today we are using it to pass cover page info
            '

            NextElement(tags, Item, ";,", False)
            While Item > ""
                eqsign = InStr(Item, "=")
                If eqsign > 0 Then
                    tag = Left(Item, eqsign - 1)
                    value = Mid(Item, eqsign + 1)
                Else
                    tag = Item
                    value = ""
                End If

                Select Case LCase(tag)

                    Case "cover"  'File name
                        objFax.CoverPage = value
                        objFax.CoverPageType = FAXCOMEXLib.FAX_COVERPAGE_TYPE_ENUM.fcptSERVER

                    Case "localcover", "personalcover"
                        objFax.CoverPage = value
                        objFax.CoverPageType = FAXCOMEXLib.FAX_COVERPAGE_TYPE_ENUM.fcptLOCAL

                    Case "subject"
                        objFax.Subject = value
                    Case "note", "notes"
                        objFax.Note = Replace(value, "\n", vbCrLf)
                    Case "time"
                        If (IsDate(value)) Then
                            objFax.ScheduleType = FAXCOMEXLib.FAX_SCHEDULE_TYPE_ENUM.fstSPECIFIC_TIME
                            objFax.ScheduleTime = CDate(value)
                        Else
                            ErrorReply("Invalid time value")
                            Exit Sub
                        End If
                    Case "receipt"
                        objFax.ReceiptAddress = value
                        objFax.ReceiptType = FAXCOMEXLib.FAX_RECEIPT_TYPE_ENUM.frtMAIL
                    Case "alert"
                        objFax.ReceiptAddress = ""
                        objFax.ReceiptType = FAXCOMEXLib.FAX_RECEIPT_TYPE_ENUM.frtMSGBOX
                    Case "server"
                        FaxServer = value
                    Case "toname"
                        If objFax.Recipients.Count > 0 Then
                            objFax.Recipients.Item(1).Name = value
                        End If
                    Case "fromname"
                        objFax.Sender.Name = value
                    Case "fromcompany"
                        objFax.Sender.Company = value

                    Case "attachfax"
                        objFax.AttachFaxToReceipt = True

                    Case "department"
                        objFax.Sender.Department = value

                    Case "title"
                        objFax.Sender.Title = value

                    Case "homephone"
                        objFax.Sender.HomePhone = value

                    Case "officephone"
                        objFax.Sender.OfficePhone = value

                    Case "faxnumber"
                        objFax.Sender.FaxNumber = value

                    Case "email"
                        objFax.Sender.Email = value

                    Case "streetaddress"
                        objFax.Sender.StreetAddress = value

                    Case "city"
                        objFax.Sender.City = value

                    Case "state"
                        objFax.Sender.State = value

                    Case "zipcode"
                        objFax.Sender.ZipCode = value

                    Case "country"
                        objFax.Sender.Country = value

                    Case Else
                        LogMsg(GetMsg("Main", "logfaxtag", "").Replace("@name", tag))

                End Select

                NextElement(tags, Item, ";,", False)
            End While
            '
            ' Make the connection to the fax server
            '
            If FaxServer = "" Then FaxServer = My.Computer.Name

            'We can queue up a fax as a user, but we must be privileged to actually send it.
            'That user must be an administrator on the local machine.
            'If the COM object gets launched by a windows service, it will be running as "NT Authority\System"
            'That user is implicitly an administrator on the local machine.
            '
            objConnection.Connect(FaxServer)

            Try
                objFax.ConnectedSubmit(objConnection)
            Finally
                objConnection.Disconnect()
            End Try



            '
            ' Cleanup the temp file
            '
            File.Delete(Tempfile)
            Reply(New Byte() {})
        Catch ex As Exception
            '
            'Send an error message back
            '
            ErrorReply(ex.Message)
        End Try

    End Sub

    Private Sub DoTextImage(trans() As Byte)
        Dim hdr As String = ""
        Dim inbuffer(-1) As Byte
        'Decode the first part of the transmission
        SplitTrans(trans, 200, hdr, inbuffer)


        Dim infilename As String
        Dim fontfile As String = Trim(Mid(hdr, 2, 128))
        Dim width As Integer = Dec3(isoLatin1.GetBytes(Mid(hdr, 130, 3).ToCharArray))
        Dim height As Integer = Dec3(isoLatin1.GetBytes(Mid(hdr, 133, 3).ToCharArray))
        Dim cmp As String = Mid(hdr, 136, 1)
        Dim Density As Integer = Dec2(isoLatin1.GetBytes(Mid(hdr, 137, 2).ToCharArray))
        Dim color As String = Trim(Mid(hdr, 139, 20))
        Dim pointsize As Single = Val(Mid(hdr, 159, 6))
        Dim bitmapfilename As String

        Dim txtdata As String = ""
        For cnt As Integer = 0 To inbuffer.Length - 1
            txtdata += IIf(inbuffer(cnt) < 16, "0", "") + Hex(inbuffer(cnt)) + " "

        Next

        Dim Magick As String = ReadINI(LocalINI, "Config", "magick", "")

        If Magick = "" Then
            ErrorReply(GetMsg("Main", "lognomagick", ""))
            Exit Sub
        End If
        LogMsg(jobno & ":TxtImage," & txtdata)

        If Magick.Contains(" ") Then Magick = Chr(34) & Magick & Chr(34)

        Try
            'Save the  text file into a temp file
            infilename = TempFolder & Guid.NewGuid.ToString & ".txt"
            bitmapfilename = infilename.Replace(".txt", ".bmp")

            'We will feed it into Magick to create a bitmap file
            File.WriteAllBytes(infilename, inbuffer)
            Dim template As String

            '
            ' txt2img, with attributes  deferred to later
            '
            template = " -gravity Center -background white"

            If pointsize > 0 Then
                template = template & " -pointsize " & Str(pointsize)
            End If

            template = template & " -size " & width & "x" & height
            template = template & " -density " & Density
            template = template & " -font " & Chr(34) & fontfile & Chr(34)

            If color > "" Then
                template = template & " -type TrueColor -fill " & color
            Else
                template = template & " -type BiLevel"
            End If
            template = template & " label:@" & Chr(34) & infilename & Chr(34)
            template = template & " " & Chr(34) & bitmapfilename & Chr(34)

            Shell(Magick & " " & template, AppWinStyle.Hide, True)

            'Pick up the results file and send it back
            Dim outbuffer() As Byte = File.ReadAllBytes(bitmapfilename)
            'We no longer need the input file
            File.Delete(infilename)

            File.Delete(bitmapfilename)
            '
            'Compress it if we were asked to
            '
            If cmp = "1" Then
                outbuffer = Compress(outbuffer)
            End If
            Reply(outbuffer)


        Catch ex As Exception
            '
            'Send an error message back
            '
            ErrorReply(ex.Message)
        End Try

    End Sub


    'Handle the DBConnect call.  This creates the connection to the database
    'and sets it up for use.

    Private Sub DoDBConnect(trans() As Byte)

        Dim inbuffer(-1) As Byte
        Dim hdr As String = ""
        Dim conn As ADODB.Connection

        'Decode the first part of the transmission
        SplitTrans(trans, 50, hdr, inbuffer)

        '
        'Copy out the header structure
        '
        Dim Name As String = Trim(Mid(hdr, 2, 20))
        Dim CommandTimeout As Integer = Val(Mid(hdr, 22, 4))
        '
        ' Look up the datasource.  
        '
        Dim Datasource As String = ""
        Datasource = ReadINI(LocalINI, "DataSources", Name, "")
        If Datasource = "" Then
            ErrorReply(GetMsg("Main", "logdbname", "").Replace("@name", Name))
            Exit Sub
        End If

        LogMsg(GetMsg("Main", "logdbconnect", "").Replace("@name", Name))
        '
        'Open that database.
        '
        Try
            conn = New ADODB.Connection
            If CommandTimeout > 0 Then conn.ConnectionTimeout = CommandTimeout
            conn.Open(Datasource)
            'A source opened again replaces its earlier connection, which is closed
            If DBConnections.ContainsKey(Name) Then DBConnections(Name).Close()
            DBConnections(Name) = conn
            'Return success
            Reply(New Byte() {})
        Catch ex As Exception
            '
            'Send an error message back
            '
            ErrorReply(ex.Message)
        End Try

    End Sub

    Private Sub DoDBExecute(trans() As Byte)
        Dim inbuffer(-1) As Byte
        Dim hdr As String = ""
        'Decode the first part of the transmission
        SplitTrans(trans, 50, hdr, inbuffer)
        '
        'Copy out the header structure
        '
        Dim Name As String = Trim(Mid(hdr, 2, 20))
        Dim CommandTimeout As Integer = Val(Mid(hdr, 22, 4))
        Dim ColumnSeperator As String = Trim(Mid(hdr, 26, 4))
        Dim RowSeperator As String = Trim(Mid(hdr, 30, 4))

        If ColumnSeperator = "" Then ColumnSeperator = vbTab
        If RowSeperator = "" Then RowSeperator = vbCrLf

        Dim Sql As String = isoLatin1.GetString(inbuffer)

        Dim Rs As New ADODB.Recordset
        Dim row As String = ""
        Dim resp As String = ""

        'First, do we have the connection?
        '
        Try

            If DBConnections.ContainsKey(Name) Then
                'Yes, do a sql query on it
                LogMsg(GetMsg("Main", "logdbexecute", "").Replace("@sql", Sql).Replace("@name", Name))
                If CommandTimeout > 0 Then
                    DBConnections(Name).CommandTimeout = CommandTimeout
                End If

                Rs.CursorLocation = ADODB.CursorLocationEnum.adUseServer
                Rs.Open(Sql, DBConnections(Name), ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockReadOnly)

                'Go thru each column and produce the rows
                While Not Rs.EOF
                    row = ""
                    For Each oField As ADODB.Field In Rs.Fields
                        If oField Is Nothing Then
                            row = row & ColumnSeperator
                        Else
                            Try
                                row += oField.Value & ColumnSeperator
                            Catch ex As Exception
                                row += ColumnSeperator
                            End Try
                        End If
                    Next
                    If row > "" Then
                        row = Left(row, Len(row) - Len(ColumnSeperator))
                    End If
                    resp = resp & row & RowSeperator
                    Rs.MoveNext()
                End While
                Rs.Close()

                If resp > "" Then
                    resp = Left(resp, Len(resp) - Len(RowSeperator))
                End If
                Reply(isoLatin1.GetBytes(resp.ToCharArray))
            Else
                ErrorReply(GetMsg("Main", "lognoconn", ""))
            End If

        Catch ex As Exception
            ErrorReply(ex.Message)
        End Try

    End Sub

End Class
