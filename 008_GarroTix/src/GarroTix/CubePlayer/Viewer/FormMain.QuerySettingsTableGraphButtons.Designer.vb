Imports System.Windows.Forms
Imports C1.Win.C1Input
Imports C1.Win.C1Preview
Imports C1.Win.C1Ribbon
Imports GarroTix.Connectors.MSOlap80.Olap
Imports GarroTix.Controls
Imports GarroTix.Forms.MSOlap80
Imports GarroTix.WinForms.Tools

Namespace GarroTix.CubePlayer.Viewer
Partial Class FormMain


    Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization, GarroTix.Orion.Applications.IApplication, GarroTix.Orion.Core.IParticle

    Friend WithEvents MenuTGSDiscardEmptyColumns As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents MenuTGSDiscardEmptyRows As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RibbonSeparator39 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents MenuTGSDistinctMembers As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RibbonSeparator40 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents MenuTGSMeasureInColumn As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents MenuTGSMeasureInRow As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RibbonSeparator41 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents MenuTGSAutoExecution As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents MenuTGSClearAll As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator42 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents menuTGSClearRows As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents menuTGSClearColumns As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents menuTGSClearFilter As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents menuTGSClearMeasures As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents menuTGSClearMemberProperties As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents ToolButtonStartPage As C1.Win.C1Ribbon.RibbonSplitButton
    Friend WithEvents RibbonSeparator46 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents MenuFileImportLocal As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents MenuFileImportMaster As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents RibbonSeparator5 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents MenuFileRun As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RBTableView As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents ToolButtonTableDisplay As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents MenuTableDisplaySimple As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents MenuTableDisplayPartial As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents MenuTableDisplayFull As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents ToolButtonTableShowAs As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents RBGraph As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents ToolButtonGraphLine As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents ToolButtonGraphPie As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents ToolButtonGraphBar As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents ToolButtonGraphArea As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents ToolButtonGraphOthers As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents MenuGraph2DDisplay As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents MenuGraph2DReset As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuGraph2DSettings As C1.Win.C1Ribbon.RibbonSplitButton
    Friend WithEvents MenuGraph2DSelectedMeasure As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents MenuGraph2DSchema As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RTGDisplay As C1.Win.C1Ribbon.RibbonToggleGroup
    Friend WithEvents RTBMeasuresIn As C1.Win.C1Ribbon.RibbonToggleGroup
    Friend WithEvents MenuGraph2DShowLegends As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RibbonSeparator28 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents MenuGraph2DShowGridLinesX As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents MenuGraph2DShowGridLinesY As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents MenuGraph2DShowPointLabels As C1.Win.C1Ribbon.RibbonToggleButton
End Class

End Namespace
