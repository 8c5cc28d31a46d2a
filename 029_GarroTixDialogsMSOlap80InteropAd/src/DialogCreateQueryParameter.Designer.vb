Partial Class DialogCreateQueryParameter
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DialogCreateQueryParameter))
        Me.tabMain = New GarroTix.Controls.ControlBase.SuperTabStandard
        Me.tpGeneral = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.CheckBoxLinkToUniqueName = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.ComboBoxLink = New System.Windows.Forms.ComboBox
        Me.ComboBoxAllow = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.CheckBoxRAG = New System.Windows.Forms.CheckBox
        Me.CheckBoxRAGcontroled = New System.Windows.Forms.CheckBox
        Me.TimeSelector1 = New TimeSelector
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.CheckBoxAutoSearch = New System.Windows.Forms.CheckBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.LabelAutoSearch = New System.Windows.Forms.Label
        Me.CheckBoxAutoRun = New System.Windows.Forms.CheckBox
        Me.CheckBoxAutoSelect = New System.Windows.Forms.CheckBox
        Me.LabelAutoSelect = New System.Windows.Forms.Label
        Me.LabelFunction = New System.Windows.Forms.Label
        Me.LabelCriteria = New System.Windows.Forms.Label
        Me.LabelLimit = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.CheckBoxTimeFunction = New System.Windows.Forms.CheckBox
        Me.ComboBoxFunction = New System.Windows.Forms.ComboBox
        Me.TextBoxCriteria = New System.Windows.Forms.TextBox
        Me.ComboBoxLimit = New System.Windows.Forms.ComboBox
        Me.LabelDisplayName = New System.Windows.Forms.Label
        Me.txtDisplayName = New System.Windows.Forms.TextBox
        Me.GroupBoxMemberProperty = New System.Windows.Forms.GroupBox
        Me.txtMemberPropertyName = New System.Windows.Forms.TextBox
        Me.LabelMPUniqueName = New System.Windows.Forms.Label
        Me.txtMemberPropertyLevelName = New System.Windows.Forms.TextBox
        Me.LabelMPLevelUniqueName = New System.Windows.Forms.Label
        Me.cmbParameterDatatype = New System.Windows.Forms.ComboBox
        Me.LabelDataType = New System.Windows.Forms.Label
        Me.cmbItemType = New System.Windows.Forms.ComboBox
        Me.cmbSubstitutionMode = New System.Windows.Forms.ComboBox
        Me.LabelItemType = New System.Windows.Forms.Label
        Me.LabelSubstitution = New System.Windows.Forms.Label
        Me.txtParameterDefaultValue = New System.Windows.Forms.TextBox
        Me.LabelDefault = New System.Windows.Forms.Label
        Me.txtParameterStartingPosition = New System.Windows.Forms.TextBox
        Me.LabelIndex = New System.Windows.Forms.Label
        Me.txtParameterDescription = New System.Windows.Forms.TextBox
        Me.txtParameterName = New System.Windows.Forms.TextBox
        Me.LabelDescription = New System.Windows.Forms.Label
        Me.LabelName = New System.Windows.Forms.Label
        Me.tpMdxCommand = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.txtMdxCommand = New GarroTix.Controls.MSOlap80.InteropAdomd.MdxQueryEditor
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.cmdSelect = New System.Windows.Forms.Button
        Me.cmdReset = New System.Windows.Forms.Button
        Me.chkExtendedSelection = New System.Windows.Forms.CheckBox
        Me.tpSubstitutionList = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.btnImportList = New System.Windows.Forms.Button
        Me.cmdListItemDelete = New System.Windows.Forms.Button
        Me.cmdListItemAdd = New System.Windows.Forms.Button
        Me.C1FlexSubstitutionList = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.LabelSubsitutionList = New System.Windows.Forms.Label
        Me.tpSubstitutionCommand = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.ButtonCreateLinkedParameter = New System.Windows.Forms.Button
        Me.txtParameterSubstitutionMDX = New GarroTix.Controls.MSOlap80.InteropAdomd.MdxQueryEditor
        Me.cmdTest = New System.Windows.Forms.Button
        Me.GroupBoxTarget = New System.Windows.Forms.GroupBox
        Me.cmdSelectCube = New System.Windows.Forms.Button
        Me.LabelConnect = New System.Windows.Forms.Button
        Me.cboServers = New System.Windows.Forms.ComboBox
        Me.cmdSearchServer = New GarroTix.Controls.ControlBase.SuperButton
        Me.txtDatabaseName = New System.Windows.Forms.TextBox
        Me.LabelDatabseName = New System.Windows.Forms.Label
        Me.txtCubeName = New System.Windows.Forms.TextBox
        Me.LabelCubeName = New System.Windows.Forms.Label
        Me.txtServerName = New System.Windows.Forms.TextBox
        Me.LabelServerName = New System.Windows.Forms.Label
        Me.cmbMdxSubstitutionKey = New System.Windows.Forms.ComboBox
        Me.LabelReplace = New System.Windows.Forms.Label
        Me.cmbMdxSubstitutionDisplay = New System.Windows.Forms.ComboBox
        Me.LabelDisplay = New System.Windows.Forms.Label
        Me.LabelExecuteMDX = New System.Windows.Forms.Label
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.PanelBottom.SuspendLayout()
        Me.tpGeneral.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBoxMemberProperty.SuspendLayout()
        Me.tpMdxCommand.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.tpSubstitutionList.SuspendLayout()
        CType(Me.C1FlexSubstitutionList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpSubstitutionCommand.SuspendLayout()
        Me.GroupBoxTarget.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 702, 49)
        Me.PanelTop.PanelText = " An MDX query can have one or more defined parameters. You can define all the par" & _
            "ameter elements here. This functionality should be used by expert users only! "
        Me.PanelTop.Size = New System.Drawing.Size(702, 49)
        Me.PanelTop.Visible = False
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 621)
        Me.PanelBottom.Size = New System.Drawing.Size(702, 48)
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonHelp.Location = New System.Drawing.Point(6, 10)
        Me.ButtonHelp.TabIndex = 24
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.Location = New System.Drawing.Point(590, 10)
        Me.ButtonCancel.Size = New System.Drawing.Size(100, 26)
        Me.ButtonCancel.TabIndex = 22
        '
        'ButtonOk
        '
        Me.ButtonOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOk.Location = New System.Drawing.Point(480, 10)
        Me.ButtonOk.Size = New System.Drawing.Size(100, 26)
        Me.ButtonOk.TabIndex = 23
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
        Me.tabMain.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.tabMain.DrawSeperator = True
        Me.tabMain.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.tabMain.HeaderEndColor = System.Drawing.SystemColors.InactiveCaption
        Me.tabMain.HeaderForeColor = System.Drawing.SystemColors.HighlightText
        Me.tabMain.HeaderStartColor = System.Drawing.SystemColors.Highlight
        Me.tabMain.HideTabs = False
        Me.tabMain.ImageList = Nothing
        Me.tabMain.Location = New System.Drawing.Point(0, 49)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.PositionTop = True
        Me.tabMain.RecordFocus = True
        Me.tabMain.SelectedPageIndex = 0
        Me.tabMain.SelectedTabPage = Me.tpGeneral
        Me.tabMain.ShrinkPagesToFit = True
        Me.tabMain.Size = New System.Drawing.Size(702, 572)
        Me.tabMain.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.Outlook2003
        Me.tabMain.SuperTabPages.Add(Me.tpGeneral)
        Me.tabMain.SuperTabPages.Add(Me.tpMdxCommand)
        Me.tabMain.SuperTabPages.Add(Me.tpSubstitutionList)
        Me.tabMain.SuperTabPages.Add(Me.tpSubstitutionCommand)
        Me.tabMain.TabAreaColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.tabMain.TabBoxInnerColor = System.Drawing.Color.White
        Me.tabMain.TabBoxLineColor = System.Drawing.SystemColors.ControlDark
        Me.tabMain.TabIndex = 7
        Me.tabMain.TabLook = GarroTix.Controls.ControlBase.SuperTabStandard.TabLookEnum.Office2003
        Me.tabMain.TextAlignment = System.Drawing.StringAlignment.Center
        Me.tabMain.TextColor = System.Drawing.SystemColors.ControlText
        Me.tabMain.TextInactiveColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        '
        'tpGeneral
        '
        Me.tpGeneral.BackColor = System.Drawing.Color.White
        Me.tpGeneral.BackColor1 = System.Drawing.SystemColors.Control
        Me.tpGeneral.BackColor2 = System.Drawing.SystemColors.Control
        Me.tpGeneral.Control = Nothing
        Me.tpGeneral.Controls.Add(Me.GroupBox2)
        Me.tpGeneral.Controls.Add(Me.ComboBoxAllow)
        Me.tpGeneral.Controls.Add(Me.Label2)
        Me.tpGeneral.Controls.Add(Me.GroupBox1)
        Me.tpGeneral.Controls.Add(Me.LabelDisplayName)
        Me.tpGeneral.Controls.Add(Me.txtDisplayName)
        Me.tpGeneral.Controls.Add(Me.GroupBoxMemberProperty)
        Me.tpGeneral.Controls.Add(Me.cmbParameterDatatype)
        Me.tpGeneral.Controls.Add(Me.LabelDataType)
        Me.tpGeneral.Controls.Add(Me.cmbItemType)
        Me.tpGeneral.Controls.Add(Me.cmbSubstitutionMode)
        Me.tpGeneral.Controls.Add(Me.LabelItemType)
        Me.tpGeneral.Controls.Add(Me.LabelSubstitution)
        Me.tpGeneral.Controls.Add(Me.txtParameterDefaultValue)
        Me.tpGeneral.Controls.Add(Me.LabelDefault)
        Me.tpGeneral.Controls.Add(Me.txtParameterStartingPosition)
        Me.tpGeneral.Controls.Add(Me.LabelIndex)
        Me.tpGeneral.Controls.Add(Me.txtParameterDescription)
        Me.tpGeneral.Controls.Add(Me.txtParameterName)
        Me.tpGeneral.Controls.Add(Me.LabelDescription)
        Me.tpGeneral.Controls.Add(Me.LabelName)
        Me.tpGeneral.DrawBounds = New System.Drawing.Rectangle(3, 4, 46, 19)
        Me.tpGeneral.Image = Nothing
        Me.tpGeneral.ImageList = Nothing
        Me.tpGeneral.Location = New System.Drawing.Point(0, 0)
        Me.tpGeneral.Name = "tpGeneral"
        Me.tpGeneral.Selected = True
        Me.tpGeneral.Size = New System.Drawing.Size(702, 549)
        Me.tpGeneral.StartFocus = Nothing
        Me.tpGeneral.TabIndex = 0
        Me.tpGeneral.Title = TAB_PAGE_GENERAL
        Me.tpGeneral.ToolTip = ""
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.BackColor = System.Drawing.Color.GhostWhite
        Me.GroupBox2.Controls.Add(Me.CheckBoxLinkToUniqueName)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.ComboBoxLink)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 279)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(686, 63)
        Me.GroupBox2.TabIndex = 82
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Options"
        '
        'CheckBoxLinkToUniqueName
        '
        Me.CheckBoxLinkToUniqueName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBoxLinkToUniqueName.AutoSize = True
        Me.CheckBoxLinkToUniqueName.Location = New System.Drawing.Point(346, 40)
        Me.CheckBoxLinkToUniqueName.Name = "CheckBoxLinkToUniqueName"
        Me.CheckBoxLinkToUniqueName.Size = New System.Drawing.Size(107, 17)
        Me.CheckBoxLinkToUniqueName.TabIndex = 9
        Me.CheckBoxLinkToUniqueName.Text = "use unique name"
        Me.CheckBoxLinkToUniqueName.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(6, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(304, 21)
        Me.Label1.TabIndex = 64
        Me.Label1.Text = "Hide parmeter and link it to parameter ..."
        '
        'ComboBoxLink
        '
        Me.ComboBoxLink.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxLink.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxLink.Location = New System.Drawing.Point(346, 14)
        Me.ComboBoxLink.Name = "ComboBoxLink"
        Me.ComboBoxLink.Size = New System.Drawing.Size(334, 21)
        Me.ComboBoxLink.TabIndex = 8
        '
        'ComboBoxAllow
        '
        Me.ComboBoxAllow.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxAllow.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxAllow.Location = New System.Drawing.Point(352, 252)
        Me.ComboBoxAllow.Name = "ComboBoxAllow"
        Me.ComboBoxAllow.Size = New System.Drawing.Size(340, 21)
        Me.ComboBoxAllow.TabIndex = 7
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(6, 252)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(304, 21)
        Me.Label2.TabIndex = 66
        Me.Label2.Text = "Allow user to select ... "
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.BackColor = System.Drawing.Color.LavenderBlush
        Me.GroupBox1.Controls.Add(Me.GroupBox4)
        Me.GroupBox1.Controls.Add(Me.TimeSelector1)
        Me.GroupBox1.Controls.Add(Me.GroupBox3)
        Me.GroupBox1.Controls.Add(Me.LabelFunction)
        Me.GroupBox1.Controls.Add(Me.LabelCriteria)
        Me.GroupBox1.Controls.Add(Me.LabelLimit)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.CheckBoxTimeFunction)
        Me.GroupBox1.Controls.Add(Me.ComboBoxFunction)
        Me.GroupBox1.Controls.Add(Me.TextBoxCriteria)
        Me.GroupBox1.Controls.Add(Me.ComboBoxLimit)
        Me.GroupBox1.Location = New System.Drawing.Point(7, 348)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(685, 122)
        Me.GroupBox1.TabIndex = 81
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Search"
        '
        'GroupBox4
        '
        Me.GroupBox4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox4.Controls.Add(Me.CheckBoxRAG)
        Me.GroupBox4.Controls.Add(Me.CheckBoxRAGcontroled)
        Me.GroupBox4.Location = New System.Drawing.Point(571, 21)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(108, 78)
        Me.GroupBox4.TabIndex = 85
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "RAG"
        '
        'CheckBoxRAG
        '
        Me.CheckBoxRAG.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBoxRAG.AutoSize = True
        Me.CheckBoxRAG.Location = New System.Drawing.Point(6, 34)
        Me.CheckBoxRAG.Name = "CheckBoxRAG"
        Me.CheckBoxRAG.Size = New System.Drawing.Size(47, 17)
        Me.CheckBoxRAG.TabIndex = 17
        Me.CheckBoxRAG.Text = "RAG"
        Me.CheckBoxRAG.UseVisualStyleBackColor = True
        '
        'CheckBoxRAGcontroled
        '
        Me.CheckBoxRAGcontroled.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBoxRAGcontroled.AutoSize = True
        Me.CheckBoxRAGcontroled.Location = New System.Drawing.Point(7, 15)
        Me.CheckBoxRAGcontroled.Name = "CheckBoxRAGcontroled"
        Me.CheckBoxRAGcontroled.Size = New System.Drawing.Size(95, 17)
        Me.CheckBoxRAGcontroled.TabIndex = 16
        Me.CheckBoxRAGcontroled.Text = "RAG controled"
        Me.CheckBoxRAGcontroled.UseVisualStyleBackColor = True
        '
        'TimeSelector1
        '
        Me.TimeSelector1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TimeSelector1.DayCaption = "Day"
        Me.TimeSelector1.Location = New System.Drawing.Point(98, 68)
        Me.TimeSelector1.MonthCaption = "Month"
        Me.TimeSelector1.Name = "TimeSelector1"
        Me.TimeSelector1.QuarterCaption = "Quarter"
        Me.TimeSelector1.Size = New System.Drawing.Size(367, 48)
        Me.TimeSelector1.TabIndex = 19
        Me.TimeSelector1.TimeString = "(Y+0)(Q+0)(M+0)(W+0)(D+0)"
        Me.TimeSelector1.Visible = False
        Me.TimeSelector1.WeekCaption = "Week"
        Me.TimeSelector1.YearCaption = "Year"
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.Controls.Add(Me.CheckBoxAutoSearch)
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Controls.Add(Me.LabelAutoSearch)
        Me.GroupBox3.Controls.Add(Me.CheckBoxAutoRun)
        Me.GroupBox3.Controls.Add(Me.CheckBoxAutoSelect)
        Me.GroupBox3.Controls.Add(Me.LabelAutoSelect)
        Me.GroupBox3.Location = New System.Drawing.Point(473, 21)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(92, 79)
        Me.GroupBox3.TabIndex = 83
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Auto"
        '
        'CheckBoxAutoSearch
        '
        Me.CheckBoxAutoSearch.AutoSize = True
        Me.CheckBoxAutoSearch.Location = New System.Drawing.Point(10, 17)
        Me.CheckBoxAutoSearch.Name = "CheckBoxAutoSearch"
        Me.CheckBoxAutoSearch.Size = New System.Drawing.Size(15, 14)
        Me.CheckBoxAutoSearch.TabIndex = 13
        Me.CheckBoxAutoSearch.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(31, 56)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(26, 13)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "Run"
        '
        'LabelAutoSearch
        '
        Me.LabelAutoSearch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelAutoSearch.AutoSize = True
        Me.LabelAutoSearch.Location = New System.Drawing.Point(31, 17)
        Me.LabelAutoSearch.Name = "LabelAutoSearch"
        Me.LabelAutoSearch.Size = New System.Drawing.Size(40, 13)
        Me.LabelAutoSearch.TabIndex = 13
        Me.LabelAutoSearch.Text = "Search"
        '
        'CheckBoxAutoRun
        '
        Me.CheckBoxAutoRun.AutoSize = True
        Me.CheckBoxAutoRun.Location = New System.Drawing.Point(10, 56)
        Me.CheckBoxAutoRun.Name = "CheckBoxAutoRun"
        Me.CheckBoxAutoRun.Size = New System.Drawing.Size(15, 14)
        Me.CheckBoxAutoRun.TabIndex = 15
        Me.CheckBoxAutoRun.UseVisualStyleBackColor = True
        '
        'CheckBoxAutoSelect
        '
        Me.CheckBoxAutoSelect.AutoSize = True
        Me.CheckBoxAutoSelect.Location = New System.Drawing.Point(10, 36)
        Me.CheckBoxAutoSelect.Name = "CheckBoxAutoSelect"
        Me.CheckBoxAutoSelect.Size = New System.Drawing.Size(15, 14)
        Me.CheckBoxAutoSelect.TabIndex = 14
        Me.CheckBoxAutoSelect.UseVisualStyleBackColor = True
        '
        'LabelAutoSelect
        '
        Me.LabelAutoSelect.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelAutoSelect.AutoSize = True
        Me.LabelAutoSelect.Location = New System.Drawing.Point(31, 36)
        Me.LabelAutoSelect.Name = "LabelAutoSelect"
        Me.LabelAutoSelect.Size = New System.Drawing.Size(36, 13)
        Me.LabelAutoSelect.TabIndex = 14
        Me.LabelAutoSelect.Text = "Select"
        '
        'LabelFunction
        '
        Me.LabelFunction.AutoSize = True
        Me.LabelFunction.Location = New System.Drawing.Point(6, 12)
        Me.LabelFunction.Name = "LabelFunction"
        Me.LabelFunction.Size = New System.Drawing.Size(48, 13)
        Me.LabelFunction.TabIndex = 68
        Me.LabelFunction.Text = "Function"
        '
        'LabelCriteria
        '
        Me.LabelCriteria.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelCriteria.AutoSize = True
        Me.LabelCriteria.Location = New System.Drawing.Point(111, 12)
        Me.LabelCriteria.Name = "LabelCriteria"
        Me.LabelCriteria.Size = New System.Drawing.Size(42, 13)
        Me.LabelCriteria.TabIndex = 69
        Me.LabelCriteria.Text = "Criteria"
        '
        'LabelLimit
        '
        Me.LabelLimit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelLimit.AutoSize = True
        Me.LabelLimit.Location = New System.Drawing.Point(383, 12)
        Me.LabelLimit.Name = "LabelLimit"
        Me.LabelLimit.Size = New System.Drawing.Size(28, 13)
        Me.LabelLimit.TabIndex = 70
        Me.LabelLimit.Text = "Limit"
        '
        'Label3
        '
        Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(29, 56)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(71, 13)
        Me.Label3.TabIndex = 77
        Me.Label3.Text = "Time function"
        '
        'CheckBoxTimeFunction
        '
        Me.CheckBoxTimeFunction.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBoxTimeFunction.AutoSize = True
        Me.CheckBoxTimeFunction.Location = New System.Drawing.Point(8, 56)
        Me.CheckBoxTimeFunction.Name = "CheckBoxTimeFunction"
        Me.CheckBoxTimeFunction.Size = New System.Drawing.Size(15, 14)
        Me.CheckBoxTimeFunction.TabIndex = 18
        Me.CheckBoxTimeFunction.UseVisualStyleBackColor = True
        '
        'ComboBoxFunction
        '
        Me.ComboBoxFunction.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxFunction.FormattingEnabled = True
        Me.ComboBoxFunction.Location = New System.Drawing.Point(6, 30)
        Me.ComboBoxFunction.Name = "ComboBoxFunction"
        Me.ComboBoxFunction.Size = New System.Drawing.Size(81, 21)
        Me.ComboBoxFunction.TabIndex = 10
        '
        'TextBoxCriteria
        '
        Me.TextBoxCriteria.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxCriteria.Location = New System.Drawing.Point(114, 30)
        Me.TextBoxCriteria.Name = "TextBoxCriteria"
        Me.TextBoxCriteria.Size = New System.Drawing.Size(245, 21)
        Me.TextBoxCriteria.TabIndex = 11
        '
        'ComboBoxLimit
        '
        Me.ComboBoxLimit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxLimit.FormattingEnabled = True
        Me.ComboBoxLimit.Items.AddRange(New Object() {"None", "50", "100", "200", "300", "500", "1000", "2000", "3000", "5000", "10000", "20000", "30000"})
        Me.ComboBoxLimit.Location = New System.Drawing.Point(386, 30)
        Me.ComboBoxLimit.Name = "ComboBoxLimit"
        Me.ComboBoxLimit.Size = New System.Drawing.Size(67, 21)
        Me.ComboBoxLimit.TabIndex = 12
        '
        'LabelDisplayName
        '
        Me.LabelDisplayName.Location = New System.Drawing.Point(6, 34)
        Me.LabelDisplayName.Name = "LabelDisplayName"
        Me.LabelDisplayName.Size = New System.Drawing.Size(139, 16)
        Me.LabelDisplayName.TabIndex = 62
        Me.LabelDisplayName.Text = "Display name"
        '
        'txtDisplayName
        '
        Me.txtDisplayName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDisplayName.Location = New System.Drawing.Point(151, 34)
        Me.txtDisplayName.Name = "txtDisplayName"
        Me.txtDisplayName.Size = New System.Drawing.Size(542, 21)
        Me.txtDisplayName.TabIndex = 2
        '
        'GroupBoxMemberProperty
        '
        Me.GroupBoxMemberProperty.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxMemberProperty.BackColor = System.Drawing.Color.WhiteSmoke
        Me.GroupBoxMemberProperty.Controls.Add(Me.txtMemberPropertyName)
        Me.GroupBoxMemberProperty.Controls.Add(Me.LabelMPUniqueName)
        Me.GroupBoxMemberProperty.Controls.Add(Me.txtMemberPropertyLevelName)
        Me.GroupBoxMemberProperty.Controls.Add(Me.LabelMPLevelUniqueName)
        Me.GroupBoxMemberProperty.Location = New System.Drawing.Point(6, 474)
        Me.GroupBoxMemberProperty.Name = "GroupBoxMemberProperty"
        Me.GroupBoxMemberProperty.Size = New System.Drawing.Size(684, 72)
        Me.GroupBoxMemberProperty.TabIndex = 60
        Me.GroupBoxMemberProperty.TabStop = False
        Me.GroupBoxMemberProperty.Text = "Member property"
        '
        'txtMemberPropertyName
        '
        Me.txtMemberPropertyName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMemberPropertyName.Enabled = False
        Me.txtMemberPropertyName.Location = New System.Drawing.Point(241, 43)
        Me.txtMemberPropertyName.Name = "txtMemberPropertyName"
        Me.txtMemberPropertyName.Size = New System.Drawing.Size(435, 21)
        Me.txtMemberPropertyName.TabIndex = 21
        '
        'LabelMPUniqueName
        '
        Me.LabelMPUniqueName.Location = New System.Drawing.Point(8, 46)
        Me.LabelMPUniqueName.Name = "LabelMPUniqueName"
        Me.LabelMPUniqueName.Size = New System.Drawing.Size(227, 16)
        Me.LabelMPUniqueName.TabIndex = 2
        Me.LabelMPUniqueName.Text = "Member property unique name"
        '
        'txtMemberPropertyLevelName
        '
        Me.txtMemberPropertyLevelName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMemberPropertyLevelName.Enabled = False
        Me.txtMemberPropertyLevelName.Location = New System.Drawing.Point(241, 18)
        Me.txtMemberPropertyLevelName.Name = "txtMemberPropertyLevelName"
        Me.txtMemberPropertyLevelName.Size = New System.Drawing.Size(435, 21)
        Me.txtMemberPropertyLevelName.TabIndex = 20
        '
        'LabelMPLevelUniqueName
        '
        Me.LabelMPLevelUniqueName.Location = New System.Drawing.Point(8, 21)
        Me.LabelMPLevelUniqueName.Name = "LabelMPLevelUniqueName"
        Me.LabelMPLevelUniqueName.Size = New System.Drawing.Size(227, 16)
        Me.LabelMPLevelUniqueName.TabIndex = 0
        Me.LabelMPLevelUniqueName.Text = "Member property level unique name"
        '
        'cmbParameterDatatype
        '
        Me.cmbParameterDatatype.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbParameterDatatype.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbParameterDatatype.Location = New System.Drawing.Point(153, 225)
        Me.cmbParameterDatatype.Name = "cmbParameterDatatype"
        Me.cmbParameterDatatype.Size = New System.Drawing.Size(539, 21)
        Me.cmbParameterDatatype.TabIndex = 6
        '
        'LabelDataType
        '
        Me.LabelDataType.Location = New System.Drawing.Point(6, 225)
        Me.LabelDataType.Name = "LabelDataType"
        Me.LabelDataType.Size = New System.Drawing.Size(141, 23)
        Me.LabelDataType.TabIndex = 58
        Me.LabelDataType.Text = "Parameter datatype"
        '
        'cmbItemType
        '
        Me.cmbItemType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbItemType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbItemType.Location = New System.Drawing.Point(153, 198)
        Me.cmbItemType.Name = "cmbItemType"
        Me.cmbItemType.Size = New System.Drawing.Size(540, 21)
        Me.cmbItemType.TabIndex = 5
        '
        'cmbSubstitutionMode
        '
        Me.cmbSubstitutionMode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbSubstitutionMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSubstitutionMode.Location = New System.Drawing.Point(153, 171)
        Me.cmbSubstitutionMode.Name = "cmbSubstitutionMode"
        Me.cmbSubstitutionMode.Size = New System.Drawing.Size(540, 21)
        Me.cmbSubstitutionMode.TabIndex = 4
        '
        'LabelItemType
        '
        Me.LabelItemType.Location = New System.Drawing.Point(8, 198)
        Me.LabelItemType.Name = "LabelItemType"
        Me.LabelItemType.Size = New System.Drawing.Size(141, 24)
        Me.LabelItemType.TabIndex = 55
        Me.LabelItemType.Text = "Item type"
        '
        'LabelSubstitution
        '
        Me.LabelSubstitution.Location = New System.Drawing.Point(6, 171)
        Me.LabelSubstitution.Name = "LabelSubstitution"
        Me.LabelSubstitution.Size = New System.Drawing.Size(141, 21)
        Me.LabelSubstitution.TabIndex = 54
        Me.LabelSubstitution.Text = "Substitution mode"
        '
        'txtParameterDefaultValue
        '
        Me.txtParameterDefaultValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtParameterDefaultValue.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.txtParameterDefaultValue.Location = New System.Drawing.Point(151, 99)
        Me.txtParameterDefaultValue.Multiline = True
        Me.txtParameterDefaultValue.Name = "txtParameterDefaultValue"
        Me.txtParameterDefaultValue.ReadOnly = True
        Me.txtParameterDefaultValue.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtParameterDefaultValue.Size = New System.Drawing.Size(542, 66)
        Me.txtParameterDefaultValue.TabIndex = 53
        '
        'LabelDefault
        '
        Me.LabelDefault.Location = New System.Drawing.Point(6, 101)
        Me.LabelDefault.Name = "LabelDefault"
        Me.LabelDefault.Size = New System.Drawing.Size(139, 22)
        Me.LabelDefault.TabIndex = 52
        Me.LabelDefault.Text = "Default value"
        '
        'txtParameterStartingPosition
        '
        Me.txtParameterStartingPosition.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.txtParameterStartingPosition.Location = New System.Drawing.Point(8, 144)
        Me.txtParameterStartingPosition.Name = "txtParameterStartingPosition"
        Me.txtParameterStartingPosition.ReadOnly = True
        Me.txtParameterStartingPosition.Size = New System.Drawing.Size(53, 21)
        Me.txtParameterStartingPosition.TabIndex = 51
        Me.txtParameterStartingPosition.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'LabelIndex
        '
        Me.LabelIndex.Location = New System.Drawing.Point(6, 123)
        Me.LabelIndex.Name = "LabelIndex"
        Me.LabelIndex.Size = New System.Drawing.Size(139, 18)
        Me.LabelIndex.TabIndex = 50
        Me.LabelIndex.Text = "Index position"
        '
        'txtParameterDescription
        '
        Me.txtParameterDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtParameterDescription.Location = New System.Drawing.Point(151, 61)
        Me.txtParameterDescription.Multiline = True
        Me.txtParameterDescription.Name = "txtParameterDescription"
        Me.txtParameterDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtParameterDescription.Size = New System.Drawing.Size(542, 32)
        Me.txtParameterDescription.TabIndex = 3
        '
        'txtParameterName
        '
        Me.txtParameterName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtParameterName.BackColor = System.Drawing.Color.White
        Me.txtParameterName.Location = New System.Drawing.Point(151, 7)
        Me.txtParameterName.Name = "txtParameterName"
        Me.txtParameterName.Size = New System.Drawing.Size(541, 21)
        Me.txtParameterName.TabIndex = 1
        '
        'LabelDescription
        '
        Me.LabelDescription.Location = New System.Drawing.Point(6, 61)
        Me.LabelDescription.Name = "LabelDescription"
        Me.LabelDescription.Size = New System.Drawing.Size(139, 15)
        Me.LabelDescription.TabIndex = 47
        Me.LabelDescription.Text = "Description"
        '
        'LabelName
        '
        Me.LabelName.Location = New System.Drawing.Point(6, 7)
        Me.LabelName.Name = "LabelName"
        Me.LabelName.Size = New System.Drawing.Size(139, 15)
        Me.LabelName.TabIndex = 46
        Me.LabelName.Text = "Parameter name"
        '
        'tpMdxCommand
        '
        Me.tpMdxCommand.BackColor = System.Drawing.Color.White
        Me.tpMdxCommand.BackColor1 = System.Drawing.SystemColors.Control
        Me.tpMdxCommand.BackColor2 = System.Drawing.SystemColors.Control
        Me.tpMdxCommand.Control = Nothing
        Me.tpMdxCommand.Controls.Add(Me.txtMdxCommand)
        Me.tpMdxCommand.Controls.Add(Me.Panel1)
        Me.tpMdxCommand.DrawBounds = New System.Drawing.Rectangle(50, 4, 82, 19)
        Me.tpMdxCommand.Image = Nothing
        Me.tpMdxCommand.ImageList = Nothing
        Me.tpMdxCommand.Location = New System.Drawing.Point(0, 0)
        Me.tpMdxCommand.Name = "tpMdxCommand"
        Me.tpMdxCommand.Selected = False
        Me.tpMdxCommand.Size = New System.Drawing.Size(702, 549)
        Me.tpMdxCommand.StartFocus = Nothing
        Me.tpMdxCommand.TabIndex = 1
        Me.tpMdxCommand.Title = TAB_PAGE_MDX_COMMAND
        '
        'txtMdxCommand
        '
        Me.txtMdxCommand.AllowToolTip = True
        Me.txtMdxCommand.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtMdxCommand.Location = New System.Drawing.Point(0, 0)
        Me.txtMdxCommand.MdxCommand = ""
        Me.txtMdxCommand.Name = "txtMdxCommand"
        Me.txtMdxCommand.ShowEOLMarkers = True
        Me.txtMdxCommand.ShowInvalidLines = False
        Me.txtMdxCommand.ShowSpaces = True
        Me.txtMdxCommand.ShowTabs = True
        Me.txtMdxCommand.ShowVRuler = True
        Me.txtMdxCommand.Size = New System.Drawing.Size(702, 490)
        Me.txtMdxCommand.TabIndex = 25
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.cmdSelect)
        Me.Panel1.Controls.Add(Me.cmdReset)
        Me.Panel1.Controls.Add(Me.chkExtendedSelection)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 490)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(702, 59)
        Me.Panel1.TabIndex = 25
        '
        'cmdSelect
        '
        Me.cmdSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSelect.Enabled = False
        Me.cmdSelect.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdSelect.Location = New System.Drawing.Point(508, 16)
        Me.cmdSelect.Name = "cmdSelect"
        Me.cmdSelect.Size = New System.Drawing.Size(88, 26)
        Me.cmdSelect.TabIndex = 27
        Me.cmdSelect.Text = "Select"
        Me.cmdSelect.UseVisualStyleBackColor = True
        '
        'cmdReset
        '
        Me.cmdReset.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdReset.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdReset.Location = New System.Drawing.Point(602, 16)
        Me.cmdReset.Name = "cmdReset"
        Me.cmdReset.Size = New System.Drawing.Size(88, 26)
        Me.cmdReset.TabIndex = 26
        Me.cmdReset.Text = "Reset"
        Me.cmdReset.UseVisualStyleBackColor = True
        '
        'chkExtendedSelection
        '
        Me.chkExtendedSelection.AutoSize = True
        Me.chkExtendedSelection.Location = New System.Drawing.Point(12, 22)
        Me.chkExtendedSelection.Name = "chkExtendedSelection"
        Me.chkExtendedSelection.Size = New System.Drawing.Size(232, 17)
        Me.chkExtendedSelection.TabIndex = 28
        Me.chkExtendedSelection.Text = "Allow extended level and member selection"
        '
        'tpSubstitutionList
        '
        Me.tpSubstitutionList.BackColor = System.Drawing.Color.White
        Me.tpSubstitutionList.BackColor1 = System.Drawing.SystemColors.Control
        Me.tpSubstitutionList.BackColor2 = System.Drawing.SystemColors.Control
        Me.tpSubstitutionList.Control = Nothing
        Me.tpSubstitutionList.Controls.Add(Me.btnImportList)
        Me.tpSubstitutionList.Controls.Add(Me.cmdListItemDelete)
        Me.tpSubstitutionList.Controls.Add(Me.cmdListItemAdd)
        Me.tpSubstitutionList.Controls.Add(Me.C1FlexSubstitutionList)
        Me.tpSubstitutionList.Controls.Add(Me.LabelSubsitutionList)
        Me.tpSubstitutionList.DrawBounds = New System.Drawing.Rectangle(133, 4, 93, 19)
        Me.tpSubstitutionList.Image = Nothing
        Me.tpSubstitutionList.ImageList = Nothing
        Me.tpSubstitutionList.Location = New System.Drawing.Point(0, 0)
        Me.tpSubstitutionList.Name = "tpSubstitutionList"
        Me.tpSubstitutionList.Selected = False
        Me.tpSubstitutionList.Size = New System.Drawing.Size(702, 549)
        Me.tpSubstitutionList.StartFocus = Nothing
        Me.tpSubstitutionList.TabIndex = 2
        Me.tpSubstitutionList.Title = TAB_PAGE_SUBSTITUTION_LIST
        '
        'btnImportList
        '
        Me.btnImportList.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnImportList.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnImportList.Location = New System.Drawing.Point(611, 95)
        Me.btnImportList.Name = "btnImportList"
        Me.btnImportList.Size = New System.Drawing.Size(88, 67)
        Me.btnImportList.TabIndex = 32
        Me.btnImportList.Text = "Import"
        Me.btnImportList.UseVisualStyleBackColor = True
        '
        'cmdListItemDelete
        '
        Me.cmdListItemDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdListItemDelete.Enabled = False
        Me.cmdListItemDelete.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdListItemDelete.Location = New System.Drawing.Point(611, 54)
        Me.cmdListItemDelete.Name = "cmdListItemDelete"
        Me.cmdListItemDelete.Size = New System.Drawing.Size(88, 26)
        Me.cmdListItemDelete.TabIndex = 31
        Me.cmdListItemDelete.Text = "Delete"
        Me.cmdListItemDelete.UseVisualStyleBackColor = True
        '
        'cmdListItemAdd
        '
        Me.cmdListItemAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdListItemAdd.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdListItemAdd.Location = New System.Drawing.Point(611, 22)
        Me.cmdListItemAdd.Name = "cmdListItemAdd"
        Me.cmdListItemAdd.Size = New System.Drawing.Size(88, 26)
        Me.cmdListItemAdd.TabIndex = 30
        Me.cmdListItemAdd.Text = "Add"
        Me.cmdListItemAdd.UseVisualStyleBackColor = True
        '
        'C1FlexSubstitutionList
        '
        Me.C1FlexSubstitutionList.AllowEditing = False
        Me.C1FlexSubstitutionList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.C1FlexSubstitutionList.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D
        Me.C1FlexSubstitutionList.ColumnInfo = "0,0,0,0,0,100,Columns:"
        Me.C1FlexSubstitutionList.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.C1FlexSubstitutionList.Location = New System.Drawing.Point(6, 22)
        Me.C1FlexSubstitutionList.Name = "C1FlexSubstitutionList"
        Me.C1FlexSubstitutionList.Rows.Count = 0
        Me.C1FlexSubstitutionList.Rows.DefaultSize = 20
        Me.C1FlexSubstitutionList.Rows.Fixed = 0
        Me.C1FlexSubstitutionList.Size = New System.Drawing.Size(600, 522)
        Me.C1FlexSubstitutionList.StyleInfo = resources.GetString("C1FlexSubstitutionList.StyleInfo")
        Me.C1FlexSubstitutionList.TabIndex = 29
        '
        'LabelSubsitutionList
        '
        Me.LabelSubsitutionList.Location = New System.Drawing.Point(7, 6)
        Me.LabelSubsitutionList.Name = "LabelSubsitutionList"
        Me.LabelSubsitutionList.Size = New System.Drawing.Size(208, 16)
        Me.LabelSubsitutionList.TabIndex = 17
        Me.LabelSubsitutionList.Text = "User-defined substitution list"
        '
        'tpSubstitutionCommand
        '
        Me.tpSubstitutionCommand.BackColor = System.Drawing.Color.White
        Me.tpSubstitutionCommand.BackColor1 = System.Drawing.SystemColors.Control
        Me.tpSubstitutionCommand.BackColor2 = System.Drawing.SystemColors.Control
        Me.tpSubstitutionCommand.Control = Nothing
        Me.tpSubstitutionCommand.Controls.Add(Me.ButtonCreateLinkedParameter)
        Me.tpSubstitutionCommand.Controls.Add(Me.txtParameterSubstitutionMDX)
        Me.tpSubstitutionCommand.Controls.Add(Me.cmdTest)
        Me.tpSubstitutionCommand.Controls.Add(Me.GroupBoxTarget)
        Me.tpSubstitutionCommand.Controls.Add(Me.cmbMdxSubstitutionKey)
        Me.tpSubstitutionCommand.Controls.Add(Me.LabelReplace)
        Me.tpSubstitutionCommand.Controls.Add(Me.cmbMdxSubstitutionDisplay)
        Me.tpSubstitutionCommand.Controls.Add(Me.LabelDisplay)
        Me.tpSubstitutionCommand.Controls.Add(Me.LabelExecuteMDX)
        Me.tpSubstitutionCommand.DrawBounds = New System.Drawing.Rectangle(227, 4, 150, 19)
        Me.tpSubstitutionCommand.Image = Nothing
        Me.tpSubstitutionCommand.ImageList = Nothing
        Me.tpSubstitutionCommand.Location = New System.Drawing.Point(0, 0)
        Me.tpSubstitutionCommand.Name = "tpSubstitutionCommand"
        Me.tpSubstitutionCommand.Selected = False
        Me.tpSubstitutionCommand.Size = New System.Drawing.Size(702, 549)
        Me.tpSubstitutionCommand.StartFocus = Nothing
        Me.tpSubstitutionCommand.TabIndex = 3
        Me.tpSubstitutionCommand.Title = TAB_PAGE_SUBSTITUTION_MDX_COMMAND
        '
        'ButtonCreateLinkedParameter
        '
        Me.ButtonCreateLinkedParameter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCreateLinkedParameter.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ButtonCreateLinkedParameter.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ButtonCreateLinkedParameter.Enabled = False
        Me.ButtonCreateLinkedParameter.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.ButtonCreateLinkedParameter.ForeColor = System.Drawing.SystemColors.MenuText
        Me.ButtonCreateLinkedParameter.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonCreateLinkedParameter.Location = New System.Drawing.Point(556, 483)
        Me.ButtonCreateLinkedParameter.Name = "ButtonCreateLinkedParameter"
        Me.ButtonCreateLinkedParameter.Size = New System.Drawing.Size(135, 60)
        Me.ButtonCreateLinkedParameter.TabIndex = 42
        Me.ButtonCreateLinkedParameter.Text = "Create linked parameter"
        Me.ButtonCreateLinkedParameter.UseVisualStyleBackColor = False
        '
        'txtParameterSubstitutionMDX
        '
        Me.txtParameterSubstitutionMDX.AllowToolTip = True
        Me.txtParameterSubstitutionMDX.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtParameterSubstitutionMDX.BackColor = System.Drawing.Color.White
        Me.txtParameterSubstitutionMDX.Location = New System.Drawing.Point(7, 133)
        Me.txtParameterSubstitutionMDX.MdxCommand = ""
        Me.txtParameterSubstitutionMDX.Name = "txtParameterSubstitutionMDX"
        Me.txtParameterSubstitutionMDX.ShowEOLMarkers = True
        Me.txtParameterSubstitutionMDX.ShowInvalidLines = False
        Me.txtParameterSubstitutionMDX.ShowSpaces = True
        Me.txtParameterSubstitutionMDX.ShowTabs = True
        Me.txtParameterSubstitutionMDX.ShowVRuler = True
        Me.txtParameterSubstitutionMDX.Size = New System.Drawing.Size(683, 329)
        Me.txtParameterSubstitutionMDX.TabIndex = 38
        '
        'cmdTest
        '
        Me.cmdTest.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdTest.Enabled = False
        Me.cmdTest.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdTest.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdTest.Location = New System.Drawing.Point(478, 483)
        Me.cmdTest.Name = "cmdTest"
        Me.cmdTest.Size = New System.Drawing.Size(72, 61)
        Me.cmdTest.TabIndex = 39
        Me.cmdTest.Text = "Test"
        '
        'GroupBoxTarget
        '
        Me.GroupBoxTarget.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxTarget.Controls.Add(Me.cmdSelectCube)
        Me.GroupBoxTarget.Controls.Add(Me.LabelConnect)
        Me.GroupBoxTarget.Controls.Add(Me.cboServers)
        Me.GroupBoxTarget.Controls.Add(Me.cmdSearchServer)
        Me.GroupBoxTarget.Controls.Add(Me.txtDatabaseName)
        Me.GroupBoxTarget.Controls.Add(Me.LabelDatabseName)
        Me.GroupBoxTarget.Controls.Add(Me.txtCubeName)
        Me.GroupBoxTarget.Controls.Add(Me.LabelCubeName)
        Me.GroupBoxTarget.Controls.Add(Me.txtServerName)
        Me.GroupBoxTarget.Controls.Add(Me.LabelServerName)
        Me.GroupBoxTarget.Location = New System.Drawing.Point(7, 8)
        Me.GroupBoxTarget.Name = "GroupBoxTarget"
        Me.GroupBoxTarget.Size = New System.Drawing.Size(684, 102)
        Me.GroupBoxTarget.TabIndex = 44
        Me.GroupBoxTarget.TabStop = False
        Me.GroupBoxTarget.Text = "Select the target server,database and cube..."
        '
        'cmdSelectCube
        '
        Me.cmdSelectCube.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSelectCube.Enabled = False
        Me.cmdSelectCube.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdSelectCube.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSelectCube.Location = New System.Drawing.Point(591, 48)
        Me.cmdSelectCube.Name = "cmdSelectCube"
        Me.cmdSelectCube.Size = New System.Drawing.Size(87, 47)
        Me.cmdSelectCube.TabIndex = 35
        Me.cmdSelectCube.Text = "Select Cube"
        '
        'LabelConnect
        '
        Me.LabelConnect.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelConnect.BackColor = System.Drawing.Color.Transparent
        Me.LabelConnect.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelConnect.Enabled = False
        Me.LabelConnect.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.LabelConnect.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelConnect.ForeColor = System.Drawing.SystemColors.MenuText
        Me.LabelConnect.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelConnect.Location = New System.Drawing.Point(590, 19)
        Me.LabelConnect.Name = "LabelConnect"
        Me.LabelConnect.Size = New System.Drawing.Size(88, 26)
        Me.LabelConnect.TabIndex = 34
        Me.LabelConnect.Text = "Connect"
        Me.LabelConnect.UseVisualStyleBackColor = False
        '
        'cboServers
        '
        Me.cboServers.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboServers.Location = New System.Drawing.Point(96, 21)
        Me.cboServers.Name = "cboServers"
        Me.cboServers.Size = New System.Drawing.Size(488, 21)
        Me.cboServers.TabIndex = 33
        '
        'cmdSearchServer
        '
        Me.cmdSearchServer.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSearchServer.BackColor1 = System.Drawing.SystemColors.Control
        Me.cmdSearchServer.BackColor2 = System.Drawing.SystemColors.Control
        Me.cmdSearchServer.BorderColor = System.Drawing.SystemColors.ControlDark
        Me.cmdSearchServer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.cmdSearchServer.BorderWidth = 0
        Me.cmdSearchServer.ButtonEnabled = True
        Me.cmdSearchServer.Curvature = 10
        Me.cmdSearchServer.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.cmdSearchServer.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.cmdSearchServer.Image = Nothing
        Me.cmdSearchServer.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cmdSearchServer.ImageList = Nothing
        Me.cmdSearchServer.ImagePositionLeft = False
        Me.cmdSearchServer.Location = New System.Drawing.Point(36, 31)
        Me.cmdSearchServer.MouseTextColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdSearchServer.Name = "cmdSearchServer"
        Me.cmdSearchServer.Size = New System.Drawing.Size(20, 26)
        Me.cmdSearchServer.TabIndex = 22
        Me.cmdSearchServer.Text = "Select..."
        Me.cmdSearchServer.TextActiveColor = System.Drawing.SystemColors.ControlText
        Me.cmdSearchServer.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cmdSearchServer.TextInActiveColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdSearchServer.Visible = False
        '
        'txtDatabaseName
        '
        Me.txtDatabaseName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDatabaseName.Location = New System.Drawing.Point(97, 48)
        Me.txtDatabaseName.Name = "txtDatabaseName"
        Me.txtDatabaseName.Size = New System.Drawing.Size(488, 21)
        Me.txtDatabaseName.TabIndex = 36
        '
        'LabelDatabseName
        '
        Me.LabelDatabseName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelDatabseName.Location = New System.Drawing.Point(11, 53)
        Me.LabelDatabseName.Name = "LabelDatabseName"
        Me.LabelDatabseName.Size = New System.Drawing.Size(88, 16)
        Me.LabelDatabseName.TabIndex = 20
        Me.LabelDatabseName.Text = "Database Name"
        '
        'txtCubeName
        '
        Me.txtCubeName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCubeName.Location = New System.Drawing.Point(97, 73)
        Me.txtCubeName.Name = "txtCubeName"
        Me.txtCubeName.Size = New System.Drawing.Size(488, 21)
        Me.txtCubeName.TabIndex = 37
        '
        'LabelCubeName
        '
        Me.LabelCubeName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelCubeName.Location = New System.Drawing.Point(11, 75)
        Me.LabelCubeName.Name = "LabelCubeName"
        Me.LabelCubeName.Size = New System.Drawing.Size(72, 16)
        Me.LabelCubeName.TabIndex = 18
        Me.LabelCubeName.Text = "Cube Name"
        '
        'txtServerName
        '
        Me.txtServerName.Location = New System.Drawing.Point(11, 31)
        Me.txtServerName.Name = "txtServerName"
        Me.txtServerName.ReadOnly = True
        Me.txtServerName.Size = New System.Drawing.Size(19, 21)
        Me.txtServerName.TabIndex = 17
        Me.txtServerName.Visible = False
        '
        'LabelServerName
        '
        Me.LabelServerName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelServerName.Location = New System.Drawing.Point(11, 24)
        Me.LabelServerName.Name = "LabelServerName"
        Me.LabelServerName.Size = New System.Drawing.Size(72, 16)
        Me.LabelServerName.TabIndex = 16
        Me.LabelServerName.Text = "Server Name"
        '
        'cmbMdxSubstitutionKey
        '
        Me.cmbMdxSubstitutionKey.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbMdxSubstitutionKey.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMdxSubstitutionKey.Location = New System.Drawing.Point(6, 521)
        Me.cmbMdxSubstitutionKey.Name = "cmbMdxSubstitutionKey"
        Me.cmbMdxSubstitutionKey.Size = New System.Drawing.Size(408, 21)
        Me.cmbMdxSubstitutionKey.TabIndex = 41
        '
        'LabelReplace
        '
        Me.LabelReplace.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelReplace.Location = New System.Drawing.Point(6, 505)
        Me.LabelReplace.Name = "LabelReplace"
        Me.LabelReplace.Size = New System.Drawing.Size(232, 16)
        Me.LabelReplace.TabIndex = 41
        Me.LabelReplace.Text = "Replace with this type of information"
        '
        'cmbMdxSubstitutionDisplay
        '
        Me.cmbMdxSubstitutionDisplay.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbMdxSubstitutionDisplay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMdxSubstitutionDisplay.Location = New System.Drawing.Point(6, 481)
        Me.cmbMdxSubstitutionDisplay.Name = "cmbMdxSubstitutionDisplay"
        Me.cmbMdxSubstitutionDisplay.Size = New System.Drawing.Size(408, 21)
        Me.cmbMdxSubstitutionDisplay.TabIndex = 40
        '
        'LabelDisplay
        '
        Me.LabelDisplay.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelDisplay.Location = New System.Drawing.Point(6, 465)
        Me.LabelDisplay.Name = "LabelDisplay"
        Me.LabelDisplay.Size = New System.Drawing.Size(232, 16)
        Me.LabelDisplay.TabIndex = 39
        Me.LabelDisplay.Text = "Display this type of information"
        '
        'LabelExecuteMDX
        '
        Me.LabelExecuteMDX.Location = New System.Drawing.Point(6, 114)
        Me.LabelExecuteMDX.Name = "LabelExecuteMDX"
        Me.LabelExecuteMDX.Size = New System.Drawing.Size(216, 16)
        Me.LabelExecuteMDX.TabIndex = 37
        Me.LabelExecuteMDX.Text = "MDX command to be executed"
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
        'DialogCreateQueryParameter
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(702, 669)
        Me.Controls.Add(Me.tabMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.MaximizeBox = True
        Me.Name = "DialogCreateQueryParameter"
        Me.Text = "MDX query parameter"
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.tabMain, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.tpGeneral.ResumeLayout(False)
        Me.tpGeneral.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBoxMemberProperty.ResumeLayout(False)
        Me.GroupBoxMemberProperty.PerformLayout()
        Me.tpMdxCommand.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.tpSubstitutionList.ResumeLayout(False)
        CType(Me.C1FlexSubstitutionList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpSubstitutionCommand.ResumeLayout(False)
        Me.GroupBoxTarget.ResumeLayout(False)
        Me.GroupBoxTarget.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
