Namespace GarroTix.CubePlayer.Viewer
Partial Class DialogPopupChangeConnection
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PanelBottom = New System.Windows.Forms.Panel
        Me.ButtonBack = New System.Windows.Forms.Button
        Me.ButtonHelp = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.PanelTop = New GarroTix.Controls.ControlBase.SuperPanelView
        Me.tabMain = New GarroTix.Controls.ControlBase.SuperTabStandard
        Me.STPObject = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.GroupBoxLookIn = New System.Windows.Forms.GroupBox
        Me.CheckBoxUserdefined = New System.Windows.Forms.CheckBox
        Me.CheckBoxABCAnalysis = New System.Windows.Forms.CheckBox
        Me.ButtonScan = New System.Windows.Forms.Button
        Me.CheckBoxSelectedFolders = New System.Windows.Forms.CheckBox
        Me.CheckBoxLocalFiles = New System.Windows.Forms.CheckBox
        Me.CheckBoxStaticReports = New System.Windows.Forms.CheckBox
        Me.CheckBoxDynamicDocuments = New System.Windows.Forms.CheckBox
        Me.CheckBoxDashboard = New System.Windows.Forms.CheckBox
        Me.CheckBoxWorkspace = New System.Windows.Forms.CheckBox
        Me.GroupBoxReplace = New System.Windows.Forms.GroupBox
        Me.ButtonReplaceConnection = New System.Windows.Forms.Button
        Me.TextBoxReplaceCube = New System.Windows.Forms.TextBox
        Me.LabelReplaceCube = New System.Windows.Forms.Label
        Me.TextBoxReplaceServer = New System.Windows.Forms.TextBox
        Me.LabelReplaceServer = New System.Windows.Forms.Label
        Me.TextBoxReplaceDatabase = New System.Windows.Forms.TextBox
        Me.LabelReplaceDatabase = New System.Windows.Forms.Label
        Me.GroupBoxFind = New System.Windows.Forms.GroupBox
        Me.ButtonFindConnection = New System.Windows.Forms.Button
        Me.TextBoxFindCube = New System.Windows.Forms.TextBox
        Me.LabelFindCube = New System.Windows.Forms.Label
        Me.TextBoxFindDatabase = New System.Windows.Forms.TextBox
        Me.LabelFindDatabase = New System.Windows.Forms.Label
        Me.TextBoxFindServer = New System.Windows.Forms.TextBox
        Me.LabelFindServer = New System.Windows.Forms.Label
        Me.STPFindings = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.MainPanelGroup = New GarroTix.Controls.SmartPanel.SmartPanelGrouper
        Me.SmartPanelViewer1 = New GarroTix.Controls.SmartPanel.SmartPanelViewer
        Me.SmartPanelWorkspace = New GarroTix.Controls.SmartPanel.SmartPanel
        Me.ListViewWorkspaces = New System.Windows.Forms.ListView
        Me.CHPropertyName = New System.Windows.Forms.ColumnHeader
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.CheckAllWorkspace = New System.Windows.Forms.CheckBox
        Me.SPVWorkspace = New GarroTix.Controls.ControlBase.SuperPanelView
        Me.SmartPanelDashboard = New GarroTix.Controls.SmartPanel.SmartPanel
        Me.ListViewDashboards = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.CheckAllDashboards = New System.Windows.Forms.CheckBox
        Me.SPVDashboard = New GarroTix.Controls.ControlBase.SuperPanelView
        Me.SmartPanelDynDocuments = New GarroTix.Controls.SmartPanel.SmartPanel
        Me.ListViewDynamicDocuments = New System.Windows.Forms.ListView
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.CheckAllDynamicDocuments = New System.Windows.Forms.CheckBox
        Me.SPVDynamicDocuments = New GarroTix.Controls.ControlBase.SuperPanelView
        Me.SmartPanelStaticReports = New GarroTix.Controls.SmartPanel.SmartPanel
        Me.ListViewStaticReports = New System.Windows.Forms.ListView
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.CheckAllStaticReports = New System.Windows.Forms.CheckBox
        Me.SPVStaticReports = New GarroTix.Controls.ControlBase.SuperPanelView
        Me.SmartPanelViewer2 = New GarroTix.Controls.SmartPanel.SmartPanelViewer
        Me.SmartPanelABCAnalysis = New GarroTix.Controls.SmartPanel.SmartPanel
        Me.TreeViewABC = New System.Windows.Forms.TreeView
        Me.Panel7 = New System.Windows.Forms.Panel
        Me.CheckAllABCAnalysis = New System.Windows.Forms.CheckBox
        Me.SPVABCAnalysis = New GarroTix.Controls.ControlBase.SuperPanelView
        Me.SmartPanelLocal = New GarroTix.Controls.SmartPanel.SmartPanel
        Me.TreeViewLocal = New System.Windows.Forms.TreeView
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.CheckAllLocal = New System.Windows.Forms.CheckBox
        Me.SPVLocal = New GarroTix.Controls.ControlBase.SuperPanelView
        Me.SmartPanelSelected = New GarroTix.Controls.SmartPanel.SmartPanel
        Me.TreeViewSelected = New System.Windows.Forms.TreeView
        Me.Panel6 = New System.Windows.Forms.Panel
        Me.CheckBoxIncludeSubDirectories = New System.Windows.Forms.CheckBox
        Me.ButtonSelectFolder = New System.Windows.Forms.Button
        Me.CheckAllSelected = New System.Windows.Forms.CheckBox
        Me.SPVSelectedFolders = New GarroTix.Controls.ControlBase.SuperPanelView
        Me.PanelBottom.SuspendLayout()
        Me.STPObject.SuspendLayout()
        Me.GroupBoxLookIn.SuspendLayout()
        Me.GroupBoxReplace.SuspendLayout()
        Me.GroupBoxFind.SuspendLayout()
        Me.STPFindings.SuspendLayout()
        CType(Me.MainPanelGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainPanelGroup.SuspendLayout()
        CType(Me.SmartPanelViewer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SmartPanelViewer1.SuspendLayout()
        Me.SmartPanelWorkspace.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SmartPanelDashboard.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SmartPanelDynDocuments.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SmartPanelStaticReports.SuspendLayout()
        Me.Panel4.SuspendLayout()
        CType(Me.SmartPanelViewer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SmartPanelViewer2.SuspendLayout()
        Me.SmartPanelABCAnalysis.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.SmartPanelLocal.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.SmartPanelSelected.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelBottom
        '
        Me.PanelBottom.BackColor = System.Drawing.Color.LightSteelBlue
        Me.PanelBottom.Controls.Add(Me.ButtonBack)
        Me.PanelBottom.Controls.Add(Me.ButtonHelp)
        Me.PanelBottom.Controls.Add(Me.ButtonCancel)
        Me.PanelBottom.Controls.Add(Me.ButtonOk)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 434)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(592, 40)
        Me.PanelBottom.TabIndex = 2
        '
        'ButtonBack
        '
        Me.ButtonBack.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonBack.Location = New System.Drawing.Point(92, 7)
        Me.ButtonBack.Name = "ButtonBack"
        Me.ButtonBack.Size = New System.Drawing.Size(81, 26)
        Me.ButtonBack.TabIndex = 3
        Me.ButtonBack.Text = "Back"
        Me.ButtonBack.UseVisualStyleBackColor = True
        Me.ButtonBack.Visible = False
        '
        'ButtonHelp
        '
        Me.ButtonHelp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonHelp.Location = New System.Drawing.Point(5, 7)
        Me.ButtonHelp.Name = "ButtonHelp"
        Me.ButtonHelp.Size = New System.Drawing.Size(81, 26)
        Me.ButtonHelp.TabIndex = 2
        Me.ButtonHelp.Text = "Help"
        Me.ButtonHelp.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonCancel.Location = New System.Drawing.Point(492, 7)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(88, 26)
        Me.ButtonCancel.TabIndex = 1
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'ButtonOk
        '
        Me.ButtonOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOk.Enabled = False
        Me.ButtonOk.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonOk.Location = New System.Drawing.Point(398, 7)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(88, 26)
        Me.ButtonOk.TabIndex = 0
        Me.ButtonOk.Text = "Change"
        Me.ButtonOk.UseVisualStyleBackColor = True
        '
        'PanelTop
        '
        Me.PanelTop.BackColor = System.Drawing.Color.Transparent
        Me.PanelTop.BackColor1 = System.Drawing.Color.SteelBlue
        Me.PanelTop.BackColor2 = System.Drawing.Color.LightSteelBlue
        Me.PanelTop.CurveMode = GarroTix.Controls.ControlBase.CornerCurveMode.AllCorners
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 592, 30)
        Me.PanelTop.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.PanelTop.Image = Nothing
        Me.PanelTop.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.PanelTop.ImageList = Nothing
        Me.PanelTop.ImagePositionLeft = True
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.PanelBackgroundImage = Nothing
        Me.PanelTop.PanelFont = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.PanelTop.PanelForeColor = System.Drawing.Color.White
        Me.PanelTop.PanelText = "Change Connection"
        Me.PanelTop.Size = New System.Drawing.Size(592, 30)
        Me.PanelTop.SuperGradientColors = Nothing
        Me.PanelTop.TabIndex = 4
        Me.PanelTop.TextAlign = System.Drawing.ContentAlignment.TopLeft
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
        Me.tabMain.DrawSeperator = False
        Me.tabMain.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.tabMain.HeaderEndColor = System.Drawing.SystemColors.InactiveCaption
        Me.tabMain.HeaderForeColor = System.Drawing.SystemColors.HighlightText
        Me.tabMain.HeaderStartColor = System.Drawing.SystemColors.Highlight
        Me.tabMain.HideTabs = False
        Me.tabMain.ImageList = Nothing
        Me.tabMain.Location = New System.Drawing.Point(0, 30)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.PositionTop = True
        Me.tabMain.RecordFocus = True
        Me.tabMain.SelectedPageIndex = 0
        Me.tabMain.SelectedTabPage = Me.STPObject
        Me.tabMain.ShrinkPagesToFit = True
        Me.tabMain.Size = New System.Drawing.Size(592, 404)
        Me.tabMain.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.GradientBackArrow
        Me.tabMain.SuperTabPages.Add(Me.STPObject)
        Me.tabMain.SuperTabPages.Add(Me.STPFindings)
        Me.tabMain.TabAreaColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.tabMain.TabBoxInnerColor = System.Drawing.Color.White
        Me.tabMain.TabBoxLineColor = System.Drawing.SystemColors.ControlDark
        Me.tabMain.TabIndex = 5
        Me.tabMain.TabLook = GarroTix.Controls.ControlBase.SuperTabStandard.TabLookEnum.WindowsStyle
        Me.tabMain.TextAlignment = System.Drawing.StringAlignment.Center
        Me.tabMain.TextColor = System.Drawing.SystemColors.ControlText
        Me.tabMain.TextInactiveColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        '
        'STPObject
        '
        Me.STPObject.BackColor = System.Drawing.Color.White
        Me.STPObject.BackColor1 = System.Drawing.SystemColors.Control
        Me.STPObject.BackColor2 = System.Drawing.SystemColors.Control
        Me.STPObject.Control = Nothing
        Me.STPObject.Controls.Add(Me.GroupBoxLookIn)
        Me.STPObject.Controls.Add(Me.GroupBoxReplace)
        Me.STPObject.Controls.Add(Me.GroupBoxFind)
        Me.STPObject.DrawBounds = New System.Drawing.Rectangle(3, 4, 63, 19)
        Me.STPObject.Image = Nothing
        Me.STPObject.ImageList = Nothing
        Me.STPObject.Location = New System.Drawing.Point(0, 0)
        Me.STPObject.Name = "STPObject"
        Me.STPObject.Selected = True
        Me.STPObject.Size = New System.Drawing.Size(592, 381)
        Me.STPObject.StartFocus = Nothing
        Me.STPObject.TabIndex = 0
        Me.STPObject.Title = "Connection"
        Me.STPObject.ToolTip = ""
        '
        'GroupBoxLookIn
        '
        Me.GroupBoxLookIn.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxLookIn.Controls.Add(Me.CheckBoxUserdefined)
        Me.GroupBoxLookIn.Controls.Add(Me.CheckBoxABCAnalysis)
        Me.GroupBoxLookIn.Controls.Add(Me.ButtonScan)
        Me.GroupBoxLookIn.Controls.Add(Me.CheckBoxSelectedFolders)
        Me.GroupBoxLookIn.Controls.Add(Me.CheckBoxLocalFiles)
        Me.GroupBoxLookIn.Controls.Add(Me.CheckBoxStaticReports)
        Me.GroupBoxLookIn.Controls.Add(Me.CheckBoxDynamicDocuments)
        Me.GroupBoxLookIn.Controls.Add(Me.CheckBoxDashboard)
        Me.GroupBoxLookIn.Controls.Add(Me.CheckBoxWorkspace)
        Me.GroupBoxLookIn.Location = New System.Drawing.Point(6, 209)
        Me.GroupBoxLookIn.Name = "GroupBoxLookIn"
        Me.GroupBoxLookIn.Size = New System.Drawing.Size(577, 142)
        Me.GroupBoxLookIn.TabIndex = 12
        Me.GroupBoxLookIn.TabStop = False
        Me.GroupBoxLookIn.Text = "Look in"
        '
        'CheckBoxUserdefined
        '
        Me.CheckBoxUserdefined.AutoSize = True
        Me.CheckBoxUserdefined.Checked = True
        Me.CheckBoxUserdefined.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxUserdefined.Location = New System.Drawing.Point(10, 116)
        Me.CheckBoxUserdefined.Name = "CheckBoxUserdefined"
        Me.CheckBoxUserdefined.Size = New System.Drawing.Size(406, 17)
        Me.CheckBoxUserdefined.TabIndex = 8
        Me.CheckBoxUserdefined.Text = "User defined objects (calculated measures,members,local sets,named sets,etc)"
        Me.CheckBoxUserdefined.UseVisualStyleBackColor = True
        '
        'CheckBoxABCAnalysis
        '
        Me.CheckBoxABCAnalysis.AutoSize = True
        Me.CheckBoxABCAnalysis.Checked = True
        Me.CheckBoxABCAnalysis.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxABCAnalysis.Location = New System.Drawing.Point(10, 92)
        Me.CheckBoxABCAnalysis.Name = "CheckBoxABCAnalysis"
        Me.CheckBoxABCAnalysis.Size = New System.Drawing.Size(96, 17)
        Me.CheckBoxABCAnalysis.TabIndex = 7
        Me.CheckBoxABCAnalysis.Text = "ABC+ Analysis"
        Me.CheckBoxABCAnalysis.UseVisualStyleBackColor = True
        '
        'ButtonScan
        '
        Me.ButtonScan.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonScan.Enabled = False
        Me.ButtonScan.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.ButtonScan.Location = New System.Drawing.Point(487, 20)
        Me.ButtonScan.Name = "ButtonScan"
        Me.ButtonScan.Size = New System.Drawing.Size(85, 56)
        Me.ButtonScan.TabIndex = 16
        Me.ButtonScan.Text = "Find !"
        Me.ButtonScan.UseVisualStyleBackColor = True
        '
        'CheckBoxSelectedFolders
        '
        Me.CheckBoxSelectedFolders.AutoSize = True
        Me.CheckBoxSelectedFolders.Checked = True
        Me.CheckBoxSelectedFolders.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxSelectedFolders.Location = New System.Drawing.Point(221, 72)
        Me.CheckBoxSelectedFolders.Name = "CheckBoxSelectedFolders"
        Me.CheckBoxSelectedFolders.Size = New System.Drawing.Size(105, 17)
        Me.CheckBoxSelectedFolders.TabIndex = 5
        Me.CheckBoxSelectedFolders.Text = "Selected Folders"
        Me.CheckBoxSelectedFolders.UseVisualStyleBackColor = True
        '
        'CheckBoxLocalFiles
        '
        Me.CheckBoxLocalFiles.AutoSize = True
        Me.CheckBoxLocalFiles.Checked = True
        Me.CheckBoxLocalFiles.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxLocalFiles.Location = New System.Drawing.Point(10, 68)
        Me.CheckBoxLocalFiles.Name = "CheckBoxLocalFiles"
        Me.CheckBoxLocalFiles.Size = New System.Drawing.Size(172, 17)
        Me.CheckBoxLocalFiles.TabIndex = 4
        Me.CheckBoxLocalFiles.Text = "Local Files Repository Explorer"
        Me.CheckBoxLocalFiles.UseVisualStyleBackColor = True
        '
        'CheckBoxStaticReports
        '
        Me.CheckBoxStaticReports.AutoSize = True
        Me.CheckBoxStaticReports.Checked = True
        Me.CheckBoxStaticReports.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxStaticReports.Location = New System.Drawing.Point(221, 46)
        Me.CheckBoxStaticReports.Name = "CheckBoxStaticReports"
        Me.CheckBoxStaticReports.Size = New System.Drawing.Size(129, 17)
        Me.CheckBoxStaticReports.TabIndex = 3
        Me.CheckBoxStaticReports.Text = "Static report explorer"
        Me.CheckBoxStaticReports.UseVisualStyleBackColor = True
        '
        'CheckBoxDynamicDocuments
        '
        Me.CheckBoxDynamicDocuments.AutoSize = True
        Me.CheckBoxDynamicDocuments.Checked = True
        Me.CheckBoxDynamicDocuments.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxDynamicDocuments.Location = New System.Drawing.Point(10, 44)
        Me.CheckBoxDynamicDocuments.Name = "CheckBoxDynamicDocuments"
        Me.CheckBoxDynamicDocuments.Size = New System.Drawing.Size(159, 17)
        Me.CheckBoxDynamicDocuments.TabIndex = 2
        Me.CheckBoxDynamicDocuments.Text = "Dynamic document explorer"
        Me.CheckBoxDynamicDocuments.UseVisualStyleBackColor = True
        '
        'CheckBoxDashboard
        '
        Me.CheckBoxDashboard.AutoSize = True
        Me.CheckBoxDashboard.Checked = True
        Me.CheckBoxDashboard.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxDashboard.Location = New System.Drawing.Point(221, 20)
        Me.CheckBoxDashboard.Name = "CheckBoxDashboard"
        Me.CheckBoxDashboard.Size = New System.Drawing.Size(121, 17)
        Me.CheckBoxDashboard.TabIndex = 1
        Me.CheckBoxDashboard.Text = "Dashboard explorer"
        Me.CheckBoxDashboard.UseVisualStyleBackColor = True
        '
        'CheckBoxWorkspace
        '
        Me.CheckBoxWorkspace.AutoSize = True
        Me.CheckBoxWorkspace.Checked = True
        Me.CheckBoxWorkspace.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxWorkspace.Location = New System.Drawing.Point(10, 20)
        Me.CheckBoxWorkspace.Name = "CheckBoxWorkspace"
        Me.CheckBoxWorkspace.Size = New System.Drawing.Size(122, 17)
        Me.CheckBoxWorkspace.TabIndex = 0
        Me.CheckBoxWorkspace.Text = "Workspace explorer"
        Me.CheckBoxWorkspace.UseVisualStyleBackColor = True
        '
        'GroupBoxReplace
        '
        Me.GroupBoxReplace.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxReplace.Controls.Add(Me.ButtonReplaceConnection)
        Me.GroupBoxReplace.Controls.Add(Me.TextBoxReplaceCube)
        Me.GroupBoxReplace.Controls.Add(Me.LabelReplaceCube)
        Me.GroupBoxReplace.Controls.Add(Me.TextBoxReplaceServer)
        Me.GroupBoxReplace.Controls.Add(Me.LabelReplaceServer)
        Me.GroupBoxReplace.Controls.Add(Me.TextBoxReplaceDatabase)
        Me.GroupBoxReplace.Controls.Add(Me.LabelReplaceDatabase)
        Me.GroupBoxReplace.Location = New System.Drawing.Point(7, 105)
        Me.GroupBoxReplace.Name = "GroupBoxReplace"
        Me.GroupBoxReplace.Size = New System.Drawing.Size(577, 94)
        Me.GroupBoxReplace.TabIndex = 11
        Me.GroupBoxReplace.TabStop = False
        Me.GroupBoxReplace.Text = "Replace"
        '
        'ButtonReplaceConnection
        '
        Me.ButtonReplaceConnection.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonReplaceConnection.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.ButtonReplaceConnection.Location = New System.Drawing.Point(486, 25)
        Me.ButtonReplaceConnection.Name = "ButtonReplaceConnection"
        Me.ButtonReplaceConnection.Size = New System.Drawing.Size(85, 56)
        Me.ButtonReplaceConnection.TabIndex = 15
        Me.ButtonReplaceConnection.Text = "Replace Connection"
        Me.ButtonReplaceConnection.UseVisualStyleBackColor = True
        '
        'TextBoxReplaceCube
        '
        Me.TextBoxReplaceCube.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxReplaceCube.Location = New System.Drawing.Point(69, 69)
        Me.TextBoxReplaceCube.Name = "TextBoxReplaceCube"
        Me.TextBoxReplaceCube.Size = New System.Drawing.Size(411, 21)
        Me.TextBoxReplaceCube.TabIndex = 6
        '
        'LabelReplaceCube
        '
        Me.LabelReplaceCube.AutoSize = True
        Me.LabelReplaceCube.Location = New System.Drawing.Point(9, 74)
        Me.LabelReplaceCube.Name = "LabelReplaceCube"
        Me.LabelReplaceCube.Size = New System.Drawing.Size(32, 13)
        Me.LabelReplaceCube.TabIndex = 6
        Me.LabelReplaceCube.Text = "Cube"
        '
        'TextBoxReplaceServer
        '
        Me.TextBoxReplaceServer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxReplaceServer.Location = New System.Drawing.Point(69, 15)
        Me.TextBoxReplaceServer.Name = "TextBoxReplaceServer"
        Me.TextBoxReplaceServer.Size = New System.Drawing.Size(411, 21)
        Me.TextBoxReplaceServer.TabIndex = 4
        '
        'LabelReplaceServer
        '
        Me.LabelReplaceServer.AutoSize = True
        Me.LabelReplaceServer.Location = New System.Drawing.Point(9, 20)
        Me.LabelReplaceServer.Name = "LabelReplaceServer"
        Me.LabelReplaceServer.Size = New System.Drawing.Size(39, 13)
        Me.LabelReplaceServer.TabIndex = 4
        Me.LabelReplaceServer.Text = "Server"
        '
        'TextBoxReplaceDatabase
        '
        Me.TextBoxReplaceDatabase.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxReplaceDatabase.Location = New System.Drawing.Point(69, 42)
        Me.TextBoxReplaceDatabase.Name = "TextBoxReplaceDatabase"
        Me.TextBoxReplaceDatabase.Size = New System.Drawing.Size(411, 21)
        Me.TextBoxReplaceDatabase.TabIndex = 5
        '
        'LabelReplaceDatabase
        '
        Me.LabelReplaceDatabase.AutoSize = True
        Me.LabelReplaceDatabase.Location = New System.Drawing.Point(9, 47)
        Me.LabelReplaceDatabase.Name = "LabelReplaceDatabase"
        Me.LabelReplaceDatabase.Size = New System.Drawing.Size(53, 13)
        Me.LabelReplaceDatabase.TabIndex = 2
        Me.LabelReplaceDatabase.Text = "Database"
        '
        'GroupBoxFind
        '
        Me.GroupBoxFind.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxFind.Controls.Add(Me.ButtonFindConnection)
        Me.GroupBoxFind.Controls.Add(Me.TextBoxFindCube)
        Me.GroupBoxFind.Controls.Add(Me.LabelFindCube)
        Me.GroupBoxFind.Controls.Add(Me.TextBoxFindDatabase)
        Me.GroupBoxFind.Controls.Add(Me.LabelFindDatabase)
        Me.GroupBoxFind.Controls.Add(Me.TextBoxFindServer)
        Me.GroupBoxFind.Controls.Add(Me.LabelFindServer)
        Me.GroupBoxFind.Location = New System.Drawing.Point(7, 4)
        Me.GroupBoxFind.Name = "GroupBoxFind"
        Me.GroupBoxFind.Size = New System.Drawing.Size(577, 97)
        Me.GroupBoxFind.TabIndex = 9
        Me.GroupBoxFind.TabStop = False
        Me.GroupBoxFind.Text = "Find"
        '
        'ButtonFindConnection
        '
        Me.ButtonFindConnection.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonFindConnection.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.ButtonFindConnection.Location = New System.Drawing.Point(486, 29)
        Me.ButtonFindConnection.Name = "ButtonFindConnection"
        Me.ButtonFindConnection.Size = New System.Drawing.Size(85, 51)
        Me.ButtonFindConnection.TabIndex = 14
        Me.ButtonFindConnection.Text = "Find Connection"
        Me.ButtonFindConnection.UseVisualStyleBackColor = True
        '
        'TextBoxFindCube
        '
        Me.TextBoxFindCube.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxFindCube.Location = New System.Drawing.Point(71, 71)
        Me.TextBoxFindCube.Name = "TextBoxFindCube"
        Me.TextBoxFindCube.Size = New System.Drawing.Size(409, 21)
        Me.TextBoxFindCube.TabIndex = 3
        '
        'LabelFindCube
        '
        Me.LabelFindCube.AutoSize = True
        Me.LabelFindCube.Location = New System.Drawing.Point(8, 77)
        Me.LabelFindCube.Name = "LabelFindCube"
        Me.LabelFindCube.Size = New System.Drawing.Size(32, 13)
        Me.LabelFindCube.TabIndex = 6
        Me.LabelFindCube.Text = "Cube"
        '
        'TextBoxFindDatabase
        '
        Me.TextBoxFindDatabase.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxFindDatabase.Location = New System.Drawing.Point(71, 44)
        Me.TextBoxFindDatabase.Name = "TextBoxFindDatabase"
        Me.TextBoxFindDatabase.Size = New System.Drawing.Size(409, 21)
        Me.TextBoxFindDatabase.TabIndex = 2
        '
        'LabelFindDatabase
        '
        Me.LabelFindDatabase.AutoSize = True
        Me.LabelFindDatabase.Location = New System.Drawing.Point(8, 50)
        Me.LabelFindDatabase.Name = "LabelFindDatabase"
        Me.LabelFindDatabase.Size = New System.Drawing.Size(53, 13)
        Me.LabelFindDatabase.TabIndex = 4
        Me.LabelFindDatabase.Text = "Database"
        '
        'TextBoxFindServer
        '
        Me.TextBoxFindServer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxFindServer.Location = New System.Drawing.Point(71, 17)
        Me.TextBoxFindServer.Name = "TextBoxFindServer"
        Me.TextBoxFindServer.Size = New System.Drawing.Size(409, 21)
        Me.TextBoxFindServer.TabIndex = 1
        '
        'LabelFindServer
        '
        Me.LabelFindServer.AutoSize = True
        Me.LabelFindServer.Location = New System.Drawing.Point(8, 23)
        Me.LabelFindServer.Name = "LabelFindServer"
        Me.LabelFindServer.Size = New System.Drawing.Size(39, 13)
        Me.LabelFindServer.TabIndex = 0
        Me.LabelFindServer.Text = "Server"
        '
        'STPFindings
        '
        Me.STPFindings.BackColor = System.Drawing.SystemColors.Control
        Me.STPFindings.BackColor1 = System.Drawing.SystemColors.Control
        Me.STPFindings.BackColor2 = System.Drawing.SystemColors.Control
        Me.STPFindings.Control = Nothing
        Me.STPFindings.Controls.Add(Me.MainPanelGroup)
        Me.STPFindings.DrawBounds = New System.Drawing.Rectangle(67, 4, 49, 19)
        Me.STPFindings.Image = Nothing
        Me.STPFindings.ImageList = Nothing
        Me.STPFindings.Location = New System.Drawing.Point(0, 0)
        Me.STPFindings.Name = "STPFindings"
        Me.STPFindings.Selected = False
        Me.STPFindings.Size = New System.Drawing.Size(592, 381)
        Me.STPFindings.StartFocus = Nothing
        Me.STPFindings.TabIndex = 3
        Me.STPFindings.Title = "Findings"
        Me.STPFindings.ToolTip = ""
        '
        'MainPanelGroup
        '
        Me.MainPanelGroup.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.MainPanelGroup.ControlBottomOffset = 0
        Me.MainPanelGroup.ControlLeftOffset = 0
        Me.MainPanelGroup.ControlRightOffset = 0
        Me.MainPanelGroup.ControlTopOffset = 0
        Me.MainPanelGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainPanelGroup.DrawBorder = False
        Me.MainPanelGroup.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.MainPanelGroup.Location = New System.Drawing.Point(0, 0)
        Me.MainPanelGroup.Name = "MainPanelGroup"
        Me.MainPanelGroup.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelGrouper.PanelDirectionEnum.Vertical
        Me.MainPanelGroup.Size = New System.Drawing.Size(592, 381)
        Me.MainPanelGroup.SmartPanelGroups.Add(Me.SmartPanelViewer1)
        Me.MainPanelGroup.SmartPanelGroups.Add(Me.SmartPanelViewer2)
        Me.MainPanelGroup.SplitterBackColor = System.Drawing.Color.SteelBlue
        Me.MainPanelGroup.SplitterbarSize = 4
        Me.MainPanelGroup.TabIndex = 0
        '
        'SmartPanelViewer1
        '
        Me.SmartPanelViewer1.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SmartPanelViewer1.ControlBottomOffset = 0
        Me.SmartPanelViewer1.ControlLeftOffset = 0
        Me.SmartPanelViewer1.ControlRightOffset = 0
        Me.SmartPanelViewer1.ControlTopOffset = 0
        Me.SmartPanelViewer1.DrawBorder = False
        Me.SmartPanelViewer1.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.SmartPanelViewer1.Lag = 0
        Me.SmartPanelViewer1.Location = New System.Drawing.Point(1, 1)
        Me.SmartPanelViewer1.Name = "SmartPanelViewer1"
        Me.SmartPanelViewer1.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.Horizontal
        Me.SmartPanelViewer1.PanelPercent = New Decimal(New Integer() {5013, 0, 0, 131072})
        Me.SmartPanelViewer1.ParamDisplayWidth = 592
        Me.SmartPanelViewer1.Parameters = Nothing
        Me.SmartPanelViewer1.Size = New System.Drawing.Size(590, 188)
        Me.SmartPanelViewer1.SmartPanels.Add(Me.SmartPanelWorkspace)
        Me.SmartPanelViewer1.SmartPanels.Add(Me.SmartPanelDashboard)
        Me.SmartPanelViewer1.SmartPanels.Add(Me.SmartPanelDynDocuments)
        Me.SmartPanelViewer1.SmartPanels.Add(Me.SmartPanelStaticReports)
        Me.SmartPanelViewer1.SplitterBackColor = System.Drawing.Color.SteelBlue
        Me.SmartPanelViewer1.SplitterbarSize = 4
        Me.SmartPanelViewer1.TabIndex = 0
        Me.SmartPanelViewer1.Text = "SmartPanelViewer1"
        '
        'SmartPanelWorkspace
        '
        Me.SmartPanelWorkspace.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SmartPanelWorkspace.Controls.Add(Me.ListViewWorkspaces)
        Me.SmartPanelWorkspace.Controls.Add(Me.Panel1)
        Me.SmartPanelWorkspace.Controls.Add(Me.SPVWorkspace)
        Me.SmartPanelWorkspace.Lag = 0
        Me.SmartPanelWorkspace.Location = New System.Drawing.Point(1, 1)
        Me.SmartPanelWorkspace.Name = "SmartPanelWorkspace"
        Me.SmartPanelWorkspace.PanelPercent = New Decimal(New Integer() {2500, 0, 0, 131072})
        Me.SmartPanelWorkspace.Size = New System.Drawing.Size(144, 186)
        Me.SmartPanelWorkspace.SmartPanelViewer = Me.SmartPanelViewer1
        Me.SmartPanelWorkspace.TabIndex = 0
        '
        'ListViewWorkspaces
        '
        Me.ListViewWorkspaces.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ListViewWorkspaces.CheckBoxes = True
        Me.ListViewWorkspaces.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.CHPropertyName})
        Me.ListViewWorkspaces.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewWorkspaces.FullRowSelect = True
        Me.ListViewWorkspaces.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ListViewWorkspaces.Location = New System.Drawing.Point(0, 20)
        Me.ListViewWorkspaces.MultiSelect = False
        Me.ListViewWorkspaces.Name = "ListViewWorkspaces"
        Me.ListViewWorkspaces.Size = New System.Drawing.Size(144, 142)
        Me.ListViewWorkspaces.TabIndex = 0
        Me.ListViewWorkspaces.UseCompatibleStateImageBehavior = False
        Me.ListViewWorkspaces.View = System.Windows.Forms.View.Details
        '
        'CHPropertyName
        '
        Me.CHPropertyName.Text = "Name"
        Me.CHPropertyName.Width = 135
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.CheckAllWorkspace)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 162)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(144, 24)
        Me.Panel1.TabIndex = 1
        '
        'CheckAllWorkspace
        '
        Me.CheckAllWorkspace.AutoSize = True
        Me.CheckAllWorkspace.Location = New System.Drawing.Point(6, 3)
        Me.CheckAllWorkspace.Name = "CheckAllWorkspace"
        Me.CheckAllWorkspace.Size = New System.Drawing.Size(69, 17)
        Me.CheckAllWorkspace.TabIndex = 0
        Me.CheckAllWorkspace.Text = "Check All"
        Me.CheckAllWorkspace.UseVisualStyleBackColor = True
        '
        'SPVWorkspace
        '
        Me.SPVWorkspace.BackColor = System.Drawing.Color.Transparent
        Me.SPVWorkspace.BackColor1 = System.Drawing.Color.WhiteSmoke
        Me.SPVWorkspace.BackColor2 = System.Drawing.Color.LightGray
        Me.SPVWorkspace.CurveMode = GarroTix.Controls.ControlBase.CornerCurveMode.AllCorners
        Me.SPVWorkspace.Dock = System.Windows.Forms.DockStyle.Top
        Me.SPVWorkspace.DrawBounds = New System.Drawing.Rectangle(0, 0, 144, 20)
        Me.SPVWorkspace.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.SPVWorkspace.Image = Nothing
        Me.SPVWorkspace.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.SPVWorkspace.ImageList = Nothing
        Me.SPVWorkspace.ImagePositionLeft = True
        Me.SPVWorkspace.Location = New System.Drawing.Point(0, 0)
        Me.SPVWorkspace.Name = "SPVWorkspace"
        Me.SPVWorkspace.PanelBackgroundImage = Nothing
        Me.SPVWorkspace.PanelFont = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.SPVWorkspace.PanelForeColor = System.Drawing.Color.Black
        Me.SPVWorkspace.PanelText = "Workspaces"
        Me.SPVWorkspace.Size = New System.Drawing.Size(144, 20)
        Me.SPVWorkspace.SuperGradientColors = Nothing
        Me.SPVWorkspace.TabIndex = 3
        Me.SPVWorkspace.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'SmartPanelDashboard
        '
        Me.SmartPanelDashboard.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SmartPanelDashboard.Controls.Add(Me.ListViewDashboards)
        Me.SmartPanelDashboard.Controls.Add(Me.Panel2)
        Me.SmartPanelDashboard.Controls.Add(Me.SPVDashboard)
        Me.SmartPanelDashboard.Lag = 0
        Me.SmartPanelDashboard.Location = New System.Drawing.Point(149, 1)
        Me.SmartPanelDashboard.Name = "SmartPanelDashboard"
        Me.SmartPanelDashboard.PanelPercent = New Decimal(New Integer() {2500, 0, 0, 131072})
        Me.SmartPanelDashboard.Size = New System.Drawing.Size(144, 186)
        Me.SmartPanelDashboard.SmartPanelViewer = Me.SmartPanelViewer1
        Me.SmartPanelDashboard.TabIndex = 2
        '
        'ListViewDashboards
        '
        Me.ListViewDashboards.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ListViewDashboards.CheckBoxes = True
        Me.ListViewDashboards.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.ListViewDashboards.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewDashboards.FullRowSelect = True
        Me.ListViewDashboards.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ListViewDashboards.Location = New System.Drawing.Point(0, 20)
        Me.ListViewDashboards.MultiSelect = False
        Me.ListViewDashboards.Name = "ListViewDashboards"
        Me.ListViewDashboards.Size = New System.Drawing.Size(144, 142)
        Me.ListViewDashboards.TabIndex = 2
        Me.ListViewDashboards.UseCompatibleStateImageBehavior = False
        Me.ListViewDashboards.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Name"
        Me.ColumnHeader1.Width = 135
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.CheckAllDashboards)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 162)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(144, 24)
        Me.Panel2.TabIndex = 3
        '
        'CheckAllDashboards
        '
        Me.CheckAllDashboards.AutoSize = True
        Me.CheckAllDashboards.Location = New System.Drawing.Point(6, 3)
        Me.CheckAllDashboards.Name = "CheckAllDashboards"
        Me.CheckAllDashboards.Size = New System.Drawing.Size(69, 17)
        Me.CheckAllDashboards.TabIndex = 0
        Me.CheckAllDashboards.Text = "Check All"
        Me.CheckAllDashboards.UseVisualStyleBackColor = True
        '
        'SPVDashboard
        '
        Me.SPVDashboard.BackColor = System.Drawing.Color.Transparent
        Me.SPVDashboard.BackColor1 = System.Drawing.Color.WhiteSmoke
        Me.SPVDashboard.BackColor2 = System.Drawing.Color.LightGray
        Me.SPVDashboard.CurveMode = GarroTix.Controls.ControlBase.CornerCurveMode.AllCorners
        Me.SPVDashboard.Dock = System.Windows.Forms.DockStyle.Top
        Me.SPVDashboard.DrawBounds = New System.Drawing.Rectangle(0, 0, 144, 20)
        Me.SPVDashboard.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.SPVDashboard.Image = Nothing
        Me.SPVDashboard.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.SPVDashboard.ImageList = Nothing
        Me.SPVDashboard.ImagePositionLeft = True
        Me.SPVDashboard.Location = New System.Drawing.Point(0, 0)
        Me.SPVDashboard.Name = "SPVDashboard"
        Me.SPVDashboard.PanelBackgroundImage = Nothing
        Me.SPVDashboard.PanelFont = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.SPVDashboard.PanelForeColor = System.Drawing.Color.Black
        Me.SPVDashboard.PanelText = "Dashboards"
        Me.SPVDashboard.Size = New System.Drawing.Size(144, 20)
        Me.SPVDashboard.SuperGradientColors = Nothing
        Me.SPVDashboard.TabIndex = 4
        Me.SPVDashboard.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'SmartPanelDynDocuments
        '
        Me.SmartPanelDynDocuments.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SmartPanelDynDocuments.Controls.Add(Me.ListViewDynamicDocuments)
        Me.SmartPanelDynDocuments.Controls.Add(Me.Panel3)
        Me.SmartPanelDynDocuments.Controls.Add(Me.SPVDynamicDocuments)
        Me.SmartPanelDynDocuments.Lag = 0
        Me.SmartPanelDynDocuments.Location = New System.Drawing.Point(297, 1)
        Me.SmartPanelDynDocuments.Name = "SmartPanelDynDocuments"
        Me.SmartPanelDynDocuments.PanelPercent = New Decimal(New Integer() {2500, 0, 0, 131072})
        Me.SmartPanelDynDocuments.Size = New System.Drawing.Size(144, 186)
        Me.SmartPanelDynDocuments.SmartPanelViewer = Me.SmartPanelViewer1
        Me.SmartPanelDynDocuments.TabIndex = 4
        '
        'ListViewDynamicDocuments
        '
        Me.ListViewDynamicDocuments.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ListViewDynamicDocuments.CheckBoxes = True
        Me.ListViewDynamicDocuments.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader2})
        Me.ListViewDynamicDocuments.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewDynamicDocuments.FullRowSelect = True
        Me.ListViewDynamicDocuments.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ListViewDynamicDocuments.Location = New System.Drawing.Point(0, 20)
        Me.ListViewDynamicDocuments.MultiSelect = False
        Me.ListViewDynamicDocuments.Name = "ListViewDynamicDocuments"
        Me.ListViewDynamicDocuments.Size = New System.Drawing.Size(144, 142)
        Me.ListViewDynamicDocuments.TabIndex = 4
        Me.ListViewDynamicDocuments.UseCompatibleStateImageBehavior = False
        Me.ListViewDynamicDocuments.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Name"
        Me.ColumnHeader2.Width = 135
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.CheckAllDynamicDocuments)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(0, 162)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(144, 24)
        Me.Panel3.TabIndex = 5
        '
        'CheckAllDynamicDocuments
        '
        Me.CheckAllDynamicDocuments.AutoSize = True
        Me.CheckAllDynamicDocuments.Location = New System.Drawing.Point(6, 3)
        Me.CheckAllDynamicDocuments.Name = "CheckAllDynamicDocuments"
        Me.CheckAllDynamicDocuments.Size = New System.Drawing.Size(69, 17)
        Me.CheckAllDynamicDocuments.TabIndex = 0
        Me.CheckAllDynamicDocuments.Text = "Check All"
        Me.CheckAllDynamicDocuments.UseVisualStyleBackColor = True
        '
        'SPVDynamicDocuments
        '
        Me.SPVDynamicDocuments.BackColor = System.Drawing.Color.Transparent
        Me.SPVDynamicDocuments.BackColor1 = System.Drawing.Color.WhiteSmoke
        Me.SPVDynamicDocuments.BackColor2 = System.Drawing.Color.LightGray
        Me.SPVDynamicDocuments.CurveMode = GarroTix.Controls.ControlBase.CornerCurveMode.AllCorners
        Me.SPVDynamicDocuments.Dock = System.Windows.Forms.DockStyle.Top
        Me.SPVDynamicDocuments.DrawBounds = New System.Drawing.Rectangle(0, 0, 144, 20)
        Me.SPVDynamicDocuments.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.SPVDynamicDocuments.Image = Nothing
        Me.SPVDynamicDocuments.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.SPVDynamicDocuments.ImageList = Nothing
        Me.SPVDynamicDocuments.ImagePositionLeft = True
        Me.SPVDynamicDocuments.Location = New System.Drawing.Point(0, 0)
        Me.SPVDynamicDocuments.Name = "SPVDynamicDocuments"
        Me.SPVDynamicDocuments.PanelBackgroundImage = Nothing
        Me.SPVDynamicDocuments.PanelFont = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.SPVDynamicDocuments.PanelForeColor = System.Drawing.Color.Black
        Me.SPVDynamicDocuments.PanelText = "Dynamic Documents"
        Me.SPVDynamicDocuments.Size = New System.Drawing.Size(144, 20)
        Me.SPVDynamicDocuments.SuperGradientColors = Nothing
        Me.SPVDynamicDocuments.TabIndex = 4
        Me.SPVDynamicDocuments.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'SmartPanelStaticReports
        '
        Me.SmartPanelStaticReports.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SmartPanelStaticReports.Controls.Add(Me.ListViewStaticReports)
        Me.SmartPanelStaticReports.Controls.Add(Me.Panel4)
        Me.SmartPanelStaticReports.Controls.Add(Me.SPVStaticReports)
        Me.SmartPanelStaticReports.Lag = 0
        Me.SmartPanelStaticReports.Location = New System.Drawing.Point(445, 1)
        Me.SmartPanelStaticReports.Name = "SmartPanelStaticReports"
        Me.SmartPanelStaticReports.PanelPercent = New Decimal(New Integer() {2500, 0, 0, 131072})
        Me.SmartPanelStaticReports.Size = New System.Drawing.Size(144, 186)
        Me.SmartPanelStaticReports.SmartPanelViewer = Me.SmartPanelViewer1
        Me.SmartPanelStaticReports.TabIndex = 0
        '
        'ListViewStaticReports
        '
        Me.ListViewStaticReports.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ListViewStaticReports.CheckBoxes = True
        Me.ListViewStaticReports.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader3})
        Me.ListViewStaticReports.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewStaticReports.FullRowSelect = True
        Me.ListViewStaticReports.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ListViewStaticReports.Location = New System.Drawing.Point(0, 20)
        Me.ListViewStaticReports.MultiSelect = False
        Me.ListViewStaticReports.Name = "ListViewStaticReports"
        Me.ListViewStaticReports.Size = New System.Drawing.Size(144, 142)
        Me.ListViewStaticReports.TabIndex = 6
        Me.ListViewStaticReports.UseCompatibleStateImageBehavior = False
        Me.ListViewStaticReports.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Name"
        Me.ColumnHeader3.Width = 135
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.CheckAllStaticReports)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel4.Location = New System.Drawing.Point(0, 162)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(144, 24)
        Me.Panel4.TabIndex = 7
        '
        'CheckAllStaticReports
        '
        Me.CheckAllStaticReports.AutoSize = True
        Me.CheckAllStaticReports.Location = New System.Drawing.Point(6, 3)
        Me.CheckAllStaticReports.Name = "CheckAllStaticReports"
        Me.CheckAllStaticReports.Size = New System.Drawing.Size(69, 17)
        Me.CheckAllStaticReports.TabIndex = 0
        Me.CheckAllStaticReports.Text = "Check All"
        Me.CheckAllStaticReports.UseVisualStyleBackColor = True
        '
        'SPVStaticReports
        '
        Me.SPVStaticReports.BackColor = System.Drawing.Color.Transparent
        Me.SPVStaticReports.BackColor1 = System.Drawing.Color.WhiteSmoke
        Me.SPVStaticReports.BackColor2 = System.Drawing.Color.LightGray
        Me.SPVStaticReports.CurveMode = GarroTix.Controls.ControlBase.CornerCurveMode.AllCorners
        Me.SPVStaticReports.Dock = System.Windows.Forms.DockStyle.Top
        Me.SPVStaticReports.DrawBounds = New System.Drawing.Rectangle(0, 0, 144, 20)
        Me.SPVStaticReports.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.SPVStaticReports.Image = Nothing
        Me.SPVStaticReports.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.SPVStaticReports.ImageList = Nothing
        Me.SPVStaticReports.ImagePositionLeft = True
        Me.SPVStaticReports.Location = New System.Drawing.Point(0, 0)
        Me.SPVStaticReports.Name = "SPVStaticReports"
        Me.SPVStaticReports.PanelBackgroundImage = Nothing
        Me.SPVStaticReports.PanelFont = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.SPVStaticReports.PanelForeColor = System.Drawing.Color.Black
        Me.SPVStaticReports.PanelText = "Static Reports"
        Me.SPVStaticReports.Size = New System.Drawing.Size(144, 20)
        Me.SPVStaticReports.SuperGradientColors = Nothing
        Me.SPVStaticReports.TabIndex = 4
        Me.SPVStaticReports.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'SmartPanelViewer2
        '
        Me.SmartPanelViewer2.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SmartPanelViewer2.ControlBottomOffset = 0
        Me.SmartPanelViewer2.ControlLeftOffset = 0
        Me.SmartPanelViewer2.ControlRightOffset = 0
        Me.SmartPanelViewer2.ControlTopOffset = 0
        Me.SmartPanelViewer2.DrawBorder = False
        Me.SmartPanelViewer2.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.SmartPanelViewer2.Lag = 0
        Me.SmartPanelViewer2.Location = New System.Drawing.Point(1, 193)
        Me.SmartPanelViewer2.Name = "SmartPanelViewer2"
        Me.SmartPanelViewer2.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.Horizontal
        Me.SmartPanelViewer2.PanelPercent = New Decimal(New Integer() {4987, 0, 0, 131072})
        Me.SmartPanelViewer2.ParamDisplayWidth = 592
        Me.SmartPanelViewer2.Parameters = Nothing
        Me.SmartPanelViewer2.Size = New System.Drawing.Size(590, 187)
        Me.SmartPanelViewer2.SmartPanels.Add(Me.SmartPanelABCAnalysis)
        Me.SmartPanelViewer2.SmartPanels.Add(Me.SmartPanelLocal)
        Me.SmartPanelViewer2.SmartPanels.Add(Me.SmartPanelSelected)
        Me.SmartPanelViewer2.SplitterBackColor = System.Drawing.Color.SteelBlue
        Me.SmartPanelViewer2.SplitterbarSize = 4
        Me.SmartPanelViewer2.TabIndex = 2
        Me.SmartPanelViewer2.Text = "SmartPanelViewer2"
        '
        'SmartPanelABCAnalysis
        '
        Me.SmartPanelABCAnalysis.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SmartPanelABCAnalysis.Controls.Add(Me.TreeViewABC)
        Me.SmartPanelABCAnalysis.Controls.Add(Me.Panel7)
        Me.SmartPanelABCAnalysis.Controls.Add(Me.SPVABCAnalysis)
        Me.SmartPanelABCAnalysis.Lag = 0
        Me.SmartPanelABCAnalysis.Location = New System.Drawing.Point(1, 1)
        Me.SmartPanelABCAnalysis.Name = "SmartPanelABCAnalysis"
        Me.SmartPanelABCAnalysis.PanelPercent = New Decimal(New Integer() {3328, 0, 0, 131072})
        Me.SmartPanelABCAnalysis.Size = New System.Drawing.Size(193, 185)
        Me.SmartPanelABCAnalysis.SmartPanelViewer = Me.SmartPanelViewer2
        Me.SmartPanelABCAnalysis.TabIndex = 6
        '
        'TreeViewABC
        '
        Me.TreeViewABC.CheckBoxes = True
        Me.TreeViewABC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeViewABC.Location = New System.Drawing.Point(0, 20)
        Me.TreeViewABC.Name = "TreeViewABC"
        Me.TreeViewABC.Size = New System.Drawing.Size(193, 141)
        Me.TreeViewABC.TabIndex = 8
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.CheckAllABCAnalysis)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel7.Location = New System.Drawing.Point(0, 161)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(193, 24)
        Me.Panel7.TabIndex = 9
        '
        'CheckAllABCAnalysis
        '
        Me.CheckAllABCAnalysis.AutoSize = True
        Me.CheckAllABCAnalysis.Location = New System.Drawing.Point(6, 3)
        Me.CheckAllABCAnalysis.Name = "CheckAllABCAnalysis"
        Me.CheckAllABCAnalysis.Size = New System.Drawing.Size(69, 17)
        Me.CheckAllABCAnalysis.TabIndex = 0
        Me.CheckAllABCAnalysis.Text = "Check All"
        Me.CheckAllABCAnalysis.UseVisualStyleBackColor = True
        '
        'SPVABCAnalysis
        '
        Me.SPVABCAnalysis.BackColor = System.Drawing.Color.Transparent
        Me.SPVABCAnalysis.BackColor1 = System.Drawing.Color.WhiteSmoke
        Me.SPVABCAnalysis.BackColor2 = System.Drawing.Color.LightGray
        Me.SPVABCAnalysis.CurveMode = GarroTix.Controls.ControlBase.CornerCurveMode.AllCorners
        Me.SPVABCAnalysis.Dock = System.Windows.Forms.DockStyle.Top
        Me.SPVABCAnalysis.DrawBounds = New System.Drawing.Rectangle(0, 0, 193, 20)
        Me.SPVABCAnalysis.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.SPVABCAnalysis.Image = Nothing
        Me.SPVABCAnalysis.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.SPVABCAnalysis.ImageList = Nothing
        Me.SPVABCAnalysis.ImagePositionLeft = True
        Me.SPVABCAnalysis.Location = New System.Drawing.Point(0, 0)
        Me.SPVABCAnalysis.Name = "SPVABCAnalysis"
        Me.SPVABCAnalysis.PanelBackgroundImage = Nothing
        Me.SPVABCAnalysis.PanelFont = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.SPVABCAnalysis.PanelForeColor = System.Drawing.Color.Black
        Me.SPVABCAnalysis.PanelText = "ABC+ Analysis"
        Me.SPVABCAnalysis.Size = New System.Drawing.Size(193, 20)
        Me.SPVABCAnalysis.SuperGradientColors = Nothing
        Me.SPVABCAnalysis.TabIndex = 5
        Me.SPVABCAnalysis.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'SmartPanelLocal
        '
        Me.SmartPanelLocal.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SmartPanelLocal.Controls.Add(Me.TreeViewLocal)
        Me.SmartPanelLocal.Controls.Add(Me.Panel5)
        Me.SmartPanelLocal.Controls.Add(Me.SPVLocal)
        Me.SmartPanelLocal.Lag = 0
        Me.SmartPanelLocal.Location = New System.Drawing.Point(198, 1)
        Me.SmartPanelLocal.Name = "SmartPanelLocal"
        Me.SmartPanelLocal.PanelPercent = New Decimal(New Integer() {3328, 0, 0, 131072})
        Me.SmartPanelLocal.Size = New System.Drawing.Size(193, 185)
        Me.SmartPanelLocal.SmartPanelViewer = Me.SmartPanelViewer2
        Me.SmartPanelLocal.TabIndex = 2
        '
        'TreeViewLocal
        '
        Me.TreeViewLocal.CheckBoxes = True
        Me.TreeViewLocal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeViewLocal.Location = New System.Drawing.Point(0, 20)
        Me.TreeViewLocal.Name = "TreeViewLocal"
        Me.TreeViewLocal.Size = New System.Drawing.Size(193, 141)
        Me.TreeViewLocal.TabIndex = 10
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.CheckAllLocal)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel5.Location = New System.Drawing.Point(0, 161)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(193, 24)
        Me.Panel5.TabIndex = 11
        '
        'CheckAllLocal
        '
        Me.CheckAllLocal.AutoSize = True
        Me.CheckAllLocal.Location = New System.Drawing.Point(6, 3)
        Me.CheckAllLocal.Name = "CheckAllLocal"
        Me.CheckAllLocal.Size = New System.Drawing.Size(69, 17)
        Me.CheckAllLocal.TabIndex = 0
        Me.CheckAllLocal.Text = "Check All"
        Me.CheckAllLocal.UseVisualStyleBackColor = True
        '
        'SPVLocal
        '
        Me.SPVLocal.BackColor = System.Drawing.Color.Transparent
        Me.SPVLocal.BackColor1 = System.Drawing.Color.WhiteSmoke
        Me.SPVLocal.BackColor2 = System.Drawing.Color.LightGray
        Me.SPVLocal.CurveMode = GarroTix.Controls.ControlBase.CornerCurveMode.AllCorners
        Me.SPVLocal.Dock = System.Windows.Forms.DockStyle.Top
        Me.SPVLocal.DrawBounds = New System.Drawing.Rectangle(0, 0, 193, 20)
        Me.SPVLocal.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.SPVLocal.Image = Nothing
        Me.SPVLocal.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.SPVLocal.ImageList = Nothing
        Me.SPVLocal.ImagePositionLeft = True
        Me.SPVLocal.Location = New System.Drawing.Point(0, 0)
        Me.SPVLocal.Name = "SPVLocal"
        Me.SPVLocal.PanelBackgroundImage = Nothing
        Me.SPVLocal.PanelFont = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.SPVLocal.PanelForeColor = System.Drawing.Color.Black
        Me.SPVLocal.PanelText = "Local Repository Files"
        Me.SPVLocal.Size = New System.Drawing.Size(193, 20)
        Me.SPVLocal.SuperGradientColors = Nothing
        Me.SPVLocal.TabIndex = 4
        Me.SPVLocal.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'SmartPanelSelected
        '
        Me.SmartPanelSelected.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SmartPanelSelected.Controls.Add(Me.TreeViewSelected)
        Me.SmartPanelSelected.Controls.Add(Me.Panel6)
        Me.SmartPanelSelected.Controls.Add(Me.SPVSelectedFolders)
        Me.SmartPanelSelected.Lag = 0
        Me.SmartPanelSelected.Location = New System.Drawing.Point(395, 1)
        Me.SmartPanelSelected.Name = "SmartPanelSelected"
        Me.SmartPanelSelected.PanelPercent = New Decimal(New Integer() {3328, 0, 0, 131072})
        Me.SmartPanelSelected.Size = New System.Drawing.Size(193, 185)
        Me.SmartPanelSelected.SmartPanelViewer = Me.SmartPanelViewer2
        Me.SmartPanelSelected.TabIndex = 4
        '
        'TreeViewSelected
        '
        Me.TreeViewSelected.CheckBoxes = True
        Me.TreeViewSelected.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeViewSelected.Location = New System.Drawing.Point(0, 20)
        Me.TreeViewSelected.Name = "TreeViewSelected"
        Me.TreeViewSelected.Size = New System.Drawing.Size(193, 115)
        Me.TreeViewSelected.TabIndex = 12
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.CheckBoxIncludeSubDirectories)
        Me.Panel6.Controls.Add(Me.ButtonSelectFolder)
        Me.Panel6.Controls.Add(Me.CheckAllSelected)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel6.Location = New System.Drawing.Point(0, 135)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(193, 50)
        Me.Panel6.TabIndex = 6
        '
        'CheckBoxIncludeSubDirectories
        '
        Me.CheckBoxIncludeSubDirectories.AutoSize = True
        Me.CheckBoxIncludeSubDirectories.Checked = True
        Me.CheckBoxIncludeSubDirectories.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxIncludeSubDirectories.Location = New System.Drawing.Point(6, 29)
        Me.CheckBoxIncludeSubDirectories.Name = "CheckBoxIncludeSubDirectories"
        Me.CheckBoxIncludeSubDirectories.Size = New System.Drawing.Size(134, 17)
        Me.CheckBoxIncludeSubDirectories.TabIndex = 14
        Me.CheckBoxIncludeSubDirectories.Text = "Include sub directories"
        Me.CheckBoxIncludeSubDirectories.UseVisualStyleBackColor = True
        '
        'ButtonSelectFolder
        '
        Me.ButtonSelectFolder.Enabled = False
        Me.ButtonSelectFolder.Location = New System.Drawing.Point(86, 2)
        Me.ButtonSelectFolder.Name = "ButtonSelectFolder"
        Me.ButtonSelectFolder.Size = New System.Drawing.Size(96, 26)
        Me.ButtonSelectFolder.TabIndex = 15
        Me.ButtonSelectFolder.Text = "Select..."
        Me.ButtonSelectFolder.UseVisualStyleBackColor = True
        '
        'CheckAllSelected
        '
        Me.CheckAllSelected.AutoSize = True
        Me.CheckAllSelected.Location = New System.Drawing.Point(6, 6)
        Me.CheckAllSelected.Name = "CheckAllSelected"
        Me.CheckAllSelected.Size = New System.Drawing.Size(69, 17)
        Me.CheckAllSelected.TabIndex = 13
        Me.CheckAllSelected.Text = "Check All"
        Me.CheckAllSelected.UseVisualStyleBackColor = True
        '
        'SPVSelectedFolders
        '
        Me.SPVSelectedFolders.BackColor = System.Drawing.Color.Transparent
        Me.SPVSelectedFolders.BackColor1 = System.Drawing.Color.WhiteSmoke
        Me.SPVSelectedFolders.BackColor2 = System.Drawing.Color.LightGray
        Me.SPVSelectedFolders.CurveMode = GarroTix.Controls.ControlBase.CornerCurveMode.AllCorners
        Me.SPVSelectedFolders.Dock = System.Windows.Forms.DockStyle.Top
        Me.SPVSelectedFolders.DrawBounds = New System.Drawing.Rectangle(0, 0, 193, 20)
        Me.SPVSelectedFolders.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.SPVSelectedFolders.Image = Nothing
        Me.SPVSelectedFolders.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.SPVSelectedFolders.ImageList = Nothing
        Me.SPVSelectedFolders.ImagePositionLeft = True
        Me.SPVSelectedFolders.Location = New System.Drawing.Point(0, 0)
        Me.SPVSelectedFolders.Name = "SPVSelectedFolders"
        Me.SPVSelectedFolders.PanelBackgroundImage = Nothing
        Me.SPVSelectedFolders.PanelFont = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.SPVSelectedFolders.PanelForeColor = System.Drawing.Color.Black
        Me.SPVSelectedFolders.PanelText = "Selected Folders"
        Me.SPVSelectedFolders.Size = New System.Drawing.Size(193, 20)
        Me.SPVSelectedFolders.SuperGradientColors = Nothing
        Me.SPVSelectedFolders.TabIndex = 4
        Me.SPVSelectedFolders.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'DialogPopupChangeConnection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(592, 474)
        Me.ControlBox = False
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.PanelTop)
        Me.Controls.Add(Me.PanelBottom)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.MinimizeBox = False
        Me.Name = "DialogPopupChangeConnection"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Change Connection"
        Me.PanelBottom.ResumeLayout(False)
        Me.STPObject.ResumeLayout(False)
        Me.GroupBoxLookIn.ResumeLayout(False)
        Me.GroupBoxLookIn.PerformLayout()
        Me.GroupBoxReplace.ResumeLayout(False)
        Me.GroupBoxReplace.PerformLayout()
        Me.GroupBoxFind.ResumeLayout(False)
        Me.GroupBoxFind.PerformLayout()
        Me.STPFindings.ResumeLayout(False)
        CType(Me.MainPanelGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainPanelGroup.ResumeLayout(False)
        CType(Me.SmartPanelViewer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SmartPanelViewer1.ResumeLayout(False)
        Me.SmartPanelWorkspace.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.SmartPanelDashboard.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.SmartPanelDynDocuments.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.SmartPanelStaticReports.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        CType(Me.SmartPanelViewer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SmartPanelViewer2.ResumeLayout(False)
        Me.SmartPanelABCAnalysis.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.Panel7.PerformLayout()
        Me.SmartPanelLocal.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.SmartPanelSelected.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
