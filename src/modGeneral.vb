''' <summary>
''' The program's shared helpers: its files beside the program, the saved password's encryption,
''' the logs, and the dialogs and list handling that frmMain calls.
''' </summary>
Module modGeneral
    Public Function ProgramFilePath(sFileName As String) As String
        Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sFileName)
    End Function

    ''' <summary>
    ''' Encrypts for the current user (ProtectedData), as Base64 text for the settings file.
    ''' DecryptString is its matching pair.
    ''' </summary>
    Public Function EncryptString(sText As String) As String
        Dim bData As Byte() = Text.Encoding.UTF8.GetBytes(sText)
        Return Convert.ToBase64String(Security.Cryptography.ProtectedData.Protect(bData, Nothing, Security.Cryptography.DataProtectionScope.CurrentUser))
    End Function

    ''' <summary>
    ''' An empty value, as on the first start, gives an empty password.
    ''' </summary>
    Public Function DecryptString(sText As String) As String
        If sText = "" Then Return ""
        Dim bData As Byte() = Security.Cryptography.ProtectedData.Unprotect(Convert.FromBase64String(sText), Nothing, Security.Cryptography.DataProtectionScope.CurrentUser)
        Return Text.Encoding.UTF8.GetString(bData)
    End Function

    Public Sub WriteToErrorLog(sModule As String, sProcedure As String, sMessage As String, iLine As Integer)
        AppendToLog("ErrorLog.txt", sModule & vbTab & sProcedure & vbTab & sMessage & vbTab & "Line " & iLine)
    End Sub

    Public Sub WriteToProgramLog(sText As String)
        AppendToLog("ProgramLog.txt", sText)
    End Sub

    Private Sub AppendToLog(sFileName As String, sText As String)
        IO.File.AppendAllText(ProgramFilePath(sFileName), Format(Now, "yyyy/MM/dd HH:mm:ss") & vbTab & sText & Environment.NewLine)
    End Sub

    ''' <summary>
    ''' Sorts the list by the text of one column.
    ''' </summary>
    Public Sub SortMyListViewByColumn(oListView As ListView, iColumn As Integer, bAscending As Boolean)
        Dim oItems(oListView.Items.Count - 1) As ListViewItem
        oListView.Items.CopyTo(oItems, 0)
        Dim iDirection As Integer = If(bAscending, 1, -1)
        Array.Sort(oItems, Function(a, b) iDirection * String.Compare(a.SubItems(iColumn).Text, b.SubItems(iColumn).Text, StringComparison.Ordinal))
        oListView.Items.Clear()
        oListView.Items.AddRange(oItems)
    End Sub

    ''' <summary>
    ''' Opens the dialog at sPath. Returns True when a file was chosen, and sPath is then that file.
    ''' </summary>
    Public Function BrowseMyFile(oDialog As OpenFileDialog, ByRef sPath As String, sFilter As String) As Boolean
        If sPath <> "" Then
            oDialog.InitialDirectory = IO.Path.GetDirectoryName(sPath)
            oDialog.FileName = IO.Path.GetFileName(sPath)
        End If
        If sFilter <> "" Then oDialog.Filter = sFilter
        If oDialog.ShowDialog() <> DialogResult.OK Then Return False
        sPath = oDialog.FileName
        Return True
    End Function

    ''' <summary>
    ''' Opens the dialog at sFolder. A chosen folder is written back to sFolder.
    ''' </summary>
    Public Sub BrowseMyFolder(oDialog As FolderBrowserDialog, ByRef sFolder As String)
        oDialog.SelectedPath = sFolder
        If oDialog.ShowDialog() = DialogResult.OK Then sFolder = oDialog.SelectedPath
    End Sub

    Public Sub ShowOrHidePassword(oTextBox As TextBox)
        If oTextBox.PasswordChar = ControlChars.NullChar Then
            oTextBox.PasswordChar = "*"c
        Else
            oTextBox.PasswordChar = ControlChars.NullChar
        End If
    End Sub

    Public Function ConfirmDeletion(sPrompt As String) As Boolean
        Return MsgBox(sPrompt, MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes
    End Function
End Module
