' Wraps System.ServiceProcess.ServiceController so Windows services and drivers can be listed,
' queried, started, stopped and paused, on the local machine or a remote one. It also defines
' server and filter description types with typed collections for them. Each remote overload first
' turns the computer name into a target. It takes the first address DnsHelper resolves, or uses
' Helper.GetServerName when the name is not a valid DNS name or resolution throws. The Start, Stop
' and Pause methods read the current state through GetServiceState and send at most one command
' through their own controller. They then poll GetServiceState every 500 ms, up to 20 times.
' ServerInfo sorts a name into domain, workgroup or other network using the lists Helper returns,
' and derives qualified, connection, DNS and address forms from it.
Imports System
Imports System.Runtime.InteropServices

Imports System.ServiceProcess

Namespace Common.Network
    ''' <summary>
    ''' All members are Shared and no state is kept between calls; each call creates and closes its
    ''' own ServiceController objects.
    ''' </summary>
    Public Class NTServiceController

        ' METHODS 
        ' --------------------------------------------------------------------------------
        Public Overloads Shared Function GetServiceList() As System.ServiceProcess.ServiceController()


            '   Declare local variable(s)
            ' ------------------------------------------------------------------------------
            Dim Services As ServiceController() = Nothing

            ' Any exception from enumeration is caught, so the caller receives Nothing instead of
            ' an array and must check for it.
            Try
                Services = ServiceController.GetServices()
            Catch ex As Exception

            End Try

            '   Return the result
            ' ------------------------------------------------------------------------------
            Return Services

        End Function
        ''' <summary>
        ''' An empty ComputerName delegates to the local overload; otherwise the name is resolved to
        ''' a target first, and a failed enumeration yields Nothing.
        ''' </summary>
        Public Overloads Shared Function GetServiceList(ByVal ComputerName As String) As System.ServiceProcess.ServiceController()

            '   Declare local variable(s)
            ' ------------------------------------------------------------------------------
            Dim ServerIP As String = String.Empty
            Dim ServerIPs As String()
            Dim ServiceList As New List(Of ServiceController)
            Dim Services As ServiceController() = Nothing

            If ComputerName <> "" Then
                Try

                    '   Used DnsHelper for this part. If any trouble, resort to old way of getting the IP
                    '   by simply appending the host name to the .Characters.
                    ' ------------------------------------------------------------------------------
                    If DnsHelper.IsValidDnsName(ComputerName) Then
                        ' If DnsHelper returns an empty array, ServerIP stays String.Empty and is
                        ' passed on as is; if it returns Nothing, GetLength throws and the Catch
                        ' falls back to Helper.GetServerName.
                        ServerIPs = DnsHelper.GetRemoteHostIPAddress(ComputerName)
                        If ServerIPs.GetLength(0) > 0 Then
                            ' Only the first address is used when a host resolves to several.
                            ServerIP = ServerIPs(0)
                        End If
                    Else
                        ServerIP = Helper.GetServerName(ComputerName)
                    End If

                Catch ex As Exception
                    ServerIP = Helper.GetServerName(ComputerName)
                End Try
                Try
                    ' Enumeration against the remote target can fail for access or reachability
                    ' reasons; the exception is discarded and Services stays Nothing.
                    Services = ServiceController.GetServices(ServerIP)
                Catch ex As Exception

                End Try

            Else
                Services = GetServiceList()
            End If
            '   Return the result
            ' ------------------------------------------------------------------------------
            Return Services

        End Function

        Public Overloads Shared Function GetDriverList() As System.ServiceProcess.ServiceController()

            '   Declare local variable(s)
            ' ------------------------------------------------------------------------------
            Dim Devices As ServiceController() = Nothing

            Try
                ' GetDevices returns driver entries rather than ordinary services; a failure
                ' leaves Devices as Nothing.
                Devices = ServiceController.GetDevices
            Catch ex As Exception

            End Try

            '   Return the result
            ' ------------------------------------------------------------------------------
            Return Devices

        End Function
        Public Overloads Shared Function GetDriverList(ByVal ComputerName As String) As System.ServiceProcess.ServiceController()

            '   Declare local variable(s)
            ' ------------------------------------------------------------------------------
            Dim Devices As ServiceController() = Nothing
            Dim ServerIP As String = ""
            Dim ServerIPs As String()

            ' Uses the same resolution path as GetServiceList(ComputerName), and an empty name
            ' falls back to the local driver list.
            If ComputerName <> "" Then

                Try

                    '   Used DnsHelper for this part. If any trouble, resort to old way of getting the IP
                    '   by simply appending the host name to the .Characters.
                    ' ------------------------------------------------------------------------------
                    If DnsHelper.IsValidDnsName(ComputerName) Then
                        ServerIPs = DnsHelper.GetRemoteHostIPAddress(ComputerName)
                        If ServerIPs.GetLength(0) > 0 Then
                            ServerIP = ServerIPs(0)
                        End If
                    Else
                        ServerIP = Helper.GetServerName(ComputerName)
                    End If

                Catch ex As Exception
                    ServerIP = Helper.GetServerName(ComputerName)
                End Try
                Try
                    Devices = ServiceController.GetDevices(ServerIP)
                Catch ex As Exception

                End Try

            Else
                Devices = GetDriverList()
            End If

            '   Return the result
            ' ------------------------------------------------------------------------------
            Return Devices

        End Function
        ''' <summary>
        ''' A fresh controller is opened on every call, so the status is read live instead of from a
        ''' ServiceController whose Status is cached until Refresh. An unknown service name makes
        ''' Status throw, and that exception is rethrown after the controller is closed.
        ''' </summary>
        Public Overloads Shared Function GetServiceState(ByVal ServiceName As String) As ServiceControllerStatus

            Dim state As ServiceControllerStatus = ServiceControllerStatus.Stopped
            Dim controller As New ServiceController()
            Try
                controller.ServiceName = ServiceName
                state = controller.Status
                controller.Close()
            Catch ex As Exception
                controller.Close()
                Throw ex
            End Try
            Return state

        End Function
        ''' <summary>
        ''' Resolves ComputerName the same way as the list methods, and does so even when the value
        ''' is an address already resolved by StartService, StopService or PauseService. It then
        ''' reads the status on that machine.
        ''' </summary>
        Overloads Shared Function GetServiceState(ByVal ComputerName As String, ByVal ServiceName As String) As ServiceControllerStatus

            '   Declare local variable(s)
            ' ------------------------------------------------------------------------------
            Dim ServerIP As String = ""
            Dim ServerIPs As String()
            Try
                If DnsHelper.IsValidDnsName(ComputerName) Then
                    ServerIPs = DnsHelper.GetRemoteHostIPAddress(ComputerName)
                    If ServerIPs.GetLength(0) > 0 Then
                        ServerIP = ServerIPs(0)
                    End If
                Else
                    ServerIP = Helper.GetServerName(ComputerName)
                End If
            Catch ex As Exception
                ServerIP = Helper.GetServerName(ComputerName)
            End Try
            Dim state As ServiceControllerStatus = ServiceControllerStatus.Stopped
            Dim controller As New ServiceController()
            Try
                controller.MachineName = ServerIP
                controller.ServiceName = ServiceName
                state = controller.Status
                controller.Close()
            Catch ex As Exception
                controller.Close()
                Throw ex
            End Try
            Return state

        End Function
        ''' <summary>
        ''' Drives the local service toward Running. It returns True at once if the service is
        ''' already running; otherwise it sends the command that suits the current state and polls.
        ''' It returns False when Running is not seen within the polling window, and exceptions
        ''' while sending the command are rethrown after the controller is closed.
        ''' </summary>
        Public Overloads Shared Function StartService(ByVal ServiceName As String) As Boolean
            Dim count As Integer
            Dim controller As ServiceController = Nothing
            Try
                controller = New ServiceController
                controller.ServiceName = ServiceName
                ' The state is read through GetServiceState rather than controller.Status, as it
                ' is in the loop below. A fresh read on each poll matters there, because this
                ' controller would keep reporting its cached status.
                Dim state As ServiceControllerStatus = GetServiceState(ServiceName)
                Select Case state
                    Case ServiceControllerStatus.Running
                        controller.Close()
                        Return True
                    ' A start or resume that is already under way needs no command; the loop only
                    ' waits for it.
                    Case ServiceControllerStatus.StartPending, ServiceControllerStatus.ContinuePending
                        Exit Select
                    Case ServiceControllerStatus.Paused
                        ' When the service cannot pause and continue, nothing is sent, so the loop
                        ' runs out after about 10 seconds and returns False.
                        If controller.CanPauseAndContinue Then
                            controller.Continue()
                        End If
                        Exit Select
                    Case ServiceControllerStatus.PausePending
                        If controller.CanPauseAndContinue Then
                            controller.Continue()
                        End If
                        Exit Select
                    Case ServiceControllerStatus.Stopped
                        controller.Start()
                        Exit Select
                    Case ServiceControllerStatus.StopPending
                        If controller.CanStop Then
                            ' Start can only follow once the service has fully stopped, so this
                            ' waits up to 10 seconds. If Stopped is not reached, WaitForStatus
                            ' throws a TimeoutException, which is rethrown below. When CanStop is
                            ' False, no start is attempted.
                            controller.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(10))
                            controller.Start()
                        End If
                        Exit Select
                End Select
            Catch ex As Exception
                If Not controller Is Nothing Then
                    controller.Close()
                End If
                Throw ex
            End Try
            count = 0
            ' 20 polls at 500 ms give about 10 seconds. For example, a service that reaches
            ' Running after 3.2 s is seen on the 7th poll (3.5 s) and True is returned.
            Do While (count < 20)
                Threading.Thread.Sleep(500)
                Dim newState As ServiceControllerStatus = GetServiceState(ServiceName)
                If (newState = ServiceControllerStatus.Running) Then
                    controller.Close()
                    Return True
                End If
                count += 1
            Loop
            controller.Close()
            Return False

        End Function
        ''' <summary>
        ''' Applies the same state handling and 10-second poll as the local overload to the machine
        ''' resolved from ComputerName.
        ''' </summary>
        Public Overloads Shared Function StartService(ByVal ComputerName As String, ByVal ServiceName As String) As Boolean
            Dim count As Integer

            '   Handle boundary case where the supplied computer name happens to be a valid DNS name.
            ' ------------------------------------------------------------------------------
            Dim ServerIP As String = ""
            Dim ServerIPs As String()
            Try
                If DnsHelper.IsValidDnsName(ComputerName) Then
                    ServerIPs = DnsHelper.GetRemoteHostIPAddress(ComputerName)
                    If ServerIPs.GetLength(0) > 0 Then
                        ServerIP = ServerIPs(0)
                    End If
                Else
                    ServerIP = Helper.GetServerName(ComputerName)
                End If
            Catch ex As Exception
                ServerIP = Helper.GetServerName(ComputerName)
            End Try

            '   Ok, let's start the requested ServerIP/service
            ' ------------------------------------------------------------------------------
            Dim controller As ServiceController = Nothing
            Try
                controller = New ServiceController
                controller.MachineName = ServerIP
                controller.ServiceName = ServiceName
                ' ServerIP is passed here, so GetServiceState resolves the already-resolved target
                ' a second time on every call, including each poll below.
                Dim state As ServiceControllerStatus = GetServiceState(ServerIP, ServiceName)
                Select Case state
                    Case ServiceControllerStatus.Running
                        controller.Close()
                        Return True
                    Case ServiceControllerStatus.StartPending, ServiceControllerStatus.ContinuePending
                        Exit Select
                    Case ServiceControllerStatus.Paused
                        If controller.CanPauseAndContinue Then
                            controller.Continue()
                        End If
                        Exit Select
                    Case ServiceControllerStatus.PausePending
                        If controller.CanPauseAndContinue Then
                            controller.Continue()
                        End If
                        Exit Select
                    Case ServiceControllerStatus.Stopped
                        controller.Start()
                        Exit Select
                    Case ServiceControllerStatus.StopPending
                        If controller.CanStop Then
                            controller.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(10))
                            controller.Start()
                        End If
                        Exit Select
                End Select
            Catch ex As Exception
                If Not controller Is Nothing Then
                    controller.Close()
                End If
                Throw ex
            End Try
            count = 0
            Do While (count < 20)
                Threading.Thread.Sleep(500)
                Dim newState As ServiceControllerStatus = GetServiceState(ServerIP, ServiceName)
                If (newState = ServiceControllerStatus.Running) Then
                    controller.Close()
                    Return True
                End If
                count += 1
            Loop
            controller.Close()
            Return False

        End Function
        ''' <summary>
        ''' Drives the local service toward Stopped. An already stopped service returns True and a
        ''' stop in progress is only awaited. Every other listed state needs CanStop, or False is
        ''' returned without sending a command.
        ''' </summary>
        Public Overloads Shared Function StopService(ByVal ServiceName As String) As Boolean
            Dim count As Integer
            Dim controller As ServiceController = Nothing
            Try
                controller = New ServiceController
                controller.ServiceName = ServiceName
                Dim state As ServiceControllerStatus = GetServiceState(ServiceName)
                Select Case state
                    Case ServiceControllerStatus.Stopped
                        controller.Close()
                        Return True
                    Case ServiceControllerStatus.StopPending
                        Exit Select
                    ' Stop is sent from paused and pending states as well as from Running.
                    ' ServiceController.Stop does not wait, so the loop below confirms that the
                    ' stop completed.
                    Case ServiceControllerStatus.PausePending, ServiceControllerStatus.Paused, ServiceControllerStatus.Running, ServiceControllerStatus.StartPending, ServiceControllerStatus.ContinuePending
                        If controller.CanStop Then
                            controller.Stop()
                        Else
                            controller.Close()
                            Return False
                        End If
                        Exit Select
                End Select
            Catch ex As Exception
                If Not controller Is Nothing Then
                    controller.Close()
                End If
                Throw ex
            End Try
            ' Uses the same 20 × 500 ms window and returns True only once GetServiceState reports
            ' Stopped.
            count = 0
            Do While (count < 20)
                Threading.Thread.Sleep(500)
                Dim newState As ServiceControllerStatus = GetServiceState(ServiceName)
                If (newState = ServiceControllerStatus.Stopped) Then
                    controller.Close()
                    Return True
                End If
                count += 1
            Loop
            controller.Close()
            Return False
        End Function
        ''' <summary>
        ''' Remote counterpart of StopService(ServiceName); the resolved target is used for both the
        ''' command and every status read.
        ''' </summary>
        Public Overloads Shared Function StopService(ByVal ComputerName As String, ByVal ServiceName As String) As Boolean
            Dim count As Integer

            '   Handle boundary case where the supplied computer name happens to be a valid DNS name.
            ' ------------------------------------------------------------------------------
            Dim ServerIP As String = ""
            Dim ServerIPs As String()
            Try
                If DnsHelper.IsValidDnsName(ComputerName) Then
                    ServerIPs = DnsHelper.GetRemoteHostIPAddress(ComputerName)
                    If ServerIPs.GetLength(0) > 0 Then
                        ServerIP = ServerIPs(0)
                    End If
                Else
                    ServerIP = Helper.GetServerName(ComputerName)
                End If
            Catch ex As Exception
                ServerIP = Helper.GetServerName(ComputerName)
            End Try

            '   Ok, let's stop the requested ServerIP/service
            ' ------------------------------------------------------------------------------
            Dim controller As ServiceController = Nothing
            Try
                controller = New ServiceController
                controller.MachineName = ServerIP
                controller.ServiceName = ServiceName
                Dim state As ServiceControllerStatus = GetServiceState(ServerIP, ServiceName)
                Select Case state
                    Case ServiceControllerStatus.Stopped
                        controller.Close()
                        Return True
                    Case ServiceControllerStatus.StopPending
                        Exit Select
                    Case ServiceControllerStatus.PausePending, ServiceControllerStatus.Paused, ServiceControllerStatus.Running, ServiceControllerStatus.StartPending, ServiceControllerStatus.ContinuePending
                        If controller.CanStop Then
                            controller.Stop()
                        Else
                            controller.Close()
                            Return False
                        End If
                        Exit Select
                End Select
            Catch ex As Exception
                If Not controller Is Nothing Then
                    controller.Close()
                End If
                Throw ex
            End Try
            count = 0
            Do While (count < 20)
                Threading.Thread.Sleep(500)
                Dim newState As ServiceControllerStatus = GetServiceState(ServerIP, ServiceName)
                If (newState = ServiceControllerStatus.Stopped) Then
                    controller.Close()
                    Return True
                End If
                count += 1
            Loop
            controller.Close()
            Return False

        End Function
        ''' <summary>
        ''' Drives the local service toward Paused. A running, starting or continuing service is
        ''' paused when CanPauseAndContinue allows it. A stopped or stopping service returns False,
        ''' an already paused one returns True, and a pause in progress is only awaited.
        ''' </summary>
        Public Overloads Shared Function PauseService(ByVal ServiceName As String) As Boolean
            Dim count As Integer
            Dim controller As ServiceController = Nothing
            Try
                controller = New ServiceController
                controller.ServiceName = ServiceName
                Dim state As ServiceControllerStatus = GetServiceState(ServiceName)
                Select Case state
                    Case ServiceControllerStatus.Running, ServiceControllerStatus.ContinuePending, ServiceControllerStatus.StartPending
                        If controller.CanPauseAndContinue Then
                            controller.Pause()
                        Else
                            controller.Close()
                            Return False
                        End If
                        Exit Select
                    ' A stopped service cannot be paused, so False is returned without polling.
                    Case ServiceControllerStatus.StopPending, ServiceControllerStatus.Stopped
                        controller.Close()
                        Return False
                    Case ServiceControllerStatus.Paused
                        controller.Close()
                        Return True
                    Case ServiceControllerStatus.PausePending
                        Exit Select
                End Select
            Catch ex As Exception
                If Not controller Is Nothing Then
                    controller.Close()
                End If
                Throw ex
            End Try
            ' Only Paused ends the loop early; if the service goes back to Running or stops,
            ' polling continues until the 20 tries run out and False is returned.
            count = 0
            Do While (count < 20)
                Threading.Thread.Sleep(500)
                Dim newState As ServiceControllerStatus = GetServiceState(ServiceName)
                If (newState = ServiceControllerStatus.Paused) Then
                    controller.Close()
                    Return True
                End If
                count += 1
            Loop
            controller.Close()
            Return False

        End Function
        ''' <summary>
        ''' Remote counterpart of PauseService(ServiceName), using the same state table and polling
        ''' window against the resolved target.
        ''' </summary>
        Public Overloads Shared Function PauseService(ByVal ComputerName As String, ByVal ServiceName As String) As Boolean
            Dim count As Integer

            '   Handle boundary case where the supplied computer name happens to be a valid DNS name.
            ' ------------------------------------------------------------------------------
            Dim ServerIP As String = ""
            Dim ServerIPs As String()
            Try
                If DnsHelper.IsValidDnsName(ComputerName) Then
                    ServerIPs = DnsHelper.GetRemoteHostIPAddress(ComputerName)
                    If ServerIPs.GetLength(0) > 0 Then
                        ServerIP = ServerIPs(0)
                    End If
                Else
                    ServerIP = Helper.GetServerName(ComputerName)
                End If
            Catch ex As Exception
                ServerIP = Helper.GetServerName(ComputerName)
            End Try

            '   Ok, let's pause the requested ServerIP/service
            ' ------------------------------------------------------------------------------
            Dim controller As ServiceController = Nothing
            Try
                controller = New ServiceController
                controller.MachineName = ServerIP
                controller.ServiceName = ServiceName
                Dim state As ServiceControllerStatus = GetServiceState(ServerIP, ServiceName)
                Select Case state
                    Case ServiceControllerStatus.Running, ServiceControllerStatus.ContinuePending, ServiceControllerStatus.StartPending
                        If controller.CanPauseAndContinue Then
                            controller.Pause()
                        Else
                            controller.Close()
                            Return False
                        End If
                        Exit Select
                    Case ServiceControllerStatus.StopPending, ServiceControllerStatus.Stopped
                        controller.Close()
                        Return False
                    Case ServiceControllerStatus.Paused
                        controller.Close()
                        Return True
                    Case ServiceControllerStatus.PausePending
                        Exit Select
                End Select
            Catch ex As Exception
                If Not controller Is Nothing Then
                    controller.Close()
                End If
                Throw ex
            End Try
            count = 0
            Do While (count < 20)
                Threading.Thread.Sleep(500)
                Dim newState As ServiceControllerStatus = GetServiceState(ServerIP, ServiceName)
                If (newState = ServiceControllerStatus.Paused) Then
                    controller.Close()
                    Return True
                End If
                count += 1
            Loop
            controller.Close()
            Return False

        End Function

    End Class

    ''' <summary>
    ''' Describes a server by a given domain or workgroup name, a server name and an instance. The
    ''' domain, workgroup or other-network classification is fixed at construction from
    ''' Helper.GetDomains and Helper.GetWorkgroups.
    ''' </summary>
    Public Class ServerInfo
        Dim mvarDomain As String
        Dim mvarServer As String
        Dim mvarInstance As String
        Dim mvarIsWorkgroup As Boolean
        Dim mvarIsOnOtherNetwork As Boolean


        ' CONSTRUCTORS
        ' ------------------------------------------------------------------------------------------------
        Public Sub New(ByVal DomainName As String, ByVal ServerName As String)

            Dim fFoundDomain As Boolean

            Dim Servers As Helper
            Dim Domains As String()
            Dim Workgroups As String()
            Dim Item As String

            ' Both lists are fetched anew on every construction.
            Servers = New Helper

            Domains = Servers.GetDomains
            Workgroups = Servers.GetWorkgroups

            ' Names are matched with the VB = operator, so case sensitivity follows the Option
            ' Compare setting.
            For Each Item In Domains

                If Item = DomainName Then
                    mvarDomain = DomainName
                    Exit For
                End If

            Next Item

            ' mvarDomain starts as Nothing, and Nothing = "" is True in VB, so this branch runs
            ' whenever the name was not found among the domains.
            If mvarDomain = "" Then

                For Each Item In Workgroups

                    If Item = DomainName Then
                        ' A workgroup leaves Domain empty, so with this constructor QualifiedName
                        ' returns the bare server name.
                        mvarDomain = ""
                        fFoundDomain = True
                        mvarIsWorkgroup = True
                        mvarIsOnOtherNetwork = False
                        Exit For
                    End If

                Next Item

                ' A name found in neither list is treated as being on another network, and
                ' mvarDomain stays Nothing.
                If fFoundDomain = False Then
                    mvarIsOnOtherNetwork = True
                End If

            Else
                mvarIsWorkgroup = False
                mvarIsOnOtherNetwork = False
            End If

            mvarServer = ServerName
            ' This constructor always uses the "(default)" instance, which DataConnectionName maps
            ' to the bare server name.
            mvarInstance = "(default)"

        End Sub

        ''' <summary>
        ''' Classifies the name the same way as the two-argument constructor, then keeps the
        ''' instance given, using "(default)" when it is empty.
        ''' </summary>
        Public Sub New(ByVal DomainName As String, ByVal ServerName As String, ByVal Instance As String)

            Dim fFoundDomain As Boolean

            Dim Servers As Helper
            Dim Domains As String()
            Dim Workgroups As String()
            Dim Item As String

            Servers = New Helper

            Domains = Servers.GetDomains
            Workgroups = Servers.GetWorkgroups

            For Each Item In Domains

                If Item = DomainName Then
                    mvarDomain = DomainName
                    Exit For
                End If

            Next Item

            If mvarDomain = "" Then

                For Each Item In Workgroups

                    If Item = DomainName Then
                        mvarDomain = ""
                        fFoundDomain = True
                        mvarIsWorkgroup = True
                        mvarIsOnOtherNetwork = False
                        Exit For
                    End If

                Next Item

                If fFoundDomain = False Then
                    mvarIsOnOtherNetwork = True
                End If

            Else

                mvarIsWorkgroup = False
                mvarIsOnOtherNetwork = False

            End If

            ' A Nothing instance also passes this test, since Nothing = "" is True, and becomes
            ' "(default)".
            If Instance = "" Then
                Instance = "(default)"
            End If

            ' Domain is set to the given name whatever the classification above found, so for
            ' workgroup and other-network names QualifiedName takes the \\server form.
            mvarDomain = DomainName
            mvarServer = ServerName
            mvarInstance = Instance


        End Sub


        ' PROPERTIES
        ' ------------------------------------------------------------------------------------------------
        Public ReadOnly Property Domain() As String
            Get
                Return mvarDomain
            End Get
        End Property

        Public ReadOnly Property Server() As String
            Get
                Return mvarServer
            End Get
        End Property

        Public ReadOnly Property Instance() As String
            Get
                Return mvarInstance
            End Get
        End Property

        Public ReadOnly Property IsWorkgroup() As Boolean
            Get
                Return mvarIsWorkgroup
            End Get
        End Property

        Public ReadOnly Property IsOnOtherNetwork() As Boolean
            Get
                Return mvarIsOnOtherNetwork
            End Get
        End Property

        ''' <summary>
        ''' Gets the full domain-qualified server name, including DoubleSlash when applicable
        ''' </summary>
        ''' <returns>Domain qualfied name</returns>
        Public ReadOnly Property QualifiedName() As String
            Get
                ' Example: with domain "CORP" found among the domains and server "DB1", the result
                ' is "CORP\DB1". The same server in a workgroup built with the three-argument
                ' constructor gives "\\DB1", and an empty domain gives "DB1".
                If mvarDomain <> "" Then
                    If Not mvarIsWorkgroup AndAlso Not mvarIsOnOtherNetwork Then
                        Return mvarDomain & "\" & mvarServer
                    Else
                        Return "\\" & mvarServer
                    End If
                Else
                    Return mvarServer
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returns the data provider connection name, including instance name when appropriate.
        ''' </summary>
        ''' <returns>Qualified data provider connection name</returns>
        ''' <remarks>Given "Faraday" and "", returns "Faraday".
        ''' Given "Faraday" and "(default)", returns "Faraday".
        ''' Given "Faraday" and "Orion", returns "Faraday\Orion".</remarks>
        Public ReadOnly Property DataConnectionName() As String
            Get
                If mvarInstance <> "" Then
                    If mvarInstance = "(default)" Then
                        Return mvarServer
                    Else
                        Return mvarServer & "\" & mvarInstance
                    End If
                Else
                    Return mvarServer
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returns the fully qualifed domain name of the remote host.
        ''' </summary>
        ''' <returns>Fully Qualified Domain Name</returns>
        Public ReadOnly Property DnsName() As String
            Get
                If DnsHelper.IsValidDnsName(mvarServer) Then
                    ' Up to the first three characters are tested, and the test sits outside the
                    ' Try.
                    If IsNumeric(mvarServer.Substring(0, System.Math.Min(3, mvarServer.Length))) Then
                        Try
                            Return DnsHelper.GetRemoteHostName(mvarServer)
                        Catch ex As Exception
                            Return ""
                        End Try
                    Else
                        Return mvarServer
                    End If
                Else
                    ' A name that DnsHelper rejects is still passed to GetRemoteHostName, and any
                    ' failure yields an empty string.
                    Try
                        Return DnsHelper.GetRemoteHostName(mvarServer)
                    Catch ex As Exception
                        Return ""
                    End Try
                End If
            End Get
        End Property
        Public ReadOnly Property IPAddress() As String()
            Get
                If DnsHelper.IsValidDnsName(mvarServer) Then
                    ' Same leading-character numeric test as DnsName. A numeric-looking server is
                    ' returned as its own address without a lookup.
                    If IsNumeric(mvarServer.Substring(0, System.Math.Min(3, mvarServer.Length))) Then
                        ' Dim retVal(0) declares a one-element array whose upper bound is 0.
                        Dim retVal(0) As String
                        retVal(0) = mvarServer
                        Return retVal
                    Else
                        Try
                            Return DnsHelper.GetRemoteHostIPAddress(mvarServer)
                        Catch ex As Exception
                            ' On lookup failure, a one-element array holding an empty string is
                            ' returned rather than an empty array or Nothing.
                            Dim retVal(0) As String
                            retVal(0) = ""
                            Return retVal
                        End Try
                    End If
                Else
                    Try
                        Return DnsHelper.GetRemoteHostIPAddress(mvarServer)
                    Catch ex As Exception
                        Dim retVal(0) As String
                        retVal(0) = ""
                        Return retVal
                    End Try
                End If
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Typed list of ServerInfo built on CollectionBase. The typed members forward to the inner
    ''' List, whose calls run the validation hooks below.
    ''' </summary>
    Public Class ServerInfoCollection
        Inherits System.Collections.CollectionBase



        ' INDEXERS
        ' ============================================================================================================
        Default Public Property Item(ByVal index As Integer) As ServerInfo

            Get
                ' An index outside 0 to Count - 1 throws ArgumentOutOfRangeException from the
                ' inner list.
                Return CType(List(index), ServerInfo)
            End Get

            Set(ByVal Value As ServerInfo)
                List(index) = Value
            End Set

        End Property


        ' PUBLIC METHODS
        ' ============================================================================================================
        Public Function Add(ByVal Value As ServerInfo) As Integer
            Return List.Add(Value)
        End Function

        Public Function IndexOf(ByVal Value As ServerInfo) As Integer
            ' IndexOf and Contains compare with Equals, which ServerInfo does not override, so
            ' only the same instance matches; IndexOf gives -1 when the value is absent.
            Return List.IndexOf(Value)
        End Function

        Public Sub Insert(ByVal index As Integer, ByVal Value As ServerInfo)
            List.Insert(index, Value)
        End Sub

        Public Sub Remove(ByVal Value As ServerInfo)
            List.Remove(Value)
        End Sub

        Public Function Contains(ByVal Value As ServerInfo) As Boolean
            Return List.Contains(Value)
        End Function

        ' PROTECTED/OVERRIDDEN METHODS
        ' ============================================================================================================
        Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal Value As Object)
            ' The check uses the simple type name, so a type derived from ServerInfo is rejected,
            ' and Nothing fails with a NullReferenceException from GetType.
            If Value.GetType.Name <> "ServerInfo" Then
                Throw New ArgumentException("Value must be of type ServerInfo.", "Value")
            End If
        End Sub

        Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal Value As Object)
            If Value.GetType.Name <> "ServerInfo" Then
                Throw New ArgumentException("Value must be of type ServerInfo.", "Value")
            End If
        End Sub

        Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
            If newValue.GetType.Name <> "ServerInfo" Then
                Throw New ArgumentException("newValue must be of type ServerInfo.", "newValue")
            End If
        End Sub

        ''' <summary>
        ''' CollectionBase calls OnValidate before each insert, set and remove, so this check runs
        ''' ahead of the matching hook above.
        ''' </summary>
        Protected Overrides Sub OnValidate(ByVal Value As Object)
            If Value.GetType.Name <> "ServerInfo" Then
                Throw New ArgumentException("Value must be of type ServerInfo.")
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Holds filter options that are fixed by the constructor and exposed only through read-only
    ''' properties.
    ''' </summary>
    Public Class NetworkServiceFilter

        Private mvarCurrentDomainOnly As Boolean
        Private mvarServiceName As String
        Private mvarServiceInstanceDelimiter As String
        Private mvarServiceIsActive As Boolean

        ''' <summary>
        ''' Defaults to no service name, an inactive service, and "$" as the instance delimiter.
        ''' </summary>
        Public Sub New(ByVal CurrentDomainOnly As Boolean)

            mvarCurrentDomainOnly = CurrentDomainOnly
            mvarServiceName = ""
            mvarServiceInstanceDelimiter = "$"
            mvarServiceIsActive = False

        End Sub

        ''' <summary>
        ''' When ServiceInstanceDelimiter is omitted it is "$", matching the other constructor.
        ''' </summary>
        Public Sub New(ByVal CurrentDomainOnly As Boolean, ByVal ServiceName As String, ByVal ServiceIsActive As Boolean, Optional ByVal ServiceInstanceDelimiter As String = "$")

            mvarCurrentDomainOnly = CurrentDomainOnly
            mvarServiceName = ServiceName
            mvarServiceInstanceDelimiter = ServiceInstanceDelimiter
            mvarServiceIsActive = ServiceIsActive

        End Sub

        Public ReadOnly Property CurrentDomainOnly() As Boolean
            Get
                Return mvarCurrentDomainOnly
            End Get
        End Property

        Public ReadOnly Property ServiceName() As String
            Get
                Return mvarServiceName

            End Get
        End Property

        Public ReadOnly Property ServiceInstanceDelimiter() As String
            Get
                Return mvarServiceInstanceDelimiter
            End Get
        End Property

        Public ReadOnly Property ServiceIsActive() As Boolean
            Get
                Return mvarServiceIsActive
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Typed CollectionBase list of NetworkServiceFilter, validated by simple type name in the same
    ''' way as ServerInfoCollection.
    ''' </summary>
    Public Class NetworkServiceFilters
        Inherits System.Collections.CollectionBase

        Default Public Property Item(ByVal index As Integer) As NetworkServiceFilter
            Get
                Return CType(List(index), NetworkServiceFilter)
            End Get

            Set(ByVal Value As NetworkServiceFilter)
                List(index) = Value
            End Set

        End Property


        ' PUBLIC METHODS
        ' ============================================================================================================
        Public Function Add(ByVal Value As NetworkServiceFilter) As Integer
            Return List.Add(Value)
        End Function

        Public Function IndexOf(ByVal Value As NetworkServiceFilter) As Integer
            Return List.IndexOf(Value)
        End Function

        Public Sub Insert(ByVal index As Integer, ByVal Value As NetworkServiceFilter)
            List.Insert(index, Value)
        End Sub

        Public Sub Remove(ByVal Value As NetworkServiceFilter)
            List.Remove(Value)
        End Sub

        Public Function Contains(ByVal Value As NetworkServiceFilter) As Boolean
            Return List.Contains(Value)
        End Function

        ' PROTECTED/OVERRIDDEN METHODS
        ' ============================================================================================================
        Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal Value As Object)
            ' A subclass of NetworkServiceFilter fails this name comparison, and Nothing fails
            ' with a NullReferenceException from GetType.
            If Value.GetType.Name <> "NetworkServiceFilter" Then
                Throw New ArgumentException("Value must be of type NetworkServiceFilter.", "Value")
            End If
        End Sub

        Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal Value As Object)
            If Value.GetType.Name <> "NetworkServiceFilter" Then
                Throw New ArgumentException("Value must be of type NetworkServiceFilter.", "Value")
            End If
        End Sub

        Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
            If newValue.GetType.Name <> "NetworkServiceFilter" Then
                Throw New ArgumentException("newValue must be of type NetworkServiceFilter.", "newValue")
            End If
        End Sub

        ''' <summary>
        ''' Runs before each insert, set and remove, ahead of the specific hook.
        ''' </summary>
        Protected Overrides Sub OnValidate(ByVal Value As Object)
            If Value.GetType.Name <> "NetworkServiceFilter" Then
                Throw New ArgumentException("Value must be of type NetworkServiceFilter.")
            End If
        End Sub

    End Class
End Namespace
