''' <summary>
''' Collects a login and password, prefilling the login with the current user's name. Each text
''' change and each activation re-run EnableLogin, so Install is enabled only while both fields hold
''' text. Window placement is restored on load and saved on close.
''' </summary>
Public Class FormSvcInstall

    Private Sub chkSystemAccount_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        EnableLogin()

    End Sub

    Private Sub EnableLogin()

        ' A string is greater than "" only when it is non-empty, so both fields need at least one
        ' character.
        If txtLogin.Text > "" And txtPassword.Text > "" Then
            btnInstall.Enabled = True
        Else
            btnInstall.Enabled = False
        End If

    End Sub

    Private Sub FormSvcInstall_Activated(sender As Object, e As EventArgs) Handles Me.Activated

        EnableLogin()

    End Sub

    Private Sub FormSvcInstall_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed

        SaveWindow(Me, "")

    End Sub

    Private Sub FormSvcInstall_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        RestoreWindow(Me, "")

        txtLogin.Left = lblLogin.Left + lblLogin.Width + 10
        txtPassword.Left = txtLogin.Left

        txtLogin.Text = My.User.Name

        Width = lblLogin.Width + txtLogin.Width + btnInstall.Width + 60
        Height = btnCancel.Top + btnCancel.Height + 50

    End Sub

    Private Sub btnInstall_Click(sender As Object, e As EventArgs) Handles btnInstall.Click

        ' OK tells the caller that the dialog ended through Install.
        DialogResult = DialogResult.OK
        Hide()

    End Sub

    Private Sub txtLogin_TextChanged(sender As Object, e As EventArgs) Handles txtLogin.TextChanged
        EnableLogin()
    End Sub

    Private Sub txtPassword_TextChanged(sender As Object, e As EventArgs) Handles txtPassword.TextChanged
        EnableLogin()
    End Sub

End Class
