' Four menu click handlers on the main form each flip one display flag (outline, X labels, data
' values or stacking) on the 2D graph of whichever docked document is active. Each one returns
' early when there is no active document or its form has no Tag, then calls SetGraph2DSettings
' with False, picks one of five form types by comparing the form's full type name, flips the flag
' only when that form has a graph with a selected measure, and calls SetGraph2DSettings with True.
' The data-values handler then also calls OnMenuViewGraph2DSettings_NoClick. The stacking handler
' skips the flip and calls Explanation_Messg when the query result reports trends.
Imports Microsoft.VisualBasic
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Xml.XPath
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Forms.MSOlap80.MsgBoxBase
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.DimensionTree
Imports GarroTix.Controls.MSOlap80.EditorControlBase
Imports GarroTix.Forms.MSOlap80.FormBase
Imports GarroTix.Controls.MSOlap80.InteropAdomdControlBase
Imports GarroTix.Controls.MSOlap80.InteropAdomd.QueryDefinition
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.AdomdServer.MSOlap80
Imports GarroTix.Orion.WinForms.Applications
Imports GarroTix.CubePlayer.Viewer.SharedData

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
    Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization, GarroTix.Orion.Applications.IApplication, GarroTix.Orion.Core.IParticle

#Region " Menu Events "

    ''' <summary>
    ''' Flips ShowOutline on the active document's 2D graph. Example: if ShowOutline is True,
    ''' bOldValue holds True and the property is set to False; a second click sets it back to True.
    ''' </summary>
    Private Sub OnMenuGraph2DShowOutline(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuGraph2DShowOutline.Click

        Dim bOldValue As Boolean
        Dim sDocumentName As String

        ' With no active document the handler returns before SetGraph2DSettings is called, so
        ' neither half of the False/True pair runs.
        If DockingManager.ActiveDocument Is Nothing Then
            Exit Sub
        End If

        ' A document whose form has no Tag is also skipped here, again before the False call, so
        ' neither half of the pair runs for it.
        If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
            Exit Sub
        End If

        ' Called with False before any graph property changes; once this line runs, the True call
        ' at the end is reached too, including when the document type matches no branch.
        SetGraph2DSettings (False)

        ' The type name is read from DockHandler.Form, while each branch casts
        ' DockingManager.ActiveDocument itself to the form type. The comparison is by exact full
        ' name, so moving or renaming one of the five form classes makes its branch never match,
        ' and the click then changes nothing.
        sDocumentName = DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

        If sDocumentName = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource" Then
            ' Both the graph and its SelectedMeasure must be non-Nothing; if either is missing,
            ' the flag keeps its value and no message is shown.
            If DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
                If DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then
                    ' Reading the current value and writing its negation makes the menu item a
                    ' toggle rather than a setter; the same five-branch pattern repeats for each
                    ' form type below.
                    bOldValue = DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.ShowOutline
                    DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.ShowOutline = Not bOldValue
                End If
            End If

        ElseIf sDocumentName = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then
            If DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
                If DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then
                    bOldValue = DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource.ShowOutline
                    DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource.ShowOutline = Not bOldValue
                End If
            End If

        ElseIf sDocumentName = "GarroTix.CubePlayer.Viewer.FormQueryResultsSource" Then
            If DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
                If DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then
                    bOldValue = DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.ShowOutline
                    DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.ShowOutline = Not bOldValue
                End If
            End If

        ElseIf sDocumentName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource" Then
            If DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
                If DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then
                    bOldValue = DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.ShowOutline
                    DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.ShowOutline = Not bOldValue
                End If
            End If

        ElseIf sDocumentName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource" Then
            If DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
                If DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then
                    bOldValue = DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.ShowOutline
                    DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.ShowOutline = Not bOldValue
                End If
            End If
        End If

        ' Closes the pair opened by the False call; it runs for matched and unmatched document
        ' types alike.
        SetGraph2DSettings (True)

    End Sub


    ''' <summary>
    ''' Handles the point-labels menu item but flips ShowLabelsX, using the same early returns,
    ''' False/True bracketing and type dispatch as the outline handler.
    ''' </summary>
    Private Sub OnMenuGraph2DShowLabelsX(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuGraph2DShowPointLabels.Click

        Dim bOldValue As Boolean
        Dim sDocumentName As String

        If DockingManager.ActiveDocument Is Nothing Then
            Exit Sub
        End If

        If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
            Exit Sub
        End If

        SetGraph2DSettings (False)

        sDocumentName = DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

        If sDocumentName = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource" Then
            If DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
                If DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then
                    ' Example: with ShowLabelsX False, bOldValue is False and the property becomes
                    ' True.
                    bOldValue = DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.ShowLabelsX
                    DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.ShowLabelsX = Not bOldValue
                End If
            End If

        ElseIf sDocumentName = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then
            If DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
                If DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then
                    bOldValue = DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource.ShowLabelsX
                    DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource.ShowLabelsX = Not bOldValue
                End If
            End If

        ElseIf sDocumentName = "GarroTix.CubePlayer.Viewer.FormQueryResultsSource" Then
            If DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
                If DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then
                    bOldValue = DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.ShowLabelsX
                    DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.ShowLabelsX = Not bOldValue
                End If
            End If

        ElseIf sDocumentName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource" Then
            If DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
                If DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then
                    bOldValue = DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.ShowLabelsX
                    DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.ShowLabelsX = Not bOldValue
                End If
            End If

        ElseIf sDocumentName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource" Then
            If DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
                If DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then
                    bOldValue = DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.ShowLabelsX
                    DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.ShowLabelsX = Not bOldValue
                End If
            End If
        End If

        ' Runs after the toggle, and also when no branch matched or no measure was selected, in
        ' which case nothing was changed between the two calls.
        SetGraph2DSettings (True)

    End Sub


    ''' <summary>
    ''' Flips ShowDataValues with the same steps as the two handlers above, and is the only one of
    ''' the four that then calls OnMenuViewGraph2DSettings_NoClick.
    ''' </summary>
    Private Sub OnMenuGraph2DShowDataValues(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuGraph2DShowDataValues.Click

        Dim bOldValue As Boolean
        Dim sDocumentName As String

        If DockingManager.ActiveDocument Is Nothing Then
            Exit Sub
        End If

        If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
            Exit Sub
        End If

        SetGraph2DSettings (False)

        sDocumentName = DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

        If sDocumentName = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource" Then

            If DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
                If DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then
                    ' If the graph has no selected measure, ShowDataValues is not touched, but the
                    ' two calls after the branches still run.
                    bOldValue = DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.ShowDataValues
                    DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.ShowDataValues = Not bOldValue
                End If
            End If

        ElseIf sDocumentName = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then
            If DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
                If DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then
                    bOldValue = DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource.ShowDataValues
                    DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource.ShowDataValues = Not bOldValue
                End If
            End If

        ElseIf sDocumentName = "GarroTix.CubePlayer.Viewer.FormQueryResultsSource" Then
            If DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
                If DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then
                    bOldValue = DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.ShowDataValues
                    DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.ShowDataValues = Not bOldValue
                End If
            End If

        ElseIf sDocumentName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource" Then
            If DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
                If DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then
                    bOldValue = DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.ShowDataValues
                    DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.ShowDataValues = Not bOldValue
                End If
            End If

        ElseIf sDocumentName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource" Then
            If DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
                If DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then
                    bOldValue = DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.ShowDataValues
                    DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.ShowDataValues = Not bOldValue
                End If
            End If
        End If

        ' The True call comes before OnMenuViewGraph2DSettings_NoClick, so that method runs after
        ' the pair has been closed.
        SetGraph2DSettings (True)

        ' Called directly with the original sender and Nothing in place of the EventArgs, so it
        ' receives no event data in e. It runs whenever the two early returns were passed, even if
        ' no flag changed.
        Call Me.OnMenuViewGraph2DSettings_NoClick(sender, Nothing)

    End Sub


    ''' <summary>
    ''' Flips ShowStacked, but only when the query result behind the active document reports no
    ''' trends; when trends are present, Explanation_Messg is called and stacking keeps its current
    ''' value.
    ''' </summary>
    Private Sub OnMenuGraph2DShowStacked(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuGraph2DShowStacked.Click

        Dim bOldValue As Boolean
        ' Declared ahead so that the Catch clause below, which names it without an As clause,
        ' stores the caught exception in this variable.
        Dim myExcp As Exception
        Dim sDocumentName As String

        If DockingManager.ActiveDocument Is Nothing Then
            Exit Sub
        End If

        If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
            Exit Sub
        End If

        SetGraph2DSettings (False)

        ' The Try covers the lookups, the toggles and the closing SetGraph2DSettings (True) call.
        ' Any exception is caught and shown in a message box, and in that case the closing
        ' call is made from the Catch.
        Try
            ' This lookup sits inside the Try, unlike in the other three handlers, so a failure
            ' here is also caught and shown.
            sDocumentName = DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

            If sDocumentName = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource" Then
                If DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
                    If DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then
                        ' The old value is read before the trend check; when trends are present it
                        ' is not used and ShowStacked stays unchanged.
                        bOldValue = DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.ShowStacked
                        ' The trend flag is reached by a different path for each form type: here
                        ' through CubePlayerResultsTableSource.QueryTableResult, for the designer
                        ' and results forms through the form's own QueryTableResult, and for the
                        ' two static report forms through
                        ' CubePlayerResultsTableSource.QueryStaticResult. A Nothing anywhere along
                        ' that chain raises an exception, which the Catch shows.
                        If DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsTableSource.QueryTableResult.DoWeHaveTrends = True Then
                            ' Called instead of the toggle, so this click leaves stacking as it
                            ' was.
                            Call Explanation_Messg()
                        Else
                            DirectCast(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource.ShowStacked = Not bOldValue
                        End If
                    End If
                End If

            ElseIf sDocumentName = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then
                If DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
                    If DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then
                        bOldValue = DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource.ShowStacked
                        ' Designer forms expose QueryTableResult directly rather than through
                        ' CubePlayerResultsTableSource.
                        If DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).QueryTableResult.DoWeHaveTrends = True Then
                            Call Explanation_Messg()
                        Else
                            DirectCast(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource.ShowStacked = Not bOldValue
                        End If
                    End If
                End If

            ElseIf sDocumentName = "GarroTix.CubePlayer.Viewer.FormQueryResultsSource" Then
                If DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
                    If DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then
                        bOldValue = DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.ShowStacked
                        ' Results forms also read the trend flag from their own QueryTableResult,
                        ' like the designer branch.
                        If DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).QueryTableResult.DoWeHaveTrends = True Then
                            Call Explanation_Messg()
                        Else
                            DirectCast(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource.ShowStacked = Not bOldValue
                        End If
                    End If
                End If

            ElseIf sDocumentName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource" Then
                If DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
                    If DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then
                        bOldValue = DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.ShowStacked
                        ' Static report forms keep their result in QueryStaticResult rather than
                        ' QueryTableResult, and the single and multi forms share this path.
                        If DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsTableSource.QueryStaticResult.DoWeHaveTrends = True Then
                            Call Explanation_Messg()
                        Else
                            DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.ShowStacked = Not bOldValue
                        End If
                    End If
                End If

            ElseIf sDocumentName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource" Then
                If DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource IsNot Nothing Then
                    If DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing Then
                        bOldValue = DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.ShowStacked
                        If DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource.QueryStaticResult.DoWeHaveTrends = True Then
                            Call Explanation_Messg()
                        Else
                            DirectCast(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.ShowStacked = Not bOldValue
                        End If
                    End If
                End If
            End If

            ' Reached only when nothing above threw; on the exception path the Catch makes its own
            ' True call instead.
            SetGraph2DSettings (True)

        Catch myExcp
            ' Only the exception's Message is shown, not its type or stack trace, and the handler
            ' then carries on rather than rethrowing.
            MessageBox.Show(myExcp.Message)
            ' If the exception came from the True call at the end of the Try, SetGraph2DSettings
            ' is entered with True a second time here.
            SetGraph2DSettings (True)
        End Try

    End Sub

#End Region

End Class
End Namespace
