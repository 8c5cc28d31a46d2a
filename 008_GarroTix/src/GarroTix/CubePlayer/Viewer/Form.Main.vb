' Routes main-window menu and toolbar commands to whichever query document is active in the
' docking manager. Each handler first checks that an active document exists and has a Tag. It then
' branches on the document form's full type name to get that form's graph, table grid or query
' result, and passes the command to that object. The graph handlers wrap their work between
' SetGraph2DSettings(False) and SetGraph2DSettings(True). The subtotals handler opens a new docked
' tab and runs the calculation there, while the TGS handlers read and flip option flags found only
' on the query designer form and keep the menu buttons in step with them.
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Common.Tooltips.TooltipManager
Imports GarroTix.Common
Imports System.Data.SqlClient
Imports System.DirectoryServices
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.WinForms.MSOlap80.Constants
Imports GarroTix.Common.Alpha
Imports GarroTix.Connectors.MSOlap80.Tools.MicrosoftOfficeCompatibility
Imports GarroTix.Connectors.MSOlap80.Tools.SourceEditor
Imports GarroTix.Connectors.MSOlap80.Tools.ImportExport
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.WinForms.MSOlap80
Imports GarroTix.CubePlayer.Viewer
Imports GarroTix.Connectors.MSOlap80.Tools.AdomdFunctions
Imports GarroTix.Orion.Applications
Imports GarroTix.Orion.Core

Namespace GarroTix.CubePlayer.Viewer

    Partial Public Class FormMain
        Inherits MainFormBase
        Implements ILocalization, IApplication, IParticle

#Region "Radar"
        ''' <summary>
        ''' Applies the radar chart type to the active document's 2D graph. The graph is only used
        ''' when it exists and has a selected measure; otherwise the command does nothing beyond
        ''' toggling the graph settings off and on again.
        ''' </summary>
        Private Sub OnMenuGraphTypeRadar(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolButtonGraphRadar.Click
            ' Both guards return before SetGraph2DSettings(False), so leaving early here never
            ' leaves the graph settings switched off.
            If DockingManager.ActiveDocument Is Nothing Then Exit Sub
            If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub

            ' Every path after this point, including the Exit Sub in the static report branches,
            ' reaches SetGraph2DSettings(True) again, so any new branch must keep that pairing.
            SetGraph2DSettings(False)
            Dim m_graph As CubePlayerResultsGraph2DSource = Nothing
            ' Matching is done on the exact full type name as a string, so renaming or moving one
            ' of these form classes makes it fall through unmatched. An unmatched form leaves
            ' m_graph as Nothing, and only the settings toggle runs.
            Select Case DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
                Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                    If Not DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource Is Nothing Then
                        ' The graph is cast to CubePlayerGraph2DSource to read SelectedMeasure; a
                        ' graph with no measure selected stays unassigned and is not redrawn.
                        If Not CType(DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).SelectedMeasure Is Nothing Then
                            m_graph = DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource
                        End If
                    End If
                Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                    If Not DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource Is Nothing Then
                        If Not CType(DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).SelectedMeasure Is Nothing Then
                            m_graph = DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource
                        End If
                    End If
                Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                    If Not DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource Is Nothing Then
                        If Not CType(DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).SelectedMeasure Is Nothing Then
                            m_graph = DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource
                        End If
                    End If
                ' Static report forms hold a CubePlayerStaticReportGraph2DSource rather than a
                ' CubePlayerResultsGraph2DSource, so they cannot share m_graph. Each one therefore
                ' handles its own graph and leaves with Exit Sub before the shared call below.
                Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
                    Dim m_staticgraph As CubePlayerStaticReportGraph2DSource = Nothing
                    If Not DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource Is Nothing Then
                        If Not DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing Then
                            m_staticgraph = DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource
                        End If
                    End If
                    If Not m_staticgraph Is Nothing Then
                        ' The radar command is carried out by the graph's
                        ' OnMenuGraphTypeStackedRadar handler, called with no sender and empty
                        ' event arguments.
                        m_staticgraph.OnMenuGraphTypeStackedRadar(Nothing, EventArgs.Empty)
                    End If
                    SetGraph2DSettings(True)
                    Exit Sub
                Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
                    Dim m_staticgraph As CubePlayerStaticReportGraph2DSource = Nothing
                    If Not DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource Is Nothing Then
                        If Not DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing Then
                            m_staticgraph = DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource
                        End If
                    End If
                    If Not m_staticgraph Is Nothing Then
                        m_staticgraph.OnMenuGraphTypeStackedRadar(Nothing, EventArgs.Empty)
                    End If
                    SetGraph2DSettings(True)
                    Exit Sub
            End Select
            ' Reached only for the dashboard, designer and results forms, or for an unmatched form
            ' type, in which case m_graph is Nothing.
            If Not m_graph Is Nothing Then
                m_graph.OnMenuGraphTypeStackedRadar(Nothing, EventArgs.Empty)
            End If
            SetGraph2DSettings(True)
        End Sub

        ''' <summary>
        ''' Applies the area chart type to the active document's 2D graph. It uses the same guards,
        ''' type dispatch, measure check and settings bracketing as the radar handler, differing
        ''' only in the graph method called.
        ''' </summary>
        Private Sub OnMenuGraphTypeArea(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolButtonGraphArea.Click
            If DockingManager.ActiveDocument Is Nothing Then Exit Sub
            If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub

            SetGraph2DSettings(False)
            Dim m_graph As CubePlayerResultsGraph2DSource = Nothing
            Select Case DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
                Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                    If Not DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource Is Nothing Then
                        If Not CType(DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).SelectedMeasure Is Nothing Then
                            m_graph = DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource
                        End If
                    End If
                Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                    If Not DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource Is Nothing Then
                        If Not CType(DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).SelectedMeasure Is Nothing Then
                            m_graph = DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource
                        End If
                    End If
                Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                    If Not DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource Is Nothing Then
                        If Not CType(DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).SelectedMeasure Is Nothing Then
                            m_graph = DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource
                        End If
                    End If
                ' Same static-report pattern as for radar: the branch calls the static graph
                ' directly, restores the settings itself and exits so the shared m_graph call is
                ' skipped.
                Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
                    Dim m_staticgraph As CubePlayerStaticReportGraph2DSource = Nothing
                    If Not DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource Is Nothing Then
                        If Not DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing Then
                            m_staticgraph = DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource
                        End If
                    End If
                    If Not m_staticgraph Is Nothing Then
                        m_staticgraph.OnMenuGraphTypeArea(Nothing, EventArgs.Empty)
                    End If
                    SetGraph2DSettings(True)
                    Exit Sub
                Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
                    Dim m_staticgraph As CubePlayerStaticReportGraph2DSource = Nothing
                    If Not DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource Is Nothing Then
                        If Not DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing Then
                            m_staticgraph = DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource
                        End If
                    End If
                    If Not m_staticgraph Is Nothing Then
                        m_staticgraph.OnMenuGraphTypeArea(Nothing, EventArgs.Empty)
                    End If
                    SetGraph2DSettings(True)
                    Exit Sub
            End Select
            If Not m_graph Is Nothing Then
                m_graph.OnMenuGraphTypeArea(Nothing, EventArgs.Empty)
            End If
            SetGraph2DSettings(True)
        End Sub
#End Region

#Region "Subtotals"
        ''' <summary>
        ''' Opens a new docked "Subtotals" tab for the active document's table and runs the subtotal
        ''' calculation into it. This only happens when the document shows a table whose measures
        ''' sit on the columns axis. In any other case no table is captured, and the method returns
        ''' at the m_table check without opening a tab.
        ''' </summary>
        Private Sub OnMenuTableSubtotals(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuTableSubtotals.Click
            Dim m_table As C1.Win.C1FlexGrid.C1FlexGrid = Nothing
            Dim m_QueryTableResult As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult = Nothing
            Dim m_QueryStaticResult As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryStaticResult = Nothing

            If DockingManager.ActiveDocument Is Nothing Then Exit Sub
            If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub

            ' The object source becomes the Tag of the new subtotals tab and supplies its title.
            ' The dashboard and multi-source static forms take it from the current panel, and the
            ' other forms take it from their own Tag.
            Dim m_objectsource As Object = Nothing
            Select Case DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
                Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                    ' A table with measures on the rows axis is skipped, leaving m_table as
                    ' Nothing, so no tab is opened for it.
                    If DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).IsTableDisplayEnabled Then
                        If DirectCast(DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.MeasuresAxisPosition = MeasuresAxisPositionEnum.ColumnsAxis Then
                            m_table = DirectCast(DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsTableSource, CubePlayerTableSource).GridQueryControl
                            m_QueryTableResult = DirectCast(DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult
                            m_objectsource = CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CurrentPanelSource.QueryDashBoardPanel
                        End If
                    End If
                Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                    If DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).IsTableDisplayEnabled Then
                        If DirectCast(DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.MeasuresAxisPosition = MeasuresAxisPositionEnum.ColumnsAxis Then
                            m_table = DirectCast(DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsTableSource, CubePlayerTableSource).GridQueryControl
                            m_QueryTableResult = DirectCast(DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult
                            m_objectsource = CType(DockingManager.ActiveDocument, FormQueryDesignerSource).Tag
                        End If
                    End If
                ' The print form has an empty branch, so nothing is captured and the method
                ' returns at the m_table check.
                Case "GarroTix.CubePlayer.Viewer.FormQueryPrintSource"
                Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                    If DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).IsTableDisplayEnabled Then
                        If DirectCast(DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.MeasuresAxisPosition = MeasuresAxisPositionEnum.ColumnsAxis Then
                            m_table = DirectCast(DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsTableSource, CubePlayerTableSource).GridQueryControl
                            m_QueryTableResult = DirectCast(DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult
                            m_objectsource = CType(DockingManager.ActiveDocument, FormQueryResultsSource).Tag
                        End If
                    End If
                Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
                    If DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).IsTableDisplayEnabled Then
                        ' Static report forms expose QueryStaticResult, with a MeasureAxisPosition
                        ' property, instead of QueryTableResult. As a result, exactly one of the
                        ' two result variables is set when a table is found.
                        If DirectCast(DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.MeasureAxisPosition = MeasuresAxisPositionEnum.ColumnsAxis Then
                            m_table = CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsTableSource.GridQueryControl
                            m_QueryStaticResult = DirectCast(DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult
                            m_objectsource = CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).Tag
                        End If
                    End If
                    ' InitializeMiniGraphMenu runs for static report forms whether or not a table
                    ' was captured. Any exception it throws is swallowed so the subtotals command
                    ' can go on.
                    Try
                        InitializeMiniGraphMenu()
                    Catch ex As Exception
                    End Try
                Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
                    If DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).IsTableDisplayEnabled Then
                        If DirectCast(DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.MeasureAxisPosition = MeasuresAxisPositionEnum.ColumnsAxis Then
                            m_table = CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource.GridQueryControl
                            m_QueryStaticResult = DirectCast(DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult
                            m_objectsource = CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CurrentPanelSource.QueryStaticReportPanel
                        End If
                    End If
                    Try
                        InitializeMiniGraphMenu()
                    Catch ex As Exception
                    End Try
            End Select

            If m_table Is Nothing Then Exit Sub
            ' Each branch sets m_table together with one result object, so past this check exactly
            ' one of m_QueryTableResult and m_QueryStaticResult is set.
            If m_QueryTableResult Is Nothing AndAlso m_QueryStaticResult Is Nothing Then Exit Sub

            ' Default title used when the object source is missing or is not a subclass of
            ' BaseObject.
            Dim m_TabName As String = "Subtotals"
            Dim m_subtotals1 As FormQueryTableSubtotals1 = New FormQueryTableSubtotals1
            MainForm.IsTabChecking = True
            ' IsSubclassOf is true only for derived types, so an object whose exact type is
            ' BaseObject keeps the default "Subtotals" name.
            If Not m_objectsource Is Nothing AndAlso m_objectsource.GetType.IsSubclassOf(GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject)) Then
                m_TabName = DirectCast(m_objectsource, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemName
                m_subtotals1.SourceName = m_TabName
            End If
            ' Tab titles longer than 35 characters are cut to 35 and followed by "...". For
            ' example, an ItemName of 40 characters gives "ST_" plus 40 = 43 characters, which is
            ' shown as its first 35 characters and then "...".
            m_TabName = "ST_" & m_TabName
            If m_TabName.Length > 35 Then
                DirectCast(m_subtotals1, Form).Text = m_TabName.Substring(0, System.Math.Min(35, m_TabName.Length)) & "..."
            Else
                DirectCast(m_subtotals1, Form).Text = m_TabName
            End If
            ' The tab text copies the possibly shortened form text, so the full name is kept only
            ' in SourceName.
            DirectCast(m_subtotals1, DockingManager.DockContent).TabText = DirectCast(m_subtotals1, Form).Text
            DirectCast(m_subtotals1, DockingManager.DockContent).DockAreas = GarroTix.DockingManager.DockAreas.Document
            DirectCast(m_subtotals1, ScrollableControl).DockPadding.All = 0
            DirectCast(m_subtotals1, DockingManager.DockContent).CloseButton = True
            ' With HideOnClose set to False, closing the subtotals tab closes it rather than
            ' keeping it hidden for reuse.
            DirectCast(m_subtotals1, DockingManager.DockContent).HideOnClose = False
            DirectCast(m_subtotals1, DockingManager.DockContent).DockPanel = MainForm.DockingManager
            ' Handlers in this file leave early when the active document's Tag is Nothing, so this
            ' value decides whether those commands act on the new tab.
            DirectCast(m_subtotals1, Form).Tag = m_objectsource
            ' The tab is shown before the subtotals are computed, inside the span where
            ' MainForm.IsTabChecking is True; that flag is cleared just after the other docking
            ' contents are hidden.
            DirectCast(m_subtotals1, DockingManager.DockContent).Show()
            HideAllDockingContents()
            IsTabChecking = False
            Me.Refresh()
            ' Processing pending window messages here lets the new tab and the main window repaint
            ' before the calculation below blocks the UI thread.
            Application.DoEvents()

            Me.Cursor = Windows.Forms.Cursors.WaitCursor
            SetPanelStatus(My.Resources.CubePlayerLocalization.Z00061_SUBTOTALS & " ...")
            ' The server, database and cube panels are blanked while the calculation runs and
            ' refilled afterwards from the names the subtotals form reports.
            SBPanelProgress.Text = ""
            SBPanelServer.Text = ""
            SBPanelDatabase.Text = ""
            SBPanelCube.Text = ""
            ' Only one of these two calls runs, chosen by which result type was captured. For
            ' example, a static report form leaves m_QueryTableResult as Nothing, so the
            ' QueryStaticResult overload is used.
            If m_QueryTableResult Is Nothing Then
                m_subtotals1.ExecuteSubtotals(m_table, m_QueryStaticResult)
            End If
            If m_QueryStaticResult Is Nothing Then
                m_subtotals1.ExecuteSubtotals(m_table, m_QueryTableResult)
            End If
            SetPanelStatus("")
            SBPanelProgress.Text = ""
            SBPanelServer.Text = m_subtotals1.ServerName
            SBPanelDatabase.Text = m_subtotals1.DatabaseName
            SBPanelCube.Text = m_subtotals1.CubeName
            MainForm.Cursor = Windows.Forms.Cursors.Default

            ' Menus are recomputed once the new tab is in place, so their state follows the
            ' document that is now active.
            InitialiseMenuState()
        End Sub
#End Region

#Region "TGS"
        ''' <summary>
        ''' Resets every TGS menu item to disabled and unpressed, then enables the items and copies
        ''' the option flags only when the active document's exact type is FormQueryDesignerSource.
        ''' Because of that order, the menus always start from a known state even when no designer
        ''' is active.
        ''' </summary>
        Friend Sub IsTGSEnabled()
            ' The edit-in-editor item follows IsEditInEditorEnabled, except that the trial product
            ' edition always turns it off.
            MenuEditInEditor.Enabled = IsEditInEditorEnabled()
            If MainForm.ProductEdition = Common.Licensing.License.ProductLevelEnum.Trial Then MenuEditInEditor.Enabled = False
            MenuTGS.Enabled = False
            MenuTGSDiscardEmptyColumns.Enabled = False
            MenuTGSDiscardEmptyRows.Enabled = False
            MenuTGSDistinctMembers.Enabled = False
            MenuTGSMeasureInColumn.Enabled = False
            MenuTGSMeasureInRow.Enabled = False
            MenuTGSAutoExecution.Enabled = False
            MenuTGSNonEmptyCrossJoin.Enabled = False
            MenuTGSClear.Enabled = False
            MenuTGSClearAll.Enabled = False
            menuTGSClearColumns.Enabled = False
            menuTGSClearFilter.Enabled = False
            menuTGSClearMeasures.Enabled = False
            menuTGSClearMemberProperties.Enabled = False
            menuTGSClearRows.Enabled = False


            ' The TGS toggles are cleared so a document without designer options never shows the
            ' pressed state of the previous one. The ribbon toggles set further down are not reset
            ' here and keep their last values until a designer form is active again.
            MenuTGSNonEmptyCrossJoin.Pressed = False
            MenuTGSDiscardEmptyColumns.Pressed = False
            MenuTGSDiscardEmptyRows.Pressed = False
            MenuTGSDistinctMembers.Pressed = False
            MenuTGSMeasureInColumn.Pressed = False
            MenuTGSMeasureInRow.Pressed = False
            MenuTGSAutoExecution.Pressed = False

            If DockingManager.ActiveDocument Is Nothing Then Exit Sub
            If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub
            ' The check uses GetType Is, which matches only the exact type, so a subclass of
            ' FormQueryDesignerSource would leave the TGS menus disabled.
            If Not DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource) Then Exit Sub

            MenuTGS.Enabled = True
            MenuTGSNonEmptyCrossJoin.Enabled = True
            MenuTGSDiscardEmptyColumns.Enabled = True
            MenuTGSDiscardEmptyColumns.Enabled = True
            MenuTGSDiscardEmptyRows.Enabled = True
            MenuTGSDistinctMembers.Enabled = True
            MenuTGSMeasureInColumn.Enabled = True
            MenuTGSMeasureInRow.Enabled = True
            MenuTGSAutoExecution.Enabled = True
            ' The general Clear item is enabled here, while each specific clear item below is
            ' enabled per category by IsClearDataEnabled.
            MenuTGSClear.Enabled = True

            Dim FormQueryDesignerSource As FormQueryDesignerSource = DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource)
            If FormQueryDesignerSource Is Nothing Then Exit Sub
            ' A designer that is being disposed keeps the enabled menus but leaves all toggles
            ' unpressed, so no state is read from a closing form.
            If FormQueryDesignerSource.IsDisposing Then Exit Sub

            MenuTGSDiscardEmptyColumns.Pressed = FormQueryDesignerSource.IsDiscardEmptyColumn
            MenuTGSDiscardEmptyRows.Pressed = FormQueryDesignerSource.IsDiscardEmptyRows
            MenuTGSDistinctMembers.Pressed = FormQueryDesignerSource.IsDistinctMembers
            MenuTGSMeasureInColumn.Pressed = FormQueryDesignerSource.IsMeasureInColumn
            MenuTGSMeasureInRow.Pressed = FormQueryDesignerSource.IsMeasureInRow
            MenuTGSAutoExecution.Pressed = FormQueryDesignerSource.IsAutoExecution
            MenuTGSNonEmptyCrossJoin.Pressed = FormQueryDesignerSource.IsNonEmptyCrossJoin
            rbtAllMembers.Pressed = FormQueryDesignerSource.IsAllMembers
            rbtShortNames.Pressed = FormQueryDesignerSource.IsShortNames
            ' The two File auto-run buttons are kept mutually exclusive and follow the TGS
            ' auto-execution state; any exception raised while setting them is swallowed.
            Try
                MenuFileAutoRun.Pressed = MenuTGSAutoExecution.Pressed
                MenuFileAutoRunPause.Pressed = Not MenuFileAutoRun.Pressed
            Catch ex As Exception
            End Try
            rbtCELL_PROPERTIES.Pressed = FormQueryDesignerSource.IsUseCell_Properties
            ' Each clear item is enabled only when the designer reports data in the matching
            ' category. For example, a query with rows but no filters enables Clear Rows and
            ' leaves Clear Filter disabled.
            MenuTGSClearAll.Enabled = FormQueryDesignerSource.IsClearDataEnabled(QueryDesignerDimensionSource.PropertyEnum.OlapClearAll)
            menuTGSClearColumns.Enabled = FormQueryDesignerSource.IsClearDataEnabled(QueryDesignerDimensionSource.PropertyEnum.OlapClearColumns)
            menuTGSClearFilter.Enabled = FormQueryDesignerSource.IsClearDataEnabled(QueryDesignerDimensionSource.PropertyEnum.OlapClearFilters)
            menuTGSClearMeasures.Enabled = FormQueryDesignerSource.IsClearDataEnabled(QueryDesignerDimensionSource.PropertyEnum.OlapClearMeasures)
            menuTGSClearMemberProperties.Enabled = FormQueryDesignerSource.IsClearDataEnabled(QueryDesignerDimensionSource.PropertyEnum.OlapClearMemberProperties)
            menuTGSClearRows.Enabled = FormQueryDesignerSource.IsClearDataEnabled(QueryDesignerDimensionSource.PropertyEnum.OlapClearRows)
        End Sub

        ''' <summary>
        ''' Flips the active designer's auto-execution flag and updates the File auto-run pair to
        ''' match. The TGS button's own pressed state is refreshed in this file only when
        ''' IsTGSEnabled reads the flag back.
        ''' </summary>
        Private Sub OnMenuTGSAutoExecution(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuTGSAutoExecution.Click
            If DockingManager.ActiveDocument Is Nothing Then Exit Sub
            If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub
            ' Like IsTGSEnabled, this acts only when the active form's exact type is
            ' FormQueryDesignerSource; any other document leaves the flag unchanged.
            If Not DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource) Then Exit Sub

            Dim FormQueryDesignerSource As FormQueryDesignerSource = DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource)
            If FormQueryDesignerSource Is Nothing Then Exit Sub

            FormQueryDesignerSource.IsAutoExecution = Not FormQueryDesignerSource.IsAutoExecution
            MenuFileAutoRun.Pressed = FormQueryDesignerSource.IsAutoExecution
            MenuFileAutoRunPause.Pressed = Not FormQueryDesignerSource.IsAutoExecution
        End Sub

        ''' <summary>
        ''' Public handler that flips the active designer's discard-empty-columns flag. No menu
        ''' state is updated here, so the pressed state of the button is refreshed only when
        ''' IsTGSEnabled next reads the flag from the designer.
        ''' </summary>
        Public Sub OnMenuTGSDiscardEmptyColumns(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuTGSDiscardEmptyColumns.Click
            If DockingManager.ActiveDocument Is Nothing Then Exit Sub
            If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub
            ' The same three guards as the other TGS handlers: an active document, a non-null Tag
            ' and the exact designer type.
            If Not DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource) Then Exit Sub
            Dim FormQueryDesignerSource As FormQueryDesignerSource = DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource)
            If FormQueryDesignerSource Is Nothing Then Exit Sub

            FormQueryDesignerSource.IsDiscardEmptyColumn = Not FormQueryDesignerSource.IsDiscardEmptyColumn
        End Sub

#End Region


    End Class
End Namespace
