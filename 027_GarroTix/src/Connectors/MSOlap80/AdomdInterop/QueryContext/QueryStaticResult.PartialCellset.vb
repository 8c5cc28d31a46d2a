' Fills a C1FlexGrid with a static query result. Members of the column hierarchies go across the
' top header rows, the headers and members of the row hierarchies go down the left header columns,
' and the cells of mvarDataArray go into the data area with a number format for each measure.
' DisplayPartialCellset does all of this in one pass after PreparePartialGrid. It reads the
' class's hierarchy collections, fixed row and column counts, header length limits and display
' flags, and stores the source member, hierarchy, member-property string or cell object in each
' cell's UserData. GetDataFormatStyle supplies the data cell styles, one shared style per format
' string derived from DataStyle. Drawing is switched off while the grid is filled and switched
' back on at the end, also when an exception stops the fill.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryStaticResult
    Implements ITableResult

    ''' <summary>
    ''' The steps run in a fixed order: styles, column hierarchy headers, row hierarchy headers,
    ''' data cells, corner style, merging and column sizing. TableRowHeaderLength and
    ''' TableColumnHeaderLength each choose between a truncating and a non-truncating copy of the
    ''' same layout code. The optional image list only adds icons; with Nothing the grid gets text
    ''' alone.
    ''' </summary>
    Protected Overridable Sub DisplayPartialCellset(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByRef MyImageList16Olap As System.Windows.Forms.ImageList = Nothing)
        ' Row hierarchies start at this column, both for their header cells and for their member
        ' cells.
        Dim rngFromSizeHeader As Integer = GridColumnNumberCorrection
        Dim sRowHeaderText As String = ""
        Dim myRowIndex As Integer
        Dim myColIndex As Integer
        Dim t As QueryStaticReportHierarchy
        Dim m As QueryStaticReportMember

        Dim stlHeaderCell As C1.Win.C1FlexGrid.CellStyle
        Dim stlRowHeader As C1.Win.C1FlexGrid.CellStyle
        Dim stlColumnHeader As C1.Win.C1FlexGrid.CellStyle

        Try
            PreparePartialGrid(MyGridControl)

            ' Each of the three styles is looked up by name first, so a style the grid already
            ' holds is reused with whatever settings it has. Only a missing one is created with
            ' these defaults.
            If Not MyGridControl.Styles("TableRowHeaderStyle") Is Nothing Then
                stlRowHeader = MyGridControl.Styles("TableRowHeaderStyle")
            Else
                stlRowHeader = MyGridControl.Styles.Add("TableRowHeaderStyle")
                With stlRowHeader
                    .Font = New System.Drawing.Font(MyGridControl.Font, System.Drawing.FontStyle.Regular)
                    .BackColor = System.Drawing.SystemColors.ControlLight
                    .ForeColor = System.Drawing.SystemColors.ControlText
                    .TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                End With
            End If

            If Not MyGridControl.Styles("TableColumnHeaderStyle") Is Nothing Then
                stlColumnHeader = MyGridControl.Styles("TableColumnHeaderStyle")
            Else
                stlColumnHeader = MyGridControl.Styles.Add("TableColumnHeaderStyle")
                With stlColumnHeader
                    .Font = New System.Drawing.Font(MyGridControl.Font, System.Drawing.FontStyle.Regular)
                    .BackColor = System.Drawing.SystemColors.ControlLight
                    .ForeColor = System.Drawing.SystemColors.ControlText
                    .TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                End With
            End If

            ' DataStyle is the base for data cells, right aligned on white, and the template from
            ' which GetDataFormatStyle derives the style for each format string.
            If Not MyGridControl.Styles("DataStyle") Is Nothing Then
                stlHeaderCell = MyGridControl.Styles("DataStyle")
            Else
                stlHeaderCell = MyGridControl.Styles.Add("DataStyle")
                With stlHeaderCell
                    .Font = New System.Drawing.Font(MyGridControl.Font, System.Drawing.FontStyle.Regular)
                    .BackColor = System.Drawing.Color.White
                    .ForeColor = System.Drawing.SystemColors.ControlText
                    .TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                End With
            End If

            With MyGridControl
                ' Drawing stays off until the end of the fill; the outer Catch turns it back on if
                ' anything throws.
                .Redraw = False
                Dim boolDoNotDrawGrid As Boolean = False
                ' Icons are suppressed when ShowIconsonGrid(1000) returns False, or else when the
                ' grid holds more than 200 rows or more than 200 columns. For example, 150 rows
                ' and 250 columns give True from the column check. Every SetCellImage call below
                ' is skipped while this is True.
                boolDoNotDrawGrid = Not ShowIconsonGrid(1000)
                If Not boolDoNotDrawGrid AndAlso
                        Not .Rows Is Nothing AndAlso
                        .Rows.Count > 0 Then
                    boolDoNotDrawGrid = .Rows.Count > 200
                End If

                If Not boolDoNotDrawGrid AndAlso
                        Not .Cols Is Nothing AndAlso
                        .Cols.Count > 0 Then
                    boolDoNotDrawGrid = .Cols.Count > 200
                End If

                ' A positive TableRowHeaderLength caps the captions of the column hierarchy
                ' members; otherwise the Else branch writes the same layout untruncated.
                If TableRowHeaderLength > 0 Then
                    If Not mvarColumnHeirarchies Is Nothing AndAlso
                            mvarColumnHeirarchies.Count > 0 Then

                        ' Each column hierarchy takes one grid row for its members plus one row
                        ' per member property of the hierarchy, stacked downward from
                        ' GridRowNumberCorrection.
                        myRowIndex = 0 + GridRowNumberCorrection 'Y index in the grid

                        For Each t In mvarColumnHeirarchies
                            ' Inside this With block a leading dot refers to the hierarchy t, so
                            ' the grid is addressed by name as MyGridControl.
                            With t

                                ' Members of every column hierarchy start again at the first
                                ' non-fixed column, so member n of each hierarchy lands in the
                                ' same grid column.
                                myColIndex = mvarFixedColumnCount
                                ' A hierarchy with no members writes nothing here but still
                                ' reserves its rows through the step after this block.
                                If .QueryStaticReportMembers.Count > 0 Then
                                    For Each m In .QueryStaticReportMembers 'Visible by default
                                        ' A hidden member hides its whole grid column, data cells
                                        ' included.
                                        If Not m.Visible Then
                                            MyGridControl.Cols(myColIndex).Visible = False
                                        End If

                                        'Add row header member text
                                        sRowHeaderText = ""
                                        ' Each level of depth adds a two-character indent made of
                                        ' a middle dot and a space.
                                        For i = 1 To m.LevelDepth
                                            sRowHeaderText += "· "
                                        Next

                                        sRowHeaderText += m.MemberCaption

                                        ' Example: LevelDepth 2 and caption "Calendar 2004" give
                                        ' "· · Calendar 2004", 17 characters; with a limit of 10
                                        ' the cell shows "· · Calend..." while UserData still gets
                                        ' the member object.
                                        If sRowHeaderText.Length > TableRowHeaderLength Then
                                            MyGridControl.Item(myRowIndex, myColIndex) =
                                                sRowHeaderText.Substring(0,
                                                        System.Math.Min(TableRowHeaderLength, sRowHeaderText.Length)
                                                ) & "..."
                                        Else
                                            MyGridControl.Item(myRowIndex, myColIndex) =
                                                sRowHeaderText
                                        End If

                                        ' UserData keeps the member object itself, independent of
                                        ' the possibly shortened text shown in the cell.
                                        MyGridControl.SetUserData(myRowIndex, myColIndex, m)
                                        MyGridControl.SetCellStyle(myRowIndex, myColIndex, stlRowHeader)

                                        ' Icon index 30 is used when the member's level unique
                                        ' name equals TOKEN_MEASURES_LEVEL_UNIQUE_NAME ignoring
                                        ' case, and index 33 for any other member.
                                        If Not MyImageList16Olap Is Nothing AndAlso
                                            boolDoNotDrawGrid = False Then
                                            If m.LevelUniqueName.ToUpper _
                                                    = TOKEN_MEASURES_LEVEL_UNIQUE_NAME.ToUpper Then
                                                MyGridControl.SetCellImage(myRowIndex, myColIndex, _
                                                    MyImageList16Olap.Images(30))
                                            Else
                                                MyGridControl.SetCellImage(myRowIndex, myColIndex, _
                                                    MyImageList16Olap.Images(33))
                                            End If
                                        End If

                                        'Add member properties, if any
                                        If m.MemberPropertiesCount > 0 Then
                                            For j1 = 0 To m.MemberPropertiesCount - 1

                                                Dim myAddedMemberPropertiesCaptions() As String
                                                ' Each member property is one string split on
                                                ' "||||"; only the second part is written here, in
                                                ' row j1+1 below the member, and the whole string
                                                ' goes to UserData. A string without the delimiter,
                                                ' or with an empty second part, leaves that cell
                                                ' untouched. Example: "Color||||Red" puts Red under
                                                ' the member.
                                                myAddedMemberPropertiesCaptions =
                                                    Split(m.MemberProperties(j1) _
                                                        , "||||")

                                                If myAddedMemberPropertiesCaptions.Length >= 2 AndAlso
                                                        Not String.IsNullOrEmpty(
                                                            myAddedMemberPropertiesCaptions(1)
                                                        ) Then
                                                    MyGridControl.Item(myRowIndex + j1 + 1, myColIndex) =
                                                        myAddedMemberPropertiesCaptions(1)
                                                    MyGridControl.SetUserData(myRowIndex + j1 + 1, myColIndex, m.MemberProperties(j1))
                                                    MyGridControl.SetCellStyle(myRowIndex + j1 + 1, myColIndex, stlRowHeader)
                                                End If
                                            Next

                                        End If

                                        ' The next member of this hierarchy goes one column to the
                                        ' right.
                                        myColIndex = myColIndex + 1

                                    Next

                                End If

                                ' The step uses the hierarchy's MemberPropertiesCount, not each
                                ' member's, so the rows reserved below follow the hierarchy's
                                ' count. For example, a hierarchy with 2 properties moves the next
                                ' hierarchy 3 rows down.
                                myRowIndex = myRowIndex + 1 + .MemberPropertiesCount

                            End With

                        Next

                    End If
                Else
                    ' Same layout as the branch above without the length limit, so captions are
                    ' written in full.
                    If Not mvarColumnHeirarchies Is Nothing AndAlso
                                    mvarColumnHeirarchies.Count > 0 Then

                        myRowIndex = 0 + GridRowNumberCorrection 'Y index in the grid

                        For Each t In mvarColumnHeirarchies
                            With t
                                myColIndex = mvarFixedColumnCount

                                If .QueryStaticReportMembers.Count > 0 Then

                                    'Add row header member text

                                    For Each m In .QueryStaticReportMembers 'Visible by default

                                        ' Errors while hiding, captioning or adding the icon for
                                        ' one member are caught and dropped, so the remaining
                                        ' members are still written. The member-property loop
                                        ' after this guard runs outside it.
                                        Try
                                            If Not m.Visible Then
                                                MyGridControl.Cols(myColIndex).Visible = False
                                            End If

                                            sRowHeaderText = ""
                                            For i = 1 To m.LevelDepth
                                                sRowHeaderText += "· "
                                            Next

                                            MyGridControl.Item(myRowIndex, myColIndex) =
                                                sRowHeaderText & m.MemberCaption
                                            MyGridControl.SetUserData(myRowIndex, myColIndex, m)
                                            MyGridControl.SetCellStyle(myRowIndex, myColIndex, stlRowHeader)

                                            If Not MyImageList16Olap Is Nothing AndAlso
                                                boolDoNotDrawGrid = False Then

                                                If m.LevelUniqueName.ToUpper _
                                                        = TOKEN_MEASURES_LEVEL_UNIQUE_NAME.ToUpper Then
                                                    MyGridControl.SetCellImage(myRowIndex, myColIndex, _
                                                        MyImageList16Olap.Images(30))
                                                Else
                                                    MyGridControl.SetCellImage(myRowIndex, myColIndex, _
                                                        MyImageList16Olap.Images(33))
                                                End If
                                            End If
                                        Catch ex As Exception
                                        End Try

                                        'Add member properties, if any
                                        If m.MemberPropertiesCount > 0 Then
                                            For j1 = 0 To m.MemberPropertiesCount - 1

                                                Dim myAddedMemberPropertiesCaptions() As String
                                                myAddedMemberPropertiesCaptions =
                                                    Split(m.MemberProperties(j1) _
                                                        , "||||")

                                                If myAddedMemberPropertiesCaptions.Length >= 2 AndAlso
                                                        Not String.IsNullOrEmpty(
                                                            myAddedMemberPropertiesCaptions(1)
                                                        ) Then
                                                    MyGridControl.Item(myRowIndex + j1 + 1, myColIndex) =
                                                        myAddedMemberPropertiesCaptions(1)
                                                    MyGridControl.SetUserData(myRowIndex + j1 + 1, myColIndex, m.MemberProperties(j1))
                                                    MyGridControl.SetCellStyle(myRowIndex + j1 + 1, myColIndex, stlRowHeader)
                                                End If
                                            Next

                                        End If

                                        myColIndex = myColIndex + 1

                                    Next

                                End If

                                myRowIndex = myRowIndex + 1 + .MemberPropertiesCount

                            End With
                        Next
                    End If
                End If

                ' A positive TableColumnHeaderLength caps both the header text of each row
                ' hierarchy and the captions of its members; otherwise the Else branch writes them
                ' in full.
                If TableColumnHeaderLength > 0 Then
                    If Not mvarRowHeirarchies Is Nothing AndAlso
                            mvarRowHeirarchies.Count > 0 Then

                        ' myColIndex places the members and myCol places the hierarchy header.
                        ' Both start at rngFromSizeHeader and advance by the same amount per
                        ' hierarchy, so each header sits above its own member column.
                        myColIndex = rngFromSizeHeader
                        Dim myRow As Integer
                        ' Hierarchy headers go in the last fixed row; with no fixed rows myRow
                        ' keeps its default of 0.
                        If mvarFixedRowCount >= 1 Then
                            myRow = mvarFixedRowCount - 1
                        End If
                        Dim myCol As Integer
                        myCol = rngFromSizeHeader
                        For Each t In mvarRowHeirarchies

                            With t
                                ' When the dimension and hierarchy names differ, the header shows
                                ' Dimension.Hierarchy, or only the hierarchy name if
                                ' bIsShortHierarchyName is set. The length test runs on the
                                ' combined name first, so an overlong combined name is shown
                                ' truncated even when the short form is requested. Example: a
                                ' limit of 8 and "Date.Calendar" give "Date.Cal...". Icon 11 is
                                ' used in this case.
                                If .DimensionName <> .HierarchyName Then

                                    If (.DimensionName & "." & .HierarchyName).Length _
                                        > TableColumnHeaderLength Then
                                        MyGridControl.Item(myRow, myCol) =
                                            (.DimensionName & "." & .HierarchyName).Substring(0, _
                                                System.Math.Min(TableColumnHeaderLength, _
                                                   (.DimensionName & "." & .HierarchyName).Length)) _
                                                   & "..."
                                    Else
                                        If bIsShortHierarchyName Then
                                            MyGridControl.Item(myRow, myCol) =
                                                .HierarchyName
                                        Else
                                            MyGridControl.Item(myRow, myCol) =
                                                .DimensionName & "." & .HierarchyName
                                        End If
                                    End If

                                    If Not MyImageList16Olap Is Nothing AndAlso
                                            boolDoNotDrawGrid = False Then
                                        MyGridControl.SetCellImage(myRow, myCol, MyImageList16Olap.Images(11))
                                    End If
                                Else
                                    ' When the names are equal, only the hierarchy name is shown,
                                    ' truncated past the limit; icon 10 is used for a measure
                                    ' hierarchy and 6 for any other.
                                    If .HierarchyName.Length > TableColumnHeaderLength Then
                                        MyGridControl.Item(myRow, myCol) =
                                            (.HierarchyName).Substring(0, _
                                                System.Math.Min(TableColumnHeaderLength, _
                                                   .HierarchyName.Length)) & "..."
                                    Else
                                        If bIsShortHierarchyName Then
                                            MyGridControl.Item(myRow, myCol) =
                                                .HierarchyName
                                        Else
                                            MyGridControl.Item(myRow, myCol) =
                                                .HierarchyName
                                        End If
                                    End If
                                    If Not MyImageList16Olap Is Nothing AndAlso
                                            boolDoNotDrawGrid = False Then
                                        If .IsMeasureHeirarchy Then
                                            MyGridControl.SetCellImage(myRow, myCol, MyImageList16Olap.Images(10))
                                        Else
                                            MyGridControl.SetCellImage(myRow, myCol, MyImageList16Olap.Images(6))
                                        End If
                                    End If
                                End If

                                ' The header cell keeps the hierarchy object in UserData.
                                MyGridControl.SetUserData(myRow, myCol, t)

                                If .MemberPropertiesCount > 0 Then
                                    ' Property headers go in the same fixed row, one column each
                                    ' to the right of the hierarchy header, using the first part
                                    ' of the string plus " (MP)"; "Color||||Red" gives "Color
                                    ' (MP)". The strings come from the first member of the
                                    ' hierarchy, so that member must hold MemberPropertiesCount
                                    ' entries; otherwise the exception ends the whole fill through
                                    ' the outer Catch.
                                    For i = 0 To .MemberPropertiesCount - 1
                                        'Get Member Properties caption to display, and the
                                        'whole string to be stored in Metadata
                                        Dim myAddedMemberPropertiesCaptions() As String
                                        myAddedMemberPropertiesCaptions =
                                            Split(.QueryStaticReportMembers.Item(0).MemberProperties(i) _
                                                , "||||")

                                        If myAddedMemberPropertiesCaptions.Length >= 2 AndAlso
                                                Not String.IsNullOrEmpty(
                                                    myAddedMemberPropertiesCaptions(0)
                                                ) Then
                                            MyGridControl.Item(myRow, myCol + i + 1) =
                                                myAddedMemberPropertiesCaptions(0) _
                                                    & " (MP)"
                                            MyGridControl.SetUserData(myRow, myCol + i + 1, .QueryStaticReportMembers.Item(0).MemberProperties(i))
                                            MyGridControl.SetCellStyle(myRow, myCol + i + 1, stlColumnHeader)
                                        End If
                                    Next

                                End If

                                ' Skips the property columns so the next hierarchy header starts
                                ' after them. For example, a header at column 1 with 2 properties
                                ' puts the next header at column 4.
                                myCol = myCol + 1 + .MemberPropertiesCount

                                ' Every row hierarchy writes its members from the first data row
                                ' down, so the hierarchies stand side by side rather than stacked.
                                myRowIndex = mvarFixedRowCount
                                ' A row hierarchy with no members still uses up its header and
                                ' property columns, since both column counters advance outside
                                ' this block.
                                If .QueryStaticReportMembers.Count > 0 Then
                                    For Each m In .QueryStaticReportMembers 'Visible by default
                                        ' A hidden member hides its entire grid row.
                                        If Not m.Visible Then
                                            MyGridControl.Rows(myRowIndex).Visible = False
                                        End If

                                        'Add row header member text
                                        sRowHeaderText = ""
                                        For i = 1 To m.LevelDepth
                                            sRowHeaderText += "· "
                                        Next

                                        sRowHeaderText += m.MemberCaption

                                        ' Captions of row-side members use TableColumnHeaderLength
                                        ' as their limit, not TableRowHeaderLength.
                                        If sRowHeaderText.Length > TableColumnHeaderLength Then
                                            MyGridControl.Item(myRowIndex, myColIndex) =
                                                sRowHeaderText.Substring(0,
                                                    System.Math.Min(TableColumnHeaderLength _
                                                        , sRowHeaderText.Length)) & "..."
                                        Else
                                            MyGridControl.Item(myRowIndex, myColIndex) =
                                                sRowHeaderText
                                        End If
                                        MyGridControl.SetUserData(myRowIndex, myColIndex, m)
                                        MyGridControl.SetCellStyle(myRowIndex, myColIndex, stlColumnHeader)

                                        If Not MyImageList16Olap Is Nothing AndAlso
                                            boolDoNotDrawGrid = False Then
                                            If m.LevelUniqueName.ToUpper _
                                                = TOKEN_MEASURES_LEVEL_UNIQUE_NAME.ToUpper Then
                                                MyGridControl.SetCellImage(myRowIndex, myColIndex, _
                                                    MyImageList16Olap.Images(30))
                                            Else
                                                MyGridControl.SetCellImage(myRowIndex, myColIndex, _
                                                    MyImageList16Olap.Images(33))
                                            End If
                                        End If

                                        'Add member properties, if any
                                        If m.MemberPropertiesCount > 0 Then
                                            ' Property values of a row member go in the columns to
                                            ' the right of the member, under the matching " (MP)"
                                            ' headers, and only when the second part is non-empty.
                                            For j1 = 0 To m.MemberPropertiesCount - 1

                                                Dim myAddedMemberPropertiesCaptions() As String
                                                myAddedMemberPropertiesCaptions =
                                                    Split(m.MemberProperties(j1) _
                                                        , "||||")
                                                If myAddedMemberPropertiesCaptions.Length >= 2 AndAlso
                                                        Not String.IsNullOrEmpty(
                                                            myAddedMemberPropertiesCaptions(1)
                                                        ) Then
                                                    MyGridControl.Item(myRowIndex, myColIndex + j1 + 1) =
                                                        myAddedMemberPropertiesCaptions(1)
                                                    MyGridControl.SetUserData(myRowIndex, myColIndex + j1 + 1, m.MemberProperties(j1))
                                                    MyGridControl.SetCellStyle(myRowIndex, myColIndex + j1 + 1, stlColumnHeader)
                                                End If
                                            Next

                                        End If

                                        myRowIndex = myRowIndex + 1

                                    Next

                                End If

                                ' Keeps myColIndex equal to myCol for the next hierarchy.
                                myColIndex = myColIndex + 1 + .MemberPropertiesCount

                            End With
                        Next


                    End If
                Else
                    ' Untruncated copy of the row hierarchy layout above.
                    If Not mvarRowHeirarchies Is Nothing AndAlso
                            mvarRowHeirarchies.Count > 0 Then

                        myColIndex = rngFromSizeHeader
                        Dim myRow As Integer
                        If mvarFixedRowCount >= 1 Then
                            myRow = mvarFixedRowCount - 1
                        End If
                        Dim myCol As Integer
                        myCol = rngFromSizeHeader
                        For Each t In mvarRowHeirarchies
                            With t
                                If .DimensionName <> .HierarchyName Then
                                    If bIsShortHierarchyName Then
                                        MyGridControl.Item(myRow, myCol) =
                                            .HierarchyName
                                    Else
                                        MyGridControl.Item(myRow, myCol) =
                                            .DimensionName & "." & .HierarchyName
                                    End If
                                    If Not MyImageList16Olap Is Nothing AndAlso
                                            boolDoNotDrawGrid = False Then
                                        MyGridControl.SetCellImage(myRow, myCol, MyImageList16Olap.Images(11))
                                    End If
                                Else
                                    If bIsShortHierarchyName Then
                                        MyGridControl.Item(myRow, myCol) =
                                            .HierarchyName
                                    Else
                                        MyGridControl.Item(myRow, myCol) =
                                            .HierarchyName
                                    End If
                                    If Not MyImageList16Olap Is Nothing AndAlso
                                            boolDoNotDrawGrid = False Then
                                        If .IsMeasureHeirarchy Then
                                            MyGridControl.SetCellImage(myRow, myCol, MyImageList16Olap.Images(10))
                                        Else
                                            MyGridControl.SetCellImage(myRow, myCol, MyImageList16Olap.Images(6))
                                        End If
                                    End If

                                End If


                                MyGridControl.SetUserData(myRow, myCol, t)

                                If .MemberPropertiesCount > 0 Then
                                    ' Here a failure while writing the property headers stops only
                                    ' the remaining headers of this hierarchy; its members below
                                    ' are still written.
                                    Try
                                        For i = 0 To .MemberPropertiesCount - 1
                                            'Get Member Properties caption to display, and the
                                            'whole string to be stored in Metadata
                                            Dim myAddedMemberPropertiesCaptions() As String
                                            myAddedMemberPropertiesCaptions =
                                                Split(.QueryStaticReportMembers.Item(0).MemberProperties(i) _
                                                    , "||||")

                                            If myAddedMemberPropertiesCaptions.Length >= 2 AndAlso
                                                    Not String.IsNullOrEmpty(
                                                        myAddedMemberPropertiesCaptions(0)
                                                    ) Then
                                                MyGridControl.Item(myRow, myCol + i + 1) =
                                                    myAddedMemberPropertiesCaptions(0) _
                                                        & " (MP)"
                                                MyGridControl.SetUserData(myRow, myCol + i + 1, .QueryStaticReportMembers.Item(0).MemberProperties(i))
                                                MyGridControl.SetCellStyle(myRow, myCol + i + 1, stlColumnHeader)
                                            End If

                                        Next

                                    Catch ex As Exception
                                    End Try

                                End If

                                myCol = myCol + 1 + .MemberPropertiesCount

                                myRowIndex = mvarFixedRowCount
                                If .QueryStaticReportMembers.Count > 0 Then
                                    For Each m In .QueryStaticReportMembers 'Visible by default
                                        If Not m.Visible Then
                                            MyGridControl.Rows(myRowIndex).Visible = False
                                        End If

                                        'Add row header member text
                                        sRowHeaderText = ""
                                        For i = 1 To m.LevelDepth
                                            sRowHeaderText += "· "
                                        Next

                                        MyGridControl.Item(myRowIndex, myColIndex) =
                                            sRowHeaderText & m.MemberCaption
                                        MyGridControl.SetUserData(myRowIndex, myColIndex, m)
                                        MyGridControl.SetCellStyle(myRowIndex, myColIndex, stlColumnHeader)


                                        If Not MyImageList16Olap Is Nothing AndAlso
                                            boolDoNotDrawGrid = False Then
                                            If m.LevelUniqueName.ToUpper _
                                                = TOKEN_MEASURES_LEVEL_UNIQUE_NAME.ToUpper Then
                                                MyGridControl.SetCellImage(myRowIndex, myColIndex, _
                                                    MyImageList16Olap.Images(30))
                                            Else
                                                MyGridControl.SetCellImage(myRowIndex, myColIndex, _
                                                    MyImageList16Olap.Images(33))
                                            End If
                                        End If

                                        'Add member properties, if any
                                        If m.MemberPropertiesCount > 0 Then
                                            For j1 = 0 To m.MemberPropertiesCount - 1

                                                Dim myAddedMemberPropertiesCaptions() As String
                                                myAddedMemberPropertiesCaptions =
                                                    Split(m.MemberProperties(j1) _
                                                        , "||||")
                                                If myAddedMemberPropertiesCaptions.Length >= 2 AndAlso
                                                        Not String.IsNullOrEmpty(
                                                            myAddedMemberPropertiesCaptions(1)
                                                        ) Then
                                                    MyGridControl.Item(myRowIndex, myColIndex + j1 + 1) =
                                                        myAddedMemberPropertiesCaptions(1)
                                                    MyGridControl.SetUserData(myRowIndex, myColIndex + j1 + 1, m.MemberProperties(j1))
                                                    MyGridControl.SetCellStyle(myRowIndex, myColIndex + j1 + 1, stlColumnHeader)
                                                End If
                                            Next

                                        End If

                                        myRowIndex = myRowIndex + 1

                                    Next

                                End If

                                myColIndex = myColIndex + 1 + .MemberPropertiesCount

                            End With
                        Next

                    End If
                End If

                ' myMeasureName carries the format string from one column or row to the next. When
                ' GetFastQueryMeasure returns Nothing, the previous format string stays in use.
                Dim myMeasureName As String = ""
                Dim myMeasureFromFieldList As QueryMeasure = Nothing
                ' Without a data array, only the headers are shown.
                If Not mvarDataArray Is Nothing Then
                    Dim myCurrentCellToDisplay As QueryStaticReportCell

                    measuresPrepare()

                    ' With measures on the column axis, the fill goes column by column, so one
                    ' format string read once per column serves all its cells. Otherwise it goes
                    ' row by row, with one format string per row.
                    If MeasureAxisPosition = AxisType.ColumnAxis Then
                        myColIndex = mvarFixedColumnCount
                        ' The array is read at indices offset by the panel's FixedRowCount and
                        ' FixedColumnCount, while the grid is written at mvarFixedRowCount and
                        ' mvarFixedColumnCount, and the two pairs of counters move in step.
                        ' Example: panel offsets 1,1 and grid offsets 3,2 copy array element (1,1)
                        ' to grid cell (3,2).
                        Dim x As Integer = mvarQueryStaticReportPanel.FixedColumnCount
                        For c = 0 To mvarColumnCount - 1

                            myRowIndex = mvarFixedRowCount
                            Dim y As Integer = mvarQueryStaticReportPanel.FixedRowCount
                            'Take Measure from the first cell in the column 
                            myMeasureFromFieldList =
                                GetFastQueryMeasure(MyGridControl, myRowIndex, myColIndex) 'array column measure
                            If Not myMeasureFromFieldList Is Nothing Then
                                ' FormatStringToUse becomes the Format of the style given to every
                                ' data cell of this column.
                                myMeasureName = myMeasureFromFieldList.FormatStringToUse
                            End If

                            'Spin thru rows
                            For r = 0 To mvarRowCount - 1
                                Dim stlDataCell As C1.Win.C1FlexGrid.CellStyle = stlHeaderCell
                                myCurrentCellToDisplay = CType(mvarDataArray.GetValue(y, x), QueryStaticReportCell)
                                ' Numeric non-null values are stored raw so the style's Format
                                ' string controls their display. Null cells are cleared, and any
                                ' other value is shown as its formatted text.
                                If Not myCurrentCellToDisplay.CellIsNull AndAlso IsNumeric(myCurrentCellToDisplay.CellValue) Then
                                    MyGridControl.Item(myRowIndex, myColIndex) =
                                        myCurrentCellToDisplay.CellValue
                                Else
                                    If myCurrentCellToDisplay.CellIsNull Then
                                        MyGridControl.Item(myRowIndex, myColIndex) =
                                            Nothing
                                    Else
                                        MyGridControl.Item(myRowIndex, myColIndex) =
                                            myCurrentCellToDisplay.CellFormattedValue
                                    End If
                                End If

                                ' A style named "<measure caption>_MeasureStyle" replaces
                                ' DataStyle when one exists. Otherwise a style based on DataStyle
                                ' for this format string is used. Either way the style's Format is
                                ' set to the format string read for this column.
                                If Not MyGridControl.Styles(myCurrentCellToDisplay.CellMeasureCaption & "_MeasureStyle") Is Nothing Then
                                    stlDataCell = MyGridControl.Styles(myCurrentCellToDisplay.CellMeasureCaption & "_MeasureStyle")
                                    stlDataCell.Format = myMeasureName
                                Else
                                    stlDataCell = GetDataFormatStyle(MyGridControl, stlHeaderCell, myMeasureName)
                                End If

                                ' A named style is one object shared by every cell set to it, so a
                                ' Format assigned to a _MeasureStyle above applies to each of
                                ' those cells.
                                MyGridControl.SetCellStyle(myRowIndex, myColIndex, stlDataCell)

                                ' UserData keeps the whole cell object, so its value, formatted
                                ' value and measure caption stay attached to the grid cell.
                                MyGridControl.SetUserData(myRowIndex, myColIndex, myCurrentCellToDisplay)

                                y += 1
                                myRowIndex += 1
                            Next r

                            myColIndex += 1
                            x += 1
                        Next c
                    Else
                        myRowIndex = mvarFixedRowCount
                        Dim y As Integer = mvarQueryStaticReportPanel.FixedRowCount


                        'Spin thru rows
                        For r = 0 To mvarRowCount - 1

                            myColIndex = mvarFixedColumnCount
                            Dim x As Integer = mvarQueryStaticReportPanel.FixedColumnCount

                            'Take Measure from the first cell in the row 
                            myMeasureFromFieldList =
                                GetFastQueryMeasure(MyGridControl, myRowIndex, myColIndex)
                            If Not myMeasureFromFieldList Is Nothing Then
                                myMeasureName = myMeasureFromFieldList.FormatStringToUse
                            End If

                            For c = 0 To mvarColumnCount - 1
                                Dim stlDataCell As C1.Win.C1FlexGrid.CellStyle = stlHeaderCell
                                myCurrentCellToDisplay = CType(mvarDataArray.GetValue(y, x), QueryStaticReportCell)
                                ' Unlike the column-axis branch, a null cell here is written with
                                ' its CellFormattedValue instead of being cleared.
                                If Not myCurrentCellToDisplay.CellIsNull AndAlso IsNumeric(myCurrentCellToDisplay.CellValue) Then
                                    MyGridControl.Item(myRowIndex, myColIndex) =
                                        myCurrentCellToDisplay.CellValue
                                Else
                                    MyGridControl.Item(myRowIndex, myColIndex) =
                                        myCurrentCellToDisplay.CellFormattedValue

                                End If

                                If Not MyGridControl.Styles(myCurrentCellToDisplay.CellMeasureCaption & "_MeasureStyle") Is Nothing Then
                                    stlDataCell = MyGridControl.Styles(myCurrentCellToDisplay.CellMeasureCaption & "_MeasureStyle")
                                    stlDataCell.Format = myMeasureName
                                Else
                                    stlDataCell = GetDataFormatStyle(MyGridControl, stlHeaderCell, myMeasureName)
                                End If

                                MyGridControl.SetCellStyle(myRowIndex, myColIndex, stlDataCell)

                                'store cell object within grid's cell UserData property
                                MyGridControl.SetUserData(myRowIndex, myColIndex, myCurrentCellToDisplay)

                                myColIndex += 1
                                x += 1
                            Next

                            y += 1
                            myRowIndex += 1
                        Next r
                    End If
                End If

                ' The top-left corner where the fixed rows and columns meet gets the row header
                ' style, applied only when the range's style differs from it.
                If mvarFixedRowCount > 0 AndAlso
                        mvarFixedColumnCount > 0 Then
                    Dim crColumnHeader As C1.Win.C1FlexGrid.CellRange _
                        = MyGridControl.GetCellRange(0, 0, _
                                mvarFixedRowCount - 1, mvarFixedColumnCount - 1)

                    If Not crColumnHeader.StyleNew.Equals(stlRowHeader) Then
                        crColumnHeader.Style = stlRowHeader
                    End If
                End If

                ' Sorting is turned off and merging is limited to fixed cells, then enabled on
                ' each fixed row and column, so neighbouring header cells with equal text merge
                ' while data cells do not.
                .AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
                .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.FixedOnly

                For c = 0 To mvarFixedColumnCount - 1
                    MyGridControl.Cols(c).AllowMerging = True
                Next

                For r = 0 To mvarFixedRowCount - 1
                    MyGridControl.Rows(r).AllowMerging = True
                Next

                ' Every column, fixed ones included, is sized to its content once all text is in
                ' place.
                For c = 0 To MyGridControl.Cols.Count - 1
                    MyGridControl.AutoSizeCol(c)
                Next

                .Redraw = True

            End With

        Catch ex As Exception
            ' Any exception ends the fill where it happened. Redraw is restored so the grid is not
            ' left frozen, and the exception is not passed on.
            MyGridControl.Redraw = True
        End Try

    End Sub

    ''' <summary>
    ''' Returns the grid's style named "DataStyle_Format_" plus the format string, creating it from
    ''' stlBase on first use. Each distinct format string therefore gets one style that repeated
    ''' calls reuse. Format is assigned on every call, which for an existing style writes the same
    ''' value again. Example: "#,##0.00" yields the style "DataStyle_Format_#,##0.00".
    ''' </summary>
    Private Function GetDataFormatStyle(ByVal MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal stlBase As C1.Win.C1FlexGrid.CellStyle, ByVal sFormat As String) As C1.Win.C1FlexGrid.CellStyle
        Dim sStyleName As String = "DataStyle_Format_" & sFormat
        Dim stlFormat As C1.Win.C1FlexGrid.CellStyle = MyGridControl.Styles(sStyleName)
        If stlFormat Is Nothing Then
            stlFormat = MyGridControl.Styles.Add(sStyleName, stlBase)
        End If
        stlFormat.Format = sFormat
        Return stlFormat
    End Function

End Class
End Namespace
