Imports C1.Win.C1Ribbon
Imports GarroTix.Forms.MSOlap80.KPIDesigner

Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Forms.MSOlap80.MDXEditor
Imports GarroTix.Forms.MSOlap80.DimensionTree
Imports GarroTix.Forms.MSOlap80.QueryParameters
Imports GarroTix.Forms.MSOlap80.CubeViewer
Imports GarroTix.Main.MSOlap80.ToolBoxData


Imports GarroTix.Forms.MSOlap80.DataAnalysis
Imports GarroTix.Utility.MSOlap80.GlobalDefintions
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.Orion.Controls
Imports GarroTix.Orion.Applications
Imports GarroTix.Orion.Base
Imports GarroTix.Orion.Windows
Imports GarroTix.Orion.Windows.Forms
Imports GarroTix.Orion.Panels
Imports GarroTix.Orion.Tips
Imports GarroTix.Orion.Docking

Namespace GarroTix.CubePlayer.Viewer
    Partial Class FormMain
        Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase
        Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization, GarroTix.Orion.Applications.IApplication, GarroTix.Orion.Core.IParticle

        Friend WithEvents MenuTableFilter As C1.Win.C1Ribbon.RibbonButton
        Friend WithEvents MenuTableOrganizeMembers As C1.Win.C1Ribbon.RibbonSplitButton
        Friend WithEvents ToolButtonStartPageSkinsBlueWhite As C1.Win.C1Ribbon.RibbonButton
        Friend WithEvents ToolButtonStartPageSkinsBlackWhite As C1.Win.C1Ribbon.RibbonButton
        Friend WithEvents ToolButtonStartPageSkinsSilverWhite As C1.Win.C1Ribbon.RibbonButton
        Friend WithEvents RibbonSeparator23 As C1.Win.C1Ribbon.RibbonSeparator
        Friend WithEvents ToolButtonShowHideAll As C1.Win.C1Ribbon.RibbonButton
        Friend WithEvents RibbonSeparator66 As C1.Win.C1Ribbon.RibbonSeparator
        Friend WithEvents RibbonSeparator67 As C1.Win.C1Ribbon.RibbonSeparator
        Friend WithEvents MenuConfigDocumentationFilePath As C1.Win.C1Ribbon.RibbonButton
        Friend WithEvents RibbonSeparator22 As C1.Win.C1Ribbon.RibbonSeparator
        Friend WithEvents MenuGraph2DTrend As C1.Win.C1Ribbon.RibbonButton
        Friend WithEvents MenuGraph2DPairMeasures As C1.Win.C1Ribbon.RibbonButton
        Friend WithEvents MenuConfigLocalID As C1.Win.C1Ribbon.RibbonButton
        Friend WithEvents RTDashboard As C1.Win.C1Ribbon.RibbonTab
        Friend WithEvents RBDashboard As C1.Win.C1Ribbon.RibbonGroup
        Friend WithEvents MenuWindowsAddGroup As C1.Win.C1Ribbon.RibbonButton
        Friend WithEvents MenuWindowsRemoveGroup As C1.Win.C1Ribbon.RibbonButton
        Friend WithEvents RibbonSeparator43 As C1.Win.C1Ribbon.RibbonSeparator
        Friend WithEvents MenuWindowsAddPanel As C1.Win.C1Ribbon.RibbonButton
        Friend WithEvents MenuWindowsRemovePanel As C1.Win.C1Ribbon.RibbonButton
        Friend WithEvents RibbonSeparator44 As C1.Win.C1Ribbon.RibbonSeparator
        Friend WithEvents ToolButtonDashBoardChange As C1.Win.C1Ribbon.RibbonButton
        Friend WithEvents RibbonSeparator37 As C1.Win.C1Ribbon.RibbonSeparator
        Friend WithEvents MenuFileAutoRun As C1.Win.C1Ribbon.RibbonToggleButton
        Friend WithEvents MenuFileAutoRunPause As C1.Win.C1Ribbon.RibbonToggleButton
        Friend WithEvents RibbonSeparator68 As C1.Win.C1Ribbon.RibbonSeparator
        Friend WithEvents ToolButtonCreateLocalCube As C1.Win.C1Ribbon.RibbonButton
        Friend WithEvents RibbonSeparator62 As C1.Win.C1Ribbon.RibbonSeparator
        Friend WithEvents RBCellProperties As C1.Win.C1Ribbon.RibbonToggleButton
        Friend WithEvents RBDAMode As C1.Win.C1Ribbon.RibbonGroup
        Friend WithEvents MenuDashboardDAmode As C1.Win.C1Ribbon.RibbonToggleButton
        Friend WithEvents RBDesigner1 As C1.Win.C1Ribbon.RibbonGroup
        Friend WithEvents RBA As C1.Win.C1Ribbon.RibbonToggleButton
        Friend WithEvents RBAA As C1.Win.C1Ribbon.RibbonToggleButton
        Friend WithEvents RBAAA As C1.Win.C1Ribbon.RibbonToggleButton
        Friend WithEvents RTDesigner As C1.Win.C1Ribbon.RibbonTab
        Friend WithEvents RBDesignerCubeView As C1.Win.C1Ribbon.RibbonGroup
        Friend WithEvents MenuTGSUseDimensionMeasureCompatibility As C1.Win.C1Ribbon.RibbonCheckBox
        Friend WithEvents MenuTGSSelectedCubeView As C1.Win.C1Ribbon.RibbonMenu
        Friend WithEvents RBWindow1 As C1.Win.C1Ribbon.RibbonGroup
        Friend WithEvents rbtWorkspace1 As C1.Win.C1Ribbon.RibbonButton
        Friend WithEvents rbtRegisterd1 As C1.Win.C1Ribbon.RibbonButton
        Friend WithEvents rbtComment1 As C1.Win.C1Ribbon.RibbonButton
        Friend WithEvents MenuTGSManageCubeViews As C1.Win.C1Ribbon.RibbonButton
        Friend WithEvents RibbonSeparator69 As C1.Win.C1Ribbon.RibbonSeparator
        Friend WithEvents MenuConfigCreate As C1.Win.C1Ribbon.RibbonButton
    End Class
End Namespace
