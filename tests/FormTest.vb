<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test opens frmMain as the program does, in its own program folder. The settings, logs and
''' IIS stand-in files are put back afterwards, and the certificates that the test made leave the
''' LocalMachine\My store.
''' </summary>
Public MustInherit Class FormTest
    Implements IDisposable

    ''' <summary>
    ''' Protects the .pfx files that MakeCertificate writes and opens them again in AddToStore; the
    ''' tests also type it into the form's password field and then check that it never shows up in
    ''' the settings file or the log.
    ''' </summary>
    Protected Const Password As String = "Test pass 1"
    Private Shared ReadOnly ProgramFiles As String() = {"ApplyCert.ini", "ErrorLog.txt", "ProgramLog.txt", "iis/Sites.txt", "iis/SslBindings.txt"}
    ''' <summary>
    ''' moSaved maps each name in ProgramFiles to the bytes it held before the test, or to Nothing
    ''' when it did not exist, so Dispose can choose between restoring and deleting.
    ''' </summary>
    Private ReadOnly moSaved As New Dictionary(Of String, Byte())
    ''' <summary>
    ''' moMade collects thumbprints from both MakeCertificate and AddToStore, so one certificate may
    ''' appear twice. Dispose removes a certificate from LocalMachine\My only if its thumbprint is
    ''' listed here.
    ''' </summary>
    Private ReadOnly moMade As New List(Of String)
    ''' <summary>
    ''' The GUID in "N" format gives each test object its own folder. Dispose deletes the folder
    ''' with everything in it.
    ''' </summary>
    Protected ReadOnly TempFolder As String = IO.Path.Combine(IO.Path.GetTempPath, "ApplyCertTests-" & Guid.NewGuid.ToString("N"))
    Protected Form As ApplyCert.frmMain

    Protected Sub New()
        IO.Directory.CreateDirectory(TempFolder)
        For Each sFile As String In ProgramFiles
            Dim sPath As String = ProgramFilePath(sFile)
            moSaved(sFile) = If(IO.File.Exists(sPath), IO.File.ReadAllBytes(sPath), Nothing)
            ' Every file but iis/Sites.txt is removed, so a test starts with no settings, no logs
            ' and no SSL bindings. Sites.txt keeps its content until a test writes its own.
            If sFile <> "iis/Sites.txt" Then IO.File.Delete(sPath)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The window is disposed before the files are put back, so anything it writes while going
        ' away is overwritten by the saved content.
        If Form IsNot Nothing Then Form.Dispose()
        For Each oSaved As KeyValuePair(Of String, Byte()) In moSaved
            If oSaved.Value Is Nothing Then
                IO.File.Delete(ProgramFilePath(oSaved.Key))
            Else
                IO.File.WriteAllBytes(ProgramFilePath(oSaved.Key), oSaved.Value)
            End If
        Next
        Dim oStore As New X509Store(StoreName.My, StoreLocation.LocalMachine)
        oStore.Open(OpenFlags.ReadWrite)
        ' The list is built before any Remove call, so the loop walks a fixed set.
        For Each oCert As X509Certificate2 In oStore.Certificates.Cast(Of X509Certificate2).ToList
            If moMade.Contains(oCert.Thumbprint) Then oStore.Remove(oCert)
        Next
        oStore.Close()
        IO.Directory.Delete(TempFolder, True)
    End Sub

    Protected Shared Function ReadProgramFilePath(sName As String) As String
        ' A missing file reads as "", so "log is empty" and "log lacks text" checks also pass when
        ' the program never created the log.
        Return If(IO.File.Exists(ProgramFilePath(sName)), IO.File.ReadAllText(ProgramFilePath(sName)), "")
    End Function

    ''' <summary>
    ''' Makes a self-signed certificate with openssl, valid for iDays from now, and returns the path
    ''' of its .pfx, protected by Password in a form that Mono reads.
    ''' </summary>
    Protected Function MakeCertificate(sCommonName As String, iDays As Integer) As String
        Dim sBase As String = IO.Path.Combine(TempFolder, Guid.NewGuid.ToString("N"))
        ' -nodes leaves the key unencrypted so the pkcs12 step can read it without a passphrase.
        ' -subj sets only a CN, so for example "ApplyCert Reload Test" yields the subject
        ' "CN=ApplyCert Reload Test".
        OpenSsl("req -x509 -newkey rsa:2048 -nodes -keyout """ & sBase & ".key"" -out """ & sBase & ".crt"" -subj ""/CN=" & sCommonName & """ -days " & iDays)
        OpenSsl("pkcs12 -export -inkey """ & sBase & ".key"" -in """ & sBase & ".crt"" -out """ & sBase & ".pfx"" -passout ""pass:" & Password &
                """ -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1")
        ' The .crt holds the same certificate as the .pfx, so recording it here also covers a form
        ' that installs the .pfx itself.
        moMade.Add(New X509Certificate2(sBase & ".crt").Thumbprint)
        Return sBase & ".pfx"
    End Function

    Private Shared Sub OpenSsl(sArguments As String)
        Dim oInfo As New ProcessStartInfo("openssl", sArguments) With {.UseShellExecute = False, .RedirectStandardError = True}
        Using oProcess As Process = Process.Start(oInfo)
            ' Standard error is read to the end before waiting, so the process cannot block on a
            ' full pipe.
            Dim sErrors As String = oProcess.StandardError.ReadToEnd
            oProcess.WaitForExit()
            If oProcess.ExitCode <> 0 Then Throw New InvalidOperationException("openssl " & sArguments & ": " & sErrors)
        End Using
    End Sub

    ''' <summary>
    ''' Puts a certificate file (.pfx or certificate alone) into LocalMachine\My, as an administrator
    ''' would, and returns it.
    ''' </summary>
    Protected Function AddToStore(sFile As String) As X509Certificate2
        Dim oCert As New X509Certificate2(sFile, Password)
        ' The thumbprint is recorded before the store is opened.
        moMade.Add(oCert.Thumbprint)
        Dim oStore As New X509Store(StoreName.My, StoreLocation.LocalMachine)
        oStore.Open(OpenFlags.ReadWrite)
        oStore.Add(oCert)
        oStore.Close()
        Return oCert
    End Function

    Protected Shared Function InStore(sThumbprint As String) As Boolean
        Dim oStore As New X509Store(StoreName.My, StoreLocation.LocalMachine)
        oStore.Open(OpenFlags.ReadOnly)
        ' validOnly is False, so expired and self-signed certificates still count.
        InStore = oStore.Certificates.Find(X509FindType.FindByThumbprint, sThumbprint, False).Count > 0
        oStore.Close()
    End Function

    Protected Function OpenForm() As ApplyCert.frmMain
        If Form IsNot Nothing Then Form.Dispose()
        Form = New ApplyCert.frmMain
        Form.Show()
        ' DoEvents runs the window messages queued by Show before the test reads any control.
        Application.DoEvents()
        Return Form
    End Function

    ''' <summary>
    ''' Lets the form run for longer than Timer1's one-second interval.
    ''' </summary>
    Protected Sub WaitForTimer()
        ' 1.3 seconds gives Timer1 time to fire at least once.
        Dim dEnd As Date = Now.AddSeconds(1.3)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop While Now < dEnd
    End Sub

    Protected Function ListItem(sThumbprint As String) As ListViewItem
        ' Column 3 holds the thumbprint. Nothing comes back when no row matches, which the delete
        ' test relies on.
        Return Form.ListView1.Items.Cast(Of ListViewItem).FirstOrDefault(Function(i) i.SubItems(3).Text = sThumbprint)
    End Function

    Protected Function CallPrivate(sName As String, ParamArray oArguments As Object()) As Object
        ' Only instance non-public methods are searched. An exception thrown inside the method
        ' reaches the test wrapped in TargetInvocationException.
        Return GetType(ApplyCert.frmMain).GetMethod(sName, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Form, oArguments)
    End Function
End Class
