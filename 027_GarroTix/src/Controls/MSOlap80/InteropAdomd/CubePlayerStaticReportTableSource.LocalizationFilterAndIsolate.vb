' Localizes the table view's menu captions and runs the filter and isolate actions on the query
' results grid. Setting SelectedLanguage picks a culture into mvarCulture and then calls
' ResetLocalization, which pushes that culture into the resource class and rereads every caption.
' The filter and isolate handlers take the QueryStaticReportMember carried in the clicked menu
' item's Tag. They branch on its axis and scan the grid's header cells for user data with the same
' MemberUniqueName, then change row or column visibility. Each grid pass runs between BeginUpdate
' and EndUpdate and ends by resetting sorting and merging and auto-sizing every column.
Imports GarroTix.Connectors.MSOlap80
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap.Connections
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap.Solutions

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerStaticReportTableSource
    Inherits GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportBaseSource

#Region " Declarations "
#End Region


#Region " Methods "

    ''' <summary>
    ''' Reapplies the current mvarCulture to all table and sort menu captions. The SelectedLanguage
    ''' setter calls it after changing the culture, and it can also be called on its own to refresh
    ''' captions. Any exception while assigning captions is caught and dropped, so captions after
    ''' the failing one keep their old text.
    ''' </summary>
    Public Overrides Sub ResetLocalization()
        Try
            ' When no culture was chosen yet, the culture built from an empty name replaces the
            ' current culture read just before. That result becomes the culture used for the
            ' captions.
            If (mvarCulture Is Nothing) Then
                mvarCulture = Globalization.CultureInfo.CurrentCulture
                mvarCulture = Globalization.CultureInfo.CreateSpecificCulture(String.Empty)
            End If
            ' The resource class culture must be set before the caption properties are read,
            ' because each property looks up its string in this culture.
            My.Resources.CubePlayerLocalization.Culture = mvarCulture
            Me.menuTableDisplay.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_DISPLAY
            Me.menuTableResultsDisplay.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY
            Me.menuTableConnect.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_CONNECT_TO_CUBE
            Me.menuTableDisplaySimple.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_DISPLAY_SIMPLE
            Me.menuTableDisplayPartial.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_DISPLAY_PARTIAL
            Me.menuTableDisplayFull.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_DISPLAY_FULL
            Me.menuTableResultsDisplayQueryResults.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_QUERY_RESULTS
            Me.menuTableResultsDisplaySums.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_SUMS
            Me.menuTableResultsDisplayPercentSet.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_PERCENT_SET
            Me.menuTableResultsDisplayPercentSeries.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_PERCENT_SERIES
            Me.menuTableResultsDisplayMaxMin.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_MAX_MIN
            Me.menuTableResultsDisplayDifference.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_DIFFERENCE
            Me.menuTableResultsDisplayAverage.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_AVERAGE
            Me.menuTableResultsDisplayRank.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_RANK
            Me.menuSortAsc.Text = My.Resources.CubePlayerLocalization.MENU_ASCENDING
            Me.menuSortDesc.Text = My.Resources.CubePlayerLocalization.MENU_DESCENDING
            Me.menuSort.Text = My.Resources.CubePlayerLocalization.MENU_SORT
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The language is held in the base class field. The setter maps it to a culture and refreshes
    ''' captions only when the value actually changes.
    ''' </summary>
    Public Overrides Property SelectedLanguage() As Constants.LanguageEnum
        Get
            Return MyBase.mvarSelectedLanguage
        End Get
        Set(ByVal value As Constants.LanguageEnum)
            ' Assigning the same language again is a no-op, so ResetLocalization runs only on a
            ' real change.
            If MyBase.mvarSelectedLanguage <> value Then
                MyBase.mvarSelectedLanguage = value
                If mvarCulture Is Nothing Then
                    mvarCulture = Globalization.CultureInfo.CurrentCulture
                    mvarCulture = Globalization.CultureInfo.CreateSpecificCulture(String.Empty)
                End If
                ' Each listed language maps to a specific culture name, for example German to
                ' "de-DE". Any enum value not listed here leaves mvarCulture as it was, either the
                ' earlier language's culture or the default set just above.
                Select Case MyBase.mvarSelectedLanguage
                    Case Constants.LanguageEnum.English
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture(String.Empty)
                    Case Constants.LanguageEnum.Croatian
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("hr-HR")
                    Case Constants.LanguageEnum.French
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("fr-FR")
                    Case Constants.LanguageEnum.German
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("de-DE")
                    Case Constants.LanguageEnum.Spanish
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("es-ES")
                End Select
                ' Captions are reloaded last, after mvarCulture holds the new culture, so they
                ' pick up the new language.
                Me.ResetLocalization()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Hides every grid column or row whose header carries the member from the clicked menu item,
    ''' and marks those header members as not visible. The sender must be exactly a
    ''' ToolStripMenuItem and its Tag exactly a QueryStaticReportMember, because the type checks use
    ''' Equals and so reject subclasses; anything else exits quietly.
    ''' </summary>
    Protected Overridable Sub OnFilterMember(ByVal sender As Object, ByVal e As EventArgs)
        If (sender Is Nothing) Then Exit Sub
        If (sender.GetType().Equals(GetType(System.Windows.Forms.ToolStripMenuItem)) = False) Then Exit Sub
        Dim mnuFilter As System.Windows.Forms.ToolStripMenuItem = DirectCast(sender, System.Windows.Forms.ToolStripMenuItem)
        If (mnuFilter Is Nothing) Then Exit Sub
        If (mnuFilter.Tag Is Nothing) Then Exit Sub
        If (mnuFilter.Tag.GetType().Equals(GetType(Solutions.QueryStaticReportMember)) = False) Then Exit Sub

        Dim memberToFilter As Solutions.QueryStaticReportMember = DirectCast(mnuFilter.Tag, Solutions.QueryStaticReportMember)

        Try
            ' The member's axis decides the scan. Column members live in the fixed header rows
            ' above the data columns, and row members live in the fixed header columns left of the
            ' data rows.
            Select Case memberToFilter.TableAxisIndex
                Case QueryContext.TableAxisIndexEnum.COLUMN
                    ' With no result or no column hierarchies there are no column members to
                    ' match, so the handler returns before BeginUpdate and nothing needs to be
                    ' undone.
                    If (QueryStaticResult Is Nothing) Then Return
                    If (QueryStaticResult.ColumnHeirarchies Is Nothing) Then Return
                    If (QueryStaticResult.ColumnHeirarchies.Count <= 0) Then Return

                    Dim gridQuery As C1FlexGrid = Me.GridQueryResults
                    If (gridQuery.Rows.Fixed = 0) Then Return
                    gridQuery.BeginUpdate()
                    ' Scans header rows across data columns only. For example, with Rows.Fixed =
                    ' 2, Cols.Fixed = 1 and Cols.Count = 5, it checks rows 0 to 1 and columns 1 to
                    ' 4.
                    For row As Integer = 0 To gridQuery.Rows.Fixed - 1
                        For col As Integer = gridQuery.Cols.Fixed To gridQuery.Cols.Count - 1
                            If (gridQuery.GetUserData(row, col) Is Nothing = False) Then
                                If (gridQuery.GetUserData(row, col).GetType().Equals(GetType(Solutions.QueryStaticReportMember))) Then
                                    Dim currentMember As Solutions.QueryStaticReportMember = DirectCast(gridQuery.GetUserData(row, col), Solutions.QueryStaticReportMember)
                                    ' Matching is by MemberUniqueName, not by object identity, so
                                    ' every header cell holding a member with that name counts,
                                    ' even when it is a different instance from the one in the
                                    ' Tag.
                                    If (currentMember.MemberUniqueName.Equals(memberToFilter.MemberUniqueName)) Then
                                        ' Marks every member stacked in this column's header rows
                                        ' as not visible, not only the matched one. If the match
                                        ' is at (1,3), the members at (0,3) and (1,3) are flagged
                                        ' and column 3 is hidden.
                                        For rowFill As Integer = 0 To gridQuery.Rows.Fixed - 1
                                            If (gridQuery.GetUserData(rowFill, col) IsNot Nothing AndAlso gridQuery.GetUserData(rowFill, col).GetType().Equals(GetType(Solutions.QueryStaticReportMember))) Then
                                                DirectCast(gridQuery.GetUserData(rowFill, col), Solutions.QueryStaticReportMember).Visible = False
                                            End If
                                        Next
                                        gridQuery.Cols(col).Visible = False
                                    End If
                                End If
                            End If
                        Next
                    Next
                    'Now remove all merge, cause it is bug in the control's merging
                    'I use Back buffer here, cause Flash screen
                    gridQuery.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
                    ' Merging is limited to fixed cells and then enabled on each header row and
                    ' column. This lets the remaining visible headers merge again over the new
                    ' layout.
                    gridQuery.AllowMerging = AllowMergingEnum.FixedOnly
                    If gridQuery.Cols.Fixed > 0 Then
                        For c As Integer = 0 To gridQuery.Cols.Fixed - 1
                            gridQuery.Cols(c).AllowMerging = True
                        Next
                    End If
                    If gridQuery.Rows.Fixed > 0 Then
                        For row As Integer = 0 To gridQuery.Rows.Fixed - 1
                            gridQuery.Rows(row).AllowMerging = True
                        Next
                    End If
                    If (gridQuery.Cols.Count > 0) Then
                        For col As Integer = 0 To gridQuery.Cols.Count - 1
                            ' Every column is resized, fixed ones included, because hiding columns
                            ' changes which header text sets each width.
                            gridQuery.AutoSizeCol(col)
                        Next
                    End If
                    ' EndUpdate closes the BeginUpdate above so the grid repaints once with all
                    ' changes applied.
                    gridQuery.EndUpdate()
                    gridQuery = Nothing
                ' The row branch mirrors the column branch with the axes swapped: it scans data
                ' rows against the fixed header columns.
                Case QueryContext.TableAxisIndexEnum.ROW
                    If (QueryStaticResult Is Nothing) Then Return
                    If (QueryStaticResult.RowHeirarchies Is Nothing) Then Return
                    If (QueryStaticResult.RowHeirarchies.Count <= 0) Then Return

                    Dim gridQuery As C1FlexGrid = Me.GridQueryResults
                    ' The row branch also stops when there are no fixed rows, although the cells
                    ' it scans sit in the fixed columns.
                    If (gridQuery.Rows.Fixed = 0) Then Return
                    gridQuery.BeginUpdate()
                    'Starting from fixed is important
                    For row As Integer = gridQuery.Rows.Fixed To gridQuery.Rows.Count - 1
                        For col As Integer = 0 To gridQuery.Cols.Fixed - 1
                            If (gridQuery.GetUserData(row, col) Is Nothing = False) Then
                                If (gridQuery.GetUserData(row, col).GetType().Equals(GetType(Solutions.QueryStaticReportMember))) Then
                                    Dim currentMember As Solutions.QueryStaticReportMember = DirectCast(gridQuery.GetUserData(row, col), Solutions.QueryStaticReportMember)
                                    ' For a match at row 5 with Cols.Fixed = 2, the members at
                                    ' (5,0) and (5,1) are flagged invisible and row 5 is hidden.
                                    If (currentMember.MemberUniqueName.Equals(memberToFilter.MemberUniqueName)) Then
                                        'Any cell in row can host the memember
                                        'Set all Members to invisible
                                        For colFill As Integer = 0 To gridQuery.Cols.Fixed - 1
                                            If (gridQuery.GetUserData(row, colFill) IsNot Nothing AndAlso gridQuery.GetUserData(row, colFill).GetType().Equals(GetType(Solutions.QueryStaticReportMember))) Then
                                                DirectCast(gridQuery.GetUserData(row, colFill), Solutions.QueryStaticReportMember).Visible = False
                                            End If
                                        Next
                                        gridQuery.Rows(row).Visible = False
                                    End If
                                End If
                            End If
                        Next
                    Next
                    'Now remove all merge, cause it is bug in the control's merging
                    'I use Back buffer here, cause Flash screen
                    gridQuery.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
                    gridQuery.AllowMerging = AllowMergingEnum.FixedOnly
                    If gridQuery.Cols.Fixed > 0 Then
                        For c As Integer = 0 To gridQuery.Cols.Fixed - 1
                            gridQuery.Cols(c).AllowMerging = True
                        Next
                    End If
                    If gridQuery.Rows.Fixed > 0 Then
                        For r As Integer = 0 To gridQuery.Rows.Fixed - 1
                            gridQuery.Rows(r).AllowMerging = True
                        Next
                    End If
                    If (gridQuery.Cols.Count > 0) Then
                        For col As Integer = 0 To gridQuery.Cols.Count - 1
                            gridQuery.AutoSizeCol(col)
                        Next
                    End If
                    gridQuery.EndUpdate()
                    gridQuery = Nothing
            End Select
        Catch ex As Exception
            ' Any failure during the passes still ends the update block, so the grid does not stay
            ' frozen without repainting.
            GridQueryResults.EndUpdate()
        End Try
    End Sub

    Protected Overridable Sub OnFilterMemberMoreOptions(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    ''' <summary>
    ''' Shows only the columns or rows whose header carries the clicked member. Unlike
    ''' OnFilterMember, it never changes a member's Visible flag and only toggles grid row and
    ''' column visibility. It has the same exact-type guards on the sender and the Tag.
    ''' </summary>
    Protected Overridable Sub OnIsolateMember(ByVal sender As Object, ByVal e As EventArgs)
        If (sender Is Nothing) Then Exit Sub
        If (sender.GetType().Equals(GetType(System.Windows.Forms.ToolStripMenuItem)) = False) Then Exit Sub
        Dim mnuFilter As System.Windows.Forms.ToolStripMenuItem = DirectCast(sender, System.Windows.Forms.ToolStripMenuItem)
        If (mnuFilter Is Nothing) Then Exit Sub
        If (mnuFilter.Tag Is Nothing) Then Exit Sub
        If (mnuFilter.Tag.GetType().Equals(GetType(Solutions.QueryStaticReportMember)) = False) Then Exit Sub

        Dim memberToSelect As Solutions.QueryStaticReportMember = DirectCast(mnuFilter.Tag, Solutions.QueryStaticReportMember)
        Try
            ' Both branches work in two passes: first hide every line with a member header, then
            ' show again the lines that match. The order matters, because reversing it would leave
            ' everything hidden.
            Select Case memberToSelect.TableAxisIndex
                Case QueryContext.TableAxisIndexEnum.COLUMN
                    If (QueryStaticResult Is Nothing) Then Return
                    If (QueryStaticResult.ColumnHeirarchies Is Nothing) Then Return
                    If (QueryStaticResult.ColumnHeirarchies.Count <= 0) Then Return

                    Dim gridQuery As C1FlexGrid = Me.GridQueryResults
                    If (gridQuery.Rows.Fixed = 0) Then Return
                    gridQuery.BeginUpdate()
                    ' First pass: any data column whose header rows hold any
                    ' QueryStaticReportMember is hidden. Columns with no member user data in their
                    ' headers are left as they were.
                    For row As Integer = 0 To gridQuery.Rows.Fixed - 1
                        For col As Integer = gridQuery.Cols.Fixed To gridQuery.Cols.Count - 1
                            If (gridQuery.GetUserData(row, col) Is Nothing = False) Then
                                If (gridQuery.GetUserData(row, col).GetType().Equals(GetType(Solutions.QueryStaticReportMember))) Then
                                    gridQuery.Cols(col).Visible = False
                                End If
                            End If
                        Next
                    Next
                    'Now set the Visible to True
                    For row As Integer = 0 To gridQuery.Rows.Fixed - 1
                        ' Second pass: columns whose header holds the selected member's unique
                        ' name are shown again, including columns an earlier filter had hidden.
                        ' With members in columns 1 to 4 and the match in column 2, only column 2
                        ' stays visible.
                        For col As Integer = gridQuery.Cols.Fixed To gridQuery.Cols.Count - 1
                            If (gridQuery.GetUserData(row, col) Is Nothing = False) Then
                                If (gridQuery.GetUserData(row, col).GetType().Equals(GetType(Solutions.QueryStaticReportMember))) Then
                                    Dim currentMember As Solutions.QueryStaticReportMember = DirectCast(gridQuery.GetUserData(row, col), Solutions.QueryStaticReportMember)
                                    If (currentMember.MemberUniqueName.Equals(memberToSelect.MemberUniqueName)) Then
                                        gridQuery.Cols(col).Visible = True
                                    End If
                                End If
                            End If
                        Next
                    Next
                    'Now remove all merge, cause it is bug in the control's merging
                    'I use Back buffer here, cause Flash screen
                    gridQuery.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
                    ' Applies the same merge and sort reset as the filter action, so headers of
                    ' the isolated columns merge again.
                    gridQuery.AllowMerging = AllowMergingEnum.FixedOnly
                    If gridQuery.Cols.Fixed > 0 Then
                        For c As Integer = 0 To gridQuery.Cols.Fixed - 1
                            gridQuery.Cols(c).AllowMerging = True
                        Next
                    End If
                    If gridQuery.Rows.Fixed > 0 Then
                        For row As Integer = 0 To gridQuery.Rows.Fixed - 1
                            gridQuery.Rows(row).AllowMerging = True
                        Next
                    End If
                    If (gridQuery.Cols.Count > 0) Then
                        For col As Integer = 0 To gridQuery.Cols.Count - 1
                            gridQuery.AutoSizeCol(col)
                        Next
                    End If
                    ' Matches the BeginUpdate of this branch, so the hide and show passes appear
                    ' as one repaint.
                    gridQuery.EndUpdate()
                    gridQuery = Nothing
                ' Row isolation runs the same two passes over data rows, testing the fixed header
                ' columns of each row.
                Case QueryContext.TableAxisIndexEnum.ROW
                    If (QueryStaticResult Is Nothing) Then Return
                    If (QueryStaticResult.RowHeirarchies Is Nothing) Then Return
                    If (QueryStaticResult.RowHeirarchies.Count <= 0) Then Return

                    Dim gridQuery As C1FlexGrid = Me.GridQueryResults
                    If (gridQuery.Rows.Fixed = 0) Then Return
                    gridQuery.BeginUpdate()
                    ' Hides every data row that has any member in its header columns before the
                    ' matching rows are shown again.
                    For row As Integer = gridQuery.Rows.Fixed To gridQuery.Rows.Count - 1
                        For col As Integer = 0 To gridQuery.Cols.Fixed - 1
                            If (gridQuery.GetUserData(row, col) Is Nothing = False) Then
                                If (gridQuery.GetUserData(row, col).GetType().Equals(GetType(Solutions.QueryStaticReportMember))) Then
                                    gridQuery.Rows(row).Visible = False
                                End If
                            End If
                        Next
                    Next
                    'Now set the visible to True
                    For row As Integer = gridQuery.Rows.Fixed To gridQuery.Rows.Count - 1
                        For col As Integer = 0 To gridQuery.Cols.Fixed - 1
                            If (gridQuery.GetUserData(row, col) Is Nothing = False) Then
                                If (gridQuery.GetUserData(row, col).GetType().Equals(GetType(Solutions.QueryStaticReportMember))) Then
                                    Dim currentMember As Solutions.QueryStaticReportMember = DirectCast(gridQuery.GetUserData(row, col), Solutions.QueryStaticReportMember)
                                    If (currentMember.MemberUniqueName.Equals(memberToSelect.MemberUniqueName)) Then
                                        gridQuery.Rows(row).Visible = True
                                    End If
                                End If
                            End If
                        Next
                    Next
                    'Now remove all merge, cause it is bug in the control's merging
                    'I use Back buffer here, cause Flash screen
                    gridQuery.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
                    ' The merge and sort reset and the auto-size that follow are identical in all
                    ' four branches. A change to one needs the same change in the others.
                    gridQuery.AllowMerging = AllowMergingEnum.FixedOnly
                    If gridQuery.Cols.Fixed > 0 Then
                        For c As Integer = 0 To gridQuery.Cols.Fixed - 1
                            gridQuery.Cols(c).AllowMerging = True
                        Next
                    End If
                    If gridQuery.Rows.Fixed > 0 Then
                        For r As Integer = 0 To gridQuery.Rows.Fixed - 1
                            gridQuery.Rows(r).AllowMerging = True
                        Next
                    End If
                    If (gridQuery.Cols.Count > 0) Then
                        For col As Integer = 0 To gridQuery.Cols.Count - 1
                            gridQuery.AutoSizeCol(col)
                        Next
                    End If
                    gridQuery.EndUpdate()
                    gridQuery = Nothing
            End Select
        Catch ex As Exception
            ' Ends the update block if either pass throws, so the grid resumes painting.
            GridQueryResults.EndUpdate()
        End Try
    End Sub

    Protected Overridable Sub ExecuteInternalQuery()

    End Sub

#End Region

End Class
End Namespace
