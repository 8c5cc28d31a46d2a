' Builds MDX set expressions and member lists for the query result's row and column axes, and
' rebuilds the query's WITH clause. Axis data comes from two sources: the table parsers
' (mvarTableRowParser, mvarTableColumnParser) and the ADOMD axes (mvarRowAxis, mvarColumnAxis)
' together with their hierarchy collections CPRowQueryHierarchies and CPColumnQueryHierarchies.
' The member-list methods choose a source by display mode, and the MDX overloads choose one by
' argument type. Members are matched to hierarchies by unique name, using
' mvarSelectedCube.GetParentHeirarchyUniqueName for ADOMD members. MDX text is built from tokens
' that each end in "|" and is then passed to CommonRoutines.OptimizeMdxCommand. GetWithMdx relies
' on ExtractWithMembers to refill QueryWithMembers before it reads them.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Strings
Imports System.Windows.Forms


Partial Public Class QueryResult
    Inherits BaseObject
    Implements IDisposable, IQueryMeasures

#Region " Private Class Members "


#End Region

#Region " Public Interface "

#Region " Public Properties "


#End Region

#Region " Public Methods "

#End Region

#Region " Protected Methods "

    ''' <summary>
    ''' Returns a CrossJoin over every hierarchy on the cell member's axis, in axis order. The
    ''' cell's own hierarchy is replaced by MyIncludeMdxCommand, and every other hierarchy
    ''' contributes all of its parsed members. If the parser for that axis is missing or has no
    ''' hierarchies, MyIncludeMdxCommand is returned exactly as passed, without optimization. If the
    ''' axis index is neither row nor column, the result is an empty string.
    ''' </summary>
    Public Overridable Function GetDimensionMdxCommand(ByRef MyTableCellMember As QueryTableParserMember, ByVal MyIncludeMdxCommand As String) As String
        ' Holds one QueryTableParserMembers per axis hierarchy, so list position matches hierarchy
        ' position in the CrossJoin built below.
        Dim mvarParserMembersList As New ArrayList

        Select Case MyTableCellMember.TableAxisIndex

            Case TableAxisIndexEnum.AxisIndexRow

                If mvarTableRowParser Is Nothing Then Return MyIncludeMdxCommand
                If mvarTableRowParser.Hierarchies Is Nothing Then Return MyIncludeMdxCommand
                If mvarTableRowParser.Hierarchies.Count <= 0 Then Return MyIncludeMdxCommand

                Dim ParserHeirarchy As QueryTableParserHeirarchy
                For Each ParserHeirarchy In mvarTableRowParser.Hierarchies
                    Dim mvarParserMembers As New QueryTableParserMembers
                    ' The cell's own hierarchy is left as an empty collection, so its slot later
                    ' receives MyIncludeMdxCommand instead of its members.
                    If Not ParserHeirarchy.HiearchyUniqueName.Equals(MyTableCellMember.HierarchyUniqueName) Then
                        If Not (ParserHeirarchy.ParserMembers Is Nothing) AndAlso (ParserHeirarchy.ParserMembers.Count > 0) Then
                            Dim ParserMember As QueryTableParserMember
                            For Each ParserMember In ParserHeirarchy.ParserMembers
                                mvarParserMembers.Add(ParserMember, True)
                            Next
                        End If
                    End If
                    ' The collection is added even when it is empty, which keeps every hierarchy's
                    ' slot in place.
                    mvarParserMembersList.Add(mvarParserMembers)
                Next
            ' Same as the row case, but reads the column parser.
            Case TableAxisIndexEnum.AxisIndexColumn

                If mvarTableColumnParser Is Nothing Then Return MyIncludeMdxCommand
                If mvarTableColumnParser.Hierarchies Is Nothing Then Return MyIncludeMdxCommand
                If mvarTableColumnParser.Hierarchies.Count <= 0 Then Return MyIncludeMdxCommand

                Dim ParserHeirarchy As QueryTableParserHeirarchy
                For Each ParserHeirarchy In mvarTableColumnParser.Hierarchies
                    Dim mvarParserMembers As New QueryTableParserMembers
                    If Not ParserHeirarchy.HiearchyUniqueName.Equals(MyTableCellMember.HierarchyUniqueName) Then
                        If Not (ParserHeirarchy.ParserMembers Is Nothing) AndAlso (ParserHeirarchy.ParserMembers.Count > 0) Then
                            Dim ParserMember As QueryTableParserMember
                            For Each ParserMember In ParserHeirarchy.ParserMembers
                                mvarParserMembers.Add(ParserMember, True)
                            Next
                        End If
                    End If
                    mvarParserMembersList.Add(mvarParserMembers)
                Next
        End Select

        If mvarParserMembersList.Count > 0 Then
            Dim MyMdxCommand As String = ""

            ' The expression's shape depends on the hierarchy count: one gives a plain set, two
            ' give a single CrossJoin, and more give left-nested CrossJoins.
            Select Case (mvarParserMembersList.Count)
                '*******************************************************************************
                Case 1

                    MyMdxCommand &= "{|"
                    ' An empty slot gets MyIncludeMdxCommand. This covers the cell's own hierarchy
                    ' and also any other hierarchy that had no parsed members.
                    If DirectCast(mvarParserMembersList(0), QueryTableParserMembers).Count = 0 Then
                        MyMdxCommand &= MyIncludeMdxCommand
                    Else
                        MyMdxCommand &= DirectCast(mvarParserMembersList(0), QueryTableParserMembers).GetHeirarchyCommand(False)
                    End If
                    MyMdxCommand &= "}|"
                    '*******************************************************************************
                Case 2
                    ' For hierarchies A and B this yields "CrossJoin|(|{|A}|,|{|B}|)|".
                    MyMdxCommand &= "CrossJoin|"
                    MyMdxCommand &= "(|"
                    MyMdxCommand &= "{|"
                    If DirectCast(mvarParserMembersList(0), QueryTableParserMembers).Count = 0 Then
                        MyMdxCommand &= MyIncludeMdxCommand
                    Else
                        MyMdxCommand &= DirectCast(mvarParserMembersList(0), QueryTableParserMembers).GetHeirarchyCommand(False)
                    End If
                    MyMdxCommand &= "}|"
                    MyMdxCommand &= ",|"
                    MyMdxCommand &= "{|"
                    If DirectCast(mvarParserMembersList(1), QueryTableParserMembers).Count = 0 Then
                        MyMdxCommand &= MyIncludeMdxCommand
                    Else
                        MyMdxCommand &= DirectCast(mvarParserMembersList(1), QueryTableParserMembers).GetHeirarchyCommand(False)
                    End If
                    MyMdxCommand &= "}|"
                    MyMdxCommand &= ")|"
                    '*******************************************************************************
                Case Is > 2
                    ' The innermost CrossJoin of the first two sets is built separately, so it can
                    ' be placed after all the outer CrossJoin openings.
                    Dim MySubMdxCommand As String = ""
                    Dim MyCloseBranckets As String = ""

                    Dim MyReplaceString As String = "Replace_String"
                    MySubMdxCommand &= "CrossJoin|"
                    MySubMdxCommand &= "(|"
                    MySubMdxCommand &= "{|"
                    If DirectCast(mvarParserMembersList(0), QueryTableParserMembers).Count = 0 Then
                        MySubMdxCommand &= MyIncludeMdxCommand
                    Else
                        MySubMdxCommand &= DirectCast(mvarParserMembersList(0), QueryTableParserMembers).GetHeirarchyCommand(False)
                    End If
                    MySubMdxCommand &= "}|"
                    MySubMdxCommand &= ",|"
                    MySubMdxCommand &= "{|"
                    If DirectCast(mvarParserMembersList(1), QueryTableParserMembers).Count = 0 Then
                        MySubMdxCommand &= MyIncludeMdxCommand
                    Else
                        MySubMdxCommand &= DirectCast(mvarParserMembersList(1), QueryTableParserMembers).GetHeirarchyCommand(False)
                    End If
                    MySubMdxCommand &= "}|"
                    MySubMdxCommand &= ")|"

                    Dim MyIndex As Integer
                    ' Because this branch only runs when the count is above 2, MyIndex is at least
                    ' 0 here, and the block below always runs.
                    MyIndex = mvarParserMembersList.Count - 3
                    If MyIndex >= 0 Then

                        ' Writes one "CrossJoin(" opening for each hierarchy from the third on.
                        ' With four hierarchies A to D this writes two openings. The whole
                        ' expression then becomes
                        ' CrossJoin(CrossJoin(CrossJoin({A},{B}),{C}),{D}).
                        For ListIndex As Integer = 2 To mvarParserMembersList.Count - 1
                            MyMdxCommand &= "CrossJoin|"
                            MyMdxCommand &= "(|"
                        Next
                        MyMdxCommand &= MySubMdxCommand

                        ' Each later hierarchy appends ",{set})", which closes one of the openings
                        ' written above in inner-to-outer order.
                        For ListIndex As Integer = 2 To mvarParserMembersList.Count - 1
                            MyMdxCommand &= ",|"
                            MyMdxCommand &= "{|"
                            If DirectCast(mvarParserMembersList(ListIndex), QueryTableParserMembers).Count = 0 Then
                                MyMdxCommand &= MyIncludeMdxCommand
                            Else
                                MyMdxCommand &= DirectCast(mvarParserMembersList(ListIndex), QueryTableParserMembers).GetHeirarchyCommand(False)
                            End If
                            MyMdxCommand &= "}|"
                            MyMdxCommand &= ")|"
                        Next
                    End If
                    '*******************************************************************************
            End Select
            ' The assembled "|"-separated text is returned only after
            ' CommonRoutines.OptimizeMdxCommand has processed it.
            Return CommonRoutines.OptimizeMdxCommand(MyMdxCommand)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Does the same as the parser overload, but for an ADOMD member. The axis comes from
    ''' GetTableAxisIndex, and the member sets are collected from the positions of the live result
    ''' axis. If the axis is undefined, or the axis or its hierarchy collection is missing or empty,
    ''' the list stays empty and an empty string is returned rather than MyIncludeMdxCommand.
    ''' </summary>
    Public Overridable Function GetDimensionMdxCommand(ByRef MyTableCellMember As Microsoft.AnalysisServices.AdomdClient.Member, ByVal MyIncludeMdxCommand As String) As String
        Dim CellQueryMember As Microsoft.AnalysisServices.AdomdClient.Member

        Dim mvarMembersList As New ArrayList
        Select Case GetTableAxisIndex(MyTableCellMember)

            Case TableAxisIndexEnum.AxisIndexRow

                ' Both the axis object and a non-empty hierarchy collection are needed, because
                ' members are gathered from the axis positions but grouped by the collection's
                ' hierarchies.
                If Not (mvarRowAxis Is Nothing) AndAlso (Not (CPRowQueryHierarchies Is Nothing) AndAlso (CPRowQueryHierarchies.Count > 0)) Then

                    Dim Heirarchy As Heirarchy
                    For Each Heirarchy In CPRowQueryHierarchies
                        '** find all MembersList that are not in the same heirarchy of MyTableCellMember 
                        Dim mvarMembers As New QueryAdomdCellMembers
                        ' The cell member's parent hierarchy is recomputed on each pass. Its
                        ' hierarchy keeps an empty collection, so it is replaced by
                        ' MyIncludeMdxCommand later.
                        If Not Heirarchy.UniqueName.Equals(mvarSelectedCube.GetParentHeirarchyUniqueName(MyTableCellMember)) Then
                            Dim mvarPosition As Microsoft.AnalysisServices.AdomdClient.Position
                            ' Every position is scanned, and each member whose parent hierarchy
                            ' matches is passed to Add. A member that appears in several positions
                            ' is therefore passed once per occurrence.
                            For Each mvarPosition In mvarRowAxis.Positions
                                For Each CellQueryMember In mvarPosition.Members
                                    If mvarSelectedCube.GetParentHeirarchyUniqueName(CellQueryMember).Equals(Heirarchy.UniqueName) Then
                                        mvarMembers.Add(CellQueryMember)
                                    End If
                                Next
                            Next
                        End If
                        ' The collection is added even when empty, so list index matches the order
                        ' of CPRowQueryHierarchies.
                        mvarMembersList.Add(mvarMembers)
                    Next
                End If
                '************************************************************************
            Case TableAxisIndexEnum.AxisIndexColumn
                If Not (mvarColumnAxis Is Nothing) AndAlso (Not (CPColumnQueryHierarchies Is Nothing) AndAlso (CPColumnQueryHierarchies.Count > 0)) Then
                    '** this is the "Column" cases
                    Dim Heirarchy As Heirarchy
                    For Each Heirarchy In CPColumnQueryHierarchies
                        '** find all MembersList that are not in the same heirarchy of MyTableCellMember 
                        Dim mvarMembers As New QueryAdomdCellMembers
                        ' Same exclusion rule as the row case, applied to the column hierarchies.
                        If Not Heirarchy.UniqueName.Equals(mvarSelectedCube.GetParentHeirarchyUniqueName(MyTableCellMember)) Then
                            Dim mvarPosition As Microsoft.AnalysisServices.AdomdClient.Position
                            For Each mvarPosition In mvarColumnAxis.Positions
                                For Each CellQueryMember In mvarPosition.Members
                                    If mvarSelectedCube.GetParentHeirarchyUniqueName(CellQueryMember).Equals(Heirarchy.UniqueName) Then
                                        mvarMembers.Add(CellQueryMember)
                                    End If
                                Next
                            Next
                        End If
                        mvarMembersList.Add(mvarMembers)
                    Next
                End If
                '************************************************************************

        End Select
        ' From here on, the expression is built exactly as in the parser overload, except that
        ' QueryAdomdCellMembers.GetHeirarchyCommand takes no argument.
        If mvarMembersList.Count > 0 Then
            Dim MyMdxCommand As String = ""

            Select Case (mvarMembersList.Count)
                '*******************************************************************************
                Case 1

                    MyMdxCommand &= "{|"
                    If DirectCast(mvarMembersList(0), QueryAdomdCellMembers).Count = 0 Then
                        MyMdxCommand &= MyIncludeMdxCommand
                    Else
                        MyMdxCommand &= DirectCast(mvarMembersList(0), QueryAdomdCellMembers).GetHeirarchyCommand
                    End If
                    MyMdxCommand &= "}|"
                    '*******************************************************************************
                Case 2
                    MyMdxCommand &= "CrossJoin|"
                    MyMdxCommand &= "(|"
                    MyMdxCommand &= "{|"
                    If DirectCast(mvarMembersList(0), QueryAdomdCellMembers).Count = 0 Then
                        MyMdxCommand &= MyIncludeMdxCommand
                    Else
                        MyMdxCommand &= DirectCast(mvarMembersList(0), QueryAdomdCellMembers).GetHeirarchyCommand
                    End If
                    MyMdxCommand &= "}|"
                    MyMdxCommand &= ",|"
                    MyMdxCommand &= "{|"
                    If DirectCast(mvarMembersList(1), QueryAdomdCellMembers).Count = 0 Then
                        MyMdxCommand &= MyIncludeMdxCommand
                    Else
                        MyMdxCommand &= DirectCast(mvarMembersList(1), QueryAdomdCellMembers).GetHeirarchyCommand
                    End If
                    MyMdxCommand &= "}|"
                    MyMdxCommand &= ")|"
                    '*******************************************************************************
                Case Is > 2
                    Dim MySubMdxCommand As String = ""
                    Dim MyCloseBranckets As String = ""

                    Dim MyReplaceString As String = "Replace_String"
                    MySubMdxCommand &= "CrossJoin|"
                    MySubMdxCommand &= "(|"
                    MySubMdxCommand &= "{|"
                    If DirectCast(mvarMembersList(0), QueryAdomdCellMembers).Count = 0 Then
                        MySubMdxCommand &= MyIncludeMdxCommand
                    Else
                        MySubMdxCommand &= DirectCast(mvarMembersList(0), QueryAdomdCellMembers).GetHeirarchyCommand
                    End If
                    MySubMdxCommand &= "}|"
                    MySubMdxCommand &= ",|"
                    MySubMdxCommand &= "{|"
                    If DirectCast(mvarMembersList(1), QueryAdomdCellMembers).Count = 0 Then
                        MySubMdxCommand &= MyIncludeMdxCommand
                    Else
                        MySubMdxCommand &= DirectCast(mvarMembersList(1), QueryAdomdCellMembers).GetHeirarchyCommand
                    End If
                    MySubMdxCommand &= "}|"
                    MySubMdxCommand &= ")|"

                    Dim MyIndex As Integer
                    MyIndex = mvarMembersList.Count - 3
                    If MyIndex >= 0 Then

                        For ListIndex As Integer = 2 To mvarMembersList.Count - 1
                            MyMdxCommand &= "CrossJoin|"
                            MyMdxCommand &= "(|"
                        Next
                        MyMdxCommand &= MySubMdxCommand

                        For ListIndex As Integer = 2 To mvarMembersList.Count - 1
                            MyMdxCommand &= ",|"
                            MyMdxCommand &= "{|"
                            If DirectCast(mvarMembersList(ListIndex), QueryAdomdCellMembers).Count = 0 Then
                                MyMdxCommand &= MyIncludeMdxCommand
                            Else
                                MyMdxCommand &= DirectCast(mvarMembersList(ListIndex), QueryAdomdCellMembers).GetHeirarchyCommand
                            End If
                            MyMdxCommand &= "}|"
                            MyMdxCommand &= ")|"
                        Next
                    End If
                    '*******************************************************************************
            End Select
            Return CommonRoutines.OptimizeMdxCommand(MyMdxCommand)
        Else
            Return ""
        End If
    End Function



    ''' <summary>
    ''' Maps a grid cell in the column header area to its parsed member. Rows are counted across the
    ''' column hierarchies, and MyColumn indexes into the matched hierarchy's ParserMembers. Any
    ''' exception shows an error box and returns Nothing.
    ''' </summary>
    Public Function GetColumnParserMember(ByVal MyRow As Integer, ByVal MyColumn As Integer) As QueryTableParserMember
        Try
            If mvarTableColumnParser Is Nothing Then Return Nothing
            If mvarTableColumnParser.Hierarchies Is Nothing Then Return Nothing
            If mvarTableColumnParser.Hierarchies.Count <= 0 Then Return Nothing

            ' myCounter is the header row where the current hierarchy starts. Each hierarchy
            ' occupies one row plus one row per table level.
            Dim myCounter As Integer
            myCounter = 0

            Dim ParserHeirarchy As QueryTableParserHeirarchy
            For Each ParserHeirarchy In mvarTableColumnParser.Hierarchies

                ' This checks the hierarchy's first row before any of its level rows are counted.
                If myCounter = MyRow Then
                    ' for the first Time the row Header is here, no Column separation here '
                    '------------------------------------------------------------------------------

                    If ParserHeirarchy.ParserMembers.Count <= 0 Then Return Nothing
                    If Not (ParserHeirarchy.ParserMembers(MyColumn) Is Nothing) Then
                        Return ParserHeirarchy.ParserMembers(MyColumn)
                    Else
                        Return Nothing
                    End If
                End If

                ' For a hierarchy with two levels that starts at row 0, rows 0, 1 and 2 all
                ' resolve to that hierarchy's member at MyColumn.
                If ParserHeirarchy.TableLevels.Count > 0 Then
                    For LevelIndex As Integer = 1 To ParserHeirarchy.TableLevels.Count
                        myCounter += 1
                        If myCounter = MyRow Then
                            If ParserHeirarchy.ParserMembers.Count <= 0 Then Return Nothing
                            If Not (ParserHeirarchy.ParserMembers(MyColumn) Is Nothing) Then
                                Return ParserHeirarchy.ParserMembers(MyColumn)
                            Else
                                Return Nothing
                            End If
                        End If
                    Next
                End If
                ' This step moves past the hierarchy's last row, so in the example above the next
                ' hierarchy starts at row 3.
                myCounter += 1
            Next
            ' A row beyond all hierarchies gives Nothing.
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("QueryResult - GetRowParserMembers 4360", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Maps a grid cell in the row header area to its parsed member. Columns are counted across the
    ''' row hierarchies, and MyRow indexes into the matched hierarchy's ParserMembers. Unlike the
    ''' column version, an exception returns Nothing without showing a message.
    ''' </summary>
    Public Function GetRowParserMember(ByVal MyRow As Integer, ByVal MyColumn As Integer) As QueryTableParserMember
        Try
            If mvarTableRowParser Is Nothing Then Return Nothing
            If mvarTableRowParser.Hierarchies Is Nothing Then Return Nothing
            If mvarTableRowParser.Hierarchies.Count <= 0 Then Return Nothing

            Dim myCounter As Integer
            myCounter = 0

            Dim ParserHeirarchy As QueryTableParserHeirarchy
            For Each ParserHeirarchy In mvarTableRowParser.Hierarchies

                ' Each row hierarchy occupies one header column per table level, and a hierarchy
                ' with no levels occupies none. With two levels in the first hierarchy, columns 0
                ' and 1 map to it and the next hierarchy starts at column 2.
                If ParserHeirarchy.TableLevels.Count > 0 Then
                    For LevelIndex As Integer = 1 To ParserHeirarchy.TableLevels.Count
                        ' for the first Time the column Header is here, no row separation here
                        If myCounter = MyColumn Then
                            If ParserHeirarchy.ParserMembers.Count <= 0 Then Return Nothing
                            If Not (ParserHeirarchy.ParserMembers(MyRow) Is Nothing) Then
                                Return ParserHeirarchy.ParserMembers(MyRow)
                            Else
                                Return Nothing
                            End If
                        End If
                        myCounter += 1
                    Next
                End If
            Next

            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns the unique names of the members shown for one row hierarchy. Browser modes read them
    ''' from the ADOMD row axis, and QueryTable mode reads them from the row parser. Any other mode,
    ''' an unknown hierarchy, or missing data gives an empty CPStrings rather than Nothing.
    ''' </summary>
    Public Function GetRowDimensionMembers(ByRef MyHierarchyUniqueName As String) As CPStrings
        Dim ResultMembersList As New CPStrings
        Select Case mvarDisplayMode

            Case DisplayModeEnum.CubeBrowser, DisplayModeEnum.GridBrowser
                '** in these ChartTypes we do not supply the Table Parsing, 
                '** however the QueryAxises contains the most relevant data

                If Not (mvarRowAxis Is Nothing) AndAlso (Not (CPRowQueryHierarchies Is Nothing) AndAlso (CPRowQueryHierarchies.Count > 0)) Then

                    Dim Heirarchy As Heirarchy
                    For Each Heirarchy In CPRowQueryHierarchies
                        ' Only the first hierarchy with a matching name is used; the method
                        ' returns right after scanning its positions.
                        If Heirarchy.UniqueName.Equals(MyHierarchyUniqueName) Then
                            Dim mvarPosition As Microsoft.AnalysisServices.AdomdClient.Position
                            For Each mvarPosition In mvarRowAxis.Positions
                                Dim MDXMember As Microsoft.AnalysisServices.AdomdClient.Member
                                For Each MDXMember In mvarPosition.Members
                                    ' A member is kept only if it belongs to the requested
                                    ' hierarchy, because a position can hold members from several
                                    ' hierarchies.
                                    If mvarSelectedCube.GetParentHeirarchyUniqueName(MDXMember).Equals(Heirarchy.UniqueName) Then
                                        ResultMembersList.Add(MDXMember.UniqueName)
                                    End If
                                Next
                            Next
                            ' The list is returned even if no position held a member of this
                            ' hierarchy.
                            Return ResultMembersList
                        End If
                    Next
                End If
                '************************************************************************
            Case DisplayModeEnum.QueryTable
                ' In QueryTable mode, a missing parser or empty hierarchy list gives the empty
                ' list built above.
                If mvarTableRowParser Is Nothing Then Return ResultMembersList
                If mvarTableRowParser.Hierarchies Is Nothing Then Return ResultMembersList
                If mvarTableRowParser.Hierarchies.Count <= 0 Then Return ResultMembersList
                Dim ParserHeirarchy As QueryTableParserHeirarchy
                For Each ParserHeirarchy In mvarTableRowParser.Hierarchies

                    ' A matching hierarchy with no parsed members does not return. The loop goes
                    ' on, so a later hierarchy with the same name can still supply members.
                    If ParserHeirarchy.HiearchyUniqueName.Equals(MyHierarchyUniqueName) Then
                        If Not (ParserHeirarchy.ParserMembers Is Nothing) AndAlso (ParserHeirarchy.ParserMembers.Count > 0) Then
                            Dim ParserMember As QueryTableParserMember
                            For Each ParserMember In ParserHeirarchy.ParserMembers
                                ResultMembersList.Add(ParserMember.UniqueName)
                            Next
                            Return ResultMembersList
                        End If
                    End If
                Next

        End Select

        ' Reached when nothing matched or the display mode has no branch; the list is then empty.
        Return ResultMembersList

    End Function


    ''' <summary>
    ''' This is the column counterpart of GetRowDimensionMembers. It reads mvarColumnAxis in browser
    ''' modes and the column parser in QueryTable mode, and follows the same empty-list rules.
    ''' </summary>
    Public Function GetColumnDimensionMembers(ByRef MyHierarchyUniqueName As String) As CPStrings
        Dim ResultMembersList As New CPStrings
        Select Case mvarDisplayMode

            Case DisplayModeEnum.CubeBrowser, DisplayModeEnum.GridBrowser
                '** in these ChartTypes we do not supply the Table Parsing, 
                '** however the QueryAxises contains the most relevant data

                If Not (mvarColumnAxis Is Nothing) AndAlso (Not (CPColumnQueryHierarchies Is Nothing) AndAlso (CPColumnQueryHierarchies.Count > 0)) Then

                    Dim Heirarchy As Heirarchy
                    For Each Heirarchy In CPColumnQueryHierarchies
                        If Heirarchy.UniqueName.Equals(MyHierarchyUniqueName) Then
                            Dim mvarPosition As Microsoft.AnalysisServices.AdomdClient.Position
                            For Each mvarPosition In mvarColumnAxis.Positions
                                Dim MDXMember As Microsoft.AnalysisServices.AdomdClient.Member
                                For Each MDXMember In mvarPosition.Members
                                    If mvarSelectedCube.GetParentHeirarchyUniqueName(MDXMember).Equals(Heirarchy.UniqueName) Then
                                        ResultMembersList.Add(MDXMember.UniqueName)
                                    End If
                                Next
                            Next
                            Return ResultMembersList
                        End If
                    Next
                End If
                '************************************************************************
            Case DisplayModeEnum.QueryTable
                If mvarTableColumnParser Is Nothing Then Return ResultMembersList
                If mvarTableColumnParser.Hierarchies Is Nothing Then Return ResultMembersList
                If mvarTableColumnParser.Hierarchies.Count <= 0 Then Return ResultMembersList
                Dim ParserHeirarchy As QueryTableParserHeirarchy
                For Each ParserHeirarchy In mvarTableColumnParser.Hierarchies

                    If ParserHeirarchy.HiearchyUniqueName.Equals(MyHierarchyUniqueName) Then
                        If Not (ParserHeirarchy.ParserMembers Is Nothing) AndAlso (ParserHeirarchy.ParserMembers.Count > 0) Then
                            Dim ParserMember As QueryTableParserMember
                            For Each ParserMember In ParserHeirarchy.ParserMembers
                                ResultMembersList.Add(ParserMember.UniqueName)
                            Next
                            Return ResultMembersList
                        End If
                    End If
                Next

        End Select

        Return ResultMembersList

    End Function


    ''' <summary>
    ''' Finds the axis that the member's parent hierarchy sits on by looking its unique name up in
    ''' the column collection first, then in the row collection. A hit on the column collection
    ''' wins. If neither lookup returns an item, the result is AxisIndexUndefined.
    ''' </summary>
    Public Function GetTableAxisIndex(ByRef MyMember As Microsoft.AnalysisServices.AdomdClient.Member) As TableAxisIndexEnum
        Dim mvarAxisIndex As TableAxisIndexEnum

        mvarAxisIndex = TableAxisIndexEnum.AxisIndexUndefined

        ' This check always passes here, because the value was just set to Undefined. The column
        ' lookup therefore always runs first.
        If mvarAxisIndex = TableAxisIndexEnum.AxisIndexUndefined Then
            ' A missing or empty column collection returns Undefined at once, so the row
            ' collection is not consulted in that case.
            If CPColumnQueryHierarchies Is Nothing Then Return mvarAxisIndex
            If CPColumnQueryHierarchies.Count <= 0 Then Return mvarAxisIndex
            ' A non-Nothing result from Item, keyed by the parent hierarchy's unique name, counts
            ' as membership on the column axis.
            If Not (CPColumnQueryHierarchies.Item(mvarSelectedCube.GetParentHeirarchyUniqueName(MyMember)) Is Nothing) Then
                mvarAxisIndex = TableAxisIndexEnum.AxisIndexColumn
            End If
        End If

        ' The row axis is checked only if the column lookup found nothing.
        If mvarAxisIndex = TableAxisIndexEnum.AxisIndexUndefined Then
            If CPRowQueryHierarchies Is Nothing Then Return mvarAxisIndex
            If CPRowQueryHierarchies.Count <= 0 Then Return mvarAxisIndex
            If Not (CPRowQueryHierarchies.Item(mvarSelectedCube.GetParentHeirarchyUniqueName(MyMember)) Is Nothing) Then
                mvarAxisIndex = TableAxisIndexEnum.AxisIndexRow
            End If
        End If

        Return mvarAxisIndex
    End Function


    ''' <summary>
    ''' Rebuilds QueryWithMembers from a WITH clause text, and always clears existing entries first.
    ''' A null or empty input therefore leaves the collection empty, not holding the previous
    ''' query's members.
    ''' </summary>
    Public Sub ExtractWithMembers(ByVal MyWithMdx As String)
        If Me.QueryWithMembers.Count > 0 Then
            Me.QueryWithMembers.Clear()
        End If
        If String.IsNullOrEmpty(MyWithMdx) Then
            '** then we have nothing to do or we're out of here
        Else
            ' The parsing itself is done by CommonRoutines.ExtractWithMembers, which uses the
            ' selected cube and fills QueryWithMembers directly.
            CommonRoutines.ExtractWithMembers(mvarSelectedCube, QueryWithMembers, MyWithMdx)
        End If
    End Sub

    ''' <summary>
    ''' Returns a normalized WITH clause: the "WITH" keyword followed by the expression of each
    ''' extracted member, each token ending in "|". If the input is empty or yields no members, the
    ''' input is returned unchanged. If an exception is thrown, the stored WithClause is returned
    ''' instead.
    ''' </summary>
    Public Function GetWithMdx(ByVal MyWithMdx As String) As String
        Try
            Dim MyStrings As New CPStrings
            Dim MyQueryWithMdx As String = ""
            ' In VB, comparing with "" is also true for Nothing, so both null and empty input skip
            ' straight to the return and come back unchanged.
            If MyWithMdx = "" Then Exit Try

            ' This call also updates QueryWithMembers as a side effect, so the class state
            ' reflects this clause after the call.
            ExtractWithMembers(MyWithMdx)
            If Me.QueryWithMembers.Count <= 0 Then
                Exit Try
            Else
                ' The input is reused as the output buffer from here on, so the original text is
                ' no longer available past this point.
                MyWithMdx = ""
                If Me.QueryWithMembers.Count > 0 Then
                    Dim MyCubeMember As QueryWithMember
                    For Each MyCubeMember In Me.QueryWithMembers
                        ' Each member adds a leading space, its Expression and "|". Two members E1
                        ' and E2 give " E1| E2|".
                        MyWithMdx &= " " & MyCubeMember.Expression & "|"
                    Next
                End If

                If MyWithMdx <> "" Then
                    ' With E1 and E2 this produces "WITH| E1| E2||", a trailing "|" after the last
                    ' member's own.
                    MyWithMdx = "WITH" & "|" & MyWithMdx & "|"
                End If
            End If

        Catch ex As Exception
            ' On any error, the result falls back to WithClause, whatever was built or passed in
            ' before the error.
            MyWithMdx = Me.WithClause
        End Try

        Return MyWithMdx
    End Function


#End Region

#End Region

End Class
