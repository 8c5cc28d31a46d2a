' Routes progress, history and shortcut-menu notifications from the results-table source into this
' results form and the main window. The single override lets the base form handle each
' notification first. It then switches on the property code. Codes for query execution, grid
' filling, sorting and data preparation set the wait or default cursor and the main form's status
' and progress panels. History codes pass QueryHistory objects to the local history updaters and
' to the workspace and history explorers, while shortcut-action codes open exception editors,
' dashboards, drill-through runs or new windows. The graph is rebuilt from the table source after
' server execution and after column sorting, and is cleared on failures and around sorting.
Imports GarroTix.Orion
Imports GarroTix.Orion.Utility
Imports GarroTix.WinForms
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Forms.MSOlap80
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Common

Imports C1.Win.C1Chart
Imports C1.Win.C1Preview
Imports C1.Win.C1FlexGridPrintable

Imports System.ComponentModel
Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Utility
Imports GarroTix.Utility.Documents
Imports GarroTix.Strings
Imports GarroTix.CubePlayer.Viewer

Namespace GarroTix.CubePlayer.Viewer

    Partial Public Class FormQueryResultsSource
        Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource
        Implements ISavableDocument

        ''' <summary>
        ''' Runs once for each notification a results source raises. MyData holds a payload that
        ''' depends on the code: a SuperHeader, an exception or error info, a QueryHistory, a
        ''' QueryTableResult, a query name String, a StringCollection or an Action. Most branches
        ''' check the payload's exact runtime type with GetType Is before casting, so a payload of
        ''' another type, or a subclass, is ignored. Exit Sub in a branch leaves the whole method,
        ''' which is harmless because nothing runs after the Select.
        ''' </summary>
        Protected Overrides Sub OnQueryResultsTableSource(ByRef MySender As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerBaseSource, ByVal [MyProperty] As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerBaseSource.PropertyEnum, ByRef MyData As Object)
            ' The base handler runs first, so its handling of the same code is done before this
            ' form changes the status, graph and history. Because MySender and MyData are ByRef,
            ' any values the base assigns are the ones the branches below see.
            MyBase.OnQueryResultsTableSource(MySender, MyProperty, MyData)

            ' Bare Cursor assignments apply to this form. The OnSetPanelStatus and
            ' OnSetPanelProgress branches set the main form's cursor instead.
            Select Case [MyProperty]
                Case CubePlayerBaseSource.PropertyEnum.ShortcutMenu
                    ' The type must match SuperHeader exactly, so a header of a derived type gets
                    ' no menu from this form.
                    If Not MyData Is Nothing AndAlso MyData.GetType Is GetType(GarroTix.Controls.ControlBase.SuperHeader) Then
                        Try
                            Dim msgHead As GarroTix.Controls.ControlBase.SuperHeader = CType(MyData, GarroTix.Controls.ControlBase.SuperHeader)
                            Dim mvarMenuFilterMenuHead As ToolStripMenuItem
                            ' The popup is cleared and rebuilt on every request, so repeated
                            ' openings do not pile up duplicate items. The export item is always
                            ' added first and the filter submenu below it.
                            msgHead.PopupMenu.Items.Clear()

                            ' mvarMenuExportToExcel is a form field that is replaced on every menu
                            ' request. The Click handler is attached to each new item.
                            mvarMenuExportToExcel = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z00082_EXPORT_TO_EXCEL & "...")
                            mvarMenuExportToExcel.Image = FormMain.MainForm.ImageList16.Images(115)
                            AddHandler mvarMenuExportToExcel.Click, AddressOf Me.OnMenuExportToExcel
                            msgHead.PopupMenu.Items.Add(mvarMenuExportToExcel)

                            ' The filter submenu is built by the results table source with False
                            ' as its argument and appended under the export item. An exception
                            ' while building either item is passed to E and leaves the popup
                            ' partly filled.
                            mvarMenuFilterMenuHead = CubePlayerResultsTableSource.PrepareFilterMenues(False)
                            msgHead.PopupMenu.Items.Add(mvarMenuFilterMenuHead)
                        Catch ex As System.Exception
                            E(ex)
                        End Try
                    End If

                ' Cancel and Cancelled both restore the default cursor and clear the status.
                ' Cancelling, which comes between them, shows the wait cursor and the cancel text
                ' while the cancel is in progress.
                Case CubePlayerBaseSource.PropertyEnum.OnExecuteQueryCancel
                    Cursor = System.Windows.Forms.Cursors.Default
                    FormMain.MainForm.SetPanelStatus("")

                Case CubePlayerBaseSource.PropertyEnum.OnExecuteQueryCancelling
                    Cursor = System.Windows.Forms.Cursors.WaitCursor
                    FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.Z00035_CANCEL)

                Case CubePlayerBaseSource.PropertyEnum.OnExecuteQueryCancelled
                    Cursor = System.Windows.Forms.Cursors.Default
                    FormMain.MainForm.SetPanelStatus("")

                Case CubePlayerBaseSource.PropertyEnum.OnCellValueChanged
                    If MyData Is Nothing Then
                    Else
                        If MyData.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult) Then
                        Else
                        End If

                    End If

                ' The progress panel starts at zero counts, for example "<rows label>0, <columns
                ' label>0, <cells label>0". OnSetPanelProgress later replaces it with the real
                ' counts.
                Case CubePlayerBaseSource.PropertyEnum.OnExecuteQueryStart
                    Cursor = System.Windows.Forms.Cursors.WaitCursor
                    FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_ANALYSING)

                    FormMain.MainForm.SBPanelProgress.Text = My.Resources.CubePlayerLocalization.STATUS_ROWS & "0, "
                    FormMain.MainForm.SBPanelProgress.Text &= My.Resources.CubePlayerLocalization.STATUS_COLUMNS & "0, "
                    FormMain.MainForm.SBPanelProgress.Text &= My.Resources.CubePlayerLocalization.STATUS_CELLS & "0"

                ' Displaying in the workspace explorer is bracketed by the wait cursor with the
                ' displaying text at Start, and the default cursor with a cleared status at
                ' Finished.
                Case CubePlayerBaseSource.PropertyEnum.OnDisplayAtWorkspaceExplorerFinished
                    Cursor = System.Windows.Forms.Cursors.Default
                    FormMain.MainForm.SetPanelStatus("")

                Case CubePlayerBaseSource.PropertyEnum.OnDisplayAtWorkspaceExplorerStart
                    Cursor = System.Windows.Forms.Cursors.WaitCursor
                    FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_DISPLAYING)

                ' Unlike the other end-of-stage codes, a normal finish leaves the finished text in
                ' the status panel instead of clearing it.
                Case CubePlayerBaseSource.PropertyEnum.OnExecuteQueryFinished
                    Cursor = System.Windows.Forms.Cursors.Default
                    FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_FINISHED)

                ' The failure path runs in order: status text, clearing the graph, a possible
                ' graph retry that skips the message, an error box by severity, then the
                ' CPInternalQueries check.
                Case CubePlayerBaseSource.PropertyEnum.OnExecuteQueryFinishedWithError
                    Cursor = System.Windows.Forms.Cursors.Default
                    FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_CREATING_ERROR_INFO)

                    If IsGraphPanelPresent() Then
                        If Not Graph2DSource Is Nothing Then
                            Try
                                ' Both chart groups lose their series so the graph does not keep
                                ' showing the previous result. Any exception here is swallowed,
                                ' including one for a missing group or an unset Graph2DSource of
                                ' the wrong type.
                                CType(Graph2DSource, CubePlayerGraph2DSource).Chart2DControl.ChartGroups(0).ChartData.SeriesList.Clear()
                                CType(Graph2DSource, CubePlayerGraph2DSource).Chart2DControl.ChartGroups(1).ChartData.SeriesList.Clear()
                            Catch ex As System.Exception
                                'NOP
                            End Try

                            Try
                                ' An ArgumentOutOfRangeException whose ParamName is "INDEX"
                                ' (compared after ToUpper, so "index" also matches) is treated as
                                ' recoverable, but only while the table source can still return a
                                ' cell set. In that case the graph is re-executed from the table
                                ' source, and Exit Select skips the message box below. A null
                                ' ParamName throws inside the Try, and control falls through to
                                ' the message box.
                                If Not MyData Is Nothing AndAlso MyData.GetType Is GetType(System.ArgumentOutOfRangeException) AndAlso Not CType(QueryTableSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).CellSet(False, Nothing, -1) Is Nothing Then
                                    If CType(MyData, System.ArgumentOutOfRangeException).ParamName.ToUpper.Equals("INDEX") Then
                                        CType(Graph2DSource, CubePlayerResultsGraph2DSource).ExecuteQuery(QueryTableSource)
                                        Exit Select
                                    End If
                                End If
                            Catch ex As System.Exception
                                'NOP
                            End Try

                        End If
                    End If

                    ' BaseType Is matches only types that derive directly from
                    ' VirtualErrorInfoBase. A deeper subclass, or the base type itself, shows no
                    ' message. Info and Fatal use the Stop icon, Warning has no icon, Error uses
                    ' Exclamation, and Question shows nothing.
                    If Not MyData Is Nothing AndAlso MyData.GetType.BaseType Is GetType(VirtualErrorInfoBase) Then
                        Select Case CType(MyData, VirtualErrorInfoBase).Type
                            Case ErrorTypeEnum.Info
                                MessageBox.Show(Me, CType(MyData, VirtualErrorInfoBase).Description, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Stop)

                            Case ErrorTypeEnum.Fatal
                                MessageBox.Show(Me, CType(MyData, VirtualErrorInfoBase).Description, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Stop)

                            Case ErrorTypeEnum.Question

                            Case ErrorTypeEnum.Warning
                                MessageBox.Show(Me, CType(MyData, VirtualErrorInfoBase).Description, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.None)

                            Case ErrorTypeEnum.Error
                                MessageBox.Show(Me, CType(MyData, VirtualErrorInfoBase).Description, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        End Select
                    End If

                    If CPInternalQueries.Count < 0 Then
                        Me.Close()
                    End If


                ' Starting and finishing on the server bracket the round trip with the wait cursor
                ' and the executing text.
                Case CubePlayerBaseSource.PropertyEnum.OnExecuteQueryStartingOnServer
                    Cursor = System.Windows.Forms.Cursors.WaitCursor
                    FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_EXECUTING)

                ' This is the main completion point. Comments are shown only on the form's first
                ' execution, and only when the form is tagged with a QueryEditor and the comment
                ' explorer exists.
                Case CubePlayerBaseSource.PropertyEnum.OnExecuteQueryFinishedOnServer
                    Cursor = System.Windows.Forms.Cursors.Default
                    FormMain.MainForm.SetPanelStatus("")

                    If Me.IsFirstTimeExecution AndAlso Not Me.Tag Is Nothing AndAlso Me.Tag.GetType Is GetType(QueryEditor) Then
                        If Not FormMain.MainForm.DCCommentExplorer Is Nothing Then
                            FormMain.MainForm.DCCommentExplorer.ShowComments(CType(Me.Tag, QueryEditor))
                        End If
                    End If

                    ' With the graph enabled and a graph panel and source present, the graph is
                    ' rebuilt from the table source's fresh result. With the graph disabled, an
                    ' existing panel is removed through RemoveSplit instead.
                    If IsGraph2DEnabled Then
                        If IsGraphPanelPresent() AndAlso Not Me.QueryGraph2DSource Is Nothing Then
                            CType(Me.QueryGraph2DSource, CubePlayerResultsGraph2DSource).ExecuteQuery(QueryTableSource)
                        End If
                    Else
                        If IsGraphPanelPresent() AndAlso Not Me.QueryGraph2DSource Is Nothing Then
                            RemoveSplit()
                        End If
                    End If

                    ' Menu state is not re-initialised while the main form is checking tabs.
                    If Not FormMain.MainForm.IsTabChecking Then
                        FormMain.MainForm.InitialiseMenuState()
                    End If

                    ' Only the first execution, when the list is empty, records a base
                    ' CPInternalQuery with empty names. Later executions leave the list to the
                    ' history branches.
                    If CPInternalQueries.Count = 0 Then
                        Dim mvarCPInternalQuery As CPInternalQuery = New CPInternalQuery

                        With mvarCPInternalQuery
                            .UniqueName = ""
                            .ShortName = ""
                            .FriendlyName = ""
                        End With

                        ' The MDX text comes from the table source's result. Measures and the
                        ' exception flag come from the form's QueryTableResult, and the measures
                        ' go through Clone.
                        If Not Me.CubePlayerResultsTableSource Is Nothing AndAlso Not CubePlayerResultsTableSource.QueryTableResult Is Nothing Then
                            mvarCPInternalQuery.MdxCommand = CType(CubePlayerResultsTableSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).QueryTableResult.SourceMdx
                            mvarCPInternalQuery.QueryMeasures = QueryTableResult.QueryMeasures.Clone
                            mvarCPInternalQuery.IsExceptionDefined = QueryTableResult.IsExceptionDefined
                        End If

                        If Not mvarCPInternalQuery Is Nothing Then
                            Try
                                ' Add is called with True. Index is assigned after Add and equals
                                ' the new Count, so the first entry gets Index 1.
                                ' trenutni_index_u_redo_undo_steku also receives that Count, and
                                ' trenutniHistori refers to the same object that was just added.
                                CPInternalQueries.Add(mvarCPInternalQuery, True)

                                mvarCPInternalQuery.Index = CPInternalQueries.Count

                                trenutni_index_u_redo_undo_steku = CPInternalQueries.Count
                                trenutniHistori = mvarCPInternalQuery
                                ' These lines run even when the block above was skipped. If
                                ' QueryTableResult is Nothing, the exception is swallowed after
                                ' the entry has been added and the current index and entry are
                                ' already set.
                                trenutniHistori.QueryMeasures = QueryTableResult.QueryMeasures.Clone
                                trenutniHistori.IsExceptionDefined = QueryTableResult.IsExceptionDefined
                            Catch ex As System.Exception
                                'NOP
                            End Try
                        End If

                    End If

                    ' The caption is refreshed last, after the history bookkeeping has updated the
                    ' current entry.
                    SetCaption()

                ' When filling finishes, the wait cursor stays set and the status names the grid's
                ' results mode. None and any unlisted mode leave the status empty. Sum, SumInRows
                ' and SumInSeries share one text, and Dissipation uses its own resource.
                Case CubePlayerBaseSource.PropertyEnum.OnFillTreeGridHierarchiesByLevelFinished
                    Cursor = System.Windows.Forms.Cursors.WaitCursor
                    FormMain.MainForm.SetPanelStatus("")

                    If Not CubePlayerResultsTableSource Is Nothing Then
                        Select Case CubePlayerResultsTableSource.ResultsMode
                            Case GridResultsModeEnum.Average
                                FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_DISPLAYING_AVERAGE)
                            Case GridResultsModeEnum.Difference
                                FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_DISPLAYING_DIFFERENCE)
                            Case GridResultsModeEnum.Dissipation
                                FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.Z00066_DISSIPATION)
                            Case GridResultsModeEnum.MaxMin
                                FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_DISPLAYING_MAX_MIN)
                            Case GridResultsModeEnum.None
                            Case GridResultsModeEnum.Normal
                                FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_DISPLAYING_NORMAL)
                            Case GridResultsModeEnum.PercentInSeries
                                FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_DISPLAYING_PERCENTINSERIES)
                            Case GridResultsModeEnum.PercentSet
                                FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_DISPLAYING_PERCENTSET)
                            Case GridResultsModeEnum.Rank
                                FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_DISPLAYING_RANK)
                            Case GridResultsModeEnum.Sum, GridResultsModeEnum.SumInRows, GridResultsModeEnum.SumInSeries
                                FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_DISPLAYING_SUMS)
                            Case Else
                        End Select
                    End If

                ' At the start of filling, the cursor and status are reset and the main form's
                ' table check state is synchronised.
                Case CubePlayerBaseSource.PropertyEnum.OnFillTreeGridHierarchiesByLevelStarting
                    Cursor = System.Windows.Forms.Cursors.Default
                    FormMain.MainForm.SetPanelStatus("")
                    FormMain.MainForm.SetCheckedStateForTable()

                ' For an added entry, the sequence is: UpdateHistory updates this form, the
                ' history explorer lists the entry, and the workspace explorer files it under its
                ' parent. A parent that is neither a QueryEditor nor a QueryDesigner reaches only
                ' the history explorer.
                Case CubePlayerBaseSource.PropertyEnum.OnHistoryAdded
                    Cursor = System.Windows.Forms.Cursors.Default
                    If Not MyData Is Nothing AndAlso MyData.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory) Then
                        Dim mvarQH As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory = CType(MyData, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory)

                        UpdateHistory(mvarQH)

                        FormMain.MainForm.DCWorkspaceExplorer.HistoryExplorerControl.AddHistory(mvarQH)

                        If mvarQH.Parent.GetType Is GetType(QueryEditor) Then
                            FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.AddHistory(CType(mvarQH.Parent, QueryEditor), mvarQH)
                        ElseIf mvarQH.Parent.GetType Is GetType(QueryDesigner) Then
                            FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.AddHistory(CType(mvarQH.Parent, QueryDesigner), mvarQH)
                        End If
                    End If
                    FormMain.MainForm.SetPanelStatus("")

                ' Before an entry is added, only UpdateHistory1 runs. The explorers are not
                ' touched until OnHistoryAdded.
                Case CubePlayerBaseSource.PropertyEnum.OnHistoryAddedStarting
                    Cursor = System.Windows.Forms.Cursors.Default
                    FormMain.MainForm.SetPanelStatus("")

                    If MyData Is Nothing Then Exit Sub

                    If MyData.GetType Is GetType(QueryHistory) Then
                        Dim mvarQE As QueryHistory = CType(MyData, QueryHistory)
                        UpdateHistory1(mvarQE)
                    End If

                ' When redo entries are removed, UpdateHistory2 runs and the entry is filed in the
                ' workspace explorer only. The history explorer is not called in this branch.
                Case CubePlayerBaseSource.PropertyEnum.OnHistoryAddedRemoveRedo
                    Cursor = System.Windows.Forms.Cursors.Default
                    FormMain.MainForm.SetPanelStatus("")

                    If MyData Is Nothing Then Exit Sub

                    If MyData.GetType Is GetType(QueryHistory) Then
                        Dim mvarQE As QueryHistory = CType(MyData, QueryHistory)
                        UpdateHistory2(mvarQE)

                        If mvarQE.Parent.GetType Is GetType(QueryEditor) Then
                            FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.AddHistory(CType(mvarQE.Parent, QueryEditor), mvarQE)
                        ElseIf mvarQE.Parent.GetType Is GetType(QueryDesigner) Then
                            FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.AddHistory(CType(mvarQE.Parent, QueryDesigner), mvarQE)
                        End If

                    End If

                ' Each data-preparation stage shows its own status text and keeps the wait cursor
                ' while the next stage runs.
                Case CubePlayerBaseSource.PropertyEnum.OnPrepareDataArrayFinished
                    FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_PREPARING_DATA_ARRAY)
                    Cursor = System.Windows.Forms.Cursors.WaitCursor


                Case CubePlayerBaseSource.PropertyEnum.OnPrepareGraphDataFinished
                    FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_PREPARING_GRAPH_DATA)
                    Cursor = System.Windows.Forms.Cursors.WaitCursor

                Case CubePlayerBaseSource.PropertyEnum.OnPrepareGridInfoFinished
                    FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_PREPARING_GRID_INFO)
                    Cursor = System.Windows.Forms.Cursors.WaitCursor

                ' Sorting on a column started this way reuses the executing text, and its Finished
                ' code clears the status.
                Case CubePlayerBaseSource.PropertyEnum.CubePlayerSortingOnColumnStarted
                    Cursor = System.Windows.Forms.Cursors.WaitCursor
                    FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_EXECUTING)

                Case CubePlayerBaseSource.PropertyEnum.CubePlayerSortingOnColumnFinished
                    FormMain.MainForm.SetPanelStatus("")
                    Cursor = System.Windows.Forms.Cursors.Default

                ' A payload that is missing or is not a String gives an empty status. The cursor
                ' reset here applies to the main form, not to this form.
                Case CubePlayerBaseSource.PropertyEnum.OnSetPanelStatus
                    Dim mvarStatus As String = ""
                    If Not MyData Is Nothing Then
                        If TypeOf MyData Is String Then mvarStatus = CStr(MyData)
                    End If
                    FormMain.MainForm.SetPanelStatus(mvarStatus)
                    FormMain.MainForm.Cursor = System.Windows.Forms.Cursors.Default

                ' The panel is cleared first, so a missing or wrong payload leaves it empty. With
                ' RowCount 10 and ColumnCount 4 it reads "<rows label>10 ,<columns label>4 ,<cells
                ' label>40", where the cell count is the product of the two counts.
                Case CubePlayerBaseSource.PropertyEnum.OnSetPanelProgress
                    FormMain.MainForm.SBPanelProgress.Text = ""
                    FormMain.MainForm.Cursor = System.Windows.Forms.Cursors.Default

                    If Not MyData Is Nothing AndAlso MyData.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult) Then
                        Dim mvarTableResult As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult = CType(MyData, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult)

                        FormMain.MainForm.SBPanelProgress.Text = My.Resources.CubePlayerLocalization.STATUS_ROWS & mvarTableResult.RowCount.ToString & " ,"
                        FormMain.MainForm.SBPanelProgress.Text &= My.Resources.CubePlayerLocalization.STATUS_COLUMNS & mvarTableResult.ColumnCount.ToString & " ,"
                        FormMain.MainForm.SBPanelProgress.Text &= My.Resources.CubePlayerLocalization.STATUS_CELLS & (mvarTableResult.ColumnCount * mvarTableResult.RowCount).ToString
                    End If

                ' Finishing a single-column sort does nothing here. Starting one sets the default
                ' cursor and shows the sorting text.
                Case CubePlayerBaseSource.PropertyEnum.OnSortingOnColumnFinished

                Case CubePlayerBaseSource.PropertyEnum.OnSortingOnColumnStarted
                    Cursor = System.Windows.Forms.Cursors.Default

                    FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_SORTING_COLUMN)

                ' After the multi-column sort, the graph is rebuilt from the sorted table with the
                ' wait cursor held during the call. Menu state is then refreshed unless the main
                ' form is checking tabs.
                Case CubePlayerBaseSource.PropertyEnum.OnSortingOnColumnsFinished
                    FormMain.MainForm.SetPanelStatus("")
                    Cursor = System.Windows.Forms.Cursors.Default

                    If IsGraphPanelPresent() Then
                        If Not Me.QueryGraph2DSource Is Nothing Then
                            Cursor = System.Windows.Forms.Cursors.WaitCursor
                            CType(Me.QueryGraph2DSource, CubePlayerResultsGraph2DSource).ExecuteQuery(QueryTableSource)
                            Cursor = System.Windows.Forms.Cursors.Default
                        End If
                    End If

                    If Not FormMain.MainForm.IsTabChecking Then
                        FormMain.MainForm.InitialiseMenuState()
                    End If

                ' Drill, Low and Middle all take a non-empty query name and open an exception
                ' editor whose suffix depends on the table source's ExceptionMeasure. Drill uses
                ' the maximum: a MaximumValue of 75.6 becomes 76 through CInt, and
                ' GetValidName("76") is prefixed with ".". CInt rounds halves to even, so 2.5
                ' becomes 2. Without an exception measure the fixed suffix ".ExHi" is used.
                Case CubePlayerBaseSource.PropertyEnum.ShortcutActionDrill
                    If MyData Is Nothing Then Exit Sub
                    If MyData.GetType IsNot GetType(System.String) Then Exit Sub

                    Dim mvarQEQueryName As String = MyData

                    If mvarQEQueryName = "" Then Exit Sub

                    If Not CubePlayerResultsTableSource.ExceptionMeasure Is Nothing Then
                        CreateExceptionEditor(mvarQEQueryName, "." & FormMain.MainForm.GetValidName(CInt(CubePlayerResultsTableSource.ExceptionMeasure.MaximumValue).ToString))
                    Else
                        CreateExceptionEditor(mvarQEQueryName, ".ExHi")
                    End If

                ' Low uses MinimumValue the same way and falls back to ".ExLo".
                Case CubePlayerBaseSource.PropertyEnum.ShortcutActionLow
                    If MyData Is Nothing Then Exit Sub
                    If MyData.GetType IsNot GetType(System.String) Then Exit Sub

                    Dim mvarQEQueryName As String = MyData

                    If mvarQEQueryName = "" Then Exit Sub

                    If Not CubePlayerResultsTableSource.ExceptionMeasure Is Nothing Then
                        CreateExceptionEditor(mvarQEQueryName, "." & FormMain.MainForm.GetValidName(CInt(CubePlayerResultsTableSource.ExceptionMeasure.MinimumValue).ToString))
                    Else
                        CreateExceptionEditor(mvarQEQueryName, ".ExLo")
                    End If

                ' Middle joins both bounds with "_" before validation, so a minimum of 10 and a
                ' maximum of 90 pass "10_90" to GetValidName. The fallback suffix is ".ExMi".
                Case CubePlayerBaseSource.PropertyEnum.ShortcutActionMiddle
                    If MyData Is Nothing Then Exit Sub
                    If MyData.GetType IsNot GetType(System.String) Then Exit Sub

                    Dim mvarQEQueryName As String = MyData

                    If mvarQEQueryName = "" Then Exit Sub

                    If Not CubePlayerResultsTableSource.ExceptionMeasure Is Nothing Then
                        CreateExceptionEditor(mvarQEQueryName, "." & FormMain.MainForm.GetValidName(CInt(CubePlayerResultsTableSource.ExceptionMeasure.MinimumValue).ToString & "_" & CInt(CubePlayerResultsTableSource.ExceptionMeasure.MaximumValue).ToString))
                    Else
                        CreateExceptionEditor(mvarQEQueryName, ".ExMi")
                    End If

                ' Show All needs a non-empty StringCollection of exactly that type and a tagged
                ' form. Select Case on the Tag's Type compares types for equality, so only an
                ' exact QueryDesigner or QueryEditor opens a dashboard with the ".ExAll" suffix
                ' and the current exception measure.
                Case CubePlayerBaseSource.PropertyEnum.ShortcutActionShowAll
                    If MyData Is Nothing Then Exit Sub
                    If MyData.GetType IsNot GetType(StringCollection) Then Exit Sub

                    Dim mvarExcList As StringCollection = MyData

                    If mvarExcList.Count = 0 Then Exit Sub
                    If Me.Tag Is Nothing Then Exit Sub
                    Select Case Me.Tag.GetType
                        Case GetType(QueryDesigner)

                            FormMain.MainForm.CreateExceptionDashboard(CType(Me.Tag, QueryDesigner), mvarExcList, ".ExAll", CubePlayerResultsTableSource.ExceptionMeasure)

                        Case GetType(QueryEditor)

                            FormMain.MainForm.CreateExceptionDashboard(CType(Me.Tag, QueryEditor), mvarExcList, ".ExAll", CubePlayerResultsTableSource.ExceptionMeasure)

                        Case Else
                    End Select

                ' Max and Min shortcut actions are accepted but do nothing in this form.
                Case CubePlayerBaseSource.PropertyEnum.ShortcutActionMax

                Case CubePlayerBaseSource.PropertyEnum.ShortcutActionMin

                ' A cancelled multi-column sort clears both chart groups. An unset or mismatched
                ' graph source throws inside the Try and is ignored.
                Case CubePlayerBaseSource.PropertyEnum.OnSortingOnColumnsCanceled
                    FormMain.MainForm.SetPanelStatus("")
                    Cursor = System.Windows.Forms.Cursors.Default

                    If IsGraphPanelPresent() Then

                        Try
                            CType(Graph2DSource, CubePlayerGraph2DSource).Chart2DControl.ChartGroups(0).ChartData.SeriesList.Clear()
                            CType(Graph2DSource, CubePlayerGraph2DSource).Chart2DControl.ChartGroups(1).ChartData.SeriesList.Clear()
                        Catch ex As System.Exception

                        End Try
                    End If

                ' Starting a multi-column sort empties the graph before the sort runs, and the
                ' graph is filled again at OnSortingOnColumnsFinished. Error info sent with this
                ' code is shown with its Source as the caption. It matches only types whose direct
                ' base is VirtualErrorInfoBase.
                Case CubePlayerBaseSource.PropertyEnum.OnSortingOnColumnsStarted
                    FormMain.MainForm.SetPanelStatus("")
                    Cursor = System.Windows.Forms.Cursors.WaitCursor

                    If IsGraphPanelPresent() Then
                        Try
                            CType(Graph2DSource, CubePlayerGraph2DSource).Chart2DControl.ChartGroups(0).ChartData.SeriesList.Clear()
                            CType(Graph2DSource, CubePlayerGraph2DSource).Chart2DControl.ChartGroups(1).ChartData.SeriesList.Clear()
                        Catch ex As System.Exception

                        End Try
                    End If

                    Try
                        If Not MyData Is Nothing AndAlso MyData.GetType.BaseType Is GetType(VirtualErrorInfoBase) Then
                            MessageBox.Show(Me, CType(MyData, VirtualErrorInfoBase).Description, CType(MyData, VirtualErrorInfoBase).Source, MessageBoxButtons.OK, MessageBoxIcon.Stop)
                        End If
                    Catch ex As System.Exception
                    End Try


                ' Edit Exception and Summary both open a window keyed by the query name. They
                ' differ only in the Boolean: False for editing, True for the summary.
                Case CubePlayerBaseSource.PropertyEnum.ShortcutActionEditException

                    If MyData Is Nothing Then Exit Sub
                    If MyData.GetType IsNot GetType(System.String) Then Exit Sub

                    Dim mvarQEQueryName As String = MyData

                    If mvarQEQueryName = "" Then Exit Sub

                    CreateNewWindowByControlKey(mvarQEQueryName, False)

                Case CubePlayerBaseSource.PropertyEnum.ShortcutActionSummary
                    If MyData Is Nothing Then Exit Sub
                    If MyData.GetType IsNot GetType(System.String) Then Exit Sub

                    Dim mvarQEQueryName As String = MyData

                    If mvarQEQueryName = "" Then Exit Sub

                    CreateNewWindowByControlKey(mvarQEQueryName, True)

                ' Only actions of the DrillThrough type do anything. The Tag is cast to
                ' QueryEditor, so on a form tagged otherwise the cast throws and the Catch ignores
                ' it. Navigation uses RunActionAsDrillThrough.
                Case CubePlayerBaseSource.PropertyEnum.ShortcutActionNavigationType
                    Try
                        If MyData Is Nothing Then Exit Sub
                        If MyData.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Action) Then Exit Sub

                        Dim mvarAction As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Action = CType(MyData, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Action)

                        If mvarAction Is Nothing Then Exit Sub

                        Select Case mvarAction.Type
                            Case ActionTypeEnum.Command
                            Case ActionTypeEnum.Drill
                            Case ActionTypeEnum.DrillThrough
                                FormMain.MainForm.RunActionAsDrillThrough(mvarAction, CType(Me.Tag, QueryEditor), False)
                            Case ActionTypeEnum.Html
                            Case ActionTypeEnum.Menu
                            Case ActionTypeEnum.Navigate
                            Case ActionTypeEnum.Program
                            Case ActionTypeEnum.Rowset
                            Case ActionTypeEnum.Statement
                            Case ActionTypeEnum.UrlContent
                            Case Else
                        End Select
                    Catch ex As System.Exception

                    End Try


                ' The same filtering applies as for navigation, but drill-through runs
                ' RunDrillThrough. Any exception from the run is also swallowed.
                Case CubePlayerBaseSource.PropertyEnum.ShortcutActionDrillThrough
                    Try
                        If MyData Is Nothing Then Exit Sub
                        If MyData.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Action) Then Exit Sub

                        Dim mvarAction As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Action = CType(MyData, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Action)

                        If mvarAction Is Nothing Then Exit Sub

                        Select Case mvarAction.Type
                            Case ActionTypeEnum.Command
                            Case ActionTypeEnum.Drill
                            Case ActionTypeEnum.DrillThrough
                                FormMain.MainForm.RunDrillThrough(mvarAction, CType(Me.Tag, QueryEditor), False)
                            Case ActionTypeEnum.Html
                            Case ActionTypeEnum.Menu
                            Case ActionTypeEnum.Navigate
                            Case ActionTypeEnum.Program
                            Case ActionTypeEnum.Rowset
                            Case ActionTypeEnum.Statement
                            Case ActionTypeEnum.UrlContent
                            Case Else
                        End Select
                    Catch ex As System.Exception

                    End Try


                ' A cancelled single-column sort needs no handling here.
                Case CubePlayerBaseSource.PropertyEnum.OnSortingOnColumnCanceled

                Case CubePlayerBaseSource.PropertyEnum.Designer, CubePlayerBaseSource.PropertyEnum.Designer_Exceptions

                    ' A designer's New Window (Query): a query the results table builds itself
                    ' (Show Me, How Many, a pasted member) runs as that designer's query, as in
                    ' the designer window; in the window of a query with parameters it runs as
                    ' that query's.
                    If Not TypeOf MyData Is String Then Exit Sub
                    ' The two Tag checks are independent, so a Tag that is neither a designer nor
                    ' an editor leaves the query text unused.
                    If TypeOf Me.Tag Is QueryDesigner Then CubePlayerResultsTableSource.ExecuteQuery(CType(Me.Tag, QueryDesigner), CStr(MyData))
                    If TypeOf Me.Tag Is QueryEditor Then CubePlayerResultsTableSource.ExecuteQuery(CType(Me.Tag, QueryEditor), CStr(MyData))

                ' The payload goes through CStr as the first status-bar value, and the other two
                ' values are passed as empty strings.
                Case CubePlayerBaseSource.PropertyEnum.OnStatusbarSetCellValues
                    FormMain.MainForm.StatusbarSetCellValues(CStr(MyData), "", "")

            End Select

        End Sub

    End Class

End Namespace
