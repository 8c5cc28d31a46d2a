' Finds grid columns whose header members match packed column descriptions and passes each match
' to SetTableExtendedTableProperties_HideRowCol, then sets up the grid's Excel-style display. A
' description is a string of items separated by "||||", and each item has parts separated by "||";
' part 1 is compared, ignoring case, with the UniqueName of the member objects stored as user data
' in the header rows. SetTableExtendedTableProperties_InsertColumns feeds every entry of
' InsertedColsList through that matcher. SetTableExtendedTableProperties_SetExcelMode runs it and
' then restores cell values only when GridPreparedPassed is set, clears that flag, and then styles
' the header cells, sets the fixed column count and calls SetFlexCalc.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Common.Shared

Imports GarroTix.Connectors.MSOLap80.AdomdInterop.Core.Enums
Imports C1.Win.C1FlexGrid
Imports GarroTix.WinForms

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryTableResult
    Inherits QueryResult
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ITableResult


    ''' <summary>
    ''' Searches the data columns for those whose header cells hold every described member and
    ''' passes each one to SetTableExtendedTableProperties_HideRowCol. MyKeyValue is not read. Any
    ''' exception is swallowed, so a failure stops the search silently.
    ''' </summary>
    Public Sub SetTableExtendedTableProperties_InsertColumns_UnpaqAndInsert(ByRef MyGridControl As C1FlexGrid, ByRef MyKeyValue As String, ByVal MyValue As String, _
                                                                            ByVal DoWeHaveToAddColumnsToCollection As Boolean)
        Try

            Dim SystemCPStrings As New GarroTix.Strings.CPStrings
            Dim DisplayedCPStrings As New GarroTix.Strings.CPStrings
            Dim DimNameCPStrings As New GarroTix.Strings.CPStrings

            ' Unpacks the description into three parallel lists. For example, "A||X||||B||Y"
            ' splits into "A||X" and "B||Y", giving system items "A||X" and "B||Y", dimension
            ' names A and B, and displayed names X and Y.
            Dim TempArray As String() = Split(MyValue, "||||")
            If TempArray.Length > 0 Then
                For Each TempItem As String In TempArray
                    Dim TempSubArray As String() = Split(TempItem, "||")
                    If TempSubArray.Length > 0 Then
                        SystemCPStrings.Add(TempItem)
                        DimNameCPStrings.Add(TempSubArray(0))
                        DisplayedCPStrings.Add(TempSubArray(1))
                    End If
                Next
            End If
            Dim MatchCount As Integer
            MatchCount = 0
            Dim DoesMatch As Boolean
            DoesMatch = False
            Dim MatchColIndex As Integer
            MatchColIndex = -1
            ' Each column from the first non-fixed one onward is scored separately, because
            ' MatchCount is reset for every column.
            For FirstCounter As Integer = FixedColumnCount To MyGridControl.Cols.Count - 1
                ' tovabbmegyunk, ha van pontosan annyi osszeilleszkedo oszlop, amennyi elem a CPStrings-ben
                MatchCount = 0
                ' For each displayed name, the header rows are scanned from the lowest fixed row
                ' up to GridRowNumberCorrection. Exit For leaves only this row scan, so each name
                ' adds at most one to the count.
                For SecondCounter As Integer = DimNameCPStrings.Count - 1 To 0 Step -1
                    ' minden fix sort (elnevezes sort) vegigmegyunk
                    For ThirdCounter As Integer = FixedRowCount - 1 To GridRowNumberCorrection Step -1

                        ' Only Member and QueryTableParserMember user data is compared. Strings or
                        ' other objects in header cells never count.
                        If Not MyGridControl.GetUserData(ThirdCounter, FirstCounter) Is Nothing AndAlso MyGridControl.GetUserData(ThirdCounter, FirstCounter).GetType Is GetType(Member) Then
                            Dim TempMember As Member = MyGridControl.GetUserData(ThirdCounter, FirstCounter)
                            If TempMember.UniqueName.ToUpper = DisplayedCPStrings(SecondCounter).ToUpper Then
                                MatchCount = MatchCount + 1
                                Exit For
                            End If
                        ElseIf Not MyGridControl.GetUserData(ThirdCounter, FirstCounter) Is Nothing AndAlso MyGridControl.GetUserData(ThirdCounter, FirstCounter).GetType Is GetType(QueryTableParserMember) Then
                            Dim TempMember As QueryTableParserMember = MyGridControl.GetUserData(ThirdCounter, FirstCounter)
                            If TempMember.UniqueName.ToUpper = DisplayedCPStrings(SecondCounter).ToUpper Then
                                MatchCount = MatchCount + 1
                                Exit For
                            End If
                        End If
                    Next
                Next
                ' A column matches only if every described name was found in its header rows. For
                ' example, with names X and Y, a column whose header rows hold members X and Y
                ' scores 2 and matches, while one holding only X scores 1 and is skipped. An empty
                ' list never matches.
                If MatchCount > 0 AndAlso MatchCount = DimNameCPStrings.Count Then
                    DoesMatch = True
                    MatchColIndex = FirstCounter

                    If DoesMatch Then
                        Me.SetTableExtendedTableProperties_HideRowCol(MyGridControl, MatchColIndex, True, DoWeHaveToAddColumnsToCollection)
                    End If


                    ' The search stops after the first match only when the description covers as
                    ' many hierarchies as CPColumnQueryHierarchies. With fewer items, several
                    ' columns can share those members, so the scan goes on and every matching
                    ' column is passed on.
                    If DimNameCPStrings.Count = Me.CPColumnQueryHierarchies.Count Then
                        Exit For
                    Else
                        DoesMatch = False
                    End If

                End If

            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same search as SetTableExtendedTableProperties_InsertColumns_UnpaqAndInsert, except that
    ''' only Member user data is compared. Header cells holding QueryTableParserMember objects are
    ''' ignored here.
    ''' </summary>
    Public Sub SetTableExtendedTableProperties_InsertColumns_UnpaqAndHide(ByRef MyGridControl As C1FlexGrid, ByRef MyKeyValue As String, ByVal MyValue As String, _
                                                                          ByVal DoWeHaveToAddColumnsToCollection As Boolean)
        Try

            Dim SystemCPStrings As New GarroTix.Strings.CPStrings
            Dim DisplayedCPStrings As New GarroTix.Strings.CPStrings
            Dim DimNameCPStrings As New GarroTix.Strings.CPStrings

            Dim TempArray As String() = Split(MyValue, "||||")
            If TempArray.Length > 0 Then
                For Each TempItem As String In TempArray
                    Dim TempSubArray As String() = Split(TempItem, "||")
                    If TempSubArray.Length > 0 Then
                        SystemCPStrings.Add(TempItem)
                        DimNameCPStrings.Add(TempSubArray(0))
                        DisplayedCPStrings.Add(TempSubArray(1))
                    End If
                Next
            End If
            Dim MatchCount As Integer
            MatchCount = 0
            Dim DoesMatch As Boolean
            DoesMatch = False
            Dim MatchColIndex As Integer
            MatchColIndex = -1
            For FirstCounter As Integer = FixedColumnCount To MyGridControl.Cols.Count - 1
                ' tovabbmegyunk, ha van pontosan annyi osszeilleszkedo oszlop, amennyi elem a CPStrings-ben
                MatchCount = 0
                For SecondCounter As Integer = DimNameCPStrings.Count - 1 To 0 Step -1
                    ' minden fix sort (elnevezes sort) vegigmegyunk
                    For ThirdCounter As Integer = FixedRowCount - 1 To GridRowNumberCorrection Step -1

                        If Not MyGridControl.GetUserData(ThirdCounter, FirstCounter) Is Nothing AndAlso MyGridControl.GetUserData(ThirdCounter, FirstCounter).GetType Is GetType(Member) Then
                            Dim TempMember As Member = MyGridControl.GetUserData(ThirdCounter, FirstCounter)
                            If TempMember.UniqueName.ToUpper = DisplayedCPStrings(SecondCounter).ToUpper Then
                                MatchCount = MatchCount + 1
                                Exit For
                            End If
                        End If
                    Next
                Next
                ' As in the insert variant, a column qualifies only when every described name was
                ' found, and the scan continues past a match unless the item count equals
                ' CPColumnQueryHierarchies.Count.
                If MatchCount > 0 AndAlso MatchCount = DimNameCPStrings.Count Then
                    DoesMatch = True
                    MatchColIndex = FirstCounter

                    If DoesMatch Then
                        Me.SetTableExtendedTableProperties_HideRowCol(MyGridControl, MatchColIndex, True, DoWeHaveToAddColumnsToCollection)
                    End If


                    If DimNameCPStrings.Count = Me.CPColumnQueryHierarchies.Count Then
                        Exit For
                    Else
                        DoesMatch = False
                    End If

                End If

            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Compares the given description with each entry of HidenColsList. The first entry that
    ''' contains every item of MyValue is removed and the loop ends. Each entry checked before that
    ''' point is instead passed to SetTableExtendedTableProperties_InsertColumns_UnpaqAndInsert.
    ''' </summary>
    Private Sub SetTableExtendedTableProperties_UnpaqAndRemoveFromList(ByRef MyGridControl As C1FlexGrid, ByRef MyKeyValue As String, ByVal MyValue As String, _
                                    ByVal DoWeHaveToAddColumnsToCollection As Boolean)
        Try
            Dim SystemCPStrings As New GarroTix.Strings.CPStrings
            Dim DisplayedCPStrings As New GarroTix.Strings.CPStrings
            Dim DimNameCPStrings As New GarroTix.Strings.CPStrings
            Dim TempSystemCPStrings As New GarroTix.Strings.CPStrings
            Dim TempDisplayedCPStrings As New GarroTix.Strings.CPStrings
            Dim TempDimNameCPStrings As New GarroTix.Strings.CPStrings

            Dim TempArray As String() = Split(MyValue, "||||")
            If TempArray.Length > 0 Then
                For Each TempItem As String In TempArray
                    Dim TempSubArray As String() = Split(TempItem, "||")
                    If TempSubArray.Length > 0 Then
                        SystemCPStrings.Add(TempItem)
                        DimNameCPStrings.Add(TempSubArray(0))
                        DisplayedCPStrings.Add(TempSubArray(1))
                    End If
                Next
            End If
            Dim MatchCount As Integer
            MatchCount = 0
            Dim DoesMatch As Boolean
            DoesMatch = False
            Dim MatchColIndex As Integer
            MatchColIndex = -1

            ' Each entry is handled inside its own Try, so a malformed entry is skipped and the
            ' loop moves on to the next entry.
            For Each TempItem As KeyValuePair(Of String, String) In Me.HidenColsList
                Dim TempKeyToCheck As String = ""
                Try
                    Dim MyTempItem As KeyValuePair(Of String, String) = TempItem
                    TempKeyToCheck = MyTempItem.Key

                    Dim TempArray2 As String() = Split(MyTempItem.Value, "||||")
                    ' TempSystemCPStrings is rebuilt for every entry, so the comparison below only
                    ' sees the items of the current entry.
                    TempSystemCPStrings = New GarroTix.Strings.CPStrings

                    If TempArray2.Length > 0 Then
                        For Each TempItem2 As String In TempArray2
                            Dim TempSubArray2 As String() = Split(TempItem2, "||")
                            If TempSubArray2.Length > 0 Then
                                TempSystemCPStrings.Add(TempItem2)
                                TempDimNameCPStrings.Add(TempSubArray2(0))
                                TempDisplayedCPStrings.Add(TempSubArray2(1))
                            End If
                        Next
                    End If

                    MatchCount = 0

                    ' Whole items such as "A||X" are compared exactly, so case and the dimension
                    ' part both matter here, unlike the UniqueName comparison used when matching
                    ' columns.
                    For SecondCounter As Integer = 0 To SystemCPStrings.Count - 1
                        ' minden fix sort (elnevezes sort) vegigmegyunk
                        For ThirdCounter As Integer = 0 To TempSystemCPStrings.Count - 1

                            If TempArray(SecondCounter) = TempSystemCPStrings(ThirdCounter) Then
                                MatchCount = MatchCount + 1
                                Exit For
                            End If
                        Next
                    Next
                    If MatchCount = SystemCPStrings.Count Then
                        ' Nincs van már a gridben
                        HidenColsList.Remove(MyTempItem.Key)
                        ' Leaving the loop right after Remove is required, because continuing a
                        ' For Each over the dictionary after changing it would invalidate the
                        ' enumerator.
                        Exit For
                    Else
                        Me.SetTableExtendedTableProperties_InsertColumns_UnpaqAndInsert(MyGridControl, MyTempItem.Key, MyTempItem.Value, DoWeHaveToAddColumnsToCollection)
                    End If
                Catch ex As Exception

                End Try

            Next

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Runs the column matcher once per entry of InsertedColsList, in dictionary order. Each entry
    ''' has its own Try, so one bad entry does not stop the rest. A Nothing or empty list does
    ''' nothing.
    ''' </summary>
    Public Sub SetTableExtendedTableProperties_InsertColumns(ByRef MyGridControl As C1FlexGrid, Optional ByVal DoWeHaveToAddColumnsToCollection As Boolean = True)
        If Not InsertedColsList Is Nothing AndAlso InsertedColsList.Count > 0 Then
            For Each TempItem As KeyValuePair(Of String, String) In Me.InsertedColsList
                Dim TempKeyToCheck As String = ""
                Try
                    Dim MyTempItem As KeyValuePair(Of String, String) = TempItem
                    TempKeyToCheck = MyTempItem.Key
                    Me.SetTableExtendedTableProperties_InsertColumns_UnpaqAndInsert(MyGridControl, MyTempItem.Key, MyTempItem.Value, DoWeHaveToAddColumnsToCollection)
                Catch ex As Exception
                End Try
            Next
        End If
    End Sub


    ''' <summary>
    ''' Writes the stored texts in InsertedCellsContent back into the grid. Each key holds a column
    ''' key and a row number joined by "|___|___|". For example, the key "Sales|___|___|5" puts its
    ''' value in row 5 of the column whose key is "Sales". The MyKeyValue, MyValue and flag
    ''' parameters are not read.
    ''' </summary>
    Private Sub SetTableExtendedTableProperties_InsertColumns_InsertCellValues(ByRef MyGridControl As C1FlexGrid, ByRef MyKeyValue As String, ByVal MyValue As String, _
                ByVal DoWeHaveToAddColumnsToCollection As Boolean)
        Try

            If Not InsertedCellsContent Is Nothing AndAlso InsertedCellsContent.Count > 0 Then
                For Each TempItem As KeyValuePair(Of String, String) In Me.InsertedCellsContent
                    Dim TempKeyToCheck As String = ""
                    Try
                        Dim MyTempItem As KeyValuePair(Of String, String) = TempItem
                        TempKeyToCheck = MyTempItem.Key
                        Dim TempArray1() As String = Split(TempKeyToCheck, "|___|___|")
                        Dim TempArray2() As String = Split(TempArray1(0), "|_|_|")
                        ' The column is found by its key rather than its position, so the value
                        ' follows its column even if columns have been moved or inserted. A key
                        ' that fails to split, convert or resolve is skipped by the per-entry
                        ' Catch.
                        MyGridControl.SetData(CInt(TempArray1(1)), MyGridControl.Cols(TempArray1(0)).Index, MyTempItem.Value)
                    Catch ex As Exception
                    End Try
                Next
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub SetTableExtendedTableProperties_SetExcelMode(ByRef MyGridControl As C1FlexGrid)
        ' The insert-and-restore step runs only once after each grid preparation, because the flag
        ' is cleared here. Columns are matched with DoWeHaveToAddColumnsToCollection set to False,
        ' and cell values are restored only after the column pass.
        If GridPreparedPassed = True Then
            SetTableExtendedTableProperties_InsertColumns(MyGridControl, False)
            SetTableExtendedTableProperties_InsertColumns_InsertCellValues(MyGridControl, "", "", True)
            GridPreparedPassed = False
        End If
        ' The styles are fetched outside the Try blocks, so a failure inside StyleFixedCol is not
        ' caught in this method.
        Dim ColDimStyle As CellStyle = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
        Dim RowDimStyle As CellStyle = StyleFixedCol(MyGridControl, "TableRowHeaderStyle")
        Dim CSumStyle As CellStyle = StyleFixedCol(MyGridControl, "TableExtraColumnHeaderStyle")
        Dim RSumStyle As CellStyle = StyleFixedCol(MyGridControl, "TableExtraRowHeaderStyle")

        Try

            ' The grid must actually be a MultiSelectFlexGrid. Otherwise the cast throws, and the
            ' Catch skips the rest of this block, including the editing lock and the header
            ' styling.
            If Not CType(MyGridControl, GarroTix.WinForms.MultiSelectFlexGrid).IsCalcInitialized Then
                CType(MyGridControl, GarroTix.WinForms.MultiSelectFlexGrid).InitCalc()
            End If

            For FDRC As Integer = 0 To MyGridControl.Cols.Count - 1
                MyGridControl.Cols(FDRC).AllowEditing = False
            Next


            ' Setting the corret Styles
            Dim R As Integer = 0
            ' Every fixed, data and sum column of row 0 gets the "CWNH" marker, covering
            ' mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount columns.
            For C As Integer = 0 To mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount - 1
                MyGridControl.SetUserData(0, C, "CWNH")
            Next
            For C As Integer = 0 To mvarFixedColumnCount - 1
                MyGridControl.SetCellStyle(R, C, RowDimStyle)
            Next
            ' The order of these loops matters: all non-fixed header cells first get RowDimStyle,
            ' and the sum columns are then overwritten with CSumStyle. For example, with 1 fixed,
            ' 3 data and 1 sum column, columns 1 to 4 get RowDimStyle and column 4 is then changed
            ' to CSumStyle.
            For C As Integer = mvarFixedColumnCount To mvarFixedColumnCount + mvarColumnCount + mvarSumColumnCount - 1
                MyGridControl.SetCellStyle(R, C, RowDimStyle)
            Next
            For C As Integer = mvarFixedColumnCount + mvarColumnCount To mvarFixedColumnCount + mvarColumnCount + mvarSumColumnCount - 1
                MyGridControl.SetCellStyle(R, C, CSumStyle)
            Next
        Catch ex As Exception

        End Try


        Try
            Dim ActualColumnIndex As Integer = 0
            ' In Full mode the header styling goes to column 1 instead of column 0. This matches
            ' the one extra fixed column that Full mode adds below.
            If DisplayMode = DisplayModeEnum.Full Then
                ActualColumnIndex = 1
            End If
            ' Marks the cell where the last fixed row meets the chosen column with "0WNH".
            MyGridControl.SetUserData(mvarFixedRowCount - 1, ActualColumnIndex, "0WNH")
            Dim TempColumnNumber As Integer = 1
            For R As Integer = 0 To mvarFixedRowCount - 1
                MyGridControl.SetCellStyle(R, ActualColumnIndex, RowDimStyle)
            Next
            For R As Integer = mvarFixedRowCount To mvarFixedRowCount + mvarRowCount - 1
                MyGridControl.SetCellStyle(R, ActualColumnIndex, ColDimStyle)
            Next
            ' Sum rows get the extra-row style and their cell text is cleared in the chosen
            ' column. When mvarSumRowCount is zero, this step is skipped.
            If mvarSumRowCount > 0 Then
                For R As Integer = mvarFixedRowCount + mvarRowCount To mvarFixedRowCount + mvarRowCount + mvarSumRowCount - 1
                    MyGridControl.SetCellStyle(R, ActualColumnIndex, RSumStyle)
                    MyGridControl(R, ActualColumnIndex) = ""
                Next
            End If
            ' One fixed column is reserved for each kind of numbering that is shown. When neither
            ' is shown, Cols.Fixed keeps its current value.
            If DoIHaveColNumbers AndAlso DoIHaveRowNumbers Then
                MyGridControl.Cols.Fixed = 2
            ElseIf DoIHaveColNumbers Then
                MyGridControl.Cols.Fixed = 1
            ElseIf DoIHaveRowNumbers Then
                MyGridControl.Cols.Fixed = 1
            End If

            If DisplayMode = DisplayModeEnum.Full Then
                ' Full mode overrides the count above with one more fixed column. For example,
                ' with both column and row numbers shown, Cols.Fixed becomes 1 + 1 + 1 = 3.
                MyGridControl.Cols.Fixed = If(DoIHaveColNumbers, 1, 0) + If(DoIHaveRowNumbers, 1, 0) + 1
                CType(MyGridControl, GarroTix.WinForms.MultiSelectFlexGrid).IsFullView = True
            Else
                CType(MyGridControl, GarroTix.WinForms.MultiSelectFlexGrid).IsFullView = False
            End If

        Catch ex As Exception

        End Try

        ' SetFlexCalc is called outside both Try blocks, so it runs even when the styling steps
        ' above failed.
        SetFlexCalc(MyGridControl)
    End Sub

End Class
End Namespace
