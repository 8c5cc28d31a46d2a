' Colors the data rows of a C1FlexGrid that already holds a query table, following the rules
' packed into RowColorsMembers. The rules string is split into rules, and each rule into fields: a
' hierarchy unique name, a member unique name, two packed ARGB colors, a match code and an
' optional match text. In Flattened mode the hierarchy is found as a span of header columns, and
' rows are matched on QueryTableParserMember user data. In Classic and Columns mode it is found as
' one header column, and rows are matched on AdomdClient Member user data. Matched cells get named
' styles in the grid's style collection, while codes 6 to 8 call the stripe helpers after the
' stripe fields are set ahead of the rule loop.
Option Explicit On

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server.ConditionalFormatting

Imports Microsoft.AnalysisServices.AdomdClient

Imports System.Windows

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryTableResult
    Inherits QueryResult
    Implements ITableResult

    ''' <summary>
    ''' Reads the user data stored in header and row cells and the styles already set on data cells,
    ''' so the grid must be filled before this runs. Rules are applied in string order. A later rule
    ''' that reaches the same cell writes into the same named style, so its colors replace the
    ''' earlier ones. Errors are shown in message boxes or swallowed and are never rethrown to the
    ''' caller.
    ''' </summary>
    Public Sub SetTableExtendedTableProperties_SetRowColors(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
        Try

            ' Repainting stays off while many cell styles change. The Finally at the end of this
            ' method sets Redraw back to True on every path.
            MyGridControl.Redraw = False

            Dim TextColorInHeader As System.Drawing.Color
            Dim BackColorInHeader As System.Drawing.Color

            Dim TextColorInMember As System.Drawing.Color
            Dim BackColorInMember As System.Drawing.Color

            Dim CellStyteOwner As C1.Win.C1FlexGrid.CellStyle

            Dim RowColorsHierarchy As String = ""
            Dim RowColorsMembers As String = ""

            Dim RowStyleRowHeader As C1.Win.C1FlexGrid.CellStyle
            Dim RowStyleColumnHeader As C1.Win.C1FlexGrid.CellStyle
            Dim RowStyleData As C1.Win.C1FlexGrid.CellStyle

            ' Calls StyleFixedRow, StyleFixedCol and StyleData with the grid and one style name
            ' each. The rule branches below build each new style on the cell's current style, not
            ' on these three results.
            RowStyleRowHeader = StyleFixedRow(MyGridControl, "TableRowHeaderStyle")
            RowStyleColumnHeader = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
            RowStyleData = StyleData(MyGridControl, "DataStyle")


            ' Copies the two rule strings from the class. In Flattened mode the local
            ' RowColorsHierarchy is overwritten with field 0 of each rule.
            RowColorsHierarchy = Me.RowColorsHierarchy
            RowColorsMembers = Me.RowColorsMembers

            ' Rules are separated by four pipes. For example, "a||||b" gives the rules "a" and
            ' "b". A rule with fewer than six fields is skipped later, at the per-rule split.
            Dim Row() As String = Split(RowColorsMembers, "||||")
            If Row.Length <= 0 Then Exit Sub

            Dim i As Integer

            ' Six pipes between two rules leave a leading "||" on the second rule, because the
            ' split takes the first four pipes. "x||||||y" splits into "x" and "||y", and this
            ' loop turns "||y" into "y".
            For i = 0 To Row.Length - 1
                If Row(i).StartsWith("||") Then
                    Row(i) = Row(i).Substring(2, Row(i).Length - 2)
                End If
            Next

            ' Class fields, set here once before the rule loop and before any stripe helper is
            ' called in this run. With three fixed columns, StripesHierarchyStart becomes 4, while
            ' StripesRowStart is 2 and StripesStep is 2.
            StripesHierarchyStart = mvarFixedColumnCount + 1
            StripesRowStart = 2
            StripesStep = 2

            Dim uname As String = ""
            Dim HierarchyName As String = ""
            Dim ColumnPosition As Integer = 0

            ' These working variables are shared by all rules and both display modes. Each branch
            ' assigns them again before it reads them.
            Dim Hierarchy As Heirarchy = Nothing
            Dim ColorMember As Microsoft.AnalysisServices.AdomdClient.Member = Nothing
            Dim ColorParserMember As QueryTableParserMember = Nothing

            Dim CellStyleOwner1 As C1.Win.C1FlexGrid.CellStyle = Nothing
            Dim CellStyleOwner2 As C1.Win.C1FlexGrid.CellStyle = Nothing

            Dim DimensionFound As Boolean = False

            Dim kRow As Integer
            Dim kCol As Integer


            Dim colNumber As Integer = 0

            Dim ColorFound As Boolean = False
            Dim ColorTillHierarchyEnd As Boolean = False

            ' Flattened mode marks the header columns that belong to the rule's hierarchy as the
            ' span from ColorStart to ColorEnd. Both stay 0 when the hierarchy is not found.
            Dim ColorStart As Integer
            Dim ColorEnd As Integer

            Dim ColorStartString As String
            ColorStartString = Replace(Me.RowColorsHierarchy, "Huname:", "")

            Dim tmp() As String

            ' Flattened, Classic and Columns are the only modes handled. For any other
            ' DisplayMode, no rule is applied.
            Select Case DisplayMode
                Case DisplayModeEnum.Flattened
                    Try
                        For i = 0 To Row.Length - 1
                            Try
                                DimensionFound = False
                                ' Fields by index: 0 hierarchy unique name, 1 "Muname:" plus
                                ' member unique name, 3 "BC:" plus a number, 4 "FC:" plus a
                                ' number, 6 match code, 7 match text. Fields 2 and 5 are not read.
                                ' A rule such as "H||Muname:M||x||BC:-16777216||FC:-1||y||2||Ger"
                                ' has eight fields and selects captions that start with "Ger".
                                tmp = Split(Row(i), "||")
                                If tmp.Length < 6 Then Continue For

                                ' Field 0 is the hierarchy whose header span limits which columns
                                ' are searched for row members.
                                RowColorsHierarchy = tmp(0)
                                ' The span state is reset for every rule, so one rule's search
                                ' cannot carry over into the next.
                                ColorStart = 0
                                ColorEnd = 0
                                ColorFound = False
                                ColorTillHierarchyEnd = False

                                ' Walks the header rows upward, starting one row above the last
                                ' fixed row. With three fixed rows, row 1 is scanned and then row
                                ' 0, and row 2 is never searched here.
                                For kRow = MyGridControl.Rows.Fixed - 2 To 0 Step -1
                                    For kCol = 0 To mvarFixedColumnCount - 1
                                        Dim HeaderObject As Object = MyGridControl.GetUserData(kRow, kCol)
                                        ' The full grid heads a hierarchy that bears its dimension's name
                                        ' with the dimension.
                                        If TypeOf HeaderObject Is Server.Dimension Then HeaderObject = CType(HeaderObject, Server.Dimension).Heirarchies(CType(HeaderObject, Server.Dimension).Name)
                                        ' At this point HeaderObject may also be the hierarchy
                                        ' reached through a Dimension header.
                                        If TypeOf HeaderObject Is Heirarchy Then
                                            Hierarchy = HeaderObject

                                            ' The first header whose unique name matches field 0
                                            ' (ignoring case) opens the span at that column. A row
                                            ' scanned later keeps this start column.
                                            If ColorFound = False Then
                                                If Not Hierarchy Is Nothing AndAlso Not RowColorsHierarchy Is Nothing AndAlso RowColorsHierarchy.ToUpper = Hierarchy.UniqueName.ToUpper Then
                                                    ColorFound = True
                                                    ColorStart = kCol
                                                End If
                                            End If

                                            ' Once the span is open, the first header of another
                                            ' hierarchy closes it one column to the left and ends
                                            ' the column scan. Header cells that hold no Heirarchy
                                            ' are passed over and do not close the span.
                                            If ColorFound = True AndAlso ColorTillHierarchyEnd = False Then
                                                If Not Hierarchy Is Nothing AndAlso Not RowColorsHierarchy Is Nothing AndAlso Not RowColorsHierarchy.ToUpper = Hierarchy.UniqueName.ToUpper Then
                                                    ColorTillHierarchyEnd = True
                                                    ColorEnd = kCol - 1
                                                    Exit For
                                                End If
                                            End If

                                            ' If the last fixed column still holds the matching
                                            ' hierarchy, the span ends there. With three fixed
                                            ' columns holding Geo, Geo and Geo, the span is 0 to
                                            ' 2. With Geo, Geo and Product, the span closes at
                                            ' column 2 as 0 to 1.
                                            If ColorFound = True AndAlso kCol = mvarFixedColumnCount - 1 Then
                                                ColorTillHierarchyEnd = True
                                                ColorEnd = kCol
                                            End If

                                        End If
                                    Next

                                    ' The upward search stops at the first row where the span is
                                    ' both opened and closed. An open span that is not closed
                                    ' sends the search one row higher.
                                    If ColorFound = True AndAlso ColorTillHierarchyEnd = True Then
                                        Exit For
                                    End If

                                Next kRow

                                ' Reached only when no header matched. ColorStart and ColorEnd are
                                ' then both 0, so a six-field rule that goes on searches only
                                ' column 0.
                                If ColorFound = False AndAlso ColorTillHierarchyEnd = False Then
                                    ' The colors are parsed before the skip test. A malformed
                                    ' number therefore throws even for a rule that would be
                                    ' skipped, and the per-rule Catch reports it.
                                    uname = Replace(tmp(1), "Muname:", "")
                                    TextColorInMember = Drawing.Color.FromArgb(CInt(Replace(tmp(3), "BC:", "")))
                                    BackColorInMember = Drawing.Color.FromArgb(CInt(Replace(tmp(4), "FC:", "")))

                                    ' When the hierarchy has no header column, only stripe codes 6 to
                                    ' 8 and six-field rules go on. Any other code skips this rule,
                                    ' and the loop moves on to the next rule.
                                    If tmp.Length < 7 OrElse tmp(6).StartsWith("6") OrElse tmp(6).StartsWith("7") OrElse tmp(6).StartsWith("8") Then
                                    Else
                                        Continue For
                                    End If

                                End If

                                ' The number after "BC:" becomes the text color and the number
                                ' after "FC:" the back color. Each is a packed ARGB Integer, so
                                ' "BC:-65536" gives opaque red text (0xFFFF0000). A non-numeric
                                ' value makes CInt throw, and this rule ends in its Catch.
                                uname = Replace(tmp(1), "Muname:", "")
                                TextColorInMember = Drawing.Color.FromArgb(CInt(Replace(tmp(3), "BC:", "")))
                                BackColorInMember = Drawing.Color.FromArgb(CInt(Replace(tmp(4), "FC:", "")))


                                ' The first character of field 6 picks the match: 1 unique name, 2
                                ' caption starts with field 7, 3 caption ends with it, 4 caption
                                ' contains it, 5 level name equals it, 6 to 8 stripes. Every test
                                ' begins with tmp.Length < 7, so a six-field rule always lands in this
                                ' first branch. Codes 2 to 6 and 8 read field 7 and need eight fields;
                                ' a shorter rule throws, and the Catch for this rule reports it and the
                                ' loop moves on to the next rule. A code outside 1 to 8 matches no
                                ' branch and the rule does nothing.
                                If tmp.Length < 7 OrElse tmp(6).StartsWith("1") Then

                                    ' Every scrollable row is checked. Within a row, the span's
                                    ' header columns are scanned from right to left.
                                    For kRow = MyGridControl.Rows.Fixed To MyGridControl.Rows.Count - 1
                                        For kCol = ColorEnd To ColorStart Step -1
                                            ' Only cells holding a QueryTableParserMember take
                                            ' part. Other user data in the span is passed over.
                                            If TypeOf MyGridControl.GetUserData(kRow, kCol) Is QueryTableParserMember Then
                                                ColorParserMember = MyGridControl.GetUserData(kRow, kCol)

                                                ' Field 1, less its "Muname:" prefix, must equal the
                                                ' member's unique name, ignoring case.
                                                If Not ColorParserMember Is Nothing AndAlso ColorParserMember.UniqueName.ToUpper = uname.ToUpper Then
                                                    ' The match colors the whole row from the first
                                                    ' scrollable column to the grid's last column.
                                                    For colNumber = mvarFixedColumnCount To MyGridControl.Cols.Count - 1
                                                        CellStyleOwner1 = MyGridControl.GetCellStyle(kRow, colNumber)

                                                        ' One style is named per cell, from its column and
                                                        ' row. Column 5, row 7 gives "NRMS_xdata5_R_7_C_". A
                                                        ' later run or rule finds that style by name instead
                                                        ' of adding another.
                                                        If Not MyGridControl.Styles("NRMS_xdata" & colNumber.ToString & "_R_" & kRow.ToString & "_C_") Is Nothing Then
                                                            CellStyleOwner2 = MyGridControl.Styles("NRMS_xdata" & colNumber.ToString & "_R_" & kRow.ToString & "_C_")
                                                            ' An existing style is passed to CellStyleClone
                                                            ' together with the cell's current style, and the
                                                            ' style returned is the one recolored.
                                                            CellStyleOwner2 = CellStyleClone(CellStyleOwner2, CellStyleOwner1)
                                                        Else
                                                            ' A new style is based on the cell's current style,
                                                            ' so its format and font carry over and only the
                                                            ' colors set below differ.
                                                            CellStyleOwner2 = MyGridControl.Styles.Add("NRMS_xdata" & colNumber.ToString & "_R_" & kRow.ToString & "_C_", CellStyleOwner1)
                                                        End If

                                                        CellStyleOwner2.BackColor = BackColorInMember
                                                        CellStyleOwner2.ForeColor = TextColorInMember

                                                        ' The cell points at the per-cell style, so its
                                                        ' colors show once Redraw is switched back on.
                                                        MyGridControl.SetCellStyle(kRow, colNumber, CellStyleOwner2)
                                                    Next colNumber
                                                    ' After a match, the row's column scan ends, so a
                                                    ' row is styled at most once by each rule.
                                                    Exit For
                                                End If
                                            End If
                                        Next

                                    Next kRow

                                ElseIf tmp.Length < 7 OrElse tmp(6).StartsWith("2") Then

                                    For kRow = MyGridControl.Rows.Fixed To MyGridControl.Rows.Count - 1
                                        For kCol = ColorEnd To ColorStart Step -1
                                            If TypeOf MyGridControl.GetUserData(kRow, kCol) Is QueryTableParserMember Then
                                                ColorParserMember = MyGridControl.GetUserData(kRow, kCol)

                                                ' Compares case-insensitively against field 7, so a
                                                ' rule that reaches this branch needs eight fields.
                                                ' For example, caption "Germany" with field 7 "ger"
                                                ' matches.
                                                If Not ColorParserMember Is Nothing AndAlso ColorParserMember.Caption.ToUpper.StartsWith(tmp(7).ToUpper) Then
                                                    For colNumber = mvarFixedColumnCount To MyGridControl.Cols.Count - 1
                                                        CellStyleOwner1 = MyGridControl.GetCellStyle(kRow, colNumber)

                                                        If Not MyGridControl.Styles("NRMS_xdata" & colNumber.ToString & "_R_" & kRow.ToString & "_C_") Is Nothing Then
                                                            CellStyleOwner2 = MyGridControl.Styles("NRMS_xdata" & colNumber.ToString & "_R_" & kRow.ToString & "_C_")
                                                            CellStyleOwner2 = CellStyleClone(CellStyleOwner2, CellStyleOwner1)
                                                        Else
                                                            CellStyleOwner2 = MyGridControl.Styles.Add("NRMS_xdata" & colNumber.ToString & "_R_" & kRow.ToString & "_C_", CellStyleOwner1)
                                                        End If

                                                        CellStyleOwner2.BackColor = BackColorInMember
                                                        CellStyleOwner2.ForeColor = TextColorInMember

                                                        MyGridControl.SetCellStyle(kRow, colNumber, CellStyleOwner2)
                                                    Next colNumber
                                                    Exit For
                                                End If
                                            End If
                                        Next

                                    Next kRow

                                ElseIf tmp.Length < 7 OrElse tmp(6).StartsWith("3") Then

                                    For kRow = MyGridControl.Rows.Fixed To MyGridControl.Rows.Count - 1
                                        For kCol = ColorEnd To ColorStart Step -1
                                            If TypeOf MyGridControl.GetUserData(kRow, kCol) Is QueryTableParserMember Then
                                                ColorParserMember = MyGridControl.GetUserData(kRow, kCol)

                                                ' Caption "Germany" with field 7 "ANY" matches,
                                                ' because the comparison ignores case.
                                                If Not ColorParserMember Is Nothing AndAlso ColorParserMember.Caption.ToUpper.EndsWith(tmp(7).ToUpper) Then
                                                    For colNumber = mvarFixedColumnCount To MyGridControl.Cols.Count - 1
                                                        CellStyleOwner1 = MyGridControl.GetCellStyle(kRow, colNumber)

                                                        If Not MyGridControl.Styles("NRMS_xdata" & colNumber.ToString & "_R_" & kRow.ToString & "_C_") Is Nothing Then
                                                            CellStyleOwner2 = MyGridControl.Styles("NRMS_xdata" & colNumber.ToString & "_R_" & kRow.ToString & "_C_")
                                                            CellStyleOwner2 = CellStyleClone(CellStyleOwner2, CellStyleOwner1)
                                                        Else
                                                            CellStyleOwner2 = MyGridControl.Styles.Add("NRMS_xdata" & colNumber.ToString & "_R_" & kRow.ToString & "_C_", CellStyleOwner1)
                                                        End If

                                                        CellStyleOwner2.BackColor = BackColorInMember
                                                        CellStyleOwner2.ForeColor = TextColorInMember

                                                        MyGridControl.SetCellStyle(kRow, colNumber, CellStyleOwner2)
                                                    Next colNumber
                                                    Exit For
                                                End If
                                            End If
                                        Next

                                    Next kRow

                                ElseIf tmp.Length < 7 OrElse tmp(6).StartsWith("4") Then

                                    For kRow = MyGridControl.Rows.Fixed To MyGridControl.Rows.Count - 1
                                        For kCol = ColorEnd To ColorStart Step -1
                                            If TypeOf MyGridControl.GetUserData(kRow, kCol) Is QueryTableParserMember Then
                                                ColorParserMember = MyGridControl.GetUserData(kRow, kCol)

                                                ' Caption "Germany" with field 7 "rma" matches
                                                ' anywhere in the text, ignoring case.
                                                If Not ColorParserMember Is Nothing AndAlso ColorParserMember.Caption.ToUpper.Contains(tmp(7).ToUpper) Then
                                                    For colNumber = mvarFixedColumnCount To MyGridControl.Cols.Count - 1
                                                        CellStyleOwner1 = MyGridControl.GetCellStyle(kRow, colNumber)

                                                        If Not MyGridControl.Styles("NRMS_xdata" & colNumber.ToString & "_R_" & kRow.ToString & "_C_") Is Nothing Then
                                                            CellStyleOwner2 = MyGridControl.Styles("NRMS_xdata" & colNumber.ToString & "_R_" & kRow.ToString & "_C_")
                                                            CellStyleOwner2 = CellStyleClone(CellStyleOwner2, CellStyleOwner1)
                                                        Else
                                                            CellStyleOwner2 = MyGridControl.Styles.Add("NRMS_xdata" & colNumber.ToString & "_R_" & kRow.ToString & "_C_", CellStyleOwner1)
                                                        End If

                                                        CellStyleOwner2.BackColor = BackColorInMember
                                                        CellStyleOwner2.ForeColor = TextColorInMember

                                                        MyGridControl.SetCellStyle(kRow, colNumber, CellStyleOwner2)
                                                    Next colNumber
                                                    Exit For
                                                End If
                                            End If
                                        Next

                                    Next kRow

                                ElseIf tmp.Length < 7 OrElse tmp(6).StartsWith("5") Then

                                    For kRow = MyGridControl.Rows.Fixed To MyGridControl.Rows.Count - 1
                                        For kCol = ColorEnd To ColorStart Step -1
                                            If TypeOf MyGridControl.GetUserData(kRow, kCol) Is QueryTableParserMember Then
                                                ColorParserMember = MyGridControl.GetUserData(kRow, kCol)
                                                If ColorParserMember Is Nothing Then Continue For
                                                ' Compares the member's level name with field 7,
                                                ' ignoring case. A parser member without a Member is
                                                ' passed over.
                                                If Not ColorParserMember Is Nothing AndAlso Not ColorParserMember.Member Is Nothing AndAlso ColorParserMember.Member.LevelName.ToUpper = tmp(7).ToUpper Then
                                                    For colNumber = mvarFixedColumnCount To MyGridControl.Cols.Count - 1
                                                        CellStyleOwner1 = MyGridControl.GetCellStyle(kRow, colNumber)

                                                        If Not MyGridControl.Styles("NRMS_xdata" & colNumber.ToString & "_R_" & kRow.ToString & "_C_") Is Nothing Then
                                                            CellStyleOwner2 = MyGridControl.Styles("NRMS_xdata" & colNumber.ToString & "_R_" & kRow.ToString & "_C_")
                                                            CellStyleOwner2 = CellStyleClone(CellStyleOwner2, CellStyleOwner1)
                                                        Else
                                                            CellStyleOwner2 = MyGridControl.Styles.Add("NRMS_xdata" & colNumber.ToString & "_R_" & kRow.ToString & "_C_", CellStyleOwner1)
                                                        End If

                                                        CellStyleOwner2.BackColor = BackColorInMember
                                                        CellStyleOwner2.ForeColor = TextColorInMember

                                                        MyGridControl.SetCellStyle(kRow, colNumber, CellStyleOwner2)
                                                    Next colNumber
                                                End If
                                                ' This Exit For sits outside the match test. Only
                                                ' the rightmost parser-member column in the span is
                                                ' checked for its level, whether it matches or not.
                                                Exit For
                                            End If
                                        Next

                                    Next kRow

                                ElseIf tmp.Length < 7 OrElse tmp(6).StartsWith("6") Then
                                    ' Code 6 in this mode hands field 7 to StripesPrepare, then
                                    ' calls StripesHierarchyColumnIndex with an empty hierarchy
                                    ' name, then calls StripesDoWork with the rule's colors.
                                    StripesPrepare(tmp(7))
                                    StripesHierarchyColumnIndex(MyGridControl, "")
                                    StripesDoWork(MyGridControl, BackColorInMember, TextColorInMember, "")

                                ElseIf tmp.Length < 7 OrElse tmp(6).StartsWith("7") Then
                                    ' Code 7 passes the rule's hierarchy and member unique name to
                                    ' the stripe helpers. It reads no field 7, so a seven-field
                                    ' rule works here.
                                    StripesHierarchyColumnIndex(MyGridControl, RowColorsHierarchy)
                                    StripesDoWorkH(MyGridControl, BackColorInMember, TextColorInMember, uname)

                                ElseIf tmp.Length < 7 OrElse tmp(6).StartsWith("8") Then
                                    ' Code 8 makes the same three calls with the same arguments as
                                    ' code 6 in this mode.
                                    StripesPrepare(tmp(7))
                                    StripesHierarchyColumnIndex(MyGridControl, "")
                                    StripesDoWork(MyGridControl, BackColorInMember, TextColorInMember, "")
                                End If

                            Catch ex As Exception
                                ' The failing rule is reported and the loop goes on with the next
                                ' rule.
                                MessageBox.Show("SetExtendedTableProperties_RowColore - CPTS -Colorize", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            End Try
                        Next i

                    Catch ex As Exception
                    End Try

                ' Classic and Columns share one path, which finds one header column per rule
                ' instead of a span.
                Case DisplayModeEnum.Classic, DisplayModeEnum.Columns ' Classic

                    For i = 0 To Row.Length - 1
                        DimensionFound = False
                        ' Rules are split into fields as in Flattened mode, and rules with fewer
                        ' than six fields are skipped.
                        tmp = Split(Row(i), "||")
                        If tmp.Length < 6 Then Continue For

                        ' Field 0 names the hierarchy whose header column holds the row members.
                        HierarchyName = tmp(0)
                        If HierarchyName Is Nothing Then Continue For

                        Try
                            ' The search starts at the last fixed row, one row lower than in
                            ' Flattened mode, and walks up. The first header, going left to right,
                            ' that matches field 0 ignoring case wins.
                            For kRow = MyGridControl.Rows.Fixed - 1 To 0 Step -1
                                For kCol = 0 To FixedColumnCount - 1
                                    If TypeOf MyGridControl.GetUserData(kRow, kCol) Is Heirarchy Then
                                        Hierarchy = MyGridControl.GetUserData(kRow, kCol)

                                        ' A header of another hierarchy moves the scan to the next
                                        ' column.
                                        If Not Hierarchy Is Nothing AndAlso HierarchyName.ToUpper = Hierarchy.UniqueName.ToUpper Then
                                        Else
                                            Continue For
                                        End If

                                        DimensionFound = True
                                        ' ColumnPosition is not reset for each rule. A rule whose
                                        ' hierarchy is not found reads the column kept from the
                                        ' last rule that found one, or column 0 before any did.
                                        ColumnPosition = kCol
                                        Exit For
                                    End If

                                Next

                                ' Ends the upward search once the column is known.
                                If DimensionFound = True Then
                                    Exit For
                                End If
                            Next kRow

                        Catch ex As Exception
                            ' If the header search throws, it is reported, and the rule carries on
                            ' as if no hierarchy had been found.
                            MessageBox.Show("SetRowColors-Hierarchy index", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try

                        ' These color parses, and those just below, sit outside any Try in this
                        ' loop. A malformed number goes to the method's outer Catch, and every
                        ' rule still left is dropped.
                        If DimensionFound = False Then
                            uname = Replace(tmp(1), "Muname:", "")
                            TextColorInMember = Drawing.Color.FromArgb(CInt(Replace(tmp(3), "BC:", "")))
                            BackColorInMember = Drawing.Color.FromArgb(CInt(Replace(tmp(4), "FC:", "")))

                            ' When the hierarchy has no header column, only stripe codes 6 to 8
                            ' and six-field rules go on. Any other code skips this rule, and the
                            ' loop moves on to the next rule.
                            If tmp.Length < 7 OrElse tmp(6).StartsWith("6") OrElse tmp(6).StartsWith("7") OrElse tmp(6).StartsWith("8") Then
                            Else
                                Continue For
                            End If
                        End If

                        uname = Replace(tmp(1), "Muname:", "")
                        TextColorInMember = Drawing.Color.FromArgb(CInt(Replace(tmp(3), "BC:", "")))
                        BackColorInMember = Drawing.Color.FromArgb(CInt(Replace(tmp(4), "FC:", "")))

                        Try

                            If tmp.Length < 7 OrElse tmp(6).StartsWith("1") Then

                                ' Rows are bounded by the class's RowCount counted from the first
                                ' scrollable row, not by the grid's row count. Each row's cell at
                                ' ColumnPosition must hold an AdomdClient Member.
                                For kRow = MyGridControl.Rows.Fixed To MyGridControl.Rows.Fixed + Me.RowCount - 1
                                    If TypeOf MyGridControl.GetUserData(kRow, ColumnPosition) Is Microsoft.AnalysisServices.AdomdClient.Member Then
                                        ColorMember = MyGridControl.GetUserData(kRow, ColumnPosition)
                                        If Not ColorMember Is Nothing AndAlso ColorMember.UniqueName.ToUpper = uname.ToUpper Then

                                            ' Only the result's data columns are colored, from
                                            ' FixedColumnCount across ColumnCount columns.
                                            For kCol = Me.FixedColumnCount To Me.FixedColumnCount + Me.ColumnCount - 1
                                                CellStyteOwner = MyGridControl.GetCellStyle(kRow, kCol)

                                                ' Cells without a style are passed over. A missing
                                                ' Format is set to an empty string on the cell's own
                                                ' style before it goes into the style name.
                                                If CellStyteOwner Is Nothing Then Continue For
                                                If CellStyteOwner.Format Is Nothing Then CellStyteOwner.Format = ""

                                                ' The style name comes from the member and the
                                                ' cell's format, not the cell position. All cells of
                                                ' member "[Geo].[DE]" with format "#,##0" share
                                                ' "NRMS_xdata[Geo].[DE]_R_#,##0_C_", so recoloring
                                                ' it changes every one of them.
                                                If Not MyGridControl.Styles("NRMS_xdata" & ColorMember.UniqueName & "_R_" & CellStyteOwner.Format & "_C_") Is Nothing Then
                                                    CellStyleOwner2 = MyGridControl.Styles("NRMS_xdata" & ColorMember.UniqueName & "_R_" & CellStyteOwner.Format & "_C_")
                                                    CellStyleOwner2 = CellStyleClone(CellStyleOwner2, CellStyteOwner)
                                                Else
                                                    CellStyleOwner2 = MyGridControl.Styles.Add("NRMS_xdata" & ColorMember.UniqueName & "_R_" & CellStyteOwner.Format & "_C_", CellStyteOwner)
                                                End If

                                                CellStyleOwner2.BackColor = BackColorInMember
                                                CellStyleOwner2.ForeColor = TextColorInMember

                                                ' Unlike Flattened mode, no Exit For follows. Every
                                                ' row whose member matches is colored.
                                                MyGridControl.SetCellStyle(kRow, kCol, CellStyleOwner2)
                                            Next kCol

                                        End If

                                    End If
                                Next kRow


                            ElseIf tmp.Length < 7 OrElse tmp(6).StartsWith("2") Then

                                For kRow = MyGridControl.Rows.Fixed To MyGridControl.Rows.Fixed + Me.RowCount - 1
                                    If TypeOf MyGridControl.GetUserData(kRow, ColumnPosition) Is Microsoft.AnalysisServices.AdomdClient.Member Then
                                        ColorMember = MyGridControl.GetUserData(kRow, ColumnPosition)

                                        ' Compares the Member caption with field 7, ignoring case.
                                        ' "Germany" matches "GER".
                                        If Not ColorMember Is Nothing AndAlso ColorMember.Caption.ToUpper.StartsWith(tmp(7).ToUpper) Then

                                            For kCol = Me.FixedColumnCount To Me.FixedColumnCount + Me.ColumnCount - 1
                                                CellStyteOwner = MyGridControl.GetCellStyle(kRow, kCol)
                                                If CellStyteOwner Is Nothing Then Continue For
                                                If CellStyteOwner.Format Is Nothing Then CellStyteOwner.Format = ""

                                                If Not MyGridControl.Styles("NRMS_xdata" & ColorMember.UniqueName & "_R_" & CellStyteOwner.Format & "_C_") Is Nothing Then
                                                    CellStyleOwner2 = MyGridControl.Styles("NRMS_xdata" & ColorMember.UniqueName & "_R_" & CellStyteOwner.Format & "_C_")
                                                    CellStyleOwner2 = CellStyleClone(CellStyleOwner2, CellStyteOwner)
                                                Else
                                                    CellStyleOwner2 = MyGridControl.Styles.Add("NRMS_xdata" & ColorMember.UniqueName & "_R_" & CellStyteOwner.Format & "_C_", CellStyteOwner)
                                                End If

                                                CellStyleOwner2.BackColor = BackColorInMember
                                                CellStyleOwner2.ForeColor = TextColorInMember

                                                MyGridControl.SetCellStyle(kRow, kCol, CellStyleOwner2)
                                            Next kCol
                                        End If

                                    End If

                                Next kRow

                            ElseIf tmp.Length < 7 OrElse tmp(6).StartsWith("3") Then

                                For kRow = MyGridControl.Rows.Fixed To MyGridControl.Rows.Fixed + Me.RowCount - 1
                                    If TypeOf MyGridControl.GetUserData(kRow, ColumnPosition) Is Microsoft.AnalysisServices.AdomdClient.Member Then
                                        ColorMember = MyGridControl.GetUserData(kRow, ColumnPosition)

                                        ' Compares the caption's ending with field 7, ignoring
                                        ' case. "Germany" matches "many".
                                        If Not ColorMember Is Nothing AndAlso ColorMember.Caption.ToUpper.EndsWith(tmp(7).ToUpper) Then

                                            For kCol = Me.FixedColumnCount To Me.FixedColumnCount + Me.ColumnCount - 1
                                                CellStyteOwner = MyGridControl.GetCellStyle(kRow, kCol)
                                                If CellStyteOwner Is Nothing Then Continue For
                                                If CellStyteOwner.Format Is Nothing Then CellStyteOwner.Format = ""

                                                If Not MyGridControl.Styles("NRMS_xdata" & ColorMember.UniqueName & "_R_" & CellStyteOwner.Format & "_C_") Is Nothing Then
                                                    CellStyleOwner2 = MyGridControl.Styles("NRMS_xdata" & ColorMember.UniqueName & "_R_" & CellStyteOwner.Format & "_C_")
                                                    CellStyleOwner2 = CellStyleClone(CellStyleOwner2, CellStyteOwner)
                                                Else
                                                    CellStyleOwner2 = MyGridControl.Styles.Add("NRMS_xdata" & ColorMember.UniqueName & "_R_" & CellStyteOwner.Format & "_C_", CellStyteOwner)
                                                End If

                                                CellStyleOwner2.BackColor = BackColorInMember
                                                CellStyleOwner2.ForeColor = TextColorInMember

                                                MyGridControl.SetCellStyle(kRow, kCol, CellStyleOwner2)
                                            Next kCol
                                        End If

                                    End If

                                Next kRow

                            ElseIf tmp.Length < 7 OrElse tmp(6).StartsWith("4") Then

                                For kRow = MyGridControl.Rows.Fixed To MyGridControl.Rows.Fixed + Me.RowCount - 1
                                    If TypeOf MyGridControl.GetUserData(kRow, ColumnPosition) Is Microsoft.AnalysisServices.AdomdClient.Member Then
                                        ColorMember = MyGridControl.GetUserData(kRow, ColumnPosition)

                                        ' Field 7 may appear anywhere in the caption, ignoring
                                        ' case.
                                        If Not ColorMember Is Nothing AndAlso ColorMember.Caption.ToUpper.Contains(tmp(7).ToUpper) Then

                                            For kCol = Me.FixedColumnCount To Me.FixedColumnCount + Me.ColumnCount - 1
                                                CellStyteOwner = MyGridControl.GetCellStyle(kRow, kCol)
                                                If CellStyteOwner Is Nothing Then Continue For
                                                If CellStyteOwner.Format Is Nothing Then CellStyteOwner.Format = ""

                                                If Not MyGridControl.Styles("NRMS_xdata" & ColorMember.UniqueName & "_R_" & CellStyteOwner.Format & "_C_") Is Nothing Then
                                                    CellStyleOwner2 = MyGridControl.Styles("NRMS_xdata" & ColorMember.UniqueName & "_R_" & CellStyteOwner.Format & "_C_")
                                                    CellStyleOwner2 = CellStyleClone(CellStyleOwner2, CellStyteOwner)
                                                Else
                                                    CellStyleOwner2 = MyGridControl.Styles.Add("NRMS_xdata" & ColorMember.UniqueName & "_R_" & CellStyteOwner.Format & "_C_", CellStyteOwner)
                                                End If

                                                CellStyleOwner2.BackColor = BackColorInMember
                                                CellStyleOwner2.ForeColor = TextColorInMember

                                                MyGridControl.SetCellStyle(kRow, kCol, CellStyleOwner2)
                                            Next kCol
                                        End If

                                    End If

                                Next kRow

                            ElseIf tmp.Length < 7 OrElse tmp(6).StartsWith("5") Then

                                For kRow = MyGridControl.Rows.Fixed To MyGridControl.Rows.Fixed + Me.RowCount - 1
                                    If TypeOf MyGridControl.GetUserData(kRow, ColumnPosition) Is Microsoft.AnalysisServices.AdomdClient.Member Then
                                        ColorMember = MyGridControl.GetUserData(kRow, ColumnPosition)

                                        ' Selects rows whose member sits on the level named in
                                        ' field 7, ignoring case.
                                        If Not ColorMember Is Nothing AndAlso ColorMember.LevelName.ToUpper = tmp(7).ToUpper Then

                                            For kCol = Me.FixedColumnCount To Me.FixedColumnCount + Me.ColumnCount - 1
                                                CellStyteOwner = MyGridControl.GetCellStyle(kRow, kCol)
                                                If CellStyteOwner Is Nothing Then Continue For
                                                If CellStyteOwner.Format Is Nothing Then CellStyteOwner.Format = ""

                                                If Not MyGridControl.Styles("NRMS_xdata" & ColorMember.UniqueName & "_R_" & CellStyteOwner.Format & "_C_") Is Nothing Then
                                                    CellStyleOwner2 = MyGridControl.Styles("NRMS_xdata" & ColorMember.UniqueName & "_R_" & CellStyteOwner.Format & "_C_")
                                                    CellStyleOwner2 = CellStyleClone(CellStyleOwner2, CellStyteOwner)
                                                Else
                                                    CellStyleOwner2 = MyGridControl.Styles.Add("NRMS_xdata" & ColorMember.UniqueName & "_R_" & CellStyteOwner.Format & "_C_", CellStyteOwner)
                                                End If

                                                CellStyleOwner2.BackColor = BackColorInMember
                                                CellStyleOwner2.ForeColor = TextColorInMember

                                                MyGridControl.SetCellStyle(kRow, kCol, CellStyleOwner2)
                                            Next kCol
                                        End If

                                    End If

                                Next kRow

                            ElseIf tmp.Length < 7 OrElse tmp(6).StartsWith("6") Then
                                ' Classic code 6 calls only StripesDoWork. It skips StripesPrepare
                                ' and StripesHierarchyColumnIndex and reads no field 7.
                                StripesDoWork(MyGridControl, BackColorInMember, TextColorInMember, "")

                            ElseIf tmp.Length < 7 OrElse tmp(6).StartsWith("7") Then
                                ' Code 7 passes the header hierarchy name and member unique name,
                                ' as in Flattened mode.
                                StripesHierarchyColumnIndex(MyGridControl, HierarchyName)
                                StripesDoWorkH(MyGridControl, BackColorInMember, TextColorInMember, uname)

                            ElseIf tmp.Length < 7 OrElse tmp(6).StartsWith("8") Then
                                ' Code 8 passes field 7 to StripesPrepare and clears the hierarchy
                                ' name before StripesDoWork.
                                StripesPrepare(tmp(7))
                                StripesHierarchyColumnIndex(MyGridControl, "")
                                StripesDoWork(MyGridControl, BackColorInMember, TextColorInMember, "")

                            End If
                        Catch ex As Exception
                            ' A failing match branch is reported and the loop goes on with the
                            ' next rule.
                            MessageBox.Show("SetExtendedTableProperties_RowColore - CPTS -Colorize", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try

                    Next i

            End Select


        Catch ex As Exception
            ' Catches anything the per-rule handlers let through, including the Classic color
            ' parses. The remaining rules are not applied.
            MessageBox.Show("SetExtendedTableProperties_RowColore - CPTS", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs on every exit path, including early ones, so the grid repaints with the styles
            ' set so far.
            If Not MyGridControl Is Nothing Then MyGridControl.Redraw = True
        End Try

    End Sub

End Class
End Namespace
