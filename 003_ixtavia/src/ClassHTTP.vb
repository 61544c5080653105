Imports System
Imports System.Net
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security

''' <summary>
''' Wraps one WebClient that posts form fields to the configured server address and returns the
''' reply as text. Each public request clears the shared PostData, fills it, then calls PostForm.
''' PostForm adds the login fields and the session cookie, then decodes the reply. The session id
''' read from a Set-Cookie header is sent with every later request, and the events report
''' connection, login, licence and rule-file outcomes.
''' </summary>
Public Class ClassHTTP
    Private WithEvents Client As New System.Net.WebClient
    Private NavComplete As Boolean = False
    ''' <summary>
    ''' Shared by every request: each public method clears it before adding its own fields, and
    ''' PostForm appends the login fields to whatever is already there.
    ''' </summary>
    Private PostData As New System.Collections.Specialized.NameValueCollection
    ''' <summary>
    ''' Raw bytes of the last reply; emptied before each post and also filled by the
    ''' UploadValuesCompleted handler.
    ''' </summary>
    Private PostResult() As Byte
    ''' <summary>
    ''' Nothing until a reply carries a $sesid cookie; from then on it is sent as the Cookie header
    ''' of each post.
    ''' </summary>
    Private SessionID As String
    Public LastErrorMessage As String = ""
    Event Connected()
    Event ConnectionError(ByVal ErrorMsg As String)
    Event BadLogin()
    Event BadRuleFile(ByVal rulefilename As String)
    Event LoadedRulefile(ByVal rulefilename As String)
    Event NotLicensed()

    Dim Config As New System.Net.Configuration.HttpWebRequestElement

    ''' <summary>
    ''' Returns the decoded reply, or "" when the address is bad or the post throws, raising
    ''' ConnectionError in both cases; GetServerFile passes False so no login fields are sent.
    ''' </summary>
    Private Function PostForm(Optional ByVal AddLogin As Boolean = True) As String

        Dim R As String = ""

        ' A WebClient refuses a new operation while one is still running, so any pending one is
        ' cancelled first.
        If Client.IsBusy Then
            Client.CancelAsync()
        End If

        If AddLogin Then
            PostData.Add("s_userid", My.Settings.Login)
            PostData.Add("s_password", My.Settings.Password)
        End If

        ' Nothing compares equal to "" here, so no cookie is sent before the first session id
        ' arrives; clearing the headers keeps the cookie from being added twice on later calls.
        If SessionID > "" Then
            Client.Headers.Clear()
            Client.Headers.Add("Cookie", "$sesid=" & SessionID)
        End If

        'Post a form.
        Dim Uri As Uri

        Try
            ' A malformed ServerAddress raises ConnectionError and returns "" without sending
            ' anything.
            Uri = New Uri(My.Settings.ServerAddress)
        Catch ex As Exception
            RaiseEvent ConnectionError(ex.Message)
            Return ""
        End Try

        ' Emptied first so that a failed post leaves no bytes from an earlier reply.
        Array.Resize(PostResult, 0)
        Dim ConvertedContent As String = ""

        Try
            Client.Encoding = Module1.isoLatin1
            PostResult = Client.UploadValues(Uri, "POST", PostData)
            ' The reply is decoded with the same encoding that was set on the client just above.
            ConvertedContent = Client.Encoding.GetChars(PostResult)
            ' Read only after a successful post, from the headers of this reply.
            GetSessionID()
        Catch ex As Exception
            RaiseEvent ConnectionError(ex.Message)
        End Try

        Return ConvertedContent

    End Function

    ''' <summary>
    ''' Posts li=1 with the login fields. Returns False on no reply, on a reply that holds a login
    ''' form, or on a reply containing "arc=0"; otherwise it raises Connected.
    ''' </summary>
    Public Function TestConnection() As Boolean
        PostData.Clear()
        PostData.Add("li", "1")
        Dim RetVal As String = PostForm()
        ' PostForm has raised ConnectionError and given "" when the server could not be reached.
        If RetVal = "" Then Return False
        If InStr(LCase(RetVal), "<form") > 0 Then
            If InStr(LCase(RetVal), "s_userid") > 0 Then
                RaiseEvent BadLogin()
                Return False
            End If
        End If
        If RetVal.Contains("version=") Then
            ' Takes the three characters after the marker, e.g. "version=4.2;" gives "4.2";
            ' GetRuleFile later reads characters 0 and 2 of it.
            ServerVersion = RetVal.Substring(RetVal.IndexOf("version=") + 8, 3)
        End If
        ' ServerVersion is already stored when this licence check fails.
        If RetVal.Contains("arc=0") Then
            RaiseEvent NotLicensed()
            Return False
        End If
        RaiseEvent Connected()
        Return True
    End Function

    ''' <summary>
    ''' Takes parallel arrays of the same length and returns one flag per index. The Static cache
    ''' lives as long as this instance and is never cleared, so a triple's answer is reused on every
    ''' later call.
    ''' </summary>
    Public Function DocsExists(ByVal libs() As String, ByVal doctypes() As String, ByVal docids() As String) As Boolean()
        
        'Redim arrays to ups bound of arguments
        Dim docsexist(libs.GetUpperBound(0)) As Boolean
        Dim data As String = ""
        Dim delim As String = """"
        Dim sresult As String = ""
        Dim nonCachedIds() As String = {}

        'Create cache collection
        Static cachedResults As New Collection
        
        'Loop through the arrys and create the value to be passed or
        'index into cache to get result.
        For n As Integer = 0 To libs.GetUpperBound(0)
            Dim cachedResultKey As String = libs(n) & vbTab & doctypes(n) & vbTab & docids(n)
            ' A triple that comes twice in one call is asked for once.
            If Not cachedResults.Contains(cachedResultKey) And Array.IndexOf(nonCachedIds, cachedResultKey) < 0 Then
                ' Builds one row per uncached triple with backslashes doubled and literal \t and
                ' \n separators, e.g. lib "A\B", type "T", id "7" gives A\\B\tT\t7\n.
                data = data & libs(n).Replace("\", "\\") & "\t"
                data = data & doctypes(n).Replace("\", "\\") & "\t"
                data = data & docids(n).Replace("\", "\\") & "\n"
                ' Grows by one, so nonCachedIds stays in the same order as the rows in data.
                ReDim Preserve nonCachedIds(nonCachedIds.Length)
                nonCachedIds(nonCachedIds.Length - 1) = cachedResultKey
            End If
        Next

        ' The server is only asked when at least one triple is not yet cached.
        If data > "" Then
            Dim msg As String = ""
            With PostData
                .Clear()
                .Add("a", "ob")
                .Add("o", "ufcgilib")
                ' Wraps the rows in double quotes and doubles any inner quote, e.g. ab"c becomes
                ' "ab""c".
                data = delim & data.Replace(delim, delim & delim) & delim
                .Add("m", "docsexist$(" & data & ")")
                If My.Settings.LogDetail Then
                    msg = GetMsg("Main", "msgValidation").Replace("@data", data)
                    MyFormMonitor.LogMsg(msg)
                End If
                sresult = PostForm()
                sresult = TrimCRLF(sresult, 2)
                If My.Settings.LogDetail Then
                    msg = GetMsg("Main", "msgValidationResponse").Replace("@data", sresult)
                    MyFormMonitor.LogMsg(msg)
                End If

            End With

            'Work through the results and refresh the ones that live on the server 
            'If there were noncached ids the results here should be 1 to 1 alignment
            'with nonCachedIds but no gurantees: characters past the last id are not used.
            For n As Integer = 1 To Math.Min(sresult.Length, nonCachedIds.Length)
                If sresult.Substring(n - 1, 1) = "1" Then
                    ' Keys are unique here because the loop above never queues a cached or
                    ' repeated key, and Collection.Add would throw on a duplicate.
                    cachedResults.Add(True, nonCachedIds(n - 1))
                Else
                    cachedResults.Add(False, nonCachedIds(n - 1))
                End If
            Next

        End If
        
        'Now simply pull values from cache
        For n As Integer = 0 To libs.GetUpperBound(0)
            Dim cachedResultKey As String = libs(n) & vbTab & doctypes(n) & vbTab & docids(n)
            ' A key still missing leaves the default False.
            If cachedResults.Contains(cachedResultKey) Then
                docsexist(n) = cachedResults(cachedResultKey)
            End If
        Next

        Return docsexist
        
    End Function
 
    ''' <summary>
    ''' Checks one document with no cache, so it always posts. The docid is trimmed, and the result
    ''' is True only when the reply starts with "1"; "" gives False.
    ''' </summary>
    Public Function DocExists(ByVal lb As String, ByVal doctype As String, ByVal docid As String) As Boolean
        Dim data As String = ""
        Dim delim As String = """"
        With PostData
            .Clear()
            .Add("a", "ob")
            data = delim & lb.Replace(delim, delim & delim) & delim
            .Add("o", "library," & data)
            data = delim & doctype.Replace(delim, delim & delim) & delim
            data = data & ","
            data = data & delim & Trim(docid).Replace(delim, delim & delim) & delim
            .Add("m", "docexists(" & data & ")")
        End With
        Dim sResult As String = PostForm()
        If sResult.StartsWith("1") Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Fetches a named server file without login fields; "" means no reply.
    ''' </summary>
    Public Function GetServerFile(ByVal filename As String) As String
        PostData.Clear()
        PostData.Add("fl", filename)
        Return PostForm(False)
    End Function

    ''' <summary>
    ''' Needs ServerVersion from TestConnection, e.g. "4.2" gives the default file uf42.ini. The
    ''' rule name comes from the RuleFile setting, or else from [dtc] airule in that default file.
    ''' The content counts as bad when it is empty or starts with "error:".
    ''' </summary>
    Public Function GetRuleFile(ByRef RuleFileContent As String) As Boolean
        Dim RuleName As String = ""
        Dim defaultname As String = ""
        Dim ServerFile As String = ""
        ' The process id in the name keeps several running copies from sharing one temporary file.
        Dim TempFileName As String = TempFolder & "ufs" & MyProcessID & ".ini"

        defaultname = "uf" & ServerVersion.Substring(0, 1) & ServerVersion.Substring(2, 1) & ".ini"
        ' Fetched even when a RuleFile setting exists; only the empty-setting branch reads it.
        ServerFile = GetServerFile(defaultname)

        RuleFileContent = ""

        If My.Settings.RuleFile = "" Then
            'Try getting airule name out of name server file.
            If ServerFile = "" Then
                RaiseEvent BadRuleFile("<no " & defaultname & ">")
                Return False
            Else
                ' Written to disk because ReadINI takes a path, and deleted straight after
                ' reading.
                PutFile(TempFileName, ServerFile)
                RuleFileName = ReadINI(TempFileName, "dtc", "airule", "")
                File.Delete(TempFileName)
                If RuleFileName = "" Then
                    RaiseEvent BadRuleFile("<airule=name>")
                    Return False
                End If
            End If
        Else
            RuleFileName = My.Settings.RuleFile
        End If

        ' RuleFileName is what ParseValue and RunJob later pass as the -f argument.
        RuleFileContent = GetServerFile(RuleFileName)
        If RuleFileContent = "" Or (LCase(RuleFileContent)).StartsWith("error:") Then
            RuleFileContent = ""
            RaiseEvent BadRuleFile(RuleFileName)
            Return False
        End If

        RaiseEvent LoadedRulefile(RuleFileName)
        Return True
    End Function

    ''' <summary>
    ''' Returns "" for an empty value, an error reply or a missing response. With the rule file
    ''' r.ini, ParseValue "*", job J and button args -x, the args are -f "r.ini" -p pdf -r "J" -x.
    ''' </summary>
    Public Function ParseValue(ByVal job As ClassJob, ByVal b As ClassJob.UserButton, ByVal panelname As String, ByVal value As String) As String
        If value = "" Then Return ""

        If Not (Form.ActiveForm Is Nothing) Then
            Form.ActiveForm.Cursor = Cursors.WaitCursor
        End If

        Dim Args As String = "-f """ & RuleFileName & """ -p pdf"
        If (b.ParseValue <> "*") Then
            Args = Args & " -r """ & b.ParseValue & """"
        Else
            Args = Args & " -r """ & job.Name & """"
        End If
        If b.Args > "" Then
            Args = Args & " " & b.Args
        End If

        With PostData
            .Clear()
            .Add("a", "uf")
            .Add("run", "1")
            .Add("textonly", "1")
            .Add("button", b.Caption)
            .Add("panel", panelname)
            .Add("parsevalue", value)
            .Add("args", Args)
        End With

        Dim retVal As String
        retVal = PostForm()

        ' The cursor is reset before any of the returns below.
        If Not (Form.ActiveForm Is Nothing) Then
            Form.ActiveForm.Cursor = Cursors.Default
        End If


        If (LCase(retVal)).StartsWith("error:") Then
            MyFormMonitor.ShowNotification(retVal)
            Return ""
        End If

        ' Treated as a sign that no reply arrived, so a message box is shown.
        If Client.ResponseHeaders Is Nothing Then
            MsgBox(GetMsg("Main", "msgNoResponse"), MsgBoxStyle.Exclamation, ErrorTitle)
            Return ""
        End If

        Return retVal

    End Function

    Public Function RunJob(ByVal job As ClassJob, ByVal b As ClassJob.UserButton, ByVal panelcontent As String, ByVal selectedtext As String, ByVal panelname As String) As Boolean
        ' Counts PDFs opened by this instance so each gets its own file, e.g. the third PDF in
        ' process 1234 is temp1234.3.pdf.
        Static n As Long = 0

        If Not (Form.ActiveForm Is Nothing) Then
            Form.ActiveForm.Cursor = Cursors.WaitCursor
        End If

        Dim Args As String = "-f """ & RuleFileName & """ -p pdf"
        Args = Args & " -r """ & job.Name & """"
        If b.Args > "" Then
            Args = Args & " " & b.Args
        End If

        With PostData
            .Clear()
            .Add("a", "uf")
            .Add("run", "1")
            .Add("button", b.Caption)
            .Add("selected", selectedtext)
            .Add("panel", panelname)
            .Add("data", panelcontent)
            .Add("args", Args)
        End With

        Dim RetVal As String
        RetVal = PostForm()

        If Not (Form.ActiveForm Is Nothing) Then
            Form.ActiveForm.Cursor = Cursors.Default
        End If

        If (LCase(RetVal)).StartsWith("error:") Then
            MyFormMonitor.ShowNotification(RetVal)
            Return False
        End If


        If Client.ResponseHeaders Is Nothing Then
            MsgBox(GetMsg("Main", "msgNoResponse"), MsgBoxStyle.Exclamation, ErrorTitle)
            Return False
        End If

        Dim mimetype As String = Client.ResponseHeaders.Get("content-type")
        ' The whole content-type value is compared, so a value carrying parameters falls to Case
        ' Else.
        Select Case LCase(mimetype)

            Case "application/pdf"
                n += 1
                Dim pdfpath As String = TempFolder & "temp" & System.Diagnostics.Process.GetCurrentProcess.Id & "." & n & ".pdf"
                PutFile(pdfpath, RetVal)
                OpenDocument(pdfpath)

            Case "text/html", "text/plain"

                ' A reply that is itself a URL is opened directly.
                If (LCase(RetVal)).StartsWith("http://") _
                Or (LCase(RetVal)).StartsWith("https://") Then
                    OpenDocument(RetVal)
                    Return True
                End If

                ' Position 0 is not accepted as a match. For ...href='/go?doc=7'..., the code
                ' keeps from the "?" up to the next quote, giving ?doc=7, and appends that to
                ' ServerAddress.
                If (LCase(RetVal)).IndexOf("location.href=") > 0 Then
                    'Strip out date stamp... or we will continually open new windows.
                    RetVal = Mid(RetVal, RetVal.IndexOf("?") + 1)
                    RetVal = Left(RetVal, RetVal.IndexOf("'"))
                    RetVal = My.Settings.ServerAddress & RetVal
                    OpenDocument(RetVal)
                    Return True
                End If

                If (LCase(RetVal)).StartsWith("error:") Then
                    If My.Settings.LogDetail Then
                        MyFormMonitor.LogMsg(RetVal)
                    End If
                    ' Literal \n sequences in the reply become real line breaks.
                    RetVal = RetVal.Replace("\n", vbCrLf)
                    MsgBox(RetVal, MsgBoxStyle.Exclamation, ErrorTitle)
                    Return False
                End If

                ' A message: reply is shown as information, yet the job still reports False.
                If (LCase(RetVal)).StartsWith("message:") Then
                    If My.Settings.LogDetail Then
                        MyFormMonitor.LogMsg(RetVal)
                    End If
                    RetVal = RetVal.Replace("\n", vbCrLf)
                    MsgBox(RetVal, MsgBoxStyle.Information, MessageTitle)
                    Return False
                End If

                ' Any other text is rendered as HTML in a new browser form. The attached window
                ' drops TopMost so the form can come above it, and about:blank gives the browser a
                ' document before Write is called.
                job.AttachedWindow.TopMost = False
                Dim bf As New FormBrowser
                bf.Browser.Navigate("about:blank")
                bf.Show()
                bf.Browser.Document.Write(RetVal)
                Return True
            Case Else
                ' The msgBadResponse text gets the received type put in place of @mimetype.
                Dim msg As String = GetMsg("Main", "msgBadResponse")
                msg = msg.Replace("@mimetype", mimetype)
                MsgBox(msg, MsgBoxStyle.Information, MessageTitle)
                Return False
        End Select

        Return False

    End Function

    ''' <summary>
    ''' Keeps the part of the Set-Cookie value before the first ";", and when it starts with $sesid=
    ''' it keeps what follows, e.g. "$sesid=AB12; path=/" gives AB12.
    ''' </summary>
    Private Sub GetSessionID()
        Dim cookieitem As String = ""
        Dim i As Integer
        With Client.ResponseHeaders
            For Each key As String In .AllKeys
                If LCase(key) = "set-cookie" Then   'Get session id if we have one and keep it for future requests.
                    cookieitem = .Item(key)
                    i = InStr(cookieitem, ";")
                    If i > 0 Then
                        cookieitem = Mid(cookieitem, 1, i - 1)
                    End If
                    If cookieitem.StartsWith("$sesid=") Then
                        SessionID = Mid(cookieitem, 8)
                    End If
                End If

            Next
        End With
    End Sub

    ''' <summary>
    ''' Returns True only when the certificate has no SSL policy errors.
    ''' </summary>
    Private Function AcceptSDSICertifications(ByVal sender As Object, ByVal certificate As X509Certificate, ByVal chain As X509Chain, ByVal sslPolicyErrors As SslPolicyErrors) As Boolean
        ' Only a certificate that passes the standard checks is accepted, whatever its subject says.
        If sslPolicyErrors = SslPolicyErrors.None Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Raised only by asynchronous uploads; a cancelled one leaves PostResult as it was.
    ''' </summary>
    Private Sub Client_UploadValuesCompleted(ByVal sender As Object, ByVal e As System.Net.UploadValuesCompletedEventArgs) Handles Client.UploadValuesCompleted
        If Not e.Cancelled Then
            PostResult = e.Result
        End If
    End Sub

    Private Sub ClassHTTP_NotLicensed() Handles Me.NotLicensed

    End Sub
   
    Sub New()
        MyBase.New()
        Config.UseUnsafeHeaderParsing = True
        ' ServicePointManager is process-wide, so this callback decides certificate checks for
        ' every HTTPS request in the application, not just this client's.
        ServicePointManager.ServerCertificateValidationCallback = AddressOf AcceptSDSICertifications
    End Sub

End Class
