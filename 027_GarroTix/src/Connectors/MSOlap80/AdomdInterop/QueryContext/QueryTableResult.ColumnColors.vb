' Colours whole data columns of a C1FlexGrid pivot table according to rule strings read from
' ColumnColorsMembers: the string is split into rules on "||||", and each rule is split into
' sections on "||". For each rule, the header rows are searched for the rule's hierarchy (section
' 0). An action code in section 6 then chooses how header members are matched: exact unique name,
' caption prefix, caption suffix, caption substring or level name. Codes 6 and 7 hand the rule to
' the stripe helpers instead. In the Flattened layout the method reads QueryTableParserMember,
' Heirarchy and Dimension user data and builds per-member named styles itself; in the Columns and
' Classic layouts it reads AdomdClient.Member user data and passes each match to SetColumnColor.
' Grid redraw is switched off for the whole run and restored in the Finally block, and
' StripesHierarchyStart_Col is written here for the stripe helpers.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports System.Drawing
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext


    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult

#Region "************************************************** Extended Properites ********************************"

#Region "+++++++++++++++++++++++++++++++++++++++++++++++++++++Column Colors "

#Region "****************************************************************************************************"
        ''' <summary>
        ''' Column Color  
        ''' </summary>
        ''' <param name="MyGridControl"></param>
        ''' <remarks>
        ''' </remarks>
        Public Sub SetTableExtendedTableProperties_SetColumnColors(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)


            ' Move to add Stripes
            Try

                ' Both early exits (the Exit Sub after the length check and the one closing the
                ' Flattened case) sit inside this Try, so the Finally block still turns Redraw
                ' back on whichever way the method leaves.
                MyGridControl.Redraw = False

                ' init global so in DoWork the starting Col is = to the first datacell
                ' -- this will keep the search from starting at Col = 0 and checking for Cell data
                ' -- in the Rows.Fixed Heading which will always return nothing.  Saves a few millisecs per change.
                StripesHierarchyStart_Col = mvarFixedRowCount + 1

                ' Only the members string drives the rules below; each rule carries its own
                ' hierarchy in section 0.
                Dim extenderHierarchy As String = "" ' String 
                Dim extenderMembers As String = "" 'Members strings

                ' The hierarchy property is kept in currentHierarchy only until the first rule
                ' overwrites it with that rule's section 0.
                extenderHierarchy = ColumnColorsHierarchy
                extenderMembers = ColumnColorsMembers
                ' Clean up any nulls that sometimes are attached
                '-- but only do it when nulls are detected to reduce overhead in case nulls are never ever present
                Dim myMembers As String() = Split(extenderMembers, "||||")
                ' The index is shared by the clean-up loop only; the rule loops further down
                ' declare their own counters.
                Dim myIndex As Integer
                If myMembers.Length <= 0 Then
                    Exit Sub
                End If
                ' A rule string whose last section is empty ends in "||", which merges with the
                ' "||||" separator. For example, "A||||||B" splits into "A" and "||B", and this
                ' loop turns the second entry back into "B".
                For myIndex = 0 To myMembers.Length - 1
                    If myMembers(myIndex).StartsWith("||") Then
                        ' Substring(2, Length - 2) drops exactly the two leading pipe characters
                        ' and keeps the rest of the entry unchanged.
                        myMembers(myIndex) = myMembers(myIndex).Substring(2, myMembers(myIndex).Length - 2)
                    End If
                Next

                ' These three styles come from the class's style helpers under fixed names; the
                ' colouring below builds its own per-member styles from each cell's current style
                ' instead.
                Dim myFormatRowHeaderStyle As CellStyle = StyleFixedRow(MyGridControl, "TableRowHeaderStyle")
                Dim myFormatColumnHeaderStyle As CellStyle = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
                Dim myFormatStyleData As CellStyle = StyleData(MyGridControl, "DataStyle")

                ' Column Colors Parsed Variables
                Dim CurrentMemberUniqueName As String = ""
                Dim currentHierarchy As String = ""
                Dim currentHierarchyIndex As Integer = 0

                ' These objects are declared once for the whole method and are overwritten by each
                ' rule, so a value left by one rule can still be present when the next rule
                ' starts.
                Dim currentHierarchyObject As Server.Heirarchy = Nothing
                Dim currentMemberObject As Microsoft.AnalysisServices.AdomdClient.Member = Nothing
                Dim currentQTPMember As QueryTableParserMember = Nothing

                'Style 
                Dim tempNewFormatRowHeaderStyle As CellStyle = Nothing
                Dim tempNewFormatColumnHeaderStyle As CellStyle = Nothing

                ' filter/curr/cross variables
                Dim isRowMember As Boolean = False
                ' In the Flattened branch myCurrentCol counts rules, not grid columns, and
                ' myCurrentRow holds the header row where the member search starts.
                Dim myCurrentRow, myCurrentCol As Integer

                ' Stripes Parsed Variables
                currentHierarchyIndex = 0

                ' This value matters only if no rule reaches the point where section 0 replaces
                ' it.
                currentHierarchy = Replace(ColumnColorsHierarchy, "Huname:", "")
                ' Only the full grid (the cross mode) and the partial and simple grids (the two current
                ' modes) are handled. Any other DisplayMode returns without colouring anything.
                Select Case DisplayMode
                    ' In this layout each rule is matched against QueryTableParserMember cells,
                    ' and the action branches write the named cell styles directly.
                    Case DisplayModeEnum.Flattened

                        ' An exception in one rule ends only that rule in cross mode. An
                        ' example is a colour section that CInt cannot convert.
                        Try
                            'find each entry and redirect to correct stripes handler
                            For myCurrentCol = 0 To myMembers.Length - 1
                                ' This per-rule Try lets one bad rule show its message and the
                                ' loop go on to the next rule.
                                Try

                                    isRowMember = False

                                    'Split up the varibles.  Current Member x||y||Color||Action
                                    Dim Members As String() = Split(myMembers(myCurrentCol), "||")

                                    ' For now ignore if member table came back without six sections 
                                    If Members.Length < 6 Then
                                    Else

                                        ' Section 0 is compared as it stands, with no prefix
                                        ' stripped, against UniqueName values in the header cells,
                                        ' ignoring case.
                                        currentHierarchy = Members(0) ' Set the member hierarchy

                                        ' These two rows bound the later upward scan (from
                                        ' myCurrentRow down to hierarchyRowIndex), and both are
                                        ' reset to 0 for every rule.
                                        myCurrentRow = 0
                                        Dim hierarchyRowIndex As Integer = 0

                                        'used when a hierarchy and a dimension exist on the same table.  A dim and hier
                                        ' used in columns cannot exist twice, so switch 
                                        Dim memberFound As Boolean = False
                                        ' HierarchyPass is never reset inside the search, so a
                                        ' match found in one column still counts while later
                                        ' columns are scanned.
                                        Dim HierarchyPass As Boolean = False

                                        ' this is used to find the cell which holds the top of the grid of this hierarchy
                                        ' loop starting at the end of the grid area and moving up row by row
                                        ' if a cell has a qtp and the qtp name matches the current hierarchy
                                        ' then save the row number so the top row of this
                                        ' hierarchy can be found
                                        Dim searchColumn As Integer
                                        Dim searchRow As Integer

                                        ' Only the data columns are searched: the range starts
                                        ' after the fixed columns and covers ColumnCount columns.
                                        For searchColumn = mvarFixedColumnCount To mvarFixedColumnCount + ColumnCount - 1
                                            ' The scan climbs from the lowest header row to row 0,
                                            ' so the member row nearest the data is seen before
                                            ' the heading rows above it.
                                            For searchRow = MyGridControl.Rows.Fixed - 1 To 0 Step -1
                                                ' Only the first member cell met is recorded. Once
                                                ' memberFound is True, later member cells fall
                                                ' through to the type checks below, which they fail,
                                                ' so nothing changes. For example, with three fixed
                                                ' rows, a member in row 2 and a matching hierarchy
                                                ' in row 1, the scan gives myCurrentRow = 2 and
                                                ' hierarchyRowIndex = 1.
                                                If Not memberFound AndAlso TypeOf MyGridControl.GetUserData(searchRow, searchColumn) Is QueryTableParserMember Then
                                                    memberFound = True
                                                    myCurrentRow = searchRow
                                                ElseIf TypeOf MyGridControl.GetUserData(searchRow, searchColumn) Is Server.Heirarchy Then
                                                    ' TypeOf is False for a cell with no user data, so
                                                    ' empty header cells never reach this branch or the
                                                    ' dimension branch.
                                                    currentHierarchyObject = MyGridControl.GetUserData(searchRow, searchColumn)
                                                    ' A matching heading sets hierarchyRowIndex; if
                                                    ' several matching headings share a column, the
                                                    ' topmost one scanned wins.
                                                    If Not currentHierarchyObject Is Nothing AndAlso Not currentHierarchy Is Nothing AndAlso currentHierarchy.ToUpper = currentHierarchyObject.UniqueName.ToUpper Then
                                                        HierarchyPass = True
                                                        hierarchyRowIndex = searchRow
                                                    Else
                                                        ' A heading of another hierarchy clears memberFound,
                                                        ' so a member recorded below a foreign heading is
                                                        ' dropped, and the next member cell higher up can be
                                                        ' recorded in its place.
                                                        memberFound = False
                                                    End If
                                                ElseIf TypeOf MyGridControl.GetUserData(searchRow, searchColumn) Is Server.Dimension Then
                                                    Dim currentDimensionObject As Server.Dimension = Nothing
                                                    currentDimensionObject = MyGridControl.GetUserData(searchRow, searchColumn)
                                                    ' The full grid heads a hierarchy that bears its dimension's name with the dimension.
                                                    Dim sameNamedHierarchy As Server.Heirarchy = If(currentDimensionObject Is Nothing, Nothing, currentDimensionObject.Heirarchies(currentDimensionObject.Name))
                                                    ' The rule passes if section 0 equals either the
                                                    ' dimension's unique name or the unique name of its
                                                    ' same-named hierarchy, ignoring case. Any other
                                                    ' dimension heading clears memberFound, just as a
                                                    ' non-matching hierarchy does.
                                                    If Not currentDimensionObject Is Nothing AndAlso Not currentHierarchy Is Nothing AndAlso (currentHierarchy.ToUpper = currentDimensionObject.UniqueName.ToUpper OrElse (Not sameNamedHierarchy Is Nothing AndAlso currentHierarchy.ToUpper = sameNamedHierarchy.UniqueName.ToUpper)) Then
                                                        HierarchyPass = True
                                                        hierarchyRowIndex = searchRow
                                                    Else
                                                        memberFound = False
                                                    End If
                                                End If
                                            Next
                                            ' The column loop stops at the first column where both
                                            ' a member and a matching heading have been seen;
                                            ' otherwise it goes on to the next column.
                                            If memberFound AndAlso HierarchyPass Then
                                                Exit For
                                            End If
                                        Next

                                        ' neither a member nor the hierarchy was found
                                        ' skip this rule without doing any adjustments
                                        If Not memberFound AndAlso Not HierarchyPass Then
                                            ' The rule goes on if either flag is set. With only a
                                            ' member found, hierarchyRowIndex stays 0 and the scan
                                            ' runs from myCurrentRow up to row 0. With only a
                                            ' heading found, myCurrentRow is 0, so the scan covers
                                            ' just row 0 when the heading is in row 0 and no rows
                                            ' at all when it is higher.
                                            Continue For
                                        End If

                                        'Define first member name and colors.
                                        CurrentMemberUniqueName = Replace(Members(1), "Muname:", "")
                                        ' Section 1, minus "Muname:", was just stored as the
                                        ' member to match. FromArgb(Int32) reads the whole number
                                        ' as ARGB with alpha in the top byte, so 255 gives a fully
                                        ' transparent blue and -16777216 gives opaque black. Text
                                        ' that CInt cannot convert throws into the per-rule Catch.
                                        Dim firstBackgroundColor As Color = System.Drawing.Color.FromArgb(CInt(Replace(Members(3), "BC:", "")))
                                        Dim firstFontColor As Color = System.Drawing.Color.FromArgb(CInt(Replace(Members(4), "FC:", "")))

                                        'INTERFACE CHANGES
                                        '-------------------------------------------
                                        'Column Colors (members)
                                        'Format = Value||Muname:[]||Runame:[]||BC:255,255,255||FC:255,255,255||1
                                        'The action is define in the Value field.

                                        If Members.Length < 7 Or (Members.Length > 6 AndAlso Members(6).StartsWith("1")) Then
                                            ' Action 1 is taken when there are only six sections
                                            ' or when section 6 begins with "1", so "12" also
                                            ' counts as 1. The right side of Or is guarded by
                                            ' AndAlso, so evaluating it cannot index past the
                                            ' array. Any exception in this action is swallowed,
                                            ' and columns already styled keep their colours.
                                            Try
                                                Dim ColumnIndex As Integer
                                                Dim RowIndex As Integer

                                                ' Every column after the fixed ones is tested on its
                                                ' own, so more than one column can take the same
                                                ' rule.
                                                For ColumnIndex = mvarFixedColumnCount To MyGridControl.Cols.Count - 1

                                                    ' Search through all rows, to find a reference to a member associated with the current hierarchy
                                                    ' when it is found save its position and exit the loop 
                                                    For RowIndex = myCurrentRow To hierarchyRowIndex Step -1
                                                        ' Only QueryTableParserMember cells can match;
                                                        ' heading cells and empty cells within the row range
                                                        ' are passed over.
                                                        If TypeOf MyGridControl.GetUserData(RowIndex, ColumnIndex) Is QueryTableParserMember Then
                                                            currentQTPMember = MyGridControl.GetUserData(RowIndex, ColumnIndex)

                                                            ' Action 1 needs the whole unique name to match,
                                                            ' ignoring case.
                                                            If Not currentQTPMember Is Nothing AndAlso currentQTPMember.UniqueName.ToUpper = CurrentMemberUniqueName.ToUpper() Then 'if name eq just set the color
                                                                Dim tempClearNewFormatRowHeaderStyle As String = "" ' String

                                                                'Change the member cell style and save.
                                                                For CellColumnCounter As Integer = MyGridControl.Rows.Fixed To mvarFixedRowCount + mvarRowCount - 1
                                                                    ' The range runs from the first non-fixed row to
                                                                    ' mvarFixedRowCount + mvarRowCount - 1, so only the
                                                                    ' data cells of the matched column are restyled, not
                                                                    ' its header. If GetCellStyle returns Nothing,
                                                                    ' reading Format throws, and this action's Catch
                                                                    ' ends the rule.
                                                                    tempNewFormatColumnHeaderStyle = MyGridControl.GetCellStyle(CellColumnCounter, ColumnIndex)

                                                                    ' A missing Format is set to "" so that the style
                                                                    ' key below can always be built from it.
                                                                    If tempNewFormatColumnHeaderStyle.Format Is Nothing Then tempNewFormatColumnHeaderStyle.Format = ""

                                                                    ' Styles are keyed by member and number format. For
                                                                    ' member "[Product].[Bikes]" and Format "N2" the key
                                                                    ' is "NCMS_xdata[Product].[Bikes]_R_N2_C_", so cells
                                                                    ' with different formats keep them in separate
                                                                    ' styles, and cells with the same format share one
                                                                    ' style. A Nothing from the lookup is treated as
                                                                    ' "not yet created".
                                                                    If Not MyGridControl.Styles("NCMS_xdata" & currentQTPMember.UniqueName & "_R_" & tempNewFormatColumnHeaderStyle.Format & "_C_") Is Nothing Then
                                                                        tempNewFormatRowHeaderStyle = MyGridControl.Styles("NCMS_xdata" & currentQTPMember.UniqueName & "_R_" & tempNewFormatColumnHeaderStyle.Format & "_C_")
                                                                        ' An existing style is passed through CellStyleClone
                                                                        ' together with the cell's current style, and its
                                                                        ' result replaces the looked-up style for this cell.
                                                                        tempNewFormatRowHeaderStyle = CellStyleClone(tempNewFormatRowHeaderStyle, tempNewFormatColumnHeaderStyle)
                                                                    Else
                                                                        ' A new named style is added based on the cell's
                                                                        ' current style, so it starts with that cell's
                                                                        ' settings before the colours are applied.
                                                                        tempNewFormatRowHeaderStyle = MyGridControl.Styles.Add("NCMS_xdata" & currentQTPMember.UniqueName & "_R_" & tempNewFormatColumnHeaderStyle.Format & "_C_", tempNewFormatColumnHeaderStyle)
                                                                    End If

                                                                    ' The colour from the FC: section becomes BackColor
                                                                    ' and the colour from the BC: section becomes
                                                                    ' ForeColor; the other branches and helper calls
                                                                    ' pass the two colours in this same order.
                                                                    tempNewFormatRowHeaderStyle.BackColor = firstFontColor
                                                                    tempNewFormatRowHeaderStyle.ForeColor = firstBackgroundColor

                                                                    ' Because the style is shared by name, later changes
                                                                    ' to it affect every cell already given that style.
                                                                    MyGridControl.SetCellStyle(CellColumnCounter, ColumnIndex, tempNewFormatRowHeaderStyle)

                                                                Next
                                                                ' Leaving the row scan after the first match moves
                                                                ' on to the next column, so each column is styled at
                                                                ' most once per rule.
                                                                Exit For
                                                            End If
                                                        End If
                                                    Next

                                                Next
                                            Catch ex As Exception
                                            End Try
                                            '----------------------------------------------------------------
                                        ElseIf Members.Length > 6 AndAlso Members(6).StartsWith("2") Then
                                            ' Action 2 reads section 7. A rule with only seven
                                            ' sections throws here, and this branch's own Catch
                                            ' ends the rule without any message.
                                            Try
                                                Dim ColumnIndex As Integer
                                                Dim RowIndex As Integer

                                                For ColumnIndex = mvarFixedColumnCount To MyGridControl.Cols.Count - 1

                                                    ' Search through all rows, to find a reference to a member associated with the current hierarchy
                                                    ' when it is found save its position and exit the loop 
                                                    For RowIndex = myCurrentRow To hierarchyRowIndex Step -1

                                                        If TypeOf MyGridControl.GetUserData(RowIndex, ColumnIndex) Is QueryTableParserMember Then
                                                            currentQTPMember = MyGridControl.GetUserData(RowIndex, ColumnIndex)

                                                            ' The match tests whether the caption begins with
                                                            ' section 7, ignoring case. An empty section 7
                                                            ' matches every caption, because StartsWith("") is
                                                            ' always True.
                                                            If Not currentQTPMember Is Nothing AndAlso currentQTPMember.Caption.ToUpper.StartsWith(Members(7).ToUpper) Then
                                                                'define tempformat string
                                                                Dim tempClearNewFormatRowHeaderStyle As String = "" ' String

                                                                'Change the member cell style and save.
                                                                For CellColumnCounter As Integer = MyGridControl.Rows.Fixed To mvarFixedRowCount + mvarRowCount - 1
                                                                    ' The styling steps below are the same as in action
                                                                    ' 1: the same format default, style key, lookup or
                                                                    ' add, colour order and assignment to each data row.
                                                                    tempNewFormatColumnHeaderStyle = MyGridControl.GetCellStyle(CellColumnCounter, ColumnIndex)

                                                                    If tempNewFormatColumnHeaderStyle.Format Is Nothing Then tempNewFormatColumnHeaderStyle.Format = ""

                                                                    If Not MyGridControl.Styles("NCMS_xdata" & currentQTPMember.UniqueName & "_R_" & tempNewFormatColumnHeaderStyle.Format & "_C_") Is Nothing Then
                                                                        tempNewFormatRowHeaderStyle = MyGridControl.Styles("NCMS_xdata" & currentQTPMember.UniqueName & "_R_" & tempNewFormatColumnHeaderStyle.Format & "_C_")
                                                                        tempNewFormatRowHeaderStyle = CellStyleClone(tempNewFormatRowHeaderStyle, tempNewFormatColumnHeaderStyle)
                                                                    Else
                                                                        tempNewFormatRowHeaderStyle = MyGridControl.Styles.Add("NCMS_xdata" & currentQTPMember.UniqueName & "_R_" & tempNewFormatColumnHeaderStyle.Format & "_C_", tempNewFormatColumnHeaderStyle)
                                                                    End If

                                                                    tempNewFormatRowHeaderStyle.BackColor = firstFontColor
                                                                    tempNewFormatRowHeaderStyle.ForeColor = firstBackgroundColor

                                                                    MyGridControl.SetCellStyle(CellColumnCounter, ColumnIndex, tempNewFormatRowHeaderStyle)

                                                                Next
                                                                ' As in action 1, only the first matching member per
                                                                ' column is used, and the next column is then
                                                                ' scanned.
                                                                Exit For
                                                            End If
                                                        End If
                                                    Next
                                                Next
                                            Catch ex As Exception
                                            End Try

                                        ElseIf Members.Length > 6 AndAlso Members(6).StartsWith("3") Then
                                            ' Action 3 also depends on section 7, and a failure
                                            ' ends the rule silently through this branch's Catch.
                                            Try
                                                Dim ColumnIndex As Integer
                                                Dim RowIndex As Integer

                                                For ColumnIndex = mvarFixedColumnCount To MyGridControl.Cols.Count - 1
                                                    ' Search through all rows, to find a reference to a member associated with the current hierarchy
                                                    ' when it is found save its position and exit the loop 
                                                    For RowIndex = myCurrentRow To hierarchyRowIndex Step -1

                                                        ' An empty section 7 matches every caption here too,
                                                        ' because EndsWith("") is True.
                                                        If TypeOf MyGridControl.GetUserData(RowIndex, ColumnIndex) Is QueryTableParserMember Then
                                                            currentQTPMember = MyGridControl.GetUserData(RowIndex, ColumnIndex)

                                                            ' if the caption ends with the given text
                                                            If Not currentQTPMember Is Nothing AndAlso currentQTPMember.Caption.ToUpper.EndsWith(Members(7).ToUpper) Then

                                                                'define tempformat string
                                                                Dim tempClearNewFormatRowHeaderStyle As String = "" ' String

                                                                'Change the member cell style and save.
                                                                For CellColumnCounter As Integer = MyGridControl.Rows.Fixed To mvarFixedRowCount + mvarRowCount - 1
                                                                    ' This reuses the action 1 style-key scheme, so a
                                                                    ' column matched by several rules keeps receiving
                                                                    ' the same named style, recoloured each time.
                                                                    tempNewFormatColumnHeaderStyle = MyGridControl.GetCellStyle(CellColumnCounter, ColumnIndex)

                                                                    If tempNewFormatColumnHeaderStyle.Format Is Nothing Then tempNewFormatColumnHeaderStyle.Format = ""

                                                                    If Not MyGridControl.Styles("NCMS_xdata" & currentQTPMember.UniqueName & "_R_" & tempNewFormatColumnHeaderStyle.Format & "_C_") Is Nothing Then
                                                                        tempNewFormatRowHeaderStyle = MyGridControl.Styles("NCMS_xdata" & currentQTPMember.UniqueName & "_R_" & tempNewFormatColumnHeaderStyle.Format & "_C_")
                                                                        tempNewFormatRowHeaderStyle = CellStyleClone(tempNewFormatRowHeaderStyle, tempNewFormatColumnHeaderStyle)
                                                                    Else
                                                                        tempNewFormatRowHeaderStyle = MyGridControl.Styles.Add("NCMS_xdata" & currentQTPMember.UniqueName & "_R_" & tempNewFormatColumnHeaderStyle.Format & "_C_", tempNewFormatColumnHeaderStyle)
                                                                    End If

                                                                    tempNewFormatRowHeaderStyle.BackColor = firstFontColor
                                                                    tempNewFormatRowHeaderStyle.ForeColor = firstBackgroundColor

                                                                    MyGridControl.SetCellStyle(CellColumnCounter, ColumnIndex, tempNewFormatRowHeaderStyle)

                                                                Next
                                                                Exit For
                                                            End If
                                                        End If
                                                    Next
                                                Next

                                            Catch ex As Exception
                                            End Try

                                        ElseIf Members.Length > 6 AndAlso Members(6).StartsWith("4") Then
                                            ' Action 4 matches a caption that contains section 7
                                            ' anywhere, ignoring case; an empty section 7 matches
                                            ' all captions.
                                            Try
                                                Dim ColumnIndex As Integer
                                                Dim RowIndex As Integer

                                                For ColumnIndex = mvarFixedColumnCount To MyGridControl.Cols.Count - 1
                                                    ' As in the other actions, the scan runs from the
                                                    ' recorded member row up to the hierarchy heading
                                                    ' row.
                                                    For RowIndex = myCurrentRow To hierarchyRowIndex Step -1
                                                        If TypeOf MyGridControl.GetUserData(RowIndex, ColumnIndex) Is QueryTableParserMember Then
                                                            currentQTPMember = MyGridControl.GetUserData(RowIndex, ColumnIndex)
                                                            If Not currentQTPMember Is Nothing AndAlso currentQTPMember.Caption.ToUpper.Contains(Members(7).ToUpper) Then
                                                                Dim tempClearNewFormatRowHeaderStyle As String = "" ' String
                                                                ' The data-row range and the styling steps below are
                                                                ' the same as in action 1.
                                                                For CellColumnCounter As Integer = MyGridControl.Rows.Fixed To mvarFixedRowCount + mvarRowCount - 1
                                                                    tempNewFormatColumnHeaderStyle = MyGridControl.GetCellStyle(CellColumnCounter, ColumnIndex)

                                                                    If tempNewFormatColumnHeaderStyle.Format Is Nothing Then tempNewFormatColumnHeaderStyle.Format = ""

                                                                    If Not MyGridControl.Styles("NCMS_xdata" & currentQTPMember.UniqueName & "_R_" & tempNewFormatColumnHeaderStyle.Format & "_C_") Is Nothing Then
                                                                        tempNewFormatRowHeaderStyle = MyGridControl.Styles("NCMS_xdata" & currentQTPMember.UniqueName & "_R_" & tempNewFormatColumnHeaderStyle.Format & "_C_")
                                                                        tempNewFormatRowHeaderStyle = CellStyleClone(tempNewFormatRowHeaderStyle, tempNewFormatColumnHeaderStyle)
                                                                    Else
                                                                        tempNewFormatRowHeaderStyle = MyGridControl.Styles.Add("NCMS_xdata" & currentQTPMember.UniqueName & "_R_" & tempNewFormatColumnHeaderStyle.Format & "_C_", tempNewFormatColumnHeaderStyle)
                                                                    End If


                                                                    tempNewFormatRowHeaderStyle.BackColor = firstFontColor
                                                                    tempNewFormatRowHeaderStyle.ForeColor = firstBackgroundColor

                                                                    MyGridControl.SetCellStyle(CellColumnCounter, ColumnIndex, tempNewFormatRowHeaderStyle)

                                                                Next
                                                                Exit For
                                                            End If
                                                        End If
                                                    Next
                                                Next

                                            Catch ex As Exception
                                            End Try
                                        ElseIf Members.Length > 6 AndAlso Members(6).StartsWith("5") Then
                                            ' Action 5 compares the level name of the member's
                                            ' AdomdClient.Member with section 7, ignoring case.
                                            Try
                                                Dim ColumnIndex As Integer
                                                Dim RowIndex As Integer

                                                For ColumnIndex = mvarFixedColumnCount To MyGridControl.Cols.Count - 1
                                                    ' Search through all rows, to find a reference to a member associated with the current hierarchy
                                                    ' when it is found save its position and exit the loop 
                                                    For RowIndex = myCurrentRow To hierarchyRowIndex Step -1
                                                        If TypeOf MyGridControl.GetUserData(RowIndex, ColumnIndex) Is QueryTableParserMember Then
                                                            currentQTPMember = MyGridControl.GetUserData(RowIndex, ColumnIndex)

                                                            If currentQTPMember Is Nothing Then
                                                                ' This Continue For continues the row loop, not the
                                                                ' rule loop, so the scan moves to the next row up.
                                                                Continue For
                                                            End If

                                                            ' A cell whose Member is Nothing is treated as a
                                                            ' non-match, so section 7 is not read for it.
                                                            If Not currentQTPMember.Member Is Nothing AndAlso currentQTPMember.Member.LevelName.ToUpper = Members(7).ToUpper Then
                                                                Dim tempClearNewFormatRowHeaderStyle As String = "" ' String
                                                                'Change the member cell style and save.
                                                                For CellColumnCounter As Integer = MyGridControl.Rows.Fixed To mvarFixedRowCount + mvarRowCount - 1
                                                                    tempNewFormatColumnHeaderStyle = MyGridControl.GetCellStyle(CellColumnCounter, ColumnIndex)

                                                                    If tempNewFormatColumnHeaderStyle.Format Is Nothing Then tempNewFormatColumnHeaderStyle.Format = ""

                                                                    If Not MyGridControl.Styles("NCMS_xdata" & currentQTPMember.UniqueName & "_R_" & tempNewFormatColumnHeaderStyle.Format & "_C_") Is Nothing Then
                                                                        tempNewFormatRowHeaderStyle = MyGridControl.Styles("NCMS_xdata" & currentQTPMember.UniqueName & "_R_" & tempNewFormatColumnHeaderStyle.Format & "_C_")
                                                                        tempNewFormatRowHeaderStyle = CellStyleClone(tempNewFormatRowHeaderStyle, tempNewFormatColumnHeaderStyle)
                                                                    Else
                                                                        tempNewFormatRowHeaderStyle = MyGridControl.Styles.Add("NCMS_xdata" & currentQTPMember.UniqueName & "_R_" & tempNewFormatColumnHeaderStyle.Format & "_C_", tempNewFormatColumnHeaderStyle)
                                                                    End If

                                                                    tempNewFormatRowHeaderStyle.BackColor = firstFontColor
                                                                    tempNewFormatRowHeaderStyle.ForeColor = firstBackgroundColor

                                                                    MyGridControl.SetCellStyle(CellColumnCounter, ColumnIndex, tempNewFormatRowHeaderStyle)

                                                                Next
                                                                Exit For
                                                            End If
                                                            ' This second Exit For ends the row scan after the
                                                            ' first member cell in the column, whether or not it
                                                            ' matched. So action 5 tests only the lowest member
                                                            ' cell per column, while actions 1–4 keep climbing.
                                                            Exit For
                                                        End If
                                                    Next
                                                Next

                                            Catch ex As Exception
                                            End Try
                                        ElseIf Members.Length > 6 AndAlso Members(6).StartsWith("6") Then
                                            ' Action 6 hands both colours to the column stripe
                                            ' helper with an empty member name; the member found
                                            ' by the header search is not passed on.
                                            StripesDoWork_Columns(MyGridControl, firstFontColor, firstBackgroundColor, "")
                                        ElseIf Members.Length > 6 AndAlso Members(6).StartsWith("7") Then
                                            ' The hierarchy row helper is called with this rule's
                                            ' hierarchy before the member-based stripe helper, and
                                            ' the two calls keep this order.
                                            StripesHierarchyRowIndex(MyGridControl, currentHierarchy)
                                            StripesDoWorkH_Col(MyGridControl, firstFontColor, firstBackgroundColor, CurrentMemberUniqueName)
                                        End If
                                    End If
                                Catch ex As Exception
                                    ' The message is shown once for each failing rule, and the
                                    ' loop then goes on to the next rule.
                                    MessageBox.Show("SetExtendedTableProperties_ColumnColor - CPTS", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                End Try
                            Next
                        Catch ex As Exception
                        End Try
                        ' Leaving here skips the Columns/Classic case; the Finally block still
                        ' restores Redraw.
                        Exit Sub
                    ' In these layouts the header cells hold AdomdClient.Member objects, and
                    ' styling is left to SetColumnColor.
                    Case DisplayModeEnum.Columns, DisplayModeEnum.Classic

                        Dim myCurrentMember As Server.Member = Nothing
                        ' This holds each header member while it is mapped to a cube member so
                        ' that its hierarchy can be compared.
                        Dim myCurrentSelectedMembers As Microsoft.AnalysisServices.AdomdClient.Member = Nothing

                        ' In these modes no action branch has its own Try. Any failure, including
                        ' a missing section 7, ends only that rule.
                        Try
                            ' Each rule runs on its own; a failure in one does not stop later
                            ' rules, because of the Try just below.
                            For memberIndex As Integer = 0 To myMembers.Length - 1
                                Try

                                    ' In this branch isRowMember marks whether the header search
                                    ' found the rule's hierarchy.
                                    isRowMember = False
                                    Dim Members As String() = Split(myMembers(memberIndex), "||")

                                    ' For now ignore if member table came back without six sections 
                                    If Members.Length < 6 Then
                                    Else

                                        ' Col Color will always be one on the column not in the row
                                        ' so once the height of the grid area is known, search through
                                        ' each row to find a hierarchy that matches
                                        currentHierarchy = Members(0) ' Set the member hierarchy

                                        If currentHierarchy Is Nothing Then
                                            Continue For
                                        End If

                                        ' loop starting at the end of the header area and moving up row by row
                                        ' if a cell holds a member of the current hierarchy
                                        ' then save the row number so the members of this
                                        ' hierarchy can be found
                                        Dim searchColumn As Integer
                                        Dim searchRow As Integer

                                        ' The search uses the FixedColumnCount member rather than
                                        ' the mvarFixedColumnCount field used in the Flattened
                                        ' branch, and it runs to the last grid column.
                                        For searchColumn = FixedColumnCount To MyGridControl.Cols.Count - 1
                                            For searchRow = MyGridControl.Rows.Fixed - 1 To 0 Step -1
                                                ' The member cell found first is the lowest one in
                                                ' the leftmost column that holds the hierarchy,
                                                ' because rows are scanned upward.
                                                If TypeOf MyGridControl.GetUserData(searchRow, searchColumn) Is Microsoft.AnalysisServices.AdomdClient.Member Then
                                                    myCurrentSelectedMembers = MyGridControl.GetUserData(searchRow, searchColumn)
                                                    If Not myCurrentSelectedMembers Is Nothing Then
                                                        Dim headerMember As Server.Member = Nothing
                                                        ' The header member is mapped to a cube member
                                                        ' through mvarSelectedCube using its unique name; a
                                                        ' Nothing result counts as no match.
                                                        headerMember = mvarSelectedCube.MemberFromUniqueName(myCurrentSelectedMembers.UniqueName)
                                                        ' The hierarchy is matched on the cube member's
                                                        ' HierarchyUniqueName against section 0, ignoring
                                                        ' case.
                                                        If Not headerMember Is Nothing AndAlso currentHierarchy.ToUpper = headerMember.HierarchyUniqueName.ToUpper Then
                                                            isRowMember = True
                                                            ' This single header row is the only row the action
                                                            ' branches below examine.
                                                            currentHierarchyIndex = searchRow
                                                            ' This Exit For leaves the row loop only; the check
                                                            ' after the loop then leaves the column loop.
                                                            Exit For
                                                        End If
                                                    End If
                                                End If
                                            Next
                                            If isRowMember Then
                                                Exit For
                                            End If
                                        Next

                                        ' A rule whose hierarchy appears in no header cell is
                                        ' skipped here, and the next rule in the list runs.
                                        If Not isRowMember Then
                                            Continue For
                                        End If

                                        'Define first member name and colors.
                                        CurrentMemberUniqueName = Replace(Members(1), "Muname:", "")

                                        ' Both colours follow the same ARGB integer rule as in the
                                        ' Flattened branch, and a CInt failure shows the per-rule
                                        ' message.
                                        Dim firstBackgroundColor As Color = System.Drawing.Color.FromArgb(CInt(Replace(Members(3), "BC:", "")))
                                        Dim firstFontColor As Color = System.Drawing.Color.FromArgb(CInt(Replace(Members(4), "FC:", "")))

                                        'INTERFACE CHANGES
                                        '-------------------------------------------
                                        'Column Colors (members)
                                        'Format = Value||Muname:[]||Runame:[]||BC:255,255,255||FC:255,255,255||1
                                        'The action is define in the Value field.

                                        If Members.Length < 7 Or (Members.Length > 6 AndAlso Members(6).StartsWith("1")) Then
                                            ' Action 1 is chosen here on the same conditions as in
                                            ' the Flattened branch, including the default for
                                            ' six-section rules.
                                            Dim ColumnIndex As Integer

                                            ' Only row currentHierarchyIndex is tested in each
                                            ' column. For example, if the hierarchy's members were
                                            ' found in header row 1, a member of it in row 0 is
                                            ' not compared.
                                            For ColumnIndex = FixedColumnCount To MyGridControl.Cols.Count - 1
                                                If TypeOf MyGridControl.GetUserData(currentHierarchyIndex, ColumnIndex) Is Microsoft.AnalysisServices.AdomdClient.Member Then
                                                    currentMemberObject = MyGridControl.GetUserData(currentHierarchyIndex, ColumnIndex)

                                                    ' The exact unique-name match ignores case, and
                                                    ' every matching column is passed to SetColumnColor,
                                                    ' not only the first.
                                                    If Not currentMemberObject Is Nothing AndAlso currentMemberObject.UniqueName.ToUpper = CurrentMemberUniqueName.ToUpper() Then 'if name eq just set the color
                                                        'Change the member cell style and save.
                                                        SetColumnColor(MyGridControl, currentMemberObject.UniqueName, ColumnIndex, firstFontColor, firstBackgroundColor)
                                                    End If
                                                End If
                                            Next
                                            '----------------------------------------------------------------
                                        ElseIf Members.Length > 6 AndAlso Members(6).StartsWith("2") Then
                                            Dim ColumnIndex As Integer

                                            ' Action 2 reads section 7 for each member cell, so a
                                            ' seven-section rule fails at the first member cell
                                            ' found in the header row.
                                            For ColumnIndex = FixedColumnCount To MyGridControl.Cols.Count - 1
                                                If TypeOf MyGridControl.GetUserData(currentHierarchyIndex, ColumnIndex) Is Microsoft.AnalysisServices.AdomdClient.Member Then
                                                    currentMemberObject = MyGridControl.GetUserData(currentHierarchyIndex, ColumnIndex)

                                                    'If left string
                                                    If Not currentMemberObject Is Nothing AndAlso currentMemberObject.Caption.ToUpper.StartsWith(Members(7).ToUpper) Then
                                                        ' The caption-prefix match hands the column to
                                                        ' SetColumnColor with the colours in the same
                                                        ' FC-then-BC order.
                                                        SetColumnColor(MyGridControl, currentMemberObject.UniqueName, ColumnIndex, firstFontColor, firstBackgroundColor)
                                                    End If
                                                End If
                                            Next
                                            '----------------------------------------------------------------
                                        ElseIf Members.Length > 6 AndAlso Members(6).StartsWith("3") Then
                                            Dim ColumnIndex As Integer

                                            ' Action 3 tests captions in the same single header
                                            ' row for the suffix given in section 7.
                                            For ColumnIndex = FixedColumnCount To MyGridControl.Cols.Count - 1
                                                If TypeOf MyGridControl.GetUserData(currentHierarchyIndex, ColumnIndex) Is Microsoft.AnalysisServices.AdomdClient.Member Then
                                                    currentMemberObject = MyGridControl.GetUserData(currentHierarchyIndex, ColumnIndex)

                                                    'If right string
                                                    If Not currentMemberObject Is Nothing AndAlso currentMemberObject.Caption.ToUpper.EndsWith(Members(7).ToUpper) Then
                                                        SetColumnColor(MyGridControl, currentMemberObject.UniqueName, ColumnIndex, firstFontColor, firstBackgroundColor)
                                                    End If
                                                End If
                                            Next
                                            '----------------------------------------------------------------
                                        ElseIf Members.Length > 6 AndAlso Members(6).StartsWith("4") Then
                                            Dim ColumnIndex As Integer

                                            ' Action 4 tests captions in that row for section 7
                                            ' anywhere in the text.
                                            For ColumnIndex = FixedColumnCount To MyGridControl.Cols.Count - 1
                                                If TypeOf MyGridControl.GetUserData(currentHierarchyIndex, ColumnIndex) Is Microsoft.AnalysisServices.AdomdClient.Member Then
                                                    currentMemberObject = MyGridControl.GetUserData(currentHierarchyIndex, ColumnIndex)

                                                    'If included string
                                                    If Not currentMemberObject Is Nothing AndAlso currentMemberObject.Caption.ToUpper.Contains(Members(7).ToUpper) Then
                                                        SetColumnColor(MyGridControl, currentMemberObject.UniqueName, ColumnIndex, firstFontColor, firstBackgroundColor)
                                                    End If
                                                End If
                                            Next
                                            '----------------------------------------------------------------
                                        ElseIf Members.Length > 6 AndAlso Members(6).StartsWith("5") Then
                                            Dim ColumnIndex As Integer

                                            ' Action 5 compares each header member's LevelName
                                            ' with section 7; unlike Flattened action 5, every
                                            ' column in the row is tested.
                                            For ColumnIndex = FixedColumnCount To MyGridControl.Cols.Count - 1
                                                If TypeOf MyGridControl.GetUserData(currentHierarchyIndex, ColumnIndex) Is Microsoft.AnalysisServices.AdomdClient.Member Then
                                                    currentMemberObject = MyGridControl.GetUserData(currentHierarchyIndex, ColumnIndex)

                                                    'If equal level
                                                    If Not currentMemberObject Is Nothing AndAlso currentMemberObject.LevelName.ToUpper = Members(7).ToUpper Then
                                                        SetColumnColor(MyGridControl, currentMemberObject.UniqueName, ColumnIndex, firstFontColor, firstBackgroundColor)
                                                    End If
                                                End If
                                            Next
                                        ElseIf Members.Length > 6 AndAlso Members(6).StartsWith("6") Then
                                            ' As in the Flattened branch, the column stripe helper
                                            ' receives an empty member name.
                                            StripesDoWork_Columns(MyGridControl, firstFontColor, firstBackgroundColor, "")
                                        ElseIf Members.Length > 6 AndAlso Members(6).StartsWith("7") Then
                                            ' The hierarchy row helper is again called before the
                                            ' member stripe helper, with this rule's hierarchy and
                                            ' member name.
                                            StripesHierarchyRowIndex(MyGridControl, currentHierarchy)
                                            StripesDoWorkH_Col(MyGridControl, firstFontColor, firstBackgroundColor, CurrentMemberUniqueName)
                                        End If
                                    End If
                                Catch ex As Exception
                                    MessageBox.Show("SetExtendedTableProperties_ColumnColor - CPTS", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                End Try

                            Next
                        Catch ex As Exception
                        End Try
                End Select

            Catch ex As Exception
                ' This Catch handles failures outside the per-rule handlers, such as in the split
                ' or the style lookups; the Finally block still runs afterwards.
                MessageBox.Show("SetExtendedTableProperties_ColumnColor - CPTS", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ' Redraw is switched back on whatever happened above, so the grid repaints once
                ' with all the rule colours applied.
                MyGridControl.Redraw = True
            End Try

        End Sub
#End Region


#End Region

#End Region

    End Class

End Namespace
