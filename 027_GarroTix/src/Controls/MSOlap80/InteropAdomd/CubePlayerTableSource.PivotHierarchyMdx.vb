' Builds the MDX set expression for one axis of a pivot table from the hierarchies on that axis
' and the pivot state kept in the table style. That state is a three-level dictionary: upper-cased
' hierarchy unique name, then upper-cased level unique name (or the hierarchy name itself for
' measures), then member key, where the value "active" marks a member to drill into or a measure
' to show. Each pivoted hierarchy becomes one drill-down set, and the sets are combined with
' CrossJoin in axis order. The result is then filtered and unioned with one tuple built from All
' members and the chosen measures. Axis 0 runs the column half and returns; Axis 1 jumps to the
' row half, so the two halves share locals but never run in the same call.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource

    ''' <summary>
    ''' Returns the set text for columns when Axis is 0 and for rows when Axis is 1. The incoming h
    ''' is overwritten with each pivoted hierarchy before it is read, so its caller value is
    ''' ignored. Any exception is discarded by the empty Catch, and the function then returns
    ''' Nothing.
    ''' </summary>
    Private Function GeneatePivotTableMDX_Pivot(ByVal h As Heirarchy, Axis As Integer) As String
        ' Member-key to status map for the level being read; only entries whose value is "active"
        ' add anything to the output.
        Dim HProw_Pivot As New Dictionary(Of String, String)
        ' Level map of the hierarchy being processed, taken from PivotHcolumns on the column path
        ' or PivotHrows on the row path.
        Dim HPcolumns_Pivot As New Dictionary(Of String, Dictionary(Of String, String))

        ' Only the list for the requested axis is filled in a call; ColumnsHierarchy is reused as
        ' the loop variable for both lists.
        Dim ColumnsHierarchies As CPHeirarchies
        Dim ColumnsHierarchy As CPHeirarchy
        Dim RowsHierarchies As CPHeirarchies

        Dim FirstLevelDepth As Integer
        Dim StrWhere As String
        Dim StrExprsiop As String
        Dim StrRowDepth As Integer
        Dim StrMDX As String

        Dim MDX_Columns As String
        ' RC (columns) and CR (rows) collect, per pivoted hierarchy, its All member or, for
        ' measures, the braced measure set; each becomes the extra tuple added by Union.
        Dim RC As String
        Dim CR As String
        Dim MDX_AxisLineAll As String
        Dim MDX_RowsWhere As String
        Dim MDX_ColumnWhere As String
        Dim MDX_RowMembersWhere As String
        Dim MDX_ColumnMembersWhere As String

        Dim Expresion_Rows As String
        Dim Expresion_Columns As String
        Dim StrFinalRows As String
        Dim StrFinalColumns As String
        ' One drill-down set per pivoted row hierarchy, in axis order, later folded into CrossJoin
        ' calls.
        Dim StringListRows As List(Of String)
        ' Position of the current hierarchy in RowsHierarchies, used to find the next hierarchy on
        ' the axis.
        Dim c_ListRows As Integer
        Dim StringListColumns As List(Of String)
        Dim c_ListColumns As Integer
        Dim DrillStringRows As String
        Dim DrillStringColumns As String
        Dim AllMemberRowsBool As Boolean
        Dim strDrillNameRows As String
        Dim LvAll As Boolean
        Dim LvAllText As String
        ' Depth of the last pivoted level after the first one, or 0 when only one level is
        ' pivoted; it decides which unpivoted levels still get a whole-level drill.
        Dim LastLevelDepth As Integer
        Dim GetLvAllLevels As Boolean
        Dim LvAllText_pivot As String
        Dim StrDrillName As String
        Dim LvPositionBool As Boolean



        Try

            ' The saved pivot state replaces the fields only when the style holds it; otherwise
            ' PivotHcolumns and PivotHrows keep their current contents.
            If CBool(Not IQueryTableStyle.GetValue(Of Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))("PivotHcolumns") Is Nothing) Then PivotHcolumns = IQueryTableStyle.GetValue(Of Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))("PivotHcolumns")
            If CBool(Not IQueryTableStyle.GetValue(Of Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))("PivotHrows") Is Nothing) Then PivotHrows = IQueryTableStyle.GetValue(Of Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))("PivotHrows")
            FirstLevelDepth = 0
            LastLevelDepth = 0
            DrillStringRows = ""
            DrillStringColumns = ""
            strDrillNameRows = ""
            StrRowDepth = 0
            MDX_Columns = ""
            StrWhere = ""
            MDX_AxisLineAll = ""
            StrMDX = ""
            StrDrillName = ""
            CR = ""
            RC = ""
            MDX_RowsWhere = ""
            MDX_ColumnWhere = ""
            Expresion_Rows = ""
            Expresion_Columns = ""
            MDX_RowMembersWhere = ""
            MDX_ColumnMembersWhere = ""
            StringListRows = New List(Of String)
            c_ListRows = 0
            StringListColumns = New List(Of String)
            c_ListColumns = 0
            ColumnsHierarchies = New CPHeirarchies
            RowsHierarchies = New CPHeirarchies
            AllMemberRowsBool = False
            LvPositionBool = False
            ' Values other than 0 and 1 fill neither list, so the column section runs with no
            ' hierarchies at all.
            If Axis = 0 Then
                For Each Hrower As Heirarchy In QueryTableResult.CPColumnQueryHierarchies
                    ColumnsHierarchy = New CPHeirarchy(Hrower)
                    ColumnsHierarchies.Add(ColumnsHierarchy)
                Next
            ElseIf Axis = 1 Then
                For Each Hrow As Heirarchy In QueryTableResult.CPRowQueryHierarchies
                    ColumnsHierarchy = New CPHeirarchy(Hrow)
                    RowsHierarchies.Add(ColumnsHierarchy)
                Next
                ' The jump skips the whole column section, so the row section starts with every
                ' column local at its reset value and StrMDX still empty.
                GoTo RowsAxis
            End If


            Dim newMthColumn As String = ""


            LvPositionBool = (QueryTableResult.MeasuresAxisPosition = 1)

            ' Hierarchies without a pivot entry add no set and no RC part, but still advance
            ' c_ListColumns so the index stays aligned with the list.
            For Each ColumnsHierarchy In ColumnsHierarchies
                If PivotHcolumns.ContainsKey(ColumnsHierarchy.UniqueName.ToUpper) Then
                    h = ColumnsHierarchy.Heirarchy
                    HPcolumns_Pivot = PivotHcolumns(ColumnsHierarchy.UniqueName.ToUpper)

                    ' A measures set starts as an open brace that the active measure names will
                    ' close; other hierarchies start from the All member drilled one level, in
                    ' hierarchical order.
                    If h.IsMeasureHierarchy = True Then
                        StrDrillName = "{"
                    Else
                        StrDrillName = "Hierarchize(DrillDownLevel(" & h.AllMember & "), POST)"
                    End If

                    Dim IdLvAllPosition As Integer
                    IdLvAllPosition = 0
                    ' Measures read a single entry keyed by the hierarchy name, so the level loop
                    ' runs once; other hierarchies walk level indexes 1 to Count - 1, e.g. 1 to 3
                    ' for a hierarchy with four levels.
                    If CBool(h.IsMeasureHierarchy) Then
                        IdLvAllPosition = 1
                    Else
                        IdLvAllPosition = h.Levels.Count - 1
                    End If
                    LvAllText_pivot = ""
                    LvAll = False
                    GetLvAllLevels = False
                    LastLevelDepth = 0
                    FirstLevelDepth = 0
                    ' LastLevelDepth is overwritten by each pivoted level after the first, so it
                    ' ends as the deepest one found in level order; it is later compared with
                    ' idlv, so depth is treated as a level index.
                    For Each lvl In h.Levels
                        If CBool(HPcolumns_Pivot.ContainsKey(lvl.UniqueName.ToUpper) = True) Then
                            If LvAll = False Then
                                FirstLevelDepth = lvl.Depth()
                                LvAll = True
                            Else
                                LastLevelDepth = lvl.Depth()
                            End If
                        End If

                    Next
                    For idlv As Integer = 1 To IdLvAllPosition
                        '1 =  a partir del uno para que no tome el ALL
                        If h.IsMeasureHierarchy = True Then
                            LvAllText_pivot = h.UniqueName.ToUpper
                        Else
                            LvAllText_pivot = h.Levels(idlv).UniqueName.ToUpper
                        End If

                        ' A pivoted level adds its active members; a level without an entry may
                        ' still add a plain level drill in the Else branch.
                        If CBool(HPcolumns_Pivot.ContainsKey(LvAllText_pivot) = True) Then
                            HProw_Pivot = HPcolumns_Pivot(LvAllText_pivot)
                            StrExprsiop = ""
                            For Each IXColumn As KeyValuePair(Of String, String) In HProw_Pivot
                                If IXColumn.Value = "active" Then
                                    ' Keys go into the MDX text exactly as stored, so they must
                                    ' already be complete member unique names.
                                    StrExprsiop = StrExprsiop & IXColumn.Key & ", "
                                    ''' Se obtine las subdimensiones activas  ''''''
                                    If h.IsMeasureHierarchy = False Then
                                        ''''traer de list de hierarchias
                                        If c_ListColumns + 1 <= ColumnsHierarchies.Count - 1 Then
                                            ''''traer de list de hierarchias
                                            If ColumnsHierarchies.Item(c_ListColumns + 1).Heirarchy.IsMeasureHierarchy = False Then
                                                ' This drops tuples that pair this active member
                                                ' with a non-All member of the next hierarchy on the
                                                ' axis. c_ListColumns counts every hierarchy passed
                                                ' so far, so it is the current index.
                                                MDX_ColumnMembersWhere = MDX_ColumnMembersWhere & vbCrLf & "AND NOT(" & vbCrLf & h.UniqueName & ".CurrentMember IS " & IXColumn.Key & "AND NOT" & vbCrLf & ColumnsHierarchies.Item(c_ListColumns + 1).UniqueName & ".CurrentMember IS " & ColumnsHierarchies.Item(c_ListColumns + 1).Heirarchy.AllMember & ")"
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                            ' Drops the trailing ", ": "[A], [B], " becomes "[A], [B]". A text of
                            ' three characters or fewer is left as it is.
                            If StrExprsiop.Length > 3 Then
                                StrExprsiop = StrExprsiop.Substring(0, StrExprsiop.Length - 2)
                            End If
                            ' Each pivoted level with active members wraps the set built so far.
                            ' From Hierarchize(DrillDownLevel(All), POST) with [A] active, the
                            ' result is Hierarchize(DrillDownMember(previous, {[A]}), POST), and a
                            ' deeper active level nests one more call around that.
                            If String.IsNullOrEmpty(StrExprsiop) = False AndAlso h.IsMeasureHierarchy = False Then
                                StrDrillName = "Hierarchize(DrillDownMember(" & StrDrillName & "," & vbCrLf & "{" & StrExprsiop & "}" & vbCrLf & "), POST)"
                            ElseIf Not String.IsNullOrEmpty(StrExprsiop) Then
                                ' For measures, "{" plus "[Measures].[X], [Measures].[Y]" plus "}"
                                ' gives a closed set. newMthColumn keeps it for RC and is not
                                ' reset between hierarchies.
                                StrDrillName = StrDrillName & StrExprsiop & "}"
                                ''''' agregar dimension  activa toda '''''''''
                                newMthColumn = StrDrillName
                            End If
                        Else
                            ''No esta en la lista de Hierarchias seleccionadar para columnas
                            If idlv < LastLevelDepth Then
                                ' An unpivoted level lying above the last pivoted one is expanded
                                ' whole, so deeper pivoted members can be reached. With
                                ' LastLevelDepth 3, unpivoted idlv 1 or 2 are wrapped; idlv 3 and
                                ' above are not.
                                StrDrillName = "DrillDownLevel(" & vbCrLf & StrDrillName & vbCrLf & ")"
                            End If

                        End If
                    Next
                    ' There is one set per hierarchy with a pivot entry and, for measures, at least
                    ' one active measure, kept in axis order. This order becomes the CrossJoin order.
                    If StrDrillName <> "{" Then StringListColumns.Add(StrDrillName)

                    '*****   se añade los subtoales
                    If CBool(h.IsMeasureHierarchy) Then
                        ' A measures hierarchy adds its measure set only when some measure is
                        ' active, matching the guard on the set list.
                        If StrDrillName <> "{" Then RC = RC & newMthColumn & ", "
                    Else
                        RC = RC & h.AllMember & ", "
                    End If

                End If  '' ColumnsHierarchy
                ' Counted for every hierarchy on the axis, pivoted or not.
                c_ListColumns += 1
            Next

            ' Same trailing ", " trim as for the member list, so "[P].[All], {[Measures].[X]}, "
            ' loses its last two characters.
            If RC.Length > 3 Then
                RC = RC.Substring(0, RC.Length - 2)
            End If

            ' Tests whether the first column hierarchy is at its All member; the Filter below
            ' negates it. A measures hierarchy in first place leaves it empty.
            If CBool(ColumnsHierarchies(0).Heirarchy.IsMeasureHierarchy = False) Then
                Expresion_Columns = ColumnsHierarchies(0).UniqueName & ".CurrentMember IS " & ColumnsHierarchies(0).Heirarchy.AllMember
            End If

            ' Pairs start at index 1, so the first hierarchy is tested only by Expresion_Columns.
            ' For [A], [B], [C], Measures: pair (B, C) is added, pair (C, Measures) is skipped,
            ' and index 3 has no next item.
            For IxColumn As Integer = 1 To ColumnsHierarchies.Count - 1 Step +1
                If IxColumn + 1 <= ColumnsHierarchies.Count - 1 Then
                    If CBool(ColumnsHierarchies(IxColumn).Heirarchy.IsMeasureHierarchy Or ColumnsHierarchies(IxColumn + 1).Heirarchy.IsMeasureHierarchy) = False Then
                        MDX_ColumnWhere = MDX_ColumnWhere & "AND NOT (" & vbCrLf & ColumnsHierarchies(IxColumn).UniqueName & ".CurrentMember IS " & ColumnsHierarchies(IxColumn).Heirarchy.AllMember & "AND NOT " & vbCrLf & ColumnsHierarchies(IxColumn + 1).UniqueName & ".CurrentMember IS" & ColumnsHierarchies(IxColumn + 1).Heirarchy.AllMember & ")"
                    End If
                End If
            Next
            ' When no first-hierarchy test exists, the leading "AND NOT" (exactly seven
            ' characters) is removed so the "NOT " written by the Filter applies to the first pair
            ' test instead.
            If String.IsNullOrEmpty(Expresion_Columns) AndAlso MDX_ColumnWhere.StartsWith("AND NOT") Then MDX_ColumnWhere = MDX_ColumnWhere.Substring(7, MDX_ColumnWhere.Length - 7)
            ' With no pair test to follow it, the lone NOT gets an always-false operand.
            If String.IsNullOrEmpty(Expresion_Columns) AndAlso String.IsNullOrEmpty(MDX_ColumnWhere) Then Expresion_Columns = "(1 = 0)"

            StrFinalColumns = ""
            ' One set is used as is, two are joined by one CrossJoin, and more are folded from the
            ' left.
            If StringListColumns.Count > 0 Then
                If StringListColumns.Count = 1 Then
                    StrFinalColumns = vbCrLf & StringListColumns(0)
                ElseIf StringListColumns.Count = 2 Then
                    StrFinalColumns = "CrossJoin(" & vbCrLf & StringListColumns(0) & vbCrLf & "," & vbCrLf & StringListColumns(1) & vbCrLf & ")"
                ElseIf StringListColumns.Count > 2 Then
                    StrFinalColumns = ""
                    ' Four sets S0 to S3 give CrossJoin(CrossJoin(CrossJoin(S0, S1), S2), S3).
                    ' StrMDX is still empty here, so it adds nothing in front.
                    Dim Cross3 As String = "" & vbCrLf & "CrossJoin" & "(" & vbCrLf & StringListColumns(0) & vbCrLf & ", " & vbCrLf & StringListColumns(1) & vbCrLf & ")"
                    For index As Integer = 2 To StringListColumns.Count - 1 Step +1
                        Cross3 = vbCrLf & "CrossJoin" & "(" & Cross3 & "," & StringListColumns(index) & vbCrLf & ")"
                    Next
                    StrFinalColumns = StrMDX & Cross3
                Else
                End If

                ' An axis holding only the measures hierarchy uses the raw measure set, with no
                ' Filter and no Union.
                If ColumnsHierarchies.Count = 1 AndAlso ColumnsHierarchies(0).Heirarchy.IsMeasureHierarchy Then

                Else
                    ' Filter keeps the tuples for which "NOT" plus the first-hierarchy test, the
                    ' pair tests and the member tests all hold. Union then adds the single tuple
                    ' in RC.
                    StrFinalColumns = "Union" & vbCrLf & "(" & vbCrLf & "Filter(" & vbCrLf & StrFinalColumns & "," & vbCrLf & "NOT " & Expresion_Columns & vbCrLf & MDX_ColumnWhere & vbCrLf & MDX_ColumnMembersWhere & "), (" & RC & "))"
                End If
                StrMDX = StrFinalColumns  ''''''''''''''''' Expresion de Columns
            End If
            ' On the column path the column set is returned here; it is empty when no column
            ' hierarchy has a pivot entry.
            If Axis = 0 Then
                Return StrMDX
            End If

RowsAxis:
            ''''''''''''''' INICIO ROWS '''''''''''''''''''''''''''''''''''''


            '''''''''''''''''Rows'''''''''''''''''''''''

            HPcolumns_Pivot = New Dictionary(Of String, Dictionary(Of String, String))
            ' Fresh maps so nothing read on the column path leaks into the row lookups.
            HProw_Pivot = New Dictionary(Of String, String)

            'secuencia rows
            FirstLevelDepth = 0
            ' FirstLevelDepth and LastLevelDepth are reset once here; LastLevelDepth is also reset
            ' per hierarchy inside the loop.
            LastLevelDepth = 0
            ' Same walk as for columns, keyed by PivotHrows, and using c_ListRows and CR in place
            ' of c_ListColumns and RC.
            For Each ColumnsHierarchy In RowsHierarchies

                If PivotHrows.ContainsKey(ColumnsHierarchy.UniqueName.ToUpper) Then
                    h = ColumnsHierarchy.Heirarchy
                    HPcolumns_Pivot = PivotHrows(ColumnsHierarchy.UniqueName.ToUpper)

                    ' Row sets begin with a plain DrillDownLevel of the All member and, unlike
                    ' column sets, are never wrapped in Hierarchize.
                    If h.IsMeasureHierarchy = True Then
                        StrDrillName = "{"
                    Else
                        If CBool(LvPositionBool) Then
                            StrDrillName = "DrillDownLevel(" & h.AllMember & ")"
                        Else
                            StrDrillName = "DrillDownLevel(" & h.AllMember & ")"
                        End If
                    End If

                    Dim idLevelAllposition As Integer
                    idLevelAllposition = 0
                    If CBool(h.IsMeasureHierarchy) Then
                        idLevelAllposition = 1
                    Else
                        idLevelAllposition = h.Levels.Count - 1
                    End If
                    LvAllText = ""
                    LvAll = False
                    GetLvAllLevels = False
                    LastLevelDepth = 0
                    For Each lvl In h.Levels
                        If CBool(HPcolumns_Pivot.ContainsKey(lvl.UniqueName.ToUpper) = True) Then
                            If LvAll = False Then
                                FirstLevelDepth = lvl.Depth()
                                LvAll = True
                            Else
                                LastLevelDepth = lvl.Depth()
                            End If
                        End If

                    Next
                    ' Measures read one entry keyed by the hierarchy name; other hierarchies walk
                    ' level indexes 1 to Count - 1.
                    For idlv As Integer = 1 To idLevelAllposition

                        If h.IsMeasureHierarchy = True Then
                            LvAllText = h.UniqueName.ToUpper
                        Else
                            LvAllText = h.Levels(idlv).UniqueName.ToUpper
                        End If

                        ' A pivoted row level adds its active members; an unpivoted one may add a
                        ' whole-level drill in the Else branch.
                        If CBool(HPcolumns_Pivot.ContainsKey(LvAllText) = True) Then
                            HProw_Pivot = HPcolumns_Pivot(LvAllText)
                            StrExprsiop = ""
                            For Each IXRow As KeyValuePair(Of String, String) In HProw_Pivot
                                If IXRow.Value = "active" Then
                                    StrExprsiop = StrExprsiop & IXRow.Key & ", "
                                    ''' Se obtine las subdimensiones activas  ''''''
                                    If CBool(h.IsMeasureHierarchy) = False Then
                                        ''''traer de list de hierarchias
                                        If CBool(c_ListRows + 1 <= RowsHierarchies.Count - 1) Then
                                            ''''traer de list de hierarchias
                                            If CBool(RowsHierarchies.Item(c_ListRows + 1).Heirarchy.IsMeasureHierarchy = False) Then
                                                ' Excludes tuples that pair this active row member
                                                ' with a non-All member of the next row hierarchy,
                                                ' when that hierarchy is not the measures one.
                                                MDX_RowMembersWhere = MDX_RowMembersWhere & vbCrLf & "AND NOT(" & vbCrLf & h.UniqueName & ".CurrentMember IS " & IXRow.Key & " AND NOT " & vbCrLf & RowsHierarchies.Item(c_ListRows + 1).UniqueName & ".CurrentMember IS " & RowsHierarchies.Item(c_ListRows + 1).Heirarchy.AllMember & ")"

                                            End If
                                        End If
                                    End If

                                End If
                            Next
                            ' Drops the trailing ", " from the member list; texts of three
                            ' characters or fewer are kept.
                            If StrExprsiop.Length > 3 Then
                                StrExprsiop = StrExprsiop.Substring(0, StrExprsiop.Length - 2)
                            End If
                            ' Each pivoted row level with active members wraps the current set in
                            ' DrillDownMember with those members in braces.
                            If String.IsNullOrEmpty(StrExprsiop) = False AndAlso h.IsMeasureHierarchy = False Then
                                If CBool(LvPositionBool) Then
                                    StrDrillName = "DrillDownMember(" & StrDrillName & "," & vbCrLf & "{" & StrExprsiop & "}" & vbCrLf & ")"
                                Else
                                    StrDrillName = "DrillDownMember(" & StrDrillName & "," & vbCrLf & "{" & StrExprsiop & "}" & vbCrLf & ")"
                                End If

                            ElseIf Not String.IsNullOrEmpty(StrExprsiop) Then
                                ' Closes the measure set opened with "{"; newMthColumn carries it
                                ' into CR.
                                StrDrillName = StrDrillName & StrExprsiop & "}"
                                ''''' agregar dimension  activa toda '''''''''
                                newMthColumn = StrDrillName
                            End If

                        Else
                            ' An unpivoted row level above the last pivoted one gets a whole-level
                            ' drill, by the same index rule as on columns.
                            If idlv < LastLevelDepth Then
                                StrDrillName = "DrillDownLevel(" & vbCrLf & StrDrillName & vbCrLf & ")"
                            End If

                        End If
                    Next

                    ' A measures hierarchy with no active measure still holds "{" and so adds no
                    ' set.
                    If StrDrillName <> "{" Then StringListRows.Add(StrDrillName)

                    '*****   se añade los subtoales
                    If CBool(h.IsMeasureHierarchy) Then
                        ' CR gets the measure set only when some measure is active; other
                        ' hierarchies add their All member.
                        If StrDrillName <> "{" Then CR = CR & newMthColumn & ", "
                    Else
                        CR = CR & h.AllMember & ", "
                    End If


                End If  '' RowsHierarchy
                ' c_ListRows counts every row hierarchy passed so far. It feeds the
                ' next-hierarchy lookup above.
                c_ListRows += 1
            Next  ' RowsHierarchies


            ' Trims the trailing ", " so CR can be wrapped in parentheses as a tuple.
            If CR.Length > 3 Then
                CR = CR.Substring(0, CR.Length - 2)
            End If

            ' First-row-hierarchy All test, left empty when measures come first.
            If CBool(RowsHierarchies(0).Heirarchy.IsMeasureHierarchy = False) Then
                Expresion_Rows = RowsHierarchies(0).UniqueName & ".CurrentMember IS " & RowsHierarchies(0).Heirarchy.AllMember
            End If

            ' Pairs of adjacent non-measure row hierarchies from index 1, built just like the
            ' column pairs.
            For IxRow As Integer = 1 To RowsHierarchies.Count - 1 Step +1
                If IxRow + 1 <= RowsHierarchies.Count - 1 Then
                    If CBool(RowsHierarchies(IxRow).Heirarchy.IsMeasureHierarchy Or RowsHierarchies(IxRow + 1).Heirarchy.IsMeasureHierarchy) = False Then
                        MDX_RowsWhere = MDX_RowsWhere & "AND NOT (" & vbCrLf & RowsHierarchies(IxRow).UniqueName & ".CurrentMember IS " & RowsHierarchies(IxRow).Heirarchy.AllMember & "AND NOT " & vbCrLf & RowsHierarchies(IxRow + 1).UniqueName & ".CurrentMember IS" & RowsHierarchies(IxRow + 1).Heirarchy.AllMember & ")"
                    End If
                End If
            Next
            ' Removes the leading seven-character "AND NOT" when no first-row test exists, so the
            ' Filter's "NOT " applies to the first pair test.
            If String.IsNullOrEmpty(Expresion_Rows) AndAlso MDX_RowsWhere.StartsWith("AND NOT") Then MDX_RowsWhere = MDX_RowsWhere.Substring(7, MDX_RowsWhere.Length - 7)
            ' With neither test present, the lone NOT gets the always-false operand "(1 = 0)".
            If String.IsNullOrEmpty(Expresion_Rows) AndAlso String.IsNullOrEmpty(MDX_RowsWhere) Then Expresion_Rows = "(1 = 0)"

            ''''''''''' Rows '''''''''''''''''''''''''''''''''''''''''''''''''''''''

            StrFinalRows = ""
            ' Row sets are combined exactly as column sets: used alone, joined by one CrossJoin,
            ' or folded from the left.
            If StringListRows.Count > 0 Then
                If StringListRows.Count = 1 Then
                    StrFinalRows = vbCrLf & StringListRows(0)
                ElseIf StringListRows.Count = 2 Then
                    StrFinalRows = "CrossJoin(" & vbCrLf & StringListRows(0) & vbCrLf & "," & vbCrLf & StringListRows(1) & vbCrLf & ")"
                ElseIf StringListRows.Count > 2 Then
                    StrFinalRows = ""
                    Dim Cross3 As String = "" & vbCrLf & "CrossJoin" & "(" & vbCrLf & StringListRows(0) & vbCrLf & ", " & vbCrLf & StringListRows(1) & vbCrLf & ")"
                    For index As Integer = 2 To StringListRows.Count - 1 Step +1
                        Cross3 = vbCrLf & "CrossJoin" & "(" & Cross3 & "," & StringListRows(index) & vbCrLf & ")"
                    Next
                    StrFinalRows = StrMDX & Cross3
                Else
                End If

                ' An axis holding only the measures hierarchy keeps the raw measure set.
                If RowsHierarchies.Count = 1 AndAlso RowsHierarchies(0).Heirarchy.IsMeasureHierarchy Then
                Else

                    ' Keeps the row tuples that pass the built condition and adds the single tuple
                    ' in CR. The result is empty when no row hierarchy has a pivot entry.
                    StrFinalRows = "Union" & vbCrLf & "(" & vbCrLf & "Filter(" & vbCrLf & StrFinalRows & "," & vbCrLf & "NOT " & Expresion_Rows & vbCrLf & MDX_RowsWhere & vbCrLf & MDX_RowMembersWhere & "), (" & CR & "))"
                End If

            End If
            ''''''''' end rows
            Return StrFinalRows  ''''''''''''''''' Expresion de Rows


        Catch ex As Exception
        End Try

    End Function

End Class
End Namespace
