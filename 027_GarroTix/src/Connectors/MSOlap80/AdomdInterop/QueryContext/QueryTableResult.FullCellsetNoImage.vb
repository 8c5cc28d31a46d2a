' Builds a read-only FlexGrid view of an OLAP cellset, with header rows for the column axis and
' header columns for the row axis, and picks the format string each measure uses.
' DisplayFullCellsetNoImage hands off to DisplayFullCellsetNoImage_HotFix. Its other branch works
' in this order: parse both axes into fixed row and column counts, shape and style the grid with
' PrepareFullGrid, write the column and row headings, then place the measure value. The mvarFixed*
' counts set by the parsers drive the grid size, the header loops and the freezing, so they must
' be set before PrepareFullGrid runs. Progress and errors reach listeners through
' OnPropertyChanged events.
Imports System.Windows.Forms
Imports C = GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports D = GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult

#Region "GRID building"

        ''' <summary>
        ''' Gives the grid its final size and styling before any cell is written, so it depends on
        ''' mvarRowCount, mvarColumnCount and both fixed counts being set already.
        ''' </summary>
        Protected Overridable Sub PrepareFullGrid(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
            Try
                Call GridHelperClass.ClearGrid(MyGridControl)
                Dim s As Integer
                ' s becomes 1 only when the grid has at least one style; the nonzero Integer is
                ' then read as True by the If below.
                If Not MyGridControl.Styles Is Nothing Then
                    If MyGridControl.Styles.Count > 0 Then
                        s = 1
                    Else
                        s = 0
                    End If
                Else
                    s = 0
                End If
                If s Then
                    For Each MyStyle As C1.Win.C1FlexGrid.CellStyle In MyGridControl.Styles
                        ' Only the first style named DataStyle has its number format reset, so
                        ' values written later do not pick up a format left from an earlier
                        ' result.
                        If MyStyle.Name = "DataStyle" Then
                            MyGridControl.Styles.Item(MyStyle.Name).Format = ""
                            Exit For
                        End If
                    Next
                End If
                With MyGridControl
                    'Set the required size of the grid
                    Call CorrectFixedRowCols()
                    .Cols.Count = mvarColumnCount + mvarFixedColumnCount
                    .Rows.Count = mvarRowCount + mvarFixedRowCount
                    ' With no data rows the count would equal the fixed count; one extra row of
                    ' height 0 keeps a scrollable row in the grid without showing it. Example: 0
                    ' data rows and 3 fixed rows give Rows.Count 4, with row 3 hidden.
                    If mvarFixedRowCount >= .Rows.Count Then
                        .Rows.Count = mvarFixedRowCount + 1
                        .Rows(mvarFixedRowCount).Height = 0
                    End If
                    .Rows.Fixed = mvarFixedRowCount
                    If mvarFixedColumnCount >= .Cols.Count Then
                        .Cols.Count = mvarFixedColumnCount + 1
                        .Cols(mvarFixedColumnCount).Width = 0
                    End If
                    ' Only column 0 is made a FlexGrid fixed column, whatever mvarFixedColumnCount
                    ' is; the other header columns get header styling and freezing below instead.
                    .Cols.Fixed = 1
                End With
                Dim MyRowStyle As C1.Win.C1FlexGrid.CellStyle = Me.StyleFixedRow(MyGridControl, "TableRowHeaderStyle")
                Dim MyColStyle As C1.Win.C1FlexGrid.CellStyle = Me.StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
                Dim MyDataStyle As C1.Win.C1FlexGrid.CellStyle = Me.StyleData(MyGridControl, "DataStyle")

                With MyGridControl
                    Dim i As Integer
                    If mvarFixedColumnCount > 0 Then
                        ' Header style goes on every header column, including the hidden column 0.
                        For i = 0 To mvarFixedColumnCount - 1
                            .Cols(i).Style = MyColStyle
                        Next
                    End If
                    For i = 0 To MyGridControl.Rows.Fixed - 1
                        .Rows(i).Style = MyRowStyle
                    Next
                End With
                With MyGridControl
                    ' Column 0 is the extra column counted in mvarFixedColumnCount by the row
                    ' parser's +1, so the visible row headers start at column 1.
                    .Cols(0).Visible = False
                    .AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
                    Call AllowMerge(MyGridControl)
                    Dim i As Integer
                    For i = 0 To mvarFixedColumnCount - 1
                        .Cols(i).AllowMerging = True
                    Next
                    For i = 0 To .Rows.Fixed - 1
                        .Rows(i).AllowMerging = True
                    Next
                    ' Autosizing runs after the header styles and merge flags are set, so the
                    ' widths are measured with those styles.
                    For i = 0 To .Cols.Count - 1
                        .AutoSizeCol(i)
                    Next
                    .Refresh()
                End With
                ' Freezing is skipped when CPVersion1 is "2.0". Because column 0 is the only fixed
                ' column, Frozen is one less than the header column count. Example: 3 header
                ' columns give Fixed 1 and Frozen 2, so columns 1 and 2 stay in place while the
                ' data scrolls.
                If CPVersion1 <> "2.0" Then
                    MyGridControl.AllowFreezing = C1.Win.C1FlexGrid.AllowFreezingEnum.Both
                    MyGridControl.Cols.Frozen = mvarFixedColumnCount - 1
                    MyGridControl.Rows.Frozen = 0
                End If
            Catch ex As Exception
                ' Each caller records and reports the error, and stops filling the grid.
                Throw
            End Try


        End Sub
#End Region

#Region "Private methods"
        ''' <summary>
        ''' Works out every format string of each measure and chooses which one FormatStringToUse
        ''' holds; the grid fill reads that chosen value.
        ''' </summary>
        Private Sub MeasuresPrepare()
            Try
                For Each MyMeasure As QueryMeasure In QueryMeasures
                    MyMeasure.FormatString = MeasureFormatCheckAndReturn(MyMeasure, True)
                    ' FormatStringOriginal is copied only after FormatString has been checked, so
                    ' the fallback branches below restore the checked format and not the raw one.
                    MyMeasure.FormatStringOriginal = MyMeasure.FormatString
                    MyMeasure.FormatStringShort = MeasureFormatStringShort(MyMeasure)
                    MyMeasure.FormatStringShortNonZeros = MeasureFormatStringShortNonZeros(MyMeasure)

                    ' When values are not formatted, the short form without zeros wins over the
                    ' plain short form. In every other case a user format is used when
                    ' UseFormatStringUser is set, and the original format otherwise.
                    If IsNonFormatedValue = True AndAlso IsFormatShortNoZeros = True Then
                        MyMeasure.FormatStringToUse = MyMeasure.FormatStringShortNonZeros
                    ElseIf IsNonFormatedValue = True AndAlso IsFormatShort = True Then
                        MyMeasure.FormatStringToUse = MyMeasure.FormatStringShort
                    Else
                        If IsNonFormatedValue = True Then
                            If MyMeasure.UseFormatStringUser Then
                                MyMeasure.FormatStringToUse = MyMeasure.FormatStringUser
                            Else
                                MyMeasure.FormatStringToUse = MyMeasure.FormatStringOriginal
                            End If
                        Else
                            If MyMeasure.UseFormatStringUser Then
                                MyMeasure.FormatStringToUse = MyMeasure.FormatStringUser
                            Else
                                MyMeasure.FormatStringToUse = MyMeasure.FormatStringOriginal
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception

            End Try

        End Sub

#End Region

#Region "Displaying results"
        '''<summary>
        ''' Filling the results grid based on the cellset object
        ''' </summary>
        ''' <param name="MyGridControl">FlexGrid control to display results</param>
        ''' <remarks>Use mvarCellSet object to fill the grid</remarks>
        Friend Overridable Sub DisplayFullCellsetNoImage(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
            ' Every call goes to DisplayFullCellsetNoImage_HotFix with Nothing as its second
            ' argument.
            If True Then
                DisplayFullCellsetNoImage_HotFix(MyGridControl, Nothing)
            Else
                ' Member properties gathered from an earlier result are cleared, because both axis
                ' parsers add to this collection.
                Call CPTableMemberProperties.Clear()

                'Extract rows and columns axis information
                Try
                    ' Each axis is parsed inside its own Try, so a failure on one axis leaves its
                    ' fixed count at the previous value while the other axis is still parsed.
                    If Not mvarColumnAxis Is Nothing Then
                        mvarTableColumnParser = New QueryTableParser(CPAsynQuery, mvarSelectedCube, mvarColumnAxis)
                        mvarTableColumnParser.PrepareTableGridInfo(CPTableMemberProperties, TableAxisIndexEnum.columns)
                        If mvarTableColumnParser.ParserOK Then
                            ' The column axis decides how many header rows the grid gets.
                            mvarFixedRowCount = mvarTableColumnParser.GetFixedRowCount()
                        End If
                    End If
                Catch ex As Exception

                End Try

                Try
                    If Not mvarRowAxis Is Nothing Then
                        mvarTableRowParser = New QueryTableParser(CPAsynQuery, mvarSelectedCube, mvarRowAxis)
                        mvarTableRowParser.PrepareTableGridInfo(CPTableMemberProperties, TableAxisIndexEnum.rows)
                        If mvarTableRowParser.ParserOK Then
                            ' The +1 reserves column 0, which PrepareFullGrid hides. Example: two
                            ' row-header levels give 3 fixed columns, and the headers land in
                            ' columns 1 and 2.
                            mvarFixedColumnCount = mvarTableRowParser.GetFixedColumnCount() + 1
                        End If
                    End If
                Catch ex As Exception

                End Try


                Try
                    Dim With_Members_Definitions As Boolean

                    'Extracting withmemebrs definitions
                    Call ExtractWithMembers()
                    If Not QueryWithMembers Is Nothing Then
                        If QueryWithMembers.Count > 0 Then
                            ' The flag is True only when at least one WITH definition is of the
                            ' Set type.
                            With_Members_Definitions = QueryWithMembers.ItemsByQueryWithType(QueryWithTypeEnum.Set).Count > 0
                        End If
                    End If
                    'Definitions for sorting
                    mvarLastSortedCol = -1
                    ' Listeners are told before the grid is cleared and resized, and told again
                    ' with BeforeDraw once the headings and values are in.
                    OnPropertyChanged(QueryResult.PropertyEnum.BeforeGridPrepare, Nothing)

                    'Here, prepare the initial grid
                    Call PrepareFullGrid(MyGridControl)

                    'Column numbers correction in case with of measures on rows
                    Dim myColNumberCorrection As Integer = GridColumnNumberCorrection

                    With MyGridControl
                        ' Drawing is suspended so the many cell writes below do not repaint the
                        ' grid one by one.
                        .Redraw = False

                        Dim row As Integer

                        'Write headings to Columns
                        If Not mvarColumnAxis Is Nothing Then
                            ' Leaving here skips the row headings, the measures and the BeforeDraw
                            ' event, so the grid keeps only the layout set by PrepareFullGrid.
                            If mvarTableColumnParser Is Nothing Then Exit Sub
                            If mvarTableColumnParser.Hierarchies Is Nothing Then Exit Sub
                            If mvarTableColumnParser.Hierarchies.Count <= 0 Then Exit Sub

                            Dim ColumnHiearchy As QueryTableParserHeirarchy
                            Dim HierarchyIndex As Integer
                            Dim myLevel As QueryTableParserLevel
                            Dim myMember As QueryTableParserMember
                            Dim j As Integer
                            row = 0 + GridRowNumberCorrection

                            ' Each column hierarchy takes one caption row plus one row per level.
                            ' Example: hierarchies with 2 levels and 1 level fill rows 0 to 2 and
                            ' rows 3 to 4 when GridRowNumberCorrection is 0.
                            For Each ColumnHiearchy In mvarTableColumnParser.Hierarchies
                                j = mvarFixedColumnCount
                                For HierarchyIndex = 1 To mvarColumnCount
                                    ' The caption is "Dimension.Hierarchy" when the two names
                                    ' differ, and the hierarchy name alone when they are equal.
                                    ' The cell's user data is the hierarchy in the first case and
                                    ' its dimension in the second.
                                    If ColumnHiearchy.DimensionName <> ColumnHiearchy.HiearchyName Then
                                        .Item(row, j) = GetRowHeaderCaption(ColumnHiearchy.DimensionName & "." & ColumnHiearchy.HiearchyName)
                                        If Not ColumnHiearchy.Heirarchy Is Nothing Then
                                            .SetUserData(row, j, ColumnHiearchy.Heirarchy)
                                        End If
                                    Else
                                        .Item(row, j) = GetRowHeaderCaption(ColumnHiearchy.HiearchyName)
                                        If Not ColumnHiearchy.Heirarchy Is Nothing AndAlso Not ColumnHiearchy.Heirarchy.Dimension Is Nothing Then
                                            .SetUserData(row, j, ColumnHiearchy.Heirarchy.Dimension)
                                        End If
                                    End If
                                    j += 1
                                Next
                                For Each myLevel In ColumnHiearchy.TableLevels
                                    row += 1
                                    j = mvarFixedColumnCount
                                    ' Members go left to right from the first data column, one per
                                    ' column, and each cell keeps its parser member as user data.
                                    For Each myMember In myLevel.ParserMembers

                                        If myMember.Caption <> "" Then
                                            .Item(row, j) = GetRowHeaderCaption(myMember.Caption)
                                        Else
                                            ' A single space is written instead of an empty
                                            ' caption, so the cell is never left empty.
                                            .Item(row, j) = " "
                                        End If
                                        .SetUserData(row, j, myMember)
                                        j += 1

                                    Next

                                Next
                                row += 1
                            Next

                        End If
                        'Write headings to Rows
                        If Not mvarRowAxis Is Nothing Then
                            If mvarTableRowParser Is Nothing Then Exit Sub
                            If mvarTableRowParser.Hierarchies Is Nothing Then Exit Sub
                            If mvarTableRowParser.Hierarchies.Count <= 0 Then Exit Sub

                            Dim RowHiearchy As QueryTableParserHeirarchy
                            Dim HierarchyIndex As Integer
                            Dim myLevel As QueryTableParserLevel
                            Dim myMember As QueryTableParserMember
                            Dim i As Integer
                            Dim no_images As Boolean
                            ' The row-axis headers use the two fixed rows just above the data: the
                            ' hierarchy caption and then the level captions. Members start at row
                            ' mvarFixedRowCount, the first data row. Example: 4 fixed rows give
                            ' caption row 2, level row 3 and members from row 4.
                            If mvarFixedRowCount >= 2 Then
                                i = mvarFixedRowCount - 2
                            End If
                            Dim myColStart As Integer = myColNumberCorrection
                            Dim j As Integer
                            For Each RowHiearchy In mvarTableRowParser.Hierarchies
                                no_images = False
                                row = i
                                j = myColStart
                                ' The hierarchy caption is repeated across each of the columns its
                                ' levels take.
                                For HierarchyIndex = myColStart To myColStart + RowHiearchy.TableLevels.Count - 1
                                    If RowHiearchy.DimensionName <> RowHiearchy.HiearchyName Then
                                        .Item(row, j) = GetColumnHeaderCaption(RowHiearchy.DimensionName & "." & RowHiearchy.HiearchyName)
                                        If Not RowHiearchy.Heirarchy Is Nothing Then
                                            .SetUserData(row, j, RowHiearchy.Heirarchy)
                                        End If
                                    Else
                                        .Item(row, j) = GetColumnHeaderCaption(RowHiearchy.HiearchyName)
                                        If Not RowHiearchy.Heirarchy Is Nothing Then
                                            If Not RowHiearchy.Heirarchy.Dimension Is Nothing Then
                                                .SetUserData(row, j, RowHiearchy.Heirarchy.Dimension)
                                            End If
                                        End If
                                    End If
                                    j += 1
                                Next
                                row += 1
                                j = myColStart
                                For Each myLevel In RowHiearchy.TableLevels
                                    .Item(row, j) = GetColumnHeaderCaption(myLevel.LevelCaption)
                                    .SetUserData(row, j, myLevel)
                                    If myLevel.ParserMembers.Count > 0 Then
                                        For Each myMember In myLevel.ParserMembers
                                            row += 1
                                            If myMember.Caption <> "" Then
                                                .Item(row, j) = GetColumnHeaderCaption(myMember.Caption)
                                            Else
                                                .Item(row, j) = " "
                                            End If
                                            .SetUserData(row, j, myMember)
                                            ' Each member records the grid cell it was written to,
                                            ' so later code can find it without searching the
                                            ' grid.
                                            myMember.Row = row
                                            myMember.Column = j

                                        Next
                                        ' The row is moved back after each level, so each level's
                                        ' members start on the same row in its own column.
                                        row -= myLevel.ParserMembers.Count
                                        no_images = True
                                    End If

                                    j += 1
                                Next
                                ' Hierarchies sit side by side; the next one starts just after the
                                ' last level column of this one.
                                myColStart += RowHiearchy.TableLevels.Count
                            Next
                        End If

                        'Put measures now
                        Dim CaptionCell As String = Server.CellPropertyRoutines.GetCellPropertyToDisplay(mvarCellSet)

                        If mvarCellSet.Axes.Count = 0 Then
                            ' A cellset with no axes holds a single value, written to row 0,
                            ' column 1, the first visible column.
                            .Item(0, 1) = Server.CellPropertyRoutines.GetCellValue(mvarCellSet(0), CaptionCell)
                        ElseIf mvarCellSet.Axes.Count = 1 Then
                            row = mvarFixedRowCount
                        End If


                    End With
                    OnPropertyChanged(QueryResult.PropertyEnum.BeforeDraw, Nothing)
                Catch ex As Exception
                    ' Any error in the heading or value steps, including one rethrown by
                    ' PrepareFullGrid, is stored as a Cellset error and reported through the
                    ' LastError event instead of being thrown to the caller.
                    mvarLastError = New GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError(GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorTypeEnum.Cellset, GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorSeverityEnum.Error, ex, "QueryResult")
                    OnPropertyChanged(QueryResult.PropertyEnum.LastError, mvarLastError)

                End Try
            End If
        End Sub

        'Image on the given cell
        Private Sub SetImage(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByRef myHeirarchy As C.Heirarchy, myGridRow As Integer, myGridColumn As Integer, Optional ByRef MyImageList16Olap As ImageList = Nothing)

            ' Only Excel OLAP hierarchies get an image that depends on their origin, and origins
            ' other than account, employee and regular share the regular image. Other server
            ' types, and a missing hierarchy, all get the same single image.
            If Not myHeirarchy Is Nothing Then
                If myHeirarchy.ServerType = C.OlapServerType.EXCEL_OLAP Then
                    Select Case myHeirarchy.HierarchyOrigin
                        Case C.HierarchyOriginEnum.dimHeirarchyOriginAccount
                            MyGridControl.SetCellImage(myGridRow, myGridColumn, MyImageList16Olap.Images(48))
                        Case C.HierarchyOriginEnum.dimHeirarchyOriginEmployee
                            MyGridControl.SetCellImage(myGridRow, myGridColumn, MyImageList16Olap.Images(47))
                        Case C.HierarchyOriginEnum.dimHeirarchyOriginRegular
                            MyGridControl.SetCellImage(myGridRow, myGridColumn, MyImageList16Olap.Images(46))
                        Case Else
                            MyGridControl.SetCellImage(myGridRow, myGridColumn, MyImageList16Olap.Images(46))
                    End Select
                Else
                    MyGridControl.SetCellImage(myGridRow, myGridColumn, MyImageList16Olap.Images(11))
                End If
            Else
                MyGridControl.SetCellImage(myGridRow, myGridColumn, MyImageList16Olap.Images(11))
            End If
        End Sub

        ''' <summary>
        ''' Select Case True takes the first flag that is True, so a dimension marked both standard
        ''' and time gets the standard image.
        ''' </summary>
        Private Sub SetImageDimension(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByRef myDimension As C.Dimension, myGridRow As Integer, myGridColumn As Integer, Optional ByRef MyImageList16Olap As ImageList = Nothing)

            ' A missing dimension, or one with none of the three flags set, gets the same image as
            ' a standard dimension.
            If Not myDimension Is Nothing Then
                Dim ab As Boolean = True
                Select Case ab
                    Case myDimension.IsStandardDimension
                        MyGridControl.SetCellImage(myGridRow, myGridColumn, MyImageList16Olap.Images(6))
                    Case myDimension.IsTimeDimension
                        MyGridControl.SetCellImage(myGridRow, myGridColumn, MyImageList16Olap.Images(9))
                    Case myDimension.IsMeasureDimension
                        MyGridControl.SetCellImage(myGridRow, myGridColumn, MyImageList16Olap.Images(10))
                    Case Else
                        MyGridControl.SetCellImage(myGridRow, myGridColumn, MyImageList16Olap.Images(6))
                End Select
            Else
                MyGridControl.SetCellImage(myGridRow, myGridColumn, MyImageList16Olap.Images(6))
            End If
        End Sub

#End Region

    End Class
End Namespace
