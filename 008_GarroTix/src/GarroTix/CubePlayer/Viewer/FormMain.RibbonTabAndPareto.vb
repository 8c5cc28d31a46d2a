' Code in this part of the main viewer window responds to ribbon, menu and Pareto-button actions
' against whichever document is active in the docking manager.
' SetTableExtendedTableProperties_Apply decides how to apply the extended table layout to the
' active results table, either setting the mode directly or replaying it through the per-mode menu
' handler. CPRibbon_SelectedTabChanged copies the ID of the selected ribbon tab onto the active
' document. RibbonToggleButtonPareto_Click works out the document kind from its full type name and
' refreshes the form's graph flags through GraphSetTypes. It then either refuses a Pareto for
' paired measures or runs ParetoClicked, and afterwards resets the 2D graph, all while graph
' settings are switched off. The configuration menu handlers open the configuration form or import
' an XML configuration, closing open documents first when the user agrees.
Imports GarroTix.Utility
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Orion
Imports GarroTix.WinForms
Imports GarroTix.Common.Tooltips
Imports Tooltip = GarroTix.Common.Tooltips.Tooltip
Imports GarroTix.DockingManager
Imports GarroTix.Connectors.MSOlap80.Constants

Namespace GarroTix.CubePlayer.Viewer

Partial Public Class FormMain
    Inherits MainFormBase
    Implements ILocalization, GarroTix.Orion.Applications.IApplication, GarroTix.Orion.Core.IParticle

    ''' <summary>
    ''' Written by GraphSetTypes from the table style's "DoWeHavePareto" entry, so it keeps the
    ''' value from the last Pareto click until the next one.
    ''' </summary>
    Private DoWeHavePareto As Boolean
    ''' <summary>
    ''' Written by GraphSetTypes from the table style's "DoWeHaveStDev" entry, in the same way as
    ''' DoWeHavePareto.
    ''' </summary>
    Private DoWeHaveStDev As Boolean


#Region " DockingManager "

#End Region

#Region " DockingManager - Start Page "
#End Region

#Region "Set Table Components Misc Properties"
    ''' <summary>
    ''' Applies the extended table layout to ActiveCubePlayerResultsTableSource. When the current or
    ''' previous view was normal-plus-subtotal, the result mode goes through
    ''' SetTableExtendedTableProperties_ActivateResultMode. Otherwise it is set directly and the
    ''' column widths are fixed afterwards.
    ''' </summary>
    Public Sub SetTableExtendedTableProperties_Apply()
        With ActiveCubePlayerResultsTableSource
            Dim DisplayMode As QueryContext.DisplayModeEnum = .DisplayMode
            Dim ResultMode As QueryContext.GridResultsModeEnum = .ResultsMode
            ' Locking applies when either dimension exceeds 200 or the display is the MD grid. For
            ' example, 150 rows by 250 columns enables it, 200 by 200 in another display mode does
            ' not, and any size in GridMDResults mode does.
            Dim EnableLocking As Boolean = (.QueryTableResult.RowCount > 200 OrElse .QueryTableResult.ColumnCount > 200 OrElse DisplayMode = QueryContext.DisplayModeEnum.GridMDResults)
            ' Both outer branches follow the same steps. The only difference is that the locking
            ' path passes Nothing for both KPI image lists, while the other path supplies
            ' ImageList16KPI and ImageList32KPI.
            If (EnableLocking = True) Then
                ' A subtotal view, current or previous, is not set directly. Instead the mode is
                ' replayed through the same handler a menu click uses, so no column-width step
                ' follows here.
                If .QueryTableResult.IsNormalPlusSubTotalView = True Or .QueryTableResult.IsNormalPlusSubTotalView_PreviousView = True Then
                    SetTableExtendedTableProperties_ActivateResultMode(ResultMode)
                Else
                    .QueryTableResult.SetTableResultsMode_TableExtended(.GridQueryControl, ResultMode, Nothing, Nothing)
                    ' Runs after the mode switch, on the same table source the With block refers
                    ' to.
                    ActiveCubePlayerResultsTableSource.SetTableExtendedTableProperties_SetFixColumnWidth()
                End If
            Else
                If (.QueryTableResult.IsNormalPlusSubTotalView = True Or .QueryTableResult.IsNormalPlusSubTotalView_PreviousView = True) Then
                    SetTableExtendedTableProperties_ActivateResultMode(ResultMode)
                Else
                    .QueryTableResult.SetTableResultsMode_TableExtended(.GridQueryControl, ResultMode, ImageList16KPI, ImageList32KPI)
                    ActiveCubePlayerResultsTableSource.SetTableExtendedTableProperties_SetFixColumnWidth()
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Maps each result mode to its menu handler on the active table source, passing this form as
    ''' sender and Nothing as event args. A mode not listed in the Select matches nothing and does
    ''' nothing.
    ''' </summary>
    Private Sub SetTableExtendedTableProperties_ActivateResultMode(ByVal StariResultMod As QueryContext.GridResultsModeEnum)
        With ActiveCubePlayerResultsTableSource
            Try
                Select Case StariResultMod
                    Case QueryContext.GridResultsModeEnum.Average : .OnMenuTableResultsDisplayAverage(Me, Nothing)
                    Case QueryContext.GridResultsModeEnum.Difference : .OnMenuTableResultsDisplayDifference(Me, Nothing)
                    Case QueryContext.GridResultsModeEnum.DispersionInSet : .OnMenuTableResultsDisplayDissipationInSet(Me, Nothing)
                    Case QueryContext.GridResultsModeEnum.MaxMin : .OnMenuTableResultsDisplayMaxMin(Me, Nothing)
                    Case QueryContext.GridResultsModeEnum.QueryResults : .OnMenuTableResultsDisplayQueryResults(Me, Nothing)
                    Case QueryContext.GridResultsModeEnum.PercentSeries : .OnMenuTableResultsDisplayPercentSeries(Me, Nothing)
                    Case QueryContext.GridResultsModeEnum.PercentSet : .OnMenuTableResultsDisplayPercentSet(Me, Nothing)
                    Case QueryContext.GridResultsModeEnum.Rank : .OnMenuTableResultsDisplayRank(Me, Nothing)
                    Case QueryContext.GridResultsModeEnum.NormalSubTotal : .OnMenuTableResultsDisplayNormalSubTotal(Me, Nothing)
                    Case QueryContext.GridResultsModeEnum.Sums_Both : .OnMenuTableResultsDisplaySumsBoth(Me, Nothing)
                    Case QueryContext.GridResultsModeEnum.Sums_Bottom : .OnMenuTableResultsDisplaySumsBottom(Me, Nothing)
                    Case QueryContext.GridResultsModeEnum.Sums_Right : .OnMenuTableResultsDisplaySumsRight(Me, Nothing)
                End Select
            Catch ex As Exception
                ' Any exception from a handler is reduced to this fixed message. The exception
                ' text is not shown and nothing is rethrown.
                MessageBox.Show("SetTableExtendedProperties_ActivateResultMode FormMain", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End With
    End Sub
#End Region

#Region " PAINT "
    ''' <summary>
    ''' Asks the active query designer's row data source to repaint its elements. It returns at once
    ''' while this form is hidden, or when the active document's form Tag is not a QueryDesigner.
    ''' </summary>
    Private Sub PAINTROWS()
        If Me.Visible = False Then Exit Sub
        Try
            ' With no active document, or a Nothing Tag, this line throws, and the outer Catch
            ' passes the exception to GarroTix.Orion.Utility.E.
            If DockingManager.ActiveDocument.DockHandler.Form.Tag.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner) Then Exit Sub
            ' Relies on a QueryDesigner Tag meaning the active document is a
            ' FormQueryDesignerSource. A failed cast ends up in the outer Catch, not the inner
            ' one.
            With CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource)
                Try
                    .RowDataSource.HotFix_PaintElements()
                Catch ex As Exception
                    ' Only paint failures come here. Failures in the type checks and the cast are
                    ' handled by the outer Catch.
                    MessageBox.Show("ActiveDocumentChange - Paint Failed", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End With
        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        End Try
    End Sub
#End Region

#Region " --> Docking Manager Events "

    Private Sub DockingManager_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DockingManager.VisibleChanged
        With DirectCast(sender, DockPanel)

        End With
    End Sub

#End Region

    Private Sub FormMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

#Region " MenuConfigCreate "
    ''' <summary>
    ''' Saves the ribbon quick access toolbar items before the configuration form opens. The form is
    ''' shown modeless and owned by this window.
    ''' </summary>
    Private Sub MenuConfigCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuConfigCreate.Click
        Try
            SaveRibbonQatItems()
            Dim ConfigurationForm As New GarroTix.Utility.Configuration.Forms.Configuration
            ConfigurationForm.Show(Me)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' When a document is open, the user must confirm closing everything, and answering No cancels
    ''' the whole import. With no document open, the confirmation and cleanup are skipped and the
    ''' file dialog appears straight away.
    ''' </summary>
    Private Sub MenuConfigImport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuConfigImport.Click
        Try
            If Not DockingManager.ActiveDocument Is Nothing Then
                If MessageBox.Show(My.Resources.CubePlayerLocalization.MESSAGE_CLOSE_ALL_DOCUMENTS, "CubePlayer", _
                                MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Exit Sub
                ' Cleanup order: close all document windows, then Configure(True), then
                ' MainForm.OdspojiSve, then refresh the connection state display.
                OnMenuWindowsCloseAll(Nothing, System.EventArgs.Empty)
                Configure(True)
                MainForm.OdspojiSve()
                HelperClass.RefreshConnectionsState()
            End If
            Dim OpenDialog = New OpenFileDialog()
            Dim success = False
            With OpenDialog
                .Filter = "XML Documents (*.xml)|*.xml|All Files (*.*)|*.*"
                ' The import runs only when the dialog returns OK. Cancelling leaves the closed
                ' documents closed. Errors from the import are shown with their own message.
                If (.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                    Dim ConfigManager As New GarroTix.Utility.Configuration.Main
                    ConfigManager.Import(.FileName)
                    success = True
                End If
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message, System.Windows.Forms.Application.ProductName, _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the ID of the selected ribbon tab in the active document's LastTab, or in the start
    ''' page's LastTab. The guards return early when there is no docking manager, active document or
    ''' dock handler, or when the sender's exact type is not C1Ribbon, so a subclass is also
    ''' rejected.
    ''' </summary>
    Private Sub CPRibbon_SelectedTabChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CPRibbon.SelectedTabChanged
        Dim StariRibbonTabName As String = ""
        Dim NoviRibbonTab As String = ""
        If DockingManager Is Nothing Then Exit Sub
        If DockingManager.ActiveDocument Is Nothing Then Exit Sub
        If DockingManager.ActiveDocument.DockHandler Is Nothing Then Exit Sub
        If sender Is Nothing Then Exit Sub
        If sender.GetType IsNot GetType(C1.Win.C1Ribbon.C1Ribbon) Then Exit Sub
        With CType(sender, C1.Win.C1Ribbon.C1Ribbon)
            ' Takes the first tab whose Selected is True. If no tab is selected, NoviRibbonTab
            ' stays an empty string and that empty value is still stored below.
            For Each RT As C1.Win.C1Ribbon.RibbonTab In .Tabs
                If RT.Selected = True Then
                    NoviRibbonTab = RT.ID
                    Exit For
                End If
            Next
        End With
        ' Select Case on True runs only the first case whose type comparison is True. The form
        ' types are compared exactly, so a subclass of a listed form matches none of them.
        Dim Doc As Boolean = True
        Select Case Doc
            Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormStartPage)
                ' The start page keeps its tab on DCStartPage rather than on the document, and
                ' only when DCStartPage and its MainPanel both exist.
                If DCStartPage IsNot Nothing AndAlso DCStartPage.MainPanel IsNot Nothing Then DCStartPage.LastTab = NoviRibbonTab
            Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormABCAnalysisDesigner)
                ' An ABC designer whose Tag is not an ABCAnalysisParameter leaves its LastTab
                ' unchanged.
                If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag.GetType IsNot GetType(GarroTix.BIAnalysis.ABC.ABCAnalysisParameter) Then Exit Sub
                With CType(Me.DockingManager.ActiveDocument, FormABCAnalysisDesigner)
                    .LastTab = NoviRibbonTab
                End With

            Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource)
                If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner) Then Exit Sub
                With CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource)
                    .LastTab = NoviRibbonTab
                End With
            Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDashboardSource)
                With CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource)
                    .LastTab = NoviRibbonTab
                End With
            Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryPrintSource)
                With CType(Me.DockingManager.ActiveDocument, FormQueryPrintSource)
                    .LastTab = NoviRibbonTab
                End With
            ' Matching this form stops the Select, so its tab is never recorded.
            Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryTableSubtotals1)
            Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryResultsSource)
                With CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource)
                    .LastTab = NoviRibbonTab
                End With
            Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportSingleSource)
                If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportPanel) Then Exit Sub
                With CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource)
                    .LastTab = NoviRibbonTab
                End With
            Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportMultiSource)
                If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReport) Then Exit Sub
                With CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource)
                    .LastTab = NoviRibbonTab
                End With
            ' Matching this form stops the Select, so its tab is never recorded.
            Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryKPIResultsSource)
            Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormMDXQuerySource)

                ' An MDX query form is updated only when its Tag is a QueryEditor.
                If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor) Then Exit Sub
                With CType(Me.DockingManager.ActiveDocument, FormMDXQuerySource)
                    .LastTab = NoviRibbonTab
                End With
            Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormReportViewer)
                With CType(Me.DockingManager.ActiveDocument, FormReportViewer)
                    .LastTab = NoviRibbonTab
                End With
            Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDrillThrough)
                ' This case casts DockHandler.Form, while the other cases cast ActiveDocument
                ' itself.
                With CType(Me.DockingManager.ActiveDocument.DockHandler.Form, FormQueryDrillThrough)
                    .LastTab = NoviRibbonTab
                End With
        End Select
    End Sub

#Region " Graph2DPairMeasures "

    ''' <summary>
    ''' Handles the Pareto toggle. Graph settings are switched off before any work and back on only
    ''' at the end. Each document kind must have a 2D graph source with a selected measure before
    ''' its flags are read. Paired measures are refused with an error, and every other case goes to
    ''' ParetoClicked.
    ''' </summary>
    Private Sub RibbonToggleButtonPareto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RibbonToggleButtonPareto.Click
        Dim DocType As String
        Dim StariValue As Decimal = 0
        Dim ItemThatWasChanged As String = ""
        Dim SavedDockPanel As Boolean = False
        Dim WeAreInGui As Boolean = False
        Dim DoRecalculate As Boolean = False
        Dim PreviousScore As Boolean = False
        Dim ValueGroupingChanged As Boolean = False
        Dim MeasureGroupingChanged As Boolean = False
        ' These two early exits come before SetGraph2DSettings(False), so they leave the graph
        ' settings as they were.
        If Me.DockingManager.ActiveDocument Is Nothing Then Exit Sub
        If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub
        SetGraph2DSettings(False)
        ' Matching is done on the full type name string. Renaming or moving one of these form
        ' classes means it falls through the Select with no Pareto action.
        DocType = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
        Select Case DocType
            Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                If CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
                    ' The dashboard, designer and results cases cast the graph source to
                    ' CubePlayerGraph2DSource before reading SelectedMeasure. The static report
                    ' cases read it directly.
                    If CType(CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).SelectedMeasure IsNot Nothing Then
                        Try
                            With CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource)
                                If .CubePlayerResultsTableSource IsNot Nothing Then
                                    GraphSetTypes(.CubePlayerResultsTableSource)
                                    ' DoWeHavePairs was just refreshed by GraphSetTypes. When it
                                    ' is True the Pareto is refused and Exit Select jumps straight
                                    ' to the graph reset below.
                                    If DoWeHavePairs = True Then
                                        ErrorMessagesGraphs("Pareto", "")
                                        Exit Select
                                    Else : ParetoClicked(.CubePlayerResultsTableSource)
                                    End If
                                End If
                            End With
                        Catch ex As Exception
                            MessageBox.Show("Graph2DPairMeasures - Dashbaord", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                    End If
                End If
            Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                If CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
                    If CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).SelectedMeasure IsNot Nothing Then
                        Try
                            With CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource)
                                ' The designer and results cases test QueryTableResult but still
                                ' pass CubePlayerResultsTableSource on.
                                If .QueryTableResult IsNot Nothing Then
                                    GraphSetTypes(.CubePlayerResultsTableSource)
                                    If DoWeHavePairs = True Then
                                        ErrorMessagesGraphs("Pareto", "")
                                        Exit Select
                                    Else : ParetoClicked(.CubePlayerResultsTableSource)
                                    End If
                                End If
                            End With
                        Catch ex As Exception
                            MessageBox.Show("Graph2DPairMeasures - Designer", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                    End If
                End If
            Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                If CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
                    If CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).SelectedMeasure IsNot Nothing Then
                        Try
                            With CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource)
                                If .QueryTableResult IsNot Nothing Then
                                    GraphSetTypes(.CubePlayerResultsTableSource)
                                    If DoWeHavePairs = True Then
                                        ErrorMessagesGraphs("Pareto", "")
                                        Exit Select
                                    Else : ParetoClicked(.CubePlayerResultsTableSource)
                                    End If
                                End If
                            End With
                        Catch ex As Exception
                            MessageBox.Show("Graph2DPairMeasures - Query", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                    End If
                End If
            Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
                If CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
                    If CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then
                        Try
                            With CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource)
                                If .CubePlayerResultsTableSource IsNot Nothing Then
                                    ' The GraphSetTypes overload used here is picked from the
                                    ' declared type of this form's CubePlayerResultsTableSource
                                    ' property.
                                    GraphSetTypes(.CubePlayerResultsTableSource)
                                    If DoWeHavePairs = True Then
                                        ErrorMessagesGraphs("Pareto", "")
                                        Exit Select
                                    Else : ParetoClicked(.CubePlayerResultsTableSource)
                                    End If
                                End If
                            End With
                        Catch ex As Exception
                            MessageBox.Show("Graph2DPairMeasures - StaticSingle", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                    End If
                End If
            Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
                If CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
                    If CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then
                        Try
                            With CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource)
                                If .CubePlayerResultsTableSource IsNot Nothing Then
                                    GraphSetTypes(.CubePlayerResultsTableSource)
                                    If DoWeHavePairs = True Then
                                        ErrorMessagesGraphs("Pareto", "")
                                        Exit Select
                                    Else : ParetoClicked(.CubePlayerResultsTableSource)
                                    End If
                                End If
                            End With
                        Catch ex As Exception
                            MessageBox.Show("Graph2DPairMeasures - StaticMultiple", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                    End If
                End If
        End Select
        ' Reached after a Pareto, after a refusal for paired measures, and after an unmatched
        ' document type alike. The 2D graph is reset before the settings are switched back on.
        OnMenuGraph2DReset(Me, Nothing)
        SetGraph2DSettings(True)
    End Sub

    ''' <summary>
    ''' Reads the three Boolean entries from the table style, by name, into the form's fields. On
    ''' failure the exception goes to GarroTix.Utility.Ostalo.E, and fields read before the failure
    ''' keep their new values. For example, if reading "DoWeHavePareto" throws, DoWeHavePairs is
    ''' already updated, while DoWeHavePareto and DoWeHaveStDev keep their previous values.
    ''' </summary>
    Private Sub GraphSetTypes(ByRef CPTS As CubePlayerResultsTableSource)
        Try
            DoWeHavePairs = CPTS.IQueryTableStyle.GetValue(Of Boolean)("DoWeHavePairs")
            DoWeHavePareto = CPTS.IQueryTableStyle.GetValue(Of Boolean)("DoWeHavePareto")
            DoWeHaveStDev = CPTS.IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveStDev")
        Catch ex As Exception
            GarroTix.Utility.Ostalo.E(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Same three reads as the other overload, for a static report table source, so both document
    ''' kinds set the same form fields the Pareto handler checks.
    ''' </summary>
    Private Sub GraphSetTypes(ByRef CPTS As CubePlayerStaticReportTableSource)
        Try
            DoWeHavePairs = CPTS.IQueryTableStyle.GetValue(Of Boolean)("DoWeHavePairs")
            DoWeHavePareto = CPTS.IQueryTableStyle.GetValue(Of Boolean)("DoWeHavePareto")
            DoWeHaveStDev = CPTS.IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveStDev")
        Catch ex As Exception
            GarroTix.Utility.Ostalo.E(ex)
        End Try
    End Sub
#End Region

#Region " IParticle Members "



#End Region



#Region " IApplication Members "


#End Region
End Class
End Namespace
