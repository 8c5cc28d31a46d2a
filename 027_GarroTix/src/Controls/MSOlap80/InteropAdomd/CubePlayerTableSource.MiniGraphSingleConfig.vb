' Lets the user configure minigraphs cell by cell in the query result grid, set a per-measure
' manual merge column, and toggle showing zeros for NULL cells. Per-cell settings live in
' RenderAdditionalCfg, which maps a renderer's "Row;ColName" key to a semicolon-separated
' configuration string. RenderAdditionalCfgCompensation maps the same cell, with fixed header rows
' subtracted, back to that key. The minigraph handlers start from the cell under the mouse
' (mvarMouseRow, mvarMouseCol) and, where they work on selections, from GridQueryResults_MULTI.
' They edit the maps, copy them into IQueryTableStyle, and rebuild all minigraphs by passing each
' measure's Display configuration to SetMiniGraph. Their exceptions are caught and ignored, so a
' failure leaves the maps as far as they had been edited.
Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports Microsoft.AnalysisServices.AdomdClient
Imports OrionCoreAlias = GarroTix.Orion.Core

Imports GarroTix.Connectors.Olap80.ADOMDtoOLEDB.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ADOMDtoOLEDB

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle


        ''' <summary>
        ''' Serializes the renderer's live settings as "name=value;" pairs: eighteen Boolean options
        ''' followed by four Decimal font sizes and rotations, for example
        ''' "stacked=True;inverted=False;...Xrotation=45;". OnSingleMGconfig hands this string to
        ''' the configuration dialog when a cell has no stored per-cell string. The function name is
        ''' the accumulator, so if any GetValue lookup throws, the exception is swallowed and the
        ''' caller gets the pairs built up to that point.
        ''' </summary>
        Private Function GetConfigFromRenderer(rend As GarroTix.MiniGraph.IGraphRenderer) As String

            ' Starting from "" means a failure on the very first lookup returns an empty string
            ' rather than Nothing.
            GetConfigFromRenderer = ""

            Try

                GetConfigFromRenderer = "single_serie_negative_points_in_red=" & rend.Configuration.GetValue(Of Boolean)("single_serie_negative_points_in_red").ToString() & ";"
                GetConfigFromRenderer = GetConfigFromRenderer & "exception_use=" & rend.Configuration.GetValue(Of Boolean)("exception_use").ToString() & ";"
                GetConfigFromRenderer = GetConfigFromRenderer & "manual_background=" & rend.Configuration.GetValue(Of Boolean)("manual_background").ToString() & ";"
                GetConfigFromRenderer = GetConfigFromRenderer & "Srafure=" & rend.Configuration.GetValue(Of Boolean)("Srafure").ToString() & ";"
                GetConfigFromRenderer = GetConfigFromRenderer & "Srafure1=" & rend.Configuration.GetValue(Of Boolean)("Srafure1").ToString() & ";"
                GetConfigFromRenderer = GetConfigFromRenderer & "Srafure2=" & rend.Configuration.GetValue(Of Boolean)("Srafure2").ToString() & ";"
                GetConfigFromRenderer = GetConfigFromRenderer & "Srafure3=" & rend.Configuration.GetValue(Of Boolean)("Srafure3").ToString() & ";"
                GetConfigFromRenderer = GetConfigFromRenderer & "outline=" & rend.Configuration.GetValue(Of Boolean)("outline").ToString() & ";"
                GetConfigFromRenderer = GetConfigFromRenderer & "pin_relative=" & rend.Configuration.GetValue(Of Boolean)("pin_relative").ToString() & ";"
                GetConfigFromRenderer = GetConfigFromRenderer & "stacked=" & rend.Configuration.GetValue(Of Boolean)("stacked").ToString() & ";"
                GetConfigFromRenderer = GetConfigFromRenderer & "inverted=" & rend.Configuration.GetValue(Of Boolean)("inverted").ToString() & ";"
                GetConfigFromRenderer = GetConfigFromRenderer & "minmax_dots=" & rend.Configuration.GetValue(Of Boolean)("minmax_dots").ToString() & ";"
                GetConfigFromRenderer = GetConfigFromRenderer & "Xaxis=" & rend.Configuration.GetValue(Of Boolean)("Xaxis").ToString() & ";"
                GetConfigFromRenderer = GetConfigFromRenderer & "Yaxis=" & rend.Configuration.GetValue(Of Boolean)("Yaxis").ToString() & ";"
                GetConfigFromRenderer = GetConfigFromRenderer & "Ynumbers=" & rend.Configuration.GetValue(Of Boolean)("Ynumbers").ToString() & ";"
                GetConfigFromRenderer = GetConfigFromRenderer & "Xlabels=" & rend.Configuration.GetValue(Of Boolean)("Xlabels").ToString() & ";"
                GetConfigFromRenderer = GetConfigFromRenderer & "avg_values=" & rend.Configuration.GetValue(Of Boolean)("avg_values").ToString() & ";"

                GetConfigFromRenderer = GetConfigFromRenderer & "min_max_values=" & rend.Configuration.GetValue(Of Boolean)("min_max_values").ToString() & ";"

                ' Decimal.ToString uses the current culture, so the decimal separator in these
                ' size and rotation values follows the machine's regional settings.
                GetConfigFromRenderer = GetConfigFromRenderer & "Yfontsize=" & rend.Configuration.GetValue(Of Decimal)("Yfontsize").ToString() & ";"
                GetConfigFromRenderer = GetConfigFromRenderer & "XFontSize=" & rend.Configuration.GetValue(Of Decimal)("XFontSize").ToString() & ";"

                GetConfigFromRenderer = GetConfigFromRenderer & "Yrotation=" & rend.Configuration.GetValue(Of Decimal)("Yrotation").ToString() & ";"
                GetConfigFromRenderer = GetConfigFromRenderer & "Xrotation=" & rend.Configuration.GetValue(Of Decimal)("Xrotation").ToString() & ";"


            Catch ex As Exception

            End Try

        End Function

        ''' <summary>
        ''' Builds the "Row;ColName" key used for RenderAdditionalCfg from the renderer's first
        ''' coordinate. For example, Row 12 with ColName "Q1" gives "12;Q1". Returns "" when the
        ''' configuration, its coordinate list or the first coordinate is Nothing.
        ''' </summary>
        Private Function GetRendererCoordinatesAsString(rend As GarroTix.MiniGraph.IGraphRenderer) As String

            ' The Then branch is empty; the guard acts only through its Else, which returns before
            ' any coordinate is dereferenced.
            If Not rend.Configuration Is Nothing AndAlso Not rend.Configuration.Coordinates Is Nothing AndAlso Not rend.Configuration.Coordinates(0) Is Nothing Then
            Else
                Return ""
            End If

            Try


            Catch ex As Exception
                Return rend.Configuration.Coordinates(0).Row.ToString() & ";" & rend.Configuration.Coordinates(0).ColName.ToString()
            End Try

            ' This is the same format OnSingleMGconfig builds inline, so keys from both paths
            ' address the same dictionary entry.
            Return rend.Configuration.Coordinates(0).Row.ToString() & ";" & rend.Configuration.Coordinates(0).ColName.ToString()

        End Function

        ''' <summary>
        ''' Lets the user choose, for the measure of the cell under the mouse, the value stored in
        ''' MG_ManualRowsColumnToMergeCollection under the measure's name. It then saves the whole
        ''' map to the table style and redraws all minigraphs. Nothing happens unless the
        ''' ImplicitMinigraphs feature value is 1.
        ''' </summary>
        Private Sub OnMiniGraph_SetRowMergingColumn(ByVal sender As System.Object, ByVal e As System.EventArgs)


            Try


                If OrionFeature.Feature.ImplicitMinigraphs = 1 Then
                    Dim currentCellRange As C1.Win.C1FlexGrid.CellRange = Nothing
                    ' Taking the merged range's top-left cell makes every cell of a merged block
                    ' resolve to the same measure.
                    currentCellRange = GridQueryControl.GetMergedRange(mvarMouseRow, mvarMouseCol)

                    If MiniGraph.Active = False Then Exit Sub

                    Dim iRow As Integer = currentCellRange.TopRow
                    Dim iCol As Integer = currentCellRange.LeftCol

                    Dim rowName As String = ""

                    ' A row or column of -1 means there is no cell under the mouse, so there is no
                    ' measure to configure.
                    If iRow = -1 Or iCol = -1 Then Exit Sub

                    Dim qm As QueryMeasure = QueryTableResult.GetFastQueryMeasure(GridQueryControl, iRow, iCol)
                    If qm Is Nothing Then Exit Sub


                    ' -1 means the measure has no manual entry; the dialog is preset with this
                    ' value in that case.
                    Dim old_frozen_cols As Integer = -1
                    Dim new_frozen_cols As Integer = -1


                    If QueryTableResult.MG_ManualRowsColumnToMergeCollection.Count > 0 Then
                        If QueryTableResult.MG_ManualRowsColumnToMergeCollection.ContainsKey(qm.MeasureName) Then
                            old_frozen_cols = QueryTableResult.MG_ManualRowsColumnToMergeCollection(qm.MeasureName)
                        End If
                    End If

                    Dim new_RowsColumnToMergeCollection As DialogFrozenColumns = New DialogFrozenColumns("MINIGRAPH_ROWS_COLUMN_TO_MERGE", "")
                    new_RowsColumnToMergeCollection.FrozenColumns = old_frozen_cols
                    new_RowsColumnToMergeCollection.DoWeHaveFrozenColumns = True
                    new_RowsColumnToMergeCollection.ImageList16 = ImageList16
                    new_RowsColumnToMergeCollection.ImageList16Olap = ImageList16Olap
                    new_RowsColumnToMergeCollection.SetButtonIcons()
                    ' ShowDialog blocks until the dialog closes, so the values read below are the
                    ' user's final choices.
                    new_RowsColumnToMergeCollection.ShowDialog()

                    Dim DialogOk As Boolean = False
                    Dim ResetRowsColumnConfig As Boolean = False

                    ' Values are taken only on OK. ResetToDefault means the measure's entry should
                    ' be dropped rather than replaced.
                    If new_RowsColumnToMergeCollection.DialogOk = True Then
                        DialogOk = True
                        new_frozen_cols = new_RowsColumnToMergeCollection.FrozenColumns
                        ResetRowsColumnConfig = new_RowsColumnToMergeCollection.ResetToDefault
                    End If

                    ' The dialog is closed and disposed before the map changes, so the early exit
                    ' on cancel leaves no open form behind.
                    new_RowsColumnToMergeCollection.Close()
                    new_RowsColumnToMergeCollection.Dispose()
                    new_RowsColumnToMergeCollection = Nothing

                    If DialogOk = False Then
                        Exit Sub
                    End If

                    ' On reset, the measure's entry is removed so it has no manual value.
                    ' Otherwise any existing key is removed first, so the following Add never
                    ' meets a duplicate.
                    If ResetRowsColumnConfig = True Then
                        If QueryTableResult.MG_ManualRowsColumnToMergeCollection.Count > 0 Then
                            If QueryTableResult.MG_ManualRowsColumnToMergeCollection.ContainsKey(qm.MeasureName) Then
                                QueryTableResult.MG_ManualRowsColumnToMergeCollection.Remove(qm.MeasureName)
                            End If
                        End If
                    Else

                        If QueryTableResult.MG_ManualRowsColumnToMergeCollection.Count > 0 Then
                            If QueryTableResult.MG_ManualRowsColumnToMergeCollection.ContainsKey(qm.MeasureName) Then
                                QueryTableResult.MG_ManualRowsColumnToMergeCollection.Remove(qm.MeasureName)
                            End If
                        End If
                        QueryTableResult.MG_ManualRowsColumnToMergeCollection.Add(qm.MeasureName, new_frozen_cols)
                    End If

                    Dim ViewChanged As Boolean = False

                    ' The style receives the whole map, not just the changed measure.
                    IQueryTableStyle.SetValue("MG_ManualRowsColumnToMergeCollection", QueryTableResult.MG_ManualRowsColumnToMergeCollection)

                    ' Only measures with a Display configuration are passed on. Rebuilding from
                    ' this list redraws all minigraphs with the new setting.
                    Dim lstcfg As New List(Of GarroTix.MiniGraph.IMiniGraphConfiguration)
                    For Each item As QueryMeasure In QueryTableResult.QueryMeasures
                        If item.Display Is Nothing = False Then lstcfg.Add(item.Display)
                    Next

                    SetMiniGraph(lstcfg, False)
                End If


            Catch ex As Exception
            End Try

        End Sub


        ''' <summary>
        ''' Edits the minigraph configuration of individual cells. It prefills a dialog from the
        ''' cell under the mouse, then writes the returned string to every fitting minigraph cell in
        ''' all current selections. If the clicked cell lies outside every selection, only that cell
        ''' is written. A cell whose type does not fit the new string prompts the user; answering No
        ''' jumps straight to saving what has been written so far.
        ''' </summary>
        Private Sub OnSingleMGconfig(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Try
                If OrionFeature.Feature.ImplicitMinigraphs = 1 Then
                    ' This localized message appears whenever a selected cell's minigraph type
                    ' does not fit the new configuration string.
                    Dim minigraph_change_cols As String = My.Resources.CubePlayerLocalization.Z0054_MG_COMBI_1 & ":" & ControlChars.NewLine & ControlChars.NewLine & "Numeric" & ControlChars.NewLine & "Data bar" & ControlChars.NewLine & "Data bar percent" & My.Resources.CubePlayerLocalization.Z0054_MG_COMBI_2 & "." & ControlChars.NewLine & My.Resources.CubePlayerLocalization.Z0021_DO_YOU_WANT & "?"

                    Dim iRow As Integer
                    Dim iCol As Integer
                    Dim rowName As String

                    Dim currentCellRange As C1.Win.C1FlexGrid.CellRange = Nothing
                    Dim currentRenderer As GarroTix.MiniGraph.IGraphRenderer

                    Dim i As Integer
                    Dim j As Integer

                    Dim region_top_row As Integer = 0
                    Dim region_bottom_row As Integer = 0

                    Dim region_left_col As Integer = 0
                    Dim region_right_col As Integer = 0

                    ' Like the other handlers, this resolves the mouse cell to its merged block's
                    ' top-left cell.
                    currentCellRange = GridQueryControl.GetMergedRange(mvarMouseRow, mvarMouseCol)

                    If MiniGraph.Active = False Then Exit Sub

                    iRow = currentCellRange.TopRow
                    iCol = currentCellRange.LeftCol
                    rowName = ""

                    ' With no cell under the mouse, the renderer stays Nothing and the dialog
                    ' opens prefilled with an empty string.
                    If iRow = -1 Or iCol = -1 Then
                        currentRenderer = Nothing
                    Else
                        currentRenderer = MiniGraph.GetRenderer(iRow, iCol)
                    End If


                    Dim unique_identifier As String = ""

                    ' A stored per-cell string takes precedence over the renderer's live settings,
                    ' so reopening the dialog shows what was last saved for this cell. The
                    ' variable first holds the key, then the configuration found for it.
                    If currentRenderer Is Nothing = False Then

                        unique_identifier = GetRendererCoordinatesAsString(currentRenderer)
                        If RenderAdditionalCfg.ContainsKey(unique_identifier) = True Then
                            unique_identifier = RenderAdditionalCfg(unique_identifier)
                        Else
                            unique_identifier = GetConfigFromRenderer(currentRenderer)
                        End If

                    End If

                    region_top_row = 0
                    region_bottom_row = 0
                    region_right_col = 0
                    region_left_col = 0

                    Dim flagSingleMGCheck As Boolean = False
                    Dim WeHaveSingleMGConfigMeasures As Boolean = False
                    Dim newConfigString As String = ""
                    Dim title As String = ""

                    ' The dialog takes and returns the whole configuration as one string through
                    ' ConfigString. Only OK produces a new string; any other result exits before
                    ' the maps are touched.
                    Dim dfrm As Dialogs.MSOlap80.InteropAdomd.FrmSingleMGConfiguration = New Dialogs.MSOlap80.InteropAdomd.FrmSingleMGConfiguration("A", "A")
                    dfrm.ImageList16 = ImageList16
                    dfrm.ConfigString = unique_identifier
                    dfrm.SetButtonIcons()
                    dfrm.ShowDialog(Me)

                    Dim qs_cancel As Boolean = False
                    If dfrm.DialogResult = Windows.Forms.DialogResult.OK Then
                        newConfigString = dfrm.ConfigString
                    Else
                        qs_cancel = True
                    End If

                    Me.BringToFront()
                    dfrm.Close()
                    dfrm.Dispose()
                    dfrm = Nothing

                    If qs_cancel = True Then Exit Sub


                    ' Each selection range is processed on its own. Cells shared by overlapping
                    ' ranges or merged blocks are visited more than once, which only rewrites the
                    ' same entry with the same string.
                    For ii As Integer = 0 To GridQueryResults_MULTI.GetSelections().Length - 1

                        ' Selections keep the order they were dragged in. A drag from row 8 up to
                        ' row 3 gives r1 = 8 and r2 = 3; swapping them makes the loop run from 3
                        ' to 8 instead of zero times. Columns are handled the same way below.
                        If GridQueryResults_MULTI.GetSelections()(ii).r1 > GridQueryResults_MULTI.GetSelections()(ii).r2 Then
                            region_top_row = GridQueryResults_MULTI.GetSelections()(ii).r2
                            region_bottom_row = GridQueryResults_MULTI.GetSelections()(ii).r1
                        Else
                            region_top_row = GridQueryResults_MULTI.GetSelections()(ii).r1
                            region_bottom_row = GridQueryResults_MULTI.GetSelections()(ii).r2
                        End If

                        If GridQueryResults_MULTI.GetSelections()(ii).c1 > GridQueryResults_MULTI.GetSelections()(ii).c2 Then
                            region_left_col = GridQueryResults_MULTI.GetSelections()(ii).c2
                            region_right_col = GridQueryResults_MULTI.GetSelections()(ii).c1
                        Else
                            region_left_col = GridQueryResults_MULTI.GetSelections()(ii).c1
                            region_right_col = GridQueryResults_MULTI.GetSelections()(ii).c2
                        End If

                        For i = region_top_row To region_bottom_row
                            For j = region_left_col To region_right_col

                                ' Records whether the clicked cell lies inside any selection; this
                                ' decides whether the single-cell fallback below runs.
                                If i = iRow And j = iCol Then
                                    flagSingleMGCheck = True
                                End If

                                ' When MeasuresOnColumns = 1, selected cells are skipped. The
                                ' clicked cell can then still be written by the fallback, but only
                                ' if it lies outside every selection.
                                If MeasuresOnColumns = 1 Then
                                Else
                                    ' The renderer is looked up at the merged block's top-left
                                    ' cell, so all cells of a block reach the same renderer and
                                    ' key.
                                    Dim range_label As C1.Win.C1FlexGrid.CellRange = GridQueryControl.GetMergedRange(i, j)
                                    If MiniGraph.Active = True Then
                                    End If
                                    currentRenderer = MiniGraph.GetRenderer(range_label.TopRow, range_label.LeftCol)

                                    If currentRenderer Is Nothing = False Then

                                        ' And binds tighter than Or in VB, so this reads: (type is
                                        ' neither DATA_BAR nor NONE) Or (type is DATA_BAR and the
                                        ' new string starts with "TYPE=DATA_BAR"). A DATA_BAR cell
                                        ' given a string that starts otherwise fails both halves
                                        ' and triggers the question. Every NONE cell triggers it
                                        ' too.
                                        If currentRenderer.Configuration.MiniGraphType <> GarroTix.MiniGraph.MiniGraphType.DATA_BAR And currentRenderer.Configuration.MiniGraphType <> GarroTix.MiniGraph.MiniGraphType.NONE Or (currentRenderer.Configuration.MiniGraphType = GarroTix.MiniGraph.MiniGraphType.DATA_BAR And newConfigString.StartsWith("TYPE=DATA_BAR")) Then
                                            ' This key has the same format
                                            ' GetRendererCoordinatesAsString produces, so it
                                            ' addresses the same RenderAdditionalCfg entry the
                                            ' dialog was prefilled from.
                                            Dim key_value As String = currentRenderer.Configuration.Coordinates(0).Row.ToString() & ";" & currentRenderer.Configuration.Coordinates(0).ColName.ToString()
                                            WeHaveSingleMGConfigMeasures = True
                                            WriteSingleMGconfig(key_value, newConfigString, currentRenderer.Configuration.Coordinates(0).Row, currentRenderer.Configuration.Coordinates(0).ColName)

                                        Else
                                            ' Answering No stops configuring further cells. Entries
                                            ' already written in earlier passes of this loop are
                                            ' still saved to the style and redrawn below. Answering
                                            ' Yes skips only this cell.
                                            If MessageBox.Show(minigraph_change_cols, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.No Then
                                                GoTo SaveSingleMGConfig
                                            End If
                                        End If


                                    End If

                                End If
                            Next
                        Next

                    Next

                    ' This is the fallback for a click outside every selection: the clicked cell
                    ' alone gets the new string, under the same type rule as the loop.
                    If flagSingleMGCheck = False And Not(False) Then


                        If iRow = -1 Or iCol = -1 Then
                            currentRenderer = Nothing
                        Else
                            Dim currentCellRangeInner As C1.Win.C1FlexGrid.CellRange = GridQueryControl.GetMergedRange(iRow, iCol)
                            If MiniGraph.Active = True Then
                            End If
                            currentRenderer = MiniGraph.GetRenderer(currentCellRangeInner.TopRow, currentCellRangeInner.LeftCol)
                        End If

                        If currentRenderer Is Nothing = False Then

                            If currentRenderer.Configuration.MiniGraphType <> GarroTix.MiniGraph.MiniGraphType.DATA_BAR And currentRenderer.Configuration.MiniGraphType <> GarroTix.MiniGraph.MiniGraphType.NONE Or (currentRenderer.Configuration.MiniGraphType = GarroTix.MiniGraph.MiniGraphType.DATA_BAR And newConfigString.StartsWith("TYPE=DATA_BAR")) Then
                                Dim key_value As String = GetRendererCoordinatesAsString(currentRenderer)

                                WeHaveSingleMGConfigMeasures = True
                                WriteSingleMGconfig(key_value, newConfigString, currentRenderer.Configuration.Coordinates(0).Row, currentRenderer.Configuration.Coordinates(0).ColName)


                            Else
                                If MessageBox.Show(minigraph_change_cols, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.No Then
                                    GoTo SaveSingleMGConfig
                                End If

                            End If
                        End If

                    End If

' Reached either by falling through or by GoTo when the user answers No. Entries written before
' that point are persisted in both cases.
SaveSingleMGConfig:


                    ' Nothing is saved or redrawn unless at least one cell received the new
                    ' string.
                    If WeHaveSingleMGConfigMeasures = True Then

                        ' The flag, the per-cell map and its compensation map are written
                        ' together, so the style holds all three in step.
                        IQueryTableStyle.SetValue("DoWeHaveAddMGconfig", True)
                        IQueryTableStyle.SetValue("AddMGconfig", RenderAdditionalCfg)
                        IQueryTableStyle.SetValue("RenderAdditionalCfgCompensation", RenderAdditionalCfgCompensation)

                        Dim lstcfg As New List(Of GarroTix.MiniGraph.IMiniGraphConfiguration)
                        For Each item As QueryMeasure In QueryTableResult.QueryMeasures
                            If item.Display Is Nothing = False Then lstcfg.Add(item.Display)
                        Next
                        SetMiniGraph(lstcfg, False)

                    End If

                End If


            Catch ex As Exception
            End Try

        End Sub


        ''' <summary>
        ''' Upserts one cell's configuration string and its compensation entry. The compensation key
        ''' subtracts the grid's fixed rows from the renderer row. For example, with Row 7, two
        ''' fixed rows and ColName "Sales", the string is stored under "7;Sales", and "5;Sales" maps
        ''' back to "7;Sales".
        ''' </summary>
        Private Sub WriteSingleMGconfig(ByVal k As String, ByVal newcfg As String, ByVal row As Integer, ByVal colname As String)

            Dim key_value As String = k

            ' Removing before adding replaces an existing value, so repeated writes to a cell keep
            ' only the latest string.
            If RenderAdditionalCfg.ContainsKey(key_value) = True Then
                RenderAdditionalCfg.Remove(key_value)
                RenderAdditionalCfg.Add(key_value, newcfg)
            Else
                RenderAdditionalCfg.Add(key_value, newcfg)
            End If

            Dim compensation_key_value As String = ""
            Dim compensation_row As Integer = row - GridQueryControl.Rows.Fixed
            compensation_key_value = compensation_row.ToString() & ";" & colname


            ' The compensation map uses the same remove-then-add upsert, so each shifted key
            ' points at exactly one configuration key.
            If RenderAdditionalCfgCompensation.ContainsKey(compensation_key_value) = True Then
                RenderAdditionalCfgCompensation.Remove(compensation_key_value)
                RenderAdditionalCfgCompensation.Add(compensation_key_value, key_value)
            Else
                RenderAdditionalCfgCompensation.Add(compensation_key_value, key_value)
            End If

        End Sub


        ''' <summary>
        ''' Asks for confirmation, then drops every per-cell configuration and redraws. Answering No
        ''' leaves the maps and the style unchanged.
        ''' </summary>
        Private Sub OnSingleMGconfigClearAll(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Try

                If MiniGraph.Active = False Then Exit Sub
                If MessageBox.Show(My.Resources.CubePlayerLocalization.Z0051_CLEAR_MG_QUESTION_2 & "." & ControlChars.NewLine & My.Resources.CubePlayerLocalization.Z0021_DO_YOU_WANT & "?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If


                ' The maps and the style are cleared first; the rebuild below then starts from the
                ' measures' own configurations.
                RendererMGAddConfigClearAll()

                Dim lstcfg As New List(Of GarroTix.MiniGraph.IMiniGraphConfiguration)
                For Each item As QueryMeasure In QueryTableResult.QueryMeasures
                    If item.Display Is Nothing = False Then lstcfg.Add(item.Display)
                Next

                SetMiniGraph(lstcfg, False)

            Catch ex As Exception
            End Try

        End Sub


        ''' <summary>
        ''' Empties both per-cell maps and writes the empty maps to the style with
        ''' DoWeHaveAddMGconfig = False. It does not redraw; OnSingleMGconfigClearAll follows it
        ''' with SetMiniGraph.
        ''' </summary>
        Public Sub RendererMGAddConfigClearAll()

            Try

                RenderAdditionalCfg.Clear()
                RenderAdditionalCfgCompensation.Clear()

                IQueryTableStyle.SetValue("DoWeHaveAddMGconfig", False)
                IQueryTableStyle.SetValue("AddMGconfig", RenderAdditionalCfg)
                IQueryTableStyle.SetValue("RenderAdditionalCfgCompensation", RenderAdditionalCfgCompensation)
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' After confirmation, removes the stored per-cell strings of all minigraph cells in the
        ''' current selections, or of the clicked cell alone when it lies outside them. Unlike
        ''' OnSingleMGconfig, selected cells are looked up directly by (i, j) rather than through
        ''' their merged range. They are skipped when MeasuresOnColumns = 1.
        ''' </summary>
        Private Sub OnSingleMGconfigClearSelected(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Try
                If MiniGraph.Active = False Then Exit Sub
                If MessageBox.Show(My.Resources.CubePlayerLocalization.Z0051_CLEAR_MG_QUESTION_1 & "." & ControlChars.NewLine & My.Resources.CubePlayerLocalization.Z0021_DO_YOU_WANT & "?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If


                Dim iRow As Integer
                Dim iCol As Integer
                Dim currentCellRange As C1.Win.C1FlexGrid.CellRange = Nothing
                currentCellRange = GridQueryControl.GetMergedRange(mvarMouseRow, mvarMouseCol)


                If MiniGraph.Active = False Then Exit Sub
                iRow = currentCellRange.TopRow
                iCol = currentCellRange.LeftCol
                Dim currentRenderer As GarroTix.MiniGraph.IGraphRenderer = MiniGraph.GetRenderer(iRow, iCol)

                Dim region_top_row As Integer = 0
                Dim region_bottom_row As Integer = 0

                Dim region_left_col As Integer = 0
                Dim region_right_col As Integer = 0

                region_top_row = 0
                region_bottom_row = 0
                region_right_col = 0
                region_left_col = 0

                Dim flagSingleMGCheck As Boolean = False
                Dim WeHaveSingleMGConfigMeasures As Boolean = False


                ' Selection corners are normalized the same way as in OnSingleMGconfig, so
                ' reversed drags still cover their cells.
                For ii As Integer = 0 To GridQueryResults_MULTI.GetSelections().Length - 1

                    If GridQueryResults_MULTI.GetSelections()(ii).r1 > GridQueryResults_MULTI.GetSelections()(ii).r2 Then
                        region_top_row = GridQueryResults_MULTI.GetSelections()(ii).r2
                        region_bottom_row = GridQueryResults_MULTI.GetSelections()(ii).r1
                    Else
                        region_top_row = GridQueryResults_MULTI.GetSelections()(ii).r1
                        region_bottom_row = GridQueryResults_MULTI.GetSelections()(ii).r2
                    End If

                    If GridQueryResults_MULTI.GetSelections()(ii).c1 > GridQueryResults_MULTI.GetSelections()(ii).c2 Then
                        region_left_col = GridQueryResults_MULTI.GetSelections()(ii).c2
                        region_right_col = GridQueryResults_MULTI.GetSelections()(ii).c1
                    Else
                        region_left_col = GridQueryResults_MULTI.GetSelections()(ii).c1
                        region_right_col = GridQueryResults_MULTI.GetSelections()(ii).c2
                    End If

                    For i As Integer = region_top_row To region_bottom_row
                        For j As Integer = region_left_col To region_right_col

                            If i = iRow And j = iCol Then
                                flagSingleMGCheck = True
                            End If

                            If MeasuresOnColumns = 1 Then
                            Else

                                currentRenderer = MiniGraph.GetRenderer(i, j)

                                If currentRenderer Is Nothing = False Then
                                    ' Here the key is built from the renderer's "Row;ColName"
                                    ' coordinates of each selected cell.
                                    Dim key_value As String = GetRendererCoordinatesAsString(currentRenderer)

                                    WeHaveSingleMGConfigMeasures = True
                                    ' ContainsKey guards Remove, so cells without a stored string
                                    ' are passed over. Finding a renderer is enough to set the
                                    ' flag above, so the redraw still runs.
                                    If RenderAdditionalCfg.ContainsKey(key_value) = True Then
                                        RenderAdditionalCfg.Remove(key_value)
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next

                ' For a click outside every selection, only the clicked cell's stored string is
                ' removed.
                If flagSingleMGCheck = False Then
                    currentRenderer = MiniGraph.GetRenderer(iRow, iCol)
                    If currentRenderer Is Nothing = False Then
                        Dim key_value As String = GetRendererCoordinatesAsString(currentRenderer)
                        WeHaveSingleMGConfigMeasures = True
                        If RenderAdditionalCfg.ContainsKey(key_value) = True Then
                            RenderAdditionalCfg.Remove(key_value)
                        End If
                    End If
                End If



                If WeHaveSingleMGConfigMeasures = True Then


                    ' DoWeHaveAddMGconfig reflects whether any per-cell string remains. Only
                    ' RenderAdditionalCfg is saved again here; the compensation map is neither
                    ' changed nor re-saved by this handler.
                    If RenderAdditionalCfg.Count > 0 Then
                        IQueryTableStyle.SetValue("DoWeHaveAddMGconfig", True)
                    Else
                        IQueryTableStyle.SetValue("DoWeHaveAddMGconfig", False)
                    End If
                    IQueryTableStyle.SetValue("AddMGconfig", RenderAdditionalCfg)
                    Dim lstcfg As New List(Of GarroTix.MiniGraph.IMiniGraphConfiguration)
                    For Each item As QueryMeasure In QueryTableResult.QueryMeasures
                        If item.Display Is Nothing = False Then lstcfg.Add(item.Display)
                    Next
                    SetMiniGraph(lstcfg, False)
                End If


            Catch ex As Exception
            End Try

        End Sub


        ''' <summary>
        ''' Toggles whether NULL cells display as zeros and repaints the grid. The style flag and
        ''' QueryTableResult.IsItReplaceNULLwithZeros are kept in step. This handler has no Try, so
        ''' its exceptions reach the caller.
        ''' </summary>
        Private Sub OnNULLtoZeros(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Dim muItemKey As String = ""
            Dim mnuItem As System.Windows.Forms.ToolStripMenuItem

            ' A Nothing sender passes this check but stops at the Nothing test below. Any sender
            ' whose exact type is not ToolStripMenuItem, subclasses included, exits here.
            If sender Is Nothing Then
            ElseIf sender.GetType() Is GetType(System.Windows.Forms.ToolStripMenuItem) = False Then
                Exit Sub
            End If

            mnuItem = sender

            If mnuItem Is Nothing Then Exit Sub

            ' A menu item without a Tag exits before anything is toggled.
            If mnuItem.Tag Is Nothing Then
                Exit Sub
            Else
                ' Tag is converted to String implicitly; a Tag that cannot be converted throws.
                muItemKey = mnuItem.Tag
            End If

            ' The current state is read from the style, not from QueryTableResult, and both are
            ' set to its opposite.
            If IQueryTableStyle.GetValue(Of Boolean)("IsItReplaceNULLwithZeros") = True Then
                IQueryTableStyle.SetValue("IsItReplaceNULLwithZeros", False)
                QueryTableResult.IsItReplaceNULLwithZeros = False
            Else
                IQueryTableStyle.SetValue("IsItReplaceNULLwithZeros", True)
                QueryTableResult.IsItReplaceNULLwithZeros = True
            End If

            ' BeginUpdate suspends painting while DisplayZerosInsteadNULLs rewrites the cells.
            ' Setting Redraw to True turns painting back on, and Update paints the result at once.
            GridQueryControl.BeginUpdate()
            QueryTableResult.DisplayZerosInsteadNULLs(GridQueryControl, False)
            GridQueryControl.Redraw = True
            GridQueryControl.Update()

            ' After the repaint, IfMiniActive runs and the grid's current column is set back to
            ' the column under the mouse.
            IfMiniActive()
            GridQueryResults.Col = mvarMouseCol

        End Sub

    End Class
End Namespace
