' Host name and address helpers built on System.Net.Dns, plus two string checks. Each lookup
' method wraps a failure in an ErrorInfo.ApplicationError with Configuration type and High
' severity and then rethrows the same exception. The two address methods resolve a name, turn each
' address to text and keep only those that IsValidIpAddress accepts, that is, four dotted numbers
' from 0 to 255. When none pass, they return Nothing rather than an empty array.
Imports System.Net
Imports GarroTix.Connectors.MSOlap80


Namespace Common.Network
Public Class DnsHelper

    ''' <summary>
    ''' Module name given to every ApplicationError built in this class.
    ''' </summary>
    Const DECLARED_MODULE_NAME As String = "GarroTix.Common.Network.DnsHelper"

    ''' <summary>
    ''' Check if the Dns is valid
    ''' </summary>
    ''' <param name="ComputerName">The Dns Name</param>
    ''' <remarks></remarks>
    Public Shared Function IsValidDnsName(ByVal ComputerName As String) As Boolean
        If (InStr(1, ComputerName, ".") > 0) Then
            Dim parts() As String = ComputerName.Split(CChar("."))

            For cnt = parts.GetLowerBound(0) To parts.GetUpperBound(0)
                If Not IsNumeric(parts(cnt)) Then
                    Return True
                End If
            Next
        End If

        Return False
    End Function
    ''' <summary>
    ''' Check if the IpAddress is valid
    ''' </summary>
    ''' <param name="IpAddress">The IpAddress</param>
    ''' <remarks></remarks>
    Public Shared Function IsValidIpAddress(ByVal IpAddress As String) As Boolean
        ' Empty parts are kept, so "1..2.3.4" has an empty part and fails. Text without dots,
        ' such as most IPv6 forms, has one part and fails.
        Dim ip() As String = IpAddress.Split(New String() {"."}, StringSplitOptions.None)

        Dim iSize As Integer = ip.GetLength(0)
        Dim valid As Boolean = (iSize = 4)

        For i As Integer = ip.GetLowerBound(0) To ip.GetUpperBound(0)
            Try
                valid = valid And (CInt(ip(i)) >= 0) And (CInt(ip(i)) <= 255)
            Catch ex As Exception
                valid = False
                Exit For
            End Try
        Next i

        Return valid
    End Function
    ''' <summary>
    ''' Gets the HostName of the local computer
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Function GetLocalHostName() As String
        Try
            ' Assigning to the function name sets the return value.
            GetLocalHostName = Dns.GetHostName
        Catch ex As Exception
            Dim appErr As ErrorInfo.VirtualErrorInfoBase
            appErr = New ErrorInfo.ApplicationError(ErrorInfo.ErrorTypeEnum.Configuration, ErrorInfo.ErrorSeverityEnum.High, ex, DECLARED_MODULE_NAME)
            ' The exception is wrapped in an ApplicationError and then rethrown to the caller.
            Throw ex
        End Try


    End Function
    ''' <summary>
    ''' Gets the HostName associated with the ComputerName
    ''' </summary>
    ''' <param name="ComputerName">The HostName</param>
    ''' <remarks></remarks>
    Public Shared Function GetRemoteHostName(ByVal ComputerName As String) As String
        Dim objIpHostEntry As IPHostEntry

        Try
            ' GetHostEntry accepts a host name or address text, and HostName is the name that DNS
            ' reports for it.
            objIpHostEntry = Dns.GetHostEntry(ComputerName)
            GetRemoteHostName = objIpHostEntry.HostName
        Catch ex As Exception
            Dim appErr As ErrorInfo.VirtualErrorInfoBase
            appErr = New ErrorInfo.ApplicationError(ErrorInfo.ErrorTypeEnum.Configuration, ErrorInfo.ErrorSeverityEnum.High, ex, DECLARED_MODULE_NAME)
            Throw ex
        End Try


    End Function
    ''' <summary>
    ''' Gets the IP addresses associated with the Host
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Function GetLocalHostIPAddress() As String()

        Dim ComputerName As String
        Dim i As Integer = 0
        Dim objIpHostEntry As IPHostEntry
        Dim allIps() As String
        Dim currentIp() As String = Nothing

        Try
            Dim num As Integer = 0
            ComputerName = GetLocalHostName()
            objIpHostEntry = Dns.GetHostEntry(ComputerName)
            ' Sizing allIps to AddressList's upper bound keeps the indexes aligned; an empty list
            ' gives upper bound -1, a zero-length array, and no loop passes.
            ReDim allIps(objIpHostEntry.AddressList.GetUpperBound(0))
            For num = 0 To allIps.GetUpperBound(0)
                allIps(num) = objIpHostEntry.AddressList(num).ToString()
                If IsValidIpAddress(allIps(num)) Then
                    ' The array grows by one element for each kept address; i counts the addresses
                    ' kept so far.
                    ReDim Preserve currentIp(i)
                    currentIp(i) = allIps(num)
                    i = i + 1
                End If

            Next

        Catch ex As Exception
            Dim appErr As ErrorInfo.VirtualErrorInfoBase
            appErr = New ErrorInfo.ApplicationError(ErrorInfo.ErrorTypeEnum.Configuration, ErrorInfo.ErrorSeverityEnum.High, ex, DECLARED_MODULE_NAME)
            Throw ex
        End Try
        GetLocalHostIPAddress = currentIp
    End Function

    ''' <summary>
    '''  Gets the IP addresses associated with the HostName
    ''' </summary>
    ''' <param name="ComputerName">The HostName</param>
    ''' <remarks></remarks>
    Public Shared Function GetRemoteHostIPAddress(ByVal ComputerName As String) As String()
        Dim i As Integer = 0
        Dim objIpHostEntry As IPHostEntry
        Dim allIps() As String
        Dim currentIp() As String = Nothing

        Try
            Dim num As Integer = 0
            ComputerName = GetRemoteHostName(ComputerName)
            objIpHostEntry = Dns.GetHostEntry(ComputerName)
            ReDim allIps(objIpHostEntry.AddressList.GetUpperBound(0))

            For num = 0 To allIps.GetUpperBound(0)
                allIps(num) = objIpHostEntry.AddressList(num).ToString()
                If IsValidIpAddress(allIps(num)) Then
                    ReDim Preserve currentIp(i)
                    currentIp(i) = allIps(num)
                    i = i + 1
                End If
            Next
        Catch ex As Exception
            Dim appErr As ErrorInfo.VirtualErrorInfoBase
            appErr = New ErrorInfo.ApplicationError(ErrorInfo.ErrorTypeEnum.Configuration, ErrorInfo.ErrorSeverityEnum.High, ex, DECLARED_MODULE_NAME)
            Throw ex
        End Try
        GetRemoteHostIPAddress = currentIp
    End Function
End Class
End Namespace
