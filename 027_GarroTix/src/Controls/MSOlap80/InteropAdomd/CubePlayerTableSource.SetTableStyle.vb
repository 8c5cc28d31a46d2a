' Applies a saved table style setting to the query result grid. The method asks the user whether
' the data style should change too. It copies the setting's style strings into the source's own
' IQueryTableStyle, prunes generated grid styles and repaints the headers when their lengths
' changed. It then clears the grid's named cell styles and re-parses them from the stored strings.
' When data is included, each query measure's style is reset to the new data style and the
' per-measure, minimum and maximum styles are rebuilt. Pivot and mixed tables are handed to
' DisplayCellSet, while other tables go on to mini graph, sizing, extended-property and highlight
' steps.
Imports CP3 = GarroTix.CP3

Imports GarroTix.Orion
Imports GarroTix.Orion.Core

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGridPrintable

Imports Microsoft.AnalysisServices.AdomdClient

Imports AdomdConstants = GarroTix.Connectors.MSOlap80.AdomdInterop.AdomdConstants
Imports Solutions = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports sdu = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DimensionUtils
Imports QueryContext = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Common.Tooltips
Imports System.Collections.Generic
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Orion.Menu
Imports System.Windows.Forms



Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements QueryContext.IQueryGridSyle

#Region "'Style'"
    ''' <summary>
    ''' MyTableStyle is only read here, never reassigned, despite being ByRef. IsItTableStyle
    ''' decides whether this call itself autosizes, repaints the grid and turns redraw back on.
    ''' </summary>
    Public Sub SetTableStyle(ByRef MyTableStyle As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryTableSetting, Optional ByVal IsItTableStyle As Boolean = False) Implements QueryContext.IQueryGridSyle.SetTableStyle
        ' A missing setting returns before the user is prompted and before anything is changed.
        If MyTableStyle Is Nothing Then Return
        Dim ApplyToData As Boolean = True
        Try
            ' The prompt appears on every call before any style is touched. Answering No keeps the
            ' current data style while every other style is still replaced.
            ApplyToData = MessageBox.Show(My.Resources.CubePlayerLocalization.Z00003_APPLY_TO_DATA_ALSO, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes

            ' The strings stored on IQueryTableStyle are the source for the grid parse steps
            ' further down, so they must be copied first.
            Me.IQueryTableStyle.QueryStyleType_Table = MyTableStyle.QueryStyleType_Table
            Me.IQueryTableStyle.QueryAverageBottomStyle = MyTableStyle.QueryAverageBottomStyle
            Me.IQueryTableStyle.QueryAverageRightBottomStyle = MyTableStyle.QueryAverageRightBottomStyle
            Me.IQueryTableStyle.QueryAverageRightStyle = MyTableStyle.QueryAverageRightStyle
            Me.IQueryTableStyle.QueryDifferenceBottomStyle = MyTableStyle.QueryDifferenceBottomStyle
            Me.IQueryTableStyle.QueryDifferenceRightBottomStyle = MyTableStyle.QueryDifferenceRightBottomStyle
            Me.IQueryTableStyle.QueryDifferenceRightStyle = MyTableStyle.QueryDifferenceRightStyle
            Me.IQueryTableStyle.QueryMaxStyle = MyTableStyle.QueryMaxStyle
            Me.IQueryTableStyle.QueryMinStyle = MyTableStyle.QueryMinStyle
            Me.IQueryTableStyle.QueryPercentInSeriesBottomStyle = MyTableStyle.QueryPercentInSeriesBottomStyle
            Me.IQueryTableStyle.QueryPercentInSeriesRightBottomStyle = MyTableStyle.QueryPercentInSeriesRightBottomStyle
            Me.IQueryTableStyle.QueryPercentInSeriesRightStyle = MyTableStyle.QueryPercentInSeriesRightStyle
            Me.IQueryTableStyle.QueryPercentInSetBottomStyle = MyTableStyle.QueryPercentInSetBottomStyle
            Me.IQueryTableStyle.QueryPercentInSetRightBottomStyle = MyTableStyle.QueryPercentInSetRightBottomStyle
            Me.IQueryTableStyle.QueryPercentInSetRightStyle = MyTableStyle.QueryPercentInSetRightStyle
            Me.IQueryTableStyle.QueryRankBottomStyle = MyTableStyle.QueryRankBottomStyle
            Me.IQueryTableStyle.QueryRankRightBottomStyle = MyTableStyle.QueryRankRightBottomStyle
            Me.IQueryTableStyle.QueryRankRightStyle = MyTableStyle.QueryRankRightStyle
            Me.IQueryTableStyle.QuerySumsBottomStyle = MyTableStyle.QuerySumsBottomStyle
            Me.IQueryTableStyle.QuerySumsRightBottomStyle = MyTableStyle.QuerySumsRightBottomStyle
            Me.IQueryTableStyle.QuerySumsRightStyle = MyTableStyle.QuerySumsRightStyle
            Me.IQueryTableStyle.QueryTableColumnHeaderStyle = MyTableStyle.QueryTableColumnHeaderStyle
            If ApplyToData Then
                ' On No, the data style string already held by IQueryTableStyle is left as it was.
                Me.IQueryTableStyle.QueryTableDataStyle = MyTableStyle.QueryTableDataStyle
            End If
            Me.IQueryTableStyle.QueryTableEmptyAreaStyle = MyTableStyle.QueryTableEmptyAreaStyle
            Me.IQueryTableStyle.QueryTableExtraColumnHeaderStyle = MyTableStyle.QueryTableExtraColumnHeaderStyle
            Me.IQueryTableStyle.QueryTableExtraRowHeaderStyle = MyTableStyle.QueryTableExtraRowHeaderStyle
            Me.IQueryTableStyle.QueryTableRowHeaderStyle = MyTableStyle.QueryTableRowHeaderStyle
            Me.IQueryTableStyle.QuerySubtotalStyle = MyTableStyle.QuerySubtotalStyle
            ' The header lengths are copied here and compared below against the lengths currently
            ' used by QueryTableResult.
            Me.IQueryTableStyle.QueryTableRowHeaderLength = MyTableStyle.QueryTableRowHeaderLength
            Me.IQueryTableStyle.QueryTableColumnHeaderLength = MyTableStyle.QueryTableColumnHeaderLength

            ' The loop walks backwards, so removing a style cannot shift the indexes still to be
            ' visited. With 25 styles, q runs 24, 23, 22, 21, and indexes 0 to 20 are never
            ' examined. With 21 styles or fewer, the loop body does not run at all.
            For q As Integer = GridQueryResults.Styles.Count - 1 To 21 Step -1
                ' Each index has its own Try, so one failing lookup or removal does not stop the
                ' rest of the pruning.
                Try
                    ' Or evaluates all four tests. A name matches when it starts with "This" or
                    ' "NewS_", contains "_xdata" in any letter case, or starts with
                    ' "TableColumnHeaderStyle_". The trailing underscore means the plain
                    ' "TableColumnHeaderStyle" parsed below is kept.
                    If GridQueryControl.Styles(q).Name.StartsWith("This") Or _
                    GridQueryControl.Styles(q).Name.StartsWith("NewS_") Or _
                    GridQueryControl.Styles(q).Name.ToLower.Contains("_xdata") Or _
                    GridQueryControl.Styles(q).Name.StartsWith("TableColumnHeaderStyle_") Then
                        GridQueryControl.Styles.Remove(GridQueryControl.Styles(q))
                    End If
                Catch ex As Exception

                End Try
            Next

            ' ---------------------- NEW STYLE ---------------------- 
            If QueryTableResult.TableRowHeaderLength <> Me.IQueryTableStyle.QueryTableRowHeaderLength Then
                ' Headers are repainted only when the length actually changed, which avoids a
                ' repaint when the setting keeps the current length.
                QueryTableResult.TableRowHeaderLength = Me.IQueryTableStyle.QueryTableRowHeaderLength
                QueryTableResult.RepaintRowHeaders(GridQueryControl, "")
            End If

            If QueryTableResult.TableColumnHeaderLength <> Me.IQueryTableStyle.QueryTableColumnHeaderLength Then
                QueryTableResult.TableColumnHeaderLength = Me.IQueryTableStyle.QueryTableColumnHeaderLength
                QueryTableResult.RepaintColumnHeaders(GridQueryControl, "")
            End If

            With Me.GridQueryResults
                ' Painting is suspended while many styles are cleared and re-parsed, so the grid
                ' does not redraw after each step.
                .Redraw = False

                Dim sDataString As String = ""
                If ApplyToData = False Then
                    ' The current DataStyle is captured before the clearing loop below wipes it,
                    ' so answering No restores the existing data look afterwards.
                    sDataString = Me.GridQueryResults.Styles("DataStyle").BuildString()
                Else
                    sDataString = IQueryTableStyle.QueryTableDataStyle
                End If

                ' Styles whose names contain "_MeasureStyle", "_MINIMUM" or "_MAXIMUM" are cleared
                ' only when data is included. Every other style is always cleared and then
                ' refilled by the parse steps that follow.
                For Each ts As CellStyle In .Styles
                    If ts.Name.Contains("_MeasureStyle") Or ts.Name.Contains("_MINIMUM") Or ts.Name.Contains("_MAXIMUM") Then
                        If ApplyToData Then
                            ts.Clear()
                        End If
                    Else
                        ts.Clear()
                    End If
                Next

                ' Each parse is guarded by a lookup, so a style name the grid does not hold is
                ' skipped without error.
                If Not .Styles("TableColumnHeaderStyle") Is Nothing Then .Styles("TableColumnHeaderStyle").ParseString(Me.IQueryTableStyle.QueryTableColumnHeaderStyle)
                If Not .Styles("TableRowHeaderStyle") Is Nothing Then .Styles("TableRowHeaderStyle").ParseString(Me.IQueryTableStyle.QueryTableRowHeaderStyle)
                If Not .Styles("DataStyle") Is Nothing Then .Styles("DataStyle").ParseString(sDataString)
                If Not .Styles("TableExtraColumnHeaderStyle") Is Nothing Then .Styles("TableExtraColumnHeaderStyle").ParseString(Me.IQueryTableStyle.QueryTableExtraColumnHeaderStyle)
                If Not .Styles("TableExtraRowHeaderStyle") Is Nothing Then .Styles("TableExtraRowHeaderStyle").ParseString(Me.IQueryTableStyle.QueryTableExtraRowHeaderStyle)
                If Not .Styles("EmptyArea") Is Nothing Then .Styles("EmptyArea").ParseString(Me.IQueryTableStyle.QueryTableEmptyAreaStyle)

                If Not .Styles("QueryPercentInSeriesBottomStyle") Is Nothing Then .Styles("QueryPercentInSeriesBottomStyle").ParseString(Me.IQueryTableStyle.QueryPercentInSeriesBottomStyle)
                If Not .Styles("QueryPercentInSeriesRightBottomStyle") Is Nothing Then .Styles("QueryPercentInSeriesRightBottomStyle").ParseString(Me.IQueryTableStyle.QueryPercentInSeriesRightBottomStyle)
                If Not .Styles("QueryPercentInSeriesRightStyle") Is Nothing Then .Styles("QueryPercentInSeriesRightStyle").ParseString(Me.IQueryTableStyle.QueryPercentInSeriesRightStyle)
                If Not .Styles("QueryPercentInSetBottomStyle") Is Nothing Then .Styles("QueryPercentInSetBottomStyle").ParseString(Me.IQueryTableStyle.QueryPercentInSetBottomStyle)
                If Not .Styles("QueryPercentInSetRightBottomStyle") Is Nothing Then .Styles("QueryPercentInSetRightBottomStyle").ParseString(Me.IQueryTableStyle.QueryPercentInSetRightBottomStyle)
                If Not .Styles("QueryPercentInSetRightStyle") Is Nothing Then .Styles("QueryPercentInSetRightStyle").ParseString(Me.IQueryTableStyle.QueryPercentInSetRightStyle)
                If Not .Styles("QuerySumsBottomStyle") Is Nothing Then .Styles("QuerySumsBottomStyle").ParseString(Me.IQueryTableStyle.QuerySumsBottomStyle)
                If Not .Styles("QuerySumsRightBottomStyle") Is Nothing Then .Styles("QuerySumsRightBottomStyle").ParseString(Me.IQueryTableStyle.QuerySumsRightBottomStyle)
                If Not .Styles("QuerySumsRightStyle") Is Nothing Then .Styles("QuerySumsRightStyle").ParseString(Me.IQueryTableStyle.QuerySumsRightStyle)
                If Not .Styles("QueryMaxStyle") Is Nothing Then .Styles("QueryMaxStyle").ParseString(Me.IQueryTableStyle.QueryMaxStyle)
                If Not .Styles("QueryMinStyle") Is Nothing Then .Styles("QueryMinStyle").ParseString(Me.IQueryTableStyle.QueryMinStyle)
                If Not .Styles("QueryAverageBottomStyle") Is Nothing Then .Styles("QueryAverageBottomStyle").ParseString(Me.IQueryTableStyle.QueryAverageBottomStyle)
                If Not .Styles("QueryAverageRightBottomStyle") Is Nothing Then .Styles("QueryAverageRightBottomStyle").ParseString(Me.IQueryTableStyle.QueryAverageRightBottomStyle)
                If Not .Styles("QueryAverageRightStyle") Is Nothing Then .Styles("QueryAverageRightStyle").ParseString(Me.IQueryTableStyle.QueryAverageRightStyle)
                If Not .Styles("QueryRankBottomStyle") Is Nothing Then .Styles("QueryRankBottomStyle").ParseString(Me.IQueryTableStyle.QueryRankBottomStyle)
                If Not .Styles("QueryRankRightBottomStyle") Is Nothing Then .Styles("QueryRankRightBottomStyle").ParseString(Me.IQueryTableStyle.QueryRankRightBottomStyle)
                If Not .Styles("QueryRankRightStyle") Is Nothing Then .Styles("QueryRankRightStyle").ParseString(Me.IQueryTableStyle.QueryRankRightStyle)
                If Not .Styles("QueryDifferenceBottomStyle") Is Nothing Then .Styles("QueryDifferenceBottomStyle").ParseString(Me.IQueryTableStyle.QueryDifferenceBottomStyle)
                If Not .Styles("QueryDifferenceRightBottomStyle") Is Nothing Then .Styles("QueryDifferenceRightBottomStyle").ParseString(Me.IQueryTableStyle.QueryDifferenceRightBottomStyle)
                If Not .Styles("QueryDifferenceRightStyle") Is Nothing Then .Styles("QueryDifferenceRightStyle").ParseString(Me.IQueryTableStyle.QueryDifferenceRightStyle)
                If Not .Styles("QuerySubtotalStyle") Is Nothing Then .Styles("QuerySubtotalStyle").ParseString(Me.IQueryTableStyle.QuerySubtotalStyle)
                ' QuerySubtotalStyle1 receives the same string as QuerySubtotalStyle.
                If Not .Styles("QuerySubtotalStyle1") Is Nothing Then .Styles("QuerySubtotalStyle1").ParseString(Me.IQueryTableStyle.QuerySubtotalStyle)

                If ApplyToData Then
                    '------------ START MEASURE STYLE'S STYLE ------------ 
                    Dim xDataStyle As C1.Win.C1FlexGrid.CellStyle = .Styles("DataStyle")
                    ' The string is taken back from the DataStyle just parsed, not from the
                    ' setting, so the measures below get exactly what the grid now holds.
                    Dim xStyleString As String = xDataStyle.BuildString
                    For Each QM As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In QueryTableResult.QueryMeasures
                        ' Each measure's Style is set before the three calls below, so those calls
                        ' see the new data style on every measure.
                        QM.Style = xStyleString
                    Next

                    ' The measure styles are removed, re-added from the measure list and then
                    ' prepared, in that order.
                    Me.IQueryTableStyle.RemoveMeasureStyle(True)
                    Me.IQueryTableStyle.AddMeasureStyles(QueryTableResult.QueryMeasures)
                    Me.IQueryTableStyle.PrepareMeasureStyles(QueryTableResult.QueryMeasures)

                    Dim xQM As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure, xMeasureCaption As String, xCS As C1.Win.C1FlexGrid.CellStyle
                    For Each xCS In .Styles
                        ' The measure caption is the style name with the suffixes stripped, so
                        ' "Sales_MAXIMUM" looks up "Sales". A name with none of the suffixes, such
                        ' as "DataStyle", is looked up unchanged.
                        xMeasureCaption = xCS.Name.Replace("_MINIMUM", "").Replace("_MAXIMUM", "").Replace("_MeasureStyle", "")
                        If xCS.Name.Contains("_MeasureStyle") Then
                            ' Every per-measure style is reset to the data style, whether or not
                            ' its measure defines an exception.
                            xCS.Clear()
                            xCS.ParseString(xStyleString)
                        End If
                        xQM = QueryTableResult.QueryMeasures.GetByCaption(xMeasureCaption)
                        If Not xQM Is Nothing Then
                            ' For a measure with an exception defined, its style is reset to the
                            ' data style and then, for a minimum or maximum style only, recoloured
                            ' with that measure's colours.
                            If xQM.IsExceptionDefined Then
                                xCS.Clear()
                                xCS.ParseString(xStyleString)
                                If xCS.Name.Contains("_MINIMUM") Then
                                    xCS.BackColor = xQM.MinimumBackColor
                                    xCS.ForeColor = xQM.MinimumForeColor
                                ElseIf xCS.Name.Contains("_MAXIMUM") Then
                                    xCS.BackColor = xQM.MaximumBackColor
                                    xCS.ForeColor = xQM.MaximumForeColor
                                End If
                            End If
                        End If
                    Next
                    '------------ END MEASURE STYLE'S STYLE ------------
                End If

                ' The transparency handling is keyed by the item name of the applied setting.
                SetTableStyleTransparent(MyTableStyle.ItemName)
                If IsPivotTable Or IsMixedTable Then
                    ' On this path the method returns from inside the Try, so the
                    ' extended-property and highlight steps after End Try are not reached.
                    Me.DisplayCellSet(False)
                    Return
                Else
                    ' Mini graph configurations are gathered from the measures and the column
                    ' widths are fixed for them.
                    If MiniGraph.Active Then
                        Dim mgcList As New List(Of GarroTix.MiniGraph.IMiniGraphConfiguration)
                        For Each QM As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In QueryTableResult.QueryMeasures
                            ' Measures without a Display configuration are skipped, so the list
                            ' may be empty when it is passed on.
                            If Not QM.Display Is Nothing Then
                                mgcList.Add(QM.Display)
                            End If
                        Next

                        SetMiniGraph(mgcList, False)
                        SetTableExtendedTableProperties_SetFixColumnWidth(True)
                    End If

                    ' Only when IsItTableStyle is True does this path autosize, repaint and set
                    ' Redraw back to True within this method.
                    If IsItTableStyle Then
                        ' Autosizing is skipped under an active mini graph, where the column
                        ' widths were fixed just above.
                        If Not MiniGraph.Active Then QueryTableResult.AutoSizeRandC(GridQueryControl)
                        QueryTableResult.RepaintGrid(GridQueryControl, "")

                        .Redraw = True
                    End If
                End If

            End With

        Catch ex As Exception
            ' Redraw is restored first, because the failure may have happened after it was set to
            ' False. The Return then skips the final extended-property and highlight steps.
            Me.GridQueryResults.Redraw = True
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try

        ' This runs after the Try block when no exception was raised inside it, except on the
        ' pivot or mixed return path.
        If Not MiniGraph.Active Then
            ' The extended table properties are applied only without an active mini graph.
            SetTableExtendedTableProperties_Apply_On_CPTS()
        End If

        ' The highlight style is applied last, after all the other styles have been rebuilt.
        Me.SetHighlightStyle()
    End Sub
#End Region


End Class
End Namespace
