Imports System.Reflection

' The rules the licence jobs rest on, through the manager's own modules and form.
Public Class RuleTests
    Implements IClassFixture(Of Stage)
    Private ReadOnly S As Stage

    Public Sub New(stage As Stage)
        S = stage
    End Sub

    <Fact>
    Public Sub ActivateTabButtonRulesAndSerialNormalising()
        Using f As New FormMain
            f.txtPIN.Text = "1234"
            f.txtSN.Text = "UF12"
            Assert.False(f.btnLicPerm.Enabled)
            f.txtSN.Text = " UF12 3 "
            Assert.Equal("UF12 3", f.txtSN.Text)
            Assert.True(f.btnLicPerm.Enabled And f.btnLicTemp.Enabled)
            f.txtPIN.Text = "12345"
            Assert.False(f.btnLicPerm.Enabled Or f.btnLicTemp.Enabled)
            f.txtLicLiveK1.Text = "a" : f.txtLicLiveK2.Text = "b"
            Assert.False(f.btnLicLiveManual.Enabled)
            f.txtLicLiveK3.Text = "c"
            Assert.True(f.btnLicLiveManual.Enabled)
            ' LostFocus is private, so it is called through reflection. As the cases show, "ab12c"
            ' keeps its digits 12 zero-padded after UF, empty gives UF0000000, and a full serial
            ' stays as it is.
            Dim lost As MethodInfo = GetType(FormMain).GetMethod("txtSN_LostFocus", BindingFlags.NonPublic Or BindingFlags.Instance)
            For Each c In {({"ab12c", "UF0000012"}), ({"", "UF0000000"}), ({"UF0190123", "UF0190123"})}
                f.txtSN.Text = c(0)
                lost.Invoke(f, {f.txtSN, EventArgs.Empty})
                Assert.Equal(c(1), f.txtSN.Text)
            Next
        End Using
    End Sub

    ' The INI files the toolbar and the messages rest on: a value comes back as written, also
    ' right after a write to the file last read.
    <Fact>
    Public Sub IniValuesReadBackAsWritten()
        Dim ini As String = S.NewHome() & "/uf90d.ini"
        ' The second write adds a new key to the file just read, and a value with backslashes must
        ' come back unchanged.
        WriteINI(ini, "apache", "port", "8284")
        Assert.Equal("8284", ReadINI(ini, "apache", "port"))
        WriteINI(ini, "apache", "docs", "C:\web\new\root")
        Assert.Equal("C:\web\new\root", ReadINI(ini, "apache", "docs"))
    End Sub

    <Fact>
    Public Sub LicFileWrittenAndReadBack()
        ' HomeFolder points the licence file into a fresh home. A later write with an empty serial
        ' clears the current serial. ReadLicFile then gives today's DateToJul value as the install
        ' date and 2470000 as the activation, with serial and std empty.
        HomeFolder = S.NewHome()
        Dim today As String = DateToJul(Now).ToString
        WriteLicFile("UF0000012", "", "K3")
        Assert.Equal("UF0000012", GetCurrentSN())
        WriteLicFile("", "2470000", "")
        Assert.Equal("", GetCurrentSN())
        Dim inst As String = "", act As String = "", sn As String = "", std As String = ""
        ReadLicFile(inst, act, sn, std)
        Assert.Equal({today, "2470000", "", ""}, {inst, act, sn, std})
    End Sub

    <Fact>
    Public Sub SystemIdAndExpiryFromTheLicenceTool()
        Dim h As String = S.NewHome()
        ' libkernel32.so is copied next to the manager assembly so that Mono loads it for the
        ' kernel32 calls.
        File.Copy(S.Root & "/stubs/kernel32/libkernel32.so", Path.GetDirectoryName(GetType(FormMain).Assembly.Location) & "/libkernel32.so", True)
        ComSpec = S.Root & "/stubs/cmd/bin/Debug/net48/cmd.exe"
        TempFolder = Path.GetTempPath()
        RuntimeFolder = h & "\rt"
        Dim id As String = "", cls As String = ""
        GetSystemID(id, cls)
        ' The system id is three groups of four upper-case hex digits. The class is the processor
        ' count capped at 999 and padded to three digits, so 8 processors give "008".
        Assert.Matches("^[0-9A-F]{4}-[0-9A-F]{4}-[0-9A-F]{4}$", id)
        Assert.Equal(Format(Math.Min(Environment.ProcessorCount, 999), "000"), cls)
        Assert.True(NeverActivated())
        Assert.False(IsRuntimeExpired())
        ' a licence tool that reports an expiry date: expired from nine days before it
        File.Delete(h & "/rt/pxpreg.exe")
        ' The tool script is rewritten with expiry 10 and then 8 days ahead. chmod makes it
        ' runnable, and the later write keeps that bit because the file already exists.
        File.WriteAllText(h & "/rt/pxpreg.exe", "#!/bin/sh" & vbLf & "echo Exp: " & Now.AddDays(10).ToString("yyyy-MM-dd") & vbLf)
        S.Run("chmod", "+x " & h & "/rt/pxpreg.exe")
        Assert.False(IsRuntimeExpired())
        File.WriteAllText(h & "/rt/pxpreg.exe", "#!/bin/sh" & vbLf & "echo Exp: " & Now.AddDays(8).ToString("yyyy-MM-dd") & vbLf)
        Assert.True(IsRuntimeExpired())
    End Sub
End Class
