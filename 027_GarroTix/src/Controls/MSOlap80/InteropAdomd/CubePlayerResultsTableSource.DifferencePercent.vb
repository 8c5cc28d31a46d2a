' Builds and runs an MDX query that puts, next to each measure of the current cube table, a
' calculated member giving the percent change between each member of the first dimension on the
' measures' axis and the member before it. It first picks a base table: a fresh one built from the
' stored base MDX when table operations are active, otherwise the current result. From that table
' it defines a named set extracted from the measures' axis and one calculated member per measure.
' It then rebuilds that axis so each measure is followed by its difference member, while the other
' axis's set is reused as it stands. The pieces are joined as "|"-separated tokens and passed
' through GetWithMdx and OptimizeMdxCommand; a new internal QueryHistory entry is then set and the
' query is executed. Whenever a required piece comes out missing or empty, the handler returns
' without running anything.
Option Explicit On

Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines
Imports GarroTix.Strings

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerResultsTableSource
        Inherits CubePlayerTableSource

        ''' <summary>
        ''' Event handler for the difference-percent command; sender and e are not read. Input comes
        ''' from QueryTableResult, IQueryTableStyle and the class's query-history fields. The only
        ''' output is a new internal query passed to ExecuteInternalQuery, or nothing when a step
        ''' finds a required piece missing.
        ''' </summary>
        Public NotOverridable Overrides Sub OnDifferencePercent(ByVal sender As Object, _
                                     ByVal e As EventArgs)

            ' Axis texts taken from the base table, regardless of their names:
            ' SupportPageDisplayString and DimensionPropertiesString come from axis 0, while
            ' MeasuresString and CellsPropetiesString come from axis 1. Each starts empty so the
            ' later emptiness tests still work when an axis is absent.
            Dim CellsPropetiesString As String = ""
            Dim MeasuresString As String = ""
            Dim DimensionPropertiesString As String = ""

            Dim SupportPageDisplayString As String = ""
            ' Parts of the final query, each built from "|"-separated tokens and reset to empty
            ' before it is assembled.
            Dim SlicerPageString As String

            Dim HorizontalExtractString As String
            Dim BaseMeasureHeirarchy As AdomdInterop.Server.Heirarchy
            Dim SliceExtractString As String
            Dim QueryMeasure As AdomdInterop.QueryContext.QueryMeasure

            Dim WithClause As String
            Dim MeasuresList As String
            Dim MeasuresCaptionsList As String
            Dim MeasuresCaptionsSet As String
            Dim DifferenceSet As String
            Dim DifferenceName As String

            ' The table every later step reads from: either a rebuilt table or the current
            ' QueryTableResult itself.
            Dim ResultTable As AdomdInterop.QueryContext.QueryTableResult

            ' Any exception ends the sub through the outer Catch, which shows its message, and no
            ' further step runs.
            Try

                ' When table operations are present and a base query was stored for them, the
                ' difference query is built from that stored query instead of the current one. The
                ' end of this handler stores that query. Both conditions must hold; with an empty
                ' stored MDX the current result is used.
                If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then

                    Dim Mdx As String = Me.IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                    ' The rebuilt table keeps the cube, row and column hierarchies, display mode
                    ' and operations list of the current result, so later axis and dimension
                    ' lookups match the table on screen.
                    ResultTable = New AdomdInterop.QueryContext.QueryTableResult(QueryTableResult.SelectedCube, Mdx, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                    ResultTable.DisplayMode = QueryTableResult.DisplayMode
                    ResultTable.TableOperationsList = QueryTableResult.TableOperationsList

                    Try
                        ' Only measures whose captions contain neither SUMA_STRING nor AVG_STRING
                        ' are copied, so measures carrying those markers get no difference member.
                        ' If copying throws, the empty Catch stops the loop and the handler goes
                        ' on with the measures added so far.
                        For Each QueryMeasure In QueryTableResult.QueryMeasures
                            If Not QueryMeasure.MeasureCaption.Contains(SUMA_STRING) AndAlso _
                                Not QueryMeasure.MeasureCaption.Contains(AVG_STRING) Then
                                ResultTable.QueryMeasures.Add(QueryMeasure)
                            End If
                        Next
                    Catch ex As Exception

                    End Try
                Else
                    ' Without table operations or a stored base query, the current result is used
                    ' directly and its QueryMeasures are not filtered.
                    ResultTable = QueryTableResult
                End If

                ' With no measures there is nothing to compare, so a Nothing list and an empty
                ' list both end the handler quietly.
                If ResultTable.QueryMeasures Is Nothing Then
                    Exit Sub
                End If

                If ResultTable.QueryMeasures.Count <= 0 Then
                    Exit Sub
                End If

                ' Axis 0 text goes to SupportPageDisplayString and axis 1 text to MeasuresString.
                ' The True argument asks each axis for its DIMENSION PROPERTIES list separately.
                ' Which of these is reused unchanged depends on MeasuresAxisPosition below.
                If ResultTable.QueryAxisObjects.Count > 0 Then
                    SupportPageDisplayString = ResultTable.QueryAxisObjects(0).NoDimensionPropertiesString
                    DimensionPropertiesString = DimensionPropertiesString & ResultTable.QueryAxisObjects(0).DimensionPropertiesString(True)
                End If

                If ResultTable.QueryAxisObjects.Count > 1 Then
                    MeasuresString = ResultTable.QueryAxisObjects(1).NoDimensionPropertiesString
                    CellsPropetiesString = CellsPropetiesString & ResultTable.QueryAxisObjects(1).DimensionPropertiesString(True)
                End If

                ' An axis-0 set is required in both layouts, because it is either rebuilt or
                ' reused as the query's first axis.
                If SupportPageDisplayString = "" Then
                    Exit Sub
                End If

                MeasuresList = ""
                MeasuresCaptionsList = ""

                ' MeasuresCaptions holds one calculated-member name per measure, in the same order
                ' as ResultTable.QueryMeasures; the member templates below pair the two lists by
                ' index.
                Dim MeasuresCaptions As New CPStrings

                ' MeasuresList interleaves each measure with its difference member. For example,
                ' measures Sales and Cost give Sales, the Sales Diff-% name, Cost, then the Cost
                ' Diff-% name, separated by ",|". The rebuilt axis therefore shows every measure
                ' followed by its percent column.
                For Each QueryMeasure In ResultTable.QueryMeasures
                    If Not MeasuresList = "" Then
                        MeasuresList = MeasuresList & ",|"
                    End If
                    MeasuresList = MeasuresList & QueryMeasure.MeasureName

                    MeasuresCaptionsList = QueryMeasure.MeasureCaption
                    MeasuresCaptionsList = MeasuresCaptionsList & " Diff-%"

                    ' GetMemberUniqueName turns the caption into a name under [Measures] for
                    ' ResultTable. An empty result means no usable name, and the whole handler
                    ' stops rather than build a query with a gap in it.
                    MeasuresCaptionsList = GetMemberUniqueName("[Measures]", MeasuresCaptionsList, ResultTable)
                    If MeasuresCaptionsList = "" Then
                        Exit Sub
                    End If

                    If Not MeasuresList = "" Then
                        MeasuresList = MeasuresList & ",|"
                    End If
                    MeasuresList = MeasuresList & MeasuresCaptionsList

                    MeasuresCaptions.Add(MeasuresCaptionsList)
                Next

                If MeasuresCaptions.Count() = 0 Then
                    Exit Sub
                End If

                Dim MeasuresDimension As AdomdInterop.Server.Heirarchy = Nothing

                ' The difference runs along the first dimension of the axis that holds the
                ' measures: the column dimension for position 0 and the row dimension for position
                ' 1. Any other position leaves MeasuresDimension Nothing and ends the handler.
                Select Case ResultTable.MeasuresAxisPosition
                    Case 0
                        MeasuresDimension = ResultTable.GetFirstColumnDimension(True)
                    Case 1
                        MeasuresDimension = ResultTable.GetFirstRowDimension(True)
                End Select

                If MeasuresDimension Is Nothing Then
                    Exit Sub
                End If

                DifferenceSet = ""

                ' Captions and measures are paired by position, so both lists must have the same
                ' length before any member definition is written.
                If MeasuresCaptions.Count > 0 AndAlso MeasuresCaptions.Count = ResultTable.QueryMeasures.Count Then

                    Dim Temp As String
                    Dim Index As Integer
                    Temp = ""
                    ' Each member computes current divided by previous, minus 1, along DIMENSION_.
                    ' Rank gives the 1-based place of the current member in the set and Item is
                    ' 0-based, so Item(Rank-1) is the current member and Item(Rank-2) the one
                    ' before it. With 150 now and 100 before, 150/100-1 = 0.5, shown as 50%
                    ' through FORMAT_STRING. A previous value of 0 gives NULL instead of a
                    ' division by zero.
                    For Index = 0 To MeasuresCaptions.Count - 1
                        Temp = ""
                        Temp = Temp & "'|"
                        Temp = Temp & "IIF((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|)=0,NULL,|"
                        Temp = Temp & "(((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-1),MEASURE_|)/|"
                        Temp = Temp & "(SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|)-1)))|"
                        Temp = Temp & "'|"
                        Temp = Temp & ",FORMAT_STRING='PERCENT'|"
                        ' MEASURE_| and DIMENSION_| are filled in now. SET_| stays as a token
                        ' until the set's unique name is known, and is then replaced in all
                        ' definitions at once.
                        Temp = Replace(Temp, "MEASURE_|", ResultTable.QueryMeasures(Index).MeasureName)
                        Temp = Replace(Temp, "DIMENSION_|", MeasuresDimension.UniqueName)
                        ' Produces MEMBER|name|AS|'expression'|,FORMAT_STRING='PERCENT'| for one
                        ' measure; DifferenceSet collects these definitions for the WITH section.
                        Temp = "MEMBER|" & MeasuresCaptions(Index) & "|AS|" & Temp
                        DifferenceSet = DifferenceSet & Temp & "|"
                    Next
                End If

                ' DifferenceSet can only be empty here if the pairing check above failed.
                If DifferenceSet = "" Then
                    Exit Sub
                End If

                HorizontalExtractString = ""
                SlicerPageString = ""
                WithClause = ""
                MeasuresCaptionsSet = ""
                DifferenceName = ""

                ' The named set used in the member formulas is Extract over the measures' axis for
                ' MeasuresDimension: the members of that dimension as they appear on the axis,
                ' which Rank and Item then walk. GetSetUniqueName adjusts the base name for
                ' ResultTable, and an empty result aborts.
                Select Case ResultTable.MeasuresAxisPosition
                    Case 0
                        DifferenceName = DifferenceName & "CubePlayerColumnDifferenceSet"
                        DifferenceName = GetSetUniqueName(DifferenceName, ResultTable)
                        If DifferenceName = "" Then
                            Exit Sub
                        End If
                        WithClause = WithClause & "SET|"
                        WithClause = WithClause & DifferenceName & "|"
                        WithClause = WithClause & "AS|"
                        WithClause = WithClause & "'|"
                        WithClause = WithClause & "Extract ( Axis(0) , " & MeasuresDimension.UniqueName & ")|"
                        WithClause = WithClause & "'|"

                    Case 1
                        DifferenceName = DifferenceName & "CubePlayerRowDifferenceSet"
                        DifferenceName = GetSetUniqueName(DifferenceName, ResultTable)
                        If DifferenceName = "" Then
                            Exit Sub
                        End If

                        WithClause = WithClause & "SET|"
                        WithClause = WithClause & DifferenceName & "|"
                        WithClause = WithClause & "AS|"
                        WithClause = WithClause & "'|"
                        WithClause = WithClause & "Extract ( Axis(1) , " & MeasuresDimension.UniqueName & ")|"
                        WithClause = WithClause & "'|"

                End Select

                ' The set name is only known at this point, so each member definition's SET_|
                ' token is replaced here. Doing this before the Select above would insert an empty
                ' name.
                DifferenceSet = Replace(DifferenceSet, "SET_|", DifferenceName)

                BaseMeasureHeirarchy = Nothing
                ' The measures hierarchy's unique name is how the loops below find the measures
                ' among the axis's hierarchies; without it the axis cannot be rebuilt.
                BaseMeasureHeirarchy = ResultTable.SelectedCube.MeasureHeirarchy

                If BaseMeasureHeirarchy Is Nothing Then
                    Exit Sub
                End If

                ' For position 0, axis 1 is reused as it stands (MeasuresString with its NON EMPTY
                ' flag and properties). Axis 0 is rebuilt from the column hierarchies, with
                ' {MeasuresList} placed in the measures' slot. Position 1 mirrors this with the
                ' axes swapped.
                Select Case ResultTable.MeasuresAxisPosition
                    Case 0
                        If Not MeasuresString = "" Then
                            SlicerPageString = ""
                            If ResultTable.IsNonEmptyDefinedOnRow Then
                                SlicerPageString = SlicerPageString & "NON EMPTY|"
                            End If
                            SlicerPageString = SlicerPageString & MeasuresString & "|"
                            If Not CellsPropetiesString = "" Then
                                SlicerPageString = SlicerPageString & "DIMENSION PROPERTIES|"
                                SlicerPageString = SlicerPageString & CellsPropetiesString & "|"
                            End If
                        End If

                        If Not SupportPageDisplayString = "" AndAlso Not MeasuresList = "" Then

                            Dim MoveFromToMembers As New CPStrings

                            ' MoveFromToMembers receives the unique names of the column
                            ' hierarchies in axis order. Its count and the measures' place in it
                            ' choose the shape of the CrossJoin below.
                            ResultTable.ExtractColumnDimensions(MoveFromToMembers, True)
                            HorizontalExtractString = ""
                            If Not MoveFromToMembers Is Nothing AndAlso MoveFromToMembers.Count > 0 Then

                                If ResultTable.IsNonEmptyDefinedOnColumn Then
                                    HorizontalExtractString = HorizontalExtractString & "NON EMPTY|"
                                End If

                                ' A single hierarchy means the axis holds only the measures, so
                                ' the set is just the interleaved list.
                                Select Case MoveFromToMembers.Count
                                    Case 1
                                        HorizontalExtractString = HorizontalExtractString & "{|"
                                        HorizontalExtractString = HorizontalExtractString & MeasuresList & "|"
                                        HorizontalExtractString = HorizontalExtractString & "}|"

                                    Case 2

                                        HorizontalExtractString = HorizontalExtractString & "CrossJoin|"
                                        HorizontalExtractString = HorizontalExtractString & "(|"

                                        Dim IndexItem As Integer
                                        ' Finds the measures' index. If they are absent, the loop
                                        ' ends with IndexItem equal to Count (2 here), which takes
                                        ' the Else branch just like index 1.
                                        For IndexItem = 0 To MoveFromToMembers.Count - 1
                                            If MoveFromToMembers(IndexItem).Equals(BaseMeasureHeirarchy.UniqueName) Then
                                                Exit For
                                            End If
                                        Next

                                        ' Keeps the measures on the same side as in the current
                                        ' table. With hierarchies [Measures] then Product this
                                        ' gives CrossJoin({list}, axis extract string for
                                        ' Product); with Product first, the two arguments swap.
                                        If IndexItem = 0 Then
                                            'the Measures are first
                                            HorizontalExtractString = HorizontalExtractString & "{|"
                                            HorizontalExtractString = HorizontalExtractString & MeasuresList & "|"
                                            HorizontalExtractString = HorizontalExtractString & "}|"

                                            HorizontalExtractString = HorizontalExtractString & ",|"
                                            HorizontalExtractString = HorizontalExtractString & ResultTable.QueryAxisObjects(0).GetExtractString(MoveFromToMembers(MoveFromToMembers.Count - 1))

                                        Else
                                            'the Measures are last
                                            HorizontalExtractString = HorizontalExtractString & ResultTable.QueryAxisObjects(0).GetExtractString(MoveFromToMembers(0))
                                            HorizontalExtractString = HorizontalExtractString & ",|"

                                            HorizontalExtractString = HorizontalExtractString & "{|"
                                            HorizontalExtractString = HorizontalExtractString & MeasuresList & "|"
                                            HorizontalExtractString = HorizontalExtractString & "}|"
                                        End If

                                        HorizontalExtractString = HorizontalExtractString & ")|"

                                    ' Three or more hierarchies: the measures are first, last or
                                    ' somewhere between. Select Case True takes the first case
                                    ' whose test holds.
                                    Case Is > 2

                                        Dim IndexItem As Integer
                                        For IndexItem = 0 To MoveFromToMembers.Count - 1
                                            If MoveFromToMembers(IndexItem).Equals(BaseMeasureHeirarchy.UniqueName) Then
                                                Exit For
                                            End If
                                        Next

                                        Dim MoveToString As String = ""
                                        Select Case True

                                            ' Measures first: the other hierarchies are joined
                                            ' with commas and handed to GetExtractString as one
                                            ' list, giving CrossJoin({list}, that extract).
                                            Case IndexItem = 0

                                                HorizontalExtractString = HorizontalExtractString & "CrossJoin|"
                                                HorizontalExtractString = HorizontalExtractString & "(|"
                                                HorizontalExtractString = HorizontalExtractString & "{|"
                                                HorizontalExtractString = HorizontalExtractString & MeasuresList & "|"
                                                HorizontalExtractString = HorizontalExtractString & "}|"

                                                HorizontalExtractString = HorizontalExtractString & ",|"
                                                For IndexItem = 1 To MoveFromToMembers.Count - 1
                                                    If Not MoveToString = "" Then
                                                        MoveToString = MoveToString & ","
                                                    End If
                                                    MoveToString = MoveToString & MoveFromToMembers(IndexItem)
                                                Next

                                                HorizontalExtractString = HorizontalExtractString & ResultTable.QueryAxisObjects(0).GetExtractString(MoveToString)
                                                HorizontalExtractString = HorizontalExtractString & ")|"

                                            ' Measures last: the first Count-1 hierarchies are
                                            ' combined in the same way, and the measure list goes
                                            ' second.
                                            Case IndexItem = MoveFromToMembers.Count - 1

                                                HorizontalExtractString = HorizontalExtractString & "CrossJoin|"
                                                HorizontalExtractString = HorizontalExtractString & "(|"

                                                For IndexItem = 0 To MoveFromToMembers.Count - 2
                                                    If Not MoveToString = "" Then
                                                        MoveToString = MoveToString & ","
                                                    End If
                                                    MoveToString = MoveToString & MoveFromToMembers(IndexItem)
                                                Next

                                                HorizontalExtractString = HorizontalExtractString & ResultTable.QueryAxisObjects(0).GetExtractString(MoveToString)
                                                HorizontalExtractString = HorizontalExtractString & ",|"

                                                HorizontalExtractString = HorizontalExtractString & "{|"
                                                HorizontalExtractString = HorizontalExtractString & MeasuresList & "|"
                                                HorizontalExtractString = HorizontalExtractString & "}|"

                                                HorizontalExtractString = HorizontalExtractString & ")|"

                                            ' Measures in the middle, or not found (IndexItem =
                                            ' Count): the set is built as nested two-argument
                                            ' CrossJoins. InsertMembers is the innermost pair,
                                            ' made of the first two hierarchies, with the measure
                                            ' list in place of the second when the measures are at
                                            ' index 1.
                                            Case Else

                                                Dim InsertMembers As String

                                                InsertMembers = ""
                                                InsertMembers = InsertMembers & "CrossJoin|"
                                                InsertMembers = InsertMembers & "(|"
                                                InsertMembers = InsertMembers & ResultTable.QueryAxisObjects(0).GetExtractString(MoveFromToMembers(0))
                                                InsertMembers = InsertMembers & ",|"

                                                If IndexItem = 1 Then
                                                    InsertMembers = InsertMembers & "{|"
                                                    InsertMembers = InsertMembers & MeasuresList & "|"
                                                    InsertMembers = InsertMembers & "}|"
                                                Else
                                                    InsertMembers = InsertMembers & ResultTable.QueryAxisObjects(0).GetExtractString(MoveFromToMembers(1))
                                                End If

                                                InsertMembers = InsertMembers & ")|"

                                                ' Count - 3 is at least 0 for these counts. One
                                                ' CrossJoin( is opened for each remaining hierarchy
                                                ' (indexes 2 to Count-1), and each of them then
                                                ' closes one. Four hierarchies with the measures at
                                                ' index 2 give CrossJoin(CrossJoin(CrossJoin(e0,
                                                ' e1), {list}), e3).
                                                IndexItem = MoveFromToMembers.Count() - 3
                                                If IndexItem >= 0 Then

                                                    For ColumnIndex As Integer = 2 To MoveFromToMembers.Count() - 1
                                                        HorizontalExtractString = HorizontalExtractString & "CrossJoin|"
                                                        HorizontalExtractString = HorizontalExtractString & "(|"
                                                    Next

                                                    HorizontalExtractString = HorizontalExtractString & InsertMembers

                                                    For ColumnIndex As Integer = 2 To MoveFromToMembers.Count() - 1

                                                        MoveToString = MoveFromToMembers(ColumnIndex)
                                                        HorizontalExtractString = HorizontalExtractString & ",|"

                                                        ' Each later hierarchy is compared with the
                                                        ' measures' name, so the list fills exactly the
                                                        ' measures' slot and the others keep their extract
                                                        ' strings.
                                                        If MoveToString.Equals(BaseMeasureHeirarchy.UniqueName) Then
                                                            HorizontalExtractString = HorizontalExtractString & "{|"
                                                            HorizontalExtractString = HorizontalExtractString & MeasuresList & "|"
                                                            HorizontalExtractString = HorizontalExtractString & "}|"
                                                        Else
                                                            HorizontalExtractString = HorizontalExtractString & ResultTable.QueryAxisObjects(0).GetExtractString(MoveToString)
                                                        End If

                                                        HorizontalExtractString = HorizontalExtractString & ")|"

                                                    Next
                                                End If

                                        End Select

                                End Select
                            End If

                            ' Axis-0 dimension properties follow the rebuilt set, and are only
                            ' added when a set was built.
                            If Not HorizontalExtractString = "" AndAlso Not DimensionPropertiesString = "" Then
                                HorizontalExtractString = HorizontalExtractString & "DIMENSION PROPERTIES|"
                                HorizontalExtractString = HorizontalExtractString & DimensionPropertiesString & "|"
                            End If
                        End If

                    ' Measures on rows: axis 0 is reused from SupportPageDisplayString. Axis 1 is
                    ' rebuilt from the row hierarchies by the same rules as the column case, with
                    ' QueryAxisObjects(1) supplying the extract strings.
                    Case 1

                        If Not SupportPageDisplayString = "" Then
                            HorizontalExtractString = ""
                            If ResultTable.IsNonEmptyDefinedOnColumn Then
                                HorizontalExtractString = HorizontalExtractString & "NON EMPTY|"
                            End If
                            HorizontalExtractString = HorizontalExtractString & SupportPageDisplayString & "|"
                            If Not DimensionPropertiesString = "" Then
                                HorizontalExtractString = HorizontalExtractString & "DIMENSION PROPERTIES|"
                                HorizontalExtractString = HorizontalExtractString & DimensionPropertiesString & "|"
                            End If
                        End If

                        If Not MeasuresString = "" AndAlso Not MeasuresList = "" Then
                            Dim MoveFromToMembers As New CPStrings

                            ' Row hierarchies in axis order; the branches below repeat the column
                            ' logic, writing into SlicerPageString and reading axis 1.
                            ResultTable.ExtractRowDimensions(MoveFromToMembers, True)
                            SlicerPageString = ""
                            If Not MoveFromToMembers Is Nothing AndAlso MoveFromToMembers.Count > 0 Then

                                If ResultTable.IsNonEmptyDefinedOnRow Then
                                    SlicerPageString = SlicerPageString & "NON EMPTY|"
                                End If

                                Select Case MoveFromToMembers.Count
                                    Case 1
                                        SlicerPageString = SlicerPageString & "{|"
                                        SlicerPageString = SlicerPageString & MeasuresList & "|"
                                        SlicerPageString = SlicerPageString & "}|"

                                    ' Two row hierarchies: the measure list keeps the measures'
                                    ' side of the CrossJoin. If the measures are not found,
                                    ' IndexItem ends at 2 and the Else branch puts the list
                                    ' second.
                                    Case 2
                                        SlicerPageString = SlicerPageString & "CrossJoin|"
                                        SlicerPageString = SlicerPageString & "(|"

                                        Dim IndexItem As Integer
                                        For IndexItem = 0 To MoveFromToMembers.Count - 1
                                            If MoveFromToMembers(IndexItem).Equals(BaseMeasureHeirarchy.UniqueName) Then
                                                Exit For
                                            End If
                                        Next

                                        If IndexItem = 0 Then
                                            SlicerPageString = SlicerPageString & "{|"
                                            SlicerPageString = SlicerPageString & MeasuresList & "|"
                                            SlicerPageString = SlicerPageString & "}|"

                                            SlicerPageString = SlicerPageString & ",|"
                                            SlicerPageString = SlicerPageString & ResultTable.QueryAxisObjects(1).GetExtractString(MoveFromToMembers(MoveFromToMembers.Count - 1))
                                        Else
                                            SlicerPageString = SlicerPageString & ResultTable.QueryAxisObjects(1).GetExtractString(MoveFromToMembers(0))
                                            SlicerPageString = SlicerPageString & ",|"
                                            SlicerPageString = SlicerPageString & "{|"
                                            SlicerPageString = SlicerPageString & MeasuresList & "|"
                                            SlicerPageString = SlicerPageString & "}|"
                                        End If

                                        SlicerPageString = SlicerPageString & ")|"

                                    ' Same first, last and middle split as for the columns.
                                    Case Is > 2

                                        Dim IndexItem As Integer
                                        For IndexItem = 0 To MoveFromToMembers.Count - 1
                                            If MoveFromToMembers(IndexItem).Equals(BaseMeasureHeirarchy.UniqueName) Then
                                                Exit For
                                            End If
                                        Next


                                        Dim MoveToString As String = ""
                                        Select Case True

                                            Case IndexItem = 0
                                                SlicerPageString = SlicerPageString & "CrossJoin|"
                                                SlicerPageString = SlicerPageString & "(|"
                                                SlicerPageString = SlicerPageString & "{|"
                                                SlicerPageString = SlicerPageString & MeasuresList & "|"
                                                SlicerPageString = SlicerPageString & "}|"

                                                SlicerPageString = SlicerPageString & ",|"
                                                For IndexItem = 1 To MoveFromToMembers.Count - 1
                                                    If Not MoveToString = "" Then
                                                        MoveToString = MoveToString & ","
                                                    End If
                                                    MoveToString = MoveToString & MoveFromToMembers(IndexItem)
                                                Next

                                                SlicerPageString = SlicerPageString & ResultTable.QueryAxisObjects(1).GetExtractString(MoveToString)

                                                SlicerPageString = SlicerPageString & ")|"

                                            Case IndexItem = MoveFromToMembers.Count - 1

                                                SlicerPageString = SlicerPageString & "CrossJoin|"
                                                SlicerPageString = SlicerPageString & "(|"

                                                For IndexItem = 0 To MoveFromToMembers.Count - 2
                                                    If Not MoveToString = "" Then
                                                        MoveToString = MoveToString & ","
                                                    End If
                                                    MoveToString = MoveToString & MoveFromToMembers(IndexItem)
                                                Next

                                                SlicerPageString = SlicerPageString & ResultTable.QueryAxisObjects(1).GetExtractString(MoveToString)
                                                SlicerPageString = SlicerPageString & ",|"

                                                SlicerPageString = SlicerPageString & "{|"
                                                SlicerPageString = SlicerPageString & MeasuresList & "|"
                                                SlicerPageString = SlicerPageString & "}|"

                                                SlicerPageString = SlicerPageString & ")|"
                                            ' Nested CrossJoins as for the columns. Three row
                                            ' hierarchies with the measures at index 1 give
                                            ' CrossJoin(CrossJoin(e0, {list}), e2), since only one
                                            ' CrossJoin( is opened before InsertMembers.
                                            Case Else

                                                Dim InsertMembers As String

                                                InsertMembers = ""
                                                InsertMembers = InsertMembers & "CrossJoin|"
                                                InsertMembers = InsertMembers & "(|"
                                                InsertMembers = InsertMembers & ResultTable.QueryAxisObjects(1).GetExtractString(MoveFromToMembers(0))
                                                InsertMembers = InsertMembers & ",|"

                                                If IndexItem = 1 Then
                                                    InsertMembers = InsertMembers & "{|"
                                                    InsertMembers = InsertMembers & MeasuresList & "|"
                                                    InsertMembers = InsertMembers & "}|"
                                                Else
                                                    InsertMembers = InsertMembers & ResultTable.QueryAxisObjects(1).GetExtractString(MoveFromToMembers(1))
                                                End If

                                                InsertMembers = InsertMembers & ")|"

                                                IndexItem = MoveFromToMembers.Count() - 3
                                                If IndexItem >= 0 Then

                                                    For ColumnIndex As Integer = 2 To MoveFromToMembers.Count() - 1
                                                        SlicerPageString = SlicerPageString & "CrossJoin|"
                                                        SlicerPageString = SlicerPageString & "(|"
                                                    Next

                                                    SlicerPageString = SlicerPageString & InsertMembers

                                                    For ColumnIndex As Integer = 2 To MoveFromToMembers.Count() - 1

                                                        MoveToString = MoveFromToMembers(ColumnIndex)
                                                        SlicerPageString = SlicerPageString & ",|"

                                                        If MoveToString.Equals(BaseMeasureHeirarchy.UniqueName) Then
                                                            SlicerPageString = SlicerPageString & "{|"
                                                            SlicerPageString = SlicerPageString & MeasuresList & "|"
                                                            SlicerPageString = SlicerPageString & "}|"
                                                        Else
                                                            SlicerPageString = SlicerPageString & ResultTable.QueryAxisObjects(1).GetExtractString(MoveToString)
                                                        End If

                                                        SlicerPageString = SlicerPageString & ")|"

                                                    Next
                                                End If

                                        End Select

                                End Select
                            End If

                            ' Row dimension properties follow the rebuilt row set, and only when
                            ' that set exists.
                            If Not SlicerPageString = "" AndAlso Not CellsPropetiesString = "" Then
                                SlicerPageString = SlicerPageString & "DIMENSION PROPERTIES|"
                                SlicerPageString = SlicerPageString & CellsPropetiesString & "|"
                            End If
                        End If

                End Select

                ' Axis 0 is required. Axis 1 may be empty, in which case the query has a single
                ' axis.
                If HorizontalExtractString = "" Then
                    Exit Sub
                End If

                ' The WITH section keeps this order: the table's own definitions, then the named
                ' set, then the captions set and the difference members. The members therefore
                ' come after the set whose name they use. WITH| is written once, by whichever part
                ' is present first.
                SliceExtractString = ""
                If Not ResultTable.WithClause = "" Then
                    SliceExtractString = SliceExtractString & "WITH|"
                    SliceExtractString = SliceExtractString & ResultTable.WithClause
                    SliceExtractString = SliceExtractString & "|"
                End If

                If Not WithClause = "" Then
                    If SliceExtractString = "" Then
                        SliceExtractString = SliceExtractString & "WITH|"
                    End If
                    SliceExtractString = SliceExtractString & WithClause
                    SliceExtractString = SliceExtractString & "|"
                End If

                If Not MeasuresCaptionsSet = "" Then
                    If SliceExtractString = "" Then
                        SliceExtractString = SliceExtractString & "WITH|"
                    End If
                    SliceExtractString = SliceExtractString & MeasuresCaptionsSet
                    SliceExtractString = SliceExtractString & "|"
                End If

                If Not DifferenceSet = "" Then
                    If SliceExtractString = "" Then
                        SliceExtractString = SliceExtractString & "WITH|"
                    End If
                    SliceExtractString = SliceExtractString & DifferenceSet
                    SliceExtractString = SliceExtractString & "|"
                End If

                If Not SliceExtractString = "" Then
                    ' GetWithMdx is applied only when some WITH text exists; the SELECT part is
                    ' appended after its result.
                    SliceExtractString = GetWithMdx(SliceExtractString)
                End If

                ' Axis 0 always exists here, while axis 1 and its comma are added only for a
                ' non-empty row set. The FROM cube and any WHERE slicer come from the table, so
                ' the new query keeps the current cube and filter.
                SliceExtractString = SliceExtractString & "SELECT|"
                SliceExtractString = SliceExtractString & HorizontalExtractString
                SliceExtractString = SliceExtractString & "|"
                SliceExtractString = SliceExtractString & "ON AXIS(0)|"

                If Not SlicerPageString = "" Then
                    SliceExtractString = SliceExtractString & "," & "|"
                    SliceExtractString = SliceExtractString & SlicerPageString
                    SliceExtractString = SliceExtractString & "|"
                    SliceExtractString = SliceExtractString & "ON AXIS(1)|"
                End If

                SliceExtractString = SliceExtractString & "FROM|"
                SliceExtractString = SliceExtractString & ResultTable.CubeName & "|"

                If Not ResultTable.WhereClause = "" Then
                    SliceExtractString = SliceExtractString & "WHERE|"
                    SliceExtractString = SliceExtractString & ResultTable.WhereClause
                End If

                ' OptimizeMdxCommand receives the whole "|"-tokenised query. CELL PROPERTIES is
                ' appended afterwards on its own lines, so it does not pass through that step.
                SliceExtractString = OptimizeMdxCommand(SliceExtractString)

                If Not ResultTable.CellPropertiesClause = "" Then
                    SliceExtractString = SliceExtractString & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & ResultTable.CellPropertiesClause
                End If

                ' The handler keeps one internal base history entry: any previous one is dropped,
                ' and a new one of type AllMeasuresCPTable is created with the same parent as
                ' mvarQueryHistories.
                If Not mvarQueryInternalBase Is Nothing Then
                    mvarQueryInternalBase = Nothing
                End If

                mvarQueryInternalBase = New AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, AdomdInterop.Solutions.InternalDrillTypeEnum.AllMeasuresCPTable)
                ' ShortName and ItemUniqueName mark the entry as covering all measures. The
                ' friendly name is the percent-difference resource text, with its parenthesised
                ' all-measures part replaced by the short name.
                mvarQueryInternalBase.ShortName = My.Resources.CubePlayerLocalization.MEASURE_ALL
                mvarQueryInternalBase.ItemUniqueName = "[All Measures]"
                mvarQueryInternalBase.FriendlyName = Replace(My.Resources.CubePlayerLocalization.MEASURE_DIFFERENCE_CALCULATIONS_PERCENT, _
                            "(" & My.Resources.CubePlayerLocalization.MEASURE_ALL & ")", "(" & mvarQueryInternalBase.ShortName & ")")

                ' With the test flag on and table operations present, the query built so far is
                ' stored as TableOperationsBaseMDX, in both the style and the property. The start
                ' of this handler reads it on the next run, so later runs start from this query as
                ' it was before AdditionalRowsAndColumnsCalculation. That call then returns the
                ' query that is actually executed.
                If TestingMod_SumAndAverage = True Then
                    If ResultTable.TableOperationsList.Count > 0 Then
                        Me.IQueryTableStyle.SetValue("TableOperationsBaseMDX", SliceExtractString)
                        Me.TableOperationsBaseMDX = SliceExtractString
                        SliceExtractString = AdditionalRowsAndColumnsCalculation(Nothing, Nothing, ResultTable, SliceExtractString)
                    End If
                End If


                ' Execution is skipped when the final string is empty.
                If Not SliceExtractString = "" Then
                    Me.ExecuteInternalQuery(SliceExtractString, False)
                End If

            Catch ex As Exception
                ' An exception from any step, such as the name lookups, query building or
                ' execution, is shown in a message box, and no step after it runs.
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            End Try
        End Sub

    End Class
End Namespace
