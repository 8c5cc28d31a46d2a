' InitializeComponent of DialogTableSettingsExtended: the layout
' of DialogTableSettingsExtendedStatic's (same controls, DialogTableSettingsExtendedStatic.Designer.vb)
' plus what only this dialog has: the display-mode placeholder option and the performance tab.
Partial Class DialogTableSettingsExtended
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    'NOTE: El Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.BtnHELP = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOk = New System.Windows.Forms.Button
        Me.ChkUseShortFormat = New System.Windows.Forms.CheckBox
        Me.ChkUseShortFormatNoZeros = New System.Windows.Forms.CheckBox
        Me.ChkUseNonFormatedValues = New System.Windows.Forms.CheckBox
        Me.TabControl = New System.Windows.Forms.TabControl
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.ChkFrozenRows = New System.Windows.Forms.CheckBox
        Me.LabelFrozenRows = New System.Windows.Forms.Label
        Me.NUDFrozenRowsIndex = New System.Windows.Forms.NumericUpDown
        Me.LabelBlanksNewString = New System.Windows.Forms.Label
        Me.BlanksString = New System.Windows.Forms.TextBox
        Me.Label26 = New System.Windows.Forms.Label
        Me.Label25 = New System.Windows.Forms.Label
        Me.ChkOverrideCPHierarchyName = New System.Windows.Forms.CheckBox
        Me.ChkOverrideCPBlanks = New System.Windows.Forms.CheckBox
        Me.CheckBoxUseHierarchyCaption = New System.Windows.Forms.CheckBox
        Me.CheckBoxDoubleBlanksRows = New System.Windows.Forms.CheckBox
        Me.CheckBoxDoubleBlanksColumns = New System.Windows.Forms.CheckBox
        Me.ChkNOrmalPlusSubTotal = New System.Windows.Forms.CheckBox
        Me.ChkOverrideCpSettings = New System.Windows.Forms.CheckBox
        Me.TableSettingsText = New System.Windows.Forms.Label
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.gvColumnSizes = New System.Windows.Forms.DataGridView
        Me.Label1 = New System.Windows.Forms.Label
        Me.gvRowSizes = New System.Windows.Forms.DataGridView
        Me.Label2 = New System.Windows.Forms.Label
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.gridColors = New C1.Win.C1FlexGrid.C1FlexGridPrintable
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.ButtonClear = New System.Windows.Forms.Button
        Me.ButtonMoveDown = New System.Windows.Forms.Button
        Me.ButtonMoveUp = New System.Windows.Forms.Button
        Me.ButtonColors = New System.Windows.Forms.Button
        Me.TabPage12 = New System.Windows.Forms.TabPage
        Me.GridColorsColumns = New C1.Win.C1FlexGrid.C1FlexGridPrintable
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.ButtonClearColumns = New System.Windows.Forms.Button
        Me.ButtonMoveDownColumns = New System.Windows.Forms.Button
        Me.ButtonMoveUpColumns = New System.Windows.Forms.Button
        Me.ButtonColorsColumn = New System.Windows.Forms.Button
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.ButtonRangeAnalysisClear = New System.Windows.Forms.Button
        Me.LabelRangeAnalysisClear = New System.Windows.Forms.Label
        Me.TabPage5 = New System.Windows.Forms.TabPage
        Me.BtnRestrictionsUnChkALL = New System.Windows.Forms.Button
        Me.BtnRestrictionsChkALL = New System.Windows.Forms.Button
        Me.Label8 = New System.Windows.Forms.Label
        Me.ChkbShowMe = New System.Windows.Forms.CheckBox
        Me.ChkbHowMany = New System.Windows.Forms.CheckBox
        Me.ChkbAddFunction = New System.Windows.Forms.CheckBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.ButtonUnprotect = New System.Windows.Forms.Button
        Me.ButtonProtect = New System.Windows.Forms.Button
        Me.LabelConfirmP = New System.Windows.Forms.Label
        Me.TextBoxConfirmP = New System.Windows.Forms.TextBox
        Me.LabelNewP = New System.Windows.Forms.Label
        Me.TextBoxNewP = New System.Windows.Forms.TextBox
        Me.LabelP = New System.Windows.Forms.Label
        Me.TextBoxP = New System.Windows.Forms.TextBox
        Me.ChkbReplaceDimension = New System.Windows.Forms.CheckBox
        Me.ChkbAddRemoveMembers = New System.Windows.Forms.CheckBox
        Me.ChkbCreateMeasure = New System.Windows.Forms.CheckBox
        Me.ChkbOrganizeMembers = New System.Windows.Forms.CheckBox
        Me.ChkbDrillThrough = New System.Windows.Forms.CheckBox
        Me.LabelSetRestrictions = New System.Windows.Forms.Label
        Me.ChkbMoveToAxis = New System.Windows.Forms.CheckBox
        Me.ChkbPushAndReplace = New System.Windows.Forms.CheckBox
        Me.ChkbPushToFilter = New System.Windows.Forms.CheckBox
        Me.ChkbFilter = New System.Windows.Forms.CheckBox
        Me.ChkbDrillUp = New System.Windows.Forms.CheckBox
        Me.ChkbDrillDown = New System.Windows.Forms.CheckBox
        Me.ChkbIsolate = New System.Windows.Forms.CheckBox
        Me.ChkbRemove = New System.Windows.Forms.CheckBox
        Me.ChkbRemoveDimension = New System.Windows.Forms.CheckBox
        Me.ChkbAddDimension = New System.Windows.Forms.CheckBox
        Me.DialogSelectFont = New System.Windows.Forms.FontDialog
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.DialogSelectColor = New System.Windows.Forms.ColorDialog
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.TabPage7 = New System.Windows.Forms.TabPage
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.CheckBox2 = New System.Windows.Forms.CheckBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.CheckBox3 = New System.Windows.Forms.CheckBox
        Me.CheckBox4 = New System.Windows.Forms.CheckBox
        Me.CheckBox5 = New System.Windows.Forms.CheckBox
        Me.TabPage8 = New System.Windows.Forms.TabPage
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer
        Me.DataGridView1 = New System.Windows.Forms.DataGridView
        Me.Label10 = New System.Windows.Forms.Label
        Me.DataGridView2 = New System.Windows.Forms.DataGridView
        Me.Label11 = New System.Windows.Forms.Label
        Me.TabPage9 = New System.Windows.Forms.TabPage
        Me.C1FlexGridPrintable1 = New C1.Win.C1FlexGrid.C1FlexGridPrintable
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button4 = New System.Windows.Forms.Button
        Me.TabPage10 = New System.Windows.Forms.TabPage
        Me.Button5 = New System.Windows.Forms.Button
        Me.Label13 = New System.Windows.Forms.Label
        Me.TabPage11 = New System.Windows.Forms.TabPage
        Me.Label14 = New System.Windows.Forms.Label
        Me.CheckBox6 = New System.Windows.Forms.CheckBox
        Me.CheckBox7 = New System.Windows.Forms.CheckBox
        Me.CheckBox8 = New System.Windows.Forms.CheckBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.Label20 = New System.Windows.Forms.Label
        Me.Button6 = New System.Windows.Forms.Button
        Me.Button7 = New System.Windows.Forms.Button
        Me.Label21 = New System.Windows.Forms.Label
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.Label23 = New System.Windows.Forms.Label
        Me.TextBox3 = New System.Windows.Forms.TextBox
        Me.CheckBox9 = New System.Windows.Forms.CheckBox
        Me.CheckBox10 = New System.Windows.Forms.CheckBox
        Me.CheckBox11 = New System.Windows.Forms.CheckBox
        Me.CheckBox12 = New System.Windows.Forms.CheckBox
        Me.CheckBox13 = New System.Windows.Forms.CheckBox
        Me.Label24 = New System.Windows.Forms.Label
        Me.CheckBox14 = New System.Windows.Forms.CheckBox
        Me.CheckBox15 = New System.Windows.Forms.CheckBox
        Me.CheckBox16 = New System.Windows.Forms.CheckBox
        Me.CheckBox17 = New System.Windows.Forms.CheckBox
        Me.CheckBox18 = New System.Windows.Forms.CheckBox
        Me.CheckBox19 = New System.Windows.Forms.CheckBox
        Me.CheckBox20 = New System.Windows.Forms.CheckBox
        Me.CheckBox21 = New System.Windows.Forms.CheckBox
        Me.CheckBox22 = New System.Windows.Forms.CheckBox
        Me.CheckBox23 = New System.Windows.Forms.CheckBox
        Me.C1FlexGridPrintable2 = New C1.Win.C1FlexGrid.C1FlexGridPrintable
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.Button8 = New System.Windows.Forms.Button
        Me.Button9 = New System.Windows.Forms.Button
        Me.Button10 = New System.Windows.Forms.Button
        Me.Button11 = New System.Windows.Forms.Button
        Me.Label44 = New System.Windows.Forms.Label
        Me.ChkOverrideCPSubTotals = New System.Windows.Forms.CheckBox
        Me.ChkSubTotalsAtTheTop = New System.Windows.Forms.CheckBox
        Me.Panel1.SuspendLayout()
        Me.TabControl.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        CType(Me.NUDFrozenRowsIndex, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage1.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.gvColumnSizes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvRowSizes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage3.SuspendLayout()
        CType(Me.gridColors, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.TabPage12.SuspendLayout()
        CType(Me.GridColorsColumns, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel5.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage6 = New System.Windows.Forms.TabPage
        Me.ChkOverrideCPTresholds = New System.Windows.Forms.CheckBox
        Me.LabelRowTreshold = New System.Windows.Forms.Label
        Me.NumericRowTreshold = New System.Windows.Forms.NumericUpDown
        Me.LabelColumnTreshold = New System.Windows.Forms.Label
        Me.NumericColumnTreshold = New System.Windows.Forms.NumericUpDown
        Me.ChkSkipAutoSizeRows = New System.Windows.Forms.CheckBox
        Me.ChkSkipAutoSizeColumns = New System.Windows.Forms.CheckBox
        Me.ChkUseDMPlaceHolders = New System.Windows.Forms.CheckBox
        Me.TabPage6.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.TabPage7.SuspendLayout()
        Me.TabPage8.SuspendLayout()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage9.SuspendLayout()
        CType(Me.C1FlexGridPrintable1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        Me.TabPage10.SuspendLayout()
        Me.TabPage11.SuspendLayout()
        CType(Me.C1FlexGridPrintable2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Panel1.Controls.Add(Me.BtnHELP)
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Controls.Add(Me.btnOk)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 424)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(819, 58)
        Me.Panel1.TabIndex = 23
        '
        'BtnHELP
        '
        Me.BtnHELP.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnHELP.Location = New System.Drawing.Point(13, 15)
        Me.BtnHELP.Name = "BtnHELP"
        Me.BtnHELP.Size = New System.Drawing.Size(95, 31)
        Me.BtnHELP.TabIndex = 95
        Me.BtnHELP.Text = "Help"
        Me.BtnHELP.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(712, 15)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(95, 31)
        Me.btnCancel.TabIndex = 21
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Location = New System.Drawing.Point(592, 15)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(95, 31)
        Me.btnOk.TabIndex = 20
        Me.btnOk.Text = "OK"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'ChkUseShortFormat
        '
        Me.ChkUseShortFormat.Location = New System.Drawing.Point(20, 161)
        Me.ChkUseShortFormat.Name = "ChkUseShortFormat"
        Me.ChkUseShortFormat.Size = New System.Drawing.Size(417, 17)
        Me.ChkUseShortFormat.TabIndex = 26
        Me.ChkUseShortFormat.Text = "UseShortFormat "
        Me.ChkUseShortFormat.UseVisualStyleBackColor = True
        '
        'ChkUseShortFormatNoZeros
        '
        Me.ChkUseShortFormatNoZeros.Location = New System.Drawing.Point(20, 138)
        Me.ChkUseShortFormatNoZeros.Name = "ChkUseShortFormatNoZeros"
        Me.ChkUseShortFormatNoZeros.Size = New System.Drawing.Size(398, 17)
        Me.ChkUseShortFormatNoZeros.TabIndex = 25
        Me.ChkUseShortFormatNoZeros.Text = "UseShort Non Zeros"
        Me.ChkUseShortFormatNoZeros.UseVisualStyleBackColor = True
        '
        'ChkUseNonFormatedValues
        '
        Me.ChkUseNonFormatedValues.Location = New System.Drawing.Point(20, 115)
        Me.ChkUseNonFormatedValues.Name = "ChkUseNonFormatedValues"
        Me.ChkUseNonFormatedValues.Size = New System.Drawing.Size(398, 17)
        Me.ChkUseNonFormatedValues.TabIndex = 24
        Me.ChkUseNonFormatedValues.Text = "Use Non Formated Values for Normal view"
        Me.ChkUseNonFormatedValues.UseVisualStyleBackColor = True
        '
        'TabControl
        '
        Me.TabControl.Controls.Add(Me.TabPage2)
        Me.TabControl.Controls.Add(Me.TabPage1)
        Me.TabControl.Controls.Add(Me.TabPage3)
        Me.TabControl.Controls.Add(Me.TabPage12)
        Me.TabControl.Controls.Add(Me.TabPage4)
        Me.TabControl.Controls.Add(Me.TabPage5)
        Me.TabControl.Controls.Add(Me.TabPage6)
        Me.TabControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl.Location = New System.Drawing.Point(0, 0)
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedIndex = 0
        Me.TabControl.Size = New System.Drawing.Size(819, 424)
        Me.TabControl.TabIndex = 24
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Label44)
        Me.TabPage2.Controls.Add(Me.ChkUseDMPlaceHolders)
        Me.TabPage2.Controls.Add(Me.ChkOverrideCPSubTotals)
        Me.TabPage2.Controls.Add(Me.ChkSubTotalsAtTheTop)
        Me.TabPage2.Controls.Add(Me.ChkFrozenRows)
        Me.TabPage2.Controls.Add(Me.LabelFrozenRows)
        Me.TabPage2.Controls.Add(Me.NUDFrozenRowsIndex)
        Me.TabPage2.Controls.Add(Me.LabelBlanksNewString)
        Me.TabPage2.Controls.Add(Me.BlanksString)
        Me.TabPage2.Controls.Add(Me.Label26)
        Me.TabPage2.Controls.Add(Me.Label25)
        Me.TabPage2.Controls.Add(Me.ChkOverrideCPHierarchyName)
        Me.TabPage2.Controls.Add(Me.ChkOverrideCPBlanks)
        Me.TabPage2.Controls.Add(Me.CheckBoxUseHierarchyCaption)
        Me.TabPage2.Controls.Add(Me.CheckBoxDoubleBlanksRows)
        Me.TabPage2.Controls.Add(Me.CheckBoxDoubleBlanksColumns)
        Me.TabPage2.Controls.Add(Me.ChkNOrmalPlusSubTotal)
        Me.TabPage2.Controls.Add(Me.ChkOverrideCpSettings)
        Me.TabPage2.Controls.Add(Me.TableSettingsText)
        Me.TabPage2.Controls.Add(Me.ChkUseShortFormat)
        Me.TabPage2.Controls.Add(Me.ChkUseShortFormatNoZeros)
        Me.TabPage2.Controls.Add(Me.ChkUseNonFormatedValues)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(811, 398)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Table Settings"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'ChkFrozenRows
        '
        Me.ChkFrozenRows.Location = New System.Drawing.Point(401, 70)
        Me.ChkFrozenRows.Name = "ChkFrozenRows"
        Me.ChkFrozenRows.Size = New System.Drawing.Size(300, 17)
        Me.ChkFrozenRows.TabIndex = 111
        Me.ChkFrozenRows.Text = "Override CP hierarchy name"
        Me.ChkFrozenRows.UseVisualStyleBackColor = True
        '
        'LabelFrozenRows
        '
        Me.LabelFrozenRows.AutoSize = True
        Me.LabelFrozenRows.Location = New System.Drawing.Point(398, 96)
        Me.LabelFrozenRows.Name = "LabelFrozenRows"
        Me.LabelFrozenRows.Size = New System.Drawing.Size(142, 13)
        Me.LabelFrozenRows.TabIndex = 110
        Me.LabelFrozenRows.Text = "Frozen row headers columns"
        '
        'NUDFrozenRowsIndex
        '
        Me.NUDFrozenRowsIndex.Location = New System.Drawing.Point(679, 89)
        Me.NUDFrozenRowsIndex.Name = "NUDFrozenRowsIndex"
        Me.NUDFrozenRowsIndex.Size = New System.Drawing.Size(48, 20)
        Me.NUDFrozenRowsIndex.TabIndex = 109
        '
        'LabelBlanksNewString
        '
        Me.LabelBlanksNewString.AutoSize = True
        Me.LabelBlanksNewString.Location = New System.Drawing.Point(159, 285)
        Me.LabelBlanksNewString.Name = "LabelBlanksNewString"
        Me.LabelBlanksNewString.Size = New System.Drawing.Size(171, 13)
        Me.LabelBlanksNewString.TabIndex = 107
        Me.LabelBlanksNewString.Text = "New string to repalce with new line"
        '
        'BlanksString
        '
        Me.BlanksString.Location = New System.Drawing.Point(20, 282)
        Me.BlanksString.Name = "BlanksString"
        Me.BlanksString.Size = New System.Drawing.Size(101, 20)
        Me.BlanksString.TabIndex = 106
        '
        'Label26
        '
        Me.Label26.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Label26.Location = New System.Drawing.Point(17, 188)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(256, 2)
        Me.Label26.TabIndex = 103
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label25
        '
        Me.Label25.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Label25.Location = New System.Drawing.Point(17, 316)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(256, 2)
        Me.Label25.TabIndex = 102
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ChkOverrideCPHierarchyName
        '
        Me.ChkOverrideCPHierarchyName.Location = New System.Drawing.Point(20, 324)
        Me.ChkOverrideCPHierarchyName.Name = "ChkOverrideCPHierarchyName"
        Me.ChkOverrideCPHierarchyName.Size = New System.Drawing.Size(398, 17)
        Me.ChkOverrideCPHierarchyName.TabIndex = 68
        Me.ChkOverrideCPHierarchyName.Text = "Override CP hierarchy name"
        Me.ChkOverrideCPHierarchyName.UseVisualStyleBackColor = True
        '
        'ChkOverrideCPBlanks
        '
        Me.ChkOverrideCPBlanks.Location = New System.Drawing.Point(20, 198)
        Me.ChkOverrideCPBlanks.Name = "ChkOverrideCPBlanks"
        Me.ChkOverrideCPBlanks.Size = New System.Drawing.Size(398, 17)
        Me.ChkOverrideCPBlanks.TabIndex = 67
        Me.ChkOverrideCPBlanks.Text = "Override CP Blanks"
        Me.ChkOverrideCPBlanks.UseVisualStyleBackColor = True
        '
        'CheckBoxUseHierarchyCaption
        '
        Me.CheckBoxUseHierarchyCaption.Location = New System.Drawing.Point(20, 359)
        Me.CheckBoxUseHierarchyCaption.Name = "CheckBoxUseHierarchyCaption"
        Me.CheckBoxUseHierarchyCaption.Size = New System.Drawing.Size(398, 17)
        Me.CheckBoxUseHierarchyCaption.TabIndex = 66
        Me.CheckBoxUseHierarchyCaption.Text = "Use hierarchy caption instead unique name"
        Me.CheckBoxUseHierarchyCaption.UseVisualStyleBackColor = True
        '
        'CheckBoxDoubleBlanksRows
        '
        Me.CheckBoxDoubleBlanksRows.Location = New System.Drawing.Point(20, 257)
        Me.CheckBoxDoubleBlanksRows.Name = "CheckBoxDoubleBlanksRows"
        Me.CheckBoxDoubleBlanksRows.Size = New System.Drawing.Size(398, 17)
        Me.CheckBoxDoubleBlanksRows.TabIndex = 65
        Me.CheckBoxDoubleBlanksRows.Text = "Use double-space as forced line break in rows"
        Me.CheckBoxDoubleBlanksRows.UseVisualStyleBackColor = True
        '
        'CheckBoxDoubleBlanksColumns
        '
        Me.CheckBoxDoubleBlanksColumns.Location = New System.Drawing.Point(20, 234)
        Me.CheckBoxDoubleBlanksColumns.Name = "CheckBoxDoubleBlanksColumns"
        Me.CheckBoxDoubleBlanksColumns.Size = New System.Drawing.Size(398, 17)
        Me.CheckBoxDoubleBlanksColumns.TabIndex = 64
        Me.CheckBoxDoubleBlanksColumns.Text = "Use double-space as forced line break in columns"
        Me.CheckBoxDoubleBlanksColumns.UseVisualStyleBackColor = True
        '
        'ChkNOrmalPlusSubTotal
        '
        Me.ChkNOrmalPlusSubTotal.Location = New System.Drawing.Point(414, 257)
        Me.ChkNOrmalPlusSubTotal.Name = "ChkNOrmalPlusSubTotal"
        Me.ChkNOrmalPlusSubTotal.Size = New System.Drawing.Size(394, 17)
        Me.ChkNOrmalPlusSubTotal.TabIndex = 63
        Me.ChkNOrmalPlusSubTotal.Text = "Normal + SubTotal"
        Me.ChkNOrmalPlusSubTotal.UseVisualStyleBackColor = True
        '
        'ChkOverrideCpSettings
        '
        Me.ChkOverrideCpSettings.Location = New System.Drawing.Point(20, 70)
        Me.ChkOverrideCpSettings.Name = "ChkOverrideCpSettings"
        Me.ChkOverrideCpSettings.Size = New System.Drawing.Size(398, 17)
        Me.ChkOverrideCpSettings.TabIndex = 62
        Me.ChkOverrideCpSettings.Text = "Use Non Formated Values for Normal view"
        Me.ChkOverrideCpSettings.UseVisualStyleBackColor = True
        '
        'TableSettingsText
        '
        Me.TableSettingsText.Location = New System.Drawing.Point(17, 17)
        Me.TableSettingsText.Name = "TableSettingsText"
        Me.TableSettingsText.Size = New System.Drawing.Size(559, 38)
        Me.TableSettingsText.TabIndex = 61
        Me.TableSettingsText.Text = "Location"
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.White
        Me.TabPage1.Controls.Add(Me.SplitContainer1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(811, 398)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Column/row size"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.BackColor = System.Drawing.Color.White
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(3, 3)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.gvColumnSizes)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label1)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.gvRowSizes)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Label2)
        Me.SplitContainer1.Size = New System.Drawing.Size(805, 392)
        Me.SplitContainer1.SplitterDistance = 193
        Me.SplitContainer1.SplitterWidth = 8
        Me.SplitContainer1.TabIndex = 1
        '
        'gvColumnSizes
        '
        Me.gvColumnSizes.AllowUserToAddRows = False
        Me.gvColumnSizes.AllowUserToDeleteRows = False
        Me.gvColumnSizes.AllowUserToResizeRows = False
        Me.gvColumnSizes.BackgroundColor = System.Drawing.Color.White
        Me.gvColumnSizes.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.Navy
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.gvColumnSizes.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.gvColumnSizes.ColumnHeadersHeight = 22
        Me.gvColumnSizes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gvColumnSizes.Location = New System.Drawing.Point(0, 23)
        Me.gvColumnSizes.Name = "gvColumnSizes"
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.Navy
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.gvColumnSizes.RowHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.gvColumnSizes.RowHeadersWidth = 22
        Me.gvColumnSizes.RowTemplate.Height = 23
        Me.gvColumnSizes.Size = New System.Drawing.Size(805, 170)
        Me.gvColumnSizes.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(805, 23)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Colum widths"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'gvRowSizes
        '
        Me.gvRowSizes.AllowUserToAddRows = False
        Me.gvRowSizes.AllowUserToDeleteRows = False
        Me.gvRowSizes.AllowUserToResizeRows = False
        Me.gvRowSizes.BackgroundColor = System.Drawing.Color.White
        Me.gvRowSizes.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.gvRowSizes.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gvRowSizes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gvRowSizes.Location = New System.Drawing.Point(0, 23)
        Me.gvRowSizes.Name = "gvRowSizes"
        Me.gvRowSizes.RowTemplate.Height = 23
        Me.gvRowSizes.Size = New System.Drawing.Size(805, 168)
        Me.gvRowSizes.TabIndex = 1
        Me.gvRowSizes.Visible = False
        '
        'Label2
        '
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label2.Location = New System.Drawing.Point(0, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(805, 23)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Row heights"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.gridColors)
        Me.TabPage3.Controls.Add(Me.Panel2)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(811, 398)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Colors"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'gridColors
        '
        Me.gridColors.AllowAddNew = True
        Me.gridColors.ColumnInfo = "10,1,0,0,0,95,Columns:"
        Me.gridColors.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridColors.Location = New System.Drawing.Point(3, 3)
        Me.gridColors.Name = "gridColors"
        Me.gridColors.Rows.DefaultSize = 17
        Me.gridColors.ShowThemedHeaders = C1.Win.C1FlexGrid.ShowThemedHeadersEnum.Columns
        Me.gridColors.Size = New System.Drawing.Size(805, 325)
        Me.gridColors.TabIndex = 3
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.ButtonClear)
        Me.Panel2.Controls.Add(Me.ButtonMoveDown)
        Me.Panel2.Controls.Add(Me.ButtonMoveUp)
        Me.Panel2.Controls.Add(Me.ButtonColors)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(3, 328)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(805, 67)
        Me.Panel2.TabIndex = 2
        '
        'ButtonClear
        '
        Me.ButtonClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonClear.Location = New System.Drawing.Point(246, 17)
        Me.ButtonClear.Name = "ButtonClear"
        Me.ButtonClear.Size = New System.Drawing.Size(95, 31)
        Me.ButtonClear.TabIndex = 68
        Me.ButtonClear.Text = "Clear"
        Me.ButtonClear.UseVisualStyleBackColor = True
        '
        'ButtonMoveDown
        '
        Me.ButtonMoveDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonMoveDown.Location = New System.Drawing.Point(81, 36)
        Me.ButtonMoveDown.Name = "ButtonMoveDown"
        Me.ButtonMoveDown.Size = New System.Drawing.Size(140, 24)
        Me.ButtonMoveDown.TabIndex = 67
        Me.ButtonMoveDown.Text = "Move Down"
        Me.ButtonMoveDown.UseVisualStyleBackColor = True
        '
        'ButtonMoveUp
        '
        Me.ButtonMoveUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonMoveUp.Location = New System.Drawing.Point(81, 9)
        Me.ButtonMoveUp.Name = "ButtonMoveUp"
        Me.ButtonMoveUp.Size = New System.Drawing.Size(140, 24)
        Me.ButtonMoveUp.TabIndex = 66
        Me.ButtonMoveUp.Text = "Move Up"
        Me.ButtonMoveUp.UseVisualStyleBackColor = True
        '
        'ButtonColors
        '
        Me.ButtonColors.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonColors.Location = New System.Drawing.Point(585, 17)
        Me.ButtonColors.Name = "ButtonColors"
        Me.ButtonColors.Size = New System.Drawing.Size(95, 31)
        Me.ButtonColors.TabIndex = 65
        Me.ButtonColors.Text = "Add"
        Me.ButtonColors.UseVisualStyleBackColor = True
        '
        'TabPage12
        '
        Me.TabPage12.Controls.Add(Me.GridColorsColumns)
        Me.TabPage12.Controls.Add(Me.Panel5)
        Me.TabPage12.Location = New System.Drawing.Point(4, 22)
        Me.TabPage12.Name = "TabPage12"
        Me.TabPage12.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage12.Size = New System.Drawing.Size(811, 398)
        Me.TabPage12.TabIndex = 6
        Me.TabPage12.Text = "Colors Columns"
        Me.TabPage12.UseVisualStyleBackColor = True
        '
        'GridColorsColumns
        '
        Me.GridColorsColumns.AllowAddNew = True
        Me.GridColorsColumns.ColumnInfo = "10,1,0,0,0,95,Columns:"
        Me.GridColorsColumns.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridColorsColumns.Location = New System.Drawing.Point(3, 3)
        Me.GridColorsColumns.Name = "GridColorsColumns"
        Me.GridColorsColumns.Rows.DefaultSize = 17
        Me.GridColorsColumns.ShowThemedHeaders = C1.Win.C1FlexGrid.ShowThemedHeadersEnum.Columns
        Me.GridColorsColumns.Size = New System.Drawing.Size(805, 325)
        Me.GridColorsColumns.TabIndex = 3
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.ButtonClearColumns)
        Me.Panel5.Controls.Add(Me.ButtonMoveDownColumns)
        Me.Panel5.Controls.Add(Me.ButtonMoveUpColumns)
        Me.Panel5.Controls.Add(Me.ButtonColorsColumn)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel5.Location = New System.Drawing.Point(3, 328)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(805, 67)
        Me.Panel5.TabIndex = 2
        '
        'ButtonClearColumns
        '
        Me.ButtonClearColumns.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonClearColumns.Location = New System.Drawing.Point(246, 17)
        Me.ButtonClearColumns.Name = "ButtonClearColumns"
        Me.ButtonClearColumns.Size = New System.Drawing.Size(95, 31)
        Me.ButtonClearColumns.TabIndex = 68
        Me.ButtonClearColumns.Text = "Clear"
        Me.ButtonClearColumns.UseVisualStyleBackColor = True
        '
        'ButtonMoveDownColumns
        '
        Me.ButtonMoveDownColumns.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonMoveDownColumns.Location = New System.Drawing.Point(81, 36)
        Me.ButtonMoveDownColumns.Name = "ButtonMoveDownColumns"
        Me.ButtonMoveDownColumns.Size = New System.Drawing.Size(140, 24)
        Me.ButtonMoveDownColumns.TabIndex = 67
        Me.ButtonMoveDownColumns.Text = "Move Down"
        Me.ButtonMoveDownColumns.UseVisualStyleBackColor = True
        '
        'ButtonMoveUpColumns
        '
        Me.ButtonMoveUpColumns.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonMoveUpColumns.Location = New System.Drawing.Point(81, 9)
        Me.ButtonMoveUpColumns.Name = "ButtonMoveUpColumns"
        Me.ButtonMoveUpColumns.Size = New System.Drawing.Size(140, 24)
        Me.ButtonMoveUpColumns.TabIndex = 66
        Me.ButtonMoveUpColumns.Text = "Move Up"
        Me.ButtonMoveUpColumns.UseVisualStyleBackColor = True
        '
        'ButtonColorsColumn
        '
        Me.ButtonColorsColumn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonColorsColumn.Location = New System.Drawing.Point(585, 17)
        Me.ButtonColorsColumn.Name = "ButtonColorsColumn"
        Me.ButtonColorsColumn.Size = New System.Drawing.Size(95, 31)
        Me.ButtonColorsColumn.TabIndex = 65
        Me.ButtonColorsColumn.Text = "Add"
        Me.ButtonColorsColumn.UseVisualStyleBackColor = True
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.ButtonRangeAnalysisClear)
        Me.TabPage4.Controls.Add(Me.LabelRangeAnalysisClear)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(811, 398)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Analysis"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'ButtonRangeAnalysisClear
        '
        Me.ButtonRangeAnalysisClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonRangeAnalysisClear.Location = New System.Drawing.Point(426, 42)
        Me.ButtonRangeAnalysisClear.Name = "ButtonRangeAnalysisClear"
        Me.ButtonRangeAnalysisClear.Size = New System.Drawing.Size(95, 31)
        Me.ButtonRangeAnalysisClear.TabIndex = 69
        Me.ButtonRangeAnalysisClear.Text = "Clear"
        Me.ButtonRangeAnalysisClear.UseVisualStyleBackColor = True
        '
        'LabelRangeAnalysisClear
        '
        Me.LabelRangeAnalysisClear.Location = New System.Drawing.Point(20, 26)
        Me.LabelRangeAnalysisClear.Name = "LabelRangeAnalysisClear"
        Me.LabelRangeAnalysisClear.Size = New System.Drawing.Size(310, 38)
        Me.LabelRangeAnalysisClear.TabIndex = 63
        Me.LabelRangeAnalysisClear.Text = "Clear Range Analysis data on the table"
        '
        'ChkUseDMPlaceHolders
        '
        Me.ChkUseDMPlaceHolders.AutoSize = True
        Me.ChkUseDMPlaceHolders.Location = New System.Drawing.Point(401, 222)
        Me.ChkUseDMPlaceHolders.Name = "ChkUseDMPlaceHolders"
        Me.ChkUseDMPlaceHolders.Size = New System.Drawing.Size(398, 17)
        Me.ChkUseDMPlaceHolders.TabIndex = 115
        Me.ChkUseDMPlaceHolders.Text = "Use placeholders"
        Me.ChkUseDMPlaceHolders.UseVisualStyleBackColor = True
        '
        'TabPage6
        '
        Me.TabPage6.Controls.Add(Me.ChkOverrideCPTresholds)
        Me.TabPage6.Controls.Add(Me.LabelRowTreshold)
        Me.TabPage6.Controls.Add(Me.NumericRowTreshold)
        Me.TabPage6.Controls.Add(Me.LabelColumnTreshold)
        Me.TabPage6.Controls.Add(Me.NumericColumnTreshold)
        Me.TabPage6.Controls.Add(Me.ChkSkipAutoSizeRows)
        Me.TabPage6.Controls.Add(Me.ChkSkipAutoSizeColumns)
        Me.TabPage6.Location = New System.Drawing.Point(4, 22)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage6.Size = New System.Drawing.Size(811, 398)
        Me.TabPage6.TabIndex = 6
        Me.TabPage6.Text = "Performance"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'ChkOverrideCPTresholds
        '
        Me.ChkOverrideCPTresholds.Location = New System.Drawing.Point(20, 20)
        Me.ChkOverrideCPTresholds.Name = "ChkOverrideCPTresholds"
        Me.ChkOverrideCPTresholds.Size = New System.Drawing.Size(500, 17)
        Me.ChkOverrideCPTresholds.TabIndex = 0
        Me.ChkOverrideCPTresholds.Text = "Override treshold levels"
        Me.ChkOverrideCPTresholds.UseVisualStyleBackColor = True
        '
        'LabelRowTreshold
        '
        Me.LabelRowTreshold.Location = New System.Drawing.Point(40, 52)
        Me.LabelRowTreshold.Name = "LabelRowTreshold"
        Me.LabelRowTreshold.Size = New System.Drawing.Size(300, 17)
        Me.LabelRowTreshold.TabIndex = 1
        Me.LabelRowTreshold.Text = "Row treshold"
        '
        'NumericRowTreshold
        '
        Me.NumericRowTreshold.Location = New System.Drawing.Point(350, 50)
        Me.NumericRowTreshold.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.NumericRowTreshold.Name = "NumericRowTreshold"
        Me.NumericRowTreshold.Size = New System.Drawing.Size(90, 21)
        Me.NumericRowTreshold.TabIndex = 2
        '
        'LabelColumnTreshold
        '
        Me.LabelColumnTreshold.Location = New System.Drawing.Point(40, 82)
        Me.LabelColumnTreshold.Name = "LabelColumnTreshold"
        Me.LabelColumnTreshold.Size = New System.Drawing.Size(300, 17)
        Me.LabelColumnTreshold.TabIndex = 3
        Me.LabelColumnTreshold.Text = "Column treshold"
        '
        'NumericColumnTreshold
        '
        Me.NumericColumnTreshold.Location = New System.Drawing.Point(350, 80)
        Me.NumericColumnTreshold.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.NumericColumnTreshold.Name = "NumericColumnTreshold"
        Me.NumericColumnTreshold.Size = New System.Drawing.Size(90, 21)
        Me.NumericColumnTreshold.TabIndex = 4
        '
        'ChkSkipAutoSizeRows
        '
        Me.ChkSkipAutoSizeRows.Location = New System.Drawing.Point(20, 120)
        Me.ChkSkipAutoSizeRows.Name = "ChkSkipAutoSizeRows"
        Me.ChkSkipAutoSizeRows.Size = New System.Drawing.Size(500, 17)
        Me.ChkSkipAutoSizeRows.TabIndex = 5
        Me.ChkSkipAutoSizeRows.Text = "Skip row autosize"
        Me.ChkSkipAutoSizeRows.UseVisualStyleBackColor = True
        '
        'ChkSkipAutoSizeColumns
        '
        Me.ChkSkipAutoSizeColumns.Location = New System.Drawing.Point(20, 145)
        Me.ChkSkipAutoSizeColumns.Name = "ChkSkipAutoSizeColumns"
        Me.ChkSkipAutoSizeColumns.Size = New System.Drawing.Size(500, 17)
        Me.ChkSkipAutoSizeColumns.TabIndex = 6
        Me.ChkSkipAutoSizeColumns.Text = "Skip column autosize"
        Me.ChkSkipAutoSizeColumns.UseVisualStyleBackColor = True
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.BtnRestrictionsUnChkALL)
        Me.TabPage5.Controls.Add(Me.BtnRestrictionsChkALL)
        Me.TabPage5.Controls.Add(Me.Label8)
        Me.TabPage5.Controls.Add(Me.ChkbShowMe)
        Me.TabPage5.Controls.Add(Me.ChkbHowMany)
        Me.TabPage5.Controls.Add(Me.ChkbAddFunction)
        Me.TabPage5.Controls.Add(Me.Label7)
        Me.TabPage5.Controls.Add(Me.Label6)
        Me.TabPage5.Controls.Add(Me.Label5)
        Me.TabPage5.Controls.Add(Me.Label4)
        Me.TabPage5.Controls.Add(Me.Label3)
        Me.TabPage5.Controls.Add(Me.Label12)
        Me.TabPage5.Controls.Add(Me.ButtonUnprotect)
        Me.TabPage5.Controls.Add(Me.ButtonProtect)
        Me.TabPage5.Controls.Add(Me.LabelConfirmP)
        Me.TabPage5.Controls.Add(Me.TextBoxConfirmP)
        Me.TabPage5.Controls.Add(Me.LabelNewP)
        Me.TabPage5.Controls.Add(Me.TextBoxNewP)
        Me.TabPage5.Controls.Add(Me.LabelP)
        Me.TabPage5.Controls.Add(Me.TextBoxP)
        Me.TabPage5.Controls.Add(Me.ChkbReplaceDimension)
        Me.TabPage5.Controls.Add(Me.ChkbAddRemoveMembers)
        Me.TabPage5.Controls.Add(Me.ChkbCreateMeasure)
        Me.TabPage5.Controls.Add(Me.ChkbOrganizeMembers)
        Me.TabPage5.Controls.Add(Me.ChkbDrillThrough)
        Me.TabPage5.Controls.Add(Me.LabelSetRestrictions)
        Me.TabPage5.Controls.Add(Me.ChkbMoveToAxis)
        Me.TabPage5.Controls.Add(Me.ChkbPushAndReplace)
        Me.TabPage5.Controls.Add(Me.ChkbPushToFilter)
        Me.TabPage5.Controls.Add(Me.ChkbFilter)
        Me.TabPage5.Controls.Add(Me.ChkbDrillUp)
        Me.TabPage5.Controls.Add(Me.ChkbDrillDown)
        Me.TabPage5.Controls.Add(Me.ChkbIsolate)
        Me.TabPage5.Controls.Add(Me.ChkbRemove)
        Me.TabPage5.Controls.Add(Me.ChkbRemoveDimension)
        Me.TabPage5.Controls.Add(Me.ChkbAddDimension)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage5.Size = New System.Drawing.Size(811, 398)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Permissions"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'BtnRestrictionsUnChkALL
        '
        Me.BtnRestrictionsUnChkALL.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnRestrictionsUnChkALL.Location = New System.Drawing.Point(642, 307)
        Me.BtnRestrictionsUnChkALL.Name = "BtnRestrictionsUnChkALL"
        Me.BtnRestrictionsUnChkALL.Size = New System.Drawing.Size(140, 31)
        Me.BtnRestrictionsUnChkALL.TabIndex = 107
        Me.BtnRestrictionsUnChkALL.Text = "Uncheck All"
        Me.BtnRestrictionsUnChkALL.UseVisualStyleBackColor = True
        '
        'BtnRestrictionsChkALL
        '
        Me.BtnRestrictionsChkALL.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnRestrictionsChkALL.Location = New System.Drawing.Point(640, 265)
        Me.BtnRestrictionsChkALL.Name = "BtnRestrictionsChkALL"
        Me.BtnRestrictionsChkALL.Size = New System.Drawing.Size(140, 31)
        Me.BtnRestrictionsChkALL.TabIndex = 106
        Me.BtnRestrictionsChkALL.Text = "Check All"
        Me.BtnRestrictionsChkALL.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Label8.Location = New System.Drawing.Point(307, 294)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(256, 2)
        Me.Label8.TabIndex = 105
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ChkbShowMe
        '
        Me.ChkbShowMe.Location = New System.Drawing.Point(310, 355)
        Me.ChkbShowMe.Name = "ChkbShowMe"
        Me.ChkbShowMe.Size = New System.Drawing.Size(238, 20)
        Me.ChkbShowMe.TabIndex = 104
        Me.ChkbShowMe.Text = "Show Me"
        Me.ChkbShowMe.UseVisualStyleBackColor = True
        '
        'ChkbHowMany
        '
        Me.ChkbHowMany.Location = New System.Drawing.Point(310, 329)
        Me.ChkbHowMany.Name = "ChkbHowMany"
        Me.ChkbHowMany.Size = New System.Drawing.Size(238, 20)
        Me.ChkbHowMany.TabIndex = 103
        Me.ChkbHowMany.Text = "How Many"
        Me.ChkbHowMany.UseVisualStyleBackColor = True
        '
        'ChkbAddFunction
        '
        Me.ChkbAddFunction.Location = New System.Drawing.Point(310, 303)
        Me.ChkbAddFunction.Name = "ChkbAddFunction"
        Me.ChkbAddFunction.Size = New System.Drawing.Size(238, 20)
        Me.ChkbAddFunction.TabIndex = 102
        Me.ChkbAddFunction.Text = "Add MDX function"
        Me.ChkbAddFunction.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Label7.Location = New System.Drawing.Point(307, 192)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(256, 2)
        Me.Label7.TabIndex = 101
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Label6.Location = New System.Drawing.Point(307, 101)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(256, 2)
        Me.Label6.TabIndex = 100
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Label5.Location = New System.Drawing.Point(30, 101)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(256, 2)
        Me.Label5.TabIndex = 99
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Label4.Location = New System.Drawing.Point(30, 306)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(256, 2)
        Me.Label4.TabIndex = 98
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Label3.Location = New System.Drawing.Point(30, 248)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(256, 2)
        Me.Label3.TabIndex = 97
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Label12.Location = New System.Drawing.Point(30, 158)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(256, 2)
        Me.Label12.TabIndex = 96
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ButtonUnprotect
        '
        Me.ButtonUnprotect.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonUnprotect.Location = New System.Drawing.Point(642, 170)
        Me.ButtonUnprotect.Name = "ButtonUnprotect"
        Me.ButtonUnprotect.Size = New System.Drawing.Size(140, 31)
        Me.ButtonUnprotect.TabIndex = 95
        Me.ButtonUnprotect.Text = "Unprotect"
        Me.ButtonUnprotect.UseVisualStyleBackColor = True
        '
        'ButtonProtect
        '
        Me.ButtonProtect.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonProtect.Location = New System.Drawing.Point(642, 129)
        Me.ButtonProtect.Name = "ButtonProtect"
        Me.ButtonProtect.Size = New System.Drawing.Size(140, 31)
        Me.ButtonProtect.TabIndex = 94
        Me.ButtonProtect.Text = "Protect"
        Me.ButtonProtect.UseVisualStyleBackColor = True
        '
        'LabelConfirmP
        '
        Me.LabelConfirmP.AutoSize = True
        Me.LabelConfirmP.Location = New System.Drawing.Point(389, 72)
        Me.LabelConfirmP.Name = "LabelConfirmP"
        Me.LabelConfirmP.Size = New System.Drawing.Size(91, 13)
        Me.LabelConfirmP.TabIndex = 93
        Me.LabelConfirmP.Text = "Confirm Password"
        '
        'TextBoxConfirmP
        '
        Me.TextBoxConfirmP.Location = New System.Drawing.Point(608, 72)
        Me.TextBoxConfirmP.Name = "TextBoxConfirmP"
        Me.TextBoxConfirmP.Size = New System.Drawing.Size(172, 20)
        Me.TextBoxConfirmP.TabIndex = 92
        '
        'LabelNewP
        '
        Me.LabelNewP.AutoSize = True
        Me.LabelNewP.Location = New System.Drawing.Point(389, 45)
        Me.LabelNewP.Name = "LabelNewP"
        Me.LabelNewP.Size = New System.Drawing.Size(78, 13)
        Me.LabelNewP.TabIndex = 91
        Me.LabelNewP.Text = "New Password"
        '
        'TextBoxNewP
        '
        Me.TextBoxNewP.Location = New System.Drawing.Point(608, 45)
        Me.TextBoxNewP.Name = "TextBoxNewP"
        Me.TextBoxNewP.Size = New System.Drawing.Size(172, 20)
        Me.TextBoxNewP.TabIndex = 90
        '
        'LabelP
        '
        Me.LabelP.AutoSize = True
        Me.LabelP.Location = New System.Drawing.Point(369, 18)
        Me.LabelP.Name = "LabelP"
        Me.LabelP.Size = New System.Drawing.Size(53, 13)
        Me.LabelP.TabIndex = 89
        Me.LabelP.Text = "Password"
        '
        'TextBoxP
        '
        Me.TextBoxP.Location = New System.Drawing.Point(608, 15)
        Me.TextBoxP.Name = "TextBoxP"
        Me.TextBoxP.Size = New System.Drawing.Size(172, 20)
        Me.TextBoxP.TabIndex = 88
        '
        'ChkbReplaceDimension
        '
        Me.ChkbReplaceDimension.Location = New System.Drawing.Point(310, 244)
        Me.ChkbReplaceDimension.Name = "ChkbReplaceDimension"
        Me.ChkbReplaceDimension.Size = New System.Drawing.Size(238, 20)
        Me.ChkbReplaceDimension.TabIndex = 87
        Me.ChkbReplaceDimension.Text = "Replace dimension"
        Me.ChkbReplaceDimension.UseVisualStyleBackColor = True
        '
        'ChkbAddRemoveMembers
        '
        Me.ChkbAddRemoveMembers.Location = New System.Drawing.Point(33, 222)
        Me.ChkbAddRemoveMembers.Name = "ChkbAddRemoveMembers"
        Me.ChkbAddRemoveMembers.Size = New System.Drawing.Size(238, 20)
        Me.ChkbAddRemoveMembers.TabIndex = 86
        Me.ChkbAddRemoveMembers.Text = "Add-Remove members"
        Me.ChkbAddRemoveMembers.UseVisualStyleBackColor = True
        '
        'ChkbCreateMeasure
        '
        Me.ChkbCreateMeasure.Location = New System.Drawing.Point(33, 196)
        Me.ChkbCreateMeasure.Name = "ChkbCreateMeasure"
        Me.ChkbCreateMeasure.Size = New System.Drawing.Size(238, 20)
        Me.ChkbCreateMeasure.TabIndex = 85
        Me.ChkbCreateMeasure.Text = "Create Measure"
        Me.ChkbCreateMeasure.UseVisualStyleBackColor = True
        '
        'ChkbOrganizeMembers
        '
        Me.ChkbOrganizeMembers.Location = New System.Drawing.Point(33, 170)
        Me.ChkbOrganizeMembers.Name = "ChkbOrganizeMembers"
        Me.ChkbOrganizeMembers.Size = New System.Drawing.Size(238, 20)
        Me.ChkbOrganizeMembers.TabIndex = 84
        Me.ChkbOrganizeMembers.Text = "Organize Members"
        Me.ChkbOrganizeMembers.UseVisualStyleBackColor = True
        '
        'ChkbDrillThrough
        '
        Me.ChkbDrillThrough.Location = New System.Drawing.Point(310, 162)
        Me.ChkbDrillThrough.Name = "ChkbDrillThrough"
        Me.ChkbDrillThrough.Size = New System.Drawing.Size(238, 20)
        Me.ChkbDrillThrough.TabIndex = 83
        Me.ChkbDrillThrough.Text = "DrillThrough"
        Me.ChkbDrillThrough.UseVisualStyleBackColor = True
        '
        'LabelSetRestrictions
        '
        Me.LabelSetRestrictions.Location = New System.Drawing.Point(30, 39)
        Me.LabelSetRestrictions.Name = "LabelSetRestrictions"
        Me.LabelSetRestrictions.Size = New System.Drawing.Size(327, 53)
        Me.LabelSetRestrictions.TabIndex = 82
        Me.LabelSetRestrictions.Text = "Allowed operations:"
        '
        'ChkbMoveToAxis
        '
        Me.ChkbMoveToAxis.Location = New System.Drawing.Point(310, 267)
        Me.ChkbMoveToAxis.Name = "ChkbMoveToAxis"
        Me.ChkbMoveToAxis.Size = New System.Drawing.Size(238, 20)
        Me.ChkbMoveToAxis.TabIndex = 81
        Me.ChkbMoveToAxis.Text = "Move from one axis to another"
        Me.ChkbMoveToAxis.UseVisualStyleBackColor = True
        '
        'ChkbPushAndReplace
        '
        Me.ChkbPushAndReplace.Location = New System.Drawing.Point(310, 222)
        Me.ChkbPushAndReplace.Name = "ChkbPushAndReplace"
        Me.ChkbPushAndReplace.Size = New System.Drawing.Size(238, 20)
        Me.ChkbPushAndReplace.TabIndex = 80
        Me.ChkbPushAndReplace.Text = "Push to filter and replace"
        Me.ChkbPushAndReplace.UseVisualStyleBackColor = True
        '
        'ChkbPushToFilter
        '
        Me.ChkbPushToFilter.Location = New System.Drawing.Point(310, 196)
        Me.ChkbPushToFilter.Name = "ChkbPushToFilter"
        Me.ChkbPushToFilter.Size = New System.Drawing.Size(238, 20)
        Me.ChkbPushToFilter.TabIndex = 79
        Me.ChkbPushToFilter.Text = "Push to filter"
        Me.ChkbPushToFilter.UseVisualStyleBackColor = True
        '
        'ChkbFilter
        '
        Me.ChkbFilter.Location = New System.Drawing.Point(33, 318)
        Me.ChkbFilter.Name = "ChkbFilter"
        Me.ChkbFilter.Size = New System.Drawing.Size(238, 20)
        Me.ChkbFilter.TabIndex = 78
        Me.ChkbFilter.Text = "Filter operations"
        Me.ChkbFilter.UseVisualStyleBackColor = True
        '
        'ChkbDrillUp
        '
        Me.ChkbDrillUp.Location = New System.Drawing.Point(310, 136)
        Me.ChkbDrillUp.Name = "ChkbDrillUp"
        Me.ChkbDrillUp.Size = New System.Drawing.Size(238, 20)
        Me.ChkbDrillUp.TabIndex = 77
        Me.ChkbDrillUp.Text = "DrillUp"
        Me.ChkbDrillUp.UseVisualStyleBackColor = True
        '
        'ChkbDrillDown
        '
        Me.ChkbDrillDown.Location = New System.Drawing.Point(310, 110)
        Me.ChkbDrillDown.Name = "ChkbDrillDown"
        Me.ChkbDrillDown.Size = New System.Drawing.Size(238, 20)
        Me.ChkbDrillDown.TabIndex = 76
        Me.ChkbDrillDown.Text = "DrillDown"
        Me.ChkbDrillDown.UseVisualStyleBackColor = True
        '
        'ChkbIsolate
        '
        Me.ChkbIsolate.Location = New System.Drawing.Point(33, 132)
        Me.ChkbIsolate.Name = "ChkbIsolate"
        Me.ChkbIsolate.Size = New System.Drawing.Size(238, 20)
        Me.ChkbIsolate.TabIndex = 75
        Me.ChkbIsolate.Text = "Isolate member"
        Me.ChkbIsolate.UseVisualStyleBackColor = True
        '
        'ChkbRemove
        '
        Me.ChkbRemove.Location = New System.Drawing.Point(33, 106)
        Me.ChkbRemove.Name = "ChkbRemove"
        Me.ChkbRemove.Size = New System.Drawing.Size(238, 20)
        Me.ChkbRemove.TabIndex = 74
        Me.ChkbRemove.Text = "Remove member"
        Me.ChkbRemove.UseVisualStyleBackColor = True
        '
        'ChkbRemoveDimension
        '
        Me.ChkbRemoveDimension.Location = New System.Drawing.Point(33, 283)
        Me.ChkbRemoveDimension.Name = "ChkbRemoveDimension"
        Me.ChkbRemoveDimension.Size = New System.Drawing.Size(238, 20)
        Me.ChkbRemoveDimension.TabIndex = 73
        Me.ChkbRemoveDimension.Text = "Remove dimension"
        Me.ChkbRemoveDimension.UseVisualStyleBackColor = True
        '
        'ChkbAddDimension
        '
        Me.ChkbAddDimension.Location = New System.Drawing.Point(33, 257)
        Me.ChkbAddDimension.Name = "ChkbAddDimension"
        Me.ChkbAddDimension.Size = New System.Drawing.Size(238, 20)
        Me.ChkbAddDimension.TabIndex = 72
        Me.ChkbAddDimension.Text = "Add dimension"
        Me.ChkbAddDimension.UseVisualStyleBackColor = True
        '
        'ImageList16
        '
        Me.ImageList16.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImageList16Olap
        '
        Me.ImageList16Olap.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16Olap.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16Olap.TransparentColor = System.Drawing.Color.Transparent
        '
        'TabPage7
        '
        Me.TabPage7.Controls.Add(Me.CheckBox1)
        Me.TabPage7.Controls.Add(Me.CheckBox2)
        Me.TabPage7.Controls.Add(Me.Label9)
        Me.TabPage7.Controls.Add(Me.CheckBox3)
        Me.TabPage7.Controls.Add(Me.CheckBox4)
        Me.TabPage7.Controls.Add(Me.CheckBox5)
        Me.TabPage7.Location = New System.Drawing.Point(4, 22)
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage7.Size = New System.Drawing.Size(748, 382)
        Me.TabPage7.TabIndex = 1
        Me.TabPage7.Text = "Table Settings"
        Me.TabPage7.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.Location = New System.Drawing.Point(20, 285)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(398, 17)
        Me.CheckBox1.TabIndex = 63
        Me.CheckBox1.Text = "Normal + SubTotal"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'CheckBox2
        '
        Me.CheckBox2.Location = New System.Drawing.Point(20, 70)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(398, 17)
        Me.CheckBox2.TabIndex = 62
        Me.CheckBox2.Text = "Use Non Formated Values for Normal view"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(17, 17)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(559, 38)
        Me.Label9.TabIndex = 61
        Me.Label9.Text = "Location"
        '
        'CheckBox3
        '
        Me.CheckBox3.Location = New System.Drawing.Point(20, 161)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Size = New System.Drawing.Size(417, 17)
        Me.CheckBox3.TabIndex = 26
        Me.CheckBox3.Text = "UseShortFormat "
        Me.CheckBox3.UseVisualStyleBackColor = True
        '
        'CheckBox4
        '
        Me.CheckBox4.Location = New System.Drawing.Point(20, 138)
        Me.CheckBox4.Name = "CheckBox4"
        Me.CheckBox4.Size = New System.Drawing.Size(398, 17)
        Me.CheckBox4.TabIndex = 25
        Me.CheckBox4.Text = "UseShort Non Zeros"
        Me.CheckBox4.UseVisualStyleBackColor = True
        '
        'CheckBox5
        '
        Me.CheckBox5.Location = New System.Drawing.Point(20, 115)
        Me.CheckBox5.Name = "CheckBox5"
        Me.CheckBox5.Size = New System.Drawing.Size(398, 17)
        Me.CheckBox5.TabIndex = 24
        Me.CheckBox5.Text = "Use Non Formated Values for Normal view"
        Me.CheckBox5.UseVisualStyleBackColor = True
        '
        'TabPage8
        '
        Me.TabPage8.BackColor = System.Drawing.Color.White
        Me.TabPage8.Controls.Add(Me.SplitContainer2)
        Me.TabPage8.Location = New System.Drawing.Point(4, 22)
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage8.Size = New System.Drawing.Size(748, 382)
        Me.TabPage8.TabIndex = 0
        Me.TabPage8.Text = "Column/row size"
        Me.TabPage8.UseVisualStyleBackColor = True
        '
        'SplitContainer2
        '
        Me.SplitContainer2.BackColor = System.Drawing.Color.White
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(3, 3)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.DataGridView1)
        Me.SplitContainer2.Panel1.Controls.Add(Me.Label10)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.DataGridView2)
        Me.SplitContainer2.Panel2.Controls.Add(Me.Label11)
        Me.SplitContainer2.Size = New System.Drawing.Size(742, 376)
        Me.SplitContainer2.SplitterDistance = 186
        Me.SplitContainer2.SplitterWidth = 8
        Me.SplitContainer2.TabIndex = 1
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.BackgroundColor = System.Drawing.Color.White
        Me.DataGridView1.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.Navy
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.DataGridView1.ColumnHeadersHeight = 22
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView1.Location = New System.Drawing.Point(0, 23)
        Me.DataGridView1.Name = "DataGridView1"
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.Navy
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.RowHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.DataGridView1.RowHeadersWidth = 22
        Me.DataGridView1.RowTemplate.Height = 23
        Me.DataGridView1.Size = New System.Drawing.Size(742, 163)
        Me.DataGridView1.TabIndex = 0
        '
        'Label10
        '
        Me.Label10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label10.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label10.Location = New System.Drawing.Point(0, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(742, 23)
        Me.Label10.TabIndex = 1
        Me.Label10.Text = "Colum widths"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'DataGridView2
        '
        Me.DataGridView2.AllowUserToAddRows = False
        Me.DataGridView2.AllowUserToDeleteRows = False
        Me.DataGridView2.AllowUserToResizeRows = False
        Me.DataGridView2.BackgroundColor = System.Drawing.Color.White
        Me.DataGridView2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView2.Location = New System.Drawing.Point(0, 23)
        Me.DataGridView2.Name = "DataGridView2"
        Me.DataGridView2.RowTemplate.Height = 23
        Me.DataGridView2.Size = New System.Drawing.Size(742, 159)
        Me.DataGridView2.TabIndex = 1
        Me.DataGridView2.Visible = False
        '
        'Label11
        '
        Me.Label11.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label11.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label11.Location = New System.Drawing.Point(0, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(742, 23)
        Me.Label11.TabIndex = 2
        Me.Label11.Text = "Row heights"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TabPage9
        '
        Me.TabPage9.Controls.Add(Me.C1FlexGridPrintable1)
        Me.TabPage9.Controls.Add(Me.Panel3)
        Me.TabPage9.Location = New System.Drawing.Point(4, 22)
        Me.TabPage9.Name = "TabPage9"
        Me.TabPage9.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage9.Size = New System.Drawing.Size(748, 382)
        Me.TabPage9.TabIndex = 2
        Me.TabPage9.Text = "Colors"
        Me.TabPage9.UseVisualStyleBackColor = True
        '
        'C1FlexGridPrintable1
        '
        Me.C1FlexGridPrintable1.AllowAddNew = True
        Me.C1FlexGridPrintable1.ColumnInfo = "10,1,0,0,0,95,Columns:"
        Me.C1FlexGridPrintable1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1FlexGridPrintable1.Location = New System.Drawing.Point(3, 3)
        Me.C1FlexGridPrintable1.Name = "C1FlexGridPrintable1"
        Me.C1FlexGridPrintable1.Rows.DefaultSize = 17
        Me.C1FlexGridPrintable1.ShowThemedHeaders = C1.Win.C1FlexGrid.ShowThemedHeadersEnum.Columns
        Me.C1FlexGridPrintable1.Size = New System.Drawing.Size(742, 309)
        Me.C1FlexGridPrintable1.TabIndex = 3
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Button1)
        Me.Panel3.Controls.Add(Me.Button2)
        Me.Panel3.Controls.Add(Me.Button3)
        Me.Panel3.Controls.Add(Me.Button4)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(3, 312)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(742, 67)
        Me.Panel3.TabIndex = 2
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(183, 17)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(95, 31)
        Me.Button1.TabIndex = 68
        Me.Button1.Text = "Clear"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button2.Location = New System.Drawing.Point(18, 36)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(140, 24)
        Me.Button2.TabIndex = 67
        Me.Button2.Text = "Move Down"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button3.Location = New System.Drawing.Point(18, 9)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(140, 24)
        Me.Button3.TabIndex = 66
        Me.Button3.Text = "Move Up"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button4.Location = New System.Drawing.Point(522, 17)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(95, 31)
        Me.Button4.TabIndex = 65
        Me.Button4.Text = "Add"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'TabPage10
        '
        Me.TabPage10.Controls.Add(Me.Button5)
        Me.TabPage10.Controls.Add(Me.Label13)
        Me.TabPage10.Location = New System.Drawing.Point(4, 22)
        Me.TabPage10.Name = "TabPage10"
        Me.TabPage10.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage10.Size = New System.Drawing.Size(748, 382)
        Me.TabPage10.TabIndex = 3
        Me.TabPage10.Text = "Analysis"
        Me.TabPage10.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button5.Location = New System.Drawing.Point(363, 26)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(95, 31)
        Me.Button5.TabIndex = 69
        Me.Button5.Text = "Clear"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(20, 26)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(310, 38)
        Me.Label13.TabIndex = 63
        Me.Label13.Text = "Clear Range Analysis data on the table"
        '
        'TabPage11
        '
        Me.TabPage11.Controls.Add(Me.Label14)
        Me.TabPage11.Controls.Add(Me.CheckBox6)
        Me.TabPage11.Controls.Add(Me.CheckBox7)
        Me.TabPage11.Controls.Add(Me.CheckBox8)
        Me.TabPage11.Controls.Add(Me.Label15)
        Me.TabPage11.Controls.Add(Me.Label16)
        Me.TabPage11.Controls.Add(Me.Label17)
        Me.TabPage11.Controls.Add(Me.Label18)
        Me.TabPage11.Controls.Add(Me.Label19)
        Me.TabPage11.Controls.Add(Me.Label20)
        Me.TabPage11.Controls.Add(Me.Button6)
        Me.TabPage11.Controls.Add(Me.Button7)
        Me.TabPage11.Controls.Add(Me.Label21)
        Me.TabPage11.Controls.Add(Me.TextBox1)
        Me.TabPage11.Controls.Add(Me.Label22)
        Me.TabPage11.Controls.Add(Me.TextBox2)
        Me.TabPage11.Controls.Add(Me.Label23)
        Me.TabPage11.Controls.Add(Me.TextBox3)
        Me.TabPage11.Controls.Add(Me.CheckBox9)
        Me.TabPage11.Controls.Add(Me.CheckBox10)
        Me.TabPage11.Controls.Add(Me.CheckBox11)
        Me.TabPage11.Controls.Add(Me.CheckBox12)
        Me.TabPage11.Controls.Add(Me.CheckBox13)
        Me.TabPage11.Controls.Add(Me.Label24)
        Me.TabPage11.Controls.Add(Me.CheckBox14)
        Me.TabPage11.Controls.Add(Me.CheckBox15)
        Me.TabPage11.Controls.Add(Me.CheckBox16)
        Me.TabPage11.Controls.Add(Me.CheckBox17)
        Me.TabPage11.Controls.Add(Me.CheckBox18)
        Me.TabPage11.Controls.Add(Me.CheckBox19)
        Me.TabPage11.Controls.Add(Me.CheckBox20)
        Me.TabPage11.Controls.Add(Me.CheckBox21)
        Me.TabPage11.Controls.Add(Me.CheckBox22)
        Me.TabPage11.Controls.Add(Me.CheckBox23)
        Me.TabPage11.Location = New System.Drawing.Point(4, 22)
        Me.TabPage11.Name = "TabPage11"
        Me.TabPage11.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage11.Size = New System.Drawing.Size(748, 382)
        Me.TabPage11.TabIndex = 4
        Me.TabPage11.Text = "Permissions"
        Me.TabPage11.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Label14.Location = New System.Drawing.Point(307, 294)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(256, 2)
        Me.Label14.TabIndex = 105
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CheckBox6
        '
        Me.CheckBox6.Location = New System.Drawing.Point(310, 355)
        Me.CheckBox6.Name = "CheckBox6"
        Me.CheckBox6.Size = New System.Drawing.Size(238, 20)
        Me.CheckBox6.TabIndex = 104
        Me.CheckBox6.Text = "Show Me"
        Me.CheckBox6.UseVisualStyleBackColor = True
        '
        'CheckBox7
        '
        Me.CheckBox7.Location = New System.Drawing.Point(310, 329)
        Me.CheckBox7.Name = "CheckBox7"
        Me.CheckBox7.Size = New System.Drawing.Size(238, 20)
        Me.CheckBox7.TabIndex = 103
        Me.CheckBox7.Text = "How Many"
        Me.CheckBox7.UseVisualStyleBackColor = True
        '
        'CheckBox8
        '
        Me.CheckBox8.Location = New System.Drawing.Point(310, 303)
        Me.CheckBox8.Name = "CheckBox8"
        Me.CheckBox8.Size = New System.Drawing.Size(238, 20)
        Me.CheckBox8.TabIndex = 102
        Me.CheckBox8.Text = "Add MDX function"
        Me.CheckBox8.UseVisualStyleBackColor = True
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Label15.Location = New System.Drawing.Point(307, 192)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(256, 2)
        Me.Label15.TabIndex = 101
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label16
        '
        Me.Label16.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Label16.Location = New System.Drawing.Point(307, 101)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(256, 2)
        Me.Label16.TabIndex = 100
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label17
        '
        Me.Label17.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Label17.Location = New System.Drawing.Point(30, 101)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(256, 2)
        Me.Label17.TabIndex = 99
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label18
        '
        Me.Label18.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Label18.Location = New System.Drawing.Point(30, 306)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(256, 2)
        Me.Label18.TabIndex = 98
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label19
        '
        Me.Label19.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Label19.Location = New System.Drawing.Point(30, 248)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(256, 2)
        Me.Label19.TabIndex = 97
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label20
        '
        Me.Label20.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Label20.Location = New System.Drawing.Point(30, 158)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(256, 2)
        Me.Label20.TabIndex = 96
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Button6
        '
        Me.Button6.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button6.Location = New System.Drawing.Point(579, 140)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(140, 24)
        Me.Button6.TabIndex = 95
        Me.Button6.Text = "Unprotect"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'Button7
        '
        Me.Button7.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button7.Location = New System.Drawing.Point(579, 113)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(140, 24)
        Me.Button7.TabIndex = 94
        Me.Button7.Text = "Protect"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(389, 72)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(91, 13)
        Me.Label21.TabIndex = 93
        Me.Label21.Text = "Confirm Password"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(547, 72)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(172, 20)
        Me.TextBox1.TabIndex = 92
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(389, 45)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(78, 13)
        Me.Label22.TabIndex = 91
        Me.Label22.Text = "New Password"
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(547, 45)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(172, 20)
        Me.TextBox2.TabIndex = 90
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(369, 18)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(53, 13)
        Me.Label23.TabIndex = 89
        Me.Label23.Text = "Password"
        '
        'TextBox3
        '
        Me.TextBox3.Location = New System.Drawing.Point(547, 15)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(172, 20)
        Me.TextBox3.TabIndex = 88
        '
        'CheckBox9
        '
        Me.CheckBox9.Location = New System.Drawing.Point(310, 244)
        Me.CheckBox9.Name = "CheckBox9"
        Me.CheckBox9.Size = New System.Drawing.Size(238, 20)
        Me.CheckBox9.TabIndex = 87
        Me.CheckBox9.Text = "Replace dimension"
        Me.CheckBox9.UseVisualStyleBackColor = True
        '
        'CheckBox10
        '
        Me.CheckBox10.Location = New System.Drawing.Point(33, 222)
        Me.CheckBox10.Name = "CheckBox10"
        Me.CheckBox10.Size = New System.Drawing.Size(238, 20)
        Me.CheckBox10.TabIndex = 86
        Me.CheckBox10.Text = "Add-Remove members"
        Me.CheckBox10.UseVisualStyleBackColor = True
        '
        'CheckBox11
        '
        Me.CheckBox11.Location = New System.Drawing.Point(33, 196)
        Me.CheckBox11.Name = "CheckBox11"
        Me.CheckBox11.Size = New System.Drawing.Size(238, 20)
        Me.CheckBox11.TabIndex = 85
        Me.CheckBox11.Text = "Create Measure"
        Me.CheckBox11.UseVisualStyleBackColor = True
        '
        'CheckBox12
        '
        Me.CheckBox12.Location = New System.Drawing.Point(33, 170)
        Me.CheckBox12.Name = "CheckBox12"
        Me.CheckBox12.Size = New System.Drawing.Size(238, 20)
        Me.CheckBox12.TabIndex = 84
        Me.CheckBox12.Text = "Organize Members"
        Me.CheckBox12.UseVisualStyleBackColor = True
        '
        'CheckBox13
        '
        Me.CheckBox13.Location = New System.Drawing.Point(310, 162)
        Me.CheckBox13.Name = "CheckBox13"
        Me.CheckBox13.Size = New System.Drawing.Size(238, 20)
        Me.CheckBox13.TabIndex = 83
        Me.CheckBox13.Text = "DrillThrough"
        Me.CheckBox13.UseVisualStyleBackColor = True
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(30, 39)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(159, 38)
        Me.Label24.TabIndex = 82
        Me.Label24.Text = "Allowed operations:"
        '
        'CheckBox14
        '
        Me.CheckBox14.Location = New System.Drawing.Point(310, 267)
        Me.CheckBox14.Name = "CheckBox14"
        Me.CheckBox14.Size = New System.Drawing.Size(238, 20)
        Me.CheckBox14.TabIndex = 81
        Me.CheckBox14.Text = "Move from one axis to another"
        Me.CheckBox14.UseVisualStyleBackColor = True
        '
        'CheckBox15
        '
        Me.CheckBox15.Location = New System.Drawing.Point(310, 222)
        Me.CheckBox15.Name = "CheckBox15"
        Me.CheckBox15.Size = New System.Drawing.Size(238, 20)
        Me.CheckBox15.TabIndex = 80
        Me.CheckBox15.Text = "Push to filter and replace"
        Me.CheckBox15.UseVisualStyleBackColor = True
        '
        'CheckBox16
        '
        Me.CheckBox16.Location = New System.Drawing.Point(310, 196)
        Me.CheckBox16.Name = "CheckBox16"
        Me.CheckBox16.Size = New System.Drawing.Size(238, 20)
        Me.CheckBox16.TabIndex = 79
        Me.CheckBox16.Text = "Push to filter"
        Me.CheckBox16.UseVisualStyleBackColor = True
        '
        'CheckBox17
        '
        Me.CheckBox17.Location = New System.Drawing.Point(33, 318)
        Me.CheckBox17.Name = "CheckBox17"
        Me.CheckBox17.Size = New System.Drawing.Size(238, 20)
        Me.CheckBox17.TabIndex = 78
        Me.CheckBox17.Text = "Filter operations"
        Me.CheckBox17.UseVisualStyleBackColor = True
        '
        'CheckBox18
        '
        Me.CheckBox18.Location = New System.Drawing.Point(310, 136)
        Me.CheckBox18.Name = "CheckBox18"
        Me.CheckBox18.Size = New System.Drawing.Size(238, 20)
        Me.CheckBox18.TabIndex = 77
        Me.CheckBox18.Text = "DrillUp"
        Me.CheckBox18.UseVisualStyleBackColor = True
        '
        'CheckBox19
        '
        Me.CheckBox19.Location = New System.Drawing.Point(310, 110)
        Me.CheckBox19.Name = "CheckBox19"
        Me.CheckBox19.Size = New System.Drawing.Size(238, 20)
        Me.CheckBox19.TabIndex = 76
        Me.CheckBox19.Text = "DrillDown"
        Me.CheckBox19.UseVisualStyleBackColor = True
        '
        'CheckBox20
        '
        Me.CheckBox20.Location = New System.Drawing.Point(33, 132)
        Me.CheckBox20.Name = "CheckBox20"
        Me.CheckBox20.Size = New System.Drawing.Size(238, 20)
        Me.CheckBox20.TabIndex = 75
        Me.CheckBox20.Text = "Isolate member"
        Me.CheckBox20.UseVisualStyleBackColor = True
        '
        'CheckBox21
        '
        Me.CheckBox21.Location = New System.Drawing.Point(33, 106)
        Me.CheckBox21.Name = "CheckBox21"
        Me.CheckBox21.Size = New System.Drawing.Size(238, 20)
        Me.CheckBox21.TabIndex = 74
        Me.CheckBox21.Text = "Remove member"
        Me.CheckBox21.UseVisualStyleBackColor = True
        '
        'CheckBox22
        '
        Me.CheckBox22.Location = New System.Drawing.Point(33, 283)
        Me.CheckBox22.Name = "CheckBox22"
        Me.CheckBox22.Size = New System.Drawing.Size(238, 20)
        Me.CheckBox22.TabIndex = 73
        Me.CheckBox22.Text = "Remove dimension"
        Me.CheckBox22.UseVisualStyleBackColor = True
        '
        'CheckBox23
        '
        Me.CheckBox23.Location = New System.Drawing.Point(33, 257)
        Me.CheckBox23.Name = "CheckBox23"
        Me.CheckBox23.Size = New System.Drawing.Size(238, 20)
        Me.CheckBox23.TabIndex = 72
        Me.CheckBox23.Text = "Add dimension"
        Me.CheckBox23.UseVisualStyleBackColor = True
        '
        'C1FlexGridPrintable2
        '
        Me.C1FlexGridPrintable2.AllowAddNew = True
        Me.C1FlexGridPrintable2.ColumnInfo = "10,1,0,0,0,95,Columns:"
        Me.C1FlexGridPrintable2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1FlexGridPrintable2.Location = New System.Drawing.Point(3, 3)
        Me.C1FlexGridPrintable2.Name = "C1FlexGridPrintable2"
        Me.C1FlexGridPrintable2.Rows.DefaultSize = 17
        Me.C1FlexGridPrintable2.ShowThemedHeaders = C1.Win.C1FlexGrid.ShowThemedHeadersEnum.Columns
        Me.C1FlexGridPrintable2.Size = New System.Drawing.Size(742, 309)
        Me.C1FlexGridPrintable2.TabIndex = 3
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.Button8)
        Me.Panel4.Controls.Add(Me.Button9)
        Me.Panel4.Controls.Add(Me.Button10)
        Me.Panel4.Controls.Add(Me.Button11)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel4.Location = New System.Drawing.Point(3, 312)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(742, 67)
        Me.Panel4.TabIndex = 2
        '
        'Button8
        '
        Me.Button8.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button8.Location = New System.Drawing.Point(183, 17)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(95, 31)
        Me.Button8.TabIndex = 68
        Me.Button8.Text = "Clear"
        Me.Button8.UseVisualStyleBackColor = True
        '
        'Button9
        '
        Me.Button9.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button9.Location = New System.Drawing.Point(18, 36)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(140, 24)
        Me.Button9.TabIndex = 67
        Me.Button9.Text = "Move Down"
        Me.Button9.UseVisualStyleBackColor = True
        '
        'Button10
        '
        Me.Button10.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button10.Location = New System.Drawing.Point(18, 9)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(140, 24)
        Me.Button10.TabIndex = 66
        Me.Button10.Text = "Move Up"
        Me.Button10.UseVisualStyleBackColor = True
        '
        'Button11
        '
        Me.Button11.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button11.Location = New System.Drawing.Point(522, 17)
        Me.Button11.Name = "Button11"
        Me.Button11.Size = New System.Drawing.Size(95, 31)
        Me.Button11.TabIndex = 65
        Me.Button11.Text = "Add"
        Me.Button11.UseVisualStyleBackColor = True
        '
        'Label44
        '
        Me.Label44.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Label44.Location = New System.Drawing.Point(398, 140)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(256, 2)
        Me.Label44.TabIndex = 116
        Me.Label44.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ChkOverrideCPSubTotals
        '
        Me.ChkOverrideCPSubTotals.Location = New System.Drawing.Point(401, 150)
        Me.ChkOverrideCPSubTotals.Name = "ChkOverrideCPSubTotals"
        Me.ChkOverrideCPSubTotals.Size = New System.Drawing.Size(398, 17)
        Me.ChkOverrideCPSubTotals.TabIndex = 115
        Me.ChkOverrideCPSubTotals.Text = "Override CP SubTotals"
        Me.ChkOverrideCPSubTotals.UseVisualStyleBackColor = True
        '
        'ChkSubTotalsAtTheTop
        '
        Me.ChkSubTotalsAtTheTop.Location = New System.Drawing.Point(401, 186)
        Me.ChkSubTotalsAtTheTop.Name = "ChkSubTotalsAtTheTop"
        Me.ChkSubTotalsAtTheTop.Size = New System.Drawing.Size(398, 17)
        Me.ChkSubTotalsAtTheTop.TabIndex = 114
        Me.ChkSubTotalsAtTheTop.Text = "SubTotalsAtTheTop"
        Me.ChkSubTotalsAtTheTop.UseVisualStyleBackColor = True
        '
        'DialogTableSettingsExtendedStatic
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(819, 482)
        Me.ControlBox = False
        Me.Controls.Add(Me.TabControl)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "DialogTableSettingsExtended"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "DialogTableSettingsExtended"
        Me.Panel1.ResumeLayout(False)
        Me.TabControl.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        CType(Me.NUDFrozenRowsIndex, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.gvColumnSizes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvRowSizes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage3.ResumeLayout(False)
        CType(Me.gridColors, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.TabPage12.ResumeLayout(False)
        CType(Me.GridColorsColumns, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel5.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage6.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        Me.TabPage7.ResumeLayout(False)
        Me.TabPage8.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.ResumeLayout(False)
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage9.ResumeLayout(False)
        CType(Me.C1FlexGridPrintable1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.TabPage10.ResumeLayout(False)
        Me.TabPage11.ResumeLayout(False)
        Me.TabPage11.PerformLayout()
        CType(Me.C1FlexGridPrintable2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel4.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
