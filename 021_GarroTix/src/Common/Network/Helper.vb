Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.ServiceProcess

Namespace Common.Network
    ''' <summary>
    ''' Name, domain and service lookups behind NTServiceController, ServerInfo and the instance
    ''' dialogs.
    ''' </summary>
    Public Class Helper
        Private Const SV_TYPE_DOMAIN_ENUM As Integer = &H80000000
        Private Const MAX_PREFERRED_LENGTH As Integer = -1

        <DllImport("netapi32.dll", CharSet:=CharSet.Unicode)>
        Private Shared Function NetServerEnum(ByVal ServerName As String, ByVal Level As Integer, ByRef BufPtr As IntPtr, ByVal PrefMaxLen As Integer,
                                              ByRef EntriesRead As Integer, ByRef TotalEntries As Integer, ByVal ServerType As Integer,
                                              ByVal Domain As String, ByVal ResumeHandle As IntPtr) As Integer
        End Function

        <DllImport("netapi32.dll")>
        Private Shared Function NetApiBufferFree(ByVal Buffer As IntPtr) As Integer
        End Function

        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
        Private Structure SERVER_INFO_100
            Public PlatformId As Integer
            Public Name As String
        End Structure

        ''' <summary>
        ''' The address of a computer given by a plain or "\\" / "DOMAIN\" prefixed name: its first
        ''' IPv4 address, or the bare name when it does not resolve.
        ''' </summary>
        Public Shared Function GetServerName(ByVal ComputerName As String) As String
            Dim name As String = ComputerName.TrimStart("\"c)
            If name.Contains("\") Then name = name.Substring(name.LastIndexOf("\"c) + 1)
            Try
                For Each address As IPAddress In Dns.GetHostAddresses(name)
                    If address.AddressFamily = AddressFamily.InterNetwork Then Return address.ToString
                Next
            Catch ex As Exception
            End Try
            Return name
        End Function

        ''' <summary>
        ''' The domains of the current Active Directory forest; none off a domain.
        ''' </summary>
        Public Function GetDomains() As String()
            Dim names As New List(Of String)
            Try
                For Each domain As DirectoryServices.ActiveDirectory.Domain In DirectoryServices.ActiveDirectory.Forest.GetCurrentForest.Domains
                    names.Add(domain.Name)
                Next
            Catch ex As Exception
            End Try
            Return names.ToArray
        End Function

        ''' <summary>
        ''' The domains and workgroups the network browser lists, less the forest's domains.
        ''' </summary>
        Public Function GetWorkgroups() As String()
            Dim names As New List(Of String)
            Dim domains As String() = GetDomains()
            Dim buffer As IntPtr = IntPtr.Zero
            Try
                Dim read, total As Integer
                If NetServerEnum(Nothing, 100, buffer, MAX_PREFERRED_LENGTH, read, total, SV_TYPE_DOMAIN_ENUM, Nothing, IntPtr.Zero) = 0 Then
                    Dim size As Integer = Marshal.SizeOf(GetType(SERVER_INFO_100))
                    For index As Integer = 0 To read - 1
                        Dim entry As SERVER_INFO_100 = CType(Marshal.PtrToStructure(IntPtr.Add(buffer, index * size), GetType(SERVER_INFO_100)), SERVER_INFO_100)
                        If Array.IndexOf(domains, entry.Name) < 0 Then names.Add(entry.Name)
                    Next
                End If
            Catch ex As Exception
            Finally
                If buffer <> IntPtr.Zero Then NetApiBufferFree(buffer)
            End Try
            Return names.ToArray
        End Function

        ''' <summary>
        ''' The instance names of the server's services that the filters accept: "(default)" for a
        ''' service named as the filter's ServiceName, and the instance for one named ServiceName,
        ''' delimiter, instance. A filter with ServiceIsActive takes running services only, and one
        ''' with CurrentDomainOnly skips a server outside the known domains and workgroups.
        ''' </summary>
        Public Shared Function GetServiceInstances(ByVal Server As ServerInfo, ByVal ParamArray Filters() As NetworkServiceFilter) As Collection
            Dim instances As New Collection
            Dim services As ServiceController() = NTServiceController.GetServiceList(Server.Server)
            If services Is Nothing Then Return instances
            For Each filter As NetworkServiceFilter In Filters
                If filter.CurrentDomainOnly AndAlso Server.IsOnOtherNetwork Then Continue For
                Dim prefix As String = filter.ServiceName & filter.ServiceInstanceDelimiter
                For Each service As ServiceController In services
                    If filter.ServiceIsActive AndAlso service.Status <> ServiceControllerStatus.Running Then Continue For
                    If String.Equals(service.ServiceName, filter.ServiceName, StringComparison.OrdinalIgnoreCase) Then
                        instances.Add("(default)")
                    ElseIf service.ServiceName.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) Then
                        instances.Add(service.ServiceName.Substring(prefix.Length))
                    End If
                Next
            Next
            Return instances
        End Function
    End Class
End Namespace
