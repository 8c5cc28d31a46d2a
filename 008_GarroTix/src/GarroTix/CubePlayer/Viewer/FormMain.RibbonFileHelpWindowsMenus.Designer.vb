Namespace GarroTix.CubePlayer.Viewer
Partial Class FormMain
    Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase

    Friend WithEvents CPRibbon As C1.Win.C1Ribbon.C1Ribbon
    Friend WithEvents ButtonCubePlayer As C1.Win.C1Ribbon.RibbonApplicationMenu
    Friend WithEvents CPConfigToolBar As C1.Win.C1Ribbon.RibbonConfigToolBar
    Friend WithEvents CPRibbonQAT As C1.Win.C1Ribbon.RibbonQat
    Friend WithEvents RTHome As C1.Win.C1Ribbon.RibbonTab
    Friend WithEvents RTTable As C1.Win.C1Ribbon.RibbonTab
    Friend WithEvents RTGraph As C1.Win.C1Ribbon.RibbonTab
    Friend WithEvents MenuGraph2DType As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents CPStatusBar As C1.Win.C1Ribbon.C1StatusBar

    Friend WithEvents MenuFileExit As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuFileNew As C1.Win.C1Ribbon.RibbonSplitButton
    Friend WithEvents MenuFileNewConnection As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuFileNewDashBoard As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuFileOpen As C1.Win.C1Ribbon.RibbonSplitButton
    Friend WithEvents RibbonSeparator3 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents MenuFileSaveAs As C1.Win.C1Ribbon.RibbonSplitButton
    Friend WithEvents MenuFileNewDesignerItem As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuFileNewEditorItem As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuFileNewABCAnalysis As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuFileNewReportGroup As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator2 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents MenuFileSend As C1.Win.C1Ribbon.RibbonSplitButton
    Friend WithEvents MenuFilePrintPrint As C1.Win.C1Ribbon.RibbonSplitButton
    Friend WithEvents RibbonSeparator4 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents MenuFileExport As C1.Win.C1Ribbon.RibbonSplitButton
    Friend WithEvents MenuFileClose As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuFileSave As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator1 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RibbonSeparator6 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents MenuHelp As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents MenuHelpContents As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuHelpIndex As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuHelpSearch As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator7 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents MenuHelpAboutUs As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator8 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents MenuHelpGarrotixOnWeb As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuWindows As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents MenuWindowsNewDocument As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator9 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents MenuWindowsDockable As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuWindowsHide As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuWindowsFloating As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuWindowsAutoHide As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator10 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents MenuWindowsAutoHideAll As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator11 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents MenuWindowsReset As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuWindowsSave As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuWindowsSaveOnExit As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RibbonSeparator12 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents MenuWindowsCloseAll As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator13 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents MenuWindowsWindows As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator14 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents SBPanelProgress As C1.Win.C1Ribbon.RibbonLabel
End Class
End Namespace
