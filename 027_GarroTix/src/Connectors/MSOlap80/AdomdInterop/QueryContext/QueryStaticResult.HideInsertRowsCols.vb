' Hides and reshows rows and columns of a C1FlexGrid that displays a static query result, and
' reads the QueryStaticReportMember objects stored as user data in its fixed header cells. Each
' hidden column is recorded in HidenColsList under a numbered key, with a tuple string built from
' its header members as the value. Reshowing a selected column rebuilds that tuple, removes the
' first entry that holds all of its parts, and re-hides the columns of each entry checked before
' it. Other members look up a cell's member names or measure, expand tree rows, drop generated
' styles and restyle header cells.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Data
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Editor
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Strings

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryStaticResult
        Implements ITableResult

        ''' <summary>
        ''' BeginUpdate and EndUpdate wrap the loop so the grid repaints once, not once per row;
        ''' every row ends visible, including ones hidden earlier, and each node row is also
        ''' expanded.
        ''' </summary>
        Private Sub GridExpandTreeSubtotals(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid)
            ThisGrid.BeginUpdate()
            For i As Integer = 0 To ThisGrid.Rows.Count - 1
                If ThisGrid.Rows.Item(i).IsNode = True Then
                    ThisGrid.Rows.Item(i).Node.Expanded = True
                End If
                ThisGrid.Rows(i).Visible = True

            Next
            ThisGrid.EndUpdate()
        End Sub

        ''' <summary>
        ''' Rows are only made invisible and are never recorded; for a column, any exception is
        ''' caught and discarded, leaving the column as far as it got.
        ''' </summary>
        Public Sub SetTableExtendedTableProperties_HideRowCol(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal RowColIndex As Integer, ByVal IsItColumn As Boolean, ByVal DoWeHaveToWriteInList As Boolean)

            Try
                Dim strTemp As String = ""
                If IsItColumn = True Then
                    ' The tuple is read from the header cells before the column is hidden, so it
                    ' names exactly this column's members.
                    Dim sTupleString As String = Me.GetColumnTuplesString(MyGridControl, RowColIndex)
                    MyGridControl.Cols(RowColIndex).Visible = False
                    ' The flag is set whenever a column is hidden, even when DoWeHaveToWriteInList
                    ' is False and no entry is added.
                    Me.DoWeHaveHidenColsList = True
                    If DoWeHaveToWriteInList = True Then
                        ' Keys are the list count plus 1000000, then "|_|_|" and the tuple, so the
                        ' same tuple can be stored more than once; with an empty list and tuple T
                        ' the key is "1000000|_|_|T".
                        If Me.HidenColsList.Count = 0 Then
                            strTemp = (1000000 + HidenColsList.Count).ToString & "|_|_|" & sTupleString
                        Else
                            ' After removals the count can equal an index already in use; for
                            ' example, with 3 entries and "1000003|_|_|T" present, the loop below
                            ' probes 1000004 and uses it if free.
                            If HidenColsList.ContainsKey((1000000 + HidenColsList.Count).ToString & "|_|_|" & sTupleString) Then

                                Dim MyCountNumber As Integer = HidenColsList.Count
                                While HidenColsList.ContainsKey((1000000 + MyCountNumber).ToString & "|_|_|" & sTupleString)
                                    MyCountNumber = MyCountNumber + 1
                                End While
                                strTemp = (1000000 + MyCountNumber).ToString & "|_|_|" & sTupleString

                            Else
                                strTemp = (1000000 + HidenColsList.Count).ToString & "|_|_|" & sTupleString
                            End If


                        End If


                        ' The value stored is the bare tuple; UnpaqAndRemoveFromList and
                        ' InsertColumns_UnpaqAndInsert later split it back into hierarchy and
                        ' member names.
                        Me.HidenColsList.Add(strTemp, sTupleString)
                    Else
                        strTemp = "blabla"
                    End If

                Else
                    MyGridControl.Rows(RowColIndex).Visible = False
                End If
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Reshowing all rows or columns only changes visibility and leaves HidenColsList
        ''' untouched; for single columns, RowColIndex is not read and the current selection decides
        ''' which columns are shown.
        ''' </summary>
        Public Sub SetTableExtendedTableProperties_UnHideRowCol(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal RowColIndex As Integer, ByVal IsItColumn As Boolean, ByVal UnHideAll As Boolean)
            Dim rg As C1.Win.C1FlexGrid.CellRange

            Try
                If UnHideAll = True Then
                    If IsItColumn = True Then
                        For Each myCol As C1.Win.C1FlexGrid.Column In MyGridControl.Cols
                            myCol.Visible = True

                        Next
                    Else
                        For Each myRow As C1.Win.C1FlexGrid.Row In MyGridControl.Rows
                            myRow.Visible = True

                        Next
                    End If
                Else
                    If IsItColumn = True Then


                        rg = MyGridControl.Selection
                        ' row1 and row2 hold the selection's first and last column indexes (c1 and
                        ' c2), not rows.
                        Dim row1 As Integer = rg.c1
                        rg = MyGridControl.Selection
                        Dim row2 As Integer = rg.c2
                        For u As Integer = row1 To row2
                            ' Only columns that were hidden are shown and looked up in the list,
                            ' so visible columns in the selection cause no list changes.
                            If MyGridControl.Cols(u).Visible = False Then
                                MyGridControl.Cols(u).Visible = True
                                Dim strTemp As String = Me.GetColumnTuplesString(MyGridControl, u)
                                ' The tuple is passed as both key and value; only the value is
                                ' used for matching.
                                SetTableExtendedTableProperties_UnpaqAndRemoveFromList(MyGridControl, strTemp, strTemp)

                            End If
                        Next


                    Else

                        MyGridControl.Rows(RowColIndex).Visible = True
                    End If
                End If
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' MyValue is split on "||||" into hierarchy||member parts; each list entry is split the
        ''' same way, and the entry is removed when every part of MyValue also appears in it.
        ''' </summary>
        Private Sub SetTableExtendedTableProperties_UnpaqAndRemoveFromList(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByRef MyKeyValue As String, ByVal MyValue As String, Optional ByVal DoWeHaveToAddColumnsToCollection As Boolean = False)
            Try
                Dim csHeirarchies As New CPStrings
                Dim csHeirarchiesOnly As New CPStrings
                Dim csMembers As New CPStrings
                Dim OrigInsHid As New CPStrings
                Dim OrigInsMem As New CPStrings
                Dim OrigInsHeirarchiesOnly As New CPStrings
                '//first isolate the orig strings
                Dim strs() As String = Split(MyValue, "||||")
                If strs.Length > 0 Then
                    For Each strTemp As String In strs


                        ' A part with no "||" makes strtemps(1) throw here, and the outer Catch
                        ' ends the whole method without changing the list.
                        Dim strtemps() As String = Split(strTemp, "||")
                        If strtemps.Length > 0 Then
                            csHeirarchies.Add(strTemp)
                            csHeirarchiesOnly.Add(strtemps(0))
                            csMembers.Add(strtemps(1))


                        End If
                    Next
                End If


                Dim i As Integer = 0
                Dim myFound As Boolean = False
                Dim myIndex As Integer = -1
                '//Find key of Hideen Column in list
                For Each c1 As KeyValuePair(Of String, String) In Me.HidenColsList
                    Dim strDonorKey As String = ""
                    Try
                        OrigInsMem = New CPStrings
                        ' OrigInsMem is rebuilt for each entry, so the match test below compares
                        ' only against this entry's parts.
                        Dim strsb() As String = Split(c1.Value, "||||")

                        strDonorKey = c1.Key
                        If strsb.Length > 0 Then
                            For Each strTemp As String In strsb


                                Dim strtemps() As String = Split(strTemp, "||")
                                If strtemps.Length > 0 Then
                                    OrigInsMem.Add(strTemp)
                                    OrigInsHeirarchiesOnly.Add(strtemps(0))
                                    OrigInsHid.Add(strtemps(1))


                                End If
                            Next
                        End If

                        Dim tempFoundAllIndex As Integer = 0
                        For k As Integer = 0 To csHeirarchies.Count - 1
                            For j As Integer = 0 To OrigInsMem.Count - 1
                                ' strs and csHeirarchies have the same count, because every split
                                ' part is added, so k indexes the same part in both.
                                If strs(k) = OrigInsMem.Item(j) Then
                                    tempFoundAllIndex = tempFoundAllIndex + 1
                                    Exit For
                                End If

                            Next
                        Next

                        ' Example: MyValue "H1||A||||H2||B" against an entry whose value holds
                        ' both parts gives 2 matches out of 2, so that entry is removed.
                        If tempFoundAllIndex = csHeirarchies.Count Then
                            '//found the right index to unpaq and remove to HiddenColList
                            Me.HidenColsList.Remove(c1.Key)

                            ' The loop ends right after Remove, so enumeration does not continue
                            ' over the changed list, and entries after the removed one are not
                            ' visited.
                            Exit For
                        Else
                            '//Unpaq only
                            Me.SetTableExtendedTableProperties_InsertColumns_UnpaqAndInsert(MyGridControl, c1.Key, c1.Value, DoWeHaveToAddColumnsToCollection)

                        End If

                    Catch ex As Exception
                    End Try

                Next
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Scans every data column and hides each whose header rows contain all member names in
        ''' MyValue, compared without case; MyKeyValue is not read.
        ''' </summary>
        Public Sub SetTableExtendedTableProperties_InsertColumns_UnpaqAndInsert(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByRef MyKeyValue As String, ByVal MyValue As String, Optional ByVal DoWeHaveToAddColumnsToCollection As Boolean = False)

            Try
                '//Isolate the strtemps
                Dim csHeirarchies As New CPStrings
                Dim csHeirarchiesOnly As New CPStrings
                Dim csMembers As New CPStrings
                Dim strs() As String = Split(MyValue, "||||")
                If strs.Length > 0 Then
                    For Each strTemp As String In strs


                        Dim strtemps() As String = Split(strTemp, "||")
                        If strtemps.Length > 0 Then
                            csHeirarchies.Add(strTemp)
                            csHeirarchiesOnly.Add(strtemps(0))
                            csMembers.Add(strtemps(1))


                        End If
                    Next
                End If


                Dim i As Integer = 0
                Dim myFound As Boolean = False
                Dim myIndex As Integer = -1
                For j As Integer = Me.FixedColumnCount To MyGridControl.Cols.Count - 1
                    i = 0
                    ' For each member of the tuple, header rows are searched from the lowest fixed
                    ' row up to GridRowNumberCorrection, and i counts the members found at least
                    ' once in column j.
                    For k As Integer = csHeirarchiesOnly.Count - 1 To 0 Step -1
                        '//Get Found Index
                        For u As Integer = Me.FixedRowCount - 1 To Me.GridRowNumberCorrection Step -1
                            If MyGridControl.GetUserData(u, j) IsNot Nothing AndAlso If((MyGridControl.GetUserData(u, j).GetType()) Is GetType(QueryStaticReportMember), True, False) Then
                                Dim myMember As QueryStaticReportMember = CType(MyGridControl.GetUserData(u, j), QueryStaticReportMember)
                                If myMember.MemberUniqueName.ToUpper = csMembers.Item(k).ToUpper Then
                                    i = i + 1
                                    Exit For
                                End If

                            End If
                        Next u

                    Next
                    ' A column matches only when every member was found; the i > 0 test keeps a
                    ' column with no matching member from counting as a match.
                    If i > 0 AndAlso i = csHeirarchiesOnly.Count Then
                        myFound = True
                        myIndex = j

                        If myFound = True Then
                            '//Hide the Columns

                            SetTableExtendedTableProperties_HideRowCol(MyGridControl, myIndex, True, DoWeHaveToAddColumnsToCollection)
                        End If
                        ' If the tuple has as many members as ColumnHeirarchies, it identifies one
                        ' column, so the scan stops at the first match; a shorter tuple keeps
                        ' scanning and hides every column that shares it.
                        If csMembers.Count <> Me.ColumnHeirarchies.Count Then

                        Else
                            Exit For
                        End If
                        myFound = False

                    Else

                    End If

                Next
            Catch ex As Exception

            End Try


        End Sub


        ''' <summary>
        ''' Joins HierarchyUniqueName||MemberUniqueName for each member in header rows
        ''' GridRowNumberCorrection to FixedRowCount-1, separated by "||||"; two members give
        ''' "H1||M1||||H2||M2".
        ''' </summary>
        Private Function GetColumnTuplesString(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal RowColIndex As Integer) As String
            Dim sTupleString As String = ""

            ' In Flattened2D mode no members are read and the result is an empty string.
            If Me.DisplayMode <> DisplayModeEnum.Flattened2D Then
                For i As Integer = Me.GridRowNumberCorrection To Me.FixedRowCount - 1
                    If TypeOf MyGridControl.GetUserData(i, RowColIndex) Is QueryStaticReportMember Then

                        Dim myTemp As QueryStaticReportMember = CType(MyGridControl.GetUserData(i, RowColIndex), QueryStaticReportMember)


                        If myTemp Is Nothing = False Then
                            sTupleString = sTupleString & myTemp.HierarchyUniqueName & "||" & myTemp.MemberUniqueName & "||||"

                        End If
                    End If
                Next


            Else


            End If
            ' Removes the trailing "||||" added after the last member; an empty string is left as
            ' it is.
            If sTupleString.Length >= 4 Then sTupleString = sTupleString.Substring(0, sTupleString.Length - 4)
            GetColumnTuplesString = sTupleString

        End Function

        Private Sub sk()

        End Sub

        ''' <summary>
        ''' Only the fixed rows of MyColumn are read; MyRow and MyMeasureElements do not affect the
        ''' result, which lists each header member's unique name joined by "||".
        ''' </summary>
        Public Function GetFastMembersSubTotals(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyRow As Integer, ByVal MyColumn As Integer, Optional ByRef MyMeasureElements As QueryAdomdCellMembers = Nothing) As String Implements ITableResult.GetFastMembersSubTotals
            GetFastMembersSubTotals = ""


            Dim myMember As QueryStaticReportMember
            Dim myCellMembers As QueryAdomdCellMembers = New QueryAdomdCellMembers

            Try
                With MyGridControl

                    If .Rows.Fixed > 0 Then
                        For j As Integer = 0 To .Rows.Fixed - 1
                            If .GetUserData(j, MyColumn) IsNot Nothing AndAlso If((.GetUserData(j, MyColumn).GetType()) Is GetType(QueryStaticReportMember), True, False) Then
                                myMember = CType(.GetUserData(j, MyColumn), QueryStaticReportMember)
                                GetFastMembersSubTotals = GetFastMembersSubTotals & myMember.MemberUniqueName & "||"
                            Else
                            End If
                        Next

                        ' Drops the trailing "||"; if no member was found the string is empty,
                        ' Substring throws, and the Catch leaves the function returning the empty
                        ' string set at the start.
                        GetFastMembersSubTotals = GetFastMembersSubTotals.Substring(0, GetFastMembersSubTotals.Length - 2)
                        Return GetFastMembersSubTotals
                    Else
                    End If
                End With

            Catch ex As Exception

            End Try
        End Function


        ''' <summary>
        ''' With no measures the result is Nothing, and with exactly one measure that measure is
        ''' returned for any cell; otherwise the cell's header members decide.
        ''' </summary>
        Public Function GetFastQueryMeasure(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyRow As Integer, ByVal MyColumn As Integer) As QueryMeasure Implements ITableResult.GetFastQueryMeasure
            GetFastQueryMeasure = Nothing

            Dim strTemp As String = ""
            Dim myMember As QueryStaticReportMember

            If Me.QueryMeasures Is Nothing Then
                Return GetFastQueryMeasure
            Else
                If Me.QueryMeasures.Count <= 0 Then
                    Return GetFastQueryMeasure
                Else
                    If Me.QueryMeasures.Count = 1 Then
                        Return Me.QueryMeasures.Item(0)
                    End If

                End If

            End If
            With MyGridControl
                If .Rows.Fixed > 0 Then
                    For j As Integer = 0 To .Rows.Fixed - 1
                        If .GetUserData(j, MyColumn) IsNot Nothing AndAlso If((.GetUserData(j, MyColumn).GetType()) Is GetType(QueryStaticReportMember), True, False) Then
                            myMember = CType(.GetUserData(j, MyColumn), QueryStaticReportMember)
                            ' A header member on the measures level, matched without case, names
                            ' the measure, which is looked up in QueryMeasures by its unique name.
                            If myMember.LevelUniqueName.ToUpper = TOKEN_MEASURES_LEVEL_UNIQUE_NAME.ToUpper Then
                                GetFastQueryMeasure = Me.QueryMeasures.Item(myMember.MemberUniqueName)
                                If GetFastQueryMeasure Is Nothing = False Then
                                    Return GetFastQueryMeasure
                                Else
                                End If

                            End If

                        End If
                    Next

                End If

                ' Row headers in the fixed columns are searched only when no column header gave a
                ' measure, so column headers take precedence; if neither does, Nothing is
                ' returned.
                If Me.mvarFixedColumnCount > 0 Then
                    For i As Integer = 0 To Me.mvarFixedColumnCount - 1
                        If .GetUserData(MyRow, i) IsNot Nothing AndAlso If((.GetUserData(MyRow, i).GetType()) Is GetType(QueryStaticReportMember), True, False) Then
                            myMember = CType(.GetUserData(MyRow, i), QueryStaticReportMember)
                            If myMember.LevelUniqueName.ToUpper = TOKEN_MEASURES_LEVEL_UNIQUE_NAME.ToUpper Then
                                GetFastQueryMeasure = Me.QueryMeasures.Item(myMember.MemberUniqueName)
                                If GetFastQueryMeasure Is Nothing = False Then
                                    Return GetFastQueryMeasure
                                Else
                                End If

                            End If

                        End If
                    Next

                End If
            End With


        End Function

        ''' <summary>
        ''' Clears the format of "DataStyle", then removes styles whose names start with "This" or
        ''' "NewStyle" or contain "_xdata" in any case; every exception is swallowed.
        ''' </summary>
        Private Sub ClearSpecificGridStyles(ByRef myGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
            Dim i As Integer

            Try
                If myGridControl.Styles IsNot Nothing AndAlso myGridControl.Styles.Count > 0 Then
                    For Each myStyle As C1.Win.C1FlexGrid.CellStyle In myGridControl.Styles
                        If myStyle.Name = "DataStyle" Then
                            myGridControl.Styles(myStyle.Name).Format = ""
                            Exit For
                        End If
                    Next

                    Try
                        ' Walking backward keeps the indexes of unvisited styles valid as styles
                        ' are removed; styles below index 21 are never examined.
                        For i = myGridControl.Styles.Count - 1 To 21 Step -1
                            If myGridControl.Styles(i).Name.StartsWith("This") Or myGridControl.Styles(i).Name.ToLower.Contains("_xdata") Or myGridControl.Styles(i).Name.StartsWith("NewStyle") Then
                                myGridControl.Styles.Remove(myGridControl.Styles(i).Name)
                            End If
                        Next
                    Catch ex As Exception

                    End Try
                End If
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Applies cs to the column header block: every fixed row across the ColumnCount data
        ''' columns that follow the fixed columns.
        ''' </summary>
        Private Sub RepaintColsAfterStripes_Fast(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal cs As C1.Win.C1FlexGrid.CellStyle)
            For i As Integer = 0 To mvarFixedRowCount - 1
                For j As Integer = mvarFixedColumnCount To mvarFixedColumnCount + Me.ColumnCount - 1
                    MyGridControl.SetCellStyle(i, j, cs)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Applies cs to the row header block: every fixed column down the RowCount data rows that
        ''' follow the fixed rows.
        ''' </summary>
        Private Sub RepaintRowsAfterStripes_Fast(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal cs As C1.Win.C1FlexGrid.CellStyle)
            For i As Integer = 0 To mvarFixedColumnCount - 1
                For j As Integer = mvarFixedRowCount To mvarFixedRowCount + Me.RowCount - 1
                    MyGridControl.SetCellStyle(j, i, cs)
                Next
            Next
        End Sub
    End Class

End Namespace
