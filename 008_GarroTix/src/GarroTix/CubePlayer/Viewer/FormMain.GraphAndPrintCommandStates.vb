' These functions answer yes/no questions about whichever document is active in the docking
' manager, such as whether table filtering, 2D graphs, Pareto or standard deviation, axis
' swapping, refresh, printing or undo apply to it. Every function starts with the same two guards:
' there must be an active document, and its form's Tag must be set. After that, the function picks
' a branch from the form's exact runtime type and reads a property of that form or of a result
' object it holds. Any type not listed, and any listed case with an empty body, produces False.
' Nothing is cached, so each call reflects the document that is active at that moment.
Imports GarroTix.CubePlayer.Control
Imports GarroTix.CubePlayer.Viewer
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Controls.MSOlap80.Constants
Imports GarroTix.Forms.MSOlap80
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Orion.Applications
Imports GarroTix.ReportingServices.Integration.Results
Imports GarroTix.Utility
Imports GarroTix.CP3.Expressions
Imports GarroTix.Common.Tooltips

Imports C1.Win.C1Input
Imports C1.Win.C1Preview
Imports C1.C1Excel
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart

Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class FormMain
        Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase

#Region " Update Command UI Properties "

        ''' <summary>
        ''' Reports table filtering for the active document. It delegates to the form's own
        ''' IsTableFilterEnabled for dashboard, designer and results forms, and to
        ''' IsTableDisplayEnabled for drill-through forms.
        ''' </summary>
        Private Function IsTableFilterEnabled() As Boolean
            ' With no active document there is nothing to inspect, so the answer is False. Every
            ' function below opens with this same guard.
            If Me.DockingManager.ActiveDocument Is Nothing Then Return False
            ' A form whose Tag is Nothing is treated as not ready and gets False before any
            ' type-specific property is touched. The other functions repeat this rule.
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return False
            ' Matching is on the exact full type name as a string. A subclass, a renamed form or a
            ' moved namespace will not match any Case and silently yields False.
            Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
                Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).IsTableFilterEnabled
                Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).IsTableFilterEnabled
                ' A Visual Basic Case with an empty body does not fall through to the next Case. A
                ' print-source document therefore leaves the Select and returns False at the end.
                Case "GarroTix.CubePlayer.Viewer.FormQueryPrintSource"
                Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).IsTableFilterEnabled
                ' The single and multi static report cases are both empty. Only a drill-through
                ' form reaches the cast below, and for that form the answer comes from
                ' IsTableDisplayEnabled rather than a filter property.
                Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
                Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
                Case "GarroTix.CubePlayer.Viewer.FormQueryDrillThrough"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryDrillThrough).IsTableDisplayEnabled
            End Select
            ' Reached for unlisted form types and for each empty Case above.
            Return False
        End Function

        ''' <summary>
        ''' Reports whether a 2D graph is available. It asks the dashboard, designer, results and
        ''' both static report forms for their own IsGraph2DEnabled.
        ''' </summary>
        Private Function IsGraph2DEnabled() As Boolean
            If Me.DockingManager.ActiveDocument Is Nothing Then Return False
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return False
            Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
                Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).IsGraph2DEnabled
                Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).IsGraph2DEnabled
                ' An empty Case, so print-source documents get False from the final return.
                Case "GarroTix.CubePlayer.Viewer.FormQueryPrintSource"
                Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).IsGraph2DEnabled
                Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).IsGraph2DEnabled
                Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).IsGraph2DEnabled
            End Select
            ' Reached for print sources and for any form type not named above.
            Return False
        End Function

        ''' <summary>
        ''' Reports whether the active document has a graph panel. It uses the same type dispatch as
        ''' IsGraph2DEnabled, reading each form's IsGraphPanelPresent instead.
        ''' </summary>
        Private Function IsGraphPanelPresent() As Boolean
            If Me.DockingManager.ActiveDocument Is Nothing Then Return False
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return False
            Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
                Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).IsGraphPanelPresent
                Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).IsGraphPanelPresent
                ' An empty Case, so print-source documents fall out of the Select and get False.
                Case "GarroTix.CubePlayer.Viewer.FormQueryPrintSource"
                Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).IsGraphPanelPresent
                Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).IsGraphPanelPresent
                Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).IsGraphPanelPresent
            End Select
            Return False
        End Function

        ''' <summary>
        ''' Reads the Pareto flag from the result object behind the active document. Where that
        ''' object lives depends on the form: dashboards keep it in the current panel source,
        ''' designer and results forms hold it directly, and static reports reach it through their
        ''' results table source.
        ''' </summary>
        Private Function IsGraphPareto() As Boolean
            If Me.DockingManager.ActiveDocument Is Nothing Then Return False
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return False
            ' The nested casts and property chains can throw, for example when a panel source is
            ' not the expected data-source type. Any exception is logged by the Catch and the
            ' method returns False.
            Try
                Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
                    Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                        ' For a dashboard, both the current panel source and its QueryTableResult
                        ' must be non-null before Pareto is read. Example: with a panel selected
                        ' whose result has Pareto set to True, the method returns True; with no
                        ' panel selected, it returns False.
                        If CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CurrentPanelSource IsNot Nothing AndAlso _
                            CType(CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CurrentPanelSource, Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource).QueryTableResult IsNot Nothing Then
                            Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CurrentPanelSource, Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource).QueryTableResult.Pareto
                        Else
                            Return False
                        End If
                    Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                        ' Only QueryTableResult is checked here, so a designer whose result is
                        ' Nothing gives False.
                        If CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource) IsNot Nothing AndAlso _
                            CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).QueryTableResult IsNot Nothing Then
                            Return CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).QueryTableResult.Pareto
                        Else
                            Return False
                        End If
                    ' An empty Case; print-source documents skip to the final Return False.
                    Case "GarroTix.CubePlayer.Viewer.FormQueryPrintSource"
                    Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                        ' A results form with no QueryTableResult yet gives False instead of
                        ' throwing.
                        If CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).QueryTableResult IsNot Nothing Then
                            Return CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).QueryTableResult.Pareto
                        Else
                            Return False
                        End If
                    Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
                        ' Static reports expose a results table source that is cast to the
                        ' static-report base type, and the flag comes from its QueryStaticResult.
                        ' If the source itself is Nothing, the resulting exception is handled by
                        ' the Catch below.
                        If CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportBaseSource).QueryStaticResult IsNot Nothing Then
                            Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportBaseSource).QueryStaticResult.Pareto
                        Else
                            Return False
                        End If
                    Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
                        If CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportBaseSource).QueryStaticResult IsNot Nothing Then
                            Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportBaseSource).QueryStaticResult.Pareto
                        Else
                            Return False
                        End If
                End Select
            Catch ex As Exception
                ' The exception is handed to Ostalo.E, and execution continues to the final Return
                ' False.
                Ostalo.E(ex)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Reads the StDev flag using exactly the same lookup path, null checks and exception
        ''' handling as IsGraphPareto. Only the property read at the end differs.
        ''' </summary>
        Private Function IsStDev() As Boolean
            If Me.DockingManager.ActiveDocument Is Nothing Then Return False
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return False
            Try
                Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
                    Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                        ' A dashboard yields False when no panel is current or the panel has no
                        ' table result.
                        If CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CurrentPanelSource IsNot Nothing AndAlso _
                            CType(CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CurrentPanelSource, Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource).QueryTableResult IsNot Nothing Then
                            Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CurrentPanelSource, Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource).QueryTableResult.StDev
                        Else
                            Return False
                        End If
                    Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                        If CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource) IsNot Nothing AndAlso _
                            CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).QueryTableResult IsNot Nothing Then
                            Return CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).QueryTableResult.StDev
                        Else
                            Return False
                        End If
                    ' An empty Case, so print-source documents return False.
                    Case "GarroTix.CubePlayer.Viewer.FormQueryPrintSource"
                    Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                        If CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).QueryTableResult IsNot Nothing Then
                            Return CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).QueryTableResult.StDev
                        Else
                            Return False
                        End If
                    Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
                        ' For static reports the flag comes from QueryStaticResult, not
                        ' QueryTableResult. A Nothing result gives False.
                        If CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportBaseSource).QueryStaticResult IsNot Nothing Then
                            Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportBaseSource).QueryStaticResult.StDev
                        Else
                            Return False
                        End If
                    Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
                        If CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportBaseSource).QueryStaticResult IsNot Nothing Then
                            Return CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportBaseSource).QueryStaticResult.StDev
                        Else
                            Return False
                        End If
                End Select
            Catch ex As Exception
                ' Exceptions are logged and the method falls through to Return False.
                Ostalo.E(ex)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Reports whether rows and columns can be swapped. It delegates to dashboard, designer and
        ''' results forms only.
        ''' </summary>
        Private Function IsTableChangeAxesEnabled() As Boolean
            If Me.DockingManager.ActiveDocument Is Nothing Then Return False
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return False
            Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
                Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).IsTableChangeAxesEnabled
                Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).IsTableChangeAxesEnabled
                ' An empty Case: print-source documents get False from the last line.
                Case "GarroTix.CubePlayer.Viewer.FormQueryPrintSource"
                Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).IsTableChangeAxesEnabled
                ' Static reports are stated explicitly as False. This gives the same answer as
                ' leaving them out of the Select.
                Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
                    Return False
                Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
                    Return False
            End Select
            Return False
        End Function

        ''' <summary>
        ''' The refresh state has no property of its own. For each listed form type it mirrors
        ''' IsTableDisplayEnabled, so refresh is available exactly when that form reports a
        ''' displayable table.
        ''' </summary>
        Private Function IsRefreshEnabled() As Boolean
            If Me.DockingManager.ActiveDocument Is Nothing Then Return False
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return False
            Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
                Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).IsTableDisplayEnabled
                Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).IsTableDisplayEnabled
                ' An empty Case, so print-source documents cannot be refreshed.
                Case "GarroTix.CubePlayer.Viewer.FormQueryPrintSource"
                Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).IsTableDisplayEnabled
                Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).IsTableDisplayEnabled
                Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).IsTableDisplayEnabled
            End Select
            Return False
        End Function

        ''' <summary>
        ''' Decides whether the active document can be sent to print as a document. Dashboard,
        ''' static multi-report and ABC analysis forms use their own IsPrintEnabled. Designer,
        ''' results, static single-report and KPI results forms use IsTableDisplayEnabled instead.
        ''' </summary>
        Private Function IsPrintDocumentEnabled() As Boolean
            If Me.DockingManager.ActiveDocument Is Nothing Then Return False
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return False
            Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
                Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).IsPrintEnabled
                Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).IsTableDisplayEnabled
                ' A print-source document returns False here but True in IsPrintEnabled. The two
                ' functions differ on this type, so a change to either should keep that difference
                ' in mind.
                Case "GarroTix.CubePlayer.Viewer.FormQueryPrintSource"
                    Return False
                Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).IsTableDisplayEnabled
                Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).IsTableDisplayEnabled
                Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).IsPrintEnabled
                ' Unlike the graph and table functions, the print functions also recognise ABC
                ' analysis and KPI results forms.
                Case "GarroTix.CubePlayer.Viewer.FormABCAnalysisDesigner"
                    Return CType(Me.DockingManager.ActiveDocument, FormABCAnalysisDesigner).IsPrintEnabled
                Case "GarroTix.CubePlayer.Viewer.FormQueryKPIResultsSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryKPIResultsSource).IsTableDisplayEnabled
            End Select
            Return False
        End Function

        ''' <summary>
        ''' Covers the same cases as IsPrintDocumentEnabled, with two differences. Print-source
        ''' documents return True unconditionally, and FormQueryTableSubtotals1 is also handled.
        ''' </summary>
        Private Function IsPrintEnabled() As Boolean
            If Me.DockingManager.ActiveDocument Is Nothing Then Return False
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return False
            Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
                Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).IsPrintEnabled
                Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).IsTableDisplayEnabled
                Case "GarroTix.CubePlayer.Viewer.FormQueryPrintSource"
                    ' A print-source form is printable without asking the form anything. The only
                    ' requirement is that it passed the Tag guard above.
                    Return True
                Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).IsTableDisplayEnabled
                Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).IsTableDisplayEnabled
                Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).IsPrintEnabled
                Case "GarroTix.CubePlayer.Viewer.FormABCAnalysisDesigner"
                    Return CType(Me.DockingManager.ActiveDocument, FormABCAnalysisDesigner).IsPrintEnabled
                Case "GarroTix.CubePlayer.Viewer.FormQueryKPIResultsSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryKPIResultsSource).IsTableDisplayEnabled
                ' Only this function handles FormQueryTableSubtotals1, using that form's
                ' IsTableDisplayEnabled.
                Case "GarroTix.CubePlayer.Viewer.FormQueryTableSubtotals1"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryTableSubtotals1).IsTableDisplayEnabled
            End Select
            Return False
        End Function

        ''' <summary>
        ''' Matches on Type objects with Is, not on name strings. This is still an exact match, so a
        ''' subclass of a listed form does not match.
        ''' </summary>
        Private Function IsUndoEnabled() As Boolean
            If Me.DockingManager.ActiveDocument Is Nothing Then Return False
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return False
            ' Select Case True runs the first Case whose expression is True, and there is no
            ' fall-through. The six Cases with empty bodies therefore leave the Select and return
            ' False.
            Select Case True
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDashboardSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryResultsSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportSingleSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportMultiSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormABCAnalysisDesigner)
                ' Only an MDX query form reaches a property read. The method returns that form's
                ' own IsUndoEnabled.
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormMDXQuerySource)
                    Return CType(Me.DockingManager.ActiveDocument, FormMDXQuerySource).IsUndoEnabled
            End Select
            ' Reached for the six empty Cases above and for every unlisted form type.
            Return False
        End Function

#End Region

    End Class

End Namespace
