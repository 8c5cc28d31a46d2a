Namespace GarroTix.CubePlayer.Viewer
Partial Class FormMain
  Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase

#Region " Windows Form Designer generated code "

  Friend WithEvents RibbonSeparator15 As C1.Win.C1Ribbon.RibbonSeparator
  Friend WithEvents SBPanelServer As C1.Win.C1Ribbon.RibbonLabel
  Friend WithEvents RibbonSeparator16 As C1.Win.C1Ribbon.RibbonSeparator
  Friend WithEvents SBPanelDatabase As C1.Win.C1Ribbon.RibbonLabel
  Friend WithEvents RibbonSeparator17 As C1.Win.C1Ribbon.RibbonSeparator
  Friend WithEvents SBPanelProgressBar As C1.Win.C1Ribbon.RibbonProgressBar
  Friend WithEvents SBPanelCube As C1.Win.C1Ribbon.RibbonLabel
  Friend WithEvents SBPanelFilter As C1.Win.C1Ribbon.RibbonMenu
  Friend WithEvents RibbonSeparator18 As C1.Win.C1Ribbon.RibbonSeparator
  Friend WithEvents MenuFileOpenWorkspace As C1.Win.C1Ribbon.RibbonButton
  Friend WithEvents MenuFileOpenRepository As C1.Win.C1Ribbon.RibbonButton
  Friend WithEvents MenuFileOpenDesigner As C1.Win.C1Ribbon.RibbonButton
  Friend WithEvents MenuFileOpenEditor As C1.Win.C1Ribbon.RibbonButton
  Friend WithEvents MenuFileOpenDashboard As C1.Win.C1Ribbon.RibbonButton
  Friend WithEvents MenuFileOpenStaticReport As C1.Win.C1Ribbon.RibbonButton
  Friend WithEvents MenuFileOpenDynamicDocument As C1.Win.C1Ribbon.RibbonButton
  Friend WithEvents MenuFileOpenControlPanel As C1.Win.C1Ribbon.RibbonButton
  Friend WithEvents MenuFileSendMail As C1.Win.C1Ribbon.RibbonButton
  Friend WithEvents MenuFileSendMailExcel As C1.Win.C1Ribbon.RibbonButton
  Friend WithEvents MenuFileSendMailReportServer As C1.Win.C1Ribbon.RibbonButton
  Friend WithEvents MenuFileExportToExcel As C1.Win.C1Ribbon.RibbonButton
  Friend WithEvents MenuFileExportToReportServer As C1.Win.C1Ribbon.RibbonButton
  Friend WithEvents MenuTools As C1.Win.C1Ribbon.RibbonMenu
  Friend WithEvents MenuToolsConfiguration As C1.Win.C1Ribbon.RibbonMenu
  Friend WithEvents RibbonSeparator19 As C1.Win.C1Ribbon.RibbonSeparator
  Friend WithEvents MenuToolsChangeConnection As C1.Win.C1Ribbon.RibbonButton
  Friend WithEvents MenuConfigGraphColorSchema As C1.Win.C1Ribbon.RibbonButton
  Friend WithEvents MenuConfigQueryDesigner As C1.Win.C1Ribbon.RibbonButton
  Friend WithEvents MenuConfigDockingWindows As C1.Win.C1Ribbon.RibbonButton
  Friend WithEvents MenuConfigExcelFilePath As C1.Win.C1Ribbon.RibbonButton
  Friend WithEvents MenuConfigControlPanel As C1.Win.C1Ribbon.RibbonButton
  Friend WithEvents RibbonSeparator20 As C1.Win.C1Ribbon.RibbonSeparator
  Friend WithEvents MenuConfigLocalRepositoryFolder As C1.Win.C1Ribbon.RibbonButton
  Friend WithEvents RibbonSeparator21 As C1.Win.C1Ribbon.RibbonSeparator
  Friend WithEvents MenuConfigMasterCatalogFolder As C1.Win.C1Ribbon.RibbonButton
  Friend WithEvents RBTableEnumerate As C1.Win.C1Ribbon.RibbonGroup
  Friend WithEvents RBAnalysisExceptions As C1.Win.C1Ribbon.RibbonButton
  Friend WithEvents ToolButtonTableEnumerateRow As C1.Win.C1Ribbon.RibbonButton
  Friend WithEvents ToolButtonTableEnumerateColumn As C1.Win.C1Ribbon.RibbonButton
  Friend WithEvents ToolButtonTableEnumerateBoth As C1.Win.C1Ribbon.RibbonButton
  Friend WithEvents RBTableSeFunctions As C1.Win.C1Ribbon.RibbonGroup
  Friend WithEvents ToolButtonTableFunctionRow As C1.Win.C1Ribbon.RibbonMenu
  Friend WithEvents ToolButtonTableFunctionColumn As C1.Win.C1Ribbon.RibbonMenu
  Friend WithEvents MenuFileImportDashBoardLocal As C1.Win.C1Ribbon.RibbonButton
  Friend WithEvents MenuFileImportDynamicDocumentLocal As C1.Win.C1Ribbon.RibbonButton
  Friend WithEvents MenuFileImportStaticReportLocal As C1.Win.C1Ribbon.RibbonButton
  Friend WithEvents MenuFileImportDesignerLocal As C1.Win.C1Ribbon.RibbonButton

#End Region

End Class
End Namespace
