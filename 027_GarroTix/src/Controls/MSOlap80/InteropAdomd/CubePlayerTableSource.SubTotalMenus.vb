' Handles the context-menu commands that change how the query grid shows subtotals, and looks up
' the cube action behind a grid position under the mouse. Each subtotal handler first checks that
' the sender is a menu item carrying a string tag. It then updates the subtotal settings held on
' QueryTableResult and mirrors them into IQueryTableStyle under fixed keys. Finally it clears the
' grid's subtotals, drops column 0, switches the table view to the fast result mode, redraws
' through ShowQueryResultsSubTotals_test and fixes column widths. FastmouseAction instead
' classifies the position, builds a coordinate from member unique names plus the measure name, and
' asks the current cube for the actions at that coordinate.
Imports System
Imports System.Collections.Generic
Imports System.Timers
Imports System.Globalization

Imports Microsoft.VisualBasic
Imports Microsoft.Win32

Imports System.Math
Imports System.Xml.XPath

Imports GarroTix.WinForms
Imports GarroTix.Strings
Imports GarroTix.WinClass
Imports GarroTix.WinOleDB
Imports GarroTix.Parser

Imports Microsoft.AnalysisServices.AdomdClient

Imports C1.Win.C1Preview
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGridPrintable
Imports C1.Win.C1FlexGrid.Classic
Imports System.Windows.Forms

Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Dimensions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parsing
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Imports GarroTix.Common
Imports GarroTix.Common.ErrorInfo
Imports GarroTix.Common.Definitions
Imports GarroTix.Connectors

Imports GarroTix.Orion 
Imports GarroTix.Orion.Core 

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource

        Implements AdomdInterop.QueryContext.IQueryGridSyle


#Region " Methods "

#Region " Events "

#Region " Menus "

#Region " Subtotals Avg "

        ''' <summary>
        ''' Marks one column's subtotal as an average. The tag must have the form "column||||other",
        ''' and only the first token is used, both as the key and as the prefix of the stored entry;
        ''' a tag "Sales||||3" gives the entry "Sales|€|€|Avg" keyed by "Sales".
        ''' </summary>
        Private Sub OnMenuSubTotalsAvg(ByVal sender As Object, ByVal e As System.EventArgs)
            If sender Is Nothing Then Exit Sub
            ' The sender test compares exact types, so a class derived from ToolStripMenuItem is
            ' ignored just like any other sender.
            If Not sender.GetType Is GetType(ToolStripMenuItem) Then Exit Sub
            Dim MyMenu As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
            If MyMenu Is Nothing Then Exit Sub
            If MyMenu.Tag Is Nothing Then Exit Sub
            If Not MyMenu.Tag.GetType Is GetType(String) Then Exit Sub
            Dim MyCube As String = CType(MyMenu.Tag, String)
            Dim MyMenuTokens As String() = Split(MyCube, "||||")

            ' A tag that does not split into exactly two parts leaves all settings and the grid
            ' untouched.
            If Not MyMenuTokens.Length = 2 Then
            Else
                Try
                    QueryTableResult.DoIHaveSubtotalsColumnsType = True
                    ' An existing entry for the same column is replaced rather than counted again,
                    ' so the count stays equal to the number of entries that the joining loop
                    ' below reads.
                    If QueryTableResult.SubTotalsColTypes.Contains(MyMenuTokens(0)) Then
                        QueryTableResult.SubTotalsColTypes.Remove(MyMenuTokens(0))
                        QueryTableResult.SubTotalsColTypes.Add(MyMenuTokens(0) & "|€|€|Avg", MyMenuTokens(0))
                    Else
                        QueryTableResult.SubTotalsColTypes.Add(MyMenuTokens(0) & "|€|€|Avg", MyMenuTokens(0))
                        ' A new column raises the count by one; the string rebuilt below depends
                        ' on this count matching the entries.
                        QueryTableResult.SubtotalsColumnsTypeNumber += 1
                    End If
                Catch ex As Exception
                    ' Any failure while updating the entries turns column-type subtotals off and
                    ' sets the count to zero, so the joining loop below is skipped.
                    QueryTableResult.DoIHaveSubtotalsColumnsType = False
                    QueryTableResult.SubtotalsColumnsTypeNumber = 0
                End Try
                IQueryTableStyle.SetValue("bDoIHaveSubtotalsColumnsType", QueryTableResult.DoIHaveSubtotalsColumnsType)
                IQueryTableStyle.SetValue("iSubtotalsColumnsTypeNumber", QueryTableResult.SubtotalsColumnsTypeNumber)
                If QueryTableResult.SubtotalsColumnsTypeNumber > 0 Then
                    MyCube = ""
                    ' Entries are read by position from 1 to the count and joined with "|_|_|";
                    ' two entries "Sales|€|€|Avg" and "Cost|€|€|Avg" produce
                    ' "Sales|€|€|Avg|_|_|Cost|€|€|Avg|_|_|" before the trim.
                    For i As Integer = 1 To QueryTableResult.SubtotalsColumnsTypeNumber
                        MyCube = MyCube & CType(QueryTableResult.SubTotalsColTypes.Item(i), String) & "|_|_|"
                    Next
                    ' Removes the last five characters, which is the length of the "|_|_|"
                    ' separator added by the final pass of the loop.
                    MyCube = MyCube.Substring(0, MyCube.Length - 5)
                End If
                ' When the count is zero the string still holds the menu tag read above, and that
                ' is the value stored here.
                IQueryTableStyle.SetValue("sSubTotalsColTypes", MyCube)

                ' The old subtotal rows and the first column are removed inside one
                ' BeginUpdate/EndUpdate pair so the grid repaints once, before the redraw below
                ' puts subtotals back with the new settings.
                GridQueryControl.BeginUpdate()
                GridQueryControl.Subtotal(AggregateEnum.Clear)
                GridQueryControl.Cols.Remove(0)
                GridQueryControl.EndUpdate()

                ' The view mode is passed as the enum member's name rather than its value, and the
                ' redraw uses the same grid as both source and target.
                QueryTableResult.SetTableViewQTR([Enum].GetName(GetType(GridResultsModeEnum), GridResultsModeEnum.FastQueryTableResult))
                mvarQueryTableResult.ShowQueryResultsSubTotals_test(GridQueryResults, GridQueryResults, 0, 0)

                '-----------------------------------------------------------------------------
                'Update the column width
                '-----------------------------------------------------------------------------
                SetTableExtendedTableProperties_SetFixColumnWidth(True)
                '-----------------------------------------------------------------------------
                'End Update the column width
                '-----------------------------------------------------------------------------

            End If
        End Sub

#End Region

#Region " Subtotals Sum "

        ''' <summary>
        ''' Reverts one column from an average to the default subtotal by deleting its entry. No
        ''' entry is ever added here, so choosing this for a column without an entry only refreshes
        ''' the grid. The tag has the same "column||||other" form as for the average handler.
        ''' </summary>
        Private Sub OnMenuSubTotalsSum(ByVal sender As Object, ByVal e As System.EventArgs)
            If sender Is Nothing Then Exit Sub
            If Not sender.GetType Is GetType(ToolStripMenuItem) Then Exit Sub
            Dim MyMenu As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
            If MyMenu Is Nothing Then Exit Sub
            If MyMenu.Tag Is Nothing Then Exit Sub
            If Not MyMenu.Tag.GetType Is GetType(String) Then Exit Sub
            Dim MyCube As String = CType(MyMenu.Tag, String)
            Dim MyMenuTokens As String() = Split(MyCube, "||||")
            If Not MyMenuTokens.Length = 2 Then
            Else
                Try
                    QueryTableResult.DoIHaveSubtotalsColumnsType = True
                    If QueryTableResult.SubTotalsColTypes.Contains(MyMenuTokens(0)) Then
                        QueryTableResult.SubTotalsColTypes.Remove(MyMenuTokens(0))
                        ' The count drops with each removal so it keeps matching the remaining
                        ' entries; removing "Sales" from two entries leaves a count of 1 and the
                        ' list "Cost|€|€|Avg".
                        QueryTableResult.SubtotalsColumnsTypeNumber = QueryTableResult.SubtotalsColumnsTypeNumber - 1
                    Else
                    End If
                Catch ex As Exception
                    QueryTableResult.DoIHaveSubtotalsColumnsType = False
                    QueryTableResult.SubtotalsColumnsTypeNumber = 0
                End Try

                ' With entries left, the flag stays on and the list is rebuilt as in the average
                ' handler; with none, the flag, count and list are all reset so the style no
                ' longer reports column-type subtotals.
                If QueryTableResult.SubtotalsColumnsTypeNumber > 0 Then
                    IQueryTableStyle.SetValue("bDoIHaveSubtotalsColumnsType", QueryTableResult.DoIHaveSubtotalsColumnsType)
                    IQueryTableStyle.SetValue("iSubtotalsColumnsTypeNumber", QueryTableResult.SubtotalsColumnsTypeNumber)
                    MyCube = ""
                    For i As Integer = 1 To QueryTableResult.SubtotalsColumnsTypeNumber
                        MyCube = MyCube & CType(QueryTableResult.SubTotalsColTypes.Item(i), String) & "|_|_|"
                    Next
                    ' Trims the trailing five-character "|_|_|" separator.
                    MyCube = MyCube.Substring(0, MyCube.Length - 5)

                Else
                    QueryTableResult.DoIHaveSubtotalsColumnsType = False
                    QueryTableResult.SubtotalsColumnsTypeNumber = 0
                    MyCube = ""
                    IQueryTableStyle.SetValue("bDoIHaveSubtotalsColumnsType", QueryTableResult.DoIHaveSubtotalsColumnsType)
                    IQueryTableStyle.SetValue("iSubtotalsColumnsTypeNumber", QueryTableResult.SubtotalsColumnsTypeNumber)
                End If

                Try
                    ' A failure while storing the list is ignored so the grid refresh below still
                    ' runs.
                    IQueryTableStyle.SetValue("sSubTotalsColTypes", MyCube)
                Catch ex As Exception
                End Try


                GridQueryControl.BeginUpdate()
                GridQueryControl.Subtotal(AggregateEnum.Clear)
                GridQueryControl.Cols.Remove(0)
                GridQueryControl.EndUpdate()

                QueryTableResult.SetTableViewQTR([Enum].GetName(GetType(GridResultsModeEnum), GridResultsModeEnum.FastQueryTableResult))
                mvarQueryTableResult.ShowQueryResultsSubTotals_test(GridQueryResults, GridQueryResults, 0, 0)

                '-----------------------------------------------------------------------------
                'Update the column width
                '-----------------------------------------------------------------------------
                SetTableExtendedTableProperties_SetFixColumnWidth(True)
                '-----------------------------------------------------------------------------
                'End Update the column width
                '-----------------------------------------------------------------------------
            End If
        End Sub

#End Region

#Region " Subtotals Clear All "

        ''' <summary>
        ''' Turns column-type subtotals off by resetting the flag and count and storing an empty
        ''' list; the tag must be a string, though its text is never read.
        ''' </summary>
        Private Sub OnMenuSubTotalsClearAll(ByVal sender As Object, ByVal e As System.EventArgs)
            If sender Is Nothing Then Exit Sub
            If Not sender.GetType Is GetType(ToolStripMenuItem) Then Exit Sub
            Dim MyMenu As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
            If MyMenu Is Nothing Then Exit Sub
            If MyMenu.Tag Is Nothing Then Exit Sub
            If Not MyMenu.Tag.GetType Is GetType(String) Then Exit Sub

            QueryTableResult.DoIHaveSubtotalsColumnsType = False
            QueryTableResult.SubtotalsColumnsTypeNumber = 0
            IQueryTableStyle.SetValue("bDoIHaveSubtotalsColumnsType", QueryTableResult.DoIHaveSubtotalsColumnsType)
            IQueryTableStyle.SetValue("iSubtotalsColumnsTypeNumber", QueryTableResult.SubtotalsColumnsTypeNumber)
            Try
                ' A failure while storing the empty list does not stop the refresh.
                IQueryTableStyle.SetValue("sSubTotalsColTypes", "")
            Catch ex As Exception
            End Try

            GridQueryControl.BeginUpdate()
            GridQueryControl.Subtotal(AggregateEnum.Clear)
            GridQueryControl.Cols.Remove(0)
            GridQueryControl.EndUpdate()

            QueryTableResult.SetTableViewQTR([Enum].GetName(GetType(GridResultsModeEnum), GridResultsModeEnum.FastQueryTableResult))
            mvarQueryTableResult.ShowQueryResultsSubTotals_test(GridQueryResults, GridQueryResults, 0, 0)

            '-----------------------------------------------------------------------------
            'Update the column width
            '-----------------------------------------------------------------------------
            SetTableExtendedTableProperties_SetFixColumnWidth(True)
            '-----------------------------------------------------------------------------
            'End Update the column width
            '-----------------------------------------------------------------------------

        End Sub

#End Region

#Region " Gropuping Column Clear "

        ''' <summary>
        ''' Removes the grouping column: grouping is flagged off, the column index becomes -1 and
        ''' its name an empty string, and these values are stored in the style before the grid is
        ''' rebuilt.
        ''' </summary>
        Private Sub OnMenuGroupingColClear(ByVal sender As Object, ByVal e As System.EventArgs)
            If sender Is Nothing Then Exit Sub
            If Not sender.GetType Is GetType(ToolStripMenuItem) Then Exit Sub
            Dim MyMenu As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
            If MyMenu Is Nothing Then Exit Sub
            If MyMenu.Tag Is Nothing Then Exit Sub
            If Not MyMenu.Tag.GetType Is GetType(String) Then Exit Sub
            ' The try and the catch assign the same reset values, so the stored state is the same
            ' whether or not an assignment fails.
            Try
                QueryTableResult.DoIHaveSubtotalsGrouping = False
                QueryTableResult.SubtotalsGroupingColumn = -1
                QueryTableResult.SubtotalsGroupingColumnString = ""
            Catch ex As Exception
                QueryTableResult.DoIHaveSubtotalsGrouping = False
                QueryTableResult.SubtotalsGroupingColumn = -1
                QueryTableResult.SubtotalsGroupingColumnString = ""
            End Try
            IQueryTableStyle.SetValue("bDoIHaveSubtotalsGrouping", QueryTableResult.DoIHaveSubtotalsGrouping)
            IQueryTableStyle.SetValue("iSubtotalsGroupingColumn", QueryTableResult.SubtotalsGroupingColumn)
            IQueryTableStyle.SetValue("sSubtotalsGroupingColumnString", QueryTableResult.SubtotalsGroupingColumnString)

            GridQueryControl.BeginUpdate()
            GridQueryControl.Subtotal(AggregateEnum.Clear)
            GridQueryControl.Cols.Remove(0)
            GridQueryControl.EndUpdate()

            QueryTableResult.SetTableViewQTR([Enum].GetName(GetType(GridResultsModeEnum), GridResultsModeEnum.FastQueryTableResult))
            mvarQueryTableResult.ShowQueryResultsSubTotals_test(GridQueryResults, GridQueryResults, 0, 0)

            '-----------------------------------------------------------------------------
            'Update the column width
            '-----------------------------------------------------------------------------
            SetTableExtendedTableProperties_SetFixColumnWidth(True)
            '-----------------------------------------------------------------------------
            'End Update the column width
            '-----------------------------------------------------------------------------

        End Sub

#End Region

#Region " Gropuping Column Set "

        ''' <summary>
        ''' Sets the column the subtotals group on from a tag of the form "name||||index"; a tag
        ''' "Product||||2" sets the column to 2 and its name to "Product".
        ''' </summary>
        Private Sub OnMenuSetGroupingCol(ByVal sender As Object, ByVal e As System.EventArgs)
            If sender Is Nothing Then Exit Sub
            If Not sender.GetType Is GetType(ToolStripMenuItem) Then Exit Sub
            Dim MyMenu As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
            If MyMenu Is Nothing Then Exit Sub
            If MyMenu.Tag Is Nothing Then Exit Sub
            If Not MyMenu.Tag.GetType Is GetType(String) Then Exit Sub
            Dim MyCube As String = CType(MyMenu.Tag, String)
            Dim MyMenuTokens As String() = Split(MyCube, "||||")

            If Not MyMenuTokens.Length = 2 Then
            Else
                Try
                    QueryTableResult.DoIHaveSubtotalsGrouping = True
                    ' CInt throws when the second token is not a whole number, which sends control
                    ' to the catch and disables grouping with column -1.
                    QueryTableResult.SubtotalsGroupingColumn = CInt(MyMenuTokens(1))
                    QueryTableResult.SubtotalsGroupingColumnString = CStr(MyMenuTokens(0))
                Catch ex As Exception
                    QueryTableResult.DoIHaveSubtotalsGrouping = False
                    QueryTableResult.SubtotalsGroupingColumn = -1
                    QueryTableResult.SubtotalsGroupingColumnString = ""
                End Try
                ' The style is updated even when parsing failed, so in that case it records
                ' grouping as off.
                IQueryTableStyle.SetValue("bDoIHaveSubtotalsGrouping", QueryTableResult.DoIHaveSubtotalsGrouping)
                IQueryTableStyle.SetValue("iSubtotalsGroupingColumn", QueryTableResult.SubtotalsGroupingColumn)
                IQueryTableStyle.SetValue("sSubtotalsGroupingColumnString", QueryTableResult.SubtotalsGroupingColumnString)

                ' The grid is only rebuilt for a grouping column above 0; a failed parse (-1) or
                ' an index of 0 leaves the grid as it is, though the new settings are already
                ' stored.
                If QueryTableResult.DoIHaveSubtotalsGrouping AndAlso QueryTableResult.SubtotalsGroupingColumn > 0 Then
                    GridQueryControl.BeginUpdate()
                    GridQueryControl.Subtotal(AggregateEnum.Clear)
                    GridQueryControl.Cols.Remove(0)
                    GridQueryControl.EndUpdate()
                    QueryTableResult.SetTableViewQTR([Enum].GetName(GetType(GridResultsModeEnum), GridResultsModeEnum.FastQueryTableResult))
                    mvarQueryTableResult.ShowQueryResultsSubTotals_test(GridQueryResults, GridQueryResults, 0, 0)

                    '-----------------------------------------------------------------------------
                    'Update the column width
                    '-----------------------------------------------------------------------------
                    SetTableExtendedTableProperties_SetFixColumnWidth(True)
                    '-----------------------------------------------------------------------------
                    'End Update the column width
                    '-----------------------------------------------------------------------------
                End If
            End If
        End Sub

#End Region

#Region " Set SubTotals Above/Below "

        ''' <summary>
        ''' Toggles whether subtotal rows appear above or below their groups. It flips both
        ''' IsSubTotalsAtTop and QueryTableResult.bIsSubtotalAtTableTop so they agree, and stores
        ''' the new side both as a Boolean and as "TOP" or "BOTTOM".
        ''' </summary>
        Private Sub OnMenuSetSubtotalAboveBelow(ByVal sender As Object, ByVal e As System.EventArgs)
            If sender Is Nothing Then Exit Sub
            If Not sender.GetType Is GetType(ToolStripMenuItem) Then Exit Sub
            Dim MyMenu As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
            If MyMenu Is Nothing Then Exit Sub
            If MyMenu.Tag Is Nothing Then Exit Sub
            If Not MyMenu.Tag.GetType Is GetType(String) Then Exit Sub

            ' The current side is read from QueryTableResult, not from IsSubTotalsAtTop, so that
            ' property decides which way the toggle goes.
            If QueryTableResult.bIsSubtotalAtTableTop Then
                IsSubTotalsAtTop = False
                QueryTableResult.bIsSubtotalAtTableTop = False
                IQueryTableStyle.SetValue("CubePlayer_SubtotalsAtTop", IsSubTotalsAtTop)
                ' SubTotalsSelected is set to "TRUE" in both branches.
                IQueryTableStyle.SetValue("SubTotalsSelected", "TRUE")
                IQueryTableStyle.SetValue("SubTotalsAtTheTopString", "BOTTOM")
            Else
                IsSubTotalsAtTop = True
                QueryTableResult.bIsSubtotalAtTableTop = True
                IQueryTableStyle.SetValue("CubePlayer_SubtotalsAtTop", IsSubTotalsAtTop)
                IQueryTableStyle.SetValue("SubTotalsSelected", "TRUE")
                IQueryTableStyle.SetValue("SubTotalsAtTheTopString", "TOP")
            End If

            GridQueryControl.BeginUpdate()
            GridQueryControl.Subtotal(AggregateEnum.Clear)
            ' Unlike the other handlers, column 0 is kept when the display mode is
            ' FastQueryResultSet.
            If Not (DisplayMode = DisplayModeEnum.FastQueryResultSet) Then
                GridQueryControl.Cols.Remove(0)
            End If
            GridQueryControl.EndUpdate()

            QueryTableResult.SetTableViewQTR([Enum].GetName(GetType(GridResultsModeEnum), GridResultsModeEnum.FastQueryTableResult))
            mvarQueryTableResult.ShowQueryResultsSubTotals_test(GridQueryResults, GridQueryResults, 0, 0)

            '-----------------------------------------------------------------------------
            'Update the column width
            '-----------------------------------------------------------------------------
            SetTableExtendedTableProperties_SetFixColumnWidth(True)
            '-----------------------------------------------------------------------------
            'End Update the column width
            '-----------------------------------------------------------------------------
        End Sub

#End Region

#Region " Set the cell action "
        ''' <summary>
        ''' The mouse is over the grid (fast behavior).
        ''' </summary>
        ''' <param name="MyGridControl">Grid Control.</param>
        ''' <param name="MyRow">Row.</param>
        ''' <param name="MyColumn">Column.</param>
        ''' <returns>Action or nothing.</returns>
        Private Function FastmouseAction(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyRow As Integer, ByVal MyColumn As Integer, ByVal e As MouseEventArgs) As AdomdInterop.Server.Action
            ' Coordinate parts are collected in two lists, members and measures, and later joined
            ' with the members first.
            Dim NewCoordinateElementsMembers As New GarroTix.Strings.CPStrings
            Dim NewCoordinateElementsMeasures As New GarroTix.Strings.CPStrings
            ' Stays Nothing on every early exit, so callers get Nothing whenever no action
            ' applies.
            Dim MyNewAction As AdomdInterop.Server.Action = Nothing
            Dim IsColumnMember As Boolean = False
            Dim IsRowMember As Boolean = False
            Dim IsCellMember As Boolean = False
            Dim AtIColumn As Integer
            Dim AtIRow As Integer
            Dim ColumnCount As Integer
            Dim RowCount As Integer
            Dim JColumn As Integer
            Dim JRow As Integer
            Dim MyLevel As AdomdInterop.Server.Level
            Dim MyRowMember As Microsoft.AnalysisServices.AdomdClient.Member
            Dim MyColumnMember As Microsoft.AnalysisServices.AdomdClient.Member
            Dim MyActualFastCellMembers As AdomdInterop.QueryContext.QueryAdomdCellMembers
            Dim RootFastCellMembers As AdomdInterop.QueryContext.QueryAdomdCellMembers
            Dim QMenu As ToolStripMenuItem
            Dim J As Integer
            Dim MyNewActions As AdomdInterop.Server.Actions
            Dim AtQueryMeasure As AdomdInterop.QueryContext.QueryMeasure
            Dim NewCoordinate As GarroTix.Strings.CPStrings

            ' The culture is set only on the first call and is also handed to the localization
            ' resources, so later messages from those resources use it.
            If mvarCulture Is Nothing Then
                mvarCulture = System.Globalization.CultureInfo.CurrentCulture
                mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                My.Resources.CubePlayerLocalization.Culture = mvarCulture
            End If

            Call CheckForDesigner()

            ' Without column hierarchies there is nothing to map a position to, so no action is
            ' looked up.
            If QueryTableResult.CPColumnQueryHierarchies.Count < 1 Then Return Nothing
            ' A missing current cube shows the connection-lost message and returns Nothing, since
            ' actions are fetched from that cube.
            If mvarCurrentCube Is Nothing Then
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z0082_CONNECTION_LOST, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return Nothing
            End If

            '-----------------------------------------------------------------------------------------------------------------------------------
            'Get the number of columns
            '-----------------------------------------------------------------------------------------------------------------------------------
            With MyGridControl
                ColumnCount = mvarQueryTableResult.FixedColumnCount
                RowCount = mvarQueryTableResult.FixedRowCount
                ' Rows inside the grid's fixed rows set IsRowMember, columns before
                ' FixedColumnCount set IsColumnMember, and anything else counts as a cell only if
                ' it lies inside the grid. The fixed-row test runs first, so a corner position
                ' counts as a row member.
                If MyRow < .Rows.Fixed Then
                    IsColumnMember = False
                    IsRowMember = True
                    IsCellMember = False
                ElseIf MyColumn < FixedColumnCount Then
                    IsColumnMember = True
                    IsRowMember = False
                    IsCellMember = False
                Else
                    'It's a cell. Get the information
                    IsCellMember = (MyRow >= .Rows.Fixed)
                    ' Each bound is ANDed in turn; a column index equal to Cols.Count, for
                    ' example, fails and leaves the position unclassified.
                    IsCellMember = IsCellMember And (MyRow < .Rows.Count)
                    IsCellMember = IsCellMember And (MyColumn >= FixedColumnCount)
                    IsCellMember = IsCellMember And (MyColumn < .Cols.Count)
                End If
                If IsCellMember Then
                    IsColumnMember = False
                    IsRowMember = False
                End If
                ' A position that fits none of the three kinds, such as one past the last row,
                ' returns Nothing.
                If IsColumnMember OrElse IsRowMember OrElse IsCellMember Then
                Else
                    Return Nothing
                End If
                MyColumnMember = Nothing
                MyLevel = Nothing

                '-----------------------------------------------------------------------------------------------------------------------------------
                'Is the next node a data item ?
                '-----------------------------------------------------------------------------------------------------------------------------------
                If .GetUserData(MyRow, MyColumn) IsNot Nothing AndAlso .GetUserData(MyRow, MyColumn).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                    ' Keeps the cell's user data only when it is an ADOMD Member; the loop below
                    ' overwrites this variable with each drill-down member.
                    MyColumnMember = .GetUserData(MyRow, MyColumn)
                End If
                '-----------------------------------------------------------------------------------------------------------------------------------
                'End Is the next node a data item ?
                '-----------------------------------------------------------------------------------------------------------------------------------

                MyActualFastCellMembers = QueryTableResult.GetFastDrillDownElements(MyGridControl, MyRow, MyColumn, RootFastCellMembers)

                ' The first call supplies the members that form the coordinate; this result is
                ' kept as the root members.
                RootFastCellMembers = QueryTableResult.GetFastDrillDownElements(MyGridControl, MyRow, MyColumn, RootFastCellMembers)

                ' Any exception inside this block is swallowed, and the function returns whatever
                ' action had been set when it was raised.
                Try
                    ' The measure is read from GridQueryControl rather than from the MyGridControl
                    ' argument; without a measure there is no cell coordinate and Nothing is
                    ' returned.
                    AtQueryMeasure = QueryTableResult.GetFastQueryMeasure(GridQueryControl, MyRow, MyColumn)
                    If AtQueryMeasure Is Nothing Then
                        Return Nothing
                    End If

                    ' A calculated measure leaves the Try at once, so no actions are looked up and
                    ' Nothing is returned.
                    If AtQueryMeasure.IsCalculated Then
                        Exit Try
                    End If

                    If Not NewCoordinateElementsMeasures Is Nothing Then
                        NewCoordinateElementsMeasures.Add(AtQueryMeasure.MeasureName)
                    End If

                    ' Each drill-down member adds its unique name; Nothing entries are skipped.
                    For Each MyNextMember As Microsoft.AnalysisServices.AdomdClient.Member In MyActualFastCellMembers
                        MyColumnMember = MyNextMember
                        If Not MyColumnMember Is Nothing Then
                            NewCoordinateElementsMembers.Add(MyColumnMember.UniqueName)
                        End If
                    Next

                    NewCoordinate = New GarroTix.Strings.CPStrings

                    ' Members are added before the measure, so a cell under two members and one
                    ' measure gives a coordinate of three strings in that order.
                    If Not NewCoordinateElementsMembers Is Nothing AndAlso NewCoordinateElementsMembers.Count > 0 Then
                        For ActualMemberAdded As Integer = 0 To NewCoordinateElementsMembers.Count - 1
                            NewCoordinate.Add(NewCoordinateElementsMembers.Item(ActualMemberAdded))
                        Next
                    End If

                    If Not NewCoordinateElementsMeasures Is Nothing AndAlso NewCoordinateElementsMeasures.Count > 0 Then
                        For ActualMemberAdded As Integer = 0 To NewCoordinateElementsMeasures.Count - 1
                            NewCoordinate.Add(NewCoordinateElementsMeasures.Item(ActualMemberAdded))
                        Next
                    End If


                    ' An empty coordinate skips the cube lookup.
                    If NewCoordinate Is Nothing Then Exit Try
                    If NewCoordinate.Count <= 0 Then Exit Try

                    MyNewActions = mvarCurrentCube.ActionsByCellCoordinate(NewCoordinate)

                    If Not MyNewActions Is Nothing AndAlso MyNewActions.Count > 0 Then
                        ' Each action receives the measure and member lists so it can be run later
                        ' without rebuilding them. The loop reuses MyNewAction as its variable, so
                        ' after the loop that variable holds the last action listed.
                        For Each MyNewAction In MyNewActions
                            MyNewAction.CellMeasures = NewCoordinateElementsMeasures
                            MyNewAction.CellMembers = NewCoordinateElementsMembers
                            QMenu = New ToolStripMenuItem(MyNewAction.Name, ImageList16Olap.Images(43), AddressOf OnRunAction)
                            QMenu.Tag = MyNewAction
                        Next
                        ' With exactly one action it is taken by index; with more, the last one
                        ' left by the loop is returned.
                        If Not MyNewActions Is Nothing AndAlso MyNewActions.Count = 1 Then
                            MyNewAction = MyNewActions(0)
                        End If
                    Else
                        Try
                        Catch ex As Exception
                        End Try
                    End If
                Catch ex As Exception
                End Try
            End With
            '-----------------------------------------------------------------------------------------------------------------------------------
            'End Get the number of columns
            '-----------------------------------------------------------------------------------------------------------------------------------

            Return MyNewAction

        End Function

#End Region

#End Region

#End Region

#End Region


    End Class
End Namespace
