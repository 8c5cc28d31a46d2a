' Builds the measure-group, member-property and member views of an OLAP level from ADOMD.NET and
' from cached fields of the Level class. DefaultMeasureGroups and UserMeasureGroups each keep
' their result in a field and return it unchanged while it is non-empty: the first is built from
' the cube's measure-group schema and measure members, the second from the client's registered
' server, database and cube settings. ExtractMemberProperties_From_Server_Cube fills
' mvarLevelProperties, first from the active connection's metadata objects and, if that adds
' nothing, from a member-properties schema rowset. MemberFromUniqueName1 looks in loaded and
' filtered members before querying the cube with MDX, and it reads mvarLevelProperties through
' LevelProperties to attach property values to the member it builds. Most failures are caught and
' end in an empty collection or Nothing rather than an exception.
Option Strict On
Option Explicit On

Imports GarroTix.Orion.Core
Imports GarroTix.Utility
Imports GarroTix.Utility.Objects
Imports GarroTix.MiniGraph
Imports GarroTix.Orion

Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.ErrorInfo

Partial Public Class Level
    Inherits BaseOlapElement

    Implements IHasMemberProperties
    Implements IHierarchy
    Implements ILocalization


    ''' <summary>
    ''' Returns the measure groups of this level's cube, built on first use and cached in
    ''' mvarDefaultMeasureGroups. The result has one group per measure group reported by the server,
    ''' plus a final "Default Group" that holds every measure member, so later calls return the
    ''' cache at once.
    ''' </summary>
    Public ReadOnly Property DefaultMeasureGroups() As CPMeasureGroups
        Get
            ' Maps each server measure-group name to its caption. Being sorted, the named groups
            ' are created in name order, and a repeated name keeps its first caption.
            Dim MyMeasureGroupNames As New SortedList(Of String, String)
            Dim MyMeasure As Measure
            Dim MyDefaultGroup As CPMeasureGroup
            Dim MyMember As Member
            Dim MyMembers As Members
            Dim MyConnection As Microsoft.AnalysisServices.AdomdClient.AdomdConnection
            Dim MyDataSet As System.Data.DataSet
            Dim MyGroupName As String
            Dim MyRestrictions As Microsoft.AnalysisServices.AdomdClient.AdomdRestrictionCollection
            Dim MyGroupCaption As String
            Dim MyDataRow As System.Data.DataRow
            Dim MyMeasureGroup As CPMeasureGroup
            Dim MyGroupPair As KeyValuePair(Of String, String)
            Dim MyMeasureGroupOfMeasure As CPMeasureGroup
            Dim MyDisplayFolder As MeasureDisplayFolder
            Dim MyDefaultDisplayFolder As MeasureDisplayFolder

            ' The default group is always added on a build, so a built cache is never empty and
            ' this check skips the schema query and the member walk on every later call.
            If mvarDefaultMeasureGroups.Count > 0 Then
                Return mvarDefaultMeasureGroups
            Else
                If mvarDefaultMeasureGroups.Count = 0 Then

                    ' These server types are never asked for measure groups, so
                    ' MyMeasureGroupNames stays empty and only the default group is produced.
                    If Not (ServerType = OlapServerType.MSOLAPServer_2000 OrElse ServerType = OlapServerType.ORACLE _
                        OrElse ServerType = OlapServerType.ESSBASE OrElse ServerType = OlapServerType.MONDRIAN) Then
                        Try
                            ' The restriction limits the schema rowset to rows of this level's
                            ' cube, matched by cube name.
                            MyRestrictions = New Microsoft.AnalysisServices.AdomdClient.AdomdRestrictionCollection
                            MyConnection = New Microsoft.AnalysisServices.AdomdClient.AdomdConnection
                            MyRestrictions.Add("CUBE_NAME", Me.Cube.Name)
                            MyConnection.ConnectionString = Me.Database.ConnectionString
                            MyConnection.Open()
                            ' The first table of the MDSCHEMA_MEASUREGROUPS dataset has one row
                            ' per measure group, with at least the name and caption columns read
                            ' below.
                            MyDataSet = MyConnection.GetSchemaDataSet("MDSCHEMA_MEASUREGROUPS", MyRestrictions)

                            For Each MyDataRow In MyDataSet.Tables(0).Rows
                                MyGroupName = MyDataRow.Item("MEASUREGROUP_NAME").ToString()
                                MyGroupCaption = MyDataRow.Item("MEASUREGROUP_CAPTION").ToString()
                                If Not MyMeasureGroupNames.ContainsKey(MyGroupName) Then MyMeasureGroupNames.Add(MyGroupName, MyGroupCaption)
                            Next

                        Catch ex As System.Exception
                            ' A failed connection or query does not stop the build: any names
                            ' already collected are kept, and the method goes on with the default
                            ' group.
                            Ostalo.E(ex)
                        Finally
                            ' The connection opened here is used only for the schema query and is
                            ' closed whether the query succeeded or not.
                            If Not MyConnection Is Nothing Then MyConnection.Close()
                        End Try
                    End If

                    ' The default group's unique name is the level's unique name plus the
                    ' bracketed group name, e.g. "[Measures].[Default Group]" when UniqueName is
                    ' "[Measures]".
                    MyDefaultGroup = New CPMeasureGroup(Me, MeasureGroupEnum.DefaultGroup)
                    MyDefaultGroup.Name = "Default Group"
                    MyDefaultGroup.UniqueName = UniqueName & ".[" & MyDefaultGroup.Name & "]"

                    ' When this yields Nothing, named groups are not created at all and the
                    ' measures come from AdomdMembers in the Else branch instead.
                    MyMembers = EnumMeasureMembersOnly()

                    If Not MyMembers Is Nothing Then

                        ' Named groups use the caption as their Name. For example, a row with name
                        ' "Sales" and caption "Sales Facts" gives a group named "Sales Facts"
                        ' whose unique name ends in ".[Sales Facts]".
                        For Each MyGroupPair In MyMeasureGroupNames
                            MyMeasureGroup = New CPMeasureGroup(Me, MeasureGroupEnum.DefaultGroup)
                            MyMeasureGroup.Name = MyGroupPair.Value
                            MyMeasureGroup.UniqueName = UniqueName & ".[" & MyMeasureGroup.Name & "]"
                            mvarDefaultMeasureGroups.Add(MyMeasureGroup)
                        Next

                        ' Each measure member is copied into a new Measure whose parent is the
                        ' default group, so every measure is listed there even when it also joins
                        ' a named group.
                        If MyMembers.Count > 0 Then
                            For Each MyMember In MyMembers
                                MyMeasure = New Measure(MyDefaultGroup, MeasureScopeEnum.Server)
                                MyMeasure.OlapType = OlapType.Measure
                                MyMeasure.Name = MyMember.Name
                                MyMeasure.UniqueName = MyMember.UniqueName
                                MyMeasure.MemberCaption = MyMember.MemberCaption
                                MyMeasure.MemberChildrenCardinality = MyMember.MemberChildrenCardinality
                                MyMeasure.MemberDefault = MyMember.MemberDefault
                                MyMeasure.MemberExpression = MyMember.MemberExpression
                                MyMeasure.MemberKey = MyMember.MemberKey
                                MyMeasure.MemberIsPlaceholder = MyMember.MemberIsPlaceholder
                                MyMeasure.MemberIsData = MyMember.MemberIsData
                                MyMeasure.Description = MyMember.Description

                                ' Format string, display folder and measure-group assignment are
                                ' only taken from servers other than MSOLAPServer_2000.
                                If ServerType <> OlapServerType.MSOLAPServer_2000 Then
                                    MyMeasure.FormatString = MyMember.FormatString

                                    If Not MyMember.DisplayFolder Is Nothing Then
                                        MyMeasure.DisplayFolder = MyMember.DisplayFolder
                                    Else
                                        MyMeasure.DisplayFolder = ""
                                    End If

                                    ' A member's group name is translated through the
                                    ' name-to-caption map, so it matches the Name given to the
                                    ' named groups above. For example, "Sales" becomes "Sales
                                    ' Facts". A name missing from the map is kept as it is, and
                                    ' Nothing becomes empty.
                                    If MyMember.MeasureGroupName Is Nothing Then
                                        MyMeasure.MeasureGroupName = ""
                                    ElseIf MyMeasureGroupNames.ContainsKey(MyMember.MeasureGroupName) Then
                                        MyMeasure.MeasureGroupName = MyMeasureGroupNames(MyMember.MeasureGroupName)
                                    Else
                                        MyMeasure.MeasureGroupName = MyMember.MeasureGroupName
                                    End If

                                    ' An empty group name means the measure belongs only to the
                                    ' default group, and its display folder, if any, is attached
                                    ' there in the Else branch.
                                    If Not MyMeasure.MeasureGroupName.Equals(String.Empty) Then
                                        MyMeasureGroupOfMeasure = MyMeasure.MeasureGroup

                                        ' The group is looked up by the translated caption. When
                                        ' the indexer yields no group for that name, the measure
                                        ' is not added to any named group.
                                        If Not mvarDefaultMeasureGroups(MyMeasure.MeasureGroupName) Is Nothing Then _
                                            mvarDefaultMeasureGroups(MyMeasure.MeasureGroupName).AddMeasureToMeasureGroup(MyMeasure)

                                        ' A new display folder object is created for each measure
                                        ' that names a folder, and its unique name is the group's
                                        ' unique name plus the bracketed folder name.
                                        If Not MyMeasure.DisplayFolder.Equals(String.Empty) Then
                                            MyDisplayFolder = New MeasureDisplayFolder(MyMeasureGroupOfMeasure)
                                            MyDisplayFolder.Name = MyMeasure.DisplayFolder
                                            MyDisplayFolder.UniqueName = MyMeasureGroupOfMeasure.UniqueName & ".[" & MyDisplayFolder.Name & "]"

                                            If Not mvarDefaultMeasureGroups(MyMeasure.MeasureGroupName) Is Nothing Then _
                                                mvarDefaultMeasureGroups(MyMeasure.MeasureGroupName).MeasureDisplayFolders.Add(MyDisplayFolder)
                                        End If
                                    Else
                                        If Not MyMeasure.DisplayFolder.Equals(String.Empty) Then
                                            MyDefaultDisplayFolder = New MeasureDisplayFolder(MyDefaultGroup)
                                            MyDefaultDisplayFolder.Name = MyMeasure.DisplayFolder
                                            MyDefaultDisplayFolder.UniqueName = MyDefaultGroup.UniqueName & ".[" & MyDefaultDisplayFolder.Name & "]"
                                            MyDefaultGroup.MeasureDisplayFolders.Add(MyDefaultDisplayFolder)
                                        End If
                                    End If
                                End If

                                ' This runs for every measure whatever its group, which is why the
                                ' default group holds the complete measure list.
                                MyDefaultGroup.Measures.Add(MyMeasure)
                            Next
                        End If
                    Else
                        ' In this fallback, only the basic member fields are copied. Format
                        ' string, display folder and group assignment are left unset, and no named
                        ' groups exist.
                        MyMembers = AdomdMembers

                        If Not MyMembers Is Nothing AndAlso MyMembers.Count > 0 Then
                            For Each MyMember In MyMembers
                                MyMeasure = New Measure(MyDefaultGroup, MeasureScopeEnum.Server)
                                MyMeasure.OlapType = OlapType.Measure
                                MyMeasure.Name = MyMember.Name
                                MyMeasure.UniqueName = MyMember.UniqueName
                                MyMeasure.MemberCaption = MyMember.MemberCaption
                                MyMeasure.MemberChildrenCardinality = MyMember.MemberChildrenCardinality
                                MyMeasure.MemberDefault = MyMember.MemberDefault
                                MyMeasure.MemberExpression = MyMember.MemberExpression
                                MyMeasure.MemberKey = MyMember.MemberKey
                                MyMeasure.MemberIsPlaceholder = MyMember.MemberIsPlaceholder
                                MyMeasure.MemberIsData = MyMember.MemberIsData
                                MyMeasure.Description = MyMember.Description
                                MyDefaultGroup.Measures.Add(MyMeasure)
                            Next
                        End If
                    End If

                    ' The default group is added last, after all named groups, so it is the final
                    ' entry of the cached collection.
                    mvarDefaultMeasureGroups.Add(MyDefaultGroup)
                End If

                Return mvarDefaultMeasureGroups
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the user-defined measure groups registered for this server, database and cube. Each
    ''' registered group marked as a valid document becomes a UserDefinedGroup holding its
    ''' registered measures.
    ''' </summary>
    Public ReadOnly Property UserMeasureGroups() As CPMeasureGroups
        Get
            Dim MyMeasureGroup As CPMeasureGroup
            Dim MyRegisteredCube As RegisteredCube
            Dim MyRegisteredDatabase As RegisteredDatabase
            Dim MyRegisteredMeasure As RegisteredMeasure
            Dim MyRegisteredServer As RegisteredServer
            Dim MyRegisteredMeasureGroup As RegisteredMeasureGroup

            ' The collection is created on first use, so callers always get a collection, never
            ' Nothing.
            If mvarUserMeasureGroups Is Nothing Then
                mvarUserMeasureGroups = New CPMeasureGroups(Me)
            End If

            Try
                ' The registration lookup reruns on each call until something is found. A cube
                ' with no registered groups is therefore searched again every time.
                If mvarUserMeasureGroups.Count > 0 Then Return mvarUserMeasureGroups
                If Me.Client.RegisteredClient.RegisteredServers Is Nothing Then Return mvarUserMeasureGroups
                If Me.Client.RegisteredClient.RegisteredServers.Count <= 0 Then Return mvarUserMeasureGroups

                ' The registrations are navigated by the server's network name, then the database
                ' name, then the cube name. A missing step at any level returns the empty
                ' collection.
                MyRegisteredServer = Me.Client.RegisteredClient.RegisteredServers(Me.Server.NetworkName)
                If MyRegisteredServer Is Nothing Then Return mvarUserMeasureGroups

                MyRegisteredDatabase = MyRegisteredServer.RegisteredDatabases(Me.Database.Name)
                If MyRegisteredDatabase Is Nothing Then Return mvarUserMeasureGroups

                MyRegisteredCube = MyRegisteredDatabase.RegisteredCubes(Me.Cube.Name)
                If MyRegisteredCube Is Nothing Then Return mvarUserMeasureGroups
                If MyRegisteredCube.RegisteredMeasureGroups Is Nothing Then Return mvarUserMeasureGroups
                If MyRegisteredCube.RegisteredMeasureGroups.Count <= 0 Then Return mvarUserMeasureGroups

                ' Registered groups that are not valid documents are skipped entirely. The unique
                ' name follows the same pattern as DefaultMeasureGroups: the level's unique name
                ' plus the bracketed group name.
                For Each MyRegisteredMeasureGroup In MyRegisteredCube.RegisteredMeasureGroups
                    If MyRegisteredMeasureGroup.IsValidDocument Then
                        MyMeasureGroup = New CPMeasureGroup(Me, MeasureGroupEnum.UserDefinedGroup)
                        MyMeasureGroup.Name = MyRegisteredMeasureGroup.Name
                        MyMeasureGroup.UniqueName = UniqueName & ".[" & MyMeasureGroup.Name & "]"

                        If Not MyRegisteredMeasureGroup.RegisteredMeasures Is Nothing Then
                            If MyRegisteredMeasureGroup.RegisteredMeasures.Count > 0 Then
                                For Each MyRegisteredMeasure In MyRegisteredMeasureGroup.RegisteredMeasures
                                    MyMeasureGroup.AddMeasure(MyRegisteredMeasure)
                                Next
                            End If
                        End If

                        mvarUserMeasureGroups.Add(MyMeasureGroup)
                    End If
                Next

                Return mvarUserMeasureGroups

            Catch ex As System.Exception

            Finally
                ' Any exception is swallowed, and the groups added before it stay in the
                ' collection returned below.
                If mvarUserMeasureGroups Is Nothing Then
                    mvarUserMeasureGroups = New CPMeasureGroups(Me)
                End If
            End Try

            Return mvarUserMeasureGroups
        End Get
    End Property

    Public Property LevelType() As Microsoft.AnalysisServices.AdomdClient.LevelTypeEnum
        Get
            Return mvarLevelType
        End Get
        Set(ByVal value As Microsoft.AnalysisServices.AdomdClient.LevelTypeEnum)
            mvarLevelType = value
        End Set
    End Property


    ''' <summary>
    ''' Returns the delimiter repeated once per depth step, for indenting by level depth. With Depth
    ''' 3 and the default delimiter this gives three spaces; with delimiter "--" and Depth 2 it
    ''' gives "----".
    ''' </summary>
    Public Function GetTokenSpace(Optional ByVal MyDelimiter As String = " ") As String
        Dim MyTokenSpace As String = String.Empty

        If Me.Depth = 0 Then
            Return String.Empty
        End If


        ' A negative Depth makes this loop run zero times, so the result is also empty.
        For i As Integer = 1 To Me.Depth
            MyTokenSpace &= MyDelimiter
        Next

        Return MyTokenSpace
    End Function

    ''' <summary>
    ''' Copies the name, caption and unique name of each property on the given ADOMD level into
    ''' mvarLevelProperties. It appends without clearing, and any exception ends the copy silently,
    ''' keeping the entries already added.
    ''' </summary>
    Public Sub ExtractMemberProperties(ByRef MyLevelDef As Microsoft.AnalysisServices.AdomdClient.Level)
        Try
            If MyLevelDef Is Nothing Then
                Exit Sub
            End If

            If MyLevelDef.LevelProperties Is Nothing Then
                Exit Sub
            End If
            If MyLevelDef.LevelProperties.Count <= 0 Then
                Exit Sub
            End If


            Dim MyCustomMemberPropertDef As Microsoft.AnalysisServices.AdomdClient.LevelProperty
            Dim MyProperty As LevelProperty

            For Each MyCustomMemberPropertDef In MyLevelDef.LevelProperties
                MyProperty = New LevelProperty(Me)
                MyProperty.Name = MyCustomMemberPropertDef.Name
                MyProperty.Caption = MyCustomMemberPropertDef.Caption
                MyProperty.UniqueName = MyCustomMemberPropertDef.UniqueName

                mvarLevelProperties.Add(MyProperty)
            Next

        Catch ex As System.Exception

        End Try
    End Sub

    Public Sub ExtractMemberProperties()

        Dim MyError As VirtualErrorInfoBase = Nothing

        If mvarLevelProperties Is Nothing Then
            mvarLevelProperties = New LevelProperties(Me)
        End If

        If mvarLevelProperties.Count > 0 Then
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Fills mvarLevelProperties once, returning early while it is non-empty. It first walks the
    ''' ADOMD metadata of the active connection: cube by name, then dimension, hierarchy and level.
    ''' If any step is missing, it jumps to a schema-rowset query instead.
    ''' </summary>
    Public Sub ExtractMemberProperties_From_Server_Cube()

        Dim MyError As VirtualErrorInfoBase = Nothing

        If mvarLevelProperties Is Nothing Then
            mvarLevelProperties = New LevelProperties(Me)
        End If

        If mvarLevelProperties.Count > 0 Then
            Exit Sub
        End If

        Try
            'Ukoliko postoji Adomd objekat, onda... 
            If Database.ActiveConnection Is Nothing Then GoTo ExtractMemberProperties_From_Server
            ' The cube is looked up by name on the database's active connection. Without a
            ' connection, only the rowset path below is tried, and that path also needs the
            ' connection.
            Dim MyAdomdCube As Microsoft.AnalysisServices.AdomdClient.CubeDef = Database.ActiveConnection.Cubes(Me.Cube.Name)

            If MyAdomdCube Is Nothing Then GoTo ExtractMemberProperties_From_Server
            If MyAdomdCube.Dimensions Is Nothing Then GoTo ExtractMemberProperties_From_Server
            If MyAdomdCube.Dimensions.Count <= 0 Then GoTo ExtractMemberProperties_From_Server


            Dim MyDimension As Microsoft.AnalysisServices.AdomdClient.Dimension = MyAdomdCube.Dimensions(Me.Dimension.Name)

            If MyDimension Is Nothing Then GoTo ExtractMemberProperties_From_Server
            If MyDimension.Hierarchies Is Nothing Then GoTo ExtractMemberProperties_From_Server
            If MyDimension.Hierarchies.Count <= 0 Then GoTo ExtractMemberProperties_From_Server


            Dim MyAdomdHierarchy As Microsoft.AnalysisServices.AdomdClient.Hierarchy
            ' When this level's hierarchy has no name, its caption is used for the lookup and is
            ' also written back as the hierarchy's Name. Later calls then find it by name.
            If String.IsNullOrEmpty(Me.Heirarchy.Name) Then
                MyAdomdHierarchy = MyDimension.Hierarchies(Me.Heirarchy.Caption)
                Me.Heirarchy.Name = Me.Heirarchy.Caption
            Else
                MyAdomdHierarchy = MyDimension.Hierarchies(Me.Heirarchy.Name)
            End If

            If MyAdomdHierarchy Is Nothing Then GoTo ExtractMemberProperties_From_Server
            If MyAdomdHierarchy.Levels Is Nothing Then GoTo ExtractMemberProperties_From_Server
            If MyAdomdHierarchy.Levels.Count <= 0 Then GoTo ExtractMemberProperties_From_Server


            Dim MyAdomdLevel As Microsoft.AnalysisServices.AdomdClient.Level = MyAdomdHierarchy.Levels(Me.Name)
            ' Once the level itself is found, a missing level or an empty property list ends the
            ' method without trying the schema rowset.
            If MyAdomdLevel Is Nothing Then Exit Sub

            If MyAdomdLevel.LevelProperties Is Nothing Then Exit Sub
            If MyAdomdLevel.LevelProperties.Count <= 0 Then Exit Sub


            Dim MyAdomdMemberProperty As Microsoft.AnalysisServices.AdomdClient.LevelProperty
            Dim MyProperty As LevelProperty

            For Each MyAdomdMemberProperty In MyAdomdLevel.LevelProperties
                MyProperty = New LevelProperty(Me)

                MyProperty.Name = MyAdomdMemberProperty.Name
                MyProperty.Caption = MyAdomdMemberProperty.Caption
                MyProperty.UniqueName = MyAdomdMemberProperty.UniqueName

                mvarLevelProperties.Add(MyProperty)
            Next


        Catch ex As System.Exception

        Finally
            If mvarLevelProperties Is Nothing Then
                mvarLevelProperties = New LevelProperties(Me)
            End If
        End Try

' The rowset path only runs when the metadata walk added nothing, including when it failed
' part-way with an exception.
ExtractMemberProperties_From_Server:

        If mvarLevelProperties.Count > 0 Then
            Exit Sub
        End If

        Try
            ' The positions follow the MDSCHEMA_PROPERTIES restriction order: catalog, schema,
            ' cube, dimension, hierarchy and level unique names, then member and property filters.
            ' Nothing leaves a position unrestricted, so every property of this level is returned.
            Dim MyRestrictionList() As String = _
                New String() _
                { _
                Me.Database.Name, Nothing, Me.Cube.Name, Me.Dimension.UniqueName, _
                Me.Heirarchy.UniqueName, UniqueName, Nothing, Nothing, Nothing _
                }

            Dim MyDataRow As System.Data.DataRow
            Dim MyDataTable As System.Data.DataTable

            ' Jumping to the label at the end of the method simply returns, leaving the collection
            ' empty.
            If Database.ActiveConnection Is Nothing Then GoTo ExtractMemberProperties_from_mycube

            MyDataTable = _
                Database.ActiveConnection.GetSchemaDataSet _
                (Microsoft.AnalysisServices.AdomdClient.AdomdSchemaGuid.MemberProperties, MyRestrictionList).Tables(0)

            If Not MyDataTable Is Nothing Then

                If MyDataTable.Rows Is Nothing Then GoTo ExtractMemberProperties_from_mycube
                If MyDataTable.Rows.Count <= 0 Then GoTo ExtractMemberProperties_from_mycube

                Dim MyMemberProperty As LevelProperty

                For Each MyDataRow In MyDataTable.Rows
                    MyMemberProperty = New LevelProperty(Me)

                    If Not IsDBNull(MyDataRow.Item("PROPERTY_NAME")) Then _
                        MyMemberProperty.Name = CStr(MyDataRow.Item("PROPERTY_NAME"))

                    If Not IsDBNull(MyDataRow.Item("PROPERTY_CAPTION")) Then _
                        MyMemberProperty.Caption = CStr(MyDataRow.Item("PROPERTY_CAPTION"))

                    ' The property's unique name joins the level unique name with the bracketed
                    ' property name. For example, "[Product].[Product].[Category]" and "Color"
                    ' give "[Product].[Product].[Category].[Color]". If either column is null, the
                    ' unique name is left unset.
                    If Not IsDBNull(MyDataRow.Item("LEVEL_UNIQUE_NAME")) AndAlso Not IsDBNull(MyDataRow.Item("PROPERTY_NAME")) Then _
                        MyMemberProperty.UniqueName = CStr(MyDataRow.Item("LEVEL_UNIQUE_NAME")) & ".[" & CStr(MyDataRow.Item("PROPERTY_NAME")) & "]"

                    ' A row is added even when its name or caption is null; the LevelProperty then
                    ' keeps those fields as constructed.
                    mvarLevelProperties.Add(MyMemberProperty)
                Next
            End If

        Catch ex As System.Exception

        Finally
            If mvarLevelProperties Is Nothing Then
                mvarLevelProperties = New LevelProperties(Me)
            End If
        End Try

ExtractMemberProperties_from_mycube:

    End Sub

    Private Sub ExtractMemberProperties_from_mycube()

        Dim MyError As VirtualErrorInfoBase = Nothing

        If mvarLevelProperties Is Nothing Then
            mvarLevelProperties = New LevelProperties(Me)
        End If

        If mvarLevelProperties.Count >= 0 Then
            Exit Sub
        End If

    End Sub


    Public Function FindMembers(ByRef MySearchConditions As LevelSearchConditions) As Members
        Dim MyLevelSearch As New LevelSearch
        Return LevelSearch.Search(MySearchConditions, False)
    End Function

    ''' <summary>
    ''' The work is handed to the 2005-specific routine only for MSOLAPServer_2005 servers; every
    ''' other server type uses the general routine.
    ''' </summary>
    Public Function DistinctLevelPropertyValues(ByVal PropertyName As String, ByVal MaxMemberCount As Integer) As GarroTix.Strings.StringCollection
        If Me.ServerType = OlapServerType.MSOLAPServer_2005 Then _
            Return GetDistinctPropertyValues2005(PropertyName, MaxMemberCount)
        Return GetDistinctPropertyValues(PropertyName, MaxMemberCount)
    End Function

    ''' <summary>
    ''' Resolves an ADOMD member to this library's Member through its unique name, returning Nothing
    ''' for a Nothing argument.
    ''' </summary>
    Public Function GetMemberFromAdomdMember(ByRef MyAdomdMember As Microsoft.AnalysisServices.AdomdClient.Member) As Member
        If MyAdomdMember Is Nothing Then Return Nothing

        Return MemberFromUniqueName(MyAdomdMember.UniqueName, True, Nothing)
    End Function

    ''' <summary>
    ''' Finds a member by unique name, checking three sources in order: the level's loaded members,
    ''' then FilteredMembers, then an MDX query against the cube. Nothing is returned when none
    ''' finds it or when the query path fails. The list comparisons are exact, case-sensitive string
    ''' matches.
    ''' </summary>
    Public Function MemberFromUniqueName1(ByVal MemberUniqueName As String) As Member
        If mvarMembers Is Nothing Then Return Nothing

        If mvarMembers.Count > 0 Then
            Dim MyMember As Member
            For Each MyMember In mvarMembers
                If MyMember.UniqueName.Equals(MemberUniqueName) Then Return MyMember
            Next
        End If

        'Provjeriti da li se trazeni member nalazi u filterdmembers colekciji
        If FilteredMembers.Count > 0 Then
            Dim MyMember As Member
            For Each MyMember In FilteredMembers
                If MyMember.UniqueName.Equals(MemberUniqueName) Then Return MyMember
            Next
        End If

        Try
            ' Doubled quotes are collapsed, so a name that arrives escaped still names the
            ' member: "a''b" and "a'b" both become "a'b". Removing ".CHILDREN" is
            ' case-sensitive, so ".Children" stays in the name.
            MemberUniqueName = Replace(MemberUniqueName, "''", "'")
            MemberUniqueName = Replace(MemberUniqueName, ".CHILDREN", "")

            Dim C As Integer
            Dim MyMdxCommand As String = String.Empty

            ' The query puts the single member on the first axis. For example, "[Product].[Bikes]"
            ' in cube "Sales" gives SELECT { [Product].[Bikes] } ON AXIS(0) FROM [Sales].
            MyMdxCommand += "SELECT" & vbNewLine
            MyMdxCommand += "{" & vbNewLine
            MyMdxCommand += MemberUniqueName & vbNewLine
            MyMdxCommand += "}" & vbNewLine
            MyMdxCommand += "ON AXIS(0)" & vbNewLine
            MyMdxCommand += "FROM" & vbNewLine
            MyMdxCommand += "[" & Cube.Name & "]"

            Dim MyError As VirtualErrorInfoBase = Nothing
            Dim MyCellset As Microsoft.AnalysisServices.AdomdClient.CellSet = Cube.ExecuteCellSet(MyMdxCommand, MyError)

            If Not MyCellset Is Nothing Then
                If MyCellset.Axes(0).Positions.Count > 0 Then
                    Dim MyPosition As Microsoft.AnalysisServices.AdomdClient.Position _
                        = MyCellset.Axes(0).Positions(0)

                    If MyPosition.Members.Count > 0 Then
                        Dim MyMember As Microsoft.AnalysisServices.AdomdClient.Member _
                            = MyPosition.Members(0)

                        ' The member is rebuilt from the first member of the first position on the
                        ' axis. Its child count is converted to Integer.
                        Dim MyBaseOlapMember As New Member(Me)
                        MyBaseOlapMember.OlapType = OlapType.Member
                        MyBaseOlapMember.Name = MyMember.Name
                        MyBaseOlapMember.UniqueName = MyMember.UniqueName
                        MyBaseOlapMember.MemberCaption = MyMember.Caption
                        MyBaseOlapMember.MemberChildrenCardinality = CType(MyMember.ChildCount, Integer)

                        ' The member is flagged as default only when its unique name equals the
                        ' hierarchy's default member string exactly.
                        If MyBaseOlapMember.UniqueName = Heirarchy.DefaultMember Then
                            MyBaseOlapMember.MemberDefault = True
                        Else
                            MyBaseOlapMember.MemberDefault = False
                        End If

                        ' A failure while fetching or reading these properties is swallowed. The
                        ' member is still returned with the fields set above, and an empty
                        ' MemberExpression is only set if the line before it succeeded.
                        Try
                            MyMember.FetchAllProperties()

                            If Not IsDBNull(MyMember.Properties(18 + C).Value) Then _
                                MyBaseOlapMember.MemberExpression = Replace _
                                (CommonRoutines.OptimizeMdxCommand _
                                (CType(MyMember.Properties(18 + C).Value, String)), ControlChars.NewLine, "")

                            If MyBaseOlapMember.MemberExpression Is Nothing Then _
                                MyBaseOlapMember.MemberExpression = ""

                            If Not IsDBNull(MyMember.Properties(19 + C).Value) Then _
                                MyBaseOlapMember.MemberKey = CType(MyMember.Properties(19 + C).Value, String)

                            If Not IsDBNull(MyMember.Properties(20 + C).Value) Then _
                                MyBaseOlapMember.MemberIsPlaceholder = CType(MyMember.Properties(20 + C).Value, Boolean)

                            If Not IsDBNull(MyMember.Properties(21 + C).Value) Then _
                                MyBaseOlapMember.MemberIsData = CType(MyMember.Properties(21 + C).Value, Boolean)

                        Catch ex As System.Exception

                        End Try


                        ' Reading LevelProperties is what fills mvarLevelProperties through the
                        ' extraction routines above. Each level property then gets a
                        ' MemberProperty whose unique name is the level's unique name plus the
                        ' bracketed property name.
                        If Me.LevelProperties.Count > 0 Then
                            Dim MyLevelCounter As Integer


                            For MyLevelCounter = 0 To Me.LevelProperties.Count - 1
                                Dim MyMemberPropertyBind As New MemberProperty(MyBaseOlapMember)
                                Dim MyMemberPropertyName As String
                                Dim MyBindMemberName As String

                                MyMemberPropertyName = ""
                                MyMemberPropertyName &= UniqueName & "."
                                MyMemberPropertyName &= "["
                                MyMemberPropertyName &= Me.LevelProperties(MyLevelCounter).Name
                                MyMemberPropertyName &= "]"

                                MyMemberPropertyBind.UniqueName = MyMemberPropertyName

                                If Not IsDBNull(MyMember.Properties(MyMemberPropertyName).Value) Then

                                    ' The bound name is the text after the last "].[" with any "]"
                                    ' removed. For example, "[Product].[Category].[Color]" gives
                                    ' "Color". A name without "].[" has all brackets stripped, so
                                    ' "[Color]" also gives "Color".
                                    Dim MyIndex As Integer _
                                    = InStrRev(MyMember.Properties(MyMemberPropertyName).Name, "].[")

                                    If MyIndex > 0 Then
                                        MyBindMemberName = _
                                        Mid(MyMember.Properties(MyMemberPropertyName).Name, MyIndex + Len("].["))
                                    Else
                                        MyBindMemberName _
                                        = Replace(MyMember.Properties(MyMemberPropertyName).Name, "[", "")
                                    End If

                                    MyBindMemberName = Replace(MyBindMemberName, "]", "")
                                    MyMemberPropertyBind.Name = MyBindMemberName
                                    MyMemberPropertyBind.Value = MyMember.Properties(MyMemberPropertyName).Value
                                End If

                                ' The property is attached even when its value is null; in that
                                ' case only its UniqueName is set.
                                MyBaseOlapMember.AddCustomMemberProperty(MyMemberPropertyBind)
                            Next

                        End If


                        Return MyBaseOlapMember

                    End If
                End If
            End If

        Catch ex As System.Exception

        End Try

        ' Reached when the cell set is Nothing, its axis has no positions or members, or any
        ' exception occurred in the query path.
        Return Nothing

    End Function

End Class
