' Styles inserted grid rows and columns, records inserted and hidden columns under numbered keys,
' and reads member tuples from column headers. All of it relies on the same layout, which the
' loops assume: header rows come first (mvarFixedRowCount), then data rows (mvarRowCount), then
' sum rows (mvarSumRowCount). Columns follow the same order, with fixed, data and sum column
' counts. Inserted columns go into InsertedColsList and hidden columns into HidenColsList. Each
' key is a seven-digit number from 1000000 plus the list size, a separator and a name. HideRowCol
' stores a column's tuple string as its value, and HideColumns later reads the key and that value
' back for each entry.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryTable
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.WinForms
Imports GarroTix.Orion
Imports GarroTix.Utility
Imports GarroTix.Orion.Core

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult


        ''' <summary>
        ''' Styles a row or column that is already in the grid; unlike the private variant below, it
        ''' inserts nothing. Any exception is swallowed, so a bad index or a failed cast leaves the
        ''' styling partly done and gives no error.
        ''' </summary>
        Public Sub SetTableExtendedTableProperties_SetInsertedRowColColors(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyIndex As Integer, ByVal IsItRow As Boolean, ByVal UniqueName As String)
            Dim rowColStyle As C1.Win.C1FlexGrid.CellStyle
            ' These five header, sum-header and data styles are fetched on every call, whatever
            ' the branch.
            Dim columnHeaderStyle As C1.Win.C1FlexGrid.CellStyle = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
            Dim rowHeaderStyle As C1.Win.C1FlexGrid.CellStyle = StyleFixedCol(MyGridControl, "TableRowHeaderStyle")
            Dim columnHeaderSumStyle As C1.Win.C1FlexGrid.CellStyle = StyleFixedCol(MyGridControl, "TableExtraColumnHeaderStyle")
            Dim rowHeaderSumStyle As C1.Win.C1FlexGrid.CellStyle = StyleFixedCol(MyGridControl, "TableExtraRowHeaderStyle")
            Dim dataStyle As C1.Win.C1FlexGrid.CellStyle = StyleFixedCol(MyGridControl, "DataStyle")
            ' The results mode picks the style for the sum rows of a data column. The four
            ' difference and margin percent modes reuse the Sums style.
            If Me.ResultsMode = GridResultsModeEnum.Average Then
                rowColStyle = StyleBottom(MyGridControl, "QueryAverageBottomStyle")
                Dim rowColStyleRight As C1.Win.C1FlexGrid.CellStyle = StyleRight(MyGridControl, "QueryAverageRightStyle")
            ElseIf Me.ResultsMode = GridResultsModeEnum.Difference Then
                rowColStyle = StyleBottom(MyGridControl, "QueryDifferenceBottomStyle")
                Dim rowColStyleRight As C1.Win.C1FlexGrid.CellStyle = StyleRight(MyGridControl, "QueryDifferenceRightStyle")
            ElseIf Me.ResultsMode = GridResultsModeEnum.Sum Then
                rowColStyle = StyleBottom(MyGridControl, "QuerySumsBottomStyle")
                Dim rowColStyleRight As C1.Win.C1FlexGrid.CellStyle = StyleRight(MyGridControl, "QuerySumsRightStyle")
            ElseIf Me.ResultsMode = GridResultsModeEnum.PercentInSeries Then
                rowColStyle = StyleBottom(MyGridControl, "QueryPercentInSeriesBottomStyle")
                Dim rowColStyleRight As C1.Win.C1FlexGrid.CellStyle = StyleRight(MyGridControl, "QueryPercentInSeriesRightStyle")
            ElseIf Me.ResultsMode = GridResultsModeEnum.PercentInSet Then
                rowColStyle = StyleBottom(MyGridControl, "QueryPercentInSetBottomStyle")
                Dim rowColStyleRight As C1.Win.C1FlexGrid.CellStyle = StyleRight(MyGridControl, "QueryPercentInSetRightStyle")
            ElseIf Me.ResultsMode = GridResultsModeEnum.DifferenceInPercent Or Me.ResultsMode = GridResultsModeEnum.DifferenceInPercent Or Me.ResultsMode = GridResultsModeEnum.MarginAndDifferencePercentInSet Or Me.ResultsMode = GridResultsModeEnum.DifferencePercentInSet Then
                rowColStyle = StyleBottom(MyGridControl, "QuerySumsBottomStyle")
                Dim rowColStyleRight As C1.Win.C1FlexGrid.CellStyle = StyleRight(MyGridControl, "QuerySumsRightStyle")
            End If
            ' In the row branch MyIndex is ignored, and only grid row 0 is marked and styled.
            If IsItRow = True Then
                Try
                    ' DirectCast throws if the grid is not a MultiSelectFlexGrid. The Try below
                    ' catches it, and then none of the row-0 styling runs.
                    If Not DirectCast(MyGridControl, MultiSelectFlexGrid).IsCalcInitialized Then
                        DirectCast(MyGridControl, MultiSelectFlexGrid).InitCalc()
                    End If
                    Dim R As Integer = 0
                    ' Marks every column in row 0, fixed plus data plus sum, with the "CWNH" user
                    ' data. For example, with 2 fixed, 5 data and 1 sum column, D runs from 0 to
                    ' 7.
                    For D As Integer = 0 To Me.mvarColumnCount + Me.mvarFixedColumnCount + Me.mvarSumColumnCount - 1
                        MyGridControl.SetUserData(0, D, "CWNH")
                    Next
                    For C As Integer = 0 To Me.mvarFixedColumnCount - 1 Step 1
                        MyGridControl.SetCellStyle(R, C, rowHeaderStyle)
                    Next
                    ' This loop also covers the sum columns, but the next loop restyles them. In
                    ' the 2/5/1 example, columns 0–6 end with rowHeaderStyle and column 7 with
                    ' columnHeaderSumStyle.
                    For C As Integer = Me.mvarFixedColumnCount To Me.mvarFixedColumnCount + Me.mvarColumnCount + Me.mvarSumColumnCount - 1
                        MyGridControl.SetCellStyle(R, C, rowHeaderStyle)
                    Next
                    For C As Integer = Me.mvarFixedColumnCount + Me.mvarColumnCount To Me.mvarFixedColumnCount + Me.mvarColumnCount + Me.mvarSumColumnCount - 1
                        MyGridControl.SetCellStyle(R, C, columnHeaderSumStyle)
                    Next
                Catch ex As Exception
                End Try
            Else
                Try

                    ' R is a column index here. The column must already exist, because this method
                    ' inserts none.
                    Dim R As Integer = MyIndex
                    Dim TPM As Microsoft.AnalysisServices.AdomdClient.Member = Nothing
                    ' Registers UniqueName under "1000000+Count_UniqueName". If that key is taken,
                    ' the number goes up until a free key is found, so Add never meets a
                    ' duplicate. For example, with Count 3 and "1000003_U" present, it tries
                    ' 1000004, and so on. Both other branches produce the same first free number
                    ' at or above Count.
                    If InsertedColsList.Count = 0 Then
                        InsertedColsList.Add((1000000 + InsertedColsList.Count).ToString & "_" & UniqueName, UniqueName)
                    ElseIf InsertedColsList.ContainsKey((1000000 + InsertedColsList.Count).ToString & "_" & UniqueName) Then
                        Dim types As Integer = InsertedColsList.Count
                        While InsertedColsList.ContainsKey((1000000 + types).ToString & "_" & UniqueName)
                            types += 1
                        End While
                        InsertedColsList.Add((1000000 + types).ToString & "_" & UniqueName, UniqueName)
                    Else
                        InsertedColsList.Add((1000000 + InsertedColsList.Count).ToString & "_" & UniqueName, UniqueName)
                    End If
                    ' InsertedColsNumber goes up once per styled column, separate from the list's
                    ' Count.
                    Me.InsertedColsNumber += 1

                    Dim n As Integer = 1


                    ' Every header row of the column gets the row-header style, whatever area the
                    ' column sits in.
                    For A As Integer = 0 To Me.mvarFixedRowCount - 1
                        MyGridControl.SetCellStyle(A, R, rowHeaderStyle)
                    Next


                    ' The column's index decides its area. With 2 fixed columns, index 2 or more
                    ' is a data column and gets data and mode styles. Index 0 or 1 sits among the
                    ' row headers and gets header styles.
                    If MyIndex >= Me.mvarFixedColumnCount Then

                        For A As Integer = Me.mvarFixedRowCount To Me.mvarFixedRowCount + Me.mvarRowCount - 1
                            MyGridControl.SetCellStyle(A, R, dataStyle)
                        Next
                        ' Sum rows get the mode-specific style and are blanked to empty text. With
                        ' no sum rows, the range would be empty, so the guard only skips the loop.
                        If Me.mvarSumRowCount > 0 Then
                            For A As Integer = Me.mvarFixedRowCount + Me.mvarRowCount To Me.mvarFixedRowCount + Me.mvarRowCount + Me.mvarSumRowCount - 1
                                MyGridControl.SetCellStyle(A, R, rowColStyle)
                                MyGridControl(A, R) = ""
                            Next
                        End If
                    ElseIf MyIndex < Me.mvarFixedColumnCount Then

                        For A As Integer = Me.mvarFixedRowCount To Me.mvarFixedRowCount + Me.mvarRowCount - 1
                            MyGridControl.SetCellStyle(A, R, columnHeaderStyle)
                        Next
                        If Me.mvarSumRowCount > 0 Then
                            For A As Integer = Me.mvarFixedRowCount + Me.mvarRowCount To Me.mvarFixedRowCount + Me.mvarRowCount + Me.mvarSumRowCount - 1
                                MyGridControl.SetCellStyle(A, R, rowHeaderSumStyle)
                                MyGridControl(A, R) = ""
                            Next
                        End If
                    End If

                Catch ex As Exception
                End Try
            End If
        End Sub
        ''' <summary>
        ''' Inserts a new grid column at MyIndex, names it with its list key and selects it. It
        ''' copies the header members of the column it pushed right, then styles it like the public
        ''' method. When DoWeHaveToAddColumnsToCollection is False, it reuses MyKeyValue instead of
        ''' creating a list entry.
        ''' </summary>
        Private Sub SetTableExtendedTableProperties_SetInsertedRowCol_Colors(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyIndex As Integer, ByVal IsItRow As Boolean, ByVal MyKeyValue As String, _
                                             ByVal UniqueName As String, DoWeHaveToAddColumnsToCollection As Boolean)

            Dim rowColStyle As C1.Win.C1FlexGrid.CellStyle
            Dim columnHeaderStyle As C1.Win.C1FlexGrid.CellStyle = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
            Dim rowHeaderStyle As C1.Win.C1FlexGrid.CellStyle = StyleFixedCol(MyGridControl, "TableRowHeaderStyle")
            Dim columnHeaderSumStyle As C1.Win.C1FlexGrid.CellStyle = StyleFixedCol(MyGridControl, "TableExtraColumnHeaderStyle")
            Dim rowHeaderSumStyle As C1.Win.C1FlexGrid.CellStyle = StyleFixedCol(MyGridControl, "TableExtraRowHeaderStyle")
            Dim dataStyle As C1.Win.C1FlexGrid.CellStyle = StyleFixedCol(MyGridControl, "DataStyle")

            If Me.ResultsMode = GridResultsModeEnum.Average Then
                rowColStyle = StyleBottom(MyGridControl, "QueryAverageBottomStyle")
                Dim rowColStyleRight As C1.Win.C1FlexGrid.CellStyle = StyleRight(MyGridControl, "QueryAverageRightStyle")
            ElseIf Me.ResultsMode = GridResultsModeEnum.Difference Then
                rowColStyle = StyleBottom(MyGridControl, "QueryDifferenceBottomStyle")
                Dim rowColStyleRight As C1.Win.C1FlexGrid.CellStyle = StyleRight(MyGridControl, "QueryDifferenceRightStyle")
            ElseIf Me.ResultsMode = GridResultsModeEnum.Sum Then
                rowColStyle = StyleBottom(MyGridControl, "QuerySumsBottomStyle")
                Dim rowColStyleRight As C1.Win.C1FlexGrid.CellStyle = StyleRight(MyGridControl, "QuerySumsRightStyle")
            ElseIf Me.ResultsMode = GridResultsModeEnum.PercentInSeries Then
                rowColStyle = StyleBottom(MyGridControl, "QueryPercentInSeriesBottomStyle")
                Dim rowColStyleRight As C1.Win.C1FlexGrid.CellStyle = StyleRight(MyGridControl, "QueryPercentInSeriesRightStyle")
            ElseIf Me.ResultsMode = GridResultsModeEnum.PercentInSet Then
                rowColStyle = StyleBottom(MyGridControl, "QueryPercentInSetBottomStyle")
                Dim rowColStyleRight As C1.Win.C1FlexGrid.CellStyle = StyleRight(MyGridControl, "QueryPercentInSetRightStyle")
            ElseIf Me.ResultsMode = GridResultsModeEnum.DifferenceInPercent Or Me.ResultsMode = GridResultsModeEnum.DifferenceInPercent Or Me.ResultsMode = GridResultsModeEnum.MarginAndDifferencePercentInSet Or Me.ResultsMode = GridResultsModeEnum.DifferencePercentInSet Then
                rowColStyle = StyleBottom(MyGridControl, "QuerySumsBottomStyle")
                Dim rowColStyleRight As C1.Win.C1FlexGrid.CellStyle = StyleRight(MyGridControl, "QuerySumsRightStyle")
            End If
            ' The row branch matches the public method: it marks row 0 with "CWNH" and gives the
            ' sum columns the extra column-header style.
            If IsItRow = True Then
                Try

                    If Not DirectCast(MyGridControl, MultiSelectFlexGrid).IsCalcInitialized Then
                        DirectCast(MyGridControl, MultiSelectFlexGrid).InitCalc()
                    End If

                    Dim R As Integer = 0
                    For D As Integer = 0 To Me.mvarColumnCount + Me.mvarFixedColumnCount + Me.mvarSumColumnCount - 1
                        MyGridControl.SetUserData(0, D, "CWNH")
                    Next
                    For C As Integer = 0 To Me.mvarFixedColumnCount - 1 Step 1
                        MyGridControl.SetCellStyle(R, C, rowHeaderStyle)
                    Next
                    For C As Integer = Me.mvarFixedColumnCount To Me.mvarFixedColumnCount + Me.mvarColumnCount + Me.mvarSumColumnCount - 1
                        MyGridControl.SetCellStyle(R, C, rowHeaderStyle)
                    Next
                    For C As Integer = Me.mvarFixedColumnCount + Me.mvarColumnCount To Me.mvarFixedColumnCount + Me.mvarColumnCount + Me.mvarSumColumnCount - 1
                        MyGridControl.SetCellStyle(R, C, columnHeaderSumStyle)
                    Next
                Catch ex As Exception
                End Try
            Else
                Try
                    Dim R As Integer = MyIndex
                    Dim TPM As Microsoft.AnalysisServices.AdomdClient.Member = Nothing
                    Dim NewKeyValue As String = ""

                    ' After Cols.Insert(R), the column that was at R moves to R+1. That is why the
                    ' header copy below reads user data from R+1 and writes it to the new column
                    ' at R.
                    MyGridControl.Cols.Insert(R)
                    ' The key uses "|_|_|" as separator, not "_" as in the public method. Keys for
                    ' the same name therefore differ between the two. The numbering probe works
                    ' the same way: it takes the first free number at or above the list's Count.
                    If DoWeHaveToAddColumnsToCollection = True Then

                        If InsertedColsList.Count = 0 Then
                            NewKeyValue = (1000000 + InsertedColsList.Count).ToString & "|_|_|" & UniqueName

                        ElseIf InsertedColsList.ContainsKey((1000000 + InsertedColsList.Count).ToString & "|_|_|" & UniqueName) Then

                            Dim types As Integer = InsertedColsList.Count
                            While InsertedColsList.ContainsKey((1000000 + types).ToString & "|_|_|" & UniqueName)
                                types += 1
                            End While
                            NewKeyValue = (1000000 + types).ToString & "|_|_|" & UniqueName
                        Else
                            NewKeyValue = (1000000 + InsertedColsList.Count).ToString & "|_|_|" & UniqueName
                        End If
                        InsertedColsList.Add(NewKeyValue, UniqueName)
                    Else
                        ' Reusing the caller's key lets a recorded column be rebuilt under its old
                        ' name without adding a second list entry.
                        NewKeyValue = MyKeyValue
                    End If
                    ' This counter rises on every insertion, including reused-key ones. It can
                    ' therefore exceed InsertedColsList.Count.
                    Me.InsertedColsNumber += 1
                    ' The column Name holds the same string as the InsertedColsList key, which
                    ' links the grid column to its entry.
                    MyGridControl.Cols(R).Name = NewKeyValue
                    MyGridControl.Cols(R).Selected = True
                    Dim n As Integer = 1

                    ' Header rows above GridRowNumberCorrection are not copied. A header cell
                    ' with no user data is treated like any other non-Member value.
                    For A As Integer = Me.GridRowNumberCorrection To Me.mvarFixedRowCount - 1
                        If TypeOf MyGridControl.GetUserData(A, R + 1) Is Microsoft.AnalysisServices.AdomdClient.Member Then

                            ' The neighbour's Member is wrapped rather than shared. The wrapper
                            ' pairs the member with its cube Level, found by the member's level
                            ' name.
                            TPM = DirectCast(MyGridControl.GetUserData(A, R + 1), Microsoft.AnalysisServices.AdomdClient.Member)

                            Dim NewPM As QueryTableParserMember
                            Dim CurrentLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = mvarSelectedCube.GetLevelFromString(TPM.LevelName)
                            NewPM = New QueryTableParserMember(TPM, CurrentLevel)
                            MyGridControl.SetUserData(A, MyIndex, NewPM)
                        Else
                            ' Header cells of the neighbour that hold no Member give the new
                            ' column its UniqueName as user data.
                            MyGridControl.SetUserData(A, MyIndex, UniqueName)

                        End If


                    Next
                    ' Styling starts at row 0, not GridRowNumberCorrection, so header rows that
                    ' were not copied still get the row-header style.
                    For A As Integer = 0 To Me.mvarFixedRowCount - 1
                        MyGridControl.SetCellStyle(A, R, rowHeaderStyle)
                    Next


                    ' The area split is the same as in the public method. Data-area columns get
                    ' dataStyle, and their sum rows get the mode style and are cleared.
                    If MyIndex >= Me.mvarFixedColumnCount Then

                        For A As Integer = Me.mvarFixedRowCount To Me.mvarFixedRowCount + Me.mvarRowCount - 1
                            MyGridControl.SetCellStyle(A, R, dataStyle)
                        Next
                        If Me.mvarSumRowCount > 0 Then
                            For A As Integer = Me.mvarFixedRowCount + Me.mvarRowCount To Me.mvarFixedRowCount + Me.mvarRowCount + Me.mvarSumRowCount - 1
                                MyGridControl.SetCellStyle(A, R, rowColStyle)
                                MyGridControl(A, R) = ""
                            Next
                        End If
                    ElseIf MyIndex < Me.mvarFixedColumnCount Then

                        ' A column among the fixed columns gets the column-header style on its
                        ' data rows and the extra row-header style on its sum rows.
                        For A As Integer = Me.mvarFixedRowCount To Me.mvarFixedRowCount + Me.mvarRowCount - 1
                            MyGridControl.SetCellStyle(A, R, columnHeaderStyle)
                        Next
                        If Me.mvarSumRowCount > 0 Then
                            For A As Integer = Me.mvarFixedRowCount + Me.mvarRowCount To Me.mvarFixedRowCount + Me.mvarRowCount + Me.mvarSumRowCount - 1
                                MyGridControl.SetCellStyle(A, R, rowHeaderSumStyle)
                                MyGridControl(A, R) = ""
                            Next
                        End If
                    End If

                Catch ex As Exception
                End Try
            End If
        End Sub
        ''' <summary>
        ''' Sets the SetFlex Calc Variables...
        ''' </summary>
        Private Sub SetFlexCalc(ByRef mygridcontrol As C1.Win.C1FlexGrid.C1FlexGrid)

            ' This method has no Try, so a grid that is not a MultiSelectFlexGrid throws
            ' InvalidCastException here. The six section counts are copied one-to-one.
            DirectCast(mygridcontrol, MultiSelectFlexGrid).mvarSumCol = Me.mvarSumColumnCount
            DirectCast(mygridcontrol, MultiSelectFlexGrid).mvarSumRow = Me.mvarSumRowCount
            DirectCast(mygridcontrol, MultiSelectFlexGrid).mvarFixedCol = Me.mvarFixedColumnCount
            DirectCast(mygridcontrol, MultiSelectFlexGrid).mvarFixedRow = Me.mvarFixedRowCount
            DirectCast(mygridcontrol, MultiSelectFlexGrid).mvarDataCol = Me.mvarColumnCount
            DirectCast(mygridcontrol, MultiSelectFlexGrid).mvarDataRow = Me.mvarRowCount
            ' The first data column and row equal the fixed counts because data starts right after
            ' the header sections. For example, 3 fixed rows makes row 3 the first data row.
            DirectCast(mygridcontrol, MultiSelectFlexGrid).FirstDataColumn = Me.mvarFixedColumnCount
            DirectCast(mygridcontrol, MultiSelectFlexGrid).FirstDataRow = Me.mvarFixedRowCount

        End Sub
        ''' <summary>
        ''' Replays every recorded hidden column. It passes each HidenColsList key and its stored
        ''' tuple string to the insert-and-unpack routine, with False as the last argument.
        ''' </summary>
        Private Sub SetTableExtendedTableProperties_HideColumns(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
            Dim CurrentColumn As String = ""
            Dim tuplesName As String
            Try
                For Each CurrentRowColTuple As KeyValuePair(Of String, String) In Me.HidenColsList
                    CurrentColumn = ""
                    ' Each entry has its own Try, so a failing entry is skipped and the rest are
                    ' still processed. The outer Try covers failures of the enumeration itself.
                    Try
                        tuplesName = CurrentRowColTuple.Key
                        Me.SetTableExtendedTableProperties_InsertColumns_UnpaqAndInsert(MyGridControl, CurrentRowColTuple.Key, CurrentRowColTuple.Value, False)
                    Catch ex As Exception
                    End Try
                Next
            Catch exList As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Builds one string from the member user data in the header rows of one column. Each found
        ''' member adds "hierarchy||member||||". For example, members M1 in H1 and M2 in H2 give
        ''' "H1||M1||||H2||M2||||", which the final trim cuts to "H1||M1||||H2||M2".
        ''' </summary>
        Private Function GetColumnTuplesString(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal RowColIndex As Integer) As String
            Dim mem As Microsoft.AnalysisServices.AdomdClient.Member
            Dim ParserMember As QueryTableParserMember
            Dim CurrentColumn As String = ""
            ' The display mode decides which user-data type counts as a member: the parser wrapper
            ' in this mode, and a raw AdomdClient Member otherwise. Cells holding the other type
            ' add nothing.
            If Me.DisplayMode = DisplayModeEnum.UsingQueryTableParserMemberExcVListChange Then
                For currCol As Integer = Me.GridRowNumberCorrection To Me.FixedRowCount - 1

                    ' A header cell with no user data is skipped.
                    If TypeOf MyGridControl.GetUserData(currCol, RowColIndex) Is QueryTableParserMember Then
                        ParserMember = DirectCast(MyGridControl.GetUserData(currCol, RowColIndex), QueryTableParserMember)
                        If Not ParserMember Is Nothing Then
                            ' The hierarchy comes from the cube level found by the member's level
                            ' name, not from the member itself.
                            CurrentColumn &= Me.mvarSelectedCube.GetLevelFromString(ParserMember.LevelName).HierarchyUniqueName & "||" & ParserMember.UniqueName & "||||"
                        End If
                    End If
                Next
            Else
                ' The loop variable walks header rows, from GridRowNumberCorrection to
                ' FixedRowCount - 1, within the single column RowColIndex.
                For currCol As Integer = Me.GridRowNumberCorrection To Me.FixedRowCount - 1

                    ' GetType Is compares the exact runtime type, so a type derived from Member
                    ' would not match here. The Nothing check comes first because GetType cannot
                    ' be called on Nothing.
                    If Not MyGridControl.GetUserData(currCol, RowColIndex) Is Nothing AndAlso MyGridControl.GetUserData(currCol, RowColIndex).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then

                        mem = DirectCast(MyGridControl.GetUserData(currCol, RowColIndex), Microsoft.AnalysisServices.AdomdClient.Member)
                        If Not mem Is Nothing Then
                            CurrentColumn &= Me.mvarSelectedCube.GetLevelFromString(mem.LevelName).HierarchyUniqueName & "||" & mem.UniqueName & "||||"
                        End If
                    End If
                Next
            End If
            ' Drops the trailing "||||". If no member was found, the string stays empty.
            If CurrentColumn.Length >= 4 Then CurrentColumn = CurrentColumn.Substring(0, CurrentColumn.Length - 4)
            Return CurrentColumn
        End Function
        ''' <summary>
        ''' Hides a row or a column. Only columns are recorded: when asked, their header tuple
        ''' string goes into HidenColsList so that HideColumns can replay them. Exceptions are
        ''' swallowed.
        ''' </summary>
        Public Sub SetTableExtendedTableProperties_HideRowCol(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal RowColIndex As Integer, ByVal IsItColumn As Boolean, ByVal DoWeHaveToWriteInList As Boolean)

            Try
                Dim NewKeyValue As String = ""
                ' Built only for columns; rows do not use the tuple string.
                Dim mystring As String = If(IsItColumn, Me.GetColumnTuplesString(MyGridControl, RowColIndex), "")

                If IsItColumn = True Then

                    ' Visible = False keeps the column in the grid, so the indices of other
                    ' columns do not change.
                    MyGridControl.Cols(RowColIndex).Visible = False
                    ' The flag is set whenever a column is hidden, even when no list entry is
                    ' written.
                    Me.DoWeHaveHidenColsList = True
                    If DoWeHaveToWriteInList = True Then


                        ' The same numbered-key scheme is used, with the tuple string as both
                        ' suffix and value. For example, with one entry already present and tuple
                        ' "H||M", the key is "1000001|_|_|H||M", unless that key is taken. Hiding
                        ' a column with no members gives an empty tuple, which still gets its own
                        ' numbered key.
                        If HidenColsList.Count = 0 Then
                            NewKeyValue = (1000000 + HidenColsList.Count).ToString & "|_|_|" & mystring
                        ElseIf HidenColsList.ContainsKey((1000000 + HidenColsList.Count).ToString & "|_|_|" & mystring) Then

                            Dim types As Integer = HidenColsList.Count
                            While HidenColsList.ContainsKey((1000000 + types).ToString & "|_|_|" & mystring)
                                types += 1
                            End While
                            NewKeyValue = (1000000 + types).ToString & "|_|_|" & mystring

                        Else
                            NewKeyValue = (1000000 + HidenColsList.Count).ToString & "|_|_|" & mystring
                        End If
                        HidenColsList.Add(NewKeyValue, mystring)
                    Else


                        NewKeyValue = "blabla"

                    End If

                Else

                    ' Rows are hidden only: they get no list entry and the hidden-columns flag is
                    ' not set.
                    MyGridControl.Rows(RowColIndex).Visible = False

                End If
            Catch ex As Exception
            End Try

        End Sub

    End Class

End Namespace
