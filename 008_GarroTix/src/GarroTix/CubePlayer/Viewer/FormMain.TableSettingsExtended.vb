' Handles the extended table settings command of the main form. For an OLAP results table or
' dashboard panel it opens DialogTableSettingsExtended, and for a static report document it opens
' DialogTableSettingsExtendedStatic; the edited settings are then pushed back into the active
' result source. Each path checks the active style, the product version and the active source,
' then shows the dialog modally. It copies the dialog's last selected tab back into the query
' result so the next opening starts on that tab. Nothing is applied when the dialog is cancelled
' or an error is reported through Utility.E. The apply steps are shared with SetRanges and
' SetRangesStatic: they refresh the table properties, then either call
' SetTableExtendedTableProperties_Apply or rebuild the mini graphs, raising the bSamoRendaj field
' only around SetMiniGraph and clearing IsNormalPlusSubTotalView_PreviousView at the end.
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports GarroTix.ReportingServices
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Forms.MSOlap80.ControlBase
Imports GarroTix.Forms.MSOlap80.ADOMDControlBase

Imports GarroTix.MiniGraph
Imports GarroTix.Utility
Imports GarroTix.Utility.Documents

Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Orion
Imports GarroTix.Orion.Applications
Imports GarroTix.Orion.Core
Imports GarroTix.Orion.Utility
Imports GarroTix.Orion.MenuItemExt

Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class FormMain
        Inherits MainFormBase

#Region "Variables"

#End Region

#Region " Properties "

#Region " New "

#End Region

#End Region

#Region "Methods"

#Region "Form Related"

        ''' <summary>
        ''' Click handler for the ribbon button. With no active table style it does nothing, and
        ''' with ProductVer "2.0" it only shows the version restriction message. A
        ''' QueryStaticReportPanel style is routed to rbtTableSettingsExtended_ClickStatic; every
        ''' other style goes through the dialog and apply steps below.
        ''' </summary>
        Private Sub rbtTableSettingsExtended_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rbtTableSettingsExtended.Click
            If ActiveQueryTableStyle Is Nothing Then
            ElseIf ProductVer = "2.0" Then
                VersionRestrictionMessasge("2.0")
            Else
                If ActiveQueryTableStyle Is Nothing Then
                    GoTo Exit_Method
                End If

                ' Static report panels use a different dialog and result type, so the work is
                ' delegated and the method returns without running the OLAP apply steps. An
                ' exception escaping the static handler is reported here instead of propagating.
                If TypeOf ActiveQueryTableStyle Is QueryStaticReportPanel Then
                    Dim QSRP01_00 = CType(ActiveQueryTableStyle, QueryStaticReportPanel)

                    Dim QSRP01_01 = QSRP01_00

                    Try
                        rbtTableSettingsExtended_ClickStatic(sender, Nothing)
                    Catch ex As Exception
                        GarroTix.Orion.Utility.E(ex)
                    End Try

                    Exit Sub
                End If

                Dim dlgDialogTableSettingsExtended As DialogTableSettingsExtended = Nothing

                Try
                    ' Both checks jump to Exit_Method, ending the handler without a dialog; the
                    ' Finally block then sees a Nothing dialog and disposes nothing.
                    If ActiveCubePlayerResultsTableSource Is Nothing Then
                        GoTo Exit_Method
                    End If

                    If ActiveCubePlayerResultsTableSource.QueryTableResult Is Nothing Then
                        GoTo Exit_Method
                    End If

                    Dim oObjRef As Object

                    Dim _ObjectQueryTableStyle_ As IQueryTableStyle

                    ' A set Tag takes precedence over the source itself when deciding whether the
                    ' table belongs to a dashboard.
                    If ActiveCubePlayerResultsTableSource.Tag IsNot Nothing Then
                        oObjRef = ActiveCubePlayerResultsTableSource.Tag
                    Else
                        oObjRef = ActiveCubePlayerResultsTableSource
                    End If

                    Dim bIsDashboard = True

                    ' Comparing True with the TypeOf result makes this branch run exactly when
                    ' oObjRef is a CubePlayerDashboardDataSource. In that case the style edited by
                    ' the dialog is the current panel of the active docking document, cast to
                    ' FormQueryDashboardSource; any other active document type makes the cast
                    ' throw, which lands in the Catch below.
                    If bIsDashboard = TypeOf oObjRef Is CubePlayerDashboardDataSource Then
                        Dim doc = CType(DockingManager.ActiveDocument, FormQueryDashboardSource)
                        _ObjectQueryTableStyle_ = doc.CurrentPanelSource.QueryDashBoardPanel
                    Else
                        _ObjectQueryTableStyle_ = ActiveCubePlayerResultsTableSource.IQueryTableStyle
                    End If

                    ' Snapshot of the normal-plus-subtotal setting taken before the dialog can
                    ' change it, compared with the value read after the dialog closes.
                    Dim bIsNormalPlusSubTotalView_PreviousView__ = ActiveCubePlayerResultsTableSource.IQueryTableStyle.GetValue(Of Boolean)("bIsNormalPlusSubTotal")

                    dlgDialogTableSettingsExtended = New DialogTableSettingsExtended(_ObjectQueryTableStyle_, ActiveCubePlayerResultsTableSource.QueryTableResult, Me.CPConfiguration.Designer.UseNonFormatedValue, ActiveCubePlayerResultsTableSource, MainForm)
                    ' The last tab is restored before showing and written back as soon as
                    ' ShowDialog returns, so the tab is remembered even when the user cancels.
                    dlgDialogTableSettingsExtended.LastTab = ActiveCubePlayerResultsTableSource.QueryTableResult.LastTab
                    dlgDialogTableSettingsExtended.SetLastTab()
                    dlgDialogTableSettingsExtended.ShowDialog(Me)
                    ActiveCubePlayerResultsTableSource.QueryTableResult.LastTab = dlgDialogTableSettingsExtended.LastTab

                    ' Cancel leaves through Exit Sub; the Finally block still disposes the dialog,
                    ' and none of the apply steps after End Try run.
                    If dlgDialogTableSettingsExtended.DialogResult = DialogResult.Cancel Then
                        Exit Sub
                    End If

                    Dim BIN2 = ActiveCubePlayerResultsTableSource.IQueryTableStyle.GetValue(Of Boolean)("bIsNormalPlusSubTotal")

                    ' Only a switch from on to off marks the previous view. For example, True
                    ' before and False after sets IsNormalPlusSubTotalView_PreviousView to True,
                    ' which stays set through the apply steps and is cleared at the end of the
                    ' method. Off to on, or no change, leaves it untouched.
                    If bIsNormalPlusSubTotalView_PreviousView__ AndAlso Not BIN2 Then
                        ActiveCubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView_PreviousView = True
                    End If

                    ' On the non-cancel path the dialog is closed and disposed here.
                    dlgDialogTableSettingsExtended.Close()
                    dlgDialogTableSettingsExtended.Dispose()
                    ' Clearing the reference keeps the Finally block from disposing the dialog a
                    ' second time.
                    dlgDialogTableSettingsExtended = Nothing

                    FocusEnsure()

                Catch ex As Exception
                    ' Errors are reported and the method returns, so a failure while building or
                    ' showing the dialog skips the apply steps.
                    GarroTix.Orion.Utility.E(ex)
                    Exit Sub
                Finally
                    If dlgDialogTableSettingsExtended IsNot Nothing Then
                        dlgDialogTableSettingsExtended.Dispose()
                    End If
                End Try

                ' Apply steps: the table properties are refreshed first, then the display is
                ' rendered by one of two routes.
                ActiveCubePlayerResultsTableSource.SetTableExtendedTableProperties()

                ' Pivot tables, and tables whose mini graph is not active, need only
                ' SetTableExtendedTableProperties_Apply. Otherwise the mini graphs are rebuilt
                ' from the measures' Display configurations and the column widths are fixed
                ' afterwards.
                If ActiveCubePlayerResultsTableSource.QueryTableResult.DisplayMode = DisplayModeEnum.PivotTable OrElse Not ActiveCubePlayerResultsTableSource.MiniGraph.Active Then
                    SetTableExtendedTableProperties_Apply()
                Else
                    Dim oColMemberMiniGraphConfiguration As New List(Of IMiniGraphConfiguration)

                    For Each oQueryMeasure As QueryMeasure In ActiveCubePlayerResultsTableSource.QueryTableResult.QueryMeasures
                        ' Measures without a Display configuration are skipped, so the list can be
                        ' shorter than QueryMeasures or even empty.
                        If oQueryMeasure.Display IsNot Nothing Then
                            oColMemberMiniGraphConfiguration.Add(oQueryMeasure.Display)
                        End If
                    Next

                    ' bSamoRendaj is a form-level field set to True only for the duration of
                    ' SetMiniGraph, which also receives it as an argument. It is reset right after
                    ' the call.
                    bSamoRendaj = True
                    ActiveCubePlayerResultsTableSource.SetMiniGraph(oColMemberMiniGraphConfiguration, bSamoRendaj)
                    bSamoRendaj = False

                    ActiveCubePlayerResultsTableSource.SetTableExtendedTableProperties_SetFixColumnWidth()

                End If

                ' Reset once the apply steps finish, so the previous-view marker set above affects
                ' only this one refresh.
                ActiveCubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView_PreviousView = False
Exit_Method:
            End If
        End Sub

        ''' <summary>
        ''' Static report counterpart of the click handler, called for QueryStaticReportPanel
        ''' styles. It works from ActiveDocument instead of ActiveCubePlayerResultsTableSource and
        ''' handles both single-source and multi-source static report documents. In each case the
        ''' document's CubePlayerResultsTableSource is cast to CubePlayerStaticReportBaseSource to
        ''' reach its style and QueryStaticResult.
        ''' </summary>
        Private Sub rbtTableSettingsExtended_ClickStatic(ByVal sender As Object, ByVal e As EventArgs)
            If ActiveQueryTableStyle Is Nothing Then
            ElseIf ProductVer = "2.0" Then
                VersionRestrictionMessasge("2.0")
            Else

                If ActiveQueryTableStyle Is Nothing Then : GoTo Exit_Method : End If

                Dim dlgDialogTableSettingsExtended As DialogTableSettingsExtendedStatic = Nothing

                Dim oInputSingle_0 As FormQueryStaticReportSingleSource = Nothing
                Dim oInputMulti_0 As FormQueryStaticReportMultiSource = Nothing

                Try
                    If ActiveQueryTableStyle Is Nothing Then : GoTo Exit_Method : End If

                    ' Any other active document type exits before a dialog exists, so nothing is
                    ' shown or applied.
                    If TypeOf ActiveDocument Is FormQueryStaticReportSingleSource Then
                        oInputSingle_0 = CType(ActiveDocument, FormQueryStaticReportSingleSource)

                        dlgDialogTableSettingsExtended = New DialogTableSettingsExtendedStatic(CType(CType(oInputSingle_0.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle, IQueryTableStyle), CType(oInputSingle_0.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult, Me.CPConfiguration.Designer.UseNonFormatedValue, oInputSingle_0.CubePlayerResultsTableSource, MainForm)
                        dlgDialogTableSettingsExtended.LastTab = CType(oInputSingle_0.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.LastTab

                    ElseIf TypeOf ActiveDocument Is FormQueryStaticReportMultiSource Then
                        oInputMulti_0 = CType(ActiveDocument, FormQueryStaticReportMultiSource)

                        dlgDialogTableSettingsExtended = New DialogTableSettingsExtendedStatic(CType(CType(oInputMulti_0.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle, IQueryTableStyle), CType(oInputMulti_0.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult, Me.CPConfiguration.Designer.UseNonFormatedValue, oInputMulti_0.CubePlayerResultsTableSource, MainForm)
                        dlgDialogTableSettingsExtended.LastTab = CType(oInputMulti_0.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.LastTab
                    Else
                        Exit Sub
                    End If

                    dlgDialogTableSettingsExtended.SetLastTab()

                    dlgDialogTableSettingsExtended.ShowDialog(Me)

                    ' ActiveDocument is tested again here instead of reusing the earlier branch.
                    ' The tab goes back to the matching document's QueryStaticResult before the
                    ' Cancel check, so it is kept on cancel too.
                    If TypeOf ActiveDocument Is FormQueryStaticReportSingleSource Then
                        CType(oInputSingle_0.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.LastTab = dlgDialogTableSettingsExtended.LastTab
                    ElseIf TypeOf ActiveDocument Is FormQueryStaticReportMultiSource Then
                        CType(oInputMulti_0.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.LastTab = dlgDialogTableSettingsExtended.LastTab
                    Else
                        Exit Sub
                    End If

                    If dlgDialogTableSettingsExtended.DialogResult = DialogResult.Cancel Then
                        Exit Sub
                    End If

                    dlgDialogTableSettingsExtended.Close()
                    dlgDialogTableSettingsExtended.Dispose()
                    ' Same disposal pattern as the non-static handler: clearing the reference
                    ' keeps Finally from disposing twice.
                    dlgDialogTableSettingsExtended = Nothing

                Catch ex As Exception
                    GarroTix.Orion.Utility.E(ex)
                    Exit Sub
                Finally
                    If dlgDialogTableSettingsExtended IsNot Nothing Then
                        dlgDialogTableSettingsExtended.Dispose()
                    End If
                End Try

                ' Apply steps for static reports run in this order for both document types: table
                ' properties, then the cell set display, then the mini graph. If the active
                ' document is neither type, nothing is applied.
                If TypeOf ActiveDocument Is FormQueryStaticReportSingleSource Then
                    Dim oInput_0 As FormQueryStaticReportSingleSource = CType(ActiveDocument, FormQueryStaticReportSingleSource)

                    CType(oInput_0.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).SetTableExtendedTableProperties()
                    CType(oInput_0.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).SetTableExtendedProperties_DisplayCellSet()
                    oInput_0.CubePlayerResultsTableSource.SetMiniGraphFromOutside()

                ElseIf TypeOf ActiveDocument Is FormQueryStaticReportMultiSource Then
                    Dim oInput_0 As FormQueryStaticReportMultiSource = CType(ActiveDocument, FormQueryStaticReportMultiSource)

                    CType(oInput_0.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).SetTableExtendedTableProperties()
                    CType(oInput_0.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).SetTableExtendedProperties_DisplayCellSet()
                    oInput_0.CubePlayerResultsTableSource.SetMiniGraphFromOutside()
                End If

Exit_Method:
            End If
        End Sub

        ''' <summary>
        ''' Runs the click handler's apply steps without showing a dialog, for the active OLAP
        ''' results table. It returns silently when the style, source or query result is missing,
        ''' and an exception during those checks is reported through Utility.E. Unlike the click
        ''' handler, it never sets IsNormalPlusSubTotalView_PreviousView to True; it only clears it
        ''' at the end.
        ''' </summary>
        Public Sub SetRanges(ByVal sender As Object, ByVal e As EventArgs)
            Dim bIsNormalPlusSubTotalView__ As Boolean

            Try
                If ActiveQueryTableStyle Is Nothing Then
                    Exit Sub
                End If

                If ActiveCubePlayerResultsTableSource Is Nothing Then
                    Exit Sub
                End If

                If ActiveCubePlayerResultsTableSource.QueryTableResult Is Nothing Then
                    Exit Sub
                End If

                bIsNormalPlusSubTotalView__ = ActiveCubePlayerResultsTableSource.IQueryTableStyle.GetValue(Of Boolean)("bIsNormalPlusSubTotal")

            Catch ex As Exception
                GarroTix.Orion.Utility.E(ex)
                Exit Sub
            End Try

            ActiveCubePlayerResultsTableSource.SetTableExtendedTableProperties()

            If ActiveCubePlayerResultsTableSource.QueryTableResult.DisplayMode = DisplayModeEnum.PivotTable OrElse Not ActiveCubePlayerResultsTableSource.MiniGraph.Active Then
                SetTableExtendedTableProperties_Apply()
            Else
                Dim oColMemberMiniGraphConfiguration As New List(Of IMiniGraphConfiguration)

                For Each oQueryMeasure As QueryMeasure In ActiveCubePlayerResultsTableSource.QueryTableResult.QueryMeasures
                    If oQueryMeasure.Display IsNot Nothing Then
                        oColMemberMiniGraphConfiguration.Add(oQueryMeasure.Display)
                    End If
                Next

                ' As in the click handler, bSamoRendaj is raised only around the SetMiniGraph
                ' call.
                bSamoRendaj = True
                ActiveCubePlayerResultsTableSource.SetMiniGraph(oColMemberMiniGraphConfiguration, bSamoRendaj)
                bSamoRendaj = False

                ActiveCubePlayerResultsTableSource.SetTableExtendedTableProperties_SetFixColumnWidth()

            End If

            ActiveCubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView_PreviousView = False
        End Sub

        ''' <summary>
        ''' Same body as SetRanges. It also works on ActiveCubePlayerResultsTableSource and its
        ''' QueryTableResult rather than on a static document's QueryStaticResult, so it applies the
        ''' same OLAP refresh steps.
        ''' </summary>
        Public Sub SetRangesStatic(ByVal sender As Object, ByVal e As EventArgs)
            Dim bIsNormalPlusSubTotalView__ As Boolean

            Try
                If ActiveQueryTableStyle Is Nothing Then
                    Exit Sub
                End If

                If ActiveCubePlayerResultsTableSource Is Nothing Then
                    Exit Sub
                End If

                If ActiveCubePlayerResultsTableSource.QueryTableResult Is Nothing Then
                    Exit Sub
                End If

                bIsNormalPlusSubTotalView__ = ActiveCubePlayerResultsTableSource.IQueryTableStyle.GetValue(Of Boolean)("bIsNormalPlusSubTotal")

            Catch ex As Exception
                GarroTix.Orion.Utility.E(ex)
                Exit Sub
            End Try

            ActiveCubePlayerResultsTableSource.SetTableExtendedTableProperties()

            If ActiveCubePlayerResultsTableSource.QueryTableResult.DisplayMode = DisplayModeEnum.PivotTable OrElse Not ActiveCubePlayerResultsTableSource.MiniGraph.Active Then
                SetTableExtendedTableProperties_Apply()
            Else
                Dim oColMemberMiniGraphConfiguration As New List(Of IMiniGraphConfiguration)

                For Each oQueryMeasure As QueryMeasure In ActiveCubePlayerResultsTableSource.QueryTableResult.QueryMeasures
                    If oQueryMeasure.Display IsNot Nothing Then
                        oColMemberMiniGraphConfiguration.Add(oQueryMeasure.Display)
                    End If
                Next

                ' bSamoRendaj is raised only while SetMiniGraph runs and is reset before the
                ' column widths are fixed.
                bSamoRendaj = True
                ActiveCubePlayerResultsTableSource.SetMiniGraph(oColMemberMiniGraphConfiguration, bSamoRendaj)
                bSamoRendaj = False

                ActiveCubePlayerResultsTableSource.SetTableExtendedTableProperties_SetFixColumnWidth()

            End If

            ActiveCubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView_PreviousView = False
        End Sub

#End Region

#End Region

#Region "Controls"

#Region "Extensions"
#End Region

#End Region

    End Class
End Namespace
