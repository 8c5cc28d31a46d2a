Imports GarroTix.Utility

Namespace GarroTix.CubePlayer.Viewer
Partial Class FormStartPage
    Inherits GarroTix.DockingManager.DockContent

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
