' Stand-in for the Windows fax service client (FAXCOMEXLib): only the members the support
' server calls. There is no fax device here: ConnectedSubmit queues the fax into the outbox
' folder named by the FAX_OUTBOX environment variable (default <temp>/faxoutbox) as
' <job>.txt (every field) plus <job>.<ext> (a copy of the body file).
' LoadDefaultSender reads Name=Value lines from sender.ini in that folder, when present.
Imports System.IO
Imports System.Net

Namespace FAXCOMEXLib

    Public Enum FAX_RECEIPT_TYPE_ENUM
        frtNONE = 0
        frtMAIL = 1
        frtMSGBOX = 4
    End Enum

    Public Enum FAX_COVERPAGE_TYPE_ENUM
        fcptNONE = 0
        fcptLOCAL = 1
        fcptSERVER = 2
    End Enum

    Public Enum FAX_SCHEDULE_TYPE_ENUM
        fstNOW = 0
        fstSPECIFIC_TIME = 1
    End Enum

    Public Class FaxSender
        Public Name, Company, Department, Title, HomePhone, OfficePhone, FaxNumber, Email,
            StreetAddress, City, State, ZipCode, Country As String

        Public Sub LoadDefaultSender()
            Dim Ini As String = Path.Combine(FaxServer.Outbox, "sender.ini")
            If Not File.Exists(Ini) Then Exit Sub
            For Each Line As String In File.ReadAllLines(Ini)
                Dim Eq As Integer = Line.IndexOf("=")
                If Eq > 0 Then Me.GetType.GetField(Line.Substring(0, Eq).Trim, Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)?.SetValue(Me, Line.Substring(Eq + 1))
            Next
        End Sub
    End Class

    Public Class FaxRecipient
        Public FaxNumber As String
        Public Name As String
    End Class

    Public Class FaxRecipients
        Private List As New List(Of FaxRecipient)

        Public Function Add(ByVal FaxNumber As String, Optional ByVal RecipientName As String = "") As FaxRecipient
            Add = New FaxRecipient With {.FaxNumber = FaxNumber, .Name = RecipientName}
            List.Add(Add)
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As FaxRecipient
            Get
                Return List(Index - 1)
            End Get
        End Property
    End Class

    Public Class FaxDocument
        Public Body As String = ""
        Public Sender As New FaxSender
        Public Recipients As New FaxRecipients
        Public ReceiptType As FAX_RECEIPT_TYPE_ENUM
        Public ReceiptAddress As String = ""
        Public AttachFaxToReceipt As Boolean
        Public CoverPageType As FAX_COVERPAGE_TYPE_ENUM
        Public CoverPage As String = ""
        Public ScheduleType As FAX_SCHEDULE_TYPE_ENUM
        Public ScheduleTime As Date
        Public Subject As String = ""
        Public Note As String = ""

        Public Function ConnectedSubmit(ByVal Server As FaxServer) As String()
            If Server Is Nothing OrElse Server.ServerName = "" Then Throw New InvalidOperationException("Not connected to a fax server.")
            ' A body file is required here, while the fax service also sends a fax that has no
            ' body but has a cover page.
            If Not File.Exists(Body) Then Throw New FileNotFoundException("The fax body file was not found.", Body)
            If Recipients.Count = 0 Then Throw New InvalidOperationException("The fax has no recipients.")
            Directory.CreateDirectory(FaxServer.Outbox)
            Dim Job As String = Now.ToString("yyyyMMddHHmmssfff") & "-" & Guid.NewGuid.ToString("N").Substring(0, 6)
            Dim Txt As New Text.StringBuilder
            Txt.AppendLine("Server=" & Server.ServerName)
            For i As Integer = 1 To Recipients.Count
                Txt.AppendLine("Recipient" & i & "=" & Recipients(i).FaxNumber & ";" & Recipients(i).Name)
            Next
            For Each F As Reflection.FieldInfo In GetType(FaxSender).GetFields
                Txt.AppendLine("Sender" & F.Name & "=" & F.GetValue(Sender))
            Next
            Txt.AppendLine("ReceiptType=" & ReceiptType.ToString & vbCrLf & "ReceiptAddress=" & ReceiptAddress & vbCrLf & "AttachFaxToReceipt=" & AttachFaxToReceipt)
            Txt.AppendLine("CoverPageType=" & CoverPageType.ToString & vbCrLf & "CoverPage=" & CoverPage)
            Txt.AppendLine("ScheduleType=" & ScheduleType.ToString & vbCrLf & "ScheduleTime=" & If(ScheduleType = FAX_SCHEDULE_TYPE_ENUM.fstNOW, "", ScheduleTime.ToString("yyyy-MM-dd HH:mm:ss")))
            Txt.AppendLine("Body=" & Job & Path.GetExtension(Body) & vbCrLf & "Subject=" & Subject)
            Txt.Append("Note=" & Note)
            File.Copy(Body, Path.Combine(FaxServer.Outbox, Job & Path.GetExtension(Body)))
            File.WriteAllText(Path.Combine(FaxServer.Outbox, Job & ".txt"), Txt.ToString)
            ' One job id covers every recipient here, while the fax service returns one job id for
            ' each recipient.
            Return New String() {Job}
        End Function
    End Class

    Public Class FaxServer
        Friend ServerName As String = ""

        Friend Shared Function Outbox() As String
            Outbox = Environment.GetEnvironmentVariable("FAX_OUTBOX")
            If Outbox = "" Then Outbox = Path.Combine(Path.GetTempPath(), "faxoutbox")
        End Function

        ' Only this machine's fax service can be reached: another or unknown name is refused.
        Public Sub Connect(ByVal bstrServerName As String)
            Try
                If String.Compare(bstrServerName, Environment.MachineName, True) = 0 Then ServerName = bstrServerName : Exit Sub
                For Each A As IPAddress In Dns.GetHostAddresses(bstrServerName)
                    If IPAddress.IsLoopback(A) OrElse Array.IndexOf(Dns.GetHostAddresses(Dns.GetHostName()), A) >= 0 Then ServerName = bstrServerName : Exit Sub
                Next
            Catch ex As Exception
            End Try
            Throw New InvalidOperationException("The fax server " & bstrServerName & " cannot be reached.")
        End Sub

        Public Sub Disconnect()
            ServerName = ""
        End Sub
    End Class

End Namespace
