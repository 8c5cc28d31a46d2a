' Resolves a Cube object for a network, database and cube name. It uses a server this Client
' already holds when one matches, and otherwise connects a new server, prompting for credentials
' when needed. The public Cube property sends names starting with ORACLE:, MONDRIAN:, ESSBASE: or
' TM1COGNOS: to their own properties and handles every other name itself. Cube_Oracle follows the
' same steps but adds reuse of stored passwords and parsing of the Oracle data source. Both read
' mvarServers and mvarConnections and write the shared fields canceldByUser and PasswdSet. The
' order is: look up the server, find credentials and show the dialog, call ConnectToServer, look
' up the cube again, then connect the cube's database before returning it.
#Region "Imports"
Imports System
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
#End Region

''' <summary>
''' Olap connection
''' </summary>
Partial Public Class Client

#Region "Fields private"

#End Region

#Region "GetCube"

    ''' <summary>
    ''' Returns Nothing on every failure. A missing server, database or cube is described in an
    ''' ApplicationError assigned to MyErrorInfo before returning. With MyConnect False only objects
    ''' that are already loaded are searched, and no dialog or connection is attempted. With True a
    ''' password dialog may open and a new server may be connected. A non-null ConnectionToConnect
    ''' replaces the search of mvarConnections as the source of the stored user name and instance.
    ''' </summary>
    Public ReadOnly Property Cube(ByVal MyNetworkName As String, ByVal MyDatabaseName As String, ByVal MyCubeName As String, ByVal MyErrorInfo As VirtualErrorInfoBase, Optional ByVal MyConnect As Boolean = True, Optional ByVal ConnectionToConnect As Connection = Nothing) As Cube
        Get

            ' The prefix checks are case-sensitive and run in this order. "ORACLE:SRV1" goes to
            ' Cube_Oracle, while "Oracle:SRV1" falls through to the general path below. The prefix
            ' is left on the name, and all six arguments are passed on unchanged.
            If MyNetworkName.StartsWith("ORACLE:") Then
                Return Cube_Oracle(MyNetworkName, MyDatabaseName, MyCubeName, MyErrorInfo, MyConnect, ConnectionToConnect)

            ElseIf MyNetworkName.StartsWith("MONDRIAN:") Then
                ' Names starting with MONDRIAN: are handled by Cube_Modrian with the same
                ' arguments, and a name matching none of the four prefixes continues below.
                Return Cube_Modrian(MyNetworkName, MyDatabaseName, MyCubeName, MyErrorInfo, MyConnect, ConnectionToConnect)

            ElseIf MyNetworkName.StartsWith("ESSBASE:") Then
                Return Cube_Essbase(MyNetworkName, MyDatabaseName, MyCubeName, MyErrorInfo, MyConnect, ConnectionToConnect)

            ElseIf MyNetworkName.StartsWith("TM1COGNOS:") Then
                Return Cube_TM1Cognos(MyNetworkName, MyDatabaseName, MyCubeName, MyErrorInfo, MyConnect, ConnectionToConnect)

            End If

            Dim curServer As Server = Nothing
            Dim curDatabase As Database = Nothing
            Dim returnCube As Cube = Nothing
            Dim IsConnectOk As Boolean
            Dim errDesc As String = ""

            ' canceldByUser is a shared field checked after each password dialog. It is reset here
            ' so that a cancel left over from an earlier lookup cannot make this call return
            ' Nothing.
            canceldByUser = False
            ' Without a servers collection there is nothing to search or connect through, so the
            ' property returns Nothing without setting MyErrorInfo.
            If mvarServers Is Nothing Then
                Return Nothing
            End If

            ' When the collection is empty, a Server is built from the collection's Client, with
            ' the network name in both name positions and empty strings elsewhere. Any exception
            ' from that constructor is swallowed, so the lookup below always runs.
            If mvarServers.Count <= 0 Then
                Dim tmpServer As Server = Nothing
                Try
                    tmpServer = New Server(mvarServers.Client, MyNetworkName, "", MyNetworkName, "", Now(), _
                                           "", OlapOriginTypeEnum.None, "", "", "", "")
                    tmpServer.Name = MyNetworkName
                Catch ex As System.Exception
                End Try
            End If

            ' The Server property is keyed on all three names. A Nothing result is treated below
            ' as "not among the connected servers".
            curServer = Server(MyNetworkName,
                               MyDatabaseName,
                               MyCubeName)


            ' Lookup-only mode walks server, then database, then cube, and reports the first level
            ' that is missing.
            If Not MyConnect Then

                If Not curServer Is Nothing Then
                    If Not curServer.Databases(MyDatabaseName) Is Nothing Then
                        If Not curServer.Databases(MyDatabaseName).Cubes(MyCubeName) Is Nothing Then
                            returnCube = curServer.Databases(MyDatabaseName).Cubes(MyCubeName)
                            Return returnCube
                        Else
                            ' The message quotes each name with a leading space. For cube Sales,
                            ' database Retail and server SRV1 it reads "' Sales' ", a line break,
                            ' "could not be found in this database ' Retail '", another line
                            ' break, and " for this connected server ' SRV1 '".
                            errDesc = "' " & MyCubeName & "' " & vbCrLf
                            errDesc &= "could not be found in this database ' " & MyDatabaseName & " '" & vbCrLf
                            errDesc &= " for this connected server ' " & MyNetworkName & " '"

                            ' Every error in this file uses type SystemDbError, severity Error and
                            ' code 1000, whether a server, database or cube is missing. Only the
                            ' description text tells the cases apart, and the last two arguments
                            ' are fixed source labels.
                            MyErrorInfo = New ApplicationError(ErrorTypeEnum.SystemDbError, _
                                                               ErrorSeverityEnum.Error, _
                                                               1000, _
                                                               errDesc, _
                                                               "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", _
                                                               "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                            Return Nothing
                        End If
                    Else
                        errDesc = "' " & MyDatabaseName & "' " & vbCrLf
                        errDesc &= "could not be found for this connected server ' " & MyNetworkName & " '"
                        MyErrorInfo = New ApplicationError(ErrorTypeEnum.SystemDbError, _
                                                           ErrorSeverityEnum.Error, _
                                                           1000, _
                                                           errDesc, _
                                                           "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", _
                                                           "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                        Return Nothing
                    End If
                Else
                    ' The server-not-found message occurs only in lookup-only mode. When MyConnect
                    ' is True, a missing server leads to a new connection instead of an error.
                    errDesc = "' " & MyNetworkName & "'" & vbCrLf
                    errDesc &= "could not be found in the connected servers collection"
                    MyErrorInfo = New ApplicationError(ErrorTypeEnum.SystemDbError, _
                                                       ErrorSeverityEnum.Error, _
                                                       1000, _
                                                       errDesc, _
                                                       "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", _
                                                       "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                    Return Nothing
                End If
            Else

                ' When a server is already held, its database and cube are looked up directly. If
                ' both are found, returnCube is set and the credential and connect block is
                ' skipped, so control goes straight to the final database check at the end.
                If Not curServer Is Nothing Then
                    curDatabase = curServer.Databases(MyDatabaseName)
                    If Not curDatabase Is Nothing Then
                        returnCube = curDatabase.Cubes(MyCubeName)
                        ' Once a server object exists, a missing database or cube is final: the
                        ' method returns without prompting or reconnecting. So reaching the
                        ' credential block below with returnCube still Nothing means no server was
                        ' found at all.
                        If returnCube Is Nothing Then
                            errDesc = "' " & MyCubeName & "' " & vbCrLf
                            errDesc &= "could not be found in this database ' " & MyDatabaseName & " '" & vbCrLf
                            errDesc &= " for this connected server ' " & MyNetworkName & " '"

                            MyErrorInfo = New ApplicationError(ErrorTypeEnum.SystemDbError, _
                                                               ErrorSeverityEnum.Error, _
                                                               1000, _
                                                               errDesc, _
                                                               "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", _
                                                               "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                            Return Nothing
                        End If
                    Else
                        errDesc = "' " & MyDatabaseName & "' " & vbCrLf
                        errDesc &= "could not be found for this connected server ' " & MyNetworkName & " '"
                        MyErrorInfo = New ApplicationError(ErrorTypeEnum.SystemDbError, _
                                                           ErrorSeverityEnum.Error, _
                                                           1000, _
                                                           errDesc, _
                                                           "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", _
                                                           "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                        Return Nothing
                    End If
                End If

                ' Credentials are gathered here for a server that is not yet held. userName
                ' decides which ConnectToServer overload is used afterwards. It stays empty when
                ' no dialog is shown or when an exception clears it.
                If returnCube Is Nothing Then
                    Dim userName As String = String.Empty
                    Dim password As String = String.Empty
                    Try
                        Dim dsConnection As Connection = Nothing
                        Dim found As Boolean = False
                        ' An explicit connection is used as-is and is not compared against the
                        ' requested names.
                        If Not ConnectionToConnect Is Nothing Then
                            found = True
                            dsConnection = ConnectionToConnect
                        Else
                            If Not mvarConnections Is Nothing AndAlso mvarConnections.Count > 0 Then
                                Dim computedName As String = ""
                                ' dsConnection is the loop variable itself, so after Exit For it
                                ' still holds the matching entry. If no entry matches, found stays
                                ' False and the else branch further down decides whether to
                                ' prompt.
                                For Each dsConnection In mvarConnections
                                    If dsConnection.ServerName.StartsWith("ORACLE:") Then
                                        ' The 7-character "ORACLE:" prefix is removed before
                                        ' comparing, so a stored "ORACLE:SRV1" matches a requested
                                        ' "srv1". All three names are compared in upper case,
                                        ' which makes the match case-insensitive.
                                        computedName = dsConnection.ServerName.Substring(7, _
                                                                                         dsConnection.ServerName.Length - 7)
                                    Else
                                        computedName = dsConnection.ServerName
                                    End If
                                    ' Server, database and cube must all match. Two stored
                                    ' connections to the same server and database but different
                                    ' cubes are therefore kept apart.
                                    If computedName.ToUpper.Equals(MyNetworkName.ToUpper) AndAlso _
                                        dsConnection.DatabaseName.ToUpper.Equals(MyDatabaseName.ToUpper) AndAlso _
                                        dsConnection.CubeName.ToUpper.Equals(MyCubeName.ToUpper) _
                                    Then
                                        found = True
                                        Exit For
                                    End If
                                Next
                            End If
                        End If


                        If found Then
                            If Not dsConnection Is Nothing Then
                                ' Or evaluates both sides. A prompt is shown when the stored user
                                ' name is not blank, or when the stored server name carries the
                                ' ORACLE: prefix even with no user name. Otherwise no dialog
                                ' appears, userName stays empty, and the connection is later made
                                ' without credentials.
                                If Not dsConnection.UserName.Trim.Equals("") Or _
                                    dsConnection.ServerName.StartsWith("ORACLE:") Then

                                    'Request passwd
                                    userName = dsConnection.UserName
                                    ' The dialog is filled with the requested network name, the
                                    ' stored instance and the stored user name before InitMe is
                                    ' called and the dialog is shown modally. The user may change
                                    ' the user name, so the dialog's value replaces the stored one
                                    ' on OK.
                                    Dim passwdForm As New DialogPassword
                                    passwdForm.ServerName = MyNetworkName
                                    passwdForm.InstanceName = dsConnection.InstanceName
                                    passwdForm.UserName = userName
                                    passwdForm.InitMe()
                                    passwdForm.ShowDialog()
                                    If passwdForm.DialogOk Then
                                        userName = passwdForm.UserName()
                                        password = passwdForm.Password()

                                        ' PasswdSet is a shared field. It is set only after an OK
                                        ' and is never cleared in this file, so it stays True for
                                        ' later calls as well.
                                        PasswdSet = True
                                    Else
                                        userName = ""
                                        password = ""
                                        ' On Cancel the credentials are blanked and canceldByUser
                                        ' is set. That field stays True after the return, so the
                                        ' caller can tell a cancel from a lookup failure.
                                        canceldByUser = True
                                    End If
                                    passwdForm.Close()
                                    ' The form is closed and disposed right after its values are
                                    ' read, before the cancel check can return.
                                    passwdForm.Dispose()
                                    passwdForm = Nothing

                                    If canceldByUser Then
                                        Return Nothing
                                    End If
                                End If
                            End If
                        Else
                            ' When no stored connection matched, a prompt is shown only for
                            ' network names starting with ORACLE: in any letter case. Other
                            ' servers go on with an empty user name and are connected without
                            ' credentials.
                            If MyNetworkName.ToUpper.StartsWith("ORACLE:") Then
                                'Request passwd
                                userName = ""
                                Dim passwdForm As New DialogPassword
                                passwdForm.ServerName = MyNetworkName
                                passwdForm.InstanceName = String.Empty
                                ' The dialog's user name is pre-filled from ReturnUserID for this
                                ' network name instead of from a stored connection.
                                userName = ReturnUserID(MyNetworkName)
                                passwdForm.UserName = userName
                                passwdForm.InitMe()
                                passwdForm.ShowDialog()
                                If passwdForm.DialogOk Then
                                    userName = passwdForm.UserName()
                                    password = passwdForm.Password()
                                    PasswdSet = True
                                Else
                                    userName = ""

                                    canceldByUser = True
                                End If
                                passwdForm.Close()
                                passwdForm.Dispose()
                                passwdForm = Nothing
                                If canceldByUser Then Return Nothing
                            End If
                        End If

                    Catch ex As System.Exception
                        ' Any exception while searching connections or showing the dialog clears
                        ' userName. The flow then continues into the connect step using the
                        ' overload without credentials, rather than failing here.
                        userName = String.Empty
                    End Try

                    ' As noted at the server lookup above, curServer is always Nothing when
                    ' control reaches this point. A fresh Server is built with the network name in
                    ' both name positions, the current time and origin None, and is then passed to
                    ' ConnectToServer.
                    curServer = New Server(Me, _
                                   MyNetworkName, "",
                                   MyNetworkName, "",
                                   Now(), "0",
                                   OlapOriginTypeEnum.None)

                    'ERROR messaging
                    If Not userName = "" Then
                        ' A non-empty user name selects the ConnectToServer overload that takes
                        ' the user name and password. The cube name is passed as well, and
                        ' MyErrorInfo is handed on for connection errors.
                        IsConnectOk = ConnectToServer(curServer, _
                                                      MyCubeName, _
                                                      userName, _
                                                      password, _
                                                      MyErrorInfo)

                        ' After a successful connect, the new server's database and cube are
                        ' looked up by name, with the same messages as the earlier lookups. A
                        ' failed connect returns Nothing without adding an error here, leaving any
                        ' report to ConnectToServer.
                        If IsConnectOk Then
                            If Not curServer Is Nothing Then
                                If Not curServer.Databases(MyDatabaseName) Is Nothing Then
                                    If Not curServer.Databases(MyDatabaseName).Cubes(MyCubeName) Is Nothing Then
                                        returnCube = curServer.Databases(MyDatabaseName).Cubes(MyCubeName)
                                    Else
                                        errDesc = "' " & MyCubeName & "' " & vbCrLf
                                        errDesc &= "could not be found in this database ' " & MyDatabaseName & " '" & vbCrLf
                                        errDesc &= " for this connected server ' " & MyNetworkName & " '"

                                        MyErrorInfo = New ApplicationError(ErrorTypeEnum.SystemDbError, _
                                                                           ErrorSeverityEnum.Error, _
                                                                           1000, _
                                                                           errDesc, _
                                                                           "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", _
                                                                           "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                                        Return Nothing
                                    End If
                                Else
                                    errDesc = "' " & MyDatabaseName & "' " & vbCrLf
                                    errDesc &= "could not be found for this connected server ' " & MyNetworkName & " '"
                                    MyErrorInfo = New ApplicationError(ErrorTypeEnum.SystemDbError, _
                                                                       ErrorSeverityEnum.Error, _
                                                                       1000, _
                                                                       errDesc, _
                                                                       "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", _
                                                                       "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                                    Return Nothing
                                End If
                            End If
                        Else
                            'not connected to the server
                            Return Nothing
                        End If
                    Else
                        ' With no user name, the overload without credentials is used. This is
                        ' also the path after a swallowed exception, even if the dialog had
                        ' already returned a password.
                        IsConnectOk = ConnectToServer(curServer, _
                                                      MyCubeName, _
                                                      MyErrorInfo)

                        If IsConnectOk Then
                            If Not curServer Is Nothing Then
                                If Not curServer.Databases(MyDatabaseName) Is Nothing Then
                                    If Not curServer.Databases(MyDatabaseName).Cubes(MyCubeName) Is Nothing Then
                                        returnCube = curServer.Databases(MyDatabaseName).Cubes(MyCubeName)
                                    Else
                                        errDesc = "' " & MyCubeName & "' " & vbCrLf
                                        errDesc &= "could not be found in this database ' " & MyDatabaseName & " '" & vbCrLf
                                        errDesc &= " for this connected server ' " & MyNetworkName & " '"

                                        MyErrorInfo = New ApplicationError(ErrorTypeEnum.SystemDbError, _
                                                                           ErrorSeverityEnum.Error, _
                                                                           1000, _
                                                                           errDesc, _
                                                                           "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", _
                                                                           "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                                        Return Nothing
                                    End If
                                Else
                                    errDesc = "' " & MyDatabaseName & "' " & vbCrLf
                                    errDesc &= "could not be found for this connected server ' " & MyNetworkName & " '"
                                    MyErrorInfo = New ApplicationError(ErrorTypeEnum.SystemDbError, _
                                                                       ErrorSeverityEnum.Error, _
                                                                       1000, _
                                                                       errDesc, _
                                                                       "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", _
                                                                       "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                                    Return Nothing
                                End If
                            End If
                        Else
                            'not connected to the server
                            Return Nothing
                        End If
                    End If
                End If

                ' The cube, whether found earlier or just connected, is returned only if its
                ' Database is connected. If not, Database.Connect is tried once with MyErrorInfo,
                ' and Nothing is returned if it fails.
                If Not returnCube Is Nothing Then
                    If Not returnCube.Database.IsConnected Then
                        ' Connect is called only when IsConnected reports False, so a cube from an
                        ' already connected database is returned without a reconnect.
                        IsConnectOk = returnCube.Database.Connect(MyErrorInfo)
                    Else
                        IsConnectOk = True
                    End If
                    If IsConnectOk Then
                        Dim cubeDimensions As Dimensions = returnCube.Dimensions
                        Return returnCube
                    Else
                        Return Nothing
                    End If
                Else
                    Return Nothing
                End If

            End If
        End Get
    End Property

#End Region

#Region "GetCube Oracle"

    ''' <summary>
    ''' returns the requested cube
    ''' </summary>
    Private ReadOnly Property Cube_Oracle(ByVal MyNetworkName As String,
                                          ByVal MyDatabaseName As String,
                                          ByVal MyCubeName As String,
                                          ByVal MyErrorInfo As VirtualErrorInfoBase,
                                          Optional ByVal MyConnect As Boolean = True,
                                          Optional ByVal ConnectionToConnect As Connection = Nothing) As Cube
        Get
            ' This follows the same lookup, credential, connect and final database check as Cube,
            ' with three Oracle-specific differences. It looks up servers twice, it reuses a
            ' stored password instead of prompting, and it registers the server and parses its
            ' Oracle data source before connecting.
            Dim curServer As Server = Nothing

            ' wRServer is a second server object found for the same three names. It supplies a
            ' stored password and can be reused as the server to connect when Server_Oracle finds
            ' nothing.
            Dim wRServer As Server = Nothing

            Dim curDatabase As Database = Nothing
            Dim returnCube As Cube = Nothing
            Dim IsConnectOk As Boolean
            Dim errDesc As String = ""
            Dim userid As String

            ' The cancel flag is reset here for the same reason as in Cube: each dialog outcome
            ' must describe this call only.
            canceldByUser = False
            If mvarServers Is Nothing Then
                Return Nothing
            End If

            ' As in Cube, a Server is built when the collection is empty, and any constructor
            ' exception is swallowed so the two lookups below still run.
            If mvarServers.Count <= 0 Then
                Dim tmpServer As Server = Nothing
                Try
                    tmpServer = New Server(mvarServers.Client, MyNetworkName, "", MyNetworkName, "", Now(), _
                                           "", OlapOriginTypeEnum.None, "", "", "", "")
                    tmpServer.Name = MyNetworkName
                Catch ex As System.Exception

                End Try
            End If

            ' Server_Oracle gives the server used for the direct database and cube lookup, while
            ' GetServer_Oracle gives wRServer. Both are queried before the MyConnect branch,
            ' whichever mode is requested.
            curServer = Server_Oracle(MyNetworkName, _
                                      MyDatabaseName, _
                                      MyCubeName)

            wRServer = GetServer_Oracle(MyNetworkName, _
                                        MyDatabaseName, _
                                        MyCubeName)

            ' Lookup-only mode uses only curServer from Server_Oracle and ignores wRServer. Its
            ' messages and error codes are the same as in Cube.
            If Not MyConnect Then

                If Not curServer Is Nothing Then
                    If Not curServer.Databases(MyDatabaseName) Is Nothing Then
                        If Not curServer.Databases(MyDatabaseName).Cubes(MyCubeName) Is Nothing Then
                            returnCube = curServer.Databases(MyDatabaseName).Cubes(MyCubeName)

                            Return returnCube
                        Else
                            errDesc = "' " & MyCubeName & "' " & vbCrLf
                            errDesc &= "could not be found in this database ' " & MyDatabaseName & " '" & vbCrLf
                            errDesc &= " for this connected server ' " & MyNetworkName & " '"

                            MyErrorInfo = New ApplicationError(ErrorTypeEnum.SystemDbError, _
                                                               ErrorSeverityEnum.Error, _
                                                               1000, _
                                                               errDesc, _
                                                               "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", _
                                                               "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                            Return Nothing
                        End If
                    Else
                        errDesc = "' " & MyDatabaseName & "' " & vbCrLf
                        errDesc &= "could not be found for this connected server ' " & MyNetworkName & " '"
                        MyErrorInfo = New ApplicationError(ErrorTypeEnum.SystemDbError, _
                                                           ErrorSeverityEnum.Error, _
                                                           1000, _
                                                           errDesc, _
                                                           "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", _
                                                           "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                        Return Nothing
                    End If
                Else
                    errDesc = "' " & MyNetworkName & "'" & vbCrLf
                    errDesc &= "could not be found in the connected servers collection"
                    MyErrorInfo = New ApplicationError(ErrorTypeEnum.SystemDbError, _
                                                       ErrorSeverityEnum.Error, _
                                                       1000, _
                                                       errDesc, _
                                                       "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", _
                                                       "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                    Return Nothing
                End If
            Else

                ' As in Cube, a held server with a missing database or cube ends the call here. So
                ' the credential block below runs only when Server_Oracle returned Nothing.
                If Not curServer Is Nothing Then
                    curDatabase = curServer.Databases(MyDatabaseName)
                    If Not curDatabase Is Nothing Then
                        returnCube = curDatabase.Cubes(MyCubeName)
                        If returnCube Is Nothing Then
                            errDesc = "' " & MyCubeName & "' " & vbCrLf
                            errDesc &= "could not be found in this database ' " & MyDatabaseName & " '" & vbCrLf
                            errDesc &= " for this connected server ' " & MyNetworkName & " '"

                            MyErrorInfo = New ApplicationError(ErrorTypeEnum.SystemDbError, _
                                                               ErrorSeverityEnum.Error, _
                                                               1000, _
                                                               errDesc, _
                                                               "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", _
                                                               "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                            Return Nothing
                        End If
                    Else
                        errDesc = "' " & MyDatabaseName & "' " & vbCrLf
                        errDesc &= "could not be found for this connected server ' " & MyNetworkName & " '"
                        MyErrorInfo = New ApplicationError(ErrorTypeEnum.SystemDbError, _
                                                           ErrorSeverityEnum.Error, _
                                                           1000, _
                                                           errDesc, _
                                                           "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", _
                                                           "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                        Return Nothing
                    End If
                End If

                ' userName, password and dataSource start empty. userName still decides the
                ' ConnectToServer overload after this block.
                If returnCube Is Nothing Then
                    Dim userName As String = ""
                    Dim password As String = String.Empty
                    Dim dataSource As String = String.Empty
                    Try
                        Dim dsConnection As Connection = Nothing
                        Dim found As Boolean = False
                        If Not ConnectionToConnect Is Nothing Then
                            found = True
                            dsConnection = ConnectionToConnect
                        Else
                            If Not mvarConnections Is Nothing AndAlso mvarConnections.Count > 0 Then
                                For Each dsConnection In mvarConnections
                                    ' Unlike Cube, the stored server name keeps its ORACLE: prefix
                                    ' here. The full names are compared in upper case, so a stored
                                    ' "ORACLE:SRV1" matches a requested "oracle:srv1" but not
                                    ' "SRV1".
                                    If dsConnection.ServerName.ToUpper.Equals(MyNetworkName.ToUpper) AndAlso _
                                        dsConnection.DatabaseName.ToUpper.Equals(MyDatabaseName.ToUpper) AndAlso _
                                        dsConnection.CubeName.ToUpper.Equals(MyCubeName.ToUpper) _
                                    Then
                                        found = True
                                        Exit For
                                    End If
                                Next
                            End If
                        End If


                        If found Then

                            If Not dsConnection Is Nothing Then
                                ' The prompt condition is the same as in Cube: a non-blank stored
                                ' user name, or a stored server name starting with ORACLE:.
                                If Not dsConnection.UserName.Trim.Equals("") Or _
                                    dsConnection.ServerName.StartsWith("ORACLE:") Then

                                    ' AlRequestPasswd marks that a password was taken from
                                    ' wRServer, so the dialog is skipped.
                                    Dim AlRequestPasswd As Boolean = False

                                    ' The stored user name is kept as userName even when the
                                    ' password is reused. Without a dialog there is nothing to
                                    ' replace it.
                                    userName = dsConnection.UserName

                                    'Check if server object already has passwd

                                    If Not wRServer Is Nothing Then
                                        ' A non-empty PassWordstring on wRServer is reused as the
                                        ' password. The dialog is skipped, PasswdSet is not
                                        ' changed, and canceldByUser cannot be set on this path.
                                        If Not wRServer.PassWordstring = "" Then

                                            password = wRServer.PassWordstring

                                            ' A "PWD=" prefix and one trailing semicolon are
                                            ' removed. For example, "PWD=abc;" becomes "abc;" and
                                            ' then "abc". A value without the prefix is used
                                            ' unchanged, even if it ends with a semicolon.
                                            If password.StartsWith("PWD=") Then
                                                password = password.Substring(4, _
                                                                              password.Length - 4)

                                                If password.EndsWith(";") Then
                                                    password = password.Substring(0, _
                                                                              password.Length - 1)
                                                End If
                                            End If
                                            AlRequestPasswd = True
                                        End If
                                    End If

                                    ' The dialog runs only when no stored password was found. It
                                    ' behaves as in Cube: OK sets PasswdSet, and Cancel blanks the
                                    ' credentials, sets canceldByUser and returns Nothing.
                                    If Not AlRequestPasswd Then
                                        Dim passwdForm As New DialogPassword
                                        passwdForm.ServerName = MyNetworkName
                                        passwdForm.InstanceName = dsConnection.InstanceName
                                        passwdForm.UserName = userName
                                        passwdForm.InitMe()
                                        passwdForm.ShowDialog()
                                        If passwdForm.DialogOk Then
                                            userName = passwdForm.UserName()
                                            password = passwdForm.Password()

                                            PasswdSet = True
                                        Else
                                            userName = ""
                                            password = ""
                                            canceldByUser = True
                                        End If
                                        passwdForm.Close()
                                        passwdForm.Dispose()
                                        passwdForm = Nothing

                                        If canceldByUser Then
                                            Return Nothing
                                        End If
                                    End If
                                End If
                            End If
                        Else

                            ' With no matching stored connection, only names starting with ORACLE:
                            ' in any case get a prompt, pre-filled from ReturnUserID. Other names
                            ' go on with an empty user name and connect without credentials.
                            If MyNetworkName.ToUpper.StartsWith("ORACLE:") Then

                                'Request passwd
                                userName = ""
                                Dim passwdForm As New DialogPassword
                                passwdForm.ServerName = MyNetworkName
                                passwdForm.InstanceName = String.Empty
                                userName = ReturnUserID(MyNetworkName)
                                passwdForm.UserName = userName
                                passwdForm.InitMe()
                                passwdForm.ShowDialog()
                                If passwdForm.DialogOk Then
                                    userName = passwdForm.UserName()
                                    password = passwdForm.Password()
                                    PasswdSet = True
                                Else
                                    userName = ""

                                    canceldByUser = True
                                End If
                                passwdForm.Close()
                                passwdForm.Dispose()
                                passwdForm = Nothing
                                If canceldByUser Then Return Nothing
                            End If
                        End If

                    Catch ex As System.Exception
                        ' An exception in the search or dialog clears userName only, so the later
                        ' connect uses the overload without credentials.
                        userName = String.Empty

                    End Try


                    ' Since Server_Oracle found nothing, a server object is chosen here. wRServer
                    ' is reused with the gathered password and user name, or a new Server is built
                    ' that also carries userName, the database name and the cube name.
                    If curServer Is Nothing Then

                        If wRServer Is Nothing Then
                            curServer = New Server(Me, _
                                      MyNetworkName, "",
                                      MyNetworkName, "",
                                      Now(), "0",
                                      OlapOriginTypeEnum.None, _
                                      userName, _
                                      MyDatabaseName, _
                                      MyCubeName)
                        Else
                            ' Reusing wRServer writes the credentials gathered above onto it. When
                            ' the password came from PassWordstring, the cleaned value without
                            ' "PWD=" and ";" is stored.
                            curServer = wRServer
                            curServer.Pswd = password
                            curServer.UserID = userName
                        End If

                    End If

                    'ADD BEFORE THE CONNECT
                    If Not curServer Is Nothing Then
                        ' Registration and data-source parsing happen only while the shared
                        ' PasswdSet flag is True. That can include a True left over from an
                        ' earlier call, even when this call reused a stored password. The
                        ' credentials are written again before the server is added to mvarServers.
                        If PasswdSet Then
                            curServer.Pswd = password
                            curServer.UserID = userName

                            mvarServers.Add(curServer)
                            If curServer.IsOracle Then
                                Dim oraList() As String
                                Dim oraExpr As String
                                Dim oraParts() As String
                                ' OracleNetworkName is parsed as a semicolon-separated list of
                                ' key=value pairs. If it starts with "ORACLE", the first 7
                                ' characters are dropped, on the assumption that a separator
                                ' follows the word.
                                Dim oraNetwName As String = curServer.OracleNetworkName
                                If curServer.OracleNetworkName.StartsWith("ORACLE") Then
                                    oraNetwName = oraNetwName.Substring(7)
                                End If
                                ' For example, "ORACLE:User Id=u; Data Source=ORCL" becomes "User
                                ' Id=u; Data Source=ORCL". That splits into "User Id=u" and " Data
                                ' Source=ORCL".
                                oraList = Split(oraNetwName, ";")

                                If oraList.Length > 0 Then
                                    For Each oraExpr In oraList
                                        ' Each entry is trimmed before splitting on "=", so " Data
                                        ' Source=ORCL" gives the two parts "Data Source" and
                                        ' "ORCL". An entry with no "=" or with more than one "="
                                        ' gives a count other than 2 and is skipped.
                                        oraParts = Split(oraExpr.Trim, "=")
                                        If oraParts.Length = 2 Then
                                            ' The key must equal DATA SOURCE in upper case, with
                                            ' no spaces around it, since only the value part is
                                            ' trimmed. The first matching entry sets
                                            ' DataSourceOracle and ends the scan. If no entry
                                            ' matches, DataSourceOracle is left unchanged.
                                            If oraParts(0).ToUpper = "DATA SOURCE" Then
                                                curServer.DataSourceOracle = oraParts(1).Trim

                                                Exit For
                                            End If
                                        End If
                                    Next
                                End If

                            End If
                        End If
                    End If

                    'ERROR messaging
                    If Not userName = "" Then
                        ' The connect and the follow-up lookup are the same as in Cube, except
                        ' that curServer may be the reused wRServer rather than a fresh object.
                        IsConnectOk = ConnectToServer(curServer, _
                                                      MyCubeName, _
                                                      userName, _
                                                      password, _
                                                      MyErrorInfo)

                        If IsConnectOk Then
                            If Not curServer Is Nothing Then
                                If Not curServer.Databases(MyDatabaseName) Is Nothing Then
                                    If Not curServer.Databases(MyDatabaseName).Cubes(MyCubeName) Is Nothing Then
                                        returnCube = curServer.Databases(MyDatabaseName).Cubes(MyCubeName)
                                    Else
                                        errDesc = "' " & MyCubeName & "' " & vbCrLf
                                        errDesc &= "could not be found in this database ' " & MyDatabaseName & " '" & vbCrLf
                                        errDesc &= " for this connected server ' " & MyNetworkName & " '"

                                        MyErrorInfo = New ApplicationError(ErrorTypeEnum.SystemDbError, _
                                                                           ErrorSeverityEnum.Error, _
                                                                           1000, _
                                                                           errDesc, _
                                                                           "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", _
                                                                           "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                                        Return Nothing
                                    End If
                                Else
                                    errDesc = "' " & MyDatabaseName & "' " & vbCrLf
                                    errDesc &= "could not be found for this connected server ' " & MyNetworkName & " '"
                                    MyErrorInfo = New ApplicationError(ErrorTypeEnum.SystemDbError, _
                                                                       ErrorSeverityEnum.Error, _
                                                                       1000, _
                                                                       errDesc, _
                                                                       "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", _
                                                                       "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                                    Return Nothing
                                End If
                            End If
                        Else
                            'not connected to the server
                            Return Nothing
                        End If
                    Else
                        ' With no user name, the overload without credentials is used, as in Cube.
                        IsConnectOk = ConnectToServer(curServer, _
                                                      MyCubeName, _
                                                      MyErrorInfo)

                        If IsConnectOk Then
                            If Not curServer Is Nothing Then
                                If Not curServer.Databases(MyDatabaseName) Is Nothing Then
                                    If Not curServer.Databases(MyDatabaseName).Cubes(MyCubeName) Is Nothing Then
                                        returnCube = curServer.Databases(MyDatabaseName).Cubes(MyCubeName)
                                        userid = ""
                                    Else
                                        errDesc = "' " & MyCubeName & "' " & vbCrLf
                                        errDesc &= "could not be found in this database ' " & MyDatabaseName & " '" & vbCrLf
                                        errDesc &= " for this connected server ' " & MyNetworkName & " '"

                                        MyErrorInfo = New ApplicationError(ErrorTypeEnum.SystemDbError, _
                                                                           ErrorSeverityEnum.Error, _
                                                                           1000, _
                                                                           errDesc, _
                                                                           "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", _
                                                                           "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                                        Return Nothing
                                    End If
                                Else
                                    errDesc = "' " & MyDatabaseName & "' " & vbCrLf
                                    errDesc &= "could not be found for this connected server ' " & MyNetworkName & " '"
                                    MyErrorInfo = New ApplicationError(ErrorTypeEnum.SystemDbError, _
                                                                       ErrorSeverityEnum.Error, _
                                                                       1000, _
                                                                       errDesc, _
                                                                       "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", _
                                                                       "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                                    Return Nothing
                                End If
                            End If
                        Else
                            'not connected to the server
                            Return Nothing
                        End If
                    End If
                End If

                ' The final step is the same as in Cube. The cube is returned only when its
                ' Database is connected or Database.Connect succeeds, and Nothing is returned
                ' otherwise.
                If Not returnCube Is Nothing Then
                    If Not returnCube.Database.IsConnected Then
                        IsConnectOk = returnCube.Database.Connect(MyErrorInfo)
                    Else
                        IsConnectOk = True
                    End If
                    If IsConnectOk Then
                        Dim cubeDimensions As Dimensions = returnCube.Dimensions
                        Return returnCube
                    Else
                        Return Nothing
                    End If
                Else
                    Return Nothing
                End If

            End If

        End Get
    End Property

#End Region

End Class
