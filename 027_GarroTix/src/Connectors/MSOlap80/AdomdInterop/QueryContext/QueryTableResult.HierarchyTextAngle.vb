' Applies per-hierarchy formatting to a C1FlexGrid that shows a query result. A
' semicolon-separated format string sets text direction, colours and font flags on a named grid
' style, and that style is applied to the data cells under one header. DisplayTextAngle finds
' which header column (row axis) or header row (column axis) carries members of the given
' hierarchy. It then builds or reuses a hierarchy-specific style, and calls SetFontStyle to
' rebuild that style's font from the collected flags. When no data array is loaded, the work goes
' to DisplayTextAngleFast instead.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Util
Imports C1.Win.C1FlexGrid.Util.Printing

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Utils
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Connection
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports System.Security
Imports Microsoft.AnalysisServices.AdomdClient


Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryTableResult
    Inherits QueryResult
    Implements ITableResult

    ''' <summary>
    ''' Formats the header line that belongs to hierarchy hh. IsRow picks whether hh is searched for
    ''' among the fixed columns or among the fixed rows. Nothing is styled when no header cell holds
    ''' a member of hh, or when the grid has no fixed rows.
    ''' </summary>
    Private Sub DisplayTextAngle(ByRef MyGridControl As C1FlexGrid, ByVal hh As Heirarchy, ByVal IsRow As Boolean, ByVal hierarchyFormatString As String, Optional ByVal MyIncludeData As Boolean = False)

        If (mvarColumnAxis Is Nothing) Then Exit Sub
        ' Without a cached data array the same request goes to DisplayTextAngleFast, which also
        ' receives MyIncludeData; the scan below relies on the members stored as grid user data.
        If (mvarDataArray Is Nothing) Then
            DisplayTextAngleFast(MyGridControl, hh, IsRow, hierarchyFormatString, MyIncludeData)
            Exit Sub
        End If

        Dim bIsBold As Boolean = False
        Dim bIsUnderline As Boolean = False
        Dim bIsItalic As Boolean = False

        Dim oHierarchy As Heirarchy = Nothing

        Dim sHierarchyDescription As String = ""


        Dim nColIndex As Integer = -1
        Dim nRowIndex As Integer = -1

        Dim oCellStyle As CellStyle
        Dim oParserMember As QueryTableParserMember = Nothing

        If (mvarColumnAxis Is Nothing) Then Exit Sub
        ' The row-axis probe reads the user data of row mvarFixedRowCount, so at least one fixed
        ' header row must exist for the scan to be meaningful.
        If (mvarFixedRowCount < 1) Then Exit Sub

        With MyGridControl

            ' Painting is suspended while styles are created and assigned cell by cell, so the
            ' grid does not repaint for every SetCellStyle call.
            .Redraw = False

            ' Row-axis hierarchies sit in the fixed columns, so each fixed column is probed at the
            ' first row after the fixed header rows.
            If (IsRow) Then
                For i As Integer = 0 To mvarFixedColumnCount - 1

                    sHierarchyDescription = ""


                    ' Only user data whose runtime type is exactly QueryTableParserMember counts;
                    ' other objects, subclasses and empty cells are skipped.
                    If (CType(MyGridControl.GetUserData(mvarFixedRowCount, i), Object) IsNot Nothing) Then
                        If (CType(MyGridControl.GetUserData(mvarFixedRowCount, i), Object).GetType Is GetType(QueryTableParserMember)) Then


                            ' The member's level name must resolve in mvarSelectedCube and carry a
                            ' hierarchy; the level's hierarchy is matched to hh by unique name.
                            oHierarchy = (mvarSelectedCube.GetLevelFromString(CType(MyGridControl.GetUserData(mvarFixedRowCount, i), QueryTableParserMember).LevelName)).Heirarchy

                            If (oHierarchy.UniqueName = hh.UniqueName) Then
                                nColIndex = i
                            End If

                            ' nColIndex is set only on a match, and the loop exits right after
                            ' styling, so this block runs at most once per call.
                            If (nColIndex > -1) Then

                                ' The new style takes its starting properties from the shared
                                ' column header style when the grid defines one, otherwise from
                                ' the cell's current style.
                                If (.Styles("TableColumnHeaderStyle") IsNot Nothing) Then
                                    oCellStyle = .Styles("TableColumnHeaderStyle")
                                Else
                                    oCellStyle = .GetCellStyle(mvarFixedRowCount, nColIndex)
                                End If


                                Dim oNewCellStyle As CellStyle

                                ' The style is named per hierarchy (upper-cased unique name) and
                                ' reused on later calls, so settings not named in the format
                                ' string keep their earlier values. The double underscore keeps it
                                ' apart from the column-axis style name.
                                If (.Styles("This_ATTRIBUTE_HIERARCHY_STYLE__" & hh.UniqueName.ToUpper) IsNot Nothing) Then
                                    oNewCellStyle = .Styles("This_ATTRIBUTE_HIERARCHY_STYLE__" & hh.UniqueName.ToUpper)
                                Else
                                    oNewCellStyle = .Styles.Add("This_ATTRIBUTE_HIERARCHY_STYLE__" & hh.UniqueName.ToUpper, oCellStyle)

                                End If

                                If (oNewCellStyle Is Nothing) Then Exit Sub

                                ' The format string is a list such as
                                ' "TextDirection:UP;ForeColor:-65536;Bold:YES"; unknown entries
                                ' are ignored, and keys and values are matched case-sensitively,
                                ' so "up" changes nothing.
                                Dim aryFormat() As String = Split(hierarchyFormatString, ";")
                                If (aryFormat.Length < 1) Then Exit Sub
                                Dim sTemp As String = ""

                                For Each s As String In aryFormat
                                    sTemp = ""

                                    ' UP and DOWN rotate the text and centre it; HORIZONTAL
                                    ' restores normal direction with left-centre alignment. Any
                                    ' other value leaves both properties as they were.
                                    If (s.StartsWith("TextDirection:")) Then
                                        sTemp = Replace(s, "TextDirection:", "")
                                        If (sTemp = "UP") Then
                                            oNewCellStyle.TextDirection = TextDirectionEnum.Up
                                            oNewCellStyle.TextAlign = TextAlignEnum.CenterCenter
                                        ElseIf (sTemp = "HORIZONTAL") Then
                                            oNewCellStyle.TextDirection = TextDirectionEnum.Normal
                                            oNewCellStyle.TextAlign = TextAlignEnum.LeftCenter
                                        ElseIf (sTemp = "DOWN") Then
                                            oNewCellStyle.TextDirection = TextDirectionEnum.Down
                                            oNewCellStyle.TextAlign = TextAlignEnum.CenterCenter
                                        End If

                                    ElseIf (s.StartsWith("ForeColor:")) Then

                                        sTemp = Replace(s, "ForeColor:", "")

                                        ' The value is a signed ARGB integer: for example -65536
                                        ' is 0xFFFF0000, opaque red. A non-numeric value throws,
                                        ' the exception is swallowed, and the colour stays
                                        ' unchanged.
                                        Try
                                            Dim nColor As Integer = CType(sTemp, Integer)
                                            Dim oColor As Drawing.Color = Drawing.Color.FromArgb(nColor)
                                            oNewCellStyle.ForeColor = oColor
                                        Catch ex As Exception

                                        End Try

                                    ElseIf (s.StartsWith("BackColor:")) Then

                                        sTemp = Replace(s, "BackColor:", "")

                                        Try
                                            Dim nColor As Integer = CType(sTemp, Integer)
                                            Dim oColor As Drawing.Color = Drawing.Color.FromArgb(nColor)
                                            oNewCellStyle.BackColor = oColor
                                        Catch ex As Exception
                                        End Try

                                    ElseIf (s.StartsWith("Bold:")) Then

                                        ' The font flags can only be switched on here. They are
                                        ' applied together once the whole list has been read.
                                        sTemp = Replace(s, "Bold:", "")

                                        If (sTemp = "YES") Then bIsBold = True

                                    ElseIf (s.StartsWith("Italic:")) Then


                                        sTemp = Replace(s, "Italic:", "")

                                        If (sTemp = "YES") Then bIsItalic = True

                                    ElseIf (s.StartsWith("Underline:")) Then


                                        sTemp = Replace(s, "Underline:", "")
                                        If (sTemp = "YES") Then bIsUnderline = True

                                    End If

                                Next

                                ' SetFontStyle builds a fresh font from exactly these flags, so a
                                ' reused style that was bold before loses its bold unless
                                ' "Bold:YES" is given again.
                                oNewCellStyle = SetFontStyle(oNewCellStyle, bIsBold, bIsUnderline, bIsItalic)


                                ' Only the data and summary rows are styled, not the header rows.
                                ' For example FixedRowCount 2, RowCount 10 and SumRowCount 1 style
                                ' rows 2 to 12 of column nColIndex.
                                For QueryTableRowCounter As Integer = FixedRowCount To (FixedRowCount + RowCount + SumRowCount) - 1
                                    .SetCellStyle(QueryTableRowCounter, nColIndex, oNewCellStyle)
                                Next
                                ' Stops after the first column whose hierarchy matches, so a
                                ' hierarchy repeated in a later column keeps its old style.
                                Exit For

                            End If
                        End If
                    End If
                Next
            Else
                ' Column-axis hierarchies sit in the fixed header rows, so each of them is probed
                ' at the first column after the fixed columns.
                For QueryTableColumnCounter As Integer = 0 To mvarFixedRowCount - 1
                    sHierarchyDescription = ""


                    If (CType(MyGridControl.GetUserData(QueryTableColumnCounter, FixedColumnCount), Object) IsNot Nothing) Then
                        If (CType(MyGridControl.GetUserData(QueryTableColumnCounter, FixedColumnCount), Object).GetType Is GetType(QueryTableParserMember)) Then

                            oHierarchy = (mvarSelectedCube.GetLevelFromString(CType(MyGridControl.GetUserData(QueryTableColumnCounter, FixedColumnCount), QueryTableParserMember).LevelName)).Heirarchy

                            If (oHierarchy.UniqueName = hh.UniqueName) Then
                                nRowIndex = QueryTableColumnCounter
                            End If

                            If (nRowIndex > -1) Then

                                If (.Styles("TableRowHeaderStyle") IsNot Nothing) Then
                                    oCellStyle = .Styles("TableRowHeaderStyle")
                                Else
                                    oCellStyle = .GetCellStyle(nRowIndex, FixedColumnCount)
                                End If

                                Dim oNewCellStyle As CellStyle
                                ' A single underscore gives column-axis formatting its own style,
                                ' apart from the row-axis style for the same hierarchy.
                                If (.Styles("This_ATTRIBUTE_HIERARCHY_STYLE_" & hh.UniqueName.ToUpper) IsNot Nothing) Then
                                    oNewCellStyle = .Styles("This_ATTRIBUTE_HIERARCHY_STYLE_" & hh.UniqueName.ToUpper)
                                Else
                                    oNewCellStyle = .Styles.Add("This_ATTRIBUTE_HIERARCHY_STYLE_" & hh.UniqueName.ToUpper, oCellStyle)
                                End If


                                If (oNewCellStyle Is Nothing) Then Exit Sub

                                Dim aryFormat() As String = Split(hierarchyFormatString, ";")
                                If (aryFormat.Length < 1) Then Exit Sub
                                Dim sTemp As String = ""


                                For Each s As String In aryFormat
                                    sTemp = ""

                                    If (s.StartsWith("TextDirection:")) Then

                                        sTemp = Replace(s, "TextDirection:", "")

                                        If (sTemp = "UP") Then

                                            oNewCellStyle.TextDirection = TextDirectionEnum.Up
                                            oNewCellStyle.TextAlign = TextAlignEnum.CenterCenter

                                        ElseIf (sTemp = "HORIZONTAL") Then

                                            oNewCellStyle.TextDirection = TextDirectionEnum.Normal
                                            oNewCellStyle.TextAlign = TextAlignEnum.LeftCenter

                                        ElseIf (sTemp = "DOWN") Then

                                            oNewCellStyle.TextDirection = TextDirectionEnum.Down
                                            oNewCellStyle.TextAlign = TextAlignEnum.CenterCenter


                                        End If

                                    ElseIf (s.StartsWith("ForeColor:")) Then

                                        sTemp = Replace(s, "ForeColor:", "")

                                        Try
                                            Dim nColor As Integer = CType(sTemp, Integer)
                                            Dim oColor As Drawing.Color = Drawing.Color.FromArgb(nColor)
                                            oNewCellStyle.ForeColor = oColor
                                        Catch ex As Exception
                                        End Try


                                    ElseIf (s.StartsWith("BackColor:")) Then

                                        sTemp = Replace(s, "BackColor:", "")

                                        Try
                                            Dim nColor As Integer = CType(sTemp, Integer)
                                            Dim oColor As Drawing.Color = Drawing.Color.FromArgb(nColor)
                                            oNewCellStyle.BackColor = oColor
                                        Catch ex As Exception
                                        End Try


                                    ElseIf (s.StartsWith("Bold:")) Then

                                        sTemp = Replace(s, "Bold:", "")

                                        If (sTemp = "YES") Then bIsBold = True

                                    ElseIf (s.StartsWith("Italic:")) Then


                                        sTemp = Replace(s, "Italic:", "")

                                        If (sTemp = "YES") Then bIsItalic = True

                                    ElseIf (s.StartsWith("Underline:")) Then


                                        sTemp = Replace(s, "Underline:", "")

                                        If (sTemp = "YES") Then bIsUnderline = True

                                    End If

                                Next

                                oNewCellStyle = SetFontStyle(oNewCellStyle, bIsBold, bIsUnderline, bIsItalic)

                                ' Styles one header row across the data and summary columns. For
                                ' example FixedColumnCount 1, ColumnCount 5 and SumColumnCount 2
                                ' style columns 1 to 7 of row nRowIndex.
                                For QueryTableStyleColumn As Integer = FixedColumnCount To (FixedColumnCount + ColumnCount + SumColumnCount) - 1
                                    .SetCellStyle(nRowIndex, QueryTableStyleColumn, oNewCellStyle)
                                Next

                                Exit For
                            End If
                        End If
                    End If
                Next
            End If

        End With

    End Sub

    ''' <summary>
    ''' Replaces the style's font with one of the same name, size and unit, whose style bits are
    ''' exactly the requested combination. It returns the same CellStyle object it was given, and
    ''' newstyle.Font must already be set.
    ''' </summary>
    Private Function SetFontStyle(ByRef newstyle As CellStyle, ByVal bold As Boolean, ByVal underline As Boolean, ByVal italic As Boolean) As CellStyle

        Dim fStyle As System.Drawing.FontStyle = New System.Drawing.FontStyle
        Dim newFont As System.Drawing.Font

        ' The eight branches cover every combination of the three flags, combining FontStyle bits
        ' with Or. When no flag is set the result is Regular, which clears bold, italic or
        ' underline inherited from the base style.
        If (bold = True AndAlso italic = True AndAlso underline = True) Then
            newFont = New System.Drawing.Font(newstyle.Font.Name, newstyle.Font.Size, System.Drawing.FontStyle.Underline Or System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic, newstyle.Font.Unit)
        ElseIf (bold = True AndAlso italic = True) Then
            newFont = New System.Drawing.Font(newstyle.Font.Name, newstyle.Font.Size, System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic, newstyle.Font.Unit)
        ElseIf (bold = True AndAlso underline = True) Then
            newFont = New System.Drawing.Font(newstyle.Font.Name, newstyle.Font.Size, System.Drawing.FontStyle.Underline Or System.Drawing.FontStyle.Bold, newstyle.Font.Unit)
        ElseIf (bold = True) Then
            newFont = New System.Drawing.Font(newstyle.Font.Name, newstyle.Font.Size, System.Drawing.FontStyle.Bold, newstyle.Font.Unit)
        ElseIf (italic = True AndAlso underline = True) Then
            newFont = New System.Drawing.Font(newstyle.Font.Name, newstyle.Font.Size, System.Drawing.FontStyle.Underline Or System.Drawing.FontStyle.Italic, newstyle.Font.Unit)
        ElseIf (italic = True) Then
            newFont = New System.Drawing.Font(newstyle.Font.Name, newstyle.Font.Size, System.Drawing.FontStyle.Italic, newstyle.Font.Unit)
        ElseIf (underline = True) Then
            newFont = New System.Drawing.Font(newstyle.Font.Name, newstyle.Font.Size, System.Drawing.FontStyle.Underline, newstyle.Font.Unit)
        Else
            newFont = New System.Drawing.Font(newstyle.Font.Name, newstyle.Font.Size, System.Drawing.FontStyle.Regular, newstyle.Font.Unit)
        End If

        ' The style keeps the new font, so every cell that uses this named style is redrawn with
        ' it.
        newstyle.Font = newFont

        Return newstyle

    End Function

End Class
End Namespace
