' Colours the data cells of a C1FlexGrid by value range and rewrites the caption text in its fixed
' header rows and columns. DisplayFastRanges finds the measure named by RangeMeasure and walks the
' data area, which starts after the fixed rows and columns. Each cell whose stored
' QueryStaticReportCell belongs to that measure gets a shared named style for the first range its
' value falls in. The blanks procedures swap replacement strings in member captions, their Reset
' partners rebuild captions from each member's depth and caption, and the hierarchy procedures
' write header names into the last fixed row. Each public-facing wrapper returns early when
' mvarColumnHeirarchies is Nothing, and each worker turns Redraw off while it writes and back on
' at the end.
Imports C1.C1Preview
Imports C1.Win
Imports C1.Win.C1FlexGrid
Imports GarroTix.Common.Tooltips.clsTooltips
Imports GarroTix.WinForms

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryStaticResult
        Implements ITableResult
        ' ¤§  S O U R C E ¤§  
        ' ### QUERYRESULT
        ' ## ROWS / COLUMNS


#Region "Fixed Cells"
#End Region

#Region "Fast Display Procedures"

    ''' <summary>
    ''' Applies range colouring for the single measure named by RangeMeasure. Data cells are
    ''' addressed as grid row mvarFixedRowCount + data row and grid column mvarFixedColumnCount +
    ''' data column, over mvarRowCount by mvarColumnCount cells. The measure of each cell comes from
    ''' GetFastQueryMeasure. Styles are named measure name &amp; "_RANGE_" &amp; index &amp; "_R_",
    ''' so range 2 of a measure "Sales" uses "Sales_RANGE_2_R_". Every cell in the same range shares
    ''' that one style. RangeMinimum, RangeMaximum, RangeForeColor and RangeBackColor are read by
    ''' the same index, so the last three need at least as many items as RangeMinimum.
    ''' </summary>
    Private Sub DisplayFastRanges(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)
        'DISPLAY MEASURES  (IF DEFINED)

        Try

            'INTERNAL
            Dim bMeasureNotFound As Boolean

            Dim MyCellIndexXData As String = ""
            Dim MyMasureQueryMeasureIs As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Nothing
            Dim MyCellMeasure As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure

            Dim eMyMeasure As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
            Dim MyCell As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell

            'FINDING THE RANGES MEASURE NUMBER
            bMeasureNotFound = True
            ' Linear scan by name. The first measure whose MeasureName equals RangeMeasure is
            ' used, and any later measure with the same name is ignored.
            For Each eMyMeasure In QueryMeasures
                If eMyMeasure.MeasureName = RangeMeasure Then
                    MyMasureQueryMeasureIs = eMyMeasure
                    bMeasureNotFound = False
                    Exit For
                End If
            Next
            ' With no matching measure the grid is left untouched, and the method returns before
            ' Redraw is changed.
            If bMeasureNotFound Then Exit Sub


            ' Drops the styles for indices 0 to RangeNumber - 1. The lookup further down only
            ' creates a style when none with that name exists, so removing them first makes the
            ' next match rebuild each style with the current RangeForeColor and RangeBackColor.
            For MyItemIndex As Integer = 0 To RangeNumber - 1
                If Not MyGridControl.Styles(MyMasureQueryMeasureIs.MeasureName & "_RANGE_" & MyItemIndex.ToString & "_R_") Is Nothing Then
                    MyGridControl.Styles.Remove(MyMasureQueryMeasureIs.MeasureName & "_RANGE_" & MyItemIndex.ToString & "_R_")
                End If
            Next

            ' Runs after the old styles are removed, so those styles are cleared even when there
            ' are no column hierarchies to colour.
            If mvarColumnHeirarchies Is Nothing Then Exit Sub

            With MyGridControl
                .Redraw = False

                ' The row index starts past the fixed header rows and rises by one per data row.
                ' With 2 fixed rows, data row 0 is grid row 2.
                Dim MyCellRowIndex As Integer = mvarFixedRowCount
                Dim MyCellColumnIndex As Integer

                ' A False RangeDirection uses Minimum <= value < Maximum, and True uses Minimum <
                ' value <= Maximum. Both branches visit the cells in the same row-by-row order. In
                ' the second branch a failure while getting or assigning a style falls to the
                ' outer Catch, which ends the whole pass with Redraw restored.
                If Not RangeDirection Then
                    'ACROSS LINES
                    For MyRowIndex As Integer = 0 To mvarRowCount - 1
                        ' The column index is reset for every data row so it starts again just
                        ' after the fixed columns.
                        MyCellColumnIndex = mvarFixedColumnCount
                        For MyColumnIndex As Integer = 0 To mvarColumnCount - 1
                            MyCell = Nothing
                            MyCellMeasure = Nothing

                            ' Only user data whose exact type is QueryStaticReportCell is taken.
                            ' The GetType Is comparison does not match derived types, and cells
                            ' holding members or hierarchies are skipped.
                            If Not .GetUserData(MyCellRowIndex, MyCellColumnIndex) Is Nothing AndAlso .GetUserData(MyCellRowIndex, MyCellColumnIndex).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell) Then
                                MyCell = CType(.GetUserData(MyCellRowIndex, MyCellColumnIndex), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)
                            End If
                            If Not MyCell Is Nothing Then
                                MyCellMeasure = GetFastQueryMeasure(MyGridControl, MyCellRowIndex, MyCellColumnIndex)
                            End If

                            ' The measure is matched by name rather than by reference. Non-numeric
                            ' measures and null cells are not coloured.
                            If Not MyCellMeasure Is Nothing AndAlso MyCellMeasure.MeasureName = MyMasureQueryMeasureIs.MeasureName Then
                                If MyCellMeasure.IsNumeric AndAlso Not MyCell.CellIsNull Then

                                    Dim MyValue As Double
                                    Dim MyFormat As CellStyle
                                    Dim MyStyle As CellStyle

                                    ' Ranges are tried in list order, and the Exit For after a
                                    ' match means the first fitting range wins. With ranges [0,50)
                                    ' and [40,100), a value of 45 takes range 0.
                                    For MyItemIndex As Integer = 0 To RangeMinimum.Count - 1
                                        Try
                                            If Not MyCell Is Nothing AndAlso Not MyCell.CellIsNull Then
                                                ' Across lines a value CDbl cannot convert leaves
                                                ' the cell uncoloured.
                                                MyValue = CDbl(MyCell.CellValue)
                                            Else
                                                MyValue = 0
                                            End If
                                        Catch Ex As Exception
                                            Exit For
                                        End Try

                                        ' Minimum is inclusive and Maximum is exclusive here. With
                                        ' 0 to 100, a value of 0 is coloured and 100 is not.
                                        If MyValue >= RangeMinimum.Item(MyItemIndex) Then
                                            If MyValue < RangeMaximum.Item(MyItemIndex) Then
                                                Try
                                                    ' The cell's current style supplies the number
                                                    ' format copied below. It also serves as the
                                                    ' template when the shared range style does not
                                                    ' exist yet.
                                                    MyFormat = .GetCellStyle(MyCellRowIndex, MyCellColumnIndex)
                                                Catch ex As Exception
                                                End Try

                                                ' The named style is reused when present. Otherwise
                                                ' it is created from this cell's style and then
                                                ' given the range's fore and back colours, so the
                                                ' first matching cell decides the style's other
                                                ' attributes.
                                                If Not MyGridControl.Styles(MyMasureQueryMeasureIs.MeasureName & "_RANGE_" & MyItemIndex.ToString & "_R_") Is Nothing Then
                                                    MyStyle = MyGridControl.Styles(MyMasureQueryMeasureIs.MeasureName & "_RANGE_" & MyItemIndex.ToString & "_R_")
                                                Else
                                                    Try
                                                        MyGridControl.Styles.Add(MyMasureQueryMeasureIs.MeasureName & "_RANGE_" & MyItemIndex.ToString & "_R_", MyFormat)
                                                        MyStyle = MyGridControl.Styles(MyMasureQueryMeasureIs.MeasureName & "_RANGE_" & MyItemIndex.ToString & "_R_")
                                                        MyStyle.ForeColor = RangeForeColor.Item(MyItemIndex)
                                                        MyStyle.BackColor = RangeBackColor.Item(MyItemIndex)
                                                    Catch ex As Exception
                                                    End Try
                                                End If

                                                'SET FORMATS
                                                Try
                                                    ' Because the style is shared by every cell in this
                                                    ' range, each assignment overwrites Format for all
                                                    ' of them. The last cell processed decides the
                                                    ' format shown.
                                                    MyStyle.Format = MyFormat.Format

                                                    .SetCellStyle(MyCellRowIndex, MyCellColumnIndex, MyStyle)
                                                Catch ex As Exception
                                                End Try

                                                ' Stops at the first matching range so a value that
                                                ' fits overlapping ranges gets a single style.
                                                Exit For
                                            End If
                                        End If
                                    Next
                                End If
                            End If

                            ' Moves to the next grid column in step with the data column.
                            MyCellColumnIndex += 1
                        Next
                        ' Moves to the next grid row after all data columns of this row are done.
                        MyCellRowIndex += 1
                    Next

                Else


                    'DOWN COLUMNS
                    For MyRowIndex As Integer = 0 To mvarRowCount - 1
                        MyCellColumnIndex = mvarFixedColumnCount
                        For MyColumnIndex As Integer = 0 To mvarColumnCount - 1
                            MyCell = Nothing
                            MyCellMeasure = Nothing

                            If Not .GetUserData(MyCellRowIndex, MyCellColumnIndex) Is Nothing AndAlso .GetUserData(MyCellRowIndex, MyCellColumnIndex).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell) Then
                                MyCell = CType(.GetUserData(MyCellRowIndex, MyCellColumnIndex), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)
                            End If
                            If Not MyCell Is Nothing Then
                                MyCellMeasure = GetFastQueryMeasure(MyGridControl, MyCellRowIndex, MyCellColumnIndex)
                            End If

                            If Not MyCellMeasure Is Nothing AndAlso MyCellMeasure.MeasureName = MyMasureQueryMeasureIs.MeasureName Then
                                If MyCellMeasure.IsNumeric AndAlso Not MyCell.CellIsNull Then

                                    ' Same first-match order as the across-lines branch, with the
                                    ' bounds reversed as noted below.
                                    For MyItemIndex As Integer = 0 To RangeMinimum.Count - 1

                                        ' Down columns the inclusive bound is the other one:
                                        ' Minimum < value <= Maximum. With 0 to 100, 100 is
                                        ' coloured and 0 is not. A value CDbl cannot convert
                                        ' leaves that cell uncoloured.
                                        Dim MyDownValue As Double
                                        Try
                                            MyDownValue = CDbl(MyCell.CellValue)
                                        Catch Ex As Exception
                                            Exit For
                                        End Try
                                        If MyDownValue > RangeMinimum.Item(MyItemIndex) Then
                                            If MyDownValue <= RangeMaximum.Item(MyItemIndex) Then
                                                ' The style and format steps below are the same as
                                                ' in the across-lines branch, but here they have no
                                                ' local Try blocks.
                                                Dim MyFormat As CellStyle = .GetCellStyle(MyCellRowIndex, MyCellColumnIndex)

                                                Dim MyStyle As CellStyle
                                                If Not MyGridControl.Styles(MyMasureQueryMeasureIs.MeasureName & "_RANGE_" & MyItemIndex.ToString & "_R_") Is Nothing Then
                                                    MyStyle = MyGridControl.Styles(MyMasureQueryMeasureIs.MeasureName & "_RANGE_" & MyItemIndex.ToString & "_R_")
                                                Else
                                                    MyGridControl.Styles.Add(MyMasureQueryMeasureIs.MeasureName & "_RANGE_" & MyItemIndex.ToString & "_R_", MyFormat)
                                                    MyStyle = MyGridControl.Styles(MyMasureQueryMeasureIs.MeasureName & "_RANGE_" & MyItemIndex.ToString & "_R_")
                                                    MyStyle.ForeColor = RangeForeColor.Item(MyItemIndex)
                                                    MyStyle.BackColor = RangeBackColor.Item(MyItemIndex)
                                                End If

                                                'SET FORMATS
                                                MyStyle.Format = MyFormat.Format

                                                .SetCellStyle(MyCellRowIndex, MyCellColumnIndex, MyStyle)

                                                ' Stops at the first matching range.
                                                Exit For
                                            End If
                                        End If
                                    Next
                                End If
                            End If

                            MyCellColumnIndex += 1
                        Next
                        MyCellRowIndex += 1
                    Next

                End If

                ' Redraw goes back on after a full pass. The Catch below also restores it if
                ' anything in the pass throws.
                .Redraw = True
            End With

        Catch ex As Exception
            MyGridControl.Redraw = True
        End Try
    End Sub

    ''' <summary>
    ''' Entry point for the row blanks pass. It does nothing when there are no column hierarchies.
    ''' </summary>
    Private Sub DisplayRowBlanks(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)
        'DISPLAY MEMBER CAPTIONS (PRESENTATION)
        If mvarColumnHeirarchies Is Nothing Then Exit Sub
        DisplayFastRowBlanks(MyGridControl, MyIncludeData)
    End Sub
    ''' <summary>
    ''' Walks every fixed column from top to bottom across all grid rows, fixed rows included. In
    ''' each cell holding a QueryStaticReportMember, it replaces ReplacementStringRow with
    ''' ReplacementR in the displayed text. Cells with other user data are left as they are.
    ''' </summary>
    Private Sub DisplayFastRowBlanks(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)

        'INTERNAL
        Dim MyCellIndexXData As String = ""
        Dim MyMember As Solutions.QueryStaticReportMember = Nothing
        Dim eMyMeasure As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
        Dim MyCell As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell

        If mvarColumnHeirarchies Is Nothing Then Exit Sub

        With MyGridControl
            .Redraw = False

            For MyColumnIndex As Integer = 0 To mvarFixedColumnCount - 1
                For MyRowIndex As Integer = 0 To MyGridControl.Rows.Count - 1
                    MyCell = Nothing
                    eMyMeasure = Nothing
                    If Not .GetUserData(MyRowIndex, MyColumnIndex) Is Nothing AndAlso .GetUserData(MyRowIndex, MyColumnIndex).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember) Then
                        Try
                            ' The text is read from the cell's current display, not from the
                            ' member. A second call therefore works on already-replaced text, and
                            ' DisplayFastRowBlanksReset is what restores the caption from the
                            ' member itself.
                            MyCellIndexXData = CStr(.GetData(MyRowIndex, MyColumnIndex))
                            MyCellIndexXData = Replace(MyCellIndexXData, ReplacementStringRow, ReplacementR)
                            ' A failure in conversion or assignment is swallowed per cell, so one
                            ' bad cell does not stop the rest of the pass.
                            .Item(MyRowIndex, MyColumnIndex) = MyCellIndexXData
                        Catch Ex As Exception
                        End Try

                    End If
                Next
            Next


            .Redraw = True

        End With

    End Sub

    ''' <summary>
    ''' Entry point for the column blanks pass. It does nothing when there are no column
    ''' hierarchies.
    ''' </summary>
    Private Sub DisplayColumnBlanks(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)
        'DISPLAY MEMBER CAPTIONS (PRESENTATION)
        If mvarColumnHeirarchies Is Nothing Then Exit Sub
        DisplayFastColumnBlanks(MyGridControl, MyIncludeData)
    End Sub
    ''' <summary>
    ''' Mirror of DisplayFastRowBlanks for the header rows. It walks each fixed row across every
    ''' grid column and replaces ReplacementStringColumn with ReplacementC in member cells.
    ''' </summary>
    Private Sub DisplayFastColumnBlanks(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)

        'INTERNAL
        Dim MyCellIndexXData As String = ""
        Dim MyMember As Solutions.QueryStaticReportMember = Nothing
        Dim eMyMeasure As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
        Dim MyCell As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell

        If mvarColumnHeirarchies Is Nothing Then Exit Sub

        With MyGridControl
            .Redraw = False

            For MyRowIndex As Integer = 0 To mvarFixedRowCount - 1
                For MyColumnIndex As Integer = 0 To .Cols.Count - 1
                    MyCell = Nothing
                    eMyMeasure = Nothing
                    If Not .GetUserData(MyRowIndex, MyColumnIndex) Is Nothing AndAlso .GetUserData(MyRowIndex, MyColumnIndex).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember) Then
                        Try
                            MyCellIndexXData = CStr(.GetData(MyRowIndex, MyColumnIndex))
                            MyCellIndexXData = Replace(MyCellIndexXData, ReplacementStringColumn, ReplacementC)
                            .Item(MyRowIndex, MyColumnIndex) = MyCellIndexXData
                        Catch Ex As Exception
                        End Try

                    End If
                Next
            Next


            .Redraw = True

        End With

    End Sub

    ''' <summary>
    ''' Entry point that restores the column header captions changed by the column blanks pass.
    ''' </summary>
    Private Sub DisplayColumnBlanksReset(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)
        'DISPLAY MEMBER CAPTIONS (PRESENTATION)
        If mvarColumnHeirarchies Is Nothing Then Exit Sub
        DisplayFastColumnBlanksReset(MyGridControl, MyIncludeData)
    End Sub
    ''' <summary>
    ''' Rebuilds each member caption in the fixed rows as one "· " per level of LevelDepth followed
    ''' by MemberCaption. A member with LevelDepth 2 and caption "Paris" shows "· · Paris". A depth
    ''' of 0 or less adds no prefix, because the For loop does not run.
    ''' </summary>
    Private Sub DisplayFastColumnBlanksReset(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)

        'INTERNAL
        Dim MyCellIndexXData As String = ""
        Dim MyMember As Solutions.QueryStaticReportMember = Nothing
        Dim eMyMeasure As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
        Dim MyCell As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell

        If mvarColumnHeirarchies Is Nothing Then Exit Sub

        With MyGridControl
            .Redraw = False

            Dim MyLevel As Integer

            For MyRowIndex As Integer = 0 To mvarFixedRowCount - 1
                For MyColumnIndex As Integer = 0 To .Cols.Count - 1
                    MyCell = Nothing
                    eMyMeasure = Nothing
                    If Not .GetUserData(MyRowIndex, MyColumnIndex) Is Nothing AndAlso .GetUserData(MyRowIndex, MyColumnIndex).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember) Then

                        Try
                            ' The cast cannot fail on type, because the check above already
                            ' matched QueryStaticReportMember exactly.
                            MyMember = CType(.GetUserData(MyRowIndex, MyColumnIndex), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember)

                            MyCellIndexXData = ""
                            For MyLevel = 1 To MyMember.LevelDepth
                                MyCellIndexXData &= "· "
                            Next
                            .Item(MyRowIndex, MyColumnIndex) = MyCellIndexXData & MyMember.MemberCaption

                        Catch Ex As Exception
                        End Try

                    End If
                Next
            Next


            .Redraw = True

        End With
    End Sub


    ''' <summary>
    ''' Entry point that restores the row header captions changed by the row blanks pass.
    ''' </summary>
    Private Sub DisplayRowBlanksReset(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)
        'DISPLAY MEMBER CAPTIONS (PRESENTATION)
        If mvarColumnHeirarchies Is Nothing Then Exit Sub
        DisplayFastRowBlanksReset(MyGridControl, MyIncludeData)
    End Sub
    ''' <summary>
    ''' Row-header counterpart of DisplayFastColumnBlanksReset. It walks every fixed column over all
    ''' grid rows and rebuilds each member cell as depth markers plus MemberCaption.
    ''' </summary>
    Private Sub DisplayFastRowBlanksReset(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)

        'INTERNAL
        Dim MyCellIndexXData As String = ""
        Dim MyMember As Solutions.QueryStaticReportMember = Nothing
        Dim eMyMeasure As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
        Dim MyCell As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell

        If mvarColumnHeirarchies Is Nothing Then Exit Sub

        With MyGridControl
            .Redraw = False

            Dim MyLevel As Integer

            For MyColumnIndex As Integer = 0 To mvarFixedColumnCount - 1
                For MyRowIndex As Integer = 0 To .Rows.Count - 1
                    MyCell = Nothing
                    eMyMeasure = Nothing
                    If Not .GetUserData(MyRowIndex, MyColumnIndex) Is Nothing AndAlso .GetUserData(MyRowIndex, MyColumnIndex).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember) Then

                        Try
                            MyMember = CType(.GetUserData(MyRowIndex, MyColumnIndex), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember)

                            MyCellIndexXData = ""
                            For MyLevel = 1 To MyMember.LevelDepth
                                MyCellIndexXData &= "· "
                            Next
                            .Item(MyRowIndex, MyColumnIndex) = MyCellIndexXData & MyMember.MemberCaption

                        Catch Ex As Exception
                        End Try

                    End If
                Next
            Next


            .Redraw = True

        End With
    End Sub


    ''' <summary>
    ''' Entry point for writing hierarchy headers. It does nothing when there are no column
    ''' hierarchies.
    ''' </summary>
    Private Sub DisplayHierarchyCaption(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)
        'DISPLAY HEADERS 
        If mvarColumnHeirarchies Is Nothing Then Exit Sub
        DisplayHierarchyCaptionFast(MyGridControl, MyIncludeData)
    End Sub
    ''' <summary>
    ''' For each fixed column, reads the cell in the last fixed row, mvarFixedRowCount - 1. Where
    ''' that cell holds a QueryStaticReportHierarchy, it writes a display caption there.
    ''' </summary>
    Private Sub DisplayHierarchyCaptionFast(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)
        'DISPLAY HEADERS 
        Dim MyHierarchy As Solutions.QueryStaticReportHierarchy = Nothing

        Dim MyCellIndexXData As String = ""
        If mvarColumnHeirarchies Is Nothing Then Exit Sub

        With MyGridControl
            .Redraw = False

#Region "Column Headers Hierarchies"

            'REFRESH GRID
            For MyColumnIndex As Integer = 0 To mvarFixedColumnCount - 1 Step 1
                MyCellIndexXData = ""
                If Not .GetUserData(mvarFixedRowCount - 1, MyColumnIndex) Is Nothing AndAlso .GetUserData(mvarFixedRowCount - 1, MyColumnIndex).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHierarchy) Then
                    MyHierarchy = CType(.GetUserData(mvarFixedRowCount - 1, MyColumnIndex), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHierarchy)

                    MyCellIndexXData = MyHierarchy.HierarchyName
                    ' HierarchyName is the default. A caption from HierarchyChangedCaptions
                    ' replaces it only when DoIHierarchyChangedCaption is set and the dictionary
                    ' has the hierarchy's unique name as a key.
                    If DoIHierarchyChangedCaption Then
                        If HierarchyChangedCaptions.ContainsKey(MyHierarchy.HierarchyUniqueName) Then
                            MyCellIndexXData = HierarchyChangedCaptions.Item(MyHierarchy.HierarchyUniqueName)
                        End If
                    End If
                    Try
                        .Item(mvarFixedRowCount - 1, MyColumnIndex) = MyCellIndexXData
                    Catch Ex As Exception
                    End Try

                End If

            Next

#End Region

            .Redraw = True

        End With

    End Sub

    ''' <summary>
    ''' Entry point that puts the hierarchy headers back to names derived from their unique names.
    ''' </summary>
    Private Sub DisplayHierarchyCaptionReset(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)
        'DISPLAY HEADERS 
        If mvarColumnHeirarchies Is Nothing Then Exit Sub
        DisplayHierarchyCaptionFastReset(MyGridControl, MyIncludeData)
    End Sub
    ''' <summary>
    ''' Writes a dotted name built from HierarchyUniqueName into the same last-fixed-row cells used
    ''' by DisplayHierarchyCaptionFast, ignoring any changed captions.
    ''' </summary>
    Private Sub DisplayHierarchyCaptionFastReset(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)
        'DISPLAY HEADERS 
        Dim MyHierarchy As Solutions.QueryStaticReportHierarchy = Nothing

        Dim MyCellIndexXData As String = ""
        If mvarColumnHeirarchies Is Nothing Then Exit Sub

        With MyGridControl
            .Redraw = False

#Region "Column Headers Hierarchies"

            'REFRESH GRID
            For MyColumnIndex As Integer = 0 To mvarFixedColumnCount - 1 Step 1
                MyCellIndexXData = ""
                If Not .GetUserData(mvarFixedRowCount - 1, MyColumnIndex) Is Nothing AndAlso .GetUserData(mvarFixedRowCount - 1, MyColumnIndex).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHierarchy) Then
                    MyHierarchy = CType(.GetUserData(mvarFixedRowCount - 1, MyColumnIndex), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHierarchy)

                    MyCellIndexXData = MyHierarchy.HierarchyUniqueName
                    ' Joins bracketed parts and then drops the outer brackets. "[Time].[Year]"
                    ' becomes "[Time.Year]" and then "Time.Year".
                    MyCellIndexXData = Replace(MyCellIndexXData, "].[", ".")

                    ' Keeps everything but the first and last characters. This runs outside the
                    ' Try, so the name needs at least two characters.
                    MyCellIndexXData = MyCellIndexXData.Substring(1, MyCellIndexXData.Length - 2)
                    Try
                        .Item(mvarFixedRowCount - 1, MyColumnIndex) = MyCellIndexXData
                    Catch Ex As Exception
                    End Try

                End If

            Next

#End Region

            .Redraw = True

        End With

    End Sub

#End Region

    ''' <summary>
    ''' Reads and writes the string that DisplayFastColumnBlanks searches for in column header
    ''' captions.
    ''' </summary>
    Public Property ReplacementStringColumnSet As String
        Get
            Return ReplacementStringColumn
        End Get
        Set(value As String)
            ReplacementStringColumn = value
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes the string that DisplayFastRowBlanks searches for in row header captions.
    ''' </summary>
    Public Property ReplacementStringRowSet As String
        Get
            Return ReplacementStringRow
        End Get
        Set(value As String)
            ReplacementStringRow = value
        End Set
    End Property
    ''' <summary>
    ''' Reads as True when either row or column blanks are on. Assigning it stores that same Or of
    ''' bIsBlanksRow and bIsBlanksColumns into bReplacementTour.
    ''' </summary>
    Private Property IsReplacementTour As Boolean
        Get
            Return (bIsBlanksRow Or bIsBlanksColumns)
        End Get
        Set(value As Boolean)
            bReplacementTour = (bIsBlanksRow Or bIsBlanksColumns)
        End Set
    End Property

End Class
End Namespace
