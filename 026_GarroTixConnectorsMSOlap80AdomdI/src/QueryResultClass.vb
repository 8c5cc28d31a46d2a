' Reads the dimensions and hierarchies behind a query result, and builds an MDX set expression for
' one axis of that result. GetDimensions and GetDimensionMdxCommand choose their source from
' mvarDisplayMode. Standard and pivot-table modes use the cube hierarchy lists
' CPColumnQueryHierarchies and CPRowQueryHierarchies, with the returned cell set axes. Table mode
' uses the hierarchies held by mvarTableColumnParser and mvarTableRowParser. GetDimensions returns
' its lists through ByRef arguments, while GetDimensions_CellSetStart also walks the cell set's
' filter axis and stores its lists in DimensionsStrings and HierarchiesStrings.
' GetDimensionMdxCommand turns each hierarchy into one set string and cross-joins them.
Option Strict On
Option Explicit On

Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Common.Classes

Partial Public Class QueryResult
    Inherits BaseObject

#Region "Member Variables"

#End Region

#Region "CellSet Wrappers"

    ''' <summary>
    ''' Fills two lists with one entry per hierarchy: MyDimensions gets the owning dimension's
    ''' unique name and MyHeirarchies gets the hierarchy's own unique name, each used as both
    ''' QueryString arguments. The arguments are ByRef, so a caller passing Nothing receives the new
    ''' collections; otherwise entries are appended to what is already there. Column hierarchies are
    ''' added before row hierarchies, and every entry is tagged through TableAxisIndex with the axis
    ''' it came from. Display modes other than the three handled add nothing.
    ''' </summary>
    Public Overridable Sub GetDimensions(ByRef MyDimensions As QueryStrings, ByRef MyHeirarchies As QueryStrings)
        If MyDimensions Is Nothing Then MyDimensions = New QueryStrings
        If MyHeirarchies Is Nothing Then MyHeirarchies = New QueryStrings

        Dim DimensionQueryString As QueryString
        Dim HeirarchyQueryString As QueryString

        ' Standard and pivot-table modes take hierarchies from the cube-side lists, while table
        ' mode takes them from the parsed table column and row definitions.
        Select Case mvarDisplayMode
            Case DisplayModeEnum.DisplayModeStandard, DisplayModeEnum.DisplayModePivotTable
                If CPColumnQueryHierarchies IsNot Nothing AndAlso CPColumnQueryHierarchies.Count > 0 Then
                    Dim MyHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
                    For Each MyHeirarchy In CPColumnQueryHierarchies
                        ' Example: a hierarchy whose Dimension.UniqueName is [Product] and whose
                        ' UniqueName is [Product].[Category] yields the pair [Product] and
                        ' [Product].[Category], both marked as column entries.
                        DimensionQueryString = New QueryString(MyHeirarchy.Dimension.UniqueName, MyHeirarchy.Dimension.UniqueName)
                        HeirarchyQueryString = New QueryString(MyHeirarchy.UniqueName, MyHeirarchy.UniqueName)
                        With DimensionQueryString
                            .TableAxisIndex = TableAxisIndexEnum.AxisIndexColumn
                        End With
                        With HeirarchyQueryString
                            .TableAxisIndex = TableAxisIndexEnum.AxisIndexColumn
                        End With
                        MyDimensions.Add(DimensionQueryString, True)
                        MyHeirarchies.Add(HeirarchyQueryString, True)
                    Next
                End If

                ' Same steps as the column loop, with every entry tagged AxisIndexRow instead.
                If CPRowQueryHierarchies IsNot Nothing AndAlso CPRowQueryHierarchies.Count > 0 Then
                    Dim MyHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
                    For Each MyHeirarchy In CPRowQueryHierarchies
                        DimensionQueryString = New QueryString(MyHeirarchy.Dimension.UniqueName, MyHeirarchy.Dimension.UniqueName)
                        HeirarchyQueryString = New QueryString(MyHeirarchy.UniqueName, MyHeirarchy.UniqueName)
                        With DimensionQueryString
                            .TableAxisIndex = TableAxisIndexEnum.AxisIndexRow
                        End With
                        With HeirarchyQueryString
                            .TableAxisIndex = TableAxisIndexEnum.AxisIndexRow
                        End With
                        MyDimensions.Add(DimensionQueryString, True)
                        MyHeirarchies.Add(HeirarchyQueryString, True)
                    Next
                End If

            Case DisplayModeEnum.DisplayModeTable
                ' Table mode reads the dimension and hierarchy names already held by the column
                ' parser, so no cube lookup happens on this path.
                If mvarTableColumnParser IsNot Nothing AndAlso mvarTableColumnParser.Hierarchies IsNot Nothing AndAlso mvarTableColumnParser.Hierarchies.Count > 0 Then
                    Dim TableParserHierarchy As QueryTableParserHeirarchy
                    For Each TableParserHierarchy In mvarTableColumnParser.Hierarchies
                        DimensionQueryString = New QueryString(TableParserHierarchy.DimensionUniqueName, TableParserHierarchy.DimensionUniqueName)
                        HeirarchyQueryString = New QueryString(TableParserHierarchy.HiearchyUniqueName, TableParserHierarchy.HiearchyUniqueName)
                        With DimensionQueryString
                            .TableAxisIndex = TableAxisIndexEnum.AxisIndexColumn
                        End With
                        With HeirarchyQueryString
                            .TableAxisIndex = TableAxisIndexEnum.AxisIndexColumn
                        End With
                        MyDimensions.Add(DimensionQueryString, True)
                        MyHeirarchies.Add(HeirarchyQueryString, True)
                    Next
                End If

                ' Row counterpart of the table column loop, reading mvarTableRowParser and tagging
                ' entries AxisIndexRow.
                If mvarTableRowParser IsNot Nothing AndAlso mvarTableRowParser.Hierarchies IsNot Nothing AndAlso mvarTableRowParser.Hierarchies.Count > 0 Then
                    Dim TableParserHierarchy As QueryTableParserHeirarchy
                    For Each TableParserHierarchy In mvarTableRowParser.Hierarchies
                        DimensionQueryString = New QueryString(TableParserHierarchy.DimensionUniqueName, TableParserHierarchy.DimensionUniqueName)
                        HeirarchyQueryString = New QueryString(TableParserHierarchy.HiearchyUniqueName, TableParserHierarchy.HiearchyUniqueName)
                        With DimensionQueryString
                            .TableAxisIndex = TableAxisIndexEnum.AxisIndexRow
                        End With
                        With HeirarchyQueryString
                            .TableAxisIndex = TableAxisIndexEnum.AxisIndexRow
                        End With
                        MyDimensions.Add(DimensionQueryString, True)
                        MyHeirarchies.Add(HeirarchyQueryString, True)
                    Next
                End If

            Case Else

        End Select

    End Sub

    ''' <summary>
    ''' Builds dimension and hierarchy lists from the cube column and row hierarchy lists, then adds
    ''' entries for filter-axis members that differ from their hierarchy's default member, and
    ''' finally stores both lists in DimensionsStrings and HierarchiesStrings. The parameters are
    ''' ByVal, so a collection created here for a Nothing argument is reachable only through those
    ''' two properties, not through the caller's variable.
    ''' </summary>
    Private Sub GetDimensions_CellSetStart(MyDimensions As QueryStrings, MyHeirarchies As QueryStrings)
        If MyDimensions Is Nothing Then MyDimensions = New QueryStrings
        If MyHeirarchies Is Nothing Then MyHeirarchies = New QueryStrings

        Dim DimensionQueryString As QueryString
        Dim HeirarchyQueryString As QueryString

        ' Select Case True matches its first arm, so the cube hierarchy lists feed the result
        ' whatever mvarDisplayMode holds.
        Select Case True
            Case True
                If CPColumnQueryHierarchies IsNot Nothing AndAlso CPColumnQueryHierarchies.Count > 0 Then
                    Dim MyHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
                    For Each MyHeirarchy In CPColumnQueryHierarchies
                        DimensionQueryString = New QueryString(MyHeirarchy.Dimension.UniqueName, MyHeirarchy.Dimension.UniqueName)
                        HeirarchyQueryString = New QueryString(MyHeirarchy.UniqueName, MyHeirarchy.UniqueName)
                        With DimensionQueryString
                            .TableAxisIndex = TableAxisIndexEnum.AxisIndexColumn
                        End With
                        With HeirarchyQueryString
                            .TableAxisIndex = TableAxisIndexEnum.AxisIndexColumn
                        End With
                        MyDimensions.Add(DimensionQueryString, True)
                        MyHeirarchies.Add(HeirarchyQueryString, True)
                    Next
                End If

                If CPRowQueryHierarchies IsNot Nothing AndAlso CPRowQueryHierarchies.Count > 0 Then
                    Dim MyHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
                    For Each MyHeirarchy In CPRowQueryHierarchies
                        DimensionQueryString = New QueryString(MyHeirarchy.Dimension.UniqueName, MyHeirarchy.Dimension.UniqueName)
                        HeirarchyQueryString = New QueryString(MyHeirarchy.UniqueName, MyHeirarchy.UniqueName)
                        With DimensionQueryString
                            .TableAxisIndex = TableAxisIndexEnum.AxisIndexRow
                        End With
                        With HeirarchyQueryString
                            .TableAxisIndex = TableAxisIndexEnum.AxisIndexRow
                        End With
                        MyDimensions.Add(DimensionQueryString, True)
                        MyHeirarchies.Add(HeirarchyQueryString, True)
                    Next
                End If
            Case False
                If mvarTableColumnParser IsNot Nothing AndAlso mvarTableColumnParser.Hierarchies IsNot Nothing AndAlso mvarTableColumnParser.Hierarchies.Count > 0 Then
                    Dim TableParserHierarchy As QueryTableParserHeirarchy
                    For Each TableParserHierarchy In mvarTableColumnParser.Hierarchies
                        DimensionQueryString = New QueryString(TableParserHierarchy.DimensionUniqueName, TableParserHierarchy.DimensionUniqueName)
                        HeirarchyQueryString = New QueryString(TableParserHierarchy.HiearchyUniqueName, TableParserHierarchy.HiearchyUniqueName)
                        With DimensionQueryString
                            .TableAxisIndex = TableAxisIndexEnum.AxisIndexColumn
                        End With
                        With HeirarchyQueryString
                            .TableAxisIndex = TableAxisIndexEnum.AxisIndexColumn
                        End With
                        MyDimensions.Add(DimensionQueryString, True)
                        MyHeirarchies.Add(HeirarchyQueryString, True)
                    Next
                End If

                If mvarTableRowParser IsNot Nothing AndAlso mvarTableRowParser.Hierarchies IsNot Nothing AndAlso mvarTableRowParser.Hierarchies.Count > 0 Then
                    Dim TableParserHierarchy As QueryTableParserHeirarchy
                    For Each TableParserHierarchy In mvarTableRowParser.Hierarchies
                        DimensionQueryString = New QueryString(TableParserHierarchy.DimensionUniqueName, TableParserHierarchy.DimensionUniqueName)
                        HeirarchyQueryString = New QueryString(TableParserHierarchy.HiearchyUniqueName, TableParserHierarchy.HiearchyUniqueName)
                        With DimensionQueryString
                            .TableAxisIndex = TableAxisIndexEnum.AxisIndexRow
                        End With
                        With HeirarchyQueryString
                            .TableAxisIndex = TableAxisIndexEnum.AxisIndexRow
                        End With
                        MyDimensions.Add(DimensionQueryString, True)
                        MyHeirarchies.Add(HeirarchyQueryString, True)
                    Next
                End If

            Case Else

        End Select

        Dim DefaultFilterDimensionQueryString As QueryString = Nothing
        Dim DefaultFilterHeirarchyQueryString As QueryString = Nothing

        Dim Level As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing

        ' Filter-axis entries are considered only when a where clause is set; an empty WhereClause
        ' goes straight to storing the axis-derived lists.
        If Me.WhereClause <> "" Then
            ' Any exception while walking the filter axis, including one raised when
            ' mvarSelectedCube is Nothing, is passed on to the caller, and the collections are
            ' not stored below.
            Try
                ' A cell set without a filter axis adds no filter entries.
                If Me.CellSet.FilterAxis IsNot Nothing Then
                    Dim Position As Position
                    ' Every member of every filter-axis position is checked, and a position can
                    ' hold one member for each sliced hierarchy.
                    For Each Position In Me.CellSet.FilterAxis.Positions
                        Dim CellSetMember As Member
                        For Each CellSetMember In Position.Members
                            Level = Nothing
                            ' The member's level is resolved through mvarSelectedCube by level
                            ' name, and a member whose level is not found there adds nothing.
                            Level = mvarSelectedCube.LevelFromUniqueName(CellSetMember.LevelName)
                            If Level IsNot Nothing Then
                                Dim LevelHeirarchyDefaultMember As String = ""
                                LevelHeirarchyDefaultMember = Level.Heirarchy.DefaultMember

                                'If fields not in whereclause are moved from pivottable axis to filter axis, check if default member
                                If LevelHeirarchyDefaultMember <> "" Then
                                    ' Only a member that differs from a non-empty default member
                                    ' adds entries. Example: with default member
                                    ' [Product].[Category].[All], a filter member
                                    ' [Product].[Category].[Bikes] adds [Product] and
                                    ' [Product].[Category], while [Product].[Category].[All]
                                    ' itself adds nothing. The comparison is the ordinal,
                                    ' case-sensitive String.Equals.
                                    If CellSetMember.UniqueName.Equals(LevelHeirarchyDefaultMember) = False Then
                                        ' Unlike the axis entries above, these QueryString objects
                                        ' get no TableAxisIndex, so they keep whatever value
                                        ' QueryString starts with.
                                        DefaultFilterDimensionQueryString = New QueryString(Level.Dimension.UniqueName, Level.Dimension.UniqueName)
                                        DefaultFilterHeirarchyQueryString = New QueryString(Level.Heirarchy.UniqueName, Level.Heirarchy.UniqueName)

                                        MyDimensions.Add(DefaultFilterDimensionQueryString, True)
                                        MyHeirarchies.Add(DefaultFilterHeirarchyQueryString, True)
                                    End If
                                End If
                            End If
                        Next
                    Next
                End If

            Catch ex As Exception
                Throw
            End Try
        End If

        ' The stored collections are the same instances the entries were added to, including any
        ' passed in by the caller.
        Me.DimensionsStrings = MyDimensions
        Me.HierarchiesStrings = MyHeirarchies
    End Sub

    ''' <summary>
    ''' Returns an MDX set expression covering the hierarchies on one axis, or an empty string when
    ''' that axis yields nothing. For each hierarchy it gathers the members belonging to it and asks
    ''' the member collection for its set text. It then combines the per-hierarchy sets: one set is
    ''' wrapped in braces, two are cross-joined, and more are cross-joined pairwise from the left.
    ''' MyIncludeMeasure False leaves measure members out. Tokens are separated by | characters.
    ''' </summary>
    Public Overridable Function GetDimensionMdxCommand(MyTableAxisIndex As TableAxisIndexEnum, MyIncludeMeasure As Boolean) As String
        ' Holds one set string per hierarchy, in hierarchy order, and its count decides how they
        ' are combined below.
        Dim MyColelctions As ArrayList = New ArrayList
        Dim MdxCommand As String = ""
        Dim i, j As Integer

        Select Case mvarDisplayMode
            Case DisplayModeEnum.DisplayModePivotTable, DisplayModeEnum.DisplayModeStandard
                Select Case MyTableAxisIndex
                    Case TableAxisIndexEnum.AxisIndexRow
                        ' Row axis in cube modes needs both the returned row axis and the row
                        ' hierarchy list; without either, nothing is added and the result is
                        ' empty.
                        If Me.mvarRowAxis IsNot Nothing AndAlso CPRowQueryHierarchies IsNot Nothing AndAlso CPRowQueryHierarchies.Count > 0 Then
                            Dim CPRowQueryHierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
                            For Each CPRowQueryHierarchy In CPRowQueryHierarchies
                                ' A fresh member collection is created for each hierarchy, so each
                                ' set string holds members of only that hierarchy.
                                Dim MyCellMembers As QueryAdomdCellMembers = New QueryAdomdCellMembers

                                If MyIncludeMeasure Then
                                    Dim Position As Position
                                    For Each Position In Me.mvarRowAxis.Positions
                                        Dim CellSetMember As Member
                                        For Each CellSetMember In Position.Members
                                            ' A member is kept when the cube reports its parent
                                            ' hierarchy unique name as equal to this hierarchy's
                                            ' UniqueName, compared ordinally and case-sensitively.
                                            ' Every position is scanned, so a member that appears
                                            ' in several positions is passed to Add once per
                                            ' position.
                                            If mvarSelectedCube.GetParentHeirarchyUniqueName(CellSetMember).Equals(CPRowQueryHierarchy.UniqueName) Then
                                                MyCellMembers.Add(CellSetMember)
                                            End If
                                        Next
                                    Next
                                Else
                                    ' With measures excluded, a measure hierarchy gathers no
                                    ' members and therefore contributes no set.
                                    If CPRowQueryHierarchy.IsMeasureHierarchy = False Then
                                        Dim Position As Position
                                        For Each Position In Me.mvarRowAxis.Positions
                                            Dim CellSetMember As Member
                                            For Each CellSetMember In Position.Members
                                                If mvarSelectedCube.GetParentHeirarchyUniqueName(CellSetMember).Equals(CPRowQueryHierarchy.UniqueName) Then
                                                    MyCellMembers.Add(CellSetMember)
                                                End If
                                            Next
                                        Next
                                    End If
                                End If

                                ' Hierarchies without matching members are skipped, and so is an
                                ' empty string from GetHeirarchyCommand, so MyColelctions.Count
                                ' can be lower than the number of hierarchies.
                                If MyCellMembers.Count > 0 Then
                                    MdxCommand = ""

                                    MdxCommand = MyCellMembers.GetHeirarchyCommand()
                                    If MdxCommand <> "" Then
                                        MyColelctions.Add(MdxCommand)
                                    End If
                                End If
                            Next
                        End If
                    Case TableAxisIndexEnum.AxisIndexColumn
                        ' The column axis gathers members the same way as the row case, against
                        ' mvarColumnAxis and CPColumnQueryHierarchies.
                        If Me.mvarColumnAxis IsNot Nothing AndAlso CPColumnQueryHierarchies IsNot Nothing AndAlso CPColumnQueryHierarchies.Count > 0 Then
                            Dim CPColumnQueryHierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
                            For Each CPColumnQueryHierarchy In CPColumnQueryHierarchies
                                Dim MyCellMembers As QueryAdomdCellMembers = New QueryAdomdCellMembers

                                If MyIncludeMeasure Then
                                    Dim Position As Position
                                    For Each Position In Me.mvarColumnAxis.Positions
                                        Dim CellSetMember As Member
                                        For Each CellSetMember In Position.Members
                                            If mvarSelectedCube.GetParentHeirarchyUniqueName(CellSetMember).Equals(CPColumnQueryHierarchy.UniqueName) Then
                                                MyCellMembers.Add(CellSetMember)
                                            End If
                                        Next
                                    Next
                                Else
                                    If CPColumnQueryHierarchy.IsMeasureHierarchy = False Then
                                        Dim Position As Position
                                        For Each Position In Me.mvarColumnAxis.Positions
                                            Dim CellSetMember As Member
                                            For Each CellSetMember In Position.Members
                                                If mvarSelectedCube.GetParentHeirarchyUniqueName(CellSetMember).Equals(CPColumnQueryHierarchy.UniqueName) Then
                                                    MyCellMembers.Add(CellSetMember)
                                                End If
                                            Next
                                        Next
                                    End If
                                End If

                                If MyCellMembers.Count > 0 Then
                                    MdxCommand = ""

                                    MdxCommand = MyCellMembers.GetHeirarchyCommand()
                                    If MdxCommand <> "" Then
                                        MyColelctions.Add(MdxCommand)
                                    End If
                                End If
                            Next
                        End If
                End Select
            Case DisplayModeEnum.DisplayModeTable
                Select Case MyTableAxisIndex
                    Case TableAxisIndexEnum.AxisIndexRow
                        ' MdxCommand is still empty here, so these guards return an empty string
                        ' without reaching OptimizeMdxCommand.
                        If mvarTableRowParser Is Nothing Then Return MdxCommand
                        If mvarTableRowParser.Hierarchies Is Nothing Then Return MdxCommand
                        If mvarTableRowParser.Hierarchies.Count <= 0 Then Return MdxCommand

                        Dim MyTableParserHierarchy As QueryTableParserHeirarchy
                        For Each MyTableParserHierarchy In mvarTableRowParser.Hierarchies
                            Dim MyCellMembers As QueryTableParserMembers = New QueryTableParserMembers

                            ' Table mode uses the parsed members directly instead of the cell set
                            ' axes.
                            If (Not MyTableParserHierarchy.ParserMembers Is Nothing AndAlso MyTableParserHierarchy.ParserMembers.Count > 0) Then
                                Dim MyTableParserMember As QueryTableParserMember
                                For Each MyTableParserMember In MyTableParserHierarchy.ParserMembers
                                    ' When measures are included, every member goes in with True
                                    ' passed to Add. Otherwise, members on the level named
                                    ' [Measures].[MeasuresLevel] are dropped, compared
                                    ' case-insensitively through ToUpper.
                                    If MyIncludeMeasure Then
                                        MyCellMembers.Add(MyTableParserMember, True)
                                    Else
                                        If MyTableParserMember.LevelName.ToUpper <> "[Measures].[MeasuresLevel]".ToUpper Then
                                            MyCellMembers.Add(MyTableParserMember)
                                        End If
                                    End If
                                Next
                            End If

                            MdxCommand = ""
                            ' GetHeirarchyCommand(False) is called even when no member was added,
                            ' and an empty result is then skipped, as in the cube modes.
                            MdxCommand = MyCellMembers.GetHeirarchyCommand(False)
                            If MdxCommand <> "" Then
                                MyColelctions.Add(MdxCommand)
                            End If
                        Next

                    Case TableAxisIndexEnum.AxisIndexColumn
                        ' The column axis in table mode repeats the row steps against
                        ' mvarTableColumnParser.
                        If mvarTableColumnParser Is Nothing Then Return MdxCommand
                        If mvarTableColumnParser.Hierarchies Is Nothing Then Return MdxCommand
                        If mvarTableColumnParser.Hierarchies.Count <= 0 Then Return MdxCommand

                        Dim MyTableParserHierarchy As QueryTableParserHeirarchy
                        For Each MyTableParserHierarchy In mvarTableColumnParser.Hierarchies
                            Dim MyCellMembers As QueryTableParserMembers = New QueryTableParserMembers

                            If (Not MyTableParserHierarchy.ParserMembers Is Nothing AndAlso MyTableParserHierarchy.ParserMembers.Count > 0) Then
                                Dim MyTableParserMember As QueryTableParserMember
                                For Each MyTableParserMember In MyTableParserHierarchy.ParserMembers
                                    If MyIncludeMeasure Then
                                        MyCellMembers.Add(MyTableParserMember, True)
                                    Else
                                        If MyTableParserMember.LevelName.ToUpper <> "[Measures].[MeasuresLevel]".ToUpper Then
                                            MyCellMembers.Add(MyTableParserMember)
                                        End If
                                    End If
                                Next
                            End If

                            MdxCommand = ""
                            MdxCommand = MyCellMembers.GetHeirarchyCommand(False)
                            If MdxCommand <> "" Then
                                MyColelctions.Add(MdxCommand)
                            End If
                        Next

                End Select
        End Select

        ' MdxCommand still holds the last per-hierarchy string at this point, so it is cleared
        ' before the combined expression is built.
        If MyColelctions.Count > 0 Then
            MdxCommand = ""

            Select Case MyColelctions.Count
                ' A single set becomes {|A}|, with braces around the one hierarchy set.
                Case 1
                    MdxCommand += "{|"
                    MdxCommand += CStr(MyColelctions(0))
                    MdxCommand += "}|"
                ' Two sets become CrossJoin|(|{|A}|,|{|B}|)|.
                Case 2
                    MdxCommand += "CrossJoin|"
                    MdxCommand += "(|"
                    MdxCommand += "{|"
                    MdxCommand += CStr(MyColelctions(0))
                    MdxCommand += "}|"
                    MdxCommand += ",|"
                    MdxCommand += "{|"
                    MdxCommand += CStr(MyColelctions(1))
                    MdxCommand += "}|"
                    MdxCommand += ")|"
                ' Three or more sets are nested from the left: the first two are cross-joined into
                ' MdxCommandPart1, and each later set wraps the expression in one more CrossJoin.
                ' Example with four sets A, B, C and D: two CrossJoin|(| prefixes, then Part1,
                ' then ,|{|C}|)| and ,|{|D}|)|. Read without the separators, that is
                ' CrossJoin(CrossJoin(CrossJoin({A},{B}),{C}),{D}).
                Case Is > 2
                    Dim MdxCommandPart1 As String = ""
                    Dim MdxCommandPart2 As String = ""
                    Dim ReplaceString As String = "Replace_String"

                    MdxCommandPart1 += "CrossJoin|"
                    MdxCommandPart1 += "(|"
                    MdxCommandPart1 += "{|"
                    MdxCommandPart1 += CStr(MyColelctions(0))
                    MdxCommandPart1 += "}|"
                    MdxCommandPart1 += ",|"
                    MdxCommandPart1 += "{|"
                    MdxCommandPart1 += CStr(MyColelctions(1))
                    MdxCommandPart1 += "}|"
                    MdxCommandPart1 += ")|"

                    ' j is at least 0 whenever this arm runs, because Count is above 2.
                    j = MyColelctions.Count - 3
                    If j >= 0 Then
                        ' One opening CrossJoin|(| is written per set after the second, each
                        ' matched by the closing )| written for that set in the next loop.
                        For i = 2 To (MyColelctions.Count - 1)
                            MdxCommand += "CrossJoin|"
                            MdxCommand += "(|"
                        Next
                        MdxCommand += MdxCommandPart1
                        For i = 2 To (MyColelctions.Count - 1)
                            MdxCommand += ",|"
                            MdxCommand += "{|"
                            MdxCommand += CStr(MyColelctions(i))
                            MdxCommand += "}|"
                            MdxCommand += ")|"
                        Next
                    End If
            End Select

            ' The pipe-separated text is passed through CommonRoutines.OptimizeMdxCommand, and
            ' that result is what callers receive.
            MdxCommand = CommonRoutines.OptimizeMdxCommand(MdxCommand)
            Return MdxCommand
        Else
            ' With no per-hierarchy sets, an empty string is returned without calling
            ' OptimizeMdxCommand.
            Return ""
        End If
    End Function

#End Region


End Class
