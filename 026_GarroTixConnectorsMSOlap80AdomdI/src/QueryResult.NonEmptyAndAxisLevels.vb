' Reads the measure definitions out of the query's WITH clause, detects NON EMPTY on the first two
' query axes, times the data-array build, and lists the members or levels of one hierarchy on the
' row or column axis. mvarDisplayMode picks the data source for every reader. In optimal and
' filtered modes the readers walk the ADOMD.NET result axes mvarColumnAxis and mvarRowAxis. In
' full mode they walk the table parsers mvarTableColumnParser and mvarTableRowParser.
' mvarSelectedCube resolves parent hierarchies and level depths, and the axes or parsers must be
' filled before these readers are called; otherwise they return empty results.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.Filters
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CubeClasses
Imports GarroTix.Connectors.MSOlap80.QueryDefinitions
Imports GarroTix.Connectors.MSOlap80.CalculatedMembers
Imports GarroTix.Strings
Imports GarroTix.Strings.Localization
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Partial Public Class QueryResult
    Inherits BaseObject
    Implements IDisposable, IQueryMeasures


#Region "Constructors"
#End Region

#Region "Private & Protected Members"

#Region "Objects"
    'Members implemented in partial classes
    '----------------------------------

    'the resulted column axis

    'the resulted row axis

    'the result of parsing the columns

    'the result of parsing the rows

    'the display mode requested by the user

    'the string collection that contains the expressions that determine measures

    'The WithClause expressions splitted according to what error it can create if updated

#End Region

#Region "Constants"

#End Region

#Region "Events"

    ''' <summary>
    ''' The body is empty, so this hook has an effect only through an override in a derived class.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(ByVal [MyProperty] As PropertyEnum, ByRef MyData As Object)

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Lists the MEMBER definitions in WithClause whose name part contains [Measures], cached in
    ''' mvarWithMeasureClauses. The list is built only while the cache is empty. After a non-empty
    ''' result it is returned unchanged until WithClause becomes empty, which clears it. A parse
    ''' that finds no measures is repeated on every read.
    ''' </summary>
    Public ReadOnly Property WithMeasureClauses() As StringCollection
        Get
            Dim i As Integer
            Dim MyIsDefiningMeasure As Boolean
            Dim MySplit() As String
            Dim MyResult As String = String.Empty
            Dim MyTokens() As String
            Dim MyAxisName As String

            ' The collection is created on first read so that every path below returns a non-null
            ' collection.
            If mvarWithMeasureClauses Is Nothing Then
                mvarWithMeasureClauses = New StringCollection
            End If

            MyAxisName = String.Empty

            ' In VB a Nothing string also compares equal to "", so both an unset and an empty
            ' clause clear the cache and give an empty list.
            If WithClause = "" Then
                If mvarWithMeasureClauses.Count > 0 Then mvarWithMeasureClauses.Clear()
                Return mvarWithMeasureClauses
            ElseIf Not mvarWithMeasureClauses.Count > 0 Then
                Try
                    MyResult = WithClause
                    MyResult = CommonRoutines.OptimizeMdxCommand(MyResult)
                    ' Tabs become three spaces and the text is trimmed between the two
                    ' OptimizeMdxCommand passes, so the token split works on the second pass's
                    ' output.
                    MyResult = Trim(Replace(MyResult, vbTab, "   "))
                    MyResult = CommonRoutines.OptimizeMdxCommand(MyResult)
                    ' The text is cut at the keywords SET, MEMBER, CACHE and CELL CALCULATION;
                    ' only pieces that begin with MEMBER can be kept by the test below.
                    MySplit = CommonRoutines.SplitStringByTokens(MyResult, {"SET", "MEMBER", "CACHE", "CELL CALCULATION"})
                    If Not MySplit Is Nothing Then
                        If MySplit.Length > 0 Then
                            For i = MySplit.GetLowerBound(0) To MySplit.GetUpperBound(0)
                                ' Every pipe character is stripped from the piece, and the piece
                                ' goes through OptimizeMdxCommand again before the prefix test.
                                MySplit(i) = Replace(MySplit(i), "|", "")
                                MySplit(i) = CommonRoutines.OptimizeMdxCommand(MySplit(i))
                                MyIsDefiningMeasure = False
                                If MySplit(i).Length > 0 Then
                                    ' InStr is one-based and the compare is textual, so a result
                                    ' of exactly 1 means the piece starts with MEMBER in any
                                    ' letter case.
                                    If InStr(MySplit(i), "MEMBER", CompareMethod.Text) = 1 Then
                                        MyAxisName = String.Empty
                                        If InStr(MySplit(i), "'", CompareMethod.Text) > 0 Then
                                            ' Substring starts at the second character, and its
                                            ' length is the quote's one-based position, so it ends
                                            ' one character past the first quote. For "MEMBER
                                            ' [Measures].[M] AS 'x'" the quote is at position 26,
                                            ' giving "EMBER [Measures].[M] AS 'x". A piece without
                                            ' a quote is never kept.
                                            MyAxisName = MySplit(i).Substring(1, InStr(MySplit(i), "'", CompareMethod.Text))
                                            If MyAxisName <> "" Then
                                                ' [Measures] in any letter case marks a measure
                                                ' definition.
                                                If MyAxisName.IndexOf("[Measures]", StringComparison.OrdinalIgnoreCase) >= 0 Then
                                                    mvarWithMeasureClauses.Add(MySplit(i))
                                                End If
                                            End If

                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                    ' This return is reached after a complete parse. An exception skips it, and
                    ' the final return then yields whatever clauses were added before the failure.
                    Return mvarWithMeasureClauses
                Catch ex As Exception
                    'do nothing
                End Try
            End If
            Return mvarWithMeasureClauses
        End Get
    End Property

    ''' <summary>
    ''' True only when the first axis clause, trimmed, has "NON EMPTY" as its first nine characters
    ''' in any letter case. For example, "  non empty {[A].Members}" trims and upper-cases to a
    ''' match. Trim turns a Nothing clause into an empty string, so that case gives False rather
    ''' than an error.
    ''' </summary>
    Public Overridable ReadOnly Property IsNonEmptyDefinedOnColumn() As Boolean
        Get
            If QueryAxisObjects Is Nothing Then Return False
            If QueryAxisObjects.Count <= 0 Then Return False
            If QueryAxisObjects.Count > 0 Then
                If Left(Trim(QueryAxisObjects(0).AxisClause), Len("NON EMPTY")).ToUpper.Equals("NON EMPTY") Then Return True
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The same prefix test is applied to the axis object at index 1, so at least two axis objects
    ''' are needed; a query with one axis gives False.
    ''' </summary>
    Public Overridable ReadOnly Property IsNonEmptyDefinedOnRow() As Boolean
        Get
            If QueryAxisObjects Is Nothing Then Return False
            If QueryAxisObjects.Count <= 0 Then Return False
            If QueryAxisObjects.Count > 1 Then
                If Left(Trim(QueryAxisObjects.Item(1).AxisClause), Len("NON EMPTY")).ToUpper.Equals("NON EMPTY") Then Return True
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' True when either of the first two axis clauses passes the NON EMPTY prefix test. Axis
    ''' objects after index 1 are never examined.
    ''' </summary>
    Public Overridable ReadOnly Property IsNonEmptyDefined() As Boolean
        Get
            If QueryAxisObjects Is Nothing Then Return False
            If QueryAxisObjects.Count <= 0 Then Return False
            If QueryAxisObjects.Count > 0 Then
                If Left(Trim(QueryAxisObjects.Item(0).AxisClause), Len("NON EMPTY")).ToUpper.Equals("NON EMPTY") Then Return True
            End If
            If QueryAxisObjects.Count > 1 Then
                If Left(Trim(QueryAxisObjects.Item(1).AxisClause), Len("NON EMPTY")).ToUpper.Equals("NON EMPTY") Then Return True
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The collection is created on first read, so callers always receive an instance.
    ''' </summary>
    Public ReadOnly Property QueryWithMembers() As QueryWithMembers
        Get
            If mvarQueryWithMembers Is Nothing Then mvarQueryWithMembers = New QueryWithMembers
            Return mvarQueryWithMembers
        End Get
    End Property


#End Region

#End Region

#Region "Private & Protected Methods"
    'Private & Protected Methods
    Protected Overridable Sub ResetErrors()

        'reset the last error
        mvarLastError = Nothing

    End Sub
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' The body is empty; it does nothing unless a derived class overrides it.
    ''' </summary>
    Public Overridable Sub PrepareGraphData()
    End Sub

    ''' <summary>
    ''' Builds the data array for the current display mode and leaves the elapsed time in
    ''' mvarQueryPrepareDataTime.
    ''' </summary>
    Public Overridable Sub PrepareDataArray()

        ' The start tick count is kept in the same field, which is then overwritten with the
        ' duration.
        mvarQueryPrepareDataTime = Now.Ticks

        'take action based on display mode
        Select Case mvarDisplayMode
            ' Optimal and filtered modes share UpdateDataDataArray, and full mode uses
            ' PrepareFullDataArray. Any other mode builds nothing, and only the timing runs.
            Case DisplayModeEnum.DisplayOptimalData
                UpdateDataDataArray()
            Case DisplayModeEnum.DisplayFilteredData
                UpdateDataDataArray()
            Case DisplayModeEnum.DisplayFullData
                PrepareFullDataArray()
        End Select

        ' A tick is 100 ns, so elapsed ticks divided by 10^7 is seconds; for example, 25,000,000
        ' ticks become 2.5.
        mvarQueryPrepareDataTime = (Now.Ticks - mvarQueryPrepareDataTime) / 10 ^ 7

    End Sub

    ''' <summary>
    ''' For one grid cell in full display, collects the parser member at MyGridRow from each row
    ''' hierarchy, then the one at MyGridColumn from each column hierarchy. Members on the Measures
    ''' level go into the ByRef MyMeasureElements, which is created only when the first one is
    ''' found. All other members are returned in row-then-column order.
    ''' </summary>
    Public Overridable Function GetDrillElementsForFullDisplay(ByVal MyGridRow As Integer, ByVal MyGridColumn As Integer, Optional ByRef MyMeasureElements As QueryTableParserMembers = Nothing) As QueryTableParserMembers
        Dim i As Integer
        Dim MyRowParserHeirarchy As QueryTableParserHeirarchy
        Dim MyColumnParserHeirarchy As QueryTableParserHeirarchy
        Dim MyParserMember As QueryTableParserMember
        Dim MyResult As New QueryTableParserMembers
        Dim MyMeasure As String

        If Not mvarTableRowParser Is Nothing Then
            If Not mvarTableRowParser.Hierarchies Is Nothing Then
                If mvarTableRowParser.Hierarchies.Count > 0 Then
                    For Each MyRowParserHeirarchy In mvarTableRowParser.Hierarchies
                        If MyRowParserHeirarchy.ParserMembers.Item(MyGridRow) Is Nothing Then MyMeasure = ""
                        MyParserMember = MyRowParserHeirarchy.ParserMembers.Item(MyGridRow)
                        If Not MyParserMember Is Nothing Then
                            ' The level name is compared to "[Measures].[MeasuresLevel]" after
                            ' upper-casing both, so letter case does not matter.
                            If Not MyParserMember.LevelName.ToUpper = "[Measures].[MeasuresLevel]".ToUpper Then
                                i = MyResult.Add(MyParserMember)
                            Else
                                If MyMeasureElements Is Nothing Then MyMeasureElements = New QueryTableParserMembers
                                i = MyMeasureElements.Add(MyParserMember)
                            End If
                        End If
                    Next
                End If
            End If
        End If
        ' Column members are appended after all row members, so the result lists row hierarchies
        ' first.
        If Not mvarTableColumnParser Is Nothing Then
            If Not mvarTableColumnParser.Hierarchies Is Nothing Then
                If mvarTableColumnParser.Hierarchies.Count > 0 Then
                    For Each MyColumnParserHeirarchy In mvarTableColumnParser.Hierarchies
                        MyParserMember = MyColumnParserHeirarchy.ParserMembers.Item(MyGridColumn)
                        If Not MyParserMember Is Nothing Then
                            If Not MyParserMember.LevelName.ToUpper = "[Measures].[MeasuresLevel]".ToUpper Then
                                i = MyResult.Add(MyParserMember)
                            Else
                                If MyMeasureElements Is Nothing Then MyMeasureElements = New QueryTableParserMembers
                                i = MyMeasureElements.Add(MyParserMember)
                            End If
                        End If
                    Next
                End If
            End If
        End If

        Return MyResult
    End Function


    ''' <summary>
    ''' Returns the unique names of the members that belong to the hierarchy named by
    ''' MyQueryString.Key on the axis chosen by MyQueryString.TableAxisIndex. The result is empty
    ''' when the display mode or axis matches no case, or when the source is missing.
    ''' </summary>
    Public Overridable Function GetDimensionMembers(ByRef MyQueryString As QueryString) As CPStrings

        Dim MyResult As New CPStrings
        Dim MyColumnMember As Microsoft.AnalysisServices.AdomdClient.Member
        Dim MyColumnPosition As Position
        Dim MyRowMember As Microsoft.AnalysisServices.AdomdClient.Member
        Dim MyRowPosition As Position
        Dim MyColumnParserHeirarchy As QueryTableParserHeirarchy
        Dim MyRowParserHeirarchy As QueryTableParserHeirarchy
        Dim MyParserMember As QueryTableParserMember
        Select Case mvarDisplayMode
            Case DisplayModeEnum.DisplayFilteredData, DisplayModeEnum.DisplayOptimalData
                ' In optimal and filtered modes every member of every position is tested. A member
                ' repeated across positions is added once per position, since no duplicate check
                ' is made here.
                Select Case MyQueryString.TableAxisIndex
                    Case TableAxisIndexEnum.AXIS_COLUMNS
                        If Not mvarColumnAxis Is Nothing Then
                            For Each MyColumnPosition In mvarColumnAxis.Positions
                                For Each MyColumnMember In MyColumnPosition.Members
                                    ' GetParentHeirarchyUniqueName gives the member's hierarchy,
                                    ' and String.Equals compares it with the key ordinally and
                                    ' case-sensitively.
                                    If mvarSelectedCube.GetParentHeirarchyUniqueName(MyColumnMember).Equals(MyQueryString.Key) Then
                                        MyResult.Add(MyColumnMember.UniqueName)
                                    End If
                                Next
                            Next
                        End If
                    Case TableAxisIndexEnum.AXIS_ROWS
                        If Not mvarRowAxis Is Nothing Then
                            For Each MyRowPosition In mvarRowAxis.Positions
                                For Each MyRowMember In MyRowPosition.Members
                                    If mvarSelectedCube.GetParentHeirarchyUniqueName(MyRowMember).Equals(MyQueryString.Key) Then
                                        MyResult.Add(MyRowMember.UniqueName)
                                    End If
                                Next
                            Next
                        End If
                End Select
            ' In full mode the parser hierarchy whose HiearchyUniqueName equals the key supplies
            ' all its parser members in order.
            Case DisplayModeEnum.DisplayFullData
                Select Case MyQueryString.TableAxisIndex
                    Case TableAxisIndexEnum.AXIS_ROWS
                        If mvarTableRowParser Is Nothing Then Return MyResult
                        If mvarTableRowParser.Hierarchies Is Nothing Then Return MyResult
                        If mvarTableRowParser.Hierarchies.Count <= 0 Then Return MyResult
                        For Each MyRowParserHeirarchy In mvarTableRowParser.Hierarchies
                            ' The first matching hierarchy with members ends the search through
                            ' the early return. A match with no members lets the loop try later
                            ' hierarchies.
                            If MyRowParserHeirarchy.HiearchyUniqueName.Equals(MyQueryString.Key) Then
                                If Not MyRowParserHeirarchy.ParserMembers Is Nothing AndAlso MyRowParserHeirarchy.ParserMembers.Count > 0 Then
                                    For Each MyParserMember In MyRowParserHeirarchy.ParserMembers
                                        MyResult.Add(MyParserMember.UniqueName)
                                    Next
                                    Return MyResult
                                End If
                            End If
                        Next
                    Case TableAxisIndexEnum.AXIS_COLUMNS
                        If mvarTableColumnParser Is Nothing Then Return MyResult
                        If mvarTableColumnParser.Hierarchies Is Nothing Then Return MyResult
                        If mvarTableColumnParser.Hierarchies.Count <= 0 Then Return MyResult
                        For Each MyColumnParserHeirarchy In mvarTableColumnParser.Hierarchies
                            If MyColumnParserHeirarchy.HiearchyUniqueName.Equals(MyQueryString.Key) Then
                                If Not MyColumnParserHeirarchy.ParserMembers Is Nothing AndAlso MyColumnParserHeirarchy.ParserMembers.Count > 0 Then
                                    For Each MyParserMember In MyColumnParserHeirarchy.ParserMembers
                                        MyResult.Add(MyParserMember.UniqueName)
                                    Next
                                    Return MyResult
                                End If
                            End If
                        Next
                End Select
        End Select
        Return MyResult
    End Function

    ''' <summary>
    ''' Fills the ByRef MyLevels with the row-axis levels of MyHierarchyUniqueName, optionally
    ''' ordered by depth. A Nothing MyLevels is replaced by a new list. Any exception is swallowed,
    ''' leaving MyLevels with whatever was added before it.
    ''' </summary>
    Public Overridable Sub ExtractRowLevels(ByRef MyHierarchyUniqueName As String, ByRef MyLevels As Strings.CPStrings, Optional ByVal MyIncludeMeasureHirarchy As Boolean = False, Optional ByVal MyArrangeLevels As Boolean = False)

        Dim i As Integer
        Dim j As Integer
        Dim MyMember As Microsoft.AnalysisServices.AdomdClient.Member
        Dim MyPosition As Position
        Dim MyRowParserHeirarchy As QueryTableParserHeirarchy
        Dim MyRowParserMember As QueryTableParserMember
        Dim MyTempValue As Integer
        Dim MyLevelArray() As Integer
        Dim MyArranedeLevels As CPStrings

        If MyLevels Is Nothing Then MyLevels = New CPStrings

        Try
            Select Case mvarDisplayMode
                Case DisplayModeEnum.DisplayOptimalData, DisplayModeEnum.DisplayFilteredData
                    If Not mvarRowAxis Is Nothing Then
                        For Each MyPosition In mvarRowAxis.Positions
                            For Each MyMember In MyPosition.Members
                                ' In optimal and filtered modes a level name is added only if
                                ' MyLevels does not already contain it, so each level appears
                                ' once; names already passed in by the caller are also skipped.
                                If mvarSelectedCube.GetParentHeirarchyUniqueName(MyMember).Equals(MyHierarchyUniqueName) AndAlso Not MyLevels.Contains(MyMember.LevelName) Then
                                    If MyIncludeMeasureHirarchy Then
                                        MyLevels.Add(MyMember.LevelName)
                                    Else
                                        ' Without MyIncludeMeasureHirarchy, only a level name
                                        ' exactly equal to "[MeasuresLevel]" is left out; the
                                        ' comparison is ordinal and case-sensitive.
                                        If Not MyMember.LevelName.Equals("[MeasuresLevel]") Then
                                            MyLevels.Add(MyMember.LevelName)
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    End If
                ' Full mode adds Level.UniqueName for every parser member of every matching
                ' hierarchy without a Contains check. A level shared by several members is
                ' therefore added once per member.
                Case DisplayModeEnum.DisplayFullData
                    If mvarTableRowParser Is Nothing Then Exit Select
                    If mvarTableRowParser.Hierarchies Is Nothing Then Exit Select
                    If mvarTableRowParser.Hierarchies.Count <= 0 Then Exit Select
                    For Each MyRowParserHeirarchy In mvarTableRowParser.Hierarchies
                        If MyRowParserHeirarchy.HiearchyUniqueName.Equals(MyHierarchyUniqueName) Then
                            If MyIncludeMeasureHirarchy Then
                                If Not MyRowParserHeirarchy.ParserMembers Is Nothing AndAlso MyRowParserHeirarchy.ParserMembers.Count > 0 Then
                                    For Each MyRowParserMember In MyRowParserHeirarchy.ParserMembers
                                        MyLevels.Add(MyRowParserMember.Level.UniqueName)
                                    Next
                                End If
                            Else
                                ' Here measures are left out by the hierarchy's IsMeasureHierarchy
                                ' flag rather than by a level name.
                                If Not MyRowParserHeirarchy.Heirarchy.IsMeasureHierarchy Then
                                    If Not MyRowParserHeirarchy.ParserMembers Is Nothing AndAlso MyRowParserHeirarchy.ParserMembers.Count > 0 Then
                                        For Each MyRowParserMember In MyRowParserHeirarchy.ParserMembers
                                            MyLevels.Add(MyRowParserMember.Level.UniqueName)
                                        Next
                                    End If
                                End If
                            End If
                        End If
                    Next
            End Select
            If MyLevels Is Nothing Then Exit Sub
            If MyLevels.Count <= 0 Then Exit Sub
            ' The depth of each listed level is read from mvarSelectedCube. The depths are sorted
            ' ascending, and each sorted depth is mapped back to the first listed level with that
            ' depth. For example, [Month] at depth 3 and [Year] at depth 1 give depths {3,1},
            ' sorted to {1,3}, and so the order [Year], [Month].
            If MyArrangeLevels Then
                MyArranedeLevels = New CPStrings
                ReDim MyLevelArray(MyLevels.Count - 1)
                For i = 0 To MyLevels.Count - 1
                    MyLevelArray(i) = mvarSelectedCube.LevelFromUniqueName(MyLevels.Item(i)).Depth
                Next
                ' Nested loops swap any earlier value that is larger than a later one, leaving the
                ' depth array in ascending order.
                For i = MyLevelArray.GetLowerBound(0) To MyLevelArray.GetUpperBound(0) - 1
                    For j = i + 1 To MyLevelArray.GetUpperBound(0)
                        If MyLevelArray(i) > MyLevelArray(j) Then
                            MyTempValue = MyLevelArray(i)
                            MyLevelArray(i) = MyLevelArray(j)
                            MyLevelArray(j) = MyTempValue
                        End If
                    Next
                Next
                ' The inner search stops at the first level whose depth matches, so each sorted
                ' depth contributes exactly one entry.
                For i = MyLevelArray.GetLowerBound(0) To MyLevelArray.GetUpperBound(0)
                    For j = 0 To MyLevels.Count - 1
                        If mvarSelectedCube.LevelFromUniqueName(MyLevels.Item(j)).Depth = MyLevelArray(i) Then
                            MyArranedeLevels.Add(MyLevels.Item(j))
                            Exit For
                        End If
                    Next
                Next
                ' The ordered list replaces MyLevels only when the counts agree. Because MyLevels
                ' is ByRef, the caller's variable then points to a new CPStrings, and the original
                ' object is left unsorted.
                If MyArranedeLevels.Count = MyLevels.Count Then MyLevels = MyArranedeLevels
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Column-axis counterpart of ExtractRowLevels, with the same filtering, ordering and exception
    ''' rules. It reads mvarColumnAxis in optimal and filtered modes and mvarTableColumnParser in
    ''' full mode.
    ''' </summary>
    Public Overridable Sub ExtractColumnLevels(ByRef MyHierarchyUniqueName As String, ByRef MyLevels As Strings.CPStrings, Optional ByVal MyIncludeMeasureHirarchy As Boolean = False, Optional ByVal MyArrangeLevels As Boolean = False)
        Dim i As Integer
        Dim j As Integer
        Dim MyMember As Microsoft.AnalysisServices.AdomdClient.Member
        Dim MyPosition As Position
        Dim MyColumnParserHeirarchy As QueryTableParserHeirarchy
        Dim MyColumnParserMember As QueryTableParserMember
        Dim MyTempValue As Integer
        Dim MyLevelArray() As Integer
        Dim MyArranedeLevels As CPStrings

        If MyLevels Is Nothing Then MyLevels = New CPStrings

        Try
            Select Case mvarDisplayMode
                Case DisplayModeEnum.DisplayFilteredData, DisplayModeEnum.DisplayOptimalData
                    If Not mvarColumnAxis Is Nothing Then
                        For Each MyPosition In mvarColumnAxis.Positions
                            For Each MyMember In MyPosition.Members
                                ' In optimal and filtered modes a level name is added only if it
                                ' is not already in MyLevels.
                                If mvarSelectedCube.GetParentHeirarchyUniqueName(MyMember).Equals(MyHierarchyUniqueName) AndAlso Not MyLevels.Contains(MyMember.LevelName) Then
                                    If MyIncludeMeasureHirarchy Then
                                        MyLevels.Add(MyMember.LevelName)
                                    Else
                                        If Not MyMember.LevelName.Equals("[MeasuresLevel]") Then
                                            MyLevels.Add(MyMember.LevelName)
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    End If
                ' In full mode every parser member adds its level's unique name, with no duplicate
                ' check.
                Case DisplayModeEnum.DisplayFullData
                    If mvarTableColumnParser Is Nothing Then Exit Select
                    If mvarTableColumnParser.Hierarchies Is Nothing Then Exit Select
                    If mvarTableColumnParser.Hierarchies.Count <= 0 Then Exit Select
                    For Each MyColumnParserHeirarchy In mvarTableColumnParser.Hierarchies
                        If MyColumnParserHeirarchy.HiearchyUniqueName.Equals(MyHierarchyUniqueName) Then
                            If MyIncludeMeasureHirarchy Then
                                If Not MyColumnParserHeirarchy.ParserMembers Is Nothing AndAlso MyColumnParserHeirarchy.ParserMembers.Count > 0 Then
                                    For Each MyColumnParserMember In MyColumnParserHeirarchy.ParserMembers
                                        MyLevels.Add(MyColumnParserMember.Level.UniqueName)
                                    Next
                                End If
                            Else
                                If Not MyColumnParserHeirarchy.Heirarchy.IsMeasureHierarchy Then
                                    If Not MyColumnParserHeirarchy.ParserMembers Is Nothing AndAlso MyColumnParserHeirarchy.ParserMembers.Count > 0 Then
                                        For Each MyColumnParserMember In MyColumnParserHeirarchy.ParserMembers
                                            MyLevels.Add(MyColumnParserMember.Level.UniqueName)
                                        Next
                                    End If
                                End If
                            End If
                        End If
                    Next
            End Select
            If MyLevels Is Nothing Then Exit Sub
            If MyLevels.Count <= 0 Then Exit Sub
            ' The depth ordering matches the row version. The ordered list replaces the caller's
            ' MyLevels only when both lists have the same count.
            If MyArrangeLevels Then
                MyArranedeLevels = New CPStrings
                ReDim MyLevelArray(MyLevels.Count - 1)
                For i = 0 To MyLevels.Count - 1
                    MyLevelArray(i) = mvarSelectedCube.LevelFromUniqueName(MyLevels.Item(i)).Depth
                Next
                For i = MyLevelArray.GetLowerBound(0) To MyLevelArray.GetUpperBound(0) - 1
                    For j = i + 1 To MyLevelArray.GetUpperBound(0)
                        If MyLevelArray(i) > MyLevelArray(j) Then
                            MyTempValue = MyLevelArray(i)
                            MyLevelArray(i) = MyLevelArray(j)
                            MyLevelArray(j) = MyTempValue
                        End If
                    Next
                Next
                For i = MyLevelArray.GetLowerBound(0) To MyLevelArray.GetUpperBound(0)
                    For j = 0 To MyLevels.Count - 1
                        If mvarSelectedCube.LevelFromUniqueName(MyLevels.Item(j)).Depth = MyLevelArray(i) Then
                            MyArranedeLevels.Add(MyLevels.Item(j))
                            Exit For
                        End If
                    Next
                Next
                If MyArranedeLevels.Count = MyLevels.Count Then MyLevels = MyArranedeLevels
            End If
        Catch ex As Exception

        End Try

    End Sub

#End Region

End Class
