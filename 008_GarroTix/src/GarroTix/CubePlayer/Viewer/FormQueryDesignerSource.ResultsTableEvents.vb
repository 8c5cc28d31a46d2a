' Reacts to progress and request events raised by the query's results-table and graph sources, and
' turns each one into main-window feedback or a follow-up action. One override receives the
' sender, an event kind and an untyped payload, and a single Select Case dispatches on the kind.
' Most branches pair a status-bar message with the wait or default cursor, so a "Before"/"Begin"
' event and its matching "After"/"End" event together bracket a busy period. Other branches re-run
' the chart from the table source, rebuild the header popup menu, show error payloads, and open
' exception or query editors, dashboards and drill-throughs. Menus and toolbars are refreshed only
' when the main form is not tab-checking.
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Utility
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Controls
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.ControlBase

Namespace GarroTix.CubePlayer.Viewer

    Partial Public Class FormQueryDesignerSource
        Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource
        Implements Utility.Documents.ISavableDocument

        ''' <summary>
        ''' Each branch reads MyData only after checking it for Nothing and for its exact runtime
        ''' type, so a payload of an unexpected type makes that branch do nothing. Any code after
        ''' End Select would be skipped by the Exit Sub guards but still reached after Exit Select.
        ''' </summary>
        Protected Overrides Sub OnQueryResultsTableSource(ByRef MySender As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerBaseSource, ByVal MyProperty As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerBaseSource.PropertyEnum, ByRef MyData As Object)
            Select Case MyProperty
                ' Ending the results table clears the status text and restores the normal cursor.
                ' Several other completion and cancel events below do the same.
                Case CubePlayerBaseSource.PropertyEnum.AfterEndQueryResultsTable
                    FormMain.MainForm.Cursor = Cursors.Default
                    FormMain.MainForm.SetPanelStatus("")

                Case CubePlayerBaseSource.PropertyEnum.AfterCancelQueryTableSource
                    ' A table-source cancel keeps the wait cursor on and shows the cancel message.
                    ' The cursor stays busy until a later event in this handler sets it back to
                    ' the default.
                    FormMain.MainForm.Cursor = Cursors.WaitCursor
                    FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.Z00035_CANCEL)

                Case CubePlayerBaseSource.PropertyEnum.AfterCancelQueryGraph2DSource
                    FormMain.MainForm.Cursor = Cursors.Default
                    FormMain.MainForm.SetPanelStatus("")

                Case CubePlayerBaseSource.PropertyEnum.BeforeBeginQueryResultsTable
                    FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_ANALYSING)
                    FormMain.MainForm.Cursor = Cursors.WaitCursor

                    'clean the graph
                    If IsGraphPanelPresent() = True Then
                        If Not QueryGraph2DSource Is Nothing Then
                            Try
                                DirectCast(QueryGraph2DSource, CubePlayerGraph2DSource).Chart2DControl.ChartGroups(0).ChartData.SeriesList.Clear()
                                DirectCast(QueryGraph2DSource, CubePlayerGraph2DSource).Chart2DControl.ChartGroups(1).ChartData.SeriesList.Clear()
                            Catch ex As Exception
                            End Try
                        End If
                    End If

                    ' The progress panel is reset to zero counts, giving a text of the form
                    ' rows-label "0, ", columns-label "0, ", cells-label "0", which the
                    ' ReportToProgressBar event later overwrites with real counts.
                    FormMain.MainForm.SBPanelProgress.Text = My.Resources.CubePlayerLocalization.STATUS_ROWS & "0, "
                    FormMain.MainForm.SBPanelProgress.Text &= My.Resources.CubePlayerLocalization.STATUS_COLUMNS & "0, "
                    FormMain.MainForm.SBPanelProgress.Text &= My.Resources.CubePlayerLocalization.STATUS_CELLS & "0"

                Case CubePlayerBaseSource.PropertyEnum.AfterCancelQueryResultsTable
                    FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_DISPLAYING)
                    FormMain.MainForm.Cursor = Cursors.WaitCursor

                Case CubePlayerBaseSource.PropertyEnum.AfterBeginQueryResultsTable
                    FormMain.MainForm.SetPanelStatus("")
                    FormMain.MainForm.Cursor = Cursors.Default

                    If Not MyData Is Nothing Then

                        ' BaseType only matches a payload whose class derives directly from
                        ' VirtualErrorInfoBase. An instance of the base class itself, or of a
                        ' class two levels down, shows no message.
                        If MyData.GetType.BaseType Is GetType(GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase) Then
                            ' Every error kind shows the same Description under the "CubePlayer"
                            ' caption. Only the icon differs: Exception and Err both use Error,
                            ' Info uses Information, None uses no icon and Warning uses Warning.
                            Select Case DirectCast(MyData, GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase).Type
                                Case GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorTypeEnum.Exception
                                    MessageBox.Show(Me, DirectCast(MyData, GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase).Description, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)

                                Case GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorTypeEnum.Err
                                    MessageBox.Show(Me, DirectCast(MyData, GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase).Description, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)

                                Case GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorTypeEnum.Info
                                    MessageBox.Show(Me, DirectCast(MyData, GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase).Description, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)

                                Case GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorTypeEnum.None
                                    MessageBox.Show(Me, DirectCast(MyData, GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase).Description, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.None)

                                Case GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorTypeEnum.Warning
                                    MessageBox.Show(Me, DirectCast(MyData, GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase).Description, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            End Select
                        End If
                    End If

                    ' RemoveSplit runs only when the graph panel exists and already has a graph
                    ' source, so a table-only form skips it.
                    If Me.IsGraphPanelPresent = True AndAlso Not QueryGraph2DSource Is Nothing Then
                        RemoveSplit()
                    End If

                    ' Menu state is recalculated only while the main form is not tab-checking. The
                    ' same guard appears after the table-source run and after sorting.
                    If Not FormMain.MainForm.IsTabChecking Then
                        FormMain.MainForm.InitialiseMenuState()
                    End If

                Case CubePlayerBaseSource.PropertyEnum.BeforeBeginQueryTableSource
                    FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_EXECUTING)
                    FormMain.MainForm.Cursor = Cursors.WaitCursor

                Case CubePlayerBaseSource.PropertyEnum.AfterBeginQueryTableSource
                    FormMain.MainForm.SetPanelStatus("")
                    FormMain.MainForm.Cursor = Cursors.Default

                    ' After the table source finishes, the chart is re-executed from
                    ' QueryTableSource whenever a graph source exists, with the wait cursor held
                    ' only for that call.
                    If Me.IsGraphPanelPresent = True Then
                        If Not QueryGraph2DSource Is Nothing Then
                            FormMain.MainForm.Cursor = Cursors.WaitCursor
                            QueryGraph2DSource.ExecuteQuery(QueryTableSource)
                            FormMain.MainForm.Cursor = Cursors.Default
                        Else
                            ' With a graph panel present but no graph source yet, the graph is
                            ' created through OnShowGraph2D, but only on the first execution,
                            ' which is tracked by mvarIsFirstTimeExecution.
                            If mvarIsFirstTimeExecution Then OnShowGraph2D(Nothing, EventArgs.Empty)
                        End If
                    End If

                    If Not FormMain.MainForm.IsTabChecking Then
                        FormMain.MainForm.InitialiseMenuState()
                        FormMain.MainForm.InitialiseGeneralToolbar()
                        FormMain.MainForm.InitialiseApplicationToolbar()
                    End If

                    ' The window caption is refreshed last, after the graph and the toolbars have
                    ' been updated for the finished query.
                    SetCaption()

                Case CubePlayerBaseSource.PropertyEnum.AfterCancelQueryGraph2DResults
                    FormMain.MainForm.SetPanelStatus("")
                    FormMain.MainForm.Cursor = Cursors.Default

                Case CubePlayerBaseSource.PropertyEnum.AfterCancelQueryTableResults
                    FormMain.MainForm.Cursor = Cursors.Default
                    FormMain.MainForm.SetPanelStatus("")

                ' The three "prepare" stages each show their own status with the wait cursor. Only
                ' the graph stage has a matching end branch here that clears it.
                Case CubePlayerBaseSource.PropertyEnum.BeforeBeginPrepareDataArray
                    FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_PREPARING_DATA_ARRAY)
                    FormMain.MainForm.Cursor = Cursors.WaitCursor

                Case CubePlayerBaseSource.PropertyEnum.BeforeBeginPrepareGraph2DArray
                    FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_PREPARING_GRAPH_DATA)
                    FormMain.MainForm.Cursor = Cursors.WaitCursor

                Case CubePlayerBaseSource.PropertyEnum.BeforeBeginPrepareGridInfo
                    FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_PREPARING_GRID_INFO)
                    FormMain.MainForm.Cursor = Cursors.WaitCursor

                Case CubePlayerBaseSource.PropertyEnum.AfterEndPrepareGraph2DArray
                    FormMain.MainForm.SetPanelStatus("")
                    FormMain.MainForm.Cursor = Cursors.Default

                Case CubePlayerBaseSource.PropertyEnum.EndEvaluation
                    ' The status after evaluation comes from the payload when it is a String. Any
                    ' other payload, or Nothing, clears the status.
                    Dim MyStatus As String = ""
                    If Not MyData Is Nothing Then
                        If TypeOf (MyData) Is String Then
                            MyStatus = MyData.ToString
                        End If
                    End If

                    FormMain.MainForm.SetPanelStatus(MyStatus)
                    FormMain.MainForm.Cursor = Cursors.Default

                Case CubePlayerBaseSource.PropertyEnum.ReportToProgressBar
                    ' The progress text is cleared first, so a graph result or any other payload
                    ' type leaves the panel empty rather than showing stale counts.
                    FormMain.MainForm.SBPanelProgress.Text = ""
                    FormMain.MainForm.Cursor = Cursors.Default

                    If Not MyData Is Nothing Then
                        Select Case MyData.GetType.FullName
                            Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult).FullName
                                Dim MyResult As AdomdInterop.QueryContext.QueryTableResult = DirectCast(MyData, AdomdInterop.QueryContext.QueryTableResult)
                                FormMain.MainForm.SBPanelProgress.Text = My.Resources.CubePlayerLocalization.STATUS_ROWS & MyResult.RowCount.ToString & " ,"
                                FormMain.MainForm.SBPanelProgress.Text &= My.Resources.CubePlayerLocalization.STATUS_COLUMNS & MyResult.ColumnCount.ToString & " ,"
                                ' The cell count is computed as columns times rows. For example,
                                ' 12 rows and 5 columns give 60 cells.
                                FormMain.MainForm.SBPanelProgress.Text &= My.Resources.CubePlayerLocalization.STATUS_CELLS & (MyResult.ColumnCount * MyResult.RowCount).ToString
                            Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DResult).FullName
                            Case Else
                        End Select
                    End If

                Case CubePlayerBaseSource.PropertyEnum.InitialiseHeaderPopup
                    ' The header popup is rebuilt only when a table source with a result and a
                    ' non-empty CellSet exists. Otherwise the previous menu is left as it is.
                    If CubePlayerResultsTableSource Is Nothing Then Exit Sub
                    If DirectCast(CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult Is Nothing Then Exit Sub
                    If DirectCast(DirectCast(CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult, AdomdInterop.QueryContext.QueryTableResult).CellSet Is Nothing Then Exit Sub
                    ' The payload must be exactly a SuperHeader, not a subclass. Its menu is
                    ' cleared and refilled on every popup.
                    If Not MyData Is Nothing AndAlso MyData.GetType Is GetType(SuperHeader) Then
                        Try
                            Dim MyHeader As SuperHeader = DirectCast(MyData, SuperHeader)
                            MyHeader.PopupMenu.Items.Clear()

                            ' A new export item is created for each popup, each with its own Click
                            ' handler, and the new item is stored in mvarMenuExportToExcel.
                            Me.mvarMenuExportToExcel = New ToolStripMenuItem("Export to excel ...")
                            Me.mvarMenuExportToExcel.Image = FormMain.MainForm.ImageList16.Images.Item(115)
                            AddHandler Me.mvarMenuExportToExcel.Click, AddressOf OnMenuExportToExcel
                            MyHeader.PopupMenu.Items.Add(Me.mvarMenuExportToExcel)

                            ' PrepareFilterMenues(False) may return Nothing, in which case only
                            ' the export item is shown. When it returns a menu, that menu and each
                            ' of its direct sub-items are forced enabled and visible before being
                            ' added.
                            Dim MyMenu As ToolStripMenuItem = DirectCast(CubePlayerResultsTableSource, CubePlayerTableSource).PrepareFilterMenues(False)
                            If Not MyMenu Is Nothing Then
                                MyMenu.Enabled = True
                                MyMenu.Visible = True

                                For I As Integer = 0 To MyMenu.DropDownItems.Count - 1
                                    MyMenu.DropDownItems(I).Enabled = True
                                    MyMenu.DropDownItems(I).Visible = True
                                Next

                                MyHeader.PopupMenu.Items.Add(MyMenu)
                            End If

                        Catch ex As Exception
                            ' Failures while building the menu are passed to Orion.Utility.E
                            ' instead of propagating to the sender.
                            Orion.Utility.E(ex)
                        End Try

                    End If

                Case CubePlayerBaseSource.PropertyEnum.BeginExecute

                    FormMain.MainForm.SetPanelStatus("")
                    FormMain.MainForm.Cursor = Cursors.WaitCursor
                    If Not CubePlayerResultsTableSource Is Nothing Then
                        ' The status names the results mode that is about to be displayed. The
                        ' ThisSet, WithSet and InsertSet modes share the sums text, and NoneField
                        ' keeps the empty status set just above.
                        Select Case DirectCast(CubePlayerResultsTableSource, CubePlayerTableSource).ResultsMode
                            Case AdomdInterop.QueryContext.GridResultsModeEnum.AverageField
                                FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_DISPLAYING_AVERAGE)
                            Case AdomdInterop.QueryContext.GridResultsModeEnum.DifferenceField
                                FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_DISPLAYING_DIFFERENCE)
                            Case AdomdInterop.QueryContext.GridResultsModeEnum.MaxMinField
                                FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_DISPLAYING_MAX_MIN)
                            Case AdomdInterop.QueryContext.GridResultsModeEnum.NormalField
                                FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_DISPLAYING_NORMAL)
                            Case AdomdInterop.QueryContext.GridResultsModeEnum.PercInSeriesField
                                FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_DISPLAYING_PERCENTINSERIES)
                            Case AdomdInterop.QueryContext.GridResultsModeEnum.PercSetField
                                FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_DISPLAYING_PERCENTSET)
                            Case AdomdInterop.QueryContext.GridResultsModeEnum.RankField
                                FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_DISPLAYING_RANK)
                            Case AdomdInterop.QueryContext.GridResultsModeEnum.ThisSetField, AdomdInterop.QueryContext.GridResultsModeEnum.WithSetField, AdomdInterop.QueryContext.GridResultsModeEnum.InsertSetField
                                FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_DISPLAYING_SUMS)
                            Case AdomdInterop.QueryContext.GridResultsModeEnum.NoneField
                        End Select
                    End If

                Case CubePlayerBaseSource.PropertyEnum.TableSourceCheckingModeChanged
                    FormMain.MainForm.SetPanelStatus("")
                    FormMain.MainForm.Cursor = Cursors.Default
                    ' When the table's checking mode changes, the main form's checked state is
                    ' synchronised and the busy indicators are cleared.
                    FormMain.MainForm.SetCheckedStateForTable()

                Case CubePlayerBaseSource.PropertyEnum.BeginSorting
                    FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_SORTING_COLUMN)
                    FormMain.MainForm.Cursor = Cursors.WaitCursor

                Case CubePlayerBaseSource.PropertyEnum.EndSorting
                    FormMain.MainForm.SetPanelStatus("")
                    FormMain.MainForm.Cursor = Cursors.Default
                    ' After a sort, an existing chart is re-executed from QueryTableSource in the
                    ' same way as after a table-source run.
                    If Me.IsGraphPanelPresent = True Then
                        If Not QueryGraph2DSource Is Nothing Then
                            FormMain.MainForm.Cursor = Cursors.WaitCursor
                            QueryGraph2DSource.ExecuteQuery(QueryTableSource)
                            FormMain.MainForm.Cursor = Cursors.Default
                        End If
                    End If

                    If Not FormMain.MainForm.IsTabChecking Then
                        FormMain.MainForm.InitialiseMenuState()
                        FormMain.MainForm.InitialiseGeneralToolbar()
                        FormMain.MainForm.InitialiseApplicationToolbar()
                    End If

                Case CubePlayerBaseSource.PropertyEnum.CreateExceptionHi

                    ' Exit Select here has the same effect as Exit Sub elsewhere, because nothing
                    ' follows the Select block.
                    If MyData Is Nothing Then Exit Select
                    If Not TypeOf (MyData) Is String Then Exit Select
                    Dim ExpressionCaption As String = MyData

                    If ExpressionCaption = "" Then Exit Select

                    ' When the table has an exception measure, the editor name suffix is built
                    ' from its maximum value converted with CInt, which rounds half to even. For
                    ' example, a maximum of 2.5 gives "2" and 3.5 gives "4", and the text is then
                    ' passed through GetValidName and prefixed with ".". Without a measure, the
                    ' fixed suffix ".ExHi" is used.
                    If Not DirectCast(CubePlayerResultsTableSource, CubePlayerTableSource).ExceptionMeasure Is Nothing Then
                        CreateExceptionEditor(ExpressionCaption, "." & FormMain.MainForm.GetValidName(CInt(DirectCast(CubePlayerResultsTableSource, CubePlayerTableSource).ExceptionMeasure.MaximumValue).ToString))
                    Else
                        CreateExceptionEditor(ExpressionCaption, ".ExHi")
                    End If

                Case CubePlayerBaseSource.PropertyEnum.CreateExceptionLo

                    If MyData Is Nothing Then Exit Select
                    If Not TypeOf (MyData) Is String Then Exit Select
                    Dim ExpressionCaption As String = MyData
                    If ExpressionCaption = "" Then Exit Select

                    ' This mirrors the high branch but uses the measure's minimum value, and falls
                    ' back to ".ExLo".
                    If Not DirectCast(CubePlayerResultsTableSource, CubePlayerTableSource).ExceptionMeasure Is Nothing Then
                        CreateExceptionEditor(ExpressionCaption, "." & FormMain.MainForm.GetValidName(CInt(DirectCast(CubePlayerResultsTableSource, CubePlayerTableSource).ExceptionMeasure.MinimumValue).ToString))
                    Else
                        CreateExceptionEditor(ExpressionCaption, ".ExLo")
                    End If

                Case CubePlayerBaseSource.PropertyEnum.CreateExceptionMiMa

                    If MyData Is Nothing Then Exit Select
                    If Not TypeOf (MyData) Is String Then Exit Select
                    Dim ExpressionCaption As String = MyData
                    If ExpressionCaption = "" Then Exit Select

                    ' Both bounds are joined minimum first. For example, a minimum of 10 and a
                    ' maximum of 90 give GetValidName("10_90") with a "." prefix. Without a
                    ' measure the suffix is ".ExMi".
                    If Not DirectCast(CubePlayerResultsTableSource, CubePlayerTableSource).ExceptionMeasure Is Nothing Then
                        CreateExceptionEditor(ExpressionCaption, "." & FormMain.MainForm.GetValidName(CInt(DirectCast(CubePlayerResultsTableSource, CubePlayerTableSource).ExceptionMeasure.MinimumValue).ToString & "_" & CInt(DirectCast(CubePlayerResultsTableSource, CubePlayerTableSource).ExceptionMeasure.MaximumValue).ToString))
                    Else
                        CreateExceptionEditor(ExpressionCaption, ".ExMi")
                    End If

                Case CubePlayerBaseSource.PropertyEnum.CreateMeasureQueryEditor

                    If MyData Is Nothing Then Exit Sub
                    If Not TypeOf (MyData) Is String Then Exit Sub
                    Dim MeasureDefinition As String = MyData
                    If MeasureDefinition = "" Then Exit Sub
                    ' The second argument tells CreateQueryEditor which kind of editor to open:
                    ' False for a measure definition here, True for a set caption in the next
                    ' branch.
                    CreateQueryEditor(MeasureDefinition, False)

                Case CubePlayerBaseSource.PropertyEnum.CreateSetQueryEditor

                    If MyData Is Nothing Then Exit Sub
                    If Not TypeOf (MyData) Is String Then Exit Sub
                    Dim MyCaptionText As String = MyData
                    If MyCaptionText = "" Then Exit Sub
                    CreateQueryEditor(MyCaptionText, True)

                Case CubePlayerTableSource.PropertyEnum.RefreshQueryDimensionListProperty

                    ' The dimension list is refreshed only when this form's Tag holds exactly a
                    ' QueryDesigner and a designer is stored in mvarQueryDesigner.
                    If Tag Is Nothing Then Exit Sub
                    If Not Tag.GetType Is GetType(QueryDesigner) Then Exit Sub
                    If mvarQueryDesigner Is Nothing Then Exit Sub
                    OnQueryDesignerDataSource(RowDataSource, GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerDataSource.PropertyEnum.RefreshQueryDimensionListProperty, Nothing)

                Case CubePlayerBaseSource.PropertyEnum.Designer, CubePlayerBaseSource.PropertyEnum.Designer_Exceptions

                    ' A query the results table builds itself (How Many, a pasted member, an
                    ' added dimension) is handed back here and runs as this designer's query.
                    If Not TypeOf MyData Is String OrElse mvarQueryDesigner Is Nothing Then Exit Sub
                    CubePlayerResultsTableSource.ExecuteQuery(mvarQueryDesigner, CStr(MyData))

                Case CubePlayerBaseSource.PropertyEnum.CreateExceptionDashboard

                    If MyData Is Nothing Then Exit Sub
                    ' The payload must be exactly a StringCollection with at least one entry. The
                    ' dashboard is then created for this designer with the ".ExAll" suffix and the
                    ' table's exception measure, which may be Nothing.
                    If Not MyData.GetType() Is GetType(GarroTix.Strings.StringCollection) Then Exit Sub
                    Dim MySet As Strings.StringCollection = DirectCast(MyData, Strings.StringCollection)
                    If MySet.Count = 0 Then Exit Sub

                    If Me.Tag Is Nothing Then Exit Sub
                    If Not Me.Tag.GetType Is GetType(QueryDesigner) Then Exit Sub
                    If mvarQueryDesigner Is Nothing Then Exit Sub

                    FormMain.MainForm.CreateExceptionDashboard(mvarQueryDesigner, MySet, ".ExAll", DirectCast(CubePlayerResultsTableSource, CubePlayerTableSource).ExceptionMeasure)

                Case CubePlayerBaseSource.PropertyEnum.AfterBeginQueryGraph2DSource
                    FormMain.MainForm.SetPanelStatus("")
                    FormMain.MainForm.Cursor = Cursors.Default

                    ' When the graph source starts, both chart groups are emptied, and clear
                    ' failures are ignored as in the results-table branch.
                    If Me.IsGraphPanelPresent = True Then
                        If Not QueryGraph2DSource Is Nothing Then
                            Try
                                DirectCast(QueryGraph2DSource, CubePlayerGraph2DSource).Chart2DControl.ChartGroups(0).ChartData.SeriesList.Clear()
                                DirectCast(QueryGraph2DSource, CubePlayerGraph2DSource).Chart2DControl.ChartGroups(1).ChartData.SeriesList.Clear()
                            Catch ex As Exception
                            End Try
                        End If
                    End If

                    Try
                        If Not MyData Is Nothing Then
                            ' Unlike the results-table branch, this message uses the error's
                            ' Source as its caption and always shows the Error icon. Any exception
                            ' raised while showing it is swallowed.
                            If MyData.GetType.BaseType Is GetType(ErrorInfo.VirtualErrorInfoBase) Then
                                MessageBox.Show(Me, DirectCast(MyData, ErrorInfo.VirtualErrorInfoBase).Description, DirectCast(MyData, ErrorInfo.VirtualErrorInfoBase).Source, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                Case CubePlayerBaseSource.PropertyEnum.OnAction
                    Try
                        If MyData Is Nothing Then Exit Sub
                        ' Only an exact Action payload is handled, and any exception in this
                        ' branch is caught and ignored.
                        If Not MyData.GetType Is GetType(Action) Then Exit Sub
                        Dim MyAction As Action = DirectCast(MyData, Action)
                        If MyAction Is Nothing Then Exit Sub

                        Dim MyQueryDesigner As QueryDesigner
                        MyQueryDesigner = Nothing

                        ' The designer comes from the Tag of the sender's parent form. Without a
                        ' parent form it stays Nothing and the designer-less overload is called
                        ' below.
                        If Not DirectCast(MySender, CubePlayerTableSource).ParentForm Is Nothing Then
                            Dim MyForm As FormQueryDesignerSource
                            MyForm = DirectCast(DirectCast(MySender, CubePlayerTableSource).ParentForm, FormQueryDesignerSource)
                            MyQueryDesigner = DirectCast(MyForm.Tag, QueryDesigner)
                        End If

                        ' Reporting and Standard actions are accepted but do nothing. Only
                        ' DrillThrough actions are run.
                        Select Case MyAction.Type
                            Case ActionTypeEnum.Reporting

                            Case ActionTypeEnum.Standard

                            Case ActionTypeEnum.DrillThrough

                                If Not DirectCast(MySender, CubePlayerTableSource).ParentForm Is Nothing Then
                                    FormMain.MainForm.RunActionAsDrillThrough(MyAction, MyQueryDesigner, False)
                                Else
                                    FormMain.MainForm.RunActionAsDrillThrough(MyAction)
                                End If
                        End Select

                    Catch ex As Exception

                    End Try

                ' The table's Change Axes on the designer's result: the designer swaps its rows and
                ' columns, as its own Swap Axes does, and runs the query again.
                Case CubePlayerBaseSource.PropertyEnum.ChangeAxe
                    OnQueryDesignerDataSource(RowDataSource, QueryDesignerDataSource.PropertyEnum.SwapAxes)

                Case CubePlayerBaseSource.PropertyEnum.OnGetCellValue
                    ' The raw payload goes to the status bar's cell display with empty strings for
                    ' the other two values.
                    FormMain.MainForm.StatusbarSetCellValues(MyData, "", "")

                ' This follows the OnAction branch, but with a parent form it calls
                ' RunDrillThrough instead of RunActionAsDrillThrough. Without a parent form both
                ' branches use the same designer-less call.
                Case CubePlayerBaseSource.PropertyEnum.OnDrillThrough
                    Try
                        If MyData Is Nothing Then Exit Sub
                        If Not MyData.GetType Is GetType(Action) Then Exit Sub
                        Dim MyAction As Action = DirectCast(MyData, Action)
                        If MyAction Is Nothing Then Exit Sub

                        Dim MyQueryDesigner As QueryDesigner
                        MyQueryDesigner = Nothing

                        If Not DirectCast(MySender, CubePlayerTableSource).ParentForm Is Nothing Then
                            Dim MyForm As FormQueryDesignerSource
                            MyForm = DirectCast(DirectCast(MySender, CubePlayerTableSource).ParentForm, FormQueryDesignerSource)
                            MyQueryDesigner = DirectCast(MyForm.Tag, QueryDesigner)
                        End If

                        Select Case MyAction.Type
                            Case ActionTypeEnum.Reporting

                            Case ActionTypeEnum.Standard

                            Case ActionTypeEnum.DrillThrough
                                If Not DirectCast(MySender, CubePlayerTableSource).ParentForm Is Nothing Then
                                    FormMain.MainForm.RunDrillThrough(MyAction, MyQueryDesigner, False)
                                Else
                                    FormMain.MainForm.RunActionAsDrillThrough(MyAction)
                                End If
                        End Select
                    Catch ex As Exception
                    End Try
            End Select

        End Sub


    End Class

End Namespace
