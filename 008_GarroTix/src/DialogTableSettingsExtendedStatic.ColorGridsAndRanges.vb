' Fills and paints the colour-settings grid, and loads saved colour and range settings into
' DataTables and fields. Serialized colour records arrive either as one delimited string or as an
' ArrayList of string collections. They are parsed into rows with hierarchy, member, mcaption,
' fore, back, font and condition columns. InitColColors_Grid reads the fore and back Color values
' held in columns 4 and 5 of GridColorsColumns and applies them through two helpers that create
' one named style per cell and reuse it afterwards. InitRanges reads range settings from the
' source's table style into four parallel lists. ActiveCPSource must be assigned before either of
' these runs.
Imports GarroTix.Controls
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Orion
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports C1.Win.C1FlexGrid

Partial Public Class DialogTableSettingsExtendedStatic
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    ''' <summary>
    ''' Supplies the query grid, its static result and its table style; InitColColors_Grid and
    ''' InitRanges dereference it without a null check.
    ''' </summary>
    Private ActiveCPSource As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportTableSource
    ''' <summary>
    ''' Range lists filled by InitRanges, one entry per range index in key order; InitRanges
    ''' replaces all four with new lists on every call.
    ''' </summary>
    Private RangeMinimum As List(Of Double)
    Private RangeMaximum As List(Of Double)
    Private RangeForeColor As List(Of Color)
    Private RangeBackColor As List(Of Color)
    ''' <summary>
    ''' Set from the stored "range_do_I_have_ranges_" flag; when it is False, InitRanges leaves
    ''' RangeMeasure, RangesNumber and RangeDirection unchanged.
    ''' </summary>
    Private DoIHaveRanges As Boolean
    Private RangesNumber As Integer
    Private RangeMeasure As String
    Private RangeDirection As Boolean

    ''' <summary>
    ''' Row 0 is the header and the last row is left unstyled; columns 4 and 5 of each other row
    ''' hold the fore and back Color values applied to columns 1 to 6 of that row.
    ''' </summary>
    Friend WithEvents GridColorsColumns As C1.Win.C1FlexGrid.C1FlexGridPrintable

#Region "START"
    Private Sub InitColColors_Grid()
        Try
            Dim ColorBrush As Color
            Dim ColorFont As Color
            Dim intCOLUMNS As Integer
            Dim tmpFixed As Integer
            Dim tmpCell As CellStyle
            Dim tmpCellResult As CellStyle
            With ActiveCPSource.GridQueryControl

                ' The template style comes from the first non-fixed row of the query grid. With
                ' row hierarchies the column is one less: FixedColumnCount 3 gives column 2 with
                ' hierarchies and column 3 without.
                tmpFixed = .Rows.Fixed
                If ActiveCPSource.QueryStaticResult.RowHeirarchies.Count < 1 Then
                    intCOLUMNS = ActiveCPSource.QueryStaticResult.FixedColumnCount
                Else
                    intCOLUMNS = ActiveCPSource.QueryStaticResult.FixedColumnCount - 1
                End If

                tmpCell = ActiveCPSource.GridQueryControl.GetCellStyle(tmpFixed, intCOLUMNS)
                ' Only rows 1 to Count - 2 are painted, so 5 rows give rows 1, 2 and 3. A column 4
                ' or 5 cell that does not hold a Color makes the cast throw, which ends the whole
                ' method in the Catch.
                For Each row As Row In GridColorsColumns.Rows
                    If row.Index > 0 AndAlso row.Index < GridColorsColumns.Rows.Count - 1 Then

                        ColorFont = CType(GridColorsColumns(row.Index, 4), System.Drawing.Color)
                        ' Fully transparent white becomes opaque White, both in the cell and in
                        ' the colour used below, since alpha 0 would draw nothing.
                        If ColorFont.A = 0 AndAlso ColorFont.B = 255 AndAlso ColorFont.G = 255 AndAlso ColorFont.R = 255 Then
                            GridColorsColumns(row.Index, 4) = Color.White
                            ColorFont = Color.White
                        End If
                        ' Likewise, an all-zero ARGB value becomes opaque Black; other transparent
                        ' colours pass through unchanged.
                        If ColorFont.A = 0 AndAlso ColorFont.B = 0 AndAlso ColorFont.G = 0 AndAlso ColorFont.R = 0 Then
                            GridColorsColumns(row.Index, 4) = Color.Black
                            ColorFont = Color.Black
                        End If

                        ColorBrush = CType(GridColorsColumns(row.Index, 5), System.Drawing.Color)
                        If ColorBrush.A = 0 AndAlso ColorBrush.B = 255 AndAlso ColorBrush.G = 255 AndAlso ColorBrush.R = 255 Then
                            GridColorsColumns(row.Index, 5) = Color.White
                            ColorBrush = Color.White
                        End If
                        If ColorBrush.A = 0 AndAlso ColorBrush.B = 0 AndAlso ColorBrush.G = 0 AndAlso ColorBrush.R = 0 Then
                            GridColorsColumns(row.Index, 5) = Color.Black
                            ColorBrush = Color.Black
                        End If

                        ' Columns 1 to 3 get a style based on the query grid's template, named
                        ' "My_Style_1" plus the row and column digits, so row 2, column 3 gives
                        ' "My_Style_123"; this helper does not set the colours.
                        For i As Integer = 1 To 3
                            SetOnlyCellStyle(GridColorsColumns, Nothing, row.Index, i, tmpCell, ColorBrush, ColorFont, "My_Style_1")
                        Next
                        ' Columns 4 to 6 start from their own current style and take the row's
                        ' colours: the column 4 value as foreground and the column 5 value as
                        ' background.
                        For j As Integer = 4 To 6
                            tmpCellResult = GridColorsColumns.GetCellStyle(row.Index, j)
                            SetOnlyCellStyleWithColors(GridColorsColumns, Nothing, row.Index, j, tmpCellResult, ColorBrush, ColorFont, "My_Style_")
                        Next
                    End If
                Next

                ' Sizing runs after the data rows are styled, so widths reflect their fonts, and
                ' before the header styling, which only changes colours.
                GridColorsColumns.AutoSizeCols()

                ' Row 0 and column 0 get a dark blue background with white text; a style named
                ' row_0 or col_0 is added only when none is attached yet.
                For Each row As Row In GridColorsColumns.Rows
                    If row.Index = 0 Then
                        If row.Style Is Nothing Then row.Style = GridColorsColumns.Styles.Add("row_" + row.Index.ToString())
                        row.Style.BackColor = Color.DarkBlue
                        row.Style.ForeColor = Color.White
                    End If
                Next

                For Each col As Column In GridColorsColumns.Cols
                    If col.Index = 0 Then
                        If col.Style Is Nothing Then col.Style = GridColorsColumns.Styles.Add("col_" + col.Index.ToString())
                        col.Style.BackColor = Color.DarkBlue
                        col.Style.ForeColor = Color.White
                    End If
                Next
                ' Cell (0,0) gets "My_Style_X00" with DarkBlue as both fore and back colour, so
                ' any text in that corner matches its background.
                SetOnlyCellStyleWithColors(GridColorsColumns, Nothing, 0, 0, tmpCell, Color.DarkBlue, Color.DarkBlue, "My_Style_X")
                GridColorsColumns.Styles.EmptyArea.BackColor = Color.FromArgb(255, 193, 219, 255)
            End With
        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Attaches a per-cell named style to (Row, Column), naming it StyleStrig followed by the row
    ''' and column digits. The first call adds a style based on cStyle; later calls reuse the stored
    ''' one and ignore the cStyle passed in. The row height only grows, to the font height plus 2: a
    ''' 15-pixel font lifts a 16-pixel row to 17. Any exception is swallowed.
    ''' </summary>
    Private Sub SetOnlyCellStyle(ByRef ThisGrid As C1FlexGridPrintable, ByVal ThisQM As QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, ByVal cStyle As CellStyle, ByVal b As Color, ByVal f As Color, Optional ByVal StyleStrig As String = "My_Style_")
        Try

            If ThisGrid.Styles(StyleStrig + Row.ToString() + Column.ToString()) IsNot Nothing Then
                cStyle = ThisGrid.Styles(StyleStrig + Row.ToString() + Column.ToString())
            Else
                cStyle = ThisGrid.Styles.Add(StyleStrig + Row.ToString() + Column.ToString(), cStyle)
            End If

            ThisGrid.SetCellStyle(Row, Column, cStyle)
            If cStyle.Font.Height + 2 > ThisGrid.Rows(Row).Height Then ThisGrid.Rows(Row).Height = cStyle.Font.Height + 2
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same naming and reuse rule as SetOnlyCellStyle, but overwrites ForeColor with f and
    ''' BackColor with b on every call, so a reused style still takes the latest colours. The row
    ''' height grows to the font height plus 4: a 13-pixel font lifts a 16-pixel row to 17.
    ''' </summary>
    Private Sub SetOnlyCellStyleWithColors(ByRef ThisGrid As C1FlexGridPrintable, ByVal ThisQM As QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, ByVal cStyle As CellStyle, ByVal b As Color, ByVal f As Color, Optional ByVal StyleStrig As String = "My_Style_")
        Try

            If ThisGrid.Styles(StyleStrig + Row.ToString() + Column.ToString()) IsNot Nothing Then
                cStyle = ThisGrid.Styles(StyleStrig + Row.ToString() + Column.ToString())
            Else
                cStyle = ThisGrid.Styles.Add(StyleStrig + Row.ToString() + Column.ToString(), cStyle)
            End If

            cStyle.ForeColor = f
            cStyle.BackColor = b
            ThisGrid.SetCellStyle(Row, Column, cStyle)
            If cStyle.Font.Height + 4 > ThisGrid.Rows(Row).Height Then ThisGrid.Rows(Row).Height = cStyle.Font.Height + 4
        Catch ex As Exception
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Rebuilds dt from one serialized string, with records separated by "||||" and fields by "||".
    ''' Fields 0 to 5 fill hierarchy, member, mcaption, fore, back and font; fore and back are ARGB
    ''' integers, so "-16777216" gives opaque black. Field 6 fills conditions, and field 7 fills
    ''' conditions_string unless conditions starts with "5". An empty or Nothing cfg leaves dt
    ''' empty.
    ''' </summary>
    Private Sub InitColorsStart(ByVal cfg As String, ByVal dt As DataTable)

        dt.Clear()

        If [String].IsNullOrEmpty(cfg) Then
            'NewUserBusiness
        Else
            Try
                ' "||||" must become the record mark before "||" becomes the field mark, because
                ' in the other order "||||" would turn into two field marks. For example,
                ' "a||b||||||c" becomes "a¤b×¤c", so the record after a six-bar run starts with
                ' "¤".
                Dim UserColorSettingsArray As String() = cfg.Replace("||||", "×").Replace("||", "¤").Split(New Char() {"×"c})
                For i As Integer = 0 To UserColorSettingsArray.Length - 1
                    If UserColorSettingsArray(i).StartsWith("¤") Then UserColorSettingsArray(i) = UserColorSettingsArray(i).Substring(1, UserColorSettingsArray(i).Length - 1)
                Next

                For Each UserColorSettings As String In UserColorSettingsArray
                    ' Skips empty records, such as the one after a trailing "||||".
                    If [String].IsNullOrEmpty(UserColorSettings) Then
                        Continue For
                    End If
                    Dim UserColorSettingsArray2 As String() = UserColorSettings.Split(New Char() {"¤"c})

                    ' Records with fewer than six fields are dropped without notice.
                    If UserColorSettingsArray2.Length < 6 Then Continue For

                    Dim dr As DataRow = dt.NewRow()
                    dr("hierarchy") = UserColorSettingsArray2(0)
                    dr("member") = UserColorSettingsArray2(1)
                    dr("mcaption") = UserColorSettingsArray2(2)
                    dr("fore") = Color.FromArgb(Convert.ToInt32(UserColorSettingsArray2(3)))
                    dr("back") = Color.FromArgb(Convert.ToInt32(UserColorSettingsArray2(4)))
                    dr("font") = UserColorSettingsArray2(5)
                    ' With exactly six fields, conditions is set to empty and conditions_string is
                    ' never assigned, so it keeps the column's default.
                    If UserColorSettingsArray2.Length > 6 Then
                        dr("conditions") = UserColorSettingsArray2(6)
                        ' A conditions value starting with "5" never takes a conditions_string,
                        ' even when field 7 is present.
                        If UserColorSettingsArray2.Length > 7 AndAlso Not UserColorSettingsArray2(6).StartsWith("5") Then
                            dr("conditions_string") = UserColorSettingsArray2(7)
                        Else
                            dr("conditions_string") = ""
                        End If
                    Else
                        dr("conditions") = ""
                    End If
                    dt.Rows.Add(dr)
                Next
            Catch ex As Exception
                ' A non-numeric colour or a missing column ends parsing here; rows already added
                ' stay in dt and the error is not reported.
                Dim msg As Integer = 0
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Parses cfg into dt by the same rules as InitColorsStart, including clearing dt first and
    ''' skipping empty records.
    ''' </summary>
    Private Sub InitColColorsStart(ByVal cfg As String, ByVal dt As DataTable)

        dt.Clear()

        If [String].IsNullOrEmpty(cfg) Then
            'NewUserBusiness
        Else
            Try
                Dim UserColorSettingsArray As String() = cfg.Replace("||||", "×").Replace("||", "¤").Split(New Char() {"×"c})
                For i As Integer = 0 To UserColorSettingsArray.Length - 1
                    If UserColorSettingsArray(i).StartsWith("¤") Then UserColorSettingsArray(i) = UserColorSettingsArray(i).Substring(1, UserColorSettingsArray(i).Length - 1)
                Next

                For Each UserColorSettings As String In UserColorSettingsArray
                    If [String].IsNullOrEmpty(UserColorSettings) Then
                        Continue For
                    End If
                    Dim UserColorSettingsArray2 As String() = UserColorSettings.Split(New Char() {"¤"c})
                    If UserColorSettingsArray2.Length < 6 Then Continue For

                    Dim dr As DataRow = dt.NewRow()
                    dr("hierarchy") = UserColorSettingsArray2(0)
                    dr("member") = UserColorSettingsArray2(1)
                    dr("mcaption") = UserColorSettingsArray2(2)
                    dr("fore") = Color.FromArgb(Convert.ToInt32(UserColorSettingsArray2(3)))
                    dr("back") = Color.FromArgb(Convert.ToInt32(UserColorSettingsArray2(4)))
                    dr("font") = UserColorSettingsArray2(5)
                    If UserColorSettingsArray2.Length > 6 Then
                        dr("conditions") = UserColorSettingsArray2(6)
                        If UserColorSettingsArray2.Length > 7 AndAlso Not UserColorSettingsArray2(6).StartsWith("5") Then
                            dr("conditions_string") = UserColorSettingsArray2(7)
                        Else
                            dr("conditions_string") = ""
                        End If
                    Else
                        dr("conditions") = ""
                    End If
                    dt.Rows.Add(dr)
                Next
            Catch ex As Exception
                Dim msg As Integer = 0
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Uses the same record and field rules as InitColorsStart and clears dt first, so dt holds
    ''' only what this cfg yields.
    ''' </summary>
    Private Sub InitColors(ByVal cfg As String, ByVal dt As DataTable)

        dt.Clear()

        If [String].IsNullOrEmpty(cfg) Then
            'NewUserBusiness
        Else
            Try
                ' As in InitColorsStart, one leading "¤" left by a record that ended with an empty
                ' field is dropped. A record with fewer than six fields falls to the length check.
                Dim UserColorSettingsArray As String() = cfg.Replace("||||", "×").Replace("||", "¤").Split(New Char() {"×"c})
                For i As Integer = 0 To UserColorSettingsArray.Length - 1
                    If UserColorSettingsArray(i).StartsWith("¤") Then UserColorSettingsArray(i) = UserColorSettingsArray(i).Substring(1, UserColorSettingsArray(i).Length - 1)
                Next
                For Each UserColorSettings As String In UserColorSettingsArray
                    Dim UserColorSettingsArray2 As String() = UserColorSettings.Split(New Char() {"¤"c})
                    If UserColorSettingsArray2.Length < 6 Then Continue For

                    Dim dr As DataRow = dt.NewRow()
                    dr("hierarchy") = UserColorSettingsArray2(0)
                    dr("member") = UserColorSettingsArray2(1)
                    dr("mcaption") = UserColorSettingsArray2(2)
                    dr("fore") = Color.FromArgb(Convert.ToInt32(UserColorSettingsArray2(3)))
                    dr("back") = Color.FromArgb(Convert.ToInt32(UserColorSettingsArray2(4)))
                    dr("font") = UserColorSettingsArray2(5)
                    If UserColorSettingsArray2.Length > 6 Then
                        dr("conditions") = UserColorSettingsArray2(6)
                        If UserColorSettingsArray2.Length > 7 AndAlso Not UserColorSettingsArray2(6).StartsWith("5") Then
                            dr("conditions_string") = UserColorSettingsArray2(7)
                        Else
                            dr("conditions_string") = ""
                        End If
                    Else
                        dr("conditions") = ""
                    End If
                    dt.Rows.Add(dr)
                Next
            Catch ex As Exception
                Dim msg As Integer = 0
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Parsing is identical to the String overload of InitColors: dt is cleared, and a failure
    ''' keeps the rows added before it.
    ''' </summary>
    Private Sub InitColColors(ByVal cfg As String, ByVal dt As DataTable)
        dt.Clear()

        If [String].IsNullOrEmpty(cfg) Then
            'NewUserBusiness
        Else
            Try
                Dim UserColorSettingsArray As String() = cfg.Replace("||||", "×").Replace("||", "¤").Split(New Char() {"×"c})
                For i As Integer = 0 To UserColorSettingsArray.Length - 1
                    If UserColorSettingsArray(i).StartsWith("¤") Then UserColorSettingsArray(i) = UserColorSettingsArray(i).Substring(1, UserColorSettingsArray(i).Length - 1)
                Next
                ' An empty record splits into a single field, so the length check below drops it.
                For Each UserColorSettings As String In UserColorSettingsArray
                    Dim UserColorSettingsArray2 As String() = UserColorSettings.Split(New Char() {"¤"c})
                    If UserColorSettingsArray2.Length < 6 Then Continue For

                    Dim dr As DataRow = dt.NewRow()
                    dr("hierarchy") = UserColorSettingsArray2(0)
                    dr("member") = UserColorSettingsArray2(1)
                    dr("mcaption") = UserColorSettingsArray2(2)
                    dr("fore") = Color.FromArgb(Convert.ToInt32(UserColorSettingsArray2(3)))
                    dr("back") = Color.FromArgb(Convert.ToInt32(UserColorSettingsArray2(4)))
                    dr("font") = UserColorSettingsArray2(5)
                    If UserColorSettingsArray2.Length > 6 Then
                        dr("conditions") = UserColorSettingsArray2(6)
                        If UserColorSettingsArray2.Length > 7 AndAlso Not UserColorSettingsArray2(6).StartsWith("5") Then
                            dr("conditions_string") = UserColorSettingsArray2(7)
                        Else
                            dr("conditions_string") = ""
                        End If
                    Else
                        dr("conditions") = ""
                    End If
                    dt.Rows.Add(dr)
                Next
            Catch ex As Exception
                Dim msg As Integer = 0
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Appends to dt without clearing it. Each cfg element must be a CPStrings whose items are
    ''' single records, split on "||" by the Visual Basic Split; there is no "||||" handling. Empty
    ''' fields are kept, so "a||||b" gives three fields. A record with fewer than six fields or a
    ''' bad colour number throws out of the method and leaves earlier rows in dt.
    ''' </summary>
    Public Sub InitColors(ByVal cfg As ArrayList, ByVal dt As DataTable)
        Dim sStringColor As String = ""

        For Each ColorsConditionCollection As GarroTix.Strings.CPStrings In cfg
            For Each ColorsConditionString As String In ColorsConditionCollection
                Dim dr As DataRow = dt.NewRow()
                sStringColor = ColorsConditionString
                Dim xSettings As String() = Split(sStringColor, "||")
                dr("hierarchy") = xSettings(0)
                dr("member") = xSettings(1)
                dr("mcaption") = xSettings(2)
                dr("fore") = Color.FromArgb(Convert.ToInt32(xSettings(3)))
                dr("back") = Color.FromArgb(Convert.ToInt32(xSettings(4)))
                dr("font") = xSettings(5)
                If xSettings.Length > 6 Then
                    dr("conditions") = xSettings(6)
                    ' As in the String parser, a conditions value starting with "5" leaves
                    ' conditions_string empty.
                    If xSettings.Length > 7 AndAlso Not (xSettings(6).ToString().StartsWith("5")) Then
                        dr("conditions_string") = xSettings(7)
                    Else
                        dr("conditions_string") = ""
                    End If
                Else
                    dr("conditions") = ""
                End If
                dt.Rows.Add(dr)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Works like the ArrayList overload of InitColors, but the Try sits inside the outer loop: a
    ''' failing record ends only its own collection and the next collection is still read. The cast
    ''' of each cfg element to CPStrings happens outside the Try, so a failed cast still throws out.
    ''' </summary>
    Public Sub InitColColors(ByVal cfg As ArrayList, ByVal dt As DataTable)
        Dim sStringColor As String = ""

        For Each ColorsConditionCollection As GarroTix.Strings.CPStrings In cfg
            Try
                For Each ColorsConditionString As String In ColorsConditionCollection
                    Dim dr As DataRow = dt.NewRow()
                    sStringColor = ColorsConditionString
                    Dim xSettings As String() = Split(sStringColor, "||")
                    dr("hierarchy") = xSettings(0)
                    dr("member") = xSettings(1)
                    dr("mcaption") = xSettings(2)
                    dr("fore") = Color.FromArgb(Convert.ToInt32(xSettings(3)))
                    dr("back") = Color.FromArgb(Convert.ToInt32(xSettings(4)))
                    dr("font") = xSettings(5)
                    If xSettings.Length > 6 Then
                        dr("conditions") = xSettings(6)
                        If xSettings.Length > 7 AndAlso Not (xSettings(6).ToString().StartsWith("5")) Then
                            dr("conditions_string") = xSettings(7)
                        Else
                            dr("conditions_string") = ""
                        End If
                    Else
                        dr("conditions") = ""
                    End If
                    dt.Rows.Add(dr)
                Next
            Catch ex As Exception

            End Try
        Next
    End Sub

    ''' <summary>
    ''' Resets the four range lists and refills them from the source's table style. The clear label
    ''' and button are enabled only when the stored flag says ranges exist.
    ''' </summary>
    Private Sub InitRanges()
        Dim UserBC As String = ""
        Dim CanDeploy As Boolean = True
        Dim intRangesNumber As Integer = 0
        Dim tmpCell As CellStyle = gridColors.GetCellStyle(0, 0)

        RangeBackColor = New List(Of Color)
        RangeForeColor = New List(Of Color)
        RangeMinimum = New List(Of Double)
        RangeMaximum = New List(Of Double)

        DoIHaveRanges = ActiveCPSource.IQueryTableStyle.GetValue(Of Boolean)("range_do_I_have_ranges_")

        ' The measure name, count and direction are read only when the flag is set. Otherwise they
        ' keep their earlier values, and with the initial Nothing and 0 no entries are added.
        If DoIHaveRanges Then
            LabelRangeAnalysisClear.Enabled = True
            ButtonRangeAnalysisClear.Enabled = True
            RangeMeasure = ActiveCPSource.IQueryTableStyle.GetValue(Of String)("range_measure_")
            RangesNumber = ActiveCPSource.IQueryTableStyle.GetValue(Of Integer)("range_number_")
            RangeDirection = ActiveCPSource.IQueryTableStyle.GetValue(Of Boolean)("range_measure_direction_")
        Else
            LabelRangeAnalysisClear.Enabled = False
            ButtonRangeAnalysisClear.Enabled = False
        End If

        ' Only the first measure whose name equals RangeMeasure is read; Exit For ends the search
        ' there.
        For Each qm As QueryMeasure In ActiveCPSource.QueryStaticResult.QueryMeasures
            If qm.MeasureName = RangeMeasure Then
                For i As Integer = 0 To RangesNumber - 1
                    Try
                        ' Keys follow "range_<measure>_<i>_<part>_", so measure Sales with index 2
                        ' gives "range_Sales_2_back_". A failing read skips only the remaining
                        ' reads for that index.
                        RangeBackColor.Add(ActiveCPSource.IQueryTableStyle.GetValue(Of Color)("range_" + qm.MeasureName + "_" + i.ToString() + "_back_"))
                        RangeForeColor.Add(ActiveCPSource.IQueryTableStyle.GetValue(Of Color)("range_" + qm.MeasureName + "_" + i.ToString() + "_fore_"))
                        RangeMinimum.Add(ActiveCPSource.IQueryTableStyle.GetValue(Of Double)("range_" + qm.MeasureName + "_" + i.ToString() + "_low_"))
                        RangeMaximum.Add(ActiveCPSource.IQueryTableStyle.GetValue(Of Double)("range_" + qm.MeasureName + "_" + i.ToString() + "_high_"))
                    Catch ex As Exception
                    End Try
                Next
                Exit For
            End If
        Next

    End Sub

End Class
