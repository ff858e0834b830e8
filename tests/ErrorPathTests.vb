''' <summary>
''' The rules and error paths that the jobs rest on.
''' </summary>
Public Class ErrorPathTests
    Inherits FormTest

    <Fact>
    Public Sub AMissingFileOrWrongPasswordLeavesTheLabelsBlankAndAFailureIsLogged()
        Dim sPfx As String = MakeCertificate("ApplyCert Read Test", 400)
        OpenForm()
        Form.txtCertificatePassword.Text = Password
        For Each sPath As String In {sPfx & ".missing", sPfx}
            Form.txtCertificatePath.Text = sPfx
            Assert.True(CallPrivate("ReadCertFile"))
            Form.txtCertificatePath.Text = sPath
            If sPath = sPfx Then Form.txtCertificatePassword.Text = "wrong"
            Assert.False(CallPrivate("ReadCertFile"))
            Assert.Equal("", Form.lblCertSubject.Text & Form.lblCertIssuer.Text & Form.lblCertExpiration.Text)
        Next
        Assert.Contains("frmMain" & vbTab & "ReadCertFile" & vbTab, ReadProgramFile("ErrorLog.txt"))
    End Sub

    <Fact>
    Public Sub WithoutDefaultWebSiteTheFirstSiteIsChosenAndWithNoSiteTheErrorIsLogged()
        IO.File.WriteAllLines(ProgramFile("iis/Sites.txt"), {"Alpha", "Beta"})
        OpenForm()
        Assert.Equal("Alpha", Form.cboIisSite.Text)
        Assert.Equal("", ReadProgramFile("ErrorLog.txt"))

        IO.File.WriteAllLines(ProgramFile("iis/Sites.txt"), New String() {})
        OpenForm()
        Assert.Equal(0, Form.cboIisSite.Items.Count)
        Assert.Contains("frmMain" & vbTab & "LoadIisSitesCombo" & vbTab, ReadProgramFile("ErrorLog.txt"))
        Assert.True(Form.Visible)
    End Sub

    <Fact>
    Public Sub IniKeysAreReadFromTheirSectionAndRewrittenInPlace()
        Dim sFile As String = IO.Path.Combine(TempFolder, "test.ini")
        Assert.Equal("default", ApplyCert.modINI.ReadIni("Settings", "key", "default", sFile))
        ApplyCert.modINI.WriteIni("Settings", "key", "one", sFile)
        ApplyCert.modINI.WriteIni("Other", "key", "other", sFile)
        ApplyCert.modINI.WriteIni("Settings", "second", "a=b", sFile)
        ApplyCert.modINI.WriteIni("Settings", "KEY", "two", sFile)
        Assert.Equal("two", ApplyCert.modINI.ReadIni("settings", "key", "", sFile))
        Assert.Equal("a=b", ApplyCert.modINI.ReadIni("Settings", "second", "", sFile))
        Assert.Equal("other", ApplyCert.modINI.ReadIni("Other", "key", "", sFile))
        Assert.Equal("default", ApplyCert.modINI.ReadIni("Other", "second", "default", sFile))
        Assert.Equal({"[Settings]", "KEY=two", "second=a=b", "[Other]", "key=other"}, IO.File.ReadAllLines(sFile))
    End Sub
End Class
