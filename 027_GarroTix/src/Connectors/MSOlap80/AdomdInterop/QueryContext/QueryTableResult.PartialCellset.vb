' Renders an ADOMD.NET cellset into a C1FlexGrid. Column-axis tuples become the fixed header rows,
' row-axis tuples become the fixed header columns, and cell values fill the data area. Each header
' member gets a caption prefixed from its resolved level, optional truncation, an optional icon
' and collected member properties, and is stored as cell user data. The dimension-name pass later
' reads these members back to label the last fixed row with hierarchy names. The data fill is
' chosen by axis count and server type. It counts cells per measure and applies measure, exception
' or KPI styling before averages are computed; failures are reported as property-changed
' notifications instead of being thrown.
#Region " Imports "

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports Cell = Microsoft.AnalysisServices.AdomdClient.Cell
Imports Member = Microsoft.AnalysisServices.AdomdClient.Member
Imports Position = Microsoft.AnalysisServices.AdomdClient.Position
Imports PositionCollection = Microsoft.AnalysisServices.AdomdClient.PositionCollection
Imports MemberCollection = Microsoft.AnalysisServices.AdomdClient.MemberCollection

#End Region

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult

#Region " Methods "

        ''' <summary>
        ''' Fills the grid from the current cellset. Column-axis members go into the fixed rows,
        ''' row-axis members into the fixed columns, and cells into the data area. Without
        ''' MyImageList16Olap no header images are set, and without both KPI lists KPI values are
        ''' shown as values.
        ''' </summary>
        Protected Friend Overridable Overloads Sub DisplayPartialCellset(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
                Optional ByVal MyResultsModeEnum As GridResultsModeEnum = GridResultsModeEnum.GridResultsMode_Table, Optional ByRef MyImageList16KPI As System.Windows.Forms.ImageList = Nothing, Optional ByRef MyImageList32KPI As System.Windows.Forms.ImageList = Nothing, Optional ByRef MyImageList16Olap As System.Windows.Forms.ImageList = Nothing)
            ' This early return comes before the timer and the tail of the method, so display
            ' time, sum counts and results mode keep their previous values on this path.
            If IsItExcelTest Then
                ' The Excel variant receives every argument unchanged, including all three image
                ' lists. Because of the Return, none of the grid work, notifications or counter
                ' resets below run on this path.
                DisplayPartialCellset_Excel(MyGridControl, MyResultsModeEnum, MyImageList16KPI, MyImageList32KPI, MyImageList16Olap)
                Return
            End If
            Dim MemberName As String = ""

            ' The start time is kept as raw ticks in the same field that finally holds elapsed
            ' seconds. Until the last line of the method converts it, the field must not be read
            ' as a duration.
            mvarQueryDisplayTime = Now().Ticks

            ' Everything from grid preparation to the Results_Displayed notification is inside
            ' this Try. A failure part-way therefore leaves whatever header and data cells were
            ' already written in the grid.
            Try
                ' This clears any earlier sort column so it is not carried into the new layout,
                ' which has sorting disabled further down.
                mvarLastSortedCol = -1

                Dim ColHeaderStyle As C1.Win.C1FlexGrid.CellStyle
                Dim RowHeaderStyle As C1.Win.C1FlexGrid.CellStyle

                PrepareFastGrid(MyGridControl)

                ' RowHeaderStyle, from StyleFixedRow, is later put on the column-axis member cells
                ' in the fixed rows and on the corner block. ColHeaderStyle, from StyleFixedCol,
                ' goes on the row-axis member cells in the fixed columns. The names therefore
                ' follow the fixed rows and columns, not the axes.
                RowHeaderStyle = StyleFixedRow(MyGridControl, "TableRowHeaderStyle")
                ColHeaderStyle = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")

                Dim DataStyle As C1.Win.C1FlexGrid.CellStyle
                ' DataStyle is the starting style for every data cell. Only the multi-axis paths
                ' replace it per cell with a measure or exception style; the one-axis path always
                ' applies DataStyle unchanged.
                DataStyle = StyleData(MyGridControl, "DataStyle")

                Dim WithMemberPresent As Boolean = False
                Dim WithMeasurePresent As Boolean = False
                ' CellPropertyToDisplay is assigned only after both header passes. It is then
                ' passed unchanged to every GetCellValue call in all data paths.
                Dim CellPropertyToDisplay As String

                ' The WITH-member flags stay False unless a WITH clause exists and at least one
                ' member was extracted. Header icons depend on WithMemberPresent.
                If (Me.WithClause <> "") Then
                    ' QueryWithMembers is read immediately after this call. Extraction must
                    ' therefore happen before the count check and before any header icon is chosen
                    ' from WithMemberPresent.
                    ExtractWithMembers()

                    If (Me.QueryWithMembers.Count > 0) Then
                        WithMemberPresent = Me.QueryWithMembers.IsWithMemberPresent
                        WithMeasurePresent = Me.QueryWithMembers.IsWithMeasurePresent
                    End If
                End If

                Dim LastDimensionLevel As Level

                LastDimensionLevel = Nothing

                ' Properties from the previous result would otherwise accumulate, since every
                ' header pass only appends.
                CPTableMemberProperties.Clear()

                With MyGridControl
                    ' Redraw is kept off while cells are filled one by one and is turned back on
                    ' once the grid is complete.
                    .Redraw = False
                End With

                ' PrepareFastGridForDisplay runs once Redraw is off and before any header or data
                ' cell is written. Every Row and Column index below writes into the layout it
                ' leaves.
                PrepareFastGridForDisplay(MyGridControl)
                ' ColMemberLevel is declared outside both column-axis branches, so one cached
                ' level serves every position and member of the axis. It starts as Nothing, which
                ' forces a lookup for the first member.
                Dim ColMemberLevel As Level
                ' Without a column axis no fixed-row captions are written. The data passes still
                ' use mvarColumnCount and mvarFixedColumnCount as they stand.
                If (Not mvarColumnAxis Is Nothing) Then
                    ' The two branches lay out cells the same way. The first builds each caption
                    ' in a string and shortens it to TableRowHeaderLength before writing. The
                    ' second writes the bare caption straight into the cell and overwrites it with
                    ' the prefixed caption once a level is found.
                    If (TableRowHeaderLength > 0) Then
                        'Fill column axis...  
                        Dim Column As Integer = mvarFixedColumnCount
                        Dim CurrentPosition As Position
                        Dim Member As Member
                        Dim CellValueTextToDisplay As String
                        Dim Row As Integer
                        Dim PositionEnumerator As PositionCollection.Enumerator
                        Dim MemberEnumerator As MemberCollection.Enumerator
                        Dim CPTableMemberProperty As CPTableMemberProperty

                        CellValueTextToDisplay = ""
                        ' Column-axis layout: each position becomes one grid column starting at
                        ' mvarFixedColumnCount, and each member of the tuple takes one row
                        ' starting at 0. A two-member tuple fills rows 0 and 1. These cells use
                        ' TableRowHeaderLength and RowHeaderStyle.
                        PositionEnumerator = mvarColumnAxis.Positions.GetEnumerator
                        Do While PositionEnumerator.MoveNext
                            CurrentPosition = PositionEnumerator.Current
                            ' Row restarts at 0 for every position, so the nth member of each
                            ' tuple always lands in fixed row n, whatever position it belongs to.
                            Row = 0
                            MemberEnumerator = CurrentPosition.Members.GetEnumerator
                            Do While MemberEnumerator.MoveNext
                                Member = MemberEnumerator.Current
                                ' The bare caption is the starting text. The level prefix is added
                                ' only when the level resolves, and truncation is applied
                                ' afterwards to whatever text results.
                                CellValueTextToDisplay = Member.Caption
                                ' The level is cached across members and positions and resolved
                                ' again only when a member's level name differs. When
                                ' LevelFromUniqueName returns Nothing, the next member triggers
                                ' another lookup.
                                If (ColMemberLevel Is Nothing) Then
                                    ' The cache compares Member.LevelName with the cached level's
                                    ' UniqueName. Consecutive members on the same level therefore
                                    ' reuse one lookup instead of querying the cube again.
                                    ColMemberLevel = mvarSelectedCube.LevelFromUniqueName(Member.LevelName)
                                Else
                                    If (Not ColMemberLevel.UniqueName.Equals(Member.LevelName)) Then
                                        ColMemberLevel = mvarSelectedCube.LevelFromUniqueName(Member.LevelName)
                                    End If
                                End If
                                ' A member whose level cannot be resolved keeps its bare caption.
                                ' It gets no image and adds no member properties, because the
                                ' image step and the property step both require a resolved level.
                                If (Not ColMemberLevel Is Nothing) Then
                                    ' The level prefix is added before truncation, so it counts
                                    ' toward TableRowHeaderLength.
                                    CellValueTextToDisplay = ColMemberLevel.GetTokenSpace("· ") & CellValueTextToDisplay
                                    CellValueTextToDisplay = CellValueTextToDisplay
                                    ' Without MyImageList16Olap no header image is set. Captions,
                                    ' styles, user data and member properties are still written as
                                    ' usual.
                                    If (MyImageList16Olap IsNot Nothing) Then
                                        If (ColMemberLevel.IsMeasureLevel) Then
                                            ' The member's unique name is looked up among the
                                            ' measures of its own level. That result alone decides
                                            ' between image 30 and image 31.
                                            Dim ColMember As Measure = Nothing
                                            ColMember = ColMemberLevel.MeasureFromUniqueName(Member.UniqueName)
                                            If (ColMember IsNot Nothing) Then
                                                If (ColMember.MemberExpression = "") Then
                                                    ' The image depends on whether the measure has a
                                                    ' MemberExpression. A measure not found on its level
                                                    ' gets the same image as one with an expression.
                                                    MyGridControl.SetCellImage(Row, Column, MyImageList16Olap.Images(30))
                                                Else
                                                    MyGridControl.SetCellImage(Row, Column, MyImageList16Olap.Images(31))
                                                End If
                                            Else
                                                MyGridControl.SetCellImage(Row, Column, MyImageList16Olap.Images(31))
                                            End If
                                        ElseIf (WithMemberPresent) Then
                                            ' Non-measure members are looked up in
                                            ' QueryWithMembers by unique name. Without WITH
                                            ' members, they always get the image used for members
                                            ' not found there.
                                            If (Me.QueryWithMembers(Member.UniqueName) Is Nothing) Then
                                                MyGridControl.SetCellImage(Row, Column, MyImageList16Olap.Images(33))
                                            Else
                                                MyGridControl.SetCellImage(Row, Column, MyImageList16Olap.Images(34))
                                            End If
                                        Else
                                            MyGridControl.SetCellImage(Row, Column, MyImageList16Olap.Images(33))
                                        End If
                                    End If
                                End If
                                ' Truncation keeps the first TableRowHeaderLength characters and
                                ' appends "...". With a limit of 5, "Beverages" becomes
                                ' "Bever...", which is 8 characters in all.
                                If (CellValueTextToDisplay.Length > TableRowHeaderLength) Then
                                    ' This branch runs only when the text is longer than the
                                    ' limit, so Substring always takes exactly
                                    ' TableRowHeaderLength characters before "..." is appended.
                                    MyGridControl(Row, Column) = CellValueTextToDisplay.Substring(0, System.Math.Min(TableRowHeaderLength, CellValueTextToDisplay.Length)) & "..."
                                Else
                                    ' Text at or under the limit is written unchanged. With a
                                    ' limit of 5, "Drink" has exactly 5 characters and stays as it
                                    ' is.
                                    MyGridControl(Row, Column) = CellValueTextToDisplay
                                End If
                                MyGridControl.SetCellStyle(Row, Column, RowHeaderStyle)
                                ' The Member is stored as cell user data so the dimension-name
                                ' pass below can read it back from the grid.
                                MyGridControl.SetUserData(Row, Column, Member)
                                ' Member properties are collected only for non-measure levels that
                                ' have at least one property. There is no duplicate check, so a
                                ' member repeated across positions is added once per header cell.
                                If (Not ColMemberLevel Is Nothing _
                                        AndAlso Not ColMemberLevel.IsMeasureLevel _
                                        AndAlso Not Member.MemberProperties Is Nothing _
                                        AndAlso Member.MemberProperties.Count > 0) Then
                                    ' Each property object is built from the member and its
                                    ' resolved level. ExtractMemberProperty runs before the object
                                    ' is added, so CPTableMemberProperties only receives objects
                                    ' that have already been extracted.
                                    CPTableMemberProperty = New CPTableMemberProperty(Member, ColMemberLevel)
                                    CPTableMemberProperty.ExtractMemberProperty()
                                    CPTableMemberProperties.Add(CPTableMemberProperty)
                                End If
                                ' Row advances once per member, so a tuple of n members fills rows
                                ' 0 through n-1 of this column.
                                Row += 1
                            Loop
                            ' Column advances once per position, after all of that position's
                            ' members are written.
                            Column += 1
                        Loop
                    Else
                        'Fill column axis...  
                        Dim Column As Integer = mvarFixedColumnCount
                        Dim CurrentPosition As Position
                        Dim Member As Member
                        Dim Row As Integer
                        Dim PositionEnumerator As PositionCollection.Enumerator
                        Dim MemberEnumerator As MemberCollection.Enumerator
                        Dim CPTableMemberProperty As CPTableMemberProperty

                        PositionEnumerator = mvarColumnAxis.Positions.GetEnumerator
                        Do While PositionEnumerator.MoveNext
                            CurrentPosition = PositionEnumerator.Current
                            Row = 0
                            MemberEnumerator = CurrentPosition.Members.GetEnumerator
                            Do While MemberEnumerator.MoveNext
                                Member = MemberEnumerator.Current
                                ' The plain caption stays only when the level cannot be resolved.
                                ' Otherwise the prefixed caption replaces it.
                                MyGridControl(Row, Column) = Member.Caption
                                ' The same level cache is used here. Because ColMemberLevel is
                                ' shared, a level resolved in one position is reused by the next
                                ' position while the level names still match.
                                If (ColMemberLevel Is Nothing) Then
                                    ColMemberLevel = mvarSelectedCube.LevelFromUniqueName(Member.LevelName)
                                Else
                                    If (Not ColMemberLevel.UniqueName.Equals(Member.LevelName)) Then
                                        ColMemberLevel = mvarSelectedCube.LevelFromUniqueName(Member.LevelName)
                                    End If
                                End If
                                If (Not ColMemberLevel Is Nothing) Then
                                    ' The prefixed caption is written at full length. This branch
                                    ' runs only when TableRowHeaderLength is zero or less, so no
                                    ' truncation applies.
                                    MyGridControl(Row, Column) = ColMemberLevel.GetTokenSpace("· ") & Member.Caption
                                    If (MyImageList16Olap IsNot Nothing) Then
                                        If (ColMemberLevel.IsMeasureLevel) Then
                                            Dim ColMember As Measure = Nothing
                                            ColMember = ColMemberLevel.MeasureFromUniqueName(Member.UniqueName)
                                            If (ColMember IsNot Nothing) Then
                                                If (ColMember.MemberExpression = "") Then
                                                    MyGridControl.SetCellImage(Row, Column, MyImageList16Olap.Images(30))
                                                Else
                                                    MyGridControl.SetCellImage(Row, Column, MyImageList16Olap.Images(31))
                                                End If
                                            Else
                                                MyGridControl.SetCellImage(Row, Column, MyImageList16Olap.Images(31))
                                            End If
                                        ElseIf (WithMemberPresent) Then
                                            If (Me.QueryWithMembers(Member.UniqueName) Is Nothing) Then
                                                MyGridControl.SetCellImage(Row, Column, MyImageList16Olap.Images(33))
                                            Else
                                                MyGridControl.SetCellImage(Row, Column, MyImageList16Olap.Images(34))
                                            End If
                                        Else
                                            MyGridControl.SetCellImage(Row, Column, MyImageList16Olap.Images(33))
                                        End If
                                    End If
                                End If
                                MyGridControl.SetCellStyle(Row, Column, RowHeaderStyle)
                                ' As in the truncating branch, the Member is kept as user data on
                                ' its header cell. The same rules for images and properties
                                ' follow.
                                MyGridControl.SetUserData(Row, Column, Member)
                                If (Not ColMemberLevel Is Nothing _
                                        AndAlso Not ColMemberLevel.IsMeasureLevel _
                                        AndAlso Not Member.MemberProperties Is Nothing _
                                        AndAlso Member.MemberProperties.Count > 0) Then
                                    CPTableMemberProperty = New CPTableMemberProperty(Member, ColMemberLevel)
                                    CPTableMemberProperty.ExtractMemberProperty()
                                    CPTableMemberProperties.Add(CPTableMemberProperty)
                                End If
                                Row += 1
                            Loop
                            Column += 1
                        Loop
                    End If
                End If
                ' RowMemberLevel is separate from ColMemberLevel. The row-axis pass therefore
                ' starts with its own lookup, and its cache is not shaped by levels from the
                ' column axis.
                Dim RowMemberLevel As Level
                ' The dimension-name labelling is nested inside this check as well. Without a row
                ' axis, the last fixed row gets no hierarchy names.
                If (Not mvarRowAxis Is Nothing) Then
                    ' TableColumnHeaderLength limits row-axis captions and the dimension names
                    ' above them. TableRowHeaderLength limits column-axis captions; the two limits
                    ' are independent.
                    If (TableColumnHeaderLength > 0) Then
                        'Fill row axis...
                        Dim Row As Integer = mvarFixedRowCount
                        Dim CurrentPosition As Position
                        Dim Member As Member
                        Dim Column As Integer
                        Dim CellValueTextToDisplay As String
                        Dim PositionEnumerator As PositionCollection.Enumerator
                        Dim MemberEnumerator As MemberCollection.Enumerator
                        Dim CPTableMemberProperty As CPTableMemberProperty

                        CellValueTextToDisplay = ""
                        ' Row-axis layout: each position becomes one grid row starting at
                        ' mvarFixedRowCount, and each tuple member takes one column starting at 0.
                        ' These cells use TableColumnHeaderLength and ColHeaderStyle.
                        PositionEnumerator = mvarRowAxis.Positions.GetEnumerator
                        Do While PositionEnumerator.MoveNext
                            CurrentPosition = PositionEnumerator.Current
                            ' Column restarts at 0 for every position, so the nth member of each
                            ' row tuple always lands in fixed column n.
                            Column = 0
                            MemberEnumerator = CurrentPosition.Members.GetEnumerator
                            Do While MemberEnumerator.MoveNext
                                Member = MemberEnumerator.Current
                                CellValueTextToDisplay = Member.Caption
                                If (RowMemberLevel Is Nothing) Then
                                    RowMemberLevel = mvarSelectedCube.LevelFromUniqueName(Member.LevelName)
                                Else
                                    If (Not RowMemberLevel.UniqueName.Equals(Member.LevelName)) Then
                                        RowMemberLevel = mvarSelectedCube.LevelFromUniqueName(Member.LevelName)
                                    End If
                                End If
                                If (Not RowMemberLevel Is Nothing) Then
                                    CellValueTextToDisplay = RowMemberLevel.GetTokenSpace("· ") & CellValueTextToDisplay
                                    If (MyImageList16Olap IsNot Nothing) Then
                                        ' Measures placed on the row axis get the same images as
                                        ' on the column axis, chosen by whether the measure is
                                        ' found and whether it has a MemberExpression.
                                        If (RowMemberLevel.IsMeasureLevel) Then
                                            Dim RowMember As Measure = Nothing
                                            RowMember = RowMemberLevel.MeasureFromUniqueName(Member.UniqueName)
                                            If (RowMember IsNot Nothing) Then
                                                If (RowMember.MemberExpression = "") Then
                                                    MyGridControl.SetCellImage(Row, Column, MyImageList16Olap.Images(30))
                                                Else
                                                    MyGridControl.SetCellImage(Row, Column, MyImageList16Olap.Images(31))
                                                End If
                                            Else
                                                MyGridControl.SetCellImage(Row, Column, MyImageList16Olap.Images(31))
                                            End If
                                        ElseIf (WithMemberPresent) Then
                                            If (Me.QueryWithMembers(Member.UniqueName) Is Nothing) Then
                                                MyGridControl.SetCellImage(Row, Column, MyImageList16Olap.Images(33))
                                            Else
                                                MyGridControl.SetCellImage(Row, Column, MyImageList16Olap.Images(34))
                                            End If
                                        Else
                                            MyGridControl.SetCellImage(Row, Column, MyImageList16Olap.Images(33))
                                        End If
                                    End If
                                End If
                                ' A limit of zero or less takes the other branch, where captions
                                ' are never truncated.
                                If (CellValueTextToDisplay.Length > TableColumnHeaderLength) Then
                                    ' Truncation works as on the column axis. With a limit of 7,
                                    ' "Seattle Office" becomes "Seattle...", which is 10
                                    ' characters in all.
                                    MyGridControl(Row, Column) = CellValueTextToDisplay.Substring(0, System.Math.Min(TableColumnHeaderLength, CellValueTextToDisplay.Length)) & "..."
                                Else
                                    MyGridControl(Row, Column) = CellValueTextToDisplay
                                End If
                                MyGridControl.SetCellStyle(Row, Column, ColHeaderStyle)
                                ' The Member stored here is what the dimension-name pass reads
                                ' back. The cells it reads are the ones in row mvarFixedRowCount,
                                ' the first row-axis position.
                                MyGridControl.SetUserData(Row, Column, Member)
                                If (Not RowMemberLevel Is Nothing _
                                        AndAlso Not RowMemberLevel.IsMeasureLevel _
                                        AndAlso Not Member.MemberProperties Is Nothing _
                                        AndAlso Member.MemberProperties.Count > 0) Then
                                    CPTableMemberProperty = New CPTableMemberProperty(Member, RowMemberLevel)
                                    CPTableMemberProperty.ExtractMemberProperty()
                                    CPTableMemberProperties.Add(CPTableMemberProperty)
                                End If
                                ' Column advances once per member and Row once per position,
                                ' mirroring the column-axis pass with rows and columns swapped.
                                Column += 1
                            Loop
                            Row += 1
                        Loop
                    Else
                        'Fill row axis...
                        Dim Row As Integer = mvarFixedRowCount
                        Dim CurrentPosition As Position
                        Dim Member As Member
                        Dim Column As Integer
                        Dim PositionEnumerator As PositionCollection.Enumerator
                        Dim MemberEnumerator As MemberCollection.Enumerator
                        Dim CPTableMemberProperty As CPTableMemberProperty

                        PositionEnumerator = mvarRowAxis.Positions.GetEnumerator
                        Do While PositionEnumerator.MoveNext
                            CurrentPosition = PositionEnumerator.Current
                            Column = 0
                            MemberEnumerator = CurrentPosition.Members.GetEnumerator
                            Do While MemberEnumerator.MoveNext
                                Member = MemberEnumerator.Current
                                MyGridControl(Row, Column) = Member.Caption
                                If (RowMemberLevel Is Nothing) Then
                                    RowMemberLevel = mvarSelectedCube.LevelFromUniqueName(Member.LevelName)
                                Else
                                    If (Not RowMemberLevel.UniqueName.Equals(Member.LevelName)) Then
                                        RowMemberLevel = mvarSelectedCube.LevelFromUniqueName(Member.LevelName)
                                    End If
                                End If
                                If (Not RowMemberLevel Is Nothing) Then
                                    ' This overwrites the bare caption written a few lines above.
                                    ' The bare text survives only for members whose level lookup
                                    ' returns Nothing.
                                    MyGridControl(Row, Column) = RowMemberLevel.GetTokenSpace("· ") & Member.Caption
                                    If (MyImageList16Olap IsNot Nothing) Then
                                        If (RowMemberLevel.IsMeasureLevel) Then
                                            Dim RowMember As Measure = Nothing
                                            RowMember = RowMemberLevel.MeasureFromUniqueName(Member.UniqueName)
                                            If (RowMember IsNot Nothing) Then
                                                If (RowMember.MemberExpression = "") Then
                                                    MyGridControl.SetCellImage(Row, Column, MyImageList16Olap.Images(30))
                                                Else
                                                    MyGridControl.SetCellImage(Row, Column, MyImageList16Olap.Images(31))
                                                End If
                                            Else
                                                MyGridControl.SetCellImage(Row, Column, MyImageList16Olap.Images(31))
                                            End If
                                        ElseIf (WithMemberPresent) Then
                                            If (Me.QueryWithMembers(Member.UniqueName) Is Nothing) Then
                                                MyGridControl.SetCellImage(Row, Column, MyImageList16Olap.Images(33))
                                            Else
                                                MyGridControl.SetCellImage(Row, Column, MyImageList16Olap.Images(34))
                                            End If
                                        Else
                                            MyGridControl.SetCellImage(Row, Column, MyImageList16Olap.Images(33))
                                        End If
                                    End If
                                End If
                                MyGridControl.SetCellStyle(Row, Column, ColHeaderStyle)
                                MyGridControl.SetUserData(Row, Column, Member)
                                ' Member properties are gathered under the same conditions as on
                                ' the column axis. Row-axis and column-axis properties are added
                                ' to the same cleared collection.
                                If (Not RowMemberLevel Is Nothing _
                                        AndAlso Not RowMemberLevel.IsMeasureLevel _
                                        AndAlso Not Member.MemberProperties Is Nothing _
                                        AndAlso Member.MemberProperties.Count > 0) Then
                                    CPTableMemberProperty = New CPTableMemberProperty(Member, RowMemberLevel)
                                    CPTableMemberProperty.ExtractMemberProperty()
                                    CPTableMemberProperties.Add(CPTableMemberProperty)
                                End If
                                Column += 1
                            Loop
                            Row += 1
                        Loop
                    End If

                    ' Dimension names go into the last fixed row (Rows.Fixed - 1), one per fixed
                    ' column. Rows.Fixed must be at least 1 so that row index is not negative.
                    If (FixedColumnCount > 0 AndAlso FixedRowCount > 0) Then
                        Dim DimensionNameToDisplay As String

                        DimensionNameToDisplay = ""
                        If (Not MyGridControl.Rows Is Nothing AndAlso MyGridControl.Rows.Fixed >= 1 AndAlso Not MyGridControl.Cols Is Nothing AndAlso MyGridControl.Cols.Fixed > 0) Then
                            ' Each fixed column gets one label: column n is labelled from the nth
                            ' member of the first row-axis tuple.
                            For Column As Integer = 0 To mvarFixedColumnCount - 1
                                ' The first data row's row-header cells hold the Members written
                                ' by the row-axis fill, which starts at mvarFixedRowCount. This
                                ' lookup finds them only while Rows.Fixed equals that count.
                                If (TypeOf MyGridControl.GetUserData(MyGridControl.Rows.Fixed, Column) Is Member) Then
                                    Dim Member As Member
                                    Dim CurrentHeirarchy As Heirarchy
                                    Member = CType(MyGridControl.GetUserData(MyGridControl.Rows.Fixed, Column), Member)
                                    ' GetParentHeirarchy maps the member to its hierarchy. When it
                                    ' returns Nothing, that header cell is left without text, user
                                    ' data or image.
                                    CurrentHeirarchy = mvarSelectedCube.GetParentHeirarchy(Member)
                                    DimensionNameToDisplay = ""
                                    If (Not CurrentHeirarchy Is Nothing) Then
                                        DimensionNameToDisplay = CurrentHeirarchy.UniqueName
                                        ' Brackets are stripped from the unique name, so
                                        ' "[Product].[Category]" is shown as "Product.Category".
                                        DimensionNameToDisplay = Replace(DimensionNameToDisplay, "[", "")
                                        DimensionNameToDisplay = Replace(DimensionNameToDisplay, "]", "")

                                        ' A limit of zero or less leaves dimension names at full
                                        ' length, matching the untruncated row-axis branch.
                                        If (TableColumnHeaderLength > 0) Then
                                            ' These names sit above the row headers and share
                                            ' their limit. With a limit of 8, "Customer.Geography"
                                            ' becomes "Customer...".
                                            If (DimensionNameToDisplay.Length > TableColumnHeaderLength) Then
                                                ' As with the captions, this branch runs only for
                                                ' longer names, so exactly TableColumnHeaderLength
                                                ' characters are kept before "..." is added.
                                                DimensionNameToDisplay = DimensionNameToDisplay.Substring(0, System.Math.Min(TableColumnHeaderLength, DimensionNameToDisplay.Length)) & "..."
                                            End If
                                        End If

                                        ' The labels go into columns 0 through
                                        ' mvarFixedColumnCount-1 of the last fixed row. The
                                        ' column-axis pass left these cells empty because it
                                        ' starts at mvarFixedColumnCount, so no member caption is
                                        ' overwritten.
                                        MyGridControl(MyGridControl.Rows.Fixed - 1, Column) = DimensionNameToDisplay
                                        ' The hierarchy, not a member, is stored as user data for
                                        ' this header cell.
                                        MyGridControl.SetUserData(MyGridControl.Rows.Fixed - 1, Column, CurrentHeirarchy)

                                        If (Not MyImageList16Olap Is Nothing) Then
                                            ' A hierarchy whose unique name differs from its
                                            ' dimension's gets a hierarchy image. Otherwise the
                                            ' dimension's kind picks the image.
                                            If (CurrentHeirarchy.UniqueName.Equals(CurrentHeirarchy.Dimension.UniqueName) = False) Then
                                                ' Only APS distinguishes hierarchies by origin.
                                                ' Unknown origins share the standard-dimension
                                                ' image.
                                                If (CurrentHeirarchy.ServerType = OlapServerType.Olapserver_TypeAPS) Then
                                                    ' Each listed origin selects its own image. Any
                                                    ' other origin value falls into Case Else and gets
                                                    ' the same image as a standard dimension.
                                                    Select Case CurrentHeirarchy.HierarchyOrigin
                                                        Case HierarchyOriginEnum.Origin_DimensionCalculatedMember
                                                            MyGridControl.SetCellImage(MyGridControl.Rows.Fixed - 1, Column, MyImageList16Olap.Images(48))
                                                        Case HierarchyOriginEnum.Origin_DimensionReference
                                                            MyGridControl.SetCellImage(MyGridControl.Rows.Fixed - 1, Column, MyImageList16Olap.Images(47))
                                                        Case HierarchyOriginEnum.Origin_StandardDimension
                                                            MyGridControl.SetCellImage(MyGridControl.Rows.Fixed - 1, Column, MyImageList16Olap.Images(46))
                                                        Case Else
                                                            MyGridControl.SetCellImage(MyGridControl.Rows.Fixed - 1, Column, MyImageList16Olap.Images(46))
                                                    End Select
                                                Else
                                                    ' For any server type other than APS, a hierarchy
                                                    ' distinct from its dimension always gets image 11,
                                                    ' whatever its origin.
                                                    MyGridControl.SetCellImage(MyGridControl.Rows.Fixed - 1, Column, MyImageList16Olap.Images(11))
                                                End If
                                            Else
                                                ' Checks run in the order standard, time, measure,
                                                ' so a dimension flagged both standard and time gets
                                                ' the standard image.
                                                Select Case CurrentHeirarchy.Dimension.IsStandardDimension
                                                    Case True
                                                        MyGridControl.SetCellImage(MyGridControl.Rows.Fixed - 1, Column, MyImageList16Olap.Images(6))
                                                    Case Else
                                                        ' This test is reached only when IsStandardDimension
                                                        ' is False. A dimension flagged as none of the three
                                                        ' kinds falls through to image 6, the same image as
                                                        ' a standard dimension.
                                                        Select Case CurrentHeirarchy.Dimension.IsTimeDimension
                                                            Case True
                                                                MyGridControl.SetCellImage(MyGridControl.Rows.Fixed - 1, Column, MyImageList16Olap.Images(9))
                                                            Case Else
                                                                Select Case CurrentHeirarchy.Dimension.IsMeasureDimension
                                                                    Case True
                                                                        MyGridControl.SetCellImage(MyGridControl.Rows.Fixed - 1, Column, MyImageList16Olap.Images(10))
                                                                    Case Else
                                                                        MyGridControl.SetCellImage(MyGridControl.Rows.Fixed - 1, Column, MyImageList16Olap.Images(6))
                                                                End Select
                                                        End Select
                                                End Select
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If


                ' The cell property to show is chosen once per cellset and used for every data
                ' cell.
                CellPropertyToDisplay = CellPropertyRoutines.GetCellPropertyToDisplay(mvarCellSet)
                ' TotalQueryMeasure serves only as the variable of the reset loop below; the data
                ' paths use CurrentMeasure instead.
                Dim TotalQueryMeasure As QueryMeasure
                TotalQueryMeasure = Nothing

                ' Counts are reset before any cell is visited so statistics cover only this
                ' result.
                If Not Me.QueryMeasures Is Nothing AndAlso Me.QueryMeasures.Count > 0 Then
                    For Each TotalQueryMeasure In Me.QueryMeasures
                        TotalQueryMeasure.ResetCellCount()
                    Next

                    ' MeasuresPrepare runs after every count is reset. It is skipped entirely when
                    ' QueryMeasures is Nothing or empty.
                    MeasuresPrepare()
                End If

                ' With no axes, the cellset holds a single value, which is shown at cell (0,0).
                If (mvarCellSet.Axes.Count = 0) Then
                    ' This path sets no style and no user data and touches no measure counts. Only
                    ' the value text of the single cell is written.
                    MyGridControl(0, 0) = CellPropertyRoutines.GetCellValue(mvarCellSet(0), CellPropertyToDisplay)
                ElseIf (mvarCellSet.Axes.Count = 1) Then
                    Dim CurrentCell As Cell
                    Dim RowIndex As Integer
                    Dim ColIndex As Integer
                    Dim RowPosition As Integer
                    Dim ColPosition As Integer
                    Dim CurrentMeasure As QueryMeasure

                    RowIndex = mvarFixedRowCount
                    ' The loops run over mvarRowCount rows and mvarColumnCount columns starting at
                    ' the fixed offsets, even though the cells come from a single axis.
                    For RowPosition = 0 To mvarRowCount - 1
                        ColIndex = mvarFixedColumnCount
                        For ColPosition = 0 To mvarColumnCount - 1
                            ' With one axis, cells are addressed by column position alone, so
                            ' every grid row gets the same cells of that axis.
                            CurrentCell = mvarCellSet(ColPosition)
                            ' The value is written before any measure lookup, so the cell shows
                            ' its text even when no measure is found.
                            MyGridControl.Item(RowIndex, ColIndex) = CellPropertyRoutines.GetCellValue(CurrentCell, CellPropertyToDisplay)
                            CurrentMeasure = Nothing
                            ' A measure is looked up, typed and counted only for a non-null cell
                            ' that has a value. Unlike the multi-axis paths, a cell with an empty
                            ' value is not counted here.
                            If ((Not CurrentCell Is Nothing) AndAlso (Not CurrentCell.Value Is Nothing)) Then
                                ' GetFastQueryMeasure receives the grid and this data cell's row
                                ' and column, after the header passes have stored their Members as
                                ' user data.
                                CurrentMeasure = GetFastQueryMeasure(MyGridControl, RowIndex, ColIndex)
                                If (Not CurrentMeasure Is Nothing) Then
                                    CurrentMeasure.PrepareMeasureDataType(CurrentCell)
                                End If
                            End If
                            If (Not CurrentMeasure Is Nothing) Then
                                CurrentMeasure.IncreaseTrueCellCount()
                            End If
                            MyGridControl.SetCellStyle(RowIndex, ColIndex, DataStyle)
                            ' The ADOMD Cell itself is kept as the data cell's user data, just as
                            ' the header passes keep Members on header cells.
                            MyGridControl.SetUserData(RowIndex, ColIndex, CurrentCell)
                            ColIndex += 1
                        Next
                        RowIndex += 1
                    Next
                Else
                    Dim CurrentCell As Cell
                    Dim RowIndex As Integer
                    Dim ColIndex As Integer
                    Dim RowPosition As Integer
                    Dim ColPosition As Integer

                    Dim CurrentMeasure As QueryMeasure
                    CurrentMeasure = Nothing

                    ' Only the listed server types get data cells, and any other type leaves the
                    ' data area empty. The first group gets measure and exception styles only. KPI
                    ' images are possible only for APS.
                    Select Case mvarSelectedCube.ServerType
                        ' This group and the APS group both address cells as Cells(ColPosition,
                        ' RowPosition) and both start at the fixed row and column offsets.
                        Case OlapServerType.Olapserver_TypeFoundation, OlapServerType.Olapserver_TypeSAPBW31, OlapServerType.Olapserver_TypeSSASCube, OlapServerType.Olapserver_TypeSSASMiningModel
                            RowIndex = mvarFixedRowCount
                            For RowPosition = 0 To mvarRowCount - 1
                                ColIndex = mvarFixedColumnCount
                                For ColPosition = 0 To mvarColumnCount - 1
                                    Dim CurrentStyle As C1.Win.C1FlexGrid.CellStyle
                                    CurrentStyle = DataStyle
                                    ' ADOMD.NET's Cells indexer takes the column position first
                                    ' and the row position second, so ColPosition leads here even
                                    ' though rows form the outer loop.
                                    CurrentCell = CellSet.Cells(ColPosition, RowPosition)
                                    ' The value is written first; the style is decided afterwards
                                    ' and applied once the measure checks have finished.
                                    MyGridControl.Item(RowIndex, ColIndex) = CellPropertyRoutines.GetCellValue(CurrentCell, CellPropertyToDisplay)
                                    ' A Nothing cell keeps DataStyle, is not counted and is not
                                    ' typed, but it still gets its style and user data below.
                                    If (Not CurrentCell Is Nothing) Then
                                        CurrentMeasure = Nothing
                                        ' In this group the measure is resolved separately for
                                        ' every cell, whichever axis the measures are on.
                                        CurrentMeasure = GetFastQueryMeasure(MyGridControl, RowIndex, ColIndex)
                                        If (Not CurrentMeasure Is Nothing) Then
                                            ' A per-measure base style named by caption plus
                                            ' "_MeasureStyle" is used when it exists. Exception
                                            ' styles below can replace it.
                                            If (Not MyGridControl.Styles.Item(CurrentMeasure.MeasureCaption & "_MeasureStyle") Is Nothing) Then
                                                CurrentStyle = MyGridControl.Styles.Item(CurrentMeasure.MeasureCaption & "_MeasureStyle")
                                            End If
                                            ' Every non-null cell is counted, including cells with
                                            ' an empty value.
                                            CurrentMeasure.IncreaseTrueCellCount()
                                            If (Not CurrentCell.Value Is Nothing) Then
                                                CurrentMeasure.PrepareMeasureDataType(CurrentCell)
                                                ' IsNumeric is checked only after
                                                ' PrepareMeasureDataType has run on this cell, so
                                                ' the flag reflects the latest typed cell.
                                                If (CurrentMeasure.IsNumeric) Then
                                                    ' CDbl is reached only when IsNumeric is set.
                                                    ' Applayable decides whether an exception style
                                                    ' applies to this value.
                                                    If (CurrentMeasure.Applayable(CDbl(CurrentCell.Value))) Then
                                                        ' GetMeasureStyle receives the same converted value
                                                        ' that passed Applayable, so both the test and the
                                                        ' chosen style rest on one value.
                                                        CurrentStyle = GetMeasureStyle(MyGridControl, CurrentMeasure, CDbl(CurrentCell.Value))
                                                    End If
                                                End If
                                            Else
                                                ' Empty values get the "_MINIMUM" style only when an
                                                ' exception is defined and empty cells are not
                                                ' excluded. If that style is missing, the base style
                                                ' stays.
                                                If (CurrentMeasure.IsExceptionDefined = True AndAlso CurrentMeasure.ExcludeEmptyCells = False) Then
                                                    If (Not MyGridControl.Styles.Item(CurrentMeasure.MeasureCaption & "_MINIMUM") Is Nothing) Then
                                                        CurrentStyle = MyGridControl.Styles.Item(CurrentMeasure.MeasureCaption & "_MINIMUM")
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' The chosen style is always applied. When the cell or its
                                    ' measure is missing, that style is DataStyle.
                                    MyGridControl.SetCellStyle(RowIndex, ColIndex, CurrentStyle)
                                    MyGridControl.SetUserData(RowIndex, ColIndex, CurrentCell)
                                    ColIndex += 1
                                Next
                                RowIndex += 1
                            Next
                        Case OlapServerType.Olapserver_TypeAPS
                            ' KPI images need IsKPIdefined and both image lists. Without either
                            ' list, APS falls back to plain exception styling.
                            If (IsKPIdefined = True AndAlso MyImageList16KPI IsNot Nothing AndAlso MyImageList32KPI IsNot Nothing) Then
                                RowIndex = mvarFixedRowCount
                                For RowPosition = 0 To mvarRowCount - 1
                                    ColIndex = mvarFixedColumnCount
                                    For ColPosition = 0 To mvarColumnCount - 1
                                        Dim CurrentStyle As C1.Win.C1FlexGrid.CellStyle
                                        ' StatusIndex and TrendIndex hold the image index returned
                                        ' for this cell, where -1 means no image is available.
                                        Dim StatusIndex As Integer
                                        Dim TrendIndex As Integer
                                        CurrentStyle = DataStyle
                                        ' Cells are addressed column position first, as in the
                                        ' first server group.
                                        CurrentCell = CellSet.Cells(ColPosition, RowPosition)
                                        MyGridControl.Item(RowIndex, ColIndex) = CellPropertyRoutines.GetCellValue(CurrentCell, CellPropertyToDisplay)
                                        If (Not CurrentCell Is Nothing) Then
                                            CurrentMeasure = Nothing
                                            CurrentMeasure = GetFastQueryMeasure(MyGridControl, RowIndex, ColIndex)
                                            If (Not CurrentMeasure Is Nothing) Then
                                                If (Not MyGridControl.Styles.Item(CurrentMeasure.MeasureCaption & "_MeasureStyle") Is Nothing) Then
                                                    CurrentStyle = MyGridControl.Styles.Item(CurrentMeasure.MeasureCaption & "_MeasureStyle")
                                                End If
                                                CurrentMeasure.IncreaseTrueCellCount()
                                                If (Not CurrentCell.Value Is Nothing) Then
                                                    CurrentMeasure.PrepareMeasureDataType(CurrentCell)

                                                    If (CurrentMeasure.IsNumeric) Then
                                                        ' Numeric measures with a KPI go down the image
                                                        ' path. Numeric measures without one fall to
                                                        ' exception styling in the Else branch.
                                                        If (CurrentMeasure.KPI IsNot Nothing) Then
                                                            ' Select Case True takes the first flag that is set.
                                                            ' A measure flagged as both status and trend is
                                                            ' therefore treated as a status measure.
                                                            Select Case True
                                                                Case CurrentMeasure.IsKPIStatus
                                                                    ' CInt rounds halves to the nearest even number, so
                                                                    ' a value of 0.5 becomes 0 and 1.5 becomes 2 before
                                                                    ' the image index is looked up. A result of -1 means
                                                                    ' there is no image, and the raw cell value then
                                                                    ' replaces the formatted text.
                                                                    StatusIndex = GetStatusIndex32(CurrentMeasure.KPI, CInt(CurrentCell.Value))
                                                                    If (StatusIndex <> -1) Then
                                                                        MyGridControl.Item(RowIndex, ColIndex) = ""
                                                                        ' The image is taken from the 32-pixel KPI list. The
                                                                        ' 16-pixel list is only required by the entry check
                                                                        ' above and is not used in this loop.
                                                                        MyGridControl.SetCellImage(RowIndex, ColIndex, MyImageList32KPI.Images(StatusIndex))
                                                                        ' ImageAlign is set on the style object itself. It
                                                                        ' therefore applies to every cell that shares this
                                                                        ' style (DataStyle or the measure's
                                                                        ' "_MeasureStyle"), not only to this cell.
                                                                        CurrentStyle.ImageAlign = C1.Win.C1FlexGrid.ImageAlignEnum.CenterCenter
                                                                    Else
                                                                        ' The raw Value replaces the text GetCellValue wrote
                                                                        ' earlier, so the cell shows the value without the
                                                                        ' chosen cell property.
                                                                        MyGridControl.Item(RowIndex, ColIndex) = CurrentCell.Value
                                                                    End If
                                                                Case CurrentMeasure.IsKPITrend
                                                                    ' CInt rounding and the -1 rule work as for status.
                                                                    ' Text is cleared only when an image is set, so the
                                                                    ' icon stands alone in the cell.
                                                                    TrendIndex = GetTrendIndex32(CurrentMeasure.KPI, CInt(CurrentCell.Value))
                                                                    If (TrendIndex <> -1) Then
                                                                        MyGridControl.Item(RowIndex, ColIndex) = ""
                                                                        MyGridControl.SetCellImage(RowIndex, ColIndex, MyImageList32KPI.Images(TrendIndex))
                                                                        CurrentStyle.ImageAlign = C1.Win.C1FlexGrid.ImageAlignEnum.CenterCenter
                                                                    Else
                                                                        MyGridControl.Item(RowIndex, ColIndex) = CurrentCell.Value
                                                                    End If
                                                                ' A KPI measure that is neither status nor trend
                                                                ' shows the raw value. KPI measures never get
                                                                ' exception styles.
                                                                Case Else
                                                                    MyGridControl.Item(RowIndex, ColIndex) = CurrentCell.Value
                                                            End Select
                                                        Else
                                                            If (CurrentMeasure.IsNumeric) Then
                                                                ' Non-KPI numeric measures on APS follow the same
                                                                ' exception-style rule as the first server group.
                                                                If (CurrentMeasure.Applayable(CDbl(CurrentCell.Value))) Then
                                                                    CurrentStyle = GetMeasureStyle(MyGridControl, CurrentMeasure, CDbl(CurrentCell.Value))
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    ' Empty values are handled as in the first server
                                                    ' group: the "_MINIMUM" style is used only when an
                                                    ' exception is defined and empty cells are not
                                                    ' excluded.
                                                    If (CurrentMeasure.IsExceptionDefined = True AndAlso CurrentMeasure.ExcludeEmptyCells = False) Then
                                                        If (Not MyGridControl.Styles.Item(CurrentMeasure.MeasureCaption & "_MINIMUM") Is Nothing) Then
                                                            CurrentStyle = MyGridControl.Styles.Item(CurrentMeasure.MeasureCaption & "_MINIMUM")
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                        MyGridControl.SetCellStyle(RowIndex, ColIndex, CurrentStyle)
                                        MyGridControl.SetUserData(RowIndex, ColIndex, CurrentCell)
                                        ColIndex += 1
                                    Next
                                    RowIndex += 1
                                Next
                            Else

                                ' This branch is taken when KPIs are not defined or either KPI
                                ' image list is Nothing. Only exception styling applies, and no
                                ' images are set.
                                RowIndex = mvarFixedRowCount
                                ' When measures are not on columns, the measure is resolved for
                                ' each cell separately.
                                If (MeasuresAxisPosition <> ColumnsFlag.ColumnPosition_COLUMN) Then
                                    For RowPosition = 0 To mvarRowCount - 1
                                        ColIndex = mvarFixedColumnCount
                                        For ColPosition = 0 To mvarColumnCount - 1
                                            Dim CurrentStyle As C1.Win.C1FlexGrid.CellStyle
                                            CurrentStyle = DataStyle
                                            ' Per-cell lookup mirrors the first server group. A
                                            ' cell with no measure keeps DataStyle and is not
                                            ' counted.
                                            CurrentCell = CellSet.Cells(ColPosition, RowPosition)
                                            MyGridControl.Item(RowIndex, ColIndex) = CellPropertyRoutines.GetCellValue(CurrentCell, CellPropertyToDisplay)
                                            If (Not CurrentCell Is Nothing) Then
                                                CurrentMeasure = Nothing
                                                CurrentMeasure = GetFastQueryMeasure(MyGridControl, RowIndex, ColIndex)
                                                If (Not CurrentMeasure Is Nothing) Then
                                                    If (Not MyGridControl.Styles.Item(CurrentMeasure.MeasureCaption & "_MeasureStyle") Is Nothing) Then
                                                        CurrentStyle = MyGridControl.Styles.Item(CurrentMeasure.MeasureCaption & "_MeasureStyle")
                                                    End If
                                                    CurrentMeasure.IncreaseTrueCellCount()
                                                    If (Not CurrentCell.Value Is Nothing) Then
                                                        CurrentMeasure.PrepareMeasureDataType(CurrentCell)

                                                        If (CurrentMeasure.IsNumeric) Then
                                                            If (CurrentMeasure.Applayable(CDbl(CurrentCell.Value))) Then
                                                                CurrentStyle = GetMeasureStyle(MyGridControl, CurrentMeasure, CDbl(CurrentCell.Value))
                                                            End If
                                                        End If
                                                    Else
                                                        If (CurrentMeasure.IsExceptionDefined = True AndAlso CurrentMeasure.ExcludeEmptyCells = False) Then
                                                            If (Not MyGridControl.Styles.Item(CurrentMeasure.MeasureCaption & "_MINIMUM") Is Nothing) Then
                                                                CurrentStyle = MyGridControl.Styles.Item(CurrentMeasure.MeasureCaption & "_MINIMUM")
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                            MyGridControl.SetCellStyle(RowIndex, ColIndex, CurrentStyle)
                                            MyGridControl.SetUserData(RowIndex, ColIndex, CurrentCell)
                                            ColIndex += 1
                                        Next
                                        RowIndex += 1
                                    Next
                                Else
                                    ' Measures on columns: the measure is looked up once per
                                    ' column from the first data row and reused for every row
                                    ' below it. Every cell in that column is counted and styled
                                    ' against that one measure.
                                    ColIndex = mvarFixedColumnCount
                                    Dim CurrentDataType As DbType
                                    CurrentDataType = Global.System.Data.DbType.AnsiString
                                    ' Here columns form the outer loop, unlike every other path.
                                    ' RowIndex therefore restarts at mvarFixedRowCount for each
                                    ' column.
                                    For ColPosition = 0 To mvarColumnCount - 1
                                        RowIndex = mvarFixedRowCount
                                        Dim CurrentStyle As C1.Win.C1FlexGrid.CellStyle
                                        CurrentStyle = DataStyle
                                        CurrentMeasure = Nothing
                                        ' RowIndex still equals mvarFixedRowCount at this point,
                                        ' so the measure is read from the column's first data row
                                        ' only.
                                        CurrentMeasure = GetFastQueryMeasure(MyGridControl, RowIndex, ColIndex)
                                        If (Not CurrentMeasure Is Nothing) Then
                                            If (Not MyGridControl.Styles.Item(CurrentMeasure.MeasureCaption & "_MeasureStyle") Is Nothing) Then
                                                CurrentStyle = MyGridControl.Styles.Item(CurrentMeasure.MeasureCaption & "_MeasureStyle")
                                            End If
                                        End If
                                        ' ColumnStyle keeps the column's base style (DataStyle or
                                        ' the measure's "_MeasureStyle"), so every row of the
                                        ' column starts from the same style.
                                        Dim ColumnStyle As C1.Win.C1FlexGrid.CellStyle = CurrentStyle
                                        If (Not CurrentMeasure Is Nothing) Then
                                            For RowPosition = 0 To mvarRowCount - 1
                                                ' Resetting per row stops an exception style chosen
                                                ' for one row from carrying over to the rows below
                                                ' it.
                                                CurrentStyle = ColumnStyle
                                                CurrentCell = CellSet.Cells(ColPosition, RowPosition)
                                                MyGridControl.Item(RowIndex, ColIndex) = CellPropertyRoutines.GetCellValue(CurrentCell, CellPropertyToDisplay)
                                                If (Not CurrentCell Is Nothing) Then
                                                    ' Each non-null cell in the column is counted
                                                    ' against the one measure found at the top of the
                                                    ' column, even if a lower row belongs to another
                                                    ' measure.
                                                    CurrentMeasure.IncreaseTrueCellCount()
                                                    If (Not CurrentCell.Value Is Nothing) Then
                                                        CurrentMeasure.PrepareMeasureDataType(CurrentCell)

                                                        If (CurrentMeasure.IsNumeric) Then
                                                            If (CurrentMeasure.Applayable(CDbl(CurrentCell.Value))) Then
                                                                CurrentStyle = GetMeasureStyle(MyGridControl, CurrentMeasure, CDbl(CurrentCell.Value))
                                                            End If
                                                        End If
                                                    Else
                                                        If (CurrentMeasure.IsExceptionDefined = True AndAlso CurrentMeasure.ExcludeEmptyCells = False) Then
                                                            If (Not MyGridControl.Styles.Item(CurrentMeasure.MeasureCaption & "_MINIMUM") Is Nothing) Then
                                                                CurrentStyle = MyGridControl.Styles.Item(CurrentMeasure.MeasureCaption & "_MINIMUM")
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                                MyGridControl.SetCellStyle(RowIndex, ColIndex, CurrentStyle)
                                                MyGridControl.SetUserData(RowIndex, ColIndex, CurrentCell)
                                                RowIndex += 1
                                            Next
                                        Else
                                            ' A column whose first data row has no measure gets
                                            ' only values, style and user data. Nothing is counted
                                            ' for it.
                                            For RowPosition = 0 To mvarRowCount - 1
                                                CurrentCell = CellSet.Cells(ColPosition, RowPosition)
                                                MyGridControl.Item(RowIndex, ColIndex) = CellPropertyRoutines.GetCellValue(CurrentCell, CellPropertyToDisplay)
                                                ' No measure was found for this column, so
                                                ' CurrentStyle is still DataStyle for every row.
                                                MyGridControl.SetCellStyle(RowIndex, ColIndex, CurrentStyle)
                                                MyGridControl.SetUserData(RowIndex, ColIndex, CurrentCell)
                                                RowIndex += 1
                                            Next
                                        End If
                                        ' ColIndex advances only after all rows of the column are
                                        ' written.
                                        ColIndex += 1
                                    Next
                                End If
                            End If
                    End Select
                End If

                ' Averages are computed only after every cell has been counted, and only for
                ' numeric measures.
                For Each TotalMeasure As QueryMeasure In Me.QueryMeasures
                    If (TotalMeasure.IsNumeric) Then
                        TotalMeasure.MeasureAverageValueCalculate()
                    End If
                Next

                Dim MyColRange As C1.Win.C1FlexGrid.CellRange

                ' The corner block where fixed rows and fixed columns cross gets the row header
                ' style.
                If (MyGridControl.Rows.Fixed > 0 AndAlso MyGridControl.Cols.Fixed > 0) Then
                    ' The range covers rows 0 to Rows.Fixed-1 and columns 0 to Cols.Fixed-1. With
                    ' 2 fixed rows and 3 fixed columns, that is a 2-by-3 block.
                    MyColRange = MyGridControl.GetCellRange(0, 0, MyGridControl.Rows.Fixed - 1, MyGridControl.Cols.Fixed - 1)
                    ' The dimension labels written into this block had no style set of their own,
                    ' so this step is where they get RowHeaderStyle. The style is assigned only
                    ' when it is not already in place.
                    If (MyColRange.StyleNew.Equals(RowHeaderStyle) = False) Then MyColRange.Style = RowHeaderStyle
                End If

                Dim MergeFirstValue As String
                MergeFirstValue = ""

                ' Sorting stays off because header cells and data cells are placed by position.
                MyGridControl.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
                ' Spill lets long header text run into empty neighbouring cells. Merging is
                ' allowed only on fixed rows and columns.
                MyGridControl.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Spill
                ' The loop bounds come from the grid's own Cols.Fixed and Rows.Fixed, not from
                ' mvarFixedColumnCount and mvarFixedRowCount.
                For Column As Integer = 0 To MyGridControl.Cols.Fixed - 1
                    MyGridControl.Cols(Column).AllowMerging = True
                Next
                For Row As Integer = 0 To MyGridControl.Rows.Fixed - 1
                    MyGridControl.Rows(Row).AllowMerging = True
                Next

                ' Redraw is restored before Results_Displayed is raised, so listeners see the
                ' finished grid.
                MyGridControl.Redraw = True
                ' Results_Displayed is raised with Nothing as its value and only when the Try
                ' completes. A failure raises Error_LastError instead.
                OnPropertyChanged(PropertyEnum.Results_Displayed, Nothing)
            Catch ex As Exception
                ' Any failure is recorded as a critical ApplicationError and raised as
                ' Error_LastError rather than rethrown.
                MyGridControl.Redraw = True
                ' Redraw was turned back on just above, so the grid is not left frozen when the
                ' failure came while redraw was off. The error wraps the exception with the source
                ' label "QueryResult".
                mvarLastError = New ApplicationError(ErrorTypeEnum.Application, ErrorSeverityEnum.Critical, ex, "QueryResult")
                OnPropertyChanged(PropertyEnum.Error_LastError, mvarLastError)
            End Try
            ' These lines run on success and failure alike.
            mvarSumRowCount = 0
            mvarSumColumnCount = 0
            ' The results mode is recorded even when the display failed, so it always holds the
            ' mode of the last requested display, not the last successful one.
            Me.mvarResultsMode = MyResultsModeEnum
            ' Ticks are 100-nanosecond units, so dividing the elapsed ticks by 10,000,000 gives
            ' seconds. For example, 25,000,000 elapsed ticks become 2.5.
            mvarQueryDisplayTime = (Now().Ticks - mvarQueryDisplayTime) / 10000000
        End Sub

#End Region


    End Class

End Namespace
