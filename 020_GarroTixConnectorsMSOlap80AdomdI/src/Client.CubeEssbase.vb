' Resolves a cube by server network name, database name and cube name, and when asked to connect
' it first obtains credentials and opens a connection to that server. It finds the server with
' GetServer_Essbase and then reads the database and cube through the server's Databases and Cubes
' lookups. When the server is not yet known, the credentials come from a passed-in or matching
' Connection, a stored password string, or a DialogPassword prompt. It then builds or reuses a
' Server, calls ConnectToServer, looks the cube up again and makes sure its database is connected.
' It shares the class fields mvarServers, mvarConnections, canceldByUser and PasswdSet with the
' rest of Client.
Option Explicit On

Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ConnectToServer
Imports Microsoft.VisualBasic.ControlChars
Imports GarroTix.Connectors.MSOlap80.FileLibrary
Imports AdomdInterop = GarroTix.Connectors.MSOlap80.AdomdInterop

Partial Public Class Client

    ''' <summary>
    ''' Returns Nothing on every failure path. With MyConnect False it only looks up a server that
    ''' is already known, and never prompts or connects. A cancelled password dialog also returns
    ''' Nothing and leaves canceldByUser True, so callers can tell a cancel apart from a lookup
    ''' failure by reading that field.
    ''' </summary>
    Private ReadOnly Property Cube_Essbase(ByVal MyNetworkName As String, ByVal MyDatabaseName As String, ByVal MyCubeName As String, ByVal MyErrorInfo As VirtualErrorInfoBase, Optional ByVal MyConnect As Boolean = True, Optional ByVal ConnectionToConnect As Connection = Nothing) As Cube
        Get
            Dim myServer As Server = Nothing
            Dim myConnectionServer As Server = Nothing
            Dim myDatabase As Database = Nothing
            Dim myCube As Cube = Nothing
            Dim myDimensions As Dimensions
            Dim myMessage As String = ""
            Dim myConnected As Boolean
            Dim DialogPasswd As Boolean

            ' Reset on every call so a cancel from an earlier lookup is not reported for this one.
            canceldByUser = False
            If mvarServers Is Nothing Then Return Nothing
            If mvarServers.Count <= 0 Then
                Dim myNewServer As Server = Nothing
                Try
                    ' Any exception from building this placeholder server is swallowed, so an
                    ' empty servers collection never stops the lookup below.
                    myNewServer = New AdomdInterop.Server.Server(mvarServers.Client, MyNetworkName, "", MyNetworkName, "", Now, "", OlapOriginTypeEnum.None, "", "", "", "")
                    myNewServer.Name = MyNetworkName
                Catch ex As Exception
                End Try
            End If
            ' Both calls use the same arguments. myServer may later be replaced by a newly built
            ' Server, while myConnectionServer is still read for the stored password string and
            ' can be reused as the server to connect.
            myServer = GetServer_Essbase(MyNetworkName, MyDatabaseName, MyCubeName)
            myConnectionServer = GetServer_Essbase(MyNetworkName, MyDatabaseName, MyCubeName)
            ' Lookup-only mode: each missing level (server, database, cube) gets its own message
            ' and returns Nothing at once, with no attempt to connect.
            If Not MyConnect Then
                If Not myServer Is Nothing Then
                    If Not myServer.Databases(MyDatabaseName) Is Nothing Then
                        If Not myServer.Databases(MyDatabaseName).Cubes(MyCubeName) Is Nothing Then
                            myCube = myServer.Databases(MyDatabaseName).Cubes(MyCubeName)
                            Return myCube
                        Else 'Server is not connected => we have nothing
                            ' For cube "Sales" in database "Budget" on server "S1", the message
                            ' lines read "' Sales' ", "could not be found in this database '
                            ' Budget '" and " for this connected server ' S1 '".
                            myMessage = "' " & MyCubeName & "' " & vbCrLf
                            myMessage &= "could not be found in this database " & _
                                         "' " & MyDatabaseName & " '" & vbCrLf
                            myMessage &= " for this connected server " & _
                                         "' " & MyNetworkName & " '"
                            MyErrorInfo = New ApplicationError(ErrorTypeEnum.Application, ErrorSeverityEnum.Error, 1000, myMessage, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                            Return Nothing
                        End If
                    Else 'Server is not connected => we have nothing 
                        myMessage = "' " & MyDatabaseName & "' " & vbCrLf
                        myMessage &= "could not be found for this connected server " & _
                                     "' " & MyNetworkName & " '"
                        MyErrorInfo = New ApplicationError(ErrorTypeEnum.Application, ErrorSeverityEnum.Error, 1000, myMessage, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                        Return Nothing
                    End If
                Else
                    myMessage = "' " & MyNetworkName & "'" & vbCrLf & _
                                "could not be found in the connected servers collection"
                    MyErrorInfo = New ApplicationError(ErrorTypeEnum.Application, ErrorSeverityEnum.Error, 1000, myMessage, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                    Return Nothing
                End If
            End If

            ' A known server whose database or cube is missing ends the call here. So the connect
            ' block below runs only when GetServer_Essbase found no server at all.
            If Not myServer Is Nothing Then
                myDatabase = DirectCast(myServer.Databases(MyDatabaseName), Database)
                If Not myDatabase Is Nothing Then
                    myCube = DirectCast(myDatabase.Cubes(MyCubeName), Cube)
                    If myCube Is Nothing Then
                        myMessage = "' " & MyCubeName & "' " & vbCrLf
                        myMessage &= "could not be found in this database " & _
                                     "' " & MyDatabaseName & " '" & vbCrLf
                        myMessage &= " for this connected server " & _
                                     "' " & MyNetworkName & " '"
                        MyErrorInfo = New ApplicationError(ErrorTypeEnum.Application, ErrorSeverityEnum.Error, 1000, myMessage, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                        Return Nothing
                    End If
                Else 'didn't exist
                    myMessage = "' " & MyDatabaseName & "' " & vbCrLf
                    myMessage &= "could not be found for this connected server " & _
                                 "' " & MyNetworkName & " '"
                    MyErrorInfo = New ApplicationError(ErrorTypeEnum.Application, ErrorSeverityEnum.Error, 1000, myMessage, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                    Return Nothing
                End If
            End If
            If myCube Is Nothing Then
                Dim myConnection As Connection
                Dim connectionExists As Boolean
                Dim connectionString As String = ""
                Dim userID As String = String.Empty
                Dim passWord As String = String.Empty
                Try
                    myConnection = Nothing
                    connectionExists = False
                    ' An explicit ConnectionToConnect always wins. Otherwise the first entry in
                    ' mvarConnections whose server, database and cube names all match, ignoring
                    ' case, is used.
                    If Not ConnectionToConnect Is Nothing Then
                        connectionExists = True
                        myConnection = ConnectionToConnect
                    Else
                        If Not mvarConnections Is Nothing AndAlso mvarConnections.Count > 0 Then
                            For Each myConnection In mvarConnections
                                If myConnection.ServerName.ToUpper.Equals(MyNetworkName.ToUpper) AndAlso myConnection.DatabaseName.ToUpper.Equals(MyDatabaseName.ToUpper) AndAlso myConnection.CubeName.ToUpper.Equals(MyCubeName.ToUpper) Then
                                    connectionExists = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                    ' When no connection matched, connectionExists stays False and the Else branch
                    ' below decides whether to prompt.
                    If connectionExists Then
                        If Not myConnection Is Nothing Then
                            ' Credentials are needed if the connection carries a non-blank user
                            ' name or its server name starts with "ESSBASE:". This prefix test is
                            ' case-sensitive, unlike the one in the Else branch.
                            If Not myConnection.UserName.Trim.Equals("") Or myConnection.ServerName.StartsWith("ESSBASE:") Then
                                DialogPasswd = False
                                userID = myConnection.UserName
                                If Not myConnectionServer Is Nothing Then
                                    ' A stored password string skips the dialog. It is stripped of
                                    ' a leading "PWD=" or "Password=" (either case) and one
                                    ' trailing ";", so "Password=abc;" becomes "abc". Any other
                                    ' form is used unchanged.
                                    If Not myConnectionServer.PassWordstring = "" Then
                                        passWord = myConnectionServer.PassWordstring
                                        If passWord.ToUpper.StartsWith("PWD=".ToUpper) Then
                                            passWord = passWord.Substring(4, passWord.Length - 4)
                                            If passWord.EndsWith(";") Then
                                                passWord = passWord.Substring(0, passWord.Length - 1)
                                            End If
                                        ElseIf passWord.ToUpper.StartsWith("Password=".ToUpper) Then
                                            passWord = passWord.Substring(9, passWord.Length - 9)
                                            If passWord.EndsWith(";") Then
                                                passWord = passWord.Substring(0, passWord.Length - 1)
                                            End If
                                        End If
                                        ' DialogPasswd True here means a stored password was
                                        ' found, so the prompt below is skipped. PasswdSet is not
                                        ' set on this path, however.
                                        DialogPasswd = True
                                    End If
                                End If
                                If Not DialogPasswd Then
                                    ' The dialog is pre-filled with the server, instance and
                                    ' connection user. On OK the entered user and password replace
                                    ' the current values and PasswdSet is raised. On cancel both
                                    ' are cleared and the property returns Nothing.
                                    Dim MyDialogPassword As DialogPassword
                                    MyDialogPassword = New DialogPassword
                                    With MyDialogPassword
                                        .ServerName = MyNetworkName
                                        .InstanceName = myConnection.InstanceName

                                        .UserName = userID
                                        .InitMe()
                                        .ShowDialog()
                                        If .DialogOk Then ' Set password, verify and initialize 
                                            userID = .UserName
                                            passWord = .Password
                                            PasswdSet = True
                                        Else
                                            userID = ""
                                            passWord = ""
                                            canceldByUser = True
                                        End If
                                        ' Closed and disposed before the cancel check, so the
                                        ' dialog is released on both outcomes.
                                        .Close()
                                        .Dispose()
                                    End With
                                    MyDialogPassword = Nothing
                                    If canceldByUser Then Return Nothing
                                End If
                            End If
                        End If
                    Else
                        ' With no matching connection, only names starting with "ESSBASE:"
                        ' (ignoring case) are prompted for. Any other server keeps an empty userID
                        ' and later takes the connect call that has no credentials.
                        If MyNetworkName.ToUpper.StartsWith("ESSBASE:") Then
                            userID = ""

                            Dim MyDialogPassword As DialogPassword
                            MyDialogPassword = New DialogPassword
                            With MyDialogPassword
                                .ServerName = MyNetworkName
                                .InstanceName = String.Empty
                                ' The user name shown in the dialog comes from ReturnUserID for
                                ' this network name.
                                userID = ReturnUserID(MyNetworkName)
                                .UserName = userID
                                .InitMe()
                                .ShowDialog()
                                If .DialogOk Then ' Set passwd, verify and initialize 
                                    userID = .UserName
                                    passWord = .Password
                                    PasswdSet = True
                                Else
                                    userID = ""
                                    ' Only userID is cleared on cancel. passWord is still empty on
                                    ' this path, because nothing before the dialog sets it.
                                    canceldByUser = True
                                End If
                                .Close()
                                .Dispose()
                            End With
                            MyDialogPassword = Nothing
                            If canceldByUser Then Return Nothing
                        End If
                    End If
                Catch ex As Exception
                    ' Any exception while gathering credentials clears userID, which sends the
                    ' flow to the ConnectToServer overload that takes no credentials.
                    userID = String.Empty
                End Try
                ' If neither lookup found a server, a new Server is built carrying the user,
                ' database and cube names. Otherwise the second lookup result is reused and given
                ' the gathered credentials.
                If myServer Is Nothing Then
                    If myConnectionServer Is Nothing Then
                        myServer = New AdomdInterop.Server.Server(Me, MyNetworkName, "", MyNetworkName, "", Now, "0", OlapOriginTypeEnum.None, userID, MyDatabaseName, MyCubeName, "")
                    Else
                        myServer = myConnectionServer
                        myServer.Pswd = passWord
                        myServer.UserID = userID
                    End If
                End If
                ' PasswdSet is a class-level flag that is set here only by a confirmed dialog and
                ' is never cleared by this property. The server is added to mvarServers only while
                ' it is True.
                If Not myServer Is Nothing AndAlso PasswdSet Then
                    myServer.Pswd = passWord
                    myServer.UserID = userID
                    mvarServers.Add(myServer)
                    If myServer.IsEssbase Then
                        Dim myConns As String()
                        Dim myConnFragment(), conn, st As String
                        st = myServer.OracleNetworkName
                        ' The test is on EssbaseNetworkName, but the first 7 characters (the
                        ' length of "ESSBASE") are cut from the OracleNetworkName copy in st.
                        If myServer.EssbaseNetworkName.StartsWith("ESSBASE") Then
                            st = st.Substring(7)
                        End If
                        ' st is split on ";" and each trimmed fragment on "=". Only a fragment
                        ' with exactly two parts and the key "DATA SOURCE" (ignoring case) counts.
                        ' For "Data Source=orcl1;User Id=x", DataSourceOracle becomes "orcl1". A
                        ' fragment such as "a=b=c" is skipped, and so is "Data Source =x", because
                        ' its key keeps the trailing space.
                        myConnFragment = Split(st, ";")
                        If myConnFragment.Length > 0 Then
                            For Each conn In myConnFragment
                                myConns = Split(conn.Trim, "=")
                                If myConns.Length = 2 Then
                                    If myConns(0).ToUpper = "DATA SOURCE" Then
                                        myServer.DataSourceOracle = myConns(1).Trim
                                        ' The first Data Source fragment wins, and later ones are
                                        ' ignored.
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
                ' A non-empty userID selects the ConnectToServer overload that takes user and
                ' password. An empty one, after a cancel, an exception or a non-Essbase name,
                ' selects the overload that takes none.
                If Not userID = "" Then
                    ' A false result from ConnectToServer returns Nothing at once. On success the
                    ' database and cube are looked up again on the now connected server, with the
                    ' same per-level messages as the lookup-only path.
                    If ConnectToServer(myServer, MyCubeName, userID, passWord, MyErrorInfo) Then
                        If Not myServer Is Nothing Then
                            If Not myServer.Databases(MyDatabaseName) Is Nothing Then
                                If Not myServer.Databases(MyDatabaseName).Cubes(MyCubeName) Is Nothing Then
                                    myCube = myServer.Databases(MyDatabaseName).Cubes(MyCubeName)
                                Else 'Server is not connected => we have nothing
                                    myMessage = "' " & MyCubeName & "' " & vbCrLf
                                    myMessage &= "could not be found in this database " & _
                                                 "' " & MyDatabaseName & " '" & vbCrLf
                                    myMessage &= " for this connected server " & _
                                                 "' " & MyNetworkName & " '"
                                    MyErrorInfo = New ApplicationError(ErrorTypeEnum.Application, ErrorSeverityEnum.Error, 1000, myMessage, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                                    Return Nothing
                                End If
                            Else 'Server is not connected => we have nothing
                                myMessage = "' " & MyDatabaseName & "' " & vbCrLf
                                myMessage &= "could not be found for this connected server " & _
                                             "' " & MyNetworkName & " '"
                                MyErrorInfo = New ApplicationError(ErrorTypeEnum.Application, ErrorSeverityEnum.Error, 1000, myMessage, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                                Return Nothing
                            End If
                        End If
                    Else
                        Return Nothing
                    End If
                Else
                    ' Same re-lookup as above, but the connection is opened without explicit
                    ' credentials.
                    If ConnectToServer(myServer, MyCubeName, MyErrorInfo) Then
                        If Not myServer Is Nothing Then
                            If Not myServer.Databases(MyDatabaseName) Is Nothing Then
                                If Not myServer.Databases(MyDatabaseName).Cubes(MyCubeName) Is Nothing Then
                                    myCube = myServer.Databases(MyDatabaseName).Cubes(MyCubeName)
                                    Dim myServerName As String = ""
                                Else 'Server is not connected => we have nothing
                                    myMessage = "' " & MyCubeName & "' " & vbCrLf
                                    myMessage &= "could not be found in this database " & _
                                                 "' " & MyDatabaseName & " '" & vbCrLf
                                    myMessage &= " for this connected server " & _
                                                 "' " & MyNetworkName & " '"
                                    MyErrorInfo = New ApplicationError(ErrorTypeEnum.Application, ErrorSeverityEnum.Error, 1000, myMessage, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                                    Return Nothing
                                End If
                            Else 'Server is not connected => we have nothing
                                myMessage = "' " & MyDatabaseName & "' " & vbCrLf
                                myMessage &= "could not be found for this connected server " & _
                                             "' " & MyNetworkName & " '"
                                MyErrorInfo = New ApplicationError(ErrorTypeEnum.Application, ErrorSeverityEnum.Error, 1000, myMessage, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                                Return Nothing
                            End If
                        End If
                    Else
                        Return Nothing
                    End If
                End If
            End If
            ' A cube is returned only if its database is connected, either already or through
            ' Database.Connect. A failed connect gives Nothing, even though the cube object was
            ' found.
            If Not myCube Is Nothing Then
                If myCube.Database.IsConnected Then
                    myConnected = True
                Else
                    myConnected = myCube.Database.Connect(MyErrorInfo)
                End If
                If myConnected Then
                    myDimensions = myCube.Dimensions
                    Return myCube
                Else
                    Return Nothing
                End If

            Else
                Return Nothing
            End If
        End Get
    End Property


End Class
