' Loads the stored table-style settings from varTableStyle into this dialog's cfg/b/i fields and
' controls. The settings cover autosize performance, DM placeholders, blank strings and hierarchy
' captions, value formats, per-hierarchy sizes, and row and column color rules. Each Init method
' reads keys with GetValue(Of T), keeps the loaded values in fields, then sets checked, enabled
' and value states, so an override checkbox decides whether its dependent controls can be edited.
' The color methods build two DataTables with the same schema and fill them through the
' two-argument InitColors overload. Each then binds one table to a grid, sets up its editors and
' finishes with a restriction routine and a styling routine. InitColors_Grid copies the look of
' the active cube player grid onto the color rule rows.
Option Explicit On
#Region " Imports "

Imports GarroTix.Orion.Utility

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryParameter

Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.CubesPlayer

Imports C1.Win.C1FlexGrid
Imports C1.C1Excel

#End Region

Partial Public Class DialogTableSettingsExtended
    Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region " Controls "

#End Region

#Region " Global variables "

#End Region

#Region " Configuration variables "

    ' variables to hold configuration data 
    ' so we don't need to save it every time

#End Region

#Region " Init table performance "

    ''' <summary>
    ''' Reads the autosize skip flags and thresholds. When bDoWeHaveTreshold is false, the stored
    ''' thresholds still go into their fields, but the disabled numeric boxes show the active
    ''' source's own thresholds. Example: flag false, stored rows 500,
    ''' ActiveCPSource.AutoSizeRowTreshold 200, so the row box shows 200 and cannot be edited.
    ''' </summary>
    Private Sub InitPerformance()
        cfgSkipRowsAutosize = varTableStyle.GetValue(Of Boolean)("bSkipRowsAutosize")
        cfgSkipColsAutosize = varTableStyle.GetValue(Of Boolean)("bSkipColsAutosize")

        ChkSkipAutoSizeColumns.Checked = cfgSkipColsAutosize
        ChkSkipAutoSizeRows.Checked = cfgSkipRowsAutosize

        bDoWeHaveTreshold = varTableStyle.GetValue(Of Boolean)("bDoWeHaveTreshold")
        iAutosizeRowsTreshold = varTableStyle.GetValue(Of Integer)("iAutosizeRowsTreshold")
        iAutosizeColsTreshold = varTableStyle.GetValue(Of Integer)("iAutosizeColsTreshold")


        ' The override checkbox follows the stored flag, so the dialog opens with the numeric
        ' boxes enabled exactly when custom thresholds were saved.
        If bDoWeHaveTreshold Then
            NumericRowTreshold.Enabled = True
            NumericColumnTreshold.Enabled = True
            ChkOverrideCPTresholds.Checked = True

            NumericColumnTreshold.Value = iAutosizeColsTreshold
            NumericRowTreshold.Value = iAutosizeRowsTreshold

        Else
            NumericRowTreshold.Enabled = False
            NumericColumnTreshold.Enabled = False
            ChkOverrideCPTresholds.Checked = False

            NumericColumnTreshold.Value = ActiveCPSource.AutoSizeColTreshold
            NumericRowTreshold.Value = ActiveCPSource.AutoSizeRowTreshold

        End If


    End Sub

#End Region

#Region " Init table DM place holders "

    ''' <summary>
    ''' Copies the stored placeholder flag into its field and mirrors it on the checkbox.
    ''' </summary>
    Private Sub InitDM_PlaceHolders()

        bUseDM_PlaceHolders = varTableStyle.GetValue(Of Boolean)("bUseDM_PlaceHolders")

        ChkUseDMPlaceHolders.Checked = bUseDM_PlaceHolders

    End Sub

#End Region

#Region " Init table STRING Blanks "

    ''' <summary>
    ''' Loads the blank-string and hierarchy-name settings, keeping each loaded value in a cfg field
    ''' alongside the control that shows it.
    ''' </summary>
    Private Sub InitBlanks()
        cfgIsBlanksRows = varTableStyle.GetValue(Of Boolean)("bIsBlanksRows")
        cfgIsBlanksColumns = varTableStyle.GetValue(Of Boolean)("bIsBlanksColumns")
        cfgIsOverrideBlanks = varTableStyle.GetValue(Of Boolean)("bOverrideBlanks")

        CheckBoxDoubleBlanksRows.Checked = cfgIsBlanksRows
        CheckBoxDoubleBlanksColumns.Checked = cfgIsBlanksColumns


        ' The stored override flag alone decides whether the custom blank string box is editable.
        Select Case cfgIsOverrideBlanks
            Case True
                ChkOverrideCPBlanks.Checked = True
                BlanksString.Enabled = True

            Case Else
                ChkOverrideCPBlanks.Checked = False
                BlanksString.Enabled = False

        End Select


        ' Reads back the checkbox set just above, so the two double-blank boxes are enabled only
        ' with the override. Example: bOverrideBlanks false gives three disabled controls, though
        ' the two boxes still show their stored checked state.
        Select Case ChkOverrideCPBlanks.Checked
            Case True
                CheckBoxDoubleBlanksColumns.Enabled = True
                CheckBoxDoubleBlanksRows.Enabled = True

            Case Else
                CheckBoxDoubleBlanksColumns.Enabled = False
                CheckBoxDoubleBlanksRows.Enabled = False
        End Select

        ' The same key is read twice, once for display and once kept in cfgsStringBlanks as the
        ' loaded value.
        BlanksString.Text = varTableStyle.GetValue(Of String)("sNewStringBlanks")
        cfgsStringBlanks = varTableStyle.GetValue(Of String)("sNewStringBlanks")

        cfgIsOverrideHierarchyName = varTableStyle.GetValue(Of Boolean)("bOverrideHierarchyName")
        cfgIsShortHierarchyName = varTableStyle.GetValue(Of Boolean)("bIsShortHierarchyName")



        CheckBoxUseHierarchyCaption.Checked = cfgIsShortHierarchyName

        Select Case cfgIsOverrideHierarchyName
            Case True
                ChkOverrideCPHierarchyName.Checked = True

            Case Else
                ChkOverrideCPHierarchyName.Checked = False
        End Select


        ' Same pattern as the blanks override: the caption checkbox keeps its stored value but can
        ' only be changed when the hierarchy-name override is on.
        Select Case ChkOverrideCPHierarchyName.Checked
            Case True
                CheckBoxUseHierarchyCaption.Enabled = True
            Case Else
                CheckBoxUseHierarchyCaption.Enabled = False
        End Select

    End Sub
#End Region

#Region " Init table Formats "

    ''' <summary>
    ''' Loads the override flag and the short-format options, then turns the stored non-formatted
    ''' setting into a Boolean field and checkbox.
    ''' </summary>
    Private Sub InitFormats()

        Dim isDisplayinKPIIsOpen As Boolean = False
        Dim isBlanks As Boolean = False

        Dim uOpenStyleFromRepository As Boolean
        Dim BlanksVal As String = ""

        uOpenStyleFromRepository = False
        cfgIsOverrideCPSettings = varTableStyle.GetValue(Of Boolean)("bIsOverrideCPSettings")
        cfgbIsFormatShort = varTableStyle.GetValue(Of Boolean)("bIsFormaShort")
        cfgbIsFormatShortNoZeros = varTableStyle.GetValue(Of Boolean)("bIsFormatShortNoZeros")
        ' Key names are used exactly as they are stored, so they must match the keys the settings
        ' were saved under.
        cfgsIsNonFormatedValue = varTableStyle.GetValue(Of String)("sIsNonFormatedValuet")

        ChkOverrideCpSettings.Checked = cfgIsOverrideCPSettings
        ChkUseShortFormat.Checked = cfgbIsFormatShort
        ChkUseShortFormatNoZeros.Checked = cfgbIsFormatShortNoZeros


        ' The non-formatted option is stored as a string. Only a value matching "TRUE" switches it
        ' on, and anything else, including an empty string, leaves both the field and the checkbox
        ' off.
        Select Case cfgsIsNonFormatedValue
            Case "TRUE"
                cfgbIsNonFormatedValue = True
                ChkUseNonFormatedValues.Checked = True

            Case Else
                cfgbIsNonFormatedValue = False
                ChkUseNonFormatedValues.Checked = False
        End Select

    End Sub
#End Region

#Region " Init table H / V sizes "

    ''' <summary>
    ''' Builds two editable size tables from the current query. Column-axis hierarchies go into
    ''' varDataTable, with a Width read from "row_height_" plus the unique name, and that table is
    ''' bound to gvRowSizes. Row-axis hierarchies go into varDataTableTemp, with a Height read from
    ''' "colum_width_" plus the unique name, and that table is bound to gvColumnSizes.
    ''' </summary>
    Private Sub InitSizes()

        Dim sConfigString As String
        Dim iWidth As Integer
        Dim varDataTable As DataTable
        Dim varNewRow As DataRow
        Dim varDataTableTemp As New DataTable()

        varDataTable = New DataTable

        varDataTable.Columns.Add("Hierarchy")
        varDataTable.Columns.Add("Caption")
        ' Only Width is typed Integer; Height is added without a type and so holds text.
        varDataTable.Columns.Add("Width", GetType(Integer))

        ' Name and caption are read-only, so in the bound grid only the size cell can be edited.
        varDataTable.Columns("Hierarchy").ReadOnly = True
        varDataTable.Columns("Caption").ReadOnly = True


        varDataTableTemp.Columns.Add("Hierarchy")
        varDataTableTemp.Columns.Add("Caption")
        varDataTableTemp.Columns.Add("Height")

        varDataTableTemp.Columns("Hierarchy").ReadOnly = True
        varDataTableTemp.Columns("Caption").ReadOnly = True

        For Each varHierarchy As Heirarchy In varTableResult.CPColumnQueryHierarchies

            varNewRow = varDataTable.NewRow()
            sConfigString = "row_height_" & varHierarchy.UniqueName

            iWidth = varTableStyle.GetValue(Of Integer)(sConfigString)
            varNewRow("Hierarchy") = varHierarchy.UniqueName
            varNewRow("Caption") = varHierarchy.Name
            ' A value of -2 or below leaves the cell DBNull, shown empty. Example: -1 is displayed
            ' as -1, while -5 shows a blank cell.
            If iWidth > -2 Then varNewRow("Width") = iWidth
            varDataTable.Rows.Add(varNewRow)

        Next

        For Each varHierarchy As Heirarchy In varTableResult.CPRowQueryHierarchies

            varNewRow = varDataTableTemp.NewRow()
            sConfigString = "colum_width_" & varHierarchy.UniqueName

            iWidth = varTableStyle.GetValue(Of Integer)(sConfigString)

            varNewRow("Hierarchy") = varHierarchy.UniqueName
            varNewRow("Caption") = varHierarchy.Name
            If iWidth > -2 Then varNewRow("Height") = iWidth
            varDataTableTemp.Rows.Add(varNewRow)

        Next

        gvColumnSizes.DataSource = varDataTableTemp
        gvRowSizes.DataSource = varDataTable


        ' Column indexes follow the order the DataTable columns were added, so index 0 is the
        ' unique-name column.
        gvColumnSizes.Columns(0).DefaultCellStyle.BackColor = Color.White
        gvRowSizes.Columns(0).DefaultCellStyle.BackColor = Color.Red

        gvColumnSizes.Columns(0).HeaderText = "Hierarchy unique name"
        gvColumnSizes.Columns(1).HeaderText = "Hierarchy caption"
        gvColumnSizes.Columns(2).HeaderText = "Hierarchy column width"

        ' Only gvColumnSizes is autosized, after its headers are set, so the widths fit the header
        ' texts.
        gvColumnSizes.AutoResizeColumns()

    End Sub

#End Region

#Region " InitColors "

    ''' <summary>
    ''' Parameterless overload that prepares the row color rules grid. It creates both color tables
    ''' with an eight-column schema; Clone copies that schema without rows, so dtRowColors and
    ''' dtColumnColors share one layout.
    ''' </summary>
    Private Overloads Sub InitColors()
        Dim varRowColors As Boolean
        Dim ColumnColorString As String
        Dim ConditionString As String

        Dim sAllRowColors As String

        dtColumnColors = New DataTable
        dtRowColors = New DataTable

        dtColumnColors.Columns.Add("hierarchy")
        dtColumnColors.Columns.Add("member")
        dtColumnColors.Columns.Add("mcaption")
        dtColumnColors.Columns.Add("fore", GetType(Color))
        dtColumnColors.Columns.Add("back", GetType(Color))
        dtColumnColors.Columns.Add("font")
        dtColumnColors.Columns.Add("conditions")
        dtColumnColors.Columns.Add("conditions_string")
        dtRowColors = dtColumnColors.Clone

        sAllRowColors = varTableStyle.GetValue(Of String)("RowColors")
        ColumnColorString = varTableStyle.GetValue(Of String)("ColumnColors")
        varRowColors = varTableStyle.GetValue(Of Boolean)("DoIHaveRowColors")


        ' Each stored string is passed with its table to the two-argument overload. Both tables
        ' are filled, although only the row table is bound here.
        InitColors(sAllRowColors, dtRowColors)
        InitColors(ColumnColorString, dtColumnColors)

        gridColors.DataSource = dtRowColors
        gridColors.AllowDelete = True


        ' Bound grid indexes include the grid's fixed column, so with one fixed column Cols(4) and
        ' Cols(5) are the two Color columns and Cols(7) is "conditions". The "..." combo list
        ' gives those color cells an ellipsis button.
        gridColors.Cols(4).DataType = GetType(Color)
        gridColors.Cols(4).ComboList = "..."
        gridColors.Cols(5).DataType = GetType(Color)
        gridColors.Cols(5).ComboList = "..."


        gridColors.Cols(7).DataType = GetType(String)

        ' A ComboList is a pipe-separated list. Each item starts with its number 1 to 8, so the
        ' code prefix stays the same in every language whatever the localized text after it.
        gridColors.Cols(7).ComboList = "1 - none|2 - starts with|3 - ends with|4 - contains|5 - levelUN|6 - stripesD|7 - stripesH|8 - stripes"
        ConditionString = "1 - " & My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_NONE & " ...|" & _
            "2 - " & My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_STARTS & " ...|" & _
            "3 - " & My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_ENDS & " ...|" & _
            "4 - " & My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_CONTAINS & " ...|" & _
            "5 - " & My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_LEVEL & " ...|" & _
             "6 - " & My.Resources.CubePlayerLocalization.Z00135_STRIPES_DATA & " ...|" & _
             "7 - " & My.Resources.CubePlayerLocalization.Z00135_STRIPES_HIERARCHY & " ...|" & _
             "8 - " & My.Resources.CubePlayerLocalization.Z00135_STRIPES & " ..."

        ' The localized list is the one left on the conditions column.
        gridColors.Cols(7).ComboList = ConditionString

        ' Runs after binding and editor setup, because InitColors_Grid reads and restyles the rows
        ' of the bound gridColors.
        GriColors_Edit_Restrictions()

        InitColors_Grid()

    End Sub

#End Region

#Region " InitColColors "

    ''' <summary>
    ''' Mirrors InitColors for the column rules: dtColumnColors is bound to GridColorsColumns and
    ''' the column-specific restriction and styling routines are called. Each call recreates both
    ''' field tables, so a grid bound by an earlier call keeps the table it was given then.
    ''' </summary>
    Private Overloads Sub InitColColors()
        Dim varColumnColors As Boolean
        Dim ColumnColorString As String
        Dim ConditionString As String
        Dim sAllRowColors As String

        dtColumnColors = New DataTable
        dtRowColors = New DataTable

        dtColumnColors.Columns.Add("hierarchy")
        dtColumnColors.Columns.Add("member")
        dtColumnColors.Columns.Add("mcaption")
        dtColumnColors.Columns.Add("fore", GetType(Color))
        dtColumnColors.Columns.Add("back", GetType(Color))
        dtColumnColors.Columns.Add("font")
        dtColumnColors.Columns.Add("conditions")
        dtColumnColors.Columns.Add("conditions_string")
        dtRowColors = dtColumnColors.Clone

        sAllRowColors = varTableStyle.GetValue(Of String)("RowColors")
        ColumnColorString = varTableStyle.GetValue(Of String)("ColumnColors")
        ' The flag is read into a local and no later step uses it.
        varColumnColors = varTableStyle.GetValue(Of Boolean)("DoIHaveColumnColors")


        InitColors(sAllRowColors, dtRowColors)
        InitColors(ColumnColorString, dtColumnColors)

        GridColorsColumns.DataSource = dtColumnColors
        GridColorsColumns.AllowDelete = True


        GridColorsColumns.Cols(4).DataType = GetType(Color)
        GridColorsColumns.Cols(4).ComboList = "..."
        GridColorsColumns.Cols(5).DataType = GetType(Color)
        GridColorsColumns.Cols(5).ComboList = "..."


        GridColorsColumns.Cols(7).DataType = GetType(String)

        GridColorsColumns.Cols(7).ComboList = "1 - none|2 - starts with|3 - ends with|4 - contains|5 - levelUN|6 - stripesD|7 - stripesH|8 - stripes"
        ConditionString = "1 - " & My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_NONE & " ...|" & _
            "2 - " & My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_STARTS & " ...|" & _
            "3 - " & My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_ENDS & " ...|" & _
            "4 - " & My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_CONTAINS & " ...|" & _
            "5 - " & My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_LEVEL & " ...|" & _
             "6 - " & My.Resources.CubePlayerLocalization.Z00135_STRIPES_DATA & " ...|" & _
             "7 - " & My.Resources.CubePlayerLocalization.Z00135_STRIPES_HIERARCHY & " ...|" & _
             "8 - " & My.Resources.CubePlayerLocalization.Z00135_STRIPES & " ..."

        GridColorsColumns.Cols(7).ComboList = ConditionString

        GriColorsColumn_Edit_Restrictions()

        InitColColors_Grid()

    End Sub

#End Region

#Region " InitColors Grid"

    ''' <summary>
    ''' Copies the appearance of the active cube player grid onto gridColors. Columns 1 to 3 get the
    ''' style of a data cell, columns 4 to 6 are restyled with each row's own colors, and the header
    ''' row, header column and empty area get fixed colors.
    ''' </summary>
    Private Sub InitColors_Grid()


        Try

            ' With fewer than two axes the grid is disabled, but styling continues so the rows
            ' still show their colors.
            If ActiveCPSource.QueryTableResult.CellSet.Axes.Count < 2 Then
                gridColors.Enabled = False
            End If

            Dim varCubePlayer As C1FlexGrid
            Dim varStartColumnIndex As Integer

            Dim varCellStyleOriginal As CellStyle
            Dim varCellStyleInput As CellStyle

            Dim varRowIndex As Integer
            Dim i As Integer

            varCubePlayer = ActiveCPSource.GridQueryControl

            ' The first row after the fixed rows is the first data row of the source grid.
            varRowIndex = varCubePlayer.Rows.Fixed

            'defining gridColors / start column
            If ActiveCPSource.QueryTableResult.CellSet.Axes.Count < 2 Then
                varStartColumnIndex = ActiveCPSource.QueryTableResult.FixedColumnCount
            Else
                varStartColumnIndex = ActiveCPSource.QueryTableResult.FixedColumnCount - 1
            End If


            ' In Calculations display mode the style comes from GetCellStyleDisplay instead of
            ' GetCellStyle.
            If ActiveCPSource.QueryTableResult.DisplayMode <> DisplayModeEnum.Calculations Then
                varCellStyleOriginal = ActiveCPSource.GridQueryControl.GetCellStyle(varRowIndex, varStartColumnIndex)
            Else
                varCellStyleOriginal = ActiveCPSource.GridQueryControl.GetCellStyleDisplay(varRowIndex, varStartColumnIndex)
            End If

            Dim varBackColor As Color
            Dim varForeColor As Color
            Dim varCurrentRow As Row
            Dim varCurrentCol As Column

            Dim varNewIndex As Integer

            'VARIABLE FOR NEW CELLSTYLE
            Dim varCellStyleNew As CellStyle


            For Each varCurrentRow In gridColors.Rows
                ' Skips row 0, the header, and the grid's last row; every row in between is a
                ' color rule.
                If varCurrentRow.Index > 0 AndAlso varCurrentRow.Index < gridColors.Rows.Count - 1 Then


                    varBackColor = gridColors.Item(varCurrentRow.Index, 4)
                    ' Transparent white or black, meaning alpha 0, is replaced by the opaque
                    ' color, both in the cell and in the local value. Example:
                    ' FromArgb(0,255,255,255) becomes Color.White. Other transparent colors pass
                    ' through unchanged.
                    If varBackColor.A = 0 AndAlso varBackColor.B = 255 AndAlso varBackColor.G = 255 AndAlso varBackColor.R = 255 Then
                        gridColors.Item(varCurrentRow.Index, 4) = Color.White
                        varBackColor = Color.White
                    End If
                    If varBackColor.A = 0 AndAlso varBackColor.B = 0 AndAlso varBackColor.G = 0 AndAlso varBackColor.R = 0 Then
                        gridColors.Item(varCurrentRow.Index, 4) = Color.Black
                        varBackColor = Color.Black
                    End If


                    varForeColor = gridColors.Item(varCurrentRow.Index, 5)
                    If varForeColor.A = 0 AndAlso varForeColor.B = 255 AndAlso varForeColor.G = 255 AndAlso varForeColor.R = 255 Then
                        gridColors.Item(varCurrentRow.Index, 5) = Color.White
                        varForeColor = Color.White
                    End If
                    If varForeColor.A = 0 AndAlso varForeColor.B = 0 AndAlso varForeColor.G = 0 AndAlso varForeColor.R = 0 Then
                        gridColors.Item(varCurrentRow.Index, 5) = Color.Black
                        varForeColor = Color.Black
                    End If

                    'values that we need initiated
                    ' - selected line
                    ' new CellStyle
                    ' string new CellStyle (name)
                    'actual cell indexes


                    For i = 1 To 3
                        ' The first three columns take the source cell style combined with this
                        ' row's colors.
                        SetOnlyCellStyle(gridColors, Nothing, varCurrentRow.Index, i, varCellStyleOriginal, varForeColor, varBackColor, "My_Style_1")
                    Next
                    ' The color and font columns start from their current cell style, so each is
                    ' styled from what it already has.
                    For varNewIndex = 4 To 6
                        varCellStyleNew = gridColors.GetCellStyle(varCurrentRow.Index, varNewIndex)
                        SetOnlyCellStyleWithColors(gridColors, Nothing, varCurrentRow.Index, varNewIndex, varCellStyleNew, varForeColor, varBackColor, "My_Style_")
                    Next

                End If
            Next varCurrentRow

            gridColors.AutoSizeCols()

            For Each varCurrentRow In gridColors.Rows
                ' Row 0 gets its own named style when it has none, so the header colors apply only
                ' to that row.
                If varCurrentRow.Index = 0 Then
                    If varCurrentRow.Style Is Nothing Then varCurrentRow.Style = gridColors.Styles.Add("row_" & varCurrentRow.Index.ToString)
                    varCurrentRow.Style.BackColor = Color.DarkBlue
                    varCurrentRow.Style.ForeColor = Color.White
                End If
            Next

            For Each varCurrentCol In gridColors.Cols
                If varCurrentCol.Index = 0 Then
                    If varCurrentCol.Style Is Nothing Then varCurrentCol.Style = gridColors.Styles.Add("col_" & varCurrentCol.Index.ToString)

                    varCurrentCol.Style.BackColor = Color.DarkBlue
                    varCurrentCol.Style.ForeColor = Color.White
                End If
            Next

            ' Styles the top-left cell in dark blue, matching the header row and column.
            SetOnlyCellStyleWithColors(gridColors, Nothing, 0, 0, varCellStyleOriginal, Color.DarkBlue, Color.DarkBlue, "My_Style_X")

            ' Fills the area past the last row and column with a fixed light blue.
            gridColors.Styles.EmptyArea.BackColor = Color.FromArgb(255, 193, 219, 255)

        Catch ex As Exception
            ' Any exception stops the remaining styling steps and is passed to E.
            E(ex)
        End Try

    End Sub


#End Region


End Class
