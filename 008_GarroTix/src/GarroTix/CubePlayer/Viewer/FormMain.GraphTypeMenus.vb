' Routes the main viewer's bar, stacked-bar, pie, line and polar toolbar buttons to the graph
' source of whichever docked document is active. Each handler follows the same path. It exits when
' there is no active document or its form has no Tag, then calls SetGraph2DSettings with False. It
' then picks a source by comparing the active form's full type name against five query form types,
' calls the matching graph-type method on that source, and finally calls SetGraph2DSettings with
' True. Dashboard, designer and results forms supply a CubePlayerResultsGraph2DSource, while the
' two static report forms go through a CubePlayerStaticReportGraph2DSource and return early. Only
' the stacked-bar handler checks the result for trends, and it shows a warning instead of stacking
' when trends are present.
Imports GarroTix.Orion
Imports GarroTix.Orion.Applications
Imports GarroTix.Orion.Core
Imports GarroTix.Connectors.MSOlap80.Constants

Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Forms.MSOlap80.AdomdControlBase

Imports GarroTix.CP3.Expressions

Imports GarroTix.DockingManager

Imports GarroTix.Controls.MSOlap80.InteropAdomd

Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class FormMain
        Inherits MainFormBase
        Implements ILocalization

        Implements IApplication
        Implements IParticle

#Region " Interface Properties "
#End Region

#Region " Event Handlers "

        ''' <summary>
        ''' Switches the active document's graph to bars. A source is used only when it exists and
        ''' has a SelectedMeasure; otherwise the graph is untouched, although SetGraph2DSettings is
        ''' still called with False and then True.
        ''' </summary>
        Private Sub OnMenuGraphTypeBarClick(ByVal sender As Object, ByVal e As EventArgs) Handles ToolButtonGraphBar.Click

            ' With no active document there is nothing to redraw, and returning here also skips
            ' both SetGraph2DSettings calls.
            If Me.DockingManager.ActiveDocument Is Nothing Then
                Exit Sub
            End If

            ' A docked form whose Tag is Nothing is ignored entirely; this guard runs before any
            ' cast or settings call, so such forms never reach the branches below.
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                Exit Sub
            End If

            ' Called with False before the graph type changes and with True on every path past the
            ' two guards. That includes the static report branches that exit early and the case
            ' where no source was found.
            SetGraph2DSettings(False)

            ' Stays Nothing unless one of the three non-static branches finds a source with a
            ' selected measure; the call at the end is skipped while it is Nothing.
            Dim MyObject As CubePlayerResultsGraph2DSource = Nothing
            ' Matching uses the exact runtime type name. A form derived from one of these types,
            ' or one moved to another namespace, falls through every branch, and only the
            ' SetGraph2DSettings calls take effect.
            Dim FormName As String = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType().FullName

            ' Each branch casts ActiveDocument itself while the name was read from
            ' DockHandler.Form, so the branch assumes both refer to the same form.
            If FormName = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource" Then

                ' The source and its SelectedMeasure must both be set. For example, a dashboard
                ' with a source but no selected measure leaves MyObject as Nothing, so the final
                ' bar call is skipped.
                If (CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource Is Nothing = False) Then

                    If (CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing = False) Then

                        MyObject = CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource

                    End If

                End If

            ElseIf FormName = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then

                ' Designer forms get the same two-step null check as dashboard forms and feed the
                ' same MyObject.
                If (CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource Is Nothing = False) Then

                    If (CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing = False) Then

                        MyObject = CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource

                    End If

                End If

            ElseIf FormName = "GarroTix.CubePlayer.Viewer.FormQueryResultsSource" Then

                ' Results forms are the third and last type that can set MyObject; every later
                ' branch exits on its own.
                If (CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource Is Nothing = False) Then

                    If (CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing = False) Then

                        MyObject = CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource

                    End If

                End If

            ElseIf FormName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource" Then

                ' Static report forms expose their source through a property also called
                ' CubePlayerResultsGraph2DSource, but here it is held as a
                ' CubePlayerStaticReportGraph2DSource. That is why this branch handles it itself
                ' instead of storing it in MyObject.
                Dim MyStaticSource As CubePlayerStaticReportGraph2DSource = Nothing

                If (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource Is Nothing = False) Then

                    If (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing = False) Then

                        MyStaticSource = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource

                    End If

                End If

                ' The source's handler receives Nothing as sender and EventArgs.Empty, the same
                ' arguments used for every source call in this class.
                If (MyStaticSource Is Nothing = False) Then MyStaticSource.OnMenuGraphTypeBar(Nothing, EventArgs.Empty)

                ' Must come before the early exit, because the shared SetGraph2DSettings(True) at
                ' the end is never reached from a static report branch.
                SetGraph2DSettings(True)

                ' Returns so the shared tail does not run; MyObject would still be Nothing there
                ' anyway.
                Exit Sub

            ElseIf FormName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource" Then

                ' Multi-source static reports follow the single-source steps exactly, differing
                ' only in the form type they are cast to.
                Dim MyStaticSource As CubePlayerStaticReportGraph2DSource = Nothing

                If (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource Is Nothing = False) Then

                    If (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing = False) Then

                        MyStaticSource = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource

                    End If

                End If

                If (MyStaticSource Is Nothing = False) Then MyStaticSource.OnMenuGraphTypeBar(Nothing, EventArgs.Empty)

                ' Keeps the False/True pairing for the multi-source static path before its early
                ' exit.
                SetGraph2DSettings(True)

                Exit Sub

            End If

            ' Reached for the three non-static form types and for any unrecognised form; only the
            ' first three can leave MyObject non-Nothing.
            If MyObject Is Nothing = False Then MyObject.OnMenuGraphTypeBar(Nothing, EventArgs.Empty)

            ' Closes the pairing started before dispatch for all non-static paths, including
            ' unrecognised forms.
            SetGraph2DSettings(True)

        End Sub

        ''' <summary>
        ''' Uses the same dispatch as the bar handler. Before stacking, it reads the result's
        ''' DoWeHaveTrends flag; when that is True, the user sees Explanation_Messg and the graph
        ''' type is left as it was.
        ''' </summary>
        Private Sub OnMenuGraphTypeStackedbar(ByVal sender As Object, ByVal e As EventArgs) Handles ToolButtonGraphStackedBar.Click

            If Me.DockingManager.ActiveDocument Is Nothing Then
                Exit Sub
            End If

            ' Same Tag guard as the other handlers; no settings call or message box happens for an
            ' untagged form.
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                Exit Sub
            End If

            ' Paired with a True call on every later path, whether stacking is applied, refused
            ' with a warning, or skipped for lack of a source.
            SetGraph2DSettings(False)

            Dim MyObject As CubePlayerResultsGraph2DSource = Nothing
            Dim FormName As String = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType().FullName

            ' Choosing a non-static source here only sets MyObject; the trend test and the
            ' stacking call happen once, at the end.
            If FormName = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource" Then

                If (CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource Is Nothing = False) Then

                    If (CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing = False) Then

                        MyObject = CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource

                    End If

                End If

            ElseIf FormName = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then

                If (CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource Is Nothing = False) Then

                    If (CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing = False) Then

                        MyObject = CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource

                    End If

                End If

            ElseIf FormName = "GarroTix.CubePlayer.Viewer.FormQueryResultsSource" Then

                If (CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource Is Nothing = False) Then

                    If (CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing = False) Then

                        MyObject = CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource

                    End If

                End If

            ElseIf FormName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource" Then

                ' Single-source static reports keep their own variable because the trend flag is
                ' read through a different result object than for MyObject.
                Dim MyStaticSource As CubePlayerStaticReportGraph2DSource = Nothing

                If (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource Is Nothing = False) Then

                    If (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing = False) Then

                        MyStaticSource = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource

                    End If

                End If

                ' A static source passes the same null and SelectedMeasure checks as the other
                ' handlers before the trend test runs.
                If (MyStaticSource Is Nothing = False) Then
                    ' The trend flag for static sources comes from QueryStaticResult, reached by
                    ' casting to CubePlayerStaticReportBaseSource. Non-static sources use
                    ' QueryTableResult instead.
                    If CType(MyStaticSource, CubePlayerStaticReportBaseSource).QueryStaticResult.DoWeHaveTrends Then
                        ' The warning replaces the stacking call; nothing is changed on the graph,
                        ' and the settings are still restored just below.
                        Explanation_Messg()
                    Else
                        MyStaticSource.OnMenuGraphTypeStackedbar(Nothing, EventArgs.Empty)
                    End If
                End If

                ' Runs after the modal message box is closed when trends were found, or after
                ' stacking otherwise.
                SetGraph2DSettings(True)

                Exit Sub

            ElseIf FormName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource" Then

                ' Multi-source static reports repeat the single-source trend handling through
                ' their own form type.
                Dim MyStaticSource As CubePlayerStaticReportGraph2DSource = Nothing

                If (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource Is Nothing = False) Then

                    If (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing = False) Then

                        MyStaticSource = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource

                    End If

                End If

                If (MyStaticSource Is Nothing = False) Then
                    ' Same cast and QueryStaticResult trend test as the single-source branch; True
                    ' leads to the warning, False to stacking.
                    If CType(MyStaticSource, CubePlayerStaticReportBaseSource).QueryStaticResult.DoWeHaveTrends Then
                        Explanation_Messg()
                    Else
                        MyStaticSource.OnMenuGraphTypeStackedbar(Nothing, EventArgs.Empty)

                    End If
                End If
                ' Restores settings before the early exit, matching the False call made before
                ' dispatch.
                SetGraph2DSettings(True)

                Exit Sub
            End If

            ' Example: a results form whose source has a selected measure and whose
            ' QueryTableResult reports trends shows the warning, never calls
            ' OnMenuGraphTypeStackedbar, then restores settings.
            If (MyObject Is Nothing = False) Then
                If MyObject.QueryTableResult.DoWeHaveTrends Then
                    Explanation_Messg()
                Else
                    MyObject.OnMenuGraphTypeStackedbar(Nothing, EventArgs.Empty)
                End If
            End If

            ' Also runs when MyObject is Nothing, so an unrecognised or measure-less document
            ' still gets the False/True pair.
            SetGraph2DSettings(True)

        End Sub

        ''' <summary>
        ''' Shows a modal warning built from two localized resource strings. Each string ends with a
        ''' period, and they are separated by a line break; strings "X" and "Y" would read "X." then
        ''' "Y." on the next line. The title is "CubePlayer", with an OK button and an exclamation
        ''' icon. Because MessageBox.Show blocks, the caller's SetGraph2DSettings(True) waits until
        ''' the user dismisses it.
        ''' </summary>
        Private Sub Explanation_Messg()
            MessageBox.Show(My.Resources.CubePlayerLocalization.Z00110_TREND_AND_STACKED + ("." + (vbNewLine + (My.Resources.CubePlayerLocalization.Z00110_TREND_AND_STACKED_1 + "."))), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Sub

        ''' <summary>
        ''' Switches the active document's graph to a pie using the same guards, form-type dispatch
        ''' and settings pairing as the bar handler. It has no trend check.
        ''' </summary>
        Private Sub OnMenuGraphTypePie(ByVal sender As Object, ByVal e As EventArgs) Handles ToolButtonGraphPie.Click

            If Me.DockingManager.ActiveDocument Is Nothing Then
                Exit Sub
            End If

            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                Exit Sub
            End If

            ' Opens the settings pairing; every path below this point ends with
            ' SetGraph2DSettings(True).
            SetGraph2DSettings(False)

            Dim MyObject As CubePlayerResultsGraph2DSource = Nothing
            Dim FormName As String = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType().FullName

            ' Non-static forms only record their source here; the pie call is made once at the
            ' end.
            If FormName = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource" Then

                If (CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource Is Nothing = False) Then

                    If (CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing = False) Then

                        MyObject = CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource

                    End If

                End If

            ElseIf FormName = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then

                If (CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource Is Nothing = False) Then

                    If (CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing = False) Then

                        MyObject = CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource

                    End If

                End If

            ElseIf FormName = "GarroTix.CubePlayer.Viewer.FormQueryResultsSource" Then

                If (CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource Is Nothing = False) Then

                    If (CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing = False) Then

                        MyObject = CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource

                    End If

                End If

            ElseIf FormName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource" Then

                ' Single-source static reports are dispatched directly and return early, so their
                ' source never goes into MyObject.
                Dim MyStaticSource As CubePlayerStaticReportGraph2DSource = Nothing

                If (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource Is Nothing = False) Then

                    If (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing = False) Then

                        MyStaticSource = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource

                    End If

                End If

                ' Skipped when the static source is missing or has no selected measure, leaving
                ' the graph type unchanged.
                If (MyStaticSource Is Nothing = False) Then MyStaticSource.OnMenuGraphTypePie(Nothing, EventArgs.Empty)

                SetGraph2DSettings(True)

                Exit Sub

            ElseIf FormName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource" Then

                ' The multi-source static branch mirrors the single-source one through its own
                ' form type.
                Dim MyStaticSource As CubePlayerStaticReportGraph2DSource = Nothing

                If (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource Is Nothing = False) Then

                    If (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing = False) Then

                        MyStaticSource = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource

                    End If

                End If

                If (MyStaticSource Is Nothing = False) Then MyStaticSource.OnMenuGraphTypePie(Nothing, EventArgs.Empty)
                ' Restores settings before the early exit for multi-source static reports.
                SetGraph2DSettings(True)

                Exit Sub
            End If

            ' Only a source with a selected measure from a dashboard, designer or results form
            ' reaches this call.
            If (MyObject Is Nothing = False) Then MyObject.OnMenuGraphTypePie(Nothing, EventArgs.Empty)

            SetGraph2DSettings(True)

        End Sub

        ''' <summary>
        ''' Switches the active document's graph to lines, following the same guards, dispatch and
        ''' settings pairing as the pie handler.
        ''' </summary>
        Private Sub OnMenuGraphTypeLine(ByVal sender As Object, ByVal e As EventArgs) Handles ToolButtonGraphLine.Click

            If Me.DockingManager.ActiveDocument Is Nothing Then
                Exit Sub
            End If

            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                Exit Sub
            End If

            ' Paired with the True calls in both static branches and at the end of the handler.
            SetGraph2DSettings(False)

            Dim MyObject As CubePlayerResultsGraph2DSource = Nothing
            Dim FormName As String = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType().FullName

            If FormName = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource" Then

                If (CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource Is Nothing = False) Then

                    If (CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing = False) Then

                        MyObject = CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource

                    End If

                End If

            ElseIf FormName = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then

                If (CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource Is Nothing = False) Then

                    If (CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing = False) Then

                        MyObject = CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource

                    End If

                End If

            ElseIf FormName = "GarroTix.CubePlayer.Viewer.FormQueryResultsSource" Then

                If (CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource Is Nothing = False) Then

                    If (CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing = False) Then

                        MyObject = CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource

                    End If

                End If

            ElseIf FormName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource" Then

                ' The static report source is handled in this branch and never reaches MyObject.
                Dim MyStaticSource As CubePlayerStaticReportGraph2DSource = Nothing

                If (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource Is Nothing = False) Then

                    If (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing = False) Then

                        MyStaticSource = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource

                    End If

                End If

                ' The line call is skipped without any message when the static source or its
                ' SelectedMeasure is missing.
                If (MyStaticSource Is Nothing = False) Then MyStaticSource.OnMenuGraphTypeLine(Nothing, EventArgs.Empty)

                SetGraph2DSettings(True)

                Exit Sub

            ElseIf FormName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource" Then

                Dim MyStaticSource As CubePlayerStaticReportGraph2DSource = Nothing

                If (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource Is Nothing = False) Then

                    If (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing = False) Then

                        MyStaticSource = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource

                    End If

                End If

                ' The multi-source static counterpart of the single-source line call, with the
                ' same null handling.
                If (MyStaticSource Is Nothing = False) Then MyStaticSource.OnMenuGraphTypeLine(Nothing, EventArgs.Empty)

                SetGraph2DSettings(True)

                Exit Sub
            End If

            ' The final line call for non-static forms; an unrecognised form type leaves MyObject
            ' as Nothing and skips it.
            If (MyObject Is Nothing = False) Then MyObject.OnMenuGraphTypeLine(Nothing, EventArgs.Empty)

            SetGraph2DSettings(True)

        End Sub

        ''' <summary>
        ''' Handles the polar button. Both static and non-static sources receive
        ''' OnMenuGraphTypeStackedPolar, not a separately named polar method. The guards and
        ''' settings pairing match the other handlers.
        ''' </summary>
        Private Sub OnMenuGraphTypePolar(ByVal sender As Object, ByVal e As EventArgs) Handles ToolButtonGraphPolar.Click

            If Me.DockingManager.ActiveDocument Is Nothing Then
                Exit Sub
            End If

            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                Exit Sub
            End If

            ' Starts the settings pairing that every path past the guards closes with a True call.
            SetGraph2DSettings(False)

            Dim MyObject As CubePlayerResultsGraph2DSource = Nothing
            Dim FormName As String = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType().FullName

            If FormName = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource" Then

                If (CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource Is Nothing = False) Then

                    If (CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing = False) Then

                        MyObject = CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource

                    End If

                End If

            ElseIf FormName = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then

                If (CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource Is Nothing = False) Then

                    If (CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing = False) Then

                        MyObject = CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource

                    End If

                End If

            ElseIf FormName = "GarroTix.CubePlayer.Viewer.FormQueryResultsSource" Then

                If (CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource Is Nothing = False) Then

                    If (CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing = False) Then

                        MyObject = CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource

                    End If

                End If

            ElseIf FormName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource" Then

                ' Single-source static reports are dispatched here and return before the shared
                ' tail.
                Dim MyStaticSource As CubePlayerStaticReportGraph2DSource = Nothing

                If (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource Is Nothing = False) Then

                    If (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing = False) Then

                        MyStaticSource = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource

                    End If

                End If

                ' The polar button reaches the source through OnMenuGraphTypeStackedPolar here, as
                ' in the multi-source and non-static paths.
                If (MyStaticSource Is Nothing = False) Then MyStaticSource.OnMenuGraphTypeStackedPolar(Nothing, EventArgs.Empty)

                SetGraph2DSettings(True)

                Exit Sub

            ElseIf FormName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource" Then

                Dim MyStaticSource As CubePlayerStaticReportGraph2DSource = Nothing

                If (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource Is Nothing = False) Then

                    If (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing = False) Then

                        MyStaticSource = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource

                    End If

                End If

                ' Same stacked-polar call for multi-source static reports, skipped when the source
                ' or its measure is missing.
                If (MyStaticSource Is Nothing = False) Then MyStaticSource.OnMenuGraphTypeStackedPolar(Nothing, EventArgs.Empty)

                SetGraph2DSettings(True)

                Exit Sub
            End If

            ' The stacked-polar call for dashboard, designer and results forms, made only when a
            ' source with a selected measure was found.
            If (MyObject Is Nothing = False) Then MyObject.OnMenuGraphTypeStackedPolar(Nothing, EventArgs.Empty)

            ' Last step of every non-static path, matching the False call made before dispatch.
            SetGraph2DSettings(True)

        End Sub

#End Region

    End Class

End Namespace
