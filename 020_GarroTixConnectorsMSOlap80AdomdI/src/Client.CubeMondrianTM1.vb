' Resolves a named cube on a Mondrian-style OLAP server for the Client class, and gives the
' TM1/Cognos path a stub that only warns the user. Cube_Modrian first looks the cube up on an
' already known server. When asked to connect and the cube is not found there, it gathers
' credentials from a supplied Connection, a matching entry in mvarConnections, a stored server
' password or a password dialog, then registers the server in mvarServers and calls
' ConnectToServer. ReturnUserID pulls a "User ID" value out of a semicolon-separated server name
' so that dialog can be prefilled. The class fields canceldByUser, PasswdSet, mvarServers and
' mvarConnections are shared with the rest of Client.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Common.Error
Imports GarroTix.Connectors.MSOlap80.ErrorInfo

Imports GarroTix.Orion.Core
Imports GarroTix.FileLibrary

Imports MD = Microsoft.AnalysisServices
Imports ADOMD = Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Partial Public Class Client


#Region "PRIVATE MEMBERS"

#End Region


#Region "PUBLIC PROPERTIES"

    ''' <summary>
    ''' Returns the cube or Nothing. With MyConnect False it only searches the server returned by
    ''' Server_Mondrian and never prompts or connects. With MyConnect True a cube already found on
    ''' that server is returned once its database is connected. Otherwise credentials are resolved
    ''' and a connection is attempted. Each Nothing result caused by a missing server, database or
    ''' cube is paired with a new ApplicationError of severity High and code 1000, whose text names
    ''' the missing level.
    ''' </summary>
    Private ReadOnly Property Cube_Modrian(ByVal MyNetworkName As String, _
                    ByVal MyDatabaseName As String, _
                    ByVal MyCubeName As String, _
                    ByVal MyErrorInfo As VirtualErrorInfoBase, Optional ByVal MyConnect As Boolean = True, _
                    Optional ByVal ConnectionToConnect As Connection = Nothing) As Cube
        Get

            Dim MyDatabase As Database = Nothing
            Dim MyServerL As Server = Nothing
            Dim MyServerG As Server = Nothing
            Dim MyCube As Cube = Nothing
            Dim errorstring As String = ""

            ' Cleared on entry so a cancel from an earlier call does not leak into this one.
            ' Callers can read it after a Nothing result to tell a user cancel apart from a lookup
            ' failure.
            canceldByUser = False

            ' With no server collection there is nowhere to register or search servers, so the
            ' property gives up before any prompt.
            If mvarServers Is Nothing Then
                Return Nothing
            End If
            If mvarServers.Count <= 0 Then
                Dim EditServerL As Server = Nothing
                Try
                    EditServerL = New Server(mvarServers.Client, MyNetworkName, "", MyNetworkName, "", Now, "", OlapOriginTypeEnum.None, "", "", "", "")
                    EditServerL.Name = MyNetworkName
                Catch ex As Exception
                End Try
            End If


            ' Two separate lookups: MyServerL is the server searched for the cube and later
            ' connected. MyServerG is used only as a source of a stored password and as a fallback
            ' server object when MyServerL is Nothing.
            MyServerL = Server_Mondrian(MyNetworkName, MyDatabaseName, MyCubeName)
            MyServerG = GetServer_Mondrian(MyNetworkName, MyDatabaseName, MyCubeName)

            ' Lookup-only mode. The checks run outermost first (server, then database, then cube),
            ' so the error text always names the first level that is missing.
            If MyConnect = False Then
                If Not MyServerL Is Nothing Then
                    If Not MyServerL.Databases(MyDatabaseName) Is Nothing Then
                        If Not MyServerL.Databases(MyDatabaseName).Cubes(MyCubeName) Is Nothing Then
                            MyCube = MyServerL.Databases(MyDatabaseName).Cubes(MyCubeName)
                            Return MyCube
                        Else
                            errorstring = "' " & MyCubeName & _
                                          "' " & vbCrLf & _
                                          "could not be found in this database ' " & MyDatabaseName & _
                                          " '" & vbCrLf & " for this connected server ' " & MyNetworkName & " '"
                            MyErrorInfo = New ApplicationError(ErrorTypeEnum.ApplicationError, ErrorSeverityEnum.High, 1000, _
                                errorstring, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                            Return Nothing
                        End If
                    Else
                        errorstring = "' " & MyDatabaseName & _
                                      "' " & vbCrLf & _
                                      "could not be found for this connected server ' " & MyNetworkName & " '"
                        MyErrorInfo = New ApplicationError(ErrorTypeEnum.ApplicationError, ErrorSeverityEnum.High, 1000, _
                            errorstring, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                        Return Nothing
                    End If
                Else
                    errorstring = "' " & MyNetworkName & _
                                  "'" & vbCrLf & _
                                  "could not be found in the connected servers collection"
                    MyErrorInfo = New ApplicationError(ErrorTypeEnum.ApplicationError, ErrorSeverityEnum.High, 1000, errorstring, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                    Return Nothing
                End If

            Else

                ' Connect mode with a known server: a missing database or cube here is final and
                ' returns at once. If the server itself is unknown, MyCube stays Nothing and
                ' control falls through to the credential and connect block below.
                If Not MyServerL Is Nothing Then
                    MyDatabase = MyServerL.Databases(MyDatabaseName)
                    If Not MyDatabase Is Nothing Then
                        MyCube = MyDatabase.Cubes(MyCubeName)
                        If MyCube Is Nothing Then
                            errorstring = "' " & MyCubeName & _
                                          "' " & vbCrLf & _
                                          "could not be found in this database ' " & MyDatabaseName & _
                                          " '" & vbCrLf & " for this connected server ' " & MyNetworkName & " '"
                            MyErrorInfo = New ApplicationError(ErrorTypeEnum.ApplicationError, ErrorSeverityEnum.High, 1000, _
                                errorstring, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                            Return Nothing
                        End If
                    Else
                        errorstring = "' " & MyDatabaseName & _
                                      "' " & vbCrLf & _
                                      "could not be found for this connected server ' " & MyNetworkName & " '"
                        MyErrorInfo = New ApplicationError(ErrorTypeEnum.ApplicationError, ErrorSeverityEnum.High, 1000, _
                            errorstring, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                        Return Nothing
                    End If
                End If

                ' Reached when the server was not known yet; a cube found on a known server skips
                ' straight to the database connect at the end.
                If MyCube Is Nothing Then
                    Dim conTOuSE As String = ""
                    Dim MyUser As String = String.Empty
                    Dim Apwd As String = String.Empty

                    Try
                        Dim MyConnection As Connection = Nothing
                        Dim PasswertWasSet As Boolean = False

                        ' A Connection passed in by the caller takes precedence over any stored
                        ' connection, and counts as "credentials available" even before its user
                        ' name is checked.
                        If Not ConnectionToConnect Is Nothing Then
                            PasswertWasSet = True
                            MyConnection = ConnectionToConnect
                        Else

                            If Not mvarConnections Is Nothing _
                                AndAlso mvarConnections.Count > 0 Then

                                ' Matching is case-insensitive on server, database and cube name
                                ' together; the first entry matching all three wins. If none
                                ' matches, PasswertWasSet stays False and the loop variable is not
                                ' used.
                                For Each MyConnection In mvarConnections
                                    If MyConnection.ServerName.ToUpper.Equals(MyNetworkName.ToUpper) _
                                        AndAlso MyConnection.DatabaseName.ToUpper.Equals(MyDatabaseName.ToUpper) _
                                        AndAlso MyConnection.CubeName.ToUpper.Equals(MyCubeName.ToUpper) _
                                    Then
                                        PasswertWasSet = True
                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                        ' Credentials from a Connection are used only when its user name is
                        ' non-blank and its server name starts with "MONDRIAN:" in upper case. Any
                        ' other matched connection leaves MyUser empty, which later selects the
                        ' ConnectToServer overload without user and password.
                        If PasswertWasSet Then
                            'Now We Have My Connection
                            If Not MyConnection Is Nothing _
                                AndAlso Not MyConnection.UserName.Trim.Equals("") _
                                AndAlso (MyConnection.ServerName.StartsWith("MONDRIAN:")) Then
                                Dim SeverPWWasSet As Boolean = False
                                MyUser = MyConnection.UserName

                                ' A stored password in the "PWD=value;" form is reduced to the
                                ' bare value. For example "PWD=abc;" drops its first 4 characters
                                ' and then the trailing ';', giving "abc". A stored string without
                                ' the prefix is used as is.
                                If Not MyServerG Is Nothing _
                                    AndAlso MyServerG.PassWordstring <> "" Then
                                    Apwd = MyServerG.PassWordstring
                                    If Apwd.StartsWith("PWD=") Then
                                        Apwd = Apwd.Substring(4, Apwd.Length - 4)
                                        If Apwd.EndsWith(";") Then
                                            Apwd = Apwd.Substring(0, Apwd.Length - 1)
                                        End If
                                    End If
                                    SeverPWWasSet = True
                                End If

                                ' The dialog is shown only when no stored password exists,
                                ' prefilled with the server, instance and user from the connection
                                ' so the user normally just types the password.
                                If Not SeverPWWasSet Then

                                    'Connect To A Server
                                    Dim passwd As New DialogPassword
                                    passwd.ServerName = MyNetworkName
                                    passwd.InstanceName = MyConnection.InstanceName
                                    passwd.UserName = MyUser
                                    passwd.InitMe()
                                    passwd.ShowDialog()

                                    ' PasswdSet is a class field, not a local; setting it here is
                                    ' what later allows the server to be added to mvarServers with
                                    ' these credentials.
                                    If passwd.DialogOk Then
                                        MyUser = passwd.UserName
                                        Apwd = passwd.Password
                                        PasswdSet = True
                                    Else
                                        MyUser = ""
                                        Apwd = ""

                                        canceldByUser = True
                                    End If

                                    passwd.Close()
                                    passwd.Dispose()
                                    passwd = Nothing
                                    ' Cancelling stops the whole lookup with Nothing and no error
                                    ' info; callers rely on canceldByUser to recognise this case.
                                    If canceldByUser Then Return Nothing
                                End If
                            End If
                        Else
                            ' No stored connection: a prompt is shown only for names starting with
                            ' "MONDRIAN:" (compared case-insensitively). Other names keep an empty
                            ' user and are connected without credentials.
                            If MyNetworkName.ToUpper.StartsWith("MONDRIAN:") Then
                                MyUser = ""
                                Dim passwd As New DialogPassword
                                passwd.ServerName = MyNetworkName
                                passwd.InstanceName = ""
                                ' Prefills the dialog with the "User ID" found inside the network
                                ' name itself, or an empty string if the name carries none.
                                MyUser = ReturnUserID(MyNetworkName)
                                passwd.UserName = MyUser
                                passwd.InitMe()
                                passwd.ShowDialog()

                                If passwd.DialogOk Then
                                    MyUser = passwd.UserName
                                    Apwd = passwd.Password
                                    PasswdSet = True
                                Else
                                    MyUser = ""
                                    canceldByUser = True
                                End If

                                passwd.Close()
                                passwd.Dispose()
                                passwd = Nothing
                                If canceldByUser Then Return Nothing

                            End If
                        End If
                    Catch ex As Exception
                        ' Any exception during credential gathering, including from the dialog, is
                        ' swallowed. The empty user makes the code fall back to connecting without
                        ' credentials instead of failing the call.
                        MyUser = String.Empty
                    End Try

                    ' Ensures there is a server object to connect. A brand-new Server is built
                    ' from the names and resolved user, while an existing MyServerG is reused and
                    ' given the resolved credentials.
                    If MyServerL Is Nothing Then
                        If MyServerG Is Nothing Then
                            MyServerL = New Server(Me, MyNetworkName, "", MyNetworkName, "", Now, "0", OlapOriginTypeEnum.None, MyUser, MyDatabaseName, MyCubeName, "")
                        Else
                            MyServerL = MyServerG
                            MyServerL.Pswd = Apwd
                            MyServerL.UserID = MyUser
                        End If
                    End If

                    ' The server is registered in mvarServers only when a password was obtained in
                    ' this or an earlier call. A server built without credentials is connected
                    ' below but not added to the collection.
                    If Not MyServerL Is Nothing AndAlso PasswdSet Then

                        MyServerL.Pswd = Apwd
                        MyServerL.UserID = MyUser
                        mvarServers.Add(MyServerL)
                        If MyServerL.IsMondrian Then
                            'Set Datasource
                            Dim DataSource As String = MyServerL.MondrianNetworkName
                            ' The check looks for "MONDRIAN" without the colon, but 9 characters
                            ' are removed, which is the length of "MONDRIAN:". So the prefix must
                            ' include the colon for the remainder to start cleanly.
                            If MyServerL.MondrianNetworkName.StartsWith("MONDRIAN") Then
                                DataSource = DataSource.Substring(9)
                            End If
                            ' Scans "key=value" pairs for the data source. For example
                            ' "MONDRIAN:Data Source=host1;User ID=u" becomes "Data
                            ' Source=host1;User ID=u", and the pair "Data Source=host1" yields
                            ' "host1". Pairs with spaces around '=' or with extra '=' in the value
                            ' are skipped, because the key must equal exactly "DATA SOURCE" and
                            ' the split must give two parts.
                            Dim setting() As String = Split(DataSource, ";")
                            If setting.Length > 0 Then
                                For Each item As String In setting
                                    Dim SubSetting() As String = Split(item.Trim, "=")
                                    If SubSetting.Length = 2 Then
                                        If SubSetting(0).ToUpper = "DATA SOURCE" Then
                                            MyServerL.DataSourceOracle = SubSetting(1).Trim
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If

                    ' The overload is chosen by whether a user name was resolved. An empty user
                    ' means the server is connected with whatever credentials it already holds.
                    If Not MyUser = "" Then

                        ' A failed connect returns Nothing without building a new error here. On
                        ' success the same database-then-cube lookup as above is repeated against
                        ' the now populated server.
                        If ConnectToServer(MyServerL, MyCubeName, MyUser, Apwd, MyErrorInfo) Then
                            If Not MyServerL Is Nothing Then
                                If Not MyServerL.Databases(MyDatabaseName) Is Nothing Then
                                    If Not MyServerL.Databases(MyDatabaseName).Cubes(MyCubeName) Is Nothing Then
                                        MyCube = MyServerL.Databases(MyDatabaseName).Cubes(MyCubeName)
                                    Else
                                        errorstring = "' " & MyCubeName & _
                                                      "' " & vbCrLf & _
                                                      "could not be found in this database ' " & MyDatabaseName & _
                                                      " '" & vbCrLf & " for this connected server ' " & MyNetworkName & " '"
                                        MyErrorInfo = New ApplicationError(ErrorTypeEnum.ApplicationError, ErrorSeverityEnum.High, 1000, _
                                            errorstring, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                                        Return Nothing
                                    End If
                                Else
                                    errorstring = "' " & MyDatabaseName & _
                                                  "' " & vbCrLf & _
                                                  "could not be found for this connected server ' " & MyNetworkName & " '"
                                    MyErrorInfo = New ApplicationError(ErrorTypeEnum.ApplicationError, ErrorSeverityEnum.High, 1000, _
                                        errorstring, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")

                                    Return Nothing
                                End If
                            End If
                        Else
                            Return Nothing
                        End If
                    Else
                        If (ConnectToServer(MyServerL, MyCubeName, MyErrorInfo)) Then
                            If Not MyServerL Is Nothing Then
                                If Not MyServerL.Databases(MyDatabaseName) Is Nothing Then
                                    If Not MyServerL.Databases(MyDatabaseName).Cubes(MyCubeName) Is Nothing Then
                                        MyCube = MyServerL.Databases(MyDatabaseName).Cubes(MyCubeName)
                                        errorstring = ""
                                    Else
                                        errorstring = "' " & MyCubeName & _
                                                      "' " & vbCrLf & _
                                                      "could not be found in this database ' " & MyDatabaseName & _
                                                      " '" & vbCrLf & " for this connected server ' " & MyNetworkName & " '"
                                        MyErrorInfo = New ApplicationError(ErrorTypeEnum.ApplicationError, ErrorSeverityEnum.High, 1000, _
                                            errorstring, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                                        Return Nothing
                                    End If
                                Else
                                    errorstring = "' " & MyDatabaseName & _
                                                  "' " & vbCrLf & _
                                                  "could not be found for this connected server ' " & MyNetworkName & " '"
                                    MyErrorInfo = New ApplicationError(ErrorTypeEnum.ApplicationError, ErrorSeverityEnum.High, 1000, _
                                        errorstring, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")

                                    Return Nothing
                                End If
                            End If
                        Else
                            Return Nothing
                        End If

                    End If

                End If
                ' Whichever path found the cube, its database must also be connected before the
                ' cube is handed out. Database.Connect is called only when IsConnected is False,
                ' so an open database is not reconnected.
                If Not MyCube Is Nothing Then
                    Dim Started As Boolean
                    If MyCube.Database.IsConnected Then
                        Started = True
                    Else
                        Started = MyCube.Database.Connect(MyErrorInfo)
                    End If

                    ' Returns Nothing if the database connect fails, so callers never receive a
                    ' cube whose database is not connected.
                    If Started Then
                        Dim cubeDimensions As Dimensions = MyCube.Dimensions
                        Return MyCube
                    Else
                        Return Nothing
                    End If
                Else
                    Return Nothing
                End If

            End If
        End Get
    End Property


    ''' <summary>
    ''' Takes the same arguments as Cube_Modrian but ignores them all. It always shows a modal
    ''' warning and returns Nothing, so any caller on a UI thread is blocked until the box is
    ''' dismissed.
    ''' </summary>
    Private ReadOnly Property Cube_TM1Cognos(ByVal MyNetworkName As String, _
                    ByVal MyDatabaseName As String, _
                    ByVal MyCubeName As String, _
                    ByVal MyErrorInfo As VirtualErrorInfoBase, Optional ByVal MyConnect As Boolean = True, _
                    Optional ByVal ConnectionToConnect As Connection = Nothing) As Cube
        Get
            Dim pmessage As String = ""
            pmessage = "TM1Cognos is not supported in this version of CubePlayer"

            MessageBox.Show(pmessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns the trimmed value of the first "User ID=value" pair in a semicolon-separated server
    ''' name, or "" when none is found. The key is matched case-insensitively. It parses the same
    ''' string in four passes, each after optionally removing a product prefix, and a later pass
    ''' that finds a value overwrites the result of an earlier one.
    ''' </summary>
    Private Function ReturnUserID(ByVal srv As String) As String
        ReturnUserID = ""

        Dim mstrServer As String = srv
        ' The prefix checks are case-sensitive and cut a fixed length (7, 9, 8, 10) meant to
        ' include one separator after the word. A name that is exactly the prefix word with
        ' nothing after it would make Substring throw.
        If srv.StartsWith("ORACLE") Then
            mstrServer = mstrServer.Substring(7)
        End If

        ' Without a prefix cut, the first pair still carries the prefix. For example
        ' "MONDRIAN:User ID=analyst;Data Source=h" gives the key "MONDRIAN:User ID", which does
        ' not match, so only the Mondrian pass below finds the value.
        Dim setting() As String = Split(mstrServer, ";")

        If setting.Length > 0 Then
            For Each item As String In setting
                Dim SubSetting() As String = Split(item.Trim, "=")
                If SubSetting.Length = 2 Then
                    If SubSetting(0).ToUpper = "USER ID" Then
                        ReturnUserID = SubSetting(1).Trim
                        Exit For
                    End If
                End If
            Next
        End If

        ' mstrServer is reduced cumulatively, so a name starting with one prefix is cut only once.
        ' In the example above this pass yields "User ID=analyst;Data Source=h" and returns
        ' "analyst". The later passes re-parse the same text and find the same value.
        If srv.StartsWith("MONDRIAN") Then
            mstrServer = mstrServer.Substring(9)
        End If
        setting = Split(mstrServer, ";")

        If setting.Length > 0 Then
            For Each item As String In setting
                Dim SubSetting() As String = Split(item.Trim, "=")
                If SubSetting.Length = 2 Then
                    If SubSetting(0).ToUpper = "USER ID" Then
                        ReturnUserID = SubSetting(1).Trim
                        Exit For
                    End If
                End If
            Next
        End If

        ' For names without an ESSBASE prefix this pass re-reads the current string unchanged, so
        ' it can only confirm or repeat a value an earlier pass already found.
        If srv.StartsWith("ESSBASE") Then
            mstrServer = mstrServer.Substring(8)
        End If
        setting = Split(mstrServer, ";")

        If setting.Length > 0 Then
            For Each item As String In setting
                Dim SubSetting() As String = Split(item.Trim, "=")
                If SubSetting.Length = 2 Then
                    If SubSetting(0).ToUpper = "USER ID" Then
                        ReturnUserID = SubSetting(1).Trim
                        Exit For
                    End If
                End If
            Next
        End If

        ' The TM1COGNOS cut is 10 characters, the prefix length plus one separator. A name without
        ' any known prefix is parsed whole in all four passes.
        If srv.StartsWith("TM1COGNOS") Then
            mstrServer = mstrServer.Substring(10)
        End If

        setting = Split(mstrServer, ";")

        If setting.Length > 0 Then
            For Each item As String In setting
                Dim SubSetting() As String = Split(item.Trim, "=")
                If SubSetting.Length = 2 Then
                    If SubSetting(0).ToUpper = "USER ID" Then
                        ReturnUserID = SubSetting(1).Trim
                        Exit For
                    End If
                End If
            Next
        End If

    End Function

#End Region

End Class
