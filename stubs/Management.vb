' Stand-in for WMI (System.Management) on IIS: under Mono, ManagementScope.Connect throws, and IIS
' can't be had here. It serves the namespace root\WebAdministration and answers
' "SELECT * FROM Site" from the IIS stand-in's site list (iis\Sites.txt beside the program).
Namespace System.Management
    Public Enum AuthenticationLevel
        PacketPrivacy = 6
    End Enum

    Public Class ConnectionOptions
        Public Property Authentication As AuthenticationLevel
    End Class

    Public Class ManagementScope
        Private ReadOnly msPath As String

        ''' <summary>
        ''' The options are ignored here, while the real ManagementScope applies them when it
        ''' connects.
        ''' </summary>
        Public Sub New(sPath As String, oOptions As ConnectionOptions)
            msPath = sPath
        End Sub

        Public Sub Connect()
            If Not msPath.EndsWith("\root\WebAdministration", StringComparison.OrdinalIgnoreCase) Then
                Throw New InvalidOperationException("Invalid namespace " & msPath)
            End If
        End Sub
    End Class

    Public Class ObjectQuery
        Friend ReadOnly QueryString As String

        Public Sub New(sQuery As String)
            QueryString = sQuery
        End Sub
    End Class

    Public Class PropertyData
        Public Property Value As Object
    End Class

    Public Class ManagementObject
        Public ReadOnly Property Properties As New Dictionary(Of String, PropertyData)(StringComparer.OrdinalIgnoreCase)
    End Class

    Public Class ManagementObjectCollection
        Inherits List(Of ManagementObject)
    End Class

    Public Class ManagementObjectSearcher
        Private ReadOnly moQuery As ObjectQuery

        ''' <summary>
        ''' The scope is ignored here, unlike in System.Management, where the query runs against it;
        ''' Get reads the site file instead.
        ''' </summary>
        Public Sub New(oScope As ManagementScope, oQuery As ObjectQuery)
            moQuery = oQuery
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            If Not Regex.IsMatch(moQuery.QueryString, "^\s*SELECT\s+\*\s+FROM\s+Site\s*$", RegexOptions.IgnoreCase) Then
                Throw New InvalidOperationException("Invalid query " & moQuery.QueryString)
            End If
            Dim oSites As New ManagementObjectCollection
            For Each sName As String In IO.File.ReadAllLines(IisFile("Sites.txt"))
                If sName.Trim = "" Then Continue For
                Dim oSite As New ManagementObject
                oSite.Properties("Name") = New PropertyData With {.Value = sName.Trim}
                oSites.Add(oSite)
            Next
            Return oSites
        End Function
    End Class
End Namespace
