' Builds the MDX that expands a clicked table cell member down through its levels, for members
' given either as parser table members or as ADOMD members. Each overload first asks the query
' result's QueryDrillDown for ready drill-down MDX and returns it when it is not empty. Failing
' that, when the level the cube resolves for the member differs from the member's own level, it
' wraps the axis's dimension members in a Generate over Descendants with SELF_AND_BEFORE. It then
' has the query result insert that set into the member's row or column axis. The ADOMD overload
' hands off to the _NewMDXengine variant when TestingMod_SumAndAverage is set, and every path
' returns an empty string when nothing applies or an exception is caught.
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports ADOMD = Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports MyMDXParser = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.MDXParser
Imports GarroTix.Strings
Imports GarroTix.Common.Enumerations
Imports GarroTix.CP3.Expressions
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports cp3ExpressionHelper = GarroTix.CP3.Expressions.ExpressionHelper
Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource


#Region "MDX Methods"
        ''' <summary>
        ''' Parser-member overload: it works on newQTR, or on mvarQueryTableResult when none is
        ''' given, and reads the level, hierarchy, cube and axis straight from the parser member.
        ''' </summary>
        Private Function PrepareDrillDownLevelExtendedMDX(ByRef MyMdxTableCellMember As QueryTableParserMember, _
              Optional ByVal newQTR As QueryTableResult = Nothing) As String
            ' Holds the return value; it is only assigned from QueryDrillDown or
            ' GetInsertDimensionMdx, so it stays empty whenever no step produces text.
            Dim DrillDownLevelExtendedMdx As String = ""
            Dim DimensionMembersMDX As String = ""
            Dim DrillDownLevelExtendedLevelMDX As String = ""
            Dim ColumnHierarchies As CPStrings
            Dim RowHierarchies As CPStrings

            Try
                If newQTR Is Nothing Then newQTR = mvarQueryTableResult
                ' Only the parent-child branch assigns MyLevel, so for other hierarchy structures
                ' it stays Nothing and the Generate fallback below can never run in this overload.
                Dim MyLevel As Level = Nothing
                ' Exit Try jumps past End Try to the Return, so a member without a level,
                ' hierarchy or cube yields an empty string.
                If MyMdxTableCellMember.Level Is Nothing Then Exit Try
                If MyMdxTableCellMember.Level.Heirarchy Is Nothing Then Exit Try
                If MyMdxTableCellMember.Level.Cube Is Nothing Then Exit Try

                If MyMdxTableCellMember.Level.Heirarchy.HierarchyStructure = HierarchyStructureEnum.Parent_Child Then
                    MyLevel = MyMdxTableCellMember.Level.Cube.GetDrilldownLevelfromMemberUniqueName(MyMdxTableCellMember.UniqueName)
                    ' The plain drill-down MDX is requested only when the cube's drill-down level
                    ' for this member's unique name is the member's own level; both flags are
                    ' passed as False.
                    If Not MyLevel Is Nothing AndAlso MyLevel.UniqueName = MyMdxTableCellMember.LevelName Then
                        DrillDownLevelExtendedMdx = newQTR.QueryDrillDown.GetDrillDownLevelMDX(New TableMember(MyMdxTableCellMember), False, False)
                    End If
                Else
                    DrillDownLevelExtendedMdx = newQTR.QueryDrillDown.GetDrillDownLevelExtendedMDX(New TableMember(MyMdxTableCellMember))
                End If

                ' A non-empty answer from QueryDrillDown wins, and the hand-built Generate path is
                ' skipped.
                If DrillDownLevelExtendedMdx <> "" Then Return DrillDownLevelExtendedMdx

                ' Reached when the resolved drill-down level differs from the member's level; the
                ' members come from the parser of the member's own axis, and a missing parser
                ' leaves the text empty.
                If Not MyLevel Is Nothing AndAlso MyLevel.UniqueName <> MyMdxTableCellMember.LevelName Then
                    Select Case MyMdxTableCellMember.TableAxisIndex
                        Case TableAxisIndexEnum.Row
                            If Not newQTR.TableRowParser Is Nothing Then
                                DimensionMembersMDX = newQTR.TableRowParser.GetDimensionMembersMDX(MyMdxTableCellMember, True)
                            End If
                        Case TableAxisIndexEnum.Column
                            If Not newQTR.TableColumnParser Is Nothing Then
                                DimensionMembersMDX = newQTR.TableColumnParser.GetDimensionMembersMDX(MyMdxTableCellMember, True)
                            End If
                    End Select
                End If
                DrillDownLevelExtendedLevelMDX = ""
                ' The pieces are joined with | marks and handed on as is; for example, members
                ' {[H].&[5]} on hierarchy [H] with level [H].[L3] give
                ' Generate(|{[H].&[5]}|,|Descendants([H].CurrentMember,[H].[L3],SELF_AND_BEFORE)|)|.
                If DimensionMembersMDX <> "" Then
                    DrillDownLevelExtendedLevelMDX += "Generate(|"
                    DrillDownLevelExtendedLevelMDX += DimensionMembersMDX & "|"
                    DrillDownLevelExtendedLevelMDX += ",|"
                    ' MyLevel cannot be Nothing here, because DimensionMembersMDX is only filled
                    ' inside the check that MyLevel is set.
                    DrillDownLevelExtendedLevelMDX += "Descendants(" & MyLevel.Heirarchy.UniqueName & ".CurrentMember," & MyLevel.UniqueName & ",SELF_AND_BEFORE)|"
                    DrillDownLevelExtendedLevelMDX += ")|"
                End If
                If DrillDownLevelExtendedLevelMDX <> "" Then
                    ' The list of hierarchies on the member's axis is gathered first so
                    ' GetInsertDimensionMdx can place the new set among them; an axis other than
                    ' Row or Column leaves the result empty.
                    Select Case MyMdxTableCellMember.TableAxisIndex
                        Case TableAxisIndexEnum.Column
                            ColumnHierarchies = New CPStrings
                            newQTR.ExtractColumnDimensions(ColumnHierarchies, True)
                            DrillDownLevelExtendedMdx = newQTR.GetInsertDimensionMdx(MyMdxTableCellMember.Level.Heirarchy, ColumnHierarchies, DrillDownLevelExtendedLevelMDX, "", TableAxisIndexEnum.Column, True, True)
                        Case TableAxisIndexEnum.Row
                            RowHierarchies = New CPStrings
                            newQTR.ExtractRowDimensions(RowHierarchies, True)
                            DrillDownLevelExtendedMdx = newQTR.GetInsertDimensionMdx(MyMdxTableCellMember.Level.Heirarchy, RowHierarchies, DrillDownLevelExtendedLevelMDX, "", TableAxisIndexEnum.Row, True, True)
                    End Select
                End If
            Catch ex As Exception
            End Try
            ' Any exception lands here with the result still empty, since it is only reassigned by
            ' a call that would have had to finish first.
            Return DrillDownLevelExtendedMdx
        End Function
#End Region
#Region "MDX Methods"
        ''' <summary>
        ''' ADOMD-member overload: the level comes from mvarCurrentCube by the member's LevelName,
        ''' and the axis from GetTableAxisIndex instead of a parser member.
        ''' </summary>
        Private Function PrepareDrillDownLevelExtendedMDX(ByRef MyMdxTableCellMember As ADOMD.Member, _
                    Optional ByVal newQTR As QueryTableResult = Nothing) As String
            Dim DrillDownLevelExtendedMdx As String = ""
            Dim DimensionMembersMDX As String = ""
            Dim DrillDownLevelExtendedLevelMDX As String = ""
            Dim ColumnHierarchies As CPStrings
            Dim RowHierarchies As CPStrings
            ' With the test flag set, all work goes to the _NewMDXengine variant; otherwise newQTR
            ' is not used below, and the code reads mvarQueryTableResult and QueryTableResult
            ' instead.
            If TestingMod_SumAndAverage Then Return PrepareDrillDownLevelExtendedMDX_NewMDXengine(MyMdxTableCellMember, newQTR)
            Try
                Dim MyLevel As Level = Nothing
                MyLevel = mvarCurrentCube.LevelFromUniqueName(MyMdxTableCellMember.LevelName)
                ' A level name the cube does not resolve, or a level without hierarchy or cube,
                ' exits with an empty result.
                If MyLevel Is Nothing Then Exit Try
                If MyLevel.Heirarchy Is Nothing Then Exit Try
                If MyLevel.Cube Is Nothing Then Exit Try

                If MyLevel.Heirarchy.HierarchyStructure = HierarchyStructureEnum.Parent_Child Then
                    ' MyLevel is replaced by the cube's drill-down level for this member, which
                    ' may be Nothing; then neither drill-down call nor the Generate fallback runs.
                    MyLevel = MyLevel.Cube.GetDrilldownLevelfromMemberUniqueName(MyMdxTableCellMember.UniqueName)
                    If Not MyLevel Is Nothing AndAlso MyLevel.UniqueName = MyMdxTableCellMember.LevelName Then
                        ' The TableMember is built from the ADOMD member together with its parent
                        ' level and axis, since an ADOMD member does not carry the axis itself.
                        DrillDownLevelExtendedMdx = mvarQueryTableResult.QueryDrillDown.GetDrillDownLevelMDX(New TableMember(MyMdxTableCellMember, mvarCurrentCube.GetParentLevel(MyMdxTableCellMember), GetTableAxisIndex(MyMdxTableCellMember)), False, False)
                    End If
                Else
                    DrillDownLevelExtendedMdx = mvarQueryTableResult.QueryDrillDown.GetDrillDownLevelExtendedMDX(New TableMember(MyMdxTableCellMember, mvarCurrentCube.GetParentLevel(MyMdxTableCellMember), GetTableAxisIndex(MyMdxTableCellMember)))
                End If

                If DrillDownLevelExtendedMdx <> "" Then Return DrillDownLevelExtendedMdx
                If Not MyLevel Is Nothing AndAlso MyLevel.UniqueName <> MyMdxTableCellMember.LevelName Then
                    ' Dimension members are fetched by member and axis from the query result
                    ' itself rather than from a per-axis parser.
                    DimensionMembersMDX = QueryTableResult.GetDimensionMembersMDX(MyMdxTableCellMember, GetTableAxisIndex(MyMdxTableCellMember))
                End If
                DrillDownLevelExtendedLevelMDX = ""
                If DimensionMembersMDX <> "" Then
                    DrillDownLevelExtendedLevelMDX += "Generate(|"
                    DrillDownLevelExtendedLevelMDX += DimensionMembersMDX & "|"
                    DrillDownLevelExtendedLevelMDX += ",|"
                    DrillDownLevelExtendedLevelMDX += "Descendants(" & MyLevel.Heirarchy.UniqueName & ".CurrentMember," & MyLevel.UniqueName & ",SELF_AND_BEFORE)|"
                    DrillDownLevelExtendedLevelMDX += ")|"
                End If
                If DrillDownLevelExtendedLevelMDX <> "" Then
                    Select Case GetTableAxisIndex(MyMdxTableCellMember)
                        Case TableAxisIndexEnum.Column
                            ' The insert runs only when the axis already has query hierarchies;
                            ' their unique names seed the list before ExtractColumnDimensions adds
                            ' to it, and an empty axis leaves the result empty.
                            If Not QueryTableResult.CPColumnQueryHierarchies Is Nothing AndAlso _
                            QueryTableResult.CPColumnQueryHierarchies.Count > 0 Then
                                ColumnHierarchies = New CPStrings
                                For Each MyHierarchy As Heirarchy In QueryTableResult.CPColumnQueryHierarchies
                                    ColumnHierarchies.Add(MyHierarchy.UniqueName)
                                Next
                                QueryTableResult.ExtractColumnDimensions(ColumnHierarchies, True)
                                DrillDownLevelExtendedMdx = QueryTableResult.GetInsertDimensionMdx(MyLevel.Heirarchy, ColumnHierarchies, DrillDownLevelExtendedLevelMDX, "", TableAxisIndexEnum.Column, True, True)
                            End If
                        Case TableAxisIndexEnum.Row
                            ' Same as the column case: row query hierarchy names seed the list
                            ' before ExtractRowDimensions is called.
                            If Not QueryTableResult.CPRowQueryHierarchies Is Nothing AndAlso _
                                QueryTableResult.CPRowQueryHierarchies.Count > 0 Then
                                RowHierarchies = New CPStrings
                                For Each MyHierarchy As Heirarchy In QueryTableResult.CPRowQueryHierarchies
                                    RowHierarchies.Add(MyHierarchy.UniqueName)
                                Next
                                QueryTableResult.ExtractRowDimensions(RowHierarchies, True)
                                DrillDownLevelExtendedMdx = QueryTableResult.GetInsertDimensionMdx(MyLevel.Heirarchy, RowHierarchies, DrillDownLevelExtendedLevelMDX, "", TableAxisIndexEnum.Row, True, True)
                            End If
                    End Select

                End If

            Catch ex As Exception

            End Try
            ' As in the other overload, a caught exception returns an empty string.
            Return DrillDownLevelExtendedMdx
        End Function
        ''' <summary>
        ''' Same steps as the ADOMD overload, but every query-result call goes through newQTR, which
        ''' defaults to mvarQueryTableResult.
        ''' </summary>
        Private Function PrepareDrillDownLevelExtendedMDX_NewMDXengine(ByRef MyMdxTableCellMember As ADOMD.Member, _
             Optional ByVal newQTR As QueryTableResult = Nothing) As String
            Dim DrillDownLevelExtendedMdx As String = ""
            Dim DimensionMembersMDX As String = ""
            Dim DrillDownLevelExtendedLevelMDX As String = ""
            Dim ColumnHierarchies As CPStrings
            Dim RowHierarchies As CPStrings

            Try
                ' Defaulting here lets callers build MDX against a query result other than the
                ' current one.
                If newQTR Is Nothing Then newQTR = mvarQueryTableResult
                Dim MyLevel As Level = Nothing
                ' Levels are still resolved through mvarCurrentCube even when newQTR describes
                ' another query.
                MyLevel = mvarCurrentCube.LevelFromUniqueName(MyMdxTableCellMember.LevelName)
                If MyLevel Is Nothing Then Exit Try
                If MyLevel.Heirarchy Is Nothing Then Exit Try
                If MyLevel.Cube Is Nothing Then Exit Try

                If MyLevel.Heirarchy.HierarchyStructure = HierarchyStructureEnum.Parent_Child Then
                    ' A Nothing drill-down level skips both the QueryDrillDown call and the
                    ' Generate fallback, giving an empty result.
                    MyLevel = MyLevel.Cube.GetDrilldownLevelfromMemberUniqueName(MyMdxTableCellMember.UniqueName)
                    If Not MyLevel Is Nothing AndAlso MyLevel.UniqueName = MyMdxTableCellMember.LevelName Then
                        DrillDownLevelExtendedMdx = newQTR.QueryDrillDown.GetDrillDownLevelMDX(New TableMember(MyMdxTableCellMember, mvarCurrentCube.GetParentLevel(MyMdxTableCellMember), GetTableAxisIndex(MyMdxTableCellMember)), False, False)
                    End If
                Else
                    DrillDownLevelExtendedMdx = newQTR.QueryDrillDown.GetDrillDownLevelExtendedMDX(New TableMember(MyMdxTableCellMember, mvarCurrentCube.GetParentLevel(MyMdxTableCellMember), GetTableAxisIndex(MyMdxTableCellMember)))
                End If

                If DrillDownLevelExtendedMdx <> "" Then Return DrillDownLevelExtendedMdx

                If Not MyLevel Is Nothing AndAlso MyLevel.UniqueName <> MyMdxTableCellMember.LevelName Then
                    ' Members for the Generate set are taken from newQTR for the member's axis.
                    DimensionMembersMDX = newQTR.GetDimensionMembersMDX(MyMdxTableCellMember, GetTableAxisIndex(MyMdxTableCellMember))
                End If
                DrillDownLevelExtendedLevelMDX = ""
                If DimensionMembersMDX <> "" Then
                    DrillDownLevelExtendedLevelMDX += "Generate(|"
                    DrillDownLevelExtendedLevelMDX += DimensionMembersMDX & "|"
                    DrillDownLevelExtendedLevelMDX += ",|"
                    DrillDownLevelExtendedLevelMDX += "Descendants(" & MyLevel.Heirarchy.UniqueName & ".CurrentMember," & MyLevel.UniqueName & ",SELF_AND_BEFORE)|"
                    DrillDownLevelExtendedLevelMDX += ")|"
                End If
                ' The axis is recomputed with GetTableAxisIndex, so it matches the one used to
                ' fetch the dimension members.
                If DrillDownLevelExtendedLevelMDX <> "" Then
                    Select Case GetTableAxisIndex(MyMdxTableCellMember)
                        Case TableAxisIndexEnum.Column
                            ' Column query hierarchies of newQTR seed the list; without any, no
                            ' insert MDX is built.
                            If Not newQTR.CPColumnQueryHierarchies Is Nothing AndAlso _
                            newQTR.CPColumnQueryHierarchies.Count > 0 Then
                                ColumnHierarchies = New CPStrings
                                For Each MyHierarchy As Heirarchy In newQTR.CPColumnQueryHierarchies
                                    ColumnHierarchies.Add(MyHierarchy.UniqueName)
                                Next
                                newQTR.ExtractColumnDimensions(ColumnHierarchies, True)
                                DrillDownLevelExtendedMdx = newQTR.GetInsertDimensionMdx(MyLevel.Heirarchy, ColumnHierarchies, DrillDownLevelExtendedLevelMDX, "", TableAxisIndexEnum.Column, True, True)
                            End If
                        Case TableAxisIndexEnum.Row
                            ' Row case mirrors the column case using newQTR's row query
                            ' hierarchies.
                            If Not newQTR.CPRowQueryHierarchies Is Nothing AndAlso _
                                newQTR.CPRowQueryHierarchies.Count > 0 Then
                                RowHierarchies = New CPStrings
                                For Each MyHierarchy As Heirarchy In newQTR.CPRowQueryHierarchies
                                    RowHierarchies.Add(MyHierarchy.UniqueName)
                                Next
                                newQTR.ExtractRowDimensions(RowHierarchies, True)
                                DrillDownLevelExtendedMdx = newQTR.GetInsertDimensionMdx(MyLevel.Heirarchy, RowHierarchies, DrillDownLevelExtendedLevelMDX, "", TableAxisIndexEnum.Row, True, True)
                            End If
                    End Select
                End If

            Catch ex As Exception

            End Try
            ' Returns the QueryDrillDown text, the inserted Generate MDX, or an empty string.
            Return DrillDownLevelExtendedMdx
        End Function
#End Region
    End Class

End Namespace
