' Manages cell merging and mini graph settings for the static report grid. GroupCells and
' MergeDataRows add merged ranges to GridQueryControl, and ResetGrid clears those ranges along
' with each measure's display settings. The context-menu handlers visit every cell of each
' selection in GridQueryResults_MULTI. For each cell they find the mini graph renderer and update
' two shared dictionaries, RenderAdditionalCfg and RenderAdditionalCfgCompensation. Each change is
' stored in IQueryTableStyle, and the graphs are then rebuilt by passing every measure's Display
' to SetMiniGraph.
Imports System.Windows.Forms.Control
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports System.Windows.Forms
Imports C1.Win.C1Chart


Imports GarroTix.MiniGraph

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerStaticReportTableSource
        Inherits CubePlayerStaticReportBaseSource


#Region " Grid data methods "

        ''' <summary>
        ''' Group slicer cells by position for measures grouping. This is used in order to be able to group un group row cells in the grid
        ''' </summary>
        Private Function GroupCells(ByVal wholePath As Boolean, ByVal row As Integer) As SortedList(Of String, List(Of Integer))
            ' Keys are header UniqueName strings, or a whole header path joined with semicolons.
            ' Values are the indexes of the columns sharing that key, in ascending order because
            ' columns are scanned left to right. The SortedList orders its keys by string, not by
            ' column.
            Dim ret As New SortedList(Of String, List(Of Integer))
            ' Only data columns from FixedColumnCount onward are grouped, so fixed columns are
            ' never merged here.
            For i As Integer = FixedColumnCount To GridQueryControl.Cols.Count - 1
                Dim slicerUniqueName As String
                If wholePath Then
                    slicerUniqueName = String.Empty
                    ' With wholePath, the key joins the value of every fixed header row. For
                    ' example, fixed rows holding "A" and "X" give "A;X;". Two columns share a key
                    ' only if their whole header path matches.
                    For j As Integer = 0 To GridQueryControl.Rows.Fixed - 1
                        slicerUniqueName &= String.Format("{0};", GetUserDataProperty(Of String)(j, i, "UniqueName"))
                    Next
                Else
                    ' Otherwise only the header value in the given row decides the group.
                    slicerUniqueName = GetUserDataProperty(Of String)(row, i, "UniqueName")
                End If
                ' The first column seen for a key creates its list, and later columns with the
                ' same key are appended to it.
                If Not ret.ContainsKey(slicerUniqueName) Then ret(slicerUniqueName) = New List(Of Integer)
                ret(slicerUniqueName).Add(i)
            Next

            If wholePath Then
                'We are using only last row from the header
                For Each slicerUniqueName As String In ret.Keys
                    ' The range runs from the group's first column index to its last. For example,
                    ' indexes 3, 4 and 5 give one merged range over columns 3 to 5 in the last
                    ' header row.
                    MergeRange(GridQueryControl.Rows.Fixed - 1, ret(slicerUniqueName)(0), _
                               GridQueryControl.Rows.Fixed - 1, ret(slicerUniqueName)(ret(slicerUniqueName).Count - 1))
                    ' Every data row below the header gets the same column span, so data cells
                    ' under one header group are merged as well.
                    For i As Integer = GridQueryControl.Rows.Fixed To GridQueryControl.Rows.Count - 1
                        MergeRange(i, ret(slicerUniqueName)(0), _
                                i, ret(slicerUniqueName)(ret(slicerUniqueName).Count - 1))
                    Next
                Next
                Return ret
            Else
                ' In this mode only the given row is merged, and the data rows are left as they
                ' are.
                For Each slicerUniqueName As String In ret.Keys
                    MergeRange(row, ret(slicerUniqueName)(0), _
                               row, ret(slicerUniqueName)(ret(slicerUniqueName).Count - 1))
                Next
                Return ret
            End If
        End Function

        ''' <summary>
        ''' Merges each data row across all of its data columns into one range. The fixed header
        ''' rows and the fixed columns are not merged.
        ''' </summary>
        Public Sub MergeDataRows()
            For i As Integer = GridQueryControl.Rows.Fixed To GridQueryControl.Rows.Count - 1
                MergeRange(i, FixedColumnCount, i, GridQueryControl.Cols.Count - 1)
            Next
        End Sub

        ''' <summary>
        ''' Adds the rectangle from rows tr to br and columns lc to rc to the grid's MergedRanges
        ''' collection. Callers here pass the same row as tr and br, so each range lies along a
        ''' single row.
        ''' </summary>
        Private Sub MergeRange(ByVal tr As Integer, ByVal lc As Integer, ByVal br As Integer, ByVal rc As Integer)
            Dim cr As C1.Win.C1FlexGrid.CellRange = GridQueryControl.GetCellRange(tr, lc, br, rc)
            GridQueryControl.MergedRanges.Add(cr)
        End Sub

#End Region


        ''' <summary>
        ''' Restores default grid behaviour. It drops all merged ranges, resets the interaction
        ''' settings, and clears the Display configuration of every measure style and every measure.
        ''' </summary>
        Public Sub ResetGrid()
            ' Set when any cleared display had a mini graph, so SetMiniGraph is called only if
            ' mini graphs were showing.
            Dim doReload As Boolean = False

            GridQueryControl.MergedRanges.Clear()
            GridQueryControl.AllowSorting = False
            GridQueryControl.AllowDragging = False
            ' FixedOnly limits the grid's own merging to fixed rows and columns.
            GridQueryControl.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.FixedOnly
            GridQueryControl.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.Columns
            GridQueryControl.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Default
            GridQueryControl.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.Light


            ' Style entries are cleared first. The loop below then clears the measures themselves
            ' and lets IQueryTableStyle assign each measure's display type again.
            For Each item As Solutions.QueryMeasureStyle In Me.IQueryTableStyle.QueryMeasureStyles
                If item.Display IsNot Nothing Then
                    'refresh data if we have mini graph on
                    If item.Display.MiniGraphType <> MiniGraphType.None Then
                        doReload = True
                    End If
                    item.Display = Nothing
                End If
            Next

            For Each qm As QueryContext.QueryMeasure In QueryStaticResult.QueryMeasures
                If qm.Display IsNot Nothing Then
                    If qm.Display.MiniGraphType <> MiniGraphType.None Then
                        doReload = True
                    End If
                    qm.Display = Nothing

                End If
                ' This call runs for every measure, including those whose Display was already
                ' Nothing.
                Me.IQueryTableStyle.SetMeasureDisplayType(qm)
            Next

            If doReload Then
                ' SetMiniGraph receives Nothing rather than a list here, because every measure's
                ' Display has just been cleared.
                SetMiniGraph(Nothing, False)
            End If

        End Sub

        ''' <summary>
        ''' Returns True only when no measure has a Display with a mini graph type other than None.
        ''' The first such measure ends the scan with False, and an empty collection gives True.
        ''' </summary>
        Private Function MiniGraph_CheckIfAllNumberic(ByVal qms As QueryContext.QueryMeasures) As Boolean
            Dim allNumeric As Boolean = True
            For Each qm As QueryMeasure In qms
                If qm.Display IsNot Nothing Then
                    If qm.Display.MiniGraphType <> MiniGraphType.None Then
                        allNumeric = False
                        Exit For
                    End If
                End If
            Next
            Return allNumeric
        End Function


        ''' <summary>
        ''' Rebuilds the mini graphs from the current Display of each measure, skipping measures
        ''' that have none. The handlers below repeat this same loop before they redraw.
        ''' </summary>
        Public Sub MiniGraph_DataReLoad()
            Dim listofmg As New List(Of IMiniGraphConfiguration)
            For Each qm As QueryContext.QueryMeasure In QueryStaticResult.QueryMeasures
                If qm.Display IsNot Nothing Then
                    listofmg.Add(qm.Display)
                End If
            Next
            Me.SetMiniGraph(listofmg, False)
        End Sub


        ''' <summary>
        ''' Keys are column indexes only, so with more than one fixed row the value from the last
        ''' header row is kept. Empty cells map to an empty string.
        ''' </summary>
        Public Function GetColumnTuples() As Dictionary(Of Integer, String)
            Dim ret As New Dictionary(Of Integer, String)
            Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = GridQueryControl
            For row As Integer = 0 To grid.Rows.Fixed - 1
                ' All columns get an entry, fixed ones included, so the dictionary has one key per
                ' grid column.
                For col As Integer = 0 To grid.Cols.Count - 1
                    Dim userData As String
                    If grid(row, col) Is Nothing Then
                        userData = String.Empty
                    Else
                        ' Non-null cell values are turned into text with ToString.
                        userData = grid(row, col).ToString
                    End If
                    ret(col) = userData

                Next
            Next
            Return ret
        End Function


        ''' <summary>
        ''' Handles the single mini graph configuration command. It shows the configuration dialog
        ''' once, then applies the returned string to every mini graph cell inside each grid
        ''' selection. If no selection covered the clicked cell, it applies the string to that cell
        ''' instead. Accepted entries are stored in IQueryTableStyle and redrawn, and any exception
        ''' ends the handler without a message.
        ''' </summary>
        Private Sub OnSingleMGconfig(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try

                ' This prompt is shown when a cell's graph type cannot take the new configuration.
                ' It lists the types that the message presents as combinable.
                Dim mg_allowed_types As String = My.Resources.CubePlayerLocalization.Z0054_MG_COMBI_1 & ":" & vbCrLf & vbCrLf & "Numeric" & vbCrLf & "Data bar" & vbCrLf & "Data bar percent" & My.Resources.CubePlayerLocalization.Z0054_MG_COMBI_2 & "." & vbCrLf & My.Resources.CubePlayerLocalization.Z0021_DO_YOU_WANT & "?"
                Dim newcfg As String
                Dim marketcfg As String
                ' mvarMouseRow and mvarMouseCol give the cell under the mouse, and the merged
                ' range containing that cell supplies the start cell.
                Dim cr As C1.Win.C1FlexGrid.CellRange = GridQueryControl.GetMergedRange(mvarMouseRow, mvarMouseCol)
                Dim count_r As Integer
                Dim count_c As Integer
                Dim end_row As Integer
                Dim end_col As Integer
                Dim startRow As Integer
                Dim startCol As Integer
                Dim allSelected As Boolean
                Dim cGridQueryControl_CellClick As Boolean
                Dim oRenderer As IGraphRenderer
                Dim testsomething As String

                'if NOT MG active
                If MiniGraph.Active = False Then Exit Sub

                startRow = cr.TopRow
                startCol = cr.LeftCol

                ' A top row or left column of -1 is treated as no cell, so no renderer is looked
                ' up.
                If startRow = -1 Or startCol = -1 Then
                    oRenderer = Nothing
                Else
                    oRenderer = MiniGraph.GetRenderer(startRow, startCol)
                End If

                end_row = 0
                end_col = 0
                count_c = 0
                count_r = 0
                allSelected = False
                cGridQueryControl_CellClick = False
                marketcfg = ""
                newcfg = ""
                testsomething = ""
                ' The dialog opens before any selected cell is examined, so one configuration
                ' string is applied to every cell processed below.
                Dim frmMGconfig = New Dialogs.MSOlap80.InteropAdomd.FrmSingleMGConfiguration("A", "A")
                frmMGconfig.ImageList16 = Me.ImageList16
                frmMGconfig.SetButtonIcons()
                frmMGconfig.ConfigString = marketcfg
                frmMGconfig.ShowDialog(Me)

                ' Any result other than OK counts as a cancel and leaves all stored configurations
                ' unchanged.
                Dim cancelled As Boolean = False
                If frmMGconfig.DialogResult = DialogResult.OK Then
                    newcfg = frmMGconfig.ConfigString
                Else
                    cancelled = True
                End If
                ' The dialog is closed and disposed as soon as ConfigString has been read, since
                ' only that string is used afterwards.
                Me.BringToFront()
                frmMGconfig.Close()
                CType(frmMGconfig, IDisposable).Dispose()
                frmMGconfig = Nothing
                If cancelled Then
                    Exit Sub
                End If

                ' Each selection rectangle is walked cell by cell. A cell covered by several
                ' selections is processed once for each of them.
                For ii = 0 To GridQueryResults_MULTI.GetSelections.Length - 1
                    'Rows
                    'If selection was from bottom to top 
                    If GridQueryResults_MULTI.GetSelections(ii).r1 > GridQueryResults_MULTI.GetSelections(ii).r2 Then
                        ' The bounds are normalised so the loops run from the smaller index to the
                        ' larger; for example, r1=8 and r2=5 give rows 5 to 8. end_row and end_col
                        ' hold the lower bound, and count_r and count_c hold the upper bound.
                        end_row = GridQueryResults_MULTI.GetSelections(ii).r2
                        count_r = GridQueryResults_MULTI.GetSelections(ii).r1
                    Else
                        end_row = GridQueryResults_MULTI.GetSelections(ii).r1
                        count_r = GridQueryResults_MULTI.GetSelections(ii).r2
                    End If
                    'Columns
                    'If selection was from right to left 
                    If GridQueryResults_MULTI.GetSelections(ii).c1 > GridQueryResults_MULTI.GetSelections(ii).c2 Then
                        end_col = GridQueryResults_MULTI.GetSelections(ii).c2
                        count_c = GridQueryResults_MULTI.GetSelections(ii).c1
                    Else
                        end_col = GridQueryResults_MULTI.GetSelections(ii).c1
                        count_c = GridQueryResults_MULTI.GetSelections(ii).c2
                    End If
                    For j = end_row To count_r
                        For jj = end_col To count_c

                            ' Records that the clicked start cell lies inside a selection, which
                            ' skips the fallback after the loops.
                            If j = startRow And jj = startCol Then cGridQueryControl_CellClick = True

                            ' when all selected doesnt matter which 
                            If Not DisplayMode = DisplayModeEnum.FlatTwoDimensional Then

                                'get minigraph renderer
                                cr = GridQueryControl.GetMergedRange(j, jj)

                                ' Renderers are looked up at the top-left cell of the merged
                                ' range. Every cell of a merged block therefore yields the same
                                ' renderer and writes the same key again.
                                oRenderer = MiniGraph.GetRenderer(cr.TopRow, cr.LeftCol)
                                If oRenderer IsNot Nothing Then

                                    ' VB's And binds tighter than Or, so this reads as follows. It
                                    ' accepts any type other than None and SPARK_LINE, or a
                                    ' SPARK_LINE when the new configuration starts with
                                    ' TYPE=DATA_BAR. Any other case triggers the prompt.
                                    If oRenderer.Configuration.MiniGraphType <> MiniGraphType.None AndAlso oRenderer.Configuration.MiniGraphType <> MiniGraphType.SPARK_LINE Or _
                                        (oRenderer.Configuration.MiniGraphType = MiniGraphType.SPARK_LINE AndAlso newcfg.StartsWith("TYPE=DATA_BAR")) Then

                                        ' The key is the renderer's first coordinate written as
                                        ' "row;column name". For example, row 7 and column Sales
                                        ' give "7;Sales".
                                        Dim RowQ As Integer = oRenderer.Configuration.Coordinates(0).Row
                                        marketcfg = RowQ.ToString & ";" & oRenderer.Configuration.Coordinates(0).ColName.ToString
                                        allSelected = True
                                        WriteSingleMGconfig(marketcfg, newcfg, oRenderer.Configuration.Coordinates(0).Row, oRenderer.Configuration.Coordinates(0).ColName)
                                    Else
                                        ' Answering No stops configuring further cells. Entries
                                        ' already written in this pass are still pushed to
                                        ' IQueryTableStyle and redrawn below.
                                        If MessageBox.Show(mg_allowed_types, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                                            GoTo SaveSingleMGConfig
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
                ' The clicked cell is handled here only when no selection contained it and nothing
                ' was written in the loop. It uses the same type check as the loop.
                If cGridQueryControl_CellClick = False And allSelected = False Then

                    If startRow = -1 Or startCol = -1 Then
                        oRenderer = Nothing
                    Else
                        cr = GridQueryControl.GetMergedRange(startRow, startCol)
                        oRenderer = MiniGraph.GetRenderer(cr.TopRow, cr.LeftCol)
                    End If
                    ' If there is no renderer under the clicked cell, there is nothing to
                    ' configure and nothing is saved.
                    If oRenderer Is Nothing Then Exit Sub
                    If oRenderer.Configuration.MiniGraphType <> MiniGraphType.None AndAlso oRenderer.Configuration.MiniGraphType <> MiniGraphType.SPARK_LINE Or _
                        (oRenderer.Configuration.MiniGraphType = MiniGraphType.SPARK_LINE AndAlso newcfg.StartsWith("TYPE=DATA_BAR")) Then

                        Dim RowQ As Integer = oRenderer.Configuration.Coordinates(0).Row
                        marketcfg = RowQ.ToString & ";" & oRenderer.Configuration.Coordinates(0).ColName.ToString
                        allSelected = True
                        WriteSingleMGconfig(marketcfg, newcfg, oRenderer.Configuration.Coordinates(0).Row, oRenderer.Configuration.Coordinates(0).ColName)
                    Else
                        ' Unlike the prompt in the loop, answering No here returns before saving.
                        ' Answering Yes also saves nothing, because allSelected is still False.
                        If MessageBox.Show(mg_allowed_types, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                            Exit Sub
                        End If
                    End If
                End If

' Reached either after the loops or by GoTo from the prompt. Saving happens only if at least one
' cell was written.
SaveSingleMGConfig:
                If allSelected Then

                    ' Both dictionaries and the flag are stored as style values, so
                    ' IQueryTableStyle holds the current state before the graphs are rebuilt.
                    IQueryTableStyle.SetValue("DoWeHaveAddMGconfig", True)
                    IQueryTableStyle.SetValue("AddMGconfig", RenderAdditionalCfg)
                    IQueryTableStyle.SetValue("RenderAdditionalCfgCompensation", RenderAdditionalCfgCompensation)
                    'refresh
                    Dim listofmg As New List(Of IMiniGraphConfiguration)
                    For Each qm As QueryContext.QueryMeasure In QueryStaticResult.QueryMeasures
                        If qm.Display IsNot Nothing Then
                            listofmg.Add(qm.Display)
                        End If
                    Next
                    Me.SetMiniGraph(listofmg, False)
                End If

            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Stores newcfg under key k and maps a second, data-relative key to k in
        ''' RenderAdditionalCfgCompensation. Remove followed by Add acts as an overwrite, so each
        ''' key keeps only its latest value.
        ''' </summary>
        Private Sub WriteSingleMGconfig(ByVal k As String, ByVal newcfg As String, ByVal row As Integer, ByVal colname As String)
            If RenderAdditionalCfg.ContainsKey(k) Then
                RenderAdditionalCfg.Remove(k)
                RenderAdditionalCfg.Add(k, newcfg)
            Else
                RenderAdditionalCfg.Add(k, newcfg)
            End If

            Dim edited_cfg_key As String = ""
            ' The compensation key subtracts the fixed row count from the row. For example, with
            ' two fixed rows, row 7 and column Sales give "5;Sales", which maps to k "7;Sales".
            Dim row_temp As Integer = row - Me.GridQueryControl.Rows.Fixed
            edited_cfg_key = (row_temp).ToString & ";" & colname
            If RenderAdditionalCfgCompensation.ContainsKey(edited_cfg_key) Then
                RenderAdditionalCfgCompensation.Remove(edited_cfg_key)
                RenderAdditionalCfgCompensation.Add(edited_cfg_key, k)
            Else
                RenderAdditionalCfgCompensation.Add(edited_cfg_key, k)
            End If
        End Sub

        ''' <summary>
        ''' After the user confirms, clears every additional mini graph configuration and then
        ''' redraws from the measures' Display settings.
        ''' </summary>
        Private Sub OnSingleMGconfigClearAll(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                If MiniGraph.Active = False Then Exit Sub


                If MessageBox.Show(My.Resources.CubePlayerLocalization.Z0051_CLEAR_MG_QUESTION_2 & "." & vbCrLf & My.Resources.CubePlayerLocalization.Z0021_DO_YOU_WANT & "?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If

                ' Clears both dictionaries and stores the empty state. The same public method can
                ' be called without the prompt.
                Me.RendererMGAddConfigClearAll()

                'refresh
                Dim listofmg As New List(Of IMiniGraphConfiguration)
                For Each qm As QueryContext.QueryMeasure In QueryStaticResult.QueryMeasures
                    If qm.Display IsNot Nothing Then
                        listofmg.Add(qm.Display)
                    End If
                Next
                Me.SetMiniGraph(listofmg, False)

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Empties both dictionaries and writes them, with a False flag, into IQueryTableStyle. It
        ''' does not redraw, so callers refresh afterwards, as OnSingleMGconfigClearAll does.
        ''' </summary>
        Public Sub RendererMGAddConfigClearAll()
            Try


                Me.RenderAdditionalCfg.Clear()
                Me.RenderAdditionalCfgCompensation.Clear()
                IQueryTableStyle.SetValue("DoWeHaveAddMGconfig", False)
                IQueryTableStyle.SetValue("AddMGconfig", RenderAdditionalCfg)
                IQueryTableStyle.SetValue("RenderAdditionalCfgCompensation", RenderAdditionalCfgCompensation)

            Catch ex As Exception

            End Try
        End Sub


        ''' <summary>
        ''' After confirmation, removes the additional configuration of each mini graph cell inside
        ''' the grid selections. If no selection covered the clicked cell, it removes that cell's
        ''' configuration as well.
        ''' </summary>
        Private Sub OnSingleMGconfigClearSelected(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try

                Dim cr As C1.Win.C1FlexGrid.CellRange
                Dim count_r As Integer
                Dim count_c As Integer
                Dim end_row As Integer
                Dim end_col As Integer
                Dim startRow As Integer
                Dim startCol As Integer
                Dim allSelected As Boolean
                Dim cGridQueryControl_CellClick As Boolean
                Dim oRenderer As IGraphRenderer

                If MiniGraph.Active = False Then Exit Sub
                If MessageBox.Show(My.Resources.CubePlayerLocalization.Z0051_CLEAR_MG_QUESTION_1 & "." & vbCrLf & My.Resources.CubePlayerLocalization.Z0021_DO_YOU_WANT & "?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If


                ' The merged range under the mouse gives the clicked start cell.
                cr = GridQueryControl.GetMergedRange(mvarMouseRow, mvarMouseCol)

                If MiniGraph.Active = False Then Exit Sub
                startRow = cr.TopRow
                startCol = cr.LeftCol
                oRenderer = MiniGraph.GetRenderer(startRow, startCol)

                end_row = 0
                end_col = 0
                count_c = 0
                count_r = 0
                allSelected = False
                cGridQueryControl_CellClick = False

                For ii = 0 To GridQueryResults_MULTI.GetSelections.Length - 1
                    'Rows
                    'If selection was from bottom to top 
                    If GridQueryResults_MULTI.GetSelections(ii).r1 > GridQueryResults_MULTI.GetSelections(ii).r2 Then
                        end_row = GridQueryResults_MULTI.GetSelections(ii).r2
                        count_r = GridQueryResults_MULTI.GetSelections(ii).r1
                    Else
                        end_row = GridQueryResults_MULTI.GetSelections(ii).r1
                        count_r = GridQueryResults_MULTI.GetSelections(ii).r2
                    End If
                    'Columns
                    'If selection was from right to left 
                    If GridQueryResults_MULTI.GetSelections(ii).c1 > GridQueryResults_MULTI.GetSelections(ii).c2 Then
                        end_col = GridQueryResults_MULTI.GetSelections(ii).c2
                        count_c = GridQueryResults_MULTI.GetSelections(ii).c1
                    Else
                        end_col = GridQueryResults_MULTI.GetSelections(ii).c1
                        count_c = GridQueryResults_MULTI.GetSelections(ii).c2
                    End If
                    For j = end_row To count_r
                        For jj = end_col To count_c

                            If j = startRow And jj = startCol Then cGridQueryControl_CellClick = True

                            ' when all selected doesnt matter which 
                            If Not DisplayMode = DisplayModeEnum.FlatTwoDimensional Then

                                'get minigraph renderer
                                oRenderer = MiniGraph.GetRenderer(j, jj)
                                ' Here the renderer is looked up at the cell itself, not at its
                                ' merged range. The key is rebuilt from the renderer's first
                                ' coordinate in the same "row;column name" form used when writing.
                                If oRenderer IsNot Nothing Then
                                    Dim edited_cfg_key As String = ""
                                    edited_cfg_key = oRenderer.Configuration.Coordinates(0).Row.ToString & ";" & oRenderer.Configuration.Coordinates(0).ColName.ToString
                                    allSelected = True
                                    ' Only RenderAdditionalCfg entries are removed here.
                                    ' RenderAdditionalCfgCompensation keeps its entries and is not
                                    ' written back below.
                                    If RenderAdditionalCfg.ContainsKey(edited_cfg_key) Then
                                        RenderAdditionalCfg.Remove(edited_cfg_key)
                                    End If
                                End If

                            End If

                        Next
                    Next
                Next
                ' This fallback runs whenever no selection covered the clicked cell, even if other
                ' cells were already cleared.
                If cGridQueryControl_CellClick = False Then

                    oRenderer = MiniGraph.GetRenderer(startRow, startCol)
                    If oRenderer IsNot Nothing Then
                        Dim edited_cfg_key As String = ""
                        edited_cfg_key = oRenderer.Configuration.Coordinates(0).Row.ToString & ";" & oRenderer.Configuration.Coordinates(0).ColName.ToString
                        allSelected = True
                        If RenderAdditionalCfg.ContainsKey(edited_cfg_key) Then
                            RenderAdditionalCfg.Remove(edited_cfg_key)
                        End If
                    End If

                End If

                ' allSelected is set as soon as any renderer is found, even one without an entry.
                ' The style is then saved and the grid redrawn in that case too.
                If allSelected Then
                    ' The flag follows whether any entries remain; for example, removing the only
                    ' entry sets it to False.
                    If RenderAdditionalCfg.Count > 0 Then
                        IQueryTableStyle.SetValue("DoWeHaveAddMGconfig", True)
                    Else
                        IQueryTableStyle.SetValue("DoWeHaveAddMGconfig", False)
                    End If
                    IQueryTableStyle.SetValue("AddMGconfig", RenderAdditionalCfg)

                    'refresh
                    Dim listofmg As New List(Of IMiniGraphConfiguration)
                    For Each qm As QueryContext.QueryMeasure In QueryStaticResult.QueryMeasures
                        If qm.Display IsNot Nothing Then
                            listofmg.Add(qm.Display)
                        End If
                    Next
                    Me.SetMiniGraph(listofmg, False)
                End If
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Toggles whether measures are left unsorted for mini graphs and stores the new value in
        ''' IQueryTableStyle. The grid is redrawn only when mini graphs are active.
        ''' </summary>
        Private Sub OnDoNotSortMeasures(ByVal Sender As Object, ByVal e As EventArgs)
            QueryStaticResult.DoNotSortMeasuresMiniGraph = Not QueryStaticResult.DoNotSortMeasuresMiniGraph


            IQueryTableStyle.SetValue("bDoNotSortMeasuresMiniGraph", QueryStaticResult.DoNotSortMeasuresMiniGraph)

            If (MiniGraph.Active AndAlso QueryStaticResult.DoNotSortMeasuresMiniGraph) Then
                ' Turning the option on redisplays the whole cell set, while turning it off only
                ' rebuilds the mini graphs.
                DisplayCellSet()
                Me.GridQueryControl.Refresh()
            ElseIf (MiniGraph.Active AndAlso Not QueryStaticResult.DoNotSortMeasuresMiniGraph) Then
                IfMiniActive()
                Me.GridQueryControl.Refresh()
            End If

        End Sub

        ''' <summary>
        ''' Rebuilds the mini graphs from each measure's Display, and does nothing when mini graphs
        ''' are inactive.
        ''' </summary>
        Private Sub IfMiniActive()
            If MiniGraph.Active Then
                'refresh
                Dim listofmg As New List(Of IMiniGraphConfiguration)
                For Each qm As QueryContext.QueryMeasure In QueryStaticResult.QueryMeasures
                    If qm.Display IsNot Nothing Then
                        listofmg.Add(qm.Display)
                    End If
                Next
                Me.SetMiniGraph(listofmg, False)
            End If
        End Sub

    End Class
End Namespace
