' Renders the current query result into the results grid in one of three display modes: simple,
' partial or full. The three overridden display methods run the same sequence. Each marks the
' table as not finished and shows a wait cursor, and stops early when there is no result. It then
' switches the result's display mode and rebuilds measure styles and exceptions. Next it fills
' GridQueryResults, copies the WITH and WHERE clauses to a dashboard panel when hosted in one,
' applies mvarResultsMode, and refreshes statistics, notes and zoom styling. Between steps it
' raises PropertyChanged notifications so listening views can clear, repaint or resize in step
' with the grid.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.QueryModel
Imports GarroTix.Orion
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Common
Imports C1.Win.C1Chart
Imports System.Drawing.Imaging

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

        ''' <summary>
        ''' Set to False at the start of each display method and to True only as its last step
        ''' before the cursor is restored. When the result is Nothing the method exits early and the
        ''' flag stays False.
        ''' </summary>
        Public Property ResultsTableOver() As Boolean
            Get
                ResultsTableOver = mvarResultsTableOver
            End Get
            Set(ByVal value As Boolean)
                mvarResultsTableOver = value
            End Set
        End Property

        ''' <summary>
        ''' When True, the display methods skip PrepareStatistics. None of them changes this flag.
        ''' </summary>
        Public Property IsItChangedView() As Boolean
            Get
                IsItChangedView = mvarIsItChangedView
            End Get
            Set(ByVal value As Boolean)
                mvarIsItChangedView = value
            End Set
        End Property

        ''' <summary>
        ''' Simple mode sets the display mode and prepares styles and exceptions before the grid is
        ''' filled, then picks the results mode by checking whether the display mode changed.
        ''' </summary>
        Protected Overrides Sub DisplayCellsetSimple(Optional ByVal IsInternalQuery As Boolean = False, Optional ByVal IsHistoryQuery As Boolean = False)
            ResultsTableOver = False
            Me.Cursor = Cursors.WaitCursor

            Dim MyCubePlayerDashboardDataSource As CubePlayerDashboardDataSource
            Dim boolDisplayIcons As Boolean = False
            Dim normalNeedNewSimple As Boolean = False
            ' With no result there is nothing to draw. The cursor is restored, but
            ' ResultsTableOver is left False.
            If mvarQueryTableResult Is Nothing Then
                Me.Cursor = Cursors.Default
                Exit Sub
            End If
            ' Internal queries clear the blank-row, blank-column and header reset flags before
            ' redrawing. External queries leave them as they are.
            If IsInternalQuery Then
                QueryTableResult.bBlanksColumnNeedReset = False
                QueryTableResult.bBlanksRowNeedReset = False
                QueryTableResult.bHeadersNeedReset = False
            End If
            ' Exceptions already on the table style are removed here so that the AddExceptions
            ' call below does not stack a second copy.
            If IsInternalQuery AndAlso mvarIQueryTableStyle IsNot Nothing Then mvarIQueryTableStyle.RemoveExceptions(True)

            OnPropertyChanged(PropertyEnum.VPGridClear)

            ' Records whether the mode is actually changing. This decides which
            ' SetTableResultsModeFast sequence runs further down.
            If mvarQueryTableResult.DisplayMode <> DisplayModeEnum.Simple Then normalNeedNewSimple = True
            mvarQueryTableResult.DisplayMode = DisplayModeEnum.Simple
            OnPropertyChanged(PropertyEnum.QueryTableResult, mvarQueryTableResult)

            OnPropertyChanged(PropertyEnum.PrepareMeasureStyle)
            PrepareMeasureStyles()

            ' An external query builds exceptions fresh. An internal query only re-applies them,
            ' and only when the result already has some defined.
            If Not IsInternalQuery Then
                PrepareExceptions()
            ElseIf mvarQueryTableResult.IsExceptionDefined Then
                AddExceptions("")
            End If

            OnPropertyChanged(PropertyEnum.PrepareMeasureStyle)

            ' Icons are shown only when both counts are at most 200 and ShowIconsonGrid(1000)
            ' returns True. For example, 150 rows by 250 columns turns icons off.
            If QueryTableResult.RowCount > 200 OrElse QueryTableResult.ColumnCount > 200 OrElse Not ShowIconsonGrid(1000) Then
                boolDisplayIcons = False
            Else
                boolDisplayIcons = True
            End If

            ' Image lists are passed as Nothing only when icons are off and the table is neither
            ' pivot nor mixed. Pivot and mixed tables always get the KPI lists.
            If Not boolDisplayIcons AndAlso Not (IsPivotTable Or IsMixedTable) Then
                Me.mvarQueryTableResult.DisplaySimpleCellset(Me.GridQueryResults, GridResultsModeEnum.NormalResults, Nothing, Nothing)
            Else
                Me.mvarQueryTableResult.DisplaySimpleCellset(Me.GridQueryResults, GridResultsModeEnum.NormalResults, Me.ImageList16KPI, Me.ImageList32KPI)
            End If
            ' When hosted as a dashboard data source, the panel keeps the result's WITH and WHERE
            ' clauses, and the source is flagged as a dashboard.
            If TypeOf Me.Tag Is CubePlayerDashboardDataSource Then
                MyCubePlayerDashboardDataSource = Me.Tag
                MyCubePlayerDashboardDataSource.QueryDashBoardPanel.MDXWithStringOriginal = QueryTableResult.WithClause
                MyCubePlayerDashboardDataSource.QueryDashBoardPanel.MDXWhereStringOriginal = QueryTableResult.WhereClause
                IsItDashboard = True
            End If
            OnPropertyChanged(PropertyEnum.Repaint)
            OnPropertyChanged(PropertyEnum.CurrentDisplayMode)
            OnPropertyChanged(PropertyEnum.PrepareMeasureStyle)

            ' A result with row hierarchies but no column hierarchies is always shown in normal
            ' mode, whatever mvarResultsMode holds.
            If Me.QueryTableResult.CPColumnQueryHierarchies.Count = 0 AndAlso Me.QueryTableResult.CPRowQueryHierarchies.Count > 0 Then
                QueryTableResult.SetTableResultsModeFast(Me.GridQueryResults, GridResultsModeEnum.NormalResults)
            ElseIf normalNeedNewSimple Then
                If mvarResultsMode = GridResultsModeEnum.NormalResults Then
                    QueryTableResult.SetTableResultsModeFast(Me.GridQueryResults, GridResultsModeEnum.NormalResults)
                Else
                    QueryTableResult.SetTableResultsModeFast(Me.GridQueryResults, GridResultsModeEnum.NormalResults)
                    QueryTableResult.SkipNormalView = True
                    QueryTableResult.SetTableResultsModeFast(Me.GridQueryResults, mvarResultsMode)
                    QueryTableResult.SkipNormalView = False
                End If
            Else
                QueryTableResult.SetTableResultsModeFast(Me.GridQueryResults, mvarResultsMode)
            End If

            OnPropertyChanged(PropertyEnum.PrepareDataComboZoom)

            OnPropertyChanged(PropertyEnum.PrepareMeasureStyle)

            ' Statistics are rebuilt only for a fresh view, not when IsItChangedView is set.
            If Not IsItChangedView Then PrepareStatistics(IsInternalQuery)
            OnPropertyChanged(PropertyEnum.QueryTableResult, mvarQueryTableResult)
            OnPropertyChanged(PropertyEnum.VPGridResize)
            OnPropertyChanged(PropertyEnum.PrepareDataComboZoom)

            CheckForNotes()

            ' Restyles for zoom only when a real, non-unit zoom is active and this redraw did not
            ' come from setByZoom. A zoom of 1.5 triggers it; 0 or 1 does not.
            If ZoomActual > 0 AndAlso ZoomActual <> 1 AndAlso Not setByZoom Then
                Me.SetTableStyle_A(Nothing, True)
            End If

            ResultsTableOver = True
            Me.Cursor = Cursors.Default

        End Sub

        ''' <summary>
        ''' Partial mode follows the simple sequence. It fills the grid with DisplayPartialCellset,
        ''' which also receives the OLAP image list, and handles a mode change without an
        ''' intermediate normal pass.
        ''' </summary>
        Protected Overrides Sub DisplayCellsetPartial(Optional ByVal IsInternalQuery As Boolean = False, Optional ByVal IsHistoryQuery As Boolean = False)
            ResultsTableOver = False
            Me.Cursor = Cursors.WaitCursor

            Dim MyCubePlayerDashboardDataSource As CubePlayerDashboardDataSource
            Dim isUpadated As Double = 0
            If mvarQueryTableResult Is Nothing Then
                Me.Cursor = Cursors.Default
                Exit Sub
            End If
            Dim normalNeedNewPartial As Boolean = False

            Dim boolDisplayIcons As Boolean = False
            If IsInternalQuery Then
                QueryTableResult.bBlanksColumnNeedReset = False
                QueryTableResult.bBlanksRowNeedReset = False
                QueryTableResult.bHeadersNeedReset = False
            End If
            If IsInternalQuery AndAlso mvarIQueryTableStyle IsNot Nothing Then mvarIQueryTableStyle.RemoveExceptions(True)

            OnPropertyChanged(PropertyEnum.VPGridClear)

            ' Tracks whether the display mode is switching into Partial. This chooses the
            ' results-mode branch below.
            If mvarQueryTableResult.DisplayMode <> DisplayModeEnum.Partial Then normalNeedNewPartial = True
            mvarQueryTableResult.DisplayMode = DisplayModeEnum.Partial
            OnPropertyChanged(PropertyEnum.QueryTableResult, mvarQueryTableResult)

            OnPropertyChanged(PropertyEnum.PrepareMeasureStyle)
            PrepareMeasureStyles()

            If Not IsInternalQuery Then
                PrepareExceptions()
            ElseIf mvarQueryTableResult.IsExceptionDefined Then
                AddExceptions("Uzmi")
            End If

            OnPropertyChanged(PropertyEnum.PrepareMeasureStyle)

            If QueryTableResult.RowCount > 200 OrElse QueryTableResult.ColumnCount > 200 OrElse Not ShowIconsonGrid(1000) Then
                boolDisplayIcons = False
            Else
                boolDisplayIcons = True
            End If

            ' Without icons and outside pivot or mixed tables, all three image lists are passed as
            ' Nothing.
            If Not boolDisplayIcons AndAlso Not (IsPivotTable Or IsMixedTable) Then
                Me.mvarQueryTableResult.DisplayPartialCellset(Me.GridQueryResults, GridResultsModeEnum.NormalResults, Nothing, Nothing, Nothing)
            Else
                Me.mvarQueryTableResult.DisplayPartialCellset(Me.GridQueryResults, GridResultsModeEnum.NormalResults, Me.ImageList16KPI, Me.ImageList32KPI, Me.ImageList16Olap)
            End If
            If TypeOf Me.Tag Is CubePlayerDashboardDataSource Then
                MyCubePlayerDashboardDataSource = Me.Tag
                MyCubePlayerDashboardDataSource.QueryDashBoardPanel.MDXWithStringOriginal = QueryTableResult.WithClause
                MyCubePlayerDashboardDataSource.QueryDashBoardPanel.MDXWhereStringOriginal = QueryTableResult.WhereClause
                IsItDashboard = True
            End If

            OnPropertyChanged(PropertyEnum.Repaint)
            OnPropertyChanged(PropertyEnum.PrepareMeasureStyle)
            OnPropertyChanged(PropertyEnum.CurrentDisplayMode)

            If Me.QueryTableResult.CPColumnQueryHierarchies.Count = 0 AndAlso Me.QueryTableResult.CPRowQueryHierarchies.Count > 0 Then
                Me.QueryTableResult.SetTableResultsModeFast(Me.GridQueryResults, GridResultsModeEnum.NormalResults)
            ElseIf normalNeedNewPartial Then
                If mvarResultsMode = GridResultsModeEnum.NormalResults Then
                    Me.QueryTableResult.SetTableResultsModeFast(Me.GridQueryResults, GridResultsModeEnum.NormalResults)
                Else
                    QueryTableResult.SkipNormalView = False
                    Me.QueryTableResult.SetTableResultsModeFast(Me.GridQueryResults, mvarResultsMode)
                End If
            Else
                Me.QueryTableResult.SetTableResultsModeFast(Me.GridQueryResults, mvarResultsMode)
            End If
            OnPropertyChanged(PropertyEnum.PrepareDataComboZoom)
            OnPropertyChanged(PropertyEnum.PrepareMeasureStyle)

            ' Any exception from PrepareStatistics is caught and discarded, so notes, zoom styling
            ' and the completion flag still follow.
            Try
                If Not IsItChangedView Then PrepareStatistics(IsInternalQuery)
            Catch ex As Exception
            End Try

            OnPropertyChanged(PropertyEnum.QueryTableResult, mvarQueryTableResult)
            OnPropertyChanged(PropertyEnum.PrepareDataComboZoom)
            CheckForNotes()

            ' Same zoom rule as the other modes: a positive zoom other than 1, not set by zoom
            ' itself.
            If ZoomActual > 0 AndAlso ZoomActual <> 1 AndAlso Not setByZoom Then
                Me.SetTableStyle_A(Nothing, True)
            End If

            ResultsTableOver = True

            Me.Cursor = Cursors.Default
        End Sub

        ''' <summary>
        ''' Full mode does not track a mode change. It fills the grid first and only then prepares
        ''' measure styles and exceptions. It uses the slower SetTableResultsMode with KPI image
        ''' lists, and records timing figures for external queries.
        ''' </summary>
        Protected Overrides Sub DisplayCellsetFull(Optional ByVal IsInternalQuery As Boolean = False, Optional ByVal IsHistoryQuery As Boolean = False)
            ResultsTableOver = False
            Me.Cursor = Cursors.WaitCursor

            Dim MyCubePlayerDashboardDataSource As CubePlayerDashboardDataSource
            If mvarQueryTableResult Is Nothing Then
                Me.Cursor = Cursors.Default
                Exit Sub
            End If
            Dim boolDisplayIcons As Boolean = False
            If IsInternalQuery Then
                QueryTableResult.bBlanksColumnNeedReset = False
                QueryTableResult.bBlanksRowNeedReset = False
                QueryTableResult.bHeadersNeedReset = False
            End If
            If IsInternalQuery AndAlso mvarIQueryTableStyle IsNot Nothing Then mvarIQueryTableStyle.RemoveExceptions(True)

            OnPropertyChanged(PropertyEnum.VPGridClear)

            mvarQueryTableResult.DisplayMode = DisplayModeEnum.Full
            OnPropertyChanged(PropertyEnum.QueryTableResult, mvarQueryTableResult)

            OnPropertyChanged(PropertyEnum.PrepareMeasureStyle)

            ' Same 200-row, 200-column and ShowIconsonGrid test as the other modes. Here it
            ' selects between the image and no-image fill methods, and only the OLAP list is used.
            If QueryTableResult.RowCount > 200 OrElse QueryTableResult.ColumnCount > 200 OrElse Not ShowIconsonGrid(1000) Then
                boolDisplayIcons = False
            Else
                boolDisplayIcons = True
            End If

            If Not boolDisplayIcons Then
                Me.mvarQueryTableResult.DisplayFullCellsetNoImage(Me.GridQueryResults)
            Else
                Me.mvarQueryTableResult.DisplayFullCellsetImage(Me.GridQueryResults, Me.ImageList16Olap)
            End If

            OnPropertyChanged(PropertyEnum.ReleasedQueryMode)

            ' The grid data array is built from the grid just filled, so this call must follow the
            ' display call.
            Me.mvarQueryTableResult.PrepareGridDataArray(Me.GridQueryResults)
            If TypeOf Me.Tag Is CubePlayerDashboardDataSource Then
                MyCubePlayerDashboardDataSource = Me.Tag
                MyCubePlayerDashboardDataSource.QueryDashBoardPanel.MDXWithStringOriginal = QueryTableResult.WithClause
                MyCubePlayerDashboardDataSource.QueryDashBoardPanel.MDXWhereStringOriginal = QueryTableResult.WhereClause
                IsItDashboard = True
            End If

            OnPropertyChanged(PropertyEnum.Repaint)

            OnPropertyChanged(PropertyEnum.PrepareMeasureStyle)
            ' In full mode, styles and exceptions are applied after the grid has content, unlike
            ' the simple and partial paths.
            PrepareMeasureStyles()
            If Not IsInternalQuery Then
                PrepareExceptions()
            ElseIf mvarQueryTableResult.IsExceptionDefined Then
                AddExceptions("")
            End If

            OnPropertyChanged(PropertyEnum.CurrentDisplayMode)
            OnPropertyChanged(PropertyEnum.PrepareMeasureStyle)

            ' With row hierarchies and no column hierarchies, normal mode is applied alone.
            ' Otherwise the grid is reset to the original layout before the current results mode
            ' is applied.
            If Me.QueryTableResult.CPColumnQueryHierarchies.Count = 0 AndAlso Me.QueryTableResult.CPRowQueryHierarchies.Count > 0 Then
                mvarQueryTableResult.SetTableResultsMode(Me.GridQueryResults, GridResultsModeEnum.NormalResults, Me.ImageList16KPI, Me.ImageList32KPI)
            Else
                mvarQueryTableResult.SetTableResultsMode(Me.GridQueryResults, GridResultsModeEnum.Original, Me.ImageList16KPI, Me.ImageList32KPI)
                mvarQueryTableResult.SetTableResultsMode(Me.GridQueryResults, mvarResultsMode, Me.ImageList16KPI, Me.ImageList32KPI)
            End If
            OnPropertyChanged(PropertyEnum.PrepareDataComboZoom)

            OnPropertyChanged(PropertyEnum.PrepareMeasureStyle)

            ' Timings are copied only for external queries. Execution time comes from this
            ' source's mvarQueryExecutionTime, while the other timings come from the result.
            If Not IsInternalQuery Then
                mvarIQueryStatistics.QueryDisplayTime = QueryTableResult.QueryDisplayTime
                mvarIQueryStatistics.QueryExecutionTime = mvarQueryExecutionTime
                mvarIQueryStatistics.QueryParseTime = QueryTableResult.QueryParseTime
                mvarIQueryStatistics.QueryPrepareDataTime = QueryTableResult.QueryPrepareDataTime
                mvarIQueryStatistics.QueryPrepareGridTime = QueryTableResult.QueryPrepareGridTime
            End If

            OnPropertyChanged(PropertyEnum.PrepareMeasureStyle)
            If Not IsItChangedView Then PrepareStatistics(IsInternalQuery)
            OnPropertyChanged(PropertyEnum.QueryTableResult, mvarQueryTableResult)
            OnPropertyChanged(PropertyEnum.PrepareDataComboZoom)
            CheckForNotes()

            ' Zoom restyle applies under the same conditions as in simple and partial mode.
            If ZoomActual > 0 AndAlso ZoomActual <> 1 AndAlso Not setByZoom Then
                Me.SetTableStyle_A(Nothing, True)
            End If

            ' Marks the full render as complete; an early return never reaches this point.
            ResultsTableOver = True
            Me.Cursor = Cursors.Default
        End Sub

    End Class

End Namespace
