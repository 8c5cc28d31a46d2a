' Builds an extended table-settings dialog for a static query result. The constructor stores the
' table style, the query result, the report source and a flag, and lets the designer create the
' controls. It then runs a fixed chain of Init calls before applying localized texts, the main
' form's images and icon, a visual style matched to the current tool strip renderer, and
' frozen-row settings. ResetLocalization needs MainFrm to be assigned first for its images. It
' also needs ActiveCPSource to hold a QueryStaticResult, whose row hierarchy count decides whether
' the row-color buttons stay enabled and whether the row-color grid captions get localized. Two
' helpers set captions and widths for the row and column color grids in the same way.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.CommonDefinitions.Tooltips

Partial Public Class DialogTableSettingsExtendedStatic
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    ''' <summary>
    ''' WithEvents lets Handles clauses in the class bind to events on these controls whenever the
    ''' field is assigned.
    ''' </summary>
    Friend WithEvents BtnRestrictionsChkALL As System.Windows.Forms.Button
    Friend WithEvents CheckBoxDoubleBlanksRows As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxDoubleBlanksColumns As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxUseHierarchyCaption As System.Windows.Forms.CheckBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents ChkOverrideCPHierarchyName As System.Windows.Forms.CheckBox
    Friend WithEvents ChkOverrideCPBlanks As System.Windows.Forms.CheckBox
    Friend WithEvents LabelBlanksNewString As System.Windows.Forms.Label
    Friend WithEvents BlanksString As System.Windows.Forms.TextBox
    Friend WithEvents ChkFrozenRows As System.Windows.Forms.CheckBox
    Friend WithEvents LabelFrozenRows As System.Windows.Forms.Label
    Friend WithEvents NUDFrozenRowsIndex As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents ChkOverrideCPSubTotals As System.Windows.Forms.CheckBox
    Friend WithEvents ChkSubTotalsAtTheTop As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' mainF is optional and defaults to Nothing; the other four arguments are required and are
    ''' stored before anything else runs.
    ''' </summary>
    Public Sub New(ByVal qts As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryTableStyle, ByVal qtr As QueryStaticResult, ByVal IsCPSetting As Boolean, ByVal ACTPS As CubePlayerStaticReportTableSource, Optional ByVal mainF As GarroTix.CubePlayer.Viewer.FormMain = Nothing)
        ' These fields are assigned before InitializeComponent and the Init chain, so they already
        ' hold the caller's values when those calls run.
        varTableStyle = qts
        varTableResult = qtr
        ActiveCPSource = ACTPS
        IsCPUseNonFormatedValue = IsCPSetting

        ' This call is required by the designer.
        InitializeComponent()

        ' The Init calls run in this fixed order after the designer controls exist, and
        ' CheckLoadState runs only after all of them.
        InitSizes()
        InitFormats()
        InitView()
        InitBlanks()
        InitColors()
        InitColColors()
        InitRanges()
        InitRestrictions()
        InitSubTotals()
        CheckLoadState()
        ' MainFrm is assigned here, after the Init chain but before ResetLocalization, which takes
        ' button images and the form icon from it; with mainF left as Nothing that image block
        ' fails and is swallowed.
        MainFrm = mainF
        ResetLocalization()
        ' Styling is applied after localization, and InitFrozenRows is the last step of
        ' construction.
        InitColorsFromCubePlayer()

        InitFrozenRows()
    End Sub

    ''' <summary>
    ''' Maps the exact runtime type of the shared ToolStripManager.Renderer to a ribbon visual
    ''' style. Is compares Type objects, so a subclass of a listed renderer does not match and falls
    ''' to Case Else. Example: the Silver renderer gives Office2010Silver, and any unlisted renderer
    ''' gives Office2010Blue.
    ''' </summary>
    Public Sub InitColorsFromCubePlayer()
        Try
            ' Select Case True takes the first case whose Boolean expression is True; Case Else
            ' covers every renderer type not listed.
            Select Case True
                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Black
                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                    ' The white back color set in this branch is set again after End Select, so
                    ' every branch ends with a white form.
                    Me.BackColor = Color.White
                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
                Case Else
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
            End Select
            Me.BackColor = Color.White
        Catch ex As Exception
            Me.BackColor = Color.White
        End Try
    End Sub

#Region "Back Color"
    ''' <summary>
    ''' Reads and writes the IsIzmjena field directly, with no checks or side effects.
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
    ''' Applies localized strings to the tabs, buttons, checkboxes and grid headers, then images
    ''' from MainFrm, then enables or disables the row-color controls according to the row hierarchy
    ''' count.
    ''' </summary>
    Private Sub ResetLocalization()
        Me.ChkUseNonFormatedValues.Text = My.Resources.CubePlayerLocalization.Z00076_USE_NON_FORMATED
        Me.ChkUseShortFormat.Text = My.Resources.CubePlayerLocalization.Z00076_USE_SHORT_FORMAT
        Me.ChkUseShortFormatNoZeros.Text = My.Resources.CubePlayerLocalization.Z00076_USE_SHORT_FORMAT_NON_ZERO
        btnOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
        btnCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL

        ' The flag passed to the constructor picks which of two explanatory texts the dialog
        ' shows.
        If IsCPUseNonFormatedValue Then
            TableSettingsText.Text = My.Resources.CubePlayerLocalization.Z00076_Text_USE_NOT
        Else
            TableSettingsText.Text = My.Resources.CubePlayerLocalization.Z00076_Text_USE
        End If

        Me.ChkOverrideCpSettings.Text = My.Resources.CubePlayerLocalization.Z00076_OVERRIDE_CP_SETTINGS

        Me.TabPage2.Text = My.Resources.CubePlayerLocalization.Z00076_TABLE_SETTINGS
        Me.TabPage1.Text = My.Resources.CubePlayerLocalization.Z00076_ROWCOL_SETTINGS
        Me.TabPage3.Text = My.Resources.CubePlayerLocalization.Z00077_ROW_COLORS
        Me.TabPage4.Text = My.Resources.CubePlayerLocalization.Z00079_TAB_ANALYSIS
        Me.TabPage5.Text = My.Resources.CubePlayerLocalization.Z00079_TAB_PERMISSION
        Me.TabPage12.Text = My.Resources.CubePlayerLocalization.Z00091_TAB_COLUMN_COLORS
        Me.ButtonColors.Text = My.Resources.CubePlayerLocalization.Z00076_ADD_COLOR

        Me.Text = My.Resources.CubePlayerLocalization.Z00076_DIALOG_EXTENDED_SETTINGS
        ' ButtonColors.Text was already set a few lines above; this later assignment replaces it,
        ' so the button shows MENU_ADD. ButtonColorsColumn follows the same pattern below.
        Me.ButtonColors.Text = My.Resources.CubePlayerLocalization.MENU_ADD
        Me.ButtonMoveDown.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_DOWN
        Me.ButtonMoveUp.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_UP
        Me.ButtonClear.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_DELETE

        Me.ButtonColorsColumn.Text = My.Resources.CubePlayerLocalization.Z00076_ADD_COLOR
        Me.ButtonColorsColumn.Text = My.Resources.CubePlayerLocalization.MENU_ADD
        Me.ButtonMoveDownColumns.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_DOWN
        Me.ButtonMoveUpColumns.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_UP
        Me.ButtonClearColumns.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_DELETE

        Me.ButtonRangeAnalysisClear.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_DELETE
        Me.LabelRangeAnalysisClear.Text = My.Resources.CubePlayerLocalization.Z00079_CLEAR_RA_DATA

        Me.ChkNOrmalPlusSubTotal.Text = My.Resources.CubePlayerLocalization.Z00076_NORMAL_PLUS_SUBTOTAL
        Me.CheckBoxDoubleBlanksRows.Text = My.Resources.CubePlayerLocalization.Z00096_BLANKS_ROWS
        Me.CheckBoxDoubleBlanksColumns.Text = My.Resources.CubePlayerLocalization.Z00096_BLANKS_COLUMNS
        Me.ChkOverrideCPBlanks.Text = My.Resources.CubePlayerLocalization.Z00095_OVERRIDE_BLANKS
        Me.ChkOverrideCPHierarchyName.Text = My.Resources.CubePlayerLocalization.Z00095_OVERRIDE_HIERARCHYNAME
        Me.ChkbAddDimension.Text = My.Resources.CubePlayerLocalization.Z00092_R_ADD_DIMENSION
        Me.ChkbRemoveDimension.Text = My.Resources.CubePlayerLocalization.Z00092_R_REMOVE_DIMENSION
        Me.ChkbRemove.Text = My.Resources.CubePlayerLocalization.Z00092_R_REMOVE
        Me.ChkbIsolate.Text = My.Resources.CubePlayerLocalization.Z00092_R_ISOLATE
        Me.ChkbDrillDown.Text = My.Resources.CubePlayerLocalization.Z00092_R_DRILL_DOWN
        Me.ChkbDrillUp.Text = My.Resources.CubePlayerLocalization.Z00092_R_DRILL_UP
        Me.ChkbPushToFilter.Text = My.Resources.CubePlayerLocalization.Z00092_R_PUSH
        Me.ChkbMoveToAxis.Text = My.Resources.CubePlayerLocalization.Z00092_R_MOVE
        Me.ChkbFilter.Text = My.Resources.CubePlayerLocalization.Z00092_R_FILTER_OPERATIONS
        Me.ChkbPushAndReplace.Text = My.Resources.CubePlayerLocalization.Z00092_R_PUSH_AND_REPLACE
        Me.ChkbDrillThrough.Text = My.Resources.CubePlayerLocalization.Z00092_R_DRILL_DOWN_THROUGH
        Me.ChkbOrganizeMembers.Text = My.Resources.CubePlayerLocalization.Z00092_R_ORGANIZE
        Me.ChkbCreateMeasure.Text = My.Resources.CubePlayerLocalization.Z00092_R_CREATE_MEASURE
        Me.ChkbAddRemoveMembers.Text = My.Resources.CubePlayerLocalization.Z00092_R_ADD
        Me.ChkbReplaceDimension.Text = My.Resources.CubePlayerLocalization.Z00092_R_REMOVE_DIMENSION
        Me.ChkbAddFunction.Text = My.Resources.CubePlayerLocalization.Z00092_R_MDX_FUNCTIONS
        Me.ChkbShowMe.Text = My.Resources.CubePlayerLocalization.Z00092_R_SHOW_ME
        Me.ChkbHowMany.Text = My.Resources.CubePlayerLocalization.Z00092_R_HOW_MANY
        Me.LabelSetRestrictions.Text = My.Resources.CubePlayerLocalization.Z00092_PROTECT_ALLOWED
        Me.LabelConfirmP.Text = My.Resources.CubePlayerLocalization.Z00092_PROTECT_PASSWD_CONFIRM
        Me.LabelNewP.Text = My.Resources.CubePlayerLocalization.Z00092_PROTECT_PASSWD_NEW
        Me.LabelP.Text = My.Resources.CubePlayerLocalization.Z00092_PROTECT_PASSWD
        Me.ButtonProtect.Text = My.Resources.CubePlayerLocalization.Z00092_PROTECT_PROTECT
        Me.ButtonUnprotect.Text = My.Resources.CubePlayerLocalization.Z00092_PROTECT_UNPROTECT

        ' The first statement dereferences MainFrm. If it is Nothing or an image index is out of
        ' range, control jumps to the empty Catch and every later line in this block is skipped,
        ' including the help, check-all and blanks-label texts.
        Try
            Me.btnOk.Image = MainFrm.ImageList16.Images(168)
            Me.btnCancel.Image = MainFrm.ImageList16.Images(169)
            Me.BtnHELP.Image = MainFrm.ImageList16.Images(167)
            Me.Icon = MainFrm.Icon
            Me.BtnHELP.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.btnOk.ImageAlign = ContentAlignment.MiddleLeft
            Me.btnCancel.ImageAlign = ContentAlignment.MiddleLeft
            Me.BtnHELP.ImageAlign = ContentAlignment.MiddleLeft
            Me.ButtonClear.ImageAlign = ContentAlignment.MiddleLeft
            Me.ButtonClearColumns.ImageAlign = ContentAlignment.MiddleLeft
            Me.ButtonMoveUp.ImageAlign = ContentAlignment.MiddleLeft
            Me.ButtonMoveDown.ImageAlign = ContentAlignment.MiddleLeft
            Me.ButtonMoveUpColumns.ImageAlign = ContentAlignment.MiddleLeft
            Me.ButtonMoveDownColumns.ImageAlign = ContentAlignment.MiddleLeft
            Me.ButtonRangeAnalysisClear.ImageAlign = ContentAlignment.MiddleLeft
            Me.ButtonColors.ImageAlign = ContentAlignment.MiddleLeft
            Me.ButtonColorsColumn.ImageAlign = ContentAlignment.MiddleLeft
            ' The row and column variants of clear, move down and move up use the same image
            ' indices, so both color tabs show matching icons.
            Me.ButtonClear.Image = MainFrm.ImageList16.Images(36)
            Me.ButtonMoveDown.Image = MainFrm.ImageList16.Images(35)
            Me.ButtonMoveUp.Image = MainFrm.ImageList16.Images(34)
            Me.ButtonMoveDownColumns.Image = MainFrm.ImageList16.Images(35)
            Me.ButtonMoveUpColumns.Image = MainFrm.ImageList16.Images(34)
            Me.ButtonClearColumns.Image = MainFrm.ImageList16.Images(36)
            Me.ButtonRangeAnalysisClear.Image = MainFrm.ImageList16.Images(36)
            Me.ButtonColors.Image = MainFrm.ImageList16.Images(125)
            Me.ButtonColorsColumn.Image = MainFrm.ImageList16.Images(125)
            Me.BtnRestrictionsUnChkALL.Image = MainFrm.ImageList16.Images(28)
            Me.BtnRestrictionsChkALL.Image = MainFrm.ImageList16.Images(168)
            Me.BtnRestrictionsUnChkALL.ImageAlign = ContentAlignment.MiddleLeft
            Me.BtnRestrictionsChkALL.ImageAlign = ContentAlignment.MiddleLeft
            Me.BtnRestrictionsUnChkALL.Text = My.Resources.CubePlayerLocalization.Z00038_UNCHECK_ALL
            Me.BtnRestrictionsChkALL.Text = My.Resources.CubePlayerLocalization.ELEMENT_CHECK_ALL
            Me.LabelBlanksNewString.Text = My.Resources.CubePlayerLocalization.Z00099_NEWSTRING_TOSPLIT
        Catch ex As Exception
        End Try

        ' With no row hierarchies, the add, move and clear buttons for row colors are disabled.
        ' Example: Count = 0 disables all four; Count = 1 leaves them in whatever state they
        ' already had.
        If (ActiveCPSource.QueryStaticResult.RowHeirarchies.Count < 1) Then
            Me.ButtonColors.Enabled = False
            Me.ButtonMoveUp.Enabled = False
            Me.ButtonMoveDown.Enabled = False
            Me.ButtonClear.Enabled = False
        End If

        ' The column-size grid uses zero-based Columns indexes 0 to 2 for its three headers, and
        ' Label2 is blanked.
        gvColumnSizes.Columns(0).HeaderText = My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_HIERARCHY_UN
        gvColumnSizes.Columns(1).HeaderText = My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_HIERARCHY
        gvColumnSizes.Columns(2).HeaderText = My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_COLUMN_WIDTH
        Label1.Text = My.Resources.CubePlayerLocalization.Z00093_SET_TABLE_COLUMN_WIDTH
        Label2.Text = ""

        ' The column color grid captions are always localized. The row grid is localized only when
        ' at least one row hierarchy exists, which is the same condition that keeps the row
        ' buttons enabled above.
        LocalizeGridColumns()

        If (ActiveCPSource.QueryStaticResult.RowHeirarchies.Count > 0) Then
            LocalizeGridRow()

        End If
        CheckBoxUseHierarchyCaption.Text = My.Resources.CubePlayerLocalization.Z00095_CAPTION_HIERARCHY

        ' The frozen-row and subtotal texts are set outside the Try block, so they are applied
        ' even when MainFrm is unavailable.
        Me.LabelFrozenRows.Text = My.Resources.CubePlayerLocalization.Z00112_FROZEN_ROWS_1
        Me.ChkFrozenRows.Text = My.Resources.CubePlayerLocalization.Z00112_FROZEN_ROWS

        Me.ChkOverrideCPSubTotals.Text = My.Resources.CubePlayerLocalization.Z00125_OVERRIDE_CP_SUBTOTALS
        Me.ChkSubTotalsAtTheTop.Text = My.Resources.CubePlayerLocalization.Z00125_SUBTOTALS_ABOVE

    End Sub

    ''' <summary>
    ''' Sets captions on columns 1 to 8 of gridColors, auto-sizes all columns, then pins column 2 at
    ''' 100. The width must be set after AutoSizeCols; otherwise auto-sizing would overwrite it.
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
    ''' Does the same as LocalizeGridRow for GridColorsColumns, with the same captions, column
    ''' indexes and fixed width, so both color grids share one column layout.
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
#End Region
End Class
