Imports Localization = GarroTix.My.Resources.CubePlayerLocalization

Namespace Dialogs.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogSelectMembers
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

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
        Me.TabControlMain = New GarroTix.Controls.ControlBase.SuperTabStandard()
        Me.tpMemberProperties = New GarroTix.Controls.ControlBase.SuperTabPage()
        Me.GBReturnMemberProperties = New System.Windows.Forms.GroupBox()
        Me.ButtonLoadDistinctValues = New System.Windows.Forms.Button()
        Me.MemberPropertySearchGreaterOrEqualTo = New System.Windows.Forms.RadioButton()
        Me.MemberPropertySearchGreaterThen = New System.Windows.Forms.RadioButton()
        Me.MemberPropertySearchSmallerOrEqualTo = New System.Windows.Forms.RadioButton()
        Me.MemberPropertySearchSmallerThen = New System.Windows.Forms.RadioButton()
        Me.MemberPropertySearchValue = New System.Windows.Forms.ComboBox()
        Me.MemberPropertySearchEnds = New System.Windows.Forms.RadioButton()
        Me.MemberPropertySearchBegins = New System.Windows.Forms.RadioButton()
        Me.MemberPropertySearchContains = New System.Windows.Forms.RadioButton()
        Me.MemberPropertySearchEquals = New System.Windows.Forms.RadioButton()
        Me.LabelValuetoCompare1 = New System.Windows.Forms.Label()
        Me.ListViewMemberProperties = New System.Windows.Forms.ListView()
        Me.PropertyName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.LabelMemberProperties = New System.Windows.Forms.Label()
        Me.tpGeneral = New GarroTix.Controls.ControlBase.SuperTabPage()
        Me.GBMaxReturnedMembers = New System.Windows.Forms.GroupBox()
        Me.MaxMembers = New System.Windows.Forms.ComboBox()
        Me.GBReturnedMembers = New System.Windows.Forms.GroupBox()
        Me.MemberSearchGreaterOrEqualTo = New System.Windows.Forms.RadioButton()
        Me.MemberSearchGreaterThen = New System.Windows.Forms.RadioButton()
        Me.MemberSearchSmallerOrEqualTo = New System.Windows.Forms.RadioButton()
        Me.MemberSearchSmallerThen = New System.Windows.Forms.RadioButton()
        Me.MemberSearchEnds = New System.Windows.Forms.RadioButton()
        Me.MemberSearchBegins = New System.Windows.Forms.RadioButton()
        Me.MemberSearchContains = New System.Windows.Forms.RadioButton()
        Me.MemberSearchEquals = New System.Windows.Forms.RadioButton()
        Me.MemberSearchValue = New System.Windows.Forms.TextBox()
        Me.LabelValuetoCompare = New System.Windows.Forms.Label()
        Me.lblMemberName = New System.Windows.Forms.Label()
        Me.LabelMemberName = New System.Windows.Forms.Label()
        Me.lblLevelName = New System.Windows.Forms.Label()
        Me.LabelLevelName = New System.Windows.Forms.Label()
        Me.lblHierarchyName = New System.Windows.Forms.Label()
        Me.lblCubeName = New System.Windows.Forms.Label()
        Me.lblDatabaseName = New System.Windows.Forms.Label()
        Me.lblServerName = New System.Windows.Forms.Label()
        Me.LabelHierarchyName = New System.Windows.Forms.Label()
        Me.LabelCubeName = New System.Windows.Forms.Label()
        Me.LabelDatabaseName = New System.Windows.Forms.Label()
        Me.LabelServerName = New System.Windows.Forms.Label()
        Me.ImageListHeader = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.PanelBottom.SuspendLayout()
        Me.tpMemberProperties.SuspendLayout()
        Me.GBReturnMemberProperties.SuspendLayout()
        Me.tpGeneral.SuspendLayout()
        Me.GBMaxReturnedMembers.SuspendLayout()
        Me.GBReturnedMembers.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 512, 50)
        Me.PanelTop.PanelText = "Select members"
        Me.PanelTop.Size = New System.Drawing.Size(512, 50)
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 462)
        Me.PanelBottom.Size = New System.Drawing.Size(512, 40)
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(409, 6)
        '
        'ButtonOk
        '
        Me.ButtonOk.Location = New System.Drawing.Point(299, 6)
        '
        'TabControlMain
        '
        Me.TabControlMain.BackColor = System.Drawing.SystemColors.Control
        Me.TabControlMain.BoldSelected = False
        Me.TabControlMain.ControlBottomOffset = 0
        Me.TabControlMain.ControlLeftOffset = 0
        Me.TabControlMain.ControlRightOffset = 0
        Me.TabControlMain.ControlTopOffset = 0
        Me.TabControlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlMain.DrawBorder = True
        Me.TabControlMain.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.TabControlMain.DrawSeperator = True
        Me.TabControlMain.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.TabControlMain.HeaderEndColor = System.Drawing.SystemColors.InactiveCaption
        Me.TabControlMain.HeaderForeColor = System.Drawing.SystemColors.HighlightText
        Me.TabControlMain.HeaderStartColor = System.Drawing.SystemColors.Highlight
        Me.TabControlMain.HideTabs = False
        Me.TabControlMain.ImageList = Nothing
        Me.TabControlMain.Location = New System.Drawing.Point(0, 50)
        Me.TabControlMain.Name = "TabControlMain"
        Me.TabControlMain.PositionTop = True
        Me.TabControlMain.RecordFocus = True
        Me.TabControlMain.SelectedPageIndex = 0
        Me.TabControlMain.SelectedTabPage = Me.tpGeneral
        Me.TabControlMain.ShrinkPagesToFit = True
        Me.TabControlMain.Size = New System.Drawing.Size(512, 412)
        Me.TabControlMain.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.Office2007
        Me.TabControlMain.SuperTabPages.Add(Me.tpGeneral)
        Me.TabControlMain.SuperTabPages.Add(Me.tpMemberProperties)
        Me.TabControlMain.TabAreaColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.TabControlMain.TabBoxInnerColor = System.Drawing.Color.White
        Me.TabControlMain.TabBoxLineColor = System.Drawing.SystemColors.ControlDark
        Me.TabControlMain.TabIndex = 7
        Me.TabControlMain.TabLook = GarroTix.Controls.ControlBase.SuperTabStandard.TabLookEnum.Classic
        Me.TabControlMain.TextAlignment = System.Drawing.StringAlignment.Center
        Me.TabControlMain.TextColor = System.Drawing.SystemColors.ControlText
        Me.TabControlMain.TextInactiveColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        '
        'tpMemberProperties
        '
        Me.tpMemberProperties.BackColor = System.Drawing.SystemColors.Control
        Me.tpMemberProperties.BackColor1 = System.Drawing.SystemColors.Control
        Me.tpMemberProperties.BackColor2 = System.Drawing.SystemColors.Control
        Me.tpMemberProperties.Control = Nothing
        Me.tpMemberProperties.Controls.Add(Me.GBReturnMemberProperties)
        Me.tpMemberProperties.Controls.Add(Me.ListViewMemberProperties)
        Me.tpMemberProperties.Controls.Add(Me.LabelMemberProperties)
        Me.tpMemberProperties.DrawBounds = New System.Drawing.Rectangle(50, 4, 102, 19)
        Me.tpMemberProperties.Image = Nothing
        Me.tpMemberProperties.ImageList = Nothing
        Me.tpMemberProperties.Location = New System.Drawing.Point(0, 0)
        Me.tpMemberProperties.Name = "tpMemberProperties"
        Me.tpMemberProperties.Selected = False
        Me.tpMemberProperties.Size = New System.Drawing.Size(512, 389)
        Me.tpMemberProperties.StartFocus = Nothing
        Me.tpMemberProperties.TabIndex = 1
        Me.tpMemberProperties.Title = "Member Properties"
        Me.tpMemberProperties.ToolTip = ""
        '
        'GBReturnMemberProperties
        '
        Me.GBReturnMemberProperties.Controls.Add(Me.ButtonLoadDistinctValues)
        Me.GBReturnMemberProperties.Controls.Add(Me.MemberPropertySearchGreaterOrEqualTo)
        Me.GBReturnMemberProperties.Controls.Add(Me.MemberPropertySearchGreaterThen)
        Me.GBReturnMemberProperties.Controls.Add(Me.MemberPropertySearchSmallerOrEqualTo)
        Me.GBReturnMemberProperties.Controls.Add(Me.MemberPropertySearchSmallerThen)
        Me.GBReturnMemberProperties.Controls.Add(Me.MemberPropertySearchValue)
        Me.GBReturnMemberProperties.Controls.Add(Me.MemberPropertySearchEnds)
        Me.GBReturnMemberProperties.Controls.Add(Me.MemberPropertySearchBegins)
        Me.GBReturnMemberProperties.Controls.Add(Me.MemberPropertySearchContains)
        Me.GBReturnMemberProperties.Controls.Add(Me.MemberPropertySearchEquals)
        Me.GBReturnMemberProperties.Controls.Add(Me.LabelValuetoCompare1)
        Me.GBReturnMemberProperties.Location = New System.Drawing.Point(7, 198)
        Me.GBReturnMemberProperties.Name = "GBReturnMemberProperties"
        Me.GBReturnMemberProperties.Size = New System.Drawing.Size(496, 179)
        Me.GBReturnMemberProperties.TabIndex = 11
        Me.GBReturnMemberProperties.TabStop = False
        Me.GBReturnMemberProperties.Text = "Return only members with member property that ..."
        '
        'ButtonLoadDistinctValues
        '
        Me.ButtonLoadDistinctValues.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonLoadDistinctValues.BackColor = System.Drawing.Color.LemonChiffon
        Me.ButtonLoadDistinctValues.Location = New System.Drawing.Point(224, 113)
        Me.ButtonLoadDistinctValues.Name = "ButtonLoadDistinctValues"
        Me.ButtonLoadDistinctValues.Size = New System.Drawing.Size(266, 24)
        Me.ButtonLoadDistinctValues.TabIndex = 70
        Me.ButtonLoadDistinctValues.Text = "Load distinct values"
        Me.ButtonLoadDistinctValues.UseVisualStyleBackColor = False
        '
        'MemberPropertySearchGreaterOrEqualTo
        '
        Me.MemberPropertySearchGreaterOrEqualTo.BackColor = System.Drawing.SystemColors.Control
        Me.MemberPropertySearchGreaterOrEqualTo.Enabled = False
        Me.MemberPropertySearchGreaterOrEqualTo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.MemberPropertySearchGreaterOrEqualTo.Location = New System.Drawing.Point(224, 83)
        Me.MemberPropertySearchGreaterOrEqualTo.Name = "MemberPropertySearchGreaterOrEqualTo"
        Me.MemberPropertySearchGreaterOrEqualTo.Size = New System.Drawing.Size(156, 16)
        Me.MemberPropertySearchGreaterOrEqualTo.TabIndex = 32
        Me.MemberPropertySearchGreaterOrEqualTo.Text = "greater or equal to"
        Me.MemberPropertySearchGreaterOrEqualTo.UseVisualStyleBackColor = False
        '
        'MemberPropertySearchGreaterThen
        '
        Me.MemberPropertySearchGreaterThen.BackColor = System.Drawing.SystemColors.Control
        Me.MemberPropertySearchGreaterThen.Enabled = False
        Me.MemberPropertySearchGreaterThen.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.MemberPropertySearchGreaterThen.Location = New System.Drawing.Point(224, 61)
        Me.MemberPropertySearchGreaterThen.Name = "MemberPropertySearchGreaterThen"
        Me.MemberPropertySearchGreaterThen.Size = New System.Drawing.Size(156, 16)
        Me.MemberPropertySearchGreaterThen.TabIndex = 31
        Me.MemberPropertySearchGreaterThen.Text = "greater than"
        Me.MemberPropertySearchGreaterThen.UseVisualStyleBackColor = False
        '
        'MemberPropertySearchSmallerOrEqualTo
        '
        Me.MemberPropertySearchSmallerOrEqualTo.BackColor = System.Drawing.SystemColors.Control
        Me.MemberPropertySearchSmallerOrEqualTo.Enabled = False
        Me.MemberPropertySearchSmallerOrEqualTo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.MemberPropertySearchSmallerOrEqualTo.Location = New System.Drawing.Point(224, 40)
        Me.MemberPropertySearchSmallerOrEqualTo.Name = "MemberPropertySearchSmallerOrEqualTo"
        Me.MemberPropertySearchSmallerOrEqualTo.Size = New System.Drawing.Size(156, 16)
        Me.MemberPropertySearchSmallerOrEqualTo.TabIndex = 30
        Me.MemberPropertySearchSmallerOrEqualTo.Text = "are smaller or equal to"
        Me.MemberPropertySearchSmallerOrEqualTo.UseVisualStyleBackColor = False
        '
        'MemberPropertySearchSmallerThen
        '
        Me.MemberPropertySearchSmallerThen.BackColor = System.Drawing.SystemColors.Control
        Me.MemberPropertySearchSmallerThen.Enabled = False
        Me.MemberPropertySearchSmallerThen.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.MemberPropertySearchSmallerThen.Location = New System.Drawing.Point(224, 19)
        Me.MemberPropertySearchSmallerThen.Name = "MemberPropertySearchSmallerThen"
        Me.MemberPropertySearchSmallerThen.Size = New System.Drawing.Size(156, 16)
        Me.MemberPropertySearchSmallerThen.TabIndex = 29
        Me.MemberPropertySearchSmallerThen.Text = "are smaller then"
        Me.MemberPropertySearchSmallerThen.UseVisualStyleBackColor = False
        '
        'MemberPropertySearchValue
        '
        Me.MemberPropertySearchValue.Enabled = False
        Me.MemberPropertySearchValue.Location = New System.Drawing.Point(8, 149)
        Me.MemberPropertySearchValue.Name = "MemberPropertySearchValue"
        Me.MemberPropertySearchValue.Size = New System.Drawing.Size(482, 21)
        Me.MemberPropertySearchValue.TabIndex = 34
        '
        'MemberPropertySearchEnds
        '
        Me.MemberPropertySearchEnds.BackColor = System.Drawing.SystemColors.Control
        Me.MemberPropertySearchEnds.Enabled = False
        Me.MemberPropertySearchEnds.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.MemberPropertySearchEnds.Location = New System.Drawing.Point(8, 61)
        Me.MemberPropertySearchEnds.Name = "MemberPropertySearchEnds"
        Me.MemberPropertySearchEnds.Size = New System.Drawing.Size(176, 16)
        Me.MemberPropertySearchEnds.TabIndex = 28
        Me.MemberPropertySearchEnds.Text = "ends with"
        Me.MemberPropertySearchEnds.UseVisualStyleBackColor = False
        '
        'MemberPropertySearchBegins
        '
        Me.MemberPropertySearchBegins.BackColor = System.Drawing.SystemColors.Control
        Me.MemberPropertySearchBegins.Checked = True
        Me.MemberPropertySearchBegins.Enabled = False
        Me.MemberPropertySearchBegins.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.MemberPropertySearchBegins.Location = New System.Drawing.Point(8, 24)
        Me.MemberPropertySearchBegins.Name = "MemberPropertySearchBegins"
        Me.MemberPropertySearchBegins.Size = New System.Drawing.Size(176, 16)
        Me.MemberPropertySearchBegins.TabIndex = 27
        Me.MemberPropertySearchBegins.TabStop = True
        Me.MemberPropertySearchBegins.Text = "begins with"
        Me.MemberPropertySearchBegins.UseVisualStyleBackColor = False
        '
        'MemberPropertySearchContains
        '
        Me.MemberPropertySearchContains.BackColor = System.Drawing.SystemColors.Control
        Me.MemberPropertySearchContains.Enabled = False
        Me.MemberPropertySearchContains.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.MemberPropertySearchContains.Location = New System.Drawing.Point(8, 42)
        Me.MemberPropertySearchContains.Name = "MemberPropertySearchContains"
        Me.MemberPropertySearchContains.Size = New System.Drawing.Size(176, 16)
        Me.MemberPropertySearchContains.TabIndex = 26
        Me.MemberPropertySearchContains.Text = "contains"
        Me.MemberPropertySearchContains.UseVisualStyleBackColor = False
        '
        'MemberPropertySearchEquals
        '
        Me.MemberPropertySearchEquals.BackColor = System.Drawing.SystemColors.Control
        Me.MemberPropertySearchEquals.Enabled = False
        Me.MemberPropertySearchEquals.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.MemberPropertySearchEquals.Location = New System.Drawing.Point(8, 80)
        Me.MemberPropertySearchEquals.Name = "MemberPropertySearchEquals"
        Me.MemberPropertySearchEquals.Size = New System.Drawing.Size(176, 16)
        Me.MemberPropertySearchEquals.TabIndex = 25
        Me.MemberPropertySearchEquals.Text = "is equal to"
        Me.MemberPropertySearchEquals.UseVisualStyleBackColor = False
        '
        'LabelValuetoCompare1
        '
        Me.LabelValuetoCompare1.AutoSize = True
        Me.LabelValuetoCompare1.BackColor = System.Drawing.Color.Transparent
        Me.LabelValuetoCompare1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelValuetoCompare1.Location = New System.Drawing.Point(6, 124)
        Me.LabelValuetoCompare1.Name = "LabelValuetoCompare1"
        Me.LabelValuetoCompare1.Size = New System.Drawing.Size(144, 13)
        Me.LabelValuetoCompare1.TabIndex = 33
        Me.LabelValuetoCompare1.Text = "String value to compare with"
        Me.LabelValuetoCompare1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ListViewMemberProperties
        '
        Me.ListViewMemberProperties.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.PropertyName})
        Me.ListViewMemberProperties.FullRowSelect = True
        Me.ListViewMemberProperties.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ListViewMemberProperties.HideSelection = False
        Me.ListViewMemberProperties.Location = New System.Drawing.Point(7, 25)
        Me.ListViewMemberProperties.MultiSelect = False
        Me.ListViewMemberProperties.Name = "ListViewMemberProperties"
        Me.ListViewMemberProperties.Size = New System.Drawing.Size(492, 167)
        Me.ListViewMemberProperties.TabIndex = 10
        Me.ListViewMemberProperties.UseCompatibleStateImageBehavior = False
        Me.ListViewMemberProperties.View = System.Windows.Forms.View.Details
        '
        'PropertyName
        '
        Me.PropertyName.Text = "Member property name"
        Me.PropertyName.Width = 485
        '
        'LabelMemberProperties
        '
        Me.LabelMemberProperties.AutoSize = True
        Me.LabelMemberProperties.BackColor = System.Drawing.Color.Transparent
        Me.LabelMemberProperties.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelMemberProperties.Location = New System.Drawing.Point(7, 9)
        Me.LabelMemberProperties.Name = "LabelMemberProperties"
        Me.LabelMemberProperties.Size = New System.Drawing.Size(97, 13)
        Me.LabelMemberProperties.TabIndex = 9
        Me.LabelMemberProperties.Text = "Member properties"
        Me.LabelMemberProperties.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tpGeneral
        '
        Me.tpGeneral.BackColor = System.Drawing.SystemColors.Control
        Me.tpGeneral.BackColor1 = System.Drawing.Color.White
        Me.tpGeneral.BackColor2 = System.Drawing.Color.White
        Me.tpGeneral.Control = Nothing
        Me.tpGeneral.Controls.Add(Me.GBMaxReturnedMembers)
        Me.tpGeneral.Controls.Add(Me.GBReturnedMembers)
        Me.tpGeneral.Controls.Add(Me.lblMemberName)
        Me.tpGeneral.Controls.Add(Me.LabelMemberName)
        Me.tpGeneral.Controls.Add(Me.lblLevelName)
        Me.tpGeneral.Controls.Add(Me.LabelLevelName)
        Me.tpGeneral.Controls.Add(Me.lblHierarchyName)
        Me.tpGeneral.Controls.Add(Me.lblCubeName)
        Me.tpGeneral.Controls.Add(Me.lblDatabaseName)
        Me.tpGeneral.Controls.Add(Me.lblServerName)
        Me.tpGeneral.Controls.Add(Me.LabelHierarchyName)
        Me.tpGeneral.Controls.Add(Me.LabelCubeName)
        Me.tpGeneral.Controls.Add(Me.LabelDatabaseName)
        Me.tpGeneral.Controls.Add(Me.LabelServerName)
        Me.tpGeneral.DrawBounds = New System.Drawing.Rectangle(3, 4, 46, 19)
        Me.tpGeneral.Image = Nothing
        Me.tpGeneral.ImageList = Nothing
        Me.tpGeneral.Location = New System.Drawing.Point(0, 0)
        Me.tpGeneral.Name = "tpGeneral"
        Me.tpGeneral.Selected = True
        Me.tpGeneral.Size = New System.Drawing.Size(512, 389)
        Me.tpGeneral.StartFocus = Nothing
        Me.tpGeneral.TabIndex = 0
        Me.tpGeneral.Title = "General"
        Me.tpGeneral.ToolTip = ""
        '
        'GBMaxReturnedMembers
        '
        Me.GBMaxReturnedMembers.Controls.Add(Me.MaxMembers)
        Me.GBMaxReturnedMembers.Location = New System.Drawing.Point(8, 295)
        Me.GBMaxReturnedMembers.Name = "GBMaxReturnedMembers"
        Me.GBMaxReturnedMembers.Size = New System.Drawing.Size(495, 48)
        Me.GBMaxReturnedMembers.TabIndex = 39
        Me.GBMaxReturnedMembers.TabStop = False
        Me.GBMaxReturnedMembers.Text = "Maximum number of returned members"
        '
        'MaxMembers
        '
        Me.MaxMembers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MaxMembers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.MaxMembers.Items.AddRange(New Object() {"          50", "        100", "        500", "      1000", "      2000", "      3000", "      5000", "    10000", "    20000", "    30000", "    50000", "  100000", "Unlimited"})
        Me.MaxMembers.Location = New System.Drawing.Point(3, 17)
        Me.MaxMembers.Name = "MaxMembers"
        Me.MaxMembers.Size = New System.Drawing.Size(489, 21)
        Me.MaxMembers.TabIndex = 39
        '
        'GBReturnedMembers
        '
        Me.GBReturnedMembers.Controls.Add(Me.MemberSearchGreaterOrEqualTo)
        Me.GBReturnedMembers.Controls.Add(Me.MemberSearchGreaterThen)
        Me.GBReturnedMembers.Controls.Add(Me.MemberSearchSmallerOrEqualTo)
        Me.GBReturnedMembers.Controls.Add(Me.MemberSearchSmallerThen)
        Me.GBReturnedMembers.Controls.Add(Me.MemberSearchEnds)
        Me.GBReturnedMembers.Controls.Add(Me.MemberSearchBegins)
        Me.GBReturnedMembers.Controls.Add(Me.MemberSearchContains)
        Me.GBReturnedMembers.Controls.Add(Me.MemberSearchEquals)
        Me.GBReturnedMembers.Controls.Add(Me.MemberSearchValue)
        Me.GBReturnedMembers.Controls.Add(Me.LabelValuetoCompare)
        Me.GBReturnedMembers.Location = New System.Drawing.Point(8, 135)
        Me.GBReturnedMembers.Name = "GBReturnedMembers"
        Me.GBReturnedMembers.Size = New System.Drawing.Size(495, 152)
        Me.GBReturnedMembers.TabIndex = 38
        Me.GBReturnedMembers.TabStop = False
        Me.GBReturnedMembers.Text = "Return only members that ..."
        '
        'MemberSearchGreaterOrEqualTo
        '
        Me.MemberSearchGreaterOrEqualTo.BackColor = System.Drawing.SystemColors.Control
        Me.MemberSearchGreaterOrEqualTo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.MemberSearchGreaterOrEqualTo.Location = New System.Drawing.Point(245, 79)
        Me.MemberSearchGreaterOrEqualTo.Name = "MemberSearchGreaterOrEqualTo"
        Me.MemberSearchGreaterOrEqualTo.Size = New System.Drawing.Size(156, 16)
        Me.MemberSearchGreaterOrEqualTo.TabIndex = 43
        Me.MemberSearchGreaterOrEqualTo.Text = "greater or equal to"
        Me.MemberSearchGreaterOrEqualTo.UseVisualStyleBackColor = False
        '
        'MemberSearchGreaterThen
        '
        Me.MemberSearchGreaterThen.BackColor = System.Drawing.SystemColors.Control
        Me.MemberSearchGreaterThen.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.MemberSearchGreaterThen.Location = New System.Drawing.Point(245, 59)
        Me.MemberSearchGreaterThen.Name = "MemberSearchGreaterThen"
        Me.MemberSearchGreaterThen.Size = New System.Drawing.Size(156, 16)
        Me.MemberSearchGreaterThen.TabIndex = 42
        Me.MemberSearchGreaterThen.Text = "greater than"
        Me.MemberSearchGreaterThen.UseVisualStyleBackColor = False
        '
        'MemberSearchSmallerOrEqualTo
        '
        Me.MemberSearchSmallerOrEqualTo.BackColor = System.Drawing.SystemColors.Control
        Me.MemberSearchSmallerOrEqualTo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.MemberSearchSmallerOrEqualTo.Location = New System.Drawing.Point(245, 39)
        Me.MemberSearchSmallerOrEqualTo.Name = "MemberSearchSmallerOrEqualTo"
        Me.MemberSearchSmallerOrEqualTo.Size = New System.Drawing.Size(156, 16)
        Me.MemberSearchSmallerOrEqualTo.TabIndex = 41
        Me.MemberSearchSmallerOrEqualTo.Text = "are smaller or equal to"
        Me.MemberSearchSmallerOrEqualTo.UseVisualStyleBackColor = False
        '
        'MemberSearchSmallerThen
        '
        Me.MemberSearchSmallerThen.BackColor = System.Drawing.SystemColors.Control
        Me.MemberSearchSmallerThen.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.MemberSearchSmallerThen.Location = New System.Drawing.Point(245, 19)
        Me.MemberSearchSmallerThen.Name = "MemberSearchSmallerThen"
        Me.MemberSearchSmallerThen.Size = New System.Drawing.Size(156, 16)
        Me.MemberSearchSmallerThen.TabIndex = 40
        Me.MemberSearchSmallerThen.Text = "are smaller then"
        Me.MemberSearchSmallerThen.UseVisualStyleBackColor = False
        '
        'MemberSearchEnds
        '
        Me.MemberSearchEnds.BackColor = System.Drawing.SystemColors.Control
        Me.MemberSearchEnds.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.MemberSearchEnds.Location = New System.Drawing.Point(13, 58)
        Me.MemberSearchEnds.Name = "MemberSearchEnds"
        Me.MemberSearchEnds.Size = New System.Drawing.Size(172, 16)
        Me.MemberSearchEnds.TabIndex = 39
        Me.MemberSearchEnds.Text = "end with"
        Me.MemberSearchEnds.UseVisualStyleBackColor = False
        '
        'MemberSearchBegins
        '
        Me.MemberSearchBegins.BackColor = System.Drawing.SystemColors.Control
        Me.MemberSearchBegins.Checked = True
        Me.MemberSearchBegins.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.MemberSearchBegins.Location = New System.Drawing.Point(13, 17)
        Me.MemberSearchBegins.Name = "MemberSearchBegins"
        Me.MemberSearchBegins.Size = New System.Drawing.Size(172, 16)
        Me.MemberSearchBegins.TabIndex = 38
        Me.MemberSearchBegins.TabStop = True
        Me.MemberSearchBegins.Text = "begin with"
        Me.MemberSearchBegins.UseVisualStyleBackColor = False
        '
        'MemberSearchContains
        '
        Me.MemberSearchContains.BackColor = System.Drawing.SystemColors.Control
        Me.MemberSearchContains.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.MemberSearchContains.Location = New System.Drawing.Point(13, 38)
        Me.MemberSearchContains.Name = "MemberSearchContains"
        Me.MemberSearchContains.Size = New System.Drawing.Size(172, 16)
        Me.MemberSearchContains.TabIndex = 37
        Me.MemberSearchContains.Text = "contain"
        Me.MemberSearchContains.UseVisualStyleBackColor = False
        '
        'MemberSearchEquals
        '
        Me.MemberSearchEquals.BackColor = System.Drawing.SystemColors.Control
        Me.MemberSearchEquals.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.MemberSearchEquals.Location = New System.Drawing.Point(13, 80)
        Me.MemberSearchEquals.Name = "MemberSearchEquals"
        Me.MemberSearchEquals.Size = New System.Drawing.Size(172, 16)
        Me.MemberSearchEquals.TabIndex = 36
        Me.MemberSearchEquals.Text = "are equal to"
        Me.MemberSearchEquals.UseVisualStyleBackColor = False
        '
        'MemberSearchValue
        '
        Me.MemberSearchValue.Location = New System.Drawing.Point(9, 122)
        Me.MemberSearchValue.Name = "MemberSearchValue"
        Me.MemberSearchValue.Size = New System.Drawing.Size(480, 21)
        Me.MemberSearchValue.TabIndex = 45
        '
        'LabelValuetoCompare
        '
        Me.LabelValuetoCompare.AutoSize = True
        Me.LabelValuetoCompare.BackColor = System.Drawing.Color.Transparent
        Me.LabelValuetoCompare.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelValuetoCompare.Location = New System.Drawing.Point(9, 102)
        Me.LabelValuetoCompare.Name = "LabelValuetoCompare"
        Me.LabelValuetoCompare.Size = New System.Drawing.Size(144, 13)
        Me.LabelValuetoCompare.TabIndex = 44
        Me.LabelValuetoCompare.Text = "String value to compare with"
        Me.LabelValuetoCompare.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblMemberName
        '
        Me.lblMemberName.BackColor = System.Drawing.SystemColors.Control
        Me.lblMemberName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblMemberName.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblMemberName.Location = New System.Drawing.Point(153, 107)
        Me.lblMemberName.Name = "lblMemberName"
        Me.lblMemberName.Size = New System.Drawing.Size(346, 18)
        Me.lblMemberName.TabIndex = 37
        Me.lblMemberName.Text = "Member name"
        Me.lblMemberName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelMemberName
        '
        Me.LabelMemberName.AutoSize = True
        Me.LabelMemberName.BackColor = System.Drawing.SystemColors.Control
        Me.LabelMemberName.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelMemberName.Location = New System.Drawing.Point(9, 107)
        Me.LabelMemberName.Name = "LabelMemberName"
        Me.LabelMemberName.Size = New System.Drawing.Size(74, 13)
        Me.LabelMemberName.TabIndex = 31
        Me.LabelMemberName.Text = "Member name"
        Me.LabelMemberName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblLevelName
        '
        Me.lblLevelName.BackColor = System.Drawing.SystemColors.Control
        Me.lblLevelName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblLevelName.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblLevelName.Location = New System.Drawing.Point(153, 87)
        Me.lblLevelName.Name = "lblLevelName"
        Me.lblLevelName.Size = New System.Drawing.Size(346, 18)
        Me.lblLevelName.TabIndex = 36
        Me.lblLevelName.Text = "Level name"
        Me.lblLevelName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelLevelName
        '
        Me.LabelLevelName.AutoSize = True
        Me.LabelLevelName.BackColor = System.Drawing.SystemColors.Control
        Me.LabelLevelName.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelLevelName.Location = New System.Drawing.Point(9, 87)
        Me.LabelLevelName.Name = "LabelLevelName"
        Me.LabelLevelName.Size = New System.Drawing.Size(61, 13)
        Me.LabelLevelName.TabIndex = 30
        Me.LabelLevelName.Text = "Level name"
        Me.LabelLevelName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblHierarchyName
        '
        Me.lblHierarchyName.BackColor = System.Drawing.SystemColors.Control
        Me.lblHierarchyName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblHierarchyName.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblHierarchyName.Location = New System.Drawing.Point(153, 67)
        Me.lblHierarchyName.Name = "lblHierarchyName"
        Me.lblHierarchyName.Size = New System.Drawing.Size(346, 18)
        Me.lblHierarchyName.TabIndex = 35
        Me.lblHierarchyName.Text = "Hierarchy name"
        Me.lblHierarchyName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCubeName
        '
        Me.lblCubeName.BackColor = System.Drawing.SystemColors.Control
        Me.lblCubeName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblCubeName.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblCubeName.Location = New System.Drawing.Point(153, 47)
        Me.lblCubeName.Name = "lblCubeName"
        Me.lblCubeName.Size = New System.Drawing.Size(346, 18)
        Me.lblCubeName.TabIndex = 34
        Me.lblCubeName.Text = "Cube name"
        Me.lblCubeName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDatabaseName
        '
        Me.lblDatabaseName.BackColor = System.Drawing.SystemColors.Control
        Me.lblDatabaseName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblDatabaseName.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblDatabaseName.Location = New System.Drawing.Point(153, 27)
        Me.lblDatabaseName.Name = "lblDatabaseName"
        Me.lblDatabaseName.Size = New System.Drawing.Size(346, 18)
        Me.lblDatabaseName.TabIndex = 33
        Me.lblDatabaseName.Text = "Database name"
        Me.lblDatabaseName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblServerName
        '
        Me.lblServerName.BackColor = System.Drawing.SystemColors.Control
        Me.lblServerName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblServerName.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblServerName.Location = New System.Drawing.Point(153, 7)
        Me.lblServerName.Name = "lblServerName"
        Me.lblServerName.Size = New System.Drawing.Size(346, 18)
        Me.lblServerName.TabIndex = 32
        Me.lblServerName.Text = "Server name"
        Me.lblServerName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelHierarchyName
        '
        Me.LabelHierarchyName.AutoSize = True
        Me.LabelHierarchyName.BackColor = System.Drawing.SystemColors.Control
        Me.LabelHierarchyName.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelHierarchyName.Location = New System.Drawing.Point(9, 67)
        Me.LabelHierarchyName.Name = "LabelHierarchyName"
        Me.LabelHierarchyName.Size = New System.Drawing.Size(133, 13)
        Me.LabelHierarchyName.TabIndex = 29
        Me.LabelHierarchyName.Text = "Dimension/hierarchy name"
        Me.LabelHierarchyName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelCubeName
        '
        Me.LabelCubeName.AutoSize = True
        Me.LabelCubeName.BackColor = System.Drawing.SystemColors.Control
        Me.LabelCubeName.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelCubeName.Location = New System.Drawing.Point(9, 47)
        Me.LabelCubeName.Name = "LabelCubeName"
        Me.LabelCubeName.Size = New System.Drawing.Size(61, 13)
        Me.LabelCubeName.TabIndex = 28
        Me.LabelCubeName.Text = "Cube name"
        Me.LabelCubeName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelDatabaseName
        '
        Me.LabelDatabaseName.AutoSize = True
        Me.LabelDatabaseName.BackColor = System.Drawing.SystemColors.Control
        Me.LabelDatabaseName.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelDatabaseName.Location = New System.Drawing.Point(9, 27)
        Me.LabelDatabaseName.Name = "LabelDatabaseName"
        Me.LabelDatabaseName.Size = New System.Drawing.Size(82, 13)
        Me.LabelDatabaseName.TabIndex = 27
        Me.LabelDatabaseName.Text = "Database name"
        Me.LabelDatabaseName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelServerName
        '
        Me.LabelServerName.AutoSize = True
        Me.LabelServerName.BackColor = System.Drawing.SystemColors.Control
        Me.LabelServerName.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LabelServerName.Location = New System.Drawing.Point(9, 7)
        Me.LabelServerName.Name = "LabelServerName"
        Me.LabelServerName.Size = New System.Drawing.Size(68, 13)
        Me.LabelServerName.TabIndex = 26
        Me.LabelServerName.Text = "Server name"
        Me.LabelServerName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ImageListHeader
        '
        Me.ImageListHeader.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageListHeader.ImageSize = New System.Drawing.Size(32, 32)
        Me.ImageListHeader.TransparentColor = System.Drawing.Color.Transparent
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
        'DialogSelectMembers
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(512, 502)
        Me.Controls.Add(Me.TabControlMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "DialogSelectMembers"
        Me.Text = "Select members"
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.TabControlMain, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.tpMemberProperties.ResumeLayout(False)
        Me.tpMemberProperties.PerformLayout()
        Me.GBReturnMemberProperties.ResumeLayout(False)
        Me.GBReturnMemberProperties.PerformLayout()
        Me.tpGeneral.ResumeLayout(False)
        Me.tpGeneral.PerformLayout()
        Me.GBMaxReturnedMembers.ResumeLayout(False)
        Me.GBReturnedMembers.ResumeLayout(False)
        Me.GBReturnedMembers.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControlMain As GarroTix.Controls.ControlBase.SuperTabStandard
    Friend WithEvents tpGeneral As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents tpMemberProperties As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents GBMaxReturnedMembers As System.Windows.Forms.GroupBox
    Friend WithEvents MaxMembers As System.Windows.Forms.ComboBox
    Friend WithEvents GBReturnedMembers As System.Windows.Forms.GroupBox
    Friend WithEvents MemberSearchGreaterOrEqualTo As System.Windows.Forms.RadioButton
    Friend WithEvents MemberSearchGreaterThen As System.Windows.Forms.RadioButton
    Friend WithEvents MemberSearchSmallerOrEqualTo As System.Windows.Forms.RadioButton
    Friend WithEvents MemberSearchSmallerThen As System.Windows.Forms.RadioButton
    Friend WithEvents MemberSearchEnds As System.Windows.Forms.RadioButton
    Friend WithEvents MemberSearchBegins As System.Windows.Forms.RadioButton
    Friend WithEvents MemberSearchContains As System.Windows.Forms.RadioButton
    Friend WithEvents MemberSearchEquals As System.Windows.Forms.RadioButton
    Friend WithEvents MemberSearchValue As System.Windows.Forms.TextBox
    Friend WithEvents LabelValuetoCompare As System.Windows.Forms.Label
    Friend WithEvents lblMemberName As System.Windows.Forms.Label
    Friend WithEvents LabelMemberName As System.Windows.Forms.Label
    Friend WithEvents lblLevelName As System.Windows.Forms.Label
    Friend WithEvents LabelLevelName As System.Windows.Forms.Label
    Friend WithEvents lblHierarchyName As System.Windows.Forms.Label
    Friend WithEvents lblCubeName As System.Windows.Forms.Label
    Friend WithEvents lblDatabaseName As System.Windows.Forms.Label
    Friend WithEvents lblServerName As System.Windows.Forms.Label
    Friend WithEvents LabelHierarchyName As System.Windows.Forms.Label
    Friend WithEvents LabelCubeName As System.Windows.Forms.Label
    Friend WithEvents LabelDatabaseName As System.Windows.Forms.Label
    Friend WithEvents LabelServerName As System.Windows.Forms.Label
    Friend WithEvents GBReturnMemberProperties As System.Windows.Forms.GroupBox
    Friend WithEvents MemberPropertySearchGreaterOrEqualTo As System.Windows.Forms.RadioButton
    Friend WithEvents MemberPropertySearchGreaterThen As System.Windows.Forms.RadioButton
    Friend WithEvents MemberPropertySearchSmallerOrEqualTo As System.Windows.Forms.RadioButton
    Friend WithEvents MemberPropertySearchSmallerThen As System.Windows.Forms.RadioButton
    Friend WithEvents MemberPropertySearchValue As System.Windows.Forms.ComboBox
    Friend WithEvents MemberPropertySearchEnds As System.Windows.Forms.RadioButton
    Friend WithEvents MemberPropertySearchBegins As System.Windows.Forms.RadioButton
    Friend WithEvents MemberPropertySearchContains As System.Windows.Forms.RadioButton
    Friend WithEvents MemberPropertySearchEquals As System.Windows.Forms.RadioButton
    Friend WithEvents LabelValuetoCompare1 As System.Windows.Forms.Label
    Friend WithEvents ListViewMemberProperties As System.Windows.Forms.ListView
    Friend WithEvents PropertyName As System.Windows.Forms.ColumnHeader
    Friend WithEvents LabelMemberProperties As System.Windows.Forms.Label
    Friend WithEvents ImageListHeader As System.Windows.Forms.ImageList
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Friend WithEvents ButtonLoadDistinctValues As System.Windows.Forms.Button
End Class
End Namespace
