Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
    Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization
    Implements GarroTix.Orion.Applications.IApplication
    Implements GarroTix.Orion.Core.IParticle

    Friend WithEvents ToolButtonGraphStackedBar As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator27 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RBExecute As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents RibbonSeparator51 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RibbonSeparator32 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RTGToolTips As C1.Win.C1Ribbon.RibbonToggleGroup
    Friend WithEvents RibbonSeparator25 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RibbonSeparator45 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents MenuView As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents RibbonSeparator48 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents MenuLoadTableSettings As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuGraph2DLoadSettings As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator49 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RibbonSeparator52 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents ToolButtonStartPageSkins As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents ToolButtonStartPageSkinsBlack As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents ToolButtonStartPageSkinsBlue As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents ToolButtonStartPageSkinsSilver As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents ToolButtonStartPageNodeSize As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents ToolButtonStartPageNodeSizeSmall As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents ToolButtonStartPageNodeSizeMedium As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents ToolButtonStartPageNodeSizeLarge As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RTGStartPageNodeSize As C1.Win.C1Ribbon.RibbonToggleGroup
    Friend WithEvents ToolButtonStartPageOptions As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuFileSaveAsStaticReport As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuFilePrintSetup As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuFilePrint As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuFilePageSetup As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuFilePrintDocument As C1.Win.C1Ribbon.RibbonButton
    Private WithEvents SBPanelStatus As C1.Win.C1Ribbon.RibbonLabel
    Friend WithEvents RGTableAnalysis As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents RibbonSeparator53 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents MenuTableAnalysisShowMe As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents RibbonSeparator54 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents MenuTableAnalysisHowMany As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents RibbonSeparator55 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents MenuGraph2DShowDataValues As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RibbonSeparator56 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RibbonSeparator57 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RMEditorOptions As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents RTBAutoCheckSyntax As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RTBEditorEnableFolding As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RibbonSeparator58 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RBAnalysisABC As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RBAnalysisRange As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RBAnalysisDistribution As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RMEnumerate As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents RMAnalysisMore As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents RibbonSeparator59 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents MenuHelpOnline As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuHelpProject As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuHelpProjectSeparator As C1.Win.C1Ribbon.RibbonSeparator

End Class
End Namespace
