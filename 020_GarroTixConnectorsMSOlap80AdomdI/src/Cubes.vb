' Caches the cubes of one Database in the inherited List and loads cubes from Analysis Services
' through ADOMD.NET when a requested name is not cached yet. The string indexer drives this flow.
' It checks the cache case-insensitively, points the server's active connection at this database,
' and opens an OLAP connection with the database as Initial Catalog. It then wraps the cube
' definition in a Cube, reading its type and base cube from schema properties, and adds it to the
' cache. A reserved name loads every cube at once instead of a single one.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Session
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Utility
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

''' <summary>Kolekcije se sastaje od kocki.</summary>
Public Class Cubes
    Inherits BaseCollectionObject

    Dim mvarDatabase As Database

    Public Sub New(ByRef MyDatabase As Database)
        mvarDatabase = MyDatabase
    End Sub
    ''' <summary>
    ''' Appends only when no cached cube has exactly the same Name, returning Count - 1, and
    ''' otherwise returns IndexOf for the passed instance. The indexer calls this after building
    ''' each cube, so loading an already cached name does not grow the list.
    ''' </summary>
    Public Function Add(ByVal MyCategory As Cube) As Integer
        If Not CheckingExistingItem(MyCategory.Name) Then
            List.Insert(List.Count, MyCategory)
            Return Me.List.Count - 1
        Else
            Return IndexOf(MyCategory)
        End If
    End Function
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As Cube)
        List.Insert(MyIndex, MyCategory)
    End Sub
    Default Public ReadOnly Property Item(ByVal Index As Integer) As Cube
        Get
            Return CType(List.Item(Index), Cube)
        End Get
    End Property

    ''' <summary>
    ''' Case-insensitive linear search of the cache: both sides are lower-cased, so "Sales" and
    ''' "SALES" find the same cube. Returns Nothing when the name is absent.
    ''' </summary>
    Function GetByName(ByVal cubeName As String) As Cube
        Dim myEnum As IEnumerator = Me.GetEnumerator()
        While myEnum.MoveNext()
            If CType(myEnum.Current, Cube).Name.ToLower = cubeName.ToLower Then
                Return CType(myEnum.Current, Cube)
            End If
        End While
        Return Nothing
    End Function



    ''' <summary>
    ''' Returns Nothing when the OLAP connection is missing or not open, when no cube is found,
    ''' after the reserved all-cubes name has been processed, or when any step throws; in that last
    ''' case the exception first goes to Ostalo.E.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal MyNetworkName As String) As Cube
        Get
            Dim myNetworkNameLower As String = MyNetworkName.ToLower 'NAPOMENA: Nema razlike u SSASu da li kocka je 'Prodaja' ili 'pRoDajA'
            ' Any name starting with "*" returns a blank Cube of this database, which is neither
            ' looked up nor cached.
            If myNetworkNameLower.StartsWith("*") Then
                Return New Cube(Me.Database)
            End If
            Dim foundCube As Cube = Nothing
            Try
                System.Diagnostics.Debug.Print("Item as CUBE - Ušao sam !!!! Cubes.Item('{0}' (lower case) @{1}) ", MyNetworkName, DateTime.Now)
                ' Failures in the cache lookup or the connection check are swallowed, so loading
                ' from the server still proceeds.
                Try
                    foundCube = GetByName(myNetworkNameLower)

                    If Not foundCube Is Nothing Then
                        System.Diagnostics.Debug.Print("Item as CUBE - Našao sam kocku u cacheu !!!! Cubes.Item('{0}' (lower case) @{1}) ", MyNetworkName, DateTime.Now)
                        Return foundCube
                    End If
                    System.Diagnostics.Debug.Print("Item as CUBE - NISAM našao sam kocku u cacheu !!!! Cubes.Item('{0}' (lower case) @{1}) ", MyNetworkName, DateTime.Now)
                    ' Only prints a debug line; the result does not change what follows.
                    If Me.Server.IsConnected Then
                        System.Diagnostics.Debug.Print("Item as CUBE - Tvrdim da sam spojen još uvijek. ", MyNetworkName, DateTime.Now)
                    End If
                Catch ex As Exception
                End Try
                System.Diagnostics.Debug.Print("Item as CUBE - Mijenjam bazu da doðem na svoju, za to treba ŽIVU konekciju. ", MyNetworkName, DateTime.Now)
                ' Runs before every server load so the active connection points at this database.
                ' If it fails, the outer Catch logs the error and the indexer returns Nothing.
                Me.Server.ActiveConnection.ChangeDatabase((Me.Database.Name))
                System.Diagnostics.Debug.Print("Cubes.Item('{0}' (lower case) )@{1}) after change database to: {2}", MyNetworkName, DateTime.Now, Me.Database.Name)

                foundCube = Nothing

                Dim myErrorInfo As ErrorInfo.VirtualErrorInfoBase = Nothing


                ' Appends the database as Initial Catalog, so for a database named Sales the
                ' string ends in ";Initial Catalog=Sales". Error details land in myErrorInfo but
                ' are not examined; only the returned connection and its state decide whether to
                ' continue.
                Dim myOlapConnection As Session.Connection = Me.Server.GetOlapConnection("", Me.Server.ConnectionString & ";Initial Catalog=" & Me.Database.Name, -1, myErrorInfo)
                If myOlapConnection Is Nothing Then
                    Return Nothing
                End If
                If Not myOlapConnection.State = System.Data.ConnectionState.Open Then
                    Return Nothing
                End If
                Dim myAdomdConnection As AdomdConnection = myOlapConnection.OlapConnection

                ' The reserved name is compared after lower-casing, so any casing of it takes the
                ' all-cubes branch; every other name loads a single cube.
                If Not myNetworkNameLower = "daj_misve_kocke_koje_imash_12345" Then
                    ' Passes the name as the caller typed it, not the lowered copy, so case
                    ' handling is left to ADOMD.NET's own lookup.
                    Dim kocka As CubeDef = myAdomdConnection.Cubes(MyNetworkName)
                    If Not kocka Is Nothing Then
                        Dim NewCube As New Cube(Me.Database, kocka.Name)
                        System.Diagnostics.Debug.Print("Cubes.Item('{0}' (lower case) )@{1}) created cube!", MyNetworkName, DateTime.Now)
                        NewCube.Caption = kocka.Caption

                        ' IsCube starts as False and becomes True only for CubeType.Cube.
                        NewCube.IsCube = False
                        Select Case kocka.Type
                            Case Microsoft.AnalysisServices.AdomdClient.CubeType.Cube
                                NewCube.IsCube = True
                            Case Microsoft.AnalysisServices.AdomdClient.CubeType.Dimension
                                NewCube.IsCube = False
                            Case Microsoft.AnalysisServices.AdomdClient.CubeType.Unknown
                                NewCube.IsCube = False
                        End Select
                        ' The values are read by name from kocka.Properties rather than from prop,
                        ' and only the names listed below are handled.
                        If Not kocka.Properties Is Nothing AndAlso kocka.Properties.Count > 0 Then
                            Dim prop As Microsoft.AnalysisServices.AdomdClient.Property
                            Dim myEnumerator As System.Collections.IEnumerator = kocka.Properties.GetEnumerator
                            While myEnumerator.MoveNext()
                                prop = CType(myEnumerator.Current, Microsoft.AnalysisServices.AdomdClient.Property)
                                Select Case prop.Name
                                    Case "CUBE_TYPE"
                                        Dim cubeTypeName As String = CStr(kocka.Properties("CUBE_TYPE").Value)
                                        ' A CUBE_TYPE value outside these four leaves Type as the
                                        ' Cube constructor set it.
                                        Select Case cubeTypeName

                                            Case "CUBE"
                                                NewCube.Type = CubeType.Standard
                                            Case "DIMENSION"
                                                NewCube.Type = CubeType.Dimension

                                            Case "VIRTUAL CUBE"
                                                NewCube.Type = CubeType.Virtual

                                            Case "MEMORY CUBE"
                                                NewCube.Type = CubeType.Memory
                                        End Select
                                    Case "BASE_CUBE_NAME"
                                        ' A DBNull base cube leaves ParentCubeName untouched.
                                        ' Nothing or an empty text sets it to String.Empty, and
                                        ' anything else sets its text, e.g. "Sales" for a cube
                                        ' built on Sales.
                                        If Not IsDBNull(kocka.Properties("BASE_CUBE_NAME").Value) Then

                                            If kocka.Properties("BASE_CUBE_NAME").Value Is Nothing OrElse kocka.Properties("BASE_CUBE_NAME").Value.ToString = "" Then
                                                NewCube.ParentCubeName = String.Empty
                                            Else
                                                NewCube.ParentCubeName = kocka.Properties("BASE_CUBE_NAME").Value.ToString
                                            End If

                                        End If
                                    ' These three properties are recognised but set nothing.
                                    Case "IS_DRILLTHROUGH_ENABLED"
                                    Case "IS_LINKABLE"
                                    Case "IS_WRITE_ENABLED"

                                End Select
                            End While
                        End If

                        ' Add skips the cube if one with exactly this name is already cached, but
                        ' NewCube is still returned, so the caller may get an object other than
                        ' the cached one.
                        If Not NewCube Is Nothing Then
                            Add(NewCube)
                        End If
                        Return NewCube
                    End If
                Else

                    ' Reads cubes from the server's ActiveConnection, not from myOlapConnection,
                    ' and fills each one the same way as the single-cube branch.
                    For Each itemkocka As CubeDef In Me.Server.ActiveConnection.Cubes
                        ' Inside this branch the name is always the reserved one, so this test
                        ' never skips a cube.
                        If Not (itemkocka.Name.ToLower = myNetworkNameLower OrElse myNetworkNameLower = "daj_misve_kocke_koje_imash_12345") Then
                            System.Diagnostics.Debug.Print("Item as CUBE - Ime MOJE kocke i one na serveru nije isto. '{0}' <> '{1}' : '{2}' ", itemkocka.Name, MyNetworkName, DateTime.Now)
                            Continue For
                        End If
                        Dim NewCube As New Cube(Me.Database, itemkocka.Name)
                        System.Diagnostics.Debug.Print("Cubes.Item('{0}' (lower case) )@{1}) created cube!", MyNetworkName, DateTime.Now)
                        NewCube.Caption = itemkocka.Caption

                        NewCube.IsCube = False
                        Select Case itemkocka.Type
                            Case Microsoft.AnalysisServices.AdomdClient.CubeType.Cube
                                NewCube.IsCube = True
                            Case Microsoft.AnalysisServices.AdomdClient.CubeType.Dimension
                                NewCube.IsCube = False
                            Case Microsoft.AnalysisServices.AdomdClient.CubeType.Unknown
                                NewCube.IsCube = False
                        End Select
                        If Not itemkocka.Properties Is Nothing AndAlso itemkocka.Properties.Count > 0 Then
                            Dim prop As Microsoft.AnalysisServices.AdomdClient.Property
                            Dim myEnumerator As System.Collections.IEnumerator = itemkocka.Properties.GetEnumerator
                            While myEnumerator.MoveNext()
                                prop = CType(myEnumerator.Current, Microsoft.AnalysisServices.AdomdClient.Property)
                                Select Case prop.Name
                                    Case "CUBE_TYPE"
                                        Dim cubeTypeName As String = CStr(itemkocka.Properties("CUBE_TYPE").Value)
                                        Select Case cubeTypeName

                                            Case "CUBE"
                                                NewCube.Type = CubeType.Standard
                                            Case "DIMENSION"
                                                NewCube.Type = CubeType.Dimension

                                            Case "VIRTUAL CUBE"
                                                NewCube.Type = CubeType.Virtual

                                            Case "MEMORY CUBE"
                                                NewCube.Type = CubeType.Memory
                                        End Select
                                    Case "BASE_CUBE_NAME"
                                        If Not IsDBNull(itemkocka.Properties("BASE_CUBE_NAME").Value) Then
                                            If itemkocka.Properties("BASE_CUBE_NAME").Value Is Nothing OrElse itemkocka.Properties("BASE_CUBE_NAME").Value.ToString = "" Then
                                                NewCube.ParentCubeName = String.Empty
                                            Else
                                                NewCube.ParentCubeName = itemkocka.Properties("BASE_CUBE_NAME").Value.ToString
                                            End If

                                        End If
                                    Case "IS_DRILLTHROUGH_ENABLED"
                                    Case "IS_LINKABLE"
                                    Case "IS_WRITE_ENABLED"
                                End Select
                            End While
                        End If

                        If Not NewCube Is Nothing Then
                            Add(NewCube)
                        End If
                        ' Never true in this branch, so every cube is built and added and the loop
                        ' ends without returning. The indexer then returns Nothing with the cache
                        ' filled.
                        If Not myNetworkNameLower = "daj_misve_kocke_koje_imash_12345" Then
                            Return NewCube
                        End If
                    Next

                End If


            Catch ex As Exception
                ' Logs the failure and falls through to return Nothing instead of rethrowing.
                GarroTix.Utility.Ostalo.E(ex)
            End Try
            Return Nothing
        End Get
    End Property
    Public Sub Remove(ByVal Category As Cube)
        List.Remove(Category)
    End Sub
    Public Function Contains(ByVal Category As Cube) As Boolean
        Return List.Contains(Category)
    End Function
    ''' <summary>
    ''' Exact, case-sensitive test behind Add, unlike GetByName: here "Sales" and "sales" count as
    ''' different.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Count <= 0 Then
            Return False
        Else
            Dim counter As Integer
            Dim itemCategory As Cube
            For counter = 0 To Me.Count - 1
                itemCategory = Me.Item(counter)
                If itemCategory.Name.Equals(Key) Then
                    Return True
                End If
            Next
            Return False
        End If
    End Function
    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.Cubes
        End Get
    End Property
    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.Name
        End Get
    End Property
    Public ReadOnly Property Database() As Database
        Get
            Return mvarDatabase
        End Get
    End Property
    ''' <summary>
    ''' Read from the owning Database on each call. The indexer relies on Server for its active
    ''' connection and connection string.
    ''' </summary>
    Public ReadOnly Property Server() As Server
        Get
            Return mvarDatabase.Server

        End Get
    End Property
    Public ReadOnly Property Client() As Client
        Get
            Return mvarDatabase.Client
        End Get
    End Property
End Class
