' Lets the user view and edit the connection, notification and logging settings kept in
' My.Settings. The constructor copies each setting into its control, and only the OK button copies
' the controls back and calls WriteSettings. Window placement uses RestoreWindow when the form is
' built and loaded, and SaveWindow when it closes, all with an empty name. F1 opens the same help
' topic as the Help button.
Option Explicit On
Option Strict On

Public Class FormConfigure
 Private Sub FormConfigure_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
  SaveWindow(Me, "") : End Sub

 Private Sub FormConfigure_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
  ' Only F1 with no Shift, Ctrl or Alt opens help, and PerformClick sends it through the Help
  ' button's handler.
  If e.Modifiers = Keys.None And e.KeyCode = Keys.F1 Then ButtonHelp.PerformClick()
 End Sub

 Private Sub FormConfigure_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
  RestoreWindow(Me, "") : End Sub

 Public Sub New()
  InitializeComponent()                                                           ' This call is required by the Windows Form Designer.
  ' The controls are filled before the form is shown, and the show-password box always starts
  ' unchecked because it is not read from settings.
  With My.Settings
   TextBoxServerAddress.Text = .ServerAddress
   TextBoxLogin.Text = .Login
   TextBoxPassword.Text = .Password
   TextBoxRuleFile.Text = .RuleFile

   CheckBoxShowPassword.Checked = False
   CheckBoxNotifications.Checked = .ShowNotifications
   CheckBoxLogDetail.Checked = .LogDetail
  End With
  RestoreWindow(Me, "") : End Sub

 Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
  With My.Settings
   .ServerAddress = TextBoxServerAddress.Text
   .Login = TextBoxLogin.Text
   .Password = TextBoxPassword.Text
   .RuleFile = TextBoxRuleFile.Text
   .ShowNotifications = CheckBoxNotifications.Checked
   .LogDetail = CheckBoxLogDetail.Checked
  End With
  ' WriteSettings is called after all six values are assigned, so it sees the full set of edits.
  WriteSettings() : End Sub

 Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
  End Sub

 Private Sub CheckBoxShowPassword_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxShowPassword.CheckedChanged
  ' A PasswordChar of ChrW(0) shows the password as plain text, and the asterisk masks it again.
  If CheckBoxShowPassword.Checked Then TextBoxPassword.PasswordChar = ChrW(0) Else TextBoxPassword.PasswordChar = "*"c
 End Sub

 Private Sub Panel1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel1.Paint
  End Sub

 Private Sub LinkLabelBrowser_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabelBrowser.LinkClicked
  ' Opens the saved ServerAddress, not the text box, so an address edited but not confirmed with
  ' OK is not opened.
  OpenDocument(My.Settings.ServerAddress) : End Sub

 Private Sub LinkLabelShowWindows_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabelShowWindows.LinkClicked
  FormActiveWindows.Show() : End Sub

 Private Sub LinkLabelUser_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabelUser.LinkClicked
  MsgBox(My.User.Name, , GetMsg("FormConfigure", "msgUserName", "")) : End Sub

 Private Sub ButtonHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
  Help.ShowHelp(Me, HelpFile, HelpNavigator.Topic, "/Configuration.htm") : End Sub

 Private Sub TextBoxServerAddress_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxServerAddress.GotFocus
  ' Shows the tip two pixels below the bottom edge of the text box, and LostFocus hides it again.
  ToolTip1.Show(GetMsg(Me.Name, "tipServerAddress", ""), Me.TextBoxServerAddress, 0, Me.TextBoxServerAddress.Height + 2) : End Sub

 Private Sub TextBoxServerAddress_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxServerAddress.LostFocus
  ToolTip1.Hide(Me.TextBoxServerAddress) : End Sub

 Private Sub TextBoxServerAddress_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxServerAddress.TextChanged
  End Sub

 Private Sub CheckBoxLogDetail_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxLogDetail.CheckedChanged
  End Sub
End Class
