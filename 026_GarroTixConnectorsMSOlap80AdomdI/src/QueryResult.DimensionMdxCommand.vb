' Builds pipe-delimited MDX set expressions for one axis of a query result, and gathers the
' members of a chosen hierarchy from that result. GetDimensionMdxCommand and
' GetDimensionMdxCommandFast turn each hierarchy on the row or column axis into a braced set. They
' nest those sets into a left-deep CrossJoin chain together with a caller-supplied command, then
' pass the token string to OptimizeMdxCommand. Depending on display mode, members come either from
' the ADOMD row and column axes, matched to hierarchies through the selected cube, or from the row
' and column table parsers. The two ExtractDimensionMembers overloads and GetDimensionMembers read
' the same shared state (axes, parsers, selected cube) to gather one hierarchy's members, and the
' extract methods search rows before columns.
Imports Microsoft.AnalysisServices.AdomdClient


Partial Public Class QueryResult
    Inherits BaseObject
    Implements IDisposable
    Implements IQueryMeasures


#Region " Public MyVariables"


#End Region


#Region " GetSqlCommand"

    ''' <summary>
    ''' Returns the MDX set for the hierarchies of one axis, cross-joined with MyIncludeMdxCommand,
    ''' which always becomes the last operand. Per-hierarchy command strings are gathered into
    ''' MyArray in axis-hierarchy order and then wrapped by the count-based assembly below. For
    ''' example, two hierarchies with commands A and B give
    ''' CrossJoin|(|CrossJoin|(|{|A|}|,|{|B|}|)|,|{|Include|}|)| before optimization.
    ''' </summary>
    Public Overridable Function GetDimensionMdxCommand(ByVal MyTableAxisIndex As TableAxisIndexEnum, ByVal MyIncludeMdxCommand As String) As String

        Dim MyCellValue As String = ""
        Dim MyArray As New ArrayList
        Dim MyResultSet1 As String = ""

        ' Display modes other than the three handled here collect nothing, so the result is just
        ' the include command in braces.
        Select Case mvarDisplayMode

            Case DisplayModeEnum.SimpleData, DisplayModeEnum.OptimizedSimpleData

                Dim MyRowQueryAxis As Microsoft.AnalysisServices.AdomdClient.Axis
                Dim MyColumnQueryAxis As Microsoft.AnalysisServices.AdomdClient.Axis

                Select Case MyTableAxisIndex
                    Case TableAxisIndexEnum.AxisIndexRow
                        ' Each hierarchy's members are found by scanning every position of the
                        ' ADOMD axis and keeping members whose parent hierarchy, as resolved by
                        ' the selected cube, has the same unique name. A hierarchy with no such
                        ' member adds nothing to the cross join.
                        MyRowQueryAxis = mvarRowAxis
                        'holds the required properties for the Query
                        If MyRowQueryAxis IsNot Nothing _
                        AndAlso Me.CPRowQueryHierarchies IsNot Nothing _
                        AndAlso Me.CPRowQueryHierarchies.Count > 0 Then
                            For Each MyHeirarchy As Server.Heirarchy In Me.CPRowQueryHierarchies
                                Dim MyMembers As New QueryAdomdCellMembers
                                For Each MyPosition As Microsoft.AnalysisServices.AdomdClient.Position In MyRowQueryAxis.Positions
                                    For Each MyMember As Microsoft.AnalysisServices.AdomdClient.Member In MyPosition.Members
                                        ' String.Equals on the two unique names is an ordinal,
                                        ' case-sensitive comparison, so the names must match
                                        ' exactly.
                                        If mvarSelectedCube.GetParentHeirarchyUniqueName(MyMember).Equals(MyHeirarchy.UniqueName) Then
                                            MyMembers.Add(MyMember)
                                        End If
                                    Next
                                Next

                                If MyMembers.Count > 0 Then
                                    MyCellValue = ""
                                    ' An empty command string is dropped as well, so this
                                    ' hierarchy never contributes an empty braced operand to the
                                    ' CrossJoin.
                                    MyCellValue = MyMembers.GetHeirarchyCommand
                                    If MyCellValue <> "" Then
                                        MyArray.Add(MyCellValue)
                                    End If
                                End If

                            Next
                        End If

                    Case TableAxisIndexEnum.AxisIndexColumn
                        ' Same collection as the row case, but against the column axis and the
                        ' column query hierarchies.
                        MyColumnQueryAxis = mvarColumnAxis
                        'holds the required properties for the Query
                        If MyColumnQueryAxis IsNot Nothing _
                        AndAlso Me.CPColumnQueryHierarchies IsNot Nothing _
                        AndAlso Me.CPColumnQueryHierarchies.Count > 0 Then
                            For Each MyHeirarchy As Server.Heirarchy In Me.CPColumnQueryHierarchies
                                Dim MyMembers As New QueryAdomdCellMembers
                                For Each MyPosition As Microsoft.AnalysisServices.AdomdClient.Position In MyColumnQueryAxis.Positions
                                    For Each MyMember As Microsoft.AnalysisServices.AdomdClient.Member In MyPosition.Members
                                        If mvarSelectedCube.GetParentHeirarchyUniqueName(MyMember).Equals(MyHeirarchy.UniqueName) Then
                                            MyMembers.Add(MyMember)
                                        End If
                                    Next
                                Next

                                If MyMembers.Count > 0 Then
                                    MyCellValue = ""
                                    MyCellValue = MyMembers.GetHeirarchyCommand
                                    If MyCellValue <> "" Then
                                        MyArray.Add(MyCellValue)
                                    End If
                                End If

                            Next
                        End If

                End Select

            Case DisplayModeEnum.ComplexData

                Dim MyParserMember As QueryTableParserMember
                Dim MyTableRowParserHeirarchy As QueryTableParserHeirarchy
                Dim MyTableColumnParserHeirarchy As QueryTableParserHeirarchy

                Select Case MyTableAxisIndex
                    Case TableAxisIndexEnum.AxisIndexRow
                        'holds the required properties for the Query
                        If mvarTableRowParser Is Nothing _
                        OrElse mvarTableRowParser.Hierarchies Is Nothing _
                        OrElse mvarTableRowParser.Hierarchies.Count <= 0 Then
                            ' Without any row parser hierarchies, the include command is returned
                            ' as is: no braces and no OptimizeMdxCommand, unlike the other ways
                            ' out of this method.
                            Return MyIncludeMdxCommand
                        End If

                        For Each MyTableRowParserHeirarchy In mvarTableRowParser.Hierarchies

                            ' Unlike the simple-data path, a hierarchy with no parser members
                            ' still has GetHeirarchyCommand called on an empty collection, and
                            ' only the resulting string decides whether it joins the cross join.
                            Dim MyMembers As New QueryTableParserMembers
                            If MyTableRowParserHeirarchy.ParserMembers IsNot Nothing _
                            AndAlso MyTableRowParserHeirarchy.ParserMembers.Count > 0 Then
                                For Each MyParserMember In MyTableRowParserHeirarchy.ParserMembers
                                    ' The True here fills the same argument slot that
                                    ' ExtractDimensionMembers fills from MyCheckUniqueName.
                                    MyMembers.Add(MyParserMember, True)
                                Next
                            End If

                            MyCellValue = ""
                            MyCellValue = MyMembers.GetHeirarchyCommand(False)
                            If MyCellValue <> "" Then
                                MyArray.Add(MyCellValue)
                            End If

                        Next

                    Case TableAxisIndexEnum.AxisIndexColumn
                        'holds the required properties for the Query
                        If mvarTableColumnParser Is Nothing _
                        OrElse mvarTableColumnParser.Hierarchies Is Nothing _
                        OrElse mvarTableColumnParser.Hierarchies.Count <= 0 Then
                            ' Same early, unwrapped return as the row case when the column parser
                            ' has no hierarchies.
                            Return MyIncludeMdxCommand
                        End If

                        For Each MyTableColumnParserHeirarchy In mvarTableColumnParser.Hierarchies

                            Dim MyMembers As New QueryTableParserMembers
                            If MyTableColumnParserHeirarchy.ParserMembers IsNot Nothing _
                            AndAlso MyTableColumnParserHeirarchy.ParserMembers.Count > 0 Then
                                For Each MyParserMember In MyTableColumnParserHeirarchy.ParserMembers
                                    MyMembers.Add(MyParserMember, True)
                                Next
                            End If

                            MyCellValue = ""
                            MyCellValue = MyMembers.GetHeirarchyCommand(False)
                            If MyCellValue <> "" Then
                                MyArray.Add(MyCellValue)
                            End If

                        Next

                End Select

        End Select

        ' Appended after all hierarchy commands, so the include command is always the rightmost
        ' operand of the cross join.
        MyArray.Add(MyIncludeMdxCommand)

        If MyArray.Count > 0 Then

            MyResultSet1 = ""

            Select Case MyArray.Count

                ' A single entry yields just a braced set, for example {|Include|}| when no
                ' hierarchy contributed a command.
                Case 1
                    MyResultSet1 += "{|"
                    MyResultSet1 += CStr(MyArray(0))
                    MyResultSet1 += "}|"

                ' Two entries yield a single CrossJoin of two braced sets.
                Case 2
                    MyResultSet1 += "CrossJoin|"
                    MyResultSet1 += "(|"
                    MyResultSet1 += "{|"
                    MyResultSet1 += CStr(MyArray(0))
                    MyResultSet1 += "}|"
                    MyResultSet1 += ",|"
                    MyResultSet1 += "{|"
                    MyResultSet1 += CStr(MyArray(1))
                    MyResultSet1 += "}|"
                    MyResultSet1 += ")|"

                ' Three or more entries build a left-deep chain: Count - 2 opening CrossJoin|(|
                ' prefixes, then the join of the first two entries, then for each later entry a
                ' comma, its braced set and a closing parenthesis. With entries A, B and C this
                ' gives CrossJoin|(|CrossJoin|(|{|A|}|,|{|B|}|)|,|{|C|}|)|, that is
                ' CrossJoin(CrossJoin({A},{B}),{C}).
                Case Is > 2

                    Dim MyLoop As Integer
                    Dim MyPartOne As String = ""
                    Dim MyPartTwo As String = ""
                    Dim MyReplaceString As String = "Replace_String"

                    'first two conditions
                    MyPartOne += "CrossJoin|"
                    MyPartOne += "(|"
                    MyPartOne += "{|"
                    MyPartOne += CStr(MyArray(0))
                    MyPartOne += "}|"
                    MyPartOne += ",|"
                    MyPartOne += "{|"
                    MyPartOne += CStr(MyArray(1))
                    MyPartOne += "}|"
                    MyPartOne += ")|"

                    ' One opening per entry beyond the second keeps the parentheses balanced with
                    ' the closings added by the loop further down.
                    For MyLoop = 2 To MyArray.Count - 1
                        MyResultSet1 += "CrossJoin|"
                        MyResultSet1 += "(|"
                    Next

                    'CrossJoin|(|{|2004|}|,|{|2005|}|)|

                    MyResultSet1 += MyPartOne

                    For MyLoop = 2 To MyArray.Count - 1
                        MyResultSet1 += ",|"
                        MyResultSet1 += "{|"
                        MyResultSet1 += CStr(MyArray(MyLoop))
                        MyResultSet1 += "}|"
                        MyResultSet1 += ")|"
                    Next

                    'CrossJoin|
                    'CrossJoin|
                    'CrossJoin|
                    '(|
                    '{|2004|}|
                    ',|
                    '{|2005|}|
                    ')|
                    ',|
                    '{|2006|}|
                    ')|
                    ',|
                    '{|2007|}|
                    ')|

            End Select

            ' Every token is followed by the pipe separator, and the finished token string goes
            ' through OptimizeMdxCommand before it is returned.
            MyResultSet1 = QueryContext.CommonRoutines.OptimizeMdxCommand(MyResultSet1)
            Return MyResultSet1
        Else
            Return String.Empty
        End If

    End Function


    ''' <summary>
    ''' Keeps one slot per hierarchy of the clipboard member's axis, rather than appending the
    ''' include command at the end. The slot for the hierarchy of MyTableCellMember's level is left
    ''' empty, and every empty slot is replaced by MyIncludeMdxCommand during assembly, so the
    ''' include command takes that hierarchy's place in the cross join. It reads the ADOMD axes
    ''' whatever the display mode.
    ''' </summary>
    Public Overridable Function GetDimensionMdxCommandFast(ByRef MyTableCellMember As QueryClipBoardMember, ByVal MyIncludeMdxCommand As String) As String

        Dim MyMembers As QueryAdomdCellMembers

        Dim MyArray As New ArrayList
        Dim MyResultSet1 As String = ""

        ' An axis index other than row or column, a missing axis or an empty hierarchy list leaves
        ' MyArray empty, so the method returns String.Empty.
        Select Case MyTableCellMember.TableAxisIndex

            Case TableAxisIndexEnum.AxisIndexRow
                Dim MyRowQueryAxis As Microsoft.AnalysisServices.AdomdClient.Axis

                MyRowQueryAxis = mvarRowAxis
                'holds the required properties for the Query
                If MyRowQueryAxis IsNot Nothing _
                AndAlso Me.CPRowQueryHierarchies IsNot Nothing _
                AndAlso Me.CPRowQueryHierarchies.Count > 0 Then
                    For Each MyHeirarchy As Server.Heirarchy In Me.CPRowQueryHierarchies
                        MyMembers = New QueryAdomdCellMembers
                        ' The cell's own hierarchy is skipped so that its slot stays empty. Other
                        ' hierarchies are filled by the same cube-based parent-hierarchy match
                        ' used in GetDimensionMdxCommand.
                        If Not MyHeirarchy.UniqueName.Equals(MyTableCellMember.Level.Heirarchy.UniqueName) Then
                            For Each MyPosition As Microsoft.AnalysisServices.AdomdClient.Position In MyRowQueryAxis.Positions
                                For Each MyMember As Microsoft.AnalysisServices.AdomdClient.Member In MyPosition.Members
                                    If mvarSelectedCube.GetParentHeirarchyUniqueName(MyMember).Equals(MyHeirarchy.UniqueName) Then
                                        MyMembers.Add(MyMember)
                                    End If
                                Next
                            Next
                        End If
                        ' The collection is added even when empty, which keeps slot positions
                        ' aligned with hierarchy order. Example: row hierarchies Time, Product and
                        ' Region, with the cell in Product, give slots [Time members, empty,
                        ' Region members], which become
                        ' CrossJoin|(|CrossJoin|(|{|TimeCmd|}|,|{|Include|}|)|,|{|RegionCmd|}|)|.
                        MyArray.Add(MyMembers)
                    Next
                End If


            Case TableAxisIndexEnum.AxisIndexColumn
                Dim MyColumnQueryAxis As Microsoft.AnalysisServices.AdomdClient.Axis

                MyColumnQueryAxis = mvarColumnAxis
                'holds the required properties for the Query
                If MyColumnQueryAxis IsNot Nothing _
                AndAlso Me.CPColumnQueryHierarchies IsNot Nothing _
                AndAlso Me.CPColumnQueryHierarchies.Count > 0 Then
                    For Each MyHeirarchy As Server.Heirarchy In Me.CPColumnQueryHierarchies
                        MyMembers = New QueryAdomdCellMembers
                        ' Same per-hierarchy slot filling, applied to the column axis.
                        If Not MyHeirarchy.UniqueName.Equals(MyTableCellMember.Level.Heirarchy.UniqueName) Then
                            For Each MyPosition As Microsoft.AnalysisServices.AdomdClient.Position In MyColumnQueryAxis.Positions
                                For Each MyMember As Microsoft.AnalysisServices.AdomdClient.Member In MyPosition.Members
                                    If mvarSelectedCube.GetParentHeirarchyUniqueName(MyMember).Equals(MyHeirarchy.UniqueName) Then
                                        MyMembers.Add(MyMember)
                                    End If
                                Next
                            Next
                        End If
                        MyArray.Add(MyMembers)
                    Next
                End If

        End Select

        If MyArray.Count > 0 Then

            MyResultSet1 = ""

            Select Case MyArray.Count

                Case 1
                    MyResultSet1 += "{|"
                    ' An empty slot, whether it is the cell's own hierarchy or one with no
                    ' matching members on the axis, is filled with the include command; a
                    ' non-empty slot gets its hierarchy command.
                    If DirectCast(MyArray(0), QueryAdomdCellMembers).Count = 0 Then
                        MyResultSet1 += MyIncludeMdxCommand
                    Else
                        MyResultSet1 += DirectCast(MyArray(0), QueryAdomdCellMembers).GetHeirarchyCommand
                    End If
                    MyResultSet1 += "}|"

                Case 2
                    MyResultSet1 += "CrossJoin|"
                    MyResultSet1 += "(|"
                    MyResultSet1 += "{|"
                    If DirectCast(MyArray(0), QueryAdomdCellMembers).Count = 0 Then
                        MyResultSet1 += MyIncludeMdxCommand
                    Else
                        MyResultSet1 += DirectCast(MyArray(0), QueryAdomdCellMembers).GetHeirarchyCommand
                    End If
                    MyResultSet1 += "}|"
                    MyResultSet1 += ",|"
                    MyResultSet1 += "{|"
                    If DirectCast(MyArray(1), QueryAdomdCellMembers).Count = 0 Then
                        MyResultSet1 += MyIncludeMdxCommand
                    Else
                        MyResultSet1 += DirectCast(MyArray(1), QueryAdomdCellMembers).GetHeirarchyCommand
                    End If
                    MyResultSet1 += "}|"
                    MyResultSet1 += ")|"

                ' Same left-deep nesting as GetDimensionMdxCommand, with the empty-slot
                ' substitution applied to every operand.
                Case Is > 2

                    Dim MyLoop As Integer
                    Dim MyPartOne As String = ""
                    Dim MyPartTwo As String = ""
                    Dim MyReplaceString As String = "Replace_String"

                    'first two conditions
                    MyPartOne += "CrossJoin|"
                    MyPartOne += "(|"
                    MyPartOne += "{|"
                    If DirectCast(MyArray(0), QueryAdomdCellMembers).Count = 0 Then
                        MyPartOne += MyIncludeMdxCommand
                    Else
                        MyPartOne += DirectCast(MyArray(0), QueryAdomdCellMembers).GetHeirarchyCommand
                    End If
                    MyPartOne += "}|"
                    MyPartOne += ",|"
                    MyPartOne += "{|"
                    If DirectCast(MyArray(1), QueryAdomdCellMembers).Count = 0 Then
                        MyPartOne += MyIncludeMdxCommand
                    Else
                        MyPartOne += DirectCast(MyArray(1), QueryAdomdCellMembers).GetHeirarchyCommand
                    End If
                    MyPartOne += "}|"
                    MyPartOne += ")|"

                    For MyLoop = 2 To MyArray.Count - 1
                        MyResultSet1 += "CrossJoin|"
                        MyResultSet1 += "(|"
                    Next

                    'CrossJoin|(|{|2004|}|,|{|2005|}|)|

                    MyResultSet1 += MyPartOne

                    For MyLoop = 2 To MyArray.Count - 1
                        MyResultSet1 += ",|"
                        MyResultSet1 += "{|"
                        If DirectCast(MyArray(MyLoop), QueryAdomdCellMembers).Count = 0 Then
                            MyResultSet1 += MyIncludeMdxCommand
                        Else
                            MyResultSet1 += DirectCast(MyArray(MyLoop), QueryAdomdCellMembers).GetHeirarchyCommand
                        End If
                        MyResultSet1 += "}|"
                        MyResultSet1 += ")|"
                    Next

                    'CrossJoin|
                    'CrossJoin|
                    'CrossJoin|
                    '(|
                    '{|2004|}|
                    ',|
                    '{|2005|}|
                    ')|
                    ',|
                    '{|2006|}|
                    ')|
                    ',|
                    '{|2007|}|
                    ')|

            End Select

            ' Optimized like the other assembled results; String.Empty is returned only when no
            ' slot was collected.
            MyResultSet1 = QueryContext.CommonRoutines.OptimizeMdxCommand(MyResultSet1)
            Return MyResultSet1
        Else
            Return String.Empty
        End If

    End Function


    ''' <summary>
    ''' Fills MyMembers with the ADOMD members of hierarchy MyH and reports through MyTableAxisIndex
    ''' which axis they came from. The collection is created if Nothing and is always cleared. The
    ''' axis index starts as AxisIndexUndefined and stays so when neither axis holds a member of
    ''' MyH.
    ''' </summary>
    Public Overridable Sub ExtractDimensionMembers(ByRef MyH As Server.Heirarchy, _
                                                    ByRef MyMembers As QueryAdomdCellMembers, _
                                                    ByRef MyTableAxisIndex As TableAxisIndexEnum, _
                                                    ByVal MyCheckUniqueName As Boolean)

        Dim MyResult As Boolean
        Dim MyPosition As Microsoft.AnalysisServices.AdomdClient.Position
        Dim MyMember As Microsoft.AnalysisServices.AdomdClient.Member

        If MyMembers Is Nothing Then
            MyMembers = New QueryAdomdCellMembers
        End If

        MyMembers.Clear()

        MyTableAxisIndex = TableAxisIndexEnum.AxisIndexUndefined

        'check for rows first
        Try
            ' Exceptions during the scan are passed on to the caller.
            If Not mvarRowAxis Is Nothing Then
                ' Every position is scanned, so a member that appears in several positions is
                ' passed to Add each time it appears.
                For Each MyPosition In mvarRowAxis.Positions
                    For Each MyMember In MyPosition.Members
                        MyResult = mvarSelectedCube.GetParentHeirarchyUniqueName(MyMember).Equals(MyH.UniqueName)
                        If MyResult Then
                            MyMembers.Add(MyMember)
                        End If
                    Next
                Next
            End If
        Catch ex As Exception
            Throw
        End Try

        ' The column axis is searched only when the row axis yielded nothing, so a hierarchy
        ' present on both axes is reported as a row hierarchy.
        If MyMembers.Count > 0 Then
            MyTableAxisIndex = TableAxisIndexEnum.AxisIndexRow
        Else
            Try
                If Not mvarColumnAxis Is Nothing Then
                    For Each MyPosition In mvarColumnAxis.Positions
                        For Each MyMember In MyPosition.Members
                            MyResult = mvarSelectedCube.GetParentHeirarchyUniqueName(MyMember).Equals(MyH.UniqueName)
                            If MyResult Then
                                MyMembers.Add(MyMember)
                            End If
                        Next
                    Next
                End If
            Catch ex As Exception
                Throw
            End Try

            If MyMembers.Count > 0 Then
                MyTableAxisIndex = TableAxisIndexEnum.AxisIndexColumn
            End If
        End If

    End Sub

    ''' <summary>
    ''' Parser-based counterpart of the overload above, with the same ByRef creation, clearing,
    ''' row-first order and exception handling.
    ''' </summary>
    Public Overridable Sub ExtractDimensionMembers(ByRef MyH As Server.Heirarchy, _
                                                    ByRef MyMembers As QueryTableParserMembers, _
                                                     ByRef MyTableAxisIndex As TableAxisIndexEnum, _
                                                      ByVal MyCheckUniqueName As Boolean)


        Dim MyTableRowParserHeirarchy As QueryTableParserHeirarchy
        Dim MyTableColumnParserHeirarchy As QueryTableParserHeirarchy

        Dim MyParserMember As QueryTableParserMember

        If MyMembers Is Nothing Then
            MyMembers = New QueryTableParserMembers
        End If

        MyMembers.Clear()

        MyTableAxisIndex = TableAxisIndexEnum.AxisIndexUndefined

        'check for rows first
        Try
            ' Only the first row-parser hierarchy whose unique name matches and that has at least
            ' one parser member is copied. A matching hierarchy with no members is passed over and
            ' the search continues.
            If Not mvarTableRowParser Is Nothing _
            AndAlso Not mvarTableRowParser.Hierarchies Is Nothing _
            AndAlso mvarTableRowParser.Hierarchies.Count > 0 Then
                For Each MyTableRowParserHeirarchy In mvarTableRowParser.Hierarchies
                    If MyTableRowParserHeirarchy.HiearchyUniqueName.Equals(MyH.UniqueName) Then
                        If Not MyTableRowParserHeirarchy.ParserMembers Is Nothing _
                        AndAlso MyTableRowParserHeirarchy.ParserMembers.Count > 0 Then
                            For Each MyParserMember In MyTableRowParserHeirarchy.ParserMembers
                                MyMembers.Add(MyParserMember, MyCheckUniqueName)
                            Next
                            ' Stops after the first populated match, so later hierarchies with the
                            ' same unique name are not merged in.
                            Exit For
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            Throw
        End Try

        ' As in the ADOMD overload, columns are consulted only when no row hierarchy supplied
        ' members.
        If MyMembers.Count > 0 Then
            MyTableAxisIndex = TableAxisIndexEnum.AxisIndexRow
        Else
            Try
                If Not mvarTableColumnParser Is Nothing _
                AndAlso Not mvarTableColumnParser.Hierarchies Is Nothing _
                AndAlso mvarTableColumnParser.Hierarchies.Count > 0 Then
                    For Each MyTableColumnParserHeirarchy In mvarTableColumnParser.Hierarchies
                        If MyTableColumnParserHeirarchy.HiearchyUniqueName.Equals(MyH.UniqueName) Then
                            If Not MyTableColumnParserHeirarchy.ParserMembers Is Nothing _
                            AndAlso MyTableColumnParserHeirarchy.ParserMembers.Count > 0 Then
                                For Each MyParserMember In MyTableColumnParserHeirarchy.ParserMembers
                                    MyMembers.Add(MyParserMember, MyCheckUniqueName)
                                Next
                                Exit For
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
                Throw
            End Try

            If MyMembers.Count > 0 Then
                MyTableAxisIndex = TableAxisIndexEnum.AxisIndexColumn
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the parser members of the hierarchy named by MyTableCellMember.HierarchyUniqueName,
    ''' looked up only on the axis the cell member belongs to. The result is a new collection and is
    ''' never Nothing. It is empty when the parser is missing, no hierarchy matches, every match has
    ''' no members, or the axis index is neither row nor column.
    ''' </summary>
    Public Overridable Function GetDimensionMembers(ByRef MyTableCellMember As QueryTableParserMember, Optional ByVal MyCheckUniqueName As Boolean = False) As QueryTableParserMembers

        Dim MyTableRowParserHeirarchy As QueryTableParserHeirarchy
        Dim MyTableColumnParserHeirarchy As QueryTableParserHeirarchy
        Dim MyMembers As New QueryTableParserMembers
        Dim MyParserMember As QueryTableParserMember

        Select Case MyTableCellMember.TableAxisIndex

            Case TableAxisIndexEnum.AxisIndexRow
                'holds the required properties for the Query
                If mvarTableRowParser Is Nothing _
                OrElse mvarTableRowParser.Hierarchies Is Nothing _
                OrElse mvarTableRowParser.Hierarchies.Count <= 0 Then
                    Return MyMembers
                End If

                ' The first matching hierarchy with members is returned at once, and unlike
                ' ExtractDimensionMembers there is no fallback to the other axis.
                For Each MyTableRowParserHeirarchy In mvarTableRowParser.Hierarchies
                    If MyTableRowParserHeirarchy.HiearchyUniqueName.Equals(MyTableCellMember.HierarchyUniqueName) Then
                        If Not MyTableRowParserHeirarchy.ParserMembers Is Nothing _
                        AndAlso MyTableRowParserHeirarchy.ParserMembers.Count > 0 Then
                            For Each MyParserMember In MyTableRowParserHeirarchy.ParserMembers
                                ' MyCheckUniqueName is passed to Add unchanged and defaults to
                                ' False.
                                MyMembers.Add(MyParserMember, MyCheckUniqueName)
                            Next
                            Return MyMembers
                        End If
                    End If
                Next

            Case TableAxisIndexEnum.AxisIndexColumn
                'holds the required properties for the Query
                If mvarTableColumnParser Is Nothing _
                OrElse mvarTableColumnParser.Hierarchies Is Nothing _
                OrElse mvarTableColumnParser.Hierarchies.Count <= 0 Then
                    Return MyMembers
                End If

                ' The column lookup mirrors the row lookup above.
                For Each MyTableColumnParserHeirarchy In mvarTableColumnParser.Hierarchies
                    If MyTableColumnParserHeirarchy.HiearchyUniqueName.Equals(MyTableCellMember.HierarchyUniqueName) Then
                        If Not MyTableColumnParserHeirarchy.ParserMembers Is Nothing _
                        AndAlso MyTableColumnParserHeirarchy.ParserMembers.Count > 0 Then
                            For Each MyParserMember In MyTableColumnParserHeirarchy.ParserMembers
                                MyMembers.Add(MyParserMember, MyCheckUniqueName)
                            Next
                            Return MyMembers
                        End If
                    End If
                Next

        End Select

        ' Reached when no populated matching hierarchy was found on the cell's axis, or when the
        ' axis index is neither row nor column.
        Return MyMembers

    End Function

#End Region


End Class
