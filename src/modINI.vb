''' <summary>
''' Reads and writes a plain INI file: [Section] lines, then Key=Value lines. An empty file name
''' means the program's own settings file, ApplyCert.ini beside the program.
''' </summary>
Module modINI
    Public Function ReadIni(sSection As String, sKey As String, sDefault As String, sFile As String) As String
        Dim sPath As String = IniPath(sFile)
        If Not IO.File.Exists(sPath) Then Return sDefault
        Dim oLines As New List(Of String)(IO.File.ReadAllLines(sPath))
        Dim iInsertAt As Integer
        Dim iLine As Integer = FindKey(oLines, sSection, sKey, iInsertAt)
        If iLine = -1 Then Return sDefault
        Dim sLine As String = oLines(iLine).Trim
        Return sLine.Substring(sLine.IndexOf("=") + 1)
    End Function

    Public Sub WriteIni(sSection As String, sKey As String, sValue As String, sFile As String)
        Dim sPath As String = IniPath(sFile)
        Dim oLines As New List(Of String)
        If IO.File.Exists(sPath) Then oLines.AddRange(IO.File.ReadAllLines(sPath))
        Dim iInsertAt As Integer
        Dim iLine As Integer = FindKey(oLines, sSection, sKey, iInsertAt)
        If iLine >= 0 Then
            oLines(iLine) = sKey & "=" & sValue
        ElseIf iInsertAt >= 0 Then
            oLines.Insert(iInsertAt, sKey & "=" & sValue)
        Else
            oLines.Add("[" & sSection & "]")
            oLines.Add(sKey & "=" & sValue)
        End If
        IO.File.WriteAllLines(sPath, oLines)
    End Sub

    Private Function IniPath(sFile As String) As String
        If sFile = "" Then Return ProgramFilePath("ApplyCert.ini")
        Return sFile
    End Function

    ''' <summary>
    ''' Returns the index of the key's line within the section, or -1. iInsertAt is then the line
    ''' after the section's last key, or -1 when the section is missing.
    ''' </summary>
    Private Function FindKey(oLines As List(Of String), sSection As String, sKey As String, ByRef iInsertAt As Integer) As Integer
        Dim bInSection As Boolean = False
        iInsertAt = -1
        For i As Integer = 0 To oLines.Count - 1
            Dim sLine As String = oLines(i).Trim
            If sLine.StartsWith("[") AndAlso sLine.EndsWith("]") Then
                bInSection = String.Equals(sLine.Substring(1, sLine.Length - 2).Trim, sSection, StringComparison.OrdinalIgnoreCase)
                If bInSection Then iInsertAt = i + 1
            ElseIf bInSection AndAlso sLine.Contains("=") Then
                If String.Equals(sLine.Substring(0, sLine.IndexOf("=")).Trim, sKey, StringComparison.OrdinalIgnoreCase) Then Return i
                iInsertAt = i + 1
            End If
        Next
        Return -1
    End Function
End Module
