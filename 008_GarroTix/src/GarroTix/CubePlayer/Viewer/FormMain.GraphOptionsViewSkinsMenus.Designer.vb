Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
    Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase
    Implements GarroTix.Orion.Applications.IApplication
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization
    Implements GarroTix.Orion.Core.IParticle

    Friend WithEvents MenuGraph2DShowOutline As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents MenuGraph2DShowStacked As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents MenuGraph2DShowInverted As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents MenuGraph2DShow3D As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RibbonSeparator29 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents MenuGraph2DShowAxisX As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents MenuGraph2DShowAxisY As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RibbonSeparator30 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents MenuGraph2DShowAxisXReversed As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents MenuGraph2DShowAxisYReversed As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RTGLocalization As C1.Win.C1Ribbon.RibbonToggleGroup
    Friend WithEvents MenuViewWorkspaceExplorer As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuViewProjectExplorer As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuViewCubeExplorer As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator33 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents MenuViewMemberArea As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuViewMemberPropertyArea As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator34 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents MenuViewMdxCommandArea As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuViewFunctionExplorer As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuViewTableSettings As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuAnalysisABC As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuViewToolTips As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RGViewInEditor As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents MenuEditInEditor As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RBWindow As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents MenuSkins As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents RTGSkins As C1.Win.C1Ribbon.RibbonToggleGroup
    Friend WithEvents MenuSkinsBlack As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents MenuSkinsBlue As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents MenuSkinsSilver As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents MenuViewMeasureArea As C1.Win.C1Ribbon.RibbonButton
    Public WithEvents DockingManager As GarroTix.DockingManager.DockPanel
    Friend WithEvents RibbonSeparator35 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents ToolButtonShowFilters As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents ToolButtonShowComments As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents ImageList32 As System.Windows.Forms.ImageList
    Friend WithEvents RGGraphSettings As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents RGGraphMeasure As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents RGGraphSchema As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents ToolButtonGraphPolar As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents ToolButtonGraphRadar As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator47 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RibbonSeparator31 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RBTableSettings As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents RibbonSeparator50 As C1.Win.C1Ribbon.RibbonSeparator

End Class
End Namespace
