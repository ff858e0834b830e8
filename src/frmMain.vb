' Manages certificates in the local machine's personal store from a Windows Forms window: it lists
' them with expiry highlighting, reads a chosen PFX file, installs it, binds a certificate to IIS
' on port 443, exports selected certificates to PFX files and deletes them. Most store and IIS
' work runs as short PowerShell scripts, each in a fresh PowerShell instance; inputs go in as
' session variables rather than being pasted into script text, and outputs are read back the same
' way. Settings are loaded from the INI file when the form loads and saved when it closes, with
' the password passing through DecryptString and EncryptString. A timer keeps calling
' ValidateImport, which enables the install button once a file has been read and the bind button
' once a thumbprint is present, so the usual order is read file, install, then bind.
Imports System.Management
Imports System.Text
Imports System.Management.Automation


Public Class frmMain
    ''' <summary>
    ''' Module tag passed as the first argument of every WriteToErrorLog call in this form.
    ''' </summary>
    Dim msModuleName As String = "frmMain"
    ''' <summary>
    ''' Column indexes in the order LoadTheList adds them. Index 0 is the item's own Text, so
    ''' SubItems(ListCol.X) lines up with column X. The sixth column, Exportable, has no member.
    ''' </summary>
    Private Enum ListCol
        Subject
        Issuer
        Expiration
        Thumbprint
        SerialNumber
    End Enum

    ''' <summary>
    ''' The text boxes are filled before ReadCertFile runs because it reads txtCertificatePath and
    ''' txtCertificatePassword. A single Try covers every step, so an exception in one step skips
    ''' all the steps after it.
    ''' </summary>
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try

            txtTargetFolder.Text = modINI.ReadIni("Settings", "txtTargetFolder", "C:\Certificates", "")
            Dim sTempPassword As String = modINI.ReadIni("Settings", "txtCertificatePassword", "", "")
            txtCertificatePassword.Text = DecryptString(sTempPassword)
            txtCertificatePath.Text = modINI.ReadIni("Settings", "txtCertificatePath", "", "")
            txtHostName.Text = modINI.ReadIni("Settings", "txtHostName", "", "")
            cboIisSite.Text = modINI.ReadIni("Settings", "cboIisSite", "Default Web Site", "")

            Me.Text = My.Application.Info.AssemblyName & ", v." & My.Application.Info.Version.ToString
            ' Runs after the INI value is placed in cboIisSite and then sets the combo text to
            ' Default Web Site itself.
            Call LoadIisSitesCombo()
            Call ReadCertFile()
            Call LoadTheList()

        Catch ex As Exception
            Call WriteToErrorLog(msModuleName, "frmMain_Load", ex.Message, Erl)
        End Try
    End Sub


    Private Sub LoadIisSitesCombo()
        Dim oOptions As ConnectionOptions
        Dim oScope As ManagementScope
        Dim oQuery As ObjectQuery
        Dim oSearcher As ManagementObjectSearcher
        Dim oColl As ManagementObjectCollection
        Dim oItem As ManagementObject

        Try
            cboIisSite.Items.Clear()

            'Connect to IIS
            oOptions = New ConnectionOptions
            ' The IIS WebAdministration WMI namespace refuses connections below packet privacy, so
            ' Connect would fail without this level.
            oOptions.Authentication = AuthenticationLevel.PacketPrivacy
            oScope = New ManagementScope("\\.\root\WebAdministration", oOptions)
            oScope.Connect()

            'Query IIS for its sites
            oQuery = New ObjectQuery("SELECT * FROM Site")
            oSearcher = New ManagementObjectSearcher(oScope, oQuery)
            oColl = oSearcher.Get
            For Each oItem In oColl
                cboIisSite.Items.Add(oItem.Properties("Name").Value)
            Next

            ' Setting Text selects a matching site if one exists. If no site has that name,
            ' SelectedIndex stays -1 and the first site is chosen instead. With no sites at all,
            ' setting index 0 throws, and the exception is caught and logged.
            cboIisSite.Text = "Default Web Site"
            If cboIisSite.SelectedIndex = -1 Then
                cboIisSite.SelectedIndex = 0
            End If

        Catch ex As Exception
            Call WriteToErrorLog(msModuleName, "LoadIisSitesCombo", ex.Message, Erl)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the grid with one row per certificate in LocalMachine\My, taken from the $cert
    ''' variable that the script leaves in its runspace.
    ''' </summary>
    Private Sub LoadTheList()
        Try
            ListView1.Items.Clear()

            Dim ps As PowerShell = PowerShell.Create()
            Dim _tscript As StringBuilder = New StringBuilder

            ' @( ) keeps $cert an array when the store holds a single certificate, or none.
            _tscript.AppendLine("$cert = @(Get-ChildItem -Path Cert:LocalMachine\MY)")
            ps.AddScript(_tscript.ToString())
            ps.Invoke()

            ' The variable must be read before Dispose, because the runspace created by
            ' PowerShell.Create goes away with the instance.
            Dim MyCert As Object = ps.Runspace.SessionStateProxy.GetVariable("cert")
            ps.Dispose()

            ' MyCert is late-bound. Each element is a PSObject whose BaseObject is the
            ' certificate, so the member calls below are resolved at run time.
            For Each Results As PSObject In MyCert
                Dim lvi As New ListViewItem
                ' Without this, the item's own style would paint every subitem, and the expiry
                ' colours below would not show.
                lvi.UseItemStyleForSubItems = False
                lvi.Text = Results.BaseObject.Subject.Replace("CN=", "") '(ListCol.Subject)

                lvi.SubItems.Add(Results.BaseObject.Issuer) '(ListCol.Issuer)

                Dim dExpiration As Date = Results.BaseObject.NotAfter
                ' Examples: a certificate that expired yesterday turns pink, one expiring in 10
                ' days turns yellow, and one expiring in 45 days keeps the window colour.
                If dExpiration < Now Then
                    lvi.SubItems.Add(Format(dExpiration, "yyyy/MM/dd HH:mm:ss")).BackColor = Color.LightPink
                ElseIf DateDiff(DateInterval.Day, Now, dExpiration) < 30 Then
                    lvi.SubItems.Add(Format(dExpiration, "yyyy/MM/dd HH:mm:ss")).BackColor = Color.Yellow
                Else
                    lvi.SubItems.Add(Format(dExpiration, "yyyy/MM/dd HH:mm:ss")).BackColor = SystemColors.Window
                End If

                lvi.SubItems.Add(Results.BaseObject.Thumbprint)  '(ListCol.Thumbprint)
                lvi.SubItems.Add(Results.BaseObject.SerialNumber)  '(ListCol.SerialNumber)


                ' Sixth column holds the text "True" or "False".
                lvi.SubItems.Add(ReturnTrueIfExportable(Results.BaseObject))
                ListView1.Items.Add(lvi)
            Next
            ' The year-first, fixed-width date text makes text order match date order for the
            ' expiration column.
            Call SortMyListViewByColumn(ListView1, ListCol.Expiration, True) 'Sort by Expiration.
        Catch ex As Exception
            Call WriteToErrorLog(msModuleName, "LoadTheList", ex.Message, Erl)
        End Try

    End Sub
    ''' <summary>
    ''' Returns "True" when the certificate has no private key, and also when reading the key
    ''' information throws. Otherwise it returns the CSP container's Exportable flag as text.
    ''' </summary>
    Private Function ReturnTrueIfExportable(oBaseObject As Object) As String
        Dim sTemp As String = "True"
        Try
            If oBaseObject.PrivateKey Is Nothing Then
            Else
                sTemp = oBaseObject.PrivateKey.CspKeyContainerInfo.Exportable.ToString
            End If
        Catch ex As Exception
        End Try
        Return sTemp
    End Function
    Private Sub ColorTheList()
        Try
            For Each oLi As ListViewItem In ListView1.Items
                oLi.UseItemStyleForSubItems = False
            Next
        Catch ex As Exception
            Call WriteToErrorLog(msModuleName, "ColorTheList", ex.Message, Erl)
        End Try
    End Sub

    Private Sub cmdSelectCertificateFile_Click(sender As Object, e As EventArgs) Handles cmdSelectCertificateFile.Click
        Try
            Dim oOFD As New OpenFileDialog
            ' Only when BrowseMyFile reports success is the file at txtCertificatePath read and
            ' the labels refilled.
            If BrowseMyFile(oOFD, txtCertificatePath.Text, "") Then
                If ReadCertFile() Then
                Else
                    MsgBox("Error reading the file")
                End If
            End If
        Catch ex As Exception
            Call WriteToErrorLog(msModuleName, "cmdSelectCertificateFile_Click", ex.Message, Erl)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when the file exists and loads with the current password. The labels are
    ''' cleared first, so after a failed read lblCertExpiration stays empty and ValidateImport keeps
    ''' the install button disabled.
    ''' </summary>
    Private Function ReadCertFile() As Boolean
        ReadCertFile = False
        Try
            lblCertExpiration.Text = ""
            lblCertIssuer.Text = ""
            lblCertSubject.Text = ""
            If IO.File.Exists(txtCertificatePath.Text) Then
                Dim sCertPath As String = txtCertificatePath.Text
                ' InStrRev is 1-based, so Substring starts just after the last backslash. For
                ' "\\srv\share\site.pfx", InStrRev gives 12 and Substring(12) gives "site.pfx".
                ' With no backslash it gives 0, so the whole text is used.
                Dim sFileName As String = txtCertificatePath.Text.Substring(InStrRev(txtCertificatePath.Text, "\"))

                Dim sTempCertPath As String = Environment.GetEnvironmentVariable("temp") & "\" & sFileName

                ' UNC paths are copied into the temp folder and the local copy is loaded. Any
                ' earlier copy with the same name is deleted first because File.Copy without
                ' overwrite throws when the target exists.
                If txtCertificatePath.Text.Substring(0, 2) = "\\" Then
                    If IO.File.Exists(sTempCertPath) Then IO.File.Delete(sTempCertPath)
                    IO.File.Copy(txtCertificatePath.Text, sTempCertPath)
                    sCertPath = sTempCertPath
                End If

                Dim cert = New System.Security.Cryptography.X509Certificates.X509Certificate2(sCertPath,
                             txtCertificatePassword.Text,
                             System.Security.Cryptography.X509Certificates.X509KeyStorageFlags.MachineKeySet)

                ' lblCertExpiration is what ValidateImport checks before it enables installing.
                lblCertExpiration.Text = cert.GetExpirationDateString
                lblCertIssuer.Text = cert.GetIssuerName
                lblCertSubject.Text = cert.Subject

                ReadCertFile = True
            End If
        Catch ex As Exception
            Call WriteToErrorLog(msModuleName, "ReadCertFile", ex.Message, Erl)
        End Try
    End Function

    Private Sub cmdReadCertificates_Click(sender As Object, e As EventArgs)
        Try

        Catch ex As Exception
            Call WriteToErrorLog(msModuleName, "cmdReadCertificates_Click", ex.Message, Erl)
        End Try
    End Sub

    Public Sub ListSSLCertificateBindings(LCID As Integer, ByRef Application As String(), ByRef CertificateHash As String(),
                                        ByRef IPAddresses As String(), ByRef Port As Integer(), ByRef Errors As String(),
                                        ByRef Length As Integer, ByRef HRESULT As Integer)
    End Sub


    Private Sub cmdTargetFolder_Click(sender As Object, e As EventArgs) Handles cmdTargetFolder.Click
        Dim oFBD As New FolderBrowserDialog
        Call BrowseMyFolder(oFBD, txtTargetFolder.Text)
    End Sub

    ''' <summary>
    ''' Runs one PowerShell export per selected row. The file is named after the Subject column with
    ''' "*" turned into "$", since Windows file names cannot contain "*". For example,
    ''' "*.example.com" is saved as "$.example.com.pfx" in the target folder.
    ''' </summary>
    Private Sub ExportToTargetFolderToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExportToTargetFolderToolStripMenuItem.Click
        Try
            For Each lvi As ListViewItem In ListView1.SelectedItems
                Dim sName As String = lvi.SubItems(ListCol.Subject).Text.Replace("*", "$") 'Fix the *. as $.
                Dim sThumbprint As String = lvi.SubItems(ListCol.Thumbprint).Text


                Dim ps As PowerShell = PowerShell.Create()
                Dim _tscript As StringBuilder = New StringBuilder

                ' -like compares the thumbprint without regard to case; a hex thumbprint holds no
                ' wildcard characters, so it matches only that certificate. Export('PFX',
                ' password) returns the bytes that WriteAllBytes writes to $exportFile.
                Dim sScript As String = "dir cert:\localmachine\my  | where-object { $_.ThumbPrint -like $exportThumbprint } | Foreach-Object { [system.IO.file]::WriteAllBytes($exportFile,     ($_.Export('PFX', $exportPassword)) ) }"

                ' The logged text holds only the variable names, not the thumbprint, path or
                ' password values.
                Call WriteToProgramLog(sScript)

                ps.Runspace.SessionStateProxy.SetVariable("exportThumbprint", sThumbprint)
                ps.Runspace.SessionStateProxy.SetVariable("exportFile", txtTargetFolder.Text & "\" & sName & ".pfx")
                ps.Runspace.SessionStateProxy.SetVariable("exportPassword", txtCertificatePassword.Text)
                _tscript.AppendLine("Import-Module WebAdministration")
                _tscript.AppendLine(sScript)
                ps.AddScript(_tscript.ToString())
                ' Errors raised by the script's commands go to the PowerShell error stream rather
                ' than being thrown from Invoke, so only exceptions from the .NET calls reach the
                ' catch below.
                ps.Invoke()
                ps.Dispose()
            Next


        Catch ex As Exception
            Call WriteToErrorLog(msModuleName, "ExportToTargetFolderToolStripMenuItem_Click", ex.Message, Erl)
        End Try
    End Sub

    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            Call WriteIni("Settings", "txtTargetFolder", txtTargetFolder.Text, "")
            ' Stored through EncryptString, matching the DecryptString applied when the form
            ' loads.
            Call WriteIni("Settings", "txtCertificatePassword", EncryptString(txtCertificatePassword.Text), "")
            Call WriteIni("Settings", "txtCertificatePath", txtCertificatePath.Text, "")
            Call WriteIni("Settings", "txtHostName", txtHostName.Text, "")
            Call WriteIni("Settings", "cboIisSite", cboIisSite.Text, "")
        Catch ex As Exception
            Call WriteToErrorLog(msModuleName, "frmMain_FormClosing", ex.Message, Erl)
        End Try
    End Sub

    Private Sub lblPasswordLabel_DoubleClick(sender As Object, e As EventArgs) Handles lblPasswordLabel.DoubleClick
        ShowOrHidePassword(txtCertificatePassword)
    End Sub

    Private Sub cmdInstallCertificate_Click(sender As Object, e As EventArgs) Handles cmdInstallCertificate.Click
        Call InstallCertificate()
    End Sub
    ''' <summary>
    ''' Imports the PFX at txtCertificatePath, the path as typed rather than any temp copy, into
    ''' LocalMachine\My. The resulting thumbprint goes into txtNewThumbprint, which cmdBind uses and
    ''' which ValidateImport requires before it enables binding.
    ''' </summary>
    Private Sub InstallCertificate()
        Try
            Dim ps As PowerShell = PowerShell.Create()
            Dim _tscript As StringBuilder = New StringBuilder

            ps.Runspace.SessionStateProxy.SetVariable("certPath", txtCertificatePath.Text)
            ps.Runspace.SessionStateProxy.SetVariable("certPass", txtCertificatePassword.Text)
            _tscript.AppendLine("$pfx = New-Object System.Security.Cryptography.X509Certificates.X509Certificate2")
            ' PersistKeySet keeps the key in the store after this object is released, and
            ' MachineKeySet puts it in the machine's key store, where IIS can read it. Exportable
            ' allows a later export of it.
            _tscript.AppendLine("$pfx.Import($certPath,$certPass,""Exportable,PersistKeySet,MachineKeySet"")")
            _tscript.AppendLine("$store = New-Object System.Security.Cryptography.X509Certificates.X509Store(""My"",""LocalMachine"")")
            ' MaxAllowed opens the store with the highest access the process holds. Adding to the
            ' machine store needs administrator rights.
            _tscript.AppendLine("$store.Open(""MaxAllowed"")")
            _tscript.AppendLine("$store.Add($pfx)")
            _tscript.AppendLine("$store.Close()")
            _tscript.AppendLine("$certThumbprint = $pfx.Thumbprint")
            ps.AddScript(_tscript.ToString())
            ps.Invoke()
            ' If the script stopped before setting $certThumbprint, this is Nothing, which leaves
            ' the text box empty and the bind button disabled.
            Dim MyThumbprint As String = ps.Runspace.SessionStateProxy.GetVariable("certThumbprint")
            txtNewThumbprint.Text = MyThumbprint
        Catch ex As Exception
            Call WriteToErrorLog(msModuleName, "InstallCertificate", ex.Message, Erl)
        End Try
    End Sub

    Private Sub ReLoadListToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ReLoadListToolStripMenuItem.Click
        Call LoadTheList()
    End Sub
    ''' <summary>
    ''' Replaces the HTTPS binding for all addresses on port 443 with the certificate whose
    ''' thumbprint is given. The certificate is looked up by its path under Cert:\LocalMachine\My.
    ''' </summary>
    Private Sub BindToIIS(sHostName As String, sIIsSite As String, sThumbprint As String)
        Try
            Dim ps As PowerShell = PowerShell.Create()
            Dim _tscript As StringBuilder = New StringBuilder

            ps.Runspace.SessionStateProxy.SetVariable("bindThumbprint", sThumbprint)
            _tscript.AppendLine("Import-Module WebAdministration")
            ' Existing bindings are removed first because New-Item fails when a binding already
            ' exists at that path.
            _tscript.AppendLine("Get-Item IIS:\SslBindings\*!443 | Remove-Item")                                               'Start by removing any existing!
            _tscript.AppendLine("get-item -Path (""cert:\LocalMachine\My\"" + $bindThumbprint) | new-item -path IIS:\SslBindings\*!443")
            ps.AddScript(_tscript.ToString())
            ps.Invoke()
        Catch ex As Exception
            Call WriteToErrorLog(msModuleName, "cmdBind_Click", ex.Message, Erl)
        End Try
    End Sub
    Private Sub cmdBind_Click(sender As Object, e As EventArgs) Handles cmdBind.Click
        Call BindToIIS(txtHostName.Text, cboIisSite.Text, txtNewThumbprint.Text)
    End Sub

    Private Sub BindToThisCertificateToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles BindToThisCertificateToolStripMenuItem.Click
        If ListView1.SelectedItems.Count > 0 Then
            ' Only the first selected row is used, even if several rows are selected.
            Dim sHostName As String = ListView1.SelectedItems.Item(0).SubItems(ListCol.Subject).Text
            Dim sIisSite As String = cboIisSite.Text
            Dim sThumbprint As String = ListView1.SelectedItems.Item(0).SubItems(ListCol.Thumbprint).Text
            Call BindToIIS(sHostName, sIisSite, sThumbprint)
        End If
    End Sub

    Private Sub cmdReload_Click(sender As Object, e As EventArgs) Handles cmdReload.Click
        If ReadCertFile() Then
        Else
            MsgBox("Error reading the file")
        End If

    End Sub
    ''' <summary>
    ''' Runs on every timer tick. Install needs a path and a successfully read file, shown by the
    ''' expiration label. Bind needs a host name, a selected IIS site and an installed thumbprint.
    ''' </summary>
    Private Sub ValidateImport()
        Try
            Dim bHostName As Boolean = (Not txtHostName.Text.Trim = "")
            Dim bIISsite As Boolean = (cboIisSite.SelectedIndex >= 0)
            Dim bThumbprint As Boolean = (Not txtNewThumbprint.Text.Trim = "")
            Dim bExpiration As Boolean = (Not lblCertExpiration.Text.Trim = "")
            Dim bPath As Boolean = (Not txtCertificatePath.Text.Trim = "")

            If (bPath And bExpiration) Then
                cmdInstallCertificate.Enabled = True
            Else
                cmdInstallCertificate.Enabled = False
            End If

            If (bHostName And bIISsite And bThumbprint) Then
                cmdBind.Enabled = True
            Else
                cmdBind.Enabled = False
            End If
        Catch ex As Exception
            Call WriteToErrorLog(msModuleName, "ValidateImport", ex.Message, Erl)
        End Try
    End Sub

    Private Function DeleteCertificate(sThumbprint As String) As Boolean
        DeleteCertificate = False
        Try
            Dim ps As PowerShell = PowerShell.Create()
            Dim _tscript As StringBuilder = New StringBuilder

            ps.Runspace.SessionStateProxy.SetVariable("deleteThumbprint", sThumbprint)
            ' Uses the thumbprint as the final element of the store path, so exactly that
            ' certificate is removed.
            _tscript.AppendLine("Get-ChildItem (""Cert:\LocalMachine\My\"" + $deleteThumbprint) | Remove-Item")
            ps.AddScript(_tscript.ToString())
            ps.Invoke()
        Catch ex As Exception
            Call WriteToErrorLog(msModuleName, "DeleteCertificate", ex.Message, Erl)
        End Try
    End Function

    Private Sub DeleteSelectedCertificatesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteSelectedCertificatesToolStripMenuItem.Click
        If ListView1.SelectedItems.Count > 0 Then
            ' One confirmation covers every selected row. The list is then reloaded so the deleted
            ' certificates disappear from the grid.
            If ConfirmDeletion("Are you sure you want to delete?") Then
                For Each lvi As ListViewItem In ListView1.SelectedItems
                    Dim sThumbprint As String = lvi.SubItems(ListCol.Thumbprint).Text
                    DeleteCertificate(sThumbprint)
                Next
                Call LoadTheList()
            End If
        End If
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Polling keeps the button states in step with edits made in any field, without a handler
        ' on each control.
        Call ValidateImport()
    End Sub
End Class
