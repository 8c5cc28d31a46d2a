' Declares part of the cube viewer's main window, a ribbon form built on an ADOMD main-form base
' that also implements the localization, application and particle interfaces. The constructor runs
' the base constructor and the designer setup first. It then creates the document manager and
' command dispatcher and hooks the Shown event, in that order. The remaining members are Friend
' WithEvents fields for ribbon tabs, groups, menus, buttons and separators. Any handler declared
' with a Handles clause on one of these fields binds to whatever control is assigned to it, and
' moves to a new control if the field is reassigned.
#Region "Imports"

Imports System.Windows.Forms
Imports System.ComponentModel
Imports GarroTix.Forms.MSOlap80
Imports GarroTix.Connectors.MSOlap80.Adomd
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.UserControls.MSOlap80.Adomd
Imports GarroTix.Forms.SimpleDialogs
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Common.Tooltips
Imports GarroTix.Common.ErrorInfo
Imports GarroTix.Security.Objects
Imports GarroTix.Common.Licensing
Imports GarroTix.Browser.DockingManager.MSOlap80
Imports GarroTix.Common.Interoperability
Imports GarroTix.Orion.Core
Imports GarroTix.Orion.Applications
Imports GarroTix.Orion.Entities
Imports GarroTix.Orion.Workspace.Panels
Imports GarroTix.Orion.Workspace

Imports GarroTix.Controls.ControlBase
Imports GarroTix.Orion
Imports System.Reflection.Assembly
#End Region

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
    Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization, GarroTix.Orion.Applications.IApplication, GarroTix.Orion.Core.IParticle

    ''' <summary>
    ''' Builds the window's controls and the document manager and command dispatcher that
    ''' StartUpSequence and the save commands use. The window sees its shortcut keys before the
    ''' focused control (FormMain_KeyDown).
    ''' </summary>
    Public Sub New()
        ' The base form must be fully constructed before InitializeComponent adds controls to it,
        ' and VB requires an explicit MyBase.New to be the first statement of the constructor.
        MyBase.New()
        InitializeComponent()
        KeyPreview = True
        docManager = New GarroTix.Utility.Management.DocumentManager()
        cmdDispatcher = New GarroTix.Utility.Management.CommandDispatcher()
        ' Mono with no window manager never activates the window, so the first activation's
        ' restore of the saved skin, language and ribbon state also runs when it is first shown.
        AddHandler Shown, AddressOf OnMeActivated
    End Sub

#Region "Menus and toolbars"

#Region "Menu declaration"
#Region "E. Document Generator menu"
    ''' <summary>
    ''' These import entries are plain RibbonButtons, so each click raises a single Click event and
    ''' there is no pressed state to track.
    ''' </summary>
    Friend WithEvents MenuFileImportABCLocal As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuFileImportDashBoardMaster As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuFileImportDynamicDocumentMaster As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuFileImportStaticReportMaster As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuFileImportDesignerMaster As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuFileImportABCMaster As C1.Win.C1Ribbon.RibbonButton

    ''' <summary>
    ''' This group holds the two generator dropdowns below. A RibbonMenu opens its list of items
    ''' instead of running a command of its own.
    ''' </summary>
    Friend WithEvents RBGenerator As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents ToolButtonDocumentGenerator As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents ToolButtonStaticReportGenerator As C1.Win.C1Ribbon.RibbonMenu
#End Region

#Region "F1. Language menu"
    ''' <summary>
    ''' The language entries are toggle buttons, so each keeps a Pressed state that can mark the
    ''' active language. Nothing declared here makes them mutually exclusive.
    ''' </summary>
    Friend WithEvents MenuLocalization As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents MenuLocalizationEnglish As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents MenuLocalizationCroatian As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents MenuLocalizationFrench As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents MenuLocalizationGerman As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents MenuLocalizationSpanish As C1.Win.C1Ribbon.RibbonToggleButton
#End Region

    Friend WithEvents RibbonSeparator26 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RBHome As C1.Win.C1Ribbon.RibbonGroup
    ''' <summary>
    ''' Each generator has a group of add-to entries, with separate entries for the whole document
    ''' and for panels.
    ''' </summary>
    Friend WithEvents MenuAddtoDocumentGenerator As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuAddDocumenttoDocumentGenerator As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuAddPanelstoDocumentGenerator As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuAddtoStaticReportGenerator As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuAddDocumenttoStaticReportGenerator As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuAddPanelstoStaticReportGenerator As C1.Win.C1Ribbon.RibbonButton
#End Region

#Region "B. Edit menu"
    ''' <summary>
    ''' Declaring these fields does not place any group on this tab. The tab layout is set where the
    ''' controls are created and configured.
    ''' </summary>
    Friend WithEvents RTEdit As C1.Win.C1Ribbon.RibbonTab
#Region "Go"
    Friend WithEvents MenuEditGoto As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents MenuEditGotoFirst As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuEditUndo As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuEditRedo As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuEditGotoLast As C1.Win.C1Ribbon.RibbonButton
#End Region
#Region "Clipboard"
    Friend WithEvents RBClipboard As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents MenuEditPaste As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuEditCut As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuEditCopy As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator36 As C1.Win.C1Ribbon.RibbonSeparator
    ''' <summary>
    ''' Copying the grid and copying the graph are commands separate from the generic Copy above,
    ''' and a separator sets them apart.
    ''' </summary>
    Friend WithEvents MenuEditCopyGridToClipboard As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuEditCopyGraphToClipboard As C1.Win.C1Ribbon.RibbonButton
#End Region
#Region "Edit"
    Friend WithEvents RBEditing As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents MenuEditFind As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuEditReplace As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuEditRename As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuEditDelete As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents MenuEditRefresh As C1.Win.C1Ribbon.RibbonButton
#End Region
#End Region

#Region "C. Designer menu"
    Friend WithEvents RBDesigner As C1.Win.C1Ribbon.RibbonGroup
    ''' <summary>
    ''' TGS is a dropdown whose Clear entry is itself a submenu. Its NonEmptyCrossJoin entry is a
    ''' toggle, so that option keeps an on or off state between clicks.
    ''' </summary>
    Friend WithEvents MenuTGS As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents MenuTGSClear As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents MenuTGSNonEmptyCrossJoin As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RibbonSeparator38 As C1.Win.C1Ribbon.RibbonSeparator
#End Region

#End Region
End Class
End Namespace
