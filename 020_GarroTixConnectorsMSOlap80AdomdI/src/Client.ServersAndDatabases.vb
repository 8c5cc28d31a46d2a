' Resolves server, database and cube entries held in mvarServers from a network name, and rewrites
' connection settings across Me.Connections and the registered client. Names with an "ORACLE:",
' "MONDRIAN:", "ESSBASE:" or "TM1COGNOS:" prefix go to per-prefix scans. These scans cut the
' prefix off by its character count and compare the rest with each server's network name, after
' removing any trailing password. Other names use the collection's keyed indexer. Server and the
' Server_* scans return Nothing for a matched server that is not connected, except for Mondrian-
' and Oracle-typed servers found by key; GetServer's keyed path and the GetServer_* scans make no
' connection check. Each server lookup swallows exceptions and, when nothing is found for a name
' starting with "*", returns a wildcard placeholder Server.
Imports System.XML
Imports System.Xml.XPath
Imports GarroTix.LogMgr.LogEntry
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.ErrorManagement

Partial Public Class Client

    ''' <summary>
    ''' Walks every connection in Me.Connections and renames those whose server, database and cube
    ''' all match the find values, compared case-insensitively. A find value of "*" matches any
    ''' connection and also turns the matching New* replacement into "*". An omitted find value is
    ''' an empty string, so it matches only connections whose corresponding name is empty. After the
    ''' loop, the registered client receives the same six values.
    ''' </summary>
    Public Function ChangeConnection(Optional ByVal MyFindServer As String = "", Optional ByVal MyFindDatabase As String = "", Optional ByVal MyFindCube As String = "", Optional ByVal MyReplaceServer As String = "", Optional ByVal MyReplaceDatabase As String = "", Optional ByVal MyReplaceCube As String = "") As Boolean
        Dim retVal As Boolean = False
        ' A single instance is handed to every RenameChangeConnection call in the loop, so each
        ' matched connection is renamed with the same error-info variable.
        Dim LastErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
        For Each Connection As Connection In Me.Connections
            ' These copies are reset for every connection, and the "*" substitutions below change
            ' only these copies; the caller's original replacement values are still passed
            ' alongside.
            Dim NewReplaceServer As String = MyReplaceServer
            Dim NewReplaceDataBase As String = MyReplaceDatabase
            Dim NewReplaceCube As String = MyReplaceCube
            Dim Server As Boolean = False
            Dim DatabaseFound As Boolean = False
            Dim Cube As Boolean = False
            ' Example: MyFindServer "*" with MyReplaceServer "srvB" marks every connection's
            ' server as matched and passes both "srvB" and "*" on to the rename.
            If MyFindServer = "*" Then
                NewReplaceServer = "*"
                Server = True
            Else
                If MyFindServer.ToUpper.Equals(Connection.ServerName.ToUpper) Then
                    Server = True
                End If
            End If
            If MyFindDatabase = "*" Then
                NewReplaceDataBase = "*"
                DatabaseFound = True
            Else
                If MyFindDatabase.ToUpper.Equals(Connection.DatabaseName.ToUpper) Then
                    DatabaseFound = True
                End If
            End If
            If MyFindCube = "*" Then
                NewReplaceCube = "*"
                Cube = True
            Else
                If MyFindCube.ToUpper.Equals(Connection.CubeName.ToUpper) Then
                    Cube = True
                End If
            End If
            ' All three parts must match; a connection matching only on server and database is
            ' left untouched.
            If Server AndAlso DatabaseFound AndAlso Cube Then
                ' The caller's replacement values and the possibly "*"-substituted ones are both
                ' passed, together with the connection's current name.
                RenameChangeConnection(Connection, Connection.Name, LastErrorInfo, MyReplaceServer, MyReplaceDatabase, MyReplaceCube, NewReplaceServer, NewReplaceDataBase, NewReplaceCube)
                retVal = True
            End If
        Next
        ' This assignment replaces the flag set in the loop, so the returned value is the
        ' registered client's result whatever the loop found.
        retVal = Me.RegisteredClient.ChangeConnection(MyFindServer, MyFindDatabase, MyFindCube, MyReplaceServer, MyReplaceDatabase, MyReplaceCube)
        Return retVal
    End Function

    ''' <summary>
    ''' Forwards to the registered client and discards any exception it throws, so a failure gives
    ''' the caller no signal.
    ''' </summary>
    Public Sub ClearRegistry()
        Try
            Me.RegisteredClient.ClearRegistry()
        Catch exc As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Default indexer of Client, so Client(name) resolves here. Oracle-style names go to
    ''' Server_Oracle with the database name, and that property also requires a live connection.
    ''' Every other name uses the keyed indexer of mvarServers with no connection check, and
    ''' MyDBName and MyCubeName then play no part.
    ''' </summary>
    Default Public ReadOnly Property GetServer(ByVal MyNetworkName As String, Optional ByVal MyDBName As String = "", Optional ByVal MyCubeName As String = "") As Server
        Get
            Dim retServer As Server = Nothing
            Dim curServer As String = ""
            Try
                ' The "ORACLE:" test is case-sensitive while the "M4OXmlaWebService" test is not.
                ' A name holding the marker but lacking the "ORACLE:" prefix reaches
                ' Server_Oracle, whose scan runs only for that prefix, so it comes back Nothing
                ' unless it starts with "*".
                If MyNetworkName.StartsWith("ORACLE:") _
                Or MyNetworkName.ToUpper.Contains("M4OXmlaWebService".ToUpper) Then
                    Return Server_Oracle(MyNetworkName, MyDBName, MyCubeName)
                End If
                ' An exception from the keyed lookup is swallowed and leaves retServer Nothing,
                ' which then falls through to the wildcard check.
                retServer = mvarServers(MyNetworkName)
            Catch
            End Try
            If retServer Is Nothing Then
                ' A name starting with "*" yields a new placeholder Server built on each call. All
                ' its text fields are "*", it is dated today with origin None, it has no parent,
                ' and it is not added to mvarServers.
                If MyNetworkName.StartsWith("*") Then
                    retServer = New Server(Nothing, "*", "*", "*", "*", Date.Today, "*", OlapOriginTypeEnum.None, "", "", "", "") With {.Name = "*"}
                End If
            End If

            Return retServer
        End Get
    End Property

    ''' <summary>
    ''' Reduces a connection-string-like value to its bare server part: every "DATA SOURCE=" and
    ''' "ORACLE:" is removed in any case, then everything from ";USER ID=" or ";PWD=" onward is cut
    ''' off. Example: "Data Source=Srv1;User ID=u;Pwd=p" becomes "Srv1;User ID=u;Pwd=p" after the
    ''' replacements and "Srv1" after the first split; the ";PWD=" step then finds nothing to cut.
    ''' </summary>
    Private Function ClearServerName(ByVal serverName As String) As String
        If serverName.ToUpper.Contains("DATA SOURCE=") _
        Or serverName.ToUpper.Contains("ORACLE:") Then
            If serverName.ToUpper.Contains("DATA SOURCE=") Then
                ' Replace with start 1, count -1 and CompareMethod.Text removes every occurrence,
                ' whatever its case.
                serverName = Replace(serverName, "DATA SOURCE=", "", 1, -1, CompareMethod.Text)
            End If
            If serverName.ToUpper.Contains("ORACLE:") Then
                serverName = Replace(serverName, "ORACLE:", "", 1, -1, CompareMethod.Text)
            End If
        End If
        If serverName.ToUpper.Contains(";USER ID=") Then
            ' Only the part before the first separator is kept; a value that begins with the
            ' separator becomes an empty string.
            Dim aryString() As String = Split(serverName, ";USER ID=", -1, CompareMethod.Text)
            If aryString.Length > 0 Then
                serverName = aryString(0)
            End If
        End If
        ' Runs after the user-id cut, so it changes the value only when ";PWD=" comes before
        ' ";USER ID=" or appears without it.
        If serverName.ToUpper.Contains(";PWD=") Then
            Dim aryString() As String = Split(serverName, ";PWD=", -1, CompareMethod.Text)
            If aryString.Length > 0 Then
                serverName = aryString(0)
            End If
        End If
        Return serverName
    End Function

    ''' <summary>
    ''' Returns the first server in mvarServers that meets two tests, without any connection check.
    ''' Its network name, minus a trailing password, must equal MyNetworkName without its first 7
    ''' characters (the length of "ORACLE:"), compared case-insensitively. Its DataBaseToConnect
    ''' must equal MyDBName in any case. The prefix is removed by length only and is not verified
    ''' here.
    ''' </summary>
    Private ReadOnly Property GetServer_Oracle(ByVal MyNetworkName As String, Optional ByVal MyDBName As String = "", Optional ByVal MyCubeName As String = "") As Server
        Get

            Dim retServer As Server = Nothing
            Dim curServer As String = ""
            Try
                For i = 0 To mvarServers.Count - 1
                    retServer = Nothing
                    ' This password test is case-sensitive. When it holds, as many characters as
                    ' the password has are dropped from the end of the name, e.g. NetworkName
                    ' "dbhost1pw" with password "pw" gives "dbhost1".
                    If Not String.IsNullOrEmpty(mvarServers(i).PassWordstring) AndAlso mvarServers(i).NetworkName.Contains(mvarServers(i).PassWordstring) Then
                        curServer = mvarServers(i).NetworkName.Substring(0, mvarServers(i).NetworkName.Length - mvarServers(i).PassWordstring.Length)
                    Else
                        curServer = mvarServers(i).NetworkName
                    End If
                    ' A MyNetworkName shorter than 7 characters makes Substring throw; the catch
                    ' ends the scan with retServer Nothing.
                    If curServer.ToLower = MyNetworkName.Substring(7, MyNetworkName.Length - 7).ToLower Then
                        retServer = mvarServers(i)
                        If retServer.DataBaseToConnect.ToUpper = MyDBName.ToUpper Then
                            Return retServer
                        End If
                    End If
                    ' A server that matched by name but not by database is dropped, so later
                    ' servers with the same name still get a chance.
                    retServer = Nothing
                Next i
            Catch exc As Exception

            End Try
            If retServer Is Nothing Then
                If MyNetworkName.StartsWith("*") Then
                    retServer = New Server(Nothing, "*", "*", "*", "*", Date.Today, "*", OlapOriginTypeEnum.None, "", "", "", "") With {.Name = "*"}
                End If
            End If

            Return retServer
        End Get
    End Property

    ''' <summary>
    ''' Works like GetServer_Oracle but removes 9 characters, the length of "MONDRIAN:", before
    ''' comparing.
    ''' </summary>
    Private ReadOnly Property GetServer_Mondrian(ByVal MyNetworkName As String, Optional ByVal MyDBName As String = "", Optional ByVal MyCubeName As String = "") As Server
        Get

            Dim retServer As Server = Nothing
            Dim curServer As String = ""
            Try
                For i = 0 To mvarServers.Count - 1
                    retServer = Nothing
                    If Not String.IsNullOrEmpty(mvarServers(i).PassWordstring) AndAlso mvarServers(i).NetworkName.Contains(mvarServers(i).PassWordstring) Then
                        curServer = mvarServers(i).NetworkName.Substring(0, mvarServers(i).NetworkName.Length - mvarServers(i).PassWordstring.Length)
                    Else
                        curServer = mvarServers(i).NetworkName
                    End If
                    ' Example: "MONDRIAN:olap2" compares "olap2" with each stripped network name
                    ' in lower case.
                    If curServer.ToLower = MyNetworkName.Substring(9, MyNetworkName.Length - 9).ToLower Then
                        retServer = mvarServers(i)
                        If retServer.DataBaseToConnect.ToUpper = MyDBName.ToUpper Then
                            Return retServer
                        End If
                    End If
                    retServer = Nothing
                Next i
            Catch exc As Exception

            End Try
            If retServer Is Nothing Then
                If MyNetworkName.StartsWith("*") Then
                    retServer = New Server(Nothing, "*", "*", "*", "*", Date.Today, "*", OlapOriginTypeEnum.None, "", "", "", "") With {.Name = "*"}
                End If
            End If

            Return retServer
        End Get
    End Property

    ''' <summary>
    ''' Works like GetServer_Oracle but removes 8 characters, the length of "ESSBASE:", before
    ''' comparing.
    ''' </summary>
    Private ReadOnly Property GetServer_Essbase(ByVal MyNetworkName As String, Optional ByVal MyDBName As String = "", Optional ByVal MyCubeName As String = "") As Server
        Get

            Dim retServer As Server = Nothing
            Dim curServer As String = ""
            Try
                For i = 0 To mvarServers.Count - 1
                    retServer = Nothing
                    If Not String.IsNullOrEmpty(mvarServers(i).PassWordstring) AndAlso mvarServers(i).NetworkName.Contains(mvarServers(i).PassWordstring) Then
                        curServer = mvarServers(i).NetworkName.Substring(0, mvarServers(i).NetworkName.Length - mvarServers(i).PassWordstring.Length)
                    Else
                        curServer = mvarServers(i).NetworkName
                    End If
                    ' Example: "ESSBASE:ess1" compares "ess1"; a name shorter than 8 characters
                    ' throws here and the lookup falls back to the wildcard check.
                    If curServer.ToLower = MyNetworkName.Substring(8, MyNetworkName.Length - 8).ToLower Then
                        retServer = mvarServers(i)
                        If retServer.DataBaseToConnect.ToUpper = MyDBName.ToUpper Then
                            Return retServer
                        End If
                    End If
                    retServer = Nothing
                Next i
            Catch exc As Exception

            End Try
            If retServer Is Nothing Then
                If MyNetworkName.StartsWith("*") Then
                    retServer = New Server(Nothing, "*", "*", "*", "*", Date.Today, "*", OlapOriginTypeEnum.None, "", "", "", "") With {.Name = "*"}
                End If
            End If

            Return retServer
        End Get
    End Property

    ''' <summary>
    ''' Works like GetServer_Oracle but removes 10 characters, the length of "TM1COGNOS:", before
    ''' comparing.
    ''' </summary>
    Private ReadOnly Property GetServer_TM1Cognos(ByVal MyNetworkName As String, Optional ByVal MyDBName As String = "", Optional ByVal MyCubeName As String = "") As Server
        Get

            Dim retServer As Server = Nothing
            Dim curServer As String = ""
            Try
                For i = 0 To mvarServers.Count - 1
                    retServer = Nothing
                    If Not String.IsNullOrEmpty(mvarServers(i).PassWordstring) AndAlso mvarServers(i).NetworkName.Contains(mvarServers(i).PassWordstring) Then
                        curServer = mvarServers(i).NetworkName.Substring(0, mvarServers(i).NetworkName.Length - mvarServers(i).PassWordstring.Length)
                    Else
                        curServer = mvarServers(i).NetworkName
                    End If
                    ' Example: "TM1COGNOS:tm1a" compares "tm1a" with each stripped network name.
                    If curServer.ToLower = MyNetworkName.Substring(10, MyNetworkName.Length - 10).ToLower Then
                        retServer = mvarServers(i)
                        If retServer.DataBaseToConnect.ToUpper = MyDBName.ToUpper Then
                            Return retServer
                        End If
                    End If
                    retServer = Nothing
                Next i
            Catch exc As Exception

            End Try
            If retServer Is Nothing Then
                If MyNetworkName.StartsWith("*") Then
                    retServer = New Server(Nothing, "*", "*", "*", "*", Date.Today, "*", OlapOriginTypeEnum.None, "", "", "", "") With {.Name = "*"}
                End If
            End If

            Return retServer
        End Get
    End Property

    ''' <summary>
    ''' Connection-aware lookup. Names with a "MONDRIAN:", "TM1COGNOS:" or "ESSBASE:" prefix in any
    ''' case go to the matching Server_* scan with an empty database name, so those scans accept
    ''' only a server holding a database whose name is empty. "ORACLE:" is matched case-sensitively
    ''' and scanned here with no database test. All other names use the keyed indexer.
    ''' </summary>
    Public ReadOnly Property Server(ByVal MyNetworkName As String, Optional ByVal MyDBName As String = "", Optional ByVal MyCubeName As String = "") As Server
        Get
            Dim retServer As Server = Nothing
            If MyNetworkName.ToUpper.StartsWith("MONDRIAN:") Then
                Return Server_Mondrian(MyNetworkName, "", "")
            ElseIf MyNetworkName.ToUpper.StartsWith("TM1COGNOS:") Then
                Return Server_TM1Cognos(MyNetworkName, "", "")
            ElseIf MyNetworkName.ToUpper.StartsWith("ESSBASE:") Then
                Return Server_Essbase(MyNetworkName, "", "")
            End If
            Dim curServer As String = ""
            Try
                If MyNetworkName.StartsWith("ORACLE:") Then
                    ' Unlike the GetServer_* scans, this password test compares both sides
                    ' upper-cased.
                    For i = 0 To mvarServers.Count - 1
                        ' This strips the password length when a password is set and the name
                        ' contains it.
                        If Not String.IsNullOrEmpty(mvarServers(i).PassWordstring) AndAlso mvarServers(i).NetworkName.ToUpper.Contains(mvarServers(i).PassWordstring.ToUpper) Then
                            curServer = mvarServers(i).NetworkName.Substring(0, mvarServers(i).NetworkName.Length - mvarServers(i).PassWordstring.Length)
                        Else
                            curServer = mvarServers(i).NetworkName
                        End If
                        ' Example: "ORACLE:ora1" compares "ora1" with each stripped network name
                        ' in lower case.
                        If curServer.ToLower = MyNetworkName.Substring(7, MyNetworkName.Length - 7).ToLower Then
                            retServer = mvarServers(i)
                            If retServer IsNot Nothing Then
                                ' The first server whose name matches ends the scan. If that
                                ' server is not connected, Nothing is returned without trying
                                ' later servers with the same name.
                                If Not retServer.IsConnected Then
                                    retServer = Nothing
                                End If
                                Exit For
                            End If
                        End If
                    Next i
                Else
                    ' A missing key leaves retServer Nothing here or throws into the catch; either
                    ' way the wildcard check follows.
                    retServer = mvarServers(MyNetworkName)
                    If retServer IsNot Nothing Then
                        ' Mondrian- and Oracle-typed servers are returned even when IsConnected is
                        ' false; servers of any other type must be connected.
                        If retServer.ServerType = OlapServerType.Mondrian Then
                        ElseIf retServer.ServerType = OlapServerType.Oracle Then
                        Else
                            If Not retServer.IsConnected Then
                                retServer = Nothing
                            End If
                        End If
                    End If
                End If
            Catch exc As Exception

            End Try
            If retServer Is Nothing Then
                If MyNetworkName.StartsWith("*") Then
                    retServer = New Server(Nothing, "*", "*", "*", "*", Date.Today, "*", OlapOriginTypeEnum.None, "", "", "", "") With {.Name = "*"}
                End If
            End If

            Return retServer
        End Get
    End Property

    ''' <summary>
    ''' Scans only when the name starts with "ORACLE:" (case-sensitive). For each server whose
    ''' stripped network name matches the rest of the name, its Databases collection is searched for
    ''' MyDBName in any case. The first hit ends the whole lookup, returning the server if it is
    ''' connected and Nothing if not. A name match without that database moves on to the next
    ''' server.
    ''' </summary>
    Private ReadOnly Property Server_Oracle(ByVal MyNetworkName As String, Optional ByVal MyDBName As String = "", Optional ByVal MyCubeName As String = "") As Server
        Get

            Dim retServer As Server = Nothing
            Dim curServer As String = ""
            Dim Connected As Boolean = False
            Try
                If MyNetworkName.StartsWith("ORACLE:") Then
                    For i = 0 To mvarServers.Count - 1
                        If Not String.IsNullOrEmpty(mvarServers(i).PassWordstring) AndAlso mvarServers(i).NetworkName.ToUpper.Contains(mvarServers(i).PassWordstring.ToUpper) Then
                            curServer = mvarServers(i).NetworkName.Substring(0, mvarServers(i).NetworkName.Length - mvarServers(i).PassWordstring.Length)
                        Else
                            curServer = mvarServers(i).NetworkName
                        End If
                        If curServer.ToLower = MyNetworkName.Substring(7, MyNetworkName.Length - 7).ToLower Then
                            retServer = mvarServers(i)
                            Connected = False
                            If retServer.Databases IsNot Nothing AndAlso retServer.Databases.Count > 0 Then
                                For j = 0 To retServer.Databases.Count - 1
                                    If retServer.Databases(j).Name.ToUpper = MyDBName.ToUpper Then
                                        If Not retServer.IsConnected Then
                                            retServer = Nothing
                                        End If
                                        ' Returning here skips the wildcard fallback, which cannot
                                        ' apply anyway because a name beginning "ORACLE:" never
                                        ' begins with "*".
                                        Return retServer
                                    End If
                                Next j
                            End If
                            ' Name matched but no database did, so the candidate is cleared and a
                            ' failed last candidate is not returned.
                            retServer = Nothing
                        End If
                    Next i
                End If
            Catch exc As Exception

            End Try
            If retServer Is Nothing Then
                If MyNetworkName.StartsWith("*") Then
                    retServer = New Server(Nothing, "*", "*", "*", "*", Date.Today, "*", OlapOriginTypeEnum.None, "", "", "", "") With {.Name = "*"}
                End If
            End If

            Return retServer
        End Get
    End Property

    ''' <summary>
    ''' Same as Server_Oracle but for the case-insensitive "MONDRIAN:" prefix of 9 characters.
    ''' </summary>
    Private ReadOnly Property Server_Mondrian(ByVal MyNetworkName As String, Optional ByVal MyDBName As String = "", Optional ByVal MyCubeName As String = "") As Server
        Get

            Dim retServer As Server = Nothing
            Dim curServer As String = ""
            Dim Connected As Boolean = False
            Try
                ' The prefix test upper-cases the name, so "mondrian:" is accepted too, unlike the
                ' case-sensitive "ORACLE:" test.
                If MyNetworkName.ToUpper.StartsWith("MONDRIAN:") Then
                    For i = 0 To mvarServers.Count - 1
                        If Not String.IsNullOrEmpty(mvarServers(i).PassWordstring) AndAlso mvarServers(i).NetworkName.ToUpper.Contains(mvarServers(i).PassWordstring.ToUpper) Then
                            curServer = mvarServers(i).NetworkName.Substring(0, mvarServers(i).NetworkName.Length - mvarServers(i).PassWordstring.Length)
                        Else
                            curServer = mvarServers(i).NetworkName
                        End If
                        ' Example: "Mondrian:cubes01" compares "cubes01", in lower case, with each
                        ' stripped network name.
                        If curServer.ToLower = MyNetworkName.Substring(9, MyNetworkName.Length - 9).ToLower Then
                            retServer = mvarServers(i)
                            Connected = False
                            If retServer.Databases IsNot Nothing AndAlso retServer.Databases.Count > 0 Then
                                For j = 0 To retServer.Databases.Count - 1
                                    If retServer.Databases(j).Name.ToUpper = MyDBName.ToUpper Then
                                        If Not retServer.IsConnected Then
                                            retServer = Nothing
                                        End If
                                        Return retServer
                                    End If
                                Next j
                            End If
                            retServer = Nothing
                        End If
                    Next i
                End If
            Catch exc As Exception

            End Try
            If retServer Is Nothing Then
                If MyNetworkName.StartsWith("*") Then
                    retServer = New Server(Nothing, "*", "*", "*", "*", Date.Today, "*", OlapOriginTypeEnum.None, "", "", "", "") With {.Name = "*"}
                End If
            End If

            Return retServer
        End Get
    End Property

    ''' <summary>
    ''' Same as Server_Oracle but for the case-insensitive "ESSBASE:" prefix of 8 characters.
    ''' </summary>
    Private ReadOnly Property Server_Essbase(ByVal MyNetworkName As String, Optional ByVal MyDBName As String = "", Optional ByVal MyCubeName As String = "") As Server
        Get

            Dim retServer As Server = Nothing
            Dim curServer As String = ""
            Dim Connected As Boolean = False
            Try
                ' The prefix is accepted in any case, e.g. "essbase:host".
                If MyNetworkName.ToUpper.StartsWith("ESSBASE:") Then
                    For i = 0 To mvarServers.Count - 1
                        If Not String.IsNullOrEmpty(mvarServers(i).PassWordstring) AndAlso mvarServers(i).NetworkName.ToUpper.Contains(mvarServers(i).PassWordstring.ToUpper) Then
                            curServer = mvarServers(i).NetworkName.Substring(0, mvarServers(i).NetworkName.Length - mvarServers(i).PassWordstring.Length)
                        Else
                            curServer = mvarServers(i).NetworkName
                        End If
                        ' Example: "ESSBASE:ess1" compares "ess1"; a server named "ess1" that
                        ' lacks the requested database is skipped.
                        If curServer.ToLower = MyNetworkName.Substring(8, MyNetworkName.Length - 8).ToLower Then
                            retServer = mvarServers(i)
                            Connected = False
                            If retServer.Databases IsNot Nothing AndAlso retServer.Databases.Count > 0 Then
                                For j = 0 To retServer.Databases.Count - 1
                                    If retServer.Databases(j).Name.ToUpper = MyDBName.ToUpper Then
                                        If Not retServer.IsConnected Then
                                            retServer = Nothing
                                        End If
                                        Return retServer
                                    End If
                                Next j
                            End If
                            retServer = Nothing
                        End If
                    Next i
                End If
            Catch exc As Exception

            End Try
            If retServer Is Nothing Then
                If MyNetworkName.StartsWith("*") Then
                    retServer = New Server(Nothing, "*", "*", "*", "*", Date.Today, "*", OlapOriginTypeEnum.None, "", "", "", "") With {.Name = "*"}
                End If
            End If

            Return retServer
        End Get
    End Property

    ''' <summary>
    ''' Same as Server_Oracle but for the case-insensitive "TM1COGNOS:" prefix of 10 characters.
    ''' </summary>
    Private ReadOnly Property Server_TM1Cognos(ByVal MyNetworkName As String, Optional ByVal MyDBName As String = "", Optional ByVal MyCubeName As String = "") As Server
        Get

            Dim retServer As Server = Nothing
            Dim curServer As String = ""
            Dim Connected As Boolean = False
            Try
                ' The prefix is accepted in any case, e.g. "tm1cognos:host".
                If MyNetworkName.ToUpper.StartsWith("TM1COGNOS:") Then
                    For i = 0 To mvarServers.Count - 1
                        If Not String.IsNullOrEmpty(mvarServers(i).PassWordstring) AndAlso mvarServers(i).NetworkName.ToUpper.Contains(mvarServers(i).PassWordstring.ToUpper) Then
                            curServer = mvarServers(i).NetworkName.Substring(0, mvarServers(i).NetworkName.Length - mvarServers(i).PassWordstring.Length)
                        Else
                            curServer = mvarServers(i).NetworkName
                        End If
                        ' Example: "TM1COGNOS:tm1a" compares "tm1a" with each stripped network
                        ' name.
                        If curServer.ToLower = MyNetworkName.Substring(10, MyNetworkName.Length - 10).ToLower Then
                            retServer = mvarServers(i)
                            Connected = False
                            If retServer.Databases IsNot Nothing AndAlso retServer.Databases.Count > 0 Then
                                For j = 0 To retServer.Databases.Count - 1
                                    If retServer.Databases(j).Name.ToUpper = MyDBName.ToUpper Then
                                        If Not retServer.IsConnected Then
                                            retServer = Nothing
                                        End If
                                        Return retServer
                                    End If
                                Next j
                            End If
                            retServer = Nothing
                        End If
                    Next i
                End If
            Catch exc As Exception

            End Try
            If retServer Is Nothing Then
                If MyNetworkName.StartsWith("*") Then
                    retServer = New Server(Nothing, "*", "*", "*", "*", Date.Today, "*", OlapOriginTypeEnum.None, "", "", "", "") With {.Name = "*"}
                End If
            End If

            Return retServer
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing at once when no servers are loaded. The server comes from GetServer, so for
    ''' non-Oracle names a server that is not connected still supplies its database. For
    ''' Oracle-style names, MyDatabaseName is passed on and the Oracle scan requires both that
    ''' database and a connection.
    ''' </summary>
    Public ReadOnly Property Database(ByVal MyNetworkName As String, ByVal MyDatabaseName As String) As Database
        Get
            If mvarServers Is Nothing Then
                Return Nothing
            ElseIf mvarServers.Count <= 0 Then
                Return Nothing
            End If

            Dim myServer As Server
            Dim GetServer_FromList As Boolean = True
            ' GetServer_FromList is fixed at True, so the GetServer branch is taken.
            If GetServer_FromList Then
                myServer = GetServer(MyNetworkName, MyDatabaseName, "")
            Else
                myServer = Server(MyNetworkName, MyDatabaseName, "")
            End If
            ' Nothing is returned both when no server is found and when the server holds no
            ' database by that name.
            If myServer IsNot Nothing AndAlso myServer.Databases(MyDatabaseName) IsNot Nothing Then
                Return myServer.Databases(MyDatabaseName)
            End If

            Return Nothing

        End Get
    End Property

    ''' <summary>
    ''' Checks server, database and cube in turn, returning False at the first missing level and
    ''' True only when the cube entry exists. The server comes from Server, so it must pass that
    ''' property's connection rules.
    ''' </summary>
    Public ReadOnly Property IsCubeAvailable(ByVal MyNetworkName As String, ByVal MyDatabaseName As String, ByVal MyCubeName As String) As Boolean

        Get
            If mvarServers Is Nothing Then
                Return False
            ElseIf mvarServers.Count <= 0 Then
                Return False
            End If

            ' Example: a plain name found by key whose server is not connected and is neither
            ' Mondrian- nor Oracle-typed makes Server return Nothing, so the result is False.
            Dim ServerCS As Server = Server(MyNetworkName, "", "")

            If ServerCS Is Nothing Then
                Return False
            End If

            Dim DatabaseCS As Database = ServerCS.Databases(MyDatabaseName)

            If DatabaseCS Is Nothing Then
                Return False
            End If

            ' Only the presence of the cube entry counts; nothing else about the cube is checked.
            Dim CubeCS As Cube = DatabaseCS.Cubes(MyCubeName)

            If CubeCS Is Nothing Then
                Return False
            End If

            Return True

        End Get
    End Property


    ''' <summary>
    ''' Looks the server up through GetServer with both database and cube names, then asks it for
    ''' its cached cube entry. True means IsCubeCashed returned an object. False covers four cases:
    ''' no servers loaded, no server found, no cached entry, or an empty server list.
    ''' </summary>
    Public ReadOnly Property IsCubeConnected(ByVal MyNetworkName As String, ByVal MyDatabaseName As String, ByVal MyCubeName As String) As Boolean

        Get
            If mvarServers Is Nothing Then
                Return False
            ElseIf mvarServers.Count <= 0 Then
                Return False
            End If

            Dim myServer As Server
            Dim GetServer_FromList As Boolean = True
            If GetServer_FromList Then
                ' As in Database, the GetServer path is taken, so a non-Oracle server need not be
                ' connected for this check to reach IsCubeCashed.
                myServer = GetServer(MyNetworkName, MyDatabaseName, MyCubeName)
            Else
                myServer = [Server](MyNetworkName, MyDatabaseName, MyCubeName)
            End If

            If myServer Is Nothing Then
                Return False
            End If

            ' A "*" name reaches this call on the wildcard placeholder rather than failing at the
            ' server check.
            If myServer.IsCubeCashed(MyDatabaseName, MyCubeName) Is Nothing Then
                Return False
            End If

            Return True

        End Get
    End Property

End Class
