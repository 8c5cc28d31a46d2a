' When the import label is clicked, the control raises PropertyChanged so that a handler can hand
' back a QueryTableSetting through Obj. Every style value of that setting is copied into the table
' style held by mvarIQueryGridSyle. Each named style on that holder's grid is then re-parsed from
' those copied strings, and the grid is repainted and its columns auto-sized, all inside one
' BeginUpdate/EndUpdate pair. Only after that does it reset the selected item and enable the
' apply-header label. Copying must come first, because the parse step reads the values back from
' IQueryTableStyle rather than from the imported setting.
Imports C1.Win.C1FlexGrid
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.Common
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Utility
Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryContextTableProperty
    Inherits System.Windows.Forms.UserControl
    Implements ILocalization

    ''' <summary>
    ''' Handles the LabelImportLocal click; does nothing unless a PropertyChanged handler supplies
    ''' an object of exactly the expected setting type.
    ''' </summary>
    Private Sub OnLabelImportLocal(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelImportLocal.Click
        ' Obj starts as Nothing, so if no handler assigns it during RaiseEvent, the check below
        ' exits without touching any style.
        Dim Obj As Object = Nothing
        RaiseEvent PropertyChanged(Me, PropertyEnum.ImportLocal, Obj)
        ' A handler that declines to import, or no handler at all, leaves Obj as Nothing and ends
        ' the click here.
        If Obj Is Nothing Then
            Exit Sub
        ElseIf Obj.GetType() IsNot GetType(Connectors.MSOlap80.AdomdInterop.Solutions.QueryTableSetting) Then
            ' The comparison is on the exact runtime type, not on inheritance, so an object of a
            ' class derived from QueryTableSetting is rejected here as well.
            Exit Sub
        End If
        ' The exact-type check above guarantees that this implicit conversion from Object
        ' succeeds.
        Dim result As Connectors.MSOlap80.AdomdInterop.Solutions.QueryTableSetting = Obj

        ' Every field from the imported setting overwrites the current table style, whether or not
        ' the grid has a matching named style below. The first and the results-mode field are
        ' stored but not parsed into any grid style in this method.
        mvarIQueryGridSyle.IQueryTableStyle.QueryStyleType_Table = result.QueryStyleType_Table
        mvarIQueryGridSyle.IQueryTableStyle.QueryAverageBottomStyle = result.QueryAverageBottomStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryAverageRightBottomStyle = result.QueryAverageRightBottomStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryAverageRightStyle = result.QueryAverageRightStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryDifferenceBottomStyle = result.QueryDifferenceBottomStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryDifferenceRightBottomStyle = result.QueryDifferenceRightBottomStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryDifferenceRightStyle = result.QueryDifferenceRightStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryMaxStyle = result.QueryMaxStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryMinStyle = result.QueryMinStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryPercentInSeriesBottomStyle = result.QueryPercentInSeriesBottomStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryPercentInSeriesRightBottomStyle = result.QueryPercentInSeriesRightBottomStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryPercentInSeriesRightStyle = result.QueryPercentInSeriesRightStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryPercentInSetBottomStyle = result.QueryPercentInSetBottomStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryPercentInSetRightBottomStyle = result.QueryPercentInSetRightBottomStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryPercentInSetRightStyle = result.QueryPercentInSetRightStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryRankBottomStyle = result.QueryRankBottomStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryRankRightBottomStyle = result.QueryRankRightBottomStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryRankRightStyle = result.QueryRankRightStyle
        mvarIQueryGridSyle.IQueryTableStyle.QuerySumsBottomStyle = result.QuerySumsBottomStyle
        mvarIQueryGridSyle.IQueryTableStyle.QuerySumsRightBottomStyle = result.QuerySumsRightBottomStyle
        mvarIQueryGridSyle.IQueryTableStyle.QuerySumsRightStyle = result.QuerySumsRightStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryTableColumnHeaderStyle = result.QueryTableColumnHeaderStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryTableDataStyle = result.QueryTableDataStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryTableEmptyAreaStyle = result.QueryTableEmptyAreaStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryTableExtraColumnHeaderStyle = result.QueryTableExtraColumnHeaderStyle
        mvarIQueryGridSyle.IQueryTableStyle.QueryTableExtraRowHeaderStyle = result.QueryTableExtraRowHeaderStyle
        ' QueryTableResultsMode is copied into the model only; none of the style parsing below
        ' reads it.
        mvarIQueryGridSyle.IQueryTableStyle.QueryTableResultsMode = result.QueryTableResultsMode
        mvarIQueryGridSyle.IQueryTableStyle.QueryTableRowHeaderStyle = result.QueryTableRowHeaderStyle
        mvarIQueryGridSyle.IQueryTableStyle.QuerySubtotalStyle = result.QuerySubtotalStyle
        ' Any exception below is caught and its message shown. The style values copied above stay
        ' in place, but the remaining steps are skipped, including re-enabling the apply button.
        Try
            ' All style, repaint and sizing calls below act on the grid owned by
            ' mvarIQueryGridSyle.
            With mvarIQueryGridSyle.GridQueryControl
                ' Redraw is held off while many styles change, so the grid is not repainted once
                ' per style; the Finally block pairs this with EndUpdate even when a step throws.
                .BeginUpdate()
                ' The Finally exists so that an exception from ParseString, the repaint or sizing
                ' still ends the update before the outer Catch runs.
                Try
                ' Each style is applied only if the grid already defines a style of that name; a
                ' missing one is skipped silently, and no style is created.
                If .Styles("TableColumnHeaderStyle") IsNot Nothing Then
                    .Styles("TableColumnHeaderStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryTableColumnHeaderStyle)
                End If
                ' Grid style names here differ from the model property names (for example
                ' "DataStyle" for QueryTableDataStyle and "EmptyArea" for
                ' QueryTableEmptyAreaStyle), so renaming either side has to keep these pairings.
                If .Styles("TableRowHeaderStyle") IsNot Nothing Then
                    .Styles("TableRowHeaderStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryTableRowHeaderStyle)
                End If
                If .Styles("DataStyle") IsNot Nothing Then
                    .Styles("DataStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryTableDataStyle)
                End If
                If .Styles("TableExtraColumnHeaderStyle") IsNot Nothing Then
                    .Styles("TableExtraColumnHeaderStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryTableExtraColumnHeaderStyle)
                End If
                If .Styles("TableExtraRowHeaderStyle") IsNot Nothing Then
                    .Styles("TableExtraRowHeaderStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryTableExtraRowHeaderStyle)
                End If
                If .Styles("EmptyArea") IsNot Nothing Then
                    .Styles("EmptyArea").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryTableEmptyAreaStyle)
                End If
                ' From here on, each grid style name equals the model property name it is parsed
                ' from.
                If .Styles("QueryPercentInSeriesBottomStyle") IsNot Nothing Then
                    .Styles("QueryPercentInSeriesBottomStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryPercentInSeriesBottomStyle)
                End If
                If .Styles("QueryPercentInSeriesRightBottomStyle") IsNot Nothing Then
                    .Styles("QueryPercentInSeriesRightBottomStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryPercentInSeriesRightBottomStyle)
                End If
                If .Styles("QueryPercentInSeriesRightStyle") IsNot Nothing Then
                    .Styles("QueryPercentInSeriesRightStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryPercentInSeriesRightStyle)
                End If
                If .Styles("QueryPercentInSetBottomStyle") IsNot Nothing Then
                    .Styles("QueryPercentInSetBottomStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryPercentInSetBottomStyle)
                End If
                If .Styles("QueryPercentInSetRightBottomStyle") IsNot Nothing Then
                    .Styles("QueryPercentInSetRightBottomStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryPercentInSetRightBottomStyle)
                End If
                If .Styles("QueryPercentInSetRightStyle") IsNot Nothing Then
                    .Styles("QueryPercentInSetRightStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryPercentInSetRightStyle)
                End If
                If .Styles("QuerySumsBottomStyle") IsNot Nothing Then
                    .Styles("QuerySumsBottomStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QuerySumsBottomStyle)
                End If
                If .Styles("QuerySumsRightBottomStyle") IsNot Nothing Then
                    .Styles("QuerySumsRightBottomStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QuerySumsRightBottomStyle)
                End If
                If .Styles("QuerySumsRightStyle") IsNot Nothing Then
                    .Styles("QuerySumsRightStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QuerySumsRightStyle)
                End If
                If .Styles("QueryMaxStyle") IsNot Nothing Then
                    .Styles("QueryMaxStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryMaxStyle)
                End If
                If .Styles("QueryMinStyle") IsNot Nothing Then
                    .Styles("QueryMinStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryMinStyle)
                End If
                If .Styles("QueryAverageBottomStyle") IsNot Nothing Then
                    .Styles("QueryAverageBottomStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryAverageBottomStyle)
                End If
                If .Styles("QueryAverageRightBottomStyle") IsNot Nothing Then
                    .Styles("QueryAverageRightBottomStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryAverageRightBottomStyle)
                End If
                If .Styles("QueryAverageRightStyle") IsNot Nothing Then
                    .Styles("QueryAverageRightStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryAverageRightStyle)
                End If
                If .Styles("QueryRankBottomStyle") IsNot Nothing Then
                    .Styles("QueryRankBottomStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryRankBottomStyle)
                End If
                If .Styles("QueryRankRightBottomStyle") IsNot Nothing Then
                    .Styles("QueryRankRightBottomStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryRankRightBottomStyle)
                End If
                If .Styles("QueryRankRightStyle") IsNot Nothing Then
                    .Styles("QueryRankRightStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryRankRightStyle)
                End If
                If .Styles("QueryDifferenceBottomStyle") IsNot Nothing Then
                    .Styles("QueryDifferenceBottomStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryDifferenceBottomStyle)
                End If
                If .Styles("QueryDifferenceRightBottomStyle") IsNot Nothing Then
                    .Styles("QueryDifferenceRightBottomStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryDifferenceRightBottomStyle)
                End If
                If .Styles("QueryDifferenceRightStyle") IsNot Nothing Then
                    .Styles("QueryDifferenceRightStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QueryDifferenceRightStyle)
                End If
                ' The subtotal style is copied last above and parsed last here; the order of these
                ' blocks does not matter, since each one touches only its own style.
                If .Styles("QuerySubtotalStyle") IsNot Nothing Then
                    .Styles("QuerySubtotalStyle").ParseString(mvarIQueryGridSyle.IQueryTableStyle.QuerySubtotalStyle)
                End If

                ' The grid is repainted only after every named style has been re-parsed, so cells
                ' pick up the new definitions. This happens before auto-sizing because column
                ' widths depend on the styled content.
                gridSyle.TableResult.RepaintGrid(mvarIQueryGridSyle.GridQueryControl, "")
                ' Column indices run from 0 to Count - 1; a grid with 4 columns sizes columns 0,
                ' 1, 2 and 3, and a grid with no columns skips the loop.
                For A As Integer = 0 To .Cols.Count - 1
                    ' Each column is sized to its current content, which now reflects any font or
                    ' padding changes from the parsed styles.
                    .AutoSizeCol(A)
                Next
                Finally
                ' This runs on both the success and the failure path, so redraw is always turned
                ' back on.
                .EndUpdate()
                End Try
            End With
            ' This runs only after the grid has been fully updated and redraw has resumed.
            InitialiseSelectedItem()
            ' The apply-header label becomes available only on this success path.
            LabelApplyHeader.Enabled = True
        Catch ex As Exception
            ' The exception stops here after its message is shown, so the click handler never
            ' rethrows and callers see no failure.
            MessageBox.Show(ex.Message)
        End Try

    End Sub

End Class
End Namespace
