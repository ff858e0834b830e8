' Stand-in for PowerShell (System.Management.Automation), which doesn't run under Mono. Invoke carries
' out the script line by line, for the statement forms of ApplyCert's scripts and no others: the
' Cert:\LocalMachine\My drive is Mono's real X509Store, and IIS:\SslBindings is the IIS stand-in's
' bindings (IisStandIn). A statement it can't carry out throws, naming the line.
Namespace System.Management.Automation
    Public Class PSObject
        Public Sub New(oBaseObject As Object)
            BaseObject = oBaseObject
        End Sub

        Public ReadOnly Property BaseObject As Object
    End Class

    Public Class SessionStateProxy
        Friend ReadOnly Variables As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Public Sub SetVariable(sName As String, oValue As Object)
            Variables(sName) = oValue
        End Sub

        Public Function GetVariable(sName As String) As Object
            Dim oValue As Object = Nothing
            Variables.TryGetValue(sName, oValue)
            Return oValue
        End Function
    End Class

    Public Class Runspace
        Public ReadOnly Property SessionStateProxy As New SessionStateProxy
    End Class

    Public Class PowerShell
        Implements IDisposable

        Private ReadOnly moScript As New Text.StringBuilder

        Public ReadOnly Property Runspace As New Runspace

        Public Shared Function Create() As PowerShell
            Return New PowerShell
        End Function

        Public Function AddScript(sScript As String) As PowerShell
            moScript.AppendLine(sScript)
            Return Me
        End Function

        ''' <summary>
        ''' Returns nothing, unlike PowerShell.Invoke, which gives the output as a collection of
        ''' PSObject; only variables carry results out.
        ''' </summary>
        Public Sub Invoke()
            ' Each line is parsed and run in turn, so earlier lines have already taken effect when
            ' a later one fails to parse, and a statement spread over several lines fails;
            ' PowerShell parses the whole script before running it.
            Dim sLines() As String = moScript.ToString.Split({vbCrLf, vbLf}, StringSplitOptions.None)
            For i As Integer = 0 To sLines.Length - 1
                If sLines(i).Trim = "" Then Continue For
                Try
                    Call New ScriptLine(sLines(i), Runspace.SessionStateProxy.Variables).Run()
                Catch ex As Exception
                    If TypeOf ex Is TargetInvocationException Then ex = ex.InnerException
                    ' Every error stops the script here, even one that a cmdlet would report as
                    ' non-terminating, which PowerShell writes to the error stream before going
                    ' on.
                    Throw New InvalidOperationException("Script line " & (i + 1) & " (" & sLines(i).Trim & "): " & ex.Message, ex)
                End Try
            Next
        End Sub

        ''' <summary>
        ''' Releases the runspace's variables, as closing the runspace does.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Runspace.SessionStateProxy.Variables.Clear()
        End Sub
    End Class

    ''' <summary>
    ''' Parses one statement and carries it out as it goes: an assignment, or a pipeline of commands
    ''' and expressions. A script block is kept as text and parsed again for each item.
    ''' </summary>
    Friend Class ScriptLine
        Private Const IisBindingsPath As String = "^iis:\\sslbindings\\(.+)$"
        Private ReadOnly msText As String
        Private ReadOnly moVariables As Dictionary(Of String, Object)
        Private miPos As Integer

        Friend Sub New(sText As String, oVariables As Dictionary(Of String, Object))
            msText = sText
            moVariables = oVariables
        End Sub

        Friend Function Run() As Object
            SkipSpaces()
            Dim iStart As Integer = miPos
            Dim oValue As Object = Nothing
            If Peek() = "$"c Then
                Dim sName As String = ReadVariableName()
                SkipSpaces()
                If Peek() = "="c Then
                    miPos += 1
                    oValue = Pipeline()
                    moVariables(sName) = oValue
                    ExpectEnd()
                    Return oValue
                End If
                miPos = iStart
            End If
            oValue = Pipeline()
            ExpectEnd()
            Return oValue
        End Function

        Private Function Pipeline() As Object
            Dim oValue As Object = Element(New List(Of Object))
            SkipSpaces()
            While Peek() = "|"c
                miPos += 1
                oValue = Element(Items(oValue))
                SkipSpaces()
            End While
            Return oValue
        End Function

        Private Function Element(oInput As List(Of Object)) As Object
            SkipSpaces()
            If "$'""([@".IndexOf(Peek()) >= 0 Then Return Expression()
            ' As in PowerShell, a command's output of one item is that item, and of none $null.
            Dim oOutput As List(Of Object) = Items(Command(oInput))
            Return If(oOutput.Count > 1, oOutput.ToArray, oOutput.FirstOrDefault)
        End Function

        Private Function Command(oInput As List(Of Object)) As Object
            Dim sName As String = ReadWord().ToLowerInvariant
            Dim oPositional As New List(Of Object)
            Dim oNamed As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            Do
                SkipSpaces()
                If ("|)};" & ControlChars.NullChar).IndexOf(Peek()) >= 0 Then Exit Do
                If Peek() = "-"c AndAlso Char.IsLetter(PeekAt(1)) Then
                    miPos += 1
                    Dim sParameter As String = ReadName()
                    SkipSpaces()
                    ' Every named parameter takes the following argument as its value, so a switch
                    ' such as -Force swallows the next argument, where PowerShell's switches take
                    ' no value.
                    oNamed(sParameter) = Argument()
                Else
                    oPositional.Add(Argument())
                End If
            Loop
            Dim oPath As Object = Nothing
            If Not oNamed.TryGetValue("Path", oPath) AndAlso oPositional.Count > 0 Then oPath = oPositional(0)

            Select Case sName
                Case "import-module"
                    ' The stand-in's IIS: drive is always there.
                    Return Nothing
                Case "get-childitem", "dir", "get-item"
                    Return GetItems(CStr(oPath))
                Case "where-object"
                    Return oInput.Where(Function(o) CBool(RunBlock(CStr(oPositional(0)), o))).ToList
                Case "foreach-object"
                    Return oInput.Select(Function(o) RunBlock(CStr(oPositional(0)), o)).ToList
                Case "remove-item"
                    ' Only piped items are removed and a path argument is ignored, where
                    ' Remove-Item also removes the item that its -Path names.
                    For Each oItem As Object In oInput
                        RemoveItem(Unwrap(oItem))
                    Next
                    Return Nothing
                Case "new-item"
                    For Each oItem As Object In oInput
                        NewBinding(CStr(oPath), Unwrap(oItem))
                    Next
                    Return Nothing
                Case "new-object"
                    ' The type name and argument list are read by position only; given as
                    ' -TypeName or -ArgumentList, which New-Object accepts, they are not read.
                    Dim oArguments As Object() = If(oPositional.Count > 1, Items(oPositional(1)).ToArray, New Object() {})
                    Return Construct(FindType(CStr(oPositional(0))), oArguments)
            End Select
            Throw New NotSupportedException("Unknown command " & sName)
        End Function

        Private Function Argument() As Object
            If Peek() = "{"c Then Return ReadBlock()
            If "$'""([".IndexOf(Peek()) >= 0 Then Return Expression()
            Return ReadWord()
        End Function

        Private Function Expression() As Object
            Dim oValue As Object = Postfix()
            SkipSpaces()
            While Peek() = "+"c
                miPos += 1
                oValue = CStr(Unwrap(oValue)) & CStr(Unwrap(Postfix()))
                SkipSpaces()
            End While
            If String.Compare(msText, miPos, "-like", 0, 5, StringComparison.OrdinalIgnoreCase) = 0 Then
                miPos += 5
                Dim sPattern As String = CStr(Unwrap(Expression()))
                ' VB's Like takes # as any digit, which PowerShell's -like matches literally.
                Return LCase(CStr(Unwrap(oValue))) Like LCase(sPattern)
            End If
            Return oValue
        End Function

        Private Function Postfix() As Object
            SkipSpaces()
            Dim sVariable As String = Nothing
            Dim oValue As Object = Nothing
            Select Case Peek()
                Case "$"c
                    sVariable = ReadVariableName()
                    moVariables.TryGetValue(sVariable, oValue)
                Case "'"c, """"c
                    oValue = ReadString()
                Case "("c
                    miPos += 1
                    oValue = Pipeline()
                    SkipSpaces()
                    If Peek() = ","c Then
                        Dim oList As New List(Of Object) From {oValue}
                        While Peek() = ","c
                            miPos += 1
                            oList.Add(Expression())
                        End While
                        oValue = oList.ToArray
                    End If
                    Expect(")"c)
                Case "@"c
                    ' @( ) gives its output as an array, whatever its count.
                    miPos += 2
                    oValue = Items(Pipeline()).ToArray
                    Expect(")"c)
                Case "["c
                    Dim iEnd As Integer = msText.IndexOf("]"c, miPos)
                    oValue = FindType(msText.Substring(miPos + 1, iEnd - miPos - 1))
                    miPos = iEnd + 1
                Case Else
                    Throw New NotSupportedException("Unexpected text at " & msText.Substring(miPos))
            End Select
            Do
                If Peek() = "."c Then
                    miPos += 1
                    oValue = Member(Unwrap(oValue), Unwrap(oValue).GetType, ReadName(), BindingFlags.Instance, sVariable)
                ElseIf Peek() = ":"c AndAlso PeekAt(1) = ":"c Then
                    miPos += 2
                    oValue = Member(Nothing, DirectCast(oValue, Type), ReadName(), BindingFlags.Static, Nothing)
                Else
                    Return oValue
                End If
                sVariable = Nothing
            Loop
        End Function

        ''' <summary>
        ''' A property read, or a method call when "(" follows the name.
        ''' </summary>
        Private Function Member(oTarget As Object, oType As Type, sName As String, eKind As BindingFlags, sVariable As String) As Object
            Dim eFlags As BindingFlags = eKind Or BindingFlags.Public Or BindingFlags.IgnoreCase
            If Peek() <> "("c Then
                Dim oProperty As PropertyInfo = oType.GetProperty(sName, eFlags)
                If oProperty Is Nothing Then Throw New MissingMemberException(oType.Name, sName)
                Return oProperty.GetValue(oTarget)
            End If
            miPos += 1
            Dim oArguments As New List(Of Object)
            SkipSpaces()
            While Peek() <> ")"c
                oArguments.Add(Expression())
                If Peek() = ","c Then miPos += 1
                SkipSpaces()
            End While
            miPos += 1
            ' Mono's certificates can't be changed in place: Import loads the file into the variable,
            ' as Windows leaves it.
            If TypeOf oTarget Is X509Certificate2 AndAlso sName.Equals("Import", StringComparison.OrdinalIgnoreCase) AndAlso sVariable IsNot Nothing Then
                moVariables(sVariable) = Construct(oType, oArguments.ToArray)
                Return Nothing
            End If
            For Each oMethod As MethodInfo In oType.GetMethods(eFlags)
                If Not oMethod.Name.Equals(sName, StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim oConverted As Object() = ConvertArguments(oMethod.GetParameters, oArguments.ToArray)
                If oConverted Is Nothing Then Continue For
                ' Mono opens a store read-only with MaxAllowed, where Windows gives the highest
                ' access the process holds.
                If oConverted.Length = 1 AndAlso Equals(oConverted(0), OpenFlags.MaxAllowed) Then oConverted(0) = OpenFlags.ReadWrite
                Return oMethod.Invoke(oTarget, oConverted)
            Next
            Throw New MissingMethodException(oType.Name, sName)
        End Function

        Private Shared Function Construct(oType As Type, oArguments As Object()) As Object
            For Each oConstructor As ConstructorInfo In oType.GetConstructors
                Dim oConverted As Object() = ConvertArguments(oConstructor.GetParameters, oArguments)
                If oConverted IsNot Nothing Then Return oConstructor.Invoke(oConverted)
            Next
            Throw New MissingMethodException(oType.Name, ".ctor")
        End Function

        ''' <summary>
        ''' The arguments as the parameters take them, a string given for an enum parsed by name;
        ''' Nothing when they don't fit.
        ''' </summary>
        Private Shared Function ConvertArguments(oParameters As ParameterInfo(), oArguments As Object()) As Object()
            If oParameters.Length <> oArguments.Length Then Return Nothing
            Dim oConverted(oArguments.Length - 1) As Object
            For i As Integer = 0 To oArguments.Length - 1
                Dim oArgument As Object = Unwrap(oArguments(i))
                Dim oType As Type = oParameters(i).ParameterType
                ' No other conversion is tried: PowerShell would turn the string "5" into an Int32
                ' argument, where here that overload does not fit.
                If oArgument Is Nothing OrElse oType.IsInstanceOfType(oArgument) Then
                    oConverted(i) = oArgument
                ElseIf oType.IsEnum AndAlso TypeOf oArgument Is String Then
                    Try
                        oConverted(i) = [Enum].Parse(oType, CStr(oArgument), True)
                    Catch ex As ArgumentException
                        Return Nothing
                    End Try
                Else
                    Return Nothing
                End If
            Next
            Return oConverted
        End Function

        Private Shared Function FindType(sName As String) As Type
            For Each oAssembly As Assembly In AppDomain.CurrentDomain.GetAssemblies
                ' The name must be given in full; PowerShell also finds short forms such as
                ' [string], or a name without its leading System.
                Dim oType As Type = oAssembly.GetType(sName, False, True)
                If oType IsNot Nothing Then Return oType
            Next
            Throw New TypeLoadException("Unknown type " & sName)
        End Function

        ''' <summary>
        ''' The items of a drive path: the certificates of Cert:\LocalMachine\My (one, with a
        ''' thumbprint after it), or the SSL bindings of IIS:\SslBindings that match a wildcard.
        ''' </summary>
        Private Shared Function GetItems(sPath As String) As Object
            Dim oCertPath As Match = Regex.Match(sPath, "^cert:\\?localmachine\\my(?:\\(.+))?$", RegexOptions.IgnoreCase)
            If oCertPath.Success Then
                Dim oStore As New X509Store("My", StoreLocation.LocalMachine)
                oStore.Open(OpenFlags.ReadOnly)
                Try
                    Return oStore.Certificates.Cast(Of X509Certificate2).
                        Where(Function(c) Not oCertPath.Groups(1).Success OrElse c.Thumbprint.Equals(oCertPath.Groups(1).Value, StringComparison.OrdinalIgnoreCase)).
                        Select(Function(c) New PSObject(c)).ToArray
                Finally
                    oStore.Close()
                End Try
            End If
            Dim oIisPath As Match = Regex.Match(sPath, IisBindingsPath, RegexOptions.IgnoreCase)
            If oIisPath.Success Then
                ' Bindings come back as key/value pairs of address!port and thumbprint, so only
                ' Key and Value can be read, where IIS's binding items have properties such as
                ' Thumbprint.
                Return ReadBindings().Where(Function(b) LCase(b.Key) Like LCase(oIisPath.Groups(1).Value)).
                    Select(Function(b) New PSObject(b)).ToArray
            End If
            Throw New NotSupportedException("Unknown path " & sPath)
        End Function

        Private Shared Sub RemoveItem(oItem As Object)
            If TypeOf oItem Is X509Certificate2 Then
                Dim oStore As New X509Store("My", StoreLocation.LocalMachine)
                oStore.Open(OpenFlags.ReadWrite)
                oStore.Remove(DirectCast(oItem, X509Certificate2))
                oStore.Close()
            Else
                Dim oBindings As Dictionary(Of String, String) = ReadBindings()
                oBindings.Remove(DirectCast(oItem, KeyValuePair(Of String, String)).Key)
                WriteBindings(oBindings)
            End If
        End Sub

        Private Shared Sub NewBinding(sPath As String, oCertificate As Object)
            Dim sAddress As String = Regex.Match(sPath, IisBindingsPath, RegexOptions.IgnoreCase).Groups(1).Value
            Dim oBindings As Dictionary(Of String, String) = ReadBindings()
            If sAddress = "" Then Throw New NotSupportedException("Unknown path " & sPath)
            If oBindings.ContainsKey(sAddress) Then Throw New InvalidOperationException("A binding for " & sAddress & " already exists")
            oBindings(sAddress) = DirectCast(oCertificate, X509Certificate2).Thumbprint
            WriteBindings(oBindings)
        End Sub

        Private Function RunBlock(sBlock As String, oItem As Object) As Object
            Dim oOuter As Object = Nothing
            moVariables.TryGetValue("_", oOuter)
            moVariables("_") = oItem
            Try
                ' The block holds one statement: a ; in it fails at ExpectEnd, where PowerShell
                ' runs each statement in turn.
                Return New ScriptLine(sBlock, moVariables).Run()
            Finally
                moVariables("_") = oOuter
            End Try
        End Function

        Private Shared Function Items(oValue As Object) As List(Of Object)
            If oValue Is Nothing Then Return New List(Of Object)
            If TypeOf oValue Is IEnumerable AndAlso Not TypeOf oValue Is String Then Return DirectCast(oValue, IEnumerable).Cast(Of Object).ToList
            Return New List(Of Object) From {oValue}
        End Function

        Private Shared Function Unwrap(oValue As Object) As Object
            If TypeOf oValue Is PSObject Then Return DirectCast(oValue, PSObject).BaseObject
            Return oValue
        End Function

        Private Function ReadBlock() As String
            Dim iDepth As Integer = 0
            Dim iStart As Integer = miPos + 1
            Do
                Select Case Peek()
                    Case "{"c
                        iDepth += 1
                    Case "}"c
                        iDepth -= 1
                    Case "'"c, """"c
                        ReadString()
                        Continue Do
                    Case ControlChars.NullChar
                        Throw New NotSupportedException("Missing }")
                End Select
                miPos += 1
            Loop Until iDepth = 0
            Return msText.Substring(iStart, miPos - iStart - 1)
        End Function

        Private Function ReadString() As String
            Dim cQuote As Char = Peek()
            Dim iEnd As Integer = msText.IndexOf(cQuote, miPos + 1)
            If iEnd < 0 Then Throw New NotSupportedException("Missing " & cQuote)
            Dim sValue As String = msText.Substring(miPos + 1, iEnd - miPos - 1)
            ' A string ends at the first matching quote, so PowerShell's doubled-quote and
            ' backtick escapes are not read, and a double-quoted string with $ throws instead of
            ' having the variable put in.
            If cQuote = """"c AndAlso sValue.Contains("$") Then Throw New NotSupportedException("Variables in strings")
            miPos = iEnd + 1
            Return sValue
        End Function

        Private Function ReadVariableName() As String
            miPos += 1
            Return ReadName()
        End Function

        Private Function ReadName() As String
            Dim iStart As Integer = miPos
            While Char.IsLetterOrDigit(Peek()) OrElse Peek() = "_"c
                miPos += 1
            End While
            Return msText.Substring(iStart, miPos - iStart)
        End Function

        ''' <summary>
        ''' A bare word: a command, parameter or member name, a path or a type name.
        ''' </summary>
        Private Function ReadWord() As String
            Dim iStart As Integer = miPos
            While Peek() <> ControlChars.NullChar AndAlso Not Char.IsWhiteSpace(Peek()) AndAlso "|(){},;".IndexOf(Peek()) < 0
                miPos += 1
            End While
            Return msText.Substring(iStart, miPos - iStart)
        End Function

        Private Sub Expect(cExpected As Char)
            SkipSpaces()
            If Peek() <> cExpected Then Throw New NotSupportedException("Expected " & cExpected)
            miPos += 1
        End Sub

        Private Sub ExpectEnd()
            SkipSpaces()
            If miPos < msText.Length Then Throw New NotSupportedException("Unexpected text at " & msText.Substring(miPos))
        End Sub

        Private Sub SkipSpaces()
            While Char.IsWhiteSpace(Peek())
                miPos += 1
            End While
        End Sub

        Private Function Peek() As Char
            Return PeekAt(0)
        End Function

        Private Function PeekAt(iOffset As Integer) As Char
            If miPos + iOffset >= msText.Length Then Return ControlChars.NullChar
            Return msText(miPos + iOffset)
        End Function
    End Class
End Namespace
