' Builds the client-side connection manager for OLAP servers: the constructor records the current
' Windows user, machine and domain, creates the Servers and Connections collections and reads the
' connection configuration. The ConnectToServer overloads and ConnectToServer_90 assemble OLE DB
' connect strings for each server kind (Oracle, Essbase, Mondrian, Microsoft Analysis Services).
' They call Server.Connect with one string after another until Server.IsConnected reports success.
' RegisterServer then adds the connected Server to mvarServers unless a matching registered entry
' already exists. Failures are reported through the server's LastError in a message box and
' through the ByRef error info argument.
Imports System.Security.Principal
Imports Garrotix.Orion.Core
Imports System.Xml
Imports System.Data.OleDb
Imports Microsoft.AnalysisServices
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports System.Data
Imports System.IO

Partial Public Class Client

#Region "Private Variables"

    Private mvarMachineName As String
    Private mvarUserName As String
    Private mvarAccountName As String
    Private mvarDomainName As String

    ''' <summary>
    ''' Server list state; mvarServers is the collection that RegisterServer scans for duplicates
    ''' and appends connected servers to.
    ''' </summary>
    Private mvarServerFileName As String
    Private mvarServerDocument As CubePlayerXmlDocument
    Private mvarServerUserNode As XmlNode
    Private mvarServerServersNode As XmlNode
    Private mvarServers As Servers

    ''' <summary>
    ''' Connection list state; mvarConnections is created in the constructor with this Client as
    ''' owner, before ReadConnectionConfiguration runs.
    ''' </summary>
    Private mvarConnectionFileName As String
    Private mvarConnectionDocument As CubePlayerXmlDocument
    Private mvarConnectionUserNode As XmlNode
    Private mvarConnectionsNode As XmlNode
    Private mvarConnections As Connections

    Private mvarRegisteredClient As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RegisteredClient

#End Region

    ''' <summary>
    ''' Set to True only by the credentialed ConnectToServer overload after a successful connect,
    ''' and reset to False at the start of each such call.
    ''' </summary>
    Private ConnectSuccess As Boolean = False
    Public canceldByUser As Boolean = False
    Private PasswdSet As Boolean = False

#Region "Constructors"

    ''' <summary>
    ''' Order matters: identity fields are resolved first, then both collections are created, so
    ''' ReadConnectionConfiguration can fill them.
    ''' </summary>
    Public Sub New()

        Dim WI As WindowsIdentity = WindowsIdentity.GetCurrent()

        mvarMachineName = GarroTix.Common.Network.DirectorySearch.GetCurrentMachineName()

        ' GetCurrent can return Nothing; the fallback overloads take no identity, and the account
        ' name is then seeded with the plain user name.
        If Not WI Is Nothing Then

            mvarUserName = GarroTix.Common.Network.DirectorySearch.GetCurrentUserName(WI)

            mvarDomainName = GarroTix.Common.Network.DirectorySearch.GetCurrentDomainName(WI)

            mvarAccountName = GarroTix.Common.Network.DirectorySearch.GetCurrentAccountName(WI)

        Else

            mvarUserName = GarroTix.Common.Network.DirectorySearch.GetCurrentUserName()

            mvarDomainName = GarroTix.Common.Network.DirectorySearch.GetCurrentDomainName()

            mvarAccountName = GarroTix.Common.Network.DirectorySearch.GetCurrentUserName()

        End If

        If mvarUserName <> "" AndAlso mvarDomainName <> "" Then mvarAccountName = mvarDomainName & "\" & mvarUserName

        mvarServers = New Servers(Me)
        mvarConnections = New Connections(Me)

        ReadConnectionConfiguration()

        Dim MyConnections As Connections = Me.Connections
        Dim MyServers As Servers = Me.Servers

    End Sub

#End Region

#Region "Connect/Disconnect"

    ''' <summary>
    ''' Connects with an explicit user name and password. The branch is chosen by server kind:
    ''' Oracle, then Essbase, then Mondrian; every other server is treated as Analysis Services. On
    ''' success the password fragment is stored on the server and the server is registered. A
    ''' Function without a Return yields False, so a failed connect returns False after the error
    ''' message box.
    ''' </summary>
    Public Function ConnectToServer(ByRef MyServer As Server, ByVal cubeName As String, ByVal MyUserName As String, ByVal MyPassword As String, ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean


        ConnectSuccess = False
        Dim connectstring_local As String = ""


        If MyServer Is Nothing Then
            Return False
        End If
        ' For these three kinds the credentials are stored before CheckConnectedServers, so they
        ' are on the server even when it turns out to be already connected and the method returns
        ' early.
        If MyServer.ServerType = OlapServerType.ORACLE Or _
                    MyServer.ServerType = OlapServerType.MONDRIAN Or _
                    MyServer.ServerType = OlapServerType.ESSBASE Then
            MyServer.Pswd = MyPassword
            MyServer.UserID = MyUserName
        End If
        'Check for already connected servers
        CheckConnectedServers(MyServer)
        ' An already open server skips the connect; PassWordstring is cleared only when a new
        ' connect is about to run.
        If MyServer.IsConnected Then Return True
        MyServer.PassWordstring = ""
        ' The Oracle test uses the stored ServerType, while the next two branches ask IsEssbase
        ' and IsMondrian instead.
        If MyServer.ServerType = OlapServerType.ORACLE Then
            Try
                connectstring_local = ""
                ' A NetworkName that already is a connect string, e.g. "Data Source=orcl", is used
                ' as is; a bare "orcl" becomes "Data Source=orcl;".
                If MyServer.NetworkName.ToUpper.StartsWith("DATA SOURCE=") Then
                    connectstring_local = connectstring_local & MyServer.NetworkName & ";"
                Else
                    connectstring_local = connectstring_local & "Data Source=" & MyServer.NetworkName & ";"
                End If
                ' User ID and PWD are added only when a user name is given; e.g. "orcl", "u", "p"
                ' gives "Data Source=orcl;User ID=u;PWD=p;". The User ID test keeps a user already
                ' present in NetworkName.
                If (Not connectstring_local.ToUpper.Contains("USER ID=")) AndAlso Not String.IsNullOrEmpty(MyUserName) Then connectstring_local = connectstring_local & "User ID=" & MyUserName & ";"
                If Not String.IsNullOrEmpty(MyUserName) Then connectstring_local = connectstring_local & "PWD=" & MyPassword & ";"
                MyServer.Pswd = MyPassword
                MyServer.UserID = MyUserName
                'Make connection
                MyServer.Connect(connectstring_local, cubeName, MyErrorInfo)

            Catch ex As Exception
            End Try
        ElseIf MyServer.IsEssbase Then
            connectstring_local = MyServer.NetworkName
            Try
                'OLE.OleDB.v.2
                connectstring_local = ""
                ' Unlike the Oracle branch, "Data Source=" may appear anywhere in NetworkName, not
                ' only at its start.
                If MyServer.NetworkName.ToUpper.Contains("DATA SOURCE=") Then
                    connectstring_local = connectstring_local & MyServer.NetworkName & ";"
                Else
                    connectstring_local = connectstring_local & "Data Source=" & MyServer.NetworkName & ";"
                End If
                ' User ID and PWD are appended even when empty, e.g. "Data Source=ess;User
                ' ID=;PWD=;".
                If Not connectstring_local.ToUpper.Contains("USER ID=") Then connectstring_local = connectstring_local & "User ID=" & MyUserName & ";"
                connectstring_local = connectstring_local & "PWD=" & MyPassword & ";"
                'Make connection
                MyServer.SetServerType(OlapServerType.ESSBASE)
                MyServer.Pswd = MyPassword
                MyServer.UserID = MyUserName
                MyServer.Connect(connectstring_local, cubeName, MyErrorInfo)

            Catch ex As Exception
            End Try
        ElseIf MyServer.IsMondrian Then
            'Correct the Logic when testing for several Servers
            connectstring_local = MyServer.NetworkName
            ' The server is registered before the attempt and again after it succeeds. This branch
            ' returns directly, so it skips the PassWordstring and registration block at the end
            ' of the method.
            Me.RegisterServer(MyServer)
            Try
                'OLE.OleDB.v.2
                connectstring_local = ""
                If MyServer.NetworkName.ToUpper.Contains("DATA SOURCE=") Then
                    connectstring_local = connectstring_local & MyServer.NetworkName & ";"
                Else
                    connectstring_local = connectstring_local & "Data Source=" & MyServer.NetworkName & ";"
                End If
                If Not connectstring_local.ToUpper.Contains("USER ID=") Then connectstring_local = connectstring_local & "User ID=" & MyUserName & ";"
                connectstring_local = connectstring_local & "PWD=" & MyPassword & ";"
                'Make connection
                MyServer.Connect(connectstring_local, cubeName, MyErrorInfo)

            Catch ex As Exception
            End Try
            ' Success here is judged by the active connection being open, not by IsConnected.
            If (Not MyServer.ActiveConnection Is Nothing) AndAlso MyServer.ActiveConnection.State = ConnectionState.Open Then
                MyServer.SetServerType(OlapServerType.MONDRIAN)
                Me.RegisterServer(MyServer)
                Return True
            Else
                Return False
            End If
        Else
            ' Analysis Services path. The first attempt uses ConnectTo=9.0 with the 2005 server
            ' type; the type is set to 2000 only before the 8.0 fallback.
            MyServer.SetServerType(OlapServerType.MSOLAPServer_2000)
            'Initialize the connect string
            connectstring_local = ""
            'OLE.OleDB.v.4
            connectstring_local += "Provider=MSOLAP.3;"
            connectstring_local = connectstring_local & "Data Source=" & MyServer.NetworkName & ";"
            connectstring_local += "Persist Security Info=False;"
            connectstring_local = connectstring_local & "User ID=" & MyUserName & ";"
            connectstring_local = connectstring_local & "PWD=" & MyPassword & ";"
            connectstring_local += "ConnectTo=9.0;"
            connectstring_local += "MDX Compatibility=2;"
            connectstring_local += "Timeout=0;"
            connectstring_local += GetLocaleIdentifierFragment()
            'Make Connection
            MyServer.SetServerType(OlapServerType.MSOLAPServer_2005)
            Try
                MyServer.Connect(connectstring_local, cubeName, MyErrorInfo)
                ' The ConnectTo=8.0 retry runs only for a name without a backslash; a name such as
                ' "host\instance" gets the 9.0 attempt alone. Exceptions from either attempt are
                ' discarded, and IsConnected below decides the result.
                If Not MyServer.IsConnected() AndAlso (Not MyServer.NetworkName.Contains("\")) Then
                    'OLE.OleDB.v.1
                    connectstring_local = ""
                    connectstring_local += "Provider=MSOLAP.3;"
                    connectstring_local = connectstring_local & "Data Source=" & MyServer.NetworkName & ";"
                    connectstring_local += "Persist Security Info=False;"
                    connectstring_local = connectstring_local & "User ID=" & MyUserName & ";"
                    connectstring_local = connectstring_local & "PWD=" & MyPassword & ";"
                    connectstring_local += "ConnectTo=8.0;"
                    connectstring_local += "Timeout=0;"
                    MyServer.SetServerType(OlapServerType.MSOLAPServer_2000)
                    MyServer.Connect(connectstring_local, cubeName, MyErrorInfo)
                End If
            Catch ex As Exception
            End Try

        End If
        ' This block is shared by the Oracle, Essbase and Analysis Services branches.
        If MyServer.IsConnected = True Then

            ' Keeps exactly one trailing semicolon: "abc" and "abc;" both give "PWD=abc;".
            If Not MyPassword.EndsWith(";") Then
                MyServer.PassWordstring = "PWD=" & MyPassword & ";"
            Else
                MyServer.PassWordstring = "PWD=" & MyPassword
            End If

            'Register Server
            Me.RegisterServer(MyServer, MyErrorInfo)

            ConnectSuccess = True

            'Return Success
            Return True
        Else

            ' No message box is shown when the server recorded no LastError.
            If MyServer.LastError IsNot Nothing Then
                System.Windows.Forms.MessageBox.Show(MyServer.LastError.Description, MyServer.LastError.Source, System.Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                ConnectSuccess = False
            End If

        End If

    End Function

    ''' <summary>
    ''' Connects to Analysis Services with one connect string and no fallback, using Windows
    ''' authentication or, for HTTP addresses, the fragment from GetHttpCredentialsFragment. Unlike
    ''' the other overloads, it does not test MyServer for Nothing or call CheckConnectedServers, so
    ''' MyServer must be set.
    ''' </summary>
    Public Function ConnectToServer_90(ByRef MyServer As Server, ByVal cubeName As String, ByRef MyErrorInfo As VirtualErrorInfoBase, Optional ByVal MyProtocolFormat As ProtocolFormat = ProtocolFormat.None, Optional ByVal MyLocaleIdentifier As String = "-1") As Boolean

        'Initialize the connect string
        Dim connectstring_local As String = String.Empty
        'OLE.OleDB.v.4
        connectstring_local += "Provider=MSOLAP.3;"
        connectstring_local = connectstring_local & "Data Source=" & MyServer.NetworkName & ";"
        If MyServer.NetworkName.ToUpper().StartsWith("HTTP") Then
            connectstring_local += GetHttpCredentialsFragment(MyServer)
        Else
            connectstring_local += "Integrated Security=SSPI;"
        End If
        connectstring_local += "Persist Security Info=False;"
        connectstring_local += "ConnectTo=9.0;"
        connectstring_local += "MDX Compatibility=2;"
        ' ProtocolFormat.None, the default, matches no case, so the provider's own protocol choice
        ' applies.
        Select Case MyProtocolFormat
            Case ProtocolFormat.Binary
                connectstring_local += "Protocol Format=Binary;"
            Case ProtocolFormat.Default
                connectstring_local += "Protocol Format=Default;"
            Case ProtocolFormat.Xml
                connectstring_local += "Protocol Format=XML;"
        End Select
        ' An explicit locale such as "1031" becomes "LocaleIdentifier=1031;". Empty or "-1", the
        ' default, falls back to GetLocaleIdentifierFragment.
        If Not String.IsNullOrEmpty(MyLocaleIdentifier) AndAlso MyLocaleIdentifier <> "-1" Then
            connectstring_local += "LocaleIdentifier=" & MyLocaleIdentifier & ";"
        Else
            connectstring_local += GetLocaleIdentifierFragment()
        End If
        connectstring_local += "Timeout=0;"

        'Make Connection
        MyServer.SetServerType(OlapServerType.MSOLAPServer_2005)
        MyServer.Connect(connectstring_local, cubeName, MyErrorInfo)
        If MyServer.IsConnected() Then

            'Register Server
            Me.RegisterServer(MyServer, MyErrorInfo)

            'Return Success
            Return True

        Else

            If MyServer.LastError IsNot Nothing Then
                System.Windows.Forms.MessageBox.Show(MyServer.LastError.Description, MyServer.LastError.Source, System.Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            End If

        End If

        ' Nothing converts to False for a Boolean return, so a failed connect returns False.
        Return Nothing

    End Function

    ''' <summary>
    ''' Connects without explicit credentials. Essbase and Mondrian names are passed to Connect
    ''' verbatim. All other servers go through a chain of Analysis Services attempts. After that
    ''' comes a local cube-file fallback, and finally the "*" rule that reports success when no cube
    ''' is wanted. Each attempt runs only while IsConnected is still False.
    ''' </summary>
    Public Function ConnectToServer(ByRef MyServer As Server, ByVal cubeName As String, ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean


        'Initialize the connect string
        Dim connectstring_local As String = String.Empty
        Dim trytoconnect As Boolean

        If MyServer Is Nothing Then
            Return False
        End If

        ' TM1/Cognos servers are not handled by this overload and always get False.
        If MyServer.IsTM1Cognos Then
            Return False
        End If

        If MyServer.IsEssbase Then
            ' For Essbase, NetworkName itself is the whole connect string; registration happens
            ' before the attempt and again after it succeeds, as in the Mondrian branch.
            connectstring_local = MyServer.NetworkName
            Me.RegisterServer(MyServer)

            MyServer.Connect(connectstring_local, cubeName, MyErrorInfo)
            If (Not MyServer.ActiveConnection Is Nothing) AndAlso MyServer.ActiveConnection.State = ConnectionState.Open Then
                MyServer.SetServerType(OlapServerType.ESSBASE)
                Me.RegisterServer(MyServer)
                Return True
            Else
                Return False
            End If

        ElseIf MyServer.IsMondrian Then
            'Correct the Logic when testing for several Servers
            Try
                ' Mondrian returns from inside the Try on both outcomes; only an exception leaves
                ' the branch. The error is shown in a message box and execution continues into the
                ' Analysis Services attempts below.
                connectstring_local = MyServer.NetworkName
                Me.RegisterServer(MyServer)

                MyServer.Connect(connectstring_local, cubeName, MyErrorInfo)
                If (Not MyServer.ActiveConnection Is Nothing) AndAlso MyServer.ActiveConnection.State = ConnectionState.Open Then
                    MyServer.SetServerType(OlapServerType.MONDRIAN)
                    Me.RegisterServer(MyServer)
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                ' After this message the method goes on to CheckConnectedServers and the MSOLAP
                ' connect strings with the same server.
                System.Windows.Forms.MessageBox.Show("Mondrian error" & vbCrLf & ex.Message)
            End Try

        End If

        'Check for already connected servers
        CheckConnectedServers(MyServer)
        ' A server already connected elsewhere returns True here without being registered again.
        If MyServer.IsConnected Then Return True


        trytoconnect = True


        Try
            ' A backslash marks a "host\instance" name. The only difference from the other branch
            ' is that "MDX Compatibility=2;" is added to the 10.0 and first 9.0 attempts.
            If MyServer.NetworkName.Contains("\") Then

                If Not trytoconnect Then
                    'Initialize the connect string
                    connectstring_local = ""
                    'OLE.OleDB.v.2
                    connectstring_local += "Provider=MSOLAP.3;"
                    connectstring_local = connectstring_local & "Data Source=" & MyServer.NetworkName & ";"
                    If MyServer.NetworkName.Length >= 5 AndAlso _
                (MyServer.NetworkName.ToUpper().Substring(0, 4) = "HTTP" OrElse _
                 MyServer.NetworkName.ToUpper().Substring(0, 5) = "HTTPS") Then
                        connectstring_local += GetHttpCredentialsFragment(MyServer)
                    Else
                        connectstring_local += "Integrated Security=SSPI;"
                    End If
                    connectstring_local += "Persist Security Info=False;"
                    connectstring_local += "ConnectTo=9.0;"
                    connectstring_local += GetLocaleIdentifierFragment()
                    connectstring_local += "MDX Compatibility=2;"
                    connectstring_local += "Timeout=0;"
                    'Make Connection
                    MyServer.SetServerType(OlapServerType.MSOLAPServer_2005)
                    MyServer.Connect(connectstring_local, cubeName, MyErrorInfo)
                Else

                    ' First attempt: provider MSOLAP.4 with ConnectTo=10.0, with the server type
                    ' set to 2005 before connecting.
                    connectstring_local = ""
                    'OLE.OleDB.v.2
                    connectstring_local += "Provider=MSOLAP.4;"
                    connectstring_local = connectstring_local & "Data Source=" & MyServer.NetworkName & ";"
                    ' AndAlso makes the length test guard Substring(0, 5), so names shorter than
                    ' five characters, such as "srv", use SSPI instead of throwing. Any name
                    ' passing the HTTPS test also passes the HTTP test.
                    If MyServer.NetworkName.Length >= 5 AndAlso _
                            (MyServer.NetworkName.ToUpper().Substring(0, 4) = "HTTP" OrElse _
                             MyServer.NetworkName.ToUpper().Substring(0, 5) = "HTTPS") Then
                        connectstring_local += GetHttpCredentialsFragment(MyServer)
                    Else
                        connectstring_local += "Integrated Security=SSPI;"
                    End If
                    connectstring_local += "Persist Security Info=False;"
                    connectstring_local += "ConnectTo=10.0;"
                    connectstring_local += GetLocaleIdentifierFragment()
                    connectstring_local += "MDX Compatibility=2;"
                    connectstring_local += "Timeout=0;"
                    'Make Connection
                    MyServer.SetServerType(OlapServerType.MSOLAPServer_2005)
                    MyServer.Connect(connectstring_local, cubeName, MyErrorInfo)

                    If trytoconnect Then
                        ' Second attempt, only if the 10.0 attempt left the server unconnected:
                        ' MSOLAP.3 with ConnectTo=9.0.
                        If Not MyServer.IsConnected Then


                            'Initialize the connect string
                            connectstring_local = ""
                            'OLE.OleDB.v.2
                            connectstring_local += "Provider=MSOLAP.3;"
                            connectstring_local = connectstring_local & "Data Source=" & MyServer.NetworkName & ";"
                            If MyServer.NetworkName.Length >= 5 AndAlso _
                       (MyServer.NetworkName.ToUpper().Substring(0, 4) = "HTTP" OrElse _
                        MyServer.NetworkName.ToUpper().Substring(0, 5) = "HTTPS") Then
                                connectstring_local += GetHttpCredentialsFragment(MyServer)
                            Else
                                connectstring_local += "Integrated Security=SSPI;"
                            End If
                            connectstring_local += "Persist Security Info=False;"
                            connectstring_local += "ConnectTo=9.0;"
                            connectstring_local += GetLocaleIdentifierFragment()
                            connectstring_local += "Timeout=0;"
                            'Make Connection
                            MyServer.SetServerType(OlapServerType.MSOLAPServer_2005)
                            MyServer.Connect(connectstring_local, cubeName, MyErrorInfo)

                        End If
                        ' Last attempt for named instances: ConnectTo=8.0 with the server type
                        ' switched to 2000. Data Source comes after the security options here, and
                        ' key order does not change the result.
                        If Not MyServer.IsConnected Then

                            'Initialize the connect string
                            connectstring_local = ""
                            'OLE.OleDB.v.3
                            connectstring_local += "Provider=MSOLAP.3;"
                            If MyServer.NetworkName.Length >= 5 AndAlso _
                       (MyServer.NetworkName.ToUpper().Substring(0, 4) = "HTTP" OrElse _
                        MyServer.NetworkName.ToUpper().Substring(0, 5) = "HTTPS") Then
                                connectstring_local += GetHttpCredentialsFragment(MyServer)
                            Else
                                connectstring_local += "Integrated Security=SSPI;"
                            End If
                            connectstring_local += "Persist Security Info=False;"
                            connectstring_local = connectstring_local & "Data Source=" & MyServer.NetworkName & ";"
                            connectstring_local += "ConnectTo=8.0;"
                            connectstring_local += "Timeout=0;"
                            MyServer.SetServerType(OlapServerType.MSOLAPServer_2000)
                            MyServer.Connect(connectstring_local, cubeName, MyErrorInfo)
                        End If
                    End If
                End If
            Else

                If Not trytoconnect Then

                    connectstring_local = ""
                    'OLE.OleDB.v.2
                    connectstring_local += "Provider=MSOLAP.3;"
                    connectstring_local = connectstring_local & "Data Source=" & MyServer.NetworkName & ";"
                    If MyServer.NetworkName.Length >= 5 AndAlso _
                        (MyServer.NetworkName.ToUpper().Substring(0, 4) = "HTTP" OrElse _
                         MyServer.NetworkName.ToUpper().Substring(0, 5) = "HTTPS") Then
                        connectstring_local += GetHttpCredentialsFragment(MyServer)
                    Else
                        connectstring_local += "Integrated Security=SSPI;"
                    End If
                    connectstring_local += "Persist Security Info=False;"
                    connectstring_local += "ConnectTo=9.0;"
                    connectstring_local += GetLocaleIdentifierFragment()
                    connectstring_local += "Timeout=0;"
                    'Make Connection
                    MyServer.SetServerType(OlapServerType.MSOLAPServer_2005)
                    MyServer.Connect(connectstring_local, cubeName, MyErrorInfo)
                Else

                    ' First attempt for names without a backslash: MSOLAP.4 with ConnectTo=10.0,
                    ' without the MDX Compatibility key.
                    connectstring_local = ""
                    'OLE.OleDB.v.2
                    connectstring_local += "Provider=MSOLAP.4;"
                    connectstring_local = connectstring_local & "Data Source=" & MyServer.NetworkName & ";"
                    If MyServer.NetworkName.Length >= 5 AndAlso _
                            (MyServer.NetworkName.ToUpper().Substring(0, 4) = "HTTP" OrElse _
                             MyServer.NetworkName.ToUpper().Substring(0, 5) = "HTTPS") Then
                        connectstring_local += GetHttpCredentialsFragment(MyServer)
                    Else
                        connectstring_local += "Integrated Security=SSPI;"
                    End If
                    connectstring_local += "Persist Security Info=False;"
                    connectstring_local += "ConnectTo=10.0;"
                    connectstring_local += GetLocaleIdentifierFragment()
                    connectstring_local += "Timeout=0;"
                    'Make Connection
                    MyServer.SetServerType(OlapServerType.MSOLAPServer_2005)
                    MyServer.Connect(connectstring_local, cubeName, MyErrorInfo)
                End If
                If trytoconnect Then
                    ' Falls back to MSOLAP.3 with ConnectTo=9.0 only when the 10.0 attempt did not
                    ' connect.
                    If Not MyServer.IsConnected Then


                        'Initialize the connect string
                        connectstring_local = ""
                        'OLE.OleDB.v.2
                        connectstring_local += "Provider=MSOLAP.3;"
                        connectstring_local = connectstring_local & "Data Source=" & MyServer.NetworkName & ";"
                        If MyServer.NetworkName.Length >= 5 AndAlso _
                            (MyServer.NetworkName.ToUpper().Substring(0, 4) = "HTTP" OrElse _
                             MyServer.NetworkName.ToUpper().Substring(0, 5) = "HTTPS") Then
                            connectstring_local += GetHttpCredentialsFragment(MyServer)
                        Else
                            connectstring_local += "Integrated Security=SSPI;"
                        End If
                        connectstring_local += "Persist Security Info=False;"
                        connectstring_local += "ConnectTo=9.0;"
                        connectstring_local += GetLocaleIdentifierFragment()
                        connectstring_local += "Timeout=0;"
                        'Make Connection
                        MyServer.SetServerType(OlapServerType.MSOLAPServer_2005)
                        MyServer.Connect(connectstring_local, cubeName, MyErrorInfo)

                    End If
                End If
                ' The 8.0 attempt with the 2000 server type sits outside the block above, and runs
                ' whenever the server is still unconnected.
                If Not MyServer.IsConnected Then

                    'Initialize the connect string
                    connectstring_local = ""
                    'OLE.OleDB.v.3
                    connectstring_local += "Provider=MSOLAP.3;"
                    If MyServer.NetworkName.Length >= 5 AndAlso _
                (MyServer.NetworkName.ToUpper().Substring(0, 4) = "HTTP" OrElse _
                     MyServer.NetworkName.ToUpper().Substring(0, 5) = "HTTPS") Then
                        connectstring_local += GetHttpCredentialsFragment(MyServer)
                    Else
                        connectstring_local += "Integrated Security=SSPI;"
                    End If
                    connectstring_local += "Persist Security Info=False;"
                    connectstring_local = connectstring_local & "Data Source=" & MyServer.NetworkName & ";"
                    connectstring_local += "ConnectTo=8.0;"
                    connectstring_local += "Timeout=0;"
                    MyServer.SetServerType(OlapServerType.MSOLAPServer_2000)
                    MyServer.Connect(connectstring_local, cubeName, MyErrorInfo)
                End If
            End If
        Catch exc As Exception
            ' An exception from any attempt replaces the caller's error info with a warning, code
            ' 3. The remaining attempts in the chain are skipped, and the method then tries the
            ' file fallback below.
            MyErrorInfo = New ApplicationError(ErrorTypeEnum.Warning, 3, exc, "CubePlayer - Client")
        End Try

        If MyServer.IsConnected = True Then

            'Register Server
            Me.RegisterServer(MyServer, MyErrorInfo)

            'Return Success
            Return True
        Else
            ' Fallback for a NetworkName that names an existing file, such as a local cube file.
            ' It tries ConnectTo=8.0 first and then 9.0, the reverse of the network order.
            ' Exceptions here are discarded.
            Try


                'OLE.OleDB.v.5
                If System.IO.File.Exists(MyServer.NetworkName) Then


                    'Initialize the connect string
                    connectstring_local = ""
                    'OLE.OleDB.v.2
                    connectstring_local += "Provider=MSOLAP.3;"
                    If MyServer.NetworkName.Length >= 5 AndAlso _
                (MyServer.NetworkName.ToUpper().Substring(0, 4) = "HTTP" OrElse _
                 MyServer.NetworkName.ToUpper().Substring(0, 5) = "HTTPS") Then
                        connectstring_local += GetHttpCredentialsFragment(MyServer)
                    Else
                        connectstring_local += "Integrated Security=SSPI;"
                    End If
                    connectstring_local += "Persist Security Info=False;"
                    connectstring_local = connectstring_local & "Data Source=" & MyServer.NetworkName & ";"
                    connectstring_local += "ConnectTo=8.0;"
                    connectstring_local += "Timeout=0;"
                    MyServer.SetServerType(OlapServerType.MSOLAPServer_2000)
                    MyServer.Connect(connectstring_local, cubeName, MyErrorInfo)

                    ' The 9.0 retry for the file case is the only one here that adds the locale
                    ' fragment.
                    If Not MyServer.IsConnected Then

                        connectstring_local = ""
                        'OLE.OleDB.v.4
                        connectstring_local += "Provider=MSOLAP.3;"
                        connectstring_local = connectstring_local & "Data Source=" & MyServer.NetworkName & ";"
                        If MyServer.NetworkName.Length >= 5 AndAlso _
                            (MyServer.NetworkName.ToUpper().Substring(0, 4) = "HTTP" OrElse _
                             MyServer.NetworkName.ToUpper().Substring(0, 5) = "HTTPS") Then
                            connectstring_local += GetHttpCredentialsFragment(MyServer)
                        Else
                            connectstring_local += "Integrated Security=SSPI;"
                        End If
                        connectstring_local += "Persist Security Info=False;"
                        connectstring_local += "ConnectTo=9.0;"
                        connectstring_local += GetLocaleIdentifierFragment()
                        connectstring_local += "Timeout=0;"
                        'Make Connection
                        MyServer.SetServerType(OlapServerType.MSOLAPServer_2005)
                        MyServer.Connect(connectstring_local, cubeName, MyErrorInfo)
                    End If
                    ' A connected file source is registered and returns True; otherwise control
                    ' falls through to the "*" test.
                    If MyServer.IsConnected Then


                        'Register Server
                        Me.RegisterServer(MyServer, MyErrorInfo)

                        'Return Success
                        Return True
                    End If
                End If
            Catch exc As Exception
            End Try

            ' Returns True even though IsConnected is False, and the server is not registered, so
            ' callers passing "*" must check IsConnected themselves.
            If cubeName = "*" Then
                'We just want to connect to the server, 
                'No connection to the database or cube is needed
                Return True
            Else
                ' The message adds the server name to the provider error text; no message appears
                ' when LastError is Nothing, but False is still returned.
                If Not MyServer.LastError Is Nothing Then
                    System.Windows.Forms.MessageBox.Show(MyServer.LastError.Description & _
                         vbCrLf & vbCrLf & "Server: " & MyServer.NetworkName, _
                         MyServer.LastError.Source, System.Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                End If

                Return False
            End If
        End If


    End Function

    Public Function DisconnectServer(ByRef MyServer As Server, ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean

    End Function

#End Region

#Region "Register/UnRegister Servers"

    ''' <summary>
    ''' Returns False when a matching registered server is found, and True after adding MyServer.
    ''' Any exception, including a failing Add, is caught and also yields False; MyErrorInfo is
    ''' never set.
    ''' </summary>
    Public Function RegisterServer(ByRef MyServer As Server, Optional ByRef MyErrorInfo As VirtualErrorInfoBase = Nothing) As Boolean

        '***************************************************************************************
        'Procedure    : RegisterServer
        'Description  : Adds a new server to the servers list
        'Parameters   : MyErrorInfo - structure containing relevant info on the error
        'Returns      : Boolean
        '***************************************************************************************

        Try
            Dim MySrv As Server
            Dim Key As String

            'Check for duplicate servers within the registered servers collection
            If (Not mvarServers Is Nothing) AndAlso (mvarServers.Count > 0) Then

                ' The match rule is chosen by the kind of the stored server, not of the new one,
                ' and only entries whose ServerOrigin is RegisteredServers can block the add.
                For Each MySrv In mvarServers

                    ' Oracle, Mondrian and Essbase entries match on Sname ignoring case, so
                    ' "Sales" and "SALES" count as the same server.
                    If MySrv.IsOracle() Or MySrv.IsMondrian() Or MySrv.IsEssbase() Then

                        Key = MySrv.NetworkName & ";" & MySrv.UserIDstring

                        If MySrv.Sname.ToUpper.Equals(MyServer.Sname.ToUpper) AndAlso _
                            MySrv.ServerOrigin = OlapOriginTypeEnum.RegisteredServers Then

                            Return False
                        End If

                    Else
                        ' Other servers match on NetworkName with a case-sensitive comparison, so
                        ' "srv1" and "SRV1" are both kept.
                        If MySrv.NetworkName.Equals(MyServer.NetworkName) AndAlso _
                            MySrv.ServerOrigin = OlapOriginTypeEnum.RegisteredServers Then

                            Return False
                        End If

                    End If
                Next

            End If

            'if no match found add the server to the mvarServers collection
            mvarServers.Add(MyServer)

            ' Also reached when mvarServers was empty, since the duplicate scan is then skipped.
            Return True

        Catch ex As Exception

            ' The caller learns only that nothing was added; the exception detail is dropped.
            Return False

        End Try

    End Function

    Public Function UnRegisterServer(ByRef MyServer As Server, ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean

    End Function

#End Region

End Class
