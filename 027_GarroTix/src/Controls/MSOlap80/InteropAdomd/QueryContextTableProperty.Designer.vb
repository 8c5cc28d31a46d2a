Namespace Controls.MSOlap80.InteropAdomd
Partial Class QueryContextTableProperty
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(QueryContextTableProperty))
        Me.ToolStripGeneral = New System.Windows.Forms.ToolStrip
        Me.TSOptions = New System.Windows.Forms.ToolStripDropDownButton
        Me.LabelDefault = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.LabelSave = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.LabelLoad = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.LabelImportLocal = New System.Windows.Forms.ToolStripMenuItem
        Me.LabelImportMaster = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.TSSave = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.LabelApplyHeader = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.tbCopy = New System.Windows.Forms.ToolStripButton
        Me.tbPaste = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator
        Me.LabelResetHeader = New System.Windows.Forms.ToolStripButton
        Me.PanelLeft = New System.Windows.Forms.Panel
        Me.TreeViewControl = New System.Windows.Forms.TreeView
        Me.GBAvailableStyles = New GarroTix.Controls.ControlBase.CydalioCaptionBar
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.PanelRight = New System.Windows.Forms.Panel
        Me.LabelPreviewHeader = New System.Windows.Forms.Label
        Me.LabelPreview = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.pnlHeaderTextAndBorder = New System.Windows.Forms.Panel
        Me.pnlBorder = New System.Windows.Forms.Panel
        Me.numBorderWidth = New System.Windows.Forms.NumericUpDown
        Me.LabelSelectBorderColorHeader = New System.Windows.Forms.Button
        Me.lblBorderWidth = New System.Windows.Forms.Label
        Me.cmbBorderDirection = New System.Windows.Forms.ComboBox
        Me.lblBorderDirection = New System.Windows.Forms.Label
        Me.cmbBorderStyle = New System.Windows.Forms.ComboBox
        Me.lblBorderStyle = New System.Windows.Forms.Label
        Me.LabelBorderColor = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.pnlHeaderTextContainer = New System.Windows.Forms.Panel
        Me.pnlHeaderText = New System.Windows.Forms.Panel
        Me.numTrimChars = New System.Windows.Forms.NumericUpDown
        Me.RBShowFirst = New System.Windows.Forms.RadioButton
        Me.RBShowAllText = New System.Windows.Forms.RadioButton
        Me.Label3 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.pnlFont = New System.Windows.Forms.Panel
        Me.Label7 = New System.Windows.Forms.Label
        Me.cmbTextTrimming = New System.Windows.Forms.ComboBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.cmbTextEffect = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.cmbTextDirection = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblFont = New System.Windows.Forms.Label
        Me.LabelBackColor = New System.Windows.Forms.Label
        Me.LabelSelectForeColorHeader = New System.Windows.Forms.Button
        Me.LabelFont = New System.Windows.Forms.Label
        Me.LabelSelectbackColorHeader = New System.Windows.Forms.Button
        Me.LabelForeColor = New System.Windows.Forms.Label
        Me.LabelSelectFontHeader = New System.Windows.Forms.Button
        Me.cboTextAlign = New System.Windows.Forms.ComboBox
        Me.LabelTextAlign = New System.Windows.Forms.Label
        Me.GBSelectedStyle = New GarroTix.Controls.ControlBase.CydalioCaptionBar
        Me.DialogSelectFont = New System.Windows.Forms.FontDialog
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.DialogSelectColor = New System.Windows.Forms.ColorDialog
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.TextBoxBackColorHeader = New System.Windows.Forms.Label
        Me.TextBoxForeColorHeader = New System.Windows.Forms.Label
        Me.TextBoxBorderColorHeader = New System.Windows.Forms.Label
        Me.ToolStripGeneral.SuspendLayout()
        Me.PanelLeft.SuspendLayout()
        Me.PanelRight.SuspendLayout()
        Me.pnlHeaderTextAndBorder.SuspendLayout()
        Me.pnlBorder.SuspendLayout()
        CType(Me.numBorderWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlHeaderTextContainer.SuspendLayout()
        Me.pnlHeaderText.SuspendLayout()
        CType(Me.numTrimChars, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFont.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStripGeneral
        '
        Me.ToolStripGeneral.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripGeneral.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSOptions, Me.ToolStripSeparator4, Me.TSSave, Me.ToolStripSeparator6, Me.LabelApplyHeader, Me.ToolStripSeparator5, Me.tbCopy, Me.tbPaste, Me.ToolStripSeparator7, Me.LabelResetHeader})
        Me.ToolStripGeneral.Location = New System.Drawing.Point(0, 0)
        Me.ToolStripGeneral.Name = "ToolStripGeneral"
        Me.ToolStripGeneral.Size = New System.Drawing.Size(1005, 25)
        Me.ToolStripGeneral.TabIndex = 3
        Me.ToolStripGeneral.Text = "ToolStrip1"
        '
        'TSOptions
        '
        Me.TSOptions.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.TSOptions.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LabelDefault, Me.ToolStripSeparator1, Me.LabelSave, Me.ToolStripSeparator2, Me.LabelLoad, Me.ToolStripSeparator3, Me.LabelImportLocal, Me.LabelImportMaster})
        Me.TSOptions.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSOptions.Name = "TSOptions"
        Me.TSOptions.Size = New System.Drawing.Size(57, 22)
        Me.TSOptions.Text = "Options"
        '
        'LabelDefault
        '
        Me.LabelDefault.Name = "LabelDefault"
        Me.LabelDefault.Size = New System.Drawing.Size(236, 22)
        Me.LabelDefault.Text = "Set as default style"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(233, 6)
        '
        'LabelSave
        '
        Me.LabelSave.Name = "LabelSave"
        Me.LabelSave.Size = New System.Drawing.Size(236, 22)
        Me.LabelSave.Text = "Save style As...  "
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(233, 6)
        '
        'LabelLoad
        '
        Me.LabelLoad.Name = "LabelLoad"
        Me.LabelLoad.Size = New System.Drawing.Size(236, 22)
        Me.LabelLoad.Text = "Load existing style...  "
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(233, 6)
        '
        'LabelImportLocal
        '
        Me.LabelImportLocal.Name = "LabelImportLocal"
        Me.LabelImportLocal.Size = New System.Drawing.Size(236, 22)
        Me.LabelImportLocal.Text = "Import from My Catalog...  "
        '
        'LabelImportMaster
        '
        Me.LabelImportMaster.Name = "LabelImportMaster"
        Me.LabelImportMaster.Size = New System.Drawing.Size(236, 22)
        Me.LabelImportMaster.Text = "Import from Master Catalog...  "
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'TSSave
        '
        Me.TSSave.Image = CType(resources.GetObject("TSSave.Image"), System.Drawing.Image)
        Me.TSSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSSave.Name = "TSSave"
        Me.TSSave.Size = New System.Drawing.Size(51, 22)
        Me.TSSave.Text = "Save"
        Me.TSSave.ToolTipText = "Save"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 25)
        '
        'LabelApplyHeader
        '
        Me.LabelApplyHeader.Image = CType(resources.GetObject("LabelApplyHeader.Image"), System.Drawing.Image)
        Me.LabelApplyHeader.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.LabelApplyHeader.Name = "LabelApplyHeader"
        Me.LabelApplyHeader.Size = New System.Drawing.Size(54, 22)
        Me.LabelApplyHeader.Text = "Apply"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'tbCopy
        '
        Me.tbCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbCopy.Enabled = False
        Me.tbCopy.Image = CType(resources.GetObject("tbCopy.Image"), System.Drawing.Image)
        Me.tbCopy.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbCopy.Name = "tbCopy"
        Me.tbCopy.Size = New System.Drawing.Size(23, 22)
        Me.tbCopy.Text = "&Copy"
        '
        'tbPaste
        '
        Me.tbPaste.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbPaste.Enabled = False
        Me.tbPaste.Image = CType(resources.GetObject("tbPaste.Image"), System.Drawing.Image)
        Me.tbPaste.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbPaste.Name = "tbPaste"
        Me.tbPaste.Size = New System.Drawing.Size(23, 22)
        Me.tbPaste.Text = "&Paste"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 25)
        '
        'LabelResetHeader
        '
        Me.LabelResetHeader.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.LabelResetHeader.Image = CType(resources.GetObject("LabelResetHeader.Image"), System.Drawing.Image)
        Me.LabelResetHeader.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.LabelResetHeader.Name = "LabelResetHeader"
        Me.LabelResetHeader.Size = New System.Drawing.Size(39, 22)
        Me.LabelResetHeader.Text = "Reset"
        '
        'PanelLeft
        '
        Me.PanelLeft.Controls.Add(Me.TreeViewControl)
        Me.PanelLeft.Controls.Add(Me.GBAvailableStyles)
        Me.PanelLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelLeft.Location = New System.Drawing.Point(0, 25)
        Me.PanelLeft.Name = "PanelLeft"
        Me.PanelLeft.Size = New System.Drawing.Size(189, 242)
        Me.PanelLeft.TabIndex = 4
        '
        'TreeViewControl
        '
        Me.TreeViewControl.BackColor = System.Drawing.Color.Ivory
        Me.TreeViewControl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TreeViewControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeViewControl.Location = New System.Drawing.Point(0, 20)
        Me.TreeViewControl.Name = "TreeViewControl"
        Me.TreeViewControl.Size = New System.Drawing.Size(189, 222)
        Me.TreeViewControl.TabIndex = 2
        '
        'GBAvailableStyles
        '
        Me.GBAvailableStyles.BackColor = System.Drawing.Color.Goldenrod
        Me.GBAvailableStyles.BackColor1 = System.Drawing.Color.Gold
        Me.GBAvailableStyles.BackColor2 = System.Drawing.Color.Goldenrod
        Me.GBAvailableStyles.Caption = "Available Styles"
        Me.GBAvailableStyles.Dock = System.Windows.Forms.DockStyle.Top
        Me.GBAvailableStyles.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.GBAvailableStyles.ForeColor = System.Drawing.Color.Black
        Me.GBAvailableStyles.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Horizontal
        Me.GBAvailableStyles.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.GBAvailableStyles.ImageMargin = New System.Windows.Forms.Padding(0)
        Me.GBAvailableStyles.img = Nothing
        Me.GBAvailableStyles.Location = New System.Drawing.Point(0, 0)
        Me.GBAvailableStyles.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GBAvailableStyles.Name = "GBAvailableStyles"
        Me.GBAvailableStyles.Size = New System.Drawing.Size(189, 20)
        Me.GBAvailableStyles.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.H3
        Me.GBAvailableStyles.TabIndex = 1
        Me.GBAvailableStyles.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.GBAvailableStyles.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.GBAvailableStyles.TextMargin = New System.Windows.Forms.Padding(5, 0, 0, 0)
        '
        'Splitter1
        '
        Me.Splitter1.Location = New System.Drawing.Point(189, 25)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(4, 242)
        Me.Splitter1.TabIndex = 5
        Me.Splitter1.TabStop = False
        '
        'PanelRight
        '
        Me.PanelRight.BackColor = System.Drawing.Color.Transparent
        Me.PanelRight.Controls.Add(Me.LabelPreviewHeader)
        Me.PanelRight.Controls.Add(Me.LabelPreview)
        Me.PanelRight.Controls.Add(Me.Panel2)
        Me.PanelRight.Controls.Add(Me.pnlHeaderTextAndBorder)
        Me.PanelRight.Controls.Add(Me.Panel1)
        Me.PanelRight.Controls.Add(Me.pnlFont)
        Me.PanelRight.Controls.Add(Me.GBSelectedStyle)
        Me.PanelRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelRight.Location = New System.Drawing.Point(193, 25)
        Me.PanelRight.Name = "PanelRight"
        Me.PanelRight.Size = New System.Drawing.Size(812, 242)
        Me.PanelRight.TabIndex = 6
        '
        'LabelPreviewHeader
        '
        Me.LabelPreviewHeader.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.LabelPreviewHeader.BackColor = System.Drawing.SystemColors.Control
        Me.LabelPreviewHeader.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelPreviewHeader.Location = New System.Drawing.Point(684, 118)
        Me.LabelPreviewHeader.Name = "LabelPreviewHeader"
        Me.LabelPreviewHeader.Size = New System.Drawing.Size(106, 30)
        Me.LabelPreviewHeader.TabIndex = 102
        Me.LabelPreviewHeader.Text = "  CubePlayer  "
        Me.LabelPreviewHeader.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelPreview
        '
        Me.LabelPreview.BackColor = System.Drawing.Color.Transparent
        Me.LabelPreview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelPreview.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelPreview.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.LabelPreview.Location = New System.Drawing.Point(652, 20)
        Me.LabelPreview.Name = "LabelPreview"
        Me.LabelPreview.Size = New System.Drawing.Size(160, 222)
        Me.LabelPreview.TabIndex = 97
        Me.LabelPreview.Text = "Preview"
        Me.LabelPreview.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Panel2
        '
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel2.Location = New System.Drawing.Point(645, 20)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(7, 222)
        Me.Panel2.TabIndex = 115
        '
        'pnlHeaderTextAndBorder
        '
        Me.pnlHeaderTextAndBorder.Controls.Add(Me.pnlBorder)
        Me.pnlHeaderTextAndBorder.Controls.Add(Me.pnlHeaderTextContainer)
        Me.pnlHeaderTextAndBorder.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlHeaderTextAndBorder.Location = New System.Drawing.Point(330, 20)
        Me.pnlHeaderTextAndBorder.Name = "pnlHeaderTextAndBorder"
        Me.pnlHeaderTextAndBorder.Size = New System.Drawing.Size(315, 222)
        Me.pnlHeaderTextAndBorder.TabIndex = 112
        '
        'pnlBorder
        '
        Me.pnlBorder.BackColor = System.Drawing.Color.Transparent
        Me.pnlBorder.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBorder.Controls.Add(Me.TextBoxBorderColorHeader)
        Me.pnlBorder.Controls.Add(Me.numBorderWidth)
        Me.pnlBorder.Controls.Add(Me.LabelSelectBorderColorHeader)
        Me.pnlBorder.Controls.Add(Me.lblBorderWidth)
        Me.pnlBorder.Controls.Add(Me.cmbBorderDirection)
        Me.pnlBorder.Controls.Add(Me.lblBorderDirection)
        Me.pnlBorder.Controls.Add(Me.cmbBorderStyle)
        Me.pnlBorder.Controls.Add(Me.lblBorderStyle)
        Me.pnlBorder.Controls.Add(Me.LabelBorderColor)
        Me.pnlBorder.Controls.Add(Me.Label2)
        Me.pnlBorder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBorder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.pnlBorder.Location = New System.Drawing.Point(0, 75)
        Me.pnlBorder.Name = "pnlBorder"
        Me.pnlBorder.Size = New System.Drawing.Size(315, 147)
        Me.pnlBorder.TabIndex = 108
        '
        'numBorderWidth
        '
        Me.numBorderWidth.Location = New System.Drawing.Point(131, 116)
        Me.numBorderWidth.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.numBorderWidth.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numBorderWidth.Name = "numBorderWidth"
        Me.numBorderWidth.Size = New System.Drawing.Size(44, 21)
        Me.numBorderWidth.TabIndex = 107
        Me.numBorderWidth.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.numBorderWidth.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'LabelSelectBorderColorHeader
        '
        Me.LabelSelectBorderColorHeader.Location = New System.Drawing.Point(224, 31)
        Me.LabelSelectBorderColorHeader.Name = "LabelSelectBorderColorHeader"
        Me.LabelSelectBorderColorHeader.Size = New System.Drawing.Size(82, 24)
        Me.LabelSelectBorderColorHeader.TabIndex = 107
        Me.LabelSelectBorderColorHeader.Text = "Select..."
        Me.LabelSelectBorderColorHeader.UseVisualStyleBackColor = True
        '
        'lblBorderWidth
        '
        Me.lblBorderWidth.BackColor = System.Drawing.Color.Transparent
        Me.lblBorderWidth.Location = New System.Drawing.Point(10, 114)
        Me.lblBorderWidth.Name = "lblBorderWidth"
        Me.lblBorderWidth.Size = New System.Drawing.Size(114, 21)
        Me.lblBorderWidth.TabIndex = 106
        Me.lblBorderWidth.Text = "BorderWidth"
        Me.lblBorderWidth.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbBorderDirection
        '
        Me.cmbBorderDirection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBorderDirection.Location = New System.Drawing.Point(131, 88)
        Me.cmbBorderDirection.Name = "cmbBorderDirection"
        Me.cmbBorderDirection.Size = New System.Drawing.Size(176, 21)
        Me.cmbBorderDirection.TabIndex = 105
        '
        'lblBorderDirection
        '
        Me.lblBorderDirection.BackColor = System.Drawing.Color.Transparent
        Me.lblBorderDirection.Location = New System.Drawing.Point(10, 88)
        Me.lblBorderDirection.Name = "lblBorderDirection"
        Me.lblBorderDirection.Size = New System.Drawing.Size(117, 18)
        Me.lblBorderDirection.TabIndex = 104
        Me.lblBorderDirection.Text = "BorderDirection"
        Me.lblBorderDirection.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbBorderStyle
        '
        Me.cmbBorderStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBorderStyle.Location = New System.Drawing.Point(131, 61)
        Me.cmbBorderStyle.Name = "cmbBorderStyle"
        Me.cmbBorderStyle.Size = New System.Drawing.Size(176, 21)
        Me.cmbBorderStyle.TabIndex = 103
        '
        'lblBorderStyle
        '
        Me.lblBorderStyle.BackColor = System.Drawing.Color.Transparent
        Me.lblBorderStyle.Location = New System.Drawing.Point(10, 61)
        Me.lblBorderStyle.Name = "lblBorderStyle"
        Me.lblBorderStyle.Size = New System.Drawing.Size(117, 18)
        Me.lblBorderStyle.TabIndex = 102
        Me.lblBorderStyle.Text = "BorderStyle"
        Me.lblBorderStyle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelBorderColor
        '
        Me.LabelBorderColor.BackColor = System.Drawing.Color.Transparent
        Me.LabelBorderColor.Location = New System.Drawing.Point(9, 36)
        Me.LabelBorderColor.Name = "LabelBorderColor"
        Me.LabelBorderColor.Size = New System.Drawing.Size(117, 16)
        Me.LabelBorderColor.TabIndex = 98
        Me.LabelBorderColor.Text = "BorderColor"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label2.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label2.Location = New System.Drawing.Point(0, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(313, 18)
        Me.Label2.TabIndex = 108
        Me.Label2.Text = "Border"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'pnlHeaderTextContainer
        '
        Me.pnlHeaderTextContainer.Controls.Add(Me.pnlHeaderText)
        Me.pnlHeaderTextContainer.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeaderTextContainer.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeaderTextContainer.Name = "pnlHeaderTextContainer"
        Me.pnlHeaderTextContainer.Size = New System.Drawing.Size(315, 75)
        Me.pnlHeaderTextContainer.TabIndex = 111
        '
        'pnlHeaderText
        '
        Me.pnlHeaderText.BackColor = System.Drawing.Color.Transparent
        Me.pnlHeaderText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlHeaderText.Controls.Add(Me.numTrimChars)
        Me.pnlHeaderText.Controls.Add(Me.RBShowFirst)
        Me.pnlHeaderText.Controls.Add(Me.RBShowAllText)
        Me.pnlHeaderText.Controls.Add(Me.Label3)
        Me.pnlHeaderText.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeaderText.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.pnlHeaderText.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeaderText.Name = "pnlHeaderText"
        Me.pnlHeaderText.Size = New System.Drawing.Size(315, 67)
        Me.pnlHeaderText.TabIndex = 110
        '
        'numTrimChars
        '
        Me.numTrimChars.Enabled = False
        Me.numTrimChars.Location = New System.Drawing.Point(246, 31)
        Me.numTrimChars.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numTrimChars.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numTrimChars.Name = "numTrimChars"
        Me.numTrimChars.Size = New System.Drawing.Size(60, 21)
        Me.numTrimChars.TabIndex = 106
        Me.numTrimChars.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'RBShowFirst
        '
        Me.RBShowFirst.Location = New System.Drawing.Point(133, 31)
        Me.RBShowFirst.Name = "RBShowFirst"
        Me.RBShowFirst.Size = New System.Drawing.Size(108, 17)
        Me.RBShowFirst.TabIndex = 105
        Me.RBShowFirst.TabStop = True
        Me.RBShowFirst.Text = "Show First"
        Me.RBShowFirst.UseVisualStyleBackColor = True
        '
        'RBShowAllText
        '
        Me.RBShowAllText.Checked = True
        Me.RBShowAllText.Location = New System.Drawing.Point(13, 31)
        Me.RBShowAllText.Name = "RBShowAllText"
        Me.RBShowAllText.Size = New System.Drawing.Size(114, 17)
        Me.RBShowAllText.TabIndex = 104
        Me.RBShowAllText.TabStop = True
        Me.RBShowAllText.Text = "Show All Text"
        Me.RBShowAllText.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label3.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label3.Location = New System.Drawing.Point(0, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(313, 21)
        Me.Label3.TabIndex = 107
        Me.Label3.Text = "Header text"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Panel1
        '
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel1.Location = New System.Drawing.Point(323, 20)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(7, 222)
        Me.Panel1.TabIndex = 114
        '
        'pnlFont
        '
        Me.pnlFont.BackColor = System.Drawing.Color.Transparent
        Me.pnlFont.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlFont.Controls.Add(Me.TextBoxForeColorHeader)
        Me.pnlFont.Controls.Add(Me.TextBoxBackColorHeader)
        Me.pnlFont.Controls.Add(Me.Label7)
        Me.pnlFont.Controls.Add(Me.cmbTextTrimming)
        Me.pnlFont.Controls.Add(Me.Label5)
        Me.pnlFont.Controls.Add(Me.cmbTextEffect)
        Me.pnlFont.Controls.Add(Me.Label4)
        Me.pnlFont.Controls.Add(Me.cmbTextDirection)
        Me.pnlFont.Controls.Add(Me.Label1)
        Me.pnlFont.Controls.Add(Me.lblFont)
        Me.pnlFont.Controls.Add(Me.LabelBackColor)
        Me.pnlFont.Controls.Add(Me.LabelSelectForeColorHeader)
        Me.pnlFont.Controls.Add(Me.LabelFont)
        Me.pnlFont.Controls.Add(Me.LabelSelectbackColorHeader)
        Me.pnlFont.Controls.Add(Me.LabelForeColor)
        Me.pnlFont.Controls.Add(Me.LabelSelectFontHeader)
        Me.pnlFont.Controls.Add(Me.cboTextAlign)
        Me.pnlFont.Controls.Add(Me.LabelTextAlign)
        Me.pnlFont.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlFont.Location = New System.Drawing.Point(0, 20)
        Me.pnlFont.Name = "pnlFont"
        Me.pnlFont.Size = New System.Drawing.Size(323, 222)
        Me.pnlFont.TabIndex = 111
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label7.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label7.Location = New System.Drawing.Point(5, 4)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(130, 18)
        Me.Label7.TabIndex = 108
        Me.Label7.Text = "Display"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbTextTrimming
        '
        Me.cmbTextTrimming.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTextTrimming.Location = New System.Drawing.Point(141, 190)
        Me.cmbTextTrimming.Name = "cmbTextTrimming"
        Me.cmbTextTrimming.Size = New System.Drawing.Size(176, 21)
        Me.cmbTextTrimming.TabIndex = 115
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Location = New System.Drawing.Point(4, 193)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(81, 18)
        Me.Label5.TabIndex = 114
        Me.Label5.Text = "TextTrimming"
        '
        'cmbTextEffect
        '
        Me.cmbTextEffect.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTextEffect.Location = New System.Drawing.Point(141, 163)
        Me.cmbTextEffect.Name = "cmbTextEffect"
        Me.cmbTextEffect.Size = New System.Drawing.Size(176, 21)
        Me.cmbTextEffect.TabIndex = 113
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(4, 166)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(81, 18)
        Me.Label4.TabIndex = 112
        Me.Label4.Text = "TextEffect"
        '
        'cmbTextDirection
        '
        Me.cmbTextDirection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTextDirection.Location = New System.Drawing.Point(141, 136)
        Me.cmbTextDirection.Name = "cmbTextDirection"
        Me.cmbTextDirection.Size = New System.Drawing.Size(176, 21)
        Me.cmbTextDirection.TabIndex = 111
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(4, 139)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(81, 18)
        Me.Label1.TabIndex = 110
        Me.Label1.Text = "TextDirection"
        '
        'lblFont
        '
        Me.lblFont.BackColor = System.Drawing.Color.Transparent
        Me.lblFont.Location = New System.Drawing.Point(141, 29)
        Me.lblFont.Name = "lblFont"
        Me.lblFont.Size = New System.Drawing.Size(86, 21)
        Me.lblFont.TabIndex = 109
        Me.lblFont.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelBackColor
        '
        Me.LabelBackColor.BackColor = System.Drawing.Color.Transparent
        Me.LabelBackColor.Location = New System.Drawing.Point(4, 57)
        Me.LabelBackColor.Name = "LabelBackColor"
        Me.LabelBackColor.Size = New System.Drawing.Size(124, 16)
        Me.LabelBackColor.TabIndex = 92
        Me.LabelBackColor.Text = "BackColor"
        '
        'LabelSelectForeColorHeader
        '
        Me.LabelSelectForeColorHeader.Location = New System.Drawing.Point(235, 81)
        Me.LabelSelectForeColorHeader.Name = "LabelSelectForeColorHeader"
        Me.LabelSelectForeColorHeader.Size = New System.Drawing.Size(82, 24)
        Me.LabelSelectForeColorHeader.TabIndex = 106
        Me.LabelSelectForeColorHeader.Text = "Select..."
        Me.LabelSelectForeColorHeader.UseVisualStyleBackColor = True
        '
        'LabelFont
        '
        Me.LabelFont.BackColor = System.Drawing.Color.Transparent
        Me.LabelFont.Location = New System.Drawing.Point(4, 30)
        Me.LabelFont.Name = "LabelFont"
        Me.LabelFont.Size = New System.Drawing.Size(124, 16)
        Me.LabelFont.TabIndex = 91
        Me.LabelFont.Text = "Font"
        '
        'LabelSelectbackColorHeader
        '
        Me.LabelSelectbackColorHeader.Location = New System.Drawing.Point(235, 53)
        Me.LabelSelectbackColorHeader.Name = "LabelSelectbackColorHeader"
        Me.LabelSelectbackColorHeader.Size = New System.Drawing.Size(82, 24)
        Me.LabelSelectbackColorHeader.TabIndex = 105
        Me.LabelSelectbackColorHeader.Text = "Select..."
        Me.LabelSelectbackColorHeader.UseVisualStyleBackColor = True
        '
        'LabelForeColor
        '
        Me.LabelForeColor.BackColor = System.Drawing.Color.Transparent
        Me.LabelForeColor.Location = New System.Drawing.Point(4, 86)
        Me.LabelForeColor.Name = "LabelForeColor"
        Me.LabelForeColor.Size = New System.Drawing.Size(124, 16)
        Me.LabelForeColor.TabIndex = 93
        Me.LabelForeColor.Text = "ForeColor"
        '
        'LabelSelectFontHeader
        '
        Me.LabelSelectFontHeader.Location = New System.Drawing.Point(235, 27)
        Me.LabelSelectFontHeader.Name = "LabelSelectFontHeader"
        Me.LabelSelectFontHeader.Size = New System.Drawing.Size(82, 24)
        Me.LabelSelectFontHeader.TabIndex = 104
        Me.LabelSelectFontHeader.Text = "Select..."
        Me.LabelSelectFontHeader.UseVisualStyleBackColor = True
        '
        'cboTextAlign
        '
        Me.cboTextAlign.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTextAlign.Location = New System.Drawing.Point(141, 109)
        Me.cboTextAlign.Name = "cboTextAlign"
        Me.cboTextAlign.Size = New System.Drawing.Size(176, 21)
        Me.cboTextAlign.TabIndex = 101
        '
        'LabelTextAlign
        '
        Me.LabelTextAlign.BackColor = System.Drawing.Color.Transparent
        Me.LabelTextAlign.Location = New System.Drawing.Point(4, 112)
        Me.LabelTextAlign.Name = "LabelTextAlign"
        Me.LabelTextAlign.Size = New System.Drawing.Size(131, 18)
        Me.LabelTextAlign.TabIndex = 100
        Me.LabelTextAlign.Text = "TextAlign"
        '
        'GBSelectedStyle
        '
        Me.GBSelectedStyle.BackColor = System.Drawing.Color.Goldenrod
        Me.GBSelectedStyle.BackColor1 = System.Drawing.Color.Gold
        Me.GBSelectedStyle.BackColor2 = System.Drawing.Color.Goldenrod
        Me.GBSelectedStyle.Caption = "Selected Style"
        Me.GBSelectedStyle.Dock = System.Windows.Forms.DockStyle.Top
        Me.GBSelectedStyle.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.GBSelectedStyle.ForeColor = System.Drawing.Color.Black
        Me.GBSelectedStyle.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Horizontal
        Me.GBSelectedStyle.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.GBSelectedStyle.ImageMargin = New System.Windows.Forms.Padding(0)
        Me.GBSelectedStyle.img = Nothing
        Me.GBSelectedStyle.Location = New System.Drawing.Point(0, 0)
        Me.GBSelectedStyle.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GBSelectedStyle.Name = "GBSelectedStyle"
        Me.GBSelectedStyle.Size = New System.Drawing.Size(812, 20)
        Me.GBSelectedStyle.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.H3
        Me.GBSelectedStyle.TabIndex = 2
        Me.GBSelectedStyle.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.GBSelectedStyle.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.GBSelectedStyle.TextMargin = New System.Windows.Forms.Padding(5, 0, 0, 0)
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
        'TextBoxBackColorHeader
        '
        Me.TextBoxBackColorHeader.BackColor = System.Drawing.SystemColors.Control
        Me.TextBoxBackColorHeader.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBoxBackColorHeader.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.TextBoxBackColorHeader.Location = New System.Drawing.Point(141, 56)
        Me.TextBoxBackColorHeader.Name = "TextBoxBackColorHeader"
        Me.TextBoxBackColorHeader.Size = New System.Drawing.Size(84, 18)
        Me.TextBoxBackColorHeader.TabIndex = 116
        Me.TextBoxBackColorHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBoxForeColorHeader
        '
        Me.TextBoxForeColorHeader.BackColor = System.Drawing.Color.Black
        Me.TextBoxForeColorHeader.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBoxForeColorHeader.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.TextBoxForeColorHeader.Location = New System.Drawing.Point(141, 84)
        Me.TextBoxForeColorHeader.Name = "TextBoxForeColorHeader"
        Me.TextBoxForeColorHeader.Size = New System.Drawing.Size(84, 18)
        Me.TextBoxForeColorHeader.TabIndex = 117
        Me.TextBoxForeColorHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBoxBorderColorHeader
        '
        Me.TextBoxBorderColorHeader.BackColor = System.Drawing.SystemColors.Control
        Me.TextBoxBorderColorHeader.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBoxBorderColorHeader.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.TextBoxBorderColorHeader.Location = New System.Drawing.Point(131, 34)
        Me.TextBoxBorderColorHeader.Name = "TextBoxBorderColorHeader"
        Me.TextBoxBorderColorHeader.Size = New System.Drawing.Size(86, 18)
        Me.TextBoxBorderColorHeader.TabIndex = 109
        Me.TextBoxBorderColorHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'QueryContextTableProperty
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Ivory
        Me.Controls.Add(Me.PanelRight)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.PanelLeft)
        Me.Controls.Add(Me.ToolStripGeneral)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Name = "QueryContextTableProperty"
        Me.Size = New System.Drawing.Size(1005, 267)
        Me.ToolStripGeneral.ResumeLayout(False)
        Me.ToolStripGeneral.PerformLayout()
        Me.PanelLeft.ResumeLayout(False)
        Me.PanelRight.ResumeLayout(False)
        Me.pnlHeaderTextAndBorder.ResumeLayout(False)
        Me.pnlBorder.ResumeLayout(False)
        CType(Me.numBorderWidth, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlHeaderTextContainer.ResumeLayout(False)
        Me.pnlHeaderText.ResumeLayout(False)
        CType(Me.numTrimChars, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFont.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
