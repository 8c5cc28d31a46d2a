' Fills a C1FlexGrid with a static query result in three steps. Column-axis hierarchy and member
' captions go across the top, row-axis hierarchy, level and member captions go down the left, and
' the formatted cell values fill the body. Everything is read from the class's shared fields: the
' row and column hierarchy collections, the fixed and data row and column counts, the data array
' and the report panel. These must already be populated when DisplayFullCellset is called.
' PrepareFullGrid runs first, painting stays suspended for the whole fill, columns are auto-sized
' at the end, and any failure is shown through ErrorMessage.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports C1.Win.C1FlexGrid

Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryStaticResult
Implements ITableResult

#Region " Declarations "

    '**********************************************
    ' User Options Parameters 
#End Region

#Region " DisplayFullCellset "
    ' Output to grid
    Protected Overridable Sub DisplayFullCellset(ByRef MyGridControl As C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing)

        Try
            ' PrepareFullGrid runs before any cell is written. The writes below index the grid
            ' directly, so a grid with fewer rows or columns than the fixed and data counts call
            ' for throws, and that exception lands in the Catch and ends the fill.
            PrepareFullGrid(MyGridControl)

            Dim MyGrid As C1FlexGrid = MyGridControl
            Dim i As Integer
            ' Painting stays off until the end of the fill and is turned back on both after
            ' auto-sizing and in the Catch, so the many single-cell writes below don't each
            ' repaint the grid.
            MyGrid.Redraw = False

            ' Don't show icons on large grids. Timing got worse using MyGridControl.ExtendLastCol = True in C1FlexGrid instead of AutoSizeCols
            Dim SuppressIcon As Boolean = False
            ' Icons end up suppressed when ShowIconsonGrid(1000) returns False, when the grid has
            ' more than 200 rows, or when it has more than 200 columns. Each later test runs only
            ' while the flag is still False, so once set it stays set. Example: 150 rows and 250
            ' columns gives True from the column test.
            SuppressIcon = Not (ShowIconsonGrid(1000))
            If SuppressIcon OrElse MyGrid.Rows Is Nothing OrElse MyGrid.Rows.Count <= 0 Then
            Else
                SuppressIcon = (MyGrid.Rows.Count > 200)
            End If
            If SuppressIcon OrElse MyGrid.Cols Is Nothing OrElse MyGrid.Cols.Count <= 0 Then
            Else
                SuppressIcon = (MyGrid.Cols.Count > 200)
            End If

            ' The column-axis headers are written in one of two near-identical passes. When
            ' TableRowHeaderLength is positive, captions longer than it are cut to that many
            ' characters plus "..."; at zero or below they are written in full. Layout or icon
            ' changes have to be made in both passes.
            If TableRowHeaderLength > 0 Then
                If Not mvarColumnHeirarchies Is Nothing AndAlso mvarColumnHeirarchies.Count > 0 Then
                    Dim MyRow As Integer = 0
                    For Each MyHeirarchy As QueryStaticReportHierarchy In mvarColumnHeirarchies
                        ' Each column hierarchy takes one caption row followed by one row per
                        ' level. MyRow carries on from the previous hierarchy, so two hierarchies
                        ' of two levels each fill rows 0 to 2 and rows 3 to 5.
                        Dim MyCol As Integer = mvarFixedColumnCount

                        ' The hierarchy caption is repeated in every data column, from
                        ' mvarFixedColumnCount through mvarFixedColumnCount + mvarColumnCount - 1,
                        ' rather than written once.
                        For m As Integer = 1 To mvarColumnCount
                            ' A hierarchy whose name differs from its dimension is shown as
                            ' "Dimension.Hierarchy"; when the two names match, only the hierarchy
                            ' name is shown.
                            If MyHeirarchy.DimensionName <> MyHeirarchy.HierarchyName Then
                                If (MyHeirarchy.DimensionName & "." & MyHeirarchy.HierarchyName).Length > TableRowHeaderLength Then
                                    ' Example with TableRowHeaderLength 7: "Product.Category" (16
                                    ' characters) becomes "Product...". The Math.Min never changes
                                    ' the result here, because this branch only runs when the text
                                    ' is already longer than the limit.
                                    MyGrid(MyRow, MyCol) = (MyHeirarchy.DimensionName & "." & MyHeirarchy.HierarchyName).Substring(0, System.Math.Min(TableRowHeaderLength, (MyHeirarchy.DimensionName & "." & MyHeirarchy.HierarchyName).Length)) & "..."
                                Else
                                    MyGrid(MyRow, MyCol) = MyHeirarchy.DimensionName & "." & MyHeirarchy.HierarchyName
                                End If
                                If Not MyImageList16Olap Is Nothing AndAlso Not SuppressIcon Then
                                    MyGrid.SetCellImage(MyRow, MyCol, MyImageList16Olap.Images(11))
                                End If
                            Else
                                If MyHeirarchy.HierarchyName.Length > TableRowHeaderLength Then
                                    MyGrid(MyRow, MyCol) = MyHeirarchy.HierarchyName.Substring(0, System.Math.Min(TableRowHeaderLength, MyHeirarchy.HierarchyName.Length)) & "..."
                                Else
                                    MyGrid(MyRow, MyCol) = MyHeirarchy.HierarchyName
                                End If
                                If Not MyImageList16Olap Is Nothing AndAlso Not SuppressIcon Then
                                    If MyHeirarchy.IsMeasureHeirarchy Then
                                        MyGrid.SetCellImage(MyRow, MyCol, MyImageList16Olap.Images(10))
                                    Else
                                        MyGrid.SetCellImage(MyRow, MyCol, MyImageList16Olap.Images(6))
                                    End If
                                End If
                            End If
                            MyCol = MyCol + 1
                        Next
                        For Each MyLevel As QueryStaticReportLevel In MyHeirarchy.QueryStaticReportLevels
                            ' Each level gets its own row, and its members are laid out left to
                            ' right starting again at mvarFixedColumnCount, one member per column.
                            MyRow = MyRow + 1
                            MyCol = mvarFixedColumnCount
                            For Each MyMember As QueryStaticReportMember In MyLevel.QueryStaticReportMembers
                                ' An empty caption writes a single space and attaches no user
                                ' data, so that cell has no member behind it.
                                If MyMember.MemberCaption <> "" Then
                                    If MyMember.MemberCaption.Length > TableRowHeaderLength Then
                                        MyGrid(MyRow, MyCol) = MyMember.MemberCaption.Substring(0, System.Math.Min(TableRowHeaderLength, MyMember.MemberCaption.Length)) & "..."
                                    Else
                                        MyGrid(MyRow, MyCol) = MyMember.MemberCaption
                                    End If
                                    ' The member object itself is stored as the cell's user data,
                                    ' tying the displayed caption back to its member.
                                    MyGrid.SetUserData(MyRow, MyCol, MyMember)
                                Else
                                    MyGrid(MyRow, MyCol) = " "
                                End If
                                If Not MyImageList16Olap Is Nothing AndAlso Not SuppressIcon Then
                                    ' The member icon depends on whether the member's level unique
                                    ' name equals TOKEN_MEASURES_LEVEL_UNIQUE_NAME, compared
                                    ' without regard to case by upper-casing both sides.
                                    If MyMember.LevelUniqueName.ToUpper = TOKEN_MEASURES_LEVEL_UNIQUE_NAME.ToUpper Then
                                        MyGrid.SetCellImage(MyRow, MyCol, MyImageList16Olap.Images(30))
                                    Else
                                        MyGrid.SetCellImage(MyRow, MyCol, MyImageList16Olap.Images(33))
                                    End If
                                End If
                                MyCol = MyCol + 1
                            Next
                        Next
                        ' Steps past the last level row so the next hierarchy's caption row starts
                        ' directly below it.
                        MyRow = MyRow + 1
                    Next
                End If
            Else
                ' Same layout as the truncating pass above, with every caption written at full
                ' length.
                If Not mvarColumnHeirarchies Is Nothing AndAlso mvarColumnHeirarchies.Count > 0 Then
                    Dim MyRow As Integer = 0
                    For Each MyHeirarchy As QueryStaticReportHierarchy In mvarColumnHeirarchies
                        Dim MyCol As Integer = mvarFixedColumnCount
                        For m As Integer = 1 To mvarColumnCount
                            If MyHeirarchy.DimensionName <> MyHeirarchy.HierarchyName Then
                                MyGrid(MyRow, MyCol) = MyHeirarchy.DimensionName & "." & MyHeirarchy.HierarchyName
                                If Not MyImageList16Olap Is Nothing AndAlso Not SuppressIcon Then
                                    MyGrid.SetCellImage(MyRow, MyCol, MyImageList16Olap.Images(11))
                                End If
                            Else
                                MyGrid(MyRow, MyCol) = MyHeirarchy.HierarchyName
                                If Not MyImageList16Olap Is Nothing AndAlso Not SuppressIcon Then
                                    If MyHeirarchy.IsMeasureHeirarchy Then
                                        MyGrid.SetCellImage(MyRow, MyCol, MyImageList16Olap.Images(10))
                                    Else
                                        MyGrid.SetCellImage(MyRow, MyCol, MyImageList16Olap.Images(6))
                                    End If
                                End If
                            End If
                            MyCol = MyCol + 1
                        Next
                        For Each MyLevel As QueryStaticReportLevel In MyHeirarchy.QueryStaticReportLevels
                            MyRow = MyRow + 1
                            MyCol = mvarFixedColumnCount
                            For Each MyMember As QueryStaticReportMember In MyLevel.QueryStaticReportMembers
                                If MyMember.MemberCaption <> "" Then
                                    MyGrid(MyRow, MyCol) = MyMember.MemberCaption
                                    MyGrid.SetUserData(MyRow, MyCol, MyMember)
                                Else
                                    MyGrid(MyRow, MyCol) = " "
                                End If
                                If Not MyImageList16Olap Is Nothing AndAlso Not SuppressIcon Then
                                    If MyMember.LevelUniqueName.ToUpper = TOKEN_MEASURES_LEVEL_UNIQUE_NAME.ToUpper Then
                                        MyGrid.SetCellImage(MyRow, MyCol, MyImageList16Olap.Images(30))
                                    Else
                                        MyGrid.SetCellImage(MyRow, MyCol, MyImageList16Olap.Images(33))
                                    End If
                                End If
                                MyCol = MyCol + 1
                            Next
                        Next
                        MyRow = MyRow + 1
                    Next
                End If
            End If

            ' Row-axis headers also come in a truncating and a full-length pass, and this side is
            ' governed by TableColumnHeaderLength, not TableRowHeaderLength. Row hierarchies sit
            ' side by side, each taking as many columns as it has levels, and all of them share
            ' the same caption rows.
            If TableColumnHeaderLength > 0 Then
                If Not mvarRowHeirarchies Is Nothing AndAlso mvarRowHeirarchies.Count > 0 Then
                    ' yes we want to pick first mvarFixedRowCount -2 rows
                    ' because next iterator will add one to the row value before populating the hierarchy
                    Dim r As Integer
                    ' When mvarFixedRowCount is below 2, r keeps its default of 0. Example:
                    ' mvarFixedRowCount 4 puts hierarchy captions on row 2, level captions on row
                    ' 3 and the first member on row 4, the same row where data values start.
                    If mvarFixedRowCount >= 2 Then
                        r = mvarFixedRowCount - 2
                    End If
                    ' This block never writes column 0; the first row hierarchy starts in column
                    ' 1.
                    Dim c As Integer = 1

                    For Each MyHeirarchy As QueryStaticReportHierarchy In mvarRowHeirarchies
                        Dim MyRow As Integer = r
                        Dim MyCol As Integer = c

                        ' The hierarchy caption is repeated above each of the hierarchy's levels,
                        ' one column per level.
                        For m As Integer = 1 To MyHeirarchy.QueryStaticReportLevels.Count
                            If MyHeirarchy.DimensionName <> MyHeirarchy.HierarchyName Then
                                If (MyHeirarchy.DimensionName & "." & MyHeirarchy.HierarchyName).Length > TableColumnHeaderLength Then
                                    MyGrid(MyRow, MyCol) = (MyHeirarchy.DimensionName & "." & MyHeirarchy.HierarchyName).Substring(0, System.Math.Min(TableColumnHeaderLength, (MyHeirarchy.DimensionName & "." & MyHeirarchy.HierarchyName).Length)) & "..."
                                Else
                                    MyGrid(MyRow, MyCol) = MyHeirarchy.DimensionName & "." & MyHeirarchy.HierarchyName
                                End If
                                If Not MyImageList16Olap Is Nothing AndAlso Not SuppressIcon Then
                                    MyGrid.SetCellImage(MyRow, MyCol, MyImageList16Olap.Images(11))
                                End If
                            Else
                                If MyHeirarchy.HierarchyName.Length > TableColumnHeaderLength Then
                                    MyGrid(MyRow, MyCol) = MyHeirarchy.HierarchyName.Substring(0, System.Math.Min(TableColumnHeaderLength, MyHeirarchy.HierarchyName.Length)) & "..."
                                Else
                                    MyGrid(MyRow, MyCol) = MyHeirarchy.HierarchyName
                                End If
                                If Not MyImageList16Olap Is Nothing AndAlso Not SuppressIcon Then
                                    If MyHeirarchy.IsMeasureHeirarchy Then
                                        MyGrid.SetCellImage(MyRow, MyCol, MyImageList16Olap.Images(10))
                                    Else
                                        MyGrid.SetCellImage(MyRow, MyCol, MyImageList16Olap.Images(6))
                                    End If
                                End If
                            End If
                            MyCol = MyCol + 1
                        Next
                        ' Level captions go on the row under the hierarchy captions, and MyCol
                        ' returns to the hierarchy's first column.
                        MyRow = MyRow + 1
                        ' end of Headers
                        MyCol = c
                        For Each MyLevel As QueryStaticReportLevel In MyHeirarchy.QueryStaticReportLevels
                            If MyLevel.LevelCaption.Length > TableColumnHeaderLength Then
                                MyGrid(MyRow, MyCol) = MyLevel.LevelCaption.Substring(0, System.Math.Min(TableColumnHeaderLength, MyLevel.LevelCaption.Length)) & "..."
                            Else
                                MyGrid(MyRow, MyCol) = MyLevel.LevelCaption
                            End If
                            If Not MyImageList16Olap Is Nothing AndAlso Not SuppressIcon Then
                                ' The level icon index comes from IconHelper.GetLevelIconIndex,
                                ' based on the level's depth.
                                MyGrid.SetCellImage(MyRow, MyCol, MyImageList16Olap.Images(IconHelper.GetLevelIconIndex(MyLevel.LevelDepth)))
                            End If
                            ' A level's members run down its column, one row each. Afterwards
                            ' MyRow is moved back by the member count, so the next level's caption
                            ' lands on the same row. With 3 members under a caption on row 3, rows
                            ' 4 to 6 are filled and MyRow returns to 3.
                            If MyLevel.QueryStaticReportMembers.Count > 0 Then
                                For Each MyMember As QueryStaticReportMember In MyLevel.QueryStaticReportMembers
                                    MyRow = MyRow + 1
                                    If MyMember.MemberCaption <> "" Then
                                        If MyMember.MemberCaption.Length > TableColumnHeaderLength Then
                                            MyGrid(MyRow, MyCol) = MyMember.MemberCaption.Substring(0, System.Math.Min(TableColumnHeaderLength, MyMember.MemberCaption.Length)) & "..."
                                        Else
                                            MyGrid(MyRow, MyCol) = MyMember.MemberCaption
                                        End If
                                        MyGrid.SetUserData(MyRow, MyCol, MyMember)
                                    Else
                                        MyGrid(MyRow, MyCol) = " "
                                    End If
                                    If Not MyImageList16Olap Is Nothing AndAlso Not SuppressIcon Then
                                        If MyMember.LevelUniqueName.ToUpper = TOKEN_MEASURES_LEVEL_UNIQUE_NAME.ToUpper Then
                                            MyGrid.SetCellImage(MyRow, MyCol, MyImageList16Olap.Images(30))
                                        Else
                                            MyGrid.SetCellImage(MyRow, MyCol, MyImageList16Olap.Images(33))
                                        End If
                                    End If
                                Next
                                MyRow = MyRow - MyLevel.QueryStaticReportMembers.Count
                            End If
                            MyCol = MyCol + 1
                        Next
                        ' c advances by this hierarchy's level count, so the next row hierarchy
                        ' starts in the column right after it. Example: hierarchies with 2 and 3
                        ' levels use columns 1 to 2 and 3 to 5.
                        c = c + MyHeirarchy.QueryStaticReportLevels.Count
                    Next
                End If
            Else
                ' Same row-axis layout as above, without truncation.
                If Not mvarRowHeirarchies Is Nothing AndAlso mvarRowHeirarchies.Count > 0 Then
                    ' yes we want to pick first mvarFixedRowCount -2 rows
                    ' because next iterator will add one to the row value before populating the hierarchy
                    Dim r As Integer
                    If mvarFixedRowCount >= 2 Then
                        r = mvarFixedRowCount - 2
                    End If
                    Dim c As Integer = 1

                    For Each MyHeirarchy As QueryStaticReportHierarchy In mvarRowHeirarchies
                        Dim MyRow As Integer = r
                        Dim MyCol As Integer = c

                        For m As Integer = 1 To MyHeirarchy.QueryStaticReportLevels.Count
                            If MyHeirarchy.DimensionName <> MyHeirarchy.HierarchyName Then
                                MyGrid(MyRow, MyCol) = MyHeirarchy.DimensionName & "." & MyHeirarchy.HierarchyName
                                If Not MyImageList16Olap Is Nothing AndAlso Not SuppressIcon Then
                                    MyGrid.SetCellImage(MyRow, MyCol, MyImageList16Olap.Images(11))
                                End If
                            Else
                                MyGrid(MyRow, MyCol) = MyHeirarchy.HierarchyName
                                If Not MyImageList16Olap Is Nothing AndAlso Not SuppressIcon Then
                                    If MyHeirarchy.IsMeasureHeirarchy Then
                                        MyGrid.SetCellImage(MyRow, MyCol, MyImageList16Olap.Images(10))
                                    Else
                                        MyGrid.SetCellImage(MyRow, MyCol, MyImageList16Olap.Images(6))
                                    End If
                                End If
                            End If
                            MyCol = MyCol + 1
                        Next
                        MyRow = MyRow + 1
                        ' end of Headers
                        MyCol = c
                        For Each MyLevel As QueryStaticReportLevel In MyHeirarchy.QueryStaticReportLevels
                            MyGrid(MyRow, MyCol) = MyLevel.LevelCaption
                            If Not MyImageList16Olap Is Nothing AndAlso Not SuppressIcon Then
                                MyGrid.SetCellImage(MyRow, MyCol, MyImageList16Olap.Images(IconHelper.GetLevelIconIndex(MyLevel.LevelDepth)))
                            End If
                            If MyLevel.QueryStaticReportMembers.Count > 0 Then
                                For Each MyMember As QueryStaticReportMember In MyLevel.QueryStaticReportMembers
                                    MyRow = MyRow + 1
                                    If MyMember.MemberCaption <> "" Then
                                        MyGrid(MyRow, MyCol) = MyMember.MemberCaption
                                        MyGrid.SetUserData(MyRow, MyCol, MyMember)
                                    Else
                                        MyGrid(MyRow, MyCol) = " "
                                    End If
                                    If Not MyImageList16Olap Is Nothing AndAlso Not SuppressIcon Then
                                        If MyMember.LevelUniqueName.ToUpper = TOKEN_MEASURES_LEVEL_UNIQUE_NAME.ToUpper Then
                                            MyGrid.SetCellImage(MyRow, MyCol, MyImageList16Olap.Images(30))
                                        Else
                                            MyGrid.SetCellImage(MyRow, MyCol, MyImageList16Olap.Images(33))
                                        End If
                                    End If
                                Next
                                MyRow = MyRow - MyLevel.QueryStaticReportMembers.Count
                            End If
                            MyCol = MyCol + 1
                        Next
                        c = c + MyHeirarchy.QueryStaticReportLevels.Count
                    Next
                End If
            End If
            ' populate data
            If Not mvarDataArray Is Nothing Then
                Dim MyStyle As CellStyle
                ' The "DataStyle" style is created only the first time. Later calls reuse the
                ' existing one as it is, so changing the settings below affects only a grid that
                ' doesn't have it yet.
                If Not MyGridControl.Styles("DataStyle") Is Nothing Then
                    MyStyle = MyGridControl.Styles("DataStyle")
                Else
                    MyStyle = MyGridControl.Styles.Add("DataStyle")
                    MyStyle.Font = New Font(MyGridControl.Font, FontStyle.Regular)
                    MyStyle.BackColor = Color.White
                    MyStyle.ForeColor = SystemColors.ControlText
                    MyStyle.TextAlign = TextAlignEnum.RightCenter
                    MyStyle.Border.Color = SystemColors.ControlLight
                End If
                ' Grid positions and data-array positions are counted separately. The grid starts
                ' at this object's fixed row and column counts, while the array is read from the
                ' panel's FixedRowCount and FixedColumnCount, so the two offsets can differ.
                ' Example: grid fixed rows 4 and panel fixed rows 2 means grid row 4 shows array
                ' row 2.
                Dim rownum As Integer = mvarFixedRowCount
                Dim valrow As Integer = mvarQueryStaticReportPanel.FixedRowCount
                Dim v As QueryStaticReportCell
                For row As Integer = 0 To mvarRowCount - 1
                    Dim colnum As Integer = mvarFixedColumnCount
                    Dim valCol As Integer = mvarQueryStaticReportPanel.FixedColumnCount
                    ' Exactly mvarRowCount by mvarColumnCount values are copied; array entries
                    ' outside that range are not shown.
                    For col As Integer = 0 To mvarColumnCount - 1
                        Dim sty As CellStyle = MyStyle
                        ' The array is read as two-dimensional with the row index first. Each
                        ' entry is cast to QueryStaticReportCell, so an entry of another type
                        ' raises an exception that ends the fill.
                        v = CType(mvarDataArray.GetValue(valrow, valCol), QueryStaticReportCell)
                        MyGrid(rownum, colnum) = v.CellFormattedValue
                        ' determine style
                        If Not MyGrid.Styles(v.CellMeasureCaption & "_MeasureStyle") Is Nothing Then
                            ' A style named after the cell's measure caption plus "_MeasureStyle"
                            ' replaces DataStyle for that cell when the grid has one; otherwise
                            ' the cell keeps DataStyle.
                            sty = MyGrid.Styles(v.CellMeasureCaption & "_MeasureStyle")
                        End If
                        MyGrid.SetCellStyle(rownum, colnum, sty)
                        ' The whole QueryStaticReportCell is kept as user data, so everything it
                        ' holds stays attached to the grid cell, not only the formatted text.
                        MyGrid.SetUserData(rownum, colnum, v)
                        colnum = colnum + 1
                        valCol = valCol + 1
                    Next
                    valrow = valrow + 1
                    rownum = rownum + 1
                Next
            End If
            ' Every column, fixed ones included, is fitted to the content just written before
            ' painting is turned back on.
            For i = 0 To MyGrid.Cols.Count - 1
                MyGrid.AutoSizeCol(i)
            Next i
            MyGrid.Redraw = True
            ' Clears only the local reference; the grid itself stays with the caller.
            MyGrid = Nothing
        Catch ex As Exception
            ' Any exception ends the fill and is reported, leaving whatever cells are already written.
            ' Turning Redraw back on here keeps the grid from staying frozen.
            MyGridControl.Redraw = True
            ' Reports the method name, "Cellset" as the axis label, and the exception text.
            ErrorMessage("DisplayFullCellset", ex.Message, "Cellset")
        End Try


    End Sub
#End Region

#Region " Error Message"
    ''' <summary>
    ''' Shows a modal error box whose first line reads "source - axis", followed by a blank line and
    ''' the exception message, with only an OK button.
    ''' </summary>
    Private Sub ErrorMessage(ByVal MySource As String, ByVal ExMessage As String, ByVal MyAxis As String)
        MessageBox.Show(MySource & " - " & MyAxis & vbCrLf & vbCrLf & ExMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub
#End Region

End Class
End Namespace
