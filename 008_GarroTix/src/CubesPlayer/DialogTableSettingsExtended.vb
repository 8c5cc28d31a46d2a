' Loads a query table's stored style settings into a ribbon-styled settings dialog, then localizes
' it and matches its look to the host application. The constructor keeps the table style, the
' query result and the cube player source in fields, then runs a fixed series of Init routines.
' Each routine shown here reads named keys from varTableStyle with GetValue and copies them into
' form fields and controls. ResetLocalization runs near the end because it needs MainFrm for
' images and the icon, and ActiveCPSource's cell set to decide which row-color controls to enable.
' InitColorsFromCubePlayer runs last and picks a VisualStyle from whichever ToolStrip renderer is
' active.
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.CubePlayer.Viewer
Imports GarroTix.CP3.Expressions

' The class joins its other pieces in the project's root namespace (README: DialogTableSettingsExtended).
Partial Public Class DialogTableSettingsExtended
    Inherits C1.Win.C1Ribbon.C1RibbonForm


#Region " Class Variables"

    Dim ActiveCP As CubePlayerTableSource

#Region " Class Variables"

#Region " Variable Definitions"
























#End Region

#End Region

#End Region

#Region " Class Instatiation & Destruction"

	''' <summary>
	''' Stores the inputs first, because the Init routines below read varTableStyle and
	''' ActiveCPSource, and ResetLocalization reads IsCPUseNonFormatedValue. Every routine called
	''' from here runs inside the constructor, before the caller can show the form.
	''' </summary>
	Public Sub New(ByVal qts As Solutions.IQueryTableStyle, ByVal qtr As QueryContext.QueryTableResult, ByVal IsCPSetting As Boolean, _
					ByVal ACTPS As CubePlayerResultsTableSource, _
					Optional ByVal mainF As FormMain = Nothing)

		varTableStyle = qts
		varTableResult = qtr


        ActiveCPSource = ACTPS
        ' This flag only chooses which explanatory text ResetLocalization places in
        ' TableSettingsText: Z00076_Text_USE_NOT when True, Z00076_Text_USE otherwise.
        IsCPUseNonFormatedValue = IsCPSetting


		InitializeComponent()

		InitSizes()

		InitFormats()

		InitView()

		InitBlanks()

		InitDM_PlaceHolders()

		InitColors()

		InitColColors()

		InitRanges()

		InitRestrictions()

		CheckLoadState()

		' When no frozen rows are stored, InitFrozenRows falls back to ActiveCPSource's
		' FixedColumnCount, so ActiveCPSource must already be set, as it is at the top of the
		' constructor.
		InitFrozenRows()

		InitToolTips()

		InitSubTotals()

		InitPerformance()

		' MainFrm is assigned after the Init routines but before ResetLocalization, which reads
		' ImageList16 and Icon from it. If mainF is Nothing, the first image line throws inside
		' ResetLocalization's Try, and every later line in that block is skipped, including the
		' help, check-all and placeholder texts.
		MainFrm = mainF

		ResetLocalization()

		' Runs after ResetLocalization, so the visual style and the white background are applied
		' to a fully populated form.
		InitColorsFromCubePlayer()


	End Sub

#End Region

	''' <summary>
	''' Select Case True takes the first case whose renderer type matches exactly. The Black
	''' renderer maps to Office2007Black, the plain Office2007Renderer to Office2007Blue, the Silver
	''' renderer to Office2007Silver, and anything else to Office2007Blue. Because Is compares the
	''' exact type, a subclass of one of these renderers falls to Case Else. The background ends up
	''' white on every path, including when reading the renderer throws.
	''' </summary>
	Public Sub InitColorsFromCubePlayer()
		Try
			Select Case True
				Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
					VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
				Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)
					VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
					Me.BackColor = Color.White
				Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
					VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
				Case Else
					VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
			End Select

			Me.BackColor = Color.White
		Catch ex As Exception
			Me.BackColor = Color.White
		End Try
	End Sub

	''' <summary>
	''' Thin wrapper over the IsIzmjena field. Getting or setting it has no other effect in this
	''' code.
	''' </summary>
	Public Property Izmjena() As Boolean
		Get
			Return IsIzmjena
		End Get
		Set(ByVal value As Boolean)
			IsIzmjena = value
		End Set
	End Property

	''' <summary>
	''' Fills every visible caption from the CubePlayerLocalization resources, sets button images
	''' from MainFrm, and titles the grid columns. Only the image block is guarded. The cell-set
	''' checks and grid header assignments after it run unguarded, so
	''' ActiveCPSource.QueryTableResult.CellSet must be non-null and the grids must have the indexed
	''' columns.
	''' </summary>
	Private Sub ResetLocalization()

		' Language Changes in Extended Window Settings Labeling
		ChkUseNonFormatedValues.Text = My.Resources.CubePlayerLocalization.Z00076_USE_NON_FORMATED
		ChkUseShortFormat.Text = My.Resources.CubePlayerLocalization.Z00076_USE_SHORT_FORMAT
		ChkUseShortFormatNoZeros.Text = My.Resources.CubePlayerLocalization.Z00076_USE_SHORT_FORMAT_NON_ZERO

		btnOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
		btnCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL

        ' The same checkbox area is explained differently depending on whether the cube player
        ' setting already uses non-formatted values.
        If IsCPUseNonFormatedValue = True Then
            TableSettingsText.Text = My.Resources.CubePlayerLocalization.Z00076_Text_USE_NOT
        Else
            TableSettingsText.Text = My.Resources.CubePlayerLocalization.Z00076_Text_USE
        End If

		ChkOverrideCpSettings.Text = My.Resources.CubePlayerLocalization.Z00076_OVERRIDE_CP_SETTINGS

		TabPage2.Text = My.Resources.CubePlayerLocalization.Z00076_TABLE_SETTINGS
		TabPage1.Text = My.Resources.CubePlayerLocalization.Z00076_ROWCOL_SETTINGS
		TabPage3.Text = My.Resources.CubePlayerLocalization.Z00077_ROW_COLORS
		TabPage4.Text = My.Resources.CubePlayerLocalization.Z00079_TAB_ANALYSIS
		TabPage5.Text = My.Resources.CubePlayerLocalization.Z00079_TAB_PERMISSION
		TabPage12.Text = My.Resources.CubePlayerLocalization.Z00091_TAB_COLUMN_COLORS

		ButtonColors.Text = My.Resources.CubePlayerLocalization.Z00076_ADD_COLOR

		Me.Text = My.Resources.CubePlayerLocalization.Z00076_DIALOG_EXTENDED_SETTINGS

		ButtonColors.Text = My.Resources.CubePlayerLocalization.MENU_ADD
		ButtonMoveDown.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_DOWN
		ButtonMoveUp.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_UP
		ButtonClear.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_DELETE

		ButtonColorsColumn.Text = My.Resources.CubePlayerLocalization.Z00076_ADD_COLOR
		ButtonColorsColumn.Text = My.Resources.CubePlayerLocalization.MENU_ADD
		ButtonMoveDownColumns.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_DOWN
		ButtonMoveUpColumns.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_UP
		ButtonClearColumns.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_DELETE

		ButtonRangeAnalysisClear.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_DELETE
		LabelRangeAnalysisClear.Text = My.Resources.CubePlayerLocalization.Z00079_CLEAR_RA_DATA

		ChkNOrmalPlusSubTotal.Text = My.Resources.CubePlayerLocalization.Z00076_NORMAL_PLUS_SUBTOTAL

		CheckBoxDoubleBlanksRows.Text = My.Resources.CubePlayerLocalization.Z00096_BLANKS_ROWS
		CheckBoxDoubleBlanksColumns.Text = My.Resources.CubePlayerLocalization.Z00096_BLANKS_COLUMNS
		ChkOverrideCPBlanks.Text = My.Resources.CubePlayerLocalization.Z00095_OVERRIDE_BLANKS

		ChkOverrideCPHierarchyName.Text = My.Resources.CubePlayerLocalization.Z00095_OVERRIDE_HIERARCHYNAME

		' Table Permissions Tab
		ChkbAddDimension.Text = My.Resources.CubePlayerLocalization.Z00092_R_ADD_DIMENSION
		ChkbRemoveDimension.Text = My.Resources.CubePlayerLocalization.Z00092_R_REMOVE_DIMENSION
		ChkbRemove.Text = My.Resources.CubePlayerLocalization.Z00092_R_REMOVE
		ChkbIsolate.Text = My.Resources.CubePlayerLocalization.Z00092_R_ISOLATE
		ChkbDrillDown.Text = My.Resources.CubePlayerLocalization.Z00092_R_DRILL_DOWN
		ChkbDrillUp.Text = My.Resources.CubePlayerLocalization.Z00092_R_DRILL_UP
		ChkbPushToFilter.Text = My.Resources.CubePlayerLocalization.Z00092_R_PUSH
		ChkbMoveToAxis.Text = My.Resources.CubePlayerLocalization.Z00092_R_MOVE
		ChkbFilter.Text = My.Resources.CubePlayerLocalization.Z00092_R_FILTER_OPERATIONS
		ChkbPushAndReplace.Text = My.Resources.CubePlayerLocalization.Z00092_R_PUSH_AND_REPLACE
		ChkbDrillThrough.Text = My.Resources.CubePlayerLocalization.Z00092_R_DRILL_DOWN_THROUGH
		ChkbOrganizeMembers.Text = My.Resources.CubePlayerLocalization.Z00092_R_ORGANIZE
		ChkbCreateMeasure.Text = My.Resources.CubePlayerLocalization.Z00092_R_CREATE_MEASURE
		ChkbAddRemoveMembers.Text = My.Resources.CubePlayerLocalization.Z00092_R_ADD
		ChkbReplaceDimension.Text = My.Resources.CubePlayerLocalization.Z00092_R_REMOVE_DIMENSION
		ChkbAddFunction.Text = My.Resources.CubePlayerLocalization.Z00092_R_MDX_FUNCTIONS
		ChkbShowMe.Text = My.Resources.CubePlayerLocalization.Z00092_R_SHOW_ME
		ChkbHowMany.Text = My.Resources.CubePlayerLocalization.Z00092_R_HOW_MANY

		LabelSetRestrictions.Text = My.Resources.CubePlayerLocalization.Z00092_PROTECT_ALLOWED
		LabelConfirmP.Text = My.Resources.CubePlayerLocalization.Z00092_PROTECT_PASSWD_CONFIRM
		LabelNewP.Text = My.Resources.CubePlayerLocalization.Z00092_PROTECT_PASSWD_NEW
		LabelP.Text = My.Resources.CubePlayerLocalization.Z00092_PROTECT_PASSWD
		ButtonProtect.Text = My.Resources.CubePlayerLocalization.Z00092_PROTECT_PROTECT
		ButtonUnprotect.Text = My.Resources.CubePlayerLocalization.Z00092_PROTECT_UNPROTECT

		' Images are taken by fixed index from MainFrm.ImageList16, and the same index is shared
		' where buttons share a role. For example, 36 serves all three clear buttons, and 34 and
		' 35 serve both pairs of move buttons. Any exception, such as a missing form or an index
		' beyond the list, is swallowed, and the remaining lines of this block do not run.
		Try
			btnOk.Image = MainFrm.ImageList16.Images.Item(168)
			btnCancel.Image = MainFrm.ImageList16.Images.Item(169)

			BtnHELP.Image = MainFrm.ImageList16.Images.Item(167)
			Me.Icon = MainFrm.Icon

			BtnHELP.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP

			btnOk.ImageAlign = ContentAlignment.MiddleLeft
			btnCancel.ImageAlign = ContentAlignment.MiddleLeft
			BtnHELP.ImageAlign = ContentAlignment.MiddleLeft
			ButtonClear.ImageAlign = ContentAlignment.MiddleLeft
			ButtonClearColumns.ImageAlign = ContentAlignment.MiddleLeft
			ButtonMoveUp.ImageAlign = ContentAlignment.MiddleLeft
			ButtonMoveDown.ImageAlign = ContentAlignment.MiddleLeft
			ButtonMoveUpColumns.ImageAlign = ContentAlignment.MiddleLeft
			ButtonMoveDownColumns.ImageAlign = ContentAlignment.MiddleLeft
			ButtonRangeAnalysisClear.ImageAlign = ContentAlignment.MiddleLeft
			ButtonColors.ImageAlign = ContentAlignment.MiddleLeft
			ButtonColorsColumn.ImageAlign = ContentAlignment.MiddleLeft


			ButtonClear.Image = MainFrm.ImageList16.Images.Item(36)
			ButtonMoveDown.Image = MainFrm.ImageList16.Images.Item(35)
			ButtonMoveUp.Image = MainFrm.ImageList16.Images.Item(34)
			ButtonMoveDownColumns.Image = MainFrm.ImageList16.Images.Item(35)
			ButtonMoveUpColumns.Image = MainFrm.ImageList16.Images.Item(34)
			ButtonClearColumns.Image = MainFrm.ImageList16.Images.Item(36)
			ButtonRangeAnalysisClear.Image = MainFrm.ImageList16.Images.Item(36)

			ButtonColors.Image = MainFrm.ImageList16.Images.Item(125)
			ButtonColorsColumn.Image = MainFrm.ImageList16.Images.Item(125)

			BtnRestrictionsUnChkALL.Image = MainFrm.ImageList16.Images.Item(28)
			BtnRestrictionsChkALL.Image = MainFrm.ImageList16.Images.Item(168)

			BtnRestrictionsUnChkALL.ImageAlign = ContentAlignment.MiddleLeft
			BtnRestrictionsChkALL.ImageAlign = ContentAlignment.MiddleLeft


			BtnRestrictionsUnChkALL.Text = My.Resources.CubePlayerLocalization.Z00038_UNCHECK_ALL
			BtnRestrictionsChkALL.Text = My.Resources.CubePlayerLocalization.ELEMENT_CHECK_ALL

			LabelBlanksNewString.Text = My.Resources.CubePlayerLocalization.Z00099_NEWSTRING_TOSPLIT

			ChkUseDMPlaceHolders.Text = My.Resources.CubePlayerLocalization.Z00124_DM_PLACE_HOLDERS

		Catch ex As Exception

		End Try

		' With fewer than two axes the cell set has no row axis, so the four row-color buttons are
		' disabled. The matching check further down skips LocalizeGridRow. The column-color
		' buttons stay enabled in either case.
		If ActiveCPSource.QueryTableResult.CellSet.Axes.Count < 2 Then
			ButtonColors.Enabled = False
			ButtonMoveUp.Enabled = False
			ButtonMoveDown.Enabled = False
			ButtonClear.Enabled = False
		End If


		' gvColumnSizes is indexed from zero here and needs at least three columns.
		gvColumnSizes.Columns.Item(0).HeaderText = My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_HIERARCHY_UN
		gvColumnSizes.Columns.Item(1).HeaderText = My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_HIERARCHY

		gvColumnSizes.Columns.Item(2).HeaderText = My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_COLUMN_WIDTH

		Label1.Text = My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_COLUMN_WIDTH
		Label2.Text = ""

		' The column-color grid is always captioned, whereas the row-color grid is captioned only
		' when a second axis exists.
		LocalizeGridColumns()

		If ActiveCPSource.QueryTableResult.CellSet.Axes.Count >= 2 Then
			LocalizeGridRow()
		End If


		CheckBoxUseHierarchyCaption.Text = My.Resources.CubePlayerLocalization.Z00095_CAPTION_HIERARCHY

		LabelFrozenRows.Text = My.Resources.CubePlayerLocalization.Z00112_FROZEN_ROWS_1
		ChkFrozenRows.Text = My.Resources.CubePlayerLocalization.Z00112_FROZEN_ROWS

		ChkOverrideCPSubTotals.Text = My.Resources.CubePlayerLocalization.Z00125_OVERRIDE_CP_SUBTOTALS
		ChkSubTotalsAtTheTop.Text = My.Resources.CubePlayerLocalization.Z00125_SUBTOTALS_ABOVE

		TabPage6.Text = My.Resources.CubePlayerLocalization.Z00127_PERFORMANCE_TAB
		LabelRowTreshold.Text = My.Resources.CubePlayerLocalization.Z00127_PERFORMANCE_TAB_ROWTreshold
		LabelColumnTreshold.Text = My.Resources.CubePlayerLocalization.Z00127_PERFORMANCE_TAB_COLTreshold

		ChkSkipAutoSizeColumns.Text = My.Resources.CubePlayerLocalization.Z00127_PERFORMANCE_SKIP_COL_AUTOSIZE
		ChkSkipAutoSizeRows.Text = My.Resources.CubePlayerLocalization.Z00127_PERFORMANCE_SKIP_ROW_AUTOSIZE

		ChkOverrideCPTresholds.Text = My.Resources.CubePlayerLocalization.Z00127_PERFORMANCE_TAB_TRESHOLDLEVEL

	End Sub

	''' <summary>
	''' Captions columns 1 to 8 of the row-color grid, then auto-sizes all columns. The member
	''' column is pinned to 100 afterwards; setting its width before AutoSizeCols would be
	''' overwritten.
	''' </summary>
	Private Sub LocalizeGridRow()

		gridColors.Cols(1).Caption = My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_HIERARCHY_UN
		gridColors.Cols(2).Caption = My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_Member
		gridColors.Cols(3).Caption = My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_HIERARCHY
		gridColors.Cols(4).Caption = My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_FORE_COLOR
		gridColors.Cols(5).Caption = My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_BACK_COLOR
		gridColors.Cols(6).Caption = My.Resources.CubePlayerLocalization.Z00037_FONT
		gridColors.Cols(7).Caption = My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION
		gridColors.Cols(8).Caption = My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_STRING

		gridColors.AutoSizeCols()

		gridColors.Cols(2).Width = 100
	End Sub

	''' <summary>
	''' Same layout as LocalizeGridRow, but for the column-color grid: eight captions, auto-size,
	''' then the member column is pinned to 100.
	''' </summary>
	Private Sub LocalizeGridColumns()
		GridColorsColumns.Cols(1).Caption = My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_HIERARCHY_UN
		GridColorsColumns.Cols(2).Caption = My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_Member
		GridColorsColumns.Cols(3).Caption = My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_HIERARCHY
		GridColorsColumns.Cols(4).Caption = My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_FORE_COLOR
		GridColorsColumns.Cols(5).Caption = My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_BACK_COLOR
		GridColorsColumns.Cols(6).Caption = My.Resources.CubePlayerLocalization.Z00037_FONT
		GridColorsColumns.Cols(7).Caption = My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION
		GridColorsColumns.Cols(8).Caption = My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_CONDITION_STRING

		GridColorsColumns.AutoSizeCols()

		GridColorsColumns.Cols(2).Width = 100
	End Sub

	''' <summary>
	''' Two stored keys drive the frozen-row controls. When the flag is set, the controls are
	''' enabled and show the stored row number, with any value of 0 or below shown as 0 (for
	''' example, a stored -3 becomes 0). When the flag is not set, the controls are disabled and
	''' preloaded with the result's FixedColumnCount. Assigning NumericUpDown.Value throws if the
	''' number lies outside the control's Minimum and Maximum.
	''' </summary>
	Private Sub InitFrozenRows()

		bDoWeHaveFrozenRows = varTableStyle.GetValue(Of Boolean)("bDoWeHaveFrozenRows")
		iFrozenRowNumber = varTableStyle.GetValue(Of Integer)("iFrozenRowNumber")

		If bDoWeHaveFrozenRows = True Then
			ChkFrozenRows.Checked = True
			LabelFrozenRows.Enabled = True
			NUDFrozenRowsIndex.Enabled = True
			If iFrozenRowNumber > 0 Then
				NUDFrozenRowsIndex.Value = iFrozenRowNumber
			Else
				NUDFrozenRowsIndex.Value = 0
			End If

		Else
			ChkFrozenRows.Checked = False
			LabelFrozenRows.Enabled = False
			NUDFrozenRowsIndex.Enabled = False
			NUDFrozenRowsIndex.Value = ActiveCPSource.QueryTableResult.FixedColumnCount
		End If


	End Sub

	''' <summary>
	''' Normalizes the stored restriction flag and password to non-empty-safe strings, refreshes the
	''' protection controls, then sets all eighteen permission checkboxes.
	''' </summary>
	Private Sub InitRestrictions()

		Dim sMyTableSettingsDescription As String = ""

		sDoWeHaveRestrictions = varTableStyle.GetValue(Of String)("sDoWeHaveRestrictions")

		If String.IsNullOrEmpty(sDoWeHaveRestrictions) Then
			sDoWeHaveRestrictions = "0"
		End If

		sPswd = varTableStyle.GetValue(Of String)("sPswd")

		' sPswd is made non-null before UpdateProtectionControls runs.
		If String.IsNullOrEmpty(sPswd) Then
			sPswd = ""
		End If

		UpdateProtectionControls()

		' Only the exact string "1" loads the eighteen permission flags. For "0", the empty
		' default or any other value, the fields keep whatever they already held, and those values
		' still reach the checkboxes below.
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

		' Runs on both paths, so the checkboxes always mirror the current field values.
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

	''' <summary>
	''' The normal-plus-subtotal option is hidden and disabled. Its Checked state is still set from
	''' the stored bIsNormalPlusSubTotal value, so the control carries that value even though the
	''' user cannot change it.
	''' </summary>
	Private Sub InitView()

		Dim bDoWeHaveRangeAnalysys As Boolean = False

		cfgIsNormalPlusSubtotal = varTableStyle.GetValue(Of Boolean)("bIsNormalPlusSubTotal")

        ChkNOrmalPlusSubTotal.Enabled = False
        ChkNOrmalPlusSubTotal.Visible = False

		ChkNOrmalPlusSubTotal.Checked = cfgIsNormalPlusSubtotal

	End Sub

	''' <summary>
	''' Only copies the two stored tooltip strings into fields. No control is touched here.
	''' </summary>
	Private Sub InitToolTips()

		sToolTipHierarchiesString = varTableStyle.GetValue(Of String)("ToolTipHierarchiesString")
		sMPselected = varTableStyle.GetValue(Of String)("MPselected")

	End Sub

	''' <summary>
	''' The override checkbox is checked, and the at-top checkbox enabled, only when
	''' SubTotalsSelected equals "TRUE". Any other value, including Nothing, leaves both off.
	''' </summary>
	Private Sub InitSubTotals()
		sSubTotalsAtTheTopString = varTableStyle.GetValue(Of String)("SubTotalsAtTheTopString")
		sSubTotalsSelected = varTableStyle.GetValue(Of String)("SubTotalsSelected")

		If sSubTotalsSelected = "TRUE" Then
			ChkOverrideCPSubTotals.Checked = True
			ChkSubTotalsAtTheTop.Enabled = True
		Else
			ChkOverrideCPSubTotals.Checked = False
			ChkSubTotalsAtTheTop.Enabled = False
		End If

		' The at-top state is read independently of the override. A stored "TOP" checks the box
		' even when the override is off and the box is disabled.
		If sSubTotalsAtTheTopString = "TOP" Then
			ChkSubTotalsAtTheTop.Checked = True
		Else
			ChkSubTotalsAtTheTop.Checked = False
		End If

	End Sub


End Class
