' Prepares a C1FlexGrid to show a pivot-style query result and reads back the OLAP members stored
' behind its header cells. PrepareFastGrid_Pivot counts the leading active levels of each column
' and row hierarchy from PivotHcolumns and PivotHrows, records each hierarchy's level count and
' zero-based start position, adds header rows for extra column levels, and sizes the grid's cells,
' fixed areas and frozen areas. PrepareFastGridForDisplay then rebuilds per-measure maximum and
' minimum styles and the query highlight styles, and raises row heights to the tallest font among
' them. It sets heights on rows by index, so the grid must already be sized. GetFastDDElements and
' GetFastDDRowElements walk the fixed header cells that belong to one data cell and wrap each
' stored Member in a TableMember, keeping measure members apart.
Option Strict Off
Option Explicit On 

Imports System.Collections.Generic
Imports System.Drawing
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.CP3.Expressions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult

#Region "Variables"

#End Region

        ''' <summary>
        ''' Exceptions are swallowed at two levels: a failure while counting levels still lets the
        ''' grid be sized from whatever counts were reached, and a failure while sizing ends the
        ''' method quietly.
        ''' </summary>
        Private Sub PrepareFastGrid_Pivot(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
            ' Running total of active levels over all column hierarchies; it decides how many
            ' extra fixed header rows are added below.
            Dim MyCount As Integer = 0
            Try
                ' After clearing, only the first style named "DataStyle" has its Format reset to
                ' empty, so a number format from an earlier result does not carry over.
                GridHelperClass.ClearGrid(MyGridControl)
                If MyGridControl.Styles IsNot Nothing AndAlso MyGridControl.Styles.Count > 0 Then
                    Dim MyRowStyle As C1.Win.C1FlexGrid.CellStyle
                    For Each MyRowStyle In MyGridControl.Styles
                        If MyRowStyle.Name = "DataStyle" Then
                            MyGridControl.Styles(MyRowStyle.Name).Format = ""
                            Exit For
                        End If
                    Next
                End If
                ' The flag is set before any counting, so it stays True even if a later step
                ' throws and is swallowed.
                GridPreparedPassed = True
                Dim MyHierarchy As Server.Heirarchy
                Try
                    ' The four dictionaries are emptied because the loops below use Add, which
                    ' throws on a key left over from an earlier run.
                    If Not PivotColumnsHierarchiesLevelCount Is Nothing Then PivotColumnsHierarchiesLevelCount.Clear()
                    If Not PivotColumnsHierarchiesPosition Is Nothing Then PivotColumnsHierarchiesPosition.Clear()
                    If Not PivotRowsRowsHierarchiesLevelCount Is Nothing Then PivotRowsRowsHierarchiesLevelCount.Clear()
                    If Not PivotRowsHierarchiesPosition Is Nothing Then PivotRowsHierarchiesPosition.Clear()
                    ' xx is a 1-based running offset. Each hierarchy's position is stored as xx -
                    ' 1 and xx grows by the number of levels listed for it, active or not.
                    ' Hierarchies with 3 and 2 listed levels get positions 0 and 3.
                    Dim xx As Integer = 1
                    ' For mixed tables the column hierarchies are not counted, so the column
                    ' dictionaries stay empty and the fixed row count is left alone below.
                    If IsMixedTable Then
                    Else
                        For Each MyHierarchy In CPColumnQueryHierarchies
                            ' Keys are upper-cased unique names, so a match depends on
                            ' PivotHcolumns being keyed the same way.
                            If PivotHcolumns.ContainsKey(MyHierarchy.UniqueName.ToUpper) Then
                                Dim MyLevelsCount As Integer = 0
                                Dim HasInactiveLevel As Boolean = False
                                ' Only the first entry of each level's inner collection is
                                ' checked, because both branches leave the inner loop. Counting
                                ' stops at the first level that is not "active": levels marked
                                ' active, active, inactive, active give a count of 2.
                                For Each MyLevel In PivotHcolumns(MyHierarchy.UniqueName.ToUpper)
                                    For Each MyMeasure In MyLevel.Value
                                        If MyMeasure.Value = "active" Then
                                            MyLevelsCount = MyLevelsCount + 1
                                            Exit For
                                        Else
                                            HasInactiveLevel = True
                                            Exit For
                                        End If
                                    Next
                                    If HasInactiveLevel Then Exit For
                                Next
                                MyCount = MyCount + MyLevelsCount
                                ' A unique name that appears twice in CPColumnQueryHierarchies
                                ' makes Add throw, which ends all remaining counting through the
                                ' inner Catch.
                                PivotColumnsHierarchiesLevelCount.Add(MyHierarchy.UniqueName.ToUpper, MyLevelsCount)
                                PivotColumnsHierarchiesPosition.Add(MyHierarchy.UniqueName.ToUpper, xx - 1)
                                xx = xx + PivotHcolumns(MyHierarchy.UniqueName.ToUpper).Count
                            End If
                        Next
                    End If
                    xx = 1
                    Dim MyCount2 As Integer = 0
                    ' Row hierarchies are counted the same way from PivotHrows, with their own
                    ' offset restarting at 1. Their counts only fill the row dictionaries and do
                    ' not change any fixed counts here.
                    For Each MyHierarchy In CPRowQueryHierarchies
                        If PivotHrows.ContainsKey(MyHierarchy.UniqueName.ToUpper) Then
                            Dim MyLevelsCount As Integer = 0
                            Dim HasInactiveLevel As Boolean = False
                            For Each MyLevel In PivotHrows(MyHierarchy.UniqueName.ToUpper)
                                For Each MyMeasure In MyLevel.Value
                                    If MyMeasure.Value = "active" Then
                                        MyLevelsCount = MyLevelsCount + 1
                                        Exit For
                                    Else
                                        HasInactiveLevel = True
                                        Exit For
                                    End If
                                Next
                                If HasInactiveLevel Then Exit For
                            Next
                            MyCount2 = MyCount2 + MyLevelsCount
                            PivotRowsRowsHierarchiesLevelCount.Add(MyHierarchy.UniqueName.ToUpper, MyLevelsCount)
                            PivotRowsHierarchiesPosition.Add(MyHierarchy.UniqueName.ToUpper, xx - 1)
                            xx = xx + PivotHrows(MyHierarchy.UniqueName.ToUpper).Count
                        End If
                    Next
                    If Not IsMixedTable Then
                        If MyCount < 1 Then
                            mvarFixedRowCount = mvarFixedRowCount
                        Else
                            ' The active levels, minus the number of column hierarchies, are added
                            ' as extra fixed rows. Two column hierarchies with 3 and 1 active
                            ' levels give 4 - 2 = 2 more rows. The subtraction uses every column
                            ' hierarchy, including ones missing from PivotHcolumns.
                            mvarFixedRowCount = mvarFixedRowCount + (MyCount - CPColumnQueryHierarchies.Count)
                        End If
                    End If
                    ' When measures sit on the rows axis, MeasurePositionInRows becomes the
                    ' zero-based index of the first measure hierarchy: rows [Date], [Measures],
                    ' [Product] give 1. With no measure hierarchy it equals the number of row
                    ' hierarchies.
                    If MeasuresAxisPosition = 1 Then
                        Dim xx1 As Integer = 0
                        For Each MyHierarchy In CPRowQueryHierarchies
                            If MyHierarchy.IsMeasureHierarchy Then Exit For
                            xx1 = xx1 + 1
                        Next
                        MeasurePositionInRows = xx1
                    End If
                Catch ex As Exception
                End Try
                With MyGridControl
                    ' CorrectFixedRowCols runs before the counts are read, so any change it makes
                    ' to the mvar counts shows up in the grid size.
                    CorrectFixedRowCols()
                    .Cols.Count = mvarColumnCount + mvarFixedColumnCount
                    .Rows.Count = mvarRowCount + mvarFixedRowCount
                    ' With no data rows, one extra zero-height row is appended so the row count
                    ' exceeds the fixed count and every header row can still be fixed.
                    If mvarFixedRowCount >= .Rows.Count Then
                        .Rows.Count = mvarFixedRowCount + 1
                        .Rows(mvarFixedRowCount).Height = 0
                    End If
                    .Rows.Fixed = mvarFixedRowCount

                    ' The same padding for columns: a zero-width column is added when there are no
                    ' data columns.
                    If mvarFixedColumnCount >= .Cols.Count Then
                        .Cols.Count = mvarFixedColumnCount + 1
                        .Cols(mvarFixedColumnCount).Width = 0
                    End If
                    ' In the IsItExcelTest mode no columns are fixed, so the row-header columns
                    ' are laid out as ordinary cells.
                    If IsItExcelTest Then
                        .Cols.Fixed = 0
                    Else
                        .Cols.Fixed = mvarFixedColumnCount
                    End If

                    ' Unless CPVersion1 is "2.0", freezing is allowed both ways, the row-header
                    ' columns are frozen and no rows are frozen beyond the fixed ones.
                    If CPVersion1 <> "2.0" Then
                        .AllowFreezing = C1.Win.C1FlexGrid.AllowFreezingEnum.Both
                        .Cols.Frozen = mvarFixedColumnCount
                        .Rows.Frozen = 0
                    End If
                End With
            Catch ex As Exception

            End Try
        End Sub


        ''' <summary>
        ''' Works out one data-row height, the tallest font among the data style, measure styles,
        ''' column header style and query highlight styles. It applies that height, plus
        ''' RowHeightConstant, to every row from FixedRowCount on. Fixed rows get the row header
        ''' font height plus the same constant.
        ''' </summary>
        Protected Overridable Sub PrepareFastGridForDisplay(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
            Try
                Dim MyRowHeader As C1.Win.C1FlexGrid.CellStyle = StyleFixedRow(MyGridControl, "TableRowHeaderStyle")  'this one will be used to correct the fixed rows height
                Dim MyColumnHeader As C1.Win.C1FlexGrid.CellStyle = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
                Dim MyDataCellStyle As C1.Win.C1FlexGrid.CellStyle = StyleData(MyGridControl, "DataStyle") 'this one will be used to correct all the rows heights
                Dim MaxHEight As Integer = MyDataCellStyle.Font.Height
                With MyGridControl
                    ' Each "_MAXIMUM" and "_MINIMUM" style is removed and then added again, copied
                    ' from DataStyle. Every run therefore rebuilds them from the current measure
                    ' colours.
                    If IsExceptionDefined Then
                        Try
                            Dim i As Integer
                            For i = 0 To Me.QueryMeasures.Count - 1
                                If Not MyGridControl.Styles(Me.QueryMeasures(i).MeasureCaption & "_MAXIMUM") Is Nothing Then
                                    MyGridControl.Styles.Remove(Me.QueryMeasures(i).MeasureCaption & "_MAXIMUM")
                                End If
                                If Not MyGridControl.Styles(Me.QueryMeasures(i).MeasureCaption & "_MINIMUM") Is Nothing Then
                                    MyGridControl.Styles.Remove(Me.QueryMeasures(i).MeasureCaption & "_MINIMUM")
                                End If
                            Next
                            Dim MeasureMaxStyle As C1.Win.C1FlexGrid.CellStyle
                            Dim MeasureMinStyle As C1.Win.C1FlexGrid.CellStyle
                            For i = 0 To Me.QueryMeasures.Count - 1
                                MeasureMaxStyle = MyGridControl.Styles.Add(Me.QueryMeasures(i).MeasureCaption & "_MAXIMUM", MyDataCellStyle)
                                MeasureMaxStyle.BackColor = Me.QueryMeasures(i).MaximumBackColor
                                MeasureMaxStyle.ForeColor = Me.QueryMeasures(i).MaximumForeColor
                                MeasureMinStyle = MyGridControl.Styles.Add(Me.QueryMeasures(i).MeasureCaption & "_MINIMUM", MyDataCellStyle)
                                MeasureMinStyle.BackColor = Me.QueryMeasures(i).MinimumBackColor
                                MeasureMinStyle.ForeColor = Me.QueryMeasures(i).MinimumForeColor

                                ' Alignment starts from DataStyle and is replaced by the measure's
                                ' own "_MeasureStyle" alignment when that style exists.
                                MeasureMaxStyle.TextAlign = MyDataCellStyle.TextAlign
                                MeasureMinStyle.TextAlign = MyDataCellStyle.TextAlign

                                If Not MyGridControl.Styles(Me.QueryMeasures(i).MeasureCaption & "_MeasureStyle") Is Nothing Then
                                    MeasureMaxStyle.TextAlign = MyGridControl.Styles(Me.QueryMeasures(i).MeasureCaption & "_MeasureStyle").TextAlign
                                    MeasureMinStyle.TextAlign = MyGridControl.Styles(Me.QueryMeasures(i).MeasureCaption & "_MeasureStyle").TextAlign
                                End If
                            Next

                            For i = 0 To Me.QueryMeasures.Count - 1
                                If Not MyGridControl.Styles(Me.QueryMeasures(i).MeasureCaption & "_MAXIMUM") Is Nothing Then
                                    If MyGridControl.Styles(Me.QueryMeasures(i).MeasureCaption & "_MAXIMUM").Font.Height > MaxHEight Then MaxHEight = MyGridControl.Styles(Me.QueryMeasures(i).MeasureCaption & "_MAXIMUM").Font.Height
                                End If
                                If Not MyGridControl.Styles(Me.QueryMeasures(i).MeasureCaption & "_MINIMUM") Is Nothing Then
                                    If MyGridControl.Styles(Me.QueryMeasures(i).MeasureCaption & "_MINIMUM").Font.Height > MaxHEight Then MaxHEight = MyGridControl.Styles(Me.QueryMeasures(i).MeasureCaption & "_MINIMUM").Font.Height
                                End If
                            Next

                        Catch ex As Exception
                            ' A failure anywhere in this block sets the height back to the data
                            ' font alone, dropping any taller measure font already found.
                            MaxHEight = MyDataCellStyle.Font.Height
                        End Try
                    End If
                    If Me.QueryMeasures.IsMeasureStyleAvailable Then
                        Try
                            Dim i As Integer
                            For i = 0 To Me.QueryMeasures.Count - 1
                                If Not MyGridControl.Styles(Me.QueryMeasures(i).MeasureCaption & "_MeasureStyle") Is Nothing Then
                                    If MyGridControl.Styles(Me.QueryMeasures(i).MeasureCaption & "_MeasureStyle").Font.Height > MaxHEight Then MaxHEight = MyGridControl.Styles(Me.QueryMeasures(i).MeasureCaption & "_MeasureStyle").Font.Height
                                End If
                            Next
                        Catch ex As Exception
                            ' This fallback also drops the heights found in the exception-style
                            ' block above, not only those from this loop.
                            MaxHEight = MyDataCellStyle.Font.Height
                        End Try
                    End If

                    ' Data rows are never shorter than the column header font.
                    If MaxHEight < MyColumnHeader.Font.Height Then MaxHEight = MyColumnHeader.Font.Height
                    ' KPI detection runs only for server types other than the four tested here;
                    ' for those four, mvarIsKPIdefined keeps its earlier value.
                    If mvarSelectedCube.ServerType <> Server.OlapServerType.OlapSqlServer Then
                        If mvarSelectedCube.ServerType <> Server.OlapServerType.SapBwServer Then
                            If mvarSelectedCube.ServerType <> Server.OlapServerType.SapHanaServer Then
                                If mvarSelectedCube.ServerType <> Server.OlapServerType.PQSServer Then
                                    Me.mvarIsKPIdefined = False
                                    Try
                                        If Not Me.QueryMeasures Is Nothing Then
                                            If Me.QueryMeasures.Count > 0 Then
                                                For Each MyMeasure As QueryMeasure In Me.QueryMeasures
                                                    ' Every measure extracts its KPI info from the
                                                    ' selected cube. The flag becomes True at the first
                                                    ' measure with a KPI and stays True for the rest of
                                                    ' the loop.
                                                    Call MyMeasure.ExtractKPIInfo(mvarSelectedCube)
                                                    If Not mvarIsKPIdefined Then
                                                        mvarIsKPIdefined = Not MyMeasure.KPI Is Nothing
                                                    End If
                                                Next
                                            End If
                                        End If
                                    Catch ex As System.Exception
                                        mvarIsKPIdefined = False
                                    End Try
                                    ' When a KPI is present, data rows are at least 36 high.
                                    If IsKPIdefined AndAlso MaxHEight < 36 Then MaxHEight = 36
                                End If
                            End If
                        End If
                    End If
                    ' In query mode the max and min highlight styles are created once, using a
                    ' bold copy of the grid font, white text, right alignment and a red or blue
                    ' background. Existing styles with those names are reused unchanged.
                    If ResultsMode = GridResultsModeEnum.Query Then
                        Dim QueryMaxStyle As C1.Win.C1FlexGrid.CellStyle
                        If Not MyGridControl.Styles.Item("QueryMaxStyle") Is Nothing Then
                            QueryMaxStyle = MyGridControl.Styles.Item("QueryMaxStyle")
                        Else
                            QueryMaxStyle = MyGridControl.Styles.Add("QueryMaxStyle")
                            QueryMaxStyle.Font = New System.Drawing.Font(MyGridControl.Font, FontStyle.Bold)
                            QueryMaxStyle.BackColor = Color.Red
                            QueryMaxStyle.ForeColor = Color.White
                            QueryMaxStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                        End If

                        Dim QueryMinStyle As C1.Win.C1FlexGrid.CellStyle
                        If Not MyGridControl.Styles.Item("QueryMinStyle") Is Nothing Then
                            QueryMinStyle = MyGridControl.Styles.Item("QueryMinStyle")
                        Else
                            QueryMinStyle = MyGridControl.Styles.Add("QueryMinStyle")
                            QueryMinStyle.Font = New System.Drawing.Font(MyGridControl.Font, FontStyle.Bold)
                            QueryMinStyle.BackColor = Color.Blue
                            QueryMinStyle.ForeColor = Color.White
                            QueryMinStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                        End If

                        If MaxHEight < QueryMaxStyle.Font.Height Then MaxHEight = QueryMaxStyle.Font.Height
                        If MaxHEight < QueryMinStyle.Font.Height Then MaxHEight = QueryMinStyle.Font.Height
                    End If

                    ' Fixed rows are resized only when the row header font is taller than the grid
                    ' font; otherwise they keep their current height.
                    If MyGridControl.Font.Height < MyRowHeader.Font.Height Then
                        If FixedRowCount > 0 Then
                            Dim i As Integer
                            For i = 0 To FixedRowCount - 1
                                .Rows(i).Height = MyRowHeader.Font.Height + RowHeightConstant
                            Next i
                        End If
                    End If
                    ' Data rows are resized only when the computed height exceeds the grid font
                    ' and there is at least one data row and column.
                    If MyGridControl.Font.Height < MaxHEight Then
                        If ColumnCount > 0 Then
                            If RowCount > 0 Then
                                Dim i As Integer
                                For i = FixedRowCount To .Rows.Count - 1
                                    .Rows(i).Height = MaxHEight + RowHeightConstant
                                Next i
                            End If
                        End If
                    End If
                End With
            Catch ex As Exception
            End Try
        End Sub


        ''' <summary>
        ''' Collects the members stored as user data in the header cells of one data cell. The fixed
        ''' rows above MyColumn give COLUMNS-axis members and the fixed columns left of MyRow give
        ''' ROWS-axis members. Measure-level members go into MyMeasureElements instead of the
        ''' result; that list is created when Nothing, and the caller sees it because it is ByRef.
        ''' An exception returns whatever was gathered so far.
        ''' </summary>
        Public Function GetFastDDElements(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
                                          ByVal MyRow As Integer, _
                                          ByVal MyColumn As Integer, _
                                          Optional ByRef MyMeasureElements As List(Of ITableMember) = Nothing) As List(Of ITableMember)
            Dim retresult As New List(Of ITableMember)
            Try
                With MyGridControl
                    ' The column-header scan uses the grid's actual fixed rows, while the
                    ' row-header scan below uses FixedColumnCount rather than .Cols.Fixed.
                    If .Rows.Fixed > 0 Then
                        Dim MyMember As Microsoft.AnalysisServices.AdomdClient.Member
                        Dim iR As Integer
                        For iR = 0 To .Rows.Fixed - 1
                            ' GetType Is compares the exact type, so only objects whose runtime
                            ' type is exactly Member are taken; any other user data is skipped.
                            If .GetUserData(iR, MyColumn) IsNot Nothing AndAlso .GetUserData(iR, MyColumn).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                                MyMember = CType(.GetUserData(iR, MyColumn), Microsoft.AnalysisServices.AdomdClient.Member)
                                ' Both sides are upper-cased, so the measures-level check ignores
                                ' case.
                                If MyMember.LevelName.ToUpper <> "[Measures].[MeasuresLevel]".ToUpper Then
                                    retresult.Add(New TableMember(MyMember, mvarSelectedCube.GetParentLevel(MyMember), TableAxisIndexEnum.COLUMNS))
                                ElseIf MyMeasureElements Is Nothing Then
                                    MyMeasureElements = New List(Of ITableMember)
                                    MyMeasureElements.Add(New TableMember(MyMember, mvarSelectedCube.GetParentLevel(MyMember), TableAxisIndexEnum.COLUMNS))
                                Else
                                    MyMeasureElements.Add(New TableMember(MyMember, mvarSelectedCube.GetParentLevel(MyMember), TableAxisIndexEnum.COLUMNS))
                                End If
                            End If
                        Next
                    End If
                    ' Scans the row-header columns of MyRow in order. The result holds column
                    ' members first, then row members, each in header order.
                    If FixedColumnCount > 0 Then
                        Dim MyMember As Microsoft.AnalysisServices.AdomdClient.Member
                        Dim iR As Integer
                        For iR = 0 To FixedColumnCount - 1
                            If .GetUserData(MyRow, iR) IsNot Nothing AndAlso .GetUserData(MyRow, iR).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                                MyMember = CType(.GetUserData(MyRow, iR), Microsoft.AnalysisServices.AdomdClient.Member)
                                If MyMember.LevelName.ToUpper <> "[Measures].[MeasuresLevel]".ToUpper Then
                                    retresult.Add(New TableMember(MyMember, mvarSelectedCube.GetParentLevel(MyMember), TableAxisIndexEnum.ROWS))
                                ElseIf MyMeasureElements Is Nothing Then
                                    MyMeasureElements = New List(Of ITableMember)
                                    MyMeasureElements.Add(New TableMember(MyMember, mvarSelectedCube.GetParentLevel(MyMember), TableAxisIndexEnum.ROWS))
                                Else
                                    MyMeasureElements.Add(New TableMember(MyMember, mvarSelectedCube.GetParentLevel(MyMember), TableAxisIndexEnum.ROWS))
                                End If
                            End If
                        Next
                    End If
                End With
            Catch ex As Exception
            End Try
            GetFastDDElements = retresult
        End Function

        ''' <summary>
        ''' Returns only the ROWS-axis members in the row-header columns of MyRow, in column order.
        ''' Measure-level members are dropped rather than collected, and an exception returns the
        ''' members found so far.
        ''' </summary>
        Public Function GetFastDDRowElements(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
                                             ByVal MyRow As Integer) As List(Of ITableMember)

            Dim retresult As New List(Of ITableMember)
            Try
                With MyGridControl
                    If FixedColumnCount > 0 Then
                        Dim MyMember As Microsoft.AnalysisServices.AdomdClient.Member
                        Dim iR As Integer
                        For iR = 0 To FixedColumnCount - 1
                            ' As in GetFastDDElements, only user data whose exact type is Member
                            ' is read.
                            If .GetUserData(MyRow, iR) IsNot Nothing AndAlso .GetUserData(MyRow, iR).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                                MyMember = CType(.GetUserData(MyRow, iR), Microsoft.AnalysisServices.AdomdClient.Member)
                                If MyMember.LevelName.ToUpper <> "[Measures].[MeasuresLevel]".ToUpper Then
                                    retresult.Add(New TableMember(MyMember, mvarSelectedCube.GetParentLevel(MyMember), TableAxisIndexEnum.ROWS))
                                End If
                            End If
                        Next
                    End If
                End With
            Catch ex As Exception
            End Try
            GetFastDDRowElements = retresult
        End Function


    End Class
End Namespace
