' Colours the data rows of a static query result shown in a C1FlexGrid by following rules packed
' into the RowColorsMembers string, and auto-sizes the grid's columns and rows. The colour routine
' splits that string into rules. For each rule it finds the header cell holding the named
' hierarchy, then walks the data rows, reading the member stored as user data in that column. It
' restyles every data cell of each row whose member matches the rule. Matched cells get named
' styles shared per member and number format, so later rules and later runs reuse and recolour the
' same style objects. Stripe rules are handed to the Stripes methods instead.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Windows.Forms
Imports GarroTix.Utility.ObjectToString
Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryStaticResult
    Implements ITableResult

#Region "colorize rows"
    ''' <summary>
    ''' Applies each colour rule in list order. A rule is a "||"-separated record whose fields, as
    ''' read below, are: 0 hierarchy unique name, 1 member unique name after "Muname:", 3 back
    ''' colour after "BC:", 4 fore colour after "FC:", and optionally 6 mode and 7 match text.
    ''' Fields 2 and 5 are not read here. Failures are shown in a message box rather than passed to
    ''' the caller.
    ''' </summary>
    Private Sub SetTableExtendedTableProperties_SetRowColors(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
        Try
            ' Repainting is suspended so that the many per-cell style changes below do not each
            ' redraw the grid.
            MyGridControl.Redraw = False

            Dim RowColorsHierarchy As String = "" : Dim RowColorsMembers As String = ""
            RowColorsHierarchy = Me.RowColorsHierarchy
            RowColorsMembers = Me.RowColorsMembers


            ' Rules are separated by four bars, while fields inside a rule are separated by two.
            Dim lookhere() As String = Split(RowColorsMembers, "||||")
            If lookhere.Length <= 0 Then Exit Sub
            ' Where six bars separate two rules, splitting on four leaves two bars at the head of
            ' the next piece, e.g. "a||||||b" gives "a" and "||b"; this loop strips them so field
            ' 0 of that rule is the hierarchy name.
            For j As Integer = 0 To lookhere.Length - 1
                If lookhere(j).StartsWith("||") Then lookhere(j) = lookhere(j).Substring(2, lookhere(j).Length - 2)
            Next

            Dim cellStyleHrow As C1.Win.C1FlexGrid.CellStyle : Dim cellStyleHcol As C1.Win.C1FlexGrid.CellStyle : Dim cellStyleData As C1.Win.C1FlexGrid.CellStyle
            cellStyleHrow = StyleFixedRow(MyGridControl, "TableRowHeaderStyle")
            cellStyleHcol = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
            cellStyleData = StyleData(MyGridControl, "DataStyle")
            Dim newstyleName As String = ""
            Dim whatHierarchy As String = ""
            Dim okCol As Integer = 0
            Dim RowHier As QueryStaticReportHierarchy = Nothing
            Dim dataMember As QueryStaticReportMember = Nothing
            Dim ShowThisTemp As C1.Win.C1FlexGrid.CellStyle = Nothing
            Dim showThis As C1.Win.C1FlexGrid.CellStyle = Nothing
            Dim FoundTheColumn As Boolean = False : okCol = 0
            Dim bkgColor As Color
            Dim foreColor As Color

            whatHierarchy = Replace(RowColorsHierarchy, "Huname:", "")

            ' Row colours are applied only in the static table's simple and partial displays. The
            ' full display leaves the grid unchanged.
            Select Case DisplayMode
                Case DisplayModeEnum.TopLevelRowsLandscape, DisplayModeEnum.CompactPivot 'set row colors
                    For i As Integer = 0 To lookhere.Length - 1

                        Dim lookhereMy() As String
                        FoundTheColumn = False
                        lookhereMy = Split(lookhere(i), "||")
                        ' Rules with fewer than six fields are skipped; a rule with exactly six
                        ' has no mode and is handled as mode 1 below.
                        If lookhereMy.Length < 6 Then Continue For

                        'find the hierarchy starting row if row
                        whatHierarchy = lookhereMy(0) : If whatHierarchy Is Nothing Then Continue For

                        Try
                            ' Scans the header rows from the lowest fixed row upward and, within a
                            ' row, the fixed columns left to right. The first cell whose user data
                            ' is the rule's hierarchy (names compared without case) sets okCol,
                            ' the column whose user data is read for every data row. okCol is
                            ' written only on a match, so otherwise it keeps its earlier value.
                            For j As Integer = MyGridControl.Rows.Fixed - 1 To 0 Step -1
                                For k As Integer = 0 To mvarFixedColumnCount - 1
                                    If (TypeOf (MyGridControl.GetUserData(j, k)) Is QueryStaticReportHierarchy) Then
                                        RowHier = CType(MyGridControl.GetUserData(j, k), QueryStaticReportHierarchy)
                                        If Not RowHier Is Nothing AndAlso whatHierarchy.ToUpper() = RowHier.HierarchyUniqueName.ToUpper Then
                                            FoundTheColumn = True : okCol = k
                                            Exit For
                                        End If
                                    End If
                                Next
                                If FoundTheColumn Then Exit For
                            Next j
                        Catch ex As Exception
                            ' A failure while scanning headers is reported but does not stop this
                            ' rule; processing goes on with FoundTheColumn as it stood.
                            MessageBox.Show("SetRowColors-Hierarchy index", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try

                        If Not FoundTheColumn Then
                            newstyleName = Replace(lookhereMy(1), "Muname:", "")
                            bkgColor = Color.FromArgb(CInt(Replace(lookhereMy(3), "BC:", "")))
                            foreColor = Color.FromArgb(CInt(Replace(lookhereMy(4), "FC:", "")))
                            ' Without a matching hierarchy column, only a rule with no mode, or
                            ' with mode 6 or 8 (which do not use that column), goes on. Any other
                            ' mode skips this rule, and the loop moves on to the next rule.
                            If Not (lookhereMy.Length < 7 OrElse lookhereMy(6).StartsWith("6") OrElse lookhereMy(6).StartsWith("8")) Then Continue For
                        End If
                        newstyleName = Replace(lookhereMy(1), "Muname:", "")
                        ' Color.FromArgb here takes one packed ARGB integer, so "BC:-1" gives
                        ' opaque white and "BC:-16777216" opaque black. A non-numeric value makes
                        ' CInt throw outside the per-rule Try, which reaches the outer Catch and
                        ' ends the pass, so no later rule is applied.
                        bkgColor = Color.FromArgb(CInt(Replace(lookhereMy(3), "BC:", "")))
                        foreColor = Color.FromArgb(CInt(Replace(lookhereMy(4), "FC:", "")))

                        'muname format the data if we have the selected hierarchy in a column
                        Try
                            ' The mode is tested by its first character only, so "1" and "12" both
                            ' pick this exact-match branch, as does a rule with no seventh field.
                            ' A row matches when its member's unique name equals field 1, ignoring
                            ' case.
                            If lookhereMy.Length < 7 OrElse lookhereMy(6).StartsWith("1") Then
                                ' Data rows start right after the fixed rows and number RowCount;
                                ' data columns start after mvarFixedColumnCount fixed columns and
                                ' number ColumnCount.
                                For j As Integer = MyGridControl.Rows.Fixed To MyGridControl.Rows.Fixed + RowCount - 1
                                    If (TypeOf (MyGridControl.GetUserData(j, okCol)) Is QueryStaticReportMember) Then
                                        dataMember = CType(MyGridControl.GetUserData(j, okCol), QueryStaticReportMember)
                                        If Not dataMember Is Nothing AndAlso dataMember.MemberUniqueName.ToUpper() = newstyleName.ToUpper Then

                                            For k As Integer = mvarFixedColumnCount To mvarFixedColumnCount + ColumnCount - 1
                                                showThis = MyGridControl.GetCellStyle(j, k)
                                                If showThis Is Nothing Then Continue For
                                                ' A missing format is written back into the cell's
                                                ' current style as an empty string, giving a style
                                                ' name such as "NRMS_xdata[Product].[Bikes]_R__C_".
                                                If showThis.Format Is Nothing Then showThis.Format = ""
                                                ' One named style is kept per member and format,
                                                ' e.g. member [Product].[Bikes] with format N2 uses
                                                ' "NRMS_xdata[Product].[Bikes]_R_N2_C_". Every cell
                                                ' of that member with that format ends up sharing
                                                ' it, so the colours set below reach all of them,
                                                ' and a later rule matching the same row recolours
                                                ' the same style. An unknown name is expected to
                                                ' look up as Nothing.
                                                If Not MyGridControl.Styles("NRMS_xdata" & dataMember.MemberUniqueName & "_R_" & showThis.Format & "_C_") Is Nothing Then
                                                    ShowThisTemp = MyGridControl.Styles("NRMS_xdata" & dataMember.MemberUniqueName & "_R_" & showThis.Format & "_C_")

                                                    ' An existing style is passed with the cell's
                                                    ' current style to CellStyleClone, and the returned
                                                    ' style is the one recoloured and assigned.
                                                    ShowThisTemp = CellStyleClone(ShowThisTemp, showThis)

                                                Else
                                                    ' With no style of that name yet, one is added to
                                                    ' the grid's collection under that name, with the
                                                    ' cell's current style as the second argument.
                                                    ShowThisTemp = MyGridControl.Styles.Add("NRMS_xdata" & dataMember.MemberUniqueName & "_R_" & showThis.Format & "_C_", showThis)
                                                End If
                                                ' The FC value becomes the cell background and the
                                                ' BC value the text colour; the stripe calls below
                                                ' also take the two values in this order.
                                                With ShowThisTemp
                                                    .BackColor = foreColor
                                                    .ForeColor = bkgColor
                                                End With
                                                MyGridControl.SetCellStyle(j, k, ShowThisTemp)
                                            Next


                                        End If
                                    End If
                                Next j

                            ElseIf lookhereMy.Length >= 7 AndAlso lookhereMy(6).StartsWith("2") Then
                                For j As Integer = MyGridControl.Rows.Fixed To MyGridControl.Rows.Fixed + RowCount - 1
                                    If (TypeOf (MyGridControl.GetUserData(j, okCol)) Is QueryStaticReportMember) Then
                                        dataMember = CType(MyGridControl.GetUserData(j, okCol), QueryStaticReportMember)
                                        ' Mode 2 matches captions that start with field 7,
                                        ' ignoring case. Modes 2 to 5 read field 7, so a rule
                                        ' without it throws at the first member row; the Catch
                                        ' below reports that and the loop moves on to the next
                                        ' rule. An empty field 7 matches every member row in modes
                                        ' 2 to 4.
                                        If Not dataMember Is Nothing AndAlso dataMember.MemberCaption.ToUpper.StartsWith(lookhereMy(7).ToUpper) Then

                                            For k As Integer = mvarFixedColumnCount To mvarFixedColumnCount + ColumnCount - 1
                                                showThis = MyGridControl.GetCellStyle(j, k)
                                                If showThis Is Nothing Then Continue For
                                                If showThis.Format Is Nothing Then showThis.Format = ""
                                                If Not MyGridControl.Styles("NRMS_xdata" & dataMember.MemberUniqueName & "_R_" & showThis.Format & "_C_") Is Nothing Then
                                                    ShowThisTemp = MyGridControl.Styles("NRMS_xdata" & dataMember.MemberUniqueName & "_R_" & showThis.Format & "_C_")

                                                    ShowThisTemp = CellStyleClone(ShowThisTemp, showThis)

                                                Else
                                                    ShowThisTemp = MyGridControl.Styles.Add("NRMS_xdata" & dataMember.MemberUniqueName & "_R_" & showThis.Format & "_C_", showThis)
                                                End If
                                                With ShowThisTemp
                                                    .BackColor = foreColor
                                                    .ForeColor = bkgColor
                                                End With
                                                MyGridControl.SetCellStyle(j, k, ShowThisTemp)
                                            Next


                                        End If
                                    End If
                                Next j
                                'name end format
                            ElseIf lookhereMy.Length >= 7 AndAlso lookhereMy(6).StartsWith("3") Then
                                For j As Integer = MyGridControl.Rows.Fixed To MyGridControl.Rows.Fixed + RowCount - 1
                                    If (TypeOf (MyGridControl.GetUserData(j, okCol)) Is QueryStaticReportMember) Then
                                        dataMember = CType(MyGridControl.GetUserData(j, okCol), QueryStaticReportMember)
                                        ' Mode 3 matches captions that end with field 7, ignoring
                                        ' case.
                                        If Not dataMember Is Nothing AndAlso dataMember.MemberCaption.ToUpper.EndsWith(lookhereMy(7).ToUpper) Then

                                            For k As Integer = mvarFixedColumnCount To mvarFixedColumnCount + ColumnCount - 1
                                                showThis = MyGridControl.GetCellStyle(j, k)
                                                If showThis Is Nothing Then Continue For
                                                If showThis.Format Is Nothing Then showThis.Format = ""
                                                If Not MyGridControl.Styles("NRMS_xdata" & dataMember.MemberUniqueName & "_R_" & showThis.Format & "_C_") Is Nothing Then
                                                    ShowThisTemp = MyGridControl.Styles("NRMS_xdata" & dataMember.MemberUniqueName & "_R_" & showThis.Format & "_C_")

                                                    ShowThisTemp = CellStyleClone(ShowThisTemp, showThis)

                                                Else
                                                    ShowThisTemp = MyGridControl.Styles.Add("NRMS_xdata" & dataMember.MemberUniqueName & "_R_" & showThis.Format & "_C_", showThis)
                                                End If
                                                With ShowThisTemp
                                                    .BackColor = foreColor
                                                    .ForeColor = bkgColor
                                                End With
                                                MyGridControl.SetCellStyle(j, k, ShowThisTemp)
                                            Next


                                        End If
                                    End If
                                Next j
                                'name inside format
                            ElseIf lookhereMy.Length >= 7 AndAlso lookhereMy(6).StartsWith("4") Then
                                For j As Integer = MyGridControl.Rows.Fixed To MyGridControl.Rows.Fixed + RowCount - 1
                                    If (TypeOf (MyGridControl.GetUserData(j, okCol)) Is QueryStaticReportMember) Then
                                        dataMember = CType(MyGridControl.GetUserData(j, okCol), QueryStaticReportMember)
                                        ' Mode 4 matches captions that contain field 7 anywhere,
                                        ' ignoring case.
                                        If Not dataMember Is Nothing AndAlso dataMember.MemberCaption.ToUpper.Contains(lookhereMy(7).ToUpper) Then

                                            For k As Integer = mvarFixedColumnCount To mvarFixedColumnCount + ColumnCount - 1
                                                showThis = MyGridControl.GetCellStyle(j, k)
                                                If showThis Is Nothing Then Continue For
                                                If showThis.Format Is Nothing Then showThis.Format = ""
                                                If Not MyGridControl.Styles("NRMS_xdata" & dataMember.MemberUniqueName & "_R_" & showThis.Format & "_C_") Is Nothing Then
                                                    ShowThisTemp = MyGridControl.Styles("NRMS_xdata" & dataMember.MemberUniqueName & "_R_" & showThis.Format & "_C_")

                                                    ShowThisTemp = CellStyleClone(ShowThisTemp, showThis)

                                                Else
                                                    ShowThisTemp = MyGridControl.Styles.Add("NRMS_xdata" & dataMember.MemberUniqueName & "_R_" & showThis.Format & "_C_", showThis)
                                                End If
                                                With ShowThisTemp
                                                    .BackColor = foreColor
                                                    .ForeColor = bkgColor
                                                End With
                                                MyGridControl.SetCellStyle(j, k, ShowThisTemp)
                                            Next


                                        End If
                                    End If
                                Next j
                            ElseIf lookhereMy.Length >= 7 AndAlso lookhereMy(6).StartsWith("5") Then
                                For j As Integer = MyGridControl.Rows.Fixed To MyGridControl.Rows.Fixed + RowCount - 1
                                    If (TypeOf (MyGridControl.GetUserData(j, okCol)) Is QueryStaticReportMember) Then
                                        dataMember = CType(MyGridControl.GetUserData(j, okCol), QueryStaticReportMember)
                                        ' Mode 5 matches by level, so every row whose member's
                                        ' level unique name equals field 7 is coloured, not just
                                        ' one member.
                                        If Not dataMember Is Nothing AndAlso dataMember.LevelUniqueName.ToUpper() = lookhereMy(7).ToUpper Then

                                            For k As Integer = mvarFixedColumnCount To mvarFixedColumnCount + ColumnCount - 1
                                                showThis = MyGridControl.GetCellStyle(j, k)
                                                If showThis Is Nothing Then Continue For
                                                If showThis.Format Is Nothing Then showThis.Format = ""
                                                If Not MyGridControl.Styles("NRMS_xdata" & dataMember.MemberUniqueName & "_R_" & showThis.Format & "_C_") Is Nothing Then
                                                    ShowThisTemp = MyGridControl.Styles("NRMS_xdata" & dataMember.MemberUniqueName & "_R_" & showThis.Format & "_C_")

                                                    ShowThisTemp = CellStyleClone(ShowThisTemp, showThis)

                                                Else
                                                    ShowThisTemp = MyGridControl.Styles.Add("NRMS_xdata" & dataMember.MemberUniqueName & "_R_" & showThis.Format & "_C_", showThis)
                                                End If
                                                With ShowThisTemp
                                                    .BackColor = foreColor
                                                    .ForeColor = bkgColor
                                                End With
                                                MyGridControl.SetCellStyle(j, k, ShowThisTemp)
                                            Next


                                        End If
                                    End If
                                Next j
                                'striped rows
                            ElseIf lookhereMy.Length >= 7 AndAlso lookhereMy(6).StartsWith("6") Then

                                ' Mode 6 hands colouring to StripesDoWork without okCol or any
                                ' member match, which is why the not-found check above lets it
                                ' through.
                                Call StripesDoWork(MyGridControl, foreColor, bkgColor)
                                'end striped rows
                            ElseIf lookhereMy.Length >= 7 AndAlso lookhereMy(6).StartsWith("7") Then
                                ' Mode 7 calls StripesHierarchyColumnIndex with this rule's field
                                ' 0, and then StripesDoWorkH with field 1's member name. It is
                                ' reached only when the hierarchy column was found, since the
                                ' not-found check skips mode 7.
                                Call StripesHierarchyColumnIndex(MyGridControl, whatHierarchy)
                                Call StripesDoWorkH(MyGridControl, foreColor, bkgColor, newstyleName)

                            ElseIf lookhereMy.Length >= 7 AndAlso lookhereMy(6).StartsWith("8") Then
                                ' Mode 8 passes field 7 to StripesPrepare, then calls
                                ' StripesHierarchyColumnIndex with an empty name before
                                ' StripesDoWork, so it too runs without a found hierarchy column.
                                Call StripesPrepare(lookhereMy(7))
                                Call StripesHierarchyColumnIndex(MyGridControl, "")
                                Call StripesDoWork(MyGridControl, foreColor, bkgColor)

                            End If
                        Catch ex As Exception
                            ' Reports a failure within one rule; the loop then continues with the
                            ' next rule.
                            MessageBox.Show("SetExtendedTableProperties_RowColore - CPTS -Colorize", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                    Next i

                Case Else

            End Select
        Catch ex As Exception
            ' Reached by failures outside the per-rule Try blocks, such as a non-numeric colour
            ' value; rules after the failing one are not applied.
            MessageBox.Show("SetExtendedTableProperties_RowColore - CPTS", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Every way out, other displays and the Exit Sub above included, draws the grid again.
            MyGridControl.Redraw = True
        End Try
    End Sub

    ''' <summary>
    ''' Private wrapper over bDidWeHaveStripesRow; both accessors pass the value straight through,
    ''' as does DidWeHaveStripesCol for its own field.
    ''' </summary>
    Private Property DidWeHaveStripesRow() As Boolean
        Get
            Return bDidWeHaveStripesRow
        End Get
        Set(ByVal Value As Boolean)
            bDidWeHaveStripesRow = Value
        End Set
    End Property

    Private Property DidWeHaveStripesCol() As Boolean
        Get
            Return bDidWeHaveStripesCol
        End Get
        Set(ByVal Value As Boolean)
            bDidWeHaveStripesCol = Value
        End Set
    End Property


#End Region



#Region "Auto size"

    ''' <summary>
    ''' Auto-sizes columns first and rows second, each behind its own force-skip flag and size
    ''' limits. All comparisons are strict, so a count equal to a limit skips that sizing.
    ''' </summary>
    Public Sub AutoSizeRandC(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
        If Not bAutosizeColForceSkip Then
            ' Cols.Count includes the fixed columns, so header columns count toward
            ' AutoSizeColTreshold.
            If MyGridControl.Cols.Count < AutoSizeColTreshold Then
                ' Column sizing also needs fewer than 10000 rows in total, fixed rows included;
                ' e.g. a grid of 12000 rows keeps its column widths whatever AutoSizeColTreshold
                ' is.
                If MyGridControl.Rows.Count < 10000 Then
                    MyGridControl.AutoSizeCols()
                End If
            End If
        End If
        If Not bAutosizeRowForceSkip Then
            If MyGridControl.Rows.Count < AutoSizeRowTreshold Then
                ' Rows are left at their current heights whenever DoWeHaveRowheight is true, even
                ' when the grid is small enough to size.
                If Not Me.DoWeHaveRowheight Then
                    MyGridControl.AutoSizeRows()
                End If
            End If
        End If
    End Sub
#End Region

End Class
End Namespace
