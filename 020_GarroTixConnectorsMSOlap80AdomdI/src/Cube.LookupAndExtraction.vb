' Gives a Cube its lookups of dimensions, hierarchies and levels by unique name, its way of
' getting an ADOMD.NET connection, and its loading of named sets and dimensions from schema
' rowsets or from a CubeDef. Connections come from the data service's connection pool, keyed by
' the database session ID and connection string. Oracle servers take a separate path that can
' rebuild the cube through the client. The extraction methods fill the shared mvarDimensions and
' mvarDefaultNamedSetGroups collections, and IsConnected reports True only once mvarDimensions
' holds a dimension. The extraction methods swallow exceptions, so a failure shows up only as
' collections left unchanged.
Option Strict Off
Option Explicit On

Imports System.Collections.Specialized
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Session
Imports Microsoft.AnalysisServices.AdomdClient
Imports Microsoft.AnalysisServices
Imports GarroTix.Localization
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports System.Text.RegularExpressions

Partial Public Class Cube
    Inherits BaseOlapElement
Implements ILocalization

#Region " Advanced Properties "

#End Region

#Region "Public Properties"

    Public Property IsActivated() As Boolean
        Get
            Return mvarIsActivated
        End Get
        Set(ByVal Value As Boolean)
            mvarIsActivated = Value
        End Set
    End Property

    Public Property AggregationPrefix() As String
        Get
            Return mvarAggregationPrefix
        End Get
        Set(ByVal Value As String)
            mvarAggregationPrefix = Value
        End Set
    End Property

    Public Property EnableRealTimeUpdates() As Boolean
        Get
            Return mvarEnableRealTimeUpdates
        End Get
        Set(ByVal Value As Boolean)
            mvarEnableRealTimeUpdates = Value
        End Set
    End Property


    Public ReadOnly Property QueryStartTime() As Double
        Get
            Return mvarQueryStartTime
        End Get
    End Property
    Public ReadOnly Property QueryEndTime() As Double
        Get
            Return mvarQueryEndTime
        End Get
    End Property
    Public ReadOnly Property QueryExecutionTime() As Double
        Get
            Return mvarQueryExecutionTime
        End Get
    End Property

    ''' <summary>
    ''' Reports loaded metadata, not connection state: True only when mvarDimensions exists and
    ''' holds at least one dimension, so a cube whose ExtractDimensions found no rows reads as not
    ''' connected even with an open connection.
    ''' </summary>
    Public ReadOnly Property IsConnected() As Boolean
        Get
            If mvarDimensions IsNot Nothing Then
                Return (mvarDimensions.Count > 0)
            Else
                Return False
            End If
        End Get
    End Property

    Public Property IsCube() As Boolean
        Get
            Return mvarIsCube
        End Get
        Set(ByVal Value As Boolean)
            mvarIsCube = Value
        End Set
    End Property

    Public ReadOnly Property IsPerspective() As Boolean
        Get
            Return (Me.ParentCube IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Builds a fresh Cubes collection on each read by scanning every cube of the database and
    ''' keeping those whose ParentCube is this very instance (reference comparison with Is). The
    ''' result is empty for a cube with no perspectives, and adding to it doesn't change the
    ''' database's own collection.
    ''' </summary>
    Public ReadOnly Property Perspectives() As Cubes
        Get
            Dim CubeIndex As Integer
            Dim MyCube As Cube
            Dim MyResult As New Cubes(Me.Database)
            For CubeIndex = 0 To Me.Database.Cubes.Count - 1
                MyCube = Me.Database.Cubes(CubeIndex)
                If MyCube.ParentCube Is Me Then _
                        Call MyResult.Add(MyCube)
            Next
            Return MyResult
        End Get
    End Property

#End Region

#Region "Read only properties"

    ''' <summary>
    ''' Delegates to the server; GetOlapConnection_Oracle handles the case where this is Nothing.
    ''' </summary>
    Public ReadOnly Property DataService() As Session.Service
        Get
            Return Me.Server.DataService
        End Get
    End Property

    ''' <summary>
    ''' Linear search over Me.Dimensions with case-sensitive String.Equals; returns the first match
    ''' or Nothing.
    ''' </summary>
    Public Function DimensionFromUniqueName(ByVal DimensionUniqueName As String) As Dimension
        Dim DimensionIndex As Integer
        For DimensionIndex = 0 To Me.Dimensions.Count - 1
            If Me.Dimensions.Item(DimensionIndex).UniqueName.Equals(DimensionUniqueName) Then
                Return Me.Dimensions.Item(DimensionIndex)
            End If
        Next
        Return Nothing

    End Function
    ''' <summary>
    ''' Searches every visible hierarchy of every dimension in dimension order, comparing unique
    ''' names case-sensitively; unlike LevelFromUniqueName it never looks at invisible hierarchies.
    ''' </summary>
    Public Function HeirarchyFromUniqueName(ByVal HeirarchyUniqueName As String) As Heirarchy
        Dim DimensionIndex, HeirarchyIndex As Integer
        For DimensionIndex = 0 To Me.Dimensions.Count - 1
            For HeirarchyIndex = 0 To Me.Dimensions(DimensionIndex).Heirarchies.Count - 1
                If Me.Dimensions(DimensionIndex).Heirarchies.Item(HeirarchyIndex).UniqueName.Equals(HeirarchyUniqueName) Then
                    Return Me.Dimensions(DimensionIndex).Heirarchies.Item(HeirarchyIndex)
                End If
            Next
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Resolves a level in three stages: a case-insensitive match (both sides upper-cased) over
    ''' visible hierarchies, then over each dimension's InvisibleHierarchies and their
    ''' InvisibleLevels, and last GetInvisibleLevel, which parses the bracketed name itself.
    ''' LevelUniqueName must not be Nothing once any level is compared, because ToUpper is called on
    ''' it.
    ''' </summary>
    Public Function LevelFromUniqueName(ByVal LevelUniqueName As String) As Level
        Dim DimensionIndex, HeirarchyIndex, LevelIndex As Integer
        ' Cubes whose name starts with an asterisk are never searched and always yield Nothing.
        If Me.Name.StartsWith("*") Then Return Nothing
        For DimensionIndex = 0 To Me.Dimensions.Count - 1
            For HeirarchyIndex = 0 To Me.Dimensions(DimensionIndex).Heirarchies.Count - 1
                For LevelIndex = 0 To Me.Dimensions(DimensionIndex).Heirarchies(HeirarchyIndex).Levels.Count - 1
                    If Me.Dimensions(DimensionIndex).Heirarchies(HeirarchyIndex).Levels(LevelIndex).UniqueName.ToUpper.Equals(LevelUniqueName.ToUpper) Then
                        Return Me.Dimensions(DimensionIndex).Heirarchies(HeirarchyIndex).Levels(LevelIndex)
                    End If
                Next
            Next
        Next
        For DimensionIndex = 0 To Me.Dimensions.Count - 1
            For HeirarchyIndex = 0 To Me.Dimensions(DimensionIndex).InvisibleHierarchies.Count - 1
                For LevelIndex = 0 To Me.Dimensions(DimensionIndex).InvisibleHierarchies(HeirarchyIndex).InvisibleLevels.Count - 1
                    If Me.Dimensions(DimensionIndex).InvisibleHierarchies(HeirarchyIndex).InvisibleLevels(LevelIndex).UniqueName.ToUpper.Equals(LevelUniqueName.ToUpper) Then
                        Return Me.Dimensions(DimensionIndex).InvisibleHierarchies(HeirarchyIndex).InvisibleLevels(LevelIndex)
                    End If
                Next
            Next
        Next
        Return GetInvisibleLevel(LevelUniqueName)
    End Function

    ''' <summary>
    ''' Parses a bracketed unique name into bare parts and resolves them through
    ''' GetInvisibleDimension, GetInvisibleHeirarchy and the three-argument GetInvisibleLevel
    ''' overload. Nothing, an empty string, a name of one part or of more than three parts, a failed
    ''' lookup at any step, or any exception all give Nothing.
    ''' </summary>
    Public Function GetInvisibleLevel(ByVal LevelUniqueName As String) As Level
        Try
            Dim LevelIndex As Integer
            Dim LevelNames As String()
            Dim LevelMembers As GarroTix.Strings.StringCollection
            Dim level1 As String()
            Dim tmpIndex As Integer
            If LevelUniqueName Is Nothing Then Return Nothing
            If LevelUniqueName = "" Then Return Nothing
            LevelMembers = New GarroTix.Strings.StringCollection
            ' Splitting on the closing bracket and then stripping ".[", "[" and "]" turns each
            ' segment into a bare name. For example, "[Measures].[Measures]" splits into
            ' "[Measures", ".[Measures" and "", which become "Measures", "Measures" and a skipped
            ' empty entry, so LevelMembers ends with two names.
            LevelNames = LevelUniqueName.Split(New Char() {"]"c})
            If LevelNames Is Nothing Then Return Nothing
            If LevelNames.Length <= 0 Then Return Nothing
            For tmpIndex = LevelNames.GetLowerBound(0) To LevelNames.GetUpperBound(0)
                If LevelNames(tmpIndex) <> "" Then
                    LevelNames(tmpIndex) = LevelNames(tmpIndex).Replace(".[", "")
                    LevelNames(tmpIndex) = LevelNames(tmpIndex).Replace("[", "")
                    LevelNames(tmpIndex) = LevelNames(tmpIndex).Replace("]", "")
                    ' The replacements above removed every closing bracket, so this split returns
                    ' the segment as one element, which is added unless empty.
                    level1 = LevelNames(tmpIndex).Split(New Char() {"]"c})
                    If Not level1 Is Nothing AndAlso level1.Length > 0 Then
                        For LevelIndex = level1.GetLowerBound(0) To level1.GetUpperBound(0)
                            If Not level1(LevelIndex) = "" Then
                                level1(LevelIndex) = level1(LevelIndex).Replace(".[", "")
                                level1(LevelIndex) = level1(LevelIndex).Replace("[", "")
                                level1(LevelIndex) = level1(LevelIndex).Replace("]", "")
                                LevelMembers.Add(level1(LevelIndex))
                            End If
                        Next
                    Else
                        LevelMembers.Add(LevelNames(tmpIndex))
                    End If
                End If
            Next
            ' Chosen by part count minus one. Two parts (Case 1) name the dimension, reuse it as
            ' the hierarchy name and take the second part as the level. Three parts (Case 2) map
            ' one-to-one to dimension, hierarchy and level. No parts gives -1 and falls to Case
            ' Else along with four or more, returning Nothing.
            Select Case LevelMembers.Count - 1
                Case 0
                    '  InvisibleLevel i.e. "[Measures]"
                    Return Nothing

                Case 1
                    '  InvisibleLevel i.e. "[Measures].[Measures]"

                    Dim MyDimension As Dimension = Me.GetInvisibleDimension(LevelMembers(0))
                    ' The dimension and hierarchy results act only as existence checks; the level
                    ' lookup is made again from the names.
                    If MyDimension Is Nothing Then
                        Return Nothing
                    End If
                    Dim MyHeirarchy As Heirarchy = Me.GetInvisibleHeirarchy(LevelMembers(0), LevelMembers(0))
                    If MyHeirarchy Is Nothing Then
                        Return Nothing
                    End If
                    Dim MyLevel As Level = Me.GetInvisibleLevel(LevelMembers(0), LevelMembers(0), LevelMembers(1))
                    If MyLevel Is Nothing Then
                        Return Nothing
                    End If
                    Return MyLevel

                Case 2
                    '  InvisibleLevel i.e. "[Measures].[Relationship Type].[Relationship Type]"
                    Dim MyDimension As Dimension = Me.GetInvisibleDimension(LevelMembers(0))
                    If MyDimension Is Nothing Then Return Nothing

                    Dim MyHeirarchy As Heirarchy = Me.GetInvisibleHeirarchy(LevelMembers(0), LevelMembers(1))
                    If MyHeirarchy Is Nothing Then Return Nothing

                    Dim MyLevel As Level = Me.GetInvisibleLevel(LevelMembers(0), LevelMembers(1), LevelMembers(2))
                    If MyLevel Is Nothing Then Return Nothing

                    Return MyLevel

                Case Else
                    Exit Function
            End Select
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Matches the dimension by unique name but the hierarchy by its plain Name, both
    ''' case-sensitive. Dimensions are searched in order, and the first matching hierarchy wins.
    ''' </summary>
    Public Function HeirarchyFromName(ByVal DimensionUniqueName As String, ByVal HeirarchyName As String) As Heirarchy
        Dim DimensionIndex, HeirarchyIndex As Integer
        For DimensionIndex = 0 To Me.Dimensions.Count - 1
            If Me.Dimensions(DimensionIndex).UniqueName.Equals(DimensionUniqueName) Then
                For HeirarchyIndex = 0 To Me.Dimensions(DimensionIndex).Heirarchies.Count - 1
                    If Me.Dimensions(DimensionIndex).Heirarchies.Item(HeirarchyIndex).Name.Equals(HeirarchyName) Then
                        Return Me.Dimensions(DimensionIndex).Heirarchies.Item(HeirarchyIndex)

                    End If
                Next
            End If
        Next
        Return Nothing

    End Function

    ''' <summary>
    ''' Returns an open AdomdConnection or Nothing. A pooled connection is opened if it comes back
    ''' Closed and is returned only if its State is then Open; any other state, for example Broken,
    ''' yields Nothing silently. An exception is shown to the user in a message box and also yields
    ''' Nothing.
    ''' </summary>
    Friend Function GetOlapConnection() As AdomdConnection

        ' Return a Unique Reference AdomdConnection Object

        Dim MyResult As AdomdConnection = Nothing
        Dim MyConnection As Session.Connection = Nothing
        Dim MyError As VirtualErrorInfoBase = Nothing

        Try

            If Me.ServerType = OlapServerType.ORACLE Then
                Return Me.GetOlapConnection_Oracle
            End If

            MyConnection = Me.DataService.ConnectionPool.GetConnection(Database.SessionID, Database.ConnectionString, False, -1, MyError)
            If MyConnection IsNot Nothing Then
                MyResult = MyConnection.OlapConnection()
                If MyResult IsNot Nothing AndAlso MyResult.State = ConnectionState.Closed Then _
                          MyResult.Open()
            End If

            If MyResult IsNot Nothing AndAlso MyResult.State = ConnectionState.Open Then Return MyResult

        Catch ex As Exception
            MyError = New ApplicationError(ErrorTypeEnum.Error_Database, ErrorSeverityEnum.Error_Low, 1000, ex.Message, "Service.Command", "Service.Command")
            Dim MyErrorString As String = MyError.Description
            System.Windows.Forms.MessageBox.Show(MyErrorString, "CubePlayer", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' Same pooled-connection path as GetOlapConnection, except when the cube has no DataService.
    ''' It then builds a replacement cube through Client.Cube from the server's network name and the
    ''' database and cube names. It drops this cube's Server from Client.Servers, ignoring any
    ''' failure there, and returns the replacement's mvarConnection without checking its state.
    ''' </summary>
    Private Function GetOlapConnection_Oracle() As AdomdConnection

        Dim MyResult As AdomdConnection = Nothing
        Dim MyConnection As Session.Connection = Nothing
        Dim MyError As VirtualErrorInfoBase = Nothing

        Try
            If Me.DataService Is Nothing Then
                MyError = New ApplicationError(ErrorTypeEnum.Error_Database, ErrorSeverityEnum.Error_Low, 1000, "GetOlapConenction DataService Empty on Cube (2152)", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                Dim tmpCube As Cube
                Dim tmpServerName As String = Me.Server.NetworkName
                ' On every call that comes from GetOlapConnection, ServerType is ORACLE, so the
                ' Oracle network name is the one used.
                If Me.ServerType = OlapServerType.ORACLE Then tmpServerName = Me.Server.OracleNetworkName
                tmpCube = Me.Client.Cube(tmpServerName, Me.Database.Name, Me.Name, MyError, True, Nothing)

                Try
                    Call Me.Client.Servers.Remove(Me.Server)
                Catch ex As Exception
                End Try

                Return tmpCube.mvarConnection
            End If
            MyConnection = Me.DataService.ConnectionPool.GetConnection(Database.SessionID, Database.ConnectionString, False, -1, MyError)
            If MyConnection IsNot Nothing Then
                MyResult = MyConnection.OlapConnection()
                If MyResult IsNot Nothing AndAlso MyResult.State = ConnectionState.Closed Then _
                          MyResult.Open()
            End If

            If MyResult IsNot Nothing AndAlso MyResult.State = ConnectionState.Open Then Return MyResult

        Catch ex As Exception
            MyError = New ApplicationError(ErrorTypeEnum.Error_Database, ErrorSeverityEnum.Error_Low, 1000, ex.Message, "Service.Command", "Service.Command")
            Dim MyErrorString As String = MyError.Description
            System.Windows.Forms.MessageBox.Show(MyErrorString, "CubePlayer", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Loads named sets from the Sets schema rowset, restricted by catalog (the database name) and
    ''' cube name, into one new "Default Group" appended to mvarDefaultNamedSetGroups. No rows adds
    ''' no group. Each call with rows appends another group without checking for one already
    ''' present. The group is appended only after the loop, so an exception inside the loop adds
    ''' nothing.
    ''' </summary>
    Friend Sub ExtractNamedSets(ByRef MyConnection As AdomdConnection)
        Dim MyDataTable As DataTable = Nothing
        Dim Restrictions() As String
        Try

            Restrictions = New String() {Database.Name, Nothing, Me.Name, Nothing, Nothing}
            If MyConnection Is Nothing Then Exit Sub
            If Not Me.Database.IsServerConnected(MyConnection) Then Exit Sub

            ' Tables(0) is the single table the schema rowset returns; its columns are read by
            ' ordinal below: 3 the set name, 4 the scope, 6 the expression and 7 the dimensions.
            MyDataTable = MyConnection.GetSchemaDataSet(AdomdSchemaGuid.Sets, Restrictions).Tables(0)
            If Not (MyDataTable Is Nothing) Then
                If MyDataTable.Rows Is Nothing Then Exit Sub
                If MyDataTable.Rows.Count <= 0 Then Exit Sub
                '  Creates the default Group
                Dim MyGroup As NamedSetGroup
                MyGroup = New NamedSetGroup(Me, NamedSetGroupEnum.DefaultGroup)
                MyGroup.Name = "Default Group"
                Dim MyRow As DataRow
                Dim MyNamedSet As NamedSet
                For Each MyRow In MyDataTable.Rows
                    MyNamedSet = New NamedSet(MyGroup)
                    ' Row values are assigned without DBNull checks; Option Strict Off lets the
                    ' Object values convert implicitly to the property types.
                    MyNamedSet.Name = MyRow.Item(3)
                    ' The unique name is the set name wrapped in brackets, e.g. a set named Top10
                    ' gets "[Top10]".
                    MyNamedSet.UniqueName = "[" & MyRow.Item(3) & "]"

                    MyNamedSet.SetExpression = MyRow.Item(6)
                    MyNamedSet.SetDimensions = MyRow.Item(7)
                    MyNamedSet.SetScope = MyRow.Item(4)
                    MyGroup.NamedSets.Add(MyNamedSet)
                Next
                mvarDefaultNamedSetGroups.Add(MyGroup)
            End If

        Catch ex As Exception

        Finally
            ' Emptying the rows releases the fetched data once the named sets have been copied
            ' into the group.
            If Not (MyDataTable Is Nothing) Then
                MyDataTable.Clear()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same as the connection overload, but it queries Database.ActiveConnection and skips the
    ''' IsServerConnected check, so it runs whenever an active connection exists.
    ''' </summary>
    Friend Sub ExtractNamedSets()
        Dim MyDataTable As DataTable = Nothing
        Dim Restrictions() As String
        Try

            Restrictions = New String() {Database.Name, Nothing, Me.Name, Nothing, Nothing}

            If Me.Database.ActiveConnection Is Nothing Then Exit Sub

            MyDataTable = Me.Database.ActiveConnection.GetSchemaDataSet(AdomdSchemaGuid.Sets, Restrictions).Tables(0)
            If Not (MyDataTable Is Nothing) Then
                If MyDataTable.Rows Is Nothing Then Exit Sub
                If MyDataTable.Rows.Count <= 0 Then Exit Sub
                '  Creates the default Group
                Dim MyGroup As NamedSetGroup
                MyGroup = New NamedSetGroup(Me, NamedSetGroupEnum.DefaultGroup)
                MyGroup.Name = "Default Group"
                Dim MyRow As DataRow
                Dim MyNamedSet As NamedSet
                For Each MyRow In MyDataTable.Rows
                    MyNamedSet = New NamedSet(MyGroup)
                    MyNamedSet.Name = MyRow.Item(3)
                    MyNamedSet.UniqueName = "[" & MyRow.Item(3) & "]"
                    MyNamedSet.SetExpression = MyRow.Item(6)
                    MyNamedSet.SetDimensions = MyRow.Item(7)
                    MyNamedSet.SetScope = MyRow.Item(4)
                    MyGroup.NamedSets.Add(MyNamedSet)
                Next
                mvarDefaultNamedSetGroups.Add(MyGroup)
            End If

        Catch ex As Exception

        Finally
            If Not (MyDataTable Is Nothing) Then
                MyDataTable.Clear()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Builds the default group from a CubeDef's NamedSets, but only while
    ''' mvarDefaultNamedSetGroups is empty, so after either rowset overload has added a group this
    ''' call changes nothing. Dimensions and scope come from each set's Properties at positions 7
    ''' and 4, matching the rowset ordinals used by the other overloads. An exception ends the load
    ''' with no group added.
    ''' </summary>
    Friend Sub ExtractNamedSets(ByRef MyAdomdObject As Microsoft.AnalysisServices.AdomdClient.CubeDef)
        Dim MyNamedSet As Microsoft.AnalysisServices.AdomdClient.NamedSet
        Dim MySetGroup As NamedSetGroup
        Dim MyAnalyzerSet As NamedSet
        Try
            If MyAdomdObject Is Nothing Then Exit Sub
            If MyAdomdObject.NamedSets Is Nothing Then Exit Sub
            If MyAdomdObject.NamedSets.Count <= 0 Then Exit Sub

            '  Creates the default Group if necessary
            If mvarDefaultNamedSetGroups.Count = 0 Then
                MySetGroup = New NamedSetGroup(Me, NamedSetGroupEnum.DefaultGroup)
                MySetGroup.Name = "Default Group"
                For Each MyNamedSet In MyAdomdObject.NamedSets
                    MyAnalyzerSet = New NamedSet(MySetGroup)
                    MyAnalyzerSet.Name = MyNamedSet.Name

                    MyAnalyzerSet.UniqueName = "[" & MyNamedSet.Name & "]"

                    MyAnalyzerSet.SetExpression = MyNamedSet.Expression
                    MyAnalyzerSet.SetDimensions = MyNamedSet.Properties(7).Value
                    MyAnalyzerSet.SetScope = MyNamedSet.Properties(4).Value
                    MySetGroup.NamedSets.Add(MyAnalyzerSet)
                Next
                mvarDefaultNamedSetGroups.Add(MySetGroup)
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Reads the Dimensions schema rowset for this cube and appends one Dimension per row to
    ''' mvarDimensions, built from named columns. DBNull values are skipped, so the Dimension keeps
    ''' its defaults for them. DIMENSION_TYPE, DIMENSION_CARDINALITY and DIMENSION_ORDINAL are each
    ''' copied into two properties. Each dimension loads its hierarchies before it is added, so the
    ''' unique-name lookups can reach its levels.
    ''' </summary>
    Friend Sub ExtractDimensions(ByRef MyConnection As AdomdConnection)

        Dim MyDataTable As DataTable = Nothing
        Dim Restrictions() As String
        Try

            Restrictions = New String() {Database.Name, Nothing, Me.Name, Nothing, Nothing}
            If MyConnection Is Nothing Then Exit Sub
            If Not Me.Database.IsServerConnected(MyConnection) Then Exit Sub

            MyDataTable = MyConnection.GetSchemaDataSet(AdomdSchemaGuid.Dimensions, Restrictions).Tables(0)
            If Not (MyDataTable Is Nothing) Then
                If MyDataTable.Rows Is Nothing Then Exit Sub
                If MyDataTable.Rows.Count <= 0 Then Exit Sub
                Dim MyDimension As Dimension
                Dim MyRow As DataRow
                For Each MyRow In MyDataTable.Rows
                    MyDimension = New Dimension(Me)
                    If Not IsDBNull(MyRow("DIMENSION_NAME")) Then _
                        MyDimension.Name = MyRow("DIMENSION_NAME")
                    If Not IsDBNull(MyRow("DIMENSION_UNIQUE_NAME")) Then _
                       MyDimension.UniqueName = MyRow("DIMENSION_UNIQUE_NAME")
                    If Not IsDBNull(MyRow("DIMENSION_TYPE")) Then
                        MyDimension.Type = MyRow("DIMENSION_TYPE")
                        MyDimension.SubType = MyRow("DIMENSION_TYPE")
                    End If
                    If Not IsDBNull(MyRow("DIMENSION_CARDINALITY")) Then
                        MyDimension.Cardinality = MyRow("DIMENSION_CARDINALITY")
                        MyDimension.MembersCardinality = MyRow("DIMENSION_CARDINALITY")
                    End If
                    If Not IsDBNull(MyRow("DIMENSION_ORDINAL")) Then
                        MyDimension.OrdinalNumber = MyRow("DIMENSION_ORDINAL")
                        MyDimension.Ordinal = MyRow("DIMENSION_ORDINAL")
                    End If

                    If Not IsDBNull(MyRow("DEFAULT_HIERARCHY")) Then _
                       MyDimension.DefaultHierarchyName = MyRow("DEFAULT_HIERARCHY")

                    If Not IsDBNull(MyRow("IS_VIRTUAL")) Then _
                       MyDimension.IsVirtual = MyRow("IS_VIRTUAL")
                    ' IS_READWRITE and DIMENSION_IS_VISIBLE each sit in their own Try. If the
                    ' column is absent from the returned table or its value doesn't convert, the
                    ' dimension gets False or True respectively instead of the whole loop
                    ' aborting.
                    Try
                        If Not IsDBNull(MyRow("IS_READWRITE")) Then _
                           MyDimension.IsReadWrite = MyRow("IS_READWRITE")
                    Catch ex As Exception
                        MyDimension.IsReadWrite = False
                    End Try
                    Try
                        If Not IsDBNull(MyRow("DIMENSION_IS_VISIBLE")) Then _
                           MyDimension.IsVisible = MyRow("DIMENSION_IS_VISIBLE")
                    Catch ex As Exception
                        MyDimension.IsVisible = True
                    End Try

                    ' Hierarchies are extracted per dimension here, so a failure in one
                    ' dimension's extraction ends the loop through the outer Catch and leaves only
                    ' the dimensions added before it.
                    MyDimension.ExtractHierarchies()
                    mvarDimensions.Add(MyDimension)
                Next

            End If

        Catch ex As Exception

        Finally
            ' Runs even when the query fails, so mvarDimensions is never left Nothing after this
            ' call and IsConnected then reads False instead of failing.
            If mvarDimensions Is Nothing Then
                mvarDimensions = New Dimensions(Me)
            End If
            If Not (MyDataTable Is Nothing) Then
                MyDataTable.Clear()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Restriction positions are catalog, schema, cube, action name, action type, coordinate,
    ''' coordinate type and invocation. The enums are sent as their numeric values, not their names;
    ''' the invocation as the server's code, Interactive 1, CubeOpen 2 and Batch 4.
    ''' </summary>
    Friend Sub ExtractActions( _
                               ByVal CoordinateUniqueName As String, _
                               ByVal CoordinateType As ActionCoordinateTypeEnum, _
                               Optional ByVal InvocationType As ActionInvocationTypeEnum = ActionInvocationTypeEnum.Interactive)

        Dim MyDataTable As DataTable = Nothing
        Dim Restrictions() As String
        Try
            ' Catalog and schema are left Nothing, so only the cube name, coordinate, coordinate
            ' type and invocation filter the rows. The invocation value is 1 shifted left by the
            ' enum's value, so enum values 0, 1 and 2 send "1", "2" and "4".
            Restrictions = New String() {Nothing, Nothing, Me.Name, Nothing, Nothing, CoordinateUniqueName, CInt(CoordinateType).ToString, (1 << InvocationType).ToString}
            If Me.Database.ActiveConnection Is Nothing Then Exit Sub

            MyDataTable = Me.Database.ActiveConnection.GetSchemaDataSet(AdomdSchemaGuid.Actions, Restrictions).Tables(0)
            If Not (MyDataTable Is Nothing) Then
                If MyDataTable.Rows Is Nothing Then Exit Sub
                If MyDataTable.Rows.Count <= 0 Then Exit Sub
                Dim MyRow As DataRow
                For Each MyRow In MyDataTable.Rows

                Next
            End If

        Catch ex As Exception

        End Try
    End Sub


#End Region

End Class
