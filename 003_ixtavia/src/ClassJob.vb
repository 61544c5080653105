Imports System.Text.RegularExpressions

''' <summary>
''' One job: the detect rules that pick a window, the buttons parsed from its rule set, and the
''' window that shows them.
''' </summary>
Public Class ClassJob
    Public Property Name As String
    Public Property Title As String
    Public Class Detect
        Public Property Column As Single
        Public Property Row As Single
        Public Property Text As String
        Public Property IsRegEx As Boolean
        Public Property IsCaseInsensitive As Boolean
    End Class
    Enum UserButtonTypes
        ClipboardMonitor
        DragDropTarget
        ActionButton
        TitleBar
        Text = DragDropTarget
        Button = ActionButton
    End Enum
    Public Class UserButton
        Public Property Caption As String
        Public Property ButtonType As UserButtonTypes
        Public Property Args As String
        Public Property Width As Integer
        Public Property Match As String
        Public Property Tip As String
        Public Property Panel As String
        Public Property Name As String
        Public Property NoButton As Boolean
        Public Property Library As String
        Public Property DocType As String
        Public Property ParseValue As String
    End Class
    Public Property Detects As New List(Of Detect)
    Public Property Buttons As New List(Of UserButton)
    Public Property RuleSet As String
    Public Property HelpFile As String
    Public Property AttachedWindow As FormWindow
    Public Property InActive As Boolean = False

    Public Sub New()
        Name = ""
        AttachedWindow = New FormWindow
    End Sub

    ''' <summary>
    ''' Title defaults to Name unless a "title" line overrides it. BuildUI runs only after every
    ''' line is parsed, so it sees all buttons.
    ''' </summary>
    Sub ParseRuleSet()
        Me.Title = Name
        Dim s = Me.RuleSet
        Dim l = ""
        ' A line ending in a backslash continues on the next line, with that line's leading spaces
        ' (not tabs) dropped. For example, "a \" followed by "   b" becomes "a b".
        Dim n = InStr(s, "\" & vbLf)
        Do While n > 0
            Dim u = Mid(s, 1, n - 1)
            Dim v = Mid(s, n + 2)
            v = v.TrimStart(" ")
            s = u & v
            n = InStr(s, "\" & vbLf)
        Loop
        Dim q() = Split(s, vbLf)
        For Each t In q
            t = t.TrimStart(" ", vbTab)
            If t.ToLower.StartsWith("detect ") Then
                Call Me.AddDetect(t)
            End If
            If t.ToLower.StartsWith("title ") Then
                t = Trim(Mid(t, 6))
                t = t.Trim(Chr(34))
                Me.Title = t
            End If
            ' The latest panel or dtcpanel line sets the panel for every button line after it,
            ' until the next such line.
            If t.ToLower.StartsWith("panel ") Then
                l = Trim(Mid(t, 6))
                l = l.Trim(Chr(34))
            End If
            If t.ToLower.StartsWith("dtcpanel ") Then
                l = Trim(Mid(t, 9))
                l = l.Trim(Chr(34))
            End If
            If t.ToLower.StartsWith("helpfile ") Then
                Me.HelpFile = Trim(Mid(t, 9))
                Me.HelpFile = Me.HelpFile.Trim(Chr(34))
            End If
            If t.ToLower.StartsWith("dtchelpfile ") Then
                Me.HelpFile = Trim(Mid(t, 12))
                Me.HelpFile = Me.HelpFile.Trim(Chr(34))
            End If
            If t.ToLower.StartsWith("button ") Then
                Me.AddButton(t, l)
            End If
            If t.ToLower.StartsWith("dtcbutton ") Then
                Me.AddButton(t, l)
            End If
        Next
        AttachedWindow.BuildUI(Me)
    End Sub

    Sub AddDetect(ByVal line As String)
        ' Everything up to the first space is the keyword. What is left is "column,row,text", and
        ' a non-numeric column or row stays 0.
        line = Trim(Mid(line, InStr(line, " ")))
        Dim d As New Detect
        Dim s = ""
        NextElement(line, s, ",")
        If IsNumeric(s) Then d.Column = Val(s)
        NextElement(line, s, ",")
        If IsNumeric(s) Then d.Row = Val(s)
        NextElement(line, s, ",")
        ' The "^" flag is read before "~", so they must appear in that order. With "~^x", the "^"
        ' stays in the text and becomes a regex anchor.
        If Mid(s, 1, 1) = "^" Then
            d.IsCaseInsensitive = True
            s = Mid(s, 2)
        End If
        If Mid(s, 1, 1) = "~" Then
            d.IsRegEx = True
            s = Mid(s, 2)
        End If
        d.Text = s
        Me.Detects.Add(d)
    End Sub

    Function GetDetects() As String
        Dim s = ""
        For Each d In Me.Detects
            ' The flags are written in the same "^" then "~" order that AddDetect reads them.
            If s > "" Then s &= ", "
            s &= d.Column & "," & d.Row & " "
            s &= """"
            If d.IsCaseInsensitive Then s &= "^"
            If d.IsRegEx Then s &= "~"
            s &= d.Text & """"
        Next
        Return s
    End Function

    Function PerformDetects(ByVal win As ManagedWinapi.Windows.SystemWindow) As Boolean
        Dim x = ""
        Dim a = ""
        Dim t = ""
        Dim f = ""
        Dim m = ""
        Dim r = ""
        Dim loginUser = ""
        Dim userName = ""
        ' If MainModule throws, the title, login and user name set earlier in this block are kept,
        ' and only the process falls back to ProcessName.
        Try
            t = win.Title
            loginUser = My.Settings.Login
            userName = My.User.Name
            m = win.Process.MainModule.ModuleName
        Catch ex As Exception
            Try
                m = win.Process.ProcessName
            Catch ex0 As Exception
                Return False
            End Try
        End Try
        Dim r0 = True
        Dim nMatchCount = 0
        For Each d As Detect In Detects
            x = m
            a = t
            f = loginUser
            r = userName
            ' The lowered text is stored back into the Detect, so it stays lowercase for later
            ' calls and for GetDetects. A regex keeps its case, since \D, \S or \W lowered would
            ' mean their opposites, and matches ignoring case instead.
            Dim rxo As RegexOptions = IIf(d.IsCaseInsensitive, RegexOptions.IgnoreCase, RegexOptions.None)
            If d.IsCaseInsensitive Then
                If Not d.IsRegEx Then d.Text = LCase(d.Text)
                x = LCase(x)
                a = LCase(a)
                f = LCase(f)
                r = LCase(r)
            End If
            ' ProcessName has no ".exe", so the suffix is added whenever the rule text mentions
            ' ".exe".
            If InStr(LCase(d.Text), ".exe") > 0 Then
                If InStr(LCase(x), ".exe") = 0 Then x &= ".exe"
            End If
            ' Every counted detect must match, and the first failure ends the loop. A row outside
            ' 0 to 4 is skipped and not counted.
            Select Case d.Row
                Case 0 ' Any
                    nMatchCount += 1
                    ' The regex is unanchored and tested against "process title login" joined by
                    ' spaces. A bad pattern makes New Regex throw to the caller.
                    If d.IsRegEx Then
                        Dim rx = New Regex(d.Text, rxo)
                        If Not rx.Match(x & " " & a & " " & f).Success Then
                            r0 = False
                            Exit For
                        End If
                    Else
                        ' A plain row-0 rule must equal the whole process, title or login, not the
                        ' user name.
                        If Not (x = d.Text Or a = d.Text Or f = d.Text) Then
                            r0 = False
                            Exit For
                        End If
                    End If
                Case 1 ' Title
                    nMatchCount += 1
                    If d.IsRegEx Then
                        Dim rx = New Regex(d.Text, rxo)
                        If Not rx.Match(a).Success Then
                            r0 = False
                            Exit For
                        End If
                    Else
                        If Not (a = d.Text) Then
                            r0 = False
                            Exit For
                        End If
                    End If
                Case 2 ' Foreground Process
                    nMatchCount += 1
                    If d.IsRegEx Then
                        Dim rx = New Regex(d.Text, rxo)
                        If Not rx.Match(x).Success Then
                            r0 = False
                            Exit For
                        End If
                    Else
                        If Not (x = d.Text) Then
                            r0 = False
                            Exit For
                        End If
                    End If
                ' Row 3 compares the Login setting, while row 4 compares My.User.Name.
                Case 3 ' User ID
                    nMatchCount += 1
                    If d.IsRegEx Then
                        Dim rx = New Regex(d.Text, rxo)
                        If Not rx.Match(f).Success Then
                            r0 = False
                            Exit For
                        End If
                    Else
                        If Not (f = d.Text) Then
                            r0 = False
                            Exit For
                        End If
                    End If
                Case 4 ' User ID
                    nMatchCount += 1
                    If d.IsRegEx Then
                        Dim rx = New Regex(d.Text, rxo)
                        If Not rx.Match(r).Success Then
                            r0 = False
                            Exit For
                        End If
                    Else
                        If Not (r = d.Text) Then
                            r0 = False
                            Exit For
                        End If
                    End If
            End Select
        Next
        If Not r0 Then
            Return False
        End If
        ' A job whose detects all have unknown rows never matches.
        If nMatchCount = 0 Then
            Return False
        End If
        Return True
    End Function

    Sub AddButton(ByVal line As String, ByVal panel As String)
        ' The first element is both the default name and the caption. A later "name" option
        ' changes Name but not Caption.
        line = Trim(Mid(line, InStr(line, " ")))
        Dim t = ""
        Dim s = ""
        Dim n = ""
        NextElement(line, n, ",")
        Dim u As New UserButton
        u.Panel = panel
        u.Name = n
        u.Caption = n
        u.ButtonType = UserButtonTypes.ClipboardMonitor
        u.ParseValue = ""
        ' The loop relies on NextElement taking each element off the line until it is empty.
        Do While line > ""
            NextElement(line, t, ",")
            s = GetOption(t, "name")
            If s > "" Then u.Name = s
            s = GetOption(t, "args")
            If s > "" Then u.Args = s
            s = GetOption(t, "style")
            If s > "" Then
                ' An unknown style falls back to the clipboard monitor.
                Select Case LCase(s)
                    Case "clipboard"
                        u.ButtonType = UserButtonTypes.ClipboardMonitor
                    Case "nbclipboard"
                        u.ButtonType = UserButtonTypes.ClipboardMonitor
                        u.NoButton = True
                    Case "text"
                        u.ButtonType = UserButtonTypes.Text
                    Case "nbtext"
                        u.ButtonType = UserButtonTypes.Text
                        u.NoButton = True
                    Case "button"
                        u.ButtonType = UserButtonTypes.Button
                    Case "title"
                        u.ButtonType = UserButtonTypes.TitleBar
                    Case "nbtitle"
                        u.ButtonType = UserButtonTypes.TitleBar
                        u.NoButton = True
                    Case Else
                        u.ButtonType = UserButtonTypes.ClipboardMonitor
                End Select
            End If
            s = GetOption(t, "width")
            ' Widths below 3 are raised to 3. For example, "width=1" or a non-numeric width gives
            ' 3.
            If s > "" Then u.Width = CInt(Math.Max(3, Val(s)))
            s = GetOption(t, "match")
            If s > "" Then u.Match = s
            s = GetOption(t, "tip")
            If s > "" Then u.Tip = s
            s = GetOption(t, "library")
            If s > "" Then u.Library = s
            s = GetOption(t, "doctype")
            If s > "" Then u.DocType = s
            s = GetOption(t, "parsevalue")
            If s > "" Then
                u.ParseValue = s
            Else
                ' A bare "parsevalue" token yields "" from GetOption, so it is stored as "*".
                If t.ToLower = "parsevalue" Then u.ParseValue = "*"
            End If
        Loop
        Me.Buttons.Add(u)
    End Sub
    Function GetButtons() As Control()
        Dim g = MyFormMonitor.CreateGraphics
        Dim r() As Control = {}
        For Each b As UserButton In Me.Buttons
            Dim but0 As Button
            Dim sze As System.Drawing.SizeF
            Select Case b.ButtonType
                Case UserButtonTypes.Button
                    but0 = New Button
                    but0.Tag = b
                    but0.Text = b.Caption
                    but0.Anchor = AnchorStyles.Bottom
                    sze = g.MeasureString(but0.Text, MyFormMonitor.Font)
                    ' With a width option, the size comes from that many "X" characters instead of
                    ' the caption. For example, width 10 measures "XXXXXXXXXX".
                    If b.Width > 0 Then
                        sze = g.MeasureString(New String("X"c, b.Width), MyFormMonitor.Font)
                    End If
                    but0.Width = CInt(sze.Width * 1.5)
                    but0.Height = CInt(sze.Height * 1.75)
                    ' The array grows by one slot per control.
                    ReDim Preserve r(0 To r.Length)
                    r(r.Length - 1) = but0
                Case UserButtonTypes.ClipboardMonitor, UserButtonTypes.Text, UserButtonTypes.TitleBar
                    Dim gb As New GroupBox
                    Dim t As New TextBox
                    Dim s As New Button
                    gb.Text = b.Caption
                    gb.Tag = b
                    gb.Dock = DockStyle.Bottom
                    ' Without a width option, the box is sized for 10 "X" characters.
                    sze = g.MeasureString(New String("X"c, 10), MyFormMonitor.Font)
                    If b.Width > 0 Then
                        sze = g.MeasureString(New String("X"c, b.Width), MyFormMonitor.Font)
                    End If
                    gb.Width = CInt(sze.Width * 1.5)
                    With t
                        .Left = gb.DisplayRectangle.Left
                        .Top = gb.DisplayRectangle.Top
                        ' The text box fills the group box minus its left margin on both sides.
                        .Width = CInt(sze.Width * 1.5 - 2 * .Left)
                        .Height = CInt(sze.Height * 1.75)
                        .AllowDrop = True
                    End With
                    gb.Controls.Add(t)
                    ' The height is set before the button is added, and the button has the text
                    ' box's height, so it fits.
                    gb.Height = t.Top + t.Height + 3
                    If Not b.NoButton Then
                        With s
                            .Text = ">"
                            .Width = CInt(g.MeasureString(">", MyFormMonitor.Font).Width * 1.5)
                            .Height = t.Height
                            ' The text box gives up the button's width plus a 3-pixel gap.
                            t.Width = CInt(t.Width - s.Width - 3)
                            .Top = t.Top
                            .Left = t.Left + t.Width + 3
                            ' Both the group box and its ">" button carry the UserButton in Tag.
                            .Tag = b
                        End With
                        gb.Controls.Add(s)
                    End If
                    ReDim Preserve r(0 To r.Length)
                    r(r.Length - 1) = gb
            End Select
        Next
        g.Dispose()
        Return r
    End Function

    ''' <summary>
    ''' opt must be lowercase, because it is compared with the lowercased token. Any token starting
    ''' with opt matches.
    ''' </summary>
    Private Function GetOption(ByVal token As String, ByVal opt As String) As String
        Dim s = ""
        Dim l = LCase(token)
        If l.StartsWith(opt) Then
            token = Trim(Mid(token, Len(opt) + 1))
            ' Leading "=", quotes and spaces, and trailing quotes and spaces, are removed, then \"
            ' becomes a quote. For example, tip="a \"b\" c" gives a "b" c. An empty value returns
            ' "", which callers treat as absent.
            token = token.TrimStart("="c, Chr(34), " "c)
            token = token.TrimEnd(Chr(34), " "c)
            token = Replace(token, "\" & Chr(34), Chr(34))
            Return token
        Else
            Return ""
        End If
    End Function

End Class
