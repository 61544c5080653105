' Shows a small always-on-top tool window for one job. BuildUI turns the job's user buttons into
' tabbed panels or a single flow panel, and clicking an action or field button sends every field
' value and the selected text to HTTPClient.RunJob. While the window is visible, three background
' workers poll the foreground window, the clipboard sequence number and the monitored window's
' title. Their progress events run on the UI thread and push new text into matching fields through
' UpdateAllPanels, UpdatePanel and UpdateAllLookups. Load, the click handler and the monitor flags
' read in VisibleChanged all depend on BuildUI having set MyJob and built the panels.
Imports System.ComponentModel
Imports System.Text
Imports ManagedWinapi.Windows
Imports System.Text.RegularExpressions
Imports ManagedWinapi


Public Class FormWindow
    ''' <summary>
    ''' Handle of the external window whose title is watched. It is wrapped in a SystemWindow for
    ''' title reads, and a change to it drops the cached ApiWindow the next time the form becomes
    ''' visible.
    ''' </summary>
    Public MonitorHwnd As Integer
    Private Enum WindowPosition
        UpperLeft
        UpperRight
        LowerLeft
        LowerRight
        CenterRight
        CenterLeft
    End Enum
    ''' <summary>
    ''' Job that supplies the buttons, title and help file, and whose name is the key for saved
    ''' window placement and lock state. It is set only by BuildUI.
    ''' </summary>
    Private MyJob As ClassJob
    Private aID As String

    Private winPosition As WindowPosition
    Private winMinimized As Boolean
    Private winOpacity As Integer
    Private winSize As System.Drawing.Size
    Private winLocked As Boolean
    Private dragOn As Boolean
    Private dragXOffset As Integer
    Private dragYOffset As Integer
    Private ClipboardValue As String = "" ' last clipboard value
    Private HelpWindow As New FormHelp
    Private HelpVisible As Boolean
    Private FormIsActive As Boolean
    Private FormIsRolledUp As Boolean
    ''' <summary>
    ''' True while the window shows its restored size and False while it is rolled up to the
    ''' toolbar. The size and location handlers save placement only while it is True, so a rolled-up
    ''' height is not stored.
    ''' </summary>
    Private FullSize As Boolean
    ''' <summary>
    ''' Cached wrapper for MonitorHwnd. It is created on first use by the paste-all button, the
    ''' title timer or the title worker thread.
    ''' </summary>
    Private ApiWindow As SystemWindow
    ''' <summary>
    ''' Shared between the UI thread and the clipboard worker. The UI thread resets it when the
    ''' window shows and after paste-all, so the worker skips a clipboard state that has already
    ''' been applied.
    ''' </summary>
    Private cbSeq As UInteger = 0 ' incremented by clipboard change
    ''' <summary>
    ''' Last title read from the monitored window. The title worker thread and paste-all both write
    ''' it, and each poll compares against it so that only a change is reported.
    ''' </summary>
    Private winTitle As String = ""
    ''' <summary>
    ''' Set by BuildUI from the button types present. VisibleChanged starts the clipboard and title
    ''' workers only when the matching flag is True.
    ''' </summary>
    Private MonitorClipboard, MonitorTitle As Boolean
    Private WithEvents cb As Clipboard
    ''' <summary>
    ''' Win32 counter that the system increments on each clipboard change, which lets the code
    ''' detect a change without reading the clipboard contents.
    ''' </summary>
    Private Declare Function GetClipboardSequenceNumber Lib "user32.dll" () As UInteger

    Private Sub FormWindow_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

    End Sub


    Private Sub FormWindow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click

    End Sub
    Private Sub FormWindow_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
    End Sub

    ''' <summary>
    ''' Restores the saved placement and lock state for the job, then sets the roll state: a locked
    ''' window stays at full size and an unlocked one rolls up to its toolbar.
    ''' </summary>
    Private Sub FormWindow_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load


        ' get current settings
        If Not MyJob Is Nothing Then
            Call RestoreWindow(Me, MyJob.Name)
            ' RestoreWindow has just given the window its full size.
            FullSize = True
            ' The lock state is stored as text under the job name plus -lock, and the default
            ' "false" converts to an unchecked button.
            ToolStripButtonLock.Checked = GetSetting("", MyJob.Name & "-lock", "false")
            If ToolStripButtonLock.Checked Then
                RollForm(False)
            Else
                RollForm(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the form for a job. It groups controls by panel name into tab pages, wires handlers
    ''' by button type, collapses a single unnamed panel, keeps the window on screen, loads help and
    ''' records which monitors are needed. A Nothing job leaves the form unbuilt.
    ''' </summary>
    Public Sub BuildUI(ByVal job As ClassJob)
        'populate job data with user defined buttons
        Static lckval As String = ""

        MyJob = job
        If job Is Nothing Then Exit Sub ' blank
        Call RestoreWindow(Me, job.Name)
        Me.Text = job.Title

        ' Reads the clipboard and its sequence number now, so text already there when the window
        ' is built is not taken as a new change.
        If Clipboard.ContainsText Then
            ClipboardValue = Clipboard.GetText(TextDataFormat.Text)
            cbSeq = GetClipboardSequenceNumber()
        End If

        ' Without a help file the help button is disabled, and ToolStripButtonHelp_Click also
        ' exits in that case.
        If job.HelpFile = "" Then ToolStripButtonHelp.Enabled = False

        ' GetButtons returns ready-made controls. BuildUI only places them on panels and wires
        ' their events.
        Dim buttonlist() As Control = job.GetButtons
        ' A Collection keyed by panel name keeps each name once, in the order first seen, and that
        ' order becomes the tab order. Example: buttons on panels A, B, A give tabs A then B.
        Dim userpanels As New Collection
        For Each btn As Control In buttonlist
            ' Every control from GetButtons carries its UserButton definition in Tag, and all
            ' later handlers read it back the same way.
            Dim ub As ClassJob.UserButton = btn.Tag
            If Not userpanels.Contains(ub.Panel) Then userpanels.Add(ub.Panel, ub.Panel)
        Next

        Dim tabs As New TabControl
        With tabs
            .Name = "Tabs"
            .Dock = DockStyle.Fill
        End With
        'put buttons on panels
        For Each p As String In userpanels
            Dim page As New TabPage
            page.Text = p
            Dim pan As New FlowLayoutPanel
            With pan
                .Dock = DockStyle.Fill
                .AutoScroll = True
            End With

            'dynamically add controls


            With pan.Controls
                ' Each pass walks the full button list and keeps only the controls for the current
                ' panel, so a control is added to one page.
                For Each b As Control In buttonlist
                    Dim bo As ClassJob.UserButton = CType(b.Tag, ClassJob.UserButton)
                    If bo.Panel <> p Then Continue For  ' not on this one
                    .Add(b)
                    Select Case bo.ButtonType
                        Case ClassJob.UserButtonTypes.ActionButton
                            AddHandler b.Click, AddressOf OnButtonClick
                            If bo.Tip > "" Then ToolTip1.SetToolTip(b, bo.Tip)
                        ' Field types are containers whose first child is the text box that
                        ' receives text and whose second child, unless NoButton is set, is the
                        ' button that sends it. The drag handlers go on the text box.
                        Case ClassJob.UserButtonTypes.ClipboardMonitor, ClassJob.UserButtonTypes.DragDropTarget, ClassJob.UserButtonTypes.TitleBar
                            AddHandler b.Controls(0).DragEnter, AddressOf TextDragEnter
                            AddHandler b.Controls(0).DragDrop, AddressOf TextDragDrop
                            If Not bo.NoButton Then AddHandler b.Controls(1).Click, AddressOf OnButtonClick
                            If bo.Tip > "" Then
                                ToolTip1.SetToolTip(b, bo.Tip)
                                ToolTip1.SetToolTip(b.Controls(0), bo.Tip)
                            End If

                    End Select

                Next
            End With
            page.Controls.Add(pan)
            tabs.TabPages.Add(page)
        Next
        PanelForms.Controls.Add(tabs)

        ' When every button has an empty panel name, there is one tab with no caption. Its flow
        ' panel is moved into PanelForms as OnePanel, which takes it out of the tab page, and the
        ' tab control is hidden. Later code checks tabs.Visible or OnePanel to choose between the
        ' two layouts.
        If tabs.TabCount = 1 Then
            If tabs.TabPages(0).Text = "" Then
                Dim fpan As New FlowLayoutPanel

                fpan = tabs.TabPages(0).Controls(0)
                tabs.Visible = False
                With fpan
                    .Dock = DockStyle.Fill
                    .Visible = True
                    .Name = "OnePanel"
                End With
                PanelForms.Controls.Add(fpan)
            End If
        End If


        ' Pulls the window onto the working area of the screen containing point 0,0. Example: with
        ' a 1920-wide area and a 300-wide window at Left 1800, Right is 2100, so Left becomes
        ' 1620.
        If Me.Left < 0 Then Me.Left = 0
        If Me.Top < 0 Then Me.Top = 0
        Dim primary As Rectangle = Screen.GetWorkingArea(New Point(0, 0))
        If Me.Right > primary.Right Then Me.Left = primary.Width - Me.Width
        If Me.Bottom > primary.Bottom Then Me.Top = primary.Height - Me.Height
        Dim helpstr As String

        ' The help URL is the server address with the help file as the fl query value. It loads
        ' only when a help file is set, and @ruleset in the help caption becomes the job title.
        helpstr = My.Settings.ServerAddress
        helpstr = helpstr & "?fl=" & MyJob.HelpFile
        HelpWindow.Text = Module1.GetMsg("Main", "msgHelp", "").Replace("@ruleset", MyJob.Title)
        If MyJob.HelpFile > "" Then HelpWindow.Browser.Navigate(helpstr)
        ' Scans the built controls once, and VisibleChanged later uses these flags to decide which
        ' workers to start.
        MonitorClipboard = HaveMonitorType(ClassJob.UserButtonTypes.ClipboardMonitor)
        MonitorTitle = HaveMonitorType(ClassJob.UserButtonTypes.TitleBar)

    End Sub

    ''' <summary>
    ''' Replaces the text box's content with the dropped text. TextDragEnter grants the copy effect
    ''' only for text data.
    ''' </summary>
    Private Sub TextDragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        Dim tb As TextBox = sender
        tb.Text = e.Data.GetData(DataFormats.Text)
    End Sub

    Private Sub TextDragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        If e.Data.GetDataPresent(DataFormats.Text) Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub


    Private Delegate Sub ButtonClickEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' User buttons reach OnButtonClick through AddHandler in BuildUI; this event is also listed in
    ''' its Handles clause.
    ''' </summary>
    Private Event ButtonClick As ButtonClickEventHandler

    Private Sub OnButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ButtonClick

        Dim server As String = My.Settings.ServerAddress
        Dim docstr, panelContent, pagestr, message As String
        Dim ipnum As Integer = MonitorHwnd
        docstr = ""
        panelContent = ""
        pagestr = ""

        ' BuildUI attaches this handler to action buttons and to the button child of field
        ' containers, which is why the sender is cast to Button and its Tag read as a UserButton.
        Dim b As Button = CType(sender, Button)
        Dim ub As ClassJob.UserButton = CType(b.Tag, ClassJob.UserButton)
        Dim selectedText As String = ""
        Dim panelName As String = ""
        Select Case ub.ButtonType
            Case ClassJob.UserButtonTypes.DragDropTarget, ClassJob.UserButtonTypes.TitleBar, ClassJob.UserButtonTypes.ClipboardMonitor
                ' For a field button, the text box is the first child of the container that holds
                ' the button.
                selectedText = b.Parent.Controls(0).Text
            Case ClassJob.UserButtonTypes.ActionButton
                selectedText = b.Text
        End Select

        ' The control named "Tabs" stays in PanelForms even when it is hidden, so this lookup
        ' works in both layouts.
        Dim tabs As TabControl = PanelForms.Controls.Item("Tabs")
        If tabs.Visible Then
            Dim pg As TabPage
            For Each pg In tabs.TabPages

                panelContent &= "[" & pg.Text & "]" & vbCrLf
                Dim pan As FlowLayoutPanel = pg.Controls(0)
                panelContent &= PanelData(pan)

            Next
            ' panelName is the caption of the tab showing at click time, which need not be the tab
            ' holding the button.
            panelName = tabs.SelectedTab.Text
        Else
            Dim pan As FlowLayoutPanel = PanelForms.Controls.Item("OnePanel")
            panelContent = "[*]" & vbCrLf
            panelContent &= PanelData(pan)
            panelName = "*"
        End If


        HTTPClient.RunJob(MyJob, ub, panelContent, selectedText, panelName)
        message = Replace(GetMsg("Main", "msgPost", ""), "@title", selectedText)
        message = Replace(message, "@button", ub.Caption)
        MyFormMonitor.LogMsg(message)

    End Sub
    ''' <summary>
    ''' Sets the icon and keeps the window above other windows. VisibleChanged sets TopMost again
    ''' each time the window is shown.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer. 
        InitializeComponent()
        Me.Icon = My.Resources.unf80
        Me.TopMost = True
    End Sub
    ''' <summary>
    ''' A user close of a visible window is always cancelled. Answering Yes marks the job inactive
    ''' and hides the window instead of closing it, so it can be shown again. The lock state is
    ''' saved only while the window is at full size.
    ''' </summary>
    Private Sub FormWindow_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Me.Visible And e.CloseReason = CloseReason.UserClosing Then
            If MsgBox(GetMsg("Main", "msgVerifyCloseWindow", ""), MsgBoxStyle.YesNo, QuestionTitle) = MsgBoxResult.Yes Then
                MyJob.InActive = True
                Me.Visible = False
            End If
            e.Cancel = True
        End If
        If Not MyJob Is Nothing And FullSize Then PutSetting("", MyJob.Name & "-lock", ToolStripButtonLock.Checked.ToString)
    End Sub

    Private Sub FormWindow_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove

    End Sub

    Private Sub FormWindow_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp

    End Sub

    Private Sub Panel1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    End Sub

    Private Sub Panel1_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    End Sub

    Private Sub Panel1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    End Sub


    ''' <summary>
    ''' Polling form of the clipboard check. It acts only when the sequence number has moved since
    ''' cbSeq, ignores non-text content, optionally logs the text and then fills the clipboard
    ''' fields.
    ''' </summary>
    Private Sub TimerClipboard_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim s As String
        Dim curseq As UInteger = GetClipboardSequenceNumber()
        If curseq <> cbSeq Then
            cbSeq = curseq
        Else
            Exit Sub
        End If
        ' check for clipboard changes

        s = ""
        If Clipboard.ContainsText Then s = Clipboard.GetText(TextDataFormat.Text)
        If s = "" Then
            'it isnt text
            Exit Sub
        End If


        If My.Settings.LogDetail Then
            MyFormMonitor.LogMsg(GetMsg("Main", "msgClipboardChanged", "") & " """ & s & """, " & MyJob.Name)
        End If

        UpdateAllPanels(s, ClassJob.UserButtonTypes.ClipboardMonitor)
    End Sub


    ''' <summary>
    ''' Applies new text to one panel's fields of the matching source. Match must succeed,
    ''' ParseValue lets HTTPClient.ParseValue rewrite the text, and fields with both Library and
    ''' DocType are left to UpdateAllLookups. An exception, such as an invalid pattern, is logged
    ''' with the job name and ends the loop for this panel.
    ''' </summary>
    Private Sub UpdatePanel(ByRef panel As FlowLayoutPanel, ByRef cbt As String, ByVal source As Integer, ByVal panelname As String)

        Dim p As FlowLayoutPanel = panel

        ' tempstring keeps the text as it arrived, and clipboard fields hand that original to
        ' ParseValue, while title fields pass the current cbt.
        Dim tempstring As String = cbt
        If p Is Nothing Then Exit Sub
        Try


            For Each c As Control In p.Controls
                Dim b As ClassJob.UserButton = c.Tag
                Dim matched As Boolean = True

                Select Case b.ButtonType
                    Case ClassJob.UserButtonTypes.ClipboardMonitor
                        ' Clipboard fields react only to clipboard text. Drag-and-drop and title fields
                        ' below react only to title text.
                        If source <> ClassJob.UserButtonTypes.ClipboardMonitor Then Continue For
                        If b.Match > "" Then
                            ' The pattern only has to match somewhere in the text, not the whole
                            ' of it.
                            Dim r As New System.Text.RegularExpressions.Regex(b.Match)
                            If Not r.Match(cbt).Success Then matched = False
                        End If
                        If b.ParseValue > "" And matched Then
                            cbt = HTTPClient.ParseValue(MyJob, b, panelname, tempstring)
                        End If
                        ' A lookup field is not filled here even when its pattern matched, because
                        ' UpdateAllLookups sets it from the document check.
                        If b.Library > "" And b.DocType > "" Then  ' do lookup
                            matched = False
                        End If
                        ' Empty text, whether passed in or produced by ParseValue, sets matched
                        ' back to True, so the field is cleared regardless of its pattern or
                        ' lookup settings. The clear-all button relies on this.
                        If cbt = "" Then matched = True
                        If matched Then
                            c.Controls(0).Text = cbt

                        End If
                    Case ClassJob.UserButtonTypes.DragDropTarget, ClassJob.UserButtonTypes.TitleBar
                        If source <> ClassJob.UserButtonTypes.TitleBar Then Continue For
                        If b.Match > "" Then
                            Dim r As New System.Text.RegularExpressions.Regex(b.Match)
                            If Not r.Match(cbt).Success Then matched = False
                        End If
                        If b.ParseValue > "" And matched Then
                            cbt = HTTPClient.ParseValue(MyJob, b, panelname, cbt)
                        End If
                        If b.Library > "" And b.DocType > "" Then  ' do lookup
                            matched = False
                        End If
                        If cbt = "" Then matched = True
                        If matched Then
                            c.Controls(0).Text = cbt

                        End If
                End Select
            Next
        Catch ex As Exception
            MyFormMonitor.LogMsg(MyJob.Name & ": " & ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Builds one name=value line per field container from its first child, and action buttons add
    ''' nothing. Example: fields Doc holding 42 and Ref empty give "Doc=42" and "Ref=", each
    ''' followed by a newline.
    ''' </summary>
    Private Function PanelData(ByRef panel As FlowLayoutPanel) As String
        Dim m As String

        m = ""
        For Each c As Control In panel.Controls
            If LCase(TypeName(c)) <> "groupbox" Then Continue For ' only group boxes hold values
            Dim b As ClassJob.UserButton = c.Tag
            Select Case b.ButtonType
                Case ClassJob.UserButtonTypes.ActionButton
                Case ClassJob.UserButtonTypes.ClipboardMonitor, ClassJob.UserButtonTypes.DragDropTarget, ClassJob.UserButtonTypes.TitleBar
                    m = m & b.Name & "=" & c.Controls(0).Text & vbNewLine
            End Select

        Next

        Return m

    End Function


    ''' <summary>
    ''' Placement is saved on every resize or move only while the window is at full size, so the
    ''' toolbar-only height of a rolled-up window is not written under the job name.
    ''' </summary>
    Private Sub FormWindow_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        ' save size
        If Not FullSize Then Exit Sub
        If Not MyJob Is Nothing Then SaveWindow(Me, MyJob.Name)
    End Sub


    Private Sub FormWindow_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged
        ' save position
        If Not FullSize Then Exit Sub
        If Not MyJob Is Nothing Then SaveWindow(Me, MyJob.Name)
    End Sub


    Private Sub ToolTip1_Popup(ByVal sender As Object, ByVal e As System.Windows.Forms.PopupEventArgs) Handles ToolTip1.Popup

    End Sub

    Private Sub ControlLayout_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)

    End Sub

    ''' <summary>
    ''' Showing the window drops ApiWindow if MonitorHwnd now names another window, restores help,
    ''' and starts the focus worker plus any clipboard or title workers that BuildUI found fields
    ''' for. Hiding the window asks all three workers to cancel and hides help.
    ''' </summary>
    Private Sub FormWindow_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged

        If Me.Visible Then

            If Not ApiWindow Is Nothing Then
                If ApiWindow.HWnd <> New IntPtr(MonitorHwnd) Then ApiWindow = Nothing
            End If
            With HelpWindow
                .Visible = HelpVisible
                If .Visible Then .TopMost = True
            End With
            Me.TopMost = True
            With BackgroundFocus
                ' After a hide, a worker keeps running until it notices the cancellation. This
                ' loop pumps messages until the worker ends, because RunWorkerAsync throws on a
                ' busy worker; a worker that is busy with no cancel pending is left running.
                Do Until Not (.IsBusy And .CancellationPending)
                    Application.DoEvents()
                Loop
                ' The form handle goes to the focus worker, which compares it with the foreground
                ' window.
                If Not .IsBusy Then .RunWorkerAsync(Me.Handle)
            End With
            If MonitorClipboard Then
                ' cbSeq is reset before the clipboard worker starts, so content already on the
                ' clipboard at show time is not reported.
                cbSeq = GetClipboardSequenceNumber()
                With BackgroundClipboard
                    Do Until Not (.IsBusy And .CancellationPending)
                        Application.DoEvents()
                    Loop
                    If Not .IsBusy Then .RunWorkerAsync()
                End With
            End If
            If MonitorTitle Then
                With BackgroundTitle
                    Do Until Not (.IsBusy And .CancellationPending)
                        Application.DoEvents()
                    Loop
                    If Not .IsBusy Then .RunWorkerAsync()
                End With
            End If
        Else
            BackgroundFocus.CancelAsync()
            BackgroundClipboard.CancelAsync()
            BackgroundTitle.CancelAsync()
            HelpWindow.Visible = False
        End If

    End Sub


    ''' <summary>
    ''' Applies the clipboard text to clipboard fields and the monitored window's current title to
    ''' title fields on demand. cbSeq and winTitle are updated so the workers do not report the same
    ''' values again.
    ''' </summary>
    Private Sub ToolStripButtonPasteAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonPasteAll.Click
        Dim s As String = ""
        If Clipboard.ContainsText Then s = Clipboard.GetText(TextDataFormat.Text)
        If s > "" Then
            UpdateAllPanels(s, ClassJob.UserButtonTypes.ClipboardMonitor)
            cbSeq = GetClipboardSequenceNumber()
        End If
        If ApiWindow Is Nothing Then ApiWindow = New SystemWindow(New IntPtr(MonitorHwnd))
        winTitle = ApiWindow.Title
        UpdateAllPanels(winTitle, ClassJob.UserButtonTypes.TitleBar)
    End Sub

    ''' <summary>
    ''' Collects, in panel and control order, the library and document type of each clipboard or
    ''' title field that has both, then asks HTTPClient.DocsExists about docid for each. A second
    ''' walk in the same order sets a field to docid when its answer is True, or to empty text
    ''' otherwise; indx pairs fields with answers by position.
    ''' </summary>
    Private Sub UpdateAllLookups(ByVal docid As String)
        ' check for a button that does lookup
        Dim tabs As TabControl = PanelForms.Controls.Item("Tabs")
        Dim libs() As String = {}
        Dim doctypes() As String = {}
        Dim docids() As String = {}
        ' Any statement that fails is skipped, and execution carries on with the next one.
        On Error Resume Next
        If tabs.Visible Then
            Dim pg As TabPage
            For Each pg In tabs.TabPages

                Dim pan As FlowLayoutPanel = pg.Controls(0)
                For Each c As Control In pan.Controls
                    Dim b As ClassJob.UserButton = c.Tag
                    Dim matched As Boolean = True

                    If b.ButtonType = ClassJob.UserButtonTypes.ClipboardMonitor Or b.ButtonType = ClassJob.UserButtonTypes.TitleBar Then
                        If b.Library > "" And b.DocType > "" Then  ' do lookup
                            ' The three arrays grow together. libs grows first, so libs.Length - 1
                            ' is the new last index for all three; for example, from empty, libs
                            ' reaches length 1 and the others are resized to index 0.
                            ReDim Preserve libs(libs.Length)
                            ReDim Preserve doctypes(libs.Length - 1)
                            ReDim Preserve docids(libs.Length - 1)
                            libs(libs.Length - 1) = b.Library
                            doctypes(libs.Length - 1) = b.DocType
                            docids(libs.Length - 1) = docid
                        End If
                    End If
                Next
            Next
        Else
            Dim pan As FlowLayoutPanel = PanelForms.Controls.Item("OnePanel")
            For Each c As Control In pan.Controls
                Dim b As ClassJob.UserButton = c.Tag
                Dim matched As Boolean = True
                If b.ButtonType = ClassJob.UserButtonTypes.ClipboardMonitor Or b.ButtonType = ClassJob.UserButtonTypes.TitleBar Then

                    If b.Library > "" And b.DocType > "" Then  ' do lookup
                        ReDim Preserve libs(libs.Length)
                        ReDim Preserve doctypes(libs.Length - 1)
                        ReDim Preserve docids(libs.Length - 1)
                        libs(libs.Length - 1) = b.Library
                        doctypes(libs.Length - 1) = b.DocType
                        docids(libs.Length - 1) = docid
                    End If
                End If
            Next
        End If
        ' No request is made when there are no lookup fields.
        If libs.Length <= 0 Then Exit Sub
        Dim indx As Integer = 0

        Dim ret() As Boolean = HTTPClient.DocsExists(libs, doctypes, docids)

        ' A Nothing answer leaves every field as it was.
        If ret Is Nothing Then Exit Sub
        If tabs.Visible Then
            Dim pg As TabPage
            For Each pg In tabs.TabPages

                Dim pan As FlowLayoutPanel = pg.Controls(0)
                For Each c As Control In pan.Controls
                    Dim b As ClassJob.UserButton = c.Tag
                    If b.ButtonType = ClassJob.UserButtonTypes.ClipboardMonitor Or b.ButtonType = ClassJob.UserButtonTypes.TitleBar Then

                        If b.Library > "" And b.DocType > "" Then  ' do lookup
                            If ret(indx) Then
                                c.Controls(0).Text = docid
                            Else
                                c.Controls(0).Text = ""
                            End If
                            indx = indx + 1
                        End If
                    End If
                Next
            Next
        Else
            Dim pan As FlowLayoutPanel = PanelForms.Controls.Item("OnePanel")
            For Each c As Control In pan.Controls
                Dim b As ClassJob.UserButton = c.Tag
                If b.ButtonType = ClassJob.UserButtonTypes.ClipboardMonitor Or b.ButtonType = ClassJob.UserButtonTypes.TitleBar Then

                    If b.Library > "" And b.DocType > "" Then  ' do lookup
                        If ret(indx) Then
                            c.Controls(0).Text = docid
                        Else
                            c.Controls(0).Text = ""
                        End If
                        indx = indx + 1
                    End If
                End If
            Next
        End If


    End Sub

    ''' <summary>
    ''' Entry point for new text. It does nothing when no panels are built or the window is hidden;
    ''' otherwise it passes the text to each tab's panel under the tab caption, or to OnePanel as
    ''' "*", then refreshes the lookup fields with the same text.
    ''' </summary>
    Private Sub UpdateAllPanels(ByVal txt As String, ByVal source As Integer)
        Dim panelname As String = ""

        If PanelForms.Controls.Count = 0 Then Exit Sub
        If Not Me.Visible Then Exit Sub
        Dim tabs As TabControl = PanelForms.Controls.Item("Tabs")
        If tabs.Visible Then
            Dim pg As TabPage
            For Each pg In tabs.TabPages
                Dim pan As FlowLayoutPanel = pg.Controls(0)
                UpdatePanel(pan, txt, source, pg.Text)
            Next
        Else
            With Me
                Dim pan As FlowLayoutPanel = PanelForms.Controls.Item("OnePanel")
                .UpdatePanel(pan, txt, source, "*")
            End With
        End If
        UpdateAllLookups(txt)

    End Sub

    ''' <summary>
    ''' Two passes are needed because UpdatePanel filters by source: the first clears clipboard
    ''' fields and the second clears drag-and-drop and title fields. Lookup fields end up empty
    ''' either way.
    ''' </summary>
    Private Sub ToolStripButtonClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonClearAll.Click
        UpdateAllPanels("", ClassJob.UserButtonTypes.ClipboardMonitor)
        UpdateAllPanels("", ClassJob.UserButtonTypes.TitleBar)

    End Sub

    Private Sub ToolStripButtonArchiveBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonArchiveBrowse.Click
        OpenDocument(My.Settings.ServerAddress)
    End Sub

    ''' <summary>
    ''' Toggles help and remembers the choice in HelpVisible, so VisibleChanged restores it when the
    ''' window is next shown.
    ''' </summary>
    Private Sub ToolStripButtonHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonHelp.Click
        If MyJob.HelpFile = "" Then Exit Sub
        HelpWindow.Visible = Not HelpWindow.Visible
        HelpVisible = HelpWindow.Visible

    End Sub


    ''' <summary>
    ''' RollUp True shrinks the window to its frame and toolbar, adding the tab header strip when
    ''' tabs show; False restores the saved size. FullSize makes a repeated call in the same
    ''' direction do nothing, and it is cleared before shrinking so the size handler does not save
    ''' the rolled-up height.
    ''' </summary>
    Private Sub RollForm(ByVal RollUp As Boolean)
        ' resize for buttons or minimal (lock)
        Dim newht As Integer
        Dim tabs As TabControl

        If MyJob Is Nothing Then Exit Sub ' shouldnt happen
        If RollUp Then
            If Not FullSize Then Exit Sub
            FullSize = False
            ' Outer height minus client height is the frame. Example: outer 200 and client 170
            ' with a 25 px toolbar give 30 + 25 = 55.
            newht = Me.Size.Height - Me.ClientSize.Height + ToolStrip1.Height
            With Me

                .SuspendLayout()
                tabs = PanelForms.Controls.Item("Tabs")

                If tabs.Visible Then
                    .Height = newht + tabs.ItemSize.Height
                Else
                    .Height = newht
                End If


                .ResumeLayout()
            End With

        Else

            If FullSize Then Exit Sub
            FullSize = True
            RestoreWindow(Me, MyJob.Name) ' reload to original size
            ' Under Mono, a tab page that the roll-up in Load sized to no height stays unmapped when
            ' it gets its height back. Hiding and showing it again maps it.
            tabs = PanelForms.Controls.Item("Tabs")
            If tabs.Visible AndAlso tabs.SelectedTab IsNot Nothing Then tabs.SelectedTab.Hide() : tabs.SelectedTab.Show()


        End If
    End Sub


    ''' <summary>
    ''' Checking the lock brings a rolled-up window back to full size. Unchecking it changes nothing
    ''' until the window next loses the foreground, when the focus handler rolls it up.
    ''' </summary>
    Private Sub ToolStripButtonLock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonLock.Click

        If Me.ToolStripButtonLock.Checked Then
            RollForm(False)
        Else

        End If
    End Sub
    Private Sub FormWindow_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate

    End Sub

    Private Sub TimerFocus_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Function WinHasFocus() As Boolean
        If SystemWindow.ForegroundWindow.HWnd = Me.Handle Then Return True Else Return False
    End Function

    ''' <summary>
    ''' Polling form of the title check. LastTitle persists between ticks so that only a changed
    ''' title goes on, and an empty title is recorded but not applied.
    ''' </summary>
    Private Sub TimerTitle_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Static LastTitle As String = ""

        ' get the window title
        If ApiWindow Is Nothing Then ApiWindow = New SystemWindow(New IntPtr(MonitorHwnd))

        If ApiWindow.Title = LastTitle Then Exit Sub
        LastTitle = ApiWindow.Title
        Dim desc As String = LastTitle
        If desc = "" Then
            Exit Sub
        End If

        If My.Settings.LogDetail Then
            MyFormMonitor.LogMsg(GetMsg("Main", "msgTitleChanged", "") & " """ & desc & """, " & MyJob.Name)
        End If

        UpdateAllPanels(desc, ClassJob.UserButtonTypes.TitleBar)

    End Sub

    ''' <summary>
    ''' Returns True as soon as a built control's UserButton has the given type, searching OnePanel
    ''' when it exists and every tab page otherwise. Any exception yields False.
    ''' </summary>
    Private Function HaveMonitorType(ByVal btntype As ClassJob.UserButtonTypes)
        System.Diagnostics.Debug.Print(MyJob.Name)
        Try
            Dim tabs As TabControl = PanelForms.Controls.Item("Tabs")
            If PanelForms.Controls.Item("OnePanel") Is Nothing Then ' no tabs
                System.Diagnostics.Debug.Print("tabs " & tabs.TabPages.Count.ToString)
                Dim pg As TabPage
                For Each pg In tabs.TabPages
                    Dim pan As FlowLayoutPanel = pg.Controls(0)
                    For Each c As Control In pan.Controls
                        Dim b As ClassJob.UserButton = c.Tag
                        If b.ButtonType = btntype Then Return True
                    Next
                Next
            Else ' no panels
                System.Diagnostics.Debug.Print("onepanel")
                Dim pan As FlowLayoutPanel = PanelForms.Controls.Item("OnePanel")
                For Each c As Control In pan.Controls
                    Dim b As ClassJob.UserButton = c.Tag
                    If b.ButtonType = btntype Then Return True
                Next
            End If

        Catch ex As Exception

        End Try
        Return False
    End Function


    Private Sub TimerStatus_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerStatus.Elapsed
        If Me.MyJob Is Nothing Then Exit Sub
        ' Comparing with Nothing treats a zero MonitorHwnd as no monitored window.
        If MonitorHwnd = Nothing Then Exit Sub

    End Sub


    Private Sub BackgroundWorkerElement_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
    End Sub


    ' reports whenever this window gains or loses the foreground
    Private Sub BackgroundFocus_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundFocus.DoWork

        Dim bw As BackgroundWorker = CType(sender, BackgroundWorker)

        Dim HW As IntPtr

        HW = CType(e.Argument, IntPtr)

        ' wasactive starts equal to the state at start, so the first report marks a real change.
        ' The loop polls every 20 ms until cancelled, reporting 1 on gaining the foreground and 0
        ' on losing it.
        Dim isactive As Boolean = (SystemWindow.ForegroundWindow.HWnd = HW)
        Dim wasactive As Boolean = isactive

        Do Until bw.CancellationPending
            isactive = (SystemWindow.ForegroundWindow.HWnd = HW)
            If isactive <> wasactive Then ' a change
                wasactive = isactive
                BackgroundFocus.ReportProgress(IIf(isactive, 1, 0))
            End If
            Threading.Thread.Sleep(20)
        Loop

    End Sub

    ''' <summary>
    ''' Runs on the UI thread. Without the lock, gaining the foreground restores full size and
    ''' losing it rolls the window up; with the lock, the window is only ever restored.
    ''' </summary>
    Private Sub BackgroundFocus_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundFocus.ProgressChanged
        ' this can update the user interface
        ' when ProgressPercentage > 0 changes are made

        Dim focus As Boolean = IIf(e.ProgressPercentage > 0, True, False)

        If Not ToolStripButtonLock.Checked Then

            If focus Then ' rollup
                If Not FullSize Then RollForm(False)
            Else ' minimize & on top
                If FullSize Then RollForm(True)
            End If

        Else
            If Not FullSize Then RollForm(False)
        End If
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Polls the sequence number every 50 ms and reports 1 when it differs from cbSeq. cbSeq is
    ''' updated first so each change is reported once, and the clipboard itself is read by the
    ''' progress handler on the UI thread.
    ''' </summary>
    Private Sub BackgroundClipboard_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundClipboard.DoWork

        Dim bw As BackgroundWorker = CType(sender, BackgroundWorker)
        Dim cbTitle As String = ""
        Dim curseq As UInteger = 0
        Do Until bw.CancellationPending
            System.Threading.Thread.Sleep(50)
            curseq = GetClipboardSequenceNumber()
            If curseq = cbSeq Then
                Continue Do
            Else
                cbSeq = curseq
            End If
            bw.ReportProgress(1)
        Loop
    End Sub

    Private Sub BackgroundClipboard_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundClipboard.ProgressChanged
        ' this can update the user interface
        ' when ProgressPercentage > 0 changes are made
        Dim s As String

        If e.ProgressPercentage <> 1 Then
            Exit Sub
        End If

        s = ""
        If Clipboard.ContainsText Then s = Clipboard.GetText(TextDataFormat.Text)
        If s = "" Then
                ' When plain text gives nothing, Unicode text is fetched, converted to the bytes
                ' of the isoLatin1 encoding and decoded back to a string with it.
                s = Clipboard.GetText(TextDataFormat.UnicodeText)
                Dim iso As Byte() = Encoding.Convert(Encoding.Unicode, _
                    isoLatin1, Encoding.Unicode.GetBytes(s))
                s = isoLatin1.GetString(iso)

        End If

        ' Still empty after both attempts means there is no text to apply, so the fields are left
        ' alone.
        If s = "" Then
            'it isnt text
            Exit Sub
        End If

        If My.Settings.LogDetail Then
            MyFormMonitor.LogMsg(GetMsg("Main", "msgClipboardChanged", "") & " """ & s & """, " & MyJob.Name)
        End If


        UpdateAllPanels(s, ClassJob.UserButtonTypes.ClipboardMonitor)

    End Sub

    ''' <summary>
    ''' Polls the monitored window's title every 50 ms on the worker thread and hands each new title
    ''' to the UI thread as UserState. The ApiWindow may be created here on first use.
    ''' </summary>
    Private Sub BackgroundTitle_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundTitle.DoWork

        Dim bw As BackgroundWorker = CType(sender, BackgroundWorker)
        Do Until bw.CancellationPending
            Threading.Thread.Sleep(50)
            If ApiWindow Is Nothing Then ApiWindow = New SystemWindow(New IntPtr(MonitorHwnd))
            If ApiWindow.Title = winTitle Then
                Continue Do
            Else
                winTitle = ApiWindow.Title
                bw.ReportProgress(1, winTitle)
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Logs each reported title when detail logging is on, an empty one included, but only a
    ''' non-empty title reaches the title fields.
    ''' </summary>
    Private Sub BackgroundTitle_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundTitle.ProgressChanged

        If e.ProgressPercentage <> 1 Then
            Exit Sub
        End If
        Dim s As String = e.UserState
        If My.Settings.LogDetail Then
            MyFormMonitor.LogMsg(GetMsg("Main", "msgTitleChanged", "") & " """ & s & """, " & MyJob.Name)
        End If

        If s = "" Then
            'it isnt text
            Exit Sub
        End If
        UpdateAllPanels(s, ClassJob.UserButtonTypes.TitleBar)
    End Sub


    Private Sub ToolStrip1_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ToolStrip1.ItemClicked

    End Sub

End Class
