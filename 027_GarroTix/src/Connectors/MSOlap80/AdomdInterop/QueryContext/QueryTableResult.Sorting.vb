' Sorts the rows of the OLAP result grid and keeps the objects attached to grid cells in step with
' the new row order. Each sort entry point first records the sort mode and the sorted column in
' shared fields. It then sorts the scrollable rows above the trailing sum rows. Two of the three
' variants then walk the sorted rows, rewriting row numbers in each cell's user data and copying
' cell objects into the data array at their new positions, and SortGridByRow1 also rebuilds the
' row parser's hierarchies to follow the sorted order. Every variant ends by reapplying the
' display mode, and a helper maps a column header caption back to a query measure.
#Region " Imports "

Imports System
Imports System.Drawing
Imports System.Collections
Imports System.Windows.Forms
Imports System.Drawing.Imaging

#If ORION <> "1" Then
Imports GarroTix.Orion.Core
#End If

Imports Microsoft.AnalysisServices
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports GarroTix.Common.Tooltips

Imports GarroTixInteropAdomdParser

Imports GarroTix.CP3.Expressions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

#End Region

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

#Region " Class QueryTableResult "

    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult

#Region " Class Members "

        ''' <summary>
        ''' Selected display mode; any mode other than GarroTix_Extended is reapplied after each sort
        ''' by passing through Classic.
        ''' </summary>
        Private mvarResultsMode As GridResultsModeEnum
        ''' <summary>
        ''' Count of trailing grid rows left out of every sort range and of the renumbering passes,
        ''' which stop at Rows.Count - mvarSumRowCount - 1.
        ''' </summary>
        Private mvarSumRowCount As Integer
        ''' <summary>
        ''' Count of trailing grid columns skipped by the renumbering passes, which stop at
        ''' Cols.Count - mvarSumColumnCount - 1; the sort ranges themselves are not limited by it.
        ''' </summary>
        Private mvarSumColumnCount As Integer

        ''' <summary>
        ''' Flags read by SetExtendedAfterSort to decide which extended decorations are redrawn
        ''' after a sort.
        ''' </summary>
        Public bIsBlanksRow As Boolean
        Public bIsBlanksColumns As Boolean
        Public bIsShortHierarchyName As Boolean

        ''' <summary>
        ''' Column of the most recent sort; SortGridByColumnFull compares against it to toggle
        ''' direction, and the row sorts overwrite it with their own column.
        ''' </summary>
        Private mvarLastSortedCol As Integer

#End Region

#Region " Private Methods "

        ''' <summary>
        ''' Restores the extended-mode decorations that a sort disturbs: exception display, column
        ''' blanks, row blanks and the short hierarchy caption. Each is gated by its own flag, the
        ''' caption also needs at least one fixed row, and all are called with False.
        ''' </summary>
        Private Sub SetExtendedAfterSort(ByRef mygridcontrol As C1.Win.C1FlexGrid.C1FlexGrid)

            If Me.IsExceptionDefined Then
                DisplayExceptions(mygridcontrol, False)
            End If

            If bIsBlanksColumns = True Then
                DisplayColumnBlanks(mygridcontrol, False)
            End If

            If bIsBlanksRow = True Then
                DisplayRowBlanks(mygridcontrol, False)
            End If

            If Me.bIsShortHierarchyName = True AndAlso Me.FixedRowCount > 0 Then
                DisplayHierarchyCaption(mygridcontrol, False)
            End If

        End Sub

#End Region

#Region " Internal Methods "

        ''' <summary>
        ''' Sorts the data rows by one column with a comparer object built from the grid, this
        ''' result and the column. It then resyncs cell user data and the data array with the new
        ''' row order. Repeated calls on the same column alternate direction.
        ''' </summary>
        Friend Sub SortGridByColumnFull(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyColumn As Integer, _
            Optional ByRef MyImageList16Olap As ImageList = Nothing, Optional ByVal MyStringComparer As Boolean = False)


            '" Do not need to sort table without DataArray to sort 

            If mvarDataArray Is Nothing Then
                Exit Sub
            End If

            '" Calculate current sort mode
            If mvarLastSortedCol = MyColumn Then
                ' Same column again: flip between descending and ascending. For example, sorting
                ' column 3 three times gives ascending, descending, ascending; sorting column 5
                ' next starts ascending again.
                If mvarSortMode = SortModeEnum.XDESCYASC Then
                    mvarSortMode = SortModeEnum.XASCYASC
                Else
                    mvarSortMode = SortModeEnum.XDESCYASC
                End If
            Else
                ' A column different from the last sorted one always starts ascending.
                mvarSortMode = SortModeEnum.XASCYASC
            End If

            mvarLastSortedCol = MyColumn

            Try

                '" Set Redraw False
                With MyGridControl
                    ' BeginUpdate suspends repainting while rows are moved and user data is
                    ' rewritten; EndUpdate after the renumbering pass resumes it.
                    .BeginUpdate()

                    '" Check Sort mode and Start Sorting

                    Select Case mvarSortMode

                        Case SortModeEnum.XASCYASC

                            If MyStringComparer Then
                                ' The row range starts at the first non-fixed row and spans
                                ' RowCount rows; the string comparer is used only when
                                ' MyStringComparer is True.
                                .Sort(.Rows.Fixed, RowCount, New ColumnStringComparer(MyGridControl, Me, MyColumn, SortModeEnum.XASCYASC))
                            Else
                                .Sort(.Rows.Fixed, RowCount, New ColumnComparer(MyGridControl, Me, MyColumn, SortModeEnum.XASCYASC))
                            End If

                        Case SortModeEnum.XDESCYASC
                            If MyStringComparer Then
                                .Sort(.Rows.Fixed, RowCount, New ColumnStringComparer(MyGridControl, Me, MyColumn, SortModeEnum.XDESCYASC))
                            Else
                                .Sort(.Rows.Fixed, RowCount, New ColumnComparer(MyGridControl, Me, MyColumn, SortModeEnum.XDESCYASC))
                            End If

                        Case SortModeEnum.NoSort
                            Dim MyCellRange As C1.Win.C1FlexGrid.CellRange

                            ' The range covers only MyColumn, from the first non-fixed row to the
                            ' last row above the sum rows, and is sorted with the AsDisplayed
                            ' flag.
                            MyCellRange = .GetCellRange(.Rows.Fixed, MyColumn, .Rows.Count - mvarSumRowCount - 1, MyColumn)
                            .Sort(SortFlags.AsDisplayed, MyCellRange)
                    End Select


                    '" Check Values in the row after sorting

                    Dim i As Integer
                    Dim ii As Integer

                    ' After rows move, each cell object still holds its old row, so this pass
                    ' writes the new grid row i into it. Example: in a 20-row grid with 2 fixed
                    ' rows and 1 sum row, rows 2 through 18 are visited.
                    For i = .Rows.Fixed To .Rows.Count - mvarSumRowCount - 1
                        For ii = 0 To .Cols.Count - mvarSumColumnCount - 1
                            If Not .GetUserData(i, ii) Is Nothing Then
                                Dim MyFound As Boolean

                                MyFound = True
                                ' The type test is an exact match through GetType, so objects of a
                                ' derived type are left untouched; MyFound is always True, so each
                                ' branch is taken when its type test is True.
                                If MyFound = CBool(.GetUserData(i, ii).GetType() Is GetType(QueryTableCellMember)) Then
                                    CType(.GetUserData(i, ii), QueryTableCellMember).Row = i
                                ElseIf MyFound = CBool(.GetUserData(i, ii).GetType() Is GetType(QueryTableCell)) Then
                                    ' Set original value of Cell Row in GarroTixUserData field of the array
                                    CType(.GetUserData(i, ii), QueryTableCell).CellRowOriginal = i
                                    ' Only QueryTableCell objects are copied into mvarDataArray,
                                    ' at their new row and column, so the array layout follows the
                                    ' sorted grid; member objects only get their Row updated.
                                    mvarDataArray.SetValue(.GetUserData(i, ii), i, ii)
                                End If
                            End If
                        Next
                    Next

                    .EndUpdate()

                End With

            Catch ex As Exception

            End Try

            ' Any exception inside the sort is discarded, and this step still runs. Because rows
            ' have moved, the mode's formatting is rebuilt: a non-extended mode is kept in a
            ' local, the grid is switched to Classic and then back to that mode, while the
            ' extended mode is redrawn by SetExtendedAfterSort.
            If Not mvarResultsMode = GridResultsModeEnum.GarroTix_Extended Then
                Dim myresultsmode As GridResultsModeEnum

                myresultsmode = mvarResultsMode
                Me.SetTableResultsMode(MyGridControl, GridResultsModeEnum.Classic _
                    , Nothing, Nothing)
                Me.SetTableResultsMode(MyGridControl, myresultsmode, Nothing, Nothing)
            Else
                SetExtendedAfterSort(MyGridControl)
            End If

        End Sub

        ''' <summary>
        ''' Sorts the data rows by the values in one column with the grid's built-in SortFlags,
        ''' taking the direction from XY instead of toggling it. It neither checks mvarDataArray nor
        ''' updates the cell objects' row numbers after the sort.
        ''' </summary>
        Friend Sub SortGridByRow(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
                                ByVal MyColumn As Integer, _
                                Optional ByRef MyImageList16Olap As ImageList = Nothing, _
                                Optional ByVal XY As SortModeEnum = SortModeEnum.XDESCYASC)

            Dim MyCellRange As C1.Win.C1FlexGrid.CellRange
            mvarSortMode = XY
            mvarLastSortedCol = MyColumn

            Try
                With MyGridControl
                    ' Example: 12 rows with 1 fixed row and 2 sum rows gives a range from row 1 to
                    ' row 9 in MyColumn.
                    MyCellRange = .GetCellRange(.Rows.Fixed, MyColumn, .Rows.Count - mvarSumRowCount - 1, MyColumn)
                    .BeginUpdate()
                    Select Case mvarSortMode
                        Case SortModeEnum.XASCYASC
                            .Sort(SortFlags.Ascending, MyCellRange)
                        Case SortModeEnum.XDESCYASC
                            .Sort(SortFlags.Descending, MyCellRange)
                        Case SortModeEnum.NoSort
                            .Sort(SortFlags.AsDisplayed, MyCellRange)
                    End Select

                    .EndUpdate()

                End With

            Catch ex As Exception
            End Try

            If Not mvarResultsMode = GridResultsModeEnum.GarroTix_Extended Then
                Dim myresultsmode As GridResultsModeEnum

                myresultsmode = mvarResultsMode
                Me.SetTableResultsMode(MyGridControl, GridResultsModeEnum.Classic _
                    , Nothing, Nothing)
                Me.SetTableResultsMode(MyGridControl, myresultsmode, Nothing, Nothing)
            Else
                SetExtendedAfterSort(MyGridControl)
            End If

        End Sub

        ''' <summary>
        ''' Works like SortGridByRow, then resyncs the row parser members and the data array with
        ''' the new row order and rebuilds the row parser's hierarchies from the sorted grid. It
        ''' does nothing when mvarDataArray is Nothing.
        ''' </summary>
        Friend Sub SortGridByRow1(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
                                ByVal MyColumn As Integer, _
                                Optional ByRef MyImageList16Olap As ImageList = Nothing, _
                                Optional ByVal XY As SortModeEnum = SortModeEnum.XDESCYASC)

            '" Do not need to sort table without DataArray to sort 

            If mvarDataArray Is Nothing Then
                Exit Sub
            End If

            mvarSortMode = XY
            mvarLastSortedCol = MyColumn

            Try
                With MyGridControl

                    Dim MyCellRange As C1.Win.C1FlexGrid.CellRange
                    MyCellRange = .GetCellRange(.Rows.Fixed, MyColumn, .Rows.Count - mvarSumRowCount - 1, MyColumn)
                    ' Redraw stays off through the sort and the renumbering pass and is switched
                    ' back on once that pass ends.
                    .Redraw = False
                    Select Case mvarSortMode
                        Case SortModeEnum.XASCYASC
                            .Sort(SortFlags.Ascending, MyCellRange)
                        Case SortModeEnum.XDESCYASC
                            .Sort(SortFlags.Descending, MyCellRange)
                        Case SortModeEnum.NoSort
                            .Sort(SortFlags.AsDisplayed, MyCellRange)
                    End Select

                    Dim MyFound As Boolean
                    Dim i As Integer
                    Dim ii As Integer

                    For i = .Rows.Fixed To .Rows.Count - mvarSumRowCount - 1
                        ' Column 0 is skipped here, unlike the pass in SortGridByColumnFull, and
                        ' members are matched as QueryTableParserMember rather than
                        ' QueryTableCellMember.
                        For ii = 1 To .Cols.Count - mvarSumColumnCount - 1
                            If Not .GetUserData(i, ii) Is Nothing Then
                                MyFound = True
                                If MyFound = CBool(.GetUserData(i, ii).GetType() Is GetType(QueryTableParserMember)) Then
                                    CType(.GetUserData(i, ii), QueryTableParserMember).Row = i
                                ElseIf MyFound = CBool(.GetUserData(i, ii).GetType() Is GetType(QueryTableCell)) Then
                                    ' Set original value of Cell Row in GarroTixUserData field of the array
                                    CType(.GetUserData(i, ii), QueryTableCell).CellRowOriginal = i
                                    mvarDataArray.SetValue(.GetUserData(i, ii), i, ii)
                                End If
                            End If
                        Next
                    Next
                    .Redraw = True

                    ' Leaving the Try here or below still restores redraw and reapplies the
                    ' results mode at the end.
                    If mvarTableRowParser Is Nothing Then
                        Exit Try
                    End If
                    If mvarTableRowParser.Hierarchies Is Nothing Then
                        Exit Try
                    End If
                    If mvarTableRowParser.Hierarchies.Count <= 0 Then
                        Exit Try
                    End If

                    Dim oparserHiearchies As ArrayList = New ArrayList()
                    Dim iliaeparserHiearchies As Integer
                    Dim oindex As Integer

                    ' The last fixed row holds the header cells whose user data identifies the
                    ' parser level of each row-header column.
                    iliaeparserHiearchies = .Rows.Fixed - 1

                    For Each coparserHierarchy As QueryTableParserHeirarchy In mvarTableRowParser.Hierarchies
                        Dim ocloneHierarchy As QueryTableParserHeirarchy
                        Dim oparserLevel As QueryTableParserLevel

                        ' Each hierarchy is rebuilt as a clone, and the clones are swapped into
                        ' the parser only after all hierarchies are processed.
                        ocloneHierarchy = coparserHierarchy.Clone()
                        ' Columns 1 to mvarFixedColumnCount - 1 are scanned. A column contributes
                        ' only if its header cell holds a QueryTableParserLevel that the clone can
                        ' resolve by hierarchy and level unique name.
                        For ii = 1 To mvarFixedColumnCount - 1
                            If .GetUserData(iliaeparserHiearchies, ii) IsNot Nothing _
                               AndAlso .GetUserData(iliaeparserHiearchies, ii).GetType Is GetType(QueryTableParserLevel) Then
                                oparserLevel = Nothing
                                oparserLevel = ocloneHierarchy.TableLevels(ocloneHierarchy.HiearchyUniqueName, CType(.GetUserData(iliaeparserHiearchies, ii), QueryTableParserLevel).Level.UniqueName)
                                If Not oparserLevel Is Nothing Then
                                    Dim oipr As Integer
                                    ' Members are appended in grid order, so after the sort the
                                    ' level's member list follows the sorted rows; clones are
                                    ' added, not the grid's own objects.
                                    For oipr = .Rows.Fixed To .Rows.Count - mvarSumRowCount - 1
                                        If .GetUserData(oipr, ii) IsNot Nothing _
                                            AndAlso .GetUserData(oipr, ii).GetType Is GetType(QueryTableParserMember) Then
                                            oparserLevel.ParserMembers.Add(CType(.GetUserData(oipr, ii), QueryTableParserMember).Clone)
                                        End If
                                    Next
                                End If
                            End If
                        Next
                        ' The clone's own ParserMembers list is filled from its first level. For
                        ' each member there, the original hierarchy's member with the same unique
                        ' name is added, and names the original lacks are dropped. Example: if the
                        ' first level lists B, A, C after sorting and the original has only A and
                        ' B, the clone gets B then A.
                        If ocloneHierarchy.TableLevels.Count > 0 Then
                            oparserLevel = ocloneHierarchy.TableLevels(0)
                            If oparserLevel.ParserMembers.Count > 0 Then
                                For oindex = 0 To oparserLevel.ParserMembers.Count - 1
                                    If coparserHierarchy.ParserMembers(oparserLevel.ParserMembers(oindex).UniqueName) Is Nothing Then
                                        ' No need to add to the new hierarchy
                                    Else
                                        ocloneHierarchy.ParserMembers.Add(coparserHierarchy.ParserMembers(oparserLevel.ParserMembers(oindex).UniqueName))
                                    End If
                                Next
                            End If
                        End If
                        oparserHiearchies.Add(ocloneHierarchy)
                    Next

                    ' The parser's hierarchy collection is replaced only when at least one clone
                    ' was built, which holds whenever the guards above passed.
                    If oparserHiearchies.Count > 0 Then
                        mvarTableRowParser.Hierarchies.Clear()
                        For oindex = 0 To oparserHiearchies.Count - 1
                            mvarTableRowParser.Hierarchies.Add(CType(oparserHiearchies(oindex), QueryTableParserHeirarchy))
                        Next
                    End If

                End With

            Catch ex As Exception
            End Try

            ' Reapplies the display mode the same way the other sort methods do.
            If Not mvarResultsMode = GridResultsModeEnum.GarroTix_Extended Then
                Dim myresultsmode As GridResultsModeEnum

                myresultsmode = mvarResultsMode
                Me.SetTableResultsMode(MyGridControl, GridResultsModeEnum.Classic _
                    , Nothing, Nothing)
                Me.SetTableResultsMode(MyGridControl, myresultsmode, Nothing, Nothing)
            Else
                SetExtendedAfterSort(MyGridControl)
            End If

        End Sub


        ''' <summary>
        ''' Finds the query measure for a column by reading its fixed header cells from the bottom
        ''' row upward. Each header text of at least 3 characters loses its last 3 characters and is
        ''' tried as the key "[Measures].[caption]", then against each measure's MeasureCaption; the
        ''' first hit is returned. Returns Nothing when no header row matches or an exception is
        ''' reported.
        ''' </summary>
        Private Function RightExtraColumnMeasure_Full(ByRef MyGrid As C1.Win.C1FlexGrid.C1FlexGrid, _
            ByVal Row As Integer, _
            ByVal Column As Integer, _
            ByVal MyStyle As CellStyle, _
            ByVal Myfound As Boolean, _
            ByVal mysum As Double, _
            ByVal mycount As Double, _
            Optional ByVal StringFormat As String = "My_Right_Corner_Style") As QueryMeasure

            Try
                Dim myquerymeasure As QueryMeasure
                Dim mymeasurecaption As String

                For i As Integer = mvarFixedRowCount - 1 To 0 Step -1
                    ' The caption drops the last 3 characters of the header text, so a
                    ' 10-character header gives its first 7. A header shorter than 3 characters,
                    ' or an empty cell, is skipped.
                    If MyGrid(i, Column) Is Nothing OrElse MyGrid(i, Column).ToString().Length < 3 Then
                        Continue For
                    End If
                    mymeasurecaption = MyGrid(i, Column).ToString().Substring(0, MyGrid(i, Column).ToString().Length - 3)
                    Dim myCellStyle As C1.Win.C1FlexGrid.CellStyle

                    myCellStyle = MyStyle
                    ' Example: the header "Revenue_Rt" yields the caption "Revenue" and the key
                    ' "[Measures].[Revenue]"; if that key finds nothing, the loop below matches by
                    ' caption instead.
                    myquerymeasure = Me.QueryMeasures(String.Format("[Measures].[{0}]", mymeasurecaption))
                    If myquerymeasure Is Nothing Then
                        Dim comeasure As QueryMeasure

                        For Each comeasure In Me.QueryMeasures
                            If mymeasurecaption = comeasure.MeasureCaption Then
                                myquerymeasure = comeasure
                                Return myquerymeasure
                            End If
                        Next
                    Else
                        Return myquerymeasure
                    End If
                Next

            Catch ex As Exception
                ' The error is reported through ErrorMessage, and the function then falls through
                ' to return Nothing.
                ErrorMessage("RightCorner Style", ex.Message, " ")
            End Try

            Return Nothing

        End Function


#End Region

        ''' <summary>The table's display mode, as the result base class keeps it.</summary>
        Public Overrides Property DisplayMode() As DisplayModeEnum Implements ITableResult.DisplayMode
            Get
                Return MyBase.DisplayMode
            End Get
            Set(ByVal value As DisplayModeEnum)
                MyBase.DisplayMode = value
            End Set
        End Property

    End Class

#End Region

End Namespace
