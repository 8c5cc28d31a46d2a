' Fills a C1FlexGrid with a static query result. Column-hierarchy members and their member
' properties go into the fixed rows at the top, row-hierarchy names and members go into the fixed
' columns at the left, and cell values from mvarDataArray fill the scrolling area.
' DisplaySimpleCellset does the whole fill: it calls PrepareSimpleGrid first and MeasuresPrepare
' before the data pass, and reads the fixed-row, fixed-column, row-count and column-count fields
' kept on this partial class. Each written cell gets the object it came from as user data, so the
' member, hierarchy, property string or data cell behind any cell can be read back from the grid.
Option Strict Off
Option Explicit On

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports C1.Win.C1FlexGrid
Imports System.Drawing

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryStaticResult
        Implements ITableResult


#Region "SimpleGrid Prepare"
        'MemberProperties: XXX||||YYY||||ZZZ||||
        Protected Overridable Sub DisplaySimpleCellset(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing)
            Dim k As Integer
            Dim myGridcell As QueryStaticReportCell
            Dim cc As Integer
            Dim myColCaption As String
            Dim cr As Integer
            Dim myRowCaption As String
            Dim myQM As QueryMeasure
            Dim mynode, mynode2 As TreeNode
            Dim CubeName As String
            Dim myQSRP As QueryStaticReportPanel
            Dim myQSRH As QueryStaticReportHierarchy
            Dim myQSRM As QueryStaticReportMember
            Dim c, ex As Integer
            Dim r, rr, ec As Integer
            Dim myCR As C1.Win.C1FlexGrid.CellRange
            Dim myImag As System.Drawing.Image
            Dim isProfit As Boolean
            Dim iji As Integer

            Dim i, j As Integer
            Dim mp() As String

            Dim cpmColumnCount As Integer
            Dim cprColumnCount As Integer
            Dim crmColumnCount As Integer
            Dim crpColumnCount As Integer

            Dim myDsc As String

            Dim strFormat As String
            Dim rdc, r1 As Integer

            ' First grid column used for row-hierarchy headers and row member captions; both the
            ' header column counter rdc and the member column counter i start here.
            cpmColumnCount = Me.GridColumnNumberCorrection

            Dim myColCellStyle, myTRHCellStyle, myTCHCellStyle As C1.Win.C1FlexGrid.CellStyle
            Dim myCellStyle As C1.Win.C1FlexGrid.CellStyle

            ' Any exception ends the fill early, and the Catch only turns redrawing back on, so
            ' the grid keeps whatever cells were written before the failure.
            Try

                ' Runs before any cell is written; every row and column index used below addresses
                ' the grid as this call leaves it.
                PrepareSimpleGrid(MyGridControl)

                With MyGridControl

                    ' Each of the three named styles is created only when missing, so a style
                    ' already on the grid keeps its own font, colors and alignment and is reused
                    ' as is.
                    If .Styles("TableRowHeaderStyle") IsNot Nothing Then
                        myTRHCellStyle = .Styles("TableRowHeaderStyle")
                    Else
                        myTRHCellStyle = .Styles.Add("TableRowHeaderStyle")
                        myTRHCellStyle.Font = New System.Drawing.Font(.Font, System.Drawing.FontStyle.Regular)
                        myTRHCellStyle.BackColor = System.Drawing.SystemColors.ControlLight
                        myTRHCellStyle.ForeColor = System.Drawing.SystemColors.ControlText
                        myTRHCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                    End If

                    ' Header cells for row members and member-property headers use this
                    ' left-aligned style.
                    If .Styles("TableColumnHeaderStyle") IsNot Nothing Then
                        myTCHCellStyle = .Styles("TableColumnHeaderStyle")
                    Else
                        myTCHCellStyle = .Styles.Add("TableColumnHeaderStyle")
                        myTCHCellStyle.Font = New System.Drawing.Font(.Font, System.Drawing.FontStyle.Regular)
                        myTCHCellStyle.BackColor = System.Drawing.SystemColors.ControlLight
                        myTCHCellStyle.ForeColor = System.Drawing.SystemColors.ControlText
                        myTCHCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                    End If

                    ' Default style for data cells, right-aligned on white; a per-measure style
                    ' found later replaces it cell by cell.
                    If .Styles("DataStyle") IsNot Nothing Then
                        myColCellStyle = .Styles("DataStyle")
                    Else
                        myColCellStyle = .Styles.Add("DataStyle")
                        myColCellStyle.Font = New System.Drawing.Font(.Font, System.Drawing.FontStyle.Regular)
                        myColCellStyle.BackColor = System.Drawing.Color.White
                        myColCellStyle.ForeColor = System.Drawing.SystemColors.ControlText
                        myColCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                    End If

                    With MyGridControl
                        ' Painting is suspended while the many cell writes happen and turned back
                        ' on at the end or in the Catch.
                        .Redraw = False

                        ' A length of zero or less takes the Else branch, which writes full
                        ' captions without truncation; otherwise both branches fill the column
                        ' headers the same way.
                        If TableRowHeaderLength > 0 Then
                            If Not mvarColumnHeirarchies Is Nothing AndAlso mvarColumnHeirarchies.Count > 0 Then
                                ' j is the header row for the current column hierarchy; each
                                ' hierarchy takes one row for member captions plus one row per
                                ' member property below it.
                                j = 0
                                For Each myQSRH In mvarColumnHeirarchies
                                    ' Each column hierarchy starts again at the first data column,
                                    ' so the members of stacked hierarchies share the same grid
                                    ' columns.
                                    i = mvarFixedColumnCount
                                    If myQSRH.QueryStaticReportMembers.Count > 0 Then

                                        For Each myQSRM In myQSRH.QueryStaticReportMembers
                                            ' A hidden member hides its whole grid column, data
                                            ' cells included.
                                            If Not myQSRM.Visible Then
                                                .Cols(i).Visible = False
                                            End If
                                            ' Captions longer than the limit are cut and get "..."
                                            ' appended, e.g. with a limit of 10 "Electronics
                                            ' Total" becomes "Electronic...".
                                            If myQSRM.MemberCaption.Length > TableRowHeaderLength Then
                                                .Item(j, i) = myQSRM.MemberCaption.Substring(0, System.Math.Min(TableRowHeaderLength, myQSRM.MemberCaption.Length)) & "..."
                                            Else
                                                .Item(j, i) = myQSRM.MemberCaption
                                            End If
                                            ' The member object is stored with the caption so the
                                            ' grid cell can be mapped back to its member.
                                            .SetUserData(j, i, myQSRM)
                                            .SetCellStyle(j, i, myTRHCellStyle)
                                            If myQSRM.MemberPropertiesCount > 0 Then
                                                For k = 0 To myQSRM.MemberPropertiesCount - 1
                                                    ' A member property string has the form
                                                    ' "Name||||Value||||", so Split gives the name in
                                                    ' mp(0) and the value in mp(1); "Color||||Red||||"
                                                    ' yields "Red" here.
                                                    mp = Split(myQSRM.MemberProperties(k), "||||")
                                                    ' Properties with no value part, or an empty one,
                                                    ' leave their row blank for this member.
                                                    If mp.Length >= 2 AndAlso Not String.IsNullOrEmpty(mp(1)) Then
                                                        .Item(j + k + 1, i) = mp(1)
                                                        .SetUserData(j + k + 1, i, myQSRM.MemberProperties(k))
                                                        .SetCellStyle(j + k + 1, i, myTRHCellStyle)
                                                    End If
                                                Next
                                            End If

                                            ' Moves to the next grid column for the next member of
                                            ' the same hierarchy.
                                            i = i + 1
                                        Next
                                    End If

                                    'Member Properties
                                    j = j + (1 + myQSRH.MemberPropertiesCount)
                                Next
                            End If
                        Else
                            ' Same fill as the branch above but with no truncation of member
                            ' captions.
                            If Not mvarColumnHeirarchies Is Nothing AndAlso mvarColumnHeirarchies.Count > 0 Then
                                j = 0
                                For Each myQSRH In mvarColumnHeirarchies
                                    i = mvarFixedColumnCount
                                    If myQSRH.QueryStaticReportMembers.Count > 0 Then

                                        For Each myQSRM In myQSRH.QueryStaticReportMembers
                                            If Not myQSRM.Visible Then
                                                .Cols(i).Visible = False
                                            End If
                                            .Item(j, i) = myQSRM.MemberCaption
                                            .SetUserData(j, i, myQSRM)
                                            .SetCellStyle(j, i, myTRHCellStyle)
                                            If myQSRM.MemberPropertiesCount > 0 Then
                                                For k = 0 To myQSRM.MemberPropertiesCount - 1
                                                    mp = Split(myQSRM.MemberProperties(k), "||||")
                                                    If mp.Length >= 2 AndAlso Not String.IsNullOrEmpty(mp(1)) Then
                                                        .Item(j + k + 1, i) = mp(1)

                                                        .SetUserData(j + k + 1, i, myQSRM.MemberProperties(k))
                                                        .SetCellStyle(j + k + 1, i, myTRHCellStyle)
                                                    End If
                                                Next
                                            End If
                                            i = i + 1
                                        Next
                                    End If

                                    'Member Properties
                                    j = j + (1 + myQSRH.MemberPropertiesCount)
                                Next
                            End If
                        End If

                        ' Row hierarchies are written into the fixed columns: a header row holds
                        ' hierarchy names, and the rows below hold one member per row.
                        If Me.TableColumnHeaderLength > 0 Then
                            If Not mvarRowHeirarchies Is Nothing AndAlso mvarRowHeirarchies.Count > 0 Then
                                ' i is the grid column for the current hierarchy's member
                                ' captions; it advances in step with rdc so captions sit under
                                ' their own header.
                                i = cpmColumnCount
                                ' Hierarchy names go into the last fixed row; with no fixed rows r
                                ' keeps its initial value 0.
                                If mvarFixedRowCount >= 1 Then
                                    r = mvarFixedRowCount - 1
                                End If
                                rdc = cpmColumnCount
                                For Each myQSRH In mvarRowHeirarchies
                                    ' When the dimension and hierarchy names differ, the header
                                    ' shows "Dimension.Hierarchy"; otherwise only the hierarchy
                                    ' name is shown.
                                    If myQSRH.DimensionName <> myQSRH.HierarchyName Then
                                        If (myQSRH.DimensionName & "." & myQSRH.HierarchyName).Length > TableColumnHeaderLength Then
                                            .Item(r, rdc) = (myQSRH.DimensionName & "." & myQSRH.HierarchyName).Substring(0, System.Math.Min(TableColumnHeaderLength, (myQSRH.DimensionName & "." & myQSRH.HierarchyName).Length)) & "..."
                                        Else
                                            .Item(r, rdc) = myQSRH.DimensionName & "." & myQSRH.HierarchyName
                                        End If
                                    Else
                                        If myQSRH.HierarchyName.Length > TableColumnHeaderLength Then
                                            .Item(r, rdc) = myQSRH.HierarchyName.Substring(0, System.Math.Min(TableColumnHeaderLength, myQSRH.HierarchyName.Length)) & "..."
                                        Else
                                            .Item(r, rdc) = myQSRH.HierarchyName
                                        End If
                                    End If
                                    ' Only the hierarchy object is attached here; this header cell
                                    ' gets no explicit style in this step.
                                    .SetUserData(r, rdc, myQSRH)

                                    'Member Properties
                                    If myQSRH.MemberPropertiesCount > 0 Then
                                        For k = 0 To myQSRH.MemberPropertiesCount - 1
                                            ' Property column headers are named after the first
                                            ' member's property strings, so the first member of a
                                            ' hierarchy decides these names for the whole
                                            ' hierarchy.
                                            mp = Split(myQSRH.QueryStaticReportMembers(0).MemberProperties(k), "||||")
                                            If mp.Length >= 2 AndAlso Not String.IsNullOrEmpty(mp(0)) Then
                                                ' The property name from mp(0) gets " (MP)" so
                                                ' property columns can be told apart from hierarchy
                                                ' columns, e.g. "Color (MP)".
                                                .Item(r, rdc + k + 1) = mp(0) & " (MP)"
                                                .SetUserData(r, rdc + k + 1, myQSRH.QueryStaticReportMembers(0).MemberProperties(k))
                                                .SetCellStyle(r, rdc + k + 1, myTCHCellStyle)
                                            End If
                                        Next
                                    End If
                                    ' Each hierarchy takes one column for its name plus one per
                                    ' member property, e.g. with GridColumnNumberCorrection 0 a
                                    ' hierarchy with 2 properties takes columns 0 to 2 and the
                                    ' next hierarchy starts at column 3.
                                    rdc = rdc + (1 + myQSRH.MemberPropertiesCount)

                                    ' Member captions start on the first data row, below all the
                                    ' fixed header rows.
                                    j = mvarFixedRowCount
                                    If myQSRH.QueryStaticReportMembers.Count > 0 Then
                                        For Each myQSRM In myQSRH.QueryStaticReportMembers
                                            If Not myQSRM.Visible Then
                                                ' A hidden member hides its whole grid row, data
                                                ' cells included.
                                                .Rows.Item(j).Visible = False
                                            End If

                                            If myQSRM.MemberCaption.Length > TableColumnHeaderLength Then
                                                .Item(j, i) = myQSRM.MemberCaption.Substring(0, System.Math.Min(TableColumnHeaderLength, myQSRM.MemberCaption.Length)) & "..."
                                            Else
                                                .Item(j, i) = myQSRM.MemberCaption
                                            End If
                                            .SetUserData(j, i, myQSRM)
                                            .SetCellStyle(j, i, myTCHCellStyle)
                                            If myQSRM.MemberPropertiesCount > 0 Then
                                                For k = 0 To myQSRM.MemberPropertiesCount - 1
                                                    mp = Split(myQSRM.MemberProperties(k), "||||")
                                                    If mp.Length >= 2 AndAlso Not String.IsNullOrEmpty(mp(1)) Then
                                                        ' Property values go into the columns right of the
                                                        ' member caption, matching the "(MP)" header columns
                                                        ' written above them.
                                                        .Item(j, i + k + 1) = mp(1)
                                                        .SetUserData(j, i + k + 1, myQSRM.MemberProperties(k))
                                                        .SetCellStyle(j, i + k + 1, myTCHCellStyle)
                                                    End If
                                                Next
                                            End If
                                            j = j + 1
                                        Next
                                    End If
                                    ' Keeps i aligned with rdc: the next hierarchy's captions
                                    ' start after this hierarchy's property columns.
                                    i = i + (1 + myQSRH.MemberPropertiesCount)

                                Next

                            End If
                        Else
                            ' Same fill as the branch above but with no truncation of hierarchy
                            ' names or member captions.
                            If Not mvarRowHeirarchies Is Nothing AndAlso mvarRowHeirarchies.Count > 0 Then
                                i = cpmColumnCount
                                If mvarFixedRowCount >= 1 Then
                                    r = mvarFixedRowCount - 1
                                End If
                                rdc = cpmColumnCount
                                For Each myQSRH In mvarRowHeirarchies
                                    If myQSRH.DimensionName <> myQSRH.HierarchyName Then
                                        ' Hierarchy header without truncation, using the same
                                        ' naming rule as the truncating branch.
                                        .Item(r, rdc) = myQSRH.DimensionName & "." & myQSRH.HierarchyName
                                    Else
                                        .Item(r, rdc) = myQSRH.HierarchyName
                                    End If
                                    .SetUserData(r, rdc, myQSRH)

                                    If myQSRH.MemberPropertiesCount > 0 Then
                                        For k = 0 To myQSRH.MemberPropertiesCount - 1
                                            ' Property header names again come from the first
                                            ' member of the hierarchy.
                                            mp = Split(myQSRH.QueryStaticReportMembers(0).MemberProperties(k), "||||")
                                            If mp.Length >= 2 AndAlso Not String.IsNullOrEmpty(mp(0)) Then
                                                .Item(r, rdc + k + 1) = mp(0) & " (MP)"
                                                .SetUserData(r, rdc + k + 1, myQSRH.QueryStaticReportMembers(0).MemberProperties(k))
                                                .SetCellStyle(r, rdc + k + 1, myTCHCellStyle)
                                            End If
                                        Next
                                    End If

                                    rdc = rdc + (1 + myQSRH.MemberPropertiesCount)

                                    ' Member rows again start at the first data row for every row
                                    ' hierarchy.
                                    j = mvarFixedRowCount
                                    If myQSRH.QueryStaticReportMembers.Count > 0 Then
                                        For Each myQSRM In myQSRH.QueryStaticReportMembers
                                            If Not myQSRM.Visible Then
                                                .Rows.Item(j).Visible = False
                                            End If

                                            .Item(j, i) = myQSRM.MemberCaption
                                            .SetUserData(j, i, myQSRM)
                                            .SetCellStyle(j, i, myTCHCellStyle)
                                            If myQSRM.MemberPropertiesCount > 0 Then
                                                For k = 0 To myQSRM.MemberPropertiesCount - 1
                                                    mp = Split(myQSRM.MemberProperties(k), "||||")
                                                    If mp.Length >= 2 AndAlso Not String.IsNullOrEmpty(mp(1)) Then
                                                        .Item(j, i + k + 1) = mp(1)
                                                        .SetUserData(j, i + k + 1, myQSRM.MemberProperties(k))
                                                        .SetCellStyle(j, i + k + 1, myTCHCellStyle)
                                                    End If
                                                Next
                                            End If
                                            j = j + 1
                                        Next
                                    End If
                                    i = i + (1 + myQSRH.MemberPropertiesCount)
                                Next
                            End If
                        End If

                        ' Cleared so that no format is applied until a measure with a format
                        ' string is found.
                        strFormat = ""
                        'Given an existing query solution, this method
                        'supposes to set the base object used to retrieve data.
                        MeasuresPrepare()
                        ' Reset before the data pass; each lookup below sets it again.
                        myQM = Nothing

                        ' Without a data array only the headers are filled and the data area stays
                        ' as PrepareSimpleGrid left it.
                        If Not mvarDataArray Is Nothing Then
                            ' MeasureAxisPosition 0 fills column by column and looks up the
                            ' measure once per column; any other value fills row by row and looks
                            ' it up once per row.
                            If MeasureAxisPosition = 0 Then
                                cc = mvarFixedColumnCount
                                cprColumnCount = mvarQueryStaticReportPanel.FixedColumnCount
                                For c = 0 To mvarColumnCount - 1
                                    r = mvarFixedRowCount
                                    crpColumnCount = mvarQueryStaticReportPanel.FixedRowCount
                                    ' The measure is looked up from the first data cell of the
                                    ' column, and its format string is then used for every row of
                                    ' that column.
                                    myQM = GetFastQueryMeasure(MyGridControl, r, cc)
                                    If Not myQM Is Nothing Then
                                        ' When no measure is found, strFormat keeps the value set
                                        ' for the previous column.
                                        strFormat = myQM.FormatStringToUse
                                    End If
                                    For k = 0 To mvarRowCount - 1

                                        myCellStyle = myColCellStyle
                                        ' The data array is indexed by row and then column,
                                        ' starting at the panel's fixed counts, while the grid
                                        ' uses this object's own fixed counts, so both positions
                                        ' advance in step but from separate bases.
                                        myGridcell = mvarDataArray.GetValue(crpColumnCount, cprColumnCount)
                                        ' Non-null numeric values are stored raw so the style's
                                        ' Format can render them; anything else is stored as the
                                        ' already formatted text.
                                        If Not myGridcell.CellIsNull AndAlso IsNumeric(myGridcell.CellValue) Then
                                            .Item(r, cc) = myGridcell.CellValue
                                        Else
                                            .Item(r, cc) = myGridcell.CellFormattedValue
                                        End If

                                        ' A style named after the measure caption plus
                                        ' "_MeasureStyle" replaces the default style when it
                                        ' exists on the grid.
                                        If Not .Styles(myGridcell.CellMeasureCaption & "_MeasureStyle") Is Nothing Then
                                            myCellStyle = .Styles(myGridcell.CellMeasureCaption & "_MeasureStyle")
                                            ' The format is set on the named style object itself,
                                            ' so every cell using that style shows the format most
                                            ' recently assigned to it.
                                            myCellStyle.Format = strFormat
                                        End If

                                        ' Style and data cell are attached per cell so each value
                                        ' keeps its measure styling and source.
                                        .SetCellStyle(r, cc, myCellStyle)
                                        .SetUserData(r, cc, myGridcell)
                                        crpColumnCount = crpColumnCount + 1
                                        r = r + 1
                                    Next
                                    cc = cc + 1
                                    cprColumnCount = cprColumnCount + 1
                                Next
                            Else
                                ' Row-major variant: the data array row index and the grid row
                                ' advance once per grid row.
                                r = mvarFixedRowCount
                                crpColumnCount = mvarQueryStaticReportPanel.FixedRowCount
                                For k = 0 To mvarRowCount - 1
                                    cc = mvarFixedColumnCount
                                    cprColumnCount = mvarQueryStaticReportPanel.FixedColumnCount
                                    ' The measure is taken from the first data cell of each row,
                                    ' and its format is used across that row.
                                    myQM = GetFastQueryMeasure(MyGridControl, r, cc)
                                    If Not myQM Is Nothing Then
                                        strFormat = myQM.FormatStringToUse
                                    End If

                                    For c = 0 To mvarColumnCount - 1

                                        myCellStyle = myColCellStyle
                                        ' Same row-then-column indexing into the data array as in
                                        ' the column-major pass.
                                        myGridcell = mvarDataArray.GetValue(crpColumnCount, cprColumnCount)
                                        If Not myGridcell.CellIsNull AndAlso IsNumeric(myGridcell.CellValue) Then
                                            .Item(r, cc) = myGridcell.CellValue
                                        Else
                                            .Item(r, cc) = myGridcell.CellFormattedValue
                                        End If

                                        If Not .Styles(myGridcell.CellMeasureCaption & "_MeasureStyle") Is Nothing Then
                                            myCellStyle = .Styles(myGridcell.CellMeasureCaption & "_MeasureStyle")
                                            myCellStyle.Format = strFormat
                                        End If
                                        .SetCellStyle(r, cc, myCellStyle)
                                        .SetUserData(r, cc, myGridcell)
                                        cc = cc + 1
                                        cprColumnCount = cprColumnCount + 1
                                    Next
                                    ' Next data array row, kept in step with the next grid row.
                                    crpColumnCount = crpColumnCount + 1
                                    r = r + 1
                                Next
                            End If
                        End If

                        'First: set the color of the fixedcolumn in order to obserw the fixed col. for each founded hierarchies
                        If ((mvarFixedRowCount > 0) AndAlso (mvarFixedColumnCount > 0)) Then
                            'color the first fixed Col & Row  Cell according to Row Heirarchy 
                            myCR = .GetCellRange(0, 0, mvarFixedRowCount - 1, mvarFixedColumnCount - 1)
                            ' The top-left corner of fixed rows and columns gets the row-header
                            ' style unless its range style already equals it.
                            If Not myCR.StyleNew.Equals(myTRHCellStyle) Then
                                myCR.Style = myTRHCellStyle
                            End If

                        End If

                        'Autosize columns

                        .AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None

                        ' Merging is limited to fixed cells and then enabled per fixed row and
                        ' column, so repeated header captions next to each other merge while data
                        ' cells never do.
                        .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.FixedOnly

                        ' Every fixed column allows merging, e.g. with 2 fixed columns columns 0
                        ' and 1 are enabled.
                        For iji = 0 To mvarFixedColumnCount - 1
                            .Cols(iji).AllowMerging = True
                        Next

                        For iji = 0 To mvarFixedRowCount - 1
                            .Rows(iji).AllowMerging = True
                        Next

                        ' Column widths are fitted to content after all text is in place, hidden
                        ' columns included.
                        For iji = 0 To .Cols.Count - 1
                            .AutoSizeCol(iji)
                        Next

                        ' Painting resumes only after styling, merging and sizing are finished, so
                        ' the grid repaints once.
                        .Redraw = True

                    End With

                End With
            Catch ex1 As Exception
                ' Restores painting after a failure so the grid does not stay frozen; the
                ' exception itself is not passed on.
                MyGridControl.Redraw = True

            End Try

        End Sub

#End Region

#Region "Simple Grid Properties"


        'Property DataArray is a System.Array that holds the content of the Cells

#End Region

    End Class

End Namespace
