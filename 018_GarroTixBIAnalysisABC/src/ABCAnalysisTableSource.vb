''' <summary>
''' Shows an ABC analysis as an outlined C1FlexGrid table inside the header panel of its base
''' control. A caller passes PrepareGrid an array of ABCAnalysisTableCell items and the summary that
''' holds the A, B and C segment counts and percentages. PrepareGrid keeps the summary, builds
''' colour-coded styles and fills one grid row per cell, tagging each cell object with its segment.
''' It then adds sum subtotals that form a grand total and one node row per segment. MeasureFormat
''' must be set before PrepareGrid, because the value styles copy it when they are created.
''' Recalculate fits the grid into the panel rectangle the base class computes, and a change to
''' ShowHeaders triggers it.
''' </summary>
Public Class ABCAnalysisTableSource
    Inherits GarroTix.Controls.ControlBase.SuperHeaderControl

#Region " Private global variables "
    ''' <summary>
    ''' ShowHeaders reads this flag, and Recalculate passes it to the base layout.
    ''' </summary>
    Protected mvarShowHeaders As Boolean
    Protected mvarShowTooltip As Boolean
    Protected mvarShowMenu As Boolean
#End Region

#Region " Constants "
    ''' <summary>
    ''' Grid column indexes. Column 0 is never filled with data and stays empty in every row. That
    ''' lets the first Subtotal call in PrepareGrid group all rows into one grand total, and the
    ''' column also carries the outline tree.
    ''' </summary>
    Protected Const FIELD_SUBTOTAL As Integer = 0
    Protected Const FIELD_SEGMENT As Integer = 1
    Protected Const FIELD_NAME As Integer = 2
    Protected Const FIELD_VALUE As Integer = 3
    Protected Const FIELD_PERCENTAGE As Integer = 4
#End Region

#Region " Private global variables "
    ''' <summary>
    ''' PrepareGrid sets this, and the node-labelling pass reads it back through the
    ''' ABCAnalysisSummary property. It is Nothing until the first PrepareGrid call with a non-empty
    ''' array.
    ''' </summary>
    Private mvarABCAnalysisSummary As ABCAnalysisSummary
#End Region

    ''' <summary>
    ''' Number format for value cells and value subtotals. Styles copy it when PrepareGrid creates
    ''' them, so a later change does not reformat an existing grid. For example, "#,##0.00" would
    ''' show 1234.5 as 1,234.50.
    ''' </summary>
    Public MeasureFormat As String = ""
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The base class lays out the header and computes mvarPanelRect, and then the grid is
    ''' stretched over that rectangle. The method exits early when there is no grid to place.
    ''' </summary>
    Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
        MyBase.Recalculate(mvarShowHeaders)

        If Me.GridQueryResults Is Nothing Then Exit Sub

        Dim P As Point = New Point(mvarPanelRect.Left, mvarPanelRect.Top)
        Dim S As Size = New Size(mvarPanelRect.Width, mvarPanelRect.Height)
        Me.GridQueryResults.Location = P
        Me.GridQueryResults.Size = S
    End Sub

#Region " Properties "
    Public Overridable Property ShowHeaders() As Boolean
        Get
            Return mvarShowHeaders
        End Get
        Set(ByVal Value As Boolean)
            ' The layout is redone only on a real change, so assigning the same value again does
            ' nothing.
            If mvarShowHeaders <> Value Then
                mvarShowHeaders = Value
                Recalculate()
            End If
        End Set
    End Property

    Public Overridable Property ShowMenu() As Boolean
        Get
            Return mvarShowMenu
        End Get
        Set(ByVal Value As Boolean)
            mvarShowMenu = Value
        End Set
    End Property

    Public Overridable Property ShowToolTip() As Boolean
        Get
            Return mvarShowTooltip
        End Get
        Set(ByVal Value As Boolean)
            mvarShowTooltip = Value
        End Set
    End Property

    ''' <summary>
    ''' The caption lives in SHTitle's text rather than in a field, so reading it returns whatever
    ''' that control currently shows.
    ''' </summary>
    Public Overridable Property Caption() As String
        Get
            Return SHTitle.Text
        End Get
        Set(ByVal Value As String)
            SHTitle.Text = Value
        End Set
    End Property

    Public ReadOnly Property ABCAnalysisSummary() As ABCAnalysisSummary
        Get
            Return mvarABCAnalysisSummary
        End Get
    End Property

    ''' <summary>
    ''' Exposes the grid itself so callers can read or adjust it after PrepareGrid.
    ''' </summary>
    Public ReadOnly Property GridQueryControl() As C1.Win.C1FlexGrid.C1FlexGrid
        Get
            Return GridQueryResults
        End Get
    End Property
#End Region

#Region " Binding "
    ''' <summary>
    ''' Rebuilds the grid in three update passes: layout and styles, then the row fill, then
    ''' subtotals and labels. Array element i goes to grid row i+1 because row 0 holds the headers.
    ''' A Nothing or empty array leaves the grid and the stored summary untouched. The cell objects
    ''' are modified, because each one gets its SegmentType set.
    ''' </summary>
    Friend Sub PrepareGrid(ByRef MyDataArray As Array, ByRef MyABCAnalysisSummary As ABCAnalysisSummary)

        If MyDataArray Is Nothing Then Exit Sub
        If MyDataArray.Length <= 0 Then Exit Sub

        mvarABCAnalysisSummary = MyABCAnalysisSummary

        Dim mvarCellStyle As C1.Win.C1FlexGrid.CellStyle
        Dim mvarStyleA, mvarStyleB, mvarStyleC, mvarStyleAP, mvarStyleBP, mvarStyleCP As C1.Win.C1FlexGrid.CellStyle

        ' Clearing first removes the old contents before the row and column counts are reset.
        GridQueryResults.Clear()
        With Me.GridQueryResults
            .BeginUpdate()

            ' Header style for row 0. The same Honeydew back colour is used for the subtotal rows,
            ' so headers and totals look alike.
            mvarCellStyle = .Styles.Add("RowHeaderStyle")
            mvarCellStyle.Font = New System.Drawing.Font(.Font, FontStyle.Regular)
            mvarCellStyle.BackColor = Color.Honeydew
            mvarCellStyle.ForeColor = SystemColors.ControlText
            mvarCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
            mvarCellStyle.Border.Color = System.Drawing.SystemColors.ControlDark


            ' Each segment's value style shares its back colour with the matching percentage style
            ' (AP, BP, CP); only the number format differs.
            mvarStyleA = .Styles.Add("AStyle")
            mvarStyleA.Font = New System.Drawing.Font(.Font, Drawing.FontStyle.Regular)
            mvarStyleA.BackColor = Color.LightBlue
            mvarStyleA.ForeColor = SystemColors.ControlText
            mvarStyleA.Border.Color = System.Drawing.SystemColors.ControlDark
            mvarStyleA.Format = MeasureFormat

            mvarStyleB = .Styles.Add("BStyle")
            mvarStyleB.Font = New System.Drawing.Font(.Font, Drawing.FontStyle.Regular)
            mvarStyleB.BackColor = Color.Moccasin
            mvarStyleB.ForeColor = SystemColors.ControlText
            mvarStyleB.Border.Color = System.Drawing.SystemColors.ControlDark
            mvarStyleB.Format = MeasureFormat

            mvarStyleC = .Styles.Add("CStyle")
            mvarStyleC.Font = New System.Drawing.Font(.Font, Drawing.FontStyle.Regular)
            mvarStyleC.BackColor = Color.LightGray
            mvarStyleC.ForeColor = SystemColors.ControlText
            mvarStyleC.Border.Color = System.Drawing.SystemColors.ControlDark
            mvarStyleC.Format = MeasureFormat


            ' Percentage styles format a fraction, so 0.1234 is shown as 12.34%.
            mvarStyleAP = .Styles.Add("AStyleP")
            mvarStyleAP.Font = New System.Drawing.Font(.Font, Drawing.FontStyle.Regular)
            mvarStyleAP.BackColor = Color.LightBlue
            mvarStyleAP.ForeColor = SystemColors.ControlText
            mvarStyleAP.Border.Color = System.Drawing.SystemColors.ControlDark
            mvarStyleAP.Format = "0.00%"

            mvarStyleBP = .Styles.Add("BStyleP")
            mvarStyleBP.Font = New System.Drawing.Font(.Font, Drawing.FontStyle.Regular)
            mvarStyleBP.BackColor = Color.Moccasin
            mvarStyleBP.ForeColor = SystemColors.ControlText
            mvarStyleBP.Border.Color = System.Drawing.SystemColors.ControlDark
            mvarStyleBP.Format = "0.00%"

            mvarStyleCP = .Styles.Add("CStyleP")
            mvarStyleCP.Font = New System.Drawing.Font(.Font, Drawing.FontStyle.Regular)
            mvarStyleCP.BackColor = Color.LightGray
            mvarStyleCP.ForeColor = SystemColors.ControlText
            mvarStyleCP.Border.Color = System.Drawing.SystemColors.ControlDark
            mvarStyleCP.Format = "0.00%"

            ' Five columns match the FIELD_ constants. The three leftmost columns are fixed, which
            ' lets them merge, and one fixed row holds the headers.
            .Cols.Count = 5
            ' One row per array element plus the header row. For example, 20 cells give 21 rows
            ' before the subtotals add more.
            .Rows.Count = MyDataArray.Length + 1
            .Cols.Fixed = 3
            .Rows.Fixed = 1

            .Cols(FIELD_VALUE).Format = MeasureFormat

            .EndUpdate()
        End With

        With Me.GridQueryResults
            .BeginUpdate()


            ' An exception stops the fill, ends the update and is passed on to the caller; merging,
            ' subtotals and sizing do not run.
            Try
                ' Column FIELD_SUBTOTAL gets no header text, matching its empty data cells.
                .Item(0, FIELD_SEGMENT) = "Segment"
                .Item(0, FIELD_NAME) = "Display Name"
                .Item(0, FIELD_VALUE) = "Value"
                .Item(0, FIELD_PERCENTAGE) = "Percentage"

                .SetCellStyle(0, FIELD_SEGMENT, mvarCellStyle)
                .SetCellStyle(0, FIELD_NAME, mvarCellStyle)
                .SetCellStyle(0, FIELD_VALUE, mvarCellStyle)
                .SetCellStyle(0, FIELD_PERCENTAGE, mvarCellStyle)


                Dim mvarABCAnalysisTableCell As ABCAnalysisTableCell
                Dim i As Integer
                ' The index serves both as the grid row offset and in the segment test, so the
                ' band boundaries below count from index 0.
                For i = MyDataArray.GetLowerBound(0) To MyDataArray.GetUpperBound(0)

                    mvarABCAnalysisTableCell = CType(MyDataArray.GetValue(i), ABCAnalysisTableCell)

                    ' A Nothing element leaves its row empty and unstyled. It still counts toward
                    ' the segment boundaries, because they are tested on the index.
                    If Not mvarABCAnalysisTableCell Is Nothing Then

                        .Item(i + 1, FIELD_SEGMENT) = ""

                        ' With SegmentNumber_A = 2 and SegmentNumber_B = 3, indexes 0 to 2 are A
                        ' (three rows), 3 to 5 are B (three rows), and 6 onward are C. Because the
                        ' test is <=, the A band holds SegmentNumber_A + 1 rows.
                        If i <= MyABCAnalysisSummary.SegmentNumber_A Then
                            .Item(i + 1, FIELD_SEGMENT) = "A"
                            mvarABCAnalysisTableCell.SegmentType = ABCSegmentTypeEnum.ABCSegment_A
                            .SetCellStyle(i + 1, FIELD_SEGMENT, mvarStyleA)
                            .SetCellStyle(i + 1, FIELD_NAME, mvarStyleA)
                            .SetCellStyle(i + 1, FIELD_VALUE, mvarStyleA)
                            .SetCellStyle(i + 1, FIELD_PERCENTAGE, mvarStyleAP)
                        ElseIf i > MyABCAnalysisSummary.SegmentNumber_A AndAlso i <= (MyABCAnalysisSummary.SegmentNumber_B + MyABCAnalysisSummary.SegmentNumber_A) Then
                            .Item(i + 1, FIELD_SEGMENT) = "B"
                            mvarABCAnalysisTableCell.SegmentType = ABCSegmentTypeEnum.ABCSegment_B
                            .SetCellStyle(i + 1, FIELD_SEGMENT, mvarStyleB)
                            .SetCellStyle(i + 1, FIELD_NAME, mvarStyleB)
                            .SetCellStyle(i + 1, FIELD_VALUE, mvarStyleB)
                            .SetCellStyle(i + 1, FIELD_PERCENTAGE, mvarStyleBP)
                        Else
                            .Item(i + 1, FIELD_SEGMENT) = "C"
                            mvarABCAnalysisTableCell.SegmentType = ABCSegmentTypeEnum.ABCSegment_C
                            .SetCellStyle(i + 1, FIELD_SEGMENT, mvarStyleC)
                            .SetCellStyle(i + 1, FIELD_NAME, mvarStyleC)
                            .SetCellStyle(i + 1, FIELD_VALUE, mvarStyleC)
                            .SetCellStyle(i + 1, FIELD_PERCENTAGE, mvarStyleCP)
                        End If

                        ' Value and Percentage are copied as they are; their display format comes
                        ' from the styles set above.
                        .Item(i + 1, FIELD_NAME) = mvarABCAnalysisTableCell.Caption
                        .Item(i + 1, FIELD_VALUE) = mvarABCAnalysisTableCell.Value
                        .Item(i + 1, FIELD_PERCENTAGE) = mvarABCAnalysisTableCell.Percentage
                    End If
                Next
            Catch ex As Exception
                .EndUpdate()
                Throw
            End Try

            ' Subtotal groups consecutive rows with equal keys, so the rows must stay in their
            ' filled order.
            .AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
            ' Custom merging applies only where a column allows it. Here only the fixed columns
            ' do, so repeated segment letters in column 1 join into one cell per band.
            .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom

            For i As Integer = 0 To (.Cols.Fixed - 1)
                .Cols(i).AllowMerging = True
            Next

            For i As Integer = 0 To (.Cols.Count - 1)
                .AutoSizeCol(i)
            Next

            .EndUpdate()
        End With

        With Me.GridQueryResults
            .BeginUpdate()

            'tree
            .Tree.Column = 0
            ' The outline tree uses column 0, and each node row is placed above the rows it
            ' totals.
            .SubtotalPosition = C1.Win.C1FlexGrid.SubtotalPositionEnum.AboveData

            'subtotals style
            Dim mvarSubTotalStyle As C1.Win.C1FlexGrid.CellStyle
            mvarSubTotalStyle = .Styles.Add("Subtotal0")
            mvarSubTotalStyle.Font = New System.Drawing.Font(.Font, Drawing.FontStyle.Regular)
            mvarSubTotalStyle.BackColor = Color.Honeydew
            mvarSubTotalStyle.ForeColor = SystemColors.ControlText
            mvarSubTotalStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
            mvarSubTotalStyle.Border.Color = System.Drawing.SystemColors.ControlDark

            'numeric style
            Dim mvarNumStyle As C1.Win.C1FlexGrid.CellStyle
            mvarNumStyle = .Styles.Add("NumStyle")
            mvarNumStyle.Font = New System.Drawing.Font(.Font, Drawing.FontStyle.Regular)
            mvarNumStyle.BackColor = Color.Honeydew
            mvarNumStyle.ForeColor = SystemColors.ControlText
            mvarNumStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
            mvarNumStyle.Border.Color = System.Drawing.SystemColors.ControlDark
            mvarNumStyle.Format = MeasureFormat

            Dim mvarNumStyle1 As C1.Win.C1FlexGrid.CellStyle
            mvarNumStyle1 = .Styles.Add("NumStyle1")
            mvarNumStyle1.Font = New System.Drawing.Font(.Font, Drawing.FontStyle.Regular)
            mvarNumStyle1.BackColor = Color.Honeydew
            mvarNumStyle1.ForeColor = SystemColors.ControlText
            mvarNumStyle1.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
            mvarNumStyle1.Border.Color = System.Drawing.SystemColors.ControlDark
            mvarNumStyle1.Format = "0.00%"

            ' Column 0 gets the subtotal style so the tree column matches the node rows.
            .Cols(0).Style = mvarSubTotalStyle

            Dim i, j As Integer

            Dim fixedRange As C1.Win.C1FlexGrid.CellRange = Nothing
            ' Both fixed counts were set above zero, so this range is the header cell of column 0,
            ' which also gets the subtotal style.
            If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                fixedRange = .GetCellRange(0, 0, .Rows.Fixed - 1, 0)
            End If
            If Not fixedRange.StyleNew.Equals(mvarSubTotalStyle) Then
                fixedRange.Style = mvarSubTotalStyle
            End If

            ' Cols.Fixed is 3 and Cols.Count - 2 is 3, so only FIELD_VALUE is summed; percentage
            ' totals come from the summary instead. The first call groups on the empty column 0,
            ' giving one grand total at level 0 captioned "Total ". The inner loop runs for j = 1
            ' only and groups on the segment column, giving "Total A", "Total B" and "Total C" at
            ' level 1.
            For i = .Cols.Fixed To .Cols.Count - 2
                .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 0, 0, i, "Total {0}")
                For j = 1 To .Cols.Fixed - 2
                    .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, j, j, i, "Total {0}")
                Next
            Next

            ' Subtotal has inserted node rows, so Rows.Count now includes them. Each node row is
            ' labelled according to its caption.
            For i = 1 To .Rows.Count - 1
                Dim mvarRow As C1.Win.C1FlexGrid.Row = .Rows(i)
                If mvarRow.IsNode Then
                    If Not Me.ABCAnalysisSummary Is Nothing Then
                        Select Case mvarRow.Caption
                            ' For the grand total, the member count is A + B + C. For example, 2 +
                            ' 3 + 15 gives "20 Members".
                            Case "Total "
                                .Item(i, FIELD_PERCENTAGE) = Me.ABCAnalysisSummary.Percentage
                                .Item(i, FIELD_SEGMENT) = "Total"
                                .Item(i, FIELD_NAME) = (Me.ABCAnalysisSummary.SegmentNumber_A + Me.ABCAnalysisSummary.SegmentNumber_B + Me.ABCAnalysisSummary.SegmentNumber_C).ToString & " Members"
                            Case "Total A"
                                .Item(i, FIELD_PERCENTAGE) = Me.ABCAnalysisSummary.PercentageA
                                .Item(i, FIELD_SEGMENT) = "A Segment"
                                ' The A band holds SegmentNumber_A + 1 rows because of the <= test
                                ' in the fill loop. With SegmentNumber_A = 2, this shows "3
                                ' Members".
                                .Item(i, FIELD_NAME) = (Me.ABCAnalysisSummary.SegmentNumber_A + 1).ToString & " Members"
                            Case "Total B"
                                .Item(i, FIELD_PERCENTAGE) = Me.ABCAnalysisSummary.PercentageB
                                .Item(i, FIELD_SEGMENT) = "B Segment"
                                .Item(i, FIELD_NAME) = Me.ABCAnalysisSummary.SegmentNumber_B.ToString & " Members"

                            Case "Total C"
                                .Item(i, FIELD_PERCENTAGE) = Me.ABCAnalysisSummary.PercentageC
                                .Item(i, FIELD_SEGMENT) = "C Segment"
                                ' One is taken off so the three segment labels add up to the
                                ' total. With A = 2, B = 3 and C = 15, they read 3, 3 and 14,
                                ' which sum to 20.
                                .Item(i, FIELD_NAME) = (Me.ABCAnalysisSummary.SegmentNumber_C - 1).ToString & " Members"

                        End Select
                    End If
                    mvarSubTotalStyle = .Styles.Add("Subtotal1")
                    mvarSubTotalStyle.Font = New System.Drawing.Font(.Font, Drawing.FontStyle.Regular)
                    mvarSubTotalStyle.BackColor = Color.Honeydew
                    mvarSubTotalStyle.ForeColor = SystemColors.ControlText
                    mvarSubTotalStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                    mvarSubTotalStyle.Border.Color = System.Drawing.SystemColors.ControlDark

                    ' Columns 3 and 4 (FIELD_VALUE and FIELD_PERCENTAGE) get right-aligned number
                    ' styles. Column 0 is skipped, so the tree column keeps its column style.
                    For j = 1 To .Cols.Count - 1
                        Select Case j
                            Case 3
                                .SetCellStyle(i, j, mvarNumStyle)
                            Case 4
                                .SetCellStyle(i, j, mvarNumStyle1)
                            Case Else
                                .SetCellStyle(i, j, mvarSubTotalStyle)
                        End Select
                    Next
                End If
            Next

            ' Columns are sized again because the node rows added wider text, such as member
            ' counts.
            For i = 0 To .Cols.Count - 1
                .AutoSizeCol(i)
            Next
            ' Shows the outline down to level 1, where the grand total and the segment node rows
            ' sit.
            .Tree.Show(1)

            .EndUpdate()
        End With
    End Sub
#End Region

    Public Sub ResetLocalization()
    End Sub

End Class
