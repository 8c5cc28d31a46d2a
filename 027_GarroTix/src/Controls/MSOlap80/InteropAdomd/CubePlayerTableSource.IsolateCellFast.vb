' Builds and runs "isolate" queries from a grid cell's context menu, keeping only the row (or
' column) members whose value for the clicked cell's measure passes a comparison or ranks in a
' top/bottom count or percent. Both handlers read the clicked position from mvarMouseRow and
' mvarMouseCol, look up the numeric measure there, and rebuild the current query from the
' QueryTableResult axes, WITH, WHERE and cube name as "|"-separated pieces passed through
' CommonRoutines.OptimizeMdxCommand. After CheckForDesigner, designer mode receives an encoded
' element string through DesignerCommandClick. Otherwise a new QueryHistory is stored in
' mvarQueryInternalBase and the text goes to ExecuteInternalQuery.
Imports Microsoft.AnalysisServices.AdomdClient

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Orion

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle



#Region "Drill Operations Fast"
    ''' <summary>
    ''' OperationType is placed verbatim between the member tuple and the cell value, so it must
    ''' carry its own spaces; the designer branch treats " &lt;= " as a minimum and any other
    ''' operator as a maximum.
    ''' </summary>
    Private Sub OnIsolateCellMinMaxFast(ByVal sender As Object, ByVal MyEvent As EventArgs, ByVal OperationType As String)
        ' Stays empty when neither axis yields a set, and both the designer and execute paths test
        ' for that.
        Dim mDesignerElements As String = ""

        If sender Is Nothing Then Exit Sub
        ' The handler only acts on a ToolStripMenuItem whose Tag holds the clicked Cell; any other
        ' sender or tag returns quietly.
        If sender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub
        Dim ToolItem As ToolStripMenuItem
        Dim oCell As Cell
        Dim mStringValue As String = ""
        ToolItem = CType(sender, ToolStripMenuItem)
        If ToolItem Is Nothing Then Exit Sub
        If ToolItem.Tag Is Nothing Then Exit Sub
        If ToolItem.Tag.GetType IsNot GetType(Cell) Then Exit Sub
        ' The wait cursor covers only the measure lookup, so every early exit below resets it to
        ' the default.
        Me.Cursor = Cursors.WaitCursor
        oCell = CType(ToolItem.Tag, Cell)
        Dim myFastMeasure As QueryMeasure = Nothing
        Try
            ' A failing lookup is logged and leaves the measure as Nothing, so the click
            ' does nothing.
            myFastMeasure = QueryTableResult.GetFastQueryMeasure(GridQueryControl, Me.mvarMouseRow, Me.mvarMouseCol)
        Catch ex As Exception
            Global.GarroTix.Orion.Utility.E(ex)
        End Try
        If myFastMeasure Is Nothing Then
            Me.Cursor = Cursors.Default
            Exit Sub
        End If
        ' A non-numeric measure cannot be compared with a numeric threshold, so the command is
        ' dropped.
        If myFastMeasure.IsNumeric = False Then
            Me.Cursor = Cursors.Default
            Exit Sub
        End If
        Me.Cursor = Cursors.Default

        Dim RowsNoPropertiesValues As String = ""
        Dim ColumnsNoPropertiesValues As String = ""
        Dim RowsPropertiesValues As String = ""
        Dim ColumnsPropertiesValues As String = ""
        Dim mAlphaElements As String = ""
        '-----Get the Axis Rows and Columns objects-----------------
        If QueryTableResult.QueryAxisObjects.Count > 0 Then
            ColumnsNoPropertiesValues = QueryTableResult.QueryAxisObjects.Item(0).NoDimensionPropertiesString
            ColumnsPropertiesValues &= QueryTableResult.QueryAxisObjects.Item(0).DimensionPropertiesString(True)
        End If
        If QueryTableResult.QueryAxisObjects.Count > 1 Then
            RowsNoPropertiesValues = QueryTableResult.QueryAxisObjects.Item(1).NoDimensionPropertiesString
            RowsPropertiesValues &= QueryTableResult.QueryAxisObjects.Item(1).DimensionPropertiesString(True)
        End If
        ' With both axes present the row set is filtered, while the column set is written back
        ' unchanged on AXIS(0).
        If (RowsNoPropertiesValues = "" OrElse ColumnsNoPropertiesValues = "") = False Then
            If QueryTableResult.WithClause <> "" Then
                ' Each keyword and clause is a separate "|"-terminated piece, and the pieces are
                ' assembled into final text by OptimizeMdxCommand at the end.
                mDesignerElements &= "WITH" & "|" & QueryTableResult.WithClause & "|"
            End If
            mDesignerElements &= "SELECT" & "|"
            If QueryTableResult.IsNonEmptyDefinedOnColumn = True Then
                mDesignerElements &= "NON EMPTY" & "|"
            End If
            mDesignerElements &= ColumnsNoPropertiesValues & "|"
            If ColumnsPropertiesValues <> "" Then
                mDesignerElements &= "DIMENSION PROPERTIES" & "|"
                mDesignerElements &= ColumnsPropertiesValues & "|"
            End If
            mDesignerElements &= "ON AXIS(0)" & "|"
            mDesignerElements &= "," & "|"
            If QueryTableResult.IsNonEmptyDefinedOnRow = True Then
                mDesignerElements &= "NON EMPTY" & "|"
            End If
            mDesignerElements &= "Filter" & "|"
            mDesignerElements &= "(" & "|"
            mDesignerElements &= RowsNoPropertiesValues & "|"
            mDesignerElements &= "," & "|"
            Dim myDrillMembers As QueryAdomdCellMembers
            ' Members come from the clicked column so the filter tuple points at that column's
            ' coordinates for every row being tested.
            myDrillMembers = QueryTableResult.GetFastDrillDownColumnElements(GridQueryControl, Me.mvarMouseCol)
            Dim sAllElementsss As String = ""
            If Not myDrillMembers Is Nothing Then
                If myDrillMembers.Count > 0 Then
                    ' Two parallel strings are built: a comma list for the MDX tuple and a "||"
                    ' list for the designer payload.
                    For Each ColumnsMember As Microsoft.AnalysisServices.AdomdClient.Member In myDrillMembers
                        If sAllElementsss <> "" Then
                            sAllElementsss &= ","
                            mAlphaElements &= "||"
                        End If
                        sAllElementsss &= ColumnsMember.UniqueName
                        mAlphaElements &= ColumnsMember.UniqueName
                    Next
                End If
            End If


            ' The measure always closes the tuple, so with no drill members the tuple holds only
            ' the measure.
            If sAllElementsss <> "" Then
                sAllElementsss &= ","
                mAlphaElements &= "||"
            End If
            sAllElementsss &= myFastMeasure.MeasureName
            mAlphaElements &= "€MEASURES€" & myFastMeasure.MeasureName

            ' Requires the cell value to convert to Double; the formatted string is reused both in
            ' the query and in the designer payload.
            mStringValue = QueryTableResult.GetStringFromDouble1(Convert.ToDouble(oCell.Value))
            ' With members [A].[x] and [B].[y], measure M, operator " <= " and value string v,
            ' this adds "([A].[x],[B].[y],M) <= v|", closing the Filter opened above.
            mDesignerElements &= "(" & sAllElementsss & ")" & OperationType & mStringValue & "|"
            mDesignerElements &= ")" & "|"
            If RowsPropertiesValues <> "" Then
                mDesignerElements &= "DIMENSION PROPERTIES" & "|"
                mDesignerElements &= RowsPropertiesValues & "|"
            End If
            mDesignerElements &= "ON AXIS(1)" & "|"
            mDesignerElements &= "FROM" & "|"
            mDesignerElements &= QueryTableResult.CubeName & "|"
            If QueryTableResult.WhereClause <> "" Then
                mDesignerElements &= "WHERE" & "|" & QueryTableResult.WhereClause
            End If
            ' Everything from here uses the optimized text, so later additions such as CELL
            ' PROPERTIES are appended after it.
            mDesignerElements = CommonRoutines.OptimizeMdxCommand(mDesignerElements)

        Else
            ' With only a column set, that set is filtered instead, using members taken from the
            ' clicked row; when the column set is empty too, no query text is built.
            If ColumnsNoPropertiesValues <> "" Then
                If QueryTableResult.WithClause <> "" Then
                    mDesignerElements &= "WITH" & "|" & QueryTableResult.WithClause & "|"
                End If
                mDesignerElements &= "SELECT" & "|"
                If QueryTableResult.IsNonEmptyDefinedOnColumn = True Then
                    mDesignerElements &= "NON EMPTY" & "|"
                End If

                mDesignerElements &= "Filter" & "|"
                mDesignerElements &= "(" & "|"
                mDesignerElements &= ColumnsNoPropertiesValues & "|"
                mDesignerElements &= "," & "|"
                Dim myDrillMembers As QueryAdomdCellMembers
                ' Row members are used here because each column is tested against the clicked
                ' row's coordinates.
                myDrillMembers = QueryTableResult.GetFastDrillDownRowElements(GridQueryControl, Me.mvarMouseRow)
                Dim sAllElementsss As String = ""
                If Not myDrillMembers Is Nothing Then
                    If myDrillMembers.Count > 0 Then
                        For Each ColumnsMember As Microsoft.AnalysisServices.AdomdClient.Member In myDrillMembers
                            If sAllElementsss <> "" Then
                                sAllElementsss &= ","
                                mAlphaElements &= "||"
                            End If
                            sAllElementsss &= ColumnsMember.UniqueName
                            mAlphaElements &= ColumnsMember.UniqueName
                        Next
                    End If
                End If


                If sAllElementsss <> "" Then
                    sAllElementsss &= ","
                    mAlphaElements &= "||"
                End If
                sAllElementsss &= myFastMeasure.MeasureName
                mAlphaElements &= "€MEASURES€" & myFastMeasure.MeasureName
                mStringValue = QueryTableResult.GetStringFromDouble1(Convert.ToDouble(oCell.Value))

                ' Yields the same value string as mStringValue, which is still needed for the
                ' designer payload.
                mDesignerElements &= "(" & sAllElementsss & ")" & OperationType & QueryTableResult.GetStringFromDouble1(CDbl(oCell.Value)) & "|"
                mDesignerElements &= ")" & "|"
                If ColumnsPropertiesValues <> "" Then
                    mDesignerElements &= "DIMENSION PROPERTIES" & "|"
                    mDesignerElements &= ColumnsPropertiesValues & "|"
                End If
                mDesignerElements &= "ON AXIS(0)" & "|"
                mDesignerElements &= "FROM" & "|"
                mDesignerElements &= QueryTableResult.CubeName & "|"
                If QueryTableResult.WhereClause <> "" Then
                    mDesignerElements &= "WHERE" & "|" & QueryTableResult.WhereClause
                End If
                mDesignerElements = CommonRoutines.OptimizeMdxCommand(mDesignerElements)
            End If

        End If
        ' When no query text was built, for example when there is no column axis, the designer
        ' path sends nothing.
        Me.CheckForDesigner()
        If Me.IsItDesigner = True Then
            Try
                Me.IsItDesigner = False
                ' IsItDesigner is reset first, so an empty query still clears the designer flag
                ' before returning.
                If mDesignerElements = "" Then Exit Sub
                ' Example payload: "[A].[x]||€MEASURES€M||€OPERATOR€ <= ||€VALUE€v" is sent as
                ' IsolateMin with code "44"; any other operator goes as IsolateMax with code "55".
                If OperationType = " <= " Then
                    Me.DesignerCommandClick(sender, Nothing, "IsolateMin", False, mAlphaElements & "||€OPERATOR€" & OperationType & "||€VALUE€" & mStringValue, Nothing, "44", "", Nothing, Nothing)
                Else
                    Me.DesignerCommandClick(sender, Nothing, "IsolateMax", False, mAlphaElements & "||€OPERATOR€" & OperationType & "||€VALUE€" & mStringValue, Nothing, "55", "", Nothing, Nothing)
                End If
            Catch ex As Exception
                Global.GarroTix.Orion.Utility.E(ex)
            End Try
        Else
            If mDesignerElements <> "" Then
                ' CELL PROPERTIES is added outside the "|" assembly, separated by line breaks, so
                ' it trails the optimized statement.
                If QueryTableResult.CellPropertiesClause <> "" Then
                    mDesignerElements &= vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & QueryTableResult.CellPropertiesClause
                End If
                If Not Me.mvarQueryInternalBase Is Nothing Then Me.mvarQueryInternalBase = Nothing
                ' A fresh history entry of the isolate type replaces any previous one and is
                ' labelled before ExecuteInternalQuery runs.
                Me.mvarQueryInternalBase = New QueryHistory(Me.mvarQueryHistories.Parent, InternalDrillTypeEnum.SimpleDrillIsolateCommand)
                Me.mvarQueryInternalBase.ShortName = "Cell"
                Me.mvarQueryInternalBase.ItemUniqueName = "Cell"
                ' The friendly label shows the operator and the cell's formatted value, not the
                ' raw number used in the query.
                Me.mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MENU_ISOLATE & "(" & OperationType & oCell.FormattedValue & ")"
                Me.ExecuteInternalQuery(mDesignerElements, False)
            End If
        End If
    End Sub
    ''' <summary>
    ''' These four wrappers differ only in the MDX function name handed to
    ''' OnIsolateCellBestWorstFast.
    ''' </summary>
    Private Sub OnIsolateCellBestFast(ByVal sender As Object, ByVal MyEvent As EventArgs)
        OnIsolateCellBestWorstFast(sender, MyEvent, "TopCount")
    End Sub
    Private Sub OnIsolateCellWorstFast(ByVal sender As Object, ByVal MyEvent As EventArgs)
        OnIsolateCellBestWorstFast(sender, MyEvent, "BottomCount")
    End Sub
    Private Sub OnIsolateCellBestPercentFast(ByVal sender As Object, ByVal MyEvent As EventArgs)
        OnIsolateCellBestWorstFast(sender, MyEvent, "TopPercent")
    End Sub
    Private Sub OnIsolateCellWorstPercentFast(ByVal sender As Object, ByVal MyEvent As EventArgs)
        OnIsolateCellBestWorstFast(sender, MyEvent, "BottomPercent")
    End Sub
    ''' <summary>
    ''' Wraps the row set in OperationType(rows, N, tuple) so only the N best or worst rows (or N
    ''' percent for the percent forms) by the clicked column's measure remain.
    ''' </summary>
    Private Sub OnIsolateCellBestWorstFast(ByVal sender As Object, ByVal MyEvent As EventArgs, ByVal OperationType As String)
        Dim mDesignerElements As String = ""

        ' Kept at 10 when the menu text matches none of the cases below.
        Dim NumberOfRecordsToTake As Integer = 10

        If sender Is Nothing Then Exit Sub
        If sender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub
        Dim ToolItem As ToolStripMenuItem
        Dim oCell As Cell
        ToolItem = CType(sender, ToolStripMenuItem)
        If ToolItem Is Nothing Then Exit Sub
        If ToolItem.Tag Is Nothing Then Exit Sub
        If ToolItem.Tag.GetType IsNot GetType(Cell) Then Exit Sub
        oCell = CType(ToolItem.Tag, Cell)
        Dim myFastMeasure As QueryMeasure = Nothing
        Try
            ' A failing lookup is logged, and the Nothing check below ends the command.
            myFastMeasure = QueryTableResult.GetFastQueryMeasure(GridQueryControl, Me.mvarMouseRow, Me.mvarMouseCol)
        Catch ex As Exception
            Global.GarroTix.Orion.Utility.E(ex)
        End Try
        If myFastMeasure Is Nothing Then
            Exit Sub
        End If
        If myFastMeasure.IsNumeric = False Then
            Exit Sub
        End If
        ' The item's display text is the count, so renaming or localizing these items changes
        ' which case is chosen.
        Select Case ToolItem.Text
            Case "5"
                NumberOfRecordsToTake = 5
            Case "10"
                NumberOfRecordsToTake = 10
            Case "15"
                NumberOfRecordsToTake = 15
            Case "20"
                NumberOfRecordsToTake = 20
            Case "25"
                NumberOfRecordsToTake = 25
            ' The dialog lets the user pick any value up to 100; cancelling leaves the count at
            ' zero.
            Case My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS
                NumberOfRecordsToTake = 0
                Dim mDialogSelectLag As DialogSelectLag = New DialogSelectLag()
                mDialogSelectLag.Text = My.Resources.CubePlayerLocalization.MENU_BEST
                mDialogSelectLag.NUDIndex.Maximum = 100
                mDialogSelectLag.BackColor = Color.White
                mDialogSelectLag.ShowDialog()
                If mDialogSelectLag.DialogOk = True Then
                    NumberOfRecordsToTake = mDialogSelectLag.Index
                End If
                mDialogSelectLag.Close()
                mDialogSelectLag.Dispose()
                mDialogSelectLag = Nothing
        End Select
        ' Zero means the dialog was cancelled, so nothing is built or run.
        If NumberOfRecordsToTake = 0 Then Exit Sub
        Dim strValue As String = ""

        Dim RowsNoPropertiesValues As String = ""
        Dim ColumnsNoPropertiesValues As String = ""
        Dim RowsPropertiesValues As String = ""
        Dim ColumnsPropertiesValues As String = ""
        Dim mAlphaElements As String = ""
        '-----Get the Axis Rows and Columns objects-----------------
        strValue = Convert.ToString(NumberOfRecordsToTake)
        If QueryTableResult.QueryAxisObjects.Count > 0 Then
            ColumnsNoPropertiesValues = QueryTableResult.QueryAxisObjects.Item(0).NoDimensionPropertiesString
            ColumnsPropertiesValues &= QueryTableResult.QueryAxisObjects.Item(0).DimensionPropertiesString(True)
        End If
        If QueryTableResult.QueryAxisObjects.Count > 1 Then
            RowsNoPropertiesValues = QueryTableResult.QueryAxisObjects.Item(1).NoDimensionPropertiesString
            RowsPropertiesValues &= QueryTableResult.QueryAxisObjects.Item(1).DimensionPropertiesString(True)
        End If
        ' Unlike the min/max handler there is no column-only fallback; a missing axis ends the
        ' command.
        If (RowsNoPropertiesValues = "" OrElse ColumnsNoPropertiesValues = "") = False Then
            If QueryTableResult.WithClause <> "" Then
                mDesignerElements &= "WITH" & "|" & QueryTableResult.WithClause & "|"
            End If
            mDesignerElements &= "SELECT" & "|"
            If QueryTableResult.IsNonEmptyDefinedOnColumn = True Then
                mDesignerElements &= "NON EMPTY" & "|"
            End If
            mDesignerElements &= ColumnsNoPropertiesValues & "|"
            If ColumnsPropertiesValues <> "" Then
                mDesignerElements &= "DIMENSION PROPERTIES" & "|"
                mDesignerElements &= ColumnsPropertiesValues & "|"
            End If
            mDesignerElements &= "ON AXIS(0)" & "|"
            mDesignerElements &= "," & "|"
            If QueryTableResult.IsNonEmptyDefinedOnRow = True Then
                mDesignerElements &= "NON EMPTY" & "|"
            End If
            ' Only the four known function names are written; any other OperationType leaves the
            ' parentheses with no function in front.
            If OperationType = "TopPercent" Then
                mDesignerElements &= OperationType & "|"
            ElseIf OperationType = "TopCount" Then
                mDesignerElements &= OperationType & "|"
            ElseIf OperationType = "BottomPercent" Then
                mDesignerElements &= OperationType & "|"
            ElseIf OperationType = "BottomCount" Then
                mDesignerElements &= OperationType & "|"
            End If
            mDesignerElements &= "(" & "|"
            mDesignerElements &= RowsNoPropertiesValues & "|"
            mDesignerElements &= "," & "|"
            ' The count goes straight into the function's second argument; for the percent forms
            ' it is read as a percentage.
            mDesignerElements &= NumberOfRecordsToTake.ToString & "|"
            mDesignerElements &= "," & "|"
            Dim myDrillMembers As QueryAdomdCellMembers
            myDrillMembers = QueryTableResult.GetFastDrillDownColumnElements(GridQueryControl, Me.mvarMouseCol)
            Dim sAllElementsss As String = ""
            If Not myDrillMembers Is Nothing Then
                If myDrillMembers.Count > 0 Then
                    For Each ColumnsMember As Microsoft.AnalysisServices.AdomdClient.Member In myDrillMembers
                        If sAllElementsss <> "" Then
                            sAllElementsss &= ","
                            mAlphaElements &= "||"
                        End If
                        sAllElementsss &= ColumnsMember.UniqueName
                        mAlphaElements &= ColumnsMember.UniqueName
                    Next
                End If
            End If

            If sAllElementsss <> "" Then
                sAllElementsss &= ","
                mAlphaElements &= "||"
            End If
            sAllElementsss &= myFastMeasure.MeasureName
            mAlphaElements &= "€MEASURES€" & myFastMeasure.MeasureName
            ' For TopCount, count 10, member [A].[x] and measure M, the row axis becomes
            ' "TopCount(rows,10,([A].[x],M))" after optimization.
            mDesignerElements &= "(" & sAllElementsss & ")" & "|"
            mDesignerElements &= ")" & "|"
            If RowsPropertiesValues <> "" Then
                mDesignerElements &= "DIMENSION PROPERTIES" & "|"
                mDesignerElements &= RowsPropertiesValues & "|"
            End If
            mDesignerElements &= "ON AXIS(1)" & "|"
            mDesignerElements &= "FROM" & "|"
            mDesignerElements &= QueryTableResult.CubeName & "|"
            If QueryTableResult.WhereClause <> "" Then
                mDesignerElements &= "WHERE" & "|" & QueryTableResult.WhereClause
            End If
            mDesignerElements = CommonRoutines.OptimizeMdxCommand(mDesignerElements)
        Else
            ' Designer mode is never consulted when the query could not be built.
            Exit Sub
        End If

        Me.CheckForDesigner()
        If Me.IsItDesigner = True Then
            Try
                Me.IsItDesigner = False
                ' The operator slot is sent empty and the value slot carries the count, under
                ' command "Isolate" plus the function name and code "80".
                Me.DesignerCommandClick(sender, Nothing, "Isolate" & OperationType, False, mAlphaElements & "||€OPERATOR€" & "||€VALUE€" & strValue, Nothing, "80", "", Nothing, Nothing)
            Catch ex As Exception
                Global.GarroTix.Orion.Utility.E(ex)
            End Try
        Else
            If mDesignerElements <> "" Then
                If QueryTableResult.CellPropertiesClause <> "" Then
                    mDesignerElements &= vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & QueryTableResult.CellPropertiesClause
                End If
                If Not Me.mvarQueryInternalBase Is Nothing Then Me.mvarQueryInternalBase = Nothing
                Me.mvarQueryInternalBase = New QueryHistory(Me.mvarQueryHistories.Parent, InternalDrillTypeEnum.SimpleDrillIsolateCommand)
                ' The function name doubles as short name and unique name, and the friendly label
                ' adds the count, for example "TopCount(10)".
                Me.mvarQueryInternalBase.ShortName = OperationType
                Me.mvarQueryInternalBase.ItemUniqueName = OperationType
                Me.mvarQueryInternalBase.FriendlyName = OperationType & "(" & NumberOfRecordsToTake.ToString & ")"
                Me.ExecuteInternalQuery(mDesignerElements, False)
            End If
        End If
    End Sub
#End Region

End Class

End Namespace
