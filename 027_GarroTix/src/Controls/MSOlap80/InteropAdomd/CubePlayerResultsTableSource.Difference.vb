' Adds three calculated measures for each measure in the result and then runs the rebuilt query.
' Diff-S is the change from the previous member of one dimension, Diff-% is the percent change and
' Diff-I is the ratio. The handler first picks a source result. It then writes MDX formula
' templates with placeholders and fills them in once member, dimension and set names are known.
' Next it rebuilds the axis that holds the measures so the new members follow each measure, and
' keeps the other axis as it was. Finally it joins WITH, SELECT, FROM and WHERE text with '|'
' separators, then optimizes and executes it, or stops early when any name or axis cannot be
' produced.
#Region " Imports "

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Strings

#End Region

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerResultsTableSource
        Inherits CubePlayerTableSource

#Region " Public Methods "

        ''' <summary>
        ''' Occurs when the user clicks on Difference menu item.
        ''' </summary>
        Public NotOverridable Overrides Sub OnDifference(sender As Object, e As EventArgs)

            ' Holds the measures to show on the measures axis. Each source measure name is
            ' followed by its three new member names, and the pieces are separated by ",|", for
            ' example "A,|A-S,|A-%,|A-I,|B,|…".
            Dim MeasuresList As String
            ' Collects the calculated member definitions for every measure. Each definition ends
            ' with "|". They still contain the SET_| placeholder until the set name is known after
            ' the loop.
            Dim LastRowWithList As String

            MeasuresList = ""
            LastRowWithList = ""

            Dim WithSelect As String

            Dim RowDimsPropertiesString As String, ColumnDimsPropertiesString As String
            Dim RowsDimensionExtractString As String, ColumnsDimensionExtractString As String

            RowDimsPropertiesString = ""
            ColumnDimsPropertiesString = ""

            RowsDimensionExtractString = ""
            ColumnsDimensionExtractString = ""

            Dim MeasureObject As QueryContext.QueryMeasure
            Dim DiffSOneMeasureCaption As String, DiffPOneMeasureCaption As String, DiffIOneMeasureCaption As String

            Dim DimensionObject As Server.Heirarchy

            Dim PossibleDimensions As CPStrings

            ' MeasureAxisSet first holds the Diff-I member definition inside the loop. After the
            ' loop it is reused for the unique name of the difference set, once its member text
            ' has already been copied into LastRowWithList.
            Dim MeasuresExtractSet As String, MeasuresWithSet As String, WithClause As String, MeasureAxisSet As String

            Dim MeasuresCommand As String

            Dim MeasureHierarchy As Server.Heirarchy
            ' After a VB For loop that runs to the end without Exit For, this counter equals
            ' PossibleDimensions.Count. So a list that lacks the measure hierarchy is treated like
            ' one where measures are not first.
            Dim Dimension1Position As Integer

            ' These stay Nothing when the matching axis does not exist. In VB, comparing Nothing
            ' with "" using = or <> treats it as an empty string, so the later checks work without
            ' explicit initialisation.
            Dim OpeningRowsSetName As String, OpeningColumnsSetName As String

            Try

                Dim ResultTable As QueryContext.QueryTableResult
                ' When table operations exist and a base MDX was saved in the style, the
                ' differences are built from that base query instead of the displayed result. This
                ' keeps added rows and columns out of the new calculation.
                If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not (String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX"))) Then

                    Dim TableOperationsBaseMDX As String

                    TableOperationsBaseMDX = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")

                    Dim SelectedCube As Server.Cube = QueryTableResult.SelectedCube
                    ' Rebuilds a result object from the saved MDX with the current row and column
                    ' hierarchies. Display mode and the operations list are then copied so the
                    ' rebuilt result behaves like the displayed one.
                    ResultTable = New QueryContext.QueryTableResult(SelectedCube, TableOperationsBaseMDX, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)

                    ResultTable.DisplayMode = QueryTableResult.DisplayMode
                    ResultTable.TableOperationsList = QueryTableResult.TableOperationsList

                    'Add only measures from working query that not contain operations comment
                    Try
                        ' Copies only measures whose captions do not contain the sum or average
                        ' markers. Calculated totals from earlier table operations therefore do
                        ' not get difference members of their own.
                        For Each itm As QueryContext.QueryMeasure In QueryTableResult.QueryMeasures
                            If Not itm.MeasureCaption.Contains(SUMA_STRING) AndAlso _
                               Not itm.MeasureCaption.Contains(AVG_STRING) Then
                                ResultTable.QueryMeasures.Add(itm)
                            End If
                        Next
                    Catch ex As Exception

                    End Try

                Else

                    ' Without saved table-operations MDX, the current result is used directly,
                    ' including all its measures.
                    ResultTable = QueryTableResult

                End If


                ' With no measures there is nothing to difference, so the handler returns without
                ' running a query.
                If ResultTable.QueryMeasures Is Nothing Then
                    Exit Sub
                End If

                If ResultTable.QueryMeasures.Count <= 0 Then
                    Exit Sub
                End If

                ' Axis object 0 is the column axis and 1 is the row axis. Each gives its set text
                ' without dimension properties, plus the properties clause appended later after
                ' DIMENSION PROPERTIES.
                If ResultTable.QueryAxisObjects.Count > 0 Then
                    OpeningColumnsSetName = ResultTable.QueryAxisObjects(0).NoDimensionPropertiesString
                    ColumnDimsPropertiesString = ColumnDimsPropertiesString & ResultTable.QueryAxisObjects(0).DimensionPropertiesString(True)
                End If

                If ResultTable.QueryAxisObjects.Count > 1 Then
                    OpeningRowsSetName = ResultTable.QueryAxisObjects(1).NoDimensionPropertiesString
                    RowDimsPropertiesString = RowDimsPropertiesString & ResultTable.QueryAxisObjects(1).DimensionPropertiesString(True)
                End If

                ' A query always needs a column axis. If there is no axis object 0, the name is
                ' Nothing, which compares equal to "", and the handler stops here.
                If OpeningColumnsSetName = "" Then Exit Sub

                DiffSOneMeasureCaption = ""
                DiffPOneMeasureCaption = ""
                DiffIOneMeasureCaption = ""

                DimensionObject = Nothing
                ' The differences run along the first dimension on the same axis as the measures:
                ' columns for position 0, rows for position 1. Any other position leaves
                ' DimensionObject empty and ends the handler.
                Select Case ResultTable.MeasuresAxisPosition
                    Case 0
                        DimensionObject = ResultTable.GetFirstColumnDimension(True)
                    Case 1
                        DimensionObject = ResultTable.GetFirstRowDimension(True)
                End Select

                If DimensionObject Is Nothing Then Exit Sub

                MeasuresList = ""

                For Each MeasureObject In ResultTable.QueryMeasures

                    MeasuresExtractSet = ""
                    MeasuresWithSet = ""
                    MeasureAxisSet = ""

                    ' The original measure is listed before its three difference members, so each
                    ' measure sits next to its own differences on the axis.
                    If MeasuresList <> "" Then MeasuresList = MeasuresList & ",|"
                    MeasuresList = MeasuresList & MeasureObject.MeasureName

                    ' Example: caption "Sales" becomes "Sales Diff-S", and GetMemberUniqueName
                    ' turns it into a member name under [Measures] for this result. An empty
                    ' return aborts the whole operation, so no partial query is run.
                    DiffSOneMeasureCaption = MeasureObject.MeasureCaption
                    DiffSOneMeasureCaption = DiffSOneMeasureCaption & " " & "Diff-S"
                    DiffSOneMeasureCaption = GetMemberUniqueName("[Measures]", DiffSOneMeasureCaption, ResultTable)

                    If DiffSOneMeasureCaption = "" Then
                        Exit Sub
                    End If

                    DiffPOneMeasureCaption = MeasureObject.MeasureCaption
                    DiffPOneMeasureCaption = DiffPOneMeasureCaption & " " & "Diff-%"
                    DiffPOneMeasureCaption = GetMemberUniqueName("[Measures]", DiffPOneMeasureCaption, ResultTable)

                    If DiffPOneMeasureCaption = "" Then
                        Exit Sub
                    End If

                    DiffIOneMeasureCaption = MeasureObject.MeasureCaption
                    DiffIOneMeasureCaption = DiffIOneMeasureCaption & " " & "Diff-I"
                    DiffIOneMeasureCaption = GetMemberUniqueName("[Measures]", DiffIOneMeasureCaption, ResultTable)

                    If DiffIOneMeasureCaption = "" Then
                        Exit Sub
                    End If


                    '***
                    If MeasuresList <> "" Then MeasuresList = MeasuresList & ",|"
                    ' The three new members are added in a fixed order (S, %, I). This order
                    ' matches the order their definitions are appended to LastRowWithList below.
                    MeasuresList = MeasuresList & DiffSOneMeasureCaption
                    MeasuresList = MeasuresList & ",|" & DiffPOneMeasureCaption
                    MeasuresList = MeasuresList & ",|" & DiffIOneMeasureCaption
                    '***

                    '***
                    MeasuresExtractSet = MeasuresExtractSet & "'|"

                    ' SET_| is the difference set, and Rank of the current member in it is 1-based
                    ' while Item is 0-based. So Item(Rank-1) is the current member's tuple and
                    ' Item(Rank-2) the previous one. Example: previous 80, current 100 gives
                    ' Diff-S = 100 - 80 = 20, and a previous value of 0 yields NULL.
                    MeasuresExtractSet = MeasuresExtractSet & "IIF((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|)=0,NULL,|"
                    MeasuresExtractSet = MeasuresExtractSet & "(SET_|.Item(Rank ((DIMENSION_|.CurrentMember),SET_|)-1),MEASURE_|)|"

                    MeasuresExtractSet = MeasuresExtractSet & "-|"

                    MeasuresExtractSet = MeasuresExtractSet & "(SET_|.Item(Rank ((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|)|"

                    MeasuresExtractSet = MeasuresExtractSet & ")|"

                    MeasuresExtractSet = MeasuresExtractSet & "'|"

                    ' A format string is copied onto Diff-S only for SsasAmo servers and only when
                    ' the measure has one. Otherwise Diff-S carries no FORMAT_STRING.
                    If ResultTable.SelectedCube.ServerType = Server.OlapServerType.SsasAmo Then
                        If MeasureObject.FormatString <> "" Then
                            MeasuresExtractSet = MeasuresExtractSet & ",FORMAT_STRING= '" & MeasureObject.FormatString & "'"
                        End If
                    End If

                    ' The measure and dimension placeholders are filled per measure here. SET_|
                    ' stays in place because the set's unique name is only computed after the
                    ' loop.
                    MeasuresExtractSet = Replace(MeasuresExtractSet, "MEASURE_|", MeasureObject.MeasureName)
                    MeasuresExtractSet = Replace(MeasuresExtractSet, "DIMENSION_|", DimensionObject.UniqueName)

                    ' Prefixes "MEMBER|name|AS|" so the quoted formula becomes a calculated member
                    ' definition for the WITH section.
                    MeasuresExtractSet = "MEMBER" & "|" & DiffSOneMeasureCaption & "|" & "AS" & "|" & MeasuresExtractSet

                    MeasuresWithSet = MeasuresWithSet & "'|"

                    ' Diff-% is current / previous - 1 with the same zero guard. Example: 100 / 80
                    ' - 1 = 0.25, shown as 25% by the PERCENT format below.
                    MeasuresWithSet = MeasuresWithSet & "IIF((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|)=0,NULL,|"
                    MeasuresWithSet = MeasuresWithSet & "(((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-1),MEASURE_|)/|"
                    MeasuresWithSet = MeasuresWithSet & "(SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|)-1)))|"

                    MeasuresWithSet = MeasuresWithSet & "'|"

                    MeasuresWithSet = MeasuresWithSet & ",FORMAT_STRING='PERCENT'|"

                    MeasuresWithSet = Replace(MeasuresWithSet, "MEASURE_|", MeasureObject.MeasureName)
                    MeasuresWithSet = Replace(MeasuresWithSet, "DIMENSION_|", DimensionObject.UniqueName)

                    MeasuresWithSet = "MEMBER" & "|" & DiffPOneMeasureCaption & "|" & "AS" & "|" & MeasuresWithSet


                    MeasureAxisSet = MeasureAxisSet & "'|"
                    ' Diff-I is the plain ratio current / previous, without the -1. Example: 100 /
                    ' 80 = 1.25, formatted with two decimals as 1.25.
                    MeasureAxisSet = MeasureAxisSet & "IIF((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|)=0,NULL,|"
                    MeasureAxisSet = MeasureAxisSet & "(((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-1),MEASURE_|)/|"
                    MeasureAxisSet = MeasureAxisSet & "(SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|))))|"

                    MeasureAxisSet = MeasureAxisSet & "'|"

                    MeasureAxisSet = MeasureAxisSet & ",FORMAT_STRING='#,0.00'|"

                    MeasureAxisSet = Replace(MeasureAxisSet, "MEASURE_|", MeasureObject.MeasureName)
                    MeasureAxisSet = Replace(MeasureAxisSet, "DIMENSION_|", DimensionObject.UniqueName)

                    MeasureAxisSet = "MEMBER" & "|" & DiffIOneMeasureCaption & "|" & "AS" & "|" & MeasureAxisSet
                    '******

                    LastRowWithList = LastRowWithList & MeasuresExtractSet & "|"
                    LastRowWithList = LastRowWithList & MeasuresWithSet & "|"
                    LastRowWithList = LastRowWithList & MeasureAxisSet & "|"

                Next

                ' Reaching here with an empty list means no member definitions were produced, so
                ' there is nothing to calculate and no query is built.
                If LastRowWithList = "" Then Exit Sub

                WithClause = ""

                WithSelect = ""

                ColumnsDimensionExtractString = ""
                RowsDimensionExtractString = ""

                MeasureAxisSet = ""
                ' Defines a named set of the difference dimension's members as they appear on the
                ' measures axis, using Extract over Axis(0) or Axis(1). Rank and Item in the
                ' member formulas walk this set, so "previous" follows axis order.
                Select Case ResultTable.MeasuresAxisPosition
                    Case 0

                        MeasureAxisSet = MeasureAxisSet & "CubePlayerColumnDifferenceSet"

                        ' GetSetUniqueName returns the set name to use for this result. An empty
                        ' name ends the handler before any query is run.
                        MeasureAxisSet = GetSetUniqueName(MeasureAxisSet, ResultTable)

                        If MeasureAxisSet = "" Then Exit Sub

                        WithSelect = WithSelect & "SET|"
                        WithSelect = WithSelect & MeasureAxisSet & "|"
                        WithSelect = WithSelect & "AS" & "|"
                        WithSelect = WithSelect & "'|"
                        WithSelect = WithSelect & "Extract ( Axis(0) , " & DimensionObject.UniqueName & ")|"
                        WithSelect = WithSelect & "'|"

                    Case 1

                        MeasureAxisSet = MeasureAxisSet & "CubePlayerRowDifferenceSet"

                        MeasureAxisSet = GetSetUniqueName(MeasureAxisSet, ResultTable)

                        If MeasureAxisSet = "" Then Exit Sub

                        WithSelect = WithSelect & "SET|"
                        WithSelect = WithSelect & MeasureAxisSet & "|"
                        WithSelect = WithSelect & "AS" & "|"
                        WithSelect = WithSelect & "'|"
                        WithSelect = WithSelect & "Extract ( Axis(1) , " & DimensionObject.UniqueName & ")|"
                        WithSelect = WithSelect & "'|"

                End Select

                ' Now that the set name is known, every SET_| in the collected definitions is
                ' replaced in one pass.
                LastRowWithList = Replace(LastRowWithList, "SET_|", MeasureAxisSet)

                MeasureHierarchy = Nothing
                ' The measure hierarchy's unique name is needed below to find where measures sit
                ' among the axis dimensions. Without it the axis cannot be rebuilt, so the handler
                ' stops.
                MeasureHierarchy = ResultTable.SelectedCube.MeasureHeirarchy
                If MeasureHierarchy Is Nothing Then Exit Sub

                Select Case ResultTable.MeasuresAxisPosition
                    Case 0

                        ' With measures on columns, the row axis is reused unchanged. It gets
                        ' optional NON EMPTY, the original set and its dimension properties.
                        If OpeningRowsSetName <> "" Then

                            RowsDimensionExtractString = ""

                            If ResultTable.IsNonEmptyDefinedOnRow Then RowsDimensionExtractString = RowsDimensionExtractString & "NON EMPTY|"

                            RowsDimensionExtractString = RowsDimensionExtractString & OpeningRowsSetName & "|"

                            If RowDimsPropertiesString <> "" Then
                                RowsDimensionExtractString = RowsDimensionExtractString & "DIMENSION PROPERTIES|"
                                RowsDimensionExtractString = RowsDimensionExtractString & RowDimsPropertiesString & "|"
                            End If

                        End If

                        If OpeningColumnsSetName <> "" And MeasuresList <> "" Then

                            PossibleDimensions = New CPStrings
                            ' Fills PossibleDimensions from the column axis. Its entries are
                            ' compared with the measure hierarchy name below, and their count and
                            ' the position of the measures choose how the CrossJoin is nested.
                            ResultTable.ExtractColumnDimensions(PossibleDimensions, True)

                            ColumnsDimensionExtractString = ""

                            If PossibleDimensions IsNot Nothing AndAlso PossibleDimensions.Count > 0 Then

                                If ResultTable.IsNonEmptyDefinedOnColumn Then ColumnsDimensionExtractString = ColumnsDimensionExtractString & "NON EMPTY|"

                                ' The measures part of the axis is replaced by {MeasuresList}, so
                                ' the new members appear. Other dimensions are rebuilt through
                                ' GetExtractString from axis object 0.
                                Select Case PossibleDimensions.Count

                                    Case 1
                                        ColumnsDimensionExtractString = ColumnsDimensionExtractString & "{|"
                                        ColumnsDimensionExtractString = ColumnsDimensionExtractString & MeasuresList & "|"
                                        ColumnsDimensionExtractString = ColumnsDimensionExtractString & "}|"

                                    Case 2

                                        ColumnsDimensionExtractString = ColumnsDimensionExtractString & "CrossJoin|"
                                        ColumnsDimensionExtractString = ColumnsDimensionExtractString & "(|"

                                        ' Finds the index of the measure hierarchy. If it is
                                        ' first, the measures set goes first in the CrossJoin;
                                        ' otherwise, including when it is not found, it goes
                                        ' second.
                                        For Dimension1Position = 0 To PossibleDimensions.Count - 1
                                            If PossibleDimensions.Item(Dimension1Position).Equals(MeasureHierarchy.UniqueName) Then
                                                Exit For
                                            End If
                                        Next

                                        If Dimension1Position = 0 Then
                                            ColumnsDimensionExtractString = ColumnsDimensionExtractString & "{|"
                                            ColumnsDimensionExtractString = ColumnsDimensionExtractString & MeasuresList & "|"
                                            ColumnsDimensionExtractString = ColumnsDimensionExtractString & "}|"
                                            ColumnsDimensionExtractString = ColumnsDimensionExtractString & ",|"
                                            ColumnsDimensionExtractString = ColumnsDimensionExtractString & ResultTable.QueryAxisObjects(0).GetExtractString(PossibleDimensions.Item(PossibleDimensions.Count - 1))
                                        Else
                                            ColumnsDimensionExtractString = ColumnsDimensionExtractString & ResultTable.QueryAxisObjects(0).GetExtractString(PossibleDimensions.Item(0))
                                            ColumnsDimensionExtractString = ColumnsDimensionExtractString & ",|"
                                            ColumnsDimensionExtractString = ColumnsDimensionExtractString & "{|"
                                            ColumnsDimensionExtractString = ColumnsDimensionExtractString & MeasuresList & "|"
                                            ColumnsDimensionExtractString = ColumnsDimensionExtractString & "}|"
                                        End If

                                        ColumnsDimensionExtractString = ColumnsDimensionExtractString & ")|"

                                    ' Three or more dimensions need one of three layouts: measures
                                    ' first, measures last, or measures in the middle. The middle
                                    ' case uses nested CrossJoins.
                                    Case Is > 2
                                        Dim iPossibleDimension As Integer

                                        For Dimension1Position = 0 To PossibleDimensions.Count - 1
                                            If PossibleDimensions.Item(Dimension1Position).Equals(MeasureHierarchy.UniqueName) Then
                                                Exit For
                                            End If
                                        Next

                                        Dim CrossJoinDimenionsExtractString As String = ""

                                        Const OTHER_DIMS_ONTROL_VALUE As Boolean = True

                                        ' Comparing the constant True with (Dimension1Position =
                                        ' 0) turns this Select into a two-way branch on whether
                                        ' the measure hierarchy is first.
                                        Select Case OTHER_DIMS_ONTROL_VALUE = (Dimension1Position = 0)

                                            Case True

                                                'MEASURES ON AXIS(0) (columns)
                                                ColumnsDimensionExtractString = ColumnsDimensionExtractString & "CrossJoin|"
                                                ColumnsDimensionExtractString = ColumnsDimensionExtractString & "(|"
                                                ColumnsDimensionExtractString = ColumnsDimensionExtractString & "{|"
                                                ColumnsDimensionExtractString = ColumnsDimensionExtractString & MeasuresList & "|"
                                                ColumnsDimensionExtractString = ColumnsDimensionExtractString & "}|"
                                                ColumnsDimensionExtractString = ColumnsDimensionExtractString & ",|"

                                                ' The remaining dimension names are joined with
                                                ' plain commas into one string. Example: "D1,D2",
                                                ' which GetExtractString receives as a single
                                                ' argument.
                                                For iPossibleDimension = 1 To PossibleDimensions.Count - 1

                                                    If CrossJoinDimenionsExtractString <> "" Then CrossJoinDimenionsExtractString = CrossJoinDimenionsExtractString & ","

                                                    CrossJoinDimenionsExtractString = CrossJoinDimenionsExtractString & PossibleDimensions.Item(iPossibleDimension)

                                                Next

                                                ColumnsDimensionExtractString = ColumnsDimensionExtractString & ResultTable.QueryAxisObjects(0).GetExtractString(CrossJoinDimenionsExtractString)

                                                ColumnsDimensionExtractString = ColumnsDimensionExtractString & ")|"

                                            Case False

                                                ' Measures last: the preceding dimensions go through
                                                ' one GetExtractString call, and {MeasuresList} is
                                                ' cross-joined after them.
                                                If Dimension1Position = PossibleDimensions.Count - 1 Then

                                                    'MEASURES ON AXIS(0) (columns)
                                                    ColumnsDimensionExtractString = ColumnsDimensionExtractString & "CrossJoin|"
                                                    ColumnsDimensionExtractString = ColumnsDimensionExtractString & "(|"

                                                    For iPossibleDimension = 0 To PossibleDimensions.Count - 2

                                                        If CrossJoinDimenionsExtractString <> "" Then CrossJoinDimenionsExtractString = CrossJoinDimenionsExtractString & ","

                                                        CrossJoinDimenionsExtractString = CrossJoinDimenionsExtractString & PossibleDimensions.Item(iPossibleDimension)

                                                    Next

                                                    ColumnsDimensionExtractString = ColumnsDimensionExtractString & ResultTable.QueryAxisObjects(0).GetExtractString(CrossJoinDimenionsExtractString)
                                                    ColumnsDimensionExtractString = ColumnsDimensionExtractString & ",|"

                                                    ColumnsDimensionExtractString = ColumnsDimensionExtractString & "{|"
                                                    ColumnsDimensionExtractString = ColumnsDimensionExtractString & MeasuresList & "|"
                                                    ColumnsDimensionExtractString = ColumnsDimensionExtractString & "}|"

                                                    ColumnsDimensionExtractString = ColumnsDimensionExtractString & ")|"

                                                Else

                                                    ' Measures in the middle, or not found: builds the
                                                    ' innermost CrossJoin of dimension 0 with dimension
                                                    ' 1, or with the measures set when the measures are
                                                    ' at index 1.
                                                    Dim FirstPartExtractString As String

                                                    FirstPartExtractString = ""

                                                    FirstPartExtractString = FirstPartExtractString & "CrossJoin|"
                                                    FirstPartExtractString = FirstPartExtractString & "(|"
                                                    FirstPartExtractString = FirstPartExtractString & ResultTable.QueryAxisObjects(0).GetExtractString(PossibleDimensions.Item(0))
                                                    FirstPartExtractString = FirstPartExtractString & ",|"

                                                    If Dimension1Position = 1 Then
                                                        FirstPartExtractString = FirstPartExtractString & "{|"
                                                        FirstPartExtractString = FirstPartExtractString & MeasuresList & "|"
                                                        FirstPartExtractString = FirstPartExtractString & "}|"
                                                    Else
                                                        FirstPartExtractString = FirstPartExtractString & ResultTable.QueryAxisObjects(0).GetExtractString(PossibleDimensions.Item(1))
                                                    End If

                                                    FirstPartExtractString = FirstPartExtractString & ")|"

                                                    Dim iPositionOfMeasureDimension As Integer = PossibleDimensions.Count - 3

                                                    If iPositionOfMeasureDimension >= 0 Then

                                                        ' Writes one "CrossJoin(" opening for each dimension
                                                        ' from index 2 onward. Each opening is closed below
                                                        ' after its dimension is appended. Example, four
                                                        ' dimensions with measures at 2:
                                                        ' CrossJoin(CrossJoin(CrossJoin(X0,X1),{M}),X3).
                                                        For iPossibleDimension = 2 To PossibleDimensions.Count - 1
                                                            ColumnsDimensionExtractString = ColumnsDimensionExtractString & "CrossJoin|"
                                                            ColumnsDimensionExtractString = ColumnsDimensionExtractString & "(|"
                                                        Next

                                                        ColumnsDimensionExtractString = ColumnsDimensionExtractString & FirstPartExtractString

                                                        ' Each later dimension is added as the right side of
                                                        ' the next enclosing CrossJoin. The measure
                                                        ' hierarchy is swapped for {MeasuresList}, and the
                                                        ' others go through GetExtractString.
                                                        For iPossibleDimension = 2 To PossibleDimensions.Count - 1
                                                            CrossJoinDimenionsExtractString = PossibleDimensions.Item(iPossibleDimension)
                                                            ColumnsDimensionExtractString = ColumnsDimensionExtractString & ",|"
                                                            If CrossJoinDimenionsExtractString.Equals(MeasureHierarchy.UniqueName) Then
                                                                ColumnsDimensionExtractString = ColumnsDimensionExtractString & "{|"
                                                                ColumnsDimensionExtractString = ColumnsDimensionExtractString & MeasuresList & "|"
                                                                ColumnsDimensionExtractString = ColumnsDimensionExtractString & "}|"
                                                            Else
                                                                ColumnsDimensionExtractString = ColumnsDimensionExtractString & ResultTable.QueryAxisObjects(0).GetExtractString(CrossJoinDimenionsExtractString)
                                                            End If
                                                            ColumnsDimensionExtractString = ColumnsDimensionExtractString & ")|"
                                                        Next

                                                    End If
                                                End If

                                        End Select

                                End Select

                                ' Column dimension properties are appended only when an axis
                                ' expression was built, so an empty axis stays empty and the check
                                ' after the Select can end the handler.
                                If ColumnsDimensionExtractString <> "" AndAlso ColumnDimsPropertiesString <> "" Then
                                    ColumnsDimensionExtractString = ColumnsDimensionExtractString & "DIMENSION PROPERTIES|"
                                    ColumnsDimensionExtractString = ColumnsDimensionExtractString & ColumnDimsPropertiesString & "|"
                                End If

                            End If

                        End If

                    ' With measures on rows, the roles swap. The column axis is copied unchanged
                    ' from its original set, and the row axis is rebuilt with the same layouts
                    ' using axis object 1.
                    Case 1
                        ColumnsDimensionExtractString = ""


                        If OpeningColumnsSetName <> "" Then

                            ColumnsDimensionExtractString = ""

                            If ResultTable.IsNonEmptyDefinedOnColumn Then ColumnsDimensionExtractString = ColumnsDimensionExtractString & "NON EMPTY|"

                            ColumnsDimensionExtractString = ColumnsDimensionExtractString & OpeningColumnsSetName & "|"

                            If ColumnDimsPropertiesString <> "" Then
                                ColumnsDimensionExtractString = ColumnsDimensionExtractString & "DIMENSION PROPERTIES|"
                                ColumnsDimensionExtractString = ColumnsDimensionExtractString & ColumnDimsPropertiesString & "|"
                            End If

                        End If

                        If OpeningRowsSetName <> "" And MeasuresList <> "" Then

                            PossibleDimensions = New CPStrings
                            ' Fills PossibleDimensions from the row axis. The entries are matched
                            ' against the measure hierarchy name just as for columns.
                            ResultTable.ExtractRowDimensions(PossibleDimensions, True)

                            RowsDimensionExtractString = ""

                            If PossibleDimensions IsNot Nothing AndAlso PossibleDimensions.Count > 0 Then

                                If ResultTable.IsNonEmptyDefinedOnRow Then RowsDimensionExtractString = RowsDimensionExtractString & "NON EMPTY|"

                                Select Case PossibleDimensions.Count

                                    Case 1
                                        RowsDimensionExtractString = RowsDimensionExtractString & "{|"
                                        RowsDimensionExtractString = RowsDimensionExtractString & MeasuresList & "|"
                                        RowsDimensionExtractString = RowsDimensionExtractString & "}|"

                                    Case 2

                                        RowsDimensionExtractString = RowsDimensionExtractString & "CrossJoin|"
                                        RowsDimensionExtractString = RowsDimensionExtractString & "(|"

                                        For Dimension1Position = 0 To PossibleDimensions.Count - 1
                                            If PossibleDimensions.Item(Dimension1Position).Equals(MeasureHierarchy.UniqueName) Then
                                                Exit For
                                            End If
                                        Next

                                        If Dimension1Position = 0 Then
                                            RowsDimensionExtractString = RowsDimensionExtractString & "{|"
                                            RowsDimensionExtractString = RowsDimensionExtractString & MeasuresList & "|"
                                            RowsDimensionExtractString = RowsDimensionExtractString & "}|"
                                            RowsDimensionExtractString = RowsDimensionExtractString & ",|"
                                            RowsDimensionExtractString = RowsDimensionExtractString & ResultTable.QueryAxisObjects(1).GetExtractString(PossibleDimensions.Item(PossibleDimensions.Count - 1))
                                        Else
                                            RowsDimensionExtractString = RowsDimensionExtractString & ResultTable.QueryAxisObjects(1).GetExtractString(PossibleDimensions.Item(0))
                                            RowsDimensionExtractString = RowsDimensionExtractString & ",|"
                                            RowsDimensionExtractString = RowsDimensionExtractString & "{|"
                                            RowsDimensionExtractString = RowsDimensionExtractString & MeasuresList & "|"
                                            RowsDimensionExtractString = RowsDimensionExtractString & "}|"
                                        End If

                                        RowsDimensionExtractString = RowsDimensionExtractString & ")|"

                                    Case Is > 2
                                        Dim iPossibleDimension As Integer

                                        For Dimension1Position = 0 To PossibleDimensions.Count - 1
                                            If PossibleDimensions.Item(Dimension1Position).Equals(MeasureHierarchy.UniqueName) Then
                                                Exit For
                                            End If
                                        Next

                                        Dim CrossJoinDimenionsExtractString As String = ""

                                        Const OTHER_DIMS_ONTROL_VALUE As Boolean = True

                                        ' Same two-way branch as on columns: true when the measure
                                        ' hierarchy is the first row dimension.
                                        Select Case OTHER_DIMS_ONTROL_VALUE = (Dimension1Position = 0)

                                            Case True

                                                'MEASURES ON AXIS(1) (rows)
                                                RowsDimensionExtractString = RowsDimensionExtractString & "CrossJoin|"
                                                RowsDimensionExtractString = RowsDimensionExtractString & "(|"
                                                RowsDimensionExtractString = RowsDimensionExtractString & "{|"
                                                RowsDimensionExtractString = RowsDimensionExtractString & MeasuresList & "|"
                                                RowsDimensionExtractString = RowsDimensionExtractString & "}|"
                                                RowsDimensionExtractString = RowsDimensionExtractString & ",|"

                                                For iPossibleDimension = 1 To PossibleDimensions.Count - 1

                                                    If CrossJoinDimenionsExtractString <> "" Then CrossJoinDimenionsExtractString = CrossJoinDimenionsExtractString & ","

                                                    CrossJoinDimenionsExtractString = CrossJoinDimenionsExtractString & PossibleDimensions.Item(iPossibleDimension)

                                                Next

                                                RowsDimensionExtractString = RowsDimensionExtractString & ResultTable.QueryAxisObjects(1).GetExtractString(CrossJoinDimenionsExtractString)

                                                RowsDimensionExtractString = RowsDimensionExtractString & ")|"

                                            Case False

                                                ' Measures last on rows: the preceding dimensions go
                                                ' through one GetExtractString call on axis object
                                                ' 1, followed by {MeasuresList}.
                                                If Dimension1Position = PossibleDimensions.Count - 1 Then

                                                    'MEASURES ON AXIS(1) (rows)
                                                    RowsDimensionExtractString = RowsDimensionExtractString & "CrossJoin|"
                                                    RowsDimensionExtractString = RowsDimensionExtractString & "(|"

                                                    For iPossibleDimension = 0 To PossibleDimensions.Count - 2

                                                        If CrossJoinDimenionsExtractString <> "" Then CrossJoinDimenionsExtractString = CrossJoinDimenionsExtractString & ","

                                                        CrossJoinDimenionsExtractString = CrossJoinDimenionsExtractString & PossibleDimensions.Item(iPossibleDimension)

                                                    Next

                                                    RowsDimensionExtractString = RowsDimensionExtractString & ResultTable.QueryAxisObjects(1).GetExtractString(CrossJoinDimenionsExtractString)
                                                    RowsDimensionExtractString = RowsDimensionExtractString & ",|"

                                                    RowsDimensionExtractString = RowsDimensionExtractString & "{|"
                                                    RowsDimensionExtractString = RowsDimensionExtractString & MeasuresList & "|"
                                                    RowsDimensionExtractString = RowsDimensionExtractString & "}|"

                                                    RowsDimensionExtractString = RowsDimensionExtractString & ")|"

                                                Else

                                                    Dim FirstPartExtractString As String

                                                    FirstPartExtractString = ""

                                                    FirstPartExtractString = FirstPartExtractString & "CrossJoin|"

                                                    FirstPartExtractString = FirstPartExtractString & "(|"

                                                    FirstPartExtractString = FirstPartExtractString & ResultTable.QueryAxisObjects(1).GetExtractString(PossibleDimensions.Item(0))

                                                    FirstPartExtractString = FirstPartExtractString & ",|"

                                                    ' The inner CrossJoin takes the measures set as its
                                                    ' second side only when the measure hierarchy is at
                                                    ' index 1.
                                                    If Dimension1Position = 1 Then
                                                        FirstPartExtractString = FirstPartExtractString & "{|"
                                                        FirstPartExtractString = FirstPartExtractString & MeasuresList & "|"
                                                        FirstPartExtractString = FirstPartExtractString & "}|"
                                                    Else
                                                        FirstPartExtractString = FirstPartExtractString & ResultTable.QueryAxisObjects(1).GetExtractString(PossibleDimensions.Item(1))
                                                    End If

                                                    FirstPartExtractString = FirstPartExtractString & ")|"

                                                    Dim iPositionOfMeasureDimension As Integer = PossibleDimensions.Count - 3

                                                    If iPositionOfMeasureDimension >= 0 Then

                                                        ' Opens one CrossJoin per row dimension from index 2
                                                        ' onward. The loop below closes each one after
                                                        ' appending its dimension.
                                                        For iPossibleDimension = 2 To PossibleDimensions.Count - 1
                                                            RowsDimensionExtractString = RowsDimensionExtractString & "CrossJoin|"
                                                            RowsDimensionExtractString = RowsDimensionExtractString & "(|"
                                                        Next

                                                        RowsDimensionExtractString = RowsDimensionExtractString & FirstPartExtractString

                                                        For iPossibleDimension = 2 To PossibleDimensions.Count - 1
                                                            CrossJoinDimenionsExtractString = PossibleDimensions.Item(iPossibleDimension)
                                                            RowsDimensionExtractString = RowsDimensionExtractString & ",|"
                                                            If CrossJoinDimenionsExtractString.Equals(MeasureHierarchy.UniqueName) Then
                                                                RowsDimensionExtractString = RowsDimensionExtractString & "{|"
                                                                RowsDimensionExtractString = RowsDimensionExtractString & MeasuresList & "|"
                                                                RowsDimensionExtractString = RowsDimensionExtractString & "}|"
                                                            Else
                                                                RowsDimensionExtractString = RowsDimensionExtractString & ResultTable.QueryAxisObjects(1).GetExtractString(CrossJoinDimenionsExtractString)
                                                            End If
                                                            RowsDimensionExtractString = RowsDimensionExtractString & ")|"
                                                        Next

                                                    End If
                                                End If

                                        End Select

                                End Select

                                ' Row dimension properties are added only when a row expression
                                ' was built.
                                If RowsDimensionExtractString <> "" AndAlso RowDimsPropertiesString <> "" Then
                                    RowsDimensionExtractString = RowsDimensionExtractString & "DIMENSION PROPERTIES|"
                                    RowsDimensionExtractString = RowsDimensionExtractString & RowDimsPropertiesString & "|"
                                End If

                            End If

                        End If

                End Select

                ' A SELECT needs axis 0. If the column expression could not be built, no query is
                ' run.
                If ColumnsDimensionExtractString = "" Then Exit Sub

                MeasuresCommand = ""

                ' The result's own WITH clause comes first, and "WITH" is written once at most.
                ' The set definition is written before the member definitions that refer to it by
                ' name.
                If ResultTable.WithClause <> "" Then
                    MeasuresCommand = MeasuresCommand & "WITH" & "|"
                    MeasuresCommand = MeasuresCommand & ResultTable.WithClause
                    MeasuresCommand = MeasuresCommand & "|"
                End If

                If MeasureAxisSet <> "" Then
                    If MeasuresCommand = "" Then MeasuresCommand = MeasuresCommand & "WITH" & "|"
                    MeasuresCommand = MeasuresCommand & WithSelect & "|"
                End If

                If MeasuresList <> "" Then
                    If MeasuresCommand = "" Then MeasuresCommand = MeasuresCommand & "WITH" & "|"
                    MeasuresCommand = MeasuresCommand & LastRowWithList & "|"
                End If

                ' Only the WITH section is passed through GetWithMdx, and only when one exists.
                ' The SELECT part is added after it.
                If MeasuresCommand <> "" Then MeasuresCommand = GetWithMdx(MeasuresCommand)

                MeasuresCommand = MeasuresCommand & "SELECT" & "|"
                MeasuresCommand = MeasuresCommand & ColumnsDimensionExtractString & "|"
                MeasuresCommand = MeasuresCommand & "ON AXIS(0)" & "|"

                ' Axis 1 is written only when a row expression exists, so a query with only
                ' columns has just AXIS(0).
                If RowsDimensionExtractString <> "" Then
                    MeasuresCommand = MeasuresCommand & ",|"
                    MeasuresCommand = MeasuresCommand & RowsDimensionExtractString & "|"
                    MeasuresCommand = MeasuresCommand & "ON AXIS(1)" & "|"
                End If

                MeasuresCommand = MeasuresCommand & "FROM" & "|"
                MeasuresCommand = MeasuresCommand & ResultTable.CubeName & "|"

                ' The result's WHERE clause is carried over, so the differences use the same
                ' slicer as the source query.
                If ResultTable.WhereClause <> "" Then
                    MeasuresCommand = MeasuresCommand & "WHERE" & "|"
                    MeasuresCommand = MeasuresCommand & ResultTable.WhereClause
                End If

                ' The full '|' separated command goes through OptimizeMdxCommand. CELL PROPERTIES
                ' is appended afterwards with real line breaks, so it is outside that step.
                MeasuresCommand = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(MeasuresCommand)

                If ResultTable.CellPropertiesClause <> "" Then
                    MeasuresCommand = MeasuresCommand & vbNewLine & vbNewLine & "CELL PROPERTIES" & vbNewLine & ResultTable.CellPropertiesClause
                End If

                If mvarQueryInternalBase IsNot Nothing Then mvarQueryInternalBase = Nothing
                ' Replaces any earlier internal history entry with a new calculation-method entry.
                ' It is labelled with the localized all-measures name and the difference menu
                ' text.
                mvarQueryInternalBase = New Solutions.QueryHistory(mvarQueryHistories.Parent, Solutions.InternalDrillTypeEnum.CalculationMethod)
                mvarQueryInternalBase.ShortName = My.Resources.CubePlayerLocalization.MEASURE_ALL
                mvarQueryInternalBase.ItemUniqueName = "[All Measures]"
                mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_DIFFERENCE & "(" & mvarQueryInternalBase.ShortName & ")"

                ' When table operations are active, this command is saved as the new base MDX
                ' before AdditionalRowsAndColumnsCalculation rewrites it. The next operation then
                ' starts from the difference query without the extra rows and columns.
                If TestingMod_SumAndAverage Then
                    If ResultTable.TableOperationsList.Count > 0 Then
                        IQueryTableStyle.SetValue("TableOperationsBaseMDX", MeasuresCommand)
                        TableOperationsBaseMDX = MeasuresCommand
                        MeasuresCommand = AdditionalRowsAndColumnsCalculation(Nothing, Nothing, ResultTable, MeasuresCommand)
                    End If
                End If

                ' The query runs only if the command is still non-empty after the optional
                ' table-operations rewrite.
                If MeasuresCommand <> "" Then
                    ExecuteInternalQuery(MeasuresCommand, False)
                End If

            Catch ex As Exception
                ' Any exception while building or running the query is shown to the user as a
                ' warning, and the handler returns.
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            End Try

        End Sub

#End Region

    End Class

End Namespace
