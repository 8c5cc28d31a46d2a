' Reads data for one level from an Analysis Services cube through ADOMD.NET, as two kinds of
' lists: member-property values fetched with generated MDX, and Member objects for measures or
' level members. The property-value routines build MDX text from the level's, hierarchy's and
' cube's names, run it through ExecuteMDX and read one FormattedValue per row on axis 1. The
' enumeration routines share the mvarMembers collection as a cache and return it unchanged once it
' holds anything. EnumMeasureMembersOnly reads the cube definition first and falls back to the
' Measures schema rowset. EnumMeasureMembersOnly1 walks cubes, dimensions, hierarchies and levels
' down to this level. SetAdomdDefinition stores the ADOMD level object in mvarAdomdLevel.
#Region "References"

Imports GarroTix.Strings
Imports GarroTix.Arrays
Imports GarroTix.Utility.Objects
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Utility
Imports Microsoft.AnalysisServices.AdomdClient

#End Region

#Region "Level Class"

Partial Public Class Level
    Inherits BaseOlapElement
    Implements IHasMemberProperties
    Implements IHierarchy
    Implements ILocalization


#Region "Variables"


#End Region

#Region "Enum Dimension Members 2005"

    ''' <summary>
    ''' Returns, for every member the level's AllMembers yields, that member's value of the named
    ''' property as formatted text, in axis order, with no filtering or de-duplication. It answers
    ''' with an empty collection when the query returns no cell set or reports an error.
    ''' </summary>
    Private Function GetDistinctPropertyValues2005(ByVal MemberPropertyName As String, _
                                                        ByVal MaxMemberCount As Integer) As Strings.StringCollection

        Dim i As Integer
        Dim cs As CellSet
        Dim outputColl As StringCollection = New StringCollection()
        Dim errorInfo As VirtualErrorInfoBase
        Dim bError As Boolean
        Dim strMDX As String = ""
        ' Name of the calculated measure that carries the property value. For example, property
        ' "Color" gives "[Measures].[Color(MP)]".
        Dim strPropery As String = "[Measures].[" & MemberPropertyName & "(MP)]"
        Dim m As Microsoft.AnalysisServices.AdomdClient.Member
        Dim positionMember As Position

        ' The query pieces are joined with "|" rather than line breaks, and the whole text passes
        ' through CommonRoutines.OptimizeMdxCommand before it is run.
        strMDX = strMDX & "WITH|"
        strMDX = strMDX & "MEMBER|"
        strMDX = strMDX & strPropery & "|"
        strMDX = strMDX & "AS|"
        strMDX = strMDX & "'|"
        strMDX = strMDX & "IIf|"
        strMDX = strMDX & "(|"
        ' Condition of the IIf: the current member's level name must equal this level's Name,
        ' quoted with Chr(34). For example, Name "City" produces .CurrentMember.Level.Name="City".
        strMDX = strMDX & Me.Heirarchy.UniqueName & ".CurrentMember.Level.Name=" & Chr(34) & Me.Name & Chr(34) & ",|"
        ' True branch reads the property from the current member. The doubled quotes in the VB
        ' literal write an MDX empty string, which is what members on other levels get.
        strMDX = strMDX & Me.Heirarchy.UniqueName & ".CurrentMember.Properties(" & Chr(34) & MemberPropertyName & Chr(34) & ")" & ",""""|"
        strMDX = strMDX & ")|"
        strMDX = strMDX & "|"
        strMDX = strMDX & "'|"


        strMDX = strMDX & "SELECT|"
        strMDX = strMDX & "{|"
        strMDX = strMDX & strPropery
        strMDX = strMDX & "}|"
        strMDX = strMDX & "ON AXIS(0)|"


        strMDX = strMDX & ",|"
        strMDX = strMDX & "{|"
        ' AllMembers on the level puts calculated members on the rows as well as regular ones.
        strMDX = strMDX & Me.UniqueName & ".AllMembers|"
        strMDX = strMDX & "}|"
        strMDX = strMDX & "ON AXIS(1)|"

        strMDX = strMDX & "FROM|"
        strMDX = strMDX & "[" & Me.Cube.Name & "]"

        strMDX = CommonRoutines.OptimizeMdxCommand(strMDX)

        errorInfo = Nothing
        Dim output As New CPStrings()

        ' The cell set is used only when it is not Nothing and bError is False. Otherwise output
        ' stays empty and an empty collection is returned.
        cs = ExecuteMDX(strMDX, bError, errorInfo)

        If Not (cs Is Nothing) Then
            If bError = False Then
                ' i starts at 0 and counts rows. Axis 0 holds a single measure, so the cell
                ' ordinal for row r is r and cs(i) is that row's property value. Axis 1 holds one
                ' hierarchy, so each position has one member and advances i once.
                For Each positionMember In cs.Axes(1).Positions
                    For Each m In positionMember.Members
                        output.Add(cs(i).FormattedValue)
                        i = i + 1
                    Next
                Next
            End If
        End If


        ' Copies the buffered values into the returned collection. The loop reuses i from 0, which
        ' is safe because the reading loop above has finished.
        If output.Count > 0 Then
            For i = 0 To output.Count - 1
                outputColl.Add(output(i))
            Next
        End If

        Return (outputColl)

    End Function

#End Region

#Region "Enum Dimension Members"

    ''' <summary>
    ''' Returns each distinct value of the named property among the level's members, sorted
    ''' ascending, optionally capped at MaxMemberCount rows. The query sorts the members by the
    ''' property, compares each member's value with that of the member just before it in the sorted
    ''' order, and keeps only members whose value differs, so each run of equal values contributes
    ''' its first member.
    ''' </summary>
    Private Function GetDistinctPropertyValues(ByVal MemberPropertyName As String, _
                                                        ByVal MaxMemberCount As Integer) As Strings.StringCollection

        Dim i As Integer

        Dim cs As CellSet
        Dim outputColl As StringCollection = New StringCollection()
        Dim errorInfo As VirtualErrorInfoBase
        Dim bError As Boolean
        Dim strMDX As String = ""

        strMDX = strMDX & "WITH" & vbCrLf
        ' myTempSet is the level's members ordered ascending by the property value. BASC sorts
        ' across the whole level without keeping hierarchy order.
        strMDX = strMDX & "SET" & vbCrLf
        strMDX = strMDX & "[myTempSet]" & vbCrLf
        strMDX = strMDX & "AS" & vbCrLf
        strMDX = strMDX & "'" & vbCrLf
        strMDX = strMDX & "Order" & vbCrLf
        strMDX = strMDX & "(" & vbCrLf
        strMDX = strMDX & Me.UniqueName & ".MEMBERS," & vbCrLf
        strMDX = strMDX & Me.Heirarchy.UniqueName & ".Properties(" & Chr(34) & MemberPropertyName & Chr(34) & ")," & vbCrLf
        strMDX = strMDX & "BASC" & vbCrLf
        strMDX = strMDX & ")" & vbCrLf
        strMDX = strMDX & "'" & vbCrLf

        strMDX = strMDX & "MEMBER" & vbCrLf
        ' myTempOriginalRank is the 1-based position of the current member in the level's natural
        ' member order.
        strMDX = strMDX & "[Measures].[myTempOriginalRank]" & vbCrLf
        strMDX = strMDX & "AS" & vbCrLf
        strMDX = strMDX & "'" & vbCrLf
        strMDX = strMDX & "Rank" & vbCrLf
        strMDX = strMDX & "(" & vbCrLf
        strMDX = strMDX & Me.Heirarchy.UniqueName & ".CurrentMember" & "," & vbCrLf
        strMDX = strMDX & Me.UniqueName & ".MEMBERS" & vbCrLf
        strMDX = strMDX & ")" & vbCrLf
        strMDX = strMDX & "'" & vbCrLf


        strMDX = strMDX & "MEMBER" & vbCrLf
        ' myTempSortedRank is the 1-based position of the current member inside the sorted
        ' myTempSet.
        strMDX = strMDX & "[Measures].[myTempSortedRank]" & vbCrLf
        strMDX = strMDX & "AS" & vbCrLf
        strMDX = strMDX & "'" & vbCrLf
        strMDX = strMDX & "Rank" & vbCrLf
        strMDX = strMDX & "(" & vbCrLf
        strMDX = strMDX & Me.Heirarchy.UniqueName & ".CurrentMember" & "," & vbCrLf
        strMDX = strMDX & "[myTempSet]" & vbCrLf
        strMDX = strMDX & ")" & vbCrLf
        strMDX = strMDX & "'" & vbCrLf

        strMDX = strMDX & "MEMBER" & vbCrLf
        ' myTempProperty N is the property value of the current member, and it is also the single
        ' column the query returns.
        strMDX = strMDX & "[Measures].[myTempProperty N]" & vbCrLf
        strMDX = strMDX & "AS" & vbCrLf
        strMDX = strMDX & "'" & vbCrLf

        strMDX = strMDX & Me.Heirarchy.UniqueName & ".Properties(" & Chr(34) & MemberPropertyName & Chr(34) & ")" & vbCrLf
        strMDX = strMDX & "'" & vbCrLf

        strMDX = strMDX & "MEMBER" & vbCrLf
        ' myTempProperty N-1 is the property value of the member just before the current one in
        ' sorted order. Subset at index SortedRank-2 picks that predecessor. Pairing it with
        ' myTempOriginalRank yields its natural rank, and Item at that rank minus 1 fetches it
        ' from the level's members. Example: sorted rank 3 gives Subset start 1 (the second sorted
        ' member); if its original rank is 5, Item(4) is that member.
        strMDX = strMDX & "[Measures].[myTempProperty N-1]" & vbCrLf
        strMDX = strMDX & "AS" & vbCrLf
        strMDX = strMDX & "'" & vbCrLf


        strMDX = strMDX & Me.UniqueName & ".MEMBERS.Item"
        strMDX = strMDX & "(" & vbCrLf
        strMDX = strMDX & "("
        strMDX = strMDX & "Subset"
        strMDX = strMDX & "("
        strMDX = strMDX & "[myTempSet], "
        strMDX = strMDX & "("

        strMDX = strMDX & Me.Heirarchy.UniqueName & ".CurrentMember,"
        strMDX = strMDX & "[Measures].[myTempSortedRank]"
        ' The two "- 1" terms turn the 1-based sorted rank into the 0-based index of the previous
        ' member. A sorted rank of 1 gives start index -1.
        strMDX = strMDX & ") - 1 - 1, 1).Item(0),"
        strMDX = strMDX & "[Measures].[myTempOriginalRank]" & ") - 1).Properties(" & Chr(34) & MemberPropertyName & Chr(34) & ")"
        strMDX = strMDX & "'" & vbCrLf

        strMDX = strMDX & "MEMBER" & vbCrLf
        ' myTempCompareCheck is NULL when the member's value equals its predecessor's and 1
        ' otherwise. The Filter below keeps only non-empty results, so duplicates after the first
        ' are dropped.
        strMDX = strMDX & "[Measures].[myTempCompareCheck]" & vbCrLf
        strMDX = strMDX & "AS" & vbCrLf
        strMDX = strMDX & "'" & vbCrLf
        strMDX = strMDX & "IIf" & vbCrLf
        strMDX = strMDX & "("
        strMDX = strMDX & "[Measures].[myTempProperty N-1] = [Measures].[myTempProperty N], NULL, 1"
        strMDX = strMDX & ")" & vbCrLf
        strMDX = strMDX & "'" & vbCrLf

        strMDX = strMDX & "SELECT" & vbCrLf
        strMDX = strMDX & "{" & vbCrLf
        strMDX = strMDX & "[Measures].[myTempProperty N]" & vbCrLf
        strMDX = strMDX & "}" & vbCrLf
        strMDX = strMDX & "ON AXIS(0)," & vbCrLf


        ' When MaxMemberCount is positive, the filtered set is wrapped in TopCount. For example,
        ' 10 produces TopCount({Filter(...)}, 10). Zero or a negative value returns all distinct
        ' values.
        If MaxMemberCount > 0 Then
            strMDX = strMDX & "TopCount" & vbCrLf
            strMDX = strMDX & "(" & vbCrLf
        End If

        strMDX = strMDX & "{" & vbCrLf
        strMDX = strMDX & "Filter" & vbCrLf
        strMDX = strMDX & "(" & vbCrLf
        strMDX = strMDX & "[myTempSet]," & vbCrLf
        strMDX = strMDX & "Not IsEmpty([Measures].[myTempCompareCheck])" & vbCrLf
        strMDX = strMDX & ")" & vbCrLf
        strMDX = strMDX & "}" & vbCrLf

        If MaxMemberCount > 0 Then
            strMDX = strMDX & vbCrLf & "," & vbCrLf
            strMDX = strMDX & MaxMemberCount.ToString & vbCrLf
            strMDX = strMDX & ")" & vbCrLf
        End If

        strMDX = strMDX & "ON AXIS(1)" & vbCrLf
        strMDX = strMDX & "FROM" & vbCrLf
        strMDX = strMDX & "[" & Me.Cube.Name & "]" & vbCrLf

        errorInfo = Nothing
        ' Unlike the 2005 routine, this text is sent without OptimizeMdxCommand, and its pieces
        ' are separated by CRLF.
        cs = ExecuteMDX(strMDX, bError, errorInfo)

        If Not (cs Is Nothing) Then
            If bError = False Then
                Dim m As Microsoft.AnalysisServices.AdomdClient.Member
                Dim positionMember As Position

                ' Same row-to-cell mapping as above: one measure on axis 0, so cs(i) is the
                ' property value of row i. Values go straight into the returned collection.
                For Each positionMember In cs.Axes(1).Positions
                    For Each m In positionMember.Members
                        outputColl.Add(cs(i).FormattedValue)
                        i = i + 1
                    Next
                Next
            End If
        End If

        Return (outputColl)

    End Function

#End Region

#Region "Enum Measures"

    ''' <summary>
    ''' Builds Member objects of type Measure for every measure of this level's cube and caches them
    ''' in mvarMembers. It returns Nothing only when both sources below produce no measures. A
    ''' collection that is already filled is returned without going back to the server.
    ''' </summary>
    Private Function EnumMeasureMembersOnly() As Members
        If (mvarMembers Is Nothing) Then mvarMembers = New Members(Me, Nothing)

        ' A non-empty cache short-circuits both lookups, so later changes on the server are not
        ' picked up through this method.
        If mvarMembers.Count > 0 Then Return (mvarMembers)

        Try
            Dim xMeasure As Microsoft.AnalysisServices.AdomdClient.Measure
            Dim cubeDef As Microsoft.AnalysisServices.AdomdClient.CubeDef
            Dim Measure As Member
            Dim xProp As Microsoft.AnalysisServices.AdomdClient.Property

            ' The Exit Try lines leave the first attempt with mvarMembers still empty, so control
            ' falls through to the schema-rowset attempt.
            If Me.Database.ActiveConnection Is Nothing Then Exit Try
            cubeDef = Me.Database.ActiveConnection.Cubes(Me.Cube.Name)
            If (cubeDef Is Nothing) Then Exit Try
            If (cubeDef.Measures Is Nothing) Then Exit Try
            If cubeDef.Measures.Count > 0 Then
                For Each xMeasure In cubeDef.Measures
                    Measure = New Member(Me)
                    Measure.OlapType = OlapType.Measure
                    Measure.Name = xMeasure.Name
                    Measure.UniqueName = xMeasure.UniqueName
                    Measure.MemberCaption = xMeasure.Caption
                    ' A measure is marked as the default when its unique name equals the
                    ' hierarchy's DefaultMember text.
                    If Measure.UniqueName = Heirarchy.DefaultMember Then
                        Measure.MemberDefault = True
                    Else
                        Measure.MemberDefault = False
                    End If
                    If Not xMeasure.Properties Is Nothing AndAlso _
                    xMeasure.Properties.Count > 0 Then
                        ' Failures while reading properties are swallowed here, so a measure whose
                        ' properties throw is still added with whatever was set before the error.
                        Try
                            For Each xProp In xMeasure.Properties
                                Select Case xProp.Name
                                    Case "EXPRESSION"
                                        If Not IsDBNull(xMeasure.Properties.Item("EXPRESSION").Value) AndAlso _
                                        Not (xMeasure.Properties.Item("EXPRESSION").Value Is Nothing) Then
                                            ' The expression passes through OptimizeMdxCommand,
                                            ' and every CRLF is then removed, so the stored
                                            ' expression is a single line.
                                            Measure.MemberExpression = Replace(CommonRoutines.OptimizeMdxCommand(CStr(xMeasure.Properties.Item("EXPRESSION").Value)), vbCrLf, "")
                                        End If

                                        If Measure.MemberExpression Is Nothing Then
                                            Measure.MemberExpression = ""
                                        End If

                                    Case "MEMBER_KEY"
                                        If Not IsDBNull(xMeasure.Properties.Item("MEMBER_KEY").Value) Then
                                            Measure.MemberKey = CStr(xMeasure.Properties.Item("MEMBER_KEY").Value)
                                        End If
                                    Case "IS_PLACEHOLDERMEMBER"
                                        If Not IsDBNull(xMeasure.Properties.Item("IS_PLACEHOLDERMEMBER").Value) Then
                                            Measure.MemberIsPlaceholder = CBool(xMeasure.Properties.Item("IS_PLACEHOLDERMEMBER").Value)
                                        End If
                                    Case "IS_DATAMEMBER"
                                        If Not IsDBNull(xMeasure.Properties.Item("IS_DATAMEMBER").Value) Then
                                            Measure.MemberIsData = CBool(xMeasure.Properties.Item("IS_DATAMEMBER").Value)
                                        End If
                                    ' MEASURE_GROUP_NAME and MEASUREGROUP_NAME both write
                                    ' MeasureGroupName, so whichever appears later in the property
                                    ' collection wins.
                                    Case "MEASURE_GROUP_NAME"
                                        If Not IsDBNull(xMeasure.Properties.Item("MEASURE_GROUP_NAME").Value) Then
                                            Measure.MeasureGroupName = CStr(xMeasure.Properties.Item("MEASURE_GROUP_NAME").Value)
                                        End If
                                    Case "DESCRIPTION"
                                        If Not IsDBNull(xMeasure.Properties.Item("DESCRIPTION").Value) Then
                                            Measure.Description = CStr(xMeasure.Properties.Item("DESCRIPTION").Value)
                                        End If
                                    Case "MEASUREGROUP_NAME"
                                        If Not IsDBNull(xMeasure.Properties.Item("MEASUREGROUP_NAME").Value) Then
                                            Measure.MeasureGroupName = CStr(xMeasure.Properties.Item("MEASUREGROUP_NAME").Value)
                                        End If
                                        ' Only this branch turns a missing group name into an
                                        ' empty string. When only MEASURE_GROUP_NAME is present
                                        ' and null, the name stays Nothing.
                                        If Measure.MeasureGroupName Is Nothing Then
                                            Measure.MeasureGroupName = ""
                                        End If

                                    Case "MEASURE_DISPLAY_FOLDER"
                                        ' Display folder and default format string are read only
                                        ' when ServerType is MSOLAPServer_2005.
                                        If ServerType = OlapServerType.MSOLAPServer_2005 Then
                                            If Not IsDBNull(xMeasure.Properties.Item("MEASURE_DISPLAY_FOLDER").Value) Then
                                                Measure.DisplayFolder = CStr(xMeasure.Properties.Item("MEASURE_DISPLAY_FOLDER").Value)
                                            End If
                                        End If

                                    Case "DEFAULT_FORMAT_STRING"
                                        If ServerType = OlapServerType.MSOLAPServer_2005 Then
                                            If Not IsDBNull(xMeasure.Properties.Item("DEFAULT_FORMAT_STRING").Value) AndAlso _
                                                Not (xMeasure.Properties.Item("DEFAULT_FORMAT_STRING").Value Is Nothing) Then
                                                Measure.FormatString = CStr(xMeasure.Properties.Item("DEFAULT_FORMAT_STRING").Value)
                                            End If
                                        End If
                                End Select
                            Next
                        Catch ex As Exception

                        End Try
                    End If

                    mvarMembers.Add(Measure)
                Next
            End If
        Catch ex As Exception
        Finally
            If (mvarMembers Is Nothing) Then mvarMembers = New Members(Me, Nothing)
        End Try

        ' Reached with an empty mvarMembers, so the second attempt fills the same collection from
        ' scratch.
        If mvarMembers.Count > 0 Then Return (mvarMembers)
        ' The other routine failed to answer, return the measures another way

        Try
            ' Restrictions for the Measures schema rowset in its standard column order: catalog,
            ' schema, cube, measure name and measure unique name. Only the catalog and cube are
            ' fixed, so every measure of the cube is returned.
            Dim adomdRestrictions() As String = New String(4) {Me.Database.Name, Nothing, Me.Cube.Name, Nothing, Nothing}
            Dim xSchema As System.Data.DataTable
            Dim xDataRow As System.Data.DataRow

            Dim Measure As Member

            If Me.Database.ActiveConnection Is Nothing Then Exit Try
            xSchema = Me.Database.ActiveConnection.GetSchemaDataSet( _
                Microsoft.AnalysisServices.AdomdClient.AdomdSchemaGuid.Measures, _
                adomdRestrictions).Tables(0)

            If Not (xSchema Is Nothing) AndAlso _
                Not (xSchema.Rows Is Nothing) AndAlso _
                xSchema.Rows.Count > 0 Then

                ' Each row becomes a Measure member with name, unique name, caption, default flag
                ' and expression. Null columns are skipped and leave the member's defaults in
                ' place.
                For Each xDataRow In xSchema.Rows
                    Measure = New Member(Me)
                    Measure.OlapType = OlapType.Measure

                    If Not IsDBNull(xDataRow("MEASURE_NAME")) Then
                        Measure.Name = CStr(xDataRow("MEASURE_NAME"))
                    End If
                    If Not IsDBNull(xDataRow("MEASURE_UNIQUE_NAME")) Then
                        Measure.UniqueName = CStr(xDataRow("MEASURE_UNIQUE_NAME"))
                    End If
                    If Not IsDBNull(xDataRow("MEASURE_CAPTION")) Then
                        Measure.MemberCaption = CStr(xDataRow("MEASURE_CAPTION"))
                    End If
                    If Measure.UniqueName = Heirarchy.DefaultMember Then
                        Measure.MemberDefault = True
                    Else
                        Measure.MemberDefault = False
                    End If
                    ' If a row lacks one of these columns, the DataRow indexer throws and the
                    ' Catch below stops the loop, keeping the rows already added.
                    If Not IsDBNull(xDataRow("EXPRESSION")) Then
                        Measure.MemberExpression = Replace(CommonRoutines.OptimizeMdxCommand(CStr(xDataRow("EXPRESSION"))), vbCrLf, "")

                    End If

                    mvarMembers.Add(Measure)
                Next
            End If
        Catch ex As Exception
        Finally
            If (mvarMembers Is Nothing) Then mvarMembers = New Members(Me, Nothing)
        End Try

        If mvarMembers.Count > 0 Then Return (mvarMembers)


        Return Nothing
    End Function


#End Region

#Region "Enum Dimension Members"

    ''' <summary>
    ''' Fills mvarMembers with the regular members of this level by walking the ADOMD metadata. It
    ''' matches cube name, dimension, hierarchy and level unique names without regard to case.
    ''' mvarMembers must already exist: if it is Nothing, the Count access throws and the Catch
    ''' returns Nothing.
    ''' </summary>
    Private Function EnumMeasureMembersOnly1() As Members
        Try
            Dim adomdCube As Microsoft.AnalysisServices.AdomdClient.CubeDef
            Dim adomdDimension As Microsoft.AnalysisServices.AdomdClient.Dimension
            Dim adomdHierarchy As Microsoft.AnalysisServices.AdomdClient.Hierarchy
            Dim adomdMember As Microsoft.AnalysisServices.AdomdClient.Member
            Dim adomdLevel As Microsoft.AnalysisServices.AdomdClient.Level
            Dim Member As Member

            ' A filled cache is returned as is, and the server is not read again.
            If (mvarMembers.Count > 0) Then Return (mvarMembers)

            For Each adomdCube In Me.Database.Cubes
                If adomdCube.Name.ToUpper() = Me.Cube.Name.ToUpper() Then
                    If adomdCube.Dimensions.Count > 0 Then
                        For Each adomdDimension In adomdCube.Dimensions
                            If (adomdDimension.UniqueName.ToUpper() = Me.Dimension.UniqueName.ToUpper()) Then
                                If adomdDimension.Hierarchies.Count > 0 Then
                                    For Each adomdHierarchy In adomdDimension.Hierarchies
                                        If (adomdHierarchy.UniqueName.ToUpper() = Heirarchy.UniqueName.ToUpper()) Then
                                            If (adomdHierarchy.Levels.Count > 0) Then
                                                For Each adomdLevel In adomdHierarchy.Levels
                                                    If (adomdLevel.UniqueName.ToUpper() = UniqueName.ToUpper()) Then

                                                        ' A level reporting a MemberCount of zero skips
                                                        ' fetching but still returns mvarMembers from the
                                                        ' matching-level branch.
                                                        If (adomdLevel.MemberCount > 0) Then
                                                            For Each adomdMember In adomdLevel.GetMembers()
                                                                Member = New Member(Me)
                                                                Member.OlapType = OlapType.Member
                                                                Member.Name = adomdMember.Name
                                                                Member.UniqueName = adomdMember.UniqueName
                                                                Member.MemberCaption = adomdMember.Caption
                                                                ' ChildCount is a Long. CInt throws above
                                                                ' Integer.MaxValue, and the outer Catch then returns
                                                                ' Nothing and mvarMembers is emptied of the members
                                                                ' already added.
                                                                Member.MemberChildrenCardinality = CInt(adomdMember.ChildCount)

                                                                If Member.UniqueName = Heirarchy.DefaultMember Then
                                                                    Member.MemberDefault = True
                                                                Else
                                                                    Member.MemberDefault = False
                                                                End If
                                                                ' FetchAllProperties loads the member's properties
                                                                ' before the MemberProperties lookups below.
                                                                adomdMember.FetchAllProperties()


                                                                ' One Try covers all four lookups, so the first
                                                                ' property that throws skips the rest for that
                                                                ' member. The member is still added.
                                                                Try
                                                                    If Not IsDBNull(adomdMember.MemberProperties("EXPRESSION").Value) Then
                                                                        Member.MemberExpression = Replace(CommonRoutines.OptimizeMdxCommand(CStr(adomdMember.MemberProperties("EXPRESSION").Value)), vbCrLf, "")
                                                                    End If
                                                                    If Not IsDBNull(adomdMember.MemberProperties("MEMBER_KEY").Value) Then
                                                                        Member.MemberKey = CStr(adomdMember.MemberProperties("MEMBER_KEY").Value)
                                                                    End If
                                                                    If Not IsDBNull(adomdMember.MemberProperties("IS_PLACEHOLDERMEMBER").Value) Then
                                                                        Member.MemberIsPlaceholder = CBool(adomdMember.MemberProperties("IS_PLACEHOLDERMEMBER").Value)
                                                                    End If
                                                                    If Not IsDBNull(adomdMember.MemberProperties("IS_DATAMEMBER").Value) Then
                                                                        Member.MemberIsData = CBool(adomdMember.MemberProperties("IS_DATAMEMBER").Value)
                                                                    End If
                                                                Catch ex As Exception
                                                                End Try
                                                                mvarMembers.Add(Member)
                                                            Next
                                                        End If

                                                        ' Returns as soon as the matching level has been
                                                        ' processed, so later cubes and dimensions are never
                                                        ' visited.
                                                        Return (mvarMembers)
                                                    End If
                                                Next
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        Next
                    End If
                End If
            Next

            ' Reached when no level matched. It returns the cache unchanged, which may be empty.
            Return (mvarMembers)
        Catch ex As Exception
            ' Any exception replaces mvarMembers with a new empty collection, dropping members
            ' already added, and the method returns Nothing.
            mvarMembers = New Members(Me, Nothing)

        End Try
        Return Nothing
    End Function

#End Region


#Region "Set Properties"

    ''' <summary>
    ''' Stores the ADOMD level object on this instance. The argument is passed ByRef but is only
    ''' read, never reassigned.
    ''' </summary>
    Friend Sub SetAdomdDefinition(ByRef MyAdomdObject As Microsoft.AnalysisServices.AdomdClient.Level)

        Me.mvarAdomdLevel = MyAdomdObject

    End Sub
#End Region


End Class
#End Region
