' Formats the helper columns of a C1FlexGrid that shows a query result: a user-group label column,
' a reordering of the result columns, and a running row-number column. The methods share the same
' grid layout: mvarFixedRowCount header rows come first, then mvarRowCount data rows, then
' mvarSumRowCount summary rows. Header and data cells identify themselves through grid user data,
' which holds Heirarchy, MemberProperty or member objects. The methods write the string markers
' "UGRH", "UGR" and "RWNH" into the user data of the cells they fill.
' SetTableExtendedTableProperties_SetUserGroups is the public entry and hands every display mode
' except GraphModeTable to its _Fast variant. The user-group methods also extend
' UserGroupsCollection while they run, and each method swallows any exception, leaving whatever it
' had already written.
#Region "Imports"

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

#Region "GarroTix Imports"

#End Region

#End Region

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ITableResult

#Region "Variables, Constants and Enumerations"

#End Region

#Region "Properties"

#End Region

#Region "Functions and Methods"

#Region "Formatting"

        ''' <summary>
        ''' Writes a group label into column GridFixedColumnNumberCorrection for each data row whose
        ''' row-header member is a group from UserGroupsCollection or a descendant of one. In
        ''' GraphModeTable the row-header range can span several fixed columns, so each row checks
        ''' every column from col1 to col2.
        ''' </summary>
        Public Sub SetTableExtendedTableProperties_SetUserGroups(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
            Try

                '------------------------------------------
                ' Feladat:
                ' Extra tábla oszlopokon a felhasználói csoport
                ' megjelenítése
                '------------------------------------------

                Dim colOffset As Integer
                Dim colIndex As Integer
                Dim col1 As Integer
                Dim col2 As Integer
                Dim tempUserGroupsName As String
                Dim tempUserGroupsUname As String
                Dim resolvedMember As QueryTableParserMember
                Dim bGroupFound As Boolean
                Dim rowindex As Integer
                Dim rowStyle As C1.Win.C1FlexGrid.CellStyle
                Dim count1 As Integer
                Dim count2 As Integer
                Dim tempCellStyle As C1.Win.C1FlexGrid.CellStyle
                Dim tempCellStyle2 As C1.Win.C1FlexGrid.CellStyle
                Dim bWasSummary As Boolean
                Dim tempUserGroupsName1 As String

                ' Every mode other than GraphModeTable uses the single-column lookup in the _Fast
                ' variant, which reads AdomdClient.Member objects instead of
                ' QueryTableParserMember objects.
                If DisplayMode <> DisplayModeEnum.GraphModeTable Then
                    SetTableExtendedTableProperties_SetUserGroups_Fast(MyGridControl)
                    Exit Sub
                End If

                ' Three named styles are used: the row-header style for the fixed rows of the
                ' label column, the column-header style for its data cells, and the extra-column
                ' style for its summary cells.
                tempCellStyle = Me.StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
                tempCellStyle2 = Me.StyleFixedCol(MyGridControl, "TableRowHeaderStyle")
                rowStyle = Me.StyleFixedCol(MyGridControl, "TableExtraColumnHeaderStyle")

                ' col1 stays 1 unless a fixed column header carries the user-groups hierarchy.
                col1 = 1
                ' Tags the last header row of grid column 0 with the "UGRH" marker, in addition to
                ' the label column itself further down.
                CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).SetUserData(Me.mvarFixedRowCount - 1, 0, "UGRH")
                colOffset = 0


                'set columnfixed property
                colIndex = GridFixedColumnNumberCorrection

                ' col2 only serves as a row counter here and is reassigned as the end of the range
                ' below. Every header row of the label column (colIndex =
                ' GridFixedColumnNumberCorrection) gets the row-header style.
                For col2 = 0 To Me.mvarFixedRowCount - 1
                    CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).SetCellStyle(col2, colIndex, tempCellStyle2)
                Next


                bWasSummary = False

                ' Scans the fixed columns left to right and, within each one, every header row.
                ' The first column whose header user data is a Heirarchy with UniqueName equal to
                ' UserGroupsHierarchy becomes col1, and the outer loop stops through the
                ' bWasSummary flag.
                For rowindex = 0 To Me.mvarFixedColumnCount - 1
                    For count2 = 0 To Me.mvarFixedRowCount - 1
                        If Not CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(count2, rowindex) Is Nothing Then
                            If CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(count2, rowindex).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) Then
                                If CType(CType(CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(count2, rowindex), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName = Me.UserGroupsHierarchy Then
                                    col1 = rowindex
                                    bWasSummary = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    If bWasSummary = True Then
                        Exit For
                    End If
                Next


                bWasSummary = False
                ' When no later column shows a different hierarchy, the range is col1 alone.
                col2 = col1

                ' Starting at col1, the first column whose header holds a Heirarchy with a
                ' different UniqueName ends the range one column earlier. For example, with fixed
                ' columns 0–3 where columns 1 and 2 carry the user-groups hierarchy and column 3
                ' carries another one, col1 = 1 and col2 = 2.
                For rowindex = col1 To Me.mvarFixedColumnCount - 1
                    For count2 = 0 To Me.mvarFixedRowCount - 1
                        If Not CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(count2, rowindex) Is Nothing Then
                            If CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(count2, rowindex).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) Then
                                If CType(CType(CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(count2, rowindex), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName <> Me.UserGroupsHierarchy Then
                                    col2 = rowindex - 1
                                    bWasSummary = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    If bWasSummary = True Then
                        Exit For
                    End If
                Next

                ' Both of the last two header rows of the label column get the "UGRH" marker.
                CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).SetUserData(Me.mvarFixedRowCount - 1, colIndex, "UGRH")
                CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).SetUserData(Me.mvarFixedRowCount - 2, colIndex, "UGRH")

                bGroupFound = False
                ' With an empty UserGroupsCollection no label is written, and the data cells keep
                ' whatever style they had.
                If Me.UserGroupsCollection.Count > 0 Then
                    For rowindex = Me.mvarFixedRowCount To Me.mvarFixedRowCount + Me.mvarRowCount - 1
                        bWasSummary = False
                        ' Every row-header column in col1..col2 is checked and all of them write
                        ' to the same label cell, so the last matching column in the range decides
                        ' the text.
                        For count1 = col1 To col2
                            If Not CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(rowindex, count1) Is Nothing Then
                                If CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(rowindex, count1).GetType Is GetType(QueryTableParserMember) Then
                                    resolvedMember = CType(CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(rowindex, count1), QueryTableParserMember)
                                    ' A direct hit: the member itself is a key in
                                    ' UserGroupsCollection, and the label is UserGroupsName
                                    ' followed by that group's name.
                                    If Me.UserGroupsCollection.ContainsKey(resolvedMember.UniqueName) Then
                                        CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).SetUserData(rowindex, colIndex, "UGR")
                                        CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).SetCellStyle(rowindex, colIndex, tempCellStyle)
                                        CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).Item(rowindex, colIndex) = Me.UserGroupsName & Me.UserGroupsCollection.Item(resolvedMember.UniqueName).ToString
                                    Else
                                        ' The column-header style is applied even if no group
                                        ' turns out to be an ancestor, so unmatched rows get a
                                        ' styled but empty label cell.
                                        CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).SetCellStyle(rowindex, colIndex, tempCellStyle)
                                        ' Groups are tried in the collection's enumeration order,
                                        ' and the first group the selected cube reports as an
                                        ' ancestor of the member wins.
                                        For Each groupmember As KeyValuePair(Of String, String) In Me.UserGroupsCollection
                                            tempUserGroupsUname = groupmember.Key
                                            tempUserGroupsName = groupmember.Value
                                            If mvarSelectedCube.IsMemberAncestor(tempUserGroupsUname, resolvedMember.UniqueName) Then
                                                CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).SetUserData(rowindex, colIndex, "UGR")
                                                CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).Item(rowindex, colIndex) = Me.UserGroupsName & tempUserGroupsName.ToString
                                                ' The member is cached under the group it resolved
                                                ' to, so a later row with the same member takes the
                                                ' direct-hit path. Add cannot meet a duplicate key
                                                ' because ContainsKey was false, and Exit For ends
                                                ' the enumeration at once after the collection
                                                ' changes.
                                                Me.UserGroupsCollection.Add(resolvedMember.UniqueName, tempUserGroupsName)
                                                bGroupFound = True
                                                Exit For
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        Next
                    Next
                End If

                'Summary


                If mvarSumRowCount > 0 Then
                    ' Summary rows follow the data rows and get the extra-column style with blank
                    ' text, so no group label appears against a total.
                    For rowindex = mvarFixedRowCount + mvarRowCount To mvarFixedRowCount + mvarRowCount + mvarSumRowCount - 1
                        CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).SetCellStyle(rowindex, colIndex, rowStyle)
                        CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).Item(rowindex, colIndex) = ""
                    Next
                End If

            Catch ex As System.Exception
            End Try
        End Sub

        ''' <summary>
        ''' The single-column form of the user-group labelling. Only the last header row is searched
        ''' for the user-groups hierarchy, and each data row is resolved from that one column.
        ''' </summary>
        Private Sub SetTableExtendedTableProperties_SetUserGroups_Fast(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
            Try

                '------------------------------------------
                ' Feladat:
                ' Extra tábla oszlopokon a felhasználói csoport
                ' megjelenítése
                '------------------------------------------

                Dim colOffset As Integer
                Dim colIndex As Integer
                Dim col1 As Integer
                Dim col2 As Integer
                Dim tempUserGroupsName As String
                Dim tempUserGroupsUname As String
                Dim resolvedMember As Microsoft.AnalysisServices.AdomdClient.Member
                Dim bGroupFound As Boolean
                Dim rowindex As Integer
                Dim rowStyle As C1.Win.C1FlexGrid.CellStyle
                Dim tempCellStyle As C1.Win.C1FlexGrid.CellStyle
                Dim tempCellStyle2 As C1.Win.C1FlexGrid.CellStyle

                If DisplayMode <> DisplayModeEnum.GraphModeTable Then
                End If

                tempCellStyle = Me.StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
                tempCellStyle2 = Me.StyleFixedCol(MyGridControl, "TableRowHeaderStyle")
                rowStyle = Me.StyleFixedCol(MyGridControl, "TableExtraColumnHeaderStyle")

                ' Falls back to column 1 when no fixed column in the last header row holds the
                ' user-groups hierarchy.
                col1 = 1
                CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).SetUserData(Me.mvarFixedRowCount - 1, 0, "UGRH")
                colOffset = 0


                'set columnfixed property
                colIndex = GridFixedColumnNumberCorrection

                For col2 = 0 To Me.mvarFixedRowCount - 1
                    CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).SetCellStyle(col2, colIndex, tempCellStyle2)
                Next

                ' Unlike the GraphModeTable path, only header row mvarFixedRowCount - 1 is
                ' inspected, and the first matching fixed column wins.
                For rowindex = 0 To Me.mvarFixedColumnCount - 1
                    If Not CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(Me.mvarFixedRowCount - 1, rowindex) Is Nothing Then
                        If CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(Me.mvarFixedRowCount - 1, rowindex).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) Then
                            If CType(CType(CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(Me.mvarFixedRowCount - 1, rowindex), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName = Me.UserGroupsHierarchy Then
                                col1 = rowindex
                                Exit For
                            End If
                        End If
                    End If
                Next

                ' Only the last header row of the label column is marked here; the GraphModeTable
                ' path marks the last two.
                CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).SetUserData(Me.mvarFixedRowCount - 1, colIndex, "UGRH")

                bGroupFound = False
                If Me.UserGroupsCollection.Count > 0 Then
                    ' Reads only column col1 of each data row. A cell whose user data is not
                    ' exactly an AdomdClient.Member (GetType Is, so subclasses also fail) leaves
                    ' that row's label cell untouched.
                    For rowindex = Me.mvarFixedRowCount To Me.mvarFixedRowCount + Me.mvarRowCount - 1
                        If Not CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(rowindex, col1) Is Nothing Then
                            If CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(rowindex, col1).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                                resolvedMember = CType(CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(rowindex, col1), Microsoft.AnalysisServices.AdomdClient.Member)
                                If Me.UserGroupsCollection.ContainsKey(resolvedMember.UniqueName) Then
                                    CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).SetUserData(rowindex, colIndex, "UGR")
                                    CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).SetCellStyle(rowindex, colIndex, tempCellStyle)
                                    CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).Item(rowindex, colIndex) = Me.UserGroupsName & Me.UserGroupsCollection.Item(resolvedMember.UniqueName).ToString
                                Else
                                    CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).SetCellStyle(rowindex, colIndex, tempCellStyle)
                                    For Each groupmember As KeyValuePair(Of String, String) In Me.UserGroupsCollection
                                        tempUserGroupsUname = groupmember.Key
                                        tempUserGroupsName = groupmember.Value
                                        ' The ancestor test runs only after a direct key lookup
                                        ' fails, and it tries groups in enumeration order until
                                        ' the selected cube confirms one.
                                        If mvarSelectedCube.IsMemberAncestor(tempUserGroupsUname, resolvedMember.UniqueName) Then
                                            CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).SetUserData(rowindex, colIndex, "UGR")
                                            CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).Item(rowindex, colIndex) = Me.UserGroupsName & tempUserGroupsName.ToString
                                            ' Caches the member under its resolved group, so the
                                            ' next row with the same member is labelled by the
                                            ' direct lookup; Exit For follows immediately after
                                            ' the collection changes.
                                            Me.UserGroupsCollection.Add(resolvedMember.UniqueName, tempUserGroupsName)
                                            bGroupFound = True
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    Next
                End If

                'Summary


                If mvarSumRowCount > 0 Then
                    ' Summary rows after the data rows are blanked and given the extra-column
                    ' style.
                    For rowindex = mvarFixedRowCount + mvarRowCount To mvarFixedRowCount + mvarRowCount + mvarSumRowCount - 1
                        CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).SetCellStyle(rowindex, colIndex, rowStyle)
                        CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).Item(rowindex, colIndex) = ""
                    Next
                End If
            Catch ex As System.Exception
            End Try
        End Sub


        ''' <summary>
        ''' Reorders grid columns so that the column at position GridColumnNumberCorrection + i
        ''' shows the header whose unique name ColumnCollection stores under key i.ToString. Each
        ''' column's header is read from the user data of its last fixed row.
        ''' </summary>
        Private Sub SetTableExtendedTableProperties_SetNewColumnOrders(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
            Try

                '------------------------------------------
                ' Feladat:
                ' Extra tábla oszlopok rendezése
                '------------------------------------------

                Dim resindex As Integer
                Dim rangeUName As String
                Dim startindex As Integer
                Dim currentHeader As String
                Dim bfind As Boolean
                Dim searchHeader As String
                Dim ccount As Integer
                Dim sumrow As Integer
                Dim colstart As Integer
                Dim summaryrow As String

                ' In GraphModeTable the method returns here without moving any column.
                If DisplayMode = DisplayModeEnum.GraphModeTable Then Exit Sub
                resindex = 1
                rangeUName = ""
                ' startindex is the first result column, after the GridColumnNumberCorrection
                ' leading columns.
                startindex = GridColumnNumberCorrection
                bfind = False
                currentHeader = ""

                If DisplayMode = DisplayModeEnum.GraphModeTable Then
                    sumrow = 0
                    For colstart = 0 To Me.FixedRowCount - 1
                        If Not CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(colstart, startindex) Is Nothing Then
                            If CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(colstart, startindex).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) Then
                                sumrow = colstart
                                Exit For
                            End If
                        End If
                    Next

                    For colstart = 0 To Me.ColumnCollection.Count - 1
                        rangeUName = ""
                        rangeUName = Me.ColumnCollection.Item(colstart.ToString)
                        currentHeader = ""

                        If Not CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(sumrow, colstart + startindex) Is Nothing Then
                            If CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(sumrow, colstart + startindex).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) Then
                                currentHeader = CType(CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(sumrow, colstart + startindex), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy).UniqueName
                            ElseIf CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(sumrow, colstart + startindex).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.MemberProperty) Then
                                currentHeader = CType(CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(sumrow, colstart + startindex), Microsoft.AnalysisServices.AdomdClient.MemberProperty).UniqueName
                            End If

                            If rangeUName <> currentHeader Then
                                resindex = -1
                                For ccount = 0 To Me.ColumnCollection.Count - 1
                                    searchHeader = ""
                                    If Not CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(sumrow, ccount + startindex) Is Nothing Then
                                        If CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(sumrow, ccount + startindex).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) Then
                                            searchHeader = CType(CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(sumrow, ccount + startindex), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy).UniqueName
                                        ElseIf CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(sumrow, ccount + startindex).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.MemberProperty) Then
                                            searchHeader = CType(CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(sumrow, ccount + startindex), Microsoft.AnalysisServices.AdomdClient.MemberProperty).UniqueName
                                        End If
                                        If searchHeader = rangeUName Then
                                            resindex = ccount + startindex
                                            Exit For
                                        End If
                                    End If
                                Next
                                If resindex > -1 Then
                                    CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).Cols.Item(resindex).Move(colstart + startindex)
                                End If
                            End If
                        End If
                    Next

                Else

                    'Sum lines are included
                    For colstart = 0 + GridColumnNumberCorrection To Me.ColumnCollection.Count - 1 + GridColumnNumberCorrection
                        rangeUName = ""
                        ' ColumnCollection is looked up by the position string, for example key
                        ' "0" for grid column GridColumnNumberCorrection.
                        rangeUName = Me.ColumnCollection((colstart - GridColumnNumberCorrection).ToString)
                        ' An empty unique name means no target header for this position, so the
                        ' column stays where it is.
                        If rangeUName = "" Then
                            Continue For
                        End If
                        currentHeader = ""
                        ' Only a Heirarchy or a MemberProperty yields a unique name. A header cell
                        ' without user data is skipped, and any other type leaves currentHeader
                        ' empty, so that column is searched for.
                        If Not CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(FixedRowCount - 1, colstart) Is Nothing Then
                            If CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(FixedRowCount - 1, colstart).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) Then
                                currentHeader = CType(CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(FixedRowCount - 1, colstart), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy).UniqueName
                            ElseIf CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(FixedRowCount - 1, colstart).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.MemberProperty) Then
                                currentHeader = CType(CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(FixedRowCount - 1, colstart), Microsoft.AnalysisServices.AdomdClient.MemberProperty).UniqueName
                            End If
                            If rangeUName <> currentHeader Then
                                resindex = -1
                                ' Searches the same column range for the first column whose
                                ' last-header unique name equals the wanted one. resindex stays -1
                                ' when none matches.
                                For ccount = 0 + GridColumnNumberCorrection To Me.ColumnCollection.Count + GridColumnNumberCorrection - 1
                                    summaryrow = ""
                                    If Not CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(FixedRowCount - 1, ccount) Is Nothing Then
                                        If CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(FixedRowCount - 1, ccount).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) Then
                                            summaryrow = CType(CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(FixedRowCount - 1, ccount), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy).UniqueName
                                        ElseIf CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(FixedRowCount - 1, ccount).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.MemberProperty) Then
                                            summaryrow = CType(CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).GetUserData(FixedRowCount - 1, ccount), Microsoft.AnalysisServices.AdomdClient.MemberProperty).UniqueName
                                        End If
                                        If summaryrow = rangeUName Then
                                            resindex = ccount
                                            Exit For
                                        End If
                                    End If
                                Next

                                If resindex <> -1 AndAlso resindex > -1 Then
                                    ' Moving a column shifts the columns in between by one, and
                                    ' positions are filled left to right. For example, with
                                    ' correction 2, ColumnCollection {"0":"A","1":"B"} and headers
                                    ' B,A in columns 2 and 3: the first pass moves column 3 to
                                    ' column 2, giving A,B, and the second pass finds B already in
                                    ' place.
                                    CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).Cols.Item(resindex).Move(colstart)
                                End If
                            End If
                        End If
                    Next
                End If

            Catch ex As System.Exception
            End Try
        End Sub


        ''' <summary>
        ''' Fills a row-number column, whose position depends on DoIHaveColNumbers and DisplayMode,
        ''' and then sets the grid's fixed column count to GridColumnNumberCorrection.
        ''' </summary>
        Private Sub SetTableExtendedTableProperties_SetRowNumbers(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
            Try

                '------------------------------------------
                'Sorszámozás fejléce
                '------------------------------------------

                Dim bIsRowNumberEmpty As Boolean
                Dim rowstart As Integer
                Dim rowcount As Integer
                Dim rowNumberText As String
                Dim colIndex As Integer
                Dim colStart As Integer
                Dim tempCellStyle As C1.Win.C1FlexGrid.CellStyle
                Dim rowStyle As C1.Win.C1FlexGrid.CellStyle
                Dim tempCellStyle2 As C1.Win.C1FlexGrid.CellStyle

                tempCellStyle = Me.StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
                tempCellStyle2 = Me.StyleFixedCol(MyGridControl, "TableRowHeaderStyle")
                rowStyle = Me.StyleFixedCol(MyGridControl, "TableExtraColumnHeaderStyle")
                colStart = 0

                ' One extra leading column when DoIHaveColNumbers is true, so the row numbers move
                ' one column to the right.
                If Me.DoIHaveColNumbers Then
                    colStart = colStart + 1
                End If

                colIndex = 0 + colStart

                ' GraphModeTable adds one more column. For example, with DoIHaveColNumbers true in
                ' GraphModeTable, colIndex is 2; with neither, it is 0.
                If DisplayMode = DisplayModeEnum.GraphModeTable Then
                    colIndex = colIndex + 1
                End If


                ' Marks the last header row of the row-number column with "RWNH".
                CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).SetUserData(Me.mvarFixedRowCount - 1, colIndex, "RWNH")

                ' sorszámozás
                rowcount = 1
                rowNumberText = ""
                bIsRowNumberEmpty = False

                ' The header rows of the number column get the row-header style.
                For rowstart = 0 To Me.mvarFixedRowCount - 1
                    CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).SetCellStyle(rowstart, colIndex, tempCellStyle2)
                Next

                ' sorszámozás
                For rowstart = Me.mvarFixedRowCount To Me.mvarFixedRowCount + Me.mvarRowCount - 1
                    ' Numbers start at 1 on the first data row. With 2 header rows and 3 data
                    ' rows, grid rows 2, 3 and 4 show "1", "2" and "3".
                    CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).SetCellStyle(rowstart, colIndex, tempCellStyle)
                    CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).Item(rowstart, colIndex) = rowcount.ToString
                    rowcount = rowcount + 1

                Next

                'Summary
                If mvarSumRowCount > 0 Then
                    ' Summary rows get no number: they receive blank text and the extra-column
                    ' style.
                    For rowstart = mvarFixedRowCount + mvarRowCount To mvarFixedRowCount + mvarRowCount + mvarSumRowCount - 1
                        CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).SetCellStyle(rowstart, colIndex, rowStyle)
                        CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).Item(rowstart, colIndex) = ""
                    Next
                End If

                ' Both branches set the same count, so the leading GridColumnNumberCorrection
                ' columns become the grid's fixed columns in every display mode.
                If DisplayMode = DisplayModeEnum.GraphModeTable Then
                    CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).Cols.Fixed = Me.GridColumnNumberCorrection
                Else
                    CType(MyGridControl, C1.Win.C1FlexGrid.C1FlexGridBase).Cols.Fixed = Me.GridColumnNumberCorrection
                End If

            Catch ex As System.Exception
            End Try
        End Sub


#End Region

#End Region

    End Class

End Namespace
