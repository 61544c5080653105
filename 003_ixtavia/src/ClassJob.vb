' Holds one job's rule set, parses it into window-detection rules and user controls, tests live
' windows against those rules and builds the controls for display. ParseRuleSet is the entry
' point: once Name and RuleSet are set, it joins continued lines, sends each keyword line to
' AddDetect or AddButton and then hands the job to the attached FormWindow. PerformDetects later
' reads the Detects list to decide whether a given window belongs to this job, and GetButtons
' turns the Buttons list into WinForms controls. Detects and Buttons are only appended to, so
' parsing twice doubles both lists.
Imports System.Text.RegularExpressions

Public Class ClassJob
    Public Property Name As String
    Public Property Title As String
    ''' <summary>
    ''' One detection rule. Row picks which text it is checked against, and Text is the literal or
    ''' pattern. The two flags come from the "^" and "~" prefixes that AddDetect strips.
    ''' </summary>
    Public Class Detect
        Public Property Column As Single
        ''' <summary>
        ''' In PerformDetects, 0 checks process, title and login together, 1 the window title, 2 the
        ''' process module name, 3 the Login setting and 4 the OS user name. Any other value,
        ''' including a fractional one, is skipped.
        ''' </summary>
        Public Property Row As Single
        Public Property Text As String
        Public Property IsRegEx As Boolean
        Public Property IsCaseInsensitive As Boolean
    End Class
    ''' <summary>
    ''' AddButton chooses this from the style option. GetButtons makes ActionButton a plain button
    ''' and every other type a captioned text box.
    ''' </summary>
    Enum UserButtonTypes
        ClipboardMonitor
        DragDropTarget
        ActionButton
        TitleBar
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
        ''' <summary>
        ''' The "nb" styles set this, and GetButtons then leaves out the "&gt;" button next to the
        ''' text box.
        ''' </summary>
        Public Property NoButton As Boolean
        Public Property Library As String
        Public Property DocType As String
        ''' <summary>
        ''' Empty unless a parsevalue option is given. A bare "parsevalue" token with no value
        ''' stores "*".
        ''' </summary>
        Public Property ParseValue As String
    End Class
    Public Property Detects As New List(Of Detect)
    Public Property Buttons As New List(Of UserButton)
    Public Property RuleSet As String
    Public Property HelpFile As String
    Public Property AttachedWindow As FormWindow
    Public Property InActive As Boolean = False

    ''' <summary>
    ''' AttachedWindow is created here so ParseRuleSet can call BuildUI on it without a null check.
    ''' </summary>
    Public Sub New()
        Name = ""
        AttachedWindow = New FormWindow
    End Sub

    Sub ParseRuleSet()
        Me.Title = Name
        Dim s = Me.RuleSet
        Dim currentPanel = ""
        ' A line ending in a backslash continues on the next one. The backslash and line feed are
        ' removed and the next line's leading spaces are dropped, so "button A,\" followed by "
        ' tip=x" becomes "button A,tip=x".
        Dim n = InStr(s, "\" & vbLf)
        Do While n > 0
            Dim u = Mid(s, 1, n - 1)
            Dim v = Mid(s, n + 2)
            v = v.TrimStart(" ")
            s = u & v
            n = InStr(s, "\" & vbLf)
        Loop
        Dim lines() = Split(s, vbLf)
        For Each line In lines
            ' Leading spaces and tabs are removed so indented lines still match their keywords.
            line = line.TrimStart(" ", vbTab)
            ' Keywords are matched after lowering, so "Title" and "TITLE" both work, and a line
            ' matching none is ignored. Each Mid start below is the keyword length plus one. That
            ' lands on the separating space, which Trim removes, and the surrounding quotes are
            ' trimmed next.
            If line.ToLower.StartsWith("detect ") Then
                Call Me.AddDetect(line)
            End If
            If line.ToLower.StartsWith("title ") Then
                line = Trim(Mid(line, 6))
                line = line.Trim(Chr(34))
                Me.Title = line
            End If
            If line.ToLower.StartsWith("panel ") Then
                ' The panel persists across lines, so every following button goes into it until
                ' the next panel line.
                currentPanel = Trim(Mid(line, 6))
                currentPanel = currentPanel.Trim(Chr(34))
            End If
            If line.ToLower.StartsWith("dtcpanel ") Then
                currentPanel = Trim(Mid(line, 9))
                currentPanel = currentPanel.Trim(Chr(34))
            End If
            If line.ToLower.StartsWith("helpfile ") Then
                Me.HelpFile = Trim(Mid(line, 9))
                Me.HelpFile = Me.HelpFile.Trim(Chr(34))
            End If
            If line.ToLower.StartsWith("dtchelpfile ") Then
                Me.HelpFile = Trim(Mid(line, 12))
                Me.HelpFile = Me.HelpFile.Trim(Chr(34))
            End If
            If line.ToLower.StartsWith("button ") Then
                Me.AddButton(line, currentPanel)
            End If
            If line.ToLower.StartsWith("dtcbutton ") Then
                Me.AddButton(line, currentPanel)
            End If
        Next
        ' Runs last so the window sees the final title, help file and full button list.
        AttachedWindow.BuildUI(Me)
    End Sub

    ''' <summary>
    ''' Reads "detect column,row,text". A column or row that is not numeric stays 0, and row 0 means
    ''' "match any source".
    ''' </summary>
    Sub AddDetect(ByVal line As String)
        ' InStr finds the first space and Mid starts there, so the keyword is dropped and Trim
        ' removes the space.
        line = Trim(Mid(line, InStr(line, " ")))
        Dim d As New Detect
        Dim s = ""
        NextElement(line, s, ",")
        If IsNumeric(s) Then d.Column = Val(s)
        NextElement(line, s, ",")
        If IsNumeric(s) Then d.Row = Val(s)
        NextElement(line, s, ",")
        ' Prefixes are checked only in this order. "^~abc" sets both flags, but "~^abc" sets only
        ' the regex flag and keeps "^" as the pattern's start anchor.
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

    ''' <summary>
    ''' Rebuilds the rules as text, joined by ", ", each written as column,row followed by the
    ''' quoted text with its prefixes. A case-insensitive rule at column 0, row 2 for "notepad.exe"
    ''' gives 0,2 "^notepad.exe".
    ''' </summary>
    Function GetDetects() As String
        Dim s = ""
        For Each d In Me.Detects
            If s > "" Then s &= ", "
            s &= d.Column & "," & d.Row & " "
            s &= """"
            If d.IsCaseInsensitive Then s &= "^"
            If d.IsRegEx Then s &= "~"
            s &= d.Text & """"
        Next
        Return s
    End Function

    ''' <summary>
    ''' Returns True only when the window passes every detect whose row is 0 to 4 and at least one
    ''' such detect exists. The first failing rule ends the loop.
    ''' </summary>
    Function PerformDetects(ByVal win As ManagedWinapi.Windows.SystemWindow) As Boolean
        Dim procText = ""
        Dim titleText = ""
        Dim windowTitle = ""
        Dim loginText = ""
        Dim processName = ""
        Dim userText = ""
        Dim loginUser = ""
        Dim userName = ""
        ' The reads run in order, so if one throws, the later values stay empty. The process name
        ' then falls back to ProcessName, and if that also throws, the window is rejected.
        Try
            windowTitle = win.Title
            loginUser = My.Settings.Login
            userName = My.User.Name
            processName = win.Process.MainModule.ModuleName
        Catch ex As Exception
            Try
                processName = win.Process.ProcessName
            Catch ex0 As Exception
                Return False
            End Try
        End Try
        Dim allMatched = True
        Dim nMatchCount = 0
        For Each d As Detect In Detects
            procText = processName
            titleText = windowTitle
            loginText = loginUser
            userText = userName
            ' The lowered text is stored back into the Detect, so it stays lowercase for later
            ' calls and for GetDetects. A regex keeps its case, since \D, \S or \W lowered would
            ' mean their opposites, and matches ignoring case instead.
            Dim rxo As RegexOptions = IIf(d.IsCaseInsensitive, RegexOptions.IgnoreCase, RegexOptions.None)
            If d.IsCaseInsensitive Then
                If Not d.IsRegEx Then d.Text = LCase(d.Text)
                procText = LCase(procText)
                titleText = LCase(titleText)
                loginText = LCase(loginText)
                userText = LCase(userText)
            End If
            ' ProcessName has no extension, while rules may name "app.exe". So when the rule
            ' mentions ".exe", it is appended to the process text: "notepad" becomes
            ' "notepad.exe".
            If InStr(LCase(d.Text), ".exe") > 0 Then
                If InStr(LCase(procText), ".exe") = 0 Then procText &= ".exe"
            End If
            Select Case d.Row
                Case 0 ' Any
                    nMatchCount += 1
                    ' The regex runs over process, title and login joined by spaces, so a pattern
                    ' can hit any of them or span their boundary.
                    If d.IsRegEx Then
                        ' A new Regex is built on each call. An invalid pattern throws from its
                        ' constructor and is not caught here.
                        Dim rx = New Regex(d.Text, rxo)
                        If Not rx.Match(procText & " " & titleText & " " & loginText).Success Then
                            allMatched = False
                            Exit For
                        End If
                    Else
                        ' Plain text must equal one of the three values exactly; merely being
                        ' contained in one is not enough.
                        If Not (procText = d.Text Or titleText = d.Text Or loginText = d.Text) Then
                            allMatched = False
                            Exit For
                        End If
                    End If
                Case 1 ' Title
                    nMatchCount += 1
                    If d.IsRegEx Then
                        Dim rx = New Regex(d.Text, rxo)
                        If Not rx.Match(titleText).Success Then
                            allMatched = False
                            Exit For
                        End If
                    Else
                        If Not (titleText = d.Text) Then
                            allMatched = False
                            Exit For
                        End If
                    End If
                Case 2 ' Foreground Process
                    nMatchCount += 1
                    If d.IsRegEx Then
                        Dim rx = New Regex(d.Text, rxo)
                        If Not rx.Match(procText).Success Then
                            allMatched = False
                            Exit For
                        End If
                    Else
                        If Not (procText = d.Text) Then
                            allMatched = False
                            Exit For
                        End If
                    End If
                Case 3 ' User ID
                    nMatchCount += 1
                    If d.IsRegEx Then
                        Dim rx = New Regex(d.Text, rxo)
                        If Not rx.Match(loginText).Success Then
                            allMatched = False
                            Exit For
                        End If
                    Else
                        If Not (loginText = d.Text) Then
                            allMatched = False
                            Exit For
                        End If
                    End If
                Case 4 ' User ID
                    nMatchCount += 1
                    If d.IsRegEx Then
                        Dim rx = New Regex(d.Text, rxo)
                        If Not rx.Match(userText).Success Then
                            allMatched = False
                            Exit For
                        End If
                    Else
                        If Not (userText = d.Text) Then
                            allMatched = False
                            Exit For
                        End If
                    End If
            End Select
        Next
        ' An empty Detects list, or one whose rows all fall outside 0 to 4, leaves nMatchCount at
        ' 0 and rejects the window even though nothing failed.
        If Not allMatched Then
            Return False
        End If
        If nMatchCount = 0 Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The first comma-separated element becomes both name and caption. Every later token is tested
    ''' against each option by prefix, so "button Copy,style=button,width=8" gives an action button
    ''' sized for eight X characters.
    ''' </summary>
    Sub AddButton(ByVal line As String, ByVal panel As String)
        line = Trim(Mid(line, InStr(line, " ")))
        Dim token = ""
        Dim value = ""
        Dim firstElement = ""
        NextElement(line, firstElement, ",")
        Dim u As New UserButton
        u.Panel = panel
        u.Name = firstElement
        u.Caption = firstElement
        u.ButtonType = UserButtonTypes.ClipboardMonitor
        u.ParseValue = ""
        ' Relies on NextElement shortening line on each pass so the loop ends once it is empty.
        Do While line > ""
            NextElement(line, token, ",")
            value = GetOption(token, "name")
            If value > "" Then u.Name = value
            value = GetOption(token, "args")
            If value > "" Then u.Args = value
            value = GetOption(token, "style")
            If value > "" Then
                Select Case LCase(value)
                    Case "clipboard"
                        u.ButtonType = UserButtonTypes.ClipboardMonitor
                    Case "nbclipboard"
                        u.ButtonType = UserButtonTypes.ClipboardMonitor
                        u.NoButton = True
                    Case "text"
                        u.ButtonType = UserButtonTypes.DragDropTarget
                    Case "nbtext"
                        u.ButtonType = UserButtonTypes.DragDropTarget
                        u.NoButton = True
                    Case "button"
                        u.ButtonType = UserButtonTypes.ActionButton
                    Case "title"
                        u.ButtonType = UserButtonTypes.TitleBar
                    Case "nbtitle"
                        u.ButtonType = UserButtonTypes.TitleBar
                        u.NoButton = True
                    ' An unknown style falls back to a clipboard monitor rather than failing.
                    Case Else
                        u.ButtonType = UserButtonTypes.ClipboardMonitor
                End Select
            End If
            value = GetOption(token, "width")
            ' Val of a non-number is 0, so a bad width becomes the minimum of 3, as does width=1.
            If value > "" Then u.Width = CInt(Math.Max(3, Val(value)))
            value = GetOption(token, "match")
            If value > "" Then u.Match = value
            value = GetOption(token, "tip")
            If value > "" Then u.Tip = value
            value = GetOption(token, "library")
            If value > "" Then u.Library = value
            value = GetOption(token, "doctype")
            If value > "" Then u.DocType = value
            value = GetOption(token, "parsevalue")
            If value > "" Then
                u.ParseValue = value
            Else
                ' GetOption returns empty both when nothing matches and when an option has no
                ' value, so a bare parsevalue token is caught separately.
                If token.ToLower = "parsevalue" Then u.ParseValue = "*"
            End If
        Loop
        Me.Buttons.Add(u)
    End Sub
    ''' <summary>
    ''' Measures text with MyFormMonitor's graphics and font, sizing each control from its caption
    ''' or from Width X characters. Each control is tagged with its UserButton so event code can
    ''' find its settings.
    ''' </summary>
    Function GetButtons() As Control()
        Dim g = MyFormMonitor.CreateGraphics
        Dim r() As Control = {}
        For Each b As UserButton In Me.Buttons
            Dim btn As Button
            Dim sze As System.Drawing.SizeF
            Select Case b.ButtonType
                Case UserButtonTypes.ActionButton
                    btn = New Button
                    btn.Tag = b
                    btn.Text = b.Caption
                    btn.Anchor = AnchorStyles.Bottom
                    sze = g.MeasureString(btn.Text, MyFormMonitor.Font)
                    If b.Width > 0 Then
                        sze = g.MeasureString(New String("X"c, b.Width), MyFormMonitor.Font)
                    End If
                    ' Width and height are padded to 1.5 and 1.75 times the measured text so the
                    ' caption fits with a margin.
                    btn.Width = CInt(sze.Width * 1.5)
                    btn.Height = CInt(sze.Height * 1.75)
                    ' The array grows by one slot per control, keeping the same order as Buttons.
                    ReDim Preserve r(0 To r.Length)
                    r(r.Length - 1) = btn
                Case UserButtonTypes.ClipboardMonitor, UserButtonTypes.DragDropTarget, UserButtonTypes.TitleBar
                    Dim gb As New GroupBox
                    Dim tb As New TextBox
                    Dim arrowButton As New Button
                    gb.Text = b.Caption
                    gb.Tag = b
                    gb.Dock = DockStyle.Bottom
                    ' Boxes default to the width of ten X characters when no width is given.
                    sze = g.MeasureString(New String("X"c, 10), MyFormMonitor.Font)
                    If b.Width > 0 Then
                        sze = g.MeasureString(New String("X"c, b.Width), MyFormMonitor.Font)
                    End If
                    gb.Width = CInt(sze.Width * 1.5)
                    With tb
                        .Left = gb.DisplayRectangle.Left
                        .Top = gb.DisplayRectangle.Top
                        ' The text box spans the group's width less its left inset on both sides.
                        ' The group's height then ends 3 pixels below the text box.
                        .Width = CInt(sze.Width * 1.5 - 2 * .Left)
                        .Height = CInt(sze.Height * 1.75)
                        .AllowDrop = True
                    End With
                    gb.Controls.Add(tb)
                    gb.Height = tb.Top + tb.Height + 3
                    If Not b.NoButton Then
                        With arrowButton
                            .Text = ">"
                            .Width = CInt(g.MeasureString(">", MyFormMonitor.Font).Width * 1.5)
                            .Height = tb.Height
                            ' The arrow button's width, plus a 3-pixel gap, is taken from the text
                            ' box's right side.
                            tb.Width = tb.Width - arrowButton.Width - 3
                            .Top = tb.Top
                            .Left = tb.Left + tb.Width + 3
                            .Tag = b
                        End With
                        gb.Controls.Add(arrowButton)
                    End If
                    ReDim Preserve r(0 To r.Length)
                    r(r.Length - 1) = gb
            End Select
        Next
        g.Dispose()
        Return r
    End Function

    ''' <summary>
    ''' Returns the value of option opt from token, or an empty string when token does not start
    ''' with opt. Only the token is lowered, so opt must already be lowercase. For tip = "Open
    ''' record", it strips "tip", then the leading "=", spaces and quote and the trailing quote,
    ''' giving Open record.
    ''' </summary>
    Private Function GetOption(ByVal token As String, ByVal opt As String) As String
        If LCase(token).StartsWith(opt) Then
            token = Trim(Mid(token, Len(opt) + 1))
            token = token.TrimStart("="c, Chr(34), " "c)
            token = token.TrimEnd(Chr(34), " "c)
            ' An escaped quote, \", inside the value becomes a plain quote.
            token = Replace(token, "\" & Chr(34), Chr(34))
            Return token
        Else
            Return ""
        End If
    End Function

End Class
