' Stand-in for the print associations Windows holds for tif and pdf files: writes
' HKEY_CLASSES_ROOT\.<ext> and <type>\shell\printto\command into Mono's registry
' (machine store, so run it as root once: mono faxreg.exe).
Imports Microsoft.Win32

Module FaxReg
    Sub Main()
        For Each Ext As String In {"tif", "pdf"}
            Registry.SetValue("HKEY_CLASSES_ROOT\." & Ext, "", Ext & "file")
            Registry.SetValue("HKEY_CLASSES_ROOT\" & Ext & "file\shell\printto\command", "", "lp -d ""%2"" ""%1""")
        Next
    End Sub
End Module
