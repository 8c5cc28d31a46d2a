' Declares the state of a settings dialog built on the ComponentOne C1RibbonForm and marked
' DesignerGenerated. That state falls into four groups: the designer controls, references to the
' query-table objects the dialog works on, private copies of display and conditional-range
' settings, and a block of Boolean action flags. All fields other than the eighteen action flags
' set to True start at the language defaults: False, 0 or Nothing. Apart from the Friend controls,
' the four Public fields are the only members here that other code can reach.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports CubePlayer.BIAnalysis.Viewer.RangeAnalysis
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.CubePlayer.Viewer

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class DialogTableSettingsExtended
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Every control field is Friend WithEvents. A method with a Handles clause naming one of them
    ''' is wired when the field is assigned, and assigning a new control to the field moves that
    ''' handler onto the new instance.
    ''' </summary>
    Friend WithEvents GridColorsColumns As C1.Win.C1FlexGrid.C1FlexGridPrintable
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents ButtonClearColumns As System.Windows.Forms.Button
    Friend WithEvents ButtonMoveDownColumns As System.Windows.Forms.Button
    Friend WithEvents ButtonMoveUpColumns As System.Windows.Forms.Button
    Friend WithEvents ButtonColorsColumn As System.Windows.Forms.Button
    Friend WithEvents TabPage7 As System.Windows.Forms.TabPage
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox4 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox5 As System.Windows.Forms.CheckBox
    Friend WithEvents TabPage8 As System.Windows.Forms.TabPage
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents DataGridView2 As System.Windows.Forms.DataGridView
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents TabPage9 As System.Windows.Forms.TabPage
    Friend WithEvents C1FlexGridPrintable1 As C1.Win.C1FlexGrid.C1FlexGridPrintable
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents TabPage10 As System.Windows.Forms.TabPage
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents TabPage11 As System.Windows.Forms.TabPage
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents CheckBox6 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox7 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox8 As System.Windows.Forms.CheckBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox9 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox10 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox11 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox12 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox13 As System.Windows.Forms.CheckBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents CheckBox14 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox15 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox16 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox17 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox18 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox19 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox20 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox21 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox22 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox23 As System.Windows.Forms.CheckBox
    Friend WithEvents C1FlexGridPrintable2 As C1.Win.C1FlexGrid.C1FlexGridPrintable
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents Button11 As System.Windows.Forms.Button
    Friend WithEvents BtnHELP As System.Windows.Forms.Button
    Friend WithEvents BtnRestrictionsUnChkALL As System.Windows.Forms.Button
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
    Friend WithEvents LabelFrozenRows As System.Windows.Forms.Label
    Friend WithEvents NUDFrozenRowsIndex As System.Windows.Forms.NumericUpDown
    Friend WithEvents ChkFrozenRows As System.Windows.Forms.CheckBox
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents ChkUseDMPlaceHolders As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox24 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox25 As System.Windows.Forms.CheckBox
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents CheckBox26 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox27 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox28 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox29 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox30 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox31 As System.Windows.Forms.CheckBox
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents CheckBox32 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox33 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox34 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox35 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox36 As System.Windows.Forms.CheckBox
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents CheckBox37 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox38 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox39 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox40 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox41 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox42 As System.Windows.Forms.CheckBox
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents CheckBox43 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox44 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox45 As System.Windows.Forms.CheckBox
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents ChkOverrideCPSubTotals As System.Windows.Forms.CheckBox
    Friend WithEvents ChkSubTotalsAtTheTop As System.Windows.Forms.CheckBox
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents CheckBox46 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox47 As System.Windows.Forms.CheckBox
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown3 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents TextBox6 As System.Windows.Forms.TextBox
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents CheckBox48 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox49 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox50 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox51 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox52 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox53 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox54 As System.Windows.Forms.CheckBox
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents CheckBox55 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox56 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox57 As System.Windows.Forms.CheckBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents LabelRowTreshold As System.Windows.Forms.Label
    Friend WithEvents NumericRowTreshold As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelColumnTreshold As System.Windows.Forms.Label
    Friend WithEvents NumericColumnTreshold As System.Windows.Forms.NumericUpDown
    Friend WithEvents ChkSkipAutoSizeRows As System.Windows.Forms.CheckBox
    Friend WithEvents ChkSkipAutoSizeColumns As System.Windows.Forms.CheckBox
    Friend WithEvents ChkOverrideCPTresholds As System.Windows.Forms.CheckBox
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents Label45 As System.Windows.Forms.Label

    ''' <summary>
    ''' These four references start as Nothing, so reading a member through any of them before it is
    ''' assigned throws a NullReferenceException.
    ''' </summary>
    Private ActiveCPSource As CubePlayerResultsTableSource
    Private varTableStyle As IQueryTableStyle
    Private varTableResult As QueryTableResult
    Private MainFrm As FormMain

    ''' <summary>
    ''' The cfg-prefixed Booleans start False. cfgsIsNonFormatedValue is a String rather than a
    ''' Boolean, so it starts as Nothing and is separate from its Boolean neighbour
    ''' cfgbIsNonFormatedValue.
    ''' </summary>
    Private cfgIsOverrideCPSettings As Boolean
    Private cfgbIsFormatShort As Boolean
    Private cfgbIsFormatShortNoZeros As Boolean
    Private cfgsIsNonFormatedValue As String
    Private cfgbIsNonFormatedValue As Boolean
    Private cfgIsNormalPlusSubtotal As Boolean
    ''' <summary>
    ''' Public, so code holding a reference to the form can read or overwrite it directly; no check
    ''' on such writes is shown here.
    ''' </summary>
    Public IsCPUseNonFormatedValue As Boolean
    Private IsIzmjena As Boolean
    ''' <summary>
    ''' In a declaration of the form "a, b As T", both names get type T, so both fields are
    ''' DataTable and both stay Nothing until a table is created and assigned.
    ''' </summary>
    Private dtRowColors, dtColumnColors As DataTable
    Private Huname As String

    ''' <summary>
    ''' Starts at 0, which is itself a valid row index rather than a "nothing selected" marker such
    ''' as -1, so this value alone cannot show whether a row was ever chosen.
    ''' </summary>
    Private SelectedRowIndex As Integer
    'Conditional colors
    Public MrM As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasure
    ''' <summary>
    ''' Public like MrM, so callers can replace the collection reference itself, not only its
    ''' contents.
    ''' </summary>
    Public MrMs As RangeMeasures
    ''' <summary>
    ''' The four range lists are declared but not constructed, so each is Nothing until a New List
    ''' is assigned, and calling Add or Count before that throws. They are four separate lists of
    ''' different element types, and nothing in these declarations ties their lengths together.
    ''' </summary>
    Private RangeMinimum As List(Of Double)
    Private RangeMaximum As List(Of Double)
    Private RangeForeColor As List(Of Color)
    Private RangeBackColor As List(Of Color)
    ''' <summary>
    ''' Starts False, and RangesNumber starts at 0. Both are independent values, not computed from
    ''' the list counts above.
    ''' </summary>
    Private DoIHaveRanges As Boolean
    Private RangesNumber As Integer
    ''' <summary>
    ''' A String field, not the RangeMeasure type used for MrM, so it holds text only and starts as
    ''' Nothing.
    ''' </summary>
    Private RangeMeasure As String
    Private RangeDescription As String
    Private RangeDirection As Boolean
    ''' <summary>
    ''' Declared as String rather than Boolean despite its question-like name, so it starts as
    ''' Nothing and any test on it is a string comparison, not a flag check.
    ''' </summary>
    Private sDoWeHaveRestrictions As String
    ''' <summary>
    ''' Starts as Nothing like the other String fields.
    ''' </summary>
    Private sPswd As String

    ''' <summary>
    ''' Every action is allowed until stored restrictions are loaded (InitRestrictions): a table
    ''' without restrictions allows everything.
    ''' </summary>
    Private bAddDimension As Boolean = True
    ''' <summary>
    ''' Each flag from here to bHowMany has its own True initializer. Eighteen flags are initialized
    ''' this way.
    ''' </summary>
    Private bRemoveDimension As Boolean = True
    Private bRemove As Boolean = True
    Private bIsolate As Boolean = True
    Private bDrillDown As Boolean = True
    Private bDrillUp As Boolean = True
    Private bFilter As Boolean = True
    Private bMoveToAxis As Boolean = True
    Private bPushToFilter As Boolean = True
    Private bPushAndReplace As Boolean = True
    Private bReplaceDimension As Boolean = True
    Private bDrillThrough As Boolean = True
    Private bOrganizeMembers As Boolean = True
    Private bCreateMeasure As Boolean = True
    Private bAddRemoveMembers As Boolean = True
    Private bAddFunction As Boolean = True
    Private bShowMe As Boolean = True
    Private bHowMany As Boolean = True
    ''' <summary>
    ''' These three flags have no initializer, so they start False, the opposite default from the
    ''' eighteen flags above.
    ''' </summary>
    Private bAllowPrint As Boolean
    Private bSaveAsStatic As Boolean
    Private bSaveAsExcel As Boolean

    'private variables
    Private bBlanksRows As Boolean
    ''' <summary>
    ''' bBlanksRows and bBlanksColumns are separate fields from the cfg-prefixed Booleans below.
    ''' Writing one never changes another, so any agreement between them has to be kept by the code
    ''' that assigns them.
    ''' </summary>
    Private bBlanksColumns As Boolean
    Private cfgIsBlanksRows As Boolean
    Private cfgIsBlanksColumns As Boolean
    Private cfgIsShortHierarchyName As Boolean
    Private cfgIsOverrideBlanks As Boolean
    Private cfgIsOverrideHierarchyName As Boolean
    ''' <summary>
    ''' Like bBlanksRows, these two b-prefixed override flags are distinct from cfgIsOverrideBlanks
    ''' and cfgIsOverrideHierarchyName, and all four start False.
    ''' </summary>
    Private bOverrideBlanks As Boolean
    Private bOverrideHierarchyName As Boolean
    ''' <summary>
    ''' Both names share the trailing As String, so cfgsStringBlanks and sStringBlanks are both
    ''' Strings and both start as Nothing.
    ''' </summary>
    Private cfgsStringBlanks, sStringBlanks As String
    ''' <summary>
    ''' Starts as Nothing along with sMPselected.
    ''' </summary>
    Private sToolTipHierarchiesString As String
    Private sMPselected As String

    ''' <summary>
    ''' Starts False, and iFrozenRowNumber starts at 0. NUDFrozenRowsIndex.Value is a Decimal, so
    ''' moving a value between the control and this Integer is a numeric conversion, not a plain
    ''' copy.
    ''' </summary>
    Private bDoWeHaveFrozenRows As Boolean
    Private iFrozenRowNumber As Integer

    ''' <summary>
    ''' Starts False. The two strings that follow start as Nothing.
    ''' </summary>
    Private bUseDM_PlaceHolders As Boolean
    Private sSubTotalsAtTheTopString As String
    Private sSubTotalsSelected As String

    ''' <summary>
    ''' Both skip flags start False and both threshold Integers start at 0. The thresholds are
    ''' independent of NumericRowTreshold and NumericColumnTreshold, whose Values are Decimals.
    ''' </summary>
    Private cfgSkipRowsAutosize As Boolean
    Private cfgSkipColsAutosize As Boolean
    ''' <summary>
    ''' Starts False until assigned, like the other Booleans without initializers.
    ''' </summary>
    Private bDoWeHaveTreshold As Boolean
    Private iAutosizeColsTreshold As Integer
    Private iAutosizeRowsTreshold As Integer

    ''' <summary>
    ''' Declared without bounds, so both arrays are Nothing until a ReDim or an assignment. Indexing
    ''' them earlier throws, and a ReDim without Preserve discards any values already stored.
    ''' </summary>
    Private ColorArray() As Integer
    Private ColorArrayCol() As Integer
    ''' <summary>
    ''' Public String that starts as Nothing, so code reading it before any assignment must handle
    ''' Nothing.
    ''' </summary>
    Public LastTab As String

End Class
