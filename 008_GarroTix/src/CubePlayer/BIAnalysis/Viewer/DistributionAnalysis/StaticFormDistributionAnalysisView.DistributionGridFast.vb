' Builds a compact distribution grid for one measure by copying only that measure's cells from a
' full query result grid, along with their row and column headers. The routine first clears the
' target grid. It then resolves three cell styles (row header, column header and data), taking
' each from the source grid or building a default. Next it branches on the result's measure axis
' position. Each branch makes two passes over the source data area that lies between the fixed
' headers and the trailing sum rows and columns: one counts matching lines to size the target, the
' other copies matching numeric cells packed toward the left. Both branches finish by copying
' headers, adjusting row heights, enabling header merging and autosizing the columns.
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace CubePlayer.BIAnalysis.Viewer.DistributionAnalysis
Partial Public Class StaticFormDistributionAnalysisView
    Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region " FastGridHelpers "
    ''' <summary>
    ''' The target grid is reset and fully rebuilt. Every range is taken from Me.QueryTableResult
    ''' (fixed, sum and data counts) rather than from the grids, so that object must already
    ''' describe the source grid.
    ''' </summary>
    Private Sub PrepareDistibutionGridFast(ByRef MyMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure, ByRef MySourceGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByRef MyTargetGrid As C1.Win.C1FlexGrid.C1FlexGrid)
        ' Clearing failures are swallowed, so the rebuild below still runs on whatever state the
        ' target grid is in.
        Try
            'Temizle
            GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridHelperClass.ClearGrid(MyTargetGrid)
            GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridHelperClass.ClearGridStyles(MyTargetGrid)
            MyTargetGrid.Styles.Highlight.Clear(StyleElementFlags.All)
            MyTargetGrid.Styles.EmptyArea.BackColor = Color.LightSteelBlue
        Catch ex As Exception
        End Try

        ' Each style is taken from the source grid when it has one by that name and added to the
        ' target as a new style based on it. Otherwise a default is created in the target, using
        ' the source grid's font.
        Dim olduTableRowHeaderStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
        Dim olduTableColumnHeaderStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
        Dim olduDataStyle As C1.Win.C1FlexGrid.CellStyle = Nothing

        'Styles
        If Not MySourceGrid.Styles("TableRowHeaderStyle") Is Nothing Then olduTableRowHeaderStyle = MySourceGrid.Styles("TableRowHeaderStyle")
        If olduTableRowHeaderStyle Is Nothing Then
            olduTableRowHeaderStyle = MyTargetGrid.Styles.Add("TableRowHeaderStyle")
            olduTableRowHeaderStyle.Font = New Font(MySourceGrid.Font, FontStyle.Regular)
            olduTableRowHeaderStyle.BackColor = SystemColors.ControlLight
            olduTableRowHeaderStyle.ForeColor = SystemColors.ControlText
            olduTableRowHeaderStyle.TextAlign = TextAlignEnum.CenterCenter
        Else
            ' Adding with a base style gives the target grid its own style under the same name,
            ' based on the source one.
            olduTableRowHeaderStyle = MyTargetGrid.Styles.Add("TableRowHeaderStyle", olduTableRowHeaderStyle)
        End If

        If Not MySourceGrid.Styles("TableColumnHeaderStyle") Is Nothing Then olduTableColumnHeaderStyle = MySourceGrid.Styles("TableColumnHeaderStyle")
        If olduTableColumnHeaderStyle Is Nothing Then
            olduTableColumnHeaderStyle = MyTargetGrid.Styles.Add("TableColumnHeaderStyle")
            olduTableColumnHeaderStyle.Font = New Font(MySourceGrid.Font, FontStyle.Regular)
            olduTableColumnHeaderStyle.BackColor = SystemColors.ControlLight
            olduTableColumnHeaderStyle.ForeColor = SystemColors.ControlText
            olduTableColumnHeaderStyle.TextAlign = TextAlignEnum.LeftCenter
        Else
            olduTableColumnHeaderStyle = MyTargetGrid.Styles.Add("TableColumnHeaderStyle", olduTableColumnHeaderStyle)
        End If

        ' A measure-specific style wins over the generic one. For a measure captioned Sales, a
        ' source style named Sales_MeasureStyle is used even when DataStyle also exists. Either
        ' way the target copy is named DataStyle.
        If Not MySourceGrid.Styles("DataStyle") Is Nothing Then olduDataStyle = MySourceGrid.Styles("DataStyle")
        If Not MySourceGrid.Styles(MyMeasure.MeasureCaption & "_MeasureStyle") Is Nothing Then olduDataStyle = MySourceGrid.Styles(MyMeasure.MeasureCaption & "_MeasureStyle")
        If olduDataStyle Is Nothing Then
            olduDataStyle = MyTargetGrid.Styles.Add("DataStyle")
            olduDataStyle.Font = New Font(MySourceGrid.Font, FontStyle.Regular)
            olduDataStyle.BackColor = Color.White
            olduDataStyle.ForeColor = SystemColors.ControlText
            olduDataStyle.TextAlign = TextAlignEnum.RightCenter
            olduDataStyle.Border.Color = SystemColors.Control
        Else
            olduDataStyle = MyTargetGrid.Styles.Add("DataStyle", olduDataStyle)
        End If

        ' In Top, the target keeps every data row and only the columns whose cells carry the
        ' measure. Left is the transpose: it keeps every data column and only the matching rows.
        Select Case Me.QueryTableResult.MeasureAxisPosition
            Case QueryContext.StaticMeasureAxisPosition.Top
                Dim myFixedRowCount As Integer = Me.QueryTableResult.FixedRowCount
                Dim myFixedColumnCount As Integer = Me.QueryTableResult.FixedColumnCount

                With MyTargetGrid
                    .Redraw = False

                    Dim myDataHeight As Integer = 0
                    Dim myActualRowIndex As Integer = 0
                    Dim i As Integer
                    Dim j As Integer

                    ' Sizing pass: only the first data row (index FixedRowCount) is inspected, and
                    ' a column counts when that cell's measure name matches. Example: 10 source
                    ' columns with 2 fixed and 1 sum column scans columns 2 to 8; if three of them
                    ' carry the measure, the target gets 2 + 3 = 5 columns.
                    For i = Me.QueryTableResult.FixedColumnCount To (MySourceGrid.Cols.Count - Me.QueryTableResult.SumColumnCount - 1)
                        Dim MyCurrentMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Nothing
                        If Not MySourceGrid.GetUserData(myFixedRowCount, i) Is Nothing AndAlso MySourceGrid.GetUserData(myFixedRowCount, i).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell) Then
                            MyCurrentMeasure = Me.QueryTableResult.GetFastQueryMeasure(MySourceGrid, myFixedRowCount, i)
                        End If

                        If Not MyCurrentMeasure Is Nothing AndAlso MyCurrentMeasure.MeasureName.Equals(MyMeasure.MeasureName) Then myDataHeight += 1
                    Next

                    ' The data row count excludes the source grid's own fixed rows and the
                    ' trailing sum rows. For example, 20 rows with 2 fixed and 1 sum row give 17,
                    ' so the target holds 2 + 17 = 19 rows when the result also reports 2 fixed
                    ' rows.
                    myActualRowIndex = (MySourceGrid.Rows.Count - Me.QueryTableResult.SumRowCount - MySourceGrid.Rows.Fixed)
                    .Cols.Count = Me.QueryTableResult.FixedColumnCount + myDataHeight
                    .Rows.Count = Me.QueryTableResult.FixedRowCount + myActualRowIndex
                    .Cols.Fixed = Me.QueryTableResult.FixedColumnCount
                    .Rows.Fixed = Me.QueryTableResult.FixedRowCount

                    ' The target layout is recorded in the form's fields: both fixed counts, the
                    ' matched column count and the data row count.
                    Me.mvarFixedColumnCount = Me.QueryTableResult.FixedColumnCount
                    Me.mvarFixedRowCount = Me.QueryTableResult.FixedRowCount
                    Me.mvarColumnCount = myDataHeight
                    Me.mvarRowCount = myActualRowIndex

                    Dim myCurrentRowIndex As Integer = Me.QueryTableResult.FixedRowCount
                    Dim mycurrentColIndex As Integer = Me.QueryTableResult.FixedColumnCount

                    ' Fill pass: each source data row maps to the target row at the same index.
                    ' Its matching numeric cells are packed into consecutive target columns
                    ' starting right after the fixed columns, with mycurrentColIndex reset for
                    ' every row.
                    For j = Me.QueryTableResult.FixedRowCount To (MySourceGrid.Rows.Count - Me.QueryTableResult.SumRowCount - 1)
                        mycurrentColIndex = Me.QueryTableResult.FixedColumnCount
                        For i = Me.QueryTableResult.FixedColumnCount To (MySourceGrid.Cols.Count - Me.QueryTableResult.SumColumnCount - 1)
                            Dim ActualCell As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell = Nothing
                            Dim MyCurrentMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Nothing
                            ' Only user data of exactly type QueryStaticReportCell qualifies. Any
                            ' other object leaves ActualCell empty, so the cell is skipped.
                            If Not MySourceGrid.GetUserData(j, i) Is Nothing AndAlso MySourceGrid.GetUserData(j, i).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell) Then ActualCell = DirectCast(MySourceGrid.GetUserData(j, i), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)
                            If Not ActualCell Is Nothing Then MyCurrentMeasure = Me.QueryTableResult.GetFastQueryMeasure(MySourceGrid, j, i)

                            If Not MyCurrentMeasure Is Nothing AndAlso MyCurrentMeasure.MeasureName.Equals(MyMeasure.MeasureName) AndAlso MyCurrentMeasure.IsNumeric Then
                                'Önceki versiyonla uyumlu olması için her bir satır için ad girilmesini sağla..
                                If .Item(0, mycurrentColIndex) Is Nothing Then
                                    ' Header cells of a target column are copied once, from the
                                    ' first source column that lands in it. This is detected by
                                    ' row 0 of that target column still being empty.
                                    For jx As Integer = 0 To (Me.QueryTableResult.FixedRowCount - 1)
                                        .Item(jx, mycurrentColIndex) = MySourceGrid.Item(jx, i)
                                        .SetCellStyle(jx, mycurrentColIndex, MySourceGrid.GetCellStyle(jx, i))
                                        .SetUserData(jx, mycurrentColIndex, MySourceGrid.GetUserData(jx, i))
                                    Next
                                End If
                                ' The stored value is the report cell's CellValue, not the source
                                ' grid's displayed item. The report cell itself travels along as
                                ' user data.
                                .Item(myCurrentRowIndex, mycurrentColIndex) = ActualCell.CellValue
                                .SetUserData(myCurrentRowIndex, mycurrentColIndex, MySourceGrid.GetUserData(j, i))
                                .SetCellStyle(myCurrentRowIndex, mycurrentColIndex, olduDataStyle)
                                mycurrentColIndex += 1
                            End If
                        Next
                        myCurrentRowIndex += 1
                    Next

                    ' Row headers are copied from the same indices in the source. This lines up
                    ' because this branch never skips or reorders rows.
                    If Me.QueryTableResult.FixedColumnCount > 0 Then
                        For i = 0 To (Me.QueryTableResult.FixedColumnCount - 1)
                            For j = 0 To (Me.QueryTableResult.FixedRowCount + Me.QueryTableResult.RowCount - 1)
                                .Item(j, i) = MySourceGrid.Item(j, i)
                                .SetCellStyle(j, i, MySourceGrid.GetCellStyle(j, i))
                                .SetUserData(j, i, MySourceGrid.GetUserData(j, i))
                            Next
                        Next
                    End If

                    .AllowSorting = AllowSortingEnum.None

                    ' Sonra Çizgileri düzelt
                    '1
                    If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                        ' The top-left corner block gets the row header style. It is assigned only
                        ' when the range's current style differs from it.
                        Dim mycellrangex As C1.Win.C1FlexGrid.CellRange = .GetCellRange(0, 0, .Rows.Fixed - 1, .Cols.Fixed - 1)
                        If Not mycellrangex.StyleNew.Equals(olduTableRowHeaderStyle) Then mycellrangex.Style = olduTableRowHeaderStyle
                    End If
                    '2
                    If MyTargetGrid.Font.Height < olduTableRowHeaderStyle.Font.Height AndAlso Me.QueryTableResult.FixedRowCount > 0 Then
                        ' Header rows grow to the row header font height plus 2, but only when
                        ' that font is taller than the grid's own font.
                        For x As Integer = 0 To Me.QueryTableResult.FixedRowCount - 1
                            .Rows(x).Height = olduTableRowHeaderStyle.Font.Height + 2
                        Next
                    End If
                    '3 
                    If MyTargetGrid.Font.Height < olduTableColumnHeaderStyle.Font.Height AndAlso Me.QueryTableResult.FixedColumnCount > 0 AndAlso Me.QueryTableResult.RowCount > 0 Then
                        ' Data rows take the column header font height plus 2 when that font is
                        ' taller than the grid font.
                        For x As Integer = Me.QueryTableResult.FixedRowCount To (.Rows.Count - 1)
                            .Rows(x).Height = olduTableColumnHeaderStyle.Font.Height + 2
                        Next
                    End If
                    '4
                    If MyTargetGrid.Font.Height < olduDataStyle.Font.Height AndAlso olduDataStyle.Font.Height > olduTableRowHeaderStyle.Font.Height AndAlso Me.QueryTableResult.ColumnCount > 0 AndAlso Me.QueryTableResult.RowCount > 0 Then
                        ' This step runs after step 3 and overrides it when the data font is
                        ' taller than both the grid font and the row header font.
                        For x As Integer = Me.QueryTableResult.FixedRowCount To .Rows.Count - 1
                            .Rows(x).Height = olduDataStyle.Font.Height + 2
                        Next
                    End If
                    ' Merging is limited to fixed cells and then switched on for every fixed row
                    ' and column, so adjacent equal header captions merge into one span.
                    .AllowMerging = AllowMergingEnum.FixedOnly

                    For i = 0 To .Cols.Fixed - 1
                        .Cols(i).AllowMerging = True
                    Next
                    For j = 0 To .Rows.Fixed - 1
                        .Rows(j).AllowMerging = True
                    Next

                    ' Columns are autosized last, after all content, styles and row heights are in
                    ' place.
                    For i = 0 To .Cols.Count - 1
                        .AutoSizeCol(i)
                    Next

                    ' Redraw has been off since the start of the branch, so all the bulk updates
                    ' repaint once here.
                    .Redraw = True
                End With
            ' Mirrors the Top branch with rows and columns swapped: measures are identified per
            ' row, and every data column is kept.
            Case QueryContext.StaticMeasureAxisPosition.Left
                Dim myFixedRowCount As Integer = Me.QueryTableResult.FixedRowCount
                Dim myFixedColumnCount As Integer = Me.QueryTableResult.FixedColumnCount

                Dim MyDoldurulduMu As Boolean = False

                With MyTargetGrid
                    .Redraw = False

                    Dim myDataHeight As Integer = 0
                    Dim myActualColumnIndex As Integer = 0
                    Dim i As Integer
                    Dim j As Integer

                    ' Sizing pass: only the first data column is inspected in each row. For
                    ' example, if 4 scanned rows carry the measure there, the target gets
                    ' FixedRowCount + 4 rows.
                    For j = Me.QueryTableResult.FixedRowCount To (MySourceGrid.Rows.Count - Me.QueryTableResult.SumRowCount - 1)
                        Dim MyCurrentMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Nothing
                        If Not MySourceGrid.GetUserData(j, myFixedColumnCount) Is Nothing AndAlso MySourceGrid.GetUserData(j, myFixedColumnCount).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell) Then
                            MyCurrentMeasure = Me.QueryTableResult.GetFastQueryMeasure(MySourceGrid, j, myFixedColumnCount)
                        End If

                        If Not MyCurrentMeasure Is Nothing AndAlso MyCurrentMeasure.MeasureName.Equals(MyMeasure.MeasureName) Then myDataHeight += 1
                    Next

                    ' Every data column between the fixed and sum columns is kept. For example, 10
                    ' columns with 2 fixed and 1 sum column keep 7.
                    myActualColumnIndex = (MySourceGrid.Cols.Count - Me.QueryTableResult.SumColumnCount - Me.QueryTableResult.FixedColumnCount)
                    .Cols.Count = Me.QueryTableResult.FixedColumnCount + myActualColumnIndex
                    .Rows.Count = Me.QueryTableResult.FixedRowCount + myDataHeight
                    .Cols.Fixed = Me.QueryTableResult.FixedColumnCount
                    .Rows.Fixed = Me.QueryTableResult.FixedRowCount

                    Me.mvarFixedColumnCount = Me.QueryTableResult.FixedColumnCount
                    Me.mvarFixedRowCount = Me.QueryTableResult.FixedRowCount
                    Me.mvarColumnCount = myActualColumnIndex
                    Me.mvarRowCount = myDataHeight

                    Dim myCurrentRowIndex As Integer = Me.QueryTableResult.FixedRowCount
                    Dim mycurrentColIndex As Integer = Me.QueryTableResult.FixedColumnCount

                    ' Unlike Top, the target row only advances when MyDoldurulduMu shows that the
                    ' source row wrote at least one cell, so rows without the measure leave no
                    ' gap.
                    For j = Me.QueryTableResult.FixedRowCount To (MySourceGrid.Rows.Count - Me.QueryTableResult.SumRowCount - 1)
                        mycurrentColIndex = Me.QueryTableResult.FixedColumnCount
                        MyDoldurulduMu = False
                        For i = Me.QueryTableResult.FixedColumnCount To (MySourceGrid.Cols.Count - Me.QueryTableResult.SumColumnCount - 1)
                            Dim ActualCell As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell = Nothing
                            Dim MyCurrentMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Nothing
                            If Not MySourceGrid.GetUserData(j, i) Is Nothing AndAlso MySourceGrid.GetUserData(j, i).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell) Then ActualCell = DirectCast(MySourceGrid.GetUserData(j, i), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)
                            If Not ActualCell Is Nothing Then MyCurrentMeasure = Me.QueryTableResult.GetFastQueryMeasure(MySourceGrid, j, i)

                            If Not MyCurrentMeasure Is Nothing AndAlso MyCurrentMeasure.MeasureName.Equals(MyMeasure.MeasureName) AndAlso MyCurrentMeasure.IsNumeric Then
                                ' The row header is copied once per target row, when that row's
                                ' first cell is still empty.
                                If .Item(myCurrentRowIndex, 0) Is Nothing Then
                                    For jx As Integer = 0 To (Me.QueryTableResult.FixedColumnCount - 1)
                                        .Item(myCurrentRowIndex, jx) = MySourceGrid.Item(j, jx)
                                        .SetCellStyle(myCurrentRowIndex, jx, MySourceGrid.GetCellStyle(j, jx))
                                        .SetUserData(myCurrentRowIndex, jx, MySourceGrid.GetUserData(j, jx))
                                    Next
                                End If

                                ' Here the value is the source grid's item, not CellValue as in
                                ' the Top branch.
                                .Item(myCurrentRowIndex, mycurrentColIndex) = MySourceGrid.Item(j, i)
                                .SetUserData(myCurrentRowIndex, mycurrentColIndex, MySourceGrid.GetUserData(j, i))
                                .SetCellStyle(myCurrentRowIndex, mycurrentColIndex, olduDataStyle)
                                If Not MyDoldurulduMu Then MyDoldurulduMu = True
                                mycurrentColIndex += 1
                            End If
                        Next
                        If MyDoldurulduMu Then myCurrentRowIndex += 1
                    Next

                    ' Column headers are copied from the same column indices in the source, across
                    ' FixedColumnCount + ColumnCount columns, since this branch keeps data columns
                    ' in their original order.
                    If Me.QueryTableResult.FixedRowCount > 0 Then
                        For j = 0 To Me.QueryTableResult.FixedRowCount - 1
                            For i = Me.QueryTableResult.FixedColumnCount To (Me.QueryTableResult.FixedColumnCount + Me.QueryTableResult.ColumnCount - 1)
                                .Item(j, i) = MySourceGrid.Item(j, i)
                                .SetCellStyle(j, i, MySourceGrid.GetCellStyle(j, i))
                                .SetUserData(j, i, MySourceGrid.GetUserData(j, i))
                            Next
                        Next
                    End If

                    .AllowSorting = AllowSortingEnum.None

                    ' Sonra Çizgileri düzelt
                    '1
                    If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                        ' Header styling, row heights, merging and autosizing from here on follow
                        ' the same steps and conditions as the Top branch.
                        Dim mycellrangex As C1.Win.C1FlexGrid.CellRange = .GetCellRange(0, 0, .Rows.Fixed - 1, .Cols.Fixed - 1)
                        If Not mycellrangex.StyleNew.Equals(olduTableRowHeaderStyle) Then mycellrangex.Style = olduTableRowHeaderStyle
                    End If
                    '2
                    If MyTargetGrid.Font.Height < olduTableRowHeaderStyle.Font.Height AndAlso Me.QueryTableResult.FixedRowCount > 0 Then
                        For x As Integer = 0 To Me.QueryTableResult.FixedRowCount - 1
                            .Rows(x).Height = olduTableRowHeaderStyle.Font.Height + 2
                        Next
                    End If
                    '3 
                    If MyTargetGrid.Font.Height < olduTableColumnHeaderStyle.Font.Height AndAlso Me.QueryTableResult.FixedColumnCount > 0 AndAlso Me.QueryTableResult.RowCount > 0 Then
                        ' As in Top, step 4 below can override these heights when the data font is
                        ' the tallest.
                        For x As Integer = Me.QueryTableResult.FixedRowCount To (.Rows.Count - 1)
                            .Rows(x).Height = olduTableColumnHeaderStyle.Font.Height + 2
                        Next
                    End If
                    '4
                    If MyTargetGrid.Font.Height < olduDataStyle.Font.Height AndAlso olduDataStyle.Font.Height > olduTableRowHeaderStyle.Font.Height AndAlso Me.QueryTableResult.ColumnCount > 0 AndAlso Me.QueryTableResult.RowCount > 0 Then
                        For x As Integer = Me.QueryTableResult.FixedRowCount To .Rows.Count - 1
                            .Rows(x).Height = olduDataStyle.Font.Height + 2
                        Next
                    End If
                    .AllowMerging = AllowMergingEnum.FixedOnly

                    For i = 0 To .Cols.Fixed - 1
                        .Cols(i).AllowMerging = True
                    Next
                    For j = 0 To .Rows.Fixed - 1
                        .Rows(j).AllowMerging = True
                    Next

                    For i = 0 To .Cols.Count - 1
                        .AutoSizeCol(i)
                    Next

                    ' Repainting resumes only after the whole Left layout is built.
                    .Redraw = True
                End With
        End Select
    End Sub
#End Region

End Class
End Namespace
