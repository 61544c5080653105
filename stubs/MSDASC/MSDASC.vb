' Stand-in for the Windows data link dialog (MSDASC.DataLinks): PromptNew asks for a
' connection string and returns an ADODB.Connection holding it, or Nothing on Cancel.
Imports System.Windows.Forms

Namespace MSDASC

    Public Class DataLinks
        Public Function PromptNew() As ADODB.Connection
            Dim Dlg As New Form, Txt As New TextBox, Ok As New Button, Cancel As New Button
            Dlg.Text = "Data Link Properties"
            Dlg.FormBorderStyle = FormBorderStyle.FixedDialog
            Dlg.StartPosition = FormStartPosition.CenterScreen
            Dlg.ClientSize = New Drawing.Size(420, 90)
            Dim Lbl As New Label With {.Text = "Connection string:", .Left = 10, .Top = 10, .Width = 400}
            Txt.Name = "txtConnectionString" : Txt.SetBounds(10, 30, 400, 20)
            Ok.Text = "OK" : Ok.DialogResult = DialogResult.OK : Ok.SetBounds(250, 60, 75, 24)
            Cancel.Text = "Cancel" : Cancel.DialogResult = DialogResult.Cancel : Cancel.SetBounds(335, 60, 75, 24)
            Dlg.Controls.AddRange(New Control() {Lbl, Txt, Ok, Cancel})
            Dlg.AcceptButton = Ok : Dlg.CancelButton = Cancel
            If Dlg.ShowDialog() <> DialogResult.OK Then Return Nothing
            ' The text is used as typed, while the Windows dialog builds the string from the
            ' provider and properties chosen in it.
            Return New ADODB.Connection With {.ConnectionString = Txt.Text}
        End Function
    End Class

End Namespace
