' Fills a C1FlexGrid with an entire query result in one pass. Row and column axis parsers are
' built first and set the fixed row and column counts, then calculated WITH members are extracted
' and the grid is prepared. Column-axis hierarchies are written as stacked header blocks across
' the top, with member-property values beneath each block. Row-axis hierarchies are written as
' side-by-side column groups down the left, and a cellset with no axes gets its single value. The
' method shares state through the class's mvar fields and CPTableMemberProperties, and it reports
' completion or failure through OnPropertyChanged.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult


#Region "Local Variables"


        'current sorted columns
#End Region

        ''' <summary>
        ''' Displays full cellset at once--can be very slow!
        ''' </summary>
        Friend Overridable Sub DisplayFullCellsetImage(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing)
            ' Both parsers' PrepareTableGridInfo calls below add to this collection, so it is
            ' emptied first to keep properties from an earlier display out of this one.
            CPTableMemberProperties.Clear()
            Dim X As Integer
            Dim I As Integer
            Dim CPCellProperty As String
            Dim HasMeasureExpression As Boolean
            'prepare parsers
            Try
                ' Painting is suspended before any parser work, so the grid does not repaint while
                ' the header and value cells are written one at a time.
                MyGridControl.Redraw = False
                ' The column parser is built only when there is a column axis. mvarFixedRowCount
                ' is updated only when that parser reports ParserOK; otherwise it keeps whatever
                ' value it already held.
                If mvarColumnAxis Is Nothing = False Then
                    mvarTableColumnParser = New QueryTableParser(CPAsynQuery, mvarSelectedCube, mvarColumnAxis)
                    mvarTableColumnParser.PrepareTableGridInfo(CPTableMemberProperties, TableAxisIndexEnum.taxColumn)
                    If mvarTableColumnParser.ParserOK = True Then
                        mvarFixedRowCount = mvarTableColumnParser.GetFixedRowCount
                    End If
                End If
            Catch via As Exception

            End Try

            ' This block is separate from the column-parser block, so a failure there still lets
            ' measures and the row parser be prepared. Exceptions in either block are swallowed
            ' without any report.
            Try
                If Me.QueryMeasures Is Nothing = False AndAlso Me.QueryMeasures.Count > 0 Then
                    ' MeasuresPrepare runs only when the query has at least one measure; an empty
                    ' or missing measure list skips it.
                    MeasuresPrepare()
                End If
                If mvarRowAxis Is Nothing = False Then
                    mvarTableRowParser = New QueryTableParser(CPAsynQuery, mvarSelectedCube, mvarRowAxis)
                    mvarTableRowParser.PrepareTableGridInfo(CPTableMemberProperties, TableAxisIndexEnum.taxRow)
                    If mvarTableRowParser.ParserOK = True Then
                        ' The fixed column count is one more than the row parser reports, and it
                        ' marks where column-axis headers and values begin. For example, a
                        ' reported count of 2 gives 3, so column-axis captions start at grid
                        ' column 3.
                        mvarFixedColumnCount = mvarTableRowParser.GetFixedColumnCount + 1
                    End If
                End If
            Catch via As Exception

            End Try

            'get calculated members
            Try
                ' ExtractWithMembers must run before QueryWithMembers is read, because both the
                ' flag below and the per-member scans depend on its result.
                ExtractWithMembers()

                If Me.QueryWithMembers Is Nothing = False AndAlso Me.QueryWithMembers.Count > 0 Then
                    ' The flag is True only when at least one WITH member is of measure type. It
                    ' decides whether non-measure members are scanned against those definitions or
                    ' given the plain icon.
                    HasMeasureExpression = Me.QueryWithMembers.ItemsByQueryWithType(QueryWithTypeEnum.qwtMeasure).Count > 0
                End If

                ' -1 marks that no column is currently sorted.
                mvarLastSortedCol = -1   'none

                ' Listeners are notified before the grid is prepared, so they see the new result
                ' before any cells change.
                Me.OnPropertyChanged(PropertyEnum.CopyObjectInfo, Nothing)
                PrepareFullGrid(MyGridControl)

                Dim Col As Integer
                ' Col is the first grid column used for row-axis headers. It starts at the grid's
                ' column correction and advances by one hierarchy's width each time through the
                ' row-axis loop.
                Col = GridColumnNumberCorrection

                'display results
                With MyGridControl
                    ' Redraw is turned off again because PrepareFullGrid runs in between and may
                    ' have changed it.
                    .Redraw = False
                    ' The three Exit Sub checks leave the method at once. This skips the row axis,
                    ' the cellset value and the CellSetComplete notification.
                    If mvarColumnAxis Is Nothing = False Then
                        'we only show column headers for fixed rows
                        'but complete data in grid
                        If mvarTableColumnParser Is Nothing Then Exit Sub
                        If mvarTableColumnParser.Hierarchies Is Nothing Then Exit Sub
                        If mvarTableColumnParser.Hierarchies.Count <= 0 Then Exit Sub

                        Dim RowNumber As Integer
                        Dim ColumnNumber As Integer

                        'initialize general row and column numbers
                        RowNumber = 0 + GridRowNumberCorrection
                        ' Each column-axis hierarchy forms a vertical block: one caption row, one
                        ' row per level, then one row per member property. RowNumber carries on
                        ' from block to block, so the blocks stack from the top down.
                        For Each HEH As QueryTableParserHeirarchy In mvarTableColumnParser.Hierarchies
                            ' The hierarchy caption is repeated in each of the mvarColumnCount
                            ' columns, starting at the fixed column count, so every data column
                            ' has a caption above it.
                            ColumnNumber = mvarFixedColumnCount

                            'cover for hierarchies with no visible dimension
                            For I = 1 To mvarColumnCount

                                'fill header 
                                If HEH.DimensionName <> HEH.HiearchyName Then
                                    ' When the dimension and hierarchy names differ, the caption
                                    ' is "Dimension.Hierarchy", the cell's user data is the
                                    ' hierarchy, and the icon comes from the cube's matching
                                    ' hierarchy.
                                    .Item(RowNumber, ColumnNumber) = GetRowHeaderCaption(HEH.DimensionName & "." & HEH.HiearchyName)
                                    If HEH.Heirarchy Is Nothing = False Then .SetUserData(RowNumber, ColumnNumber, HEH.Heirarchy)
                                    If MyImageList16Olap Is Nothing = False Then
                                        Dim Hier As Heirarchy
                                        Hier = mvarSelectedCube.HeirarchyFromUniqueName(HEH.Heirarchy.UniqueName)
                                        SetImage(MyGridControl, Hier, RowNumber, ColumnNumber, MyImageList16Olap)
                                    End If
                                Else
                                    ' When the names are equal, only the hierarchy name is shown,
                                    ' and the user data and icon come from the dimension.
                                    .Item(RowNumber, ColumnNumber) = GetRowHeaderCaption(HEH.HiearchyName)
                                    'user data
                                    If HEH.Heirarchy Is Nothing = False AndAlso HEH.Heirarchy.Dimension Is Nothing = False Then .SetUserData(RowNumber, ColumnNumber, HEH.Heirarchy.Dimension)
                                    If MyImageList16Olap Is Nothing = False Then
                                        Dim Dim1 As Dimension
                                        Dim1 = mvarSelectedCube.DimensionFromUniqueName(HEH.Heirarchy.Dimension.UniqueName)
                                        SetImageDimension(MyGridControl, Dim1, RowNumber, ColumnNumber, MyImageList16Olap)
                                    End If
                                End If
                                ' Moves to the next data column so the caption lands in each
                                ' column of the header row.
                                ColumnNumber += 1
                            Next I

                            'loop through each level and set the header names
                            For Each QL As QueryTableParserLevel In HEH.TableLevels
                                'display aggregate members 
                                RowNumber += 1
                                ' Each level takes its own row, and the columns restart at the
                                ' fixed column count, so member N of every level lines up in the
                                ' same grid column.
                                ColumnNumber = mvarFixedColumnCount
                                For Each QM As QueryTableParserMember In QL.ParserMembers
                                    If QM.Caption <> "" Then
                                        .Item(RowNumber, ColumnNumber) = GetRowHeaderCaption(QM.Caption)
                                    Else
                                        ' A member with an empty caption gets a single space
                                        ' rather than an empty string.
                                        .Item(RowNumber, ColumnNumber) = " "
                                    End If
                                    ' The parser member itself is stored as user data, so later
                                    ' code can get from a header cell back to its member.
                                    .SetUserData(RowNumber, ColumnNumber, QM)
                                    If QL.Level Is Nothing = False AndAlso MyImageList16Olap Is Nothing = False Then
                                        'Set images
                                        If QL.Level.IsMeasureLevel = True Then
                                            Dim M1 As Measure
                                            ' For a measure level, index 30 is used when the
                                            ' matching measure has an empty MemberExpression.
                                            ' Index 31 is used when it has an expression or when
                                            ' no measure with that unique name is found.
                                            M1 = QL.Level.MeasureFromUniqueName(QM.UniqueName)
                                            If M1 Is Nothing = False Then
                                                If M1.MemberExpression = "" Then
                                                    .SetCellImage(RowNumber, ColumnNumber, MyImageList16Olap.Images(30))
                                                Else
                                                    .SetCellImage(RowNumber, ColumnNumber, MyImageList16Olap.Images(31))
                                                End If
                                            Else
                                                .SetCellImage(RowNumber, ColumnNumber, MyImageList16Olap.Images(31))
                                            End If
                                        Else 'non-measure
                                            ' Non-measure members are checked against every
                                            ' measure-type WITH member. A match by trimmed unique
                                            ' name, or by the head text when the unique name is
                                            ' empty, selects index 34; no match selects 33.
                                            If HasMeasureExpression = True Then
                                                'find out if member is a calculated member or a regular member
                                                Dim IsNonMeasureCalculatedMemberDefinition As Boolean = False
                                                'find in actual query definition
                                                For X = 0 To Me.QueryWithMembers.ItemsByQueryWithType(QueryWithTypeEnum.qwtMeasure).Count - 1
                                                    Dim QWM As QueryWithMember = Me.QueryWithMembers.ItemsByQueryWithType(QueryWithTypeEnum.qwtMeasure)(X)
                                                    If QWM.UniqueName <> "" Then
                                                        ' Only the WITH member's name is trimmed. Equals is
                                                        ' an exact, case-sensitive comparison with the
                                                        ' member's unique name as given.
                                                        If QWM.UniqueName.Trim.Equals(QM.UniqueName) = True Then
                                                            'with member on a non-measure leve
                                                            IsNonMeasureCalculatedMemberDefinition = True
                                                            Exit For
                                                        End If
                                                    Else
                                                        CPCellProperty = ""
                                                        ' The text searched is the head of Expression, the
                                                        ' member's name ahead of its quoted formula: from
                                                        ' the second character through one past the first
                                                        ' quote, cut at the end of Expression. With no
                                                        ' quote the text is empty and nothing matches.
                                                        CPCellProperty = GetHeadText(QWM.Expression)
                                                        ' Contains is a case-sensitive substring test, so a
                                                        ' unique name also matches when it appears inside a
                                                        ' longer name in the head text. For example,
                                                        ' "[D].[A]" matches inside "[D].[A].[B]".
                                                        If CPCellProperty.Contains(QM.UniqueName) Then
                                                            'with member on a non-measure leve
                                                            IsNonMeasureCalculatedMemberDefinition = True
                                                            Exit For
                                                        End If
                                                    End If
                                                Next
                                                If IsNonMeasureCalculatedMemberDefinition = False Then
                                                    .SetCellImage(RowNumber, ColumnNumber, MyImageList16Olap.Images(33))
                                                Else
                                                    .SetCellImage(RowNumber, ColumnNumber, MyImageList16Olap.Images(34))
                                                End If
                                            Else
                                                'no measure definition in query build no images
                                                If QM.Caption <> "" Then
                                                    ' When the query defines no measure-type WITH
                                                    ' members, only members with a caption get index 33,
                                                    ' and captionless members get no image.
                                                    .SetCellImage(RowNumber, ColumnNumber, MyImageList16Olap.Images(33))
                                                End If
                                            End If
                                        End If 'QL.IsMeasureLevel
                                    End If
                                    ' Moves to the next member's column within the same level row.
                                    ColumnNumber += 1
                                Next
                            Next

                            'fill cells
                            ColumnNumber = mvarFixedColumnCount
                            Try
                                For X = 0 To HEH.ParserMembers.Count - 1
                                    For I = 0 To HEH.Heirarchy.MemberPropertiesCount - 1
                                        If HEH.ParserMembers.Item(X).Member.MemberProperties.Item(I).Value Is Nothing = False Then
                                            .Item(RowNumber + I + 1, ColumnNumber + X) = HEH.ParserMembers.Item(X).Member.MemberProperties.Item(I).Value.ToString()
                                            .SetUserData(RowNumber + I + 1, ColumnNumber + X, HEH.ParserMembers.Item(X).Member.MemberProperties.Item(I))
                                        Else
                                            ' A property without a value shows as empty text, but
                                            ' its property object is still stored as user data.
                                            .Item(RowNumber + I + 1, ColumnNumber + X) = ""
                                            .SetUserData(RowNumber + I + 1, ColumnNumber + X, HEH.ParserMembers.Item(X).Member.MemberProperties.Item(I))
                                        End If
                                    Next
                                Next
                                ' RowNumber moves past this block's property rows to the next
                                ' block's caption row. For example, from row 2 with 3 properties
                                ' it becomes 6, leaving rows 3 to 5 for the values.
                                RowNumber += 1 + HEH.Heirarchy.MemberPropertiesCount
                            Catch via As Exception

                            End Try

                        Next
                    End If

                    'row axis
                    If mvarRowAxis Is Nothing = False Then
                        ' As on the column axis, a missing parser or hierarchy list leaves the
                        ' method without the cellset value or the completion notification.
                        If mvarTableRowParser Is Nothing Then Exit Sub
                        If mvarTableRowParser.Hierarchies Is Nothing Then Exit Sub
                        If mvarTableRowParser.Hierarchies.Count <= 0 Then Exit Sub

                        'get last col number
                        Dim LastColNumber As Integer
                        ' The hierarchy caption row sits two rows above the end of the fixed rows,
                        ' so the level-caption row is the last fixed row and members start on the
                        ' first scrolling row. For example, 5 fixed rows gives caption row 3,
                        ' level row 4 and members from row 5. With fewer than 2 fixed rows it
                        ' stays at 0.
                        If mvarFixedRowCount >= 2 Then
                            LastColNumber = mvarFixedRowCount - 2
                        End If

                        'prepare variables
                        Dim RowNumber As Integer
                        Dim ColumnNumber As Integer

                        Col = Col
                        ' Row-axis hierarchies are placed side by side. Each one takes
                        ' TableLevels.Count + MemberPropertiesCount columns starting at Col.
                        For Each HEH As QueryTableParserHeirarchy In mvarTableRowParser.Hierarchies
                            ' The flag turns True after the first level that has members. This
                            ' limits the copy of grid positions into HEH.ParserMembers to that one
                            ' level.
                            Dim ProceedWithHeirarchyGrid As Boolean = False  'this will make sure correct numbers correspond to their mps
                            'prepare variables

                            RowNumber = LastColNumber
                            ' The header loop below writes the hierarchy caption into every column
                            ' of this hierarchy's group, covering both the level columns and the
                            ' member-property columns.
                            ColumnNumber = Col

                            'prepare headers
                            '***********************************************
                            For I = Col To Col + HEH.TableLevels.Count + HEH.Heirarchy.MemberPropertiesCount - 1
                                ' The caption choice matches the column axis:
                                ' "Dimension.Hierarchy" with hierarchy user data when the names
                                ' differ, and the plain name with dimension user data when they
                                ' are equal.
                                If HEH.DimensionName <> HEH.HiearchyName Then
                                    .Item(RowNumber, ColumnNumber) = GetColumnHeaderCaption(HEH.DimensionName & "." & HEH.HiearchyName)
                                    If HEH.Heirarchy Is Nothing = False Then .SetUserData(RowNumber, ColumnNumber, HEH.Heirarchy)
                                    If MyImageList16Olap Is Nothing = False Then
                                        Dim Hier As Heirarchy
                                        Hier = mvarSelectedCube.HeirarchyFromUniqueName(HEH.Heirarchy.UniqueName)
                                        SetImage(MyGridControl, Hier, RowNumber, ColumnNumber, MyImageList16Olap)
                                    End If
                                Else
                                    .Item(RowNumber, ColumnNumber) = GetColumnHeaderCaption(HEH.HiearchyName)
                                    'user data
                                    If HEH.Heirarchy Is Nothing = False AndAlso HEH.Heirarchy.Dimension Is Nothing = False Then .SetUserData(RowNumber, ColumnNumber, HEH.Heirarchy.Dimension)
                                    If MyImageList16Olap Is Nothing = False Then
                                        Dim Dim1 As Dimension
                                        Dim1 = mvarSelectedCube.DimensionFromUniqueName(HEH.Heirarchy.Dimension.UniqueName)
                                        SetImageDimension(MyGridControl, Dim1, RowNumber, ColumnNumber, MyImageList16Olap)
                                    End If
                                End If
                                ' Moves to the next column of the group so each one gets the
                                ' caption.
                                ColumnNumber += 1
                            Next

                            'loop through each level and set the header names
                            '*************************************************
                            RowNumber += 1
                            ' Level captions share one row, with one column per level, starting
                            ' again at the group's first column.
                            ColumnNumber = Col
                            For Each QL As QueryTableParserLevel In HEH.TableLevels
                                'display aggregate members first
                                .Item(RowNumber, ColumnNumber) = GetColumnHeaderCaption(QL.LevelCaption)
                                .SetUserData(RowNumber, ColumnNumber, QL)
                                'Set images
                                If MyImageList16Olap Is Nothing = False Then .SetCellImage(RowNumber, ColumnNumber, MyImageList16Olap.Images(GarroTix.Controls.MSOlap80.AdomdControlBase.IconHelper.GetLevelIconIndex(QL.LevelDepth)))
                                ' A level without members keeps only its caption cell. Both
                                ' RowNumber and the flag are left unchanged for it.
                                If QL.ParserMembers.Count > 0 Then
                                    'generate headers
                                    For Each QM As QueryTableParserMember In QL.ParserMembers
                                        RowNumber += 1
                                        If QM.Caption <> "" Then
                                            .Item(RowNumber, ColumnNumber) = GetColumnHeaderCaption(QM.Caption)
                                        Else
                                            .Item(RowNumber, ColumnNumber) = " "
                                        End If
                                        .SetUserData(RowNumber, ColumnNumber, QM)
                                        'set row and column number
                                        QM.Row = RowNumber
                                        QM.Column = ColumnNumber
                                        If ProceedWithHeirarchyGrid = False Then
                                            ' Only during the first level with members, the same
                                            ' position is copied to the hierarchy's parser member
                                            ' with that unique name, when one exists.
                                            If HEH.ParserMembers.Item(QM.UniqueName) Is Nothing = False Then
                                                HEH.ParserMembers.Item(QM.UniqueName).Row = RowNumber
                                                HEH.ParserMembers.Item(QM.UniqueName).Column = ColumnNumber
                                            End If
                                        End If
                                        If QL.Level Is Nothing = False AndAlso MyImageList16Olap Is Nothing = False Then
                                            'Set images
                                            If QL.Level.IsMeasureLevel = True Then
                                                ' Icon choice for measure levels matches the column
                                                ' axis: index 30 for a measure with no expression,
                                                ' and 31 otherwise or when no measure is found.
                                                Dim M1 As Measure
                                                M1 = QL.Level.MeasureFromUniqueName(QM.UniqueName)
                                                If M1 Is Nothing = False Then
                                                    If M1.MemberExpression = "" Then
                                                        .SetCellImage(RowNumber, ColumnNumber, MyImageList16Olap.Images(30))
                                                    Else
                                                        .SetCellImage(RowNumber, ColumnNumber, MyImageList16Olap.Images(31))
                                                    End If
                                                Else
                                                    .SetCellImage(RowNumber, ColumnNumber, MyImageList16Olap.Images(31))
                                                End If
                                            Else 'non-measure
                                                ' The calculated-member scan matches the column
                                                ' axis, with index 34 on a match and 33 otherwise.
                                                If HasMeasureExpression = True Then
                                                    'find out if member is a calculated member or a regular member
                                                    Dim IsNonMeasureCalculatedMemberDefinition As Boolean = False
                                                    'find in actual query definition
                                                    For X = 0 To Me.QueryWithMembers.ItemsByQueryWithType(QueryWithTypeEnum.qwtMeasure).Count - 1
                                                        Dim WithMeasure As QueryWithMember = Me.QueryWithMembers.ItemsByQueryWithType(QueryWithTypeEnum.qwtMeasure)(X)
                                                        If WithMeasure.UniqueName <> "" Then
                                                            ' This is an exact, case-sensitive comparison after
                                                            ' trimming only the WITH member's name.
                                                            If WithMeasure.UniqueName.Trim.Equals(QM.UniqueName) = True Then
                                                                'with member on a non-measure leve
                                                                IsNonMeasureCalculatedMemberDefinition = True
                                                                Exit For
                                                            End If
                                                        Else
                                                            CPCellProperty = ""
                                                            ' Same match as on the column axis: the head of
                                                            ' the expression, ahead of its quoted formula,
                                                            ' must contain the member's unique name.
                                                            CPCellProperty = GetHeadText(WithMeasure.Expression)
                                                            ' Like the column axis, this is a case-sensitive
                                                            ' substring test, so partial matches count.
                                                            If CPCellProperty.Contains(QM.UniqueName) Then
                                                                'with member on a non-measure leve
                                                                IsNonMeasureCalculatedMemberDefinition = True
                                                                Exit For
                                                            End If
                                                        End If
                                                    Next
                                                    If IsNonMeasureCalculatedMemberDefinition = False Then
                                                        .SetCellImage(RowNumber, ColumnNumber, MyImageList16Olap.Images(33))
                                                    Else
                                                        .SetCellImage(RowNumber, ColumnNumber, MyImageList16Olap.Images(34))
                                                    End If
                                                Else
                                                    'no measure definition in query build no images
                                                    If QM.Caption <> "" Then
                                                        .SetCellImage(RowNumber, ColumnNumber, MyImageList16Olap.Images(33))
                                                    End If
                                                End If
                                            End If 'QL.IsMeasureLevel
                                        End If
                                    Next
                                    'next col
                                    RowNumber -= QL.ParserMembers.Count
                                    ' RowNumber has just been moved back to the level-caption row,
                                    ' so the next level's members again start one row below it.
                                    ProceedWithHeirarchyGrid = True
                                End If
                                ' Each level takes one column, so the next level's caption and
                                ' members go one column to the right.
                                ColumnNumber += 1
                            Next 'next QL

                            ' Member-property headers follow the level columns on the
                            ' level-caption row.
                            ColumnNumber = Col + HEH.TableLevels.Count
                            'generate mp headers
                            For I = 0 To HEH.Heirarchy.MemberPropertiesCount - 1
                                ' Property names are taken from the first parser member, so these
                                ' headers label the property columns of every member by position.
                                ' The " (MP)" suffix sets them apart from level captions.
                                .Item(RowNumber, ColumnNumber) = HEH.ParserMembers(0).Member.MemberProperties.Item(I).Name & " (MP)"
                                .SetUserData(RowNumber, ColumnNumber, HEH.ParserMembers(0).Member.MemberProperties.Item(I))
                                ColumnNumber += 1
                            Next
                            ' Moves Col past this hierarchy's group. For example, with Col 1, two
                            ' levels and one property, the next hierarchy starts at column 4.
                            Col = Col + (HEH.TableLevels.Count + HEH.Heirarchy.MemberPropertiesCount)
                            ' Moves ColumnNumber back to the first property column for the value
                            ' fill.
                            ColumnNumber -= HEH.Heirarchy.MemberPropertiesCount
                            '***********************************************
                            'done headers

                            'fill cells data - data from heirarchy grid
                            For X = 0 To HEH.ParserMembers.Count - 1
                                For I = 0 To HEH.Heirarchy.MemberPropertiesCount - 1
                                    If HEH.ParserMembers.Item(X).Member.MemberProperties.Item(I).Value Is Nothing = False Then
                                        .Item(RowNumber + X + 1, ColumnNumber + I) = HEH.ParserMembers.Item(X).Member.MemberProperties.Item(I).Value.ToString()
                                        .SetUserData(RowNumber + X + 1, ColumnNumber + I, HEH.ParserMembers.Item(X).Member.MemberProperties.Item(I))
                                    Else
                                        'nothing - blank
                                        .Item(RowNumber + X + 1, ColumnNumber + I) = Nothing
                                        ' Unlike the column axis, an empty value here writes
                                        ' Nothing instead of an empty string; the property object
                                        ' is still stored.
                                        .SetUserData(RowNumber + X + 1, ColumnNumber + I, HEH.ParserMembers.Item(X).Member.MemberProperties.Item(I))
                                    End If
                                Next
                            Next
                            ' Moves ColumnNumber past the property columns that were just filled.
                            ColumnNumber += HEH.Heirarchy.MemberPropertiesCount
                        Next
                    End If

                    'cellset
                    Dim CPCellProp As String
                    ' CellPropertyRoutines picks which cell property is displayed, and that choice
                    ' is used when reading the value.
                    CPCellProp = CellPropertyRoutines.GetCellPropertyToDisplay(mvarCellSet)

                    ' Only a cellset with no axes gets a value here, written from its single cell
                    ' into grid cell (0,1).
                    If mvarCellSet.Axes.Count = 0 Then .Item(0, 1) = CellPropertyRoutines.GetCellValue(mvarCellSet(0), CPCellProp)
                    'done cellset
                    '*****************************

                End With

                ' Completion is raised only when the whole fill runs through; an early Exit Sub or
                ' an exception skips it.
                Me.OnPropertyChanged(PropertyEnum.CellSetComplete, Nothing)
            Catch via As Exception
                ' Any display failure is stored as a very important server error with source
                ' "QueryResult" and then passed to listeners through ErrorShow.
                mvarLastError = New ErrorInfo.ApplicationError(ErrorInfo.ErrorTypeEnum.etServer, ErrorInfo.ErrorSeverityEnum.esVeryImportant, via, "QueryResult")
                Me.OnPropertyChanged(PropertyEnum.ErrorShow, mvarLastError)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the part of Expression from its second character through the character just
        ''' after the first single quote, or an empty string when there is no quote.
        ''' </summary>
        Private Shared Function GetHeadText(ByVal Expression As String) As String
            ' InStr gives the 1-based position of the first quote, or 0 if there is none. The Min
            ' caps the length so that Substring(1, Length) stays inside the string: with "ab'" the
            ' quote is at position 3, the cap is 2, and the result is "b'". A Nothing Expression
            ' throws here, which the calling method's outer handler reports.
            Dim Length As Integer = System.Math.Min(InStr(Expression, "'", CompareMethod.Text), Expression.Length - 1)
            ' An empty or one-character Expression caps the length at -1 or 0, and an Expression
            ' with no quote gives 0; all of these return an empty string.
            If Length <= 0 Then Return ""
            ' Starts at index 1 and takes Length characters. For "x[A]'f'" the quote is at
            ' position 5, so the result is "[A]'f".
            Return Expression.Substring(1, Length)
        End Function
    End Class

End Namespace
