' Collects cube actions from the server's Actions schema rowset for a list of members. It also
' finds the level to drill down to from a member by running a one-axis MDX query, creates hidden
' dimension, hierarchy and level objects for names missing from the visible metadata, and loads or
' creates named inner query groups from the registered client configuration. ActionsByDrillThrough
' resets the shared myActions collection and then hands each rowset to ExtractActions, which turns
' each row into an Action through ActionReturn and appends it. The hidden-object helpers chain
' dimension to hierarchy to level, and each caches new objects on its parent so a repeated lookup
' returns the same instance. Inner query groups are cached in mvarCPInnerQueryGroups, which
' CreateCPInnerQueryGroup and CPInnerQuery read after first touching CPInnerQueryGroups to fill
' it.
Option Strict Off
Option Explicit On

Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Utility
Imports GarroTix.Connectors.MSOlap80.ErrorInfo


Partial Public Class Cube
    Inherits BaseOlapElement
    Implements ILocalization


#Region "Actions"


    ''' <summary>
    ''' For each member string, queries the Actions rowset several times with different restriction
    ''' sets and adds every returned row to one collection. Rows are not checked against rows added
    ''' by earlier queries, so an action matched by two restriction sets can appear twice.
    ''' </summary>
    Public ReadOnly Property ActionsByDrillThrough(ByVal MyMembers As GarroTix.Strings.CPStrings) As Actions

        Get
            ' myActions is the field that ExtractActions appends to, so it must be replaced before
            ' any ExtractActions call. Doing so discards the actions from the previous read of
            ' this property.
            myActions = New Actions(Me)
            '                       12.08.2011
            'try to get actions by using current MemberUniqueName
            For Each myMember As String In MyMembers
                ' A failure while handling one member skips only that member's remaining queries,
                ' and the loop goes on with the next member.
                Try
                    Dim objTable As DataTable = Nothing
                    ' Each restriction array is positional in the MDSCHEMA_ACTIONS order: catalog,
                    ' schema, cube, action name, action type, coordinate, coordinate type and, in
                    ' the 2000 branch, invocation. A Nothing entry leaves that column
                    ' unrestricted.
                    Select Case Me.ServerType
                        Case OlapServerType.MSOLAPServer_2000
                            'in MS Olap 2000 we must provide current
                            'member or use MID cubes

                            'at first time use memberuniquename
                            'this case provide "dim1.dm1_5.[A]"
                            Try

                                ' The first 2000 attempt treats the member string as a cell
                                ' coordinate.
                                Dim objRestrictions2000() As Object = New Object() _
                                           {Database.Name, Nothing, Name, Nothing, Nothing, _
                                           myMember, ActionCoordinateTypeEnum.Cell, _
                                           ActionInvocationType2000Enum.All}

                                ' With no connection, the whole property returns at once with
                                ' whatever was collected for earlier members.
                                If Database.ActiveConnection Is Nothing Then
                                    Return myActions
                                Else
                                    objTable = Database.ActiveConnection.GetSchemaDataSet(AdomdSchemaGuid.Actions, objRestrictions2000).Tables(0)
                                    ExtractActions(objTable, myMember)
                                End If
                            Catch ex1 As Exception
                            End Try

                            'at second time use membername
                            'this case provide "[A]"
                            Try
                                ' The second attempt sends the same string as a member coordinate,
                                ' and its rows are added to those from the cell attempt.
                                Dim objRestrictions2000() As Object = New Object() _
                                                                     {Database.Name, Nothing, Name, Nothing, Nothing, _
                                                                      myMember, ActionCoordinateTypeEnum.Member, _
                                                                      ActionInvocationType2000Enum.All}


                                If Database.ActiveConnection Is Nothing Then
                                    Return myActions
                                Else
                                    objTable = Database.ActiveConnection.GetSchemaDataSet(AdomdSchemaGuid.Actions, objRestrictions2000).Tables(0)
                                    ExtractActions(objTable, myMember)
                                End If
                            Catch ex1 As Exception
                            End Try


                            'at last time try to find Measures dimension actiona
                            Try
                                ' This attempt ignores the member and asks for actions scoped to
                                ' the measures level. ExtractActions still stamps the rows with
                                ' myMember as their coordinate name.
                                Dim objRestrictions2000() As Object = New Object() _
                                           {Database.Name, Nothing, Name, Nothing, Nothing, _
                                           "[Measures].[MeasuresLevel]", ActionCoordinateTypeEnum.Level, _
                                           ActionInvocationType2000Enum.All}

                                If Database.ActiveConnection Is Nothing Then
                                    Return myActions
                                Else
                                    objTable = Database.ActiveConnection.GetSchemaDataSet(AdomdSchemaGuid.Actions, objRestrictions2000).Tables(0)
                                    ExtractActions(objTable, myMember)
                                End If
                            Catch ex1 As Exception
                            End Try

                            'at last time try to find Measures dimension actiona
                            Try
                                ' Asks for actions scoped to the whole Measures dimension. These
                                ' are also tagged with the current member.
                                Dim objRestrictions2000() As Object = New Object() _
                                           {Database.Name, Nothing, Name, Nothing, Nothing, _
                                           "[Measures]", ActionCoordinateTypeEnum.Dimension, _
                                           ActionInvocationType2000Enum.All}

                                If Database.ActiveConnection Is Nothing Then
                                    Return myActions
                                Else
                                    objTable = Database.ActiveConnection.GetSchemaDataSet(AdomdSchemaGuid.Actions, objRestrictions2000).Tables(0)
                                    ExtractActions(objTable, myMember)
                                End If
                            Catch ex1 As Exception

                            End Try

                            ' Clearing the table means that, if the cube-wide query throws,
                            ' ExtractActions below receives Nothing and adds nothing, instead of
                            ' adding the Measures rows a second time.
                            objTable = Nothing
                            'at last times try cube-wide actions
                            Try
                                ' For cube-scoped actions, the coordinate restriction is the cube
                                ' name itself.
                                Dim objRestrictions2000() As Object = New Object() _
                                           {Database.Name, Nothing, Name, Nothing, Nothing, _
                                           Name, ActionCoordinateTypeEnum.Cube, _
                                           ActionInvocationType2000Enum.All}

                                If Database.ActiveConnection Is Nothing Then
                                    Return myActions
                                Else
                                    objTable = Database.ActiveConnection.GetSchemaDataSet(AdomdSchemaGuid.Actions, objRestrictions2000).Tables(0)
                                End If
                            Catch ex1 As Exception
                            End Try

                            ' This call sits outside the Try, but ExtractActions catches its own
                            ' exceptions.
                            ExtractActions(objTable, myMember)
                        ' Server types not listed here, such as ORACLE, fall through the Select,
                        ' so no actions are added for them.
                        Case OlapServerType.MSOLAPServer_2005, OlapServerType.MSOLAPServer_2008, OlapServerType.MSOLAPServer_2012, OlapServerType.MSOLAPServer_2014

                            Try

                                ' Cell-coordinate query restricted to action type 256.
                                Dim objRestrictions() As Object = New Object() _
                                                  {Database.Name, Nothing, Name, Nothing, 256, _
                                                  myMember, ActionCoordinateTypeEnum.Cell}

                                If Database.ActiveConnection Is Nothing Then
                                    Return myActions
                                Else
                                    objTable = Database.ActiveConnection.GetSchemaDataSet(AdomdSchemaGuid.Actions, objRestrictions).Tables(0)
                                    ExtractActions(objTable, myMember)
                                End If
                            Catch ex As Exception
                            End Try

                            Try

                                ' This query has no connection check, so a missing connection
                                ' throws here and the Try swallows it. It restricts to member
                                ' coordinates with action type 0.
                                Dim objRestrictions() As Object = New Object() _
                                                  {Database.Name, Nothing, Name, Nothing, 0, _
                                                  myMember, ActionCoordinateTypeEnum.Member}

                                objTable = Database.ActiveConnection.GetSchemaDataSet(AdomdSchemaGuid.Actions, objRestrictions).Tables(0)
                                ExtractActions(objTable, myMember)
                            Catch ex As Exception

                            End Try

                            ' The same member-coordinate query repeated with action type 1. Its
                            ' rows are added after those of type 0.
                            Try
                                Dim objRestrictions() As Object = New Object() _
                                                   {Database.Name, Nothing, Name, Nothing, 1, _
                                                   myMember, ActionCoordinateTypeEnum.Member}

                                objTable = Database.ActiveConnection.GetSchemaDataSet(AdomdSchemaGuid.Actions, objRestrictions).Tables(0)
                                ExtractActions(objTable, myMember)
                            Catch ex As Exception
                            End Try

                    End Select
                Catch objException As Exception

                End Try
            Next

            ' Returns an empty collection when no query produced rows.
            Return myActions

        End Get

    End Property

    ''' <summary>
    ''' Builds a fixed interactive drill-through action on a cell without asking the server. Only
    ''' CoordinateName depends on the argument.
    ''' </summary>
    Public Function GetDrillThroughAction(ByVal myMember As String) As Action
        GetDrillThroughAction = New Action(Me)
        GetDrillThroughAction.CoordinateName = myMember
        GetDrillThroughAction.Name = "Drill Through..."
        GetDrillThroughAction.Caption = "Drill Through..."
        GetDrillThroughAction.Description = ""
        GetDrillThroughAction.Content = ""
        GetDrillThroughAction.CoordinateType = ActionCoordinateTypeEnum.Cell
        GetDrillThroughAction.Type = ActionTypeEnum.DrillThrough
        GetDrillThroughAction.InvocationType = ActionInvocationTypeEnum.Interactive
        GetDrillThroughAction.ApplicationName = ""

    End Function

    ''' <summary>
    ''' Maps one Actions rowset row onto a new Action tagged with myMember. Only non-null columns
    ''' are copied, so a DBNull column leaves that property as the Action constructor set it.
    ''' Conversion errors propagate to ExtractActions.
    ''' </summary>
    Private Function ActionReturn(ByRef l_row As DataRow, ByVal myMember As String) As Action
        ActionReturn = New Action(Me)
        ActionReturn.CoordinateName = myMember

        If Not IsDBNull(l_row("ACTION_NAME")) Then
            ActionReturn.Name = l_row("ACTION_NAME")
        End If

        If Not IsDBNull(l_row("ACTION_CAPTION")) Then
            ActionReturn.Caption = l_row("ACTION_CAPTION")
        End If

        If Not IsDBNull(l_row("DESCRIPTION")) Then
            ActionReturn.Description = l_row("DESCRIPTION")
        End If

        If Not IsDBNull(l_row("CONTENT")) Then
            ActionReturn.Content = l_row("CONTENT")
        End If

        If Not IsDBNull(l_row("COORDINATE_TYPE")) Then
            ActionReturn.CoordinateType = CStr(l_row("COORDINATE_TYPE"))
        End If

        If Not IsDBNull(l_row("COORDINATE")) Then
            ActionReturn.Coordinate = l_row("COORDINATE")
        End If

        If Not IsDBNull(l_row("ACTION_TYPE")) Then
            ActionReturn.Type = CStr(l_row("ACTION_TYPE"))
        End If

        If Not IsDBNull(l_row("INVOCATION")) Then
            ActionReturn.InvocationType = CStr(l_row("INVOCATION"))
        End If

        If Not IsDBNull(l_row("APPLICATION")) Then
            ActionReturn.ApplicationName = l_row("APPLICATION")
        End If

    End Function

    ''' <summary>
    ''' Appends one Action per row to the shared myActions. A Nothing table, a Nothing Rows
    ''' collection or zero rows adds nothing. An exception part-way keeps the rows already added and
    ''' drops the rest.
    ''' </summary>
    Private Sub ExtractActions(ByRef objTable As DataTable, ByVal myMember As String)
        Dim l_row As DataRow
        Dim myAction As Action

        Try
            If objTable Is Nothing Then Exit Sub
            If objTable.Rows Is Nothing Then Exit Sub
            If objTable.Rows.Count <= 0 Then Exit Sub

            For Each l_row In objTable.Rows

                myAction = ActionReturn(l_row, myMember)
                If Not myAction Is Nothing Then myActions.Add(myAction)

            Next

        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region "CurrentMember"

    ''' <summary>
    ''' Runs SELECT {member} ON AXIS(0) FROM [cube] and looks up the level of the first returned
    ''' member. If that member has children and its first child lies on a level other than that
    ''' level's NextLevel, the child's level is returned instead. No result, an unknown level or any
    ''' exception gives Nothing.
    ''' </summary>
    Public Function GetDrilldownLevelfromMemberUniqueName(ByVal MemberUniqueName As String) As Level
        '10.06.2010
        'try to find currentMember by providing MemberUniqueName
        Dim l_string As String = ""
        Dim CloneMember As Member = Nothing
        Dim l_cellset As CellSet
        Dim l_error As VirtualErrorInfoBase = Nothing
        Dim m_tuple As Position
        Dim m_member As Microsoft.AnalysisServices.AdomdClient.Member
        Dim l_collection As Microsoft.AnalysisServices.AdomdClient.MemberCollection
        Dim l_member As Microsoft.AnalysisServices.AdomdClient.Member
        Dim l_level As Level

        Try

            ' Doubled quotes are collapsed, as a quote needs no escape inside a bracketed name.
            ' Both "[Shop].[A'B]" and "[Shop].[A''B]" become "[Shop].[A'B]".
            MemberUniqueName = Replace(MemberUniqueName, "''", "'")
            ' Strips a ".CHILDREN" suffix so that "[Shop].[A].CHILDREN" queries the member
            ' "[Shop].[A]" itself. Replace compares binary by default, so ".Children" in another
            ' case is left in place.
            MemberUniqueName = Replace(MemberUniqueName, ".CHILDREN", "")

            l_string = ""
            ' For "[Shop].[A]" on cube Sales, this builds SELECT { [Shop].[A] } ON AXIS(0) FROM
            ' [Sales], with a line break between the parts.
            l_string = l_string + "SELECT" + vbCrLf
            l_string = l_string + "{" + vbCrLf
            l_string = l_string + MemberUniqueName + vbCrLf
            l_string = l_string + "}" + vbCrLf
            l_string = l_string + "ON AXIS(0)" + vbCrLf
            l_string = l_string + "FROM" + vbCrLf
            l_string = l_string + "[" + Name + "]"

            ' ExecuteCellSet reports failures through l_error. A Nothing cellset skips every step
            ' below, and the function returns Nothing.
            l_cellset = ExecuteCellSet(l_string, l_error)

            If Not l_cellset Is Nothing Then

                If l_cellset.Axes(0).Positions.Count > 0 Then
                    m_tuple = l_cellset.Axes(0).Positions(0)

                    If m_tuple.Members.Count > 0 Then
                        m_member = m_tuple.Members(0)

                        l_level = Nothing
                        If Not m_member Is Nothing Then
                            ' Resolves the level through this cube's metadata by the LevelName of
                            ' the ADOMD member. An unmatched name gives Nothing, which ends the
                            ' search.
                            l_level = LevelFromUniqueName(m_member.LevelName)
                        End If

                        If Not l_level Is Nothing Then

                            'hasta este momento encontraron el nivel al cual pertenece
                            'el m_member.UniqueName
                            'ahora hay que verificar que el valor actual que es
                            'm_member.UniqueName es el valor de default del Heirarchy al
                            'que pertenece

                            If Me.ServerType = OlapServerType.ORACLE Then
                                ' On ORACLE the member is built from the level and unique name
                                ' only. Other servers wrap the ADOMD member. Both paths then copy
                                ' name, caption and child count explicitly.
                                CloneMember = New Member(l_level)
                                CloneMember.UniqueName = m_member.UniqueName
                            Else
                                CloneMember = New Member(l_level, m_member)
                            End If

                            CloneMember.OlapType = OlapType.Member

                            CloneMember.Name = m_member.Name
                            CloneMember.UniqueName = m_member.UniqueName
                            CloneMember.MemberCaption = m_member.Caption
                            CloneMember.MemberChildrenCardinality = m_member.ChildCount

                            ' Exact string comparison of the unique name against the hierarchy's
                            ' default member.
                            If CloneMember.UniqueName = l_level.Heirarchy.DefaultMember Then
                                CloneMember.MemberDefault = True
                            Else
                                CloneMember.MemberDefault = False
                            End If

                            ' Only a member reporting children fetches one child (start 0, count
                            ' 1), to see which level lies directly beneath it.
                            If CloneMember.MemberChildrenCardinality > 0 Then

                                l_collection = m_member.GetChildren(0, 1)

                                If l_collection Is Nothing Then
                                    ' Leaving here returns Nothing, because the function result is
                                    ' only assigned after the If block, even though l_level was
                                    ' found.
                                    Exit Function
                                ElseIf l_collection.Count <= 0 Then
                                    Exit Function
                                Else
                                    l_member = l_collection.Item(0)
                                    ' When the child sits on a level other than NextLevel, that
                                    ' actual level is looked up and returned. If NextLevel is
                                    ' Nothing, the access throws and the Catch returns Nothing.
                                    If l_member.LevelName <> l_level.NextLevel.UniqueName Then
                                        l_level = Nothing

                                        l_level = LevelFromUniqueName(l_member.LevelName)

                                    End If
                                End If

                            End If
                        End If

                    End If
                End If

            End If

            GetDrilldownLevelfromMemberUniqueName = l_level

        Catch ex As Exception
            ' Any exception returns Nothing, including after a level was found.
            Exit Function
        End Try


    End Function

    ''' <summary>
    ''' Follows first children down while members are placeholders, and writes the level name of the
    ''' first non-placeholder member into MyLevelUniqueName. The same ByRef string is passed on each
    ''' recursion, so the result flows back to the first caller. A placeholder without children, or
    ''' an error, leaves the string empty.
    ''' </summary>
    Private Sub ExtractCascadeLevel(ByRef MyMember As Member, ByRef MyLevelUniqueName As String)

        Dim l_member As Microsoft.AnalysisServices.AdomdClient.Member
        Dim l_collection As Microsoft.AnalysisServices.AdomdClient.MemberCollection
        Dim CascadeMember As Member


        ' A non-empty name on entry makes the call a no-op, so a name already found is never
        ' overwritten.
        If MyLevelUniqueName <> "" Then Exit Sub

        Try


            ' A non-placeholder member at the start supplies its own level name directly.
            If MyMember.MemberIsPlaceholder = True Then
                l_collection = MyMember.AdomdMember.GetChildren(0, 1)

                If l_collection Is Nothing Then
                    Exit Sub
                ElseIf l_collection.Count <= 0 Then
                    Exit Sub
                End If

                l_member = l_collection.Item(0)

                If Me.ServerType = OlapServerType.ORACLE Then
                    ' The child is placed on the level below the parent member's level. On ORACLE
                    ' it carries only the unique name, as in the drill-down lookup.
                    CascadeMember = New Member(MyMember.ParentLevel.NextLevel)
                    CascadeMember.UniqueName = l_member.UniqueName
                Else
                    CascadeMember = New Member(MyMember.ParentLevel.NextLevel, l_member)
                End If

                Try
                    l_member.FetchAllProperties()
                    ' The placeholder flag is read from property index 20 after fetching all
                    ' properties. DBNull leaves the flag as the constructor set it, which then
                    ' decides whether the descent continues.
                    If Not IsDBNull(l_member.Properties(20).Value) Then
                        CascadeMember.MemberIsPlaceholder = l_member.Properties(20).Value

                    End If

                    ' Each call descends one level, so a chain of n placeholder levels costs n
                    ' child fetches and n property fetches.
                    If CascadeMember.MemberIsPlaceholder Then
                        ExtractCascadeLevel(CascadeMember, MyLevelUniqueName)
                    Else
                        MyLevelUniqueName = CascadeMember.LevelName
                        Exit Sub
                    End If

                Catch ex As Exception

                End Try

            Else
                MyLevelUniqueName = MyMember.LevelName
                Exit Sub
            End If


        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region "InvisibleDimensions"

    ''' <summary>
    ''' Returns the visible dimension of that name if the cube has one. Otherwise it checks the
    ''' cache of hidden dimensions, which is created on first use. Otherwise it creates a hidden
    ''' dimension named "[name]", for example "Store" becomes "[Store]", and caches it. Any
    ''' exception returns Nothing.
    ''' </summary>
    Private Function GetInvisibleDimension(ByVal MyDimensionName As String) As Dimension
        'debe existir un proceso que normaliza las diferentes formas
        'que puede adquirir el nombre del dimension con el objetvo
        'de lograr encontrar la propiedad como invisible 27.12.2006

        Try

            If Me.Dimensions(MyDimensionName) Is Nothing = False Then
                GetInvisibleDimension = Me.Dimensions(MyDimensionName)
                Exit Function
            Else
                If mvarInvisibleDimensions Is Nothing Then
                    mvarInvisibleDimensions = New Dimensions(Me)
                End If
            End If


            ' The Count check avoids an Item lookup on an empty cache. A cache miss falls through
            ' to creation.
            If mvarInvisibleDimensions.Count > 0 Then
                If Not mvarInvisibleDimensions.Item(MyDimensionName) Is Nothing Then
                    GetInvisibleDimension = mvarInvisibleDimensions.Item(MyDimensionName)
                    Exit Function
                End If
            End If

            ' Only the name is wrapped in brackets, with no escaping, so the caller must pass the
            ' bare dimension name.
            Dim m_dimension As Dimension = _
                New Dimension(Me, MyDimensionName, "[" & MyDimensionName & "]")

            m_dimension.IsVisible = False
            mvarInvisibleDimensions.Add(m_dimension)
            GetInvisibleDimension = m_dimension

        Catch ex As Exception
            Exit Function

        End Try

    End Function

    ''' <summary>
    ''' Returns a hierarchy of the named dimension. It searches the visible hierarchies, but only
    ''' for a visible dimension, and then the dimension's hidden hierarchies. Failing both, it
    ''' creates a hidden hierarchy with unique name dimension unique name plus ".[name]", for
    ''' example "[Store].[City]".
    ''' </summary>
    Private Function GetInvisibleHeirarchy(ByVal MyDimensionName As String, _
                                            ByVal MyHeirarchyName As String) As Heirarchy

        Dim m_dimension As Dimension
        Dim m_heirarchy As Heirarchy

        Try

            m_dimension = GetInvisibleDimension(MyDimensionName)
            If m_dimension Is Nothing = True Then
                GetInvisibleHeirarchy = Nothing
                Exit Function
            End If

            ' A hidden dimension made by GetInvisibleDimension is looked up only among its hidden
            ' hierarchies.
            If m_dimension.IsVisible = True Then
                If m_dimension.Heirarchies.Count > 0 Then
                    If Not m_dimension.Heirarchies.Item(MyHeirarchyName) Is Nothing Then
                        GetInvisibleHeirarchy = m_dimension.Heirarchies.Item(MyHeirarchyName)
                        Exit Function
                    End If
                End If
            End If

            If m_dimension.InvisibleHierarchies.Count > 0 Then
                If Not m_dimension.InvisibleHierarchies.Item(MyHeirarchyName) Is Nothing Then
                    GetInvisibleHeirarchy = m_dimension.InvisibleHierarchies.Item(MyHeirarchyName)
                    Exit Function
                End If
            End If

            m_heirarchy = New Heirarchy(m_dimension, MyHeirarchyName, m_dimension.UniqueName & ".[" & MyHeirarchyName & "]")
            ' New hidden hierarchies are marked as attribute hierarchies and stored on the
            ' dimension, so the next call for the same name finds them above.
            m_heirarchy.HierarchyOrigin = HierarchyOriginEnum.Attribute
            m_dimension.InvisibleHierarchies.Add(m_heirarchy)
            GetInvisibleHeirarchy = m_heirarchy

        Catch ex As Exception
            Exit Function

        End Try

    End Function

    ''' <summary>
    ''' Returns a cached hidden level of the resolved hierarchy, or creates one with Depth 0 and the
    ''' name as caption. Its unique name is the hierarchy unique name plus ".[name]", for example
    ''' "[Store].[City].[City]". Visible levels are not searched, even on a visible hierarchy.
    ''' </summary>
    Private Function GetInvisibleLevel(ByVal MyDimensionName As String, _
                                      ByVal MyHeirarchyName As String, _
                                      ByVal MyLevelName As String) As Level

        Dim m_heirarchy As Heirarchy
        Dim m_level As Level

        Try

            ' A Nothing hierarchy means the dimension lookup failed earlier in the chain, so no
            ' level is created.
            m_heirarchy = GetInvisibleHeirarchy(MyDimensionName, MyHeirarchyName)
            If m_heirarchy Is Nothing = True Then
                GetInvisibleLevel = Nothing
                Exit Function
            End If

            If m_heirarchy.InvisibleLevels.Count > 0 Then
                If Not m_heirarchy.InvisibleLevels.Item(MyLevelName) Is Nothing Then
                    GetInvisibleLevel = m_heirarchy.InvisibleLevels.Item(MyLevelName)
                    Exit Function
                End If
            End If

            m_level = New Level(m_heirarchy, MyLevelName, m_heirarchy.UniqueName & ".[" & MyLevelName & "]")
            m_level.Caption = MyLevelName
            m_level.Depth = 0
            m_heirarchy.InvisibleLevels.Add(m_level)
            GetInvisibleLevel = m_level

        Catch ex As Exception
            Exit Function

        End Try

    End Function

#End Region

#Region "InnerQuery"

    ''' <summary>
    ''' Loads the groups registered for this cube, found by server network name, then database name,
    ''' then cube name, and keeps only groups whose IsValidDocument is True, together with their
    ''' queries. A non-empty cache is returned as is, while an empty cache is rebuilt on every read.
    ''' A missing link at any step returns the cache, and an exception leaves it holding the groups
    ''' added so far.
    ''' </summary>
    Public ReadOnly Property CPInnerQueryGroups() As CPInnerQueryGroups
        Get
            'se verifica si la coleccion no ha sido inicializada
            If mvarCPInnerQueryGroups Is Nothing = True Then mvarCPInnerQueryGroups = New CPInnerQueryGroups(Me)

            If Me.ServerType = OlapServerType.MSOLAPServer_2000 Then
                ' For 2000 servers, each read returns a new empty collection, while the field
                ' stays empty. Callers that then read mvarCPInnerQueryGroups see the field.
                Return New CPInnerQueryGroups(Me)
            End If

            If mvarCPInnerQueryGroups.Count > 0 Then
                Return mvarCPInnerQueryGroups
            End If

            Try
                If Me.Client.RegisteredClient.RegisteredServers Is Nothing Then
                    Return mvarCPInnerQueryGroups
                ElseIf Me.Client.RegisteredClient.RegisteredServers.Count <= 0 Then
                    Return mvarCPInnerQueryGroups
                End If

                ' Registered servers are keyed by the server's network name, not by a connection
                ' string.
                Dim l_server As RegisteredServer = Me.Client.RegisteredClient.RegisteredServers.Item(Me.Server.NetworkName)

                If l_server Is Nothing Then
                    Return mvarCPInnerQueryGroups
                End If

                Dim l_database As RegisteredDatabase = l_server.RegisteredDatabases.Item(Me.Database.Name)

                If l_database Is Nothing Then
                    Return mvarCPInnerQueryGroups
                End If

                Dim l_cube As RegisteredCube = l_database.RegisteredCubes.Item(Me.Name)

                If l_cube Is Nothing Then
                    Return mvarCPInnerQueryGroups
                End If

                'aqui todavia no hay nada registrado
                If l_cube.RegisteredInnerQueryGroups Is Nothing Then
                    Return mvarCPInnerQueryGroups
                ElseIf l_cube.RegisteredInnerQueryGroups.Count <= 0 Then
                    Return mvarCPInnerQueryGroups
                End If

                Dim l_InnerQueryGroup As RegisteredInnerQueryGroup
                Dim l_CPInnerQueryGroup As CPInnerQueryGroup
                Dim l_CPInnerQuery As CPInnerQuery
                Dim l_InnerQuery As RegisteredInnerQuery

                For Each l_InnerQueryGroup In l_cube.RegisteredInnerQueryGroups

                    ' A group whose IsValidDocument is False is skipped together with all of its
                    ' queries.
                    If l_InnerQueryGroup.IsValidDocument Then
                        l_CPInnerQueryGroup = New CPInnerQueryGroup(Me)
                        l_CPInnerQueryGroup.Name = l_InnerQueryGroup.Name

                        If Not l_InnerQueryGroup.RegisteredInnerQueries Is Nothing Then
                            If l_InnerQueryGroup.RegisteredInnerQueries.Count > 0 Then
                                For Each l_InnerQuery In l_InnerQueryGroup.RegisteredInnerQueries
                                    ' Each registered query becomes a new CPInnerQuery owned by
                                    ' the new group, carrying only its name and MDX text.
                                    l_CPInnerQuery = New CPInnerQuery(l_CPInnerQueryGroup)
                                    l_CPInnerQuery.Name = l_InnerQuery.Name
                                    l_CPInnerQuery.MdxCommand = l_InnerQuery.MdxCommand
                                    l_CPInnerQueryGroup.CPInnerQueries.Add(l_CPInnerQuery)
                                Next
                            End If
                        End If

                        mvarCPInnerQueryGroups.Add(l_CPInnerQueryGroup)
                    End If

                Next

            Catch ex As Exception

            End Try

            Return mvarCPInnerQueryGroups

        End Get

    End Property

    ''' <summary>
    ''' Creates and registers a new group. It returns Nothing for a missing client, a Nothing or
    ''' empty name, a name already used, a failed registration or any exception. Names are compared
    ''' through ToUpper, so "SALES" clashes with an existing "Sales", and the user sees a message
    ''' box.
    ''' </summary>
    Public Function CreateCPInnerQueryGroup(ByVal MyGroupName As String) As CPInnerQueryGroup
        Dim l_group As CPInnerQueryGroup = Nothing

        Try

            If Me.Client Is Nothing Then
                Return Nothing
            End If

            If MyGroupName Is Nothing Then
                Return Nothing
            End If

            If MyGroupName.Equals(String.Empty) Then
                Return Nothing
            End If

            ' Reading the property fills mvarCPInnerQueryGroups from the registration before the
            ' duplicate check loops over the field.
            If Not Me.CPInnerQueryGroups Is Nothing Then
                If mvarCPInnerQueryGroups.Count > 0 Then
                    Dim tempGroup As CPInnerQueryGroup
                    For Each tempGroup In mvarCPInnerQueryGroups
                        If tempGroup.Name.ToUpper.Equals(MyGroupName.ToUpper) Then
                            Windows.Forms.MessageBox.Show("Group name already exists.", "CubePlayer", _
                                                          Windows.Forms.MessageBoxButtons.OK, _
                                                          Windows.Forms.MessageBoxIcon.Exclamation)

                            Return Nothing

                        End If
                    Next
                End If
            End If

            l_group = Nothing
            l_group = New CPInnerQueryGroup(Me)
            l_group.Name = MyGroupName

            ' The group joins the cache only after the client registers it, so the cache lists
            ' only groups the registration accepted.
            If Me.Client.RegisteredClient.RegisteredInnerQueryGroup(l_group) Then
                mvarCPInnerQueryGroups.Add(l_group)
                Return l_group
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Finds a query by group name and query name, both compared through ToUpper, and returns the
    ''' first match or Nothing. A Nothing name throws, because ToUpper is called on it and nothing
    ''' here catches.
    ''' </summary>
    Public ReadOnly Property CPInnerQuery( _
                    ByVal MyGroupName As String, _
                    ByVal MyName As String) As CPInnerQuery

        Get
            Dim l_InnerQuery As CPInnerQuery = Nothing
            Dim l_group As CPInnerQueryGroup

            If Me.CPInnerQueryGroups Is Nothing = True Then
                Return l_InnerQuery
            End If

            If mvarCPInnerQueryGroups.Count <= 0 Then
                Return l_InnerQuery
            End If

            For Each l_group In mvarCPInnerQueryGroups

                ' If no query matches in one group, the search goes on to later groups with the
                ' same name in another case, in cache order.
                If l_group.Name.ToUpper.Equals(MyGroupName.ToUpper) Then
                    If l_group.CPInnerQueries.Count > 0 Then

                        Dim l_tempInnerQuery As CPInnerQuery
                        For Each l_tempInnerQuery In l_group.CPInnerQueries
                            If l_tempInnerQuery.Name.ToUpper.Equals(MyName.ToUpper) Then
                                Return l_tempInnerQuery
                            End If
                        Next
                    End If
                End If

            Next

            Return Nothing

        End Get

    End Property

#End Region

End Class
