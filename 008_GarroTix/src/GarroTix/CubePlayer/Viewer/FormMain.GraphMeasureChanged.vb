' Handles a ribbon button that chooses the measure shown by the 2D graph. It checks the sender and
' the QueryGraph2DAllMember carried in the button's Tag, and fills that member with the current
' query's measures and analysis options. It then picks a path by the type of form in the active
' docked document. For dashboard, designer and results forms it records the single or pair measure
' state in the table style, binds the graph to the table grid, and redraws after the Select. For
' static report forms it does the same through the static report source and redraws inside the
' case. SetGraph2DSettings(False) and SetGraph2DSettings(True) bracket all work past the guards,
' including when it fails.
Option Explicit On

Imports System.Runtime

Imports C1.C1Excel

Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D
Imports C1.Win.C1Ribbon

Imports Microsoft.Win32
Imports Microsoft.AnalysisServices
Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Utility
Imports GarroTix.Common
Imports GarroTix.Common.Tooltips
Imports GarroTix.Common.Licensing
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.Constants

Imports GarroTix.Forms.MSOlap80.AdomdControlBase

Imports GarroTix.Orion
Imports GarroTix.Orion.Applications
Imports GarroTix.Orion.Core

Imports System.DirectoryServices



Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
    Inherits MainFormBase
    Implements ILocalization
    Implements IApplication
    Implements IParticle

#Region "Private Variables"
    ''' <summary>
    ''' Form-level flag; the handler below records pair state in the table style's "DoWeHavePairs"
    ''' key, not in this field, so changing one does not change the other.
    ''' </summary>
    Private DoWeHavePairs As Boolean
#End Region

#Region "User Defined Events Handlers"
#End Region

#Region "Form Events Handlers"
    ''' <summary>
    ''' Runs when a graph measure ribbon button is clicked. Each guard before
    ''' SetGraph2DSettings(False) exits silently, so an unrelated click or an empty workspace leaves
    ''' the graph untouched and needs no restore.
    ''' </summary>
    Private Sub OnGraphMeasureChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' With no open docked document there is no graph or table to update.
        If Me.DockingManager.ActiveDocument Is Nothing Then
            Exit Sub
        End If

        ' The document's form Tag must be set. Only its presence is checked here; its value is not
        ' read anywhere in this handler.
        If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
            Exit Sub
        End If

        If sender Is Nothing Then
            Exit Sub
        End If

        ' This is an exact type comparison, so a subclass of RibbonButton, or any other control
        ' wired to this handler, is ignored rather than cast.
        If Not sender.GetType() Is GetType(C1.Win.C1Ribbon.RibbonButton) Then
            Exit Sub
        End If

        ' The implicit narrowing from Object works because only Option Explicit is on, and the
        ' exact type check above guarantees the cast succeeds.
        Dim RibbonButton As C1.Win.C1Ribbon.RibbonButton = sender
        Dim QueryGraph2DAllMember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember = Nothing
        Dim QueryGraph2DAllMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMembers = Nothing

        If RibbonButton.Tag Is Nothing Then
            Exit Sub
        End If

        ' The button's Tag must be exactly a QueryGraph2DAllMember. It describes the measure
        ' (single or pair) that the button stands for, and it is the object handed to
        ' OnMenuStandardGraph later.
        If Not RibbonButton.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember) Then
            Exit Sub
        End If

        ' The member is mutated in place below, so the button's Tag keeps the last measure list,
        ' trend, min, max, average, forecast and stacking values written to it.
        QueryGraph2DAllMember = RibbonButton.Tag

        ' Copies the active query's measure list and analysis options onto the member so the
        ' redrawn graph matches the current query. For static report forms these values are
        ' overwritten further down from QueryStaticResult.
        If Not QueryResult Is Nothing Then
            If Not CType(QueryResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).QueryMeasures Is Nothing Then
                QueryGraph2DAllMember.QueryMeasuresInMDX = CType(QueryResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult).QueryMeasures
                QueryGraph2DAllMember.DoWeHaveTrends = QueryResult.DoWeHaveTrends
                QueryGraph2DAllMember.DoWeHaveMin = QueryResult.DoWeHaveMin
                QueryGraph2DAllMember.DoWeHaveMax = QueryResult.DoWeHaveMax
                QueryGraph2DAllMember.DoWeHaveAverage = QueryResult.DoWeHaveAverage
                QueryGraph2DAllMember.ForecastPeriod = QueryResult.ForecastPeriods
                QueryGraph2DAllMember.IfStacked = QueryResult.IfStacked
            End If
        End If

        ' Switches the graph settings into their update state. Every path from here either ends
        ' with SetGraph2DSettings(True) before Exit Sub or End Sub, or reaches the Catch, which
        ' restores it and rethrows.
        SetGraph2DSettings(False)
        ' Anything thrown while binding grids or redrawing lands in the Catch below, so the
        ' settings are never left switched off.
        Try

        ' Set only by the dashboard, designer and results cases. It stays Nothing for static
        ' reports (which exit early) and for unrecognised forms, so the redraw at the end runs
        ' only for the first three.
        Dim CubePlayerResultsGraph2DSource As CubePlayerResultsGraph2DSource = Nothing

        ' Dispatches on the full type name string of the docked form. Renaming or moving any of
        ' these form classes requires changing the matching Case string, or the click falls
        ' through with no redraw.
        Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType().FullName
            Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                ' The graph is updated only when the document has a graph source and that graph
                ' already has a selected measure. Otherwise nothing is written to the table style
                ' and the graph source stays Nothing.
                If Not CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource Is Nothing Then
                    If Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).SelectedMeasure Is Nothing Then
                        With CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource)
                            ' A single measure clears pair state: "DoWeHavePairs" becomes False
                            ' and the unique name and format keys become empty strings, so stale
                            ' pair data from a previous selection cannot be applied.
                            If Not QueryGraph2DAllMember.IsPairMeasure Then
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.GetValue(Of Boolean)("DoWeHavePairs")
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.SetValue("DoWeHavePairs", False)
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.SetValue("PairsM1UN", "")
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.SetValue("PairsM2UN", "")
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.SetValue("PairsM1Format", "")
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.SetValue("PairsM2Format", "")
                            Else
                                ' A pair measure stores both measures' unique names and formats
                                ' under the PairsM1 and PairsM2 keys. For example, a pair of
                                ' measures A and B sets PairsM1UN to A's unique name and PairsM2UN
                                ' to B's, with "DoWeHavePairs" True.
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.GetValue(Of Boolean)("DoWeHavePairs")
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.SetValue("DoWeHavePairs", True)
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.SetValue("PairsM1UN", QueryGraph2DAllMember.Measure1UniqueName)
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.SetValue("PairsM2UN", QueryGraph2DAllMember.Measure2UniqueName)
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.SetValue("PairsM1Format", QueryGraph2DAllMember.Measure1Format)
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.SetValue("PairsM2Format", QueryGraph2DAllMember.Measure2Format)
                            End If

                            ' Points the graph at the table's grid control so the graph reads the
                            ' same result data the table shows.
                            CType(.CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).Grid = CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).GridQueryControl

                            CubePlayerResultsGraph2DSource = .CubePlayerResultsGraph2DSource

                            ' Hands the full member collection of the table result to the clicked
                            ' member through QueryGraphSviMemberiKojeImam, so the graph call
                            ' receives both the chosen measure and the collection it belongs to.
                            QueryGraph2DAllMembers = CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).QueryTableResult.QueryGraph2DAllMembers
                            QueryGraph2DAllMember.QueryGraphSviMemberiKojeImam = QueryGraph2DAllMembers

                        End With
                    End If
                End If
            ' Same sequence as the dashboard case, applied to the designer form's table and graph
            ' sources.
            Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                If Not CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource Is Nothing Then
                    If Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).SelectedMeasure Is Nothing Then
                        With CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource)
                            ' Pair state is written before the grid is bound, matching the order
                            ' used in the other table-based cases.
                            If Not QueryGraph2DAllMember.IsPairMeasure Then
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.GetValue(Of Boolean)("DoWeHavePairs")
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.SetValue("DoWeHavePairs", False)
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.SetValue("PairsM1UN", "")
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.SetValue("PairsM2UN", "")
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.SetValue("PairsM1Format", "")
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.SetValue("PairsM2Format", "")
                            Else
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.GetValue(Of Boolean)("DoWeHavePairs")
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.SetValue("DoWeHavePairs", True)
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.SetValue("PairsM1UN", QueryGraph2DAllMember.Measure1UniqueName)
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.SetValue("PairsM2UN", QueryGraph2DAllMember.Measure2UniqueName)
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.SetValue("PairsM1Format", QueryGraph2DAllMember.Measure1Format)
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.SetValue("PairsM2Format", QueryGraph2DAllMember.Measure2Format)
                            End If

                            CType(.CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).Grid = CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).GridQueryControl

                            CubePlayerResultsGraph2DSource = .CubePlayerResultsGraph2DSource

                            QueryGraph2DAllMembers = CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).QueryTableResult.QueryGraph2DAllMembers
                            QueryGraph2DAllMember.QueryGraphSviMemberiKojeImam = QueryGraph2DAllMembers


                        End With
                    End If
                End If
            ' Same sequence again for the results form. Here the graph source is captured after
            ' the member collection is assigned; the order has no effect because nothing between
            ' them reads it.
            Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                If Not CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource Is Nothing Then
                    If Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).SelectedMeasure Is Nothing Then
                        With CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource)
                            If Not QueryGraph2DAllMember.IsPairMeasure Then
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.GetValue(Of Boolean)("DoWeHavePairs")
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.SetValue("DoWeHavePairs", False)
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.SetValue("PairsM1UN", "")
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.SetValue("PairsM2UN", "")
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.SetValue("PairsM1Format", "")
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.SetValue("PairsM2Format", "")
                            Else
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.GetValue(Of Boolean)("DoWeHavePairs")
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.SetValue("DoWeHavePairs", True)
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.SetValue("PairsM1UN", QueryGraph2DAllMember.Measure1UniqueName)
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.SetValue("PairsM2UN", QueryGraph2DAllMember.Measure2UniqueName)
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.SetValue("PairsM1Format", QueryGraph2DAllMember.Measure1Format)
                                CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).IQueryTableStyle.SetValue("PairsM2Format", QueryGraph2DAllMember.Measure2Format)
                            End If

                            CType(.CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).Grid = CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).GridQueryControl

                            QueryGraph2DAllMembers = CType(.CubePlayerResultsTableSource, CubePlayerResultsTableSource).QueryTableResult.QueryGraph2DAllMembers
                            QueryGraph2DAllMember.QueryGraphSviMemberiKojeImam = QueryGraph2DAllMembers
                            CubePlayerResultsGraph2DSource = .CubePlayerResultsGraph2DSource

                        End With
                    End If
                End If
            ' Static single report. The table source is cast to CubePlayerStaticReportBaseSource
            ' instead of CubePlayerResultsTableSource, and the graph is redrawn inside this case.
            Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"

                With CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource)
                    ' The empty first branch skips the style update when there is no table source.
                    ' Unlike the table-based cases, the style is updated whenever a table source
                    ' exists, even if no graph measure is selected.
                    If .CubePlayerResultsTableSource Is Nothing Then
                    ElseIf Not QueryGraph2DAllMember.IsPairMeasure Then
                        CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.GetValue(Of Boolean)("DoWeHavePairs")
                        CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("DoWeHavePairs", False)
                        CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("PairsM1UN", "")
                        CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("PairsM2UN", "")
                        CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("PairsM1Format", "")
                        CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("PairsM2Format", "")
                    Else
                        CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.GetValue(Of Boolean)("DoWeHavePairs")
                        CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("DoWeHavePairs", True)
                        CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("PairsM1UN", QueryGraph2DAllMember.Measure1UniqueName)
                        CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("PairsM2UN", QueryGraph2DAllMember.Measure2UniqueName)
                        CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("PairsM1Format", QueryGraph2DAllMember.Measure1Format)
                        CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("PairsM2Format", QueryGraph2DAllMember.Measure2Format)
                    End If

                    ' Stays Nothing unless a graph source with a selected measure exists. That
                    ' single check controls both the refresh of measure settings and the redraw
                    ' below.
                    Dim CubePlayerStaticReportGraph2DSource As CubePlayerStaticReportGraph2DSource = Nothing

                    If Not CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource Is Nothing Then
                        If Not CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing Then
                            CubePlayerStaticReportGraph2DSource = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource
                        End If
                    End If

                    ' When the static result is present, its measures and options replace the
                    ' values copied earlier from QueryResult, and the graph is bound to the
                    ' table's grid. If QueryStaticResult is Nothing, the earlier values are kept
                    ' and the grid is not rebound.
                    If Not CubePlayerStaticReportGraph2DSource Is Nothing Then
                        If Not .CubePlayerResultsTableSource Is Nothing Then
                            If Not CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult Is Nothing Then
                                QueryGraph2DAllMember.QueryMeasuresInMDX = CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.QueryMeasures
                                QueryGraph2DAllMember.DoWeHaveTrends = CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.DoWeHaveTrends
                                QueryGraph2DAllMember.DoWeHaveMin = CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.DoWeHaveMin
                                QueryGraph2DAllMember.DoWeHaveMax = CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.DoWeHaveMax
                                QueryGraph2DAllMember.DoWeHaveAverage = CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.DoWeHaveAverage
                                QueryGraph2DAllMember.ForecastPeriod = CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.ForecastPeriods
                                QueryGraph2DAllMember.IfStacked = CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.IfStacked

                                .CubePlayerResultsGraph2DSource.Grid = .CubePlayerResultsTableSource.GridQueryControl
                            End If
                        End If

                        ' Redraws the static report graph with the updated member. This call is
                        ' made here because the Exit Sub below skips the shared redraw at the end.
                        CubePlayerStaticReportGraph2DSource.OnMenuStandardGraph(QueryGraph2DAllMember)
                    End If

                End With

                ' Restores the graph settings before leaving early. Omitting this would leave them
                ' in the state set by SetGraph2DSettings(False).
                SetGraph2DSettings(True)
                Exit Sub
            ' Static multi report, handled in the same way as the single report but through
            ' FormQueryStaticReportMultiSource.
            Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"

                Dim CubePlayerStaticReportGraph2DSource As CubePlayerStaticReportGraph2DSource = Nothing

                With CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource)
                    ' As with the single report, the pair keys are written whenever a table source
                    ' exists, whether or not a graph measure is selected.
                    If .CubePlayerResultsTableSource Is Nothing Then
                    ElseIf Not QueryGraph2DAllMember.IsPairMeasure Then
                        CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.GetValue(Of Boolean)("DoWeHavePairs")
                        CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("DoWeHavePairs", False)
                        CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("PairsM1UN", "")
                        CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("PairsM2UN", "")
                        CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("PairsM1Format", "")
                        CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("PairsM2Format", "")
                    Else
                        CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.GetValue(Of Boolean)("DoWeHavePairs")
                        CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("DoWeHavePairs", True)
                        CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("PairsM1UN", QueryGraph2DAllMember.Measure1UniqueName)
                        CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("PairsM2UN", QueryGraph2DAllMember.Measure2UniqueName)
                        CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("PairsM1Format", QueryGraph2DAllMember.Measure1Format)
                        CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("PairsM2Format", QueryGraph2DAllMember.Measure2Format)
                    End If

                    ' Only a graph source that already has a selected measure is redrawn.
                    ' Otherwise the local stays Nothing and only the style change above takes
                    ' effect.
                    If Not CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource Is Nothing Then
                        If Not CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing Then
                            CubePlayerStaticReportGraph2DSource = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource
                        End If
                    End If

                    ' Refreshes measure settings from the static result and binds the grid, then
                    ' redraws, in the same order as the single report case.
                    If Not CubePlayerStaticReportGraph2DSource Is Nothing Then
                        If Not .CubePlayerResultsTableSource Is Nothing Then
                            If Not CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult Is Nothing Then
                                QueryGraph2DAllMember.QueryMeasuresInMDX = CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.QueryMeasures
                                QueryGraph2DAllMember.DoWeHaveTrends = CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.DoWeHaveTrends
                                QueryGraph2DAllMember.DoWeHaveMin = CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.DoWeHaveMin
                                QueryGraph2DAllMember.DoWeHaveMax = CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.DoWeHaveMax
                                QueryGraph2DAllMember.DoWeHaveAverage = CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.DoWeHaveAverage
                                QueryGraph2DAllMember.ForecastPeriod = CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.ForecastPeriods
                                QueryGraph2DAllMember.IfStacked = CType(.CubePlayerResultsTableSource, CubePlayerStaticReportBaseSource).QueryStaticResult.IfStacked

                                .CubePlayerResultsGraph2DSource.Grid = .CubePlayerResultsTableSource.GridQueryControl
                            End If
                        End If

                        CubePlayerStaticReportGraph2DSource.OnMenuStandardGraph(QueryGraph2DAllMember)

                    End If

                End With

                ' Restores the settings and exits, skipping the shared redraw used by the
                ' table-based forms.
                SetGraph2DSettings(True)
                Exit Sub
        End Select

        ' Reached only from the dashboard, designer and results cases, or from an unmatched form
        ' type. For an unmatched type the local is Nothing, so only the settings restore below
        ' runs.
        If Not CubePlayerResultsGraph2DSource Is Nothing Then
            CType(CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).OnMenuStandardGraph(QueryGraph2DAllMember)
        End If
        Catch
            ' Restores the graph settings before rethrowing, so a failed redraw does not leave
            ' them switched off. The original exception reaches the caller unchanged.
            SetGraph2DSettings(True)
            Throw
        End Try

        ' Normal completion for the table-based forms and unmatched form types; it pairs with
        ' SetGraph2DSettings(False) above.
        SetGraph2DSettings(True)
    End Sub 'OnGraphMeasureChanged


#End Region


End Class
End Namespace
