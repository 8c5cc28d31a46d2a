Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Forms.FormBase

Namespace Controls.MSOlap80.InteropAdomd
Partial Class FormOlapInnerFunctionSelector
    Inherits DialogPopupBaseNoTab


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormOlapInnerFunctionSelector))
        Me.ComboBoxFunction = New System.Windows.Forms.ComboBox
        Me.txtValue = New C1.Win.C1Input.C1NumericEdit
        Me.txtName = New System.Windows.Forms.TextBox
        Me.LabelName = New System.Windows.Forms.Label
        Me.checkHierarchy = New System.Windows.Forms.CheckBox
        Me.LabelValue = New System.Windows.Forms.Label
        Me.checkDescending = New System.Windows.Forms.CheckBox
        Me.checkAscending = New System.Windows.Forms.CheckBox
        Me.cmbCondition = New System.Windows.Forms.ComboBox
        Me.LabelCondition = New System.Windows.Forms.Label
        Me.LabelMeasure = New System.Windows.Forms.Label
        Me.LabelApply = New System.Windows.Forms.Label
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.ButtonSelectMeasure = New System.Windows.Forms.Button
        Me.TextBoxMeasure = New System.Windows.Forms.TextBox
        Me.ButtonRemoveMembers = New System.Windows.Forms.Button
        Me.ButtonAddMembers = New System.Windows.Forms.Button
        Me.GridMembers = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.LabelMembers = New System.Windows.Forms.Label
        Me.checkOrderByKey = New System.Windows.Forms.CheckBox
        Me.rb_preserve_none = New System.Windows.Forms.RadioButton
        Me.rb_preserve_parent = New System.Windows.Forms.RadioButton
        Me.rb_preserve_all = New System.Windows.Forms.RadioButton
        Me.rbEndWith = New System.Windows.Forms.RadioButton
        Me.rbContains = New System.Windows.Forms.RadioButton
        Me.rbStartsWith = New System.Windows.Forms.RadioButton
        Me.rbSmallerThen = New System.Windows.Forms.RadioButton
        Me.rbGreatherThen = New System.Windows.Forms.RadioButton
        Me.rbEqual = New System.Windows.Forms.RadioButton
        Me.TextBoxTextCondition = New System.Windows.Forms.TextBox
        Me.CheckBoxTextCondition = New System.Windows.Forms.CheckBox
        Me.rbGreaterOrEqual = New System.Windows.Forms.RadioButton
        Me.rbSmallerOrEqual = New System.Windows.Forms.RadioButton
        Me.CheckBoxCaseSensitive = New System.Windows.Forms.CheckBox
        Me.ButtonAddFromClipboard = New System.Windows.Forms.Button
        Me.PanelBottom.SuspendLayout()
        CType(Me.txtValue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridMembers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.BackColor1 = System.Drawing.Color.White
        Me.PanelTop.BackColor2 = System.Drawing.Color.White
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.None
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 486, 50)
        Me.PanelTop.PanelText = "This dialog lets you apply external function on the whole data set on a single ax" & _
            "is (rows or columns)"
        Me.PanelTop.Size = New System.Drawing.Size(486, 50)
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 399)
        Me.PanelBottom.Size = New System.Drawing.Size(486, 40)
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(378, 7)
        '
        'ButtonOk
        '
        Me.ButtonOk.Location = New System.Drawing.Point(273, 7)
        '
        'ComboBoxFunction
        '
        Me.ComboBoxFunction.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxFunction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxFunction.Items.AddRange(New Object() {"TopCount", "TopPercent", "TopSum", "BottomCount", "BottomPercent", "BottomSum", "Head", "Tail", "Order", "Filter"})
        Me.ComboBoxFunction.Location = New System.Drawing.Point(7, 76)
        Me.ComboBoxFunction.Name = "ComboBoxFunction"
        Me.ComboBoxFunction.Size = New System.Drawing.Size(465, 21)
        Me.ComboBoxFunction.TabIndex = 64
        '
        'txtValue
        '
        Me.txtValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtValue.BorderColor = System.Drawing.Color.FromArgb(CType(CType(177, Byte), Integer), CType(CType(187, Byte), Integer), CType(CType(198, Byte), Integer))
        Me.txtValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtValue.Calculator.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtValue.Calculator.VisualStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        Me.txtValue.Calculator.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        Me.txtValue.DataType = GetType(Double)
        Me.txtValue.FormatType = C1.Win.C1Input.FormatTypeEnum.CustomFormat
        Me.txtValue.Location = New System.Drawing.Point(8, 317)
        Me.txtValue.Name = "txtValue"
        Me.txtValue.Size = New System.Drawing.Size(360, 19)
        Me.txtValue.TabIndex = 63
        Me.txtValue.Tag = Nothing
        Me.txtValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtValue.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'txtName
        '
        Me.txtName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtName.Location = New System.Drawing.Point(8, 75)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(465, 21)
        Me.txtName.TabIndex = 61
        Me.txtName.Visible = False
        '
        'LabelName
        '
        Me.LabelName.Location = New System.Drawing.Point(8, 56)
        Me.LabelName.Name = "LabelName"
        Me.LabelName.Size = New System.Drawing.Size(48, 16)
        Me.LabelName.TabIndex = 60
        Me.LabelName.Text = "Name"
        Me.LabelName.Visible = False
        '
        'checkHierarchy
        '
        Me.checkHierarchy.Location = New System.Drawing.Point(18, 342)
        Me.checkHierarchy.Name = "checkHierarchy"
        Me.checkHierarchy.Size = New System.Drawing.Size(136, 16)
        Me.checkHierarchy.TabIndex = 58
        Me.checkHierarchy.Text = "Hierarchycal"
        Me.checkHierarchy.Visible = False
        '
        'LabelValue
        '
        Me.LabelValue.Location = New System.Drawing.Point(7, 317)
        Me.LabelValue.Name = "LabelValue"
        Me.LabelValue.Size = New System.Drawing.Size(80, 16)
        Me.LabelValue.TabIndex = 57
        Me.LabelValue.Text = "with value..."
        '
        'checkDescending
        '
        Me.checkDescending.AutoSize = True
        Me.checkDescending.Checked = True
        Me.checkDescending.CheckState = System.Windows.Forms.CheckState.Checked
        Me.checkDescending.Location = New System.Drawing.Point(213, 293)
        Me.checkDescending.Name = "checkDescending"
        Me.checkDescending.Size = New System.Drawing.Size(52, 17)
        Me.checkDescending.TabIndex = 56
        Me.checkDescending.Text = "DESC"
        Me.checkDescending.Visible = False
        '
        'checkAscending
        '
        Me.checkAscending.AutoSize = True
        Me.checkAscending.Location = New System.Drawing.Point(18, 293)
        Me.checkAscending.Name = "checkAscending"
        Me.checkAscending.Size = New System.Drawing.Size(46, 17)
        Me.checkAscending.TabIndex = 55
        Me.checkAscending.Text = "ASC"
        Me.checkAscending.Visible = False
        '
        'cmbCondition
        '
        Me.cmbCondition.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbCondition.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCondition.Location = New System.Drawing.Point(7, 290)
        Me.cmbCondition.Name = "cmbCondition"
        Me.cmbCondition.Size = New System.Drawing.Size(361, 21)
        Me.cmbCondition.TabIndex = 54
        Me.cmbCondition.Visible = False
        '
        'LabelCondition
        '
        Me.LabelCondition.Location = New System.Drawing.Point(7, 266)
        Me.LabelCondition.Name = "LabelCondition"
        Me.LabelCondition.Size = New System.Drawing.Size(80, 16)
        Me.LabelCondition.TabIndex = 53
        Me.LabelCondition.Text = "condition..."
        '
        'LabelMeasure
        '
        Me.LabelMeasure.Location = New System.Drawing.Point(7, 101)
        Me.LabelMeasure.Name = "LabelMeasure"
        Me.LabelMeasure.Size = New System.Drawing.Size(80, 16)
        Me.LabelMeasure.TabIndex = 51
        Me.LabelMeasure.Text = "On measure..."
        '
        'LabelApply
        '
        Me.LabelApply.Location = New System.Drawing.Point(7, 57)
        Me.LabelApply.Name = "LabelApply"
        Me.LabelApply.Size = New System.Drawing.Size(136, 16)
        Me.LabelApply.TabIndex = 50
        Me.LabelApply.Text = "Apply this function"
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
        'ButtonSelectMeasure
        '
        Me.ButtonSelectMeasure.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSelectMeasure.Location = New System.Drawing.Point(385, 122)
        Me.ButtonSelectMeasure.Name = "ButtonSelectMeasure"
        Me.ButtonSelectMeasure.Size = New System.Drawing.Size(88, 23)
        Me.ButtonSelectMeasure.TabIndex = 65
        Me.ButtonSelectMeasure.Text = "Select..."
        Me.ButtonSelectMeasure.UseVisualStyleBackColor = True
        Me.ButtonSelectMeasure.Visible = False
        '
        'TextBoxMeasure
        '
        Me.TextBoxMeasure.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxMeasure.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.TextBoxMeasure.Location = New System.Drawing.Point(7, 124)
        Me.TextBoxMeasure.Name = "TextBoxMeasure"
        Me.TextBoxMeasure.ReadOnly = True
        Me.TextBoxMeasure.Size = New System.Drawing.Size(360, 21)
        Me.TextBoxMeasure.TabIndex = 66
        Me.TextBoxMeasure.Visible = False
        '
        'ButtonRemoveMembers
        '
        Me.ButtonRemoveMembers.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonRemoveMembers.Enabled = False
        Me.ButtonRemoveMembers.ForeColor = System.Drawing.Color.Red
        Me.ButtonRemoveMembers.Location = New System.Drawing.Point(382, 233)
        Me.ButtonRemoveMembers.Name = "ButtonRemoveMembers"
        Me.ButtonRemoveMembers.Size = New System.Drawing.Size(91, 24)
        Me.ButtonRemoveMembers.TabIndex = 74
        Me.ButtonRemoveMembers.Text = "Remove"
        Me.ButtonRemoveMembers.UseVisualStyleBackColor = True
        '
        'ButtonAddMembers
        '
        Me.ButtonAddMembers.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonAddMembers.Location = New System.Drawing.Point(382, 170)
        Me.ButtonAddMembers.Name = "ButtonAddMembers"
        Me.ButtonAddMembers.Size = New System.Drawing.Size(91, 25)
        Me.ButtonAddMembers.TabIndex = 73
        Me.ButtonAddMembers.Text = "Add"
        Me.ButtonAddMembers.UseVisualStyleBackColor = True
        '
        'GridMembers
        '
        Me.GridMembers.AllowEditing = False
        Me.GridMembers.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.GridMembers.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridMembers.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D
        Me.GridMembers.ColumnInfo = "0,0,0,0,0,90,Columns:"
        Me.GridMembers.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.GridMembers.Location = New System.Drawing.Point(8, 170)
        Me.GridMembers.Name = "GridMembers"
        Me.GridMembers.Rows.Count = 0
        Me.GridMembers.Rows.DefaultSize = 20
        Me.GridMembers.Rows.Fixed = 0
        Me.GridMembers.Size = New System.Drawing.Size(360, 90)
        Me.GridMembers.StyleInfo = resources.GetString("GridMembers.StyleInfo")
        Me.GridMembers.TabIndex = 72
        '
        'LabelMembers
        '
        Me.LabelMembers.AutoSize = True
        Me.LabelMembers.Location = New System.Drawing.Point(10, 152)
        Me.LabelMembers.Name = "LabelMembers"
        Me.LabelMembers.Size = New System.Drawing.Size(83, 13)
        Me.LabelMembers.TabIndex = 71
        Me.LabelMembers.Text = "and members..."
        '
        'checkOrderByKey
        '
        Me.checkOrderByKey.Location = New System.Drawing.Point(213, 342)
        Me.checkOrderByKey.Name = "checkOrderByKey"
        Me.checkOrderByKey.Size = New System.Drawing.Size(136, 16)
        Me.checkOrderByKey.TabIndex = 75
        Me.checkOrderByKey.Text = "Order by key"
        Me.checkOrderByKey.Visible = False
        '
        'rb_preserve_none
        '
        Me.rb_preserve_none.AutoSize = True
        Me.rb_preserve_none.Location = New System.Drawing.Point(80, 294)
        Me.rb_preserve_none.Name = "rb_preserve_none"
        Me.rb_preserve_none.Size = New System.Drawing.Size(49, 17)
        Me.rb_preserve_none.TabIndex = 76
        Me.rb_preserve_none.TabStop = True
        Me.rb_preserve_none.Text = "none"
        Me.rb_preserve_none.UseVisualStyleBackColor = True
        '
        'rb_preserve_parent
        '
        Me.rb_preserve_parent.AutoSize = True
        Me.rb_preserve_parent.Location = New System.Drawing.Point(80, 324)
        Me.rb_preserve_parent.Name = "rb_preserve_parent"
        Me.rb_preserve_parent.Size = New System.Drawing.Size(57, 17)
        Me.rb_preserve_parent.TabIndex = 77
        Me.rb_preserve_parent.TabStop = True
        Me.rb_preserve_parent.Text = "parent"
        Me.rb_preserve_parent.UseVisualStyleBackColor = True
        '
        'rb_preserve_all
        '
        Me.rb_preserve_all.AutoSize = True
        Me.rb_preserve_all.Location = New System.Drawing.Point(80, 351)
        Me.rb_preserve_all.Name = "rb_preserve_all"
        Me.rb_preserve_all.Size = New System.Drawing.Size(35, 17)
        Me.rb_preserve_all.TabIndex = 78
        Me.rb_preserve_all.TabStop = True
        Me.rb_preserve_all.Text = "all"
        Me.rb_preserve_all.UseVisualStyleBackColor = True
        '
        'rbEndWith
        '
        Me.rbEndWith.AutoSize = True
        Me.rbEndWith.Location = New System.Drawing.Point(119, 358)
        Me.rbEndWith.Name = "rbEndWith"
        Me.rbEndWith.Size = New System.Drawing.Size(69, 17)
        Me.rbEndWith.TabIndex = 81
        Me.rbEndWith.TabStop = True
        Me.rbEndWith.Text = "... ... ..x"
        Me.rbEndWith.UseVisualStyleBackColor = True
        '
        'rbContains
        '
        Me.rbContains.AutoSize = True
        Me.rbContains.Location = New System.Drawing.Point(119, 341)
        Me.rbContains.Name = "rbContains"
        Me.rbContains.Size = New System.Drawing.Size(69, 17)
        Me.rbContains.TabIndex = 80
        Me.rbContains.TabStop = True
        Me.rbContains.Text = "... .x. ..."
        Me.rbContains.UseVisualStyleBackColor = True
        '
        'rbStartsWith
        '
        Me.rbStartsWith.AutoSize = True
        Me.rbStartsWith.Location = New System.Drawing.Point(119, 324)
        Me.rbStartsWith.Name = "rbStartsWith"
        Me.rbStartsWith.Size = New System.Drawing.Size(69, 17)
        Me.rbStartsWith.TabIndex = 79
        Me.rbStartsWith.TabStop = True
        Me.rbStartsWith.Text = "x.. ... ..."
        Me.rbStartsWith.UseVisualStyleBackColor = True
        '
        'rbSmallerThen
        '
        Me.rbSmallerThen.AutoSize = True
        Me.rbSmallerThen.Location = New System.Drawing.Point(229, 358)
        Me.rbSmallerThen.Name = "rbSmallerThen"
        Me.rbSmallerThen.Size = New System.Drawing.Size(57, 17)
        Me.rbSmallerThen.TabIndex = 84
        Me.rbSmallerThen.TabStop = True
        Me.rbSmallerThen.Text = "... < x"
        Me.rbSmallerThen.UseVisualStyleBackColor = True
        '
        'rbGreatherThen
        '
        Me.rbGreatherThen.AutoSize = True
        Me.rbGreatherThen.Location = New System.Drawing.Point(229, 324)
        Me.rbGreatherThen.Name = "rbGreatherThen"
        Me.rbGreatherThen.Size = New System.Drawing.Size(57, 17)
        Me.rbGreatherThen.TabIndex = 83
        Me.rbGreatherThen.TabStop = True
        Me.rbGreatherThen.Text = "... > x"
        Me.rbGreatherThen.UseVisualStyleBackColor = True
        '
        'rbEqual
        '
        Me.rbEqual.AutoSize = True
        Me.rbEqual.Location = New System.Drawing.Point(119, 374)
        Me.rbEqual.Name = "rbEqual"
        Me.rbEqual.Size = New System.Drawing.Size(57, 17)
        Me.rbEqual.TabIndex = 82
        Me.rbEqual.TabStop = True
        Me.rbEqual.Text = "... = x"
        Me.rbEqual.UseVisualStyleBackColor = True
        '
        'TextBoxTextCondition
        '
        Me.TextBoxTextCondition.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxTextCondition.BackColor = System.Drawing.Color.White
        Me.TextBoxTextCondition.Location = New System.Drawing.Point(10, 289)
        Me.TextBoxTextCondition.Name = "TextBoxTextCondition"
        Me.TextBoxTextCondition.ReadOnly = True
        Me.TextBoxTextCondition.Size = New System.Drawing.Size(359, 21)
        Me.TextBoxTextCondition.TabIndex = 85
        Me.TextBoxTextCondition.Visible = False
        '
        'CheckBoxTextCondition
        '
        Me.CheckBoxTextCondition.AutoSize = True
        Me.CheckBoxTextCondition.Location = New System.Drawing.Point(8, 266)
        Me.CheckBoxTextCondition.Name = "CheckBoxTextCondition"
        Me.CheckBoxTextCondition.Size = New System.Drawing.Size(118, 17)
        Me.CheckBoxTextCondition.TabIndex = 86
        Me.CheckBoxTextCondition.Text = "Use text conditions"
        Me.CheckBoxTextCondition.Visible = False
        '
        'rbGreaterOrEqual
        '
        Me.rbGreaterOrEqual.AutoSize = True
        Me.rbGreaterOrEqual.Location = New System.Drawing.Point(229, 341)
        Me.rbGreaterOrEqual.Name = "rbGreaterOrEqual"
        Me.rbGreaterOrEqual.Size = New System.Drawing.Size(65, 17)
        Me.rbGreaterOrEqual.TabIndex = 87
        Me.rbGreaterOrEqual.TabStop = True
        Me.rbGreaterOrEqual.Text = "... >= x"
        Me.rbGreaterOrEqual.UseVisualStyleBackColor = True
        '
        'rbSmallerOrEqual
        '
        Me.rbSmallerOrEqual.AutoSize = True
        Me.rbSmallerOrEqual.Location = New System.Drawing.Point(229, 374)
        Me.rbSmallerOrEqual.Name = "rbSmallerOrEqual"
        Me.rbSmallerOrEqual.Size = New System.Drawing.Size(65, 17)
        Me.rbSmallerOrEqual.TabIndex = 88
        Me.rbSmallerOrEqual.TabStop = True
        Me.rbSmallerOrEqual.Text = "... <= x"
        Me.rbSmallerOrEqual.UseVisualStyleBackColor = True
        '
        'CheckBoxCaseSensitive
        '
        Me.CheckBoxCaseSensitive.AutoSize = True
        Me.CheckBoxCaseSensitive.Location = New System.Drawing.Point(374, 325)
        Me.CheckBoxCaseSensitive.Name = "CheckBoxCaseSensitive"
        Me.CheckBoxCaseSensitive.Size = New System.Drawing.Size(58, 17)
        Me.CheckBoxCaseSensitive.TabIndex = 89
        Me.CheckBoxCaseSensitive.Text = "Aa Mm"
        Me.CheckBoxCaseSensitive.Visible = False
        '
        'ButtonAddFromClipboard
        '
        Me.ButtonAddFromClipboard.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonAddFromClipboard.Location = New System.Drawing.Point(382, 202)
        Me.ButtonAddFromClipboard.Name = "ButtonAddFromClipboard"
        Me.ButtonAddFromClipboard.Size = New System.Drawing.Size(91, 25)
        Me.ButtonAddFromClipboard.TabIndex = 90
        Me.ButtonAddFromClipboard.Text = "Paste"
        Me.ButtonAddFromClipboard.UseVisualStyleBackColor = True
        '
        'FormOlapInnerFunctionSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(486, 439)
        Me.Controls.Add(Me.ButtonAddFromClipboard)
        Me.Controls.Add(Me.CheckBoxCaseSensitive)
        Me.Controls.Add(Me.rbSmallerOrEqual)
        Me.Controls.Add(Me.rbGreaterOrEqual)
        Me.Controls.Add(Me.CheckBoxTextCondition)
        Me.Controls.Add(Me.TextBoxTextCondition)
        Me.Controls.Add(Me.rbSmallerThen)
        Me.Controls.Add(Me.rbGreatherThen)
        Me.Controls.Add(Me.rbEqual)
        Me.Controls.Add(Me.rbEndWith)
        Me.Controls.Add(Me.rbContains)
        Me.Controls.Add(Me.rbStartsWith)
        Me.Controls.Add(Me.rb_preserve_all)
        Me.Controls.Add(Me.rb_preserve_parent)
        Me.Controls.Add(Me.rb_preserve_none)
        Me.Controls.Add(Me.checkOrderByKey)
        Me.Controls.Add(Me.ButtonRemoveMembers)
        Me.Controls.Add(Me.ButtonAddMembers)
        Me.Controls.Add(Me.GridMembers)
        Me.Controls.Add(Me.LabelMembers)
        Me.Controls.Add(Me.TextBoxMeasure)
        Me.Controls.Add(Me.ButtonSelectMeasure)
        Me.Controls.Add(Me.ComboBoxFunction)
        Me.Controls.Add(Me.txtValue)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.LabelName)
        Me.Controls.Add(Me.checkHierarchy)
        Me.Controls.Add(Me.LabelValue)
        Me.Controls.Add(Me.checkDescending)
        Me.Controls.Add(Me.checkAscending)
        Me.Controls.Add(Me.cmbCondition)
        Me.Controls.Add(Me.LabelCondition)
        Me.Controls.Add(Me.LabelMeasure)
        Me.Controls.Add(Me.LabelApply)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.Name = "FormOlapInnerFunctionSelector"
        Me.Text = "Set Function Selector"
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.LabelApply, 0)
        Me.Controls.SetChildIndex(Me.LabelMeasure, 0)
        Me.Controls.SetChildIndex(Me.LabelCondition, 0)
        Me.Controls.SetChildIndex(Me.cmbCondition, 0)
        Me.Controls.SetChildIndex(Me.checkAscending, 0)
        Me.Controls.SetChildIndex(Me.checkDescending, 0)
        Me.Controls.SetChildIndex(Me.LabelValue, 0)
        Me.Controls.SetChildIndex(Me.checkHierarchy, 0)
        Me.Controls.SetChildIndex(Me.LabelName, 0)
        Me.Controls.SetChildIndex(Me.txtName, 0)
        Me.Controls.SetChildIndex(Me.txtValue, 0)
        Me.Controls.SetChildIndex(Me.ComboBoxFunction, 0)
        Me.Controls.SetChildIndex(Me.ButtonSelectMeasure, 0)
        Me.Controls.SetChildIndex(Me.TextBoxMeasure, 0)
        Me.Controls.SetChildIndex(Me.LabelMembers, 0)
        Me.Controls.SetChildIndex(Me.GridMembers, 0)
        Me.Controls.SetChildIndex(Me.ButtonAddMembers, 0)
        Me.Controls.SetChildIndex(Me.ButtonRemoveMembers, 0)
        Me.Controls.SetChildIndex(Me.checkOrderByKey, 0)
        Me.Controls.SetChildIndex(Me.rb_preserve_none, 0)
        Me.Controls.SetChildIndex(Me.rb_preserve_parent, 0)
        Me.Controls.SetChildIndex(Me.rb_preserve_all, 0)
        Me.Controls.SetChildIndex(Me.rbStartsWith, 0)
        Me.Controls.SetChildIndex(Me.rbContains, 0)
        Me.Controls.SetChildIndex(Me.rbEndWith, 0)
        Me.Controls.SetChildIndex(Me.rbEqual, 0)
        Me.Controls.SetChildIndex(Me.rbGreatherThen, 0)
        Me.Controls.SetChildIndex(Me.rbSmallerThen, 0)
        Me.Controls.SetChildIndex(Me.TextBoxTextCondition, 0)
        Me.Controls.SetChildIndex(Me.CheckBoxTextCondition, 0)
        Me.Controls.SetChildIndex(Me.rbGreaterOrEqual, 0)
        Me.Controls.SetChildIndex(Me.rbSmallerOrEqual, 0)
        Me.Controls.SetChildIndex(Me.CheckBoxCaseSensitive, 0)
        Me.Controls.SetChildIndex(Me.ButtonAddFromClipboard, 0)
        Me.PanelBottom.ResumeLayout(False)
        CType(Me.txtValue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridMembers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
