' Stand-in for Windows' WMI scripting library (WbemScripting), a host this machine lacks.
' GetObject("winmgmts:") here takes the place of Interaction.GetObject in files that import
' WbemScripting; ExecQuery answers the network adapter query from /sys/class/net.
Imports System.IO

Namespace Global.WbemScripting

    Public Module WbemMoniker
        Public Function GetObject(ByVal sMoniker As String) As SWbemServices
            If LCase(sMoniker) <> "winmgmts:" Then Throw New ArgumentException("Unknown moniker " & sMoniker)
            Return New SWbemServices()
        End Function
    End Module

    Public Class SWbemServices
        ''' <summary>
        ''' Win32_NetworkAdapter rows of this machine in adapter index order, leaving out those with
        ''' no or an all-zero MAC address.
        ''' </summary>
        Public Function ExecQuery(ByVal sQuery As String) As SWbemObjectSet
            ' Any query naming Win32_NetworkAdapter gets every adapter here, because the rest of
            ' the query, such as a WHERE clause, is ignored. Real WMI filters rows by the query
            ' and also answers for classes other than this one.
            If InStr(sQuery, "Win32_NetworkAdapter", CompareMethod.Text) = 0 Then Throw New NotSupportedException(sQuery)
            Dim adapters As New List(Of KeyValuePair(Of Integer, SWbemObject))
            If Directory.Exists("/sys/class/net") Then
                For Each sAdapter As String In Directory.GetDirectories("/sys/class/net")
                    Dim sAddress As String = ReadSysValue(sAdapter, "address").ToUpperInvariant()
                    If sAddress.Replace(":", "").Trim("0"c) = "" Then Continue For
                    adapters.Add(New KeyValuePair(Of Integer, SWbemObject)(Val(ReadSysValue(sAdapter, "ifindex")), New SWbemObject(sAddress)))
                Next
            End If
            Return New SWbemObjectSet(adapters.OrderBy(Function(a) a.Key).Select(Function(a) a.Value))
        End Function

        Private Function ReadSysValue(ByVal sAdapter As String, ByVal sName As String) As String
            Dim sPath As String = Path.Combine(sAdapter, sName)
            If Not File.Exists(sPath) Then Return ""
            Try
                Return File.ReadAllText(sPath).Trim()
            Catch ex As IOException
                Return ""
            End Try
        End Function
    End Class

    Public Class SWbemObjectSet
        Implements IEnumerable(Of SWbemObject)
        Private ReadOnly items As List(Of SWbemObject)

        Public Sub New(ByVal found As IEnumerable(Of SWbemObject))
            items = found.ToList()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of SWbemObject) Implements IEnumerable(Of SWbemObject).GetEnumerator
            Return items.GetEnumerator()
        End Function

        Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
            Return items.GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' Only MACAddress is filled in here, whereas a real Win32_NetworkAdapter row carries many more
    ''' properties.
    ''' </summary>
    Public Class SWbemObject
        Public ReadOnly Property MACAddress As String

        Public Sub New(ByVal sMACAddress As String)
            MACAddress = sMACAddress
        End Sub
    End Class
End Namespace
