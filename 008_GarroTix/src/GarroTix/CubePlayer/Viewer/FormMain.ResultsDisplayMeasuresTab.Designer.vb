Namespace GarroTix.CubePlayer.Viewer
Partial Class FormMain
    Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization, GarroTix.Orion.Applications.IApplication, GarroTix.Orion.Core.IParticle

    Friend WithEvents MenuFileSaveAsExcel As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuFileSaveAsRDL As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuFileSaveAsMDX As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RTBEnableIntellisense As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents MenuTableResultsDisplayQueryResults As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents MenuTableResultsDisplaySums As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents MenuTableResultsDisplayPercentSeries As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents MenuTableResultsDisplayPercentSet As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents MenuTableResultsDisplayMaxMin As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents MenuTableResultsDisplayDifference As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents MenuTableResultsDisplayAverage As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents MenuTableResultsDisplayRank As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents MenuTableResultsDisplaySumsRight As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents MenuTableResultsDisplaySumsBottom As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RibbonSeparator60 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents MenuTableResultsDisplaySumsBoth As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RibbonSeparator61 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents MenuGraph2DSettings1 As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RTMeasures As C1.Win.C1Ribbon.RibbonTab
    Friend WithEvents RibbonGroup1 As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents rbtNormalView As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents rbtWorkspace As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents rbtRegisterd As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents rbtComment As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator63 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents rbtAllMembers As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents rbtShortNames As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents MenuTableResultsDisplayDissapation As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RibbonSeparator64 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents rbtCELL_PROPERTIES As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents rbtMGLoadDefaults As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RibbonSeparator65 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents rbtTableSettingsExtended As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuTableResultsDisplayNormalSubTotal As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RBCLCube As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RibbonGroupLocalCube As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents RBCLCubeEdit As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RBTableOptions As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents MenuTableSubtotals As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuTableAddCubeDimensions As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuTableChangeAxis As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator24 As C1.Win.C1Ribbon.RibbonSeparator
End Class
End Namespace
