' Builds MDX that drills a table cell's member down, for a grid fed by Analysis Services through
' ADOMD. Two overloads take a member parsed from the table result and two take an ADOMD Member; in
' each pair, the _NewMDXengine variant runs against a supplied QueryTableResult instead of the
' control's current one. Each resolves the member's level, asks the result's QueryDrillDown object
' for drill-down MDX, and returns that MDX at once if it is non-empty. Otherwise it may assemble a
' Generate/Descendants set and insert it into the row or column axis through
' GetInsertDimensionMdx. A failed guard or any exception yields an empty string.
Imports System.Drawing.Design
Imports GarroTix.Strings

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports Microsoft.AnalysisServices.AdomdClient

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle


#Region " DRILL DOWN  "

    ''' <summary>
    ''' Works on a member parsed from the table result. Its Level, Heirarchy and Cube must all be
    ''' set, or the function returns "" straight away. The drill-down call uses
    ''' mvarQueryTableResult, while the fallback reads parsers and dimensions from QueryTableResult.
    ''' </summary>
    Private Function PrepareDrillDownLevelMDX(ByRef MyMdxTableCellMember As QueryTableParserMember) As String
        ' Holds the level used for the direct drill and, in the fallback, the hierarchy and level
        ' named in Descendants; it stays Nothing when no usable level is found.
        Dim CurrentLevelObj As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
        Dim MyDrillDownMdx As String = ""

        Dim CurrentMemberChildrenMDXString As String = ""
        Dim CurrentMemberDescendantsMDXString As String = ""

        ' Every guard failure or exception inside this block leaves MyDrillDownMdx as "" and falls
        ' through to the final Return.
        Try
            CurrentLevelObj = Nothing
            If MyMdxTableCellMember.Level Is Nothing Then Exit Try
            If MyMdxTableCellMember.Level.Heirarchy Is Nothing Then Exit Try
            If MyMdxTableCellMember.Level.Cube Is Nothing Then Exit Try
            ' For parent-dimension structures the level is looked up again from the member's
            ' unique name, and the direct drill runs only if that level is the member's own level.
            ' Any other structure drills directly without this check.
            If MyMdxTableCellMember.Level.Heirarchy.HierarchyStructure = HierarchyStructureEnum.ParentDimensionStructure Then
                CurrentLevelObj = MyMdxTableCellMember.Level.Cube.GetDrilldownLevelfromMemberUniqueName(MyMdxTableCellMember.UniqueName)
                If CurrentLevelObj IsNot Nothing Then
                    ' If the lookup lands on a different level than the member reports, the level
                    ' is cleared, so neither the direct drill nor the Descendants fallback uses
                    ' it.
                    If CurrentLevelObj.UniqueName <> MyMdxTableCellMember.LevelName Then
                        CurrentLevelObj = Nothing
                    End If
                End If


                If CurrentLevelObj IsNot Nothing Then
                    ' directe drill het level.
                    MyDrillDownMdx = mvarQueryTableResult.QueryDrillDown.GetDrillDownLevelMDX(New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableMember(MyMdxTableCellMember))
                End If
            Else
                ' Non-parent structures leave CurrentLevelObj as Nothing, so if this call returns
                ' "" the level check below ends the function with an empty result.
                MyDrillDownMdx = mvarQueryTableResult.QueryDrillDown.GetDrillDownLevelMDX(New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableMember(MyMdxTableCellMember))
            End If


            ' A non-empty drill-down query wins outright; the Generate fallback is built only when
            ' it came back empty.
            If MyDrillDownMdx <> "" Then
                Return MyDrillDownMdx
            End If

            ' The fallback needs a resolved level whose unique name differs from the member's
            ' level name, because Descendants is aimed at that level; otherwise the empty result
            ' is returned.
            If CurrentLevelObj Is Nothing OrElse CurrentLevelObj.UniqueName = MyMdxTableCellMember.LevelName Then
                Exit Try
            End If

            ' The member set comes from the parser of the axis the cell sits on. A missing parser,
            ' or an axis other than rows and columns, leaves the string empty, and no MDX is
            ' produced.
            Select Case MyMdxTableCellMember.TableAxisIndex
                Case TableAxisIndexEnum.TABLE_AXIS_ROWS
                    If QueryTableResult.TableRowParser IsNot Nothing Then
                        CurrentMemberChildrenMDXString = QueryTableResult.TableRowParser.GetDimensionMembersMDX(MyMdxTableCellMember, True)
                    End If
                Case TableAxisIndexEnum.TABLE_AXIS_COLUMNS
                    If QueryTableResult.TableColumnParser IsNot Nothing Then
                        CurrentMemberChildrenMDXString = QueryTableResult.TableColumnParser.GetDimensionMembersMDX(MyMdxTableCellMember, True)
                    End If
            End Select
            ' The pieces are joined with '|' separators and passed unchanged to
            ' GetInsertDimensionMdx.
            CurrentMemberDescendantsMDXString = ""
            If CurrentMemberChildrenMDXString <> "" Then

                CurrentMemberDescendantsMDXString = CurrentMemberDescendantsMDXString & "Generate(|"

                CurrentMemberDescendantsMDXString = CurrentMemberDescendantsMDXString & CurrentMemberChildrenMDXString & "|"

                CurrentMemberDescendantsMDXString = CurrentMemberDescendantsMDXString & ",|"
                ' Example: with member set C, hierarchy [Org] and level [Org].[L2], the finished
                ' string is Generate(|C|,|Descendants([Org].CurrentMember,[Org].[L2])|)|, which
                ' for each member of C yields its descendants at that level.
                CurrentMemberDescendantsMDXString = CurrentMemberDescendantsMDXString _
                                                & "Descendants(" _
                                                & CurrentLevelObj.Heirarchy.UniqueName _
                                                & ".CurrentMember," _
                                                & CurrentLevelObj.UniqueName _
                                                & ")|"

                CurrentMemberDescendantsMDXString = CurrentMemberDescendantsMDXString & ")|"
            End If
            ' Only the columns and rows axes are handled; any other axis index leaves
            ' MyDrillDownMdx empty.
            If CurrentMemberDescendantsMDXString <> "" Then
                Select Case MyMdxTableCellMember.TableAxisIndex
                    Case TableAxisIndexEnum.TABLE_AXIS_COLUMNS


                        Dim MyDimensionColumnMembers As New CPStrings
                        ' The list starts empty and is given to ExtractColumnDimensions. It is
                        ' then passed with the descendants set to GetInsertDimensionMdx for the
                        ' cell level's hierarchy on the columns axis, and the optional fourth
                        ' argument keeps its default.
                        QueryTableResult.ExtractColumnDimensions(MyDimensionColumnMembers)
                        MyDrillDownMdx = QueryTableResult.GetInsertDimensionMdx(MyMdxTableCellMember.Level.Heirarchy, _
                                                           MyDimensionColumnMembers, _
                                                           CurrentMemberDescendantsMDXString, , TableAxisIndexEnum.TABLE_AXIS_COLUMNS)
                    Case TableAxisIndexEnum.TABLE_AXIS_ROWS

                        Dim MyDimensionRowsMembers As New CPStrings
                        ' Mirrors the columns case, but the list goes through ExtractRowDimensions
                        ' and the insert targets the rows axis.
                        QueryTableResult.ExtractRowDimensions(MyDimensionRowsMembers)

                        MyDrillDownMdx = QueryTableResult.GetInsertDimensionMdx(MyMdxTableCellMember.Level.Heirarchy, _
                                                           MyDimensionRowsMembers, _
                                                           CurrentMemberDescendantsMDXString, , TableAxisIndexEnum.TABLE_AXIS_ROWS)

                End Select

            End If
        Catch ex As Exception

        End Try

        ' Carries either the GetInsertDimensionMdx result or "" after a failed guard, an exception
        ' or an empty member set.
        Return MyDrillDownMdx
    End Function

    ''' <summary>
    ''' Follows the same steps as the parsed-member overload above, but every table-result call,
    ''' including the drill-down, the parsers and the dimension lists, goes through newQtr, so MDX
    ''' can be built against a result other than the current one.
    ''' </summary>
    Private Function PrepareDrillDownLevelMDX_NewMDXengine(ByRef MyMdxTableCellMember As QueryTableParserMember, Optional newQtr As QueryTableResult = Nothing) As String
        Dim CurrentLevelObj As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
        Dim MyDrillDownMdx As String = ""

        Dim CurrentMemberChildrenMDXString As String = ""
        Dim CurrentMemberDescendantsMDXString As String = ""

        Try
            ' Omitting newQtr falls back to mvarQueryTableResult. Unlike the first overload, the
            ' parsers and the insert then also use that field rather than QueryTableResult.
            If newQtr Is Nothing Then newQtr = mvarQueryTableResult

            CurrentLevelObj = Nothing
            If MyMdxTableCellMember.Level Is Nothing Then Exit Try
            If MyMdxTableCellMember.Level.Heirarchy Is Nothing Then Exit Try
            If MyMdxTableCellMember.Level.Cube Is Nothing Then Exit Try
            ' Level resolution matches the first overload: a parent-structure level is kept only
            ' if it is the member's own level, and other structures drill directly with
            ' CurrentLevelObj left Nothing.
            If MyMdxTableCellMember.Level.Heirarchy.HierarchyStructure = HierarchyStructureEnum.ParentDimensionStructure Then
                CurrentLevelObj = MyMdxTableCellMember.Level.Cube.GetDrilldownLevelfromMemberUniqueName(MyMdxTableCellMember.UniqueName)
                If CurrentLevelObj IsNot Nothing Then
                    If CurrentLevelObj.UniqueName <> MyMdxTableCellMember.LevelName Then
                        CurrentLevelObj = Nothing
                    End If
                End If


                If CurrentLevelObj IsNot Nothing Then
                    ' directe drill het level.
                    MyDrillDownMdx = newQtr.QueryDrillDown.GetDrillDownLevelMDX(New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableMember(MyMdxTableCellMember))
                End If
            Else
                MyDrillDownMdx = newQtr.QueryDrillDown.GetDrillDownLevelMDX(New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableMember(MyMdxTableCellMember))
            End If


            ' Returning here skips the fallback entirely; an empty drill-down goes on to the level
            ' check below.
            If MyDrillDownMdx <> "" Then
                Return MyDrillDownMdx
            End If

            If CurrentLevelObj Is Nothing OrElse CurrentLevelObj.UniqueName = MyMdxTableCellMember.LevelName Then
                Exit Try
            End If

            ' Parsers are taken from newQtr, so a result without a parser for the cell's axis
            ' yields no member set and an empty return.
            Select Case MyMdxTableCellMember.TableAxisIndex
                Case TableAxisIndexEnum.TABLE_AXIS_ROWS
                    If newQtr.TableRowParser IsNot Nothing Then
                        CurrentMemberChildrenMDXString = newQtr.TableRowParser.GetDimensionMembersMDX(MyMdxTableCellMember, True)
                    End If
                Case TableAxisIndexEnum.TABLE_AXIS_COLUMNS
                    If newQtr.TableColumnParser IsNot Nothing Then
                        CurrentMemberChildrenMDXString = newQtr.TableColumnParser.GetDimensionMembersMDX(MyMdxTableCellMember, True)
                    End If
            End Select
            CurrentMemberDescendantsMDXString = ""
            ' Builds the same pipe-separated Generate(member set, Descendants(CurrentMember,
            ' level)) text as the first overload.
            If CurrentMemberChildrenMDXString <> "" Then

                CurrentMemberDescendantsMDXString = CurrentMemberDescendantsMDXString & "Generate(|"

                CurrentMemberDescendantsMDXString = CurrentMemberDescendantsMDXString & CurrentMemberChildrenMDXString & "|"

                CurrentMemberDescendantsMDXString = CurrentMemberDescendantsMDXString & ",|"
                CurrentMemberDescendantsMDXString = CurrentMemberDescendantsMDXString _
                                                & "Descendants(" _
                                                & CurrentLevelObj.Heirarchy.UniqueName _
                                                & ".CurrentMember," _
                                                & CurrentLevelObj.UniqueName _
                                                & ")|"

                CurrentMemberDescendantsMDXString = CurrentMemberDescendantsMDXString & ")|"
            End If
            ' The insert uses newQtr for both the dimension list and GetInsertDimensionMdx, on the
            ' axis the cell belongs to.
            If CurrentMemberDescendantsMDXString <> "" Then
                Select Case MyMdxTableCellMember.TableAxisIndex
                    Case TableAxisIndexEnum.TABLE_AXIS_COLUMNS


                        Dim MyDimensionColumnMembers As New CPStrings
                        newQtr.ExtractColumnDimensions(MyDimensionColumnMembers)
                        MyDrillDownMdx = newQtr.GetInsertDimensionMdx(MyMdxTableCellMember.Level.Heirarchy, _
                                                           MyDimensionColumnMembers, _
                                                           CurrentMemberDescendantsMDXString, , TableAxisIndexEnum.TABLE_AXIS_COLUMNS)
                    Case TableAxisIndexEnum.TABLE_AXIS_ROWS

                        Dim MyDimensionRowsMembers As New CPStrings
                        newQtr.ExtractRowDimensions(MyDimensionRowsMembers)

                        MyDrillDownMdx = newQtr.GetInsertDimensionMdx(MyMdxTableCellMember.Level.Heirarchy, _
                                                           MyDimensionRowsMembers, _
                                                           CurrentMemberDescendantsMDXString, , TableAxisIndexEnum.TABLE_AXIS_ROWS)

                End Select

            End If
        Catch ex As Exception

        End Try

        ' Returns "" on any guard failure or exception; otherwise it returns the insert MDX built
        ' from newQtr.
        Return MyDrillDownMdx
    End Function

    ''' <summary>
    ''' Takes an ADOMD Member instead of a parsed one, so the level is found by name in
    ''' mvarCurrentCube and the axis comes from GetTableAxisIndex. preserveAncestors and
    ''' isItHierarchicalDrill are forwarded only to GetDrillDownLevelMDX; the fallback does not use
    ''' them.
    ''' </summary>
    Private Function PrepareDrillDownLevelMDX(ByRef MyMdxTableCellMember As Microsoft.AnalysisServices.AdomdClient.Member, _
                                              Optional ByVal preserveAncestors As Boolean = False, _
                                              Optional ByVal isItHierarchicalDrill As Boolean = False) As String
        Dim CurrentLevelObj As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
        Dim MyDrillDownMdx As String = ""

        Dim CurrentMemberChildrenMDXString As String = ""
        Dim CurrentMemberDescendantsMDXString As String = ""

        Try
            CurrentLevelObj = Nothing
            ' A level name unknown to the current cube, or a level without a hierarchy or cube,
            ' ends the function with "".
            CurrentLevelObj = mvarCurrentCube.LevelFromUniqueName(MyMdxTableCellMember.LevelName)
            If CurrentLevelObj Is Nothing Then Exit Try
            If CurrentLevelObj.Heirarchy Is Nothing Then Exit Try
            If CurrentLevelObj.Cube Is Nothing Then Exit Try
            ' For parent-dimension structures the resolved level is replaced by the cube's
            ' drill-down level for the member. It is cleared when that level is not the member's
            ' own level.
            If CurrentLevelObj.Heirarchy.HierarchyStructure = HierarchyStructureEnum.ParentDimensionStructure Then
                CurrentLevelObj = CurrentLevelObj.Cube.GetDrilldownLevelfromMemberUniqueName(MyMdxTableCellMember.UniqueName)
                If CurrentLevelObj IsNot Nothing Then
                    If CurrentLevelObj.UniqueName <> MyMdxTableCellMember.LevelName Then
                        CurrentLevelObj = Nothing
                    End If
                End If


                ' The TableMember wraps the ADOMD member together with its parent level from the
                ' current cube and its table axis.
                If CurrentLevelObj IsNot Nothing Then
                    ' directe drill het level.
                    MyDrillDownMdx = mvarQueryTableResult.QueryDrillDown.GetDrillDownLevelMDX(New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableMember(MyMdxTableCellMember, _
                                                                                              mvarCurrentCube.GetParentLevel(MyMdxTableCellMember), _
                                                                                              Me.GetTableAxisIndex(MyMdxTableCellMember)), preserveAncestors, isItHierarchicalDrill)
                End If
            Else
                ' Here CurrentLevelObj keeps the level found by name, unlike the parsed-member
                ' overloads, where it stays Nothing outside parent structures.
                MyDrillDownMdx = mvarQueryTableResult.QueryDrillDown.GetDrillDownLevelMDX(New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableMember(MyMdxTableCellMember, _
                                                          mvarCurrentCube.GetParentLevel(MyMdxTableCellMember), _
                                                          Me.GetTableAxisIndex(MyMdxTableCellMember)), preserveAncestors, isItHierarchicalDrill)
            End If


            If MyDrillDownMdx <> "" Then
                Return MyDrillDownMdx
            End If

            ' The Descendants fallback runs only when the resolved level's unique name differs
            ' from the member's level name.
            If CurrentLevelObj Is Nothing OrElse CurrentLevelObj.UniqueName = MyMdxTableCellMember.LevelName Then
                Exit Try
            End If

            ' The member set is requested from QueryTableResult for the cell's axis rather than
            ' from a per-axis parser.
            CurrentMemberChildrenMDXString = QueryTableResult.GetDimensionMembersMDX(MyMdxTableCellMember, Me.GetTableAxisIndex(MyMdxTableCellMember))
            CurrentMemberDescendantsMDXString = ""
            If CurrentMemberChildrenMDXString <> "" Then

                CurrentMemberDescendantsMDXString = CurrentMemberDescendantsMDXString & "Generate(|"

                CurrentMemberDescendantsMDXString = CurrentMemberDescendantsMDXString & CurrentMemberChildrenMDXString & "|"

                CurrentMemberDescendantsMDXString = CurrentMemberDescendantsMDXString & ",|"
                CurrentMemberDescendantsMDXString = CurrentMemberDescendantsMDXString _
                                                & "Descendants(" _
                                                & CurrentLevelObj.Heirarchy.UniqueName _
                                                & ".CurrentMember," _
                                                & CurrentLevelObj.UniqueName _
                                                & ")|"

                CurrentMemberDescendantsMDXString = CurrentMemberDescendantsMDXString & ")|"
            End If
            If CurrentMemberDescendantsMDXString <> "" Then
                ' The axis is computed again from the member; rows and columns are the only
                ' handled cases.
                Select Case Me.GetTableAxisIndex(MyMdxTableCellMember)
                    Case TableAxisIndexEnum.TABLE_AXIS_COLUMNS
                        ' With no column query hierarchies, the function stops with "" before any
                        ' list is built.
                        If QueryTableResult.CPColumnQueryHierarchies Is Nothing OrElse QueryTableResult.CPColumnQueryHierarchies.Count <= 0 Then
                            Exit Try
                        End If

                        ' Unlike the parsed-member overloads, the list is seeded with each column
                        ' query hierarchy's unique name before ExtractColumnDimensions receives
                        ' it.
                        Dim MyDimensionColumnMembers As New CPStrings
                        For Each MyHeirarchy As Heirarchy In QueryTableResult.CPColumnQueryHierarchies
                            MyDimensionColumnMembers.Add(MyHeirarchy.UniqueName)
                        Next

                        QueryTableResult.ExtractColumnDimensions(MyDimensionColumnMembers)
                        ' The hierarchy passed comes from CurrentLevelObj, because the ADOMD
                        ' member is resolved only through that level.
                        MyDrillDownMdx = QueryTableResult.GetInsertDimensionMdx(CurrentLevelObj.Heirarchy, _
                                                           MyDimensionColumnMembers, _
                                                           CurrentMemberDescendantsMDXString, , TableAxisIndexEnum.TABLE_AXIS_COLUMNS)
                    Case TableAxisIndexEnum.TABLE_AXIS_ROWS

                        ' Rows mirror the columns case: a missing or empty row hierarchy list ends
                        ' with "", and otherwise each row hierarchy name seeds the list.
                        If QueryTableResult.CPRowQueryHierarchies Is Nothing OrElse QueryTableResult.CPRowQueryHierarchies.Count <= 0 Then
                            Exit Try
                        End If

                        Dim MyDimensionRowsMembers As New CPStrings
                        For Each MyHeirarchy As Heirarchy In QueryTableResult.CPRowQueryHierarchies
                            MyDimensionRowsMembers.Add(MyHeirarchy.UniqueName)
                        Next

                        QueryTableResult.ExtractRowDimensions(MyDimensionRowsMembers)
                        MyDrillDownMdx = QueryTableResult.GetInsertDimensionMdx(CurrentLevelObj.Heirarchy, _
                                                           MyDimensionRowsMembers, _
                                                           CurrentMemberDescendantsMDXString, , TableAxisIndexEnum.TABLE_AXIS_ROWS)
                End Select

            End If
        Catch ex As Exception

        End Try

        ' Returns "" unless the drill-down object or the insert produced MDX.
        Return MyDrillDownMdx
    End Function

    ''' <summary>
    ''' Combines the ADOMD-member path with a caller-supplied result. The level lookup still uses
    ''' mvarCurrentCube, while the drill-down, member set, hierarchy lists and insert all use
    ''' newQtr.
    ''' </summary>
    Private Function PrepareDrillDownLevelMDX_NewMDXengine(ByRef MyMdxTableCellMember As Microsoft.AnalysisServices.AdomdClient.Member, _
                                          Optional ByVal preserveAncestors As Boolean = False, _
                                          Optional ByVal isItHierarchicalDrill As Boolean = False, _
                                          Optional newQtr As QueryTableResult = Nothing) As String
        Dim CurrentLevelObj As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
        Dim MyDrillDownMdx As String = ""

        Dim CurrentMemberChildrenMDXString As String = ""
        Dim CurrentMemberDescendantsMDXString As String = ""

        Try
            ' Without newQtr, the field mvarQueryTableResult is used everywhere, including the
            ' places where the other ADOMD-member overload reads QueryTableResult.
            If newQtr Is Nothing Then newQtr = mvarQueryTableResult

            CurrentLevelObj = Nothing
            ' The level is resolved from mvarCurrentCube even when newQtr is a different result,
            ' so a member whose level is not in the current cube ends with "".
            CurrentLevelObj = mvarCurrentCube.LevelFromUniqueName(MyMdxTableCellMember.LevelName)
            If CurrentLevelObj Is Nothing Then Exit Try
            If CurrentLevelObj.Heirarchy Is Nothing Then Exit Try
            If CurrentLevelObj.Cube Is Nothing Then Exit Try
            If CurrentLevelObj.Heirarchy.HierarchyStructure = HierarchyStructureEnum.ParentDimensionStructure Then
                CurrentLevelObj = CurrentLevelObj.Cube.GetDrilldownLevelfromMemberUniqueName(MyMdxTableCellMember.UniqueName)
                If CurrentLevelObj IsNot Nothing Then
                    If CurrentLevelObj.UniqueName <> MyMdxTableCellMember.LevelName Then
                        CurrentLevelObj = Nothing
                    End If
                End If


                If CurrentLevelObj IsNot Nothing Then
                    ' directe drill het level.
                    MyDrillDownMdx = newQtr.QueryDrillDown.GetDrillDownLevelMDX(New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableMember(MyMdxTableCellMember, _
                                                                                              mvarCurrentCube.GetParentLevel(MyMdxTableCellMember), _
                                                                                              Me.GetTableAxisIndex(MyMdxTableCellMember)), preserveAncestors, isItHierarchicalDrill)
                End If
            Else
                ' As in the other ADOMD-member overload, the TableMember carries the parent level
                ' and axis, and both flags go only to GetDrillDownLevelMDX.
                MyDrillDownMdx = newQtr.QueryDrillDown.GetDrillDownLevelMDX(New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableMember(MyMdxTableCellMember, _
                                                          mvarCurrentCube.GetParentLevel(MyMdxTableCellMember), _
                                                          Me.GetTableAxisIndex(MyMdxTableCellMember)), preserveAncestors, isItHierarchicalDrill)
            End If


            If MyDrillDownMdx <> "" Then
                Return MyDrillDownMdx
            End If

            If CurrentLevelObj Is Nothing OrElse CurrentLevelObj.UniqueName = MyMdxTableCellMember.LevelName Then
                Exit Try
            End If

            ' The member set comes from newQtr for the axis the member sits on.
            CurrentMemberChildrenMDXString = newQtr.GetDimensionMembersMDX(MyMdxTableCellMember, Me.GetTableAxisIndex(MyMdxTableCellMember))
            CurrentMemberDescendantsMDXString = ""
            If CurrentMemberChildrenMDXString <> "" Then

                CurrentMemberDescendantsMDXString = CurrentMemberDescendantsMDXString & "Generate(|"

                CurrentMemberDescendantsMDXString = CurrentMemberDescendantsMDXString & CurrentMemberChildrenMDXString & "|"

                CurrentMemberDescendantsMDXString = CurrentMemberDescendantsMDXString & ",|"
                CurrentMemberDescendantsMDXString = CurrentMemberDescendantsMDXString _
                                                & "Descendants(" _
                                                & CurrentLevelObj.Heirarchy.UniqueName _
                                                & ".CurrentMember," _
                                                & CurrentLevelObj.UniqueName _
                                                & ")|"

                CurrentMemberDescendantsMDXString = CurrentMemberDescendantsMDXString & ")|"
            End If
            If CurrentMemberDescendantsMDXString <> "" Then
                Select Case Me.GetTableAxisIndex(MyMdxTableCellMember)
                    Case TableAxisIndexEnum.TABLE_AXIS_COLUMNS
                        ' Column and row hierarchies are read from newQtr; a missing or empty list
                        ' on the cell's axis stops with "".
                        If newQtr.CPColumnQueryHierarchies Is Nothing OrElse newQtr.CPColumnQueryHierarchies.Count <= 0 Then
                            Exit Try
                        End If

                        Dim MyDimensionColumnMembers As New CPStrings
                        ' Each column hierarchy name from newQtr seeds the list before
                        ' ExtractColumnDimensions and the insert, both also on newQtr.
                        For Each MyHeirarchy As Heirarchy In newQtr.CPColumnQueryHierarchies
                            MyDimensionColumnMembers.Add(MyHeirarchy.UniqueName)
                        Next

                        newQtr.ExtractColumnDimensions(MyDimensionColumnMembers)
                        MyDrillDownMdx = newQtr.GetInsertDimensionMdx(CurrentLevelObj.Heirarchy, _
                                                           MyDimensionColumnMembers, _
                                                           CurrentMemberDescendantsMDXString, , TableAxisIndexEnum.TABLE_AXIS_COLUMNS)
                    Case TableAxisIndexEnum.TABLE_AXIS_ROWS

                        If newQtr.CPRowQueryHierarchies Is Nothing OrElse newQtr.CPRowQueryHierarchies.Count <= 0 Then
                            Exit Try
                        End If

                        Dim MyDimensionRowsMembers As New CPStrings
                        ' Each row hierarchy name from newQtr seeds the list in the same way
                        ' before the insert on the rows axis.
                        For Each MyHeirarchy As Heirarchy In newQtr.CPRowQueryHierarchies
                            MyDimensionRowsMembers.Add(MyHeirarchy.UniqueName)
                        Next

                        newQtr.ExtractRowDimensions(MyDimensionRowsMembers)
                        MyDrillDownMdx = newQtr.GetInsertDimensionMdx(CurrentLevelObj.Heirarchy, _
                                                           MyDimensionRowsMembers, _
                                                           CurrentMemberDescendantsMDXString, , TableAxisIndexEnum.TABLE_AXIS_ROWS)
                End Select

            End If
        Catch ex As Exception

        End Try

        ' Returns "" on any failed guard or exception; otherwise it returns the drill-down or
        ' insert MDX from newQtr.
        Return MyDrillDownMdx
    End Function

#End Region

End Class
End Namespace
