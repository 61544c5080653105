' Fills a grid from the monitor's window list, one row per non-empty line, restoring the form's
' placement on load and saving it on close.
Option Explicit On
Option Infer Off

Public Class FormActiveWindows

    Private Sub FormActiveWindows_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        SaveWindow(Me, "")
    End Sub

    Private Sub FormActiveWindows_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RestoreWindow(Me, "")
        ' The form is shown and painted before the grid fills.
        Me.Visible = True
        Application.DoEvents()

        Dim ListOfWindows() As String = Split(MyFormMonitor.AllValidWindows, vbNewLine)

        Dim MyListDescription As String
        For Each MyListDescription In ListOfWindows
            ' Skips empty pieces, such as the one after a trailing newline.
            If Len(MyListDescription) = 0 Then Continue For

            Dim MyRow As New DataGridViewRow()
            MyRow.CreateCells(DataGridViewList)
            ' Each line is tab-separated. Its first field goes to the second column and its second
            ' field to the first column.
            MyRow.Cells(1).Value = MyListDescription.Split(vbTab)(0)
            MyRow.Cells(0).Value = MyListDescription.Split(vbTab)(1)
            DataGridViewList.Rows.Add(MyRow)
        Next
    End Sub
    Private Sub DataGridViewList_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridViewList.CellContentClick

    End Sub
End Class
