' Stand-in for uf90c.exe, the document server's client: "-v" shows its version in a window.
Module Uf90c
    Sub Main(args() As String)
        If args.Any(Function(a) a.ToLower = "-v") Then
            Windows.Forms.MessageBox.Show("uf90c version " & Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString() & " (stand-in client)", "uf90c")
        End If
    End Sub
End Module
