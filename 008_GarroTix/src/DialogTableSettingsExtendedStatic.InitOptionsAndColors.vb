' Loads a saved table style into the controls of a settings dialog with several tabs. Each Init
' routine reads keys from varTableStyle through GetValue, keeps the values in form fields, and
' sets the Checked, Enabled, Value, Text or DataSource of that tab's controls. Some routines also
' read the active static report, through ActiveCPSource and varTableResult, for hierarchy lists
' and fixed row and column counts. InitColors and InitColColors each rebuild the two colour
' DataTables, bind one of them to a C1FlexGrid, then restyle that grid. InitColors_Grid then
' styles each row of gridColors with its saved colours and the font of a cell in the report grid.
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Orion
Imports GarroTix.Orion.Controls
Imports GarroTix.CP3.Expressions
Imports System.ComponentModel
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Common.Licensing


Partial Public Class DialogTableSettingsExtendedStatic
    Inherits C1.Win.C1Ribbon.C1RibbonForm


#Region "Tab3 Restrictions"


    ''' <summary>
    ''' The restriction flags are read only when the stored switch is "1". Otherwise the checkboxes
    ''' below show whatever the b fields already hold, so these fields must be set before this runs.
    ''' </summary>
    Private Sub InitRestrictions()

        Dim DoWeHaveRestrictions As String = ""

        '-------- Restrictions

        sDoWeHaveRestrictions = varTableStyle.GetValue(Of String)("sDoWeHaveRestrictions")
        ' A missing or empty key counts as "0", which means no restrictions, so the later test
        ' never compares against Nothing.
        If String.IsNullOrEmpty(sDoWeHaveRestrictions) Then sDoWeHaveRestrictions = "0"

        sPswd = varTableStyle.GetValue(Of String)("sPswd")
        ' Turns a Nothing password into an empty string, so UpdateProtectionControls always gets a
        ' String.
        If String.IsNullOrEmpty(sPswd) Then sPswd = ""

        ' Runs after both the restriction switch and the password are loaded, and before the
        ' individual flags are read.
        UpdateProtectionControls() '--- check if I need to show passw enter dialog

        ' Only the exact string "1" turns on loading of the eighteen flags. Any other stored
        ' value, such as "0" or "true", skips them.
        If sDoWeHaveRestrictions = "1" Then

            bAddDimension = varTableStyle.GetValue(Of Boolean)("bAddDimension")
            bRemoveDimension = varTableStyle.GetValue(Of Boolean)("bRemoveDimension")
            bRemove = varTableStyle.GetValue(Of Boolean)("bRemove")
            bIsolate = varTableStyle.GetValue(Of Boolean)("bIsolate")
            bDrillDown = varTableStyle.GetValue(Of Boolean)("bDrillDown")
            bDrillUp = varTableStyle.GetValue(Of Boolean)("bDrillUp")
            bPushToFilter = varTableStyle.GetValue(Of Boolean)("bPushToFilter")
            bMoveToAxis = varTableStyle.GetValue(Of Boolean)("bMoveToAxis")
            bPushAndReplace = varTableStyle.GetValue(Of Boolean)("bPushAndReplace")
            bReplaceDimension = varTableStyle.GetValue(Of Boolean)("bReplaceDimension")
            bFilter = varTableStyle.GetValue(Of Boolean)("bFilter")
            bDrillThrough = varTableStyle.GetValue(Of Boolean)("bDrillThrough")
            bOrganizeMembers = varTableStyle.GetValue(Of Boolean)("bOrganizeMembers")
            bCreateMeasure = varTableStyle.GetValue(Of Boolean)("bCreateMeasure")
            bAddRemoveMembers = varTableStyle.GetValue(Of Boolean)("bAddRemoveMembers")
            bAddFunction = varTableStyle.GetValue(Of Boolean)("bAddFunction")
            bShowMe = varTableStyle.GetValue(Of Boolean)("bShowMe")
            bHowMany = varTableStyle.GetValue(Of Boolean)("bHowMany")

        End If

        ' Mirrors every flag onto its checkbox, whether or not it was just loaded.
        ChkbAddDimension.Checked = bAddDimension
        ChkbRemoveDimension.Checked = bRemoveDimension
        ChkbRemove.Checked = bRemove
        ChkbIsolate.Checked = bIsolate
        ChkbDrillDown.Checked = bDrillDown
        ChkbDrillUp.Checked = bDrillUp
        ChkbPushToFilter.Checked = bPushToFilter
        ChkbMoveToAxis.Checked = bMoveToAxis
        ChkbFilter.Checked = bFilter
        ChkbPushAndReplace.Checked = bPushAndReplace
        ChkbDrillThrough.Checked = bDrillThrough
        ChkbOrganizeMembers.Checked = bOrganizeMembers
        ChkbCreateMeasure.Checked = bCreateMeasure
        ChkbAddRemoveMembers.Checked = bAddRemoveMembers
        ChkbReplaceDimension.Checked = bReplaceDimension
        ChkbAddFunction.Checked = bAddFunction
        ChkbShowMe.Checked = bShowMe
        ChkbHowMany.Checked = bHowMany

    End Sub


#End Region

#Region "Tab4 View"

    ''' <summary>
    ''' The checkbox is hidden and disabled, but its Checked state is still set to match the stored
    ''' value.
    ''' </summary>
    Private Sub InitView()

        Dim Result As Boolean = False

        '----------Normal Plus SubTotal

        cfgIsNormalPlusSubtotal = varTableStyle.GetValue(Of Boolean)("bIsNormalPlusSubTotal")
        ChkNOrmalPlusSubTotal.Enabled = False
        ChkNOrmalPlusSubTotal.Visible = False

        ChkNOrmalPlusSubTotal.Checked = cfgIsNormalPlusSubtotal

    End Sub

    ''' <summary>
    ''' Both keys are strings. Only the exact values "TRUE" and "TOP" check their boxes, and
    ''' anything else, empty included, leaves them unchecked.
    ''' </summary>
    Private Sub InitSubTotals()

        '----------Subtotals

        sSubTotalsAtTheTopString = varTableStyle.GetValue(Of String)("SubTotalsAtTheTopString")
        sSubTotalsSelected = varTableStyle.GetValue(Of String)("SubTotalsSelected")

        ' The "at the top" option is usable only while the override box is checked, so a saved
        ' "TOP" with no override shows as checked but disabled.
        If sSubTotalsSelected = "TRUE" Then
            ChkOverrideCPSubTotals.Checked = True
            ChkSubTotalsAtTheTop.Enabled = True
        Else
            ChkOverrideCPSubTotals.Checked = False
            ChkSubTotalsAtTheTop.Enabled = False
        End If

        If sSubTotalsAtTheTopString = "TOP" Then
            ChkSubTotalsAtTheTop.Checked = True
        Else
            ChkSubTotalsAtTheTop.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' Fills only the fields here; no control on the form is touched.
    ''' </summary>
    Private Sub InitToolTips()

        '----------Tooltips

        sToolTipHierarchiesString = varTableStyle.GetValue(Of String)("ToolTipHierarchiesString")
        sMPselected = varTableStyle.GetValue(Of String)("MPselected")

    End Sub

    ''' <summary>
    ''' NUDFrozenRowsIndex.Value throws ArgumentOutOfRangeException if the number falls outside the
    ''' control's Minimum and Maximum. Both branches below can assign values that come from outside
    ''' the dialog.
    ''' </summary>
    Private Sub InitFrozenRows()

        '----------FrozenRows

        bDoWeHaveFrozenRows = varTableStyle.GetValue(Of Boolean)("bDoWeHaveFrozenRows")
        iFrozenRowNumber = varTableStyle.GetValue(Of Integer)("iFrozenRowNumber")

        If bDoWeHaveFrozenRows Then
            ChkFrozenRows.Checked = True
            LabelFrozenRows.Enabled = True
            NUDFrozenRowsIndex.Enabled = True
            ' A stored zero or negative number becomes 0. For example, a saved -3 shows as 0 while
            ' a saved 2 shows as 2.
            If iFrozenRowNumber > 0 Then
                NUDFrozenRowsIndex.Value = iFrozenRowNumber
            Else
                NUDFrozenRowsIndex.Value = 0
            End If
        Else
            ChkFrozenRows.Checked = False
            LabelFrozenRows.Enabled = False
            NUDFrozenRowsIndex.Enabled = False
            ' With frozen rows off, the box shows the report's FixedColumnCount instead of a saved
            ' number. The CType throws InvalidCastException when ActiveCPSource is not a
            ' CubePlayerStaticReportBaseSource.
            NUDFrozenRowsIndex.Value = CType(ActiveCPSource, CubePlayerStaticReportBaseSource).QueryStaticResult.FixedColumnCount

        End If

    End Sub

    ''' <summary>
    ''' The override flag sets the enabled state of the replacement text and both double-blank
    ''' checkboxes. Their checked state and text are loaded whatever the flag holds.
    ''' </summary>
    Private Sub InitBlanks()

        '-------------- blanks
        cfgIsBlanksRows = varTableStyle.GetValue(Of Boolean)("bIsBlanksRows")
        cfgIsBlanksColumns = varTableStyle.GetValue(Of Boolean)("bIsBlanksColumns")
        cfgIsOverrideBlanks = varTableStyle.GetValue(Of Boolean)("bOverrideBlanks")

        CheckBoxDoubleBlanksRows.Checked = cfgIsBlanksRows
        CheckBoxDoubleBlanksColumns.Checked = cfgIsBlanksColumns
        If cfgIsOverrideBlanks = True Then
            ChkOverrideCPBlanks.Checked = True
            BlanksString.Enabled = True
        Else
            ChkOverrideCPBlanks.Checked = False
            BlanksString.Enabled = False
        End If
        ' Tests the checkbox set just above, so it follows cfgIsOverrideBlanks.
        If ChkOverrideCPBlanks.Checked Then
            CheckBoxDoubleBlanksColumns.Enabled = True
            CheckBoxDoubleBlanksRows.Enabled = True
        Else
            CheckBoxDoubleBlanksColumns.Enabled = False
            CheckBoxDoubleBlanksRows.Enabled = False
        End If
        ' The same key is read twice, once into the textbox and once into the field, so both start
        ' with the same text.
        BlanksString.Text = varTableStyle.GetValue(Of String)("sNewStringBlanks")
        cfgsStringBlanks = varTableStyle.GetValue(Of String)("sNewStringBlanks")

        '-------- Short Hierarchy Name
        cfgIsOverrideHierarchyName = varTableStyle.GetValue(Of Boolean)("bOverrideHierarchyName")
        cfgIsShortHierarchyName = varTableStyle.GetValue(Of Boolean)("bIsShortHierarchyName")
        CheckBoxUseHierarchyCaption.Checked = cfgIsShortHierarchyName
        If cfgIsOverrideHierarchyName = True Then
            ChkOverrideCPHierarchyName.Checked = True
        Else
            ChkOverrideCPHierarchyName.Checked = False
        End If
        ' The caption checkbox stays disabled unless the hierarchy-name override is checked, but
        ' it still shows the stored value.
        If ChkOverrideCPHierarchyName.Checked Then
            CheckBoxUseHierarchyCaption.Enabled = True
        Else
            CheckBoxUseHierarchyCaption.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' The non-formatted option is stored as a string, not a Boolean. It is turned into
    ''' cfgbIsNonFormatedValue, and only the exact value "TRUE" gives True.
    ''' </summary>
    Private Sub InitFormats()

        Dim b1 As Boolean = False
        Dim b2 As Boolean = False
        Dim DoWeHaveColumnColors As Boolean
        Dim DoWeHaveRowColors As Boolean
        Dim RowColors As String = ""
        Dim IsITheOriginalEngine As Boolean = False

        '------------- FORMATS OF THE WHOLE REPORT RESULTS

        '-------------- start with formating
        '-------------- if using override CP settings
        cfgIsOverrideCPSettings = varTableStyle.GetValue(Of Boolean)("bIsOverrideCPSettings")
        ' The key names here, such as "bIsFormaShort" and "sIsNonFormatedValuet", must match the
        ' keys used when the style is written, letter for letter.
        cfgbIsFormatShort = varTableStyle.GetValue(Of Boolean)("bIsFormaShort")
        cfgbIsFormatShortNoZeros = varTableStyle.GetValue(Of Boolean)("bIsFormatShortNoZeros")
        cfgsIsNonFormatedValue = varTableStyle.GetValue(Of String)("sIsNonFormatedValuet")


        ChkOverrideCpSettings.Checked = cfgIsOverrideCPSettings
        ChkUseShortFormat.Checked = cfgbIsFormatShort
        ChkUseShortFormatNoZeros.Checked = cfgbIsFormatShortNoZeros


        If cfgsIsNonFormatedValue = "TRUE" Then
            cfgbIsNonFormatedValue = True
            ChkUseNonFormatedValues.Checked = True
        Else
            cfgbIsNonFormatedValue = False
            ChkUseNonFormatedValues.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' Builds two DataTables, one per hierarchy axis, and binds them to the two size grids. Each
    ''' table lists every hierarchy of the current result with any stored size for it.
    ''' </summary>
    Private Sub InitSizes()

        '-------------- SIZES

        Dim dt As System.Data.DataTable = New DataTable
        Dim dtc As System.Data.DataTable = New DataTable
        Dim dr As DataRow

        Dim query As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportBaseSource
        Dim query2 As QueryStaticReportHierarchy
        Dim query3 As QueryStaticReportHierarchy
        Dim strcelwidth As String
        Dim nCellWidth As Integer
        Dim nCellHeight As Integer

        ' Only the size column can be edited, because the name and caption columns are read-only.
        ' Width is typed Integer, while Height is left as an untyped string column.
        dtc.Columns.Add("Hierarchy")
        dtc.Columns.Add("Caption")
        dtc.Columns.Add("Width", GetType(Integer))
        dtc.Columns("Hierarchy").ReadOnly = True
        dtc.Columns("Caption").ReadOnly = True

        dt.Columns.Add("Hierarchy")
        dt.Columns.Add("Caption")
        dt.Columns.Add("Height")
        dt.Columns("Hierarchy").ReadOnly = True
        dt.Columns("Caption").ReadOnly = True

        ' Each column hierarchy reads its stored number from the key "row_height_" plus its unique
        ' name and writes it into the Width column of dtc.
        For Each query2 In varTableResult.ColumnHeirarchies
            dr = dtc.NewRow
            strcelwidth = "row_height_" & query2.HierarchyUniqueName
            nCellWidth = varTableStyle.GetValue(Of Integer)(strcelwidth)
            dr("Hierarchy") = query2.HierarchyUniqueName
            dr("Caption") = query2.HierarchyName
            ' A stored value of -2 or less leaves the cell as DBNull, so the grid shows it empty.
            ' For example, -1 is shown as -1, but -5 is left blank.
            If nCellWidth > -2 Then
                dr("Width") = nCellWidth
            End If
            dtc.Rows.Add(dr)
        Next

        ' Each row hierarchy reads its number from the key "colum_width_" plus its unique name and
        ' writes it into the Height column of dt.
        For Each query3 In varTableResult.RowHeirarchies
            dr = dt.NewRow
            strcelwidth = "colum_width_" & query3.HierarchyUniqueName
            nCellHeight = varTableStyle.GetValue(Of Integer)(strcelwidth)
            dr("Hierarchy") = query3.HierarchyUniqueName
            dr("Caption") = query3.HierarchyName
            If nCellHeight > -2 Then
                dr("Height") = nCellHeight
            End If
            dt.Rows.Add(dr)
        Next

        ' dt, with the row-hierarchy entries, is bound to gvColumnSizes, and dtc, with the
        ' column-hierarchy entries, is bound to gvRowSizes. Only gvColumnSizes is retitled and
        ' auto-sized below.
        gvColumnSizes.DataSource = dt
        gvRowSizes.DataSource = dtc

        gvColumnSizes.Columns(0).DefaultCellStyle.BackColor = Color.White
        gvRowSizes.Columns(0).DefaultCellStyle.BackColor = Color.Red

        Me.gvColumnSizes.Columns(0).HeaderText = "Hierarchy unique name"
        Me.gvColumnSizes.Columns(1).HeaderText = "Hierarchy caption"
        Me.gvColumnSizes.Columns(2).HeaderText = "Hierarchy column width"
        gvColumnSizes.AutoResizeColumns()

    End Sub

    Private Sub InitColors()

        '-------------- COLORS
        dtColumnColors = New System.Data.DataTable()
        ' Each call replaces both colour tables held by the form. A grid bound by an earlier call
        ' keeps its old DataTable object, so the field and that grid no longer point at the same
        ' table.
        dtRowColors = New System.Data.DataTable()

        ' InitColors_Grid reads grid columns 4 and 5 of this schema as Drawing.Color. The fore and
        ' back columns must therefore stay typed as Color and keep their order.
        dtColumnColors.Columns.Add("hierarchy")
        dtColumnColors.Columns.Add("member")
        dtColumnColors.Columns.Add("mcaption")
        dtColumnColors.Columns.Add("fore", GetType(Drawing.Color))
        dtColumnColors.Columns.Add("back", GetType(Drawing.Color))
        dtColumnColors.Columns.Add("font")
        dtColumnColors.Columns.Add("conditions")
        dtColumnColors.Columns.Add("conditions_string")

        ' Clone copies only the columns, so dtRowColors starts empty with the same schema.
        dtRowColors = dtColumnColors.Clone()

        Dim DoWeHaveRowColors As Boolean
        Dim sRowColors As String
        Dim sColumnColors As String
        Dim ConditionstoShow As String

        ' The row and column colour strings are both parsed, even though only dtRowColors is bound
        ' to a grid here.
        sRowColors = varTableStyle.GetValue(Of String)("RowColors")
        sColumnColors = varTableStyle.GetValue(Of String)("ColumnColors")
        DoWeHaveRowColors = varTableStyle.GetValue(Of Boolean)("DoIHaveRowColors")


        ' Both tables are filled from their stored strings, in the same way InitColColors fills
        ' them.
        InitColorsStart(sRowColors, dtRowColors)
        InitColorsStart(sColumnColors, dtColumnColors)


        gridColors.DataSource = dtRowColors
        gridColors.AllowDelete = True

        ' For C1FlexGrid, a ComboList of "..." shows an ellipsis button in the cell instead of a
        ' drop-down list. It is used here for the two colour columns.
        gridColors.Cols(4).DataType = GetType(Drawing.Color)
        gridColors.Cols(4).ComboList = "..."
        gridColors.Cols(5).DataType = GetType(Drawing.Color)
        gridColors.Cols(5).ComboList = "..."
        gridColors.Cols(7).DataType = GetType(String)
        ' This plain list is replaced at once by the localized list below. Entries in a ComboList
        ' are separated by "|".
        gridColors.Cols(7).ComboList = "1 - none|2 - starts with|3 - ends with|4 - contains|5 - levelUN|6 - stripesD|7 - stripesH|8 - stripes"

        ' Each localized choice keeps its leading number, "1 - " to "8 - ". Anything that reads
        ' the chosen condition can therefore work from that numeric prefix rather than the
        ' translated text.
        ConditionstoShow = "1 - " & My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_NONE & _
            " ...|2 - " & My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_STARTS & _
            " ...|3 - " & My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_ENDS & _
            " ...|4 - " & My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_CONTAINS & _
            " ...|5 - " & My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_LEVEL & _
            " ...|6 - " & My.Resources.CubePlayerLocalization.Z00135_STRIPES_DATA & _
            " ...|7 - " & My.Resources.CubePlayerLocalization.Z00135_STRIPES_HIERARCHY & _
            " ...|8 - " & My.Resources.CubePlayerLocalization.Z00135_STRIPES & " ..."

        gridColors.Cols(7).ComboList = ConditionstoShow

        'As start do not allow user to move
        GriColors_Edit_Restrictions()

        ' Styling comes last, because it reads colour values from cells that exist only once the
        ' grid is bound to dtRowColors.
        InitColors_Grid()

    End Sub

    ''' <summary>
    ''' Does the same as InitColors but binds dtColumnColors to GridColorsColumns and applies that
    ''' grid's own edit restrictions and styling. It also rebuilds both colour tables, so running
    ''' both routines leaves the fields holding this call's tables.
    ''' </summary>
    Private Sub InitColColors()

        '-------------- COLORS
        dtColumnColors = New System.Data.DataTable()
        dtRowColors = New System.Data.DataTable()

        dtColumnColors.Columns.Add("hierarchy")
        dtColumnColors.Columns.Add("member")
        dtColumnColors.Columns.Add("mcaption")
        dtColumnColors.Columns.Add("fore", GetType(Drawing.Color))
        dtColumnColors.Columns.Add("back", GetType(Drawing.Color))
        dtColumnColors.Columns.Add("font")
        dtColumnColors.Columns.Add("conditions")
        dtColumnColors.Columns.Add("conditions_string")

        dtRowColors = dtColumnColors.Clone()

        Dim DoWeHaveColumnColors As Boolean
        Dim sRowColors As String
        Dim sColumnColors As String
        Dim ConditionstoShow As String

        sRowColors = varTableStyle.GetValue(Of String)("RowColors")
        sColumnColors = varTableStyle.GetValue(Of String)("ColumnColors")
        DoWeHaveColumnColors = varTableStyle.GetValue(Of Boolean)("DoIHaveColumnColors")


        InitColorsStart(sRowColors, dtRowColors)
        InitColorsStart(sColumnColors, dtColumnColors)


        ' The column-colour grid gets the same column types and combo lists as gridColors. Its
        ' styling routine reads the same column indices.
        GridColorsColumns.DataSource = dtColumnColors
        GridColorsColumns.AllowDelete = True

        GridColorsColumns.Cols(4).DataType = GetType(Drawing.Color)
        GridColorsColumns.Cols(4).ComboList = "..."
        GridColorsColumns.Cols(5).DataType = GetType(Drawing.Color)
        GridColorsColumns.Cols(5).ComboList = "..."
        GridColorsColumns.Cols(7).DataType = GetType(String)
        GridColorsColumns.Cols(7).ComboList = "1 - none|2 - starts with|3 - ends with|4 - contains|5 - levelUN|6 - stripesD|7 - stripesH|8 - stripes"
        ' Replaces the English list set just above with the same localized, numbered choices used
        ' by InitColors.
        ConditionstoShow = "1 - " & My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_NONE & _
           " ...|2 - " & My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_STARTS & _
           " ...|3 - " & My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_ENDS & _
           " ...|4 - " & My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_CONTAINS & _
           " ...|5 - " & My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_LEVEL & _
           " ...|6 - " & My.Resources.CubePlayerLocalization.Z00135_STRIPES_DATA & _
           " ...|7 - " & My.Resources.CubePlayerLocalization.Z00135_STRIPES_HIERARCHY & _
           " ...|8 - " & My.Resources.CubePlayerLocalization.Z00135_STRIPES & " ..."

        GridColorsColumns.Cols(7).ComboList = ConditionstoShow

        'As start do not allow user to move
        GriColorsColumn_Edit_Restrictions()

        InitColColors_Grid()

    End Sub

    ''' <summary>
    ''' Paints each data row of gridColors in its own foreground and background colours. The font
    ''' comes from a reference cell of the report grid, and the header row and column are made dark
    ''' blue.
    ''' </summary>
    Private Sub InitColors_Grid()

        Dim q As C1.Win.C1FlexGrid.C1FlexGrid
        Dim c As Integer
        Dim ed As C1.Win.C1FlexGrid.CellStyle
        Dim st As C1.Win.C1FlexGrid.CellStyle
        Dim sRowResult As Integer 'to count rows
        Dim rr As Row
        Dim ccr As Integer 'to count columns on grid
        Dim cc As Integer 'to count columns on grid
        Dim bc As Row
        Dim bcx As Column
        Dim clex As Color
        Dim clex2 As Color
        Dim sRowTopResult As Integer 'to count rows

        'so here we have to be carefull if 
        'we use flat for rows .. 3 fixed col ... 4/12
        'we use flat for rows .. 4 fixed col ... 0/12

        'and also i use -1 on fixed columns as start
        'but on grid it starts from 0
        Try

            ' Without row hierarchies the colour grid is disabled, but styling still goes on
            ' below.
            If CType(ActiveCPSource, CubePlayerStaticReportBaseSource).QueryStaticResult.RowHeirarchies.Count < 1 Then
                gridColors.Enabled = False
            End If


            ' The reference cell is in the first row after the report grid's fixed rows.
            q = ActiveCPSource.GridQueryControl

            sRowTopResult = q.Rows.Fixed

            ' The reference column is FixedColumnCount when there are no row hierarchies, or
            ' FixedColumnCount - 1 otherwise. For example, a count of 3 gives column 3 without row
            ' hierarchies and column 2 with them.
            If CType(ActiveCPSource, CubePlayerStaticReportBaseSource).QueryStaticResult.RowHeirarchies.Count < 1 Then
                c = CType(ActiveCPSource, CubePlayerStaticReportBaseSource).QueryStaticResult.FixedColumnCount
            Else
                c = CType(ActiveCPSource, CubePlayerStaticReportBaseSource).QueryStaticResult.FixedColumnCount - 1
            End If

            '--- this is just a fake style to gain the font 
            ed = ActiveCPSource.GridQueryControl.GetCellStyle(sRowTopResult, c)


            ' Skips the header row 0 and the grid's last row, so a grid with 5 rows styles rows 1
            ' to 3.
            For Each bc In gridColors.Rows

                ' Assigning a cell value to a Color variable throws if the cell holds something
                ' else, such as DBNull. The Catch below then stops all the styling that remains.
                If bc.Index > 0 And bc.Index < (gridColors.Rows.Count - 1) Then

                    'fore color is first

                    clex = gridColors.Item(bc.Index, 4)

                    ' A fully transparent white, such as Color.Transparent, becomes opaque White.
                    ' A fully transparent black, such as Color.Empty, becomes opaque Black. Both
                    ' the cell and the working variable are updated.
                    If clex.A = 0 And clex.B = 255 And clex.G = 255 And clex.R = 255 Then
                        gridColors.Item(bc.Index, 4) = Drawing.Color.White
                        clex = Drawing.Color.White
                    End If
                    If clex.A = 0 And clex.B = 0 And clex.G = 0 And clex.R = 0 Then
                        gridColors.Item(bc.Index, 4) = Drawing.Color.Black
                        clex = Drawing.Color.Black
                    End If

                    ' The column 5 colour gets the same two corrections as column 4.
                    clex2 = gridColors.Item(bc.Index, 5)

                    If clex2.A = 0 And clex2.B = 255 And clex2.G = 255 And clex2.R = 255 Then
                        gridColors.Item(bc.Index, 5) = Drawing.Color.White
                        clex2 = Drawing.Color.White
                    End If
                    If clex2.A = 0 And clex2.B = 0 And clex2.G = 0 And clex2.R = 0 Then
                        gridColors.Item(bc.Index, 5) = Drawing.Color.Black
                        clex2 = Drawing.Color.Black
                    End If

                    ' Columns 1 to 3 are styled from the reference cell's style, and both of the
                    ' row's colours are passed along.
                    For ccr = 1 To 3
                        SetOnlyCellStyle(gridColors, Nothing, bc.Index, ccr, ed, clex2, clex, "My_Style_1")
                    Next

                    ' Columns 4 to 6 start from the cell's own current style instead, with the
                    ' same two colours applied.
                    For cc = 4 To 6
                        st = gridColors.GetCellStyle(bc.Index, cc)
                        SetOnlyCellStyleWithColors(gridColors, Nothing, bc.Index, cc, st, clex2, clex, "My_Style_")
                    Next

                End If

            Next

            ' Resizes after styling, so any font taken from the reference style is counted in the
            ' widths.
            gridColors.AutoSizeCols()

            ' Row 0 gets a named style "row_0" if it has none, then white text on dark blue.
            For Each rr In gridColors.Rows
                If rr.Index = 0 Then
                    If rr.Style Is Nothing Then
                        rr.Style = gridColors.Styles.Add("row_" & rr.Index.ToString)
                    End If
                    rr.Style.BackColor = Drawing.Color.DarkBlue
                    rr.Style.ForeColor = Drawing.Color.White
                End If
            Next

            ' Column 0 is given the same treatment with a style named "col_0".
            For Each bcx In gridColors.Cols
                If bcx.Index = 0 Then
                    If bcx.Style Is Nothing Then
                        bcx.Style = gridColors.Styles.Add("col_" & bcx.Index.ToString)
                    End If
                    bcx.Style.BackColor = Drawing.Color.DarkBlue
                    bcx.Style.ForeColor = Drawing.Color.White
                End If
            Next

            ' The top-left corner cell is set to dark blue for both of its colours.
            SetOnlyCellStyleWithColors(gridColors, Nothing, 0, 0, ed, Drawing.Color.DarkBlue, Drawing.Color.DarkBlue, "My_Style_X")

            ' The part of the grid control below and to the right of the cells gets a fixed opaque
            ' background colour.
            gridColors.Styles.EmptyArea.BackColor = Drawing.Color.FromArgb(255, 193, 219, 255)

        Catch ex As Exception
            ' Any exception skips the rest of the styling and is passed to Utility.E.
            Utility.E(ex)
        End Try

    End Sub


#End Region


End Class
