' Stand-in for IIS's state, which this machine lacks. It lives in iis\ beside the program:
' Sites.txt, the site list (one site name a line, shipped from stubs/iis/ and open to editing), and
' SslBindings.txt, the SSL bindings that the IIS: drive writes (address!port, a tab, the thumbprint).
Friend Module IisStandIn
    Friend Function IisFile(sName As String) As String
        Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "iis", sName)
    End Function

    Friend Function ReadBindings() As Dictionary(Of String, String)
        Dim oBindings As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        If IO.File.Exists(IisFile("SslBindings.txt")) Then
            For Each sLine As String In IO.File.ReadAllLines(IisFile("SslBindings.txt"))
                If sLine.Contains(vbTab) Then oBindings(sLine.Split(vbTab)(0)) = sLine.Split(vbTab)(1)
            Next
        End If
        Return oBindings
    End Function

    Friend Sub WriteBindings(oBindings As Dictionary(Of String, String))
        IO.File.WriteAllLines(IisFile("SslBindings.txt"), oBindings.Select(Function(b) b.Key & vbTab & b.Value))
    End Sub
End Module
