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
        ' Each pass first reads the good file to fill the labels, then shows that a failed read
        ' clears them: first by a missing path, then by a wrong password.
        For Each sPath As String In {sPfx & ".missing", sPfx}
            Form.txtCertificatePath.Text = sPfx
            Assert.True(CallPrivate("ReadCertFile"))
            Form.txtCertificatePath.Text = sPath
            If sPath = sPfx Then Form.txtCertificatePassword.Text = "wrong"
            Assert.False(CallPrivate("ReadCertFile"))
            Assert.Equal("", Form.lblCertSubject.Text & Form.lblCertIssuer.Text & Form.lblCertExpiration.Text)
        Next
        Assert.Contains("frmMain" & vbTab & "ReadCertFile" & vbTab, ReadProgramFilePath("ErrorLog.txt"))
    End Sub

    <Fact>
    Public Sub WithoutDefaultWebSiteTheFirstSiteIsChosenAndWithNoSiteTheErrorIsLogged()
        ' The ManagementObjectSearcher stub reads this file, one site name a line.
        IO.File.WriteAllLines(ProgramFilePath("iis/Sites.txt"), {"Alpha", "Beta"})
        OpenForm()
        Assert.Equal("Alpha", Form.cboIisSite.Text)
        Assert.Equal("", ReadProgramFilePath("ErrorLog.txt"))

        IO.File.WriteAllLines(ProgramFilePath("iis/Sites.txt"), New String() {})
        OpenForm()
        Assert.Equal(0, Form.cboIisSite.Items.Count)
        Assert.Contains("frmMain" & vbTab & "LoadIisSitesCombo" & vbTab, ReadProgramFilePath("ErrorLog.txt"))
        ' The form stays visible after the failure.
        Assert.True(Form.Visible)
    End Sub

    <Fact>
    Public Sub IniKeysAreReadFromTheirSectionAndRewrittenInPlace()
        Dim sFile As String = IO.Path.Combine(TempFolder, "test.ini")
        ' No file exists yet, so the default comes back.
        Assert.Equal("default", modINI.ReadIni("Settings", "key", "default", sFile))
        modINI.WriteIni("Settings", "key", "one", sFile)
        modINI.WriteIni("Other", "key", "other", sFile)
        ' The value keeps its own = because ReadIni splits at the first = only.
        modINI.WriteIni("Settings", "second", "a=b", sFile)
        ' Keys match without case, so this overwrites the existing line, which takes the new
        ' spelling KEY.
        modINI.WriteIni("Settings", "KEY", "two", sFile)
        Assert.Equal("two", modINI.ReadIni("settings", "key", "", sFile))
        Assert.Equal("a=b", modINI.ReadIni("Settings", "second", "", sFile))
        Assert.Equal("other", modINI.ReadIni("Other", "key", "", sFile))
        Assert.Equal("default", modINI.ReadIni("Other", "second", "default", sFile))
        ' second is inserted after Settings' last key, ahead of [Other], as FindKey points
        ' iInsertAt there.
        Assert.Equal({"[Settings]", "KEY=two", "second=a=b", "[Other]", "key=other"}, IO.File.ReadAllLines(sFile))
    End Sub
End Class
