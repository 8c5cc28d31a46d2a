Imports GarroTix.Utility

Namespace GarroTix.CubePlayer.Viewer
Partial Class FormStartPage
    Inherits GarroTix.DockingManager.DockContent

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The top panel, the control panel tree with its default levels (connections, workspaces,
    ''' five report groups, each with its group node) and the context menus.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.PanelTop = New GarroTix.Controls.ControlBase.SuperPanelView
        Me.MainPanel = New GarroTix.CubePlayer.Viewer.StartPageExplorer
        Me.PopupMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TabPagePopupMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ImageListHeader = New System.Windows.Forms.ImageList(Me.components)
        Me.MenuClose = New System.Windows.Forms.ToolStripMenuItem("Close")
        Me.MenuCloseAll = New System.Windows.Forms.ToolStripMenuItem("Close All")
        Me.MenuCloseAllExceptMe = New System.Windows.Forms.ToolStripMenuItem("Close All But This")
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuControlPanelStyle = New System.Windows.Forms.ToolStripMenuItem("Control Panel Style")
        Me.MenuCPStyleBlue = New System.Windows.Forms.ToolStripMenuItem("Blue")
        Me.MenuCPStyleGreen = New System.Windows.Forms.ToolStripMenuItem("Green")
        Me.MenuCPStyleGrey = New System.Windows.Forms.ToolStripMenuItem("Grey")
        Me.MenuCPStyleRed = New System.Windows.Forms.ToolStripMenuItem("Red")
        Me.MenuCPStyleViolet = New System.Windows.Forms.ToolStripMenuItem("Violet")
        Me.MenuCPStyleWhite = New System.Windows.Forms.ToolStripMenuItem("White")
        Me.MenuCPStyleBrown = New System.Windows.Forms.ToolStripMenuItem("Brown")
        Me.MenuCPStyleOliveGreen = New System.Windows.Forms.ToolStripMenuItem("Olive Green")
        Me.MenuCPStyleSilver = New System.Windows.Forms.ToolStripMenuItem("Silver")
        Me.MenuCPStyleYellow = New System.Windows.Forms.ToolStripMenuItem("Yellow")
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuCPStyleMore = New System.Windows.Forms.ToolStripMenuItem("More...")
        Me.MenuClear = New System.Windows.Forms.ToolStripMenuItem("Clear")
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuNew = New System.Windows.Forms.ToolStripMenuItem("New")
        Me.MenuNewConnection = New System.Windows.Forms.ToolStripMenuItem("New Connection...")
        Me.MenuAddNewControlP = New System.Windows.Forms.ToolStripMenuItem("New Control Panel...")
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuNewGroup = New System.Windows.Forms.ToolStripMenuItem("New Report Group")
        Me.SLConnection = New Cydalio.SuperLibrary.Controls.DimensionTree.SuperLevel
        Me.SLWorkspace = New Cydalio.SuperLibrary.Controls.DimensionTree.SuperLevel
        Me.SLReportGroup1 = New Cydalio.SuperLibrary.Controls.DimensionTree.SuperLevel
        Me.SLReportGroup2 = New Cydalio.SuperLibrary.Controls.DimensionTree.SuperLevel
        Me.SLReportGroup3 = New Cydalio.SuperLibrary.Controls.DimensionTree.SuperLevel
        Me.SLReportGroup4 = New Cydalio.SuperLibrary.Controls.DimensionTree.SuperLevel
        Me.SLReportGroup5 = New Cydalio.SuperLibrary.Controls.DimensionTree.SuperLevel
        Me.SNDefaultConnection = New Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode
        Me.SNDefaultWorkspace = New Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode
        Me.SNDefaultReport1 = New Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode
        Me.SNDefaultReport2 = New Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode
        Me.SNDefaultReport3 = New Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode
        Me.SNDefaultReport4 = New Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode
        Me.SNDefaultReport5 = New Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Height = 40
        Me.PanelTop.Name = "PanelTop"
        '
        'Menus
        '
        Me.MenuControlPanelStyle.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuCPStyleBlue, Me.MenuCPStyleGreen, Me.MenuCPStyleGrey, Me.MenuCPStyleRed, Me.MenuCPStyleViolet, Me.MenuCPStyleWhite, Me.MenuCPStyleBrown, Me.MenuCPStyleOliveGreen, Me.MenuCPStyleSilver, Me.MenuCPStyleYellow, Me.ToolStripSeparator2, Me.MenuCPStyleMore})
        Me.TabPagePopupMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuClose, Me.MenuCloseAll, Me.MenuCloseAllExceptMe, Me.ToolStripSeparator1, Me.MenuControlPanelStyle, Me.ToolStripSeparator3, Me.MenuClear})
        Me.MenuNew.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuNewConnection, Me.MenuAddNewControlP})
        Me.PopupMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuNew, Me.ToolStripSeparator4, Me.MenuNewGroup})
        Me.ImageListHeader.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageListHeader.ImageSize = New System.Drawing.Size(16, 16)
        '
        'Default levels: connections, workspaces and five report groups
        '
        Me.SLConnection.LevelType = Cydalio.SuperLibrary.Controls.DimensionTree.SuperLevelTypeEnum.Connection
        Me.SLWorkspace.LevelType = Cydalio.SuperLibrary.Controls.DimensionTree.SuperLevelTypeEnum.Workspace
        Me.SNDefaultConnection.Caption = "Connections"
        Me.SNDefaultConnection.SuperNodeType = Cydalio.SuperLibrary.Controls.DimensionTree.SuperNodeTypeEnum.ConnectionGroup
        Me.SNDefaultWorkspace.Caption = "Workspaces"
        Me.SNDefaultWorkspace.SuperNodeType = Cydalio.SuperLibrary.Controls.DimensionTree.SuperNodeTypeEnum.WorkspaceGroup
        ' The group nodes' border is the active caption colour, as a new report group's; left empty it was
        ' drawn so but saved as black.
        Me.SNDefaultConnection.BorderColor = SystemColors.ActiveCaption
        Me.SNDefaultWorkspace.BorderColor = SystemColors.ActiveCaption
        Me.MainPanel.SuperLevels.Add(Me.SLConnection)
        Me.SLConnection.SuperNodes.Add(Me.SNDefaultConnection)
        Me.MainPanel.SuperLevels.Add(Me.SLWorkspace)
        Me.SLWorkspace.SuperNodes.Add(Me.SNDefaultWorkspace)
        Dim MyReportLevels() As Cydalio.SuperLibrary.Controls.DimensionTree.SuperLevel = {Me.SLReportGroup1, Me.SLReportGroup2, Me.SLReportGroup3, Me.SLReportGroup4, Me.SLReportGroup5}
        Dim MyReportNodes() As Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode = {Me.SNDefaultReport1, Me.SNDefaultReport2, Me.SNDefaultReport3, Me.SNDefaultReport4, Me.SNDefaultReport5}
        For i As Integer = 0 To 4
            MyReportLevels(i).LevelType = Cydalio.SuperLibrary.Controls.DimensionTree.SuperLevelTypeEnum.Report
            MyReportNodes(i).Caption = "Reports"
            MyReportNodes(i).SuperNodeType = Cydalio.SuperLibrary.Controls.DimensionTree.SuperNodeTypeEnum.ReportGroup
            MyReportNodes(i).BorderColor = SystemColors.ActiveCaption
            Me.MainPanel.SuperLevels.Add(MyReportLevels(i))
            MyReportLevels(i).SuperNodes.Add(MyReportNodes(i))
        Next
        '
        'MainPanel
        '
        Me.MainPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainPanel.Name = "MainPanel"
        '
        'FormStartPage
        '
        Me.ClientSize = New System.Drawing.Size(600, 400)
        Me.Controls.Add(Me.MainPanel)
        Me.Controls.Add(Me.PanelTop)
        Me.Name = "FormStartPage"
        Me.Text = "Start Page"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents PanelTop As GarroTix.Controls.ControlBase.SuperPanelView
    Friend WithEvents MainPanel As GarroTix.CubePlayer.Viewer.StartPageExplorer
    Friend WithEvents PopupMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ImageListHeader As System.Windows.Forms.ImageList

    Friend WithEvents SLConnection As Cydalio.SuperLibrary.Controls.DimensionTree.SuperLevel
    Friend WithEvents SLWorkspace As Cydalio.SuperLibrary.Controls.DimensionTree.SuperLevel
    Friend WithEvents SLReportGroup1 As Cydalio.SuperLibrary.Controls.DimensionTree.SuperLevel
    Friend WithEvents SLReportGroup2 As Cydalio.SuperLibrary.Controls.DimensionTree.SuperLevel
    Friend WithEvents SLReportGroup3 As Cydalio.SuperLibrary.Controls.DimensionTree.SuperLevel
    Friend WithEvents SLReportGroup4 As Cydalio.SuperLibrary.Controls.DimensionTree.SuperLevel
    Friend WithEvents SLReportGroup5 As Cydalio.SuperLibrary.Controls.DimensionTree.SuperLevel
    Friend WithEvents SNDefaultConnection As Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode
    Friend WithEvents SNDefaultWorkspace As Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode
    Friend WithEvents SNDefaultReport1 As Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode
    Friend WithEvents SNDefaultReport2 As Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode
    Friend WithEvents SNDefaultReport3 As Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode
    Friend WithEvents SNDefaultReport4 As Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode
    Friend WithEvents SNDefaultReport5 As Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode
    Friend WithEvents Header As Cydalio.SuperLibrary.Controls.DimensionTree.SuperLevel
    Friend WithEvents Divider As Cydalio.SuperLibrary.Controls.DimensionTree.SuperLevel

    Friend WithEvents TabPagePopupMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MenuClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCloseAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCloseAllExceptMe As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuControlPanelStyle As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuCPStyleBlue As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCPStyleGreen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCPStyleGrey As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCPStyleRed As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCPStyleViolet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCPStyleWhite As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuCPStyleMore As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCPStyleBrown As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCPStyleOliveGreen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCPStyleSilver As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCPStyleYellow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuClear As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuNewGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuNewConnection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuAddNewControlP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuConnectToWorkspace As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuAddNewConnection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuRename As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuRefresh As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuProperties As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuAddExistingWorkspace As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuLoadWorkspace As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuExecuteItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuMoveLeft As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
