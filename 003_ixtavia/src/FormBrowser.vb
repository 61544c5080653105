Public Class FormBrowser
    ''' <summary>
    ''' Set on DocumentCompleted of the page itself and cleared on Navigating, so it only reflects
    ''' the latest navigation. A frame, or the blank page that clears the browser, completing does
    ''' not set it.
    ''' </summary>
    Private DocumentCompleted As Boolean

    Private Sub Browser_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles Browser.DocumentCompleted
        If e.Url = Browser.Url And e.Url.ToString <> "about:blank" Then DocumentCompleted = True
    End Sub

    Public Sub New()
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        RestoreWindow(Me, "")
    End Sub

    Private Sub FormBrowser_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        SaveWindow(Me, "")
    End Sub

    Private Sub Browser_Navigating(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserNavigatingEventArgs) Handles Browser.Navigating
        DocumentCompleted = False
    End Sub

    Public Function GetDocument(ByVal url As String) As String
        Browser.Navigate(url)
        'Wait until the document is completed loading
        Do Until DocumentCompleted = True
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        'Return the text
        GetDocument = Browser.DocumentText
        ' Clears the page once its text has been read.
        Browser.Navigate("about:blank")
    End Function
    Public Sub ShowURL(ByVal url As String)
        ' Blanks the previous page before the form becomes visible.
        ClearBrowser()
        Me.Show()
        Browser.Navigate(url)
    End Sub
    Public Sub PostForm(ByVal url As String, ByVal PostData As String)
        ' The form data is sent as isoLatin1 bytes, so characters outside that encoding do not
        ' survive.
        Dim PostDataBytes() As Byte = isoLatin1.GetBytes(PostData)

        ClearBrowser()
        Browser.Navigate(url, True, PostDataBytes, "")
    End Sub

    Private Sub ClearBrowser()
        Browser.Navigate("about:blank")
    End Sub

    Private Sub FormBrowser_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    End Sub

    Private Sub FormBrowser_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub
End Class
