' Handles the edit, filter and resize events of the query result grid, and rebuilds the mini-graph
' settings that resizing changes. It also shows or hides the measure columns and fills a menu item
' with the levels of a dimension or hierarchy. The handlers share QueryTableResult, the grid and
' IQueryTableStyle, and changes are saved to the style under string keys through SetValue. When
' varMiniGraph is active, a resize collects the measures' display configurations and passes them
' to MiniGraph_Set_Internal, which finishes by calling SetMiniGraph. Otherwise a resize stores
' plain widths and heights. After a filter, the filtered flag is worked out again, the results
' mode and 2D chart are refreshed, and CalculateSelection runs last.
Imports GarroTix.Connectors
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Core
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports C1.Win.C1Chart
Imports System.Data
Imports System.Collections.Generic

Imports GarroTix.Common.WinForms
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.MiniGraph
Imports GarroTix.MiniGraph.Common
Imports GarroTix.Utility
Imports C1.Win.C1FlexGrid.Print
Imports C1.Win.C1FlexGrid

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements IQueryGridSyle

        Private Sub GridQueryResults_AfterFreezeColumn(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GridQueryResults_MULTI.AfterFreezeColumn

            Try

            Catch ex As Exception

            End Try

        End Sub

        Private Sub GridQueryResults_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridQueryResults_MULTI.MouseClick
            Dim variable As String = ""
        End Sub

        Private Sub GridQueryResults_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles GridQueryResults_MULTI.AfterSort
            Dim variable As String = ""
        End Sub

        Private Sub GridQueryResults_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GridQueryResults_MULTI.AfterEdit

            Dim variable As String = ""

            Dim OldV As String
            Dim NewV As String
            Dim strCellName As String

            Try

                ' Read in AfterEdit, so this is the cell's content after the edit, even though the
                ' variable is named OldV.
                OldV = GridQueryControl.GetData(e.Row, e.Col)
                ' Edited content is recorded only when a result exists, the view is not
                ' relational, the result has column numbers and WriteToCell was set beforehand.
                If Not QueryTableResult Is Nothing AndAlso mvarDisplayMode <> DisplayModeEnum.RelationalMode AndAlso QueryTableResult.DoIHaveColNumbers Then
                    If WriteToCell Then
                        NewV = ""
                        strCellName = GridQueryControl.Cols(e.Col).Name

                        If Not QueryTableResult.InsertedCellsContent Is Nothing Then

                            ' The key joins the column name, a fixed separator and the grid row;
                            ' for example column "M1" at row 5 gives "M1|___|___|5". Removing any
                            ' existing entry first means the cell keeps only its latest content.
                            If QueryTableResult.InsertedCellsContent.ContainsKey(strCellName & "|___|___|" & e.Row.ToString) Then
                                QueryTableResult.InsertedCellsContent.Remove(strCellName & "|___|___|" & e.Row.ToString)
                            End If

                            QueryTableResult.InsertedCellsContent.Add(strCellName & "|___|___|" & e.Row.ToString, OldV)

                            ' Saves the whole collection to the style so the edited cells persist
                            ' with the table settings.
                            IQueryTableStyle.SetValue("InsertedCellsContent", QueryTableResult.InsertedCellsContent)

                        End If

                        ' Resets the editing state: WriteToCell must be set again before the next
                        ' edit is recorded. The cell at EditingRow/EditingCol gets back its saved
                        ' alignment.
                        WriteToCell = False
                        EditorFirstPass = True
                        GridQueryControl.GetCellStyle(EditingRow, EditingCol).TextAlign = EditorTextAlign

                    End If
                End If
            Catch ex As Exception

            End Try
        End Sub

        Private Sub GridQueryResults_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GridQueryResults_MULTI.BeforeEdit
            Dim variable As String = ""
        End Sub


        ''' <summary>
        ''' Filtered state of the grid, recalculated by GridQueryResults_AfterFilter and mirrored on
        ''' QueryTableResult.IsGridFiltered.
        ''' </summary>
        Public Property IsGridFiltered() As Boolean
            Get
                Return Me.mvarIsGridFiltered
            End Get
            Set(ByVal Value As Boolean)
                Me.mvarIsGridFiltered = Value
            End Set
        End Property

        Private Property LockFilter() As Boolean
            Get
                Return Me.mvarLock
            End Get
            Set(ByVal Value As Boolean)
                Me.mvarLock = Value
            End Set
        End Property

        Private Sub GridQueryResults_AfterFilter(ByVal sender As Object, ByVal e As EventArgs) Handles GridQueryResults_MULTI.AfterFilter

            Dim bShow2DGraph As Boolean = False

            Dim qGraphDeafult As QueryGraph2DAllMember = Nothing

            If QueryTableResult Is Nothing Then
                Exit Sub
            End If
            ' The result's LockFilter suppresses only one filter event: it is cleared here and the
            ' event is ignored.
            If QueryTableResult.LockFilter Then
                QueryTableResult.LockFilter = False
                Exit Sub
            End If
            ' Filter events raised while the grid is not redrawing, or while filtering is switched
            ' off, are ignored.
            If Not GridQueryControl.Redraw Then
                Exit Sub
            End If
            If Not GridQueryControl.AllowFiltering Then
                Exit Sub
            End If

            Try
                If Not mvarIQueryTableStyle Is Nothing Then
                    ' The 2D chart setting is read from the style viewed as a QueryBase; any
                    ' failure leaves it False so the chart step is skipped.
                    bShow2DGraph = CType(mvarIQueryTableStyle, QueryBase).Show2DGraph
                End If

            Catch ex As Exception

            End Try

            Try
                If GridQueryControl Is Nothing Then Exit Sub
                If QueryTableResult Is Nothing Then Exit Sub

                ' In NormalMode the filtered flags are left as they were; other modes recalculate
                ' them.
                If QueryTableResult.DisplayMode <> DisplayModeEnum.NormalMode Then

                    ' The shorter dimension decides how filtering is detected. For example, 5
                    ' columns and 20 rows leads to a check of each column's ActiveFilter. 30
                    ' columns and 10 rows leads to a search for hidden rows instead.
                    If GridQueryControl.Cols.Count <= GridQueryControl.Rows.Count Then
                        'Col
                        IsGridFiltered = False
                        ' Both flags are reset first, then set to True at the first active filter
                        ' found, which ends the loop.
                        If Not QueryTableResult Is Nothing Then
                            QueryTableResult.IsGridFiltered = False
                        End If
                        For vCol As Integer = 0 To GridQueryControl.Cols.Count - 1
                            If GridQueryControl.Cols(vCol).ActiveFilter Is Nothing Then
                            ElseIf GridQueryControl.Cols(vCol).ActiveFilter.IsActive Then
                                IsGridFiltered = True
                                If Not QueryTableResult Is Nothing Then
                                    QueryTableResult.IsGridFiltered = True
                                End If
                                Exit For
                            End If
                        Next
                    Else
                        'Row
                        IsGridFiltered = False
                        If Not QueryTableResult Is Nothing Then
                            QueryTableResult.IsGridFiltered = False
                        End If
                        For vRow As Integer = 0 To GridQueryControl.Rows.Count - 1
                            ' A hidden row is taken as the sign that a filter is in effect.
                            If Not GridQueryControl.Rows(vRow).Visible Then
                                IsGridFiltered = True
                                If Not QueryTableResult Is Nothing Then
                                    QueryTableResult.IsGridFiltered = True
                                End If
                                Exit For
                            End If
                        Next
                    End If

                Else

                End If

            Catch ex As Exception

            End Try

            Try

                ' Reapplies the current results mode to the filtered grid; errors are reported
                ' through Ostalo.E rather than stopping the handler.
                QueryTableResult.SetTableResultsModeFast_AfterFilter(GridQueryControl, QueryTableResult.ResultsMode)

            Catch ex As Exception
                GarroTix.Utility.Ostalo.E(ex)
            End Try


            Try
                Dim qGraphDe As IQueryGraphStyle
                If bShow2DGraph Then
                    qGraphDe = DirectCast(IQueryTableStyle, IQueryGraphStyle)
                    ' With no 2D graph members the handler exits here, so CalculateSelection is
                    ' not reached.
                    If QueryTableResult.QueryGraph2DAllMembers Is Nothing OrElse QueryTableResult.QueryGraph2DAllMembers.Count < 1 Then Exit Sub
                    ' AddPeriods is switched on only while the chart for the last measure is
                    ' rebuilt from the filtered grid, then switched off again.
                    QueryTableResult.QueryGraph2DAllMembers(qGraphDe.LastMeasure).AddPeriods = True
                    QueryTableResult.QueryGraph2DAllMembers(qGraphDe.LastMeasure).InitialiseChart2d(GridQueryControl)
                    QueryTableResult.QueryGraph2DAllMembers(qGraphDe.LastMeasure).AddPeriods = False
                End If

            Catch ex As Exception
                GarroTix.Utility.Ostalo.E(ex)
            End Try

            ' Runs only when every earlier step completed without an early exit.
            CalculateSelection()

        End Sub

        Private Sub GridQueryResults_BeforeFilter(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles GridQueryResults_MULTI.BeforeFilter
            Dim variable As String = ""
        End Sub

        Private Sub GridQueryResults_BeforeF1(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridQueryResults_MULTI.EnterCell
            Dim variable As String = ""
        End Sub

        Private Sub GridQueryResults_AfterResize(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GridQueryResults_MULTI.AfterResizeColumn

            Dim variable As String = ""

            Dim vColumn As Integer = e.Col
            Dim vRow As Integer = e.Row
            Dim vGridQueryControl As C1.Win.C1FlexGrid.C1FlexGrid = Nothing
            Dim vEntered As Integer = 0

            Dim vHeirarchy As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
            Dim vColumnName As String = ""

            ' Columns from FixedColumnCount onward are measure columns; only these get mini-graph
            ' widths.
            If vColumn >= QueryTableResult.FixedColumnCount Then
                'MeasureGrid Column
                If varMiniGraph.Active Then
                    Dim qm As QueryMeasure
                    ' The measure is looked up from the header row at FixedRowCount for the
                    ' resized column; without one, nothing is stored.
                    qm = QueryTableResult.GetFastQueryMeasure(CType(sender, C1.Win.C1FlexGrid.C1FlexGrid), QueryTableResult.FixedRowCount, vColumn)
                    If qm Is Nothing Then Return

                    Dim w As Decimal = CType(sender, C1.Win.C1FlexGrid.C1FlexGrid).Cols(vColumn).Width

                    Dim cfgs As New List(Of IMiniGraphConfiguration)
                    Dim change As Boolean = False

                    ' Every measure with a display is collected, because MiniGraph_Set_Internal
                    ' clears the displays of measures it is not given. Only the resized measure
                    ' gets the manual width.
                    For Each ms As QueryMeasure In QueryTableResult.QueryMeasures
                        If Not ms.Display Is Nothing Then
                            If ms.MeasureName = qm.MeasureName Then
                                ms.Display.SetValue("manual_width", True)
                                ms.Display.SetValue("width", w)
                            End If
                            change = True
                            cfgs.Add(ms.Display)
                        End If
                    Next

                    If change Then
                        MiniGraph_Set_Internal(cfgs)
                    End If

                    ' The mini-graph path ends here and skips the general width handling below.
                    SetTableExtendedTableProperties_SetFixColumnWidth(True)
                    Return
                End If
            End If

            If QueryTableResult.DisplayMode = DisplayModeEnum.RelationalMode Then
            End If


            Try
                vGridQueryControl = sender
                vEntered = vGridQueryControl.Cols(vColumn).Width

                ' Outside the mini-graph path, the new width is passed to OnSetColumnsWidth for
                ' the column index.
                OnSetColumnsWidth(vColumn, vEntered)
                Exit Sub
            Catch ex As Exception

            End Try

        End Sub

        Private Sub GridQueryResults_AfterResizeRows(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GridQueryResults_MULTI.AfterResizeRow

            Dim variable As String = ""

            Dim vColumn As Integer = e.Col
            Dim vRow As Integer = e.Row
            Dim vGridQueryControl As C1.Win.C1FlexGrid.C1FlexGrid = Nothing
            Dim vEntered As Integer = 0

            Dim vHeirarchy As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
            Dim vColumnName As String = ""

            ' Resizing in the fixed columns while mini graphs are active gives the new height to
            ' all measure displays.
            If vColumn < QueryTableResult.FixedColumnCount Then
                'Fixed,Row,Member Grid
                If varMiniGraph.Active Then
                    Dim h As Decimal = CType(sender, C1.Win.C1FlexGrid.C1FlexGrid).Rows(vRow).Height

                    Dim cfgs As New List(Of IMiniGraphConfiguration)
                    Dim change As Boolean = False


                    For Each ms As QueryMeasure In QueryTableResult.QueryMeasures
                        If Not ms.Display Is Nothing Then

                            ' Key spellings "manual_hight" and "hight" must match the ones
                            ' MiniGraph_Set_Internal reads.
                            ms.Display.SetValue("manual_hight", True)
                            ms.Display.SetValue("hight", h)
                            change = True
                            cfgs.Add(ms.Display)
                        End If
                    Next

                    If change Then
                        MiniGraph_Set_Internal(cfgs)
                    End If

                    SetTableExtendedTableProperties_SetFixColumnWidth(True)
                    Return
                End If
            End If

            Try
                vGridQueryControl = sender
                vEntered = vGridQueryControl.Rows(vRow).Height
                ' Header rows (below FixedRowCount) keep their own heights. The key is shifted by
                ' GridRowNumberCorrection; for example, row 2 with a correction of 1 is stored
                ' under key 1.
                If vRow < QueryTableResult.FixedRowCount Then
                    vRow = vRow - Me.GridRowNumberCorrection
                    If QueryTableResult.RowHeightCollection.ContainsKey(vRow) Then QueryTableResult.RowHeightCollection.Remove(vRow)
                    QueryTableResult.RowHeightCollection.Add(vRow, vEntered)
                    IQueryTableStyle.SetValue("HeaderRowHightCollection", QueryTableResult.RowHeightCollection)
                    SetTableExtendedTableProperties_SetFixColumnWidth(True)
                    Exit Sub
                End If

                ' A data row resize sets one shared RowHeight for all data rows, saved on both the
                ' style and the result. BeginUpdate/EndUpdate hold repainting until all values are
                ' set.
                vGridQueryControl.BeginUpdate()
                IQueryTableStyle.SetValue("RowHeight", vEntered)
                IQueryTableStyle.SetValue("DoWeHaveRowhight", True)
                If Not QueryTableResult Is Nothing Then
                    QueryTableResult.DoWeHaveRowheight = True
                    QueryTableResult.RowHeight = vEntered

                End If
                SetTableExtendedTableProperties_SetFixColumnWidth(True)

                vGridQueryControl.EndUpdate()

            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Applies a set of mini-graph configurations to the measures and their styles, then
        ''' renders them.
        ''' </summary>
        Private Sub MiniGraph_Set_Internal(ByVal configs As List(Of IMiniGraphConfiguration))
            ' All displays are cleared first, so any measure not named in configs ends up without
            ' a mini graph.
            For Each ms As QueryMeasure In QueryTableResult.QueryMeasures
                ms.Display = Nothing
            Next

            For Each st As QueryMeasureStyle In IQueryTableStyle.QueryMeasureStyles
                st.Display = Nothing
            Next

            Dim h As Decimal = Nothing
            Dim hm As Decimal = Nothing
            Dim manual As Boolean = False

            For Each cfg As IMiniGraphConfiguration In configs
                ' The "measure" value names the measure and is the key into both QueryMeasures and
                ' QueryMeasureStyles.
                Dim u As String = cfg.GetValue(Of String)("measure")
                Dim ms As QueryMeasure = QueryTableResult.QueryMeasures(u)
                Dim st As QueryMeasureStyle = IQueryTableStyle.QueryMeasureStyles(u)
                ms.Display = cfg
                ' A measure with no style yet gets a new one that copies its caption and unique
                ' name, so the display is saved with the table style.
                If st Is Nothing Then
                    st = New QueryMeasureStyle
                    st.Caption = ms.MeasureCaption
                    st.UniqueName = ms.MeasureName
                    st.Display = cfg
                    IQueryTableStyle.QueryMeasureStyles.Add(st)
                Else
                    st.Display = cfg
                End If

                ' hm starts at 0 and tracks the largest configured height. For heights 20, 35 and
                ' 0 it ends at 35 with manual True. If every height is 0, hm stays 0 and manual
                ' stays False.
                If cfg.GetValue(Of Decimal)("hight") > hm Then
                    hm = cfg.GetValue(Of Decimal)("hight")
                    manual = True
                End If

                Me.IQueryTableStyle.SetMeasureDisplayType(ms)
            Next

            ' Every shown measure then gets the same height, so all mini graphs share one row
            ' height.
            For Each ms As QueryMeasure In QueryTableResult.QueryMeasures
                If Not ms.Display Is Nothing Then
                    ms.Display.SetValue("hight", hm)
                    ms.Display.SetValue("manual_hight", manual)
                End If
            Next

            ' Relational mode is never rendered. Otherwise SetMiniGraph's second argument is True
            ' only when RenderAdditionalCfg is empty.
            If Not QueryTableResult.DisplayMode = DisplayModeEnum.RelationalMode Then
                If RenderAdditionalCfg.Count > 0 Then
                    SetMiniGraph(configs, False)
                Else
                    SetMiniGraph(configs, True)
                End If
            End If
        End Sub

        ''' <summary>
        ''' The setter keeps the field, the style key "ColapsExpandExtraColumns" and the result's
        ''' flag in step.
        ''' </summary>
        Public Property ColapsExpandExtraColumns() As Boolean
            Get
                Return Me.bColapsExpandExtraColumns
            End Get
            Set(ByVal Value As Boolean)
                Me.bColapsExpandExtraColumns = Value
                IQueryTableStyle.SetValue("ColapsExpandExtraColumns", Value)
                QueryTableResult.ColapsExpandExtraColumns = Value
            End Set
        End Property

        Public Sub ExpandColumns(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
            Try

                ColapsExpandExtraColumns = False
                ' Shows the measure columns from FixedColumnCount through FixedColumnCount +
                ' ColumnCount - 1; for example, 2 fixed columns and 4 measure columns gives
                ' columns 2 to 5. An exception ends the loop and leaves later columns as they
                ' were.
                For i As Integer = QueryTableResult.FixedColumnCount To QueryTableResult.FixedColumnCount + QueryTableResult.ColumnCount - 1
                    MyGridControl.Cols(i).Visible = True
                Next

            Catch ex As Exception

            End Try
        End Sub
        Public Sub ColapseColumns(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
            Try
                ColapsExpandExtraColumns = True

                ' Hides the same range that ExpandColumns shows, after setting the collapsed flag.
                For i As Integer = QueryTableResult.FixedColumnCount To QueryTableResult.FixedColumnCount + QueryTableResult.ColumnCount - 1
                    MyGridControl.Cols(i).Visible = False
                Next
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Adds one menu item for each level of the hierarchy held in ParentNode.Tag. A Dimension
        ''' tag uses its first hierarchy.
        ''' </summary>
        Private Sub AddLevels(ByVal ParentNode As ToolStripMenuItem)
            If ParentNode.Tag Is Nothing Then
                Exit Sub
            End If

            Dim vHeirarchy As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = Nothing
            Dim vDimension As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension

            Select Case True
                ' The checks compare exact runtime types, so a Tag of a derived type matches
                ' neither case and nothing is added.
                Case ParentNode.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)
                    vDimension = ParentNode.Tag
                    vHeirarchy = vDimension.Heirarchies(0)
                Case ParentNode.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                    vHeirarchy = ParentNode.Tag
            End Select

            If vHeirarchy Is Nothing Then
                Exit Sub
            End If

            If vHeirarchy.Levels.Count <= 0 Then
                Exit Sub
            End If

            For Each vUserLevel As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level In vHeirarchy.Levels

                Dim vIcon As OlapIcons16

                ' Depths 0 to 15 map to icons Level1 to Level16; for example, depth 3 gives
                ' Level4. Any other depth gets WillUse_0.
                Select Case vUserLevel.Depth
                    Case 0
                        vIcon = OlapIcons16.Level1
                    Case 1
                        vIcon = OlapIcons16.Level2
                    Case 2
                        vIcon = OlapIcons16.Level3
                    Case 3
                        vIcon = OlapIcons16.Level4
                    Case 4
                        vIcon = OlapIcons16.Level5
                    Case 5
                        vIcon = OlapIcons16.Level6
                    Case 6
                        vIcon = OlapIcons16.Level7
                    Case 7
                        vIcon = OlapIcons16.Level8
                    Case 8
                        vIcon = OlapIcons16.Level9
                    Case 9
                        vIcon = OlapIcons16.Level10
                    Case 10
                        vIcon = OlapIcons16.Level11
                    Case 11
                        vIcon = OlapIcons16.Level12
                    Case 12
                        vIcon = OlapIcons16.Level13
                    Case 13
                        vIcon = OlapIcons16.Level14
                    Case 14
                        vIcon = OlapIcons16.Level15
                    Case 15
                        vIcon = OlapIcons16.Level16
                    Case Else
                        vIcon = OlapIcons16.WillUse_0
                End Select

                ' The icon's enum value is used as the index into ImageList16Olap. Clicks go to
                ' OnLevelClicked.
                Dim vLevelNode As New ToolStripMenuItem(vUserLevel.Name, ImageList16Olap.Images(CInt(vIcon)), AddressOf OnLevelClicked)
                ' The item shows the level name unless the caption is non-empty and different from
                ' it.
                If vUserLevel.Caption = "" OrElse vUserLevel.Caption.Equals(vUserLevel.Name) Then
                Else
                    vLevelNode.Text = vUserLevel.Caption
                End If
                ' The level is stored in Tag for OnLevelClicked to read.
                vLevelNode.Tag = vUserLevel
                ParentNode.DropDownItems.Add(vLevelNode)
            Next

        End Sub

    End Class


End Namespace
