Public Class FormHelp

    ''' <summary>
    ''' Set before first show, since Load passes it to RestoreWindow.
    ''' </summary>
    Public jobname As String

    Private Sub FormHelp_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

    End Sub

    Private Sub FormHelp_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        SaveWindow(Me, jobname)
        ' If the user is attempting to close the help form then hide it instead.

        If e.CloseReason = CloseReason.UserClosing Then
            Me.Hide()
            ' Cancelling keeps the form alive for reuse; other close reasons, like application
            ' exit, still close it.
            e.Cancel = True
        End If
    End Sub

    Private Sub FormHelp_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        RestoreWindow(Me, jobname)
    End Sub

End Class
