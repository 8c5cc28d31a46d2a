' Sends main-window menu commands (2D graph toggle, dashboard DAmode, adding content to the
' document and static report generators, notes) to whichever docked document is active. Nearly
' every handler first checks that DockingManager has an active document whose form Tag is set. It
' then compares the form's runtime type full name against fixed strings and casts the active
' document to that form type to call its own handler. Because matching is by exact string, a
' renamed or moved form class, or a subclass, is silently skipped. The graph and DAmode handlers
' end by hiding the info panel of the active results table source, but only when they do not
' return early.
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Printing
Imports Microsoft.AnalysisServices
Imports Microsoft.AnalysisServices.AdomdClient
Imports Microsoft.ReportingServices
Imports GarroTix.Utility
Imports GarroTix.Utility.Documents

Imports GarroTix.Utility.QueryLog
Imports GarroTix.Utility.Grid
Imports GarroTix.Utility.WinApiFunctions

Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdService
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.RepositorySource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.FunctionSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ServerSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.BretoniaSource

Imports GarroTix.ABCAnalysis
Imports GarroTix.Common.ErrorInfo
Imports GarroTix.Common.ToolTips
Imports GarroTix.Common.Licensing

Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.InteropAdomd

Imports GarroTix.Controls.MSOlap80.ToolPanelChildren

Imports GarroTix.Orion.Metadata.Collection
Imports GarroTix.ReportingServicesWS.Connectors

Imports GarroTix.KPIDesigner.Controls

Imports GarroTix.CP3.Expressions.BusinessLayer
Imports GarroTix.ReportingServices.Common
Imports GarroTix.Orion

Imports GarroTix.Common.Scripting
Imports GarroTix.Orion.Schema.Main

Imports ReportRenderType = GarroTix.ReportingServicesWS.Connectors.ReportRenderType
Imports PdfPaperKind = GarroTix.ReportingServicesWS.Connectors.PdfPaperKind
Imports ExcelPaperKind = GarroTix.ReportingServicesWS.Connectors.ExcelPaperKind
Imports WordPaperKind = GarroTix.ReportingServicesWS.Connectors.WordPaperKind


Namespace GarroTix.CubePlayer.Viewer

Partial Public Class FormMain
    Inherits MainFormBase
    Implements ILocalization
    Implements Orion.Applications.IApplication, Orion.Core.IParticle

#Region "Menu Handlers"
#Region "Window Menu"
#End Region
#Region "Advanced Menu"

#Region "Dashboard DAmode"
#End Region

#End Region
#End Region
#Region "Menu Handlers"
#Region "File Menu"
    ''' <summary>
    ''' Toggles a 2D graph for the active document. Each form type has its own preconditions. Any
    ''' early Return here also skips the InfoPanel_Hide call at the end of the method.
    ''' </summary>
    Friend Sub OnMenuGraph2DDisplay(ByVal sender As Object, ByVal e As EventArgs) Handles MenuGraph2DDisplay.Click
        ' A missing active document, or a form with no Tag, makes the whole dispatch a no-op,
        ' though the info panel is still hidden below.
        If Not DockingManager.ActiveDocument Is Nothing AndAlso Not DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
            ' Array results mode cannot be graphed, so the method leaves before any dialog is
            ' shown. This applies to every form type, and the info panel is left as it is.
            If Not ActiveCubePlayerResultsTableSource Is Nothing AndAlso
              CType(ActiveCubePlayerResultsTableSource, CubePlayerTableSource).ResultsMode = GridResultsModeEnum.Array Then Return

            ' The exact runtime type name picks the branch. A type that matches none of the
            ' strings below falls through with no graph action.
            Dim FullName As String = DockingManager.ActiveDocument.DockHandler.Form.GetType().FullName
            If FullName = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource" Then
                ' Set from the dialog. True means only the active panel is changed; false means
                ' every panel of the dashboard is changed.
                Dim ApplyToSiglePanel As Boolean = False

                ' Asks whether the change applies to the single active panel or to all panels. The
                ' image lists must be assigned before SetButtonIcons so the buttons get their
                ' icons.
                Dim DialogApplyAllPanels As DialogApplyAllPanels = New GarroTix.Controls.MSOlap80.InteropAdomd.DialogApplyAllPanels("", "")
                DialogApplyAllPanels.ImageList16 = MainForm.ImageList16
                DialogApplyAllPanels.ImageList16Olap = MainForm.ImageList16Olap
                DialogApplyAllPanels.SetButtonIcons()
                DialogApplyAllPanels.ShowDialog()
                ' Both answers are read into locals before the dialog is closed and disposed
                ' below.
                ApplyToSiglePanel = DialogApplyAllPanels.ApplyToSiglePanel
                Dim DialogOk As Boolean = False
                If DialogApplyAllPanels.DialogOk = True Then
                    DialogOk = True
                End If

                DialogApplyAllPanels.Close()
                DialogApplyAllPanels.Dispose()
                DialogApplyAllPanels = Nothing

                ' If the user cancelled, nothing is toggled and the menu and toolbars are not
                ' refreshed.
                If DialogOk = False Then
                    Return
                End If

                ' Acts as a toggle flag. True means switch to graph, false means switch back to
                ' grid.
                Dim ApplyToDoucment As Boolean = True
                ' A dashboard with 2D graphs disabled stops here, after the dialog has already
                ' been answered.
                If CType(DockingManager.ActiveDocument, FormQueryDashboardSource).IsGraph2DEnabled = False Then Return

                ' No graph panel yet means show the graph. An existing graph panel means return to
                ' the grid. For example, a dashboard already showing a graph goes back to grid.
                If CType(DockingManager.ActiveDocument, FormQueryDashboardSource).IsGraphPanelPresent() = False Then
                    ApplyToDoucment = True
                Else
                    ApplyToDoucment = False
                End If

                Dim ApplyToSingleDashBoardPanel As Boolean
                ' Failed measures are checked only on the single-panel path. The all-panels path
                ' below goes straight to AllPanels_Graph.
                If ApplyToSiglePanel Then
                    If CType(ActiveCubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult Is Nothing = False Then
                        If CType(ActiveCubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.QueryMeasures Is Nothing = False Then
                            Dim QueryMeasure2 As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
                            For Each QueryMeasure2 In CType(ActiveCubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.QueryMeasures
                                ' The first failed measure found stops the loop. Its caption is
                                ' shown in the warning, and the method returns without toggling or
                                ' refreshing.
                                If QueryMeasure2.IsFailedMeasure = True Then
                                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z00105_MEASURE & ":
               " & QueryMeasure2.MeasureCaption & vbCrLf &
               My.Resources.CubePlayerLocalization.Z00105_MEASURE_DATATYPE & "." & vbCrLf &
               My.Resources.CubePlayerLocalization.Z00105_MEASURE_DATATYPE_1 & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                                    Return
                                End If
                            Next
                        End If
                    End If
                    ' The single-panel toggle is sent to the dashboard's own OnMenuGraph or
                    ' OnMenuGrid, with a Nothing sender and empty event args.
                    If ApplyToDoucment = True Then
                        CType(DockingManager.ActiveDocument, FormQueryDashboardSource).OnMenuGraph(Nothing, EventArgs.Empty)
                    Else
                        CType(DockingManager.ActiveDocument, FormQueryDashboardSource).OnMenuGrid(Nothing, EventArgs.Empty)
                    End If
                Else
                    ' The active table source's ParentForm must really be a
                    ' FormQueryDashboardSource; otherwise DirectCast throws InvalidCastException.
                    ' AllPanels_Graph receives true to show graphs or false to show grids on every
                    ' panel.
                    Dim PartnerForm As FormQueryDashboardSource = DirectCast(CType(ActiveCubePlayerResultsTableSource, CubePlayerTableSource).ParentForm, FormQueryDashboardSource)
                    PartnerForm.AllPanels_Graph(ApplyToDoucment)
                End If
                ' While IsTabChecking is set, the menu state and both toolbars are not rebuilt
                ' after the dashboard change.
                If IsTabChecking = False Then
                    InitialiseMenuState()
                    InitialiseGeneralToolbar()
                    InitialiseApplicationToolbar()
                End If

            ElseIf FullName = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then
                ' The designer form gets the same failed-measure check as the dashboard's
                ' single-panel path before its graph is shown.
                If CType(ActiveCubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult Is Nothing = False Then
                    If CType(ActiveCubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.QueryMeasures Is Nothing = False Then
                        Dim QueryMeasure2 As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
                        For Each QueryMeasure2 In CType(ActiveCubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.QueryMeasures
                            If QueryMeasure2.IsFailedMeasure = True Then
                                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00105_MEASURE & ":
               " & QueryMeasure2.MeasureCaption & vbCrLf &
               My.Resources.CubePlayerLocalization.Z00105_MEASURE_DATATYPE & "." & vbCrLf &
               My.Resources.CubePlayerLocalization.Z00105_MEASURE_DATATYPE_1 & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                                Return
                            End If
                        Next
                    End If
                End If
                ' Unlike the dashboard, no toggle flag is passed. The designer form decides for
                ' itself what OnShowGraph2D does.
                CType(DockingManager.ActiveDocument, FormQueryDesignerSource).OnShowGraph2D(Nothing, EventArgs.Empty)

            ElseIf FullName = "GarroTix.CubePlayer.Viewer.FormQueryPrintSource" Then

            ElseIf FullName = "GarroTix.CubePlayer.Viewer.FormQueryResultsSource" Then
                ' The results form also blocks graphing when any measure has failed. The user sees
                ' the same localized warning.
                If CType(ActiveCubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult Is Nothing = False Then
                    If CType(ActiveCubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.QueryMeasures Is Nothing = False Then
                        Dim QueryMeasure2 As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
                        For Each QueryMeasure2 In CType(ActiveCubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.QueryMeasures
                            If QueryMeasure2.IsFailedMeasure = True Then
                                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00105_MEASURE & ":
               " & QueryMeasure2.MeasureCaption & vbCrLf &
               My.Resources.CubePlayerLocalization.Z00105_MEASURE_DATATYPE & "." & vbCrLf &
               My.Resources.CubePlayerLocalization.Z00105_MEASURE_DATATYPE_1 & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                                Return
                            End If
                        Next
                    End If
                End If
                ' This checks the form's own QueryTableResult, not the active table source. An
                ' Array-mode result stops here even after the measures passed.
                If CType(DockingManager.ActiveDocument, FormQueryResultsSource).QueryTableResult.ResultsMode = GridResultsModeEnum.Array Then Return

                CType(DockingManager.ActiveDocument, FormQueryResultsSource).OnShowGraph2D(Nothing, EventArgs.Empty)

            ElseIf FullName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource" Then
                ' The single static report form is sent to OnShowGraph2D with no measure or mode
                ' checks here.
                CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).OnShowGraph2D(Nothing, EventArgs.Empty)

            ElseIf FullName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource" Then
                ' The multi static report toggles like the dashboard, without the panel dialog. If
                ' a graph panel is present it goes back to grid, otherwise the graph is shown.
                ' Nothing happens when 2D graphs are disabled.
                If CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).IsGraph2DEnabled = True Then
                    If CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).IsGraphPanelPresent() = False Then
                        CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).OnMenuGraph(Nothing, EventArgs.Empty)
                    ElseIf CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).IsGraphPanelPresent() = True Then
                        CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).OnMenuGrid(Nothing, EventArgs.Empty)
                    End If
                End If
            End If
        End If
        ' Reached by every path that does not return early, including a document with no Tag or an
        ' unmatched type.
        If Not ActiveCubePlayerResultsTableSource Is Nothing Then
            CType(ActiveCubePlayerResultsTableSource, CubePlayerTableSource).InfoPanel_Hide()
        End If
    End Sub

#End Region
#Region "Advanced Menu"

#Region "DAmode Dashboard"
    ''' <summary>
    ''' Turns DAmode on or off for the active dashboard. No other document type is handled.
    ''' </summary>
    Public Sub OnMenuDashboardDamode(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDashboardDAmode.Click
        If Not DockingManager.ActiveDocument Is Nothing AndAlso Not DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then

            Dim FullName As String = DockingManager.ActiveDocument.DockHandler.Form.GetType().FullName
            If FullName = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource" Then
                Try
                    Dim ButtonPressed As Boolean = False
                    ' The toolbar button's pressed state is read first, so the dashboard gets the
                    ' state the user just chose.
                    ButtonPressed = MenuDashboardDAmode.Pressed

                    Dim Form As FormQueryDashboardSource = TryCast(CType(DockingManager.ActiveDocument, FormQueryDashboardSource), FormQueryDashboardSource)
                    If Not Form Is Nothing Then
                        ' A dashboard with one or more linked parameters cannot enter DAmode. The
                        ' button is reset to unpressed so it matches the unchanged dashboard, and
                        ' the method returns before hiding the info panel.
                        If Not Form.QueryDashBoard Is Nothing AndAlso
                                Not Form.QueryDashBoard.LinkedParameters Is Nothing AndAlso
                                    Form.QueryDashBoard.LinkedParameters.Count > 0 Then

                            Dim MessageText As String = My.Resources.CubePlayerLocalization.Z00127_DA_MODE_RESTRICTION & "."
                            MessageBox.Show(MessageText, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            MenuDashboardDAmode.Pressed = False
                            Return
                        End If
                    End If
                    ' The pressed state is passed through, so the dashboard's
                    ' OnMenuDashboardDAmode decides between entering and leaving DAmode.
                    CType(DockingManager.ActiveDocument, FormQueryDashboardSource).OnMenuDashboardDAmode(Nothing, EventArgs.Empty, ButtonPressed)
                Catch ex As Exception
                End Try
            End If
        End If
        ' Any exception inside the Try is caught and ignored, so this step still runs after a
        ' failure.
        If Not ActiveCubePlayerResultsTableSource Is Nothing Then
            CType(ActiveCubePlayerResultsTableSource, CubePlayerTableSource).InfoPanel_Hide()
        End If
    End Sub

#End Region

#End Region
#End Region

#Region "FUNCTION: OnMenuAddtoDocumentGenerator"

    ''' <summary>
    ''' Adds the active document's current content to the document generator. Both static report
    ''' forms go through their OnMenuAddToDynamicDocumentGenerator method instead.
    ''' </summary>
    Private Sub OnMenuAddtoDocumentGenerator(ByVal sender As Object, ByVal e As EventArgs) Handles MenuAddtoDocumentGenerator.Click
        If DockingManager.ActiveDocument Is Nothing = False AndAlso
            DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing = False Then

            Dim FullName As String = DockingManager.ActiveDocument.DockHandler.Form.GetType().FullName
            ' The print-source form is matched but takes no action. Unlisted types do nothing
            ' either.
            If FullName = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource" Then
                CType(DockingManager.ActiveDocument, FormQueryDashboardSource).OnMenuAddtoDocumentGenerator(Nothing, EventArgs.Empty)
            ElseIf FullName = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then
                CType(DockingManager.ActiveDocument, FormQueryDesignerSource).OnMenuAddtoDocumentGenerator(Nothing, EventArgs.Empty)
            ElseIf FullName = "GarroTix.CubePlayer.Viewer.FormQueryPrintSource" Then

            ElseIf FullName = "GarroTix.CubePlayer.Viewer.FormQueryResultsSource" Then
                CType(DockingManager.ActiveDocument, FormQueryResultsSource).OnMenuAddtoDocumentGenerator(Nothing, EventArgs.Empty)

            ElseIf FullName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource" Then
                CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).OnMenuAddToDynamicDocumentGenerator(Nothing, EventArgs.Empty)
            ElseIf FullName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource" Then
                CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).OnMenuAddToDynamicDocumentGenerator(Nothing, EventArgs.Empty)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns true only for a dashboard or a multi static report, the two form types that have
    ''' several panels. It returns false when there is no active document or its form has no Tag.
    ''' </summary>
    Private Function IsAddPanelstoDocumentGenerator() As Boolean
        If DockingManager.ActiveDocument Is Nothing = True OrElse
            DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing = True Then

            Return False
        End If
        Dim FullName As String = DockingManager.ActiveDocument.DockHandler.Form.GetType().FullName
        If FullName = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource" Then

            Return True

        ElseIf FullName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource" Then

            Return True

        End If
        Return False

    End Function
    ''' <summary>
    ''' Uses the same type test as IsAddPanelstoDocumentGenerator and currently gives the same
    ''' answer for every document.
    ''' </summary>
    Private Function IsAddPanelstoStaticGenerator() As Boolean
        If DockingManager.ActiveDocument Is Nothing = True OrElse
           DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing = True Then

            Return False
        End If
        Dim FullName As String = DockingManager.ActiveDocument.DockHandler.Form.GetType().FullName
        If FullName = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource" Then

            Return True

        ElseIf FullName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource" Then

            Return True

        End If
        Return False
    End Function
    ''' <summary>
    ''' Adds every panel of a dashboard or multi static report to the document generator. Any other
    ''' document type is ignored.
    ''' </summary>
    Private Sub OnMenuAddPanelstoDocumentGenerator(ByVal sender As Object, ByVal e As EventArgs) Handles MenuAddPanelstoDocumentGenerator.Click
        If DockingManager.ActiveDocument Is Nothing = False AndAlso
             DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing = False Then

            Dim FullName As String = DockingManager.ActiveDocument.DockHandler.Form.GetType().FullName
            If FullName = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource" Then

                CType(DockingManager.ActiveDocument, FormQueryDashboardSource).AddAllPanelstoDocumentGenerator()

            ElseIf FullName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource" Then
                CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).AddAllPanelstoDocumentGenerator()
            End If
        End If

    End Sub

    ''' <summary>
    ''' The all-panels counterpart for the static report generator. It accepts the same two form
    ''' types as the document generator version.
    ''' </summary>
    Private Sub OnMenuAddPanelstoStaticGenerator(ByVal sender As Object, ByVal e As EventArgs) Handles MenuAddPanelstoStaticReportGenerator.Click
        If DockingManager.ActiveDocument Is Nothing = False AndAlso
            DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing = False Then

            Dim FullName As String = DockingManager.ActiveDocument.DockHandler.Form.GetType().FullName
            If FullName = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource" Then

                CType(DockingManager.ActiveDocument, FormQueryDashboardSource).AddAllPanelstoStaticGenerator()


            ElseIf FullName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource" Then

                CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).AddAllPanelstoStaticGenerator()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Adds the active document's content to the static report generator. The static report forms
    ''' use OnMenuAddToStaticReportGenerator, while the other forms use OnMenuAddToStaticReport.
    ''' </summary>
    Private Sub OnMenuAddtoStaticReportGenerator(ByVal sender As Object, ByVal e As EventArgs) Handles MenuAddtoStaticReportGenerator.Click
        If DockingManager.ActiveDocument Is Nothing = False AndAlso
            DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing = False Then

            Dim FullName As String = DockingManager.ActiveDocument.DockHandler.Form.GetType().FullName
            If FullName = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource" Then

                CType(DockingManager.ActiveDocument, FormQueryDashboardSource).OnMenuAddToStaticReport(Nothing, EventArgs.Empty)
            ElseIf FullName = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then
                CType(DockingManager.ActiveDocument, FormQueryDesignerSource).OnMenuAddToStaticReport(Nothing, EventArgs.Empty)

            ElseIf FullName = "GarroTix.CubePlayer.Viewer.FormQueryPrintSource" Then

            ElseIf FullName = "GarroTix.CubePlayer.Viewer.FormQueryResultsSource" Then
                CType(DockingManager.ActiveDocument, FormQueryResultsSource).OnMenuAddToStaticReport(Nothing, EventArgs.Empty)

            ElseIf FullName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource" Then
                CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).OnMenuAddToStaticReportGenerator(Nothing, EventArgs.Empty)

            ElseIf FullName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource" Then
                CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).OnMenuAddToStaticReportGenerator(Nothing, EventArgs.Empty)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The whole-document add goes ahead only for a dashboard. The designer, print and results
    ''' branches match but do nothing. Unlike the handlers above, this one does not check for a null
    ''' document or Tag before reading the type name.
    ''' </summary>
    Private Sub OnMenuAddDocumenttoDocumentGenerator(ByVal sender As Object, ByVal e As EventArgs) Handles MenuAddDocumenttoDocumentGenerator.Click
        Dim FullName As String = DockingManager.ActiveDocument.DockHandler.Form.GetType().FullName
        If FullName = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource" Then

            CType(DockingManager.ActiveDocument, FormQueryDashboardSource).AddDocumentToDocumentGenerator()

        ElseIf FullName = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then


        ElseIf FullName = "GarroTix.CubePlayer.Viewer.FormQueryPrintSource" Then

        ElseIf FullName = "GarroTix.CubePlayer.Viewer.FormQueryResultsSource" Then

        End If
    End Sub
    ''' <summary>
    ''' The whole document goes to the static report generator for a dashboard or a multi static
    ''' report. The other matched types take no action.
    ''' </summary>
    Private Sub OnMenuAddDocumenttoStaticReportGenerator(ByVal sender As Object, ByVal e As EventArgs) Handles MenuAddDocumenttoStaticReportGenerator.Click
        Dim FullName As String = DockingManager.ActiveDocument.DockHandler.Form.GetType().FullName
        If FullName = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource" Then
            CType(DockingManager.ActiveDocument, FormQueryDashboardSource).AddtoStaticReportGenerator()

        ElseIf FullName = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then


        ElseIf FullName = "GarroTix.CubePlayer.Viewer.FormQueryPrintSource" Then

        ElseIf FullName = "GarroTix.CubePlayer.Viewer.FormQueryResultsSource" Then

        ElseIf FullName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource" Then

            CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).AddtoStaticReportGenerator()

        End If
    End Sub
#End Region

    ''' <summary>
    ''' Lets the local-cube toolbar button reuse the new-document menu logic, passing on the
    ''' original sender and event args.
    ''' </summary>
    Public Sub OnMenuWindowsNewDocument1(ByVal sender As Object, ByVal e As EventArgs) Handles ToolButtonCreateLocalCube1.Click
        Me.OnMenuWindowsNewDocument(sender, e)
    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only where it is attached as a handler or called directly.
    ''' It opens notes for whichever supported form type is active.
    ''' </summary>
    Private Sub OnNotes(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' The two guards return separately, so an active document without a Tag is ignored
            ' without an error.
            If DockingManager.ActiveDocument Is Nothing = True Then
                Return
            End If
            If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing = True Then
                Return
            End If
            Dim FullName As String = DockingManager.ActiveDocument.DockHandler.Form.GetType().FullName
            If FullName = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource" Then
                CType(DockingManager.ActiveDocument, FormQueryDashboardSource).OnNotes(Nothing, EventArgs.Empty)
            ElseIf FullName = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then
                CType(DockingManager.ActiveDocument, FormQueryDesignerSource).OnNotes(Nothing, EventArgs.Empty)

            ElseIf FullName = "GarroTix.CubePlayer.Viewer.FormQueryPrintSource" Then

            ElseIf FullName = "GarroTix.CubePlayer.Viewer.FormQueryResultsSource" Then
                CType(DockingManager.ActiveDocument, FormQueryResultsSource).OnNotes(Nothing, EventArgs.Empty)

            ElseIf FullName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource" Then
                CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).OnNotes(Nothing, EventArgs.Empty)
            ElseIf FullName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource" Then
                CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).OnNotes(Nothing, EventArgs.Empty)
            End If
        Catch ex As Exception
            ' Any exception from the dispatch is caught here, so it does not travel back into the
            ' event that fired the command.
            Ostalo.E(ex)
        End Try
    End Sub

End Class

End Namespace
