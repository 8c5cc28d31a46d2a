' Handles mouse-up clicks on the query results grid and the ascending and descending sort menu
' commands, and exposes two render configuration dictionaries that are created on first read. The
' mouse-up handler stores the clicked cell in mvarMouseRow and mvarMouseCol. It passes right
' clicks to OnFullMouseUp or OnFastMouseUp according to the display mode, and turns left clicks on
' header cells into sorts when mvarPerFormsort is set. The menu sort handlers later read those
' stored coordinates, so a mouse-up must come before a menu sort for it to target the clicked
' cell. Each sort call is raised between an ADMS_EVENT_SORT_START and an ADMS_EVENT_SORT_END
' notification.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region "- Private Members -"

    ' Event Sorting

#End Region

#Region "- Public Members -"

#End Region

#Region "- Event Handlers -"

    ''' <summary>
    ''' Shared body of the grid mouse-up handling. The sender must be the C1FlexGrid that was
    ''' clicked, and e.Button picks the path. The display mode then decides how the clicked cell is
    ''' classified and which sort method of mvarQueryTableResult runs.
    ''' </summary>
    Private Sub OnGridQueryResultsMouseUpPrivate(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal Direction As String)
        Try
            ' The stored coordinates are cleared first, so any early return leaves them at -1 and
            ' not at the cell of an earlier click.
            mvarMouseRow = -1
            mvarMouseCol = -1
            Dim SourceGrid As C1.Win.C1FlexGrid.C1FlexGrid
            Dim tmpOriginalRow As Integer
            Dim tmpOriginalCol As Integer
            ' CType throws if the sender is not a C1FlexGrid. The outer Catch receives that
            ' exception and passes it to Utility.E.
            SourceGrid = CType(sender, C1.Win.C1FlexGrid.C1FlexGrid)
            If SourceGrid Is Nothing Then Return
            tmpOriginalRow = SourceGrid.MouseRow
            tmpOriginalCol = SourceGrid.MouseCol
            ' A negative MouseRow or MouseCol means the pointer was not over a cell. Nothing is
            ' stored and nothing is dispatched.
            If tmpOriginalRow < 0 Then Return
            If tmpOriginalCol < 0 Then Return
            mvarMouseRow = tmpOriginalRow
            mvarMouseCol = tmpOriginalCol
            Select Case e.Button
                ' Right clicks only pass the original coordinates and the event to the
                ' mode-specific handler. No sorting happens on this path.
                Case Windows.Forms.MouseButtons.Right
                    Select Case mvarDisplayMode
                        Case DisplayModeEnum.ADMS_FULL
                            OnFullMouseUp(SourceGrid, tmpOriginalRow, tmpOriginalCol, e)
                        Case DisplayModeEnum.ADMS_FAST, DisplayModeEnum.ADMS_FASTDIM
                            OnFastMouseUp(SourceGrid, tmpOriginalRow, tmpOriginalCol, e)
                    End Select
                Case Windows.Forms.MouseButtons.Left
                    ' Left-click sorting is switched off entirely unless mvarPerFormsort is True.
                    If Not (mvarPerFormsort) Then Exit Sub
                    Select Case mvarDisplayMode
                        Case DisplayModeEnum.ADMS_FAST, DisplayModeEnum.ADMS_FASTDIM
                            Dim isFixedCell As Boolean = False
                            Dim isRowFixedCell As Boolean = False
                            Dim isDataCell As Boolean = False
                            ' The cell is classified against GridQueryControl's Rows.Fixed and
                            ' Cols.Fixed, not against the sender. The sort calls below then act on
                            ' GridQueryResults.
                            Dim withEventSender As C1.Win.C1FlexGrid.C1FlexGrid = GridQueryControl
                            Dim tFixedColCount As Integer = mvarQueryTableResult.FixedColumnCount
                            Dim tFixedRowCount As Integer = mvarQueryTableResult.FixedRowCount
                            ' The header-row test runs first, so a cell that is in both a fixed
                            ' row and a fixed column counts as a row-fixed cell. Example with 2
                            ' fixed rows and 1 fixed column: (1,0) is row-fixed, (3,0) is a
                            ' fixed-column cell, and (3,4) is a data cell.
                            If mvarMouseRow < withEventSender.Rows.Fixed Then 'Fila Fija
                                isFixedCell = False
                                isRowFixedCell = True : isDataCell = False
                            ElseIf mvarMouseCol < withEventSender.Cols.Fixed Then
                                isFixedCell = True
                                isRowFixedCell = False
                                isDataCell = False
                            Else
                                isDataCell = (mvarMouseRow >= withEventSender.Rows.Fixed AndAlso mvarMouseRow < withEventSender.Rows.Count)
                                isDataCell = isDataCell And (mvarMouseCol >= withEventSender.Cols.Fixed AndAlso mvarMouseCol < withEventSender.Cols.Count)
                            End If
                            ' Clicks on data cells never sort in this mode.
                            If isDataCell Then Exit Sub
                            If Not (isFixedCell = True Or isRowFixedCell = True Or isDataCell = True) Then Exit Sub
                            ' Only clicks in the header rows go past this point. A click in a
                            ' fixed column below the header rows passes the earlier check but then
                            ' does nothing.
                            If mvarMouseRow < withEventSender.Rows.Fixed Then
                                ' The corner header cell sorts the rows by that column, always
                                ' descending. The sort is skipped when the results are plain
                                ' rowsets.
                                If mvarMouseCol < withEventSender.Cols.Fixed Then
                                    If QueryTableResult.ResultsMode = Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.adomdResultsRowSets Then Exit Sub
                                    OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_START, Nothing)
                                    mvarQueryTableResult.SortGridByRow(GridQueryResults, mvarMouseCol, Nothing, Connectors.MSOlap80.AdomdInterop.QueryContext.SortModeEnum.adomdSortDesc)
                                    OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_END, Nothing)
                                ElseIf (mvarMouseCol >= withEventSender.Cols.Fixed) Then 'Fila Fija Columnas de datos.
                                    Dim tMember As Microsoft.AnalysisServices.AdomdClient.Member = Nothing
                                    Dim tMeasure As QueryMeasure
                                    Try
                                        If isRowFixedCell Then
                                            ' GetType Is compares the exact runtime type, so an
                                            ' object of a derived type is not taken as a Member
                                            ' here.
                                            If withEventSender.GetUserData(mvarMouseRow, mvarMouseCol) IsNot Nothing AndAlso withEventSender.GetUserData(mvarMouseRow, mvarMouseCol).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                                                tMember = CType(withEventSender.GetUserData(mvarMouseRow, mvarMouseCol), Microsoft.AnalysisServices.AdomdClient.Member)
                                            End If
                                        End If
                                        If Not (tMember Is Nothing) Then
                                            ' Both sides are uppercased, so the level name matches
                                            ' without regard to case. Only members of the measures
                                            ' level lead to a column sort.
                                            If tMember.LevelName.ToUpper.Equals("[Measures].[MeasuresLevel]".ToUpper) Then
                                                ' QueryMeasures is looked up by the member's
                                                ' UniqueName. The resolved QueryMeasure is passed to
                                                ' SortGridByColumn, so a measure that is not
                                                ' registered causes no sort.
                                                If QueryTableResult.QueryMeasures.Count > 0 AndAlso QueryTableResult.QueryMeasures(tMember.UniqueName) IsNot Nothing Then
                                                    tMeasure = Nothing
                                                    tMeasure = CType(QueryTableResult.QueryMeasures(tMember.UniqueName), QueryMeasure)
                                                    If Not (tMeasure Is Nothing) Then
                                                        If QueryTableResult.ResultsMode = Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.adomdResultsRowSets Then Exit Sub
                                                        OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_START, Nothing)
                                                        mvarQueryTableResult.SortGridByColumn(GridQueryResults, mvarMouseCol, tMeasure)
                                                        OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_END, Nothing)
                                                    End If
                                                End If
                                            End If
                                        Else
                                            ' Without a Member, only columns beyond the result
                                            ' columns sort. Example: with FixedColumnCount 2 and
                                            ' ColumnCount 5, columns 7 and up go to
                                            ' SortGridByExtraColumn, and columns 2 to 6 do
                                            ' nothing.
                                            If mvarMouseCol >= (QueryTableResult.FixedColumnCount + QueryTableResult.ColumnCount) Then
                                                OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_START, Nothing)
                                                mvarQueryTableResult.SortGridByExtraColumn(GridQueryResults, mvarMouseCol, Nothing)
                                                OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_END, Nothing)
                                            End If
                                        End If
                                    Catch ex As Exception
                                        ' SORT_END is raised in the Catch as well, so a listener
                                        ' that saw SORT_START also gets a finishing notification
                                        ' when the sort throws.
                                        OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_END, Nothing)
                                        GarroTix.Orion.Utility.E(ex)
                                    End Try
                                End If
                            End If
                        ' Full mode uses the result's FixedColumnCount as the column boundary and
                        ' the grid's Rows.Fixed as the row boundary.
                        Case DisplayModeEnum.ADMS_FULL
                            Dim isFixedCell As Boolean = False
                            Dim isRowFixedCell As Boolean = False
                            Dim isDataCell As Boolean = False
                            Dim tFixedColCount As Integer = mvarQueryTableResult.FixedColumnCount
                            Dim tFixedRowCount As Integer = mvarQueryTableResult.FixedRowCount
                            Dim withEventSender As C1.Win.C1FlexGrid.C1FlexGrid = GridQueryControl
                            ' Example with Rows.Fixed 2 and FixedColumnCount 3: (2,3) is a data
                            ' cell and returns. (2,1) is neither a data cell nor in a header row,
                            ' so it falls through and does nothing.
                            isDataCell = (mvarMouseRow >= withEventSender.Rows.Fixed AndAlso mvarMouseRow < withEventSender.Rows.Count)
                            isDataCell = isDataCell And (mvarMouseCol >= tFixedColCount AndAlso mvarMouseCol < withEventSender.Cols.Count)
                            If isDataCell Then
                                Exit Sub
                            End If
                            If mvarMouseRow < withEventSender.Rows.Fixed Then
                                ' Header cells over the fixed columns sort the rows with
                                ' SortGridByRow1, always descending. Column 0 is excluded by the >
                                ' 0 test.
                                If mvarMouseCol < mvarQueryTableResult.FixedColumnCount AndAlso mvarMouseCol > 0 Then
                                    If QueryTableResult.ResultsMode = Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.adomdResultsRowSets Then Exit Sub
                                    OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_START, Nothing)
                                    mvarQueryTableResult.SortGridByRow1(GridQueryResults, mvarMouseCol, Nothing, Connectors.MSOlap80.AdomdInterop.QueryContext.SortModeEnum.adomdSortDesc)
                                    OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_END, Nothing)
                                ElseIf mvarMouseCol >= mvarQueryTableResult.FixedColumnCount AndAlso mvarMouseCol > 0 Then
                                    Try
                                        ' The column member is found from the clicked row and the
                                        ' column offset by the fixed columns. Example: clicking
                                        ' column 5 with 3 fixed columns asks for result column 2.
                                        Dim tParserMember As QueryTableParserMember = mvarQueryTableResult.GetColumnParserMember(tmpOriginalRow, tmpOriginalCol - tFixedColCount)
                                        ' In rowset mode this check returns before any full-mode
                                        ' column sort, including the extra-column sort further
                                        ' down.
                                        If QueryTableResult.ResultsMode = Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.adomdResultsRowSets Then Exit Sub
                                        If Not (tParserMember Is Nothing) Then
                                            If tParserMember.LevelName.ToUpper.Equals("[Measures].[MeasuresLevel]".ToUpper) Then
                                                If QueryTableResult.QueryMeasures.Count > 0 AndAlso QueryTableResult.QueryMeasures(tParserMember.UniqueName) IsNot Nothing Then
                                                    ' Measures whose data type is String are sorted by
                                                    ' SortGridByColumnFull with True, and the handler
                                                    ' returns there.
                                                    If QueryTableResult.QueryMeasures(tParserMember.UniqueName).MeasureDataType = DbType.String Then
                                                        OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_START, Nothing)
                                                        mvarQueryTableResult.SortGridByColumnFull(GridQueryResults, mvarMouseCol, Nothing, True)
                                                        OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_END, Nothing)
                                                        Exit Sub
                                                    End If
                                                End If
                                                ' Non-string measures, and measure-level members not
                                                ' found in QueryMeasures, are sorted by
                                                ' SortGridByColumn1 with False.
                                                OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_START, Nothing)
                                                mvarQueryTableResult.SortGridByColumn1(GridQueryResults, mvarMouseCol, Nothing, False)
                                                OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_END, Nothing)
                                            End If
                                        Else
                                            ' When no parser member is found for the column, only
                                            ' columns past FixedColumnCount + ColumnCount sort,
                                            ' through SortGridByExtraColumn1.
                                            If mvarMouseCol >= (QueryTableResult.FixedColumnCount + QueryTableResult.ColumnCount) Then
                                                OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_START, Nothing)
                                                mvarQueryTableResult.SortGridByExtraColumn1(GridQueryResults, mvarMouseCol, Nothing)
                                                OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_END, Nothing)
                                            End If
                                        End If
                                    Catch ex As Exception
                                        OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_END, Nothing)
                                        GarroTix.Orion.Utility.E(ex)
                                    End Try
                                End If
                            End If
                        ' In any other display mode, left clicks do nothing.
                        Case Else
                    End Select
            End Select
        Catch ex As Exception
            ' Errors from classification and from the right-click handlers are passed to
            ' Utility.E. Sort errors caught by the inner Try blocks are also passed to it.
            GarroTix.Orion.Utility.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Menu click handler for ascending sort. It acts on the cell stored by the last grid mouse-up,
    ''' not on the current pointer position. When the menu item has no Tag, the display mode and the
    ''' stored cell choose the sort. When it has a Tag, the Tag's type alone chooses between the two
    ''' column-menu sorts.
    ''' </summary>
    Private Sub OnSortAscending(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tVistasName As String = ""
        If sender Is Nothing Then Exit Sub
        ' The exact type is compared, so only a ToolStripMenuItem sender is handled and any other
        ' sender is ignored.
        If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Exit Sub
        Dim tSource As System.Windows.Forms.ToolStripMenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)
        If tSource Is Nothing Then Exit Sub
        ' No Tag: the stored coordinates decide between a row sort and a column sort.
        If tSource.Tag Is Nothing Then
            Try
                If DisplayMode = DisplayModeEnum.ADMS_FULL Then
                    ' This is the same fixed-column range as the full-mode left-click row sort,
                    ' but ascending. Every other column, including column 0, goes to
                    ' SortGridByColumnMenu1, and that call is not blocked in rowset mode.
                    If mvarMouseCol < mvarQueryTableResult.FixedColumnCount AndAlso mvarMouseCol > 0 Then
                        If QueryTableResult.ResultsMode = Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.adomdResultsRowSets Then Exit Sub
                        OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_START, Nothing)
                        mvarQueryTableResult.SortGridByRow1(GridQueryResults, mvarMouseCol, Nothing, Connectors.MSOlap80.AdomdInterop.QueryContext.SortModeEnum.adomdSortAsc)
                        OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_END, Nothing)
                        ' Returning here skips the Col update at the end, so a row sort leaves the
                        ' grid's current column where it was.
                        Exit Sub
                    Else
                        OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_START, Nothing)
                        mvarQueryTableResult.SortGridByColumnMenu1(GridQueryResults, mvarMouseCol, Connectors.MSOlap80.AdomdInterop.QueryContext.SortModeEnum.adomdSortAsc)
                        OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_END, Nothing)
                    End If
                Else
                    ' In the other modes, only a header-row cell in a column below this object's
                    ' FixedColumnCount sorts rows. Every other stored cell falls through to the
                    ' column sort.
                    If mvarMouseRow < GridQueryResults.Rows.Fixed Then
                        If mvarMouseCol < FixedColumnCount Then
                            If QueryTableResult.ResultsMode = Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.adomdResultsRowSets Then Exit Sub
                            OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_START, Nothing)
                            mvarQueryTableResult.SortGridByRow(GridQueryResults, mvarMouseCol, Nothing, Connectors.MSOlap80.AdomdInterop.QueryContext.SortModeEnum.adomdSortAsc)
                            OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_END, Nothing)
                            Exit Sub
                        End If
                    End If
                    ' Data cells and header cells over data columns alike sort the stored column
                    ' through SortGridByColumnMenu.
                    OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_START, Nothing)
                    mvarQueryTableResult.SortGridByColumnMenu(GridQueryResults, mvarMouseCol, Connectors.MSOlap80.AdomdInterop.QueryContext.SortModeEnum.adomdSortAsc)
                    OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_END, Nothing)
                End If
                ' After a column sort, the grid's current column is moved to the sorted column.
                Me.GridQueryResults.Col = mvarMouseCol
            Catch ex As Exception
                ' SORT_END is raised here as well, so a failing sort still produces a finishing
                ' notification before the error is passed to Utility.E.
                OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_END, Nothing)
                GarroTix.Orion.Utility.E(ex)
            End Try
        Else
            ' Only the Tag's type is used. The tag object itself is not passed on, and the sort
            ' still uses mvarMouseCol from the last mouse-up. Exceptions from this branch are not
            ' caught inside the handler.
            If tSource.Tag.GetType Is GetType(QueryTableParserMember) Then
                Dim tParserMember As QueryTableParserMember = CType(tSource.Tag, QueryTableParserMember)
                If tParserMember Is Nothing Then Exit Sub
                OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_START, Nothing)
                mvarQueryTableResult.SortGridByColumnMenu1(GridQueryResults, mvarMouseCol, Connectors.MSOlap80.AdomdInterop.QueryContext.SortModeEnum.adomdSortAsc)
                OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_END, Nothing)
            ElseIf tSource.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                Dim tMember As Microsoft.AnalysisServices.AdomdClient.Member = CType(tSource.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                If tMember Is Nothing Then Exit Sub
                OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_START, Nothing)
                mvarQueryTableResult.SortGridByColumnMenu(GridQueryResults, mvarMouseCol, Connectors.MSOlap80.AdomdInterop.QueryContext.SortModeEnum.adomdSortAsc)
                OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_END, Nothing)
            End If
            ' The current column is updated even when the Tag matched neither type and no sort
            ' ran.
            Me.GridQueryResults.Col = mvarMouseCol
        End If
    End Sub

    ''' <summary>
    ''' Mirrors OnSortAscending step for step, with adomdSortDesc in every sort call. The same
    ''' stored cell, display mode and Tag type decide which sort method runs.
    ''' </summary>
    Private Sub OnSortDescending(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tVistasName As String = ""
        If sender Is Nothing Then Exit Sub
        If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Exit Sub
        Dim tSource As System.Windows.Forms.ToolStripMenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)
        If tSource Is Nothing Then Exit Sub
        If tSource.Tag Is Nothing Then
            Try
                If DisplayMode = DisplayModeEnum.ADMS_FULL Then
                    ' Full mode: header cells over fixed columns 1 and up get a descending row
                    ' sort. All other stored columns get a descending column-menu sort.
                    If mvarMouseCol < mvarQueryTableResult.FixedColumnCount AndAlso mvarMouseCol > 0 Then
                        If QueryTableResult.ResultsMode = Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.adomdResultsRowSets Then Exit Sub
                        OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_START, Nothing)
                        mvarQueryTableResult.SortGridByRow1(GridQueryResults, mvarMouseCol, Nothing, Connectors.MSOlap80.AdomdInterop.QueryContext.SortModeEnum.adomdSortDesc)
                        OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_END, Nothing)
                        Exit Sub
                    Else
                        OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_START, Nothing)
                        mvarQueryTableResult.SortGridByColumnMenu1(GridQueryResults, mvarMouseCol, Connectors.MSOlap80.AdomdInterop.QueryContext.SortModeEnum.adomdSortDesc)
                        OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_END, Nothing)
                    End If
                Else
                    ' Other modes: only the header-row cell in the fixed columns gets a row sort.
                    ' The row sort in rowset mode returns without sorting.
                    If mvarMouseRow < GridQueryResults.Rows.Fixed Then
                        If mvarMouseCol < FixedColumnCount Then
                            If QueryTableResult.ResultsMode = Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.adomdResultsRowSets Then Exit Sub
                            OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_START, Nothing)
                            mvarQueryTableResult.SortGridByRow(GridQueryResults, mvarMouseCol, Nothing, Connectors.MSOlap80.AdomdInterop.QueryContext.SortModeEnum.adomdSortDesc)
                            OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_END, Nothing)
                            Exit Sub
                        End If
                    End If
                    OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_START, Nothing)
                    mvarQueryTableResult.SortGridByColumnMenu(GridQueryResults, mvarMouseCol, Connectors.MSOlap80.AdomdInterop.QueryContext.SortModeEnum.adomdSortDesc)
                    OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_END, Nothing)
                End If
                ' Reached only after a column sort. The row-sort paths return before this line.
                Me.GridQueryResults.Col = mvarMouseCol
            Catch ex As Exception
                OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_END, Nothing)
                GarroTix.Orion.Utility.E(ex)
            End Try
        Else
            ' With a Tag, its type picks the column-menu sort, and the column still comes from
            ' mvarMouseCol.
            If tSource.Tag.GetType Is GetType(QueryTableParserMember) Then
                Dim tParserMember As QueryTableParserMember = CType(tSource.Tag, QueryTableParserMember)
                If tParserMember Is Nothing Then Exit Sub
                OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_START, Nothing)
                mvarQueryTableResult.SortGridByColumnMenu1(GridQueryResults, mvarMouseCol, Connectors.MSOlap80.AdomdInterop.QueryContext.SortModeEnum.adomdSortDesc)
                OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_END, Nothing)
            ElseIf tSource.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                Dim tMember As Microsoft.AnalysisServices.AdomdClient.Member = CType(tSource.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                If tMember Is Nothing Then Exit Sub
                OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_START, Nothing)
                mvarQueryTableResult.SortGridByColumnMenu(GridQueryResults, mvarMouseCol, Connectors.MSOlap80.AdomdInterop.QueryContext.SortModeEnum.adomdSortDesc)
                OnPropertyChanged(PropertyEnum.ADMS_EVENT_SORT_END, Nothing)
            End If
            Me.GridQueryResults.Col = mvarMouseCol
        End If
    End Sub

#End Region

#Region "- Properties -"

    ''' <summary>
    ''' The getter never returns Nothing: on first read, or after Nothing is assigned, it stores and
    ''' returns a new empty dictionary. Callers therefore get the stored instance and can add
    ''' entries to it directly.
    ''' </summary>
    Public Property RenderAdditionalCfg() As Dictionary(Of String, String)
        Get
            If mvarRenderAdditionalCfg Is Nothing Then mvarRenderAdditionalCfg = New Dictionary(Of String, String)
            Return mvarRenderAdditionalCfg
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            mvarRenderAdditionalCfg = value
        End Set
    End Property

    ''' <summary>
    ''' Like RenderAdditionalCfg, the getter creates an empty dictionary when none is stored. The
    ''' setter stores the given value as is, so assigning Nothing makes the next read create a fresh
    ''' empty dictionary.
    ''' </summary>
    Public Property RenderAdditionalCfgCompensation() As Dictionary(Of String, String)
        Get
            If mvarRenderAdditionalCfgCompensation Is Nothing Then mvarRenderAdditionalCfgCompensation = New Dictionary(Of String, String)
            Return mvarRenderAdditionalCfgCompensation
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            If mvarRenderAdditionalCfgCompensation Is Nothing Then mvarRenderAdditionalCfgCompensation = New Dictionary(Of String, String)
            mvarRenderAdditionalCfgCompensation = value
        End Set
    End Property

#End Region

#Region "- Event Handlers -"

    ''' <summary>
    ''' MiniGraph control configuration.
    ''' </summary>
    Private Sub OnMiniGraphMenuConfig()
        Try

        Catch ex As Exception
        End Try
    End Sub

#End Region

End Class
End Namespace
