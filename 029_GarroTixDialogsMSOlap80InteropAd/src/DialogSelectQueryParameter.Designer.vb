<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogSelectQueryParameter
    Inherits Global.GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.tabMain = New Global.GarroTix.Controls.ControlBase.SuperTabStandard()
        Me.tpGeneral = New Global.GarroTix.Controls.ControlBase.SuperTabPage()
        Me.GroupBoxMore = New System.Windows.Forms.GroupBox()
        Me.txtDatabaseName = New System.Windows.Forms.TextBox()
        Me.LabelDatabseName = New System.Windows.Forms.Label()
        Me.txtCubeName = New System.Windows.Forms.TextBox()
        Me.LabelCubeName = New System.Windows.Forms.Label()
        Me.txtServerName = New System.Windows.Forms.TextBox()
        Me.LabelServerName = New System.Windows.Forms.Label()
        Me.txtDataType = New System.Windows.Forms.TextBox()
        Me.LabelParameterDataType = New System.Windows.Forms.Label()
        Me.txtItemType = New System.Windows.Forms.TextBox()
        Me.txtSubstitutionMode = New System.Windows.Forms.TextBox()
        Me.LabelItemType = New System.Windows.Forms.Label()
        Me.LabelSubstitutionMode = New System.Windows.Forms.Label()
        Me.GroupBoxValue = New System.Windows.Forms.GroupBox()
        Me.LabelReset = New Global.CubesPlayer.GlassButton()
        Me.LabelChange = New Global.CubesPlayer.GlassButton()
        Me.LabelMore = New Global.CubesPlayer.GlassButton()
        Me.txtCurrentValue = New System.Windows.Forms.TextBox()
        Me.LabelCurrentValue = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtDefaultValue = New System.Windows.Forms.TextBox()
        Me.LabelDefaultValue = New System.Windows.Forms.Label()
        Me.txtDescription = New System.Windows.Forms.TextBox()
        Me.LabelDescription = New System.Windows.Forms.Label()
        Me.tpMdxCommand = New Global.GarroTix.Controls.ControlBase.SuperTabPage()
        Me.MdxQueryEditor = New Global.GarroTix.Controls.MSOlap80.InteropAdomd.MdxQueryEditor()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.RBCurrentMdx = New System.Windows.Forms.RadioButton()
        Me.RBDefaultMdx = New System.Windows.Forms.RadioButton()
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.PanelBottom.SuspendLayout()
        Me.tpGeneral.SuspendLayout()
        Me.GroupBoxMore.SuspendLayout()
        Me.GroupBoxValue.SuspendLayout()
        Me.tpMdxCommand.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 636, 50)
        Me.PanelTop.PanelText = "Set the new value for the selected MDX parameter."
        Me.PanelTop.Size = New System.Drawing.Size(636, 50)
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 410)
        Me.PanelBottom.Size = New System.Drawing.Size(636, 56)
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Location = New System.Drawing.Point(5, 17)
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(673, 17)
        '
        'ButtonOk
        '
        Me.ButtonOk.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.ButtonOk.Enabled = True
        Me.ButtonOk.Location = New System.Drawing.Point(542, 18)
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
        Me.tabMain.DrawBorder = True
        Me.tabMain.DrawBorderColor = System.Drawing.Color.FromArgb(127, 127, 127)
        Me.tabMain.DrawSeperator = False
        Me.tabMain.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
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
        Me.tabMain.SelectedTabPage = Me.tpGeneral
        Me.tabMain.ShrinkPagesToFit = True
        Me.tabMain.Size = New System.Drawing.Size(636, 360)
        Me.tabMain.SuperHeaderType = Global.GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.Gradient
        Me.tabMain.SuperTabPages.Add(Me.tpGeneral)
        Me.tabMain.SuperTabPages.Add(Me.tpMdxCommand)
        Me.tabMain.TabAreaColor = System.Drawing.Color.FromArgb(248, 248, 248)
        Me.tabMain.TabBoxInnerColor = System.Drawing.Color.White
        Me.tabMain.TabBoxLineColor = System.Drawing.SystemColors.ControlDark
        Me.tabMain.TabIndex = 7
        Me.tabMain.TabLook = Global.GarroTix.Controls.ControlBase.SuperTabStandard.TabLookEnum.Flat
        Me.tabMain.TextAlignment = System.Drawing.StringAlignment.Near
        Me.tabMain.TextColor = System.Drawing.SystemColors.ControlText
        Me.tabMain.TextInactiveColor = System.Drawing.Color.FromArgb(128, 0, 0, 0)
        '
        'tpGeneral
        '
        Me.tpGeneral.BackColor = System.Drawing.SystemColors.Control
        Me.tpGeneral.BackColor1 = System.Drawing.SystemColors.Control
        Me.tpGeneral.BackColor2 = System.Drawing.SystemColors.Control
        Me.tpGeneral.Control = Nothing
        Me.tpGeneral.Controls.Add(Me.GroupBoxMore)
        Me.tpGeneral.Controls.Add(Me.GroupBoxValue)
        Me.tpGeneral.Controls.Add(Me.txtName)
        Me.tpGeneral.Controls.Add(Me.Label3)
        Me.tpGeneral.Controls.Add(Me.txtDefaultValue)
        Me.tpGeneral.Controls.Add(Me.LabelDefaultValue)
        Me.tpGeneral.Controls.Add(Me.txtDescription)
        Me.tpGeneral.Controls.Add(Me.LabelDescription)
        Me.tpGeneral.DrawBounds = New System.Drawing.Rectangle(3, 0, 46, 23)
        Me.tpGeneral.Image = Nothing
        Me.tpGeneral.ImageList = Nothing
        Me.tpGeneral.Location = New System.Drawing.Point(0, 0)
        Me.tpGeneral.Name = "tpGeneral"
        Me.tpGeneral.Selected = True
        Me.tpGeneral.Size = New System.Drawing.Size(634, 335)
        Me.tpGeneral.StartFocus = Nothing
        Me.tpGeneral.TabIndex = 0
        Me.tpGeneral.Title = "General"
        Me.tpGeneral.ToolTip = ""
        '
        'GroupBoxMore
        '
        Me.GroupBoxMore.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.GroupBoxMore.Controls.Add(Me.txtDatabaseName)
        Me.GroupBoxMore.Controls.Add(Me.LabelDatabseName)
        Me.GroupBoxMore.Controls.Add(Me.txtCubeName)
        Me.GroupBoxMore.Controls.Add(Me.LabelCubeName)
        Me.GroupBoxMore.Controls.Add(Me.txtServerName)
        Me.GroupBoxMore.Controls.Add(Me.LabelServerName)
        Me.GroupBoxMore.Controls.Add(Me.txtDataType)
        Me.GroupBoxMore.Controls.Add(Me.LabelParameterDataType)
        Me.GroupBoxMore.Controls.Add(Me.txtItemType)
        Me.GroupBoxMore.Controls.Add(Me.txtSubstitutionMode)
        Me.GroupBoxMore.Controls.Add(Me.LabelItemType)
        Me.GroupBoxMore.Controls.Add(Me.LabelSubstitutionMode)
        Me.GroupBoxMore.Location = New System.Drawing.Point(11, 330)
        Me.GroupBoxMore.Name = "GroupBoxMore"
        Me.GroupBoxMore.Size = New System.Drawing.Size(618, 167)
        Me.GroupBoxMore.TabIndex = 59
        Me.GroupBoxMore.TabStop = False
        Me.GroupBoxMore.Visible = False
        '
        'txtDatabaseName
        '
        Me.txtDatabaseName.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.txtDatabaseName.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtDatabaseName.Location = New System.Drawing.Point(103, 114)
        Me.txtDatabaseName.Name = "txtDatabaseName"
        Me.txtDatabaseName.ReadOnly = True
        Me.txtDatabaseName.Size = New System.Drawing.Size(509, 21)
        Me.txtDatabaseName.TabIndex = 62
        '
        'LabelDatabseName
        '
        Me.LabelDatabseName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelDatabseName.Location = New System.Drawing.Point(8, 119)
        Me.LabelDatabseName.Name = "LabelDatabseName"
        Me.LabelDatabseName.Size = New System.Drawing.Size(88, 16)
        Me.LabelDatabseName.TabIndex = 61
        Me.LabelDatabseName.Text = "Database Name"
        '
        'txtCubeName
        '
        Me.txtCubeName.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.txtCubeName.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtCubeName.Location = New System.Drawing.Point(103, 139)
        Me.txtCubeName.Name = "txtCubeName"
        Me.txtCubeName.ReadOnly = True
        Me.txtCubeName.Size = New System.Drawing.Size(509, 21)
        Me.txtCubeName.TabIndex = 60
        '
        'LabelCubeName
        '
        Me.LabelCubeName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelCubeName.Location = New System.Drawing.Point(8, 146)
        Me.LabelCubeName.Name = "LabelCubeName"
        Me.LabelCubeName.Size = New System.Drawing.Size(72, 16)
        Me.LabelCubeName.TabIndex = 59
        Me.LabelCubeName.Text = "Cube Name"
        '
        'txtServerName
        '
        Me.txtServerName.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.txtServerName.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtServerName.Location = New System.Drawing.Point(103, 90)
        Me.txtServerName.Name = "txtServerName"
        Me.txtServerName.ReadOnly = True
        Me.txtServerName.Size = New System.Drawing.Size(509, 21)
        Me.txtServerName.TabIndex = 58
        '
        'LabelServerName
        '
        Me.LabelServerName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelServerName.Location = New System.Drawing.Point(8, 93)
        Me.LabelServerName.Name = "LabelServerName"
        Me.LabelServerName.Size = New System.Drawing.Size(72, 16)
        Me.LabelServerName.TabIndex = 57
        Me.LabelServerName.Text = "Server Name"
        '
        'txtDataType
        '
        Me.txtDataType.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.txtDataType.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtDataType.Location = New System.Drawing.Point(103, 66)
        Me.txtDataType.Name = "txtDataType"
        Me.txtDataType.ReadOnly = True
        Me.txtDataType.Size = New System.Drawing.Size(509, 21)
        Me.txtDataType.TabIndex = 56
        '
        'LabelParameterDataType
        '
        Me.LabelParameterDataType.Location = New System.Drawing.Point(7, 67)
        Me.LabelParameterDataType.Name = "LabelParameterDataType"
        Me.LabelParameterDataType.Size = New System.Drawing.Size(89, 16)
        Me.LabelParameterDataType.TabIndex = 55
        Me.LabelParameterDataType.Text = "Datatype"
        '
        'txtItemType
        '
        Me.txtItemType.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.txtItemType.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtItemType.Location = New System.Drawing.Point(103, 42)
        Me.txtItemType.Name = "txtItemType"
        Me.txtItemType.ReadOnly = True
        Me.txtItemType.Size = New System.Drawing.Size(509, 21)
        Me.txtItemType.TabIndex = 54
        '
        'txtSubstitutionMode
        '
        Me.txtSubstitutionMode.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.txtSubstitutionMode.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtSubstitutionMode.Location = New System.Drawing.Point(103, 18)
        Me.txtSubstitutionMode.Name = "txtSubstitutionMode"
        Me.txtSubstitutionMode.ReadOnly = True
        Me.txtSubstitutionMode.Size = New System.Drawing.Size(509, 21)
        Me.txtSubstitutionMode.TabIndex = 53
        '
        'LabelItemType
        '
        Me.LabelItemType.Location = New System.Drawing.Point(5, 43)
        Me.LabelItemType.Name = "LabelItemType"
        Me.LabelItemType.Size = New System.Drawing.Size(88, 16)
        Me.LabelItemType.TabIndex = 52
        Me.LabelItemType.Text = "Item type"
        '
        'LabelSubstitutionMode
        '
        Me.LabelSubstitutionMode.Location = New System.Drawing.Point(5, 18)
        Me.LabelSubstitutionMode.Name = "LabelSubstitutionMode"
        Me.LabelSubstitutionMode.Size = New System.Drawing.Size(96, 16)
        Me.LabelSubstitutionMode.TabIndex = 51
        Me.LabelSubstitutionMode.Text = "Substitution mode"
        '
        'GroupBoxValue
        '
        Me.GroupBoxValue.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.GroupBoxValue.Controls.Add(Me.LabelReset)
        Me.GroupBoxValue.Controls.Add(Me.LabelChange)
        Me.GroupBoxValue.Controls.Add(Me.LabelMore)
        Me.GroupBoxValue.Controls.Add(Me.txtCurrentValue)
        Me.GroupBoxValue.Controls.Add(Me.LabelCurrentValue)
        Me.GroupBoxValue.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.GroupBoxValue.Location = New System.Drawing.Point(9, 175)
        Me.GroupBoxValue.Name = "GroupBoxValue"
        Me.GroupBoxValue.Size = New System.Drawing.Size(620, 149)
        Me.GroupBoxValue.TabIndex = 58
        Me.GroupBoxValue.TabStop = False
        Me.GroupBoxValue.Text = "Current value"
        '
        'LabelReset
        '
        Me.LabelReset.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelReset.CornerRadius = 3
        Me.LabelReset.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelReset.InnerBorderColor = System.Drawing.Color.Gray
        Me.LabelReset.Location = New System.Drawing.Point(526, 112)
        Me.LabelReset.Name = "LabelReset"
        Me.LabelReset.Size = New System.Drawing.Size(88, 26)
        Me.LabelReset.TabIndex = 45
        Me.LabelReset.Text = "Reset"
        '
        'LabelChange
        '
        Me.LabelChange.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelChange.CornerRadius = 3
        Me.LabelChange.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelChange.InnerBorderColor = System.Drawing.Color.Gray
        Me.LabelChange.Location = New System.Drawing.Point(432, 112)
        Me.LabelChange.Name = "LabelChange"
        Me.LabelChange.Size = New System.Drawing.Size(88, 26)
        Me.LabelChange.TabIndex = 44
        Me.LabelChange.Text = "Change..."
        '
        'LabelMore
        '
        Me.LabelMore.CornerRadius = 3
        Me.LabelMore.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelMore.InnerBorderColor = System.Drawing.Color.Gray
        Me.LabelMore.Location = New System.Drawing.Point(7, 112)
        Me.LabelMore.Name = "LabelMore"
        Me.LabelMore.Size = New System.Drawing.Size(88, 26)
        Me.LabelMore.TabIndex = 43
        Me.LabelMore.Text = "More"
        '
        'txtCurrentValue
        '
        Me.txtCurrentValue.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.txtCurrentValue.BackColor = System.Drawing.SystemColors.Control
        Me.txtCurrentValue.Location = New System.Drawing.Point(95, 24)
        Me.txtCurrentValue.Multiline = True
        Me.txtCurrentValue.Name = "txtCurrentValue"
        Me.txtCurrentValue.ReadOnly = True
        Me.txtCurrentValue.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtCurrentValue.Size = New System.Drawing.Size(519, 82)
        Me.txtCurrentValue.TabIndex = 37
        '
        'LabelCurrentValue
        '
        Me.LabelCurrentValue.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.LabelCurrentValue.Location = New System.Drawing.Point(5, 28)
        Me.LabelCurrentValue.Name = "LabelCurrentValue"
        Me.LabelCurrentValue.Size = New System.Drawing.Size(85, 17)
        Me.LabelCurrentValue.TabIndex = 36
        Me.LabelCurrentValue.Text = "Value"
        '
        'txtName
        '
        Me.txtName.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.txtName.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtName.Location = New System.Drawing.Point(104, 8)
        Me.txtName.Name = "txtName"
        Me.txtName.ReadOnly = True
        Me.txtName.Size = New System.Drawing.Size(519, 21)
        Me.txtName.TabIndex = 57
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(9, 12)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(96, 16)
        Me.Label3.TabIndex = 56
        Me.Label3.Text = "Name"
        '
        'txtDefaultValue
        '
        Me.txtDefaultValue.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.txtDefaultValue.BackColor = System.Drawing.SystemColors.Control
        Me.txtDefaultValue.Location = New System.Drawing.Point(104, 87)
        Me.txtDefaultValue.Multiline = True
        Me.txtDefaultValue.Name = "txtDefaultValue"
        Me.txtDefaultValue.ReadOnly = True
        Me.txtDefaultValue.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDefaultValue.Size = New System.Drawing.Size(519, 82)
        Me.txtDefaultValue.TabIndex = 55
        '
        'LabelDefaultValue
        '
        Me.LabelDefaultValue.Location = New System.Drawing.Point(9, 92)
        Me.LabelDefaultValue.Name = "LabelDefaultValue"
        Me.LabelDefaultValue.Size = New System.Drawing.Size(88, 16)
        Me.LabelDefaultValue.TabIndex = 54
        Me.LabelDefaultValue.Text = "Default value"
        '
        'txtDescription
        '
        Me.txtDescription.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.txtDescription.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtDescription.Location = New System.Drawing.Point(104, 32)
        Me.txtDescription.Multiline = True
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.ReadOnly = True
        Me.txtDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDescription.Size = New System.Drawing.Size(519, 48)
        Me.txtDescription.TabIndex = 53
        '
        'LabelDescription
        '
        Me.LabelDescription.Location = New System.Drawing.Point(5, 40)
        Me.LabelDescription.Name = "LabelDescription"
        Me.LabelDescription.Size = New System.Drawing.Size(80, 16)
        Me.LabelDescription.TabIndex = 52
        Me.LabelDescription.Text = "Description"
        '
        'tpMdxCommand
        '
        Me.tpMdxCommand.BackColor = System.Drawing.SystemColors.Control
        Me.tpMdxCommand.BackColor1 = System.Drawing.SystemColors.Control
        Me.tpMdxCommand.BackColor2 = System.Drawing.SystemColors.Control
        Me.tpMdxCommand.Control = Nothing
        Me.tpMdxCommand.Controls.Add(Me.MdxQueryEditor)
        Me.tpMdxCommand.Controls.Add(Me.Panel1)
        Me.tpMdxCommand.DrawBounds = New System.Drawing.Rectangle(50, 0, 31, 23)
        Me.tpMdxCommand.Image = Nothing
        Me.tpMdxCommand.ImageList = Nothing
        Me.tpMdxCommand.Location = New System.Drawing.Point(0, 0)
        Me.tpMdxCommand.Name = "tpMdxCommand"
        Me.tpMdxCommand.Selected = False
        Me.tpMdxCommand.Size = New System.Drawing.Size(634, 335)
        Me.tpMdxCommand.StartFocus = Nothing
        Me.tpMdxCommand.TabIndex = 1
        Me.tpMdxCommand.Title = "MDX"
        Me.tpMdxCommand.ToolTip = ""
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
        Me.MdxQueryEditor.Size = New System.Drawing.Size(634, 305)
        Me.MdxQueryEditor.TabIndex = 5
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.RBCurrentMdx)
        Me.Panel1.Controls.Add(Me.RBDefaultMdx)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 305)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(634, 30)
        Me.Panel1.TabIndex = 1
        '
        'RBCurrentMdx
        '
        Me.RBCurrentMdx.AutoSize = True
        Me.RBCurrentMdx.Location = New System.Drawing.Point(127, 8)
        Me.RBCurrentMdx.Name = "RBCurrentMdx"
        Me.RBCurrentMdx.Size = New System.Drawing.Size(62, 17)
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
        Me.RBDefaultMdx.Size = New System.Drawing.Size(60, 17)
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
        'DialogSelectQueryParameter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(636, 466)
        Me.Controls.Add(Me.tabMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "DialogSelectQueryParameter"
        Me.Text = "Set MDX parameter"
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.tabMain, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.tpGeneral.ResumeLayout(False)
        Me.tpGeneral.PerformLayout()
        Me.GroupBoxMore.ResumeLayout(False)
        Me.GroupBoxMore.PerformLayout()
        Me.GroupBoxValue.ResumeLayout(False)
        Me.GroupBoxValue.PerformLayout()
        Me.tpMdxCommand.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tabMain As Global.GarroTix.Controls.ControlBase.SuperTabStandard
    Friend WithEvents tpGeneral As Global.GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents tpMdxCommand As Global.GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents GroupBoxMore As System.Windows.Forms.GroupBox
    Friend WithEvents txtDatabaseName As System.Windows.Forms.TextBox
    Friend WithEvents LabelDatabseName As System.Windows.Forms.Label
    Friend WithEvents txtCubeName As System.Windows.Forms.TextBox
    Friend WithEvents LabelCubeName As System.Windows.Forms.Label
    Friend WithEvents txtServerName As System.Windows.Forms.TextBox
    Friend WithEvents LabelServerName As System.Windows.Forms.Label
    Friend WithEvents txtDataType As System.Windows.Forms.TextBox
    Friend WithEvents LabelParameterDataType As System.Windows.Forms.Label
    Friend WithEvents txtItemType As System.Windows.Forms.TextBox
    Friend WithEvents txtSubstitutionMode As System.Windows.Forms.TextBox
    Friend WithEvents LabelItemType As System.Windows.Forms.Label
    Friend WithEvents LabelSubstitutionMode As System.Windows.Forms.Label
    Friend WithEvents GroupBoxValue As System.Windows.Forms.GroupBox
    Friend WithEvents txtCurrentValue As System.Windows.Forms.TextBox
    Friend WithEvents LabelCurrentValue As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtDefaultValue As System.Windows.Forms.TextBox
    Friend WithEvents LabelDefaultValue As System.Windows.Forms.Label
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents LabelDescription As System.Windows.Forms.Label
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Friend WithEvents LabelReset As Global.CubesPlayer.GlassButton
    Friend WithEvents LabelChange As Global.CubesPlayer.GlassButton
    Friend WithEvents LabelMore As Global.CubesPlayer.GlassButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents RBCurrentMdx As System.Windows.Forms.RadioButton
    Friend WithEvents RBDefaultMdx As System.Windows.Forms.RadioButton
    Friend WithEvents MdxQueryEditor As Global.GarroTix.Controls.MSOlap80.InteropAdomd.MdxQueryEditor
End Class
