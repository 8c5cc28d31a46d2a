' Applies formatting and sizing to a C1FlexGrid that shows this table result. DisplayTextAngleFast
' finds the header column (row axis) or header row (column axis) whose ADOMD member belongs to a
' given hierarchy. It builds or reuses a named cell style from a semicolon-separated format string
' and stamps that style along the header line. The other methods set header word wrap, replay
' stored row heights and column widths, switch clipboard and draw modes, and type header columns
' as strings. All of them read class state such as mvarFixedRowCount, mvarFixedColumnCount,
' RowCount and mvarSelectedCube, so they assume the grid already holds its headers and user data.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.Interface
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Orion
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.Interfaces
Imports GarroTix.CP3.Expressions

Imports GarroTix.Common.Tooltips

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult

        ''' <summary>
        ''' Styles one hierarchy's headers from hierarchyFormatString, for example
        ''' "TextDirection:UP;ForeColor:-65536;Bold:YES". When IsRow is True it scans the fixed
        ''' columns of grid row mvarFixedRowCount, the first non-fixed row. Otherwise it scans the
        ''' fixed rows of column FixedColumnCount. A header matches when its Member's level
        ''' resolves, through mvarSelectedCube, to a hierarchy whose UniqueName equals that of hh.
        ''' Only the first match is styled, and nothing changes when no header matches.
        ''' </summary>
        Private Sub DisplayTextAngleFast(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal hh As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy, ByVal IsRow As Boolean, ByVal hierarchyFormatString As String, Optional ByVal MyIncludeData As Boolean = False)
            Dim myHierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
            Dim isBold As Boolean = False
            Dim isItalic As Boolean = False
            Dim isUnderline As Boolean = False
            Dim myHierarchyHeaderStyle As C1.Win.C1FlexGrid.CellStyle
            Dim mystringContent As String = ""

            Dim myCorrectedColumnRow As Integer = -1
            Dim HierarchyRowIndex As Integer = -1
            ' Both branches stop here when there is no column axis, including the row-axis branch.
            If mvarColumnAxis Is Nothing Then Exit Sub


            ' With no fixed rows there are no header rows to inspect, so the method returns before
            ' touching the grid.
            If mvarFixedRowCount < 1 Then Exit Sub


            With MyGridControl

                ' Repainting is switched off before the styles and per-cell SetCellStyle calls
                ' below are changed.
                .Redraw = False
                If IsRow Then
                    For i = 0 To mvarFixedColumnCount - 1
                        mystringContent = ""
                        ' Only user data that is an AdomdClient Member can be mapped to a
                        ' hierarchy. Empty cells and other types, such as marker strings, are
                        ' skipped.
                        If Not .GetUserData(mvarFixedRowCount, i) Is Nothing Then
                            If .GetUserData(mvarFixedRowCount, i).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                                ' The member's LevelName is resolved to a Level of the selected
                                ' cube, and the comparison uses that level's hierarchy.
                                Dim myLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = mvarSelectedCube.GetLevelFromString(CType(.GetUserData(mvarFixedRowCount, i), Microsoft.AnalysisServices.AdomdClient.Member).LevelName)
                                myHierarchy = myLevel.Heirarchy
                                If myHierarchy.UniqueName = hh.UniqueName Then
                                    HierarchyRowIndex = i
                                End If
                            End If
                        End If
                        ' HierarchyRowIndex holds the matched fixed column in this branch. It is
                        ' set only once, because the Exit For at the end of this block leaves the
                        ' scan.
                        If HierarchyRowIndex > -1 Then
                            Dim myHierarchyColumnHeaderStyle As C1.Win.C1FlexGrid.CellStyle
                            ' The shared column-header style is used as the template when it
                            ' exists. Otherwise the template is whatever style the matched header
                            ' cell already has.
                            If Not .Styles.Item("TableColumnHeaderStyle") Is Nothing Then
                                myHierarchyColumnHeaderStyle = .Styles.Item("TableColumnHeaderStyle")
                            Else
                                myHierarchyColumnHeaderStyle = .GetCellStyle(mvarFixedRowCount, HierarchyRowIndex)
                            End If

                            ' The style name is the prefix plus the upper-cased hierarchy unique
                            ' name, with a double underscore in this row-axis branch and a single
                            ' underscore in the column-axis branch. So "[Date].[Year]" becomes
                            ' "This_ATTRIBUTE_HIERARCHY_STYLE__[DATE].[YEAR]" here, and the two
                            ' axes never share a style. An existing style is reused, so settings
                            ' from earlier calls stay unless a token below overwrites them.
                            If Not .Styles.Item("This_ATTRIBUTE_HIERARCHY_STYLE__" & hh.UniqueName.ToUpper) Is Nothing Then
                                myHierarchyHeaderStyle = .Styles.Item("This_ATTRIBUTE_HIERARCHY_STYLE__" & hh.UniqueName.ToUpper)
                            Else
                                myHierarchyHeaderStyle = .Styles.Add("This_ATTRIBUTE_HIERARCHY_STYLE__" & hh.UniqueName.ToUpper, myHierarchyColumnHeaderStyle)
                                If Not .Styles.Item("This_ATTRIBUTE_HIERARCHY_STYLE__" & hh.UniqueName.ToUpper).Font Is Nothing Then
                                End If

                            End If
                            If myHierarchyHeaderStyle Is Nothing Then
                                Exit Sub
                            End If
                            ' Each token has the form "Key:Value". The key test is case-sensitive,
                            ' and a token with an unknown key is ignored.
                            Dim result() As String = Split(hierarchyFormatString, ";")

                            If result.Length < 1 Then Exit Sub

                            Dim myZoomItemValue As String = ""
                            ' A later token overrides an earlier one for TextDirection and the
                            ' colours. The font flags only ever switch from False to True within
                            ' one call.
                            For Each s As String In result
                                myZoomItemValue = ""
                                If s.StartsWith("TextDirection:") Then
                                    ' The prefix is removed with a binary, case-sensitive Replace.
                                    ' The remaining value must then match exactly, so "up" or "Up"
                                    ' changes nothing.
                                    myZoomItemValue = Replace(s, "TextDirection:", "", 1, -1, CompareMethod.Binary)
                                    ' Vertical text is centred both ways. Horizontal text is
                                    ' left-aligned in this branch but centred in the column-axis
                                    ' branch.
                                    If myZoomItemValue = "UP" Then
                                        myHierarchyHeaderStyle.TextDirection = C1.Win.C1FlexGrid.TextDirectionEnum.Up
                                        myHierarchyHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter

                                    ElseIf myZoomItemValue = "HORIZONTAL" Then
                                        myHierarchyHeaderStyle.TextDirection = C1.Win.C1FlexGrid.TextDirectionEnum.Normal
                                        myHierarchyHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                                    ElseIf myZoomItemValue = "DOWN" Then
                                        myHierarchyHeaderStyle.TextDirection = C1.Win.C1FlexGrid.TextDirectionEnum.Down
                                        myHierarchyHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter

                                    End If
                                ElseIf s.StartsWith("ForeColor:") Then
                                    myZoomItemValue = Replace(s, "ForeColor:", "", 1, -1, CompareMethod.Binary)
                                    ' CInt parses the value as a packed 32-bit ARGB integer. For
                                    ' example, -65536 is 0xFFFF0000, which gives opaque red, while
                                    ' 255 gives blue with zero alpha. A non-numeric or
                                    ' out-of-range value throws, the exception is swallowed, and
                                    ' the current colour stays.
                                    Try
                                        Dim vv As Integer = CInt(myZoomItemValue)
                                        Dim cc As Color = Color.FromArgb(vv)
                                        myHierarchyHeaderStyle.ForeColor = cc
                                    Catch ex As Exception
                                    End Try
                                ElseIf s.StartsWith("BackColor:") Then
                                    myZoomItemValue = Replace(s, "BackColor:", "", 1, -1, CompareMethod.Binary)
                                    Try
                                        Dim vv As Integer = CInt(myZoomItemValue)
                                        Dim cc As Color = Color.FromArgb(vv)
                                        myHierarchyHeaderStyle.BackColor = cc
                                    Catch ex As Exception
                                    End Try
                                ElseIf s.StartsWith("Bold:") Then
                                    ' Only the exact value "YES" sets a flag. "NO" or anything
                                    ' else leaves it as it was.
                                    myZoomItemValue = Replace(s, "Bold:", "", 1, -1, CompareMethod.Binary)
                                    If myZoomItemValue = "YES" Then
                                        isBold = True
                                    End If
                                ElseIf s.StartsWith("Italic:") Then
                                    myZoomItemValue = Replace(s, "Italic:", "", 1, -1, CompareMethod.Binary)
                                    If myZoomItemValue = "YES" Then
                                        isItalic = True
                                    End If
                                ElseIf s.StartsWith("Underline:") Then
                                    myZoomItemValue = Replace(s, "Underline:", "", 1, -1, CompareMethod.Binary)
                                    If myZoomItemValue = "YES" Then
                                        isUnderline = True
                                    End If

                                End If
                            Next
                            ' The three collected flags are passed to SetFontStyle together, once,
                            ' and the style it returns is the one applied to the cells.
                            myHierarchyHeaderStyle = SetFontStyle(myHierarchyHeaderStyle, isBold, isUnderline, isItalic)
                            ' The style covers every data and summary row in the matched header
                            ' column. For example, FixedRowCount 2, RowCount 10 and SumRowCount 1
                            ' style rows 2 through 12.
                            For ii As Integer = FixedRowCount To FixedRowCount + Me.RowCount + Me.SumRowCount - 1
                                .SetCellStyle(ii, HierarchyRowIndex, myHierarchyHeaderStyle)
                            Next
                            ' Only the first matching header column receives the style.
                            Exit For
                        End If
                    Next
                Else
                    ' In the column-axis branch the scan runs down the fixed rows at the first
                    ' data column, FixedColumnCount. Here HierarchyRowIndex really does hold a row
                    ' index.
                    For i = 0 To mvarFixedRowCount - 1
                        mystringContent = ""
                        If Not .GetUserData(i, FixedColumnCount) Is Nothing Then
                            If .GetUserData(i, FixedColumnCount).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                                Dim myLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = mvarSelectedCube.GetLevelFromString(CType(.GetUserData(i, FixedColumnCount), Microsoft.AnalysisServices.AdomdClient.Member).LevelName)
                                myHierarchy = myLevel.Heirarchy
                                If myHierarchy.UniqueName = hh.UniqueName Then
                                    HierarchyRowIndex = i
                                End If
                            End If
                        End If
                        If HierarchyRowIndex > -1 Then

                            Dim myHierarchyRowHeaderStyle As C1.Win.C1FlexGrid.CellStyle
                            ' The row-axis counterpart of the template choice is used here: the
                            ' shared row-header style when it exists, otherwise the matched cell's
                            ' own style.
                            If Not .Styles.Item("TableRowHeaderStyle") Is Nothing Then
                                myHierarchyRowHeaderStyle = .Styles.Item("TableRowHeaderStyle")
                            Else
                                myHierarchyRowHeaderStyle = .GetCellStyle(HierarchyRowIndex, FixedColumnCount)
                            End If

                            ' This name uses a single underscore, which keeps it apart from the
                            ' row-axis style for the same hierarchy.
                            If Not .Styles.Item("This_ATTRIBUTE_HIERARCHY_STYLE_" & hh.UniqueName.ToUpper) Is Nothing Then
                                myHierarchyHeaderStyle = .Styles.Item("This_ATTRIBUTE_HIERARCHY_STYLE_" & hh.UniqueName.ToUpper)
                            Else
                                myHierarchyHeaderStyle = .Styles.Add("This_ATTRIBUTE_HIERARCHY_STYLE_" & hh.UniqueName.ToUpper, myHierarchyRowHeaderStyle)
                            End If
                            If myHierarchyHeaderStyle Is Nothing Then
                                Exit Sub
                            End If
                            Dim result() As String = Split(hierarchyFormatString, ";")

                            If result.Length < 1 Then Exit Sub

                            Dim myZoomItemValue As String = ""
                            For Each s As String In result
                                myZoomItemValue = ""
                                If s.StartsWith("TextDirection:") Then
                                    myZoomItemValue = Replace(s, "TextDirection:", "", 1, -1, CompareMethod.Binary)
                                    If myZoomItemValue = "UP" Then
                                        myHierarchyHeaderStyle.TextDirection = C1.Win.C1FlexGrid.TextDirectionEnum.Up
                                        myHierarchyHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter

                                    ElseIf myZoomItemValue = "HORIZONTAL" Then
                                        myHierarchyHeaderStyle.TextDirection = C1.Win.C1FlexGrid.TextDirectionEnum.Normal
                                        myHierarchyHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                                    ElseIf myZoomItemValue = "DOWN" Then
                                        myHierarchyHeaderStyle.TextDirection = C1.Win.C1FlexGrid.TextDirectionEnum.Down
                                        myHierarchyHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                                    End If

                                ElseIf s.StartsWith("ForeColor:") Then
                                    myZoomItemValue = Replace(s, "ForeColor:", "", 1, -1, CompareMethod.Binary)
                                    Try
                                        Dim vv As Integer = CInt(myZoomItemValue)
                                        Dim cc As Color = Color.FromArgb(vv)
                                        myHierarchyHeaderStyle.ForeColor = cc
                                    Catch ex As Exception
                                    End Try
                                ElseIf s.StartsWith("BackColor:") Then
                                    myZoomItemValue = Replace(s, "BackColor:", "", 1, -1, CompareMethod.Binary)
                                    Try
                                        Dim vv As Integer = CInt(myZoomItemValue)
                                        Dim cc As Color = Color.FromArgb(vv)
                                        myHierarchyHeaderStyle.BackColor = cc
                                    Catch ex As Exception
                                    End Try
                                ElseIf s.StartsWith("Bold:") Then
                                    myZoomItemValue = Replace(s, "Bold:", "", 1, -1, CompareMethod.Binary)
                                    If myZoomItemValue = "YES" Then
                                        isBold = True
                                    End If
                                ElseIf s.StartsWith("Italic:") Then
                                    myZoomItemValue = Replace(s, "Italic:", "", 1, -1, CompareMethod.Binary)
                                    If myZoomItemValue = "YES" Then
                                        isItalic = True
                                    End If
                                ElseIf s.StartsWith("Underline:") Then
                                    myZoomItemValue = Replace(s, "Underline:", "", 1, -1, CompareMethod.Binary)
                                    If myZoomItemValue = "YES" Then
                                        isUnderline = True
                                    End If

                                End If
                            Next
                            ' The flags and style are combined the same way as in the row-axis
                            ' branch.
                            myHierarchyHeaderStyle = SetFontStyle(myHierarchyHeaderStyle, isBold, isUnderline, isItalic)
                            ' The style runs along the matched header row across all data and
                            ' summary columns. For example, FixedColumnCount 1, ColumnCount 5 and
                            ' SumColumnCount 0 style columns 1 through 5.
                            For ii As Integer = FixedColumnCount To FixedColumnCount + Me.ColumnCount + Me.SumColumnCount - 1
                                .SetCellStyle(HierarchyRowIndex, ii, myHierarchyHeaderStyle)
                            Next
                            Exit For
                        End If
                    Next
                End If

            End With
        End Sub
        ''' <summary>
        ''' Word wrap is turned on only when SetWrap is exactly "TRUE". Any other text, including
        ''' "True", turns it off. The method changes the styles named TableRowHeaderStyle and
        ''' TableExtraRowHeaderStyle.
        ''' </summary>
        Public Sub SetColumnWrap(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal SetWrap As String)
            Dim myHierarchyRowHeaderStyle As C1.Win.C1FlexGrid.CellStyle = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
            Dim myHierarchyRowKeysHeaderStyle As C1.Win.C1FlexGrid.CellStyle = StyleFixedCol(MyGridControl, "TableRowHeaderStyle")
            Dim myHierarchyColumnHeaderStyle As C1.Win.C1FlexGrid.CellStyle = StyleFixedCol(MyGridControl, "TableExtraColumnHeaderStyle")
            Dim tostrap As Boolean = False
            If SetWrap = "TRUE" Then tostrap = True
            ' Styles are matched by exact name across the whole collection, so a style missing
            ' from the grid is simply left unchanged.
            For Each tyle As C1.Win.C1FlexGrid.CellStyle In MyGridControl.Styles
                If tyle.Name = "TableRowHeaderStyle" Then
                    tyle.WordWrap = tostrap
                ElseIf tyle.Name = "TableExtraRowHeaderStyle" Then
                    tyle.WordWrap = tostrap
                End If
            Next

        End Sub
        ''' <summary>
        ''' This mirrors SetColumnWrap but targets TableColumnHeaderStyle and
        ''' TableExtraColumnHeaderStyle. It uses the same exact "TRUE" test.
        ''' </summary>
        Public Sub SetRowWrap(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal SetWrap As String)
            Dim myHierarchyRowHeaderStyle As C1.Win.C1FlexGrid.CellStyle = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
            Dim myHierarchyRowKeysHeaderStyle As C1.Win.C1FlexGrid.CellStyle = StyleFixedCol(MyGridControl, "TableRowHeaderStyle")
            Dim myHierarchyColumnHeaderStyle As C1.Win.C1FlexGrid.CellStyle = StyleFixedCol(MyGridControl, "TableExtraColumnHeaderStyle")
            Dim tostrap As Boolean = False
            If SetWrap = "TRUE" Then tostrap = True
            For Each tyle As C1.Win.C1FlexGrid.CellStyle In MyGridControl.Styles
                If tyle.Name = "TableColumnHeaderStyle" Then
                    tyle.WordWrap = tostrap
                ElseIf tyle.Name = "TableExtraColumnHeaderStyle" Then
                    tyle.WordWrap = tostrap
                End If
            Next

        End Sub
        ''' <summary>
        ''' Replays stored heights from RowHeightCollection, where each key is a result row index
        ''' and each value is a pixel height. The grid row is key plus GridRowNumberCorrection. For
        ''' example, key 3 with correction 2 sets grid row 5, and it is skipped if the grid has only
        ''' five rows (0 to 4).
        ''' </summary>
        Public Sub SetHeaderRowHeight(ByRef mygridcontrol As C1.Win.C1FlexGrid.C1FlexGrid, ByVal TurnOn As Boolean)
            If RowHeightCollection.Count > 0 Then
                ' Any exception ends the replay silently, and entries not yet applied are dropped.
                Try
                    For Each myColumnWidth As KeyValuePair(Of Integer, Integer) In RowHeightCollection
                        If myColumnWidth.Key + GridRowNumberCorrection > mygridcontrol.Rows.Count - 1 Then
                        Else
                            If Not mygridcontrol.Rows.Item(myColumnWidth.Key + GridRowNumberCorrection) Is Nothing Then
                                mygridcontrol.Rows.Item(myColumnWidth.Key + GridRowNumberCorrection).Height = CInt(myColumnWidth.Value)
                            Else
                            End If
                        End If
                    Next

                Catch ex As Exception

                End Try
            End If
            ' The extended row-height routine runs after the stored heights have been replayed. It
            ' runs only when TurnOn is set and DoWeHaveRowheight is true.
            If TurnOn Then
                If DoWeHaveRowheight Then
                    SetTableExtendedTableProperties_SetRowHeight(mygridcontrol)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Replays ColumnWidthCollection the same way, offsetting each key by FixedColumnCount. For
        ''' example, key 0 with two fixed columns sizes grid column 2. Keys beyond the last column
        ''' are skipped, and any exception stops the loop silently.
        ''' </summary>
        Public Sub SetColumnsWidth(ByRef mygridcontrol As C1.Win.C1FlexGrid.C1FlexGrid, ByVal TurnOn As Boolean)

            If ColumnWidthCollection.Count > 0 Then
                Try
                    For Each myColumnWidth As KeyValuePair(Of Integer, Integer) In ColumnWidthCollection
                        If myColumnWidth.Key + FixedColumnCount > mygridcontrol.Cols.Count - 1 Then
                        Else
                            If Not mygridcontrol.Cols.Item(myColumnWidth.Key + FixedColumnCount) Is Nothing Then
                                mygridcontrol.Cols(myColumnWidth.Key + FixedColumnCount).Width = CInt(myColumnWidth.Value)
                            Else
                            End If
                        End If
                    Next

                Catch ex As Exception

                End Try
            End If
        End Sub
        ''' <summary>
        ''' When on, the grid handles copy and paste itself and copies cell data without formatting.
        ''' When off, clipboard handling is disabled and the copy mode is set to exclude hidden
        ''' cells.
        ''' </summary>
        Private Sub SetGridClipBoard(ByRef mygridcontrol As C1.Win.C1FlexGrid.C1FlexGrid, ByVal TurnOn As Boolean)
            If TurnOn Then
                mygridcontrol.AutoClipboard = True
                mygridcontrol.ClipboardCopyMode = C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataOnly
            Else
                mygridcontrol.AutoClipboard = False
                mygridcontrol.ClipboardCopyMode = C1.Win.C1FlexGrid.ClipboardCopyModeEnum.ExcludeHidden
            End If
        End Sub
        ''' <summary>
        ''' Plan view uses standard painting. Every other results mode switches to OwnerDraw, which
        ''' makes the grid raise its owner-draw cell event so the cells can be custom painted.
        ''' </summary>
        Public Sub ShowBarsOnTheGrid(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
            If ResultsMode = GridResultsModeEnum.PlanView Then
                MyGridControl.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.Normal
            Else
                MyGridControl.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw
            End If
        End Sub
        Public Property ZoomActual() As Single
            Get
                Return mvarZoomActual
            End Get
            Set(ByVal value As Single)
                mvarZoomActual = value
            End Set
        End Property
        Public Property ZoomPrevious() As Single
            Get
                Return mvarZoomPrevious
            End Get
            Set(ByVal value As Single)
                mvarZoomPrevious = value
            End Set
        End Property
        ''' <summary>
        ''' Searches the last fixed row, from column 0 through FixedColumnCount inclusive, for
        ''' string user data equal to "RWNH". It returns the first such column, or -1 when none is
        ''' found.
        ''' </summary>
        Private Function Find_RowNumbersColumns(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid) As Integer
            Find_RowNumbersColumns = -1
            For mytestColumn As Integer = 0 To Me.FixedColumnCount
                If Not MyGridControl.GetUserData(FixedRowCount - 1, mytestColumn) Is Nothing Then
                    If MyGridControl.GetUserData(FixedRowCount - 1, mytestColumn).GetType Is GetType(String) Then
                        If CStr(MyGridControl.GetUserData(FixedRowCount - 1, mytestColumn)) = "RWNH" Then
                            Return mytestColumn
                        End If
                    End If
                End If
            Next
        End Function
        ''' <summary>
        ''' Sets the DataType of the fixed header columns to String, which affects how the grid
        ''' treats their values in operations such as filtering and sorting.
        ''' </summary>
        Public Sub SetRowHeadersFilterType(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
            Dim RowNumbersIndex As Integer = 0
            If DoIHaveRowNumbers Then
                ' When the marker column is not found, RowNumbersIndex becomes -1 and the loop
                ' below starts at column 0. When the marker is found at 0 with three fixed
                ' columns, columns 1 and 2 are typed.
                RowNumbersIndex = Find_RowNumbersColumns(MyGridControl)
                If RowNumbersIndex > -1 Then

                End If
                For iii As Integer = RowNumbersIndex + 1 To mvarFixedColumnCount - 1
                    If iii <> RowNumbersIndex Then
                        CType(MyGridControl.Cols.Item(iii), C1.Win.C1FlexGrid.RowCol).DataType = GetType(String)
                    End If
                Next
            Else
                ' Without row numbers, every fixed column from 0 to mvarFixedColumnCount - 1
                ' becomes a string column.
                For iii As Integer = 0 To mvarFixedColumnCount - 1
                    CType(MyGridControl.Cols.Item(iii), C1.Win.C1FlexGrid.RowCol).DataType = GetType(String)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Creates the three named style collections on first use. It then walks every grid style,
        ''' adding it by name to StalesCollectionA1 and then doubling its font size while keeping
        ''' the family and font style. For example, a 9 pt font becomes 18 pt. Any exception ends
        ''' the walk silently, and styles not yet reached keep their size.
        ''' </summary>
        Private Sub ChangeSize(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
            Try
                If StalesCollectionA1 Is Nothing Then StalesCollectionA1 = New C1.Win.C1FlexGrid.CellStyleCollection("pero1")
                If StalesCollectionA2 Is Nothing Then StalesCollectionA2 = New C1.Win.C1FlexGrid.CellStyleCollection("pero2")
                If StalesCollectionA3 Is Nothing Then StalesCollectionA3 = New C1.Win.C1FlexGrid.CellStyleCollection("pero3")
                Dim mystyl As C1.Win.C1FlexGrid.CellStyle
                For i As Integer = 0 To MyGridControl.Styles.Count - 1
                    mystyl = MyGridControl.Styles.Item(i)
                    StalesCollectionA1.Add(MyGridControl.Styles.Item(i).Name, MyGridControl.Styles.Item(i))
                    ' Styles without their own font are skipped, so their size is left as it is.
                    If Not MyGridControl.Styles.Item(i).Font Is Nothing Then
                        MyGridControl.Styles.Item(i).Font = New Drawing.Font(MyGridControl.Styles.Item(i).Font.FontFamily, MyGridControl.Styles.Item(i).Font.Size * 2, MyGridControl.Styles.Item(i).Font.Style)
                    End If

                Next

                Dim k As Integer = 0
            Catch ex As Exception

            End Try
        End Sub
    End Class

End Namespace
