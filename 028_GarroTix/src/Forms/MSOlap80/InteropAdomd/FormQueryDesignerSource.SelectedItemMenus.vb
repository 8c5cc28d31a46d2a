' Decides which "add to" context-menu entries on the sender control are switched on for a newly
' selected item, with one SelectedItem overload per item kind: named set, measure group and
' measure. Each overload asks the form's data sources through IsItemPresent whether the item is
' already placed. The named-set overload also reads, through GetDimensions, the dimension and
' hierarchy names already on rows, columns and filter. The selected object is stored in the Tag of
' the entries it prepares, so each entry carries the object it would add. The named-set rules keep
' a hierarchy on one axis only, while the measure overloads only ever switch the measures entry
' on.
Namespace Forms.MSOlap80.InteropAdomd
Partial Class FormQueryDesignerSource
    Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource

    ''' <summary>
    ''' Sets the Rows, Columns, Filter and Member Properties entries for a selected named set. All
    ''' four start disabled, and they stay disabled if the set has no hierarchies or is already on
    ''' any list. Otherwise Rows, Columns and Filter are switched on, and each axis that already
    ''' holds one of the set's hierarchies can then only switch entries off. For example, suppose
    ''' the set has a hierarchy whose Dimension.UniqueName is "[Time]" and whose UniqueName is
    ''' "[Time].[Calendar]", and rows already hold that same pair. Then Rows stays on while Columns
    ''' and Filter go off.
    ''' </summary>
    Protected Overridable Sub SelectedItem(ByVal MySender As GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerDimensionSource, ByRef MyNamedSet As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet)
        ' Always False here, so "Enabled And OptAddHier" switches an entry off whenever a matching
        ' hierarchy is found on another axis.
        Dim OptAddHier As Boolean = False
        ' Always True here, so "Enabled And BlnValid" keeps an entry as it was. The axis that
        ' already holds the hierarchy therefore keeps its own entry.
        Dim BlnValid As Boolean = True

        Dim BlnPresent As Boolean
        Dim IsFilterColumnNull As Boolean
        Dim IsFilterRowNull As Boolean
        Dim IsFilterNull As Boolean

        Dim IndxI As Integer

        Dim FilterDimUniqueName() As String
        Dim FilterHierUniqueName() As String

        Dim RowDimUniqueName() As String
        Dim RowHierUniqueName() As String

        Dim MyHier As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy


        Dim ColDimUniqueName() As String
        Dim ColHierUniqueName() As String

        ' The empty Catch ends the method quietly, and the entries keep whatever Enabled and Tag
        ' values they had reached when the exception was raised.
        Try
            'Set Default Values            
            MySender.menuOlapAddToRows.Enabled = False
            MySender.menuOlapAddToColumns.Enabled = False
            MySender.menuOlapAddToFilter.Enabled = False
            MySender.menuOlapAddToMemberProperties.Enabled = False


            ' With no hierarchies there is nothing to compare against the axes, so all four
            ' entries remain disabled.
            If MyNamedSet.Heirarchies Is Nothing Then Exit Sub
            If MyNamedSet.Heirarchies.Count <= 0 Then Exit Sub

            BlnPresent = False
            ' A set already present in any of the four lists (rows, columns, measures, filter) is
            ' not offered again, so every early exit here leaves all entries disabled.
            BlnPresent = Me.RowDataSource.IsItemPresent(MyNamedSet.ObjectID, MyNamedSet.UniqueName)
            If BlnPresent = True Then Exit Sub

            BlnPresent = Me.ColumnDataSource.IsItemPresent(MyNamedSet.ObjectID, MyNamedSet.UniqueName)
            If BlnPresent = True Then Exit Sub

            BlnPresent = Me.MeasureDataSource.IsItemPresent(MyNamedSet.ObjectID, MyNamedSet.UniqueName)
            If BlnPresent = True Then Exit Sub

            BlnPresent = Me.FilterDataSource.IsItemPresent(MyNamedSet.ObjectID, MyNamedSet.UniqueName)
            If BlnPresent = True Then Exit Sub


            ' The arrays are cleared before each call so that an axis for which GetDimensions
            ' assigns nothing still reads as Nothing in the flag tests below.
            RowDimUniqueName = Nothing
            RowHierUniqueName = Nothing
            ColDimUniqueName = Nothing
            ColHierUniqueName = Nothing
            FilterDimUniqueName = Nothing
            FilterHierUniqueName = Nothing
            ' Each call fills a pair of arrays read by position: the dimension name at index i
            ' goes with the hierarchy name at the same index i. The measures list is not asked for
            ' dimensions.
            Me.RowDataSource.GetDimensions(RowDimUniqueName, RowHierUniqueName)
            Me.ColumnDataSource.GetDimensions(ColDimUniqueName, ColHierUniqueName)
            Me.FilterDataSource.GetDimensions(FilterDimUniqueName, FilterHierUniqueName)

            ' Each flag is True when that axis reported no dimensions. The three flags together
            ' pick exactly one of the eight branches below.
            IsFilterRowNull = (RowDimUniqueName Is Nothing)
            IsFilterColumnNull = (ColDimUniqueName Is Nothing)
            IsFilterNull = (FilterDimUniqueName Is Nothing)

            ' The Tag is set even on entries that later end up disabled, so any entry that stays
            ' on already holds the named set.
            MySender.menuOlapAddToRows.Tag = MyNamedSet
            MySender.menuOlapAddToColumns.Tag = MyNamedSet
            MySender.menuOlapAddToFilter.Tag = MyNamedSet
            ' Member Properties gets no Tag, and no branch below enables it, so it stays off for
            ' named sets.
            MySender.menuOlapAddToMemberProperties.Tag = Nothing

            If IsFilterRowNull = True And IsFilterColumnNull = True And IsFilterNull = True Then
                ' All three axes are empty, so there is no hierarchy to conflict with, and the set
                ' may go to rows, columns or filter.
                MySender.menuOlapAddToRows.Enabled = True
                MySender.menuOlapAddToColumns.Enabled = True
                MySender.menuOlapAddToFilter.Enabled = True

            ElseIf IsFilterRowNull = True And IsFilterColumnNull = True And IsFilterNull = False Then
                ' Only the filter has content. The entries start on, and the loop below can only
                ' switch them off.
                MySender.menuOlapAddToRows.Enabled = True
                MySender.menuOlapAddToColumns.Enabled = True
                MySender.menuOlapAddToFilter.Enabled = True
                If FilterDimUniqueName Is Nothing Then Exit Sub
                ' An empty filter array leaves all three entries on.
                If FilterDimUniqueName.Length <= 0 Then Exit Sub
                ' Every filter entry is compared with every hierarchy of the set. A match needs
                ' the dimension name first and then, for non-measure dimensions, the hierarchy
                ' name at the same index.
                For IndxI = FilterDimUniqueName.GetLowerBound(0) To FilterDimUniqueName.GetUpperBound(0)
                    For Each MyHier In MyNamedSet.Heirarchies
                        If FilterDimUniqueName(IndxI).Equals(MyHier.Dimension.UniqueName) = True Then
                            ' When the matching dimension is "[Measures]", all three entries are
                            ' forced off. Exit For leaves only the hierarchy loop, so the next
                            ' filter entry is still checked, but nothing can turn the entries back
                            ' on.
                            If FilterDimUniqueName(IndxI).Equals("[Measures]") = True Then
                                MySender.menuOlapAddToRows.Enabled = False
                                MySender.menuOlapAddToColumns.Enabled = False
                                MySender.menuOlapAddToFilter.Enabled = False
                                Exit For
                            ElseIf FilterHierUniqueName(IndxI).Equals(MyHier.UniqueName) = True Then
                                ' The hierarchy is already on the filter, so only Filter survives,
                                ' because OptAddHier is False and BlnValid is True.
                                MySender.menuOlapAddToRows.Enabled = MySender.menuOlapAddToRows.Enabled And OptAddHier
                                MySender.menuOlapAddToColumns.Enabled = MySender.menuOlapAddToColumns.Enabled And OptAddHier
                                MySender.menuOlapAddToFilter.Enabled = MySender.menuOlapAddToFilter.Enabled And BlnValid
                            End If
                        End If
                    Next MyHier
                Next IndxI


            ElseIf IsFilterRowNull = True And IsFilterColumnNull = False And IsFilterNull = True Then
                ' Only columns have content, so the same matching runs against the column names
                ' alone, with no "[Measures]" special case.
                MySender.menuOlapAddToRows.Enabled = True
                MySender.menuOlapAddToColumns.Enabled = True
                MySender.menuOlapAddToFilter.Enabled = True
                If ColDimUniqueName Is Nothing Then Exit Sub
                If ColDimUniqueName.Length <= 0 Then Exit Sub
                ' Example: the column arrays hold "[Product]" and "[Product].[Category]", and the
                ' set has that hierarchy. Then Rows and Filter go off and Columns stays on.
                For IndxI = ColDimUniqueName.GetLowerBound(0) To ColDimUniqueName.GetUpperBound(0)
                    For Each MyHier In MyNamedSet.Heirarchies
                        If ColDimUniqueName(IndxI).Equals(MyHier.Dimension.UniqueName) = True Then
                            If ColHierUniqueName(IndxI).Equals(MyHier.UniqueName) = True Then
                                MySender.menuOlapAddToRows.Enabled = MySender.menuOlapAddToRows.Enabled And OptAddHier
                                MySender.menuOlapAddToColumns.Enabled = MySender.menuOlapAddToColumns.Enabled And BlnValid
                                MySender.menuOlapAddToFilter.Enabled = MySender.menuOlapAddToFilter.Enabled And OptAddHier
                                ' After a match, the remaining hierarchies cannot change the
                                ' outcome for this column entry, so the inner loop stops and the
                                ' next column entry is checked.
                                Exit For
                            End If
                        End If
                    Next MyHier
                Next IndxI

            ElseIf IsFilterRowNull = True And IsFilterColumnNull = False And IsFilterNull = False Then
                ' Columns and filter both have content. Column matches are applied first, then
                ' filter matches. Since every step is an And or a forced False, the order does not
                ' change the final result.
                MySender.menuOlapAddToRows.Enabled = True
                MySender.menuOlapAddToColumns.Enabled = True
                MySender.menuOlapAddToFilter.Enabled = True
                If ColDimUniqueName Is Nothing = False Then
                    If ColDimUniqueName.Length > 0 Then
                        For IndxI = ColDimUniqueName.GetLowerBound(0) To ColDimUniqueName.GetUpperBound(0)
                            For Each MyHier In MyNamedSet.Heirarchies
                                If ColDimUniqueName(IndxI).Equals(MyHier.Dimension.UniqueName) = True Then
                                    If ColHierUniqueName(IndxI).Equals(MyHier.UniqueName) = True Then
                                        MySender.menuOlapAddToRows.Enabled = MySender.menuOlapAddToRows.Enabled And OptAddHier
                                        MySender.menuOlapAddToColumns.Enabled = MySender.menuOlapAddToColumns.Enabled And BlnValid
                                        MySender.menuOlapAddToFilter.Enabled = MySender.menuOlapAddToFilter.Enabled And OptAddHier
                                    End If
                                End If
                            Next MyHier
                        Next IndxI
                    End If
                End If
                If FilterDimUniqueName Is Nothing = False Then
                    If FilterDimUniqueName.Length > 0 Then
                        For IndxI = FilterDimUniqueName.GetLowerBound(0) To FilterDimUniqueName.GetUpperBound(0)
                            For Each MyHier In MyNamedSet.Heirarchies
                                If FilterDimUniqueName(IndxI).Equals(MyHier.Dimension.UniqueName) = True Then
                                    ' "[Measures]" found on the filter forces all three entries
                                    ' off, overriding anything the column pass left on.
                                    If FilterDimUniqueName(IndxI).Equals("[Measures]") = True Then
                                        MySender.menuOlapAddToRows.Enabled = False
                                        MySender.menuOlapAddToColumns.Enabled = False
                                        MySender.menuOlapAddToFilter.Enabled = False
                                        Exit For
                                    ElseIf FilterHierUniqueName(IndxI).Equals(MyHier.UniqueName) = True Then
                                        MySender.menuOlapAddToRows.Enabled = MySender.menuOlapAddToRows.Enabled And OptAddHier
                                        MySender.menuOlapAddToColumns.Enabled = MySender.menuOlapAddToColumns.Enabled And OptAddHier
                                        MySender.menuOlapAddToFilter.Enabled = MySender.menuOlapAddToFilter.Enabled And BlnValid
                                    End If
                                End If
                            Next MyHier
                        Next IndxI
                    End If
                End If

            ElseIf IsFilterRowNull = False And IsFilterColumnNull = True And IsFilterNull = True Then
                ' Only rows have content. A matching hierarchy keeps Rows on and switches Columns
                ' and Filter off.
                MySender.menuOlapAddToRows.Enabled = True
                MySender.menuOlapAddToColumns.Enabled = True
                MySender.menuOlapAddToFilter.Enabled = True
                If RowDimUniqueName Is Nothing Then Exit Sub
                If RowDimUniqueName.Length <= 0 Then Exit Sub
                For IndxI = RowDimUniqueName.GetLowerBound(0) To RowDimUniqueName.GetUpperBound(0)
                    For Each MyHier In MyNamedSet.Heirarchies
                        If RowDimUniqueName(IndxI).Equals(MyHier.Dimension.UniqueName) = True Then
                            If RowHierUniqueName(IndxI).Equals(MyHier.UniqueName) = True Then
                                ' Example: the row arrays hold "[Time]" and "[Time].[Calendar]",
                                ' and the set contains that hierarchy. Rows stays True while
                                ' Columns and Filter become False.
                                MySender.menuOlapAddToRows.Enabled = MySender.menuOlapAddToRows.Enabled And BlnValid
                                MySender.menuOlapAddToColumns.Enabled = MySender.menuOlapAddToColumns.Enabled And OptAddHier
                                MySender.menuOlapAddToFilter.Enabled = MySender.menuOlapAddToFilter.Enabled And OptAddHier
                                Exit For
                            End If
                        End If
                    Next MyHier
                Next IndxI


            ElseIf IsFilterRowNull = False And IsFilterColumnNull = True And IsFilterNull = False Then
                ' Rows and filter both have content. The row pass runs first, then the filter
                ' pass. Each pass can only switch entries off.
                MySender.menuOlapAddToRows.Enabled = True
                MySender.menuOlapAddToColumns.Enabled = True
                MySender.menuOlapAddToFilter.Enabled = True
                If RowDimUniqueName Is Nothing = False Then
                    If RowDimUniqueName.Length > 0 Then
                        For IndxI = RowDimUniqueName.GetLowerBound(0) To RowDimUniqueName.GetUpperBound(0)
                            For Each MyHier In MyNamedSet.Heirarchies
                                If RowDimUniqueName(IndxI).Equals(MyHier.Dimension.UniqueName) = True Then
                                    If RowHierUniqueName(IndxI).Equals(MyHier.UniqueName) = True Then
                                        MySender.menuOlapAddToRows.Enabled = MySender.menuOlapAddToRows.Enabled And BlnValid
                                        MySender.menuOlapAddToColumns.Enabled = MySender.menuOlapAddToColumns.Enabled And OptAddHier
                                        MySender.menuOlapAddToFilter.Enabled = MySender.menuOlapAddToFilter.Enabled And OptAddHier
                                    End If
                                End If
                            Next MyHier
                        Next IndxI
                    End If
                End If
                If FilterDimUniqueName Is Nothing = False Then
                    If FilterDimUniqueName.Length > 0 Then
                        For IndxI = FilterDimUniqueName.GetLowerBound(0) To FilterDimUniqueName.GetUpperBound(0)
                            For Each MyHier In MyNamedSet.Heirarchies
                                If FilterDimUniqueName(IndxI).Equals(MyHier.Dimension.UniqueName) = True Then
                                    ' As in the filter-only branch, a "[Measures]" dimension on
                                    ' the filter disables all three entries.
                                    If FilterDimUniqueName(IndxI).Equals("[Measures]") = True Then
                                        MySender.menuOlapAddToRows.Enabled = False
                                        MySender.menuOlapAddToColumns.Enabled = False
                                        MySender.menuOlapAddToFilter.Enabled = False
                                        Exit For
                                    ElseIf FilterHierUniqueName(IndxI).Equals(MyHier.UniqueName) = True Then
                                        MySender.menuOlapAddToRows.Enabled = MySender.menuOlapAddToRows.Enabled And OptAddHier
                                        MySender.menuOlapAddToColumns.Enabled = MySender.menuOlapAddToColumns.Enabled And OptAddHier
                                        MySender.menuOlapAddToFilter.Enabled = MySender.menuOlapAddToFilter.Enabled And BlnValid
                                    End If
                                End If
                            Next MyHier
                        Next IndxI
                    End If
                End If

            ElseIf IsFilterRowNull = False And IsFilterColumnNull = False And IsFilterNull = True Then
                ' Rows and columns both have content. A set whose hierarchies sit on both axes
                ' ends with all three entries off, because each pass switches off the entry the
                ' other pass kept.
                MySender.menuOlapAddToRows.Enabled = True
                MySender.menuOlapAddToColumns.Enabled = True
                MySender.menuOlapAddToFilter.Enabled = True
                If RowDimUniqueName Is Nothing = False Then
                    If RowDimUniqueName.Length > 0 Then
                        For IndxI = RowDimUniqueName.GetLowerBound(0) To RowDimUniqueName.GetUpperBound(0)
                            For Each MyHier In MyNamedSet.Heirarchies
                                If RowDimUniqueName(IndxI).Equals(MyHier.Dimension.UniqueName) = True Then
                                    If RowHierUniqueName(IndxI).Equals(MyHier.UniqueName) = True Then
                                        MySender.menuOlapAddToRows.Enabled = MySender.menuOlapAddToRows.Enabled And BlnValid
                                        MySender.menuOlapAddToColumns.Enabled = MySender.menuOlapAddToColumns.Enabled And OptAddHier
                                        MySender.menuOlapAddToFilter.Enabled = MySender.menuOlapAddToFilter.Enabled And OptAddHier
                                    End If
                                End If
                            Next MyHier
                        Next IndxI
                    End If
                End If
                If ColDimUniqueName Is Nothing = False Then
                    If ColDimUniqueName.Length > 0 Then
                        For IndxI = ColDimUniqueName.GetLowerBound(0) To ColDimUniqueName.GetUpperBound(0)
                            For Each MyHier In MyNamedSet.Heirarchies
                                If ColDimUniqueName(IndxI).Equals(MyHier.Dimension.UniqueName) = True Then
                                    If ColHierUniqueName(IndxI).Equals(MyHier.UniqueName) = True Then
                                        MySender.menuOlapAddToRows.Enabled = MySender.menuOlapAddToRows.Enabled And OptAddHier
                                        MySender.menuOlapAddToColumns.Enabled = MySender.menuOlapAddToColumns.Enabled And BlnValid
                                        MySender.menuOlapAddToFilter.Enabled = MySender.menuOlapAddToFilter.Enabled And OptAddHier
                                    End If
                                End If
                            Next MyHier
                        Next IndxI
                    End If
                End If

            ElseIf IsFilterRowNull = False And IsFilterColumnNull = False And IsFilterNull = False Then
                ' All three axes have content, and all three passes run in turn: rows, then
                ' columns, then filter.
                MySender.menuOlapAddToRows.Enabled = True
                MySender.menuOlapAddToColumns.Enabled = True
                MySender.menuOlapAddToFilter.Enabled = True
                If RowDimUniqueName Is Nothing = False Then
                    If RowDimUniqueName.Length > 0 Then
                        For IndxI = RowDimUniqueName.GetLowerBound(0) To RowDimUniqueName.GetUpperBound(0)
                            For Each MyHier In MyNamedSet.Heirarchies
                                If RowDimUniqueName(IndxI).Equals(MyHier.Dimension.UniqueName) = True Then
                                    If RowHierUniqueName(IndxI).Equals(MyHier.UniqueName) = True Then
                                        MySender.menuOlapAddToRows.Enabled = MySender.menuOlapAddToRows.Enabled And BlnValid
                                        MySender.menuOlapAddToColumns.Enabled = MySender.menuOlapAddToColumns.Enabled And OptAddHier
                                        MySender.menuOlapAddToFilter.Enabled = MySender.menuOlapAddToFilter.Enabled And OptAddHier
                                    End If
                                End If
                            Next MyHier
                        Next IndxI
                    End If
                End If
                If ColDimUniqueName Is Nothing = False Then
                    If ColDimUniqueName.Length > 0 Then
                        For IndxI = ColDimUniqueName.GetLowerBound(0) To ColDimUniqueName.GetUpperBound(0)
                            For Each MyHier In MyNamedSet.Heirarchies
                                If ColDimUniqueName(IndxI).Equals(MyHier.Dimension.UniqueName) = True Then
                                    If ColHierUniqueName(IndxI).Equals(MyHier.UniqueName) = True Then
                                        MySender.menuOlapAddToRows.Enabled = MySender.menuOlapAddToRows.Enabled And OptAddHier
                                        MySender.menuOlapAddToColumns.Enabled = MySender.menuOlapAddToColumns.Enabled And BlnValid
                                        MySender.menuOlapAddToFilter.Enabled = MySender.menuOlapAddToFilter.Enabled And OptAddHier
                                    End If
                                End If
                            Next MyHier
                        Next IndxI
                    End If
                End If
                If FilterDimUniqueName Is Nothing = False Then
                    If FilterDimUniqueName.Length > 0 Then
                        For IndxI = FilterDimUniqueName.GetLowerBound(0) To FilterDimUniqueName.GetUpperBound(0)
                            For Each MyHier In MyNamedSet.Heirarchies
                                If FilterDimUniqueName(IndxI).Equals(MyHier.Dimension.UniqueName) = True Then
                                    If FilterDimUniqueName(IndxI).Equals("[Measures]") = True Then
                                        ' Here the "[Measures]" case is written as And OptAddHier,
                                        ' not as a plain False. Since OptAddHier is False, the
                                        ' result is the same: all three entries go off.
                                        MySender.menuOlapAddToRows.Enabled = MySender.menuOlapAddToRows.Enabled And OptAddHier
                                        MySender.menuOlapAddToColumns.Enabled = MySender.menuOlapAddToColumns.Enabled And OptAddHier
                                        MySender.menuOlapAddToFilter.Enabled = MySender.menuOlapAddToFilter.Enabled And OptAddHier
                                        Exit For
                                    ElseIf FilterHierUniqueName(IndxI).Equals(MyHier.UniqueName) = True Then
                                        MySender.menuOlapAddToRows.Enabled = MySender.menuOlapAddToRows.Enabled And OptAddHier
                                        MySender.menuOlapAddToColumns.Enabled = MySender.menuOlapAddToColumns.Enabled And OptAddHier
                                        MySender.menuOlapAddToFilter.Enabled = MySender.menuOlapAddToFilter.Enabled And BlnValid
                                    End If
                                End If
                            Next MyHier
                        Next IndxI
                    End If
                End If
            End If

        Catch myException As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Prepares the measures entry for a selected measure group. It only switches the entry on and
    ''' never switches it off, so when the group is already on the measures list, the entry keeps
    ''' the Enabled and Tag values it had before the call.
    ''' </summary>
    Protected Overridable Sub SelectedItem(ByVal MySender As GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerDimensionSource, ByRef MyMeasureGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup)
        Dim IndxI As Integer
        Dim MyDimUniqueName As String
        Dim MyHierUniqueName As String
        Dim BlnAlreadyNeededField As Boolean = False
        Dim ObjID As String
        Dim ObjIDName As String

        ' A missing measure group leaves the entry untouched.
        If MyMeasureGroup Is Nothing = True Then Exit Sub
        ObjID = MyMeasureGroup.ObjectID
        MyDimUniqueName = MyMeasureGroup.Level.DimensionUniqueName
        MyHierUniqueName = MyMeasureGroup.Level.HierarchyUniqueName
        ObjIDName = MyMeasureGroup.UniqueName

        IndxI = InStr(1, MyDimUniqueName, "].[", CompareMethod.Text)
        If IndxI > 0 Then
            MyDimUniqueName = Microsoft.VisualBasic.Strings.Left(MyDimUniqueName, IndxI)
        End If

        ' Presence is checked only against the measures list. The row, column and filter lists are
        ' not consulted for measure groups.
        BlnAlreadyNeededField = Me.MeasureDataSource.IsItemPresent(ObjID, ObjIDName)

        If BlnAlreadyNeededField = True Then
            Exit Sub
        Else
            ' The measures entry is switched on, and its Tag carries the measure group so that the
            ' entry holds the object it would add.
            MySender.menuOlapAddToMeasures.Enabled = True
            MySender.menuOlapAddToMeasures.Tag = MyMeasureGroup

            ' Drag-and-drop onto the measures list is allowed once an addable measure group has
            ' been selected.
            Me.MeasureDataSource.AllowDragDrop = True
        End If


    End Sub
    ''' <summary>
    ''' Follows the same steps as the measure-group overload but for a single measure. The measures
    ''' entry and drag-drop are switched on only when the measure is not yet on the measures list.
    ''' </summary>
    Protected Overridable Sub SelectedItem(ByVal MySender As GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerDimensionSource, ByRef MyMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
        Dim IndxI As Integer
        Dim MyDimUniqueName As String
        Dim MyHierUniqueName As String
        Dim BlnAlreadyNeededField As Boolean = False
        Dim ObjID As String
        Dim ObjIDName As String

        ' A missing measure returns at once and changes nothing.
        If MyMeasure Is Nothing = True Then Exit Sub

        ObjID = MyMeasure.ObjectID
        MyDimUniqueName = MyMeasure.Level.DimensionUniqueName
        MyHierUniqueName = MyMeasure.Level.HierarchyUniqueName
        ObjIDName = MyMeasure.UniqueName

        IndxI = InStr(1, MyDimUniqueName, "].[", CompareMethod.Text)
        If IndxI > 0 Then
            MyDimUniqueName = Microsoft.VisualBasic.Strings.Left(MyDimUniqueName, IndxI)
        End If

        ' The measure is matched by both its ObjectID and its UniqueName against the measures list
        ' alone.
        BlnAlreadyNeededField = Me.MeasureDataSource.IsItemPresent(ObjID, ObjIDName)

        If BlnAlreadyNeededField = True Then
            Exit Sub
        Else
            ' Only the measures entry is touched here. The Rows, Columns and Filter entries are
            ' neither enabled nor disabled by this overload.
            MySender.menuOlapAddToMeasures.Enabled = True

            ' The measure replaces any earlier Tag on the measures entry, so the entry always
            ' holds the most recently selected addable measure or group.
            MySender.menuOlapAddToMeasures.Tag = MyMeasure
            ' Drag-and-drop onto the measures list is turned on here and is never turned off by
            ' any of these overloads.
            Me.MeasureDataSource.AllowDragDrop = True
        End If


    End Sub
End Class
End Namespace
