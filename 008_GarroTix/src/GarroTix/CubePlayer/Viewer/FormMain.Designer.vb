Namespace GarroTix.CubePlayer.Viewer
Partial Class FormMain
    Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMain))
        Me.CPRibbon = New C1.Win.C1Ribbon.C1Ribbon
        Me.ButtonCubePlayer = New C1.Win.C1Ribbon.RibbonApplicationMenu
        Me.MenuFileExit = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFileNew = New C1.Win.C1Ribbon.RibbonSplitButton
        Me.MenuFileNewConnection = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFileNewDashBoard = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFileNewABCAnalysis = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFileNewDesignerItem = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFileNewEditorItem = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFileNewReportGroup = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFileOpen = New C1.Win.C1Ribbon.RibbonSplitButton
        Me.MenuFileOpenWorkspace = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFileOpenRepository = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFileOpenDashboard = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFileOpenDynamicDocument = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFileOpenStaticReport = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFileOpenDesigner = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFileOpenEditor = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFileOpenControlPanel = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator5 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuFileClose = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator3 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuFileSave = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFileSaveAs = New C1.Win.C1Ribbon.RibbonSplitButton
        Me.MenuFileSaveAsStaticReport = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFileSaveAsExcel = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFileSaveAsRDL = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFileSaveAsMDX = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator2 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuFileSend = New C1.Win.C1Ribbon.RibbonSplitButton
        Me.MenuFileSendMail = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFileSendMailExcel = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFileSendMailReportServer = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFilePrintPrint = New C1.Win.C1Ribbon.RibbonSplitButton
        Me.MenuFilePrintSetup = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFilePrint = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFilePageSetup = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFilePrintDocument = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator4 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuFileExport = New C1.Win.C1Ribbon.RibbonSplitButton
        Me.MenuFileExportToExcel = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFileExportToReportServer = New C1.Win.C1Ribbon.RibbonButton
        Me.CPConfigToolBar = New C1.Win.C1Ribbon.RibbonConfigToolBar
        Me.MenuSkins = New C1.Win.C1Ribbon.RibbonMenu
        Me.RTGSkins = New C1.Win.C1Ribbon.RibbonToggleGroup
        Me.MenuSkinsBlack = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.MenuSkinsBlue = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.MenuSkinsSilver = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RibbonSeparator26 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuTools = New C1.Win.C1Ribbon.RibbonMenu
        Me.MenuToolsChangeConnection = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator19 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuToolsConfiguration = New C1.Win.C1Ribbon.RibbonMenu
        Me.MenuConfigGraphColorSchema = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuConfigQueryDesigner = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuConfigDockingWindows = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuConfigLocalID = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator66 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuConfigExcelFilePath = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuConfigDocumentationFilePath = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator67 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuConfigControlPanel = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator20 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuConfigLocalRepositoryFolder = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator21 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuConfigMasterCatalogFolder = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator69 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuConfigCreate = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuConfigImport = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator46 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuFileImportLocal = New C1.Win.C1Ribbon.RibbonMenu
        Me.MenuFileImportDashBoardLocal = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFileImportDynamicDocumentLocal = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFileImportStaticReportLocal = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFileImportDesignerLocal = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFileImportABCLocal = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFileImportMaster = New C1.Win.C1Ribbon.RibbonMenu
        Me.MenuFileImportDashBoardMaster = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFileImportDynamicDocumentMaster = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFileImportStaticReportMaster = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFileImportDesignerMaster = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFileImportABCMaster = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator51 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuLocalization = New C1.Win.C1Ribbon.RibbonMenu
        Me.RTGLocalization = New C1.Win.C1Ribbon.RibbonToggleGroup
        Me.MenuLocalizationEnglish = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.MenuLocalizationCroatian = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.MenuLocalizationFrench = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.MenuLocalizationGerman = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.MenuLocalizationSpanish = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RibbonSeparator32 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.RTGToolTips = New C1.Win.C1Ribbon.RibbonToggleGroup
        Me.MenuViewToolTips = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RibbonSeparator1 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuWindows = New C1.Win.C1Ribbon.RibbonMenu
        Me.MenuWindowsNewDocument = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator9 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuWindowsDockable = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuWindowsHide = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuWindowsFloating = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuWindowsAutoHide = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator10 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuWindowsAutoHideAll = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator11 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuWindowsReset = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuWindowsSave = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuWindowsSaveOnExit = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RibbonSeparator12 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuWindowsCloseAll = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator13 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuWindowsWindows = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator6 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuView = New C1.Win.C1Ribbon.RibbonMenu
        Me.MenuViewWorkspaceExplorer = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuViewProjectExplorer = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator31 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuAnalysisABC = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator27 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuViewCubeExplorer = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator33 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuViewMemberArea = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuViewMeasureArea = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuViewMemberPropertyArea = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator34 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuViewMdxCommandArea = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuViewFunctionExplorer = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator35 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.ToolButtonShowFilters = New C1.Win.C1Ribbon.RibbonButton
        Me.ToolButtonShowComments = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator23 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.ToolButtonShowHideAll = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator45 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuHelp = New C1.Win.C1Ribbon.RibbonMenu
        Me.MenuHelpContents = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuHelpIndex = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuHelpSearch = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator7 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuHelpAboutUs = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator8 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuHelpGarrotixOnWeb = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator59 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuHelpOnline = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuHelpProjectSeparator = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuHelpProject = New C1.Win.C1Ribbon.RibbonButton
        Me.CPRibbonQAT = New C1.Win.C1Ribbon.RibbonQat
        Me.MenuEditGotoFirst = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuEditUndo = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuEditRedo = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuEditGotoLast = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuFileRun = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuEditRefresh = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuGraph2DType = New C1.Win.C1Ribbon.RibbonGroup
        Me.ToolButtonGraphBar = New C1.Win.C1Ribbon.RibbonButton
        Me.ToolButtonGraphStackedBar = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator50 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.ToolButtonGraphLine = New C1.Win.C1Ribbon.RibbonButton
        Me.ToolButtonGraphPie = New C1.Win.C1Ribbon.RibbonButton
        Me.ToolButtonGraphArea = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator47 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.ToolButtonGraphOthers = New C1.Win.C1Ribbon.RibbonMenu
        Me.ToolButtonGraphPolar = New C1.Win.C1Ribbon.RibbonButton
        Me.ToolButtonGraphRadar = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator22 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuGraph2DTrend = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuGraph2DPairMeasures = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator70 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.RibbonToggleButtonStDev = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RibbonToggleButtonPareto = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.MenuGraph2DDisplay = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RTHome = New C1.Win.C1Ribbon.RibbonTab
        Me.RBHome = New C1.Win.C1Ribbon.RibbonGroup
        Me.ToolButtonStartPage = New C1.Win.C1Ribbon.RibbonSplitButton
        Me.RibbonSeparator52 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.ToolButtonStartPageSkins = New C1.Win.C1Ribbon.RibbonMenu
        Me.ToolButtonStartPageSkinsBlack = New C1.Win.C1Ribbon.RibbonButton
        Me.ToolButtonStartPageSkinsBlackWhite = New C1.Win.C1Ribbon.RibbonButton
        Me.ToolButtonStartPageSkinsBlue = New C1.Win.C1Ribbon.RibbonButton
        Me.ToolButtonStartPageSkinsBlueWhite = New C1.Win.C1Ribbon.RibbonButton
        Me.ToolButtonStartPageSkinsSilver = New C1.Win.C1Ribbon.RibbonButton
        Me.ToolButtonStartPageSkinsSilverWhite = New C1.Win.C1Ribbon.RibbonButton
        Me.ToolButtonStartPageNodeSize = New C1.Win.C1Ribbon.RibbonMenu
        Me.RTGStartPageNodeSize = New C1.Win.C1Ribbon.RibbonToggleGroup
        Me.ToolButtonStartPageNodeSizeSmall = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.ToolButtonStartPageNodeSizeMedium = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.ToolButtonStartPageNodeSizeLarge = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.ToolButtonStartPageOptions = New C1.Win.C1Ribbon.RibbonButton
        Me.RBGenerator = New C1.Win.C1Ribbon.RibbonGroup
        Me.ToolButtonDocumentGenerator = New C1.Win.C1Ribbon.RibbonMenu
        Me.MenuAddtoDocumentGenerator = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuAddDocumenttoDocumentGenerator = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuAddPanelstoDocumentGenerator = New C1.Win.C1Ribbon.RibbonButton
        Me.ToolButtonStaticReportGenerator = New C1.Win.C1Ribbon.RibbonMenu
        Me.MenuAddtoStaticReportGenerator = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuAddDocumenttoStaticReportGenerator = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuAddPanelstoStaticReportGenerator = New C1.Win.C1Ribbon.RibbonButton
        Me.RBExecute1 = New C1.Win.C1Ribbon.RibbonGroup
        Me.MenuEditRefresh1 = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator371 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.ToolButtonCreateLocalCube1 = New C1.Win.C1Ribbon.RibbonButton
        Me.RBWindow = New C1.Win.C1Ribbon.RibbonGroup
        Me.rbtWorkspace = New C1.Win.C1Ribbon.RibbonButton
        Me.rbtRegisterd = New C1.Win.C1Ribbon.RibbonButton
        Me.rbtComment = New C1.Win.C1Ribbon.RibbonButton
        Me.RTEdit = New C1.Win.C1Ribbon.RibbonTab
        Me.RGViewInEditor = New C1.Win.C1Ribbon.RibbonGroup
        Me.MenuEditInEditor = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuEditGoto = New C1.Win.C1Ribbon.RibbonGroup
        Me.RBClipboard = New C1.Win.C1Ribbon.RibbonGroup
        Me.MenuEditPaste = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuEditCut = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuEditCopy = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator36 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuEditCopyGridToClipboard = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuEditCopyGraphToClipboard = New C1.Win.C1Ribbon.RibbonButton
        Me.RBEditing = New C1.Win.C1Ribbon.RibbonGroup
        Me.MenuEditFind = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator56 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuEditReplace = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuEditRename = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuEditDelete = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator57 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.RMEditorOptions = New C1.Win.C1Ribbon.RibbonMenu
        Me.RTBAutoCheckSyntax = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RTBEditorEnableFolding = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RTBEnableIntellisense = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RTDesigner = New C1.Win.C1Ribbon.RibbonTab
        Me.RBDesigner = New C1.Win.C1Ribbon.RibbonGroup
        Me.MenuTGS = New C1.Win.C1Ribbon.RibbonMenu
        Me.MenuTGSNonEmptyCrossJoin = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RibbonSeparator38 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuTGSDiscardEmptyColumns = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.MenuTGSDiscardEmptyRows = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RibbonSeparator39 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuTGSDistinctMembers = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RibbonSeparator40 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.RTBMeasuresIn = New C1.Win.C1Ribbon.RibbonToggleGroup
        Me.MenuTGSMeasureInColumn = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.MenuTGSMeasureInRow = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RibbonSeparator41 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuTGSAutoExecution = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RibbonSeparator63 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.rbtAllMembers = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.rbtShortNames = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RibbonSeparator64 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.rbtCELL_PROPERTIES = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.MenuTGSClear = New C1.Win.C1Ribbon.RibbonMenu
        Me.MenuTGSClearAll = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator42 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.menuTGSClearRows = New C1.Win.C1Ribbon.RibbonButton
        Me.menuTGSClearColumns = New C1.Win.C1Ribbon.RibbonButton
        Me.menuTGSClearFilter = New C1.Win.C1Ribbon.RibbonButton
        Me.menuTGSClearMeasures = New C1.Win.C1Ribbon.RibbonButton
        Me.menuTGSClearMemberProperties = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator62 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.RBCellProperties = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RBExecute = New C1.Win.C1Ribbon.RibbonGroup
        Me.RibbonSeparator37 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuFileAutoRun = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.MenuFileAutoRunPause = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RibbonSeparator68 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.ToolButtonCreateLocalCube = New C1.Win.C1Ribbon.RibbonButton
        Me.RBDesignerCubeView = New C1.Win.C1Ribbon.RibbonGroup
        Me.MenuTGSSelectedCubeView = New C1.Win.C1Ribbon.RibbonMenu
        Me.MenuTGSUseDimensionMeasureCompatibility = New C1.Win.C1Ribbon.RibbonCheckBox
        Me.MenuTGSManageCubeViews = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonGroupLocalCube = New C1.Win.C1Ribbon.RibbonGroup
        Me.RBCLCube = New C1.Win.C1Ribbon.RibbonButton
        Me.RBCLCubeEdit = New C1.Win.C1Ribbon.RibbonButton
        Me.RBWindow1 = New C1.Win.C1Ribbon.RibbonGroup
        Me.rbtWorkspace1 = New C1.Win.C1Ribbon.RibbonButton
        Me.rbtRegisterd1 = New C1.Win.C1Ribbon.RibbonButton
        Me.rbtComment1 = New C1.Win.C1Ribbon.RibbonButton
        Me.RTTable = New C1.Win.C1Ribbon.RibbonTab
        Me.RBTableView = New C1.Win.C1Ribbon.RibbonGroup
        Me.ToolButtonTableDisplay = New C1.Win.C1Ribbon.RibbonMenu
        Me.RTGDisplay = New C1.Win.C1Ribbon.RibbonToggleGroup
        Me.MenuTableDisplaySimple = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.MenuTableDisplayPartial = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.MenuTableDisplayFull = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.ToolButtonTableShowAs = New C1.Win.C1Ribbon.RibbonMenu
        Me.MenuTableResultsDisplayQueryResults = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.MenuTableResultsDisplaySums = New C1.Win.C1Ribbon.RibbonMenu
        Me.MenuTableResultsDisplaySumsRight = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.MenuTableResultsDisplaySumsBottom = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RibbonSeparator60 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuTableResultsDisplaySumsBoth = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.MenuTableResultsDisplayPercentSeries = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.MenuTableResultsDisplayPercentSet = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.MenuTableResultsDisplayMaxMin = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.MenuTableResultsDisplayDifference = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.MenuTableResultsDisplayAverage = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.MenuTableResultsDisplayRank = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.MenuTableResultsDisplayDissapation = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.MenuTableResultsDisplayNormalSubTotal = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RBTableOptions = New C1.Win.C1Ribbon.RibbonGroup
        Me.MenuTableSubtotals = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuTableAddCubeDimensions = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuTableChangeAxis = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator24 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuTableFilter = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuTableOrganizeMembers = New C1.Win.C1Ribbon.RibbonSplitButton
        Me.RGTableAnalysis = New C1.Win.C1Ribbon.RibbonGroup
        Me.MenuTableAnalysisShowMe = New C1.Win.C1Ribbon.RibbonMenu
        Me.RibbonSeparator54 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuTableAnalysisHowMany = New C1.Win.C1Ribbon.RibbonMenu
        Me.RibbonSeparator53 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.RMAnalysisMore = New C1.Win.C1Ribbon.RibbonMenu
        Me.RBAnalysisExceptions = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator58 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.RBAnalysisABC = New C1.Win.C1Ribbon.RibbonButton
        Me.RBAnalysisRange = New C1.Win.C1Ribbon.RibbonButton
        Me.RBAnalysisDistribution = New C1.Win.C1Ribbon.RibbonButton
        Me.RBTableEnumerate = New C1.Win.C1Ribbon.RibbonGroup
        Me.RMEnumerate = New C1.Win.C1Ribbon.RibbonMenu
        Me.ToolButtonTableEnumerateRow = New C1.Win.C1Ribbon.RibbonButton
        Me.ToolButtonTableEnumerateColumn = New C1.Win.C1Ribbon.RibbonButton
        Me.ToolButtonTableEnumerateBoth = New C1.Win.C1Ribbon.RibbonButton
        Me.RBTableSeFunctions = New C1.Win.C1Ribbon.RibbonGroup
        Me.ToolButtonTableFunctionRow = New C1.Win.C1Ribbon.RibbonMenu
        Me.ToolButtonTableFunctionColumn = New C1.Win.C1Ribbon.RibbonMenu
        Me.RBTableSettings = New C1.Win.C1Ribbon.RibbonGroup
        Me.MenuViewTableSettings = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator48 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuLoadTableSettings = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator65 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.rbtTableSettingsExtended = New C1.Win.C1Ribbon.RibbonButton
        Me.RBDesigner1 = New C1.Win.C1Ribbon.RibbonGroup
        Me.RBA = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RBAA = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RBAAA = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RTGraph = New C1.Win.C1Ribbon.RibbonTab
        Me.RBGraph = New C1.Win.C1Ribbon.RibbonGroup
        Me.RGGraphMeasure = New C1.Win.C1Ribbon.RibbonGroup
        Me.MenuGraph2DSelectedMeasure = New C1.Win.C1Ribbon.RibbonMenu
        Me.RGGraphSettings = New C1.Win.C1Ribbon.RibbonGroup
        Me.MenuGraph2DSettings = New C1.Win.C1Ribbon.RibbonSplitButton
        Me.MenuGraph2DShowLegends = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RibbonSeparator28 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuGraph2DShowGridLinesX = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.MenuGraph2DShowGridLinesY = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.MenuGraph2DShowPointLabels = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.MenuGraph2DShowOutline = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.MenuGraph2DShowStacked = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.MenuGraph2DShowInverted = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.MenuGraph2DShow3D = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RibbonSeparator29 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuGraph2DShowAxisX = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.MenuGraph2DShowAxisY = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RibbonSeparator30 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuGraph2DShowAxisXReversed = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.MenuGraph2DShowAxisYReversed = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RibbonSeparator55 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuGraph2DShowDataValues = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RibbonSeparator61 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuGraph2DSettings1 = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RibbonSeparator25 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuGraph2DLoadSettings = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator49 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuGraph2DReset = New C1.Win.C1Ribbon.RibbonButton
        Me.RGGraphSchema = New C1.Win.C1Ribbon.RibbonGroup
        Me.MenuGraph2DSchema = New C1.Win.C1Ribbon.RibbonButton
        Me.RTDashboard = New C1.Win.C1Ribbon.RibbonTab
        Me.RBDAMode = New C1.Win.C1Ribbon.RibbonGroup
        Me.MenuDashboardDAmode = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RBDashboard = New C1.Win.C1Ribbon.RibbonGroup
        Me.MenuWindowsAddGroup = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuWindowsRemoveGroup = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator43 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.MenuWindowsAddPanel = New C1.Win.C1Ribbon.RibbonButton
        Me.MenuWindowsRemovePanel = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator44 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.ToolButtonDashBoardChange = New C1.Win.C1Ribbon.RibbonButton
        Me.RTMeasures = New C1.Win.C1Ribbon.RibbonTab
        Me.RibbonGroup1 = New C1.Win.C1Ribbon.RibbonGroup
        Me.rbtNormalView = New C1.Win.C1Ribbon.RibbonButton
        Me.rbtMGLoadDefaults = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.CPStatusBar = New C1.Win.C1Ribbon.C1StatusBar
        Me.SBPanelStatus = New C1.Win.C1Ribbon.RibbonLabel
        Me.RibbonSeparator14 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.SBPanelProgressBar = New C1.Win.C1Ribbon.RibbonProgressBar
        Me.RibbonSeparator18 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.SBPanelProgress = New C1.Win.C1Ribbon.RibbonLabel
        Me.RibbonSeparator15 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.SBPanelServer = New C1.Win.C1Ribbon.RibbonLabel
        Me.RibbonSeparator16 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.SBPanelDatabase = New C1.Win.C1Ribbon.RibbonLabel
        Me.RibbonSeparator17 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.SBPanelCube = New C1.Win.C1Ribbon.RibbonLabel
        Me.SBPanelFilter = New C1.Win.C1Ribbon.RibbonMenu
        Me.DockingManager = New GarroTix.DockingManager.DockPanel
        Me.ImageList32 = New System.Windows.Forms.ImageList(Me.components)
        Me.RibbonSeparator71 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.SBPanelSpacer = New C1.Win.C1Ribbon.RibbonLabel
        Me.RibbonSeparator72 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.SBPanelValue = New C1.Win.C1Ribbon.RibbonLabel
        CType(Me.CPRibbon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CPStatusBar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ImageList16
        '
        Me.ImageList16.ImageStream = CType(resources.GetObject("ImageList16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList16.Images.SetKeyName(0, "")
        Me.ImageList16.Images.SetKeyName(1, "")
        Me.ImageList16.Images.SetKeyName(2, "")
        Me.ImageList16.Images.SetKeyName(3, "")
        Me.ImageList16.Images.SetKeyName(4, "")
        Me.ImageList16.Images.SetKeyName(5, "")
        Me.ImageList16.Images.SetKeyName(6, "")
        Me.ImageList16.Images.SetKeyName(7, "")
        Me.ImageList16.Images.SetKeyName(8, "")
        Me.ImageList16.Images.SetKeyName(9, "")
        Me.ImageList16.Images.SetKeyName(10, "")
        Me.ImageList16.Images.SetKeyName(11, "")
        Me.ImageList16.Images.SetKeyName(12, "")
        Me.ImageList16.Images.SetKeyName(13, "")
        '
        'CPRibbon
        '
        Me.CPRibbon.ApplicationMenuHolder = Me.ButtonCubePlayer
        Me.CPRibbon.ConfigToolBarHolder = Me.CPConfigToolBar
        Me.CPRibbon.Name = "CPRibbon"
        Me.CPRibbon.QatHolder = Me.CPRibbonQAT
        Me.CPRibbon.Tabs.Add(Me.RTHome)
        Me.CPRibbon.Tabs.Add(Me.RTEdit)
        Me.CPRibbon.Tabs.Add(Me.RTDesigner)
        Me.CPRibbon.Tabs.Add(Me.RTTable)
        Me.CPRibbon.Tabs.Add(Me.RTGraph)
        Me.CPRibbon.Tabs.Add(Me.RTDashboard)
        Me.CPRibbon.Tabs.Add(Me.RTMeasures)
        '
        'ButtonCubePlayer
        '
        Me.ButtonCubePlayer.BottomPaneItems.Add(Me.MenuFileExit)
        Me.ButtonCubePlayer.DropDownWidth = 400
        Me.ButtonCubePlayer.ID = "ButtonCubePlayer"
        Me.ButtonCubePlayer.LeftPaneItems.Add(Me.MenuFileNew)
        Me.ButtonCubePlayer.LeftPaneItems.Add(Me.MenuFileOpen)
        Me.ButtonCubePlayer.LeftPaneItems.Add(Me.RibbonSeparator5)
        Me.ButtonCubePlayer.LeftPaneItems.Add(Me.MenuFileClose)
        Me.ButtonCubePlayer.LeftPaneItems.Add(Me.RibbonSeparator3)
        Me.ButtonCubePlayer.LeftPaneItems.Add(Me.MenuFileSave)
        Me.ButtonCubePlayer.LeftPaneItems.Add(Me.MenuFileSaveAs)
        Me.ButtonCubePlayer.LeftPaneItems.Add(Me.RibbonSeparator2)
        Me.ButtonCubePlayer.LeftPaneItems.Add(Me.MenuFileSend)
        Me.ButtonCubePlayer.LeftPaneItems.Add(Me.MenuFilePrintPrint)
        Me.ButtonCubePlayer.LeftPaneItems.Add(Me.RibbonSeparator4)
        Me.ButtonCubePlayer.LeftPaneItems.Add(Me.MenuFileExport)
        Me.ButtonCubePlayer.ToolTip = "CubePlayer Button"
        '
        'MenuFileExit
        '
        Me.MenuFileExit.Description = "CubePlayer"
        Me.MenuFileExit.ID = "MenuFileExit"
        Me.MenuFileExit.Text = "Exit CubePlayer"
        '
        'MenuFileNew
        '
        Me.MenuFileNew.ID = "MenuFileNew"
        Me.MenuFileNew.Items.Add(Me.MenuFileNewConnection)
        Me.MenuFileNew.Items.Add(Me.MenuFileNewDashBoard)
        Me.MenuFileNew.Items.Add(Me.MenuFileNewABCAnalysis)
        Me.MenuFileNew.Items.Add(Me.MenuFileNewDesignerItem)
        Me.MenuFileNew.Items.Add(Me.MenuFileNewEditorItem)
        Me.MenuFileNew.Items.Add(Me.MenuFileNewReportGroup)
        Me.MenuFileNew.LargeImage = CType(resources.GetObject("MenuFileNew.LargeImage"), System.Drawing.Image)
        Me.MenuFileNew.Text = "New"
        '
        'MenuFileNewConnection
        '
        Me.MenuFileNewConnection.ID = "MenuFileNewConnection"
        Me.MenuFileNewConnection.Text = "Connection"
        '
        'MenuFileNewDashBoard
        '
        Me.MenuFileNewDashBoard.ID = "MenuFileNewDashBoard"
        Me.MenuFileNewDashBoard.Text = "Dashboard"
        '
        'MenuFileNewABCAnalysis
        '
        Me.MenuFileNewABCAnalysis.ID = "MenuFileNewABCAnalysis"
        Me.MenuFileNewABCAnalysis.Text = "ABC+ Analysis"
        '
        'MenuFileNewDesignerItem
        '
        Me.MenuFileNewDesignerItem.ID = "MenuFileNewDesignerItem"
        Me.MenuFileNewDesignerItem.Text = "Designer"
        Me.MenuFileNewDesignerItem.Visible = False
        '
        'MenuFileNewEditorItem
        '
        Me.MenuFileNewEditorItem.ID = "MenuFileNewEditorItem"
        Me.MenuFileNewEditorItem.Text = "Editor"
        Me.MenuFileNewEditorItem.Visible = False
        '
        'MenuFileNewReportGroup
        '
        Me.MenuFileNewReportGroup.ID = "MenuFileNewReportGroup"
        Me.MenuFileNewReportGroup.Text = "Report Group"
        '
        'MenuFileOpen
        '
        Me.MenuFileOpen.ID = "MenuFileOpen"
        Me.MenuFileOpen.Items.Add(Me.MenuFileOpenWorkspace)
        Me.MenuFileOpen.Items.Add(Me.MenuFileOpenRepository)
        Me.MenuFileOpen.Items.Add(Me.MenuFileOpenDashboard)
        Me.MenuFileOpen.Items.Add(Me.MenuFileOpenDynamicDocument)
        Me.MenuFileOpen.Items.Add(Me.MenuFileOpenStaticReport)
        Me.MenuFileOpen.Items.Add(Me.MenuFileOpenDesigner)
        Me.MenuFileOpen.Items.Add(Me.MenuFileOpenEditor)
        Me.MenuFileOpen.Items.Add(Me.MenuFileOpenControlPanel)
        Me.MenuFileOpen.LargeImage = CType(resources.GetObject("MenuFileOpen.LargeImage"), System.Drawing.Image)
        Me.MenuFileOpen.Text = "Open"
        '
        'MenuFileOpenWorkspace
        '
        Me.MenuFileOpenWorkspace.ID = "MenuFileOpenWorkspace"
        Me.MenuFileOpenWorkspace.Text = "Workspace"
        '
        'MenuFileOpenRepository
        '
        Me.MenuFileOpenRepository.ID = "MenuFileOpenRepository"
        Me.MenuFileOpenRepository.Text = "Repository"
        '
        'MenuFileOpenDashboard
        '
        Me.MenuFileOpenDashboard.ID = "MenuFileOpenDashboard"
        Me.MenuFileOpenDashboard.Text = "Dashboard"
        '
        'MenuFileOpenDynamicDocument
        '
        Me.MenuFileOpenDynamicDocument.ID = "MenuFileOpenDynamicDocument"
        Me.MenuFileOpenDynamicDocument.Text = "Dynamic document"
        '
        'MenuFileOpenStaticReport
        '
        Me.MenuFileOpenStaticReport.ID = "MenuFileOpenStaticReport"
        Me.MenuFileOpenStaticReport.Text = "Static report"
        '
        'MenuFileOpenDesigner
        '
        Me.MenuFileOpenDesigner.ID = "MenuFileOpenDesigner"
        Me.MenuFileOpenDesigner.Text = "Designer"
        '
        'MenuFileOpenEditor
        '
        Me.MenuFileOpenEditor.ID = "MenuFileOpenEditor"
        Me.MenuFileOpenEditor.Text = "Editor"
        '
        'MenuFileOpenControlPanel
        '
        Me.MenuFileOpenControlPanel.ID = "MenuFileOpenControlPanel"
        Me.MenuFileOpenControlPanel.Text = "Control Panel"
        '
        'RibbonSeparator5
        '
        Me.RibbonSeparator5.ID = "RibbonSeparator5"
        '
        'MenuFileClose
        '
        Me.MenuFileClose.ID = "MenuFileClose"
        Me.MenuFileClose.LargeImage = CType(resources.GetObject("MenuFileClose.LargeImage"), System.Drawing.Image)
        Me.MenuFileClose.Text = "Close"
        '
        'RibbonSeparator3
        '
        Me.RibbonSeparator3.ID = "RibbonSeparator3"
        '
        'MenuFileSave
        '
        Me.MenuFileSave.ID = "MenuFileSave"
        Me.MenuFileSave.Text = "Save"
        '
        'MenuFileSaveAs
        '
        Me.MenuFileSaveAs.ID = "MenuFileSaveAs"
        Me.MenuFileSaveAs.Items.Add(Me.MenuFileSaveAsStaticReport)
        Me.MenuFileSaveAs.Items.Add(Me.MenuFileSaveAsExcel)
        Me.MenuFileSaveAs.Items.Add(Me.MenuFileSaveAsRDL)
        Me.MenuFileSaveAs.Items.Add(Me.MenuFileSaveAsMDX)
        Me.MenuFileSaveAs.Text = "Save As"
        '
        'MenuFileSaveAsStaticReport
        '
        Me.MenuFileSaveAsStaticReport.ID = "MenuFileSaveAsStaticReport"
        Me.MenuFileSaveAsStaticReport.OwnerDraw = True
        Me.MenuFileSaveAsStaticReport.Text = "Static Report"
        '
        'MenuFileSaveAsExcel
        '
        Me.MenuFileSaveAsExcel.ID = "MenuFileSaveAsExcel"
        Me.MenuFileSaveAsExcel.OwnerDraw = True
        Me.MenuFileSaveAsExcel.Text = "Microsoft Excel"
        '
        'MenuFileSaveAsRDL
        '
        Me.MenuFileSaveAsRDL.ID = "MenuFileSaveAsRDL"
        Me.MenuFileSaveAsRDL.OwnerDraw = True
        Me.MenuFileSaveAsRDL.Text = "Reporting Services Report"
        '
        'MenuFileSaveAsMDX
        '
        Me.MenuFileSaveAsMDX.ID = "MenuFileSaveAsMDX"
        Me.MenuFileSaveAsMDX.OwnerDraw = True
        Me.MenuFileSaveAsMDX.Text = "Multidimensional Expression"
        '
        'RibbonSeparator2
        '
        Me.RibbonSeparator2.ID = "RibbonSeparator2"
        '
        'MenuFileSend
        '
        Me.MenuFileSend.ID = "MenuFileSend"
        Me.MenuFileSend.Items.Add(Me.MenuFileSendMail)
        Me.MenuFileSend.Items.Add(Me.MenuFileSendMailExcel)
        Me.MenuFileSend.Items.Add(Me.MenuFileSendMailReportServer)
        Me.MenuFileSend.LargeImage = CType(resources.GetObject("MenuFileSend.LargeImage"), System.Drawing.Image)
        Me.MenuFileSend.Text = "Send"
        '
        'MenuFileSendMail
        '
        Me.MenuFileSendMail.ID = "MenuFileSendMail"
        Me.MenuFileSendMail.Text = "CubePlayer Object"
        '
        'MenuFileSendMailExcel
        '
        Me.MenuFileSendMailExcel.ID = "MenuFileSendMailExcel"
        Me.MenuFileSendMailExcel.Text = "Excel File"
        '
        'MenuFileSendMailReportServer
        '
        Me.MenuFileSendMailReportServer.ID = "MenuFileSendMailReportServer"
        Me.MenuFileSendMailReportServer.Text = "Report File (.rdl)"
        '
        'MenuFilePrintPrint
        '
        Me.MenuFilePrintPrint.ID = "MenuFilePrintPrint"
        Me.MenuFilePrintPrint.Items.Add(Me.MenuFilePrintSetup)
        Me.MenuFilePrintPrint.Items.Add(Me.MenuFilePrint)
        Me.MenuFilePrintPrint.Items.Add(Me.MenuFilePageSetup)
        Me.MenuFilePrintPrint.Items.Add(Me.MenuFilePrintDocument)
        Me.MenuFilePrintPrint.Text = "Print"
        '
        'MenuFilePrintSetup
        '
        Me.MenuFilePrintSetup.ID = "MenuFilePrintSetup"
        Me.MenuFilePrintSetup.Text = "Print Preview"
        '
        'MenuFilePrint
        '
        Me.MenuFilePrint.ID = "MenuFilePrint"
        Me.MenuFilePrint.Text = "Print"
        '
        'MenuFilePageSetup
        '
        Me.MenuFilePageSetup.ID = "MenuFilePageSetup"
        Me.MenuFilePageSetup.Text = "Page Setup"
        '
        'MenuFilePrintDocument
        '
        Me.MenuFilePrintDocument.ID = "MenuFilePrintDocument"
        Me.MenuFilePrintDocument.Text = "Print Document"
        '
        'RibbonSeparator4
        '
        Me.RibbonSeparator4.ID = "RibbonSeparator4"
        '
        'MenuFileExport
        '
        Me.MenuFileExport.ID = "MenuFileExport"
        Me.MenuFileExport.Items.Add(Me.MenuFileExportToExcel)
        Me.MenuFileExport.Items.Add(Me.MenuFileExportToReportServer)
        Me.MenuFileExport.LargeImage = CType(resources.GetObject("MenuFileExport.LargeImage"), System.Drawing.Image)
        Me.MenuFileExport.Text = "Export"
        '
        'MenuFileExportToExcel
        '
        Me.MenuFileExportToExcel.AllowSelection = True
        Me.MenuFileExportToExcel.ID = "MenuFileExportToExcel"
        Me.MenuFileExportToExcel.Text = "Excel"
        '
        'MenuFileExportToReportServer
        '
        Me.MenuFileExportToReportServer.AllowSelection = True
        Me.MenuFileExportToReportServer.ID = "MenuFileExportToReportServer"
        Me.MenuFileExportToReportServer.Text = "Report Server"
        '
        'CPConfigToolBar
        '
        Me.CPConfigToolBar.ID = "CPConfigToolBar"
        Me.CPConfigToolBar.Items.Add(Me.MenuSkins)
        Me.CPConfigToolBar.Items.Add(Me.RibbonSeparator26)
        Me.CPConfigToolBar.Items.Add(Me.MenuTools)
        Me.CPConfigToolBar.Items.Add(Me.RibbonSeparator1)
        Me.CPConfigToolBar.Items.Add(Me.MenuWindows)
        Me.CPConfigToolBar.Items.Add(Me.RibbonSeparator6)
        Me.CPConfigToolBar.Items.Add(Me.MenuView)
        Me.CPConfigToolBar.Items.Add(Me.RibbonSeparator45)
        Me.CPConfigToolBar.Items.Add(Me.MenuHelp)
        '
        'MenuSkins
        '
        Me.MenuSkins.ID = "MenuSkins"
        Me.MenuSkins.Items.Add(Me.RTGSkins)
        Me.MenuSkins.Text = "Skins"
        '
        'RTGSkins
        '
        Me.RTGSkins.ID = "RTGSkins"
        Me.RTGSkins.Items.Add(Me.MenuSkinsBlack)
        Me.RTGSkins.Items.Add(Me.MenuSkinsBlue)
        Me.RTGSkins.Items.Add(Me.MenuSkinsSilver)
        '
        'MenuSkinsBlack
        '
        Me.MenuSkinsBlack.ID = "MenuSkinsBlack"
        Me.MenuSkinsBlack.Text = "Black"
        '
        'MenuSkinsBlue
        '
        Me.MenuSkinsBlue.ID = "MenuSkinsBlue"
        Me.MenuSkinsBlue.Pressed = True
        Me.MenuSkinsBlue.Text = "Blue"
        '
        'MenuSkinsSilver
        '
        Me.MenuSkinsSilver.ID = "MenuSkinsSilver"
        Me.MenuSkinsSilver.Text = "Silver"
        '
        'RibbonSeparator26
        '
        Me.RibbonSeparator26.ID = "RibbonSeparator26"
        '
        'MenuTools
        '
        Me.MenuTools.ID = "MenuTools"
        Me.MenuTools.Items.Add(Me.MenuToolsChangeConnection)
        Me.MenuTools.Items.Add(Me.RibbonSeparator19)
        Me.MenuTools.Items.Add(Me.MenuToolsConfiguration)
        Me.MenuTools.Items.Add(Me.RibbonSeparator46)
        Me.MenuTools.Items.Add(Me.MenuFileImportLocal)
        Me.MenuTools.Items.Add(Me.MenuFileImportMaster)
        Me.MenuTools.Items.Add(Me.RibbonSeparator51)
        Me.MenuTools.Items.Add(Me.MenuLocalization)
        Me.MenuTools.Items.Add(Me.RibbonSeparator32)
        Me.MenuTools.Items.Add(Me.RTGToolTips)
        Me.MenuTools.Text = "Tools"
        '
        'MenuToolsChangeConnection
        '
        Me.MenuToolsChangeConnection.ID = "MenuToolsChangeConnection"
        Me.MenuToolsChangeConnection.Text = "Change Connection..."
        '
        'RibbonSeparator19
        '
        Me.RibbonSeparator19.ID = "RibbonSeparator19"
        '
        'MenuToolsConfiguration
        '
        Me.MenuToolsConfiguration.ID = "MenuToolsConfiguration"
        Me.MenuToolsConfiguration.Items.Add(Me.MenuConfigGraphColorSchema)
        Me.MenuToolsConfiguration.Items.Add(Me.MenuConfigQueryDesigner)
        Me.MenuToolsConfiguration.Items.Add(Me.MenuConfigDockingWindows)
        Me.MenuToolsConfiguration.Items.Add(Me.MenuConfigLocalID)
        Me.MenuToolsConfiguration.Items.Add(Me.RibbonSeparator66)
        Me.MenuToolsConfiguration.Items.Add(Me.MenuConfigExcelFilePath)
        Me.MenuToolsConfiguration.Items.Add(Me.MenuConfigDocumentationFilePath)
        Me.MenuToolsConfiguration.Items.Add(Me.RibbonSeparator67)
        Me.MenuToolsConfiguration.Items.Add(Me.MenuConfigControlPanel)
        Me.MenuToolsConfiguration.Items.Add(Me.RibbonSeparator20)
        Me.MenuToolsConfiguration.Items.Add(Me.MenuConfigLocalRepositoryFolder)
        Me.MenuToolsConfiguration.Items.Add(Me.RibbonSeparator21)
        Me.MenuToolsConfiguration.Items.Add(Me.MenuConfigMasterCatalogFolder)
        Me.MenuToolsConfiguration.Items.Add(Me.RibbonSeparator69)
        Me.MenuToolsConfiguration.Items.Add(Me.MenuConfigCreate)
        Me.MenuToolsConfiguration.Items.Add(Me.MenuConfigImport)
        Me.MenuToolsConfiguration.Text = "Configuration"
        '
        'MenuConfigGraphColorSchema
        '
        Me.MenuConfigGraphColorSchema.ID = "MenuConfigGraphColorSchema"
        Me.MenuConfigGraphColorSchema.Text = "Graph Color Schema..."
        '
        'MenuConfigQueryDesigner
        '
        Me.MenuConfigQueryDesigner.ID = "MenuConfigQueryDesigner"
        Me.MenuConfigQueryDesigner.Text = "Designer..."
        '
        'MenuConfigDockingWindows
        '
        Me.MenuConfigDockingWindows.ID = "MenuConfigDockingWindows"
        Me.MenuConfigDockingWindows.Text = "Docking Windows..."
        Me.MenuConfigDockingWindows.Visible = False
        '
        'MenuConfigLocalID
        '
        Me.MenuConfigLocalID.ID = "MenuConfigLocalID"
        Me.MenuConfigLocalID.Text = "Button"
        '
        'RibbonSeparator66
        '
        Me.RibbonSeparator66.ID = "RibbonSeparator66"
        '
        'MenuConfigExcelFilePath
        '
        Me.MenuConfigExcelFilePath.ID = "MenuConfigExcelFilePath"
        Me.MenuConfigExcelFilePath.Text = "Excel File Path..."
        '
        'MenuConfigDocumentationFilePath
        '
        Me.MenuConfigDocumentationFilePath.ID = "MenuConfigDocumentationFilePath"
        Me.MenuConfigDocumentationFilePath.Text = "Documentation file path"
        '
        'RibbonSeparator67
        '
        Me.RibbonSeparator67.ID = "RibbonSeparator67"
        '
        'MenuConfigControlPanel
        '
        Me.MenuConfigControlPanel.ID = "MenuConfigControlPanel"
        Me.MenuConfigControlPanel.Text = "Control Panel Style..."
        '
        'RibbonSeparator20
        '
        Me.RibbonSeparator20.ID = "RibbonSeparator20"
        '
        'MenuConfigLocalRepositoryFolder
        '
        Me.MenuConfigLocalRepositoryFolder.ID = "MenuConfigLocalRepositoryFolder"
        Me.MenuConfigLocalRepositoryFolder.Text = "My Catalog Location..."
        '
        'RibbonSeparator21
        '
        Me.RibbonSeparator21.ID = "RibbonSeparator21"
        '
        'MenuConfigMasterCatalogFolder
        '
        Me.MenuConfigMasterCatalogFolder.ID = "MenuConfigMasterCatalogFolder"
        Me.MenuConfigMasterCatalogFolder.Text = "Master Catalog Location..."
        '
        'RibbonSeparator69
        '
        Me.RibbonSeparator69.ID = "RibbonSeparator69"
        '
        'MenuConfigCreate
        '
        Me.MenuConfigCreate.ID = "MenuConfigCreate"
        Me.MenuConfigCreate.Text = "Create Configuration File..."
        '
        'MenuConfigImport
        '
        Me.MenuConfigImport.ID = "MenuConfigImport"
        Me.MenuConfigImport.Text = "Import Configuration..."
        '
        'RibbonSeparator46
        '
        Me.RibbonSeparator46.ID = "RibbonSeparator46"
        '
        'MenuFileImportLocal
        '
        Me.MenuFileImportLocal.ID = "MenuFileImportLocal"
        Me.MenuFileImportLocal.Items.Add(Me.MenuFileImportDashBoardLocal)
        Me.MenuFileImportLocal.Items.Add(Me.MenuFileImportDynamicDocumentLocal)
        Me.MenuFileImportLocal.Items.Add(Me.MenuFileImportStaticReportLocal)
        Me.MenuFileImportLocal.Items.Add(Me.MenuFileImportDesignerLocal)
        Me.MenuFileImportLocal.Items.Add(Me.MenuFileImportABCLocal)
        Me.MenuFileImportLocal.Text = "Import from My Catalog"
        '
        'MenuFileImportDashBoardLocal
        '
        Me.MenuFileImportDashBoardLocal.ID = "MenuFileImportDashBoardLocal"
        Me.MenuFileImportDashBoardLocal.Text = "Dashboard"
        '
        'MenuFileImportDynamicDocumentLocal
        '
        Me.MenuFileImportDynamicDocumentLocal.ID = "MenuFileImportDynamicDocumentLocal"
        Me.MenuFileImportDynamicDocumentLocal.Text = "Dynamic document"
        '
        'MenuFileImportStaticReportLocal
        '
        Me.MenuFileImportStaticReportLocal.ID = "MenuFileImportStaticReportLocal"
        Me.MenuFileImportStaticReportLocal.Text = "Static report"
        '
        'MenuFileImportDesignerLocal
        '
        Me.MenuFileImportDesignerLocal.ID = "MenuFileImportDesignerLocal"
        Me.MenuFileImportDesignerLocal.Text = "Designer"
        '
        'MenuFileImportABCLocal
        '
        Me.MenuFileImportABCLocal.ID = "MenuFileImportABCLocal"
        Me.MenuFileImportABCLocal.Text = "ABC+ Analysis"
        '
        'MenuFileImportMaster
        '
        Me.MenuFileImportMaster.ID = "MenuFileImportMaster"
        Me.MenuFileImportMaster.Items.Add(Me.MenuFileImportDashBoardMaster)
        Me.MenuFileImportMaster.Items.Add(Me.MenuFileImportDynamicDocumentMaster)
        Me.MenuFileImportMaster.Items.Add(Me.MenuFileImportStaticReportMaster)
        Me.MenuFileImportMaster.Items.Add(Me.MenuFileImportDesignerMaster)
        Me.MenuFileImportMaster.Items.Add(Me.MenuFileImportABCMaster)
        Me.MenuFileImportMaster.Text = "Import from Master Catalog"
        '
        'MenuFileImportDashBoardMaster
        '
        Me.MenuFileImportDashBoardMaster.ID = "MenuFileImportDashBoardMaster"
        Me.MenuFileImportDashBoardMaster.Text = "Dashboard"
        '
        'MenuFileImportDynamicDocumentMaster
        '
        Me.MenuFileImportDynamicDocumentMaster.ID = "MenuFileImportDynamicDocumentMaster"
        Me.MenuFileImportDynamicDocumentMaster.Text = "Dynamic document"
        '
        'MenuFileImportStaticReportMaster
        '
        Me.MenuFileImportStaticReportMaster.ID = "MenuFileImportStaticReportMaster"
        Me.MenuFileImportStaticReportMaster.Text = "Static report"
        '
        'MenuFileImportDesignerMaster
        '
        Me.MenuFileImportDesignerMaster.ID = "MenuFileImportDesignerMaster"
        Me.MenuFileImportDesignerMaster.Text = "Designer"
        '
        'MenuFileImportABCMaster
        '
        Me.MenuFileImportABCMaster.ID = "MenuFileImportABCMaster"
        Me.MenuFileImportABCMaster.Text = "ABC+ Analysis"
        '
        'RibbonSeparator51
        '
        Me.RibbonSeparator51.ID = "RibbonSeparator51"
        '
        'MenuLocalization
        '
        Me.MenuLocalization.ID = "MenuLocalization"
        Me.MenuLocalization.Items.Add(Me.RTGLocalization)
        Me.MenuLocalization.Text = "Localization"
        '
        'RTGLocalization
        '
        Me.RTGLocalization.ID = "RTGLocalization"
        Me.RTGLocalization.Items.Add(Me.MenuLocalizationEnglish)
        Me.RTGLocalization.Items.Add(Me.MenuLocalizationCroatian)
        Me.RTGLocalization.Items.Add(Me.MenuLocalizationFrench)
        Me.RTGLocalization.Items.Add(Me.MenuLocalizationGerman)
        Me.RTGLocalization.Items.Add(Me.MenuLocalizationSpanish)
        '
        'MenuLocalizationEnglish
        '
        Me.MenuLocalizationEnglish.ID = "MenuLocalizationEnglish"
        Me.MenuLocalizationEnglish.Pressed = True
        Me.MenuLocalizationEnglish.Text = "English"
        '
        'MenuLocalizationCroatian
        '
        Me.MenuLocalizationCroatian.ID = "MenuLocalizationCroatian"
        Me.MenuLocalizationCroatian.Text = "Croatian"
        '
        'MenuLocalizationFrench
        '
        Me.MenuLocalizationFrench.ID = "MenuLocalizationFrench"
        Me.MenuLocalizationFrench.Text = "French (Experimental)"
        '
        'MenuLocalizationGerman
        '
        Me.MenuLocalizationGerman.ID = "MenuLocalizationGerman"
        Me.MenuLocalizationGerman.Text = "German"
        '
        'MenuLocalizationSpanish
        '
        Me.MenuLocalizationSpanish.ID = "MenuLocalizationSpanish"
        Me.MenuLocalizationSpanish.Text = "Spanish"
        '
        'RibbonSeparator32
        '
        Me.RibbonSeparator32.ID = "RibbonSeparator32"
        '
        'RTGToolTips
        '
        Me.RTGToolTips.ID = "RTGToolTips"
        Me.RTGToolTips.Items.Add(Me.MenuViewToolTips)
        '
        'MenuViewToolTips
        '
        Me.MenuViewToolTips.ID = "MenuViewToolTips"
        Me.MenuViewToolTips.Pressed = True
        Me.MenuViewToolTips.Text = "Show"
        '
        'RibbonSeparator1
        '
        Me.RibbonSeparator1.ID = "RibbonSeparator1"
        '
        'MenuWindows
        '
        Me.MenuWindows.ID = "MenuWindows"
        Me.MenuWindows.Items.Add(Me.MenuWindowsNewDocument)
        Me.MenuWindows.Items.Add(Me.RibbonSeparator9)
        Me.MenuWindows.Items.Add(Me.MenuWindowsDockable)
        Me.MenuWindows.Items.Add(Me.MenuWindowsHide)
        Me.MenuWindows.Items.Add(Me.MenuWindowsFloating)
        Me.MenuWindows.Items.Add(Me.MenuWindowsAutoHide)
        Me.MenuWindows.Items.Add(Me.RibbonSeparator10)
        Me.MenuWindows.Items.Add(Me.MenuWindowsAutoHideAll)
        Me.MenuWindows.Items.Add(Me.RibbonSeparator11)
        Me.MenuWindows.Items.Add(Me.MenuWindowsReset)
        Me.MenuWindows.Items.Add(Me.MenuWindowsSave)
        Me.MenuWindows.Items.Add(Me.MenuWindowsSaveOnExit)
        Me.MenuWindows.Items.Add(Me.RibbonSeparator12)
        Me.MenuWindows.Items.Add(Me.MenuWindowsCloseAll)
        Me.MenuWindows.Items.Add(Me.RibbonSeparator13)
        Me.MenuWindows.Items.Add(Me.MenuWindowsWindows)
        Me.MenuWindows.Text = "Windows"
        '
        'MenuWindowsNewDocument
        '
        Me.MenuWindowsNewDocument.ID = "MenuWindowsNewDocument"
        Me.MenuWindowsNewDocument.Text = "New Window"
        '
        'RibbonSeparator9
        '
        Me.RibbonSeparator9.ID = "RibbonSeparator9"
        '
        'MenuWindowsDockable
        '
        Me.MenuWindowsDockable.ID = "MenuWindowsDockable"
        Me.MenuWindowsDockable.Text = "Dockable"
        Me.MenuWindowsDockable.Visible = False
        '
        'MenuWindowsHide
        '
        Me.MenuWindowsHide.ID = "MenuWindowsHide"
        Me.MenuWindowsHide.Text = "Hide"
        Me.MenuWindowsHide.Visible = False
        '
        'MenuWindowsFloating
        '
        Me.MenuWindowsFloating.ID = "MenuWindowsFloating"
        Me.MenuWindowsFloating.Text = "Floating"
        Me.MenuWindowsFloating.Visible = False
        '
        'MenuWindowsAutoHide
        '
        Me.MenuWindowsAutoHide.ID = "MenuWindowsAutoHide"
        Me.MenuWindowsAutoHide.Text = "Auto Hide"
        Me.MenuWindowsAutoHide.Visible = False
        '
        'RibbonSeparator10
        '
        Me.RibbonSeparator10.ID = "RibbonSeparator10"
        Me.RibbonSeparator10.Visible = False
        '
        'MenuWindowsAutoHideAll
        '
        Me.MenuWindowsAutoHideAll.ID = "MenuWindowsAutoHideAll"
        Me.MenuWindowsAutoHideAll.Text = "Auto Hide All"
        Me.MenuWindowsAutoHideAll.Visible = False
        '
        'RibbonSeparator11
        '
        Me.RibbonSeparator11.ID = "RibbonSeparator11"
        Me.RibbonSeparator11.Visible = False
        '
        'MenuWindowsReset
        '
        Me.MenuWindowsReset.ID = "MenuWindowsReset"
        Me.MenuWindowsReset.Text = "Reset Window Layout"
        '
        'MenuWindowsSave
        '
        Me.MenuWindowsSave.ID = "MenuWindowsSave"
        Me.MenuWindowsSave.Text = "Save Window Layout"
        '
        'MenuWindowsSaveOnExit
        '
        Me.MenuWindowsSaveOnExit.ID = "MenuWindowsSaveOnExit"
        Me.MenuWindowsSaveOnExit.Text = "Save Window Layout on Exit"
        '
        'RibbonSeparator12
        '
        Me.RibbonSeparator12.ID = "RibbonSeparator12"
        '
        'MenuWindowsCloseAll
        '
        Me.MenuWindowsCloseAll.ID = "MenuWindowsCloseAll"
        Me.MenuWindowsCloseAll.Text = "Close All Documents"
        '
        'RibbonSeparator13
        '
        Me.RibbonSeparator13.ID = "RibbonSeparator13"
        '
        'MenuWindowsWindows
        '
        Me.MenuWindowsWindows.ID = "MenuWindowsWindows"
        Me.MenuWindowsWindows.Text = "Opened Documents..."
        '
        'RibbonSeparator6
        '
        Me.RibbonSeparator6.ID = "RibbonSeparator6"
        '
        'MenuView
        '
        Me.MenuView.ID = "MenuView"
        Me.MenuView.Items.Add(Me.MenuViewWorkspaceExplorer)
        Me.MenuView.Items.Add(Me.MenuViewProjectExplorer)
        Me.MenuView.Items.Add(Me.RibbonSeparator31)
        Me.MenuView.Items.Add(Me.MenuAnalysisABC)
        Me.MenuView.Items.Add(Me.RibbonSeparator27)
        Me.MenuView.Items.Add(Me.MenuViewCubeExplorer)
        Me.MenuView.Items.Add(Me.RibbonSeparator33)
        Me.MenuView.Items.Add(Me.MenuViewMemberArea)
        Me.MenuView.Items.Add(Me.MenuViewMeasureArea)
        Me.MenuView.Items.Add(Me.MenuViewMemberPropertyArea)
        Me.MenuView.Items.Add(Me.RibbonSeparator34)
        Me.MenuView.Items.Add(Me.MenuViewMdxCommandArea)
        Me.MenuView.Items.Add(Me.MenuViewFunctionExplorer)
        Me.MenuView.Items.Add(Me.RibbonSeparator35)
        Me.MenuView.Items.Add(Me.ToolButtonShowFilters)
        Me.MenuView.Items.Add(Me.ToolButtonShowComments)
        Me.MenuView.Items.Add(Me.RibbonSeparator23)
        Me.MenuView.Items.Add(Me.ToolButtonShowHideAll)
        Me.MenuView.Text = "View"
        '
        'MenuViewWorkspaceExplorer
        '
        Me.MenuViewWorkspaceExplorer.ID = "MenuViewWorkspaceExplorer"
        Me.MenuViewWorkspaceExplorer.Text = "WorkSpace"
        Me.MenuViewWorkspaceExplorer.ToolTip = "WorkSpace"
        '
        'MenuViewProjectExplorer
        '
        Me.MenuViewProjectExplorer.ID = "MenuViewProjectExplorer"
        Me.MenuViewProjectExplorer.Text = "Registered Objects"
        Me.MenuViewProjectExplorer.ToolTip = "Registered Objects"
        '
        'RibbonSeparator31
        '
        Me.RibbonSeparator31.ID = "RibbonSeparator31"
        '
        'MenuAnalysisABC
        '
        Me.MenuAnalysisABC.ID = "MenuAnalysisABC"
        Me.MenuAnalysisABC.Text = "ABC+ Analysis"
        Me.MenuAnalysisABC.ToolTip = "ABC+ Analysis"
        '
        'RibbonSeparator27
        '
        Me.RibbonSeparator27.ID = "RibbonSeparator27"
        '
        'MenuViewCubeExplorer
        '
        Me.MenuViewCubeExplorer.ID = "MenuViewCubeExplorer"
        Me.MenuViewCubeExplorer.Text = "Cube Explorer"
        Me.MenuViewCubeExplorer.ToolTip = "Cube Explorer"
        '
        'RibbonSeparator33
        '
        Me.RibbonSeparator33.ID = "RibbonSeparator33"
        '
        'MenuViewMemberArea
        '
        Me.MenuViewMemberArea.ID = "MenuViewMemberArea"
        Me.MenuViewMemberArea.Text = "Member Data"
        Me.MenuViewMemberArea.ToolTip = "Member Data"
        '
        'MenuViewMeasureArea
        '
        Me.MenuViewMeasureArea.ID = "MenuViewMeasureArea"
        Me.MenuViewMeasureArea.Text = "Set Functions"
        Me.MenuViewMeasureArea.ToolTip = "Set Functions"
        '
        'MenuViewMemberPropertyArea
        '
        Me.MenuViewMemberPropertyArea.ID = "MenuViewMemberPropertyArea"
        Me.MenuViewMemberPropertyArea.Text = "Member Property"
        Me.MenuViewMemberPropertyArea.ToolTip = "Member Property"
        '
        'RibbonSeparator34
        '
        Me.RibbonSeparator34.ID = "RibbonSeparator34"
        '
        'MenuViewMdxCommandArea
        '
        Me.MenuViewMdxCommandArea.ID = "MenuViewMdxCommandArea"
        Me.MenuViewMdxCommandArea.Text = "Mdx Command"
        Me.MenuViewMdxCommandArea.ToolTip = "Mdx Command"
        '
        'MenuViewFunctionExplorer
        '
        Me.MenuViewFunctionExplorer.ID = "MenuViewFunctionExplorer"
        Me.MenuViewFunctionExplorer.Text = "Function Explorer"
        Me.MenuViewFunctionExplorer.ToolTip = "Function Explorer"
        '
        'RibbonSeparator35
        '
        Me.RibbonSeparator35.ID = "RibbonSeparator35"
        '
        'ToolButtonShowFilters
        '
        Me.ToolButtonShowFilters.ID = "ToolButtonShowFilters"
        Me.ToolButtonShowFilters.Text = "Show Filters"
        Me.ToolButtonShowFilters.ToolTip = "Show Filters"
        '
        'ToolButtonShowComments
        '
        Me.ToolButtonShowComments.ID = "ToolButtonShowComments"
        Me.ToolButtonShowComments.Text = "Show Comments"
        Me.ToolButtonShowComments.ToolTip = "Show Comments"
        '
        'RibbonSeparator23
        '
        Me.RibbonSeparator23.ID = "RibbonSeparator23"
        '
        'ToolButtonShowHideAll
        '
        Me.ToolButtonShowHideAll.ID = "ToolButtonShowHideAll"
        Me.ToolButtonShowHideAll.Text = "Show/Hide"
        '
        'RibbonSeparator45
        '
        Me.RibbonSeparator45.ID = "RibbonSeparator45"
        '
        'MenuHelp
        '
        Me.MenuHelp.ID = "MenuHelp"
        Me.MenuHelp.Items.Add(Me.MenuHelpContents)
        Me.MenuHelp.Items.Add(Me.MenuHelpIndex)
        Me.MenuHelp.Items.Add(Me.MenuHelpSearch)
        Me.MenuHelp.Items.Add(Me.RibbonSeparator7)
        Me.MenuHelp.Items.Add(Me.MenuHelpAboutUs)
        Me.MenuHelp.Items.Add(Me.RibbonSeparator8)
        Me.MenuHelp.Items.Add(Me.MenuHelpGarrotixOnWeb)
        Me.MenuHelp.Items.Add(Me.RibbonSeparator59)
        Me.MenuHelp.Items.Add(Me.MenuHelpOnline)
        Me.MenuHelp.Items.Add(Me.MenuHelpProjectSeparator)
        Me.MenuHelp.Items.Add(Me.MenuHelpProject)
        Me.MenuHelp.Text = "Help"
        '
        'MenuHelpContents
        '
        Me.MenuHelpContents.ID = "MenuHelpContents"
        Me.MenuHelpContents.Text = "Contents"
        '
        'MenuHelpIndex
        '
        Me.MenuHelpIndex.ID = "MenuHelpIndex"
        Me.MenuHelpIndex.Text = "Index"
        '
        'MenuHelpSearch
        '
        Me.MenuHelpSearch.ID = "MenuHelpSearch"
        Me.MenuHelpSearch.Text = "Search"
        '
        'RibbonSeparator7
        '
        Me.RibbonSeparator7.ID = "RibbonSeparator7"
        '
        'MenuHelpAboutUs
        '
        Me.MenuHelpAboutUs.ID = "MenuHelpAboutUs"
        Me.MenuHelpAboutUs.Text = "About CubePlayer 2008"
        '
        'RibbonSeparator8
        '
        Me.RibbonSeparator8.ID = "RibbonSeparator8"
        '
        'MenuHelpGarrotixOnWeb
        '
        Me.MenuHelpGarrotixOnWeb.ID = "MenuHelpGarrotixOnWeb"
        Me.MenuHelpGarrotixOnWeb.Text = "GarroTix on the web"
        '
        'RibbonSeparator59
        '
        Me.RibbonSeparator59.ID = "RibbonSeparator59"
        '
        'MenuHelpOnline
        '
        Me.MenuHelpOnline.ID = "MenuHelpOnline"
        Me.MenuHelpOnline.Text = "Online Help..."
        '
        'MenuHelpProjectSeparator
        '
        Me.MenuHelpProjectSeparator.ID = "MenuHelpProjectSeparator"
        '
        'MenuHelpProject
        '
        Me.MenuHelpProject.ID = "MenuHelpProject"
        Me.MenuHelpProject.Text = "Project help"
        '
        'CPRibbonQAT
        '
        Me.CPRibbonQAT.HotItemLinks.Add(Me.MenuFileNew)
        Me.CPRibbonQAT.HotItemLinks.Add(Me.MenuFileOpen)
        Me.CPRibbonQAT.HotItemLinks.Add(Me.MenuFileSave)
        Me.CPRibbonQAT.HotItemLinks.Add(Me.MenuFileSaveAs)
        Me.CPRibbonQAT.HotItemLinks.Add(Me.MenuFileSend)
        Me.CPRibbonQAT.HotItemLinks.Add(Me.MenuFilePrintPrint)
        Me.CPRibbonQAT.HotItemLinks.Add(Me.MenuFileExport)
        Me.CPRibbonQAT.HotItemLinks.Add(Me.MenuEditGotoFirst)
        Me.CPRibbonQAT.HotItemLinks.Add(Me.MenuEditUndo)
        Me.CPRibbonQAT.HotItemLinks.Add(Me.MenuEditRedo)
        Me.CPRibbonQAT.HotItemLinks.Add(Me.MenuEditGotoLast)
        Me.CPRibbonQAT.HotItemLinks.Add(Me.MenuWindowsNewDocument)
        Me.CPRibbonQAT.HotItemLinks.Add(Me.MenuFileRun)
        Me.CPRibbonQAT.HotItemLinks.Add(Me.MenuEditRefresh)
        Me.CPRibbonQAT.HotItemLinks.Add(Me.MenuGraph2DType)
        Me.CPRibbonQAT.HotItemLinks.Add(Me.MenuGraph2DDisplay)
        Me.CPRibbonQAT.HotItemLinks.Add(Me.MenuFileSaveAsStaticReport)
        Me.CPRibbonQAT.HotItemLinks.Add(Me.MenuFileSaveAsExcel)
        Me.CPRibbonQAT.HotItemLinks.Add(Me.MenuFileSaveAsRDL)
        Me.CPRibbonQAT.HotItemLinks.Add(Me.MenuFileSaveAsMDX)
        Me.CPRibbonQAT.ID = "CPRibbonQAT"
        Me.CPRibbonQAT.ItemLinks.Add(Me.MenuFileSave)
        Me.CPRibbonQAT.ItemLinks.Add(Me.MenuFileSaveAs)
        Me.CPRibbonQAT.ItemLinks.Add(Me.MenuEditUndo)
        Me.CPRibbonQAT.ItemLinks.Add(Me.MenuEditRedo)
        Me.CPRibbonQAT.ItemLinks.Add(Me.MenuFilePrintPrint)
        Me.CPRibbonQAT.ItemLinks.Add(Me.MenuGraph2DDisplay)
        Me.CPRibbonQAT.ItemLinks.Add(Me.MenuWindowsNewDocument)
        Me.CPRibbonQAT.ItemLinks.Add(Me.MenuFileRun)
        Me.CPRibbonQAT.ItemLinks.Add(Me.MenuEditRefresh)
        '
        'MenuEditGotoFirst
        '
        Me.MenuEditGotoFirst.ID = "MenuEditGotoFirst"
        Me.MenuEditGotoFirst.Text = "First"
        Me.MenuEditGotoFirst.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'MenuEditUndo
        '
        Me.MenuEditUndo.ID = "MenuEditUndo"
        Me.MenuEditUndo.Text = "Undo"
        Me.MenuEditUndo.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'MenuEditRedo
        '
        Me.MenuEditRedo.ID = "MenuEditRedo"
        Me.MenuEditRedo.Text = "Redo"
        Me.MenuEditRedo.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'MenuEditGotoLast
        '
        Me.MenuEditGotoLast.ID = "MenuEditGotoLast"
        Me.MenuEditGotoLast.Text = "Last"
        Me.MenuEditGotoLast.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'MenuFileRun
        '
        Me.MenuFileRun.ID = "MenuFileRun"
        Me.MenuFileRun.Text = "Run"
        Me.MenuFileRun.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'MenuEditRefresh
        '
        Me.MenuEditRefresh.ID = "MenuEditRefresh"
        Me.MenuEditRefresh.Text = "Refresh"
        Me.MenuEditRefresh.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'MenuGraph2DType
        '
        Me.MenuGraph2DType.ID = "MenuGraph2DType"
        Me.MenuGraph2DType.Items.Add(Me.ToolButtonGraphBar)
        Me.MenuGraph2DType.Items.Add(Me.ToolButtonGraphStackedBar)
        Me.MenuGraph2DType.Items.Add(Me.RibbonSeparator50)
        Me.MenuGraph2DType.Items.Add(Me.ToolButtonGraphLine)
        Me.MenuGraph2DType.Items.Add(Me.ToolButtonGraphPie)
        Me.MenuGraph2DType.Items.Add(Me.ToolButtonGraphArea)
        Me.MenuGraph2DType.Items.Add(Me.RibbonSeparator47)
        Me.MenuGraph2DType.Items.Add(Me.ToolButtonGraphOthers)
        Me.MenuGraph2DType.Items.Add(Me.RibbonSeparator22)
        Me.MenuGraph2DType.Items.Add(Me.MenuGraph2DTrend)
        Me.MenuGraph2DType.Items.Add(Me.MenuGraph2DPairMeasures)
        Me.MenuGraph2DType.Items.Add(Me.RibbonSeparator70)
        Me.MenuGraph2DType.Items.Add(Me.RibbonToggleButtonStDev)
        Me.MenuGraph2DType.Items.Add(Me.RibbonToggleButtonPareto)
        Me.MenuGraph2DType.Text = "Charts"
        '
        'ToolButtonGraphBar
        '
        Me.ToolButtonGraphBar.ID = "ToolButtonGraphBar"
        Me.ToolButtonGraphBar.Text = "Bar"
        Me.ToolButtonGraphBar.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'ToolButtonGraphStackedBar
        '
        Me.ToolButtonGraphStackedBar.ID = "ToolButtonGraphStackedBar"
        Me.ToolButtonGraphStackedBar.Text = "Stacked Bar"
        Me.ToolButtonGraphStackedBar.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RibbonSeparator50
        '
        Me.RibbonSeparator50.ID = "RibbonSeparator50"
        '
        'ToolButtonGraphLine
        '
        Me.ToolButtonGraphLine.ID = "ToolButtonGraphLine"
        Me.ToolButtonGraphLine.Text = "Line"
        Me.ToolButtonGraphLine.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'ToolButtonGraphPie
        '
        Me.ToolButtonGraphPie.ID = "ToolButtonGraphPie"
        Me.ToolButtonGraphPie.Text = "Pie"
        Me.ToolButtonGraphPie.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'ToolButtonGraphArea
        '
        Me.ToolButtonGraphArea.ID = "ToolButtonGraphArea"
        Me.ToolButtonGraphArea.Text = "Area"
        Me.ToolButtonGraphArea.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RibbonSeparator47
        '
        Me.RibbonSeparator47.ID = "RibbonSeparator47"
        '
        'ToolButtonGraphOthers
        '
        Me.ToolButtonGraphOthers.ID = "ToolButtonGraphOthers"
        Me.ToolButtonGraphOthers.Items.Add(Me.ToolButtonGraphPolar)
        Me.ToolButtonGraphOthers.Items.Add(Me.ToolButtonGraphRadar)
        Me.ToolButtonGraphOthers.Text = "Others"
        Me.ToolButtonGraphOthers.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'ToolButtonGraphPolar
        '
        Me.ToolButtonGraphPolar.ID = "ToolButtonGraphPolar"
        Me.ToolButtonGraphPolar.Text = "Polar"
        '
        'ToolButtonGraphRadar
        '
        Me.ToolButtonGraphRadar.ID = "ToolButtonGraphRadar"
        Me.ToolButtonGraphRadar.Text = "Radar"
        '
        'RibbonSeparator22
        '
        Me.RibbonSeparator22.ID = "RibbonSeparator22"
        '
        'MenuGraph2DTrend
        '
        Me.MenuGraph2DTrend.ID = "MenuGraph2DTrend"
        Me.MenuGraph2DTrend.Text = "Trend"
        '
        'MenuGraph2DPairMeasures
        '
        Me.MenuGraph2DPairMeasures.ID = "MenuGraph2DPairMeasures"
        Me.MenuGraph2DPairMeasures.Text = "Pair"
        '
        'RibbonSeparator70
        '
        Me.RibbonSeparator70.ID = "RibbonSeparator70"
        '
        'RibbonToggleButtonStDev
        '
        Me.RibbonToggleButtonStDev.ID = "RibbonToggleButtonStDev"
        Me.RibbonToggleButtonStDev.Text = "StDev"
        '
        'RibbonToggleButtonPareto
        '
        Me.RibbonToggleButtonPareto.ID = "RibbonToggleButtonPareto"
        Me.RibbonToggleButtonPareto.Text = "Pareto"
        '
        'MenuGraph2DDisplay
        '
        Me.MenuGraph2DDisplay.ID = "MenuGraph2DDisplay"
        Me.MenuGraph2DDisplay.Text = "Display 2D Graph"
        Me.MenuGraph2DDisplay.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        Me.MenuGraph2DDisplay.ToolTip = "Display 2D Graph"
        '
        'RTHome
        '
        Me.RTHome.Groups.Add(Me.RBHome)
        Me.RTHome.Groups.Add(Me.RBGenerator)
        Me.RTHome.Groups.Add(Me.RBExecute1)
        Me.RTHome.Groups.Add(Me.RBWindow)
        Me.RTHome.ID = "RTHome"
        Me.RTHome.Text = "Home"
        '
        'RBHome
        '
        Me.RBHome.ID = "RBHome"
        Me.RBHome.Items.Add(Me.ToolButtonStartPage)
        Me.RBHome.Items.Add(Me.RibbonSeparator52)
        Me.RBHome.Items.Add(Me.ToolButtonStartPageSkins)
        Me.RBHome.Items.Add(Me.ToolButtonStartPageNodeSize)
        Me.RBHome.Items.Add(Me.ToolButtonStartPageOptions)
        Me.RBHome.Text = "Control Panel"
        '
        'ToolButtonStartPage
        '
        Me.ToolButtonStartPage.ID = "ToolButtonStartPage"
        Me.ToolButtonStartPage.Text = "CP"
        Me.ToolButtonStartPage.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RibbonSeparator52
        '
        Me.RibbonSeparator52.ID = "RibbonSeparator52"
        '
        'ToolButtonStartPageSkins
        '
        Me.ToolButtonStartPageSkins.ID = "ToolButtonStartPageSkins"
        Me.ToolButtonStartPageSkins.Items.Add(Me.ToolButtonStartPageSkinsBlack)
        Me.ToolButtonStartPageSkins.Items.Add(Me.ToolButtonStartPageSkinsBlackWhite)
        Me.ToolButtonStartPageSkins.Items.Add(Me.ToolButtonStartPageSkinsBlue)
        Me.ToolButtonStartPageSkins.Items.Add(Me.ToolButtonStartPageSkinsBlueWhite)
        Me.ToolButtonStartPageSkins.Items.Add(Me.ToolButtonStartPageSkinsSilver)
        Me.ToolButtonStartPageSkins.Items.Add(Me.ToolButtonStartPageSkinsSilverWhite)
        Me.ToolButtonStartPageSkins.Text = "Skins"
        '
        'ToolButtonStartPageSkinsBlack
        '
        Me.ToolButtonStartPageSkinsBlack.ID = "ToolButtonStartPageSkinsBlack"
        Me.ToolButtonStartPageSkinsBlack.Text = "Black"
        '
        'ToolButtonStartPageSkinsBlackWhite
        '
        Me.ToolButtonStartPageSkinsBlackWhite.ID = "ToolButtonStartPageSkinsBlackWhite"
        Me.ToolButtonStartPageSkinsBlackWhite.Text = "Black-White"
        '
        'ToolButtonStartPageSkinsBlue
        '
        Me.ToolButtonStartPageSkinsBlue.ID = "ToolButtonStartPageSkinsBlue"
        Me.ToolButtonStartPageSkinsBlue.Text = "Blue"
        '
        'ToolButtonStartPageSkinsBlueWhite
        '
        Me.ToolButtonStartPageSkinsBlueWhite.ID = "ToolButtonStartPageSkinsBlueWhite"
        Me.ToolButtonStartPageSkinsBlueWhite.Text = "Blue-White"
        '
        'ToolButtonStartPageSkinsSilver
        '
        Me.ToolButtonStartPageSkinsSilver.ID = "ToolButtonStartPageSkinsSilver"
        Me.ToolButtonStartPageSkinsSilver.Text = "Silver"
        '
        'ToolButtonStartPageSkinsSilverWhite
        '
        Me.ToolButtonStartPageSkinsSilverWhite.ID = "ToolButtonStartPageSkinsSilverWhite"
        Me.ToolButtonStartPageSkinsSilverWhite.Text = "Silver-White"
        '
        'ToolButtonStartPageNodeSize
        '
        Me.ToolButtonStartPageNodeSize.ID = "ToolButtonStartPageNodeSize"
        Me.ToolButtonStartPageNodeSize.Items.Add(Me.RTGStartPageNodeSize)
        Me.ToolButtonStartPageNodeSize.Text = "Node size"
        '
        'RTGStartPageNodeSize
        '
        Me.RTGStartPageNodeSize.ID = "RTGStartPageNodeSize"
        Me.RTGStartPageNodeSize.Items.Add(Me.ToolButtonStartPageNodeSizeSmall)
        Me.RTGStartPageNodeSize.Items.Add(Me.ToolButtonStartPageNodeSizeMedium)
        Me.RTGStartPageNodeSize.Items.Add(Me.ToolButtonStartPageNodeSizeLarge)
        '
        'ToolButtonStartPageNodeSizeSmall
        '
        Me.ToolButtonStartPageNodeSizeSmall.ID = "ToolButtonStartPageNodeSizeSmall"
        Me.ToolButtonStartPageNodeSizeSmall.Text = "Small"
        '
        'ToolButtonStartPageNodeSizeMedium
        '
        Me.ToolButtonStartPageNodeSizeMedium.ID = "ToolButtonStartPageNodeSizeMedium"
        Me.ToolButtonStartPageNodeSizeMedium.Text = "Medium"
        '
        'ToolButtonStartPageNodeSizeLarge
        '
        Me.ToolButtonStartPageNodeSizeLarge.ID = "ToolButtonStartPageNodeSizeLarge"
        Me.ToolButtonStartPageNodeSizeLarge.Text = "Large"
        '
        'ToolButtonStartPageOptions
        '
        Me.ToolButtonStartPageOptions.ID = "ToolButtonStartPageOptions"
        Me.ToolButtonStartPageOptions.Text = "Options..."
        '
        'RBGenerator
        '
        Me.RBGenerator.ID = "RBGenerator"
        Me.RBGenerator.Items.Add(Me.ToolButtonDocumentGenerator)
        Me.RBGenerator.Items.Add(Me.ToolButtonStaticReportGenerator)
        Me.RBGenerator.Text = "Document Generator"
        '
        'ToolButtonDocumentGenerator
        '
        Me.ToolButtonDocumentGenerator.ID = "ToolButtonDocumentGenerator"
        Me.ToolButtonDocumentGenerator.Items.Add(Me.MenuAddtoDocumentGenerator)
        Me.ToolButtonDocumentGenerator.Items.Add(Me.MenuAddDocumenttoDocumentGenerator)
        Me.ToolButtonDocumentGenerator.Items.Add(Me.MenuAddPanelstoDocumentGenerator)
        Me.ToolButtonDocumentGenerator.Text = "Dynamic"
        Me.ToolButtonDocumentGenerator.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'MenuAddtoDocumentGenerator
        '
        Me.MenuAddtoDocumentGenerator.ID = "MenuAddtoDocumentGenerator"
        Me.MenuAddtoDocumentGenerator.Text = "Document"
        '
        'MenuAddDocumenttoDocumentGenerator
        '
        Me.MenuAddDocumenttoDocumentGenerator.ID = "MenuAddDocumenttoDocumentGenerator"
        Me.MenuAddDocumenttoDocumentGenerator.Text = "Active Panel"
        '
        'MenuAddPanelstoDocumentGenerator
        '
        Me.MenuAddPanelstoDocumentGenerator.ID = "MenuAddPanelstoDocumentGenerator"
        Me.MenuAddPanelstoDocumentGenerator.Text = "All Panels"
        '
        'ToolButtonStaticReportGenerator
        '
        Me.ToolButtonStaticReportGenerator.ID = "ToolButtonStaticReportGenerator"
        Me.ToolButtonStaticReportGenerator.Items.Add(Me.MenuAddtoStaticReportGenerator)
        Me.ToolButtonStaticReportGenerator.Items.Add(Me.MenuAddDocumenttoStaticReportGenerator)
        Me.ToolButtonStaticReportGenerator.Items.Add(Me.MenuAddPanelstoStaticReportGenerator)
        Me.ToolButtonStaticReportGenerator.Text = "Static"
        Me.ToolButtonStaticReportGenerator.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'MenuAddtoStaticReportGenerator
        '
        Me.MenuAddtoStaticReportGenerator.ID = "MenuAddtoStaticReportGenerator"
        Me.MenuAddtoStaticReportGenerator.Text = "Document"
        '
        'MenuAddDocumenttoStaticReportGenerator
        '
        Me.MenuAddDocumenttoStaticReportGenerator.ID = "MenuAddDocumenttoStaticReportGenerator"
        Me.MenuAddDocumenttoStaticReportGenerator.Text = "Active Panel"
        '
        'MenuAddPanelstoStaticReportGenerator
        '
        Me.MenuAddPanelstoStaticReportGenerator.ID = "MenuAddPanelstoStaticReportGenerator"
        Me.MenuAddPanelstoStaticReportGenerator.Text = "All Panels"
        '
        'RBExecute1
        '
        Me.RBExecute1.ID = "RBExecute1"
        Me.RBExecute1.Items.Add(Me.MenuEditRefresh1)
        Me.RBExecute1.Items.Add(Me.RibbonSeparator371)
        Me.RBExecute1.Items.Add(Me.ToolButtonCreateLocalCube1)
        Me.RBExecute1.Text = "Execute"
        '
        'MenuEditRefresh1
        '
        Me.MenuEditRefresh1.ID = "MenuEditRefresh1"
        Me.MenuEditRefresh1.Text = "Refresh"
        Me.MenuEditRefresh1.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RibbonSeparator371
        '
        Me.RibbonSeparator371.ID = "RibbonSeparator371"
        '
        'ToolButtonCreateLocalCube1
        '
        Me.ToolButtonCreateLocalCube1.ID = "ToolButtonCreateLocalCube1"
        Me.ToolButtonCreateLocalCube1.Text = "New Window"
        Me.ToolButtonCreateLocalCube1.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RBWindow
        '
        Me.RBWindow.ID = "RBWindow"
        Me.RBWindow.Items.Add(Me.rbtWorkspace)
        Me.RBWindow.Items.Add(Me.rbtRegisterd)
        Me.RBWindow.Items.Add(Me.rbtComment)
        Me.RBWindow.Text = "Window"
        '
        'rbtWorkspace
        '
        Me.rbtWorkspace.ID = "rbtWorkspace"
        Me.rbtWorkspace.Text = "Workspace"
        '
        'rbtRegisterd
        '
        Me.rbtRegisterd.ID = "rbtRegisterd"
        Me.rbtRegisterd.Text = "Registered"
        '
        'rbtComment
        '
        Me.rbtComment.ID = "rbtComment"
        Me.rbtComment.Text = "Comment"
        '
        'RTEdit
        '
        Me.RTEdit.Groups.Add(Me.RGViewInEditor)
        Me.RTEdit.Groups.Add(Me.MenuEditGoto)
        Me.RTEdit.Groups.Add(Me.RBClipboard)
        Me.RTEdit.Groups.Add(Me.RBEditing)
        Me.RTEdit.ID = "RTEdit"
        Me.RTEdit.Text = "Edit"
        '
        'RGViewInEditor
        '
        Me.RGViewInEditor.ID = "RGViewInEditor"
        Me.RGViewInEditor.Items.Add(Me.MenuEditInEditor)
        Me.RGViewInEditor.Text = "Editor"
        '
        'MenuEditInEditor
        '
        Me.MenuEditInEditor.ID = "MenuEditInEditor"
        Me.MenuEditInEditor.Text = "View In Editor"
        Me.MenuEditInEditor.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'MenuEditGoto
        '
        Me.MenuEditGoto.ID = "MenuEditGoto"
        Me.MenuEditGoto.Items.Add(Me.MenuEditGotoFirst)
        Me.MenuEditGoto.Items.Add(Me.MenuEditUndo)
        Me.MenuEditGoto.Items.Add(Me.MenuEditRedo)
        Me.MenuEditGoto.Items.Add(Me.MenuEditGotoLast)
        Me.MenuEditGoto.Text = "Go To"
        '
        'RBClipboard
        '
        Me.RBClipboard.ID = "RBClipboard"
        Me.RBClipboard.Items.Add(Me.MenuEditPaste)
        Me.RBClipboard.Items.Add(Me.MenuEditCut)
        Me.RBClipboard.Items.Add(Me.MenuEditCopy)
        Me.RBClipboard.Items.Add(Me.RibbonSeparator36)
        Me.RBClipboard.Items.Add(Me.MenuEditCopyGridToClipboard)
        Me.RBClipboard.Items.Add(Me.MenuEditCopyGraphToClipboard)
        Me.RBClipboard.Text = "Clipboard"
        '
        'MenuEditPaste
        '
        Me.MenuEditPaste.ID = "MenuEditPaste"
        Me.MenuEditPaste.Text = "Paste"
        Me.MenuEditPaste.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'MenuEditCut
        '
        Me.MenuEditCut.ID = "MenuEditCut"
        Me.MenuEditCut.Text = "Cut"
        '
        'MenuEditCopy
        '
        Me.MenuEditCopy.ID = "MenuEditCopy"
        Me.MenuEditCopy.Text = "Copy"
        '
        'RibbonSeparator36
        '
        Me.RibbonSeparator36.ID = "RibbonSeparator36"
        '
        'MenuEditCopyGridToClipboard
        '
        Me.MenuEditCopyGridToClipboard.ID = "MenuEditCopyGridToClipboard"
        Me.MenuEditCopyGridToClipboard.Text = "Copy Table"
        Me.MenuEditCopyGridToClipboard.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'MenuEditCopyGraphToClipboard
        '
        Me.MenuEditCopyGraphToClipboard.ID = "MenuEditCopyGraphToClipboard"
        Me.MenuEditCopyGraphToClipboard.Text = "Copy Graph"
        Me.MenuEditCopyGraphToClipboard.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RBEditing
        '
        Me.RBEditing.ID = "RBEditing"
        Me.RBEditing.Items.Add(Me.MenuEditFind)
        Me.RBEditing.Items.Add(Me.RibbonSeparator56)
        Me.RBEditing.Items.Add(Me.MenuEditReplace)
        Me.RBEditing.Items.Add(Me.MenuEditRename)
        Me.RBEditing.Items.Add(Me.MenuEditDelete)
        Me.RBEditing.Items.Add(Me.RibbonSeparator57)
        Me.RBEditing.Items.Add(Me.RMEditorOptions)
        Me.RBEditing.Text = "Editing"
        '
        'MenuEditFind
        '
        Me.MenuEditFind.ID = "MenuEditFind"
        Me.MenuEditFind.Text = "Find"
        Me.MenuEditFind.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RibbonSeparator56
        '
        Me.RibbonSeparator56.ID = "RibbonSeparator56"
        '
        'MenuEditReplace
        '
        Me.MenuEditReplace.ID = "MenuEditReplace"
        Me.MenuEditReplace.Text = "Replace"
        '
        'MenuEditRename
        '
        Me.MenuEditRename.ID = "MenuEditRename"
        Me.MenuEditRename.Text = "Rename"
        '
        'MenuEditDelete
        '
        Me.MenuEditDelete.ID = "MenuEditDelete"
        Me.MenuEditDelete.Text = "Delete"
        '
        'RibbonSeparator57
        '
        Me.RibbonSeparator57.ID = "RibbonSeparator57"
        '
        'RMEditorOptions
        '
        Me.RMEditorOptions.ID = "RMEditorOptions"
        Me.RMEditorOptions.Items.Add(Me.RTBAutoCheckSyntax)
        Me.RMEditorOptions.Items.Add(Me.RTBEditorEnableFolding)
        Me.RMEditorOptions.Items.Add(Me.RTBEnableIntellisense)
        Me.RMEditorOptions.Text = "Options"
        Me.RMEditorOptions.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RTBAutoCheckSyntax
        '
        Me.RTBAutoCheckSyntax.ID = "RTBAutoCheckSyntax"
        Me.RTBAutoCheckSyntax.Pressed = True
        Me.RTBAutoCheckSyntax.Text = "Auto Check Syntax"
        '
        'RTBEditorEnableFolding
        '
        Me.RTBEditorEnableFolding.ID = "RTBEditorEnableFolding"
        Me.RTBEditorEnableFolding.Pressed = True
        Me.RTBEditorEnableFolding.Text = "Enable Folding"
        '
        'RTBEnableIntellisense
        '
        Me.RTBEnableIntellisense.ID = "RTBEnableIntellisense"
        Me.RTBEnableIntellisense.Pressed = True
        Me.RTBEnableIntellisense.Text = "Enable Intellisense"
        '
        'RTDesigner
        '
        Me.RTDesigner.Groups.Add(Me.RBDesigner)
        Me.RTDesigner.Groups.Add(Me.RBExecute)
        Me.RTDesigner.Groups.Add(Me.RBDesignerCubeView)
        Me.RTDesigner.Groups.Add(Me.RibbonGroupLocalCube)
        Me.RTDesigner.Groups.Add(Me.RBWindow1)
        Me.RTDesigner.ID = "RTDesigner"
        Me.RTDesigner.Text = "Designer"
        '
        'RBDesigner
        '
        Me.RBDesigner.ID = "RBDesigner"
        Me.RBDesigner.Items.Add(Me.MenuTGS)
        Me.RBDesigner.Items.Add(Me.MenuTGSClear)
        Me.RBDesigner.Items.Add(Me.RibbonSeparator62)
        Me.RBDesigner.Items.Add(Me.RBCellProperties)
        Me.RBDesigner.Text = "Designer"
        '
        'MenuTGS
        '
        Me.MenuTGS.ID = "MenuTGS"
        Me.MenuTGS.Items.Add(Me.MenuTGSNonEmptyCrossJoin)
        Me.MenuTGS.Items.Add(Me.RibbonSeparator38)
        Me.MenuTGS.Items.Add(Me.MenuTGSDiscardEmptyColumns)
        Me.MenuTGS.Items.Add(Me.MenuTGSDiscardEmptyRows)
        Me.MenuTGS.Items.Add(Me.RibbonSeparator39)
        Me.MenuTGS.Items.Add(Me.MenuTGSDistinctMembers)
        Me.MenuTGS.Items.Add(Me.RibbonSeparator40)
        Me.MenuTGS.Items.Add(Me.RTBMeasuresIn)
        Me.MenuTGS.Items.Add(Me.RibbonSeparator41)
        Me.MenuTGS.Items.Add(Me.MenuTGSAutoExecution)
        Me.MenuTGS.Items.Add(Me.RibbonSeparator63)
        Me.MenuTGS.Items.Add(Me.rbtAllMembers)
        Me.MenuTGS.Items.Add(Me.rbtShortNames)
        Me.MenuTGS.Items.Add(Me.RibbonSeparator64)
        Me.MenuTGS.Items.Add(Me.rbtCELL_PROPERTIES)
        Me.MenuTGS.Text = "Settings"
        Me.MenuTGS.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'MenuTGSNonEmptyCrossJoin
        '
        Me.MenuTGSNonEmptyCrossJoin.ID = "MenuTGSNonEmptyCrossJoin"
        Me.MenuTGSNonEmptyCrossJoin.Text = "NonEmptyCrossJoin"
        '
        'RibbonSeparator38
        '
        Me.RibbonSeparator38.ID = "RibbonSeparator38"
        '
        'MenuTGSDiscardEmptyColumns
        '
        Me.MenuTGSDiscardEmptyColumns.ID = "MenuTGSDiscardEmptyColumns"
        Me.MenuTGSDiscardEmptyColumns.Text = "Discard Empty Columns"
        '
        'MenuTGSDiscardEmptyRows
        '
        Me.MenuTGSDiscardEmptyRows.ID = "MenuTGSDiscardEmptyRows"
        Me.MenuTGSDiscardEmptyRows.Text = "Discard Empty Rows"
        '
        'RibbonSeparator39
        '
        Me.RibbonSeparator39.ID = "RibbonSeparator39"
        '
        'MenuTGSDistinctMembers
        '
        Me.MenuTGSDistinctMembers.ID = "MenuTGSDistinctMembers"
        Me.MenuTGSDistinctMembers.Text = "Allow Distinct Members"
        '
        'RibbonSeparator40
        '
        Me.RibbonSeparator40.ID = "RibbonSeparator40"
        '
        'RTBMeasuresIn
        '
        Me.RTBMeasuresIn.ID = "RTBMeasuresIn"
        Me.RTBMeasuresIn.Items.Add(Me.MenuTGSMeasureInColumn)
        Me.RTBMeasuresIn.Items.Add(Me.MenuTGSMeasureInRow)
        '
        'MenuTGSMeasureInColumn
        '
        Me.MenuTGSMeasureInColumn.ID = "MenuTGSMeasureInColumn"
        Me.MenuTGSMeasureInColumn.Text = "Measures In Columns"
        '
        'MenuTGSMeasureInRow
        '
        Me.MenuTGSMeasureInRow.ID = "MenuTGSMeasureInRow"
        Me.MenuTGSMeasureInRow.Text = "Measures In Rows"
        '
        'RibbonSeparator41
        '
        Me.RibbonSeparator41.ID = "RibbonSeparator41"
        '
        'MenuTGSAutoExecution
        '
        Me.MenuTGSAutoExecution.ID = "MenuTGSAutoExecution"
        Me.MenuTGSAutoExecution.Text = "Auto Execute"
        '
        'RibbonSeparator63
        '
        Me.RibbonSeparator63.ID = "RibbonSeparator63"
        '
        'rbtAllMembers
        '
        Me.rbtAllMembers.ID = "rbtAllMembers"
        Me.rbtAllMembers.Text = ".ALLMEMBERS"
        '
        'rbtShortNames
        '
        Me.rbtShortNames.ID = "rbtShortNames"
        Me.rbtShortNames.Text = "Shortnames"
        '
        'RibbonSeparator64
        '
        Me.RibbonSeparator64.ID = "RibbonSeparator64"
        '
        'rbtCELL_PROPERTIES
        '
        Me.rbtCELL_PROPERTIES.ID = "rbtCELL_PROPERTIES"
        Me.rbtCELL_PROPERTIES.Text = "ToggleButton"
        '
        'MenuTGSClear
        '
        Me.MenuTGSClear.ID = "MenuTGSClear"
        Me.MenuTGSClear.Items.Add(Me.MenuTGSClearAll)
        Me.MenuTGSClear.Items.Add(Me.RibbonSeparator42)
        Me.MenuTGSClear.Items.Add(Me.menuTGSClearRows)
        Me.MenuTGSClear.Items.Add(Me.menuTGSClearColumns)
        Me.MenuTGSClear.Items.Add(Me.menuTGSClearFilter)
        Me.MenuTGSClear.Items.Add(Me.menuTGSClearMeasures)
        Me.MenuTGSClear.Items.Add(Me.menuTGSClearMemberProperties)
        Me.MenuTGSClear.Text = "Clear"
        Me.MenuTGSClear.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'MenuTGSClearAll
        '
        Me.MenuTGSClearAll.ID = "MenuTGSClearAll"
        Me.MenuTGSClearAll.Text = "All"
        '
        'RibbonSeparator42
        '
        Me.RibbonSeparator42.ID = "RibbonSeparator42"
        '
        'menuTGSClearRows
        '
        Me.menuTGSClearRows.ID = "menuTGSClearRows"
        Me.menuTGSClearRows.Text = "Row data"
        '
        'menuTGSClearColumns
        '
        Me.menuTGSClearColumns.ID = "menuTGSClearColumns"
        Me.menuTGSClearColumns.Text = "Column data"
        '
        'menuTGSClearFilter
        '
        Me.menuTGSClearFilter.ID = "menuTGSClearFilter"
        Me.menuTGSClearFilter.Text = "Filter data"
        '
        'menuTGSClearMeasures
        '
        Me.menuTGSClearMeasures.ID = "menuTGSClearMeasures"
        Me.menuTGSClearMeasures.Text = "Measure data"
        '
        'menuTGSClearMemberProperties
        '
        Me.menuTGSClearMemberProperties.ID = "menuTGSClearMemberProperties"
        Me.menuTGSClearMemberProperties.Text = "Member Property data"
        '
        'RibbonSeparator62
        '
        Me.RibbonSeparator62.ID = "RibbonSeparator62"
        '
        'RBCellProperties
        '
        Me.RBCellProperties.ID = "RBCellProperties"
        Me.RBCellProperties.SmallImage = CType(resources.GetObject("RBCellProperties.SmallImage"), System.Drawing.Image)
        Me.RBCellProperties.Text = "Cell Properties"
        '
        'RBExecute
        '
        Me.RBExecute.ID = "RBExecute"
        Me.RBExecute.Items.Add(Me.MenuFileRun)
        Me.RBExecute.Items.Add(Me.MenuEditRefresh)
        Me.RBExecute.Items.Add(Me.RibbonSeparator37)
        Me.RBExecute.Items.Add(Me.MenuFileAutoRun)
        Me.RBExecute.Items.Add(Me.MenuFileAutoRunPause)
        Me.RBExecute.Items.Add(Me.RibbonSeparator68)
        Me.RBExecute.Items.Add(Me.ToolButtonCreateLocalCube)
        Me.RBExecute.Text = "Execute"
        '
        'RibbonSeparator37
        '
        Me.RibbonSeparator37.ID = "RibbonSeparator37"
        '
        'MenuFileAutoRun
        '
        Me.MenuFileAutoRun.ID = "MenuFileAutoRun"
        Me.MenuFileAutoRun.SmallImage = CType(resources.GetObject("MenuFileAutoRun.SmallImage"), System.Drawing.Image)
        Me.MenuFileAutoRun.Text = "Auto Run"
        '
        'MenuFileAutoRunPause
        '
        Me.MenuFileAutoRunPause.ID = "MenuFileAutoRunPause"
        Me.MenuFileAutoRunPause.SmallImage = CType(resources.GetObject("MenuFileAutoRunPause.SmallImage"), System.Drawing.Image)
        Me.MenuFileAutoRunPause.Text = "Pause"
        '
        'RibbonSeparator68
        '
        Me.RibbonSeparator68.ID = "RibbonSeparator68"
        '
        'ToolButtonCreateLocalCube
        '
        Me.ToolButtonCreateLocalCube.ID = "ToolButtonCreateLocalCube"
        Me.ToolButtonCreateLocalCube.Text = "New Window"
        Me.ToolButtonCreateLocalCube.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RBDesignerCubeView
        '
        Me.RBDesignerCubeView.ID = "RBDesignerCubeView"
        Me.RBDesignerCubeView.Items.Add(Me.MenuTGSSelectedCubeView)
        Me.RBDesignerCubeView.Items.Add(Me.MenuTGSUseDimensionMeasureCompatibility)
        Me.RBDesignerCubeView.Items.Add(Me.MenuTGSManageCubeViews)
        Me.RBDesignerCubeView.Text = "Cube Views"
        '
        'MenuTGSSelectedCubeView
        '
        Me.MenuTGSSelectedCubeView.ID = "MenuTGSSelectedCubeView"
        Me.MenuTGSSelectedCubeView.SmallImage = CType(resources.GetObject("MenuTGSSelectedCubeView.SmallImage"), System.Drawing.Image)
        Me.MenuTGSSelectedCubeView.Text = "Menu"
        '
        'MenuTGSUseDimensionMeasureCompatibility
        '
        Me.MenuTGSUseDimensionMeasureCompatibility.ID = "MenuTGSUseDimensionMeasureCompatibility"
        Me.MenuTGSUseDimensionMeasureCompatibility.Text = "Use Dimension/Measure Compatibility"
        '
        'MenuTGSManageCubeViews
        '
        Me.MenuTGSManageCubeViews.ID = "MenuTGSManageCubeViews"
        Me.MenuTGSManageCubeViews.Text = "Manage Cube Views"
        '
        'RibbonGroupLocalCube
        '
        Me.RibbonGroupLocalCube.ID = "RibbonGroupLocalCube"
        Me.RibbonGroupLocalCube.Items.Add(Me.RBCLCube)
        Me.RibbonGroupLocalCube.Items.Add(Me.RBCLCubeEdit)
        Me.RibbonGroupLocalCube.Text = "Local cubes"
        '
        'RBCLCube
        '
        Me.RBCLCube.ID = "RBCLCube"
        Me.RBCLCube.Text = "Create Local Cube"
        '
        'RBCLCubeEdit
        '
        Me.RBCLCubeEdit.ID = "RBCLCubeEdit"
        Me.RBCLCubeEdit.Text = "Edit Local Cube"
        '
        'RBWindow1
        '
        Me.RBWindow1.ID = "RBWindow1"
        Me.RBWindow1.Items.Add(Me.rbtWorkspace1)
        Me.RBWindow1.Items.Add(Me.rbtRegisterd1)
        Me.RBWindow1.Items.Add(Me.rbtComment1)
        Me.RBWindow1.Text = "Window"
        '
        'rbtWorkspace1
        '
        Me.rbtWorkspace1.ID = "rbtWorkspace1"
        Me.rbtWorkspace1.Text = "Workspace"
        '
        'rbtRegisterd1
        '
        Me.rbtRegisterd1.ID = "rbtRegisterd1"
        Me.rbtRegisterd1.Text = "Registered"
        '
        'rbtComment1
        '
        Me.rbtComment1.ID = "rbtComment1"
        Me.rbtComment1.Text = "Comment"
        '
        'RTTable
        '
        Me.RTTable.Groups.Add(Me.RBTableView)
        Me.RTTable.Groups.Add(Me.RBTableOptions)
        Me.RTTable.Groups.Add(Me.RGTableAnalysis)
        Me.RTTable.Groups.Add(Me.RBTableEnumerate)
        Me.RTTable.Groups.Add(Me.RBTableSeFunctions)
        Me.RTTable.Groups.Add(Me.RBTableSettings)
        Me.RTTable.Groups.Add(Me.RBDesigner1)
        Me.RTTable.ID = "RTTable"
        Me.RTTable.Text = "Table"
        '
        'RBTableView
        '
        Me.RBTableView.ID = "RBTableView"
        Me.RBTableView.Items.Add(Me.ToolButtonTableDisplay)
        Me.RBTableView.Items.Add(Me.ToolButtonTableShowAs)
        Me.RBTableView.Text = "View"
        '
        'ToolButtonTableDisplay
        '
        Me.ToolButtonTableDisplay.ID = "ToolButtonTableDisplay"
        Me.ToolButtonTableDisplay.Items.Add(Me.RTGDisplay)
        Me.ToolButtonTableDisplay.Text = "Display"
        Me.ToolButtonTableDisplay.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RTGDisplay
        '
        Me.RTGDisplay.ID = "RTGDisplay"
        Me.RTGDisplay.Items.Add(Me.MenuTableDisplaySimple)
        Me.RTGDisplay.Items.Add(Me.MenuTableDisplayPartial)
        Me.RTGDisplay.Items.Add(Me.MenuTableDisplayFull)
        '
        'MenuTableDisplaySimple
        '
        Me.MenuTableDisplaySimple.ID = "MenuTableDisplaySimple"
        Me.MenuTableDisplaySimple.Text = "Simple"
        '
        'MenuTableDisplayPartial
        '
        Me.MenuTableDisplayPartial.ID = "MenuTableDisplayPartial"
        Me.MenuTableDisplayPartial.Pressed = True
        Me.MenuTableDisplayPartial.Text = "Partial"
        '
        'MenuTableDisplayFull
        '
        Me.MenuTableDisplayFull.ID = "MenuTableDisplayFull"
        Me.MenuTableDisplayFull.Text = "Full"
        '
        'ToolButtonTableShowAs
        '
        Me.ToolButtonTableShowAs.ID = "ToolButtonTableShowAs"
        Me.ToolButtonTableShowAs.Items.Add(Me.MenuTableResultsDisplayQueryResults)
        Me.ToolButtonTableShowAs.Items.Add(Me.MenuTableResultsDisplaySums)
        Me.ToolButtonTableShowAs.Items.Add(Me.MenuTableResultsDisplayPercentSeries)
        Me.ToolButtonTableShowAs.Items.Add(Me.MenuTableResultsDisplayPercentSet)
        Me.ToolButtonTableShowAs.Items.Add(Me.MenuTableResultsDisplayMaxMin)
        Me.ToolButtonTableShowAs.Items.Add(Me.MenuTableResultsDisplayDifference)
        Me.ToolButtonTableShowAs.Items.Add(Me.MenuTableResultsDisplayAverage)
        Me.ToolButtonTableShowAs.Items.Add(Me.MenuTableResultsDisplayRank)
        Me.ToolButtonTableShowAs.Items.Add(Me.MenuTableResultsDisplayDissapation)
        Me.ToolButtonTableShowAs.Items.Add(Me.MenuTableResultsDisplayNormalSubTotal)
        Me.ToolButtonTableShowAs.Text = "Show As"
        Me.ToolButtonTableShowAs.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'MenuTableResultsDisplayQueryResults
        '
        Me.MenuTableResultsDisplayQueryResults.ID = "MenuTableResultsDisplayQueryResults"
        Me.MenuTableResultsDisplayQueryResults.Text = "Normal"
        '
        'MenuTableResultsDisplaySums
        '
        Me.MenuTableResultsDisplaySums.ID = "MenuTableResultsDisplaySums"
        Me.MenuTableResultsDisplaySums.Items.Add(Me.MenuTableResultsDisplaySumsRight)
        Me.MenuTableResultsDisplaySums.Items.Add(Me.MenuTableResultsDisplaySumsBottom)
        Me.MenuTableResultsDisplaySums.Items.Add(Me.RibbonSeparator60)
        Me.MenuTableResultsDisplaySums.Items.Add(Me.MenuTableResultsDisplaySumsBoth)
        Me.MenuTableResultsDisplaySums.Text = "Sums"
        '
        'MenuTableResultsDisplaySumsRight
        '
        Me.MenuTableResultsDisplaySumsRight.ID = "MenuTableResultsDisplaySumsRight"
        Me.MenuTableResultsDisplaySumsRight.Text = "Right"
        '
        'MenuTableResultsDisplaySumsBottom
        '
        Me.MenuTableResultsDisplaySumsBottom.ID = "MenuTableResultsDisplaySumsBottom"
        Me.MenuTableResultsDisplaySumsBottom.Text = "Bottom"
        '
        'RibbonSeparator60
        '
        Me.RibbonSeparator60.ID = "RibbonSeparator60"
        '
        'MenuTableResultsDisplaySumsBoth
        '
        Me.MenuTableResultsDisplaySumsBoth.ID = "MenuTableResultsDisplaySumsBoth"
        Me.MenuTableResultsDisplaySumsBoth.Text = "Both"
        '
        'MenuTableResultsDisplayPercentSeries
        '
        Me.MenuTableResultsDisplayPercentSeries.ID = "MenuTableResultsDisplayPercentSeries"
        Me.MenuTableResultsDisplayPercentSeries.Text = "Percent In Series"
        '
        'MenuTableResultsDisplayPercentSet
        '
        Me.MenuTableResultsDisplayPercentSet.ID = "MenuTableResultsDisplayPercentSet"
        Me.MenuTableResultsDisplayPercentSet.Text = "PercentInSet"
        '
        'MenuTableResultsDisplayMaxMin
        '
        Me.MenuTableResultsDisplayMaxMin.ID = "MenuTableResultsDisplayMaxMin"
        Me.MenuTableResultsDisplayMaxMin.Text = "Max-Min"
        '
        'MenuTableResultsDisplayDifference
        '
        Me.MenuTableResultsDisplayDifference.ID = "MenuTableResultsDisplayDifference"
        Me.MenuTableResultsDisplayDifference.Text = "Difference"
        '
        'MenuTableResultsDisplayAverage
        '
        Me.MenuTableResultsDisplayAverage.ID = "MenuTableResultsDisplayAverage"
        Me.MenuTableResultsDisplayAverage.Text = "Average"
        '
        'MenuTableResultsDisplayRank
        '
        Me.MenuTableResultsDisplayRank.ID = "MenuTableResultsDisplayRank"
        Me.MenuTableResultsDisplayRank.Text = "Rank"
        '
        'MenuTableResultsDisplayDissapation
        '
        Me.MenuTableResultsDisplayDissapation.ID = "MenuTableResultsDisplayDissapation"
        Me.MenuTableResultsDisplayDissapation.SmallImage = CType(resources.GetObject("MenuTableResultsDisplayDissapation.SmallImage"), System.Drawing.Image)
        Me.MenuTableResultsDisplayDissapation.Text = "Dissapation"
        '
        'MenuTableResultsDisplayNormalSubTotal
        '
        Me.MenuTableResultsDisplayNormalSubTotal.ID = "MenuTableResultsDisplayNormalSubTotal"
        Me.MenuTableResultsDisplayNormalSubTotal.SmallImage = CType(resources.GetObject("MenuTableResultsDisplayNormalSubTotal.SmallImage"), System.Drawing.Image)
        Me.MenuTableResultsDisplayNormalSubTotal.Text = "SubTotals"
        '
        'RBTableOptions
        '
        Me.RBTableOptions.ID = "RBTableOptions"
        Me.RBTableOptions.Items.Add(Me.MenuTableSubtotals)
        Me.RBTableOptions.Items.Add(Me.MenuTableAddCubeDimensions)
        Me.RBTableOptions.Items.Add(Me.MenuTableChangeAxis)
        Me.RBTableOptions.Items.Add(Me.RibbonSeparator24)
        Me.RBTableOptions.Items.Add(Me.MenuTableFilter)
        Me.RBTableOptions.Items.Add(Me.MenuTableOrganizeMembers)
        Me.RBTableOptions.Text = "Options"
        '
        'MenuTableSubtotals
        '
        Me.MenuTableSubtotals.ID = "MenuTableSubtotals"
        Me.MenuTableSubtotals.Text = "Sub Totals"
        Me.MenuTableSubtotals.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        Me.MenuTableSubtotals.Visible = False
        '
        'MenuTableAddCubeDimensions
        '
        Me.MenuTableAddCubeDimensions.ID = "MenuTableAddCubeDimensions"
        Me.MenuTableAddCubeDimensions.Text = "Add Dimension"
        Me.MenuTableAddCubeDimensions.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'MenuTableChangeAxis
        '
        Me.MenuTableChangeAxis.ID = "MenuTableChangeAxis"
        Me.MenuTableChangeAxis.Text = "Change Axes"
        Me.MenuTableChangeAxis.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RibbonSeparator24
        '
        Me.RibbonSeparator24.ID = "RibbonSeparator24"
        '
        'MenuTableFilter
        '
        Me.MenuTableFilter.ID = "MenuTableFilter"
        Me.MenuTableFilter.Text = "Remove Members"
        Me.MenuTableFilter.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        Me.MenuTableFilter.Visible = False
        '
        'MenuTableOrganizeMembers
        '
        Me.MenuTableOrganizeMembers.ID = "MenuTableOrganizeMembers"
        Me.MenuTableOrganizeMembers.Text = "Organize Members"
        Me.MenuTableOrganizeMembers.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RGTableAnalysis
        '
        Me.RGTableAnalysis.ID = "RGTableAnalysis"
        Me.RGTableAnalysis.Items.Add(Me.MenuTableAnalysisShowMe)
        Me.RGTableAnalysis.Items.Add(Me.RibbonSeparator54)
        Me.RGTableAnalysis.Items.Add(Me.MenuTableAnalysisHowMany)
        Me.RGTableAnalysis.Items.Add(Me.RibbonSeparator53)
        Me.RGTableAnalysis.Items.Add(Me.RMAnalysisMore)
        Me.RGTableAnalysis.Text = "Analysis"
        '
        'MenuTableAnalysisShowMe
        '
        Me.MenuTableAnalysisShowMe.ID = "MenuTableAnalysisShowMe"
        Me.MenuTableAnalysisShowMe.Text = "Show Me"
        Me.MenuTableAnalysisShowMe.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RibbonSeparator54
        '
        Me.RibbonSeparator54.ID = "RibbonSeparator54"
        '
        'MenuTableAnalysisHowMany
        '
        Me.MenuTableAnalysisHowMany.ID = "MenuTableAnalysisHowMany"
        Me.MenuTableAnalysisHowMany.Text = "How Many"
        Me.MenuTableAnalysisHowMany.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RibbonSeparator53
        '
        Me.RibbonSeparator53.ID = "RibbonSeparator53"
        '
        'RMAnalysisMore
        '
        Me.RMAnalysisMore.ID = "RMAnalysisMore"
        Me.RMAnalysisMore.Items.Add(Me.RBAnalysisExceptions)
        Me.RMAnalysisMore.Items.Add(Me.RibbonSeparator58)
        Me.RMAnalysisMore.Items.Add(Me.RBAnalysisABC)
        Me.RMAnalysisMore.Items.Add(Me.RBAnalysisRange)
        Me.RMAnalysisMore.Items.Add(Me.RBAnalysisDistribution)
        Me.RMAnalysisMore.Text = "More"
        Me.RMAnalysisMore.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RBAnalysisExceptions
        '
        Me.RBAnalysisExceptions.ID = "RBAnalysisExceptions"
        Me.RBAnalysisExceptions.Text = "Define Exceptions"
        Me.RBAnalysisExceptions.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RibbonSeparator58
        '
        Me.RibbonSeparator58.ID = "RibbonSeparator58"
        '
        'RBAnalysisABC
        '
        Me.RBAnalysisABC.ID = "RBAnalysisABC"
        Me.RBAnalysisABC.Text = "ABC+ Analysis..."
        '
        'RBAnalysisRange
        '
        Me.RBAnalysisRange.ID = "RBAnalysisRange"
        Me.RBAnalysisRange.Text = "Range Analysis..."
        '
        'RBAnalysisDistribution
        '
        Me.RBAnalysisDistribution.ID = "RBAnalysisDistribution"
        Me.RBAnalysisDistribution.Text = "Distribution Analysis..."
        '
        'RBTableEnumerate
        '
        Me.RBTableEnumerate.ID = "RBTableEnumerate"
        Me.RBTableEnumerate.Items.Add(Me.RMEnumerate)
        Me.RBTableEnumerate.Text = "Enumerate"
        '
        'RMEnumerate
        '
        Me.RMEnumerate.ID = "RMEnumerate"
        Me.RMEnumerate.Items.Add(Me.ToolButtonTableEnumerateRow)
        Me.RMEnumerate.Items.Add(Me.ToolButtonTableEnumerateColumn)
        Me.RMEnumerate.Items.Add(Me.ToolButtonTableEnumerateBoth)
        Me.RMEnumerate.Text = "Axis"
        Me.RMEnumerate.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'ToolButtonTableEnumerateRow
        '
        Me.ToolButtonTableEnumerateRow.ID = "ToolButtonTableEnumerateRow"
        Me.ToolButtonTableEnumerateRow.Text = "Row"
        Me.ToolButtonTableEnumerateRow.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'ToolButtonTableEnumerateColumn
        '
        Me.ToolButtonTableEnumerateColumn.ID = "ToolButtonTableEnumerateColumn"
        Me.ToolButtonTableEnumerateColumn.Text = "Column"
        Me.ToolButtonTableEnumerateColumn.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'ToolButtonTableEnumerateBoth
        '
        Me.ToolButtonTableEnumerateBoth.ID = "ToolButtonTableEnumerateBoth"
        Me.ToolButtonTableEnumerateBoth.Text = "Both"
        Me.ToolButtonTableEnumerateBoth.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RBTableSeFunctions
        '
        Me.RBTableSeFunctions.ID = "RBTableSeFunctions"
        Me.RBTableSeFunctions.Items.Add(Me.ToolButtonTableFunctionRow)
        Me.RBTableSeFunctions.Items.Add(Me.ToolButtonTableFunctionColumn)
        Me.RBTableSeFunctions.Text = "Set Functions"
        '
        'ToolButtonTableFunctionRow
        '
        Me.ToolButtonTableFunctionRow.ID = "ToolButtonTableFunctionRow"
        Me.ToolButtonTableFunctionRow.Text = "Row"
        Me.ToolButtonTableFunctionRow.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'ToolButtonTableFunctionColumn
        '
        Me.ToolButtonTableFunctionColumn.ID = "ToolButtonTableFunctionColumn"
        Me.ToolButtonTableFunctionColumn.Text = "Column"
        Me.ToolButtonTableFunctionColumn.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RBTableSettings
        '
        Me.RBTableSettings.ID = "RBTableSettings"
        Me.RBTableSettings.Items.Add(Me.MenuViewTableSettings)
        Me.RBTableSettings.Items.Add(Me.RibbonSeparator48)
        Me.RBTableSettings.Items.Add(Me.MenuLoadTableSettings)
        Me.RBTableSettings.Items.Add(Me.RibbonSeparator65)
        Me.RBTableSettings.Items.Add(Me.rbtTableSettingsExtended)
        Me.RBTableSettings.Text = "Settings"
        '
        'MenuViewTableSettings
        '
        Me.MenuViewTableSettings.ID = "MenuViewTableSettings"
        Me.MenuViewTableSettings.Text = "Table Settings"
        Me.MenuViewTableSettings.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RibbonSeparator48
        '
        Me.RibbonSeparator48.ID = "RibbonSeparator48"
        '
        'MenuLoadTableSettings
        '
        Me.MenuLoadTableSettings.ID = "MenuLoadTableSettings"
        Me.MenuLoadTableSettings.Text = "Load Existing..."
        Me.MenuLoadTableSettings.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RibbonSeparator65
        '
        Me.RibbonSeparator65.ID = "RibbonSeparator65"
        '
        'rbtTableSettingsExtended
        '
        Me.rbtTableSettingsExtended.ID = "rbtTableSettingsExtended"
        Me.rbtTableSettingsExtended.Text = "Extended Table Settings"
        Me.rbtTableSettingsExtended.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RBDesigner1
        '
        Me.RBDesigner1.ID = "RBDesigner1"
        Me.RBDesigner1.Items.Add(Me.RBA)
        Me.RBDesigner1.Items.Add(Me.RBAA)
        Me.RBDesigner1.Items.Add(Me.RBAAA)
        Me.RBDesigner1.Text = "A"
        '
        'RBA
        '
        Me.RBA.ID = "RBA"
        Me.RBA.SmallImage = CType(resources.GetObject("RBA.SmallImage"), System.Drawing.Image)
        Me.RBA.Text = "A"
        '
        'RBAA
        '
        Me.RBAA.ID = "RBAA"
        Me.RBAA.SmallImage = CType(resources.GetObject("RBAA.SmallImage"), System.Drawing.Image)
        Me.RBAA.Text = "A"
        '
        'RBAAA
        '
        Me.RBAAA.ID = "RBAAA"
        Me.RBAAA.SmallImage = CType(resources.GetObject("RBAAA.SmallImage"), System.Drawing.Image)
        Me.RBAAA.Text = "A"
        '
        'RTGraph
        '
        Me.RTGraph.Groups.Add(Me.RBGraph)
        Me.RTGraph.Groups.Add(Me.RGGraphMeasure)
        Me.RTGraph.Groups.Add(Me.MenuGraph2DType)
        Me.RTGraph.Groups.Add(Me.RGGraphSettings)
        Me.RTGraph.Groups.Add(Me.RGGraphSchema)
        Me.RTGraph.ID = "RTGraph"
        Me.RTGraph.Text = "Graph"
        '
        'RBGraph
        '
        Me.RBGraph.ID = "RBGraph"
        Me.RBGraph.Items.Add(Me.MenuGraph2DDisplay)
        Me.RBGraph.Text = "View"
        '
        'RGGraphMeasure
        '
        Me.RGGraphMeasure.ID = "RGGraphMeasure"
        Me.RGGraphMeasure.Items.Add(Me.MenuGraph2DSelectedMeasure)
        Me.RGGraphMeasure.Text = "Measure"
        '
        'MenuGraph2DSelectedMeasure
        '
        Me.MenuGraph2DSelectedMeasure.ID = "MenuGraph2DSelectedMeasure"
        Me.MenuGraph2DSelectedMeasure.Text = "Selected Measure"
        Me.MenuGraph2DSelectedMeasure.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RGGraphSettings
        '
        Me.RGGraphSettings.ID = "RGGraphSettings"
        Me.RGGraphSettings.Items.Add(Me.MenuGraph2DSettings)
        Me.RGGraphSettings.Items.Add(Me.RibbonSeparator25)
        Me.RGGraphSettings.Items.Add(Me.MenuGraph2DLoadSettings)
        Me.RGGraphSettings.Items.Add(Me.RibbonSeparator49)
        Me.RGGraphSettings.Items.Add(Me.MenuGraph2DReset)
        Me.RGGraphSettings.Text = "Settings"
        '
        'MenuGraph2DSettings
        '
        Me.MenuGraph2DSettings.ID = "MenuGraph2DSettings"
        Me.MenuGraph2DSettings.Items.Add(Me.MenuGraph2DShowLegends)
        Me.MenuGraph2DSettings.Items.Add(Me.RibbonSeparator28)
        Me.MenuGraph2DSettings.Items.Add(Me.MenuGraph2DShowGridLinesX)
        Me.MenuGraph2DSettings.Items.Add(Me.MenuGraph2DShowGridLinesY)
        Me.MenuGraph2DSettings.Items.Add(Me.MenuGraph2DShowPointLabels)
        Me.MenuGraph2DSettings.Items.Add(Me.MenuGraph2DShowOutline)
        Me.MenuGraph2DSettings.Items.Add(Me.MenuGraph2DShowStacked)
        Me.MenuGraph2DSettings.Items.Add(Me.MenuGraph2DShowInverted)
        Me.MenuGraph2DSettings.Items.Add(Me.MenuGraph2DShow3D)
        Me.MenuGraph2DSettings.Items.Add(Me.RibbonSeparator29)
        Me.MenuGraph2DSettings.Items.Add(Me.MenuGraph2DShowAxisX)
        Me.MenuGraph2DSettings.Items.Add(Me.MenuGraph2DShowAxisY)
        Me.MenuGraph2DSettings.Items.Add(Me.RibbonSeparator30)
        Me.MenuGraph2DSettings.Items.Add(Me.MenuGraph2DShowAxisXReversed)
        Me.MenuGraph2DSettings.Items.Add(Me.MenuGraph2DShowAxisYReversed)
        Me.MenuGraph2DSettings.Items.Add(Me.RibbonSeparator55)
        Me.MenuGraph2DSettings.Items.Add(Me.MenuGraph2DShowDataValues)
        Me.MenuGraph2DSettings.Items.Add(Me.RibbonSeparator61)
        Me.MenuGraph2DSettings.Items.Add(Me.MenuGraph2DSettings1)
        Me.MenuGraph2DSettings.Text = "Settings"
        Me.MenuGraph2DSettings.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'MenuGraph2DShowLegends
        '
        Me.MenuGraph2DShowLegends.ID = "MenuGraph2DShowLegends"
        Me.MenuGraph2DShowLegends.Text = "Show Legends"
        '
        'RibbonSeparator28
        '
        Me.RibbonSeparator28.ID = "RibbonSeparator28"
        '
        'MenuGraph2DShowGridLinesX
        '
        Me.MenuGraph2DShowGridLinesX.ID = "MenuGraph2DShowGridLinesX"
        Me.MenuGraph2DShowGridLinesX.Text = "Show X-Axis Grid Lines"
        '
        'MenuGraph2DShowGridLinesY
        '
        Me.MenuGraph2DShowGridLinesY.ID = "MenuGraph2DShowGridLinesY"
        Me.MenuGraph2DShowGridLinesY.Text = "Show Y-Axis Grid Lines"
        '
        'MenuGraph2DShowPointLabels
        '
        Me.MenuGraph2DShowPointLabels.ID = "MenuGraph2DShowPointLabels"
        Me.MenuGraph2DShowPointLabels.Text = "Show Point Labels"
        '
        'MenuGraph2DShowOutline
        '
        Me.MenuGraph2DShowOutline.ID = "MenuGraph2DShowOutline"
        Me.MenuGraph2DShowOutline.Text = "Show Outline"
        '
        'MenuGraph2DShowStacked
        '
        Me.MenuGraph2DShowStacked.ID = "MenuGraph2DShowStacked"
        Me.MenuGraph2DShowStacked.Text = "Show Stacked"
        '
        'MenuGraph2DShowInverted
        '
        Me.MenuGraph2DShowInverted.ID = "MenuGraph2DShowInverted"
        Me.MenuGraph2DShowInverted.Text = "Show Inverted"
        '
        'MenuGraph2DShow3D
        '
        Me.MenuGraph2DShow3D.ID = "MenuGraph2DShow3D"
        Me.MenuGraph2DShow3D.Text = "Show 3D"
        '
        'RibbonSeparator29
        '
        Me.RibbonSeparator29.ID = "RibbonSeparator29"
        '
        'MenuGraph2DShowAxisX
        '
        Me.MenuGraph2DShowAxisX.ID = "MenuGraph2DShowAxisX"
        Me.MenuGraph2DShowAxisX.Text = "Show X-Axis"
        '
        'MenuGraph2DShowAxisY
        '
        Me.MenuGraph2DShowAxisY.ID = "MenuGraph2DShowAxisY"
        Me.MenuGraph2DShowAxisY.Text = "Show Y-Axis"
        '
        'RibbonSeparator30
        '
        Me.RibbonSeparator30.ID = "RibbonSeparator30"
        '
        'MenuGraph2DShowAxisXReversed
        '
        Me.MenuGraph2DShowAxisXReversed.ID = "MenuGraph2DShowAxisXReversed"
        Me.MenuGraph2DShowAxisXReversed.Text = "Show X-Axis Reversed"
        '
        'MenuGraph2DShowAxisYReversed
        '
        Me.MenuGraph2DShowAxisYReversed.ID = "MenuGraph2DShowAxisYReversed"
        Me.MenuGraph2DShowAxisYReversed.Text = "Show Y-Axis Reversed"
        '
        'RibbonSeparator55
        '
        Me.RibbonSeparator55.ID = "RibbonSeparator55"
        '
        'MenuGraph2DShowDataValues
        '
        Me.MenuGraph2DShowDataValues.ID = "MenuGraph2DShowDataValues"
        Me.MenuGraph2DShowDataValues.Text = "Show Data Values"
        '
        'RibbonSeparator61
        '
        Me.RibbonSeparator61.ID = "RibbonSeparator61"
        '
        'MenuGraph2DSettings1
        '
        Me.MenuGraph2DSettings1.ID = "MenuGraph2DSettings1"
        Me.MenuGraph2DSettings1.Text = "Graph Settings"
        '
        'RibbonSeparator25
        '
        Me.RibbonSeparator25.ID = "RibbonSeparator25"
        '
        'MenuGraph2DLoadSettings
        '
        Me.MenuGraph2DLoadSettings.ID = "MenuGraph2DLoadSettings"
        Me.MenuGraph2DLoadSettings.Text = "Load Existing..."
        Me.MenuGraph2DLoadSettings.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RibbonSeparator49
        '
        Me.RibbonSeparator49.ID = "RibbonSeparator49"
        '
        'MenuGraph2DReset
        '
        Me.MenuGraph2DReset.ID = "MenuGraph2DReset"
        Me.MenuGraph2DReset.Text = "Reset"
        Me.MenuGraph2DReset.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RGGraphSchema
        '
        Me.RGGraphSchema.ID = "RGGraphSchema"
        Me.RGGraphSchema.Items.Add(Me.MenuGraph2DSchema)
        Me.RGGraphSchema.Text = "Schema"
        '
        'MenuGraph2DSchema
        '
        Me.MenuGraph2DSchema.ID = "MenuGraph2DSchema"
        Me.MenuGraph2DSchema.Text = "Change Schema"
        Me.MenuGraph2DSchema.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RTDashboard
        '
        Me.RTDashboard.Groups.Add(Me.RBDAMode)
        Me.RTDashboard.Groups.Add(Me.RBDashboard)
        Me.RTDashboard.ID = "RTDashboard"
        Me.RTDashboard.Text = "Dashboard"
        '
        'RBDAMode
        '
        Me.RBDAMode.ID = "RBDAMode"
        Me.RBDAMode.Items.Add(Me.MenuDashboardDAmode)
        Me.RBDAMode.Text = "DA mode"
        '
        'MenuDashboardDAmode
        '
        Me.MenuDashboardDAmode.ID = "MenuDashboardDAmode"
        Me.MenuDashboardDAmode.Text = "DA mode"
        Me.MenuDashboardDAmode.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        Me.MenuDashboardDAmode.ToolTip = "Switch DA mode ON/OFF"
        '
        'RBDashboard
        '
        Me.RBDashboard.ID = "RBDashboard"
        Me.RBDashboard.Items.Add(Me.MenuWindowsAddGroup)
        Me.RBDashboard.Items.Add(Me.MenuWindowsRemoveGroup)
        Me.RBDashboard.Items.Add(Me.RibbonSeparator43)
        Me.RBDashboard.Items.Add(Me.MenuWindowsAddPanel)
        Me.RBDashboard.Items.Add(Me.MenuWindowsRemovePanel)
        Me.RBDashboard.Items.Add(Me.RibbonSeparator44)
        Me.RBDashboard.Items.Add(Me.ToolButtonDashBoardChange)
        Me.RBDashboard.Text = "Dashboard"
        '
        'MenuWindowsAddGroup
        '
        Me.MenuWindowsAddGroup.ID = "MenuWindowsAddGroup"
        Me.MenuWindowsAddGroup.Text = "Add Group"
        Me.MenuWindowsAddGroup.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'MenuWindowsRemoveGroup
        '
        Me.MenuWindowsRemoveGroup.ID = "MenuWindowsRemoveGroup"
        Me.MenuWindowsRemoveGroup.Text = "Remove Group"
        Me.MenuWindowsRemoveGroup.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RibbonSeparator43
        '
        Me.RibbonSeparator43.ID = "RibbonSeparator43"
        '
        'MenuWindowsAddPanel
        '
        Me.MenuWindowsAddPanel.ID = "MenuWindowsAddPanel"
        Me.MenuWindowsAddPanel.Text = "Add Panel"
        Me.MenuWindowsAddPanel.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'MenuWindowsRemovePanel
        '
        Me.MenuWindowsRemovePanel.ID = "MenuWindowsRemovePanel"
        Me.MenuWindowsRemovePanel.Text = "Remove Panel"
        Me.MenuWindowsRemovePanel.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RibbonSeparator44
        '
        Me.RibbonSeparator44.ID = "RibbonSeparator44"
        '
        'ToolButtonDashBoardChange
        '
        Me.ToolButtonDashBoardChange.ID = "ToolButtonDashBoardChange"
        Me.ToolButtonDashBoardChange.Text = "Change Orientation"
        Me.ToolButtonDashBoardChange.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RTMeasures
        '
        Me.RTMeasures.Groups.Add(Me.RibbonGroup1)
        Me.RTMeasures.ID = "RTMeasures"
        Me.RTMeasures.Text = "Minigraph"
        '
        'RibbonGroup1
        '
        Me.RibbonGroup1.ID = "RibbonGroup1"
        Me.RibbonGroup1.Items.Add(Me.rbtNormalView)
        Me.RibbonGroup1.Items.Add(Me.rbtMGLoadDefaults)
        Me.RibbonGroup1.Text = My.Resources.CubePlayerLocalization.TAB_PAGE_MEASURE_DIMENSION
        '
        'rbtNormalView
        '
        Me.rbtNormalView.ID = "rbtNormalView"
        Me.rbtNormalView.Text = "Reset to normal view"
        Me.rbtNormalView.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'rbtMGLoadDefaults
        '
        Me.rbtMGLoadDefaults.ID = "rbtMGLoadDefaults"
        Me.rbtMGLoadDefaults.Text = "Use defaults"
        '
        'CPStatusBar
        '
        Me.CPStatusBar.LeftPaneItems.Add(Me.SBPanelStatus)
        Me.CPStatusBar.LeftPaneItems.Add(Me.RibbonSeparator14)
        Me.CPStatusBar.LeftPaneItems.Add(Me.SBPanelProgressBar)
        Me.CPStatusBar.LeftPaneItems.Add(Me.RibbonSeparator18)
        Me.CPStatusBar.LeftPaneItems.Add(Me.SBPanelProgress)
        Me.CPStatusBar.LeftPaneItems.Add(Me.RibbonSeparator15)
        Me.CPStatusBar.LeftPaneItems.Add(Me.SBPanelServer)
        Me.CPStatusBar.LeftPaneItems.Add(Me.RibbonSeparator16)
        Me.CPStatusBar.LeftPaneItems.Add(Me.SBPanelDatabase)
        Me.CPStatusBar.LeftPaneItems.Add(Me.RibbonSeparator17)
        Me.CPStatusBar.LeftPaneItems.Add(Me.SBPanelCube)
        Me.CPStatusBar.LeftPaneItems.Add(Me.RibbonSeparator71)
        Me.CPStatusBar.LeftPaneItems.Add(Me.SBPanelSpacer)
        Me.CPStatusBar.LeftPaneItems.Add(Me.RibbonSeparator72)
        Me.CPStatusBar.LeftPaneItems.Add(Me.SBPanelValue)
        Me.CPStatusBar.Name = "CPStatusBar"
        Me.CPStatusBar.RightPaneItems.Add(Me.SBPanelFilter)
        Me.CPStatusBar.RightPaneWidth = 100
        '
        'SBPanelStatus
        '
        Me.SBPanelStatus.ID = "SBPanelStatus"
        Me.SBPanelStatus.Text = "Ready"
        '
        'RibbonSeparator14
        '
        Me.RibbonSeparator14.ID = "RibbonSeparator14"
        '
        'SBPanelProgressBar
        '
        Me.SBPanelProgressBar.ID = "SBPanelProgressBar"
        '
        'RibbonSeparator18
        '
        Me.RibbonSeparator18.ID = "RibbonSeparator18"
        '
        'SBPanelProgress
        '
        Me.SBPanelProgress.ID = "SBPanelProgress"
        '
        'RibbonSeparator15
        '
        Me.RibbonSeparator15.ID = "RibbonSeparator15"
        '
        'SBPanelServer
        '
        Me.SBPanelServer.ID = "SBPanelServer"
        Me.SBPanelServer.Text = "(server)"
        Me.SBPanelServer.ToolTip = "Server"
        '
        'RibbonSeparator16
        '
        Me.RibbonSeparator16.ID = "RibbonSeparator16"
        '
        'SBPanelDatabase
        '
        Me.SBPanelDatabase.ID = "SBPanelDatabase"
        Me.SBPanelDatabase.Text = "(database)"
        Me.SBPanelDatabase.ToolTip = "Database"
        '
        'RibbonSeparator17
        '
        Me.RibbonSeparator17.ID = "RibbonSeparator17"
        '
        'SBPanelCube
        '
        Me.SBPanelCube.ID = "SBPanelCube"
        Me.SBPanelCube.Text = "(cube)"
        Me.SBPanelCube.ToolTip = "Cube"
        '
        'SBPanelFilter
        '
        Me.SBPanelFilter.ID = "SBPanelFilter"
        '
        'DockingManager
        '
        Me.DockingManager.ActiveAutoHideContent = Nothing
        Me.DockingManager.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.DockingManager.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DockingManager.DockBottomPortion = 0.2
        Me.DockingManager.DockLeftPortion = 0.2
        Me.DockingManager.DockRightPortion = 0.2
        Me.DockingManager.DockTopPortion = 0.2
        Me.DockingManager.DocumentStyle = GarroTix.DockingManager.DocumentStyle.DockingWindow
        Me.DockingManager.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.DockingManager.Location = New System.Drawing.Point(0, 140)
        Me.DockingManager.Name = "DockingManager"
        Me.DockingManager.ShowDocumentIcon = True
        Me.DockingManager.Size = New System.Drawing.Size(1006, 551)
        Me.DockingManager.Skins = GarroTix.DockingManager.Skins.Office2003
        Me.DockingManager.TabIndex = 12
        '
        'ImageList32
        '
        Me.ImageList32.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList32.ImageSize = New System.Drawing.Size(32, 32)
        Me.ImageList32.TransparentColor = System.Drawing.Color.Transparent
        '
        'RibbonSeparator71
        '
        Me.RibbonSeparator71.ID = "RibbonSeparator71"
        '
        'SBPanelSpacer
        '
        Me.SBPanelSpacer.ID = "SBPanelSpacer"
        Me.SBPanelSpacer.Text = "          "
        '
        'RibbonSeparator72
        '
        Me.RibbonSeparator72.ID = "RibbonSeparator72"
        '
        'SBPanelValue
        '
        Me.SBPanelValue.ID = "SBPanelValue"
        Me.SBPanelValue.Text = "Value : 123.456.789,00"
        '
        'FormMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(1006, 713)
        Me.Controls.Add(Me.DockingManager)
        Me.Controls.Add(Me.CPStatusBar)
        Me.Controls.Add(Me.CPRibbon)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "FormMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        CType(Me.CPRibbon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CPStatusBar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
