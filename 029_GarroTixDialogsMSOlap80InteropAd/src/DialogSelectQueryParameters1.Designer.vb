Imports GarroTix.Connectors.MSOlap80.Constants

Partial Public Class DialogSelectQueryParameters1

    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DialogSelectQueryParameters1))
        Me.tabMain = New GarroTix.Controls.ControlBase.SuperTabStandard
        Me.tpParameters = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.pnlReplacement = New System.Windows.Forms.Panel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.btnReplacementDialog = New System.Windows.Forms.Button
        Me.elementFinder = New GarroTix.WinForms.ElementFinder
        Me.elementEditor = New GarroTix.WinForms.ElementEditor
        Me.txtDescription = New System.Windows.Forms.TextBox
        Me.grid = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.tbMore = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.btnChange = New CubesPlayer.GlassButton
        Me.btnReset = New CubesPlayer.GlassButton
        Me.txtDataType = New System.Windows.Forms.TextBox
        Me.LabelParameterDataType = New System.Windows.Forms.Label
        Me.txtItemType = New System.Windows.Forms.TextBox
        Me.LabelSubstitutionMode = New System.Windows.Forms.Label
        Me.txtCurrentValue = New System.Windows.Forms.TextBox
        Me.LabelDefaultValue = New System.Windows.Forms.Label
        Me.LabelCurrentValue = New System.Windows.Forms.Label
        Me.txtDefaultValue = New System.Windows.Forms.TextBox
        Me.txtSubstitutionMode = New System.Windows.Forms.TextBox
        Me.LabelItemType = New System.Windows.Forms.Label
        Me.tpMdxCommand = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.MdxQueryEditor = New GarroTix.Controls.MSOlap80.InteropAdomd.MdxQueryEditor
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.RBCurrentMdx = New System.Windows.Forms.RadioButton
        Me.RBDefaultMdx = New System.Windows.Forms.RadioButton
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.binder = New System.Windows.Forms.BindingSource(Me.components)
        Me.PanelBottom.SuspendLayout()
        Me.tpParameters.SuspendLayout()
        Me.pnlReplacement.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbMore.SuspendLayout()
        Me.tpMdxCommand.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.binder, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 672, 50)
        Me.PanelTop.PanelText = "Select the new values for all available MDX parameters."
        Me.PanelTop.Size = New System.Drawing.Size(672, 50)
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 434)
        Me.PanelBottom.Size = New System.Drawing.Size(672, 50)
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonHelp.Location = New System.Drawing.Point(12, 12)
        Me.ButtonHelp.Size = New System.Drawing.Size(88, 26)
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.Location = New System.Drawing.Point(572, 12)
        '
        'ButtonOk
        '
        Me.ButtonOk.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOk.Enabled = True
        Me.ButtonOk.Location = New System.Drawing.Point(478, 12)
        '
        'tabMain
        '
        Me.tabMain.BackColor = System.Drawing.SystemColors.Control
        Me.tabMain.BoldSelected = False
        Me.tabMain.ControlBottomOffset = 0
        Me.tabMain.ControlLeftOffset = 0
        Me.tabMain.ControlRightOffset = 0
        Me.tabMain.ControlTopOffset = 0
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.DrawBorder = False
        Me.tabMain.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.tabMain.DrawSeperator = False
        Me.tabMain.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.tabMain.HeaderEndColor = System.Drawing.SystemColors.InactiveCaption
        Me.tabMain.HeaderForeColor = System.Drawing.SystemColors.HighlightText
        Me.tabMain.HeaderStartColor = System.Drawing.SystemColors.Highlight
        Me.tabMain.HideTabs = False
        Me.tabMain.ImageList = Nothing
        Me.tabMain.Location = New System.Drawing.Point(0, 50)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.PositionTop = True
        Me.tabMain.RecordFocus = True
        Me.tabMain.SelectedPageIndex = 0
        Me.tabMain.SelectedTabPage = Me.tpParameters
        Me.tabMain.ShrinkPagesToFit = True
        Me.tabMain.Size = New System.Drawing.Size(672, 384)
        Me.tabMain.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.NoHeader
        Me.tabMain.SuperTabPages.Add(Me.tpParameters)
        Me.tabMain.SuperTabPages.Add(Me.tbMore)
        Me.tabMain.TabAreaColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(248, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.tabMain.TabBoxInnerColor = System.Drawing.Color.White
        Me.tabMain.TabBoxLineColor = System.Drawing.SystemColors.ControlDark
        Me.tabMain.TabIndex = 7
        Me.tabMain.TabLook = GarroTix.Controls.ControlBase.SuperTabStandard.TabLookEnum.Office2007
        Me.tabMain.TextAlignment = System.Drawing.StringAlignment.Near
        Me.tabMain.TextColor = System.Drawing.SystemColors.ControlText
        Me.tabMain.TextInactiveColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        '
        'tpParameters
        '
        Me.tpParameters.BackColor = System.Drawing.Color.White
        Me.tpParameters.BackColor1 = System.Drawing.SystemColors.Control
        Me.tpParameters.BackColor2 = System.Drawing.SystemColors.Control
        Me.tpParameters.Control = Nothing
        Me.tpParameters.Controls.Add(Me.Splitter1)
        Me.tpParameters.Controls.Add(Me.pnlReplacement)
        Me.tpParameters.Controls.Add(Me.grid)
        Me.tpParameters.DrawBounds = New System.Drawing.Rectangle(3, 0, 64, 23)
        Me.tpParameters.Image = Nothing
        Me.tpParameters.ImageList = Nothing
        Me.tpParameters.Location = New System.Drawing.Point(0, 0)
        Me.tpParameters.Name = "tpParameters"
        Me.tpParameters.Selected = True
        Me.tpParameters.Size = New System.Drawing.Size(670, 359)
        Me.tpParameters.StartFocus = Nothing
        Me.tpParameters.TabIndex = 0
        Me.tpParameters.Title = "Parameters"
        '
        'Splitter1
        '
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Splitter1.Location = New System.Drawing.Point(0, 117)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(670, 10)
        Me.Splitter1.TabIndex = 35
        Me.Splitter1.TabStop = False
        '
        'pnlReplacement
        '
        Me.pnlReplacement.Controls.Add(Me.Panel2)
        Me.pnlReplacement.Controls.Add(Me.txtDescription)
        Me.pnlReplacement.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlReplacement.Location = New System.Drawing.Point(0, 127)
        Me.pnlReplacement.Name = "pnlReplacement"
        Me.pnlReplacement.Size = New System.Drawing.Size(670, 232)
        Me.pnlReplacement.TabIndex = 37
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnReplacementDialog)
        Me.Panel2.Controls.Add(Me.elementFinder)
        Me.Panel2.Controls.Add(Me.elementEditor)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(670, 188)
        Me.Panel2.TabIndex = 58
        '
        'btnReplacementDialog
        '
        Me.btnReplacementDialog.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnReplacementDialog.Location = New System.Drawing.Point(294, 95)
        Me.btnReplacementDialog.Name = "btnReplacementDialog"
        Me.btnReplacementDialog.Size = New System.Drawing.Size(75, 23)
        Me.btnReplacementDialog.TabIndex = 38
        Me.btnReplacementDialog.Text = "Edit..."
        Me.btnReplacementDialog.UseVisualStyleBackColor = True
        Me.btnReplacementDialog.Visible = False
        '
        'elementFinder
        '
        Me.elementFinder.AllowedViews = GarroTix.WinForms.ElementFinderAllowedViews.MDX
        Me.elementFinder.BackColor = System.Drawing.Color.White
        Me.elementFinder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.elementFinder.FireAcceptOnEnterInListView = False
        Me.elementFinder.FireAcceptOnSelectionChanged = True
        Me.elementFinder.FireSearchOnEnterInCriteria = True
        Me.elementFinder.Location = New System.Drawing.Point(0, 0)
        Me.elementFinder.Name = "elementFinder"
        Me.elementFinder.SelectedLanguage = GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.Default
        Me.elementFinder.ShowResetButton = True
        Me.elementFinder.Size = New System.Drawing.Size(670, 188)
        Me.elementFinder.TabIndex = 37
        Me.elementFinder.View = GarroTix.WinForms.ElementFinderView.Flat
        Me.elementFinder.Visible = False
        '
        'elementEditor
        '
        Me.elementEditor.BackColor = System.Drawing.Color.Gainsboro
        Me.elementEditor.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.elementEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.elementEditor.Location = New System.Drawing.Point(0, 0)
        Me.elementEditor.Name = "elementEditor"
        Me.elementEditor.Size = New System.Drawing.Size(670, 188)
        Me.elementEditor.TabIndex = 39
        '
        'txtDescription
        '
        Me.txtDescription.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtDescription.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.txtDescription.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.txtDescription.Location = New System.Drawing.Point(0, 188)
        Me.txtDescription.Multiline = True
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.ReadOnly = True
        Me.txtDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDescription.Size = New System.Drawing.Size(670, 44)
        Me.txtDescription.TabIndex = 57
        '
        'grid
        '
        Me.grid.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.grid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grid.AutoGenerateColumns = False
        Me.grid.BackColor = System.Drawing.SystemColors.Info
        Me.grid.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D
        Me.grid.ColumnInfo = resources.GetString("grid.ColumnInfo")
        Me.grid.ExtendLastCol = True
        Me.grid.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
        Me.grid.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.grid.Location = New System.Drawing.Point(0, 0)
        Me.grid.Name = "grid"
        Me.grid.Rows.Count = 13
        Me.grid.Rows.DefaultSize = MaxCaptions
        Me.grid.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.grid.ShowSortPosition = C1.Win.C1FlexGrid.ShowSortPositionEnum.None
        Me.grid.Size = New System.Drawing.Size(670, 111)
        Me.grid.StyleInfo = resources.GetString("grid.StyleInfo")
        Me.grid.TabIndex = 25
        '
        'tbMore
        '
        Me.tbMore.BackColor = System.Drawing.Color.White
        Me.tbMore.BackColor1 = System.Drawing.SystemColors.Control
        Me.tbMore.BackColor2 = System.Drawing.SystemColors.Control
        Me.tbMore.Control = Nothing
        Me.tbMore.Controls.Add(Me.btnChange)
        Me.tbMore.Controls.Add(Me.btnReset)
        Me.tbMore.Controls.Add(Me.txtDataType)
        Me.tbMore.Controls.Add(Me.LabelParameterDataType)
        Me.tbMore.Controls.Add(Me.txtItemType)
        Me.tbMore.Controls.Add(Me.LabelSubstitutionMode)
        Me.tbMore.Controls.Add(Me.txtCurrentValue)
        Me.tbMore.Controls.Add(Me.LabelDefaultValue)
        Me.tbMore.Controls.Add(Me.LabelCurrentValue)
        Me.tbMore.Controls.Add(Me.txtDefaultValue)
        Me.tbMore.Controls.Add(Me.txtSubstitutionMode)
        Me.tbMore.Controls.Add(Me.LabelItemType)
        Me.tbMore.DrawBounds = New System.Drawing.Rectangle(68, 0, 41, 23)
        Me.tbMore.Image = Nothing
        Me.tbMore.ImageList = Nothing
        Me.tbMore.Location = New System.Drawing.Point(0, 0)
        Me.tbMore.Name = "tbMore"
        Me.tbMore.Selected = False
        Me.tbMore.Size = New System.Drawing.Size(670, 359)
        Me.tbMore.StartFocus = Nothing
        Me.tbMore.TabIndex = 2
        Me.tbMore.Title = "Details"
        '
        'btnChange
        '
        Me.btnChange.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnChange.CornerRadius = 3
        Me.btnChange.Enabled = False
        Me.btnChange.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnChange.InnerBorderColor = System.Drawing.Color.Gray
        Me.btnChange.Location = New System.Drawing.Point(103, 280)
        Me.btnChange.Name = "btnChange"
        Me.btnChange.Size = New System.Drawing.Size(88, 26)
        Me.btnChange.TabIndex = 41
        Me.btnChange.Text = "Change..."
        Me.btnChange.Visible = False
        '
        'btnReset
        '
        Me.btnReset.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnReset.CornerRadius = 3
        Me.btnReset.Enabled = False
        Me.btnReset.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnReset.InnerBorderColor = System.Drawing.Color.Gray
        Me.btnReset.Location = New System.Drawing.Point(103, 312)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(88, 26)
        Me.btnReset.TabIndex = 42
        Me.btnReset.Text = "Reset"
        Me.btnReset.Visible = False
        '
        'txtDataType
        '
        Me.txtDataType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDataType.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtDataType.Location = New System.Drawing.Point(114, 61)
        Me.txtDataType.Name = "txtDataType"
        Me.txtDataType.ReadOnly = True
        Me.txtDataType.Size = New System.Drawing.Size(544, 21)
        Me.txtDataType.TabIndex = 55
        '
        'LabelParameterDataType
        '
        Me.LabelParameterDataType.Location = New System.Drawing.Point(9, 61)
        Me.LabelParameterDataType.Name = "LabelParameterDataType"
        Me.LabelParameterDataType.Size = New System.Drawing.Size(89, 16)
        Me.LabelParameterDataType.TabIndex = 54
        Me.LabelParameterDataType.Text = "Datatype"
        '
        'txtItemType
        '
        Me.txtItemType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtItemType.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtItemType.Location = New System.Drawing.Point(114, 37)
        Me.txtItemType.Name = "txtItemType"
        Me.txtItemType.ReadOnly = True
        Me.txtItemType.Size = New System.Drawing.Size(544, 21)
        Me.txtItemType.TabIndex = 53
        '
        'LabelSubstitutionMode
        '
        Me.LabelSubstitutionMode.Location = New System.Drawing.Point(9, 13)
        Me.LabelSubstitutionMode.Name = "LabelSubstitutionMode"
        Me.LabelSubstitutionMode.Size = New System.Drawing.Size(96, 16)
        Me.LabelSubstitutionMode.TabIndex = 50
        Me.LabelSubstitutionMode.Text = "Substitution mode"
        '
        'txtCurrentValue
        '
        Me.txtCurrentValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCurrentValue.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtCurrentValue.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.txtCurrentValue.Location = New System.Drawing.Point(114, 139)
        Me.txtCurrentValue.Multiline = True
        Me.txtCurrentValue.Name = "txtCurrentValue"
        Me.txtCurrentValue.ReadOnly = True
        Me.txtCurrentValue.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtCurrentValue.Size = New System.Drawing.Size(544, 50)
        Me.txtCurrentValue.TabIndex = 39
        '
        'LabelDefaultValue
        '
        Me.LabelDefaultValue.Location = New System.Drawing.Point(9, 88)
        Me.LabelDefaultValue.Name = "LabelDefaultValue"
        Me.LabelDefaultValue.Size = New System.Drawing.Size(81, 16)
        Me.LabelDefaultValue.TabIndex = 35
        Me.LabelDefaultValue.Text = "Default value"
        '
        'LabelCurrentValue
        '
        Me.LabelCurrentValue.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.LabelCurrentValue.Location = New System.Drawing.Point(9, 139)
        Me.LabelCurrentValue.Name = "LabelCurrentValue"
        Me.LabelCurrentValue.Size = New System.Drawing.Size(79, 16)
        Me.LabelCurrentValue.TabIndex = 38
        Me.LabelCurrentValue.Text = "Current Value"
        '
        'txtDefaultValue
        '
        Me.txtDefaultValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDefaultValue.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtDefaultValue.Location = New System.Drawing.Point(114, 88)
        Me.txtDefaultValue.Multiline = True
        Me.txtDefaultValue.Name = "txtDefaultValue"
        Me.txtDefaultValue.ReadOnly = True
        Me.txtDefaultValue.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDefaultValue.Size = New System.Drawing.Size(544, 45)
        Me.txtDefaultValue.TabIndex = 36
        '
        'txtSubstitutionMode
        '
        Me.txtSubstitutionMode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSubstitutionMode.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtSubstitutionMode.Location = New System.Drawing.Point(114, 13)
        Me.txtSubstitutionMode.Name = "txtSubstitutionMode"
        Me.txtSubstitutionMode.ReadOnly = True
        Me.txtSubstitutionMode.Size = New System.Drawing.Size(544, 21)
        Me.txtSubstitutionMode.TabIndex = 52
        '
        'LabelItemType
        '
        Me.LabelItemType.Location = New System.Drawing.Point(9, 37)
        Me.LabelItemType.Name = "LabelItemType"
        Me.LabelItemType.Size = New System.Drawing.Size(88, 16)
        Me.LabelItemType.TabIndex = 51
        Me.LabelItemType.Text = "Item type"
        '
        'tpMdxCommand
        '
        Me.tpMdxCommand.BackColor = System.Drawing.SystemColors.Control
        Me.tpMdxCommand.BackColor1 = System.Drawing.SystemColors.Control
        Me.tpMdxCommand.BackColor2 = System.Drawing.SystemColors.Control
        Me.tpMdxCommand.Control = Nothing
        Me.tpMdxCommand.Controls.Add(Me.MdxQueryEditor)
        Me.tpMdxCommand.Controls.Add(Me.Panel1)
        Me.tpMdxCommand.DrawBounds = New System.Drawing.Rectangle(68, 0, 31, 23)
        Me.tpMdxCommand.Image = Nothing
        Me.tpMdxCommand.ImageList = Nothing
        Me.tpMdxCommand.Location = New System.Drawing.Point(0, 0)
        Me.tpMdxCommand.Name = "tpMdxCommand"
        Me.tpMdxCommand.Selected = False
        Me.tpMdxCommand.Size = New System.Drawing.Size(618, 342)
        Me.tpMdxCommand.StartFocus = Nothing
        Me.tpMdxCommand.TabIndex = 1
        Me.tpMdxCommand.Title = "MDX"
        '
        'MdxQueryEditor
        '
        Me.MdxQueryEditor.AllowToolTip = True
        Me.MdxQueryEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MdxQueryEditor.IsIconBarVisible = False
        Me.MdxQueryEditor.Location = New System.Drawing.Point(0, 0)
        Me.MdxQueryEditor.MdxCommand = ""
        Me.MdxQueryEditor.Name = "MdxQueryEditor"
        Me.MdxQueryEditor.ShowEOLMarkers = True
        Me.MdxQueryEditor.ShowInvalidLines = False
        Me.MdxQueryEditor.ShowSpaces = True
        Me.MdxQueryEditor.ShowTabs = True
        Me.MdxQueryEditor.ShowVRuler = True
        Me.MdxQueryEditor.Size = New System.Drawing.Size(618, 312)
        Me.MdxQueryEditor.TabIndex = 4
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.RBCurrentMdx)
        Me.Panel1.Controls.Add(Me.RBDefaultMdx)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 312)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(618, 30)
        Me.Panel1.TabIndex = 0
        '
        'RBCurrentMdx
        '
        Me.RBCurrentMdx.AutoSize = True
        Me.RBCurrentMdx.Location = New System.Drawing.Point(102, 8)
        Me.RBCurrentMdx.Name = "RBCurrentMdx"
        Me.RBCurrentMdx.Size = New System.Drawing.Size(59, 17)
        Me.RBCurrentMdx.TabIndex = 1
        Me.RBCurrentMdx.Text = "Current"
        Me.RBCurrentMdx.UseVisualStyleBackColor = True
        '
        'RBDefaultMdx
        '
        Me.RBDefaultMdx.AutoSize = True
        Me.RBDefaultMdx.Checked = True
        Me.RBDefaultMdx.Location = New System.Drawing.Point(11, 8)
        Me.RBDefaultMdx.Name = "RBDefaultMdx"
        Me.RBDefaultMdx.Size = New System.Drawing.Size(59, 17)
        Me.RBDefaultMdx.TabIndex = 0
        Me.RBDefaultMdx.TabStop = True
        Me.RBDefaultMdx.Text = "Default"
        Me.RBDefaultMdx.UseVisualStyleBackColor = True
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
        'DialogSelectQueryParameters1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(672, 484)
        Me.ControlBox = True
        Me.Controls.Add(Me.tabMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.MaximizeBox = True
        Me.MinimizeBox = True
        Me.Name = "DialogSelectQueryParameters1"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Select the new values for all available MDX parameters."
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.tabMain, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.tpParameters.ResumeLayout(False)
        Me.pnlReplacement.ResumeLayout(False)
        Me.pnlReplacement.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        CType(Me.grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbMore.ResumeLayout(False)
        Me.tbMore.PerformLayout()
        Me.tpMdxCommand.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.binder, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
