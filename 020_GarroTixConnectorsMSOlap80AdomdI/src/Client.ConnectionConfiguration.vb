' Keeps the per-user registry of OLAP connections for Client in an XML file and turns it into
' Connection and Server objects. ReadConnectionConfiguration finds or seeds the file, and
' ReadConnectionXML parses it and leaves the current user's User element in
' mvarConnectionUserNode. The Connections property builds its cached list from that node's
' RegisteredConnection children, and Servers derives one Server per cached connection, so Servers
' stays empty until Connections has been filled. CheckConnectedServers swaps a caller's Server for
' a matching cached instance, and ReturnConnectionParameter reads single key=value settings from a
' server string.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Orion.Utilities
Imports OlapOriginTypeEnum = GarroTix.Orion.DiscoverService.Proxy.OlapOriginTypeEnum
Imports GarroTix.Orion.XmlaWrapper
Imports System.IO
Imports System.Xml
Imports GarroTix.Common.Files
Imports GarroTix.Orion.Core


Partial Public Class Client


    ''' <summary>
    ''' Returns the trimmed value of one key from a semicolon-separated server string, matching the
    ''' key without regard to case, or "" when no item matches. Example: srv
    ''' "MONDRIAN;Catalog=Sales" with Parameter "catalog" becomes "Catalog=Sales" after the prefix
    ''' is dropped, splits into "Catalog" and "Sales", and returns "Sales".
    ''' </summary>
    Private Function ReturnConnectionParameter(ByVal srv As String, ByVal Parameter As String) As String
        Dim Params() As String = Nothing
        Dim ParameterValue As String = ""

        Dim server As String = srv

        ' Each prefix check drops the prefix plus one following separator character: "ORACLE" is
        ' six characters and Substring(7) removes seven, and the same holds for the 8, 9 and 10
        ' used below.
        If srv.StartsWith("ORACLE") Then
            server = server.Substring(7)
        End If
        ' All four passes scan the whole string and each one overwrites ParameterValue on a match. The
        ' prefixes differ, so at most one pass strips anything, and the value from the last
        ' matching pass is returned.
        Params = Split(server, ";")
        If Params.Length > 0 Then
            For Each selParamter As String In Params
                ' Only items that split into exactly two parts are considered, so "Pwd=a=b" (three
                ' parts) and a bare word without "=" (one part) are ignored.
                Dim ParameterItems() As String = Split(selParamter.Trim, "=")
                If ParameterItems.Length = 2 Then
                    If ParameterItems(0).ToUpper = Parameter.ToUpper Then
                        ParameterValue = ParameterItems(1).Trim
                        ' Within one pass the first matching item wins, so a later duplicate of
                        ' the same key in the string is not read by that pass.
                        Exit For
                    End If
                End If
            Next

        End If

        If srv.StartsWith("ESSBASE") Then
            server = server.Substring(8)
        End If
        Params = Split(server, ";")
        If Params.Length > 0 Then
            For Each selParamter As String In Params
                Dim ParameterItems() As String = Split(selParamter.Trim, "=")
                If ParameterItems.Length = 2 Then
                    If ParameterItems(0).ToUpper = Parameter.ToUpper Then
                        ParameterValue = ParameterItems(1).Trim
                        Exit For
                    End If
                End If
            Next
        End If

        If srv.StartsWith("MONDRIAN") Then
            server = server.Substring(9)
        End If
        Params = Split(server, ";")
        If Params.Length > 0 Then
            For Each selParamter As String In Params
                Dim ParameterItems() As String = Split(selParamter.Trim, "=")
                If ParameterItems.Length = 2 Then
                    If ParameterItems(0).ToUpper = Parameter.ToUpper Then
                        ParameterValue = ParameterItems(1).Trim
                        Exit For
                    End If
                End If
            Next

        End If

        If srv.StartsWith("TM1COGNOS") Then
            server = server.Substring(10)
        End If
        Params = Split(server, ";")
        If Params.Length > 0 Then
            For Each selParamter As String In Params
                Dim ParameterItems() As String = Split(selParamter.Trim, "=")
                If ParameterItems.Length = 2 Then
                    If ParameterItems(0).ToUpper = Parameter.ToUpper Then
                        ParameterValue = ParameterItems(1).Trim
                        Exit For
                    End If
                End If
            Next

        End If

        Return ParameterValue
    End Function

    ''' <summary>
    ''' Created on first access and the same instance is returned afterwards.
    ''' </summary>
    Friend ReadOnly Property RegisteredClient() As RegisteredClient
        Get
            If mvarRegisteredClient Is Nothing Then
                mvarRegisteredClient = New RegisteredClient
            End If

            Return mvarRegisteredClient
        End Get
    End Property

    ''' <summary>
    ''' The list is rebuilt only while the cache is empty. Each such call replaces mvarConnections
    ''' with a new Connections and rereads the user node, so a user with no valid entries is
    ''' reparsed on every access. Each early Return hands back that new, still empty list.
    ''' </summary>
    Public ReadOnly Property Connections() As Connections
        Get
            Dim SetupNow As DateTime = DateTime.Now
            If mvarConnections.Count = 0 Then

                mvarConnections = New Connections(Me)
                'READ XML 
                If mvarConnectionUserNode Is Nothing Then Return mvarConnections
                If mvarConnectionUserNode.ChildNodes Is Nothing Then Return mvarConnections
                If mvarConnectionUserNode.ChildNodes.Count <= 0 Then Return mvarConnections

                ' The first child of the user node is taken as the RegisteredConnections
                ' container, which is where CreateConnectionConfiguration and ReadConnectionXML
                ' put it.
                mvarConnectionsNode = mvarConnectionUserNode.ChildNodes.Item(0)
                If mvarConnectionsNode.ChildNodes Is Nothing Then Return mvarConnections
                If mvarConnectionsNode.ChildNodes.Count <= 0 Then Return mvarConnections


                For Each p As Xml.XmlNode In mvarConnectionsNode.ChildNodes
                    If p.Name = "RegisteredConnection" Then
                        If p.ChildNodes.Count > 0 Then
                            Dim DisplayName As String = ""
                            Dim DomainName As String = ""
                            Dim ServerName As String = ""
                            Dim InstanceName As String = ""
                            Dim DatabaseName As String = ""
                            Dim CubeName As String = ""
                            Dim UserName As String = ""
                            Dim Password As String = ""
                            Dim DataSourceInfo As String = ""
                            Dim RegistrationDate As DateTime = Nothing
                            ' Element names are matched case-sensitively, including the lower-case
                            ' "datasourceinfo". Unknown elements are ignored, and an element with
                            ' no text child leaves its variable at "".
                            For Each xNode As Xml.XmlNode In p.ChildNodes
                                Select Case (xNode.Name)
                                    Case "DisplayName"
                                        If Not xNode.ChildNodes.Item(0) Is Nothing Then DisplayName = xNode.ChildNodes.Item(0).Value
                                    Case "DomainName"
                                        If Not xNode.ChildNodes.Item(0) Is Nothing Then DomainName = xNode.ChildNodes.Item(0).Value
                                    Case "ServerName"
                                        If Not xNode.ChildNodes.Item(0) Is Nothing Then ServerName = xNode.ChildNodes.Item(0).Value
                                    Case "InstanceName"
                                        If Not xNode.ChildNodes.Item(0) Is Nothing Then InstanceName = xNode.ChildNodes.Item(0).Value
                                    Case "DatabaseName"
                                        If Not xNode.ChildNodes.Item(0) Is Nothing Then DatabaseName = xNode.ChildNodes.Item(0).Value
                                    Case "datasourceinfo"
                                        If Not xNode.ChildNodes.Item(0) Is Nothing Then DataSourceInfo = xNode.ChildNodes.Item(0).Value
                                    Case "CubeName"
                                        If Not xNode.ChildNodes.Item(0) Is Nothing Then CubeName = xNode.ChildNodes.Item(0).Value
                                    Case "UserName"
                                        If Not xNode.ChildNodes.Item(0) Is Nothing Then UserName = xNode.ChildNodes.Item(0).Value
                                    Case "Password"
                                        ' RegisterConnection stores it protected for the current
                                        ' user; a password saved before in clear text, or one
                                        ' that does not unprotect, is taken as it stands.
                                        If Not xNode.ChildNodes.Item(0) Is Nothing Then
                                            Password = xNode.ChildNodes.Item(0).Value
                                            Try
                                                Password = System.Text.Encoding.UTF8.GetString(System.Security.Cryptography.ProtectedData.Unprotect(Convert.FromBase64String(Password), Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser))
                                            Catch ex As FormatException
                                            Catch ex As System.Security.Cryptography.CryptographicException
                                            End Try
                                        End If
                                    Case "RegistrationDate"
                                        ' The stored date is parsed in XML dateTime format and
                                        ' converted to local time.
                                        If Not xNode.ChildNodes.Item(0) Is Nothing Then RegistrationDate = XmlConvert.ToDateTime(xNode.ChildNodes.Item(0).Value, XmlDateTimeSerializationMode.Local)
                                End Select
                            Next
                            ' An entry is kept only when display, server, database and cube names
                            ' are all non-empty and the display name passes CheckItemName. Domain,
                            ' instance, user, password and data-source info may be empty.
                            If Not (DisplayName = "" OrElse ServerName = "" OrElse DatabaseName = "" OrElse CubeName = "" OrElse Not CheckItemName(DisplayName)) Then
                                Dim NewConnection As Connection = New Connection(Me, DisplayName, DomainName, ServerName, InstanceName, DatabaseName, CubeName, RegistrationDate, UserName, Password, DataSourceInfo)
                                If Not (NewConnection Is Nothing) Then mvarConnections.Add(NewConnection)
                            End If
                        End If
                    End If
                Next
            End If
            Return mvarConnections
        End Get
    End Property


    ''' <summary>
    ''' Derives servers from whatever mvarConnections holds at the time and never calls Connections
    ''' itself. The list is built only while mvarServers is empty, so once filled it is returned
    ''' unchanged. Each Server uses ServerName as both its display and network name, the current
    ''' time as registration date and the RegisteredServers origin.
    ''' </summary>
    Public ReadOnly Property Servers() As Servers
        Get
            If mvarServers Is Nothing Then
                mvarServers = New Servers(Me)
            End If
            If mvarConnections Is Nothing Then
                Return mvarServers
            Else
                If mvarConnections.Count <= 0 Then
                    Return mvarServers
                Else
                    Try
                        If mvarServers.Count = 0 Then
                            For Each p As Connection In mvarConnections
                                ' Connections whose ServerName is Nothing or "" produce no Server.
                                If Not p.ServerName Is Nothing Then
                                    If Not p.ServerName = "" Then
                                        Dim xServer As Server = New Server(Me, p.ServerName, p.DomainName, p.ServerName, p.InstanceName, Now, "0", OlapOriginTypeEnum.RegisteredServers, p.UserName, p.DatabaseName, p.CubeName, p.DataSourceInfo)
                                        mvarServers.Add(xServer)
                                    End If
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        ' Any exception discards a partly filled list and leaves an empty one, so
                        ' the next access tries the build again.
                        mvarServers = New Servers(Me)
                    End Try

                    Return mvarServers
                End If
            End If

        End Get
    End Property

    ''' <summary>
    ''' Reads RegisteredServer elements from the first child of mvarServerUserNode instead of
    ''' deriving servers from connections. It shares the mvarServers cache with Servers, so
    ''' whichever property fills it first decides what the other one returns.
    ''' </summary>
    Public ReadOnly Property Servers1() As Servers
        Get
            Dim conn As String = ""
            If mvarServers.Count = 0 Then
                mvarServers = New Servers(Me)
                'READ XML 
                If mvarServerUserNode Is Nothing Then Return mvarServers
                If mvarServerUserNode.ChildNodes Is Nothing Then Return mvarServers
                If mvarServerUserNode.ChildNodes.Count <= 0 Then Return mvarServers

                mvarServerServersNode = mvarServerUserNode.ChildNodes.Item(0)
                If mvarServerServersNode.ChildNodes Is Nothing Then Return mvarServers
                If mvarServerServersNode.ChildNodes.Count <= 0 Then Return mvarServers


                For Each p As Xml.XmlNode In mvarServerServersNode.ChildNodes
                    If p.Name = "RegisteredServer" Then
                        If p.ChildNodes.Count > 0 Then
                            Dim DisplayName As String = ""
                            Dim DomainName As String = ""
                            Dim ServerName As String = ""
                            Dim InstanceName As String = ""
                            ' Reset for each element so that one server's data-source info does
                            ' not carry over to the next.
                            conn = ""
                            Dim RegistrationDate As DateTime = Nothing

                            For Each xNode As Xml.XmlNode In p.ChildNodes
                                Select Case (xNode.Name)
                                    Case "DisplayName"
                                        If Not xNode.ChildNodes.Item(0) Is Nothing Then DisplayName = xNode.ChildNodes.Item(0).Value
                                    Case "DomainName"
                                        If Not xNode.ChildNodes.Item(0) Is Nothing Then DomainName = xNode.ChildNodes.Item(0).Value
                                    Case "ServerName"
                                        If Not xNode.ChildNodes.Item(0) Is Nothing Then ServerName = xNode.ChildNodes.Item(0).Value
                                    Case "datasourceinfo"
                                        If Not xNode.ChildNodes.Item(0) Is Nothing Then conn = xNode.ChildNodes.Item(0).Value
                                    Case "InstanceName"
                                        If Not xNode.ChildNodes.Item(0) Is Nothing Then InstanceName = xNode.ChildNodes.Item(0).Value
                                    Case "RegistrationDate"
                                        If Not xNode.ChildNodes.Item(0) Is Nothing Then RegistrationDate = XmlConvert.ToDateTime(xNode.ChildNodes.Item(0).Value, XmlDateTimeSerializationMode.Local)

                                End Select
                            Next
                            ' Only ServerName is required. User, database and cube are passed as
                            ' "", and the datasourceinfo text goes in as the last argument.
                            If Not ServerName = "" Then
                                Dim NewServer As Server = New Server(Me, DisplayName, DomainName, ServerName, InstanceName, Now, "0", OlapOriginTypeEnum.RegisteredServers, "", "", "", conn)
                                If Not NewServer Is Nothing Then mvarServers.Add(NewServer)
                            End If

                        End If
                    End If
                Next
            End If
            Return mvarServers
        End Get
    End Property

    ''' <summary>
    ''' Finds the server by network name through Server and returns its databases, or Nothing when
    ''' the lookup returns Nothing.
    ''' </summary>
    Public ReadOnly Property Databases(ByVal MyNetworkName As String) As Databases
        Get
            Dim myserver As Server = Me.Server(MyNetworkName)
            If Not myserver Is Nothing Then
                Return myserver.Databases
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Because MyServer is ByRef, a match replaces the caller's reference with the cached instance,
    ''' and no match leaves it as passed. Oracle, Essbase and Mondrian servers are matched on
    ''' network name, database and cube together. Any other server is matched on Sname alone,
    ''' ignoring case.
    ''' </summary>
    Private Sub CheckConnectedServers(ByRef MyServer As Server)
        If MyServer.IsOracle Then
            CheckConnectedServers_Oracle(MyServer)
        ElseIf MyServer.IsEssbase Then
            CheckConnectedServers_Essbase(MyServer)
        ElseIf MyServer.IsMondrian Then
            CheckConnectedServers_Mondrian(MyServer)
        Else
            If mvarServers Is Nothing Then Exit Sub
            If mvarServers.Count <= 0 Then Exit Sub
            ' The first cached server with the same Sname wins.
            For i As Integer = 0 To mvarServers.Count - 1
                If mvarServers(i).Sname.ToUpper.Equals(MyServer.Sname.ToUpper) Then
                    MyServer = mvarServers(i)
                    Exit Sub
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The network name is compared ignoring case, while database and cube must be equal by the =
    ''' operator. All three must agree, and the first such cached server replaces MyServer.
    ''' </summary>
    Private Sub CheckConnectedServers_Oracle(ByRef MyServer As Server)
        If mvarServers Is Nothing Then
            Exit Sub
        End If

        If mvarServers.Count <= 0 Then
            Exit Sub
        End If

        For i As Integer = 0 To mvarServers.Count - 1
            If mvarServers(i).NetworkName.ToUpper.Equals(MyServer.NetworkName.ToUpper) Then
                If mvarServers(i).DataBaseToConnect = MyServer.DataBaseToConnect Then
                    If mvarServers(i).CubeToConnect = MyServer.CubeToConnect Then
                        MyServer = mvarServers(i)
                        Exit Sub
                    End If
                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' Uses the same three-part match as the Oracle case: network name ignoring case, then database
    ''' and cube.
    ''' </summary>
    Private Sub CheckConnectedServers_Mondrian(ByRef MyServer As Server)
        If mvarServers Is Nothing Then
            Exit Sub
        End If

        If mvarServers.Count <= 0 Then
            Exit Sub
        End If

        For i As Integer = 0 To mvarServers.Count - 1
            If mvarServers(i).NetworkName.ToUpper.Equals(MyServer.NetworkName.ToUpper) Then
                If mvarServers(i).DataBaseToConnect = MyServer.DataBaseToConnect Then
                    If mvarServers(i).CubeToConnect = MyServer.CubeToConnect Then
                        MyServer = mvarServers(i)
                        Exit Sub
                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Uses the same three-part match as the Oracle case, so two Essbase entries on one host differ
    ''' by database or cube.
    ''' </summary>
    Private Sub CheckConnectedServers_Essbase(ByRef MyServer As Server)
        If mvarServers Is Nothing Then
            Exit Sub
        End If

        If mvarServers.Count <= 0 Then
            Exit Sub
        End If

        For i As Integer = 0 To mvarServers.Count - 1
            If mvarServers(i).NetworkName.ToUpper.Equals(MyServer.NetworkName.ToUpper) Then
                If mvarServers(i).DataBaseToConnect = MyServer.DataBaseToConnect Then
                    If mvarServers(i).CubeToConnect = MyServer.CubeToConnect Then
                        MyServer = mvarServers(i)
                        Exit Sub
                    End If
                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' Returns the file text read through EncodingUtility. On any exception it returns Nothing and
    ''' sets ErrorInfo to a fatal configuration error. On success ErrorInfo is left untouched, so
    ''' callers pass Nothing in and test it afterwards.
    ''' </summary>
    Private Function ReadFile(ByVal Filename As String, ByRef ErrorInfo As VirtualErrorInfoBase) As String
        Dim XmlData As String = Nothing
        Try
            XmlData = EncodingUtility.ReadFile(Filename)
        Catch ex As Exception
            ErrorInfo = New ApplicationError(ErrorTypeEnum.ConfigurationError, ErrorSeverityEnum.Fatal, ex, "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution")
        End Try

        Return XmlData
    End Function

    ''' <summary>
    ''' After trimming, rejects any name containing one of \ / : * ? " &lt; &gt; |, the characters
    ''' Windows forbids in file names. Example: "Sales/2024" gives False and "Sales 2024" gives
    ''' True.
    ''' </summary>
    Private Function CheckItemName(ByVal MyItemName As String) As Boolean

        Dim check As String = MyItemName.Trim

        Dim forbiddenChars() As Char = {"\"c, "/"c, ":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c}
        If check.IndexOfAny(forbiddenChars) = -1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Writes a skeleton Root/Users/User/RegisteredConnections document for the current user to
    ''' mvarConnectionFileName, then reads the file back through ReadConnectionXML so
    ''' mvarConnectionUserNode points at the new user node. mvarConnectionFileName must already be
    ''' set. Errors are traced, not thrown.
    ''' </summary>
    Private Sub CreateConnectionConfiguration()
        Try
            Dim xCloseNode As XmlElement
            Dim xUserNode As XmlElement
            Dim xUsersNode As XmlElement
            Dim xRootNode As XmlElement


            Dim xValue As String
            Dim xdec As XmlDeclaration
            Dim xdoc As New Garrotix.Orion.Core.CubePlayerXmlDocument

            xdec = xdoc.CreateXmlDeclaration("1.0", "UTF-16", "")
            xRootNode = xdoc.CreateElement("Root")
            xdoc.AppendChild(xRootNode)
            ' The declaration is inserted ahead of the root because an XML declaration must come
            ' first in the document.
            xdoc.InsertBefore(xdec, xRootNode)
            'Users node            
            xUsersNode = xdoc.CreateElement("Users")
            xRootNode.AppendChild(xUsersNode)
            ' user node
            xUserNode = xdoc.CreateElement("User")
            ' Name and account are stored upper-cased, which is the form ReadConnectionXML also
            ' writes and compares against without regard to case.
            xUserNode.SetAttribute("name", mvarUserName.ToUpper)
            xUserNode.SetAttribute("account", mvarAccountName.ToUpper)
            xUsersNode.AppendChild(xUserNode)
            'RegisteredConnections node            
            xCloseNode = xdoc.CreateElement("RegisteredConnections")
            xUserNode.AppendChild(xCloseNode)

            ' Passing False overwrites any existing file instead of appending to it. The Finally
            ' block closes the writer even when Save throws.
            Dim xSW As StreamWriter = New StreamWriter(mvarConnectionFileName, False, EncodingUtility.GetDefaultCubePlayerEncoding)
            Try
                xdoc.Save(xSW)
            Finally
                If Not xSW Is Nothing Then

                    xSW.Close()
                End If
            End Try
            Dim ReadErrorInfo As VirtualErrorInfoBase = Nothing
            ' The skeleton is parsed from the file just written, so the file on disk and
            ' mvarConnectionDocument start out the same.
            xValue = ReadFile(mvarConnectionFileName, ReadErrorInfo)
            ReadConnectionXML(xValue)
        Catch ex As Exception
            System.Diagnostics.Trace.TraceError(ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Tries three sources in order: the existing per-user file, then a
    ''' RegisteredConnections.spm-cfg beside the assembly copied in as a seed, then a new empty
    ''' skeleton. A read error or empty text skips parsing and leaves mvarConnectionUserNode unset,
    ''' so Connections returns an empty list.
    ''' </summary>
    Private Sub ReadConnectionConfiguration()
        Try
            ' The per-user file lives under the Documents folder in
            ' "GarroTix.CubePlayer.Client". The folder is created first so later writes have a
            ' directory.
            Dim FileName As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            FileName = FileName & "\GarroTix.CubePlayer.Client"
            Dim myDir As DirectoryInfo = New DirectoryInfo(FileName)
            If Not myDir.Exists Then
                myDir.Create()
            End If
            FileName = FileName & "\"
            FileName = FileName & "RegisteredConnections.spm-cfg"
            mvarConnectionFileName = FileName
            If File.Exists(mvarConnectionFileName) Then
                Dim xConnectionErrorInfo As VirtualErrorInfoBase = Nothing

                Dim xXmlData As String = ReadFile(mvarConnectionFileName, xConnectionErrorInfo)
                ' Parses only when ReadFile reported no error and returned non-empty text.
                If Not (xConnectionErrorInfo IsNot Nothing OrElse xXmlData = "") Then
                    ReadConnectionXML(xXmlData)
                End If
            Else
                FileName = System.Reflection.Assembly.GetExecutingAssembly.CodeBase
                Dim slashPosition As Integer = FileName.LastIndexOf("///")
                If slashPosition > 0 Then
                    FileName = FileName.Substring(slashPosition + 3)
                Else
                    slashPosition = FileName.LastIndexOf("//")
                    If slashPosition > 0 Then
                        FileName = FileName.Substring(slashPosition + 2)
                    End If
                End If
                FileName = IO.Path.GetDirectoryName(FileName) & "\RegisteredConnections.spm-cfg"
                If File.Exists(FileName) Then
                    ' File.Copy does not overwrite, and the target was just found missing above.
                    File.Copy(FileName, mvarConnectionFileName)

                    Dim xConnectionErrorInfo As VirtualErrorInfoBase = Nothing

                    Dim xXmlData As String = ReadFile(mvarConnectionFileName, xConnectionErrorInfo)
                    If Not (xConnectionErrorInfo IsNot Nothing OrElse xXmlData = "") Then
                        ReadConnectionXML(xXmlData)
                    End If
                Else
                    ' Neither a per-user file nor a seed exists, so an empty configuration is
                    ' created and parsed.
                    CreateConnectionConfiguration()
                End If

            End If
        Catch ex As Exception
            System.Diagnostics.Trace.TraceError(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Loads the text into a new mvarConnectionDocument, takes the first Root element and its first
    ''' child as the Users container, and looks for the current user's User element. If none exists,
    ''' one is added with an empty RegisteredConnections child. The document is then saved back to
    ''' mvarConnectionFileName. Any early Exit skips that save and leaves mvarConnectionUserNode as
    ''' it was.
    ''' </summary>
    Private Sub ReadConnectionXML(ByVal XMLData As String)
        Try

            mvarConnectionDocument = New Garrotix.Orion.Core.CubePlayerXmlDocument

            mvarConnectionDocument.LoadXml(XMLData)
            Dim xRootNode As Xml.XmlNode, xNode As Xml.XmlNode
            Dim xNodeList As Xml.XmlNodeList = mvarConnectionDocument.GetElementsByTagName("Root")
            If xNodeList.Count <= 0 Then Exit Sub

            xRootNode = xNodeList.Item(0)

            ' Make sure the correct root node was retrieved.
            If xRootNode.Name <> "Root" Then Exit Sub
            If xRootNode.ChildNodes Is Nothing Then Exit Sub
            If xRootNode.ChildNodes.Count <= 0 Then Exit Sub
            xNode = xRootNode.ChildNodes.Item(0)
            If xNode.ChildNodes Is Nothing Then Exit Sub
            If xNode.ChildNodes.Count <= 0 Then Exit Sub
            For Each p As Xml.XmlNode In xNode.ChildNodes
                ' Attribute order matters: name must be first and account second. Both values are
                ' compared with the current user and account without regard to case.
                If p.Name = "User" AndAlso p.Attributes.Count > 1 Then
                    If p.Attributes(0).Name = "name" AndAlso p.Attributes(1).Name = "account" Then
                        If p.Attributes(0).Value.ToUpper.Equals(mvarUserName.ToUpper) AndAlso p.Attributes(1).Value.ToUpper.Equals(mvarAccountName.ToUpper) Then
                            mvarConnectionUserNode = p
                            Exit For
                        End If
                    End If
                End If

            Next
            ' When no User element matches, a new one is appended with upper-cased attributes and
            ' an empty RegisteredConnections child, so Connections finds its container as the
            ' first child.
            If mvarConnectionUserNode Is Nothing Then
                Dim mUserNode As XmlElement
                Dim mRegistryConnectionNode As XmlElement
                mUserNode = mvarConnectionDocument.CreateElement("User")
                mUserNode.SetAttribute("name", mvarUserName.ToUpper)
                mUserNode.SetAttribute("account", mvarAccountName.ToUpper)
                xNode.AppendChild(mUserNode)

                mRegistryConnectionNode = mvarConnectionDocument.CreateElement("RegisteredConnections")
                mUserNode.AppendChild(mRegistryConnectionNode)
                mvarConnectionUserNode = mUserNode
            End If
            ' Saves after every successful lookup, so a newly added user element is written to the
            ' file at once.
            mvarConnectionDocument.Save(mvarConnectionFileName)
        Catch ex As Exception
            System.Diagnostics.Trace.TraceError(ex.ToString())
        End Try
    End Sub

End Class
