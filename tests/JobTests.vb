''' <summary>
''' One test a job of frmMain, driven as a user drives the window.
''' </summary>
Public Class JobTests
    Inherits FormTest

    <Fact>
    Public Sub FirstStartOpensTitledWithTheDefaultsAndLogsNothing()
        OpenForm()
        Assert.Equal("ApplyCert, v.1.0.0.0", Form.Text)
        Assert.Equal("C:\Certificates", Form.txtTargetFolder.Text)
        Assert.Equal("", Form.txtCertificatePassword.Text)
        ' Passes whether the error log is absent or empty.
        Assert.Equal("", ReadProgramFilePath("ErrorLog.txt"))
    End Sub

    <Fact>
    Public Sub ClosingSavesTheFieldsAndTheNextStartRestoresThem()
        Dim sPfx As String = MakeCertificate("ApplyCert Restore Test", 400)
        OpenForm()
        Form.txtTargetFolder.Text = TempFolder
        Form.txtCertificatePassword.Text = Password
        Form.txtCertificatePath.Text = sPfx
        Form.txtHostName.Text = "www.applycert.test"
        Form.Close()
        ' Close writes ApplyCert.ini, but the password must not appear in it as plain text, even
        ' though the next start brings it back.
        Assert.DoesNotContain(Password, ReadProgramFilePath("ApplyCert.ini"))

        ' The second OpenForm disposes the closed window and builds a new one, like a restart.
        OpenForm()
        Assert.Equal(TempFolder, Form.txtTargetFolder.Text)
        Assert.Equal(Password, Form.txtCertificatePassword.Text)
        Assert.Equal(sPfx, Form.txtCertificatePath.Text)
        Assert.Equal("www.applycert.test", Form.txtHostName.Text)
        ' The subject is filled at start from the restored path and password, without pressing
        ' Reload.
        Assert.Equal("CN=ApplyCert Restore Test", Form.lblCertSubject.Text)
    End Sub

    <Fact>
    Public Sub TheListShowsTheStoreColouredByExpirationOldestFirst()
        ' A store holding a single certificate.
        Dim oExpired As X509Certificate2 = AddToStore(ProgramFilePath("expired.pem"))
        OpenForm()
        ' expired.pem is read from the program folder. The item text is the CN, and the expiration
        ' column (index 2) is LightPink.
        Assert.Equal("ApplyCert Expired Test", ListItem(oExpired.Thumbprint).Text)
        Assert.Equal(Drawing.Color.LightPink, ListItem(oExpired.Thumbprint).SubItems(2).BackColor)

        Dim oSoon As X509Certificate2 = AddToStore(MakeCertificate("ApplyCert Soon Test", 10))
        Dim oLater As X509Certificate2 = AddToStore(MakeCertificate("ApplyCert Later Test", 400))
        ' The list was filled when the window opened, before these two certificates existed, so it
        ' has to be reloaded to show them.
        Form.ReLoadListToolStripMenuItem.PerformClick()
        Assert.Equal(Drawing.Color.Yellow, ListItem(oSoon.Thumbprint).SubItems(2).BackColor)
        ' The 10-day certificate is marked Yellow, while the 400-day one keeps the default Window
        ' colour.
        Assert.Equal(Drawing.SystemColors.Window, ListItem(oLater.Thumbprint).SubItems(2).BackColor)
        Dim sExpirations As String() = Form.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(2).Text).ToArray
        ' The column text is compared ordinally, so this passes only if the dates as displayed
        ' sort as text in the same order as in time.
        Assert.Equal(sExpirations.OrderBy(Function(s) s, StringComparer.Ordinal), sExpirations)
    End Sub

    <Fact>
    Public Sub ReloadReadsTheCertificateFile()
        Dim sPfx As String = MakeCertificate("ApplyCert Reload Test", 400)
        OpenForm()
        Form.txtCertificatePath.Text = sPfx
        Form.txtCertificatePassword.Text = Password
        Form.cmdReload.PerformClick()
        Assert.Equal("CN=ApplyCert Reload Test", Form.lblCertSubject.Text)
        ' A self-signed certificate names itself as issuer, so subject and issuer match.
        Assert.Equal("CN=ApplyCert Reload Test", Form.lblCertIssuer.Text)
        Assert.NotEqual("", Form.lblCertExpiration.Text)
    End Sub

    <Fact>
    Public Sub DoubleClickingThePasswordLabelShowsThenHidesThePassword()
        OpenForm()
        ' A real double-click cannot be sent in a test, so the protected Control.OnDoubleClick is
        ' raised by reflection.
        Dim oDoubleClick As Reflection.MethodInfo = GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        oDoubleClick.Invoke(Form.lblPasswordLabel, {EventArgs.Empty})
        ' NullChar means the password is shown in clear. The second double-click puts the "*" mask
        ' back.
        Assert.Equal(ControlChars.NullChar, Form.txtCertificatePassword.PasswordChar)
        oDoubleClick.Invoke(Form.lblPasswordLabel, {EventArgs.Empty})
        Assert.Equal("*"c, Form.txtCertificatePassword.PasswordChar)
    End Sub

    <Fact>
    Public Sub TheTimerEnablesInstallAndBindOnlyWithTheirFields()
        Dim sPfx As String = MakeCertificate("ApplyCert Timer Test", 400)
        OpenForm()
        WaitForTimer()
        ' After one tick with empty fields, both buttons stay disabled.
        Assert.False(Form.cmdInstallCertificate.Enabled)
        Assert.False(Form.cmdBind.Enabled)

        Form.txtCertificatePath.Text = sPfx
        Form.txtCertificatePassword.Text = Password
        Form.cmdReload.PerformClick()
        Form.txtHostName.Text = "www.applycert.test"
        Form.txtNewThumbprint.Text = "0123456789ABCDEF"
        WaitForTimer()
        Assert.True(Form.cmdInstallCertificate.Enabled)
        Assert.True(Form.cmdBind.Enabled)

        ' Clearing only the thumbprint is enough for the next tick to disable Bind.
        Form.txtNewThumbprint.Text = ""
        WaitForTimer()
        Assert.False(Form.cmdBind.Enabled)
    End Sub

    <Fact>
    Public Sub InstallPutsTheFileIntoTheStoreAndShowsItsThumbprint()
        Dim sPfx As String = MakeCertificate("ApplyCert Install Test", 400)
        ' The thumbprint is computed independently of the form, so the form's own result can be
        ' checked against it.
        Dim sThumbprint As String = New X509Certificate2(sPfx, Password).Thumbprint
        OpenForm()
        Form.txtCertificatePath.Text = sPfx
        Form.txtCertificatePassword.Text = Password
        Form.cmdReload.PerformClick()
        ' PerformClick does nothing on a disabled button, so the timer must first enable Install.
        WaitForTimer()
        Form.cmdInstallCertificate.PerformClick()
        Assert.Equal(sThumbprint, Form.txtNewThumbprint.Text)
        Assert.True(InStore(sThumbprint))
    End Sub

    <Fact>
    Public Sub BindReplacesThePort443BindingWithTheNewThumbprint()
        Dim oCert As X509Certificate2 = AddToStore(MakeCertificate("ApplyCert Bind Test", 400))
        ' Each line is an endpoint, a tab and a thumbprint. Port 443 starts as OLD and port 8443
        ' as OTHER.
        IO.File.WriteAllLines(ProgramFilePath("iis/SslBindings.txt"), {"*!443" & vbTab & "OLD", "*!8443" & vbTab & "OTHER"})
        OpenForm()
        Form.txtHostName.Text = "www.applycert.test"
        Form.txtNewThumbprint.Text = oCert.Thumbprint
        WaitForTimer()
        Form.cmdBind.PerformClick()
        Dim sBindings As String() = IO.File.ReadAllLines(ProgramFilePath("iis/SslBindings.txt"))
        ' The lines are sorted so the check ignores the order in which the form writes them. Only
        ' the 443 line may change.
        Array.Sort(sBindings, StringComparer.Ordinal)
        Assert.Equal({"*!443" & vbTab & oCert.Thumbprint, "*!8443" & vbTab & "OTHER"}, sBindings)
    End Sub

    <Fact>
    Public Sub BindToThisCertificateBindsTheSelectedCertificate()
        Dim oCert As X509Certificate2 = AddToStore(MakeCertificate("ApplyCert Bind This Test", 400))
        OpenForm()
        ListItem(oCert.Thumbprint).Selected = True
        Form.BindToThisCertificateToolStripMenuItem.PerformClick()
        ' The constructor deleted SslBindings.txt, so exactly one line remains. The menu item does
        ' not wait for the timer.
        Assert.Equal({"*!443" & vbTab & oCert.Thumbprint}, IO.File.ReadAllLines(ProgramFilePath("iis/SslBindings.txt")))
    End Sub

    <Fact>
    Public Sub ExportWritesTheSelectedCertificateProtectedByThePassword()
        Dim oCert As X509Certificate2 = AddToStore(MakeCertificate("*.applycert.test", 400))
        OpenForm()
        Form.txtTargetFolder.Text = TempFolder
        Form.txtCertificatePassword.Text = Password
        ListItem(oCert.Thumbprint).Selected = True
        Form.ExportToTargetFolderToolStripMenuItem.PerformClick()
        ' The "*" of the CN becomes "$" in the exported file name.
        Dim oExported As New X509Certificate2(IO.Path.Combine(TempFolder, "$.applycert.test.pfx"), Password)
        Assert.Equal(oCert.Thumbprint, oExported.Thumbprint)
        ' The log shows the placeholder $exportPassword instead of the password itself.
        Assert.Contains("$exportPassword", ReadProgramFilePath("ProgramLog.txt"))
        Assert.DoesNotContain(Password, ReadProgramFilePath("ProgramLog.txt"))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheCertificateFromTheStoreAndTheList()
        Dim oCert As X509Certificate2 = AddToStore(MakeCertificate("ApplyCert Delete Test", 400))
        OpenForm()
        ' The menu item first asks ConfirmDeletion, a modal question; this is its Yes path.
        CallPrivate("DeleteCertificate", oCert.Thumbprint)
        ' The list is reloaded so the assertion below sees the store as it is after the deletion.
        Form.ReLoadListToolStripMenuItem.PerformClick()
        Assert.False(InStore(oCert.Thumbprint))
        Assert.Null(ListItem(oCert.Thumbprint))
    End Sub

    <Fact>
    Public Sub TheSiteListHoldsTheIisSitesWithDefaultWebSiteChosen()
        IO.File.WriteAllLines(ProgramFilePath("iis/Sites.txt"), {"Intranet", "Default Web Site"})
        OpenForm()
        ' The sites keep their file order, yet Default Web Site is chosen although it comes
        ' second.
        Assert.Equal({"Intranet", "Default Web Site"}, Form.cboIisSite.Items.Cast(Of String))
        Assert.Equal("Default Web Site", Form.cboIisSite.Text)
    End Sub
End Class
