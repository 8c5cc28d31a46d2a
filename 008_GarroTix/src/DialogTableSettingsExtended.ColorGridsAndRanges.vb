' Loads colour rules and value ranges into a table-settings dialog and styles the grid that shows
' column colours. Colour rules come either as one delimited string or as an ArrayList of string
' collections, and both paths turn each rule into a DataTable row with hierarchy, member, caption,
' fore, back, font and optional condition fields. InitColColors_Grid takes the style of the query
' grid's first data cell as a template, normalises the colours stored in GridColorsColumns, and
' gives each cell a named style through the two SetOnlyCellStyle helpers. InitRanges reads one
' measure's range-analysis settings from the active source's table style into parallel lists of
' colours and bounds.
Option Strict On
Option Explicit On
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports System.Data
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Controls.MSOlap80.InteropAdomd


Partial Public Class DialogTableSettingsExtended
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    Private Sub InitColColors_Grid()
        Try
            Dim thecolor As Color
            Dim thebackcolor As Color

            ' The template style comes from the query grid's first non-fixed row. When the cell
            ' set has at least two axes, the column is one left of FixedColumnCount, so the
            ' template is read from the last fixed column rather than the first data column.
            Dim g As C1FlexGrid = ActiveCPSource.GridQueryControl

            Dim i As Integer = g.Rows.Fixed
            Dim c As Integer = 0
            If ActiveCPSource.QueryTableResult.CellSet.Axes.Count < 2 Then
                c = ActiveCPSource.QueryTableResult.FixedColumnCount
            Else
                c = ActiveCPSource.QueryTableResult.FixedColumnCount - 1
            End If
            Dim stl As CellStyle
            ' Outside code display mode the template is the cell's own style; in code mode it is
            ' the style the grid reports for display.
            If ActiveCPSource.QueryTableResult.DisplayMode <> DisplayModeEnum.Code Then
                stl = ActiveCPSource.GridQueryControl.GetCellStyle(i, c)
            Else
                stl = ActiveCPSource.GridQueryControl.GetCellStyleDisplay(i, c)
            End If

            Dim stlb As CellStyle
            For Each r As Row In GridColorsColumns.Rows
                ' Only rows strictly between the header row 0 and the last row are recoloured, so
                ' a grid with two or fewer rows gets only the header styling below.
                If (r.Index > 0 AndAlso r.Index < GridColorsColumns.Rows.Count - 1) Then
                    thebackcolor = CType(GridColorsColumns(r.Index, 4), Color)
                    ' An alpha-zero colour would paint nothing. Alpha-zero white becomes opaque
                    ' White and alpha-zero black (for example Color.FromArgb(0)) becomes opaque
                    ' Black. The grid cell is rewritten too, so the stored value matches what is
                    ' shown.
                    If thebackcolor.A = 0 AndAlso thebackcolor.B = 255 AndAlso thebackcolor.G = 255 AndAlso thebackcolor.R = 255 Then
                        GridColorsColumns(r.Index, 4) = Color.White
                        thebackcolor = Color.White
                    End If
                    If thebackcolor.A = 0 AndAlso thebackcolor.B = 0 AndAlso thebackcolor.G = 0 AndAlso thebackcolor.R = 0 Then
                        GridColorsColumns(r.Index, 4) = Color.Black
                        thebackcolor = Color.Black
                    End If
                    thecolor = CType(GridColorsColumns(r.Index, 5), Color)
                    If thecolor.A = 0 AndAlso thecolor.B = 255 AndAlso thecolor.G = 255 AndAlso thecolor.R = 255 Then
                        GridColorsColumns(r.Index, 5) = Color.White
                        thecolor = Color.White
                    End If
                    If thecolor.A = 0 AndAlso thecolor.B = 0 AndAlso thecolor.G = 0 AndAlso thecolor.R = 0 Then
                        GridColorsColumns(r.Index, 5) = Color.Black
                        thecolor = Color.Black
                    End If
                    ' SetOnlyCellStyle copies the template's own back and fore colours, so columns
                    ' 1 to 3 look like the query grid's data cell whatever colours are passed in.
                    For a As Integer = 1 To 3
                        SetOnlyCellStyle(GridColorsColumns, Nothing, r.Index, a, stl, thecolor, thebackcolor, "C_My_Style_1")
                    Next
                    ' Each of columns 4 to 6 starts from its current style. Because of the
                    ' argument order, the column 4 value becomes ForeColor and the column 5 value
                    ' becomes BackColor, the reverse of what the variable names suggest.
                    For a As Integer = 4 To 6
                        stlb = GridColorsColumns.GetCellStyle(r.Index, a)
                        SetOnlyCellStyleWithColors(GridColorsColumns, Nothing, r.Index, a, stlb, thecolor, thebackcolor, "C_My_Style_")
                    Next
                End If
            Next
            GridColorsColumns.AutoSizeCols()
            ' AutoSizeCols runs before the header styling, so column widths are measured with the
            ' data-row styles just applied.
            For Each r As Row In GridColorsColumns.Rows
                If r.Index = 0 Then
                    If r.Style Is Nothing Then r.Style = GridColorsColumns.Styles.Add("row_" & r.Index.ToString)
                    r.Style.BackColor = Color.DarkBlue
                    r.Style.ForeColor = Color.White
                End If
            Next
            For Each col As C1.Win.C1FlexGrid.Column In GridColorsColumns.Cols
                If col.Index = 0 Then
                    If col.Style Is Nothing Then col.Style = GridColorsColumns.Styles.Add("col_" & col.Index.ToString)
                    col.Style.BackColor = Color.DarkBlue
                    col.Style.ForeColor = Color.White
                End If
            Next
            ' Cell (0,0) gets dark blue text on dark blue, so any caption in the corner is hidden
            ' against the header colours.
            SetOnlyCellStyleWithColors(GridColorsColumns, Nothing, 0, 0, stl, Color.DarkBlue, Color.DarkBlue, "C_My_Style_X")
            GridColorsColumns.Styles.EmptyArea.BackColor = Color.FromArgb(255, 193, 219, 255)
        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Finds or creates the style named prefix plus row digits plus column digits and sets it on
    ''' the cell; with prefix "C_My_Style_1", row 2, column 3 it uses "C_My_Style_123". Any
    ''' exception is swallowed silently.
    ''' </summary>
    Private Sub SetOnlyCellStyle(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGridPrintable, ByVal ThisQM As QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, ByVal cStyle As CellStyle, ByVal b As Color, ByVal f As Color, Optional ByVal StyleStrig As String = "My_Style_")

        Try
            Dim table_style As CellStyle
            ' An existing style of that name is reused, so repeated calls update one style instead
            ' of adding new ones; a new style starts as a copy of cStyle.
            If ThisGrid.Styles.Item(StyleStrig + Row.ToString + Column.ToString) IsNot Nothing Then
                table_style = ThisGrid.Styles.Item(StyleStrig + Row.ToString + Column.ToString)
            Else
                table_style = ThisGrid.Styles.Add(StyleStrig + Row.ToString + Column.ToString, cStyle)
            End If
            ' Colours always come from cStyle here; the b and f arguments are not read.
            table_style.BackColor = cStyle.BackColor
            table_style.ForeColor = cStyle.ForeColor
            ThisGrid.SetCellStyle(Row, Column, table_style)
            ' Row height only grows, to the font height plus 2 pixels; it is never reduced.
            If table_style.Font.Height + 2 > ThisGrid.Rows(Row).Height Then
                ThisGrid.Rows(Row).Height = table_style.Font.Height + 2
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Same find-or-create naming as SetOnlyCellStyle, but the style's colours come from the
    ''' arguments: f sets ForeColor and b sets BackColor.
    ''' </summary>
    Private Sub SetOnlyCellStyleWithColors(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGridPrintable, ByVal ThisQM As QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, ByVal cStyle As CellStyle, ByVal b As Color, ByVal f As Color, Optional ByVal StyleStrig As String = "My_Style_")

        Try
            If ThisGrid.Styles.Item(StyleStrig + Row.ToString + Column.ToString) IsNot Nothing Then
                cStyle = ThisGrid.Styles.Item(StyleStrig + Row.ToString + Column.ToString)
            Else
                cStyle = ThisGrid.Styles.Add(StyleStrig + Row.ToString + Column.ToString, cStyle)
            End If
            cStyle.ForeColor = f
            cStyle.BackColor = b
            ThisGrid.SetCellStyle(Row, Column, cStyle)
            ' The row grows to font height plus 4 pixels here, 2 more than in SetOnlyCellStyle,
            ' and is likewise never shrunk.
            If cStyle.Font.Height + 4 > ThisGrid.Rows(Row).Height Then
                ThisGrid.Rows(Row).Height = cStyle.Font.Height + 4
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Clears dt first, so a null or empty cfg leaves the table empty.
    ''' </summary>
    Private Overloads Sub InitColors(ByVal cfg As String, ByVal dt As DataTable)
        dt.Clear()
        If String.IsNullOrEmpty(cfg) Then
            Exit Sub
        End If
        Try
            ' "||||" separates rules and "||" separates fields. The four-bar form must be replaced
            ' first, otherwise it would become two field marks. For "A||B||||C||D" the rules are
            ' "A¤B" and "C¤D".
            Dim temp As String = cfg.Replace("||||", "×").Replace("||", "¤")
            Dim colors() As String = temp.Split(CChar("×"))
            For i As Integer = 0 To colors.Length - 1 Step 1
                ' Six bars in a row become a rule mark followed by a field mark, so a leading
                ' field mark is dropped from each rule.
                If colors(i).StartsWith("¤") Then colors(i) = colors(i).Substring(1, colors(i).Length - 1)
            Next
            For Each c As String In colors
                If String.IsNullOrEmpty(c) Then Continue For
                Dim rowadd() As String = c.Split(CChar("¤"))
                ' Rules with fewer than six fields are skipped rather than rejected.
                If rowadd.Length < 6 Then Continue For
                Dim row As DataRow = dt.NewRow
                row("hierarchy") = rowadd(0)
                row("member") = rowadd(1)
                row("mcaption") = rowadd(2)
                ' Colours are stored as signed ARGB integers; for example -16777216 gives opaque
                ' black and -1 gives opaque white. A non-numeric value throws, and the empty Catch
                ' stops parsing while keeping the rows already added.
                row("fore") = Color.FromArgb(Convert.ToInt32(rowadd(3)))
                row("back") = Color.FromArgb(Convert.ToInt32(rowadd(4)))
                row("font") = rowadd(5)
                If rowadd.Length > 6 Then
                    row("conditions") = rowadd(6)
                    ' conditions_string takes the eighth field only when one exists and the
                    ' conditions field does not start with "5"; otherwise it is set empty. With
                    ' just six fields, conditions is empty and conditions_string keeps the column
                    ' default.
                    If Not ((rowadd.Length > 7) AndAlso Not (rowadd(6).StartsWith("5"))) Then
                        row("conditions_string") = ""
                    Else
                        row("conditions_string") = rowadd(7)
                    End If
                Else
                    row("conditions") = ""
                End If
                dt.Rows.Add(row)
            Next
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Parses the same format as the string InitColors and also strips a trailing field mark. Empty
    ''' rules are not skipped explicitly, but they split into one field and fail the six-field
    ''' check.
    ''' </summary>
    Private Overloads Sub InitColColors(ByVal cfg As String, ByVal dt As DataTable)
        dt.Clear()
        If String.IsNullOrEmpty(cfg) Then
            Exit Sub
        End If
        Try
            Dim temp As String = cfg.Replace("||||", "×").Replace("||", "¤")
            Dim colors() As String = temp.Split(CChar("×"))
            For i As Integer = 0 To colors.Length - 1 Step 1
                If colors(i).StartsWith("¤") Then colors(i) = colors(i).Substring(1, colors(i).Length - 1)
                If colors(i).EndsWith("¤") Then colors(i) = colors(i).Substring(0, colors(i).Length - 1)
            Next
            For Each c As String In colors
                Dim rowadd() As String = c.Split(CChar("¤"))
                If rowadd.Length < 6 Then Continue For
                Dim row As DataRow = dt.NewRow
                row("hierarchy") = rowadd(0)
                row("member") = rowadd(1)
                row("mcaption") = rowadd(2)
                row("fore") = Color.FromArgb(Convert.ToInt32(rowadd(3)))
                row("back") = Color.FromArgb(Convert.ToInt32(rowadd(4)))
                row("font") = rowadd(5)
                If rowadd.Length > 6 Then
                    row("conditions") = rowadd(6)
                    If Not ((rowadd.Length > 7) AndAlso Not (rowadd(6).StartsWith("5"))) Then
                        row("conditions_string") = ""
                    Else
                        row("conditions_string") = rowadd(7)
                    End If
                Else
                    row("conditions") = ""
                End If
                dt.Rows.Add(row)
            Next
        Catch

        End Try
    End Sub
    ''' <summary>
    ''' Appends to dt without clearing it. Each element of cfg must be a CPStrings, and each string
    ''' it yields is one rule split on "||".
    ''' </summary>
    Public Overloads Sub InitColors(ByVal cfg As ArrayList, ByVal dt As DataTable)

        Dim OneRow As DataRow
        Dim aa As String = ""
        For Each cps As GarroTix.Strings.CPStrings In cfg

            For Each val As String In cps
                OneRow = dt.NewRow
                aa = val
                ' No field count is checked here. A rule with fewer than six fields, or a colour
                ' that is not an integer, throws to the caller, and rows added before it stay in
                ' dt.
                Dim splat As String() = Split(aa, "||")
                OneRow.Item("hierarchy") = splat(0)
                OneRow.Item("member") = splat(1)
                OneRow.Item("mcaption") = splat(2)
                OneRow.Item("fore") = Color.FromArgb((Convert.ToInt32(splat(3))))
                OneRow.Item("back") = Color.FromArgb((Convert.ToInt32(splat(4))))
                OneRow.Item("font") = splat(5)
                If splat.Length > 6 Then
                    OneRow.Item("conditions") = splat(6)
                    ' Uses the same rule as the string parser: the eighth field is kept only when
                    ' conditions does not start with "5".
                    If Not ((splat.Length > 7) AndAlso Not (splat(6).ToString.StartsWith("5"))) Then
                        OneRow.Item("conditions_string") = ""
                    Else
                        OneRow.Item("conditions_string") = splat(7)
                    End If
                Else
                    OneRow.Item("conditions") = ""
                End If
                dt.Rows.Add(OneRow)
            Next

        Next
    End Sub

    ''' <summary>
    ''' Identical to the ArrayList InitColors, including appending without clearing and letting
    ''' short rules throw.
    ''' </summary>
    Public Overloads Sub InitColColors(ByVal cfg As ArrayList, ByVal dt As DataTable)
        Dim OneRow As DataRow
        Dim aa As String = ""
        For Each cps As GarroTix.Strings.CPStrings In cfg
            For Each val As String In cps

                OneRow = dt.NewRow
                aa = val
                Dim splat As String() = Split(aa, "||")
                OneRow.Item("hierarchy") = splat(0)
                OneRow.Item("member") = splat(1)
                OneRow.Item("mcaption") = splat(2)
                OneRow.Item("fore") = Color.FromArgb((Convert.ToInt32(splat(3))))
                OneRow.Item("back") = Color.FromArgb((Convert.ToInt32(splat(4))))
                OneRow.Item("font") = splat(5)
                If splat.Length > 6 Then
                    OneRow.Item("conditions") = splat(6)
                    If Not ((splat.Length > 7) AndAlso Not (splat(6).ToString.StartsWith("5"))) Then
                        OneRow.Item("conditions_string") = ""
                    Else
                        OneRow.Item("conditions_string") = splat(7)
                    End If
                Else
                    OneRow.Item("conditions") = ""
                End If
                dt.Rows.Add(OneRow)
            Next
        Next
    End Sub

    ''' <summary>
    ''' The four range lists are replaced on every call, so earlier range data is discarded before
    ''' anything is read.
    ''' </summary>
    Private Sub InitRanges()
        Dim cs As CellStyle = Me.gridColors.GetCellStyle(0, 0)

        RangeBackColor = New List(Of Color)
        RangeForeColor = New List(Of Color)
        RangeMinimum = New List(Of Double)
        RangeMaximum = New List(Of Double)

        ' When no ranges are flagged, RangeMeasure and RangesNumber are not reloaded, so the loop
        ' below uses whatever values those fields already hold.
        DoIHaveRanges = ActiveCPSource.IQueryTableStyle.GetValue(Of Boolean)("range_do_I_have_ranges_")

        If DoIHaveRanges = True Then

            LabelRangeAnalysisClear.Enabled = True
            ButtonRangeAnalysisClear.Enabled = True

            RangeMeasure = ActiveCPSource.IQueryTableStyle.GetValue(Of String)("range_measure_")
            RangesNumber = ActiveCPSource.IQueryTableStyle.GetValue(Of Integer)("range_number_")
            RangeDirection = ActiveCPSource.IQueryTableStyle.GetValue(Of Boolean)("range_measure_direction_")

        Else
            LabelRangeAnalysisClear.Enabled = False
            ButtonRangeAnalysisClear.Enabled = False
        End If

        ' Only the first measure whose name equals RangeMeasure is read. If none matches, the
        ' lists stay empty.
        For Each qm As QueryMeasure In ActiveCPSource.QueryTableResult.QueryMeasures
            If qm.MeasureName = RangeMeasure Then
                For rind As Integer = 0 To RangesNumber - 1
                    Try
                        ' Keys follow "range_" plus measure name, index and suffix; for measure
                        ' Sales and index 0 the back colour key is "range_Sales_0_back_". A failed
                        ' read skips the rest of that index, so the four lists can end up with
                        ' different lengths.
                        RangeBackColor.Add(ActiveCPSource.IQueryTableStyle.GetValue(Of Color)("range_" + qm.MeasureName + "_" + rind.ToString + "_back_"))
                        RangeForeColor.Add(ActiveCPSource.IQueryTableStyle.GetValue(Of Color)("range_" + qm.MeasureName + "_" + rind.ToString + "_fore_"))
                        RangeMinimum.Add(ActiveCPSource.IQueryTableStyle.GetValue(Of Double)("range_" + qm.MeasureName + "_" + rind.ToString + "_low_"))
                        RangeMaximum.Add(ActiveCPSource.IQueryTableStyle.GetValue(Of Double)("range_" + qm.MeasureName + "_" + rind.ToString + "_high_"))
                    Catch ex As Exception
                    End Try
                Next
                Exit For
            End If
        Next
    End Sub


End Class
