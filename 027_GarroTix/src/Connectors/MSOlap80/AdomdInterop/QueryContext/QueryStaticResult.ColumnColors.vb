' Applies colour rules to the data cells of a C1FlexGrid that shows a static query result, as one
' part of the partial QueryStaticResult class. The rules come from ColumnColorsMembers, which is
' split into rules on "||||" and into fields on "||". For each rule, the fixed rows are searched
' for a column member of the named hierarchy. In that fixed row, columns are then matched by
' member unique name, by caption prefix, suffix or substring, or by level, and the RowCount data
' rows of each matching column get a named cell style carrying the rule's colours. Rules of modes
' 6 and 7 hand their colours to stripe helpers instead, and grid drawing stays suspended until the
' end.
Imports System.Drawing

Imports C1.Win.C1FlexGrid

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryStaticResult
        Implements ITableResult

#Region " Class Variables Declarations"


#End Region

#Region " Private Functions "

        ''' <summary>
        ''' Reads ColumnColorsMembers and restyles MyGridControl in place; nothing is returned, and
        ''' the grid passed ByRef is used but never reassigned. Rules are applied in their listed
        ''' order, so where two rules of modes 1 to 5 reach the same cell, the later rule sets that
        ''' cell's style last.
        ''' </summary>
        Private Sub SetTableExtendedTableProperties_SetColumnColors(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)

            Try
                ' Drawing is suspended while many cells are restyled. It is turned back on when the
                ' method ends, whatever the display and however it leaves (Finally below).
                MyGridControl.Redraw = False
                Dim Row As Integer

                Dim BackColor As System.Drawing.Color
                Dim ForeColor As System.Drawing.Color
                ' This class field is set on every call, before any rule is read and whatever the
                ' display mode.
                StripesHierarchyStart_Col = mvarFixedRowCount + 1
                Dim Hierarchy As String = ""
                Dim Members As String = ""
                Hierarchy = ColumnColorsHierarchy
                Members = ColumnColorsMembers


                ' Example: "A||B||||||C||D" splits into "A||B" and "||C||D", and the loop below
                ' strips the leading separator so that the second rule becomes "C||D".
                Dim Colors As String() = Split(Members, "||||")
                ' Leaving here still passes through Finally, so Redraw is switched back on.
                If Colors.Length <= 0 Then Exit Sub
                Dim i As Integer
                For i = 0 To Colors.Length - 1
                    ' Only one leading "||" is removed from each rule.
                    If Colors(i).StartsWith("||") Then Colors(i) = Colors(i).Substring(2, Colors(i).Length - 2)
                Next


                Dim RowHeaderCellStyle As CellStyle
                Dim ColumnHeaderCellStyle As CellStyle
                Dim DataCellStyle As CellStyle
                Dim TempCellStyle As CellStyle
                Dim DataStyleCellStyle As CellStyle

                ' These three style calls run before the display mode is checked, so they happen
                ' for every mode.
                RowHeaderCellStyle = StyleFixedRow(MyGridControl, "TableRowHeaderStyle")
                ColumnHeaderCellStyle = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
                DataStyleCellStyle = StyleData(MyGridControl, "DataStyle")

                Dim tvr As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember
                Dim tvc As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember

                Dim ch As Integer
                Dim TopLevelRowIndex As Integer

                Dim HuCell_ROW As Integer
                Dim HuCell_COL As Integer

                HuCell_ROW = mvarFixedColumnCount + 1
                HuCell_COL = 2
                TopLevelRowIndex = 2


                Dim MemberUniqueName_Hierarchy As String
                Dim TempHuname As String

                ' These two variables hold the result of the header search for the current rule:
                ' whether a fixed-row cell matched, and in which fixed row it sits. The flag is
                ' reset for each rule, and the row index is read only after a hit.
                Dim IsHUNAME_Row_Hit As Boolean
                Dim HurowUnique As Integer

                Dim OwningHierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
                Dim ParserMember As QueryTableParserMember
                Dim HUNAME_QRSM As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember
                MemberUniqueName_Hierarchy = ""
                TempHuname = ""
                HurowUnique = 0
                OwningHierarchy = Nothing
                tvc = Nothing
                ParserMember = Nothing
                TempCellStyle = Nothing
                DataCellStyle = Nothing
                IsHUNAME_Row_Hit = False
                HurowUnique = 0

                ' Each rule overwrites TempHuname with its own first field before the value is
                ' read.
                TempHuname = Replace(ColumnColorsHierarchy, "Huname:", "")
                ' Column colour rules are applied only in the static table's simple and partial displays.
                Select Case DisplayMode
                    Case DisplayModeEnum.DrillRowsMembersByIndex, DisplayModeEnum.DrillRowsMembersUniqueName

                        tvr = Nothing
                        HUNAME_QRSM = Nothing
                        ' An exception while processing a rule ends only that rule, without a
                        ' message. The outer handler only sees failures that happen before this
                        ' block.
                        For ch = 0 To Colors.Length - 1
                            Try
                                IsHUNAME_Row_Hit = False
                                ' The fields read here are 0, the hierarchy unique name; 1, the
                                ' member unique name after "Muname:"; 3 and 4, the colours after
                                ' "BC:" and "FC:"; 6, the match mode; and 7, the match text. Field
                                ' 0 is compared as it stands, with no prefix removed. Example:
                                ' "[Product]||Muname:[Product].[Bikes]||x||BC:-16777216||FC:-1||y||1"
                                ' colours the [Product].[Bikes] column with black text on white.
                                Dim Vec As String() = Split(Colors(ch), "||")
                                ' A rule with fewer than six fields is skipped with no message.
                                If Vec.Length >= 6 Then
                                    TempHuname = Vec(0)
                                    If TempHuname Is Nothing Then
                                        Continue For
                                    End If
                                    ' The header search runs over the columns from
                                    ' mvarFixedColumnCount, left to right, and within each column
                                    ' over the fixed rows from the bottom up to row 0. The first
                                    ' cell whose member belongs to the rule's hierarchy wins. So
                                    ' the leftmost matching column decides the result, and within
                                    ' that column the lowest fixed row decides it.
                                    For rwIdx As Integer = mvarFixedColumnCount To MyGridControl.Cols.Count - 1
                                        For rwTopLevelRowIndex As Integer = MyGridControl.Rows.Fixed - 1 To 0 Step -1
                                            ' Cells with no user data, or with user data of
                                            ' another type, are passed over.
                                            If TypeOf MyGridControl.GetUserData(rwTopLevelRowIndex, rwIdx) Is GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember Then
                                                HUNAME_QRSM = CType(MyGridControl.GetUserData(rwTopLevelRowIndex, rwIdx), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember)
                                                If Not HUNAME_QRSM Is Nothing Then
                                                    ' The comparison ignores case. A member whose
                                                    ' HierarchyUniqueName is Nothing throws here, and
                                                    ' the inner Catch then drops the rule.
                                                    If Not HUNAME_QRSM Is Nothing AndAlso TempHuname.ToUpper = HUNAME_QRSM.HierarchyUniqueName.ToUpper Then
                                                        IsHUNAME_Row_Hit = True
                                                        HurowUnique = rwTopLevelRowIndex
                                                        Exit For
                                                    End If
                                                End If
                                            End If
                                        Next
                                        ' Once the inner loop has found the hierarchy, this also
                                        ' leaves the column loop.
                                        If IsHUNAME_Row_Hit Then Exit For
                                    Next


                                    ' A rule whose hierarchy is not found among the header rows
                                    ' is skipped, and the next rule is applied.
                                    If Not IsHUNAME_Row_Hit Then Continue For
                                    ' This is field 1 with its "Muname:" prefix removed. Mode 1
                                    ' compares against it, and mode 7 passes it on.
                                    MemberUniqueName_Hierarchy = Replace(Vec(1), "Muname:", "")
                                    ' The value in the "BC:" field becomes ForeColor and the value
                                    ' in the "FC:" field becomes BackColor.
                                    ' Color.FromArgb(Integer) reads the alpha from the top byte,
                                    ' so -16777216 (&HFF000000) is opaque black, while 255 has
                                    ' alpha zero and draws as fully transparent blue. A
                                    ' non-numeric value makes CInt throw, and the inner Catch then
                                    ' drops this rule.
                                    ForeColor = Color.FromArgb(CInt(Replace(Vec(3), "BC:", "")))
                                    BackColor = Color.FromArgb(CInt(Replace(Vec(4), "FC:", "")))
                                    ' A six-field rule, or one whose seventh field starts with
                                    ' "1", matches by member unique name. Only the first character
                                    ' is tested, so "12" counts as mode 1, and a field starting
                                    ' with anything other than 1 to 7 colours nothing. Or
                                    ' evaluates both sides, but the AndAlso keeps Vec(6) from
                                    ' being read on a six-field rule.
                                    If Vec.Length < 7 Or ((Vec.Length > 6) AndAlso (Vec(6).StartsWith("1"))) Then
                                        ' Every column of the found fixed row whose member unique
                                        ' name equals field 1, ignoring case, is coloured, not
                                        ' only the first such column.
                                        For colIndex As Integer = mvarFixedColumnCount To MyGridControl.Cols.Count - 1
                                            If TypeOf MyGridControl.GetUserData(HurowUnique, colIndex) Is GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember Then
                                                tvc = CType(MyGridControl.GetUserData(HurowUnique, colIndex), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember)
                                                If Not tvc Is Nothing AndAlso tvc.MemberUniqueName.ToUpper = MemberUniqueName_Hierarchy.ToUpper Then
                                                    ' The data rows are the RowCount rows right below
                                                    ' the fixed rows. With RowCount at zero, nothing is
                                                    ' styled.
                                                    For Row = MyGridControl.Rows.Fixed To MyGridControl.Rows.Fixed + RowCount - 1


                                                        ' The cell's current style is the base, so its
                                                        ' format and other settings carry into the coloured
                                                        ' style.
                                                        DataCellStyle = MyGridControl.GetCellStyle(Row, colIndex)
                                                        ' An unset Format is replaced with an empty one on
                                                        ' the cell's current style object itself, before the
                                                        ' style name is built.
                                                        If DataCellStyle.Format Is Nothing Then
                                                            DataCellStyle.Format = ""
                                                        End If
                                                        ' There is one named style per member and format.
                                                        ' For example, member [Product].[Bikes] with format
                                                        ' N2 gives "NCMS_xdata[Product].[Bikes]_C_N2_R_".
                                                        ' The name holds no rule data, so other rows and
                                                        ' later rules with the same member and format find
                                                        ' the same name. The code treats a name that is not
                                                        ' in the collection as Nothing.
                                                        If Not MyGridControl.Styles("NCMS_xdata" & tvc.MemberUniqueName & "_C_" & DataCellStyle.Format & "_R_") Is Nothing Then
                                                            TempCellStyle = MyGridControl.Styles("NCMS_xdata" & tvc.MemberUniqueName & "_C_" & DataCellStyle.Format & "_R_")
                                                            ' An existing style is handed, together with the
                                                            ' cell's current style, to CellStyleClone. The style
                                                            ' that call returns is the one that gets coloured
                                                            ' and assigned.
                                                            TempCellStyle = CellStyleClone(TempCellStyle, DataCellStyle)
                                                        Else
                                                            ' A missing name is added as a new style based on
                                                            ' the cell's current style.
                                                            TempCellStyle = MyGridControl.Styles.Add("NCMS_xdata" & tvc.MemberUniqueName & "_C_" & DataCellStyle.Format & "_R_", DataCellStyle)
                                                        End If

                                                        TempCellStyle.BackColor = BackColor
                                                        TempCellStyle.ForeColor = ForeColor
                                                        ' The colours are set on the style before it is
                                                        ' assigned to the cell.
                                                        MyGridControl.SetCellStyle(Row, colIndex, TempCellStyle)
                                                    Next
                                                End If
                                            End If
                                        Next
                                    ElseIf Vec.Length > 6 AndAlso Vec(6).StartsWith("2") Then
                                        ' Mode 2 colours the columns of the found fixed row whose
                                        ' member caption starts with field 7, ignoring case; for
                                        ' example, "bi" matches "Bikes". Field 1 plays no part in
                                        ' the match, but the style name still uses the matched
                                        ' member's unique name. The restyling steps are the same
                                        ' as in mode 1.
                                        For colIndex As Integer = mvarFixedColumnCount To MyGridControl.Cols.Count - 1
                                            If TypeOf MyGridControl.GetUserData(HurowUnique, colIndex) Is GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember Then
                                                tvc = CType(MyGridControl.GetUserData(HurowUnique, colIndex), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember)
                                                ' This check reads an eighth field. A rule with
                                                ' exactly seven fields throws here, and the inner
                                                ' Catch then drops this rule. The same
                                                ' applies to modes 3, 4 and 5.
                                                If Not tvc Is Nothing AndAlso tvc.MemberCaption.ToUpper.StartsWith(Vec(7).ToUpper) Then
                                                    For Row = MyGridControl.Rows.Fixed To MyGridControl.Rows.Fixed + RowCount - 1
                                                        DataCellStyle = MyGridControl.GetCellStyle(Row, colIndex)
                                                        If DataCellStyle.Format Is Nothing Then
                                                            DataCellStyle.Format = ""
                                                        End If
                                                        If Not MyGridControl.Styles("NCMS_xdata" & tvc.MemberUniqueName & "_C_" & DataCellStyle.Format & "_R_") Is Nothing Then
                                                            TempCellStyle = MyGridControl.Styles("NCMS_xdata" & tvc.MemberUniqueName & "_C_" & DataCellStyle.Format & "_R_")
                                                            TempCellStyle = CellStyleClone(TempCellStyle, DataCellStyle)
                                                        Else
                                                            TempCellStyle = MyGridControl.Styles.Add("NCMS_xdata" & tvc.MemberUniqueName & "_C_" & DataCellStyle.Format & "_R_", DataCellStyle)
                                                        End If
                                                        TempCellStyle.BackColor = BackColor
                                                        TempCellStyle.ForeColor = ForeColor

                                                        MyGridControl.SetCellStyle(Row, colIndex, TempCellStyle)
                                                    Next
                                                End If
                                            End If
                                        Next
                                    ElseIf Vec.Length > 6 AndAlso Vec(6).StartsWith("3") Then
                                        ' Mode 3 matches a caption that ends with field 7,
                                        ' ignoring case: "kes" matches "Bikes", while "bi" does
                                        ' not.
                                        For colIndex As Integer = mvarFixedColumnCount To MyGridControl.Cols.Count - 1
                                            If TypeOf MyGridControl.GetUserData(HurowUnique, colIndex) Is GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember Then
                                                tvc = CType(MyGridControl.GetUserData(HurowUnique, colIndex), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember)
                                                If Not tvc Is Nothing AndAlso tvc.MemberCaption.ToUpper.EndsWith(Vec(7).ToUpper) Then
                                                    For Row = MyGridControl.Rows.Fixed To MyGridControl.Rows.Fixed + RowCount - 1
                                                        DataCellStyle = MyGridControl.GetCellStyle(Row, colIndex)
                                                        If DataCellStyle.Format Is Nothing Then
                                                            DataCellStyle.Format = ""
                                                        End If
                                                        If Not MyGridControl.Styles("NCMS_xdata" & tvc.MemberUniqueName & "_C_" & DataCellStyle.Format & "_R_") Is Nothing Then
                                                            TempCellStyle = MyGridControl.Styles("NCMS_xdata" & tvc.MemberUniqueName & "_C_" & DataCellStyle.Format & "_R_")
                                                            TempCellStyle = CellStyleClone(TempCellStyle, DataCellStyle)
                                                        Else
                                                            TempCellStyle = MyGridControl.Styles.Add("NCMS_xdata" & tvc.MemberUniqueName & "_C_" & DataCellStyle.Format & "_R_", DataCellStyle)
                                                        End If
                                                        TempCellStyle.BackColor = BackColor
                                                        TempCellStyle.ForeColor = ForeColor

                                                        MyGridControl.SetCellStyle(Row, colIndex, TempCellStyle)
                                                    Next
                                                End If
                                            End If
                                        Next
                                    ElseIf Vec.Length > 6 AndAlso Vec(6).StartsWith("4") Then
                                        ' Mode 4 matches a caption that contains field 7 anywhere,
                                        ' ignoring case; for example, "ik" matches "Bikes".
                                        For colIndex As Integer = mvarFixedColumnCount To MyGridControl.Cols.Count - 1
                                            If TypeOf MyGridControl.GetUserData(HurowUnique, colIndex) Is GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember Then
                                                tvc = CType(MyGridControl.GetUserData(HurowUnique, colIndex), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember)
                                                If Not tvc Is Nothing AndAlso tvc.MemberCaption.ToUpper.Contains(Vec(7).ToUpper) Then
                                                    For Row = MyGridControl.Rows.Fixed To MyGridControl.Rows.Fixed + RowCount - 1
                                                        DataCellStyle = MyGridControl.GetCellStyle(Row, colIndex)

                                                        If DataCellStyle.Format Is Nothing Then
                                                            DataCellStyle.Format = ""
                                                        End If
                                                        If Not MyGridControl.Styles("NCMS_xdata" & tvc.MemberUniqueName & "_C_" & DataCellStyle.Format & "_R_") Is Nothing Then
                                                            TempCellStyle = MyGridControl.Styles("NCMS_xdata" & tvc.MemberUniqueName & "_C_" & DataCellStyle.Format & "_R_")
                                                            TempCellStyle = CellStyleClone(TempCellStyle, DataCellStyle)
                                                        Else
                                                            TempCellStyle = MyGridControl.Styles.Add("NCMS_xdata" & tvc.MemberUniqueName & "_C_" & DataCellStyle.Format & "_R_", DataCellStyle)
                                                        End If
                                                        TempCellStyle.BackColor = BackColor
                                                        TempCellStyle.ForeColor = ForeColor
                                                        MyGridControl.SetCellStyle(Row, colIndex, TempCellStyle)
                                                    Next
                                                End If
                                            End If
                                        Next
                                    ElseIf Vec.Length > 6 AndAlso Vec(6).StartsWith("5") Then
                                        ' Mode 5 matches when the member's level unique name
                                        ' equals field 7, ignoring case. Every column of that
                                        ' level in the found fixed row is then coloured.
                                        For colIndex As Integer = mvarFixedColumnCount To MyGridControl.Cols.Count - 1
                                            If TypeOf MyGridControl.GetUserData(HurowUnique, colIndex) Is GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember Then
                                                tvc = CType(MyGridControl.GetUserData(HurowUnique, colIndex), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember)
                                                If Not tvc Is Nothing AndAlso tvc.LevelUniqueName.ToUpper = Vec(7).ToUpper Then
                                                    For Row = MyGridControl.Rows.Fixed To MyGridControl.Rows.Fixed + RowCount - 1
                                                        DataCellStyle = MyGridControl.GetCellStyle(Row, colIndex)
                                                        If DataCellStyle.Format Is Nothing Then
                                                            DataCellStyle.Format = ""
                                                        End If
                                                        If Not MyGridControl.Styles("NCMS_xdata" & tvc.MemberUniqueName & "_C_" & DataCellStyle.Format & "_R_") Is Nothing Then
                                                            TempCellStyle = MyGridControl.Styles("NCMS_xdata" & tvc.MemberUniqueName & "_C_" & DataCellStyle.Format & "_R_")
                                                            TempCellStyle = CellStyleClone(TempCellStyle, DataCellStyle)
                                                        Else
                                                            TempCellStyle = MyGridControl.Styles.Add("NCMS_xdata" & tvc.MemberUniqueName & "_C_" & DataCellStyle.Format & "_R_", DataCellStyle)
                                                        End If
                                                        TempCellStyle.BackColor = BackColor
                                                        TempCellStyle.ForeColor = ForeColor
                                                        MyGridControl.SetCellStyle(Row, colIndex, TempCellStyle)
                                                    Next
                                                End If
                                            End If
                                        Next
                                    ElseIf Vec.Length > 6 AndAlso Vec(6).StartsWith("6") Then
                                        ' Mode 6 passes the two colours, in the same swapped order
                                        ' as above, to StripesDoWork_Columns. Neither the member
                                        ' from field 1 nor the text in field 7 is passed.
                                        StripesDoWork_Columns(MyGridControl, BackColor, ForeColor, "")
                                    ElseIf Vec.Length > 6 AndAlso Vec(6).StartsWith("7") Then
                                        '=== Need the row index of the Hierarchy at COL 0
                                        Me.StripesHierarchyRowIndex(MyGridControl, TempHuname)
                                        ' Mode 7 first calls StripesHierarchyRowIndex with the
                                        ' hierarchy from field 0. It then calls StripesDoWorkH_Col
                                        ' with the colours and the member from field 1.
                                        StripesDoWorkH_Col(MyGridControl, BackColor, ForeColor, MemberUniqueName_Hierarchy)
                                    End If
                                End If
                            Catch ex As Exception
                                '   empty this is fail safe
                            End Try
                        Next

                End Select

            Catch ex As Exception
                ' The message has fixed text and carries no exception detail. Finally restores
                ' Redraw only after the box is closed.
                MessageBox.Show("SetExtendedTableProperties_ColumnColore - CPTS", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                MyGridControl.Redraw = True
            End Try


        End Sub

#End Region

    End Class

End Namespace
