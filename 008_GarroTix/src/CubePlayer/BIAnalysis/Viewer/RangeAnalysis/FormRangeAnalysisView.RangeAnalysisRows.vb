' Turns a query result already shown on a source grid into a flat range-analysis table on a target
' grid, one grid row per combination of dimension members with one column per numeric measure. The
' first step fills the shared RangeRows collection by reading the user data stored in the source
' grid's cells: ADOMD Cell and Member objects in Classic and Matrix modes, QueryTableCell objects
' in Live mode. Only measures found in RangeMeasures and flagged numeric are kept, so
' RangeMeasures must already be filled before the call. The second step lays RangeRows out on the
' target grid and records its shape in the mvar count fields. Building is skipped when RangeRows
' already holds rows, so only the layout is redone on later calls.
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports C1.Win.C1FlexGrid
Imports C1.C1Excel
Imports GarroTix.Orion.BIAnalysis.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports C1.Win.C1Preview
Imports GarroTix.CP3.Expressions
Imports GarroTix.WinForms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.CommonDefinitions
Imports GarroTix.Common.Licensing

Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis


Partial Public Class FormRangeAnalysisView
    Inherits C1.Win.C1Ribbon.C1RibbonForm


#Region " Prepare Range Analysis Rows "

    ''' <summary>
    ''' Fills RangeRows from MySourceGrid when it is empty, then rebuilds MyTargetGrid from
    ''' RangeRows. If no rows can be collected, the target grid is left untouched.
    ''' </summary>
    Private Sub PrepareRangeAnalysisRows(ByRef MySourceGrid As C1FlexGrid, ByRef MyTargetGrid As C1FlexGrid)

        ' Prepare Template;

        Select Case DirectCast(QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).DisplayMode
            ' In these modes the source grid's fixed cells hold ADOMD Member objects and its data
            ' cells hold ADOMD Cell objects, which is what the type checks below look for.
            Case DisplayModeEnum.Classic, DisplayModeEnum.Matrix
                ' Exit Select only skips row building; control still reaches the layout code
                ' below, which reuses the rows already held in RangeRows.
                If RangeRows.Count > 0 Then Exit Select

                ' The Catch is empty, so any exception stops row building at once and keeps
                ' whatever rows were added before it; the layout then runs on those rows.
                Try

                    ' IsFlat becomes True when at least one column hierarchy is a dimension rather
                    ' than the measures hierarchy. For example, with Year and Measures on columns
                    ' and Product on rows, each data cell has its own Product and Year pair, so
                    ' each cell must become its own range row.
                    Dim IsFlat As Boolean
                    IsFlat = False

                    If DirectCast(QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).CPColumnQueryHierarchies.Count > 0 Then
                        For Each PivotHeirarchy As Heirarchy In DirectCast(QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).CPColumnQueryHierarchies
                            If Not PivotHeirarchy.IsMeasureHierarchy Then
                                IsFlat = True
                            End If
                        Next
                    End If

                    ' Flat case: every qualifying data cell creates a candidate row whose members
                    ' come from its row's fixed columns first and then its column's fixed rows.
                    If IsFlat Then


                        Dim MyCellValue As Microsoft.AnalysisServices.AdomdClient.Cell
                        Dim MyQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure


                        With MySourceGrid
                            ' The row range skips the header rows at the top and the total rows at
                            ' the bottom. For example, with 3 fixed rows, 20 rows and 2 sum rows,
                            ' IndexRow runs from 3 to 17.
                            For IndexRow = DirectCast(QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).FixedRowCount To .Rows.Count - QueryTableResult.SumRowCount - 1
                                ' The column range likewise drops the fixed member columns on the
                                ' left and the total columns on the right.
                                For IndexColumn As Integer = DirectCast(QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).FixedColumnCount To .Cols.Count - QueryTableResult.SumColumnCount - 1

                                    ' Both are reset for each cell so a value or measure found in
                                    ' an earlier cell cannot carry over.
                                    MyCellValue = Nothing
                                    MyQueryMeasure = Nothing

                                    ' GetType Is compares exact types, so only objects whose
                                    ' runtime type is exactly Cell are accepted; anything else
                                    ' leaves MyCellValue as Nothing.
                                    If Not MySourceGrid.GetUserData(IndexRow, IndexColumn) Is Nothing AndAlso MySourceGrid.GetUserData(IndexRow, IndexColumn).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then MyCellValue = DirectCast(MySourceGrid.GetUserData(IndexRow, IndexColumn), Microsoft.AnalysisServices.AdomdClient.Cell)
                                    If Not MyCellValue Is Nothing Then MyQueryMeasure = QueryTableResult.GetFastQueryMeasure(MySourceGrid, IndexRow, IndexColumn)

                                    ' All three conditions must hold: the measure resolved, the
                                    ' measure name is present in RangeMeasures, and the measure is
                                    ' numeric. Cells that fail any of them are skipped entirely.
                                    If Not MyQueryMeasure Is Nothing AndAlso Not RangeMeasures.Item(MyQueryMeasure.MeasureName) Is Nothing AndAlso MyQueryMeasure.IsNumeric Then


                                        ' The new row is built with the RangeMeasures set, and the
                                        ' value lookup below depends on that set containing this
                                        ' measure's name.
                                        Dim MyCurrentRowMeasure As RangeRow = New RangeRow(RangeMeasures)
                                        Dim MyMeasureMember As RangeRowMember

                                        If DirectCast(QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).FixedColumnCount > 0 Then
                                            For CIndex As Integer = 0 To DirectCast(QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).FixedColumnCount - 1
                                                ' Members from the fixed columns of the same source
                                                ' row describe the row axis; the measures level is
                                                ' left out because measures become columns, not
                                                ' members.
                                                If Not .GetUserData(IndexRow, CIndex) Is Nothing AndAlso .GetUserData(IndexRow, CIndex).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                                                    Dim CMember As Microsoft.AnalysisServices.AdomdClient.Member = DirectCast(.GetUserData(IndexRow, CIndex), Microsoft.AnalysisServices.AdomdClient.Member)
                                                    If CMember.LevelName <> "[Measures].[MeasuresLevel]" Then
                                                        MyMeasureMember = New RangeRowMember(CMember, "")
                                                        MyCurrentRowMeasure.RangeRowMembers.Add(MyMeasureMember)
                                                    End If
                                                End If
                                            Next
                                        End If

                                        ' This loop is bounded by the grid's own fixed row count,
                                        ' while the column loop above uses the query result's
                                        ' FixedColumnCount.
                                        If .Rows.Fixed > 0 Then
                                            For RIndex As Integer = 0 To .Rows.Fixed - 1
                                                If Not .GetUserData(RIndex, IndexColumn) Is Nothing AndAlso .GetUserData(RIndex, IndexColumn).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                                                    Dim RMember As Microsoft.AnalysisServices.AdomdClient.Member = DirectCast((.GetUserData(RIndex, IndexColumn)), Microsoft.AnalysisServices.AdomdClient.Member)
                                                    If RMember.LevelName <> "[Measures].[MeasuresLevel]" Then
                                                        MyMeasureMember = New RangeRowMember(RMember, "")
                                                        MyCurrentRowMeasure.RangeRowMembers.Add(MyMeasureMember)
                                                    End If
                                                End If
                                            Next
                                        End If

                                        ' RangeRows.Add is called with True and its return value
                                        ' replaces the local row, so the value below is written to
                                        ' whatever RangeRow Add returns. A cell without any
                                        ' members is never added, and its value only lands on the
                                        ' discarded local row.
                                        If MyCurrentRowMeasure.RangeRowMembers.Count > 0 Then MyCurrentRowMeasure = RangeRows.Add(MyCurrentRowMeasure, True)
                                        ' A cell whose Value is Nothing leaves that measure unset
                                        ' on the row.
                                        If Not MyCellValue.Value Is Nothing Then MyCurrentRowMeasure.RangeRowMeasures.Item(MyQueryMeasure.MeasureName).CellValue = MyCellValue


                                    End If

                                Next
                            Next
                        End With

                    Else

                        ' Non-flat case: the column hierarchies, if there are any, are all measure
                        ' hierarchies, so each source row becomes exactly one range row and its
                        ' data columns supply that row's measures.
                        With MySourceGrid
                            For IndexRow = DirectCast(QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).FixedRowCount To .Rows.Count - QueryTableResult.SumRowCount - 1

                                ' Members are taken once per source row from its fixed columns;
                                ' every data column in the row then shares them.
                                Dim MyCurrentRowMeasure As RangeRow = New RangeRow(RangeMeasures)
                                Dim MyMeasureMember As RangeRowMember

                                If DirectCast(QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).FixedColumnCount > 0 Then
                                    For CIndex As Integer = 0 To DirectCast(QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).FixedColumnCount - 1
                                        If Not .GetUserData(IndexRow, CIndex) Is Nothing AndAlso .GetUserData(IndexRow, CIndex).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                                            Dim CMember As Microsoft.AnalysisServices.AdomdClient.Member = DirectCast(.GetUserData(IndexRow, CIndex), Microsoft.AnalysisServices.AdomdClient.Member)
                                            If CMember.LevelName <> "[Measures].[MeasuresLevel]" Then
                                                MyMeasureMember = New RangeRowMember(CMember, "")
                                                MyCurrentRowMeasure.RangeRowMembers.Add(MyMeasureMember)
                                            End If
                                        End If
                                    Next
                                End If

                                ' The same bounds as in the flat case exclude the fixed member
                                ' columns and the total columns.
                                For IndexColumn As Integer = DirectCast(QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).FixedColumnCount To .Cols.Count - QueryTableResult.SumColumnCount - 1

                                    Dim MyCellValue As Microsoft.AnalysisServices.AdomdClient.Cell = Nothing
                                    Dim MyQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Nothing

                                    If Not MySourceGrid.GetUserData(IndexRow, IndexColumn) Is Nothing AndAlso MySourceGrid.GetUserData(IndexRow, IndexColumn).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then MyCellValue = DirectCast(MySourceGrid.GetUserData(IndexRow, IndexColumn), Microsoft.AnalysisServices.AdomdClient.Cell)
                                    If Not MyCellValue Is Nothing Then MyQueryMeasure = QueryTableResult.GetFastQueryMeasure(MySourceGrid, IndexRow, IndexColumn)
                                    ' Unlike the flat case, a qualifying cell here never creates a
                                    ' row; it only fills one measure of the current row.
                                    If Not MyQueryMeasure Is Nothing AndAlso Not RangeMeasures.Item(MyQueryMeasure.MeasureName) Is Nothing AndAlso MyQueryMeasure.IsNumeric Then
                                        If Not MyCellValue.Value Is Nothing Then MyCurrentRowMeasure.RangeRowMeasures.Item(MyQueryMeasure.MeasureName).CellValue = MyCellValue

                                    End If
                                Next

                                ' Rows with no non-measure members are dropped even if measure
                                ' values were collected for them. Add is called here without the
                                ' second argument and its result is ignored.
                                If MyCurrentRowMeasure.RangeRowMembers.Count > 0 Then RangeRows.Add(MyCurrentRowMeasure)

                            Next
                        End With

                    End If

                Catch ex As Exception
                End Try

            ' In Live mode each data cell holds a QueryTableCell, and its measure is looked up by
            ' CellMeasure in the result's QueryMeasures rather than through GetFastQueryMeasure.
            Case DisplayModeEnum.Live
                ' As in the other branch, existing rows skip building but not the layout.
                If RangeRows.Count > 0 Then Exit Select
                Try

                    Dim IsFlat As Boolean
                    IsFlat = False
                    ' IsFlat has the same meaning as in the Classic and Matrix branch: a dimension
                    ' hierarchy on the column axis makes each cell its own row.
                    If DirectCast(QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).CPColumnQueryHierarchies.Count > 0 Then
                        For Each PivotHeirarchy As Heirarchy In DirectCast(QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).CPColumnQueryHierarchies
                            If Not PivotHeirarchy.IsMeasureHierarchy Then
                                IsFlat = True
                            End If
                        Next
                    End If

                    If IsFlat Then


                        Dim MyQueryTableCell As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell
                        Dim MyQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure

                        With MySourceGrid
                            ' Same row range as before: headers and total rows are excluded.
                            For IndexRow = DirectCast(QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).FixedRowCount To .Rows.Count - QueryTableResult.SumRowCount - 1
                                For IndexColumn As Integer = DirectCast(QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).FixedColumnCount To MySourceGrid.Cols.Count - QueryTableResult.SumColumnCount - 1


                                    MyQueryTableCell = Nothing
                                    MyQueryMeasure = Nothing

                                    ' Only objects whose exact type is QueryTableCell are used;
                                    ' other user data leaves MyQueryTableCell as Nothing.
                                    If Not MySourceGrid.GetUserData(IndexRow, IndexColumn) Is Nothing AndAlso MySourceGrid.GetUserData(IndexRow, IndexColumn).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell) Then MyQueryTableCell = DirectCast(MySourceGrid.GetUserData(IndexRow, IndexColumn), GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)
                                    If Not MyQueryTableCell Is Nothing Then MyQueryMeasure = DirectCast(QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).QueryMeasures.Item(MyQueryTableCell.CellMeasure)

                                    ' The qualification test is the same as in the Classic path:
                                    ' the measure must resolve, appear in RangeMeasures, and be
                                    ' numeric.
                                    If Not MyQueryMeasure Is Nothing AndAlso Not RangeMeasures.Item(MyQueryMeasure.MeasureName) Is Nothing AndAlso MyQueryMeasure.IsNumeric Then

                                        Dim MyCurrentRowMeasure As RangeRow = New RangeRow(RangeMeasures)
                                        Dim MyMeasureMember As RangeRowMember


                                        ' Members come from the cell's own parser members instead
                                        ' of the grid headers, and only when CellMembers is
                                        ' exactly a QueryTableParserMembers.
                                        If Not MyQueryTableCell.CellMembers Is Nothing AndAlso MyQueryTableCell.CellMembers.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers) Then

                                            Dim CPPMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers = DirectCast(MyQueryTableCell.CellMembers, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers)

                                            If Not CPPMembers Is Nothing AndAlso CPPMembers.Count > 0 Then

                                                ' Two passes fix the member order: column-axis
                                                ' members first, then row-axis members. All rows
                                                ' built this way therefore list their members in the
                                                ' same order, which the header layout relies on.
                                                For Each CPPMember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember In CPPMembers
                                                    If CPPMember.LevelName <> "[Measures].[MeasuresLevel]" AndAlso CPPMember.TableAxisIndex = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum.ColumnAxisIndex Then
                                                        MyMeasureMember = New RangeRowMember(CPPMember.Member, "")
                                                        MyCurrentRowMeasure.RangeRowMembers.Add(MyMeasureMember)
                                                    End If
                                                Next

                                                For Each CPPMember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember In CPPMembers
                                                    If CPPMember.LevelName <> "[Measures].[MeasuresLevel]" AndAlso CPPMember.TableAxisIndex = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum.RowAxisIndex Then
                                                        MyMeasureMember = New RangeRowMember(CPPMember.Member, "")
                                                        MyCurrentRowMeasure.RangeRowMembers.Add(MyMeasureMember)
                                                    End If
                                                Next

                                                ' As in the Classic flat path, the row returned by
                                                ' Add receives the value.
                                                If MyCurrentRowMeasure.RangeRowMembers.Count > 0 Then MyCurrentRowMeasure = RangeRows.Add(MyCurrentRowMeasure, True)
                                                ' The measure slot is addressed by CellMeasure here,
                                                ' while the qualification test above used the
                                                ' resolved measure's MeasureName. The whole
                                                ' QueryTableCell is stored, with no check on its
                                                ' value.
                                                MyCurrentRowMeasure.RangeRowMeasures.Item(MyQueryTableCell.CellMeasure).CellValue = MyQueryTableCell

                                            End If



                                        End If


                                    End If

                                Next
                            Next
                        End With

                    Else

                        ' Non-flat Live case: one range row per source row, with members taken
                        ' from the first data cell that carries parser members.
                        With MySourceGrid
                            For IndexRow = DirectCast(QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).FixedRowCount To .Rows.Count - QueryTableResult.SumRowCount - 1

                                Dim MyCurrentRowMeasure As RangeRow = New RangeRow(RangeMeasures)
                                Dim MyMeasureMember As RangeRowMember

                                ' Both are reset for each column below, so a measure resolved in
                                ' one column never qualifies a later column that holds no
                                ' QueryTableCell.
                                Dim MyQueryTableCell As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell = Nothing
                                Dim MyQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Nothing

                                For IndexColumn As Integer = DirectCast(QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).FixedColumnCount To MySourceGrid.Cols.Count - QueryTableResult.SumColumnCount - 1

                                    MyQueryTableCell = Nothing
                                    MyQueryMeasure = Nothing

                                    If Not MySourceGrid.GetUserData(IndexRow, IndexColumn) Is Nothing AndAlso MySourceGrid.GetUserData(IndexRow, IndexColumn).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell) Then MyQueryTableCell = DirectCast(MySourceGrid.GetUserData(IndexRow, IndexColumn), GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)

                                    If Not MyQueryTableCell Is Nothing Then
                                        MyQueryMeasure = DirectCast(QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).QueryMeasures.Item(MyQueryTableCell.CellMeasure)

                                        ' Members are collected only while the row has none, so
                                        ' the first cell with parser members supplies them for the
                                        ' whole row.
                                        If MyCurrentRowMeasure.RangeRowMembers.Count <= 0 Then
                                            If Not MyQueryTableCell.CellMembers Is Nothing AndAlso MyQueryTableCell.CellMembers.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers) Then

                                                Dim CPPMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers = DirectCast(MyQueryTableCell.CellMembers, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers)

                                                If Not CPPMembers Is Nothing AndAlso CPPMembers.Count > 0 Then

                                                    For Each CPPMember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember In CPPMembers
                                                        ' No axis filter is needed here because the column
                                                        ' hierarchies are all measures, so dropping the
                                                        ' measures level leaves only row-axis members.
                                                        If CPPMember.LevelName <> "[Measures].[MeasuresLevel]" Then
                                                            MyMeasureMember = New RangeRowMember(CPPMember.Member, "")
                                                            MyCurrentRowMeasure.RangeRowMembers.Add(MyMeasureMember)
                                                        End If
                                                    Next

                                                End If

                                            End If
                                        End If

                                    End If

                                    ' The cell's measure must pass the same three-part test; it is
                                    ' stored by CellMeasure.
                                    If Not MyQueryMeasure Is Nothing AndAlso Not RangeMeasures.Item(MyQueryMeasure.MeasureName) Is Nothing AndAlso MyQueryMeasure.IsNumeric Then
                                        MyCurrentRowMeasure.RangeRowMeasures.Item(MyQueryTableCell.CellMeasure).CellValue = MyQueryTableCell
                                    End If
                                Next

                                ' A row is kept only if some cell in it supplied members.
                                If MyCurrentRowMeasure.RangeRowMembers.Count > 0 Then RangeRows.Add(MyCurrentRowMeasure)

                            Next
                        End With

                    End If

                Catch ex As Exception
                End Try

        End Select

        ' Reached after either branch, including after a swallowed exception; with no rows there
        ' is nothing to lay out.
        If RangeRows.Count = 0 Then

            Exit Sub

        End If

        ' Each style is taken from the source grid when it defines one; otherwise a default is
        ' created directly on the target grid.
        Dim MyDataStyle As CellStyle = Nothing
        Dim MyColumnHeaderStyle As CellStyle = Nothing
        Dim MyRowHeaderStyle As CellStyle = Nothing

        ' The Font of each default style is built from the source grid's font, so the target
        ' inherits the source's typeface and size.
        If Not MySourceGrid.Styles("TableRowHeaderStyle") Is Nothing Then MyRowHeaderStyle = MySourceGrid.Styles("TableRowHeaderStyle")
        If MyRowHeaderStyle Is Nothing Then
            MyRowHeaderStyle = MyTargetGrid.Styles.Add("TableRowHeaderStyle")
            MyRowHeaderStyle.Font = New System.Drawing.Font(MySourceGrid.Font, Drawing.FontStyle.Regular)
            MyRowHeaderStyle.BackColor = System.Drawing.SystemColors.ControlLight
            MyRowHeaderStyle.ForeColor = System.Drawing.SystemColors.ControlText
            MyRowHeaderStyle.TextAlign = TextAlignEnum.CenterCenter
        Else
            ' When the source defines the style, a same-named style based on it is added to the
            ' target grid, so the target can use it.
            MyRowHeaderStyle = MyTargetGrid.Styles.Add("TableRowHeaderStyle", MyRowHeaderStyle)
        End If

        ' Despite its name, this style is applied to the member cells of the data rows further
        ' down, not to the header row.
        If Not MySourceGrid.Styles("TableColumnHeaderStyle") Is Nothing Then MyColumnHeaderStyle = MySourceGrid.Styles("TableColumnHeaderStyle")
        If MyColumnHeaderStyle Is Nothing Then
            MyColumnHeaderStyle = MyTargetGrid.Styles.Add("TableColumnHeaderStyle")
            MyColumnHeaderStyle.Font = New System.Drawing.Font(MySourceGrid.Font, Drawing.FontStyle.Regular)
            MyColumnHeaderStyle.BackColor = System.Drawing.SystemColors.ControlLight
            MyColumnHeaderStyle.ForeColor = System.Drawing.SystemColors.ControlText
            MyColumnHeaderStyle.TextAlign = TextAlignEnum.LeftCenter
        Else
            MyColumnHeaderStyle = MyTargetGrid.Styles.Add("TableColumnHeaderStyle", MyColumnHeaderStyle)
        End If

        ' The data style is the base style passed to SetOnlyCellStyle for every measure cell.
        If Not MySourceGrid.Styles("DataStyle") Is Nothing Then MyDataStyle = MySourceGrid.Styles("DataStyle")
        If MyDataStyle Is Nothing Then
            MyDataStyle = MyTargetGrid.Styles.Add("DataStyle")
            MyDataStyle.Font = New System.Drawing.Font(MySourceGrid.Font, Drawing.FontStyle.Regular)
            MyDataStyle.BackColor = System.Drawing.Color.White
            MyDataStyle.ForeColor = System.Drawing.SystemColors.ControlText
            ' Right alignment in the default data style suits the numeric values that survive the
            ' IsNumeric filter.
            MyDataStyle.TextAlign = TextAlignEnum.RightCenter
            MyDataStyle.Border.Color = System.Drawing.SystemColors.Control
        Else
            MyDataStyle = MyTargetGrid.Styles.Add("DataStyle", MyDataStyle)
        End If

        ' The whole layout is built between BeginUpdate and EndUpdate, so the grid does not
        ' repaint for each cell written.
        With MyTargetGrid
            .BeginUpdate()
            ' Sizes come from the first RangeRow, so every row is expected to have the same member
            ' and measure counts. For example, 2 members and 3 measures with 10 rows give 5
            ' columns and 11 rows, including one header row.
            .Cols.Count = RangeRows.Item(0).RangeRowMembers.Count + RangeRows.Item(0).RangeRowMeasures.Count
            ' fixed Column Count Dimension
            .Rows.Count = RangeRows.Count + 1
            ' This fixed count is reset to zero before any cell is written, so the member columns
            ' end up scrollable. The one fixed column the grid finally has is the hidden Group
            ' column inserted at the end.
            .Cols.Fixed = RangeRows.Item(0).RangeRowMembers.Count
            .Rows.Fixed = 1

            ' These fields record the table shape before the Group column is inserted, so
            ' mvarFixedColumnCount counts only member columns: 2 in the example above, although
            ' the grid ends with 6 columns.
            mvarFixedColumnCount = RangeRows.Item(0).RangeRowMembers.Count
            mvarFixedRowCount = 1

            mvarColumnCount = RangeRows.Item(0).RangeRowMeasures.Count
            mvarRowCount = RangeRows.Count

            Dim SourceRowIndex As Integer = 0
            Dim I As Integer = -1

            ' Draw Row Headers

            .Cols.Fixed = 0

            ' Free merging only takes effect in columns whose own AllowMerging is set, which the
            ' final loop turns on for every column.
            .AllowFiltering = True
            .AllowMerging = AllowMergingEnum.Free

            ' Member headers show the caption of each member's parent hierarchy, taken from the
            ' first row, rather than the member's own caption.
            For Each RowMember As RangeRowMember In Me.RangeRows.Item(0).RangeRowMembers
                I += 1
                .Item(SourceRowIndex, I) = DirectCast(Me.QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).SelectedCube.GetParentHeirarchyCaption(RowMember.Member)
                .SetCellStyle(SourceRowIndex, I, MyRowHeaderStyle)
                .SetUserData(SourceRowIndex, I, RowMember.Member)
                ' Member columns are typed as strings. Measure columns below take their type from
                ' the measure.
                .Cols.Item(I).DataType = GetType(System.String)
            Next


            ' Draw Column Headers

            For Each ColumnMeasure As RangeRowMeasure In Me.RangeRows.Item(0).RangeRowMeasures
                ' Measure headers follow the member headers and use the same header style.
                I += 1
                .Item(SourceRowIndex, I) = ColumnMeasure.Caption
                .SetCellStyle(SourceRowIndex, I, MyRowHeaderStyle)
                ' The QueryMeasure is stored both on the header cell and on the column, so it can
                ' be reached from either.
                .SetUserData(SourceRowIndex, I, ColumnMeasure.QueryMeasure)
                .Cols.Item(I).UserData = ColumnMeasure.QueryMeasure
                ' The column's data type and format come from the measure, so values are held and
                ' shown with the measure's original format string.
                .Cols.Item(I).DataType = ColumnMeasure.QueryMeasure.MeasureSystemType
                .Cols.Item(I).Format = ColumnMeasure.QueryMeasure.FormatStringOriginal
            Next

            ' Draw Rows

            Dim SourceColumnIndex As Integer

            ' Data rows start directly under the single header row.
            SourceRowIndex = 1


            ' Matrix mode differs from the other modes only in the prefix added to member
            ' captions.
            Select Case DirectCast(QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).DisplayMode

                Case DisplayModeEnum.Matrix

                    For Each CurrentResultRow As RangeRow In Me.RangeRows
                        I = -1
                        .Rows.Item(SourceRowIndex).UserData = CurrentResultRow
                        For Each RowMember As RangeRowMember In CurrentResultRow.RangeRowMembers
                            I += 1
                            ' The caption is prefixed with whatever GetTokenSpace returns for this
                            ' member and the "· " token.
                            .Item(SourceRowIndex, I) = GetTokenSpace(RowMember.Member, "· ") & RowMember.Caption
                            .SetCellStyle(SourceRowIndex, I, MyColumnHeaderStyle)
                            .SetUserData(SourceRowIndex, I, RowMember.Member)
                        Next
                        For Each RowMeasure As RangeRowMeasure In CurrentResultRow.RangeRowMeasures
                            I += 1
                            ' A measure slot that was never filled still writes its Value here,
                            ' and that value is whatever an unset RangeRowMeasure holds.
                            .Item(SourceRowIndex, I) = RowMeasure.Value
                            ' The style for each value cell comes from SetOnlyCellStyle, given the
                            ' measure, the base data style and the "New_Style_" prefix.
                            SetOnlyCellStyle(MyTargetGrid, RowMeasure.QueryMeasure, SourceRowIndex, I, MyDataStyle, "New_Style_")
                            ' Cell user data is an ADOMD Cell in Classic mode and a QueryTableCell
                            ' in Live mode, matching what was collected above.
                            .SetUserData(SourceRowIndex, I, RowMeasure.CellValue)
                        Next
                        SourceRowIndex += 1

                    Next

                ' Classic and Live rows are drawn the same way, with plain member captions.
                Case Else

                    ' Same layout as the Matrix case: members first in the member-cell style, then
                    ' measure values.
                    For Each CurrentResultRow As RangeRow In Me.RangeRows
                        I = -1
                        .Rows.Item(SourceRowIndex).UserData = CurrentResultRow
                        For Each RowMember As RangeRowMember In CurrentResultRow.RangeRowMembers
                            I += 1
                            ' The member caption is written as is, with no prefix.
                            .Item(SourceRowIndex, I) = RowMember.Caption
                            .SetCellStyle(SourceRowIndex, I, MyColumnHeaderStyle)
                            .SetUserData(SourceRowIndex, I, RowMember.Member)
                        Next
                        For Each RowMeasure As RangeRowMeasure In CurrentResultRow.RangeRowMeasures
                            I += 1
                            .Item(SourceRowIndex, I) = RowMeasure.Value
                            SetOnlyCellStyle(MyTargetGrid, RowMeasure.QueryMeasure, SourceRowIndex, I, MyDataStyle, "New_Style_")
                            .SetUserData(SourceRowIndex, I, RowMeasure.CellValue)
                        Next
                        SourceRowIndex += 1
                    Next

            End Select

            ' Build one extra column for groupping..
            .Cols.Insert(0)
            ' Inserting at index 0 shifts every column one place to the right. Raising the fixed
            ' count from 0 to 1 makes the new column the only fixed one.
            .Cols.Fixed += 1 ' Make change invisible...
            ' The Group column is hidden, and it is the only column not filled from RangeRows.
            .Cols.Item(0).Visible = False
            .Cols.Item(0).Style = MyColumnHeaderStyle
            ' Only its header cell gets text; its data cells stay empty.
            .Item(0, 0) = "Group"
            .SetCellStyle(0, 0, MyRowHeaderStyle)

            ' Sorting is limited to one column at a time, and the typed measure columns set above
            ' decide how values compare.
            .AllowSorting = AllowSortingEnum.SingleColumn

            ' With one header row and one fixed column, this range is just cell (0,0), which was
            ' already styled above; the style is only reassigned if it differs.
            If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                Dim CR As CellRange = .GetCellRange(0, 0, .Rows.Fixed - 1, .Cols.Fixed - 1)
                If Not CR.StyleNew.Equals(MyRowHeaderStyle) Then CR.Style = MyRowHeaderStyle
            End If

            ' Rows are raised to the font height plus 2 only when the grid font is smaller.
            ' Example: a 16-pixel font gives 18-pixel rows. The row ranges come from this grid's
            ' fixed rows; the conditions still test the source query result.
            If MyTargetGrid.Font.Height < MyRowHeaderStyle.Font.Height AndAlso DirectCast(QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).FixedRowCount > 0 Then
                For IndexRow As Integer = 0 To .Rows.Fixed - 1
                    .Rows.Item(IndexRow).Height = MyRowHeaderStyle.Font.Height + 2
                Next
            End If

            ' Data rows are raised to fit the member-cell style, because their member cells use
            ' that style. The tests still read the source query result's counts.
            If MyTargetGrid.Font.Height < MyColumnHeaderStyle.Font.Height AndAlso DirectCast(QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).FixedColumnCount > 0 AndAlso DirectCast(QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).RowCount > 0 Then
                For IndexRow As Integer = .Rows.Fixed To .Rows.Count - 1
                    .Rows.Item(IndexRow).Height = MyColumnHeaderStyle.Font.Height + 2
                Next
            End If

            ' This runs after the previous loop over the same rows, so when the data font is
            ' larger than the row-header font, its height wins.
            If MyTargetGrid.Font.Height < MyDataStyle.Font.Height AndAlso MyDataStyle.Font.Height > MyRowHeaderStyle.Font.Height AndAlso DirectCast(QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).ColumnCount > 0 AndAlso DirectCast(QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).RowCount > 0 Then
                For IndexRow As Integer = .Rows.Fixed To .Rows.Count - 1
                    .Rows.Item(IndexRow).Height = MyDataStyle.Font.Height + 2
                Next
            End If

            ' Every column is sized to its content, including the hidden Group column. Setting
            ' AllowMerging per column is what lets the Free merging mode join adjacent equal
            ' cells.
            For IndexColumn As Integer = 0 To .Cols.Count - 1
                .AutoSizeCol(IndexColumn)
                .Cols.Item(IndexColumn).AllowMerging = True
            Next

            ' Ends the update begun before the layout, and the grid repaints once with the
            ' finished table.
            .EndUpdate()

        End With

    End Sub


#End Region

End Class
End Namespace
