' Runs the main window's one-time startup and hosts the extension plug-ins. StartUpSequence picks
' a splash image from the licence edition and version, prepares icons, menus and toolbars while
' updating the splash text, then configures the solution client from the designer settings, sets
' up local repositories, recovers a saved workspace, creates per-user folders and initialises the
' start page, menus and toolbars. At the end it loads every DLL in the Extensions folder next to
' the executable: Extensions_Load creates each IExtension type, Extensions_Initialize gives each
' one a ribbon group, and each button's Tag carries the command that Extensions_ButtonClick passes
' to Extensions_Execute. A licence rejection only sets ForceExit during the splash choice; the
' exit itself happens after the splash has closed.
Imports System.IO
Imports System.Runtime.InteropServices
Imports C1.Win.C1Ribbon
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Common.AlphaImageList
Imports GarroTix.Common.Folders
Imports GarroTix.Common.Str
Imports GarroTix.Common.SystemIO
Imports GarroTix.CP3.Expressions
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.XML
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Louise
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp
Imports GarroTix.Reporting.Services
Imports GarroTix.Utility.Management
Imports GarroTix.Utility.Recovery
Imports GarroTix.Utility.Runtime
Imports GarroTix.Windows
Imports C1.C1Excel
Imports C1.Win.C1FlexGrid
Imports GarroTix.CubePlayer.Viewer.WorkspaceView
Imports GarroTix.CubePlayer.Client.CPV1
Imports GarroTix.CubePlayer.Client.CPV2
Imports GarroTix.CubePlayer.Client.TOOLS
Imports GarroTix.CubePlayer.Viewer.RtFunctions
Imports System.Reflection
Imports System.DirectoryServices
Imports GarroTix.Client.MSOlap80.CP.ConnViews
Imports GarroTix.Client.MSOlap80.CP
Imports GarroTix.Common.WinformsExtender
Imports GarroTix.Common.Licensing
Imports System.Data.SqlClient
Imports GarroTix.Common.TimeStampExtender
Imports GarroTix.Client.MSOlap80.CP.ColumnSets
Imports GarroTix.CubePlayer.Viewer.PrinoUpdate

Imports GarroTix.Orion.Applications

Imports GarroTix.Orion.Core

Imports GarroTix.Orion.Extensions

Imports GarroTix.Orion.Forms

Imports GarroTix.Orion.Common

Imports GarroTix.Orion.Errors

Imports GarroTix.Common.ErrorInfo

Imports CubesPlayer


Namespace GarroTix.CubePlayer.Viewer

Partial Public Class FormMain
    Inherits MainFormBase
    Implements ILocalization, IApplication, IParticle

#Region "Class Members"

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Ribbon tab that holds one group per accepted extension; Extensions_Initialize adds it to
    ''' CPRibbon only when at least one extension was loaded, so without extensions no empty tab
    ''' appears.
    ''' </summary>
    Public RTExtensions As New C1.Win.C1Ribbon.RibbonTab With {.ID = "RTExtensions", .Text = "Extensions"}
#End Region

    ''' <summary>
    ''' Nothing until StartUpSequence creates it; the repository, tooltip and graph colour steps run
    ''' after that point and depend on it.
    ''' </summary>
    Private mvarCPConfiguration As CPConfiguration

    ''' <summary>
    ''' Built with MainForm's product edition, then filled field by field from the designer settings
    ''' during startup.
    ''' </summary>
    Private mvarSolutionClient As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Client

    ''' <summary>
    ''' False for the whole startup and set True only after all initialisation steps have run.
    ''' </summary>
    Private mvarFirstPass As Boolean
    ''' <summary>
    ''' Holds the command-line arguments handed to StartUpSequence, stored only at its end.
    ''' </summary>
    Private mvarCmdArgs() As String

    ''' <summary>
    ''' Stays Nothing if the ReportClient constructor throws, because that exception is swallowed.
    ''' </summary>
    Private mvarReportClient As ReportClient


#Region "Class Startup & Tools"
    ''' <summary>
    ''' Set together with ForceExit when a licence version is rejected during the splash selection.
    ''' </summary>
    Public ShutDownNOMessage As Boolean
    ''' <summary>
    ''' Reset to NothingToRecover on each startup; it becomes Done when a recovered workspace is
    ''' registered or when InitailiseDockingContents returns True.
    ''' </summary>
    Private wsRecovery As WorkspaceRecovery


    ''' <summary>
    ''' Cleared once StartUpSequence has finished loading extensions, just before the splash closes.
    ''' </summary>
    Public IsItStartUpSequence As Boolean
    ''' <summary>
    ''' Created from the bitmap chosen by licence; its InfoText is updated as steps complete, and it
    ''' is closed before any forced exit runs.
    ''' </summary>
    Public mySplashScreen As SplashScreen

#End Region

    ''' <summary>
    ''' Same designer value (SX1) that is also given to the solution client, so the form and the
    ''' client agree.
    ''' </summary>
    Private UserSelectedLicenseMod As String


    ''' <summary>
    ''' Set when the licence version is rejected, so the start page is not saved during the forced
    ''' exit.
    ''' </summary>
    Private SkipSavingStartPage As Boolean

    ''' <summary>
    ''' If still Nothing at startup it is filled and assigned to the localization resources'
    ''' Culture, so later resource strings follow it; a culture set before startup is kept.
    ''' </summary>
    Friend mvarCulture As System.Globalization.CultureInfo

#End Region


#Region "New Extension features"

#End Region


#Region "Startup sequence"
    ''' <summary>
    ''' Order matters: MainForm is set first because the solution client constructor and the
    ''' recovery step read MainForm.ProductEdition and MainForm.SolutionClient, and
    ''' mvarCPConfiguration must exist before repositories and tooltips are read from it.
    ''' </summary>
    Public Sub StartUpSequence(ByVal MyCmdArgs() As String)

        ' Assigned before anything else, since later steps reach this form through MainForm.
        MainForm = Me

        docManager.ParentWindow = Me

        mvarFirstPass = False

        Me.Cursor = Cursors.AppStarting
        ' Every run starts with nothing recovered; later steps may raise it to Done.
        wsRecovery = WorkspaceRecovery.NothingToRecover

        '#Region ".. Splash Screen"

        Dim myAssembly As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
        Dim splashImage As Drawing.Bitmap
        Dim fs As Stream


        ' A trial licence always gets the trial image, whatever the edition; otherwise the edition
        ' and version choose it.
        If Me.IsTrialLicence Then
            fs = myAssembly.GetManifestResourceStream("CubePlayerLogo_Trial.jpg")
        Else
            Select Case Me.ProductEdition
                Case License.ProductLevelEnum.Professional

                    ' Versions beginning with 2.701 or 2.702 are refused for this edition: the
                    ' user is told, saving the start page is skipped and ForceExit is set, but
                    ' startup keeps running with the trial image and the exit only happens at the
                    ' very end. For example "2.7021" is refused, "2.7031" gets the second image
                    ' and exactly "2.5" gets the third.
                    If Me.ProductVer.StartsWith("2.701") Or Me.ProductVer.StartsWith("2.702") Then

                        MessageBox.Show(My.Resources.CubePlayerLocalization.Z00156_NOTVALID_LIC_0 & "." & vbCrLf & vbCrLf & ">> " & ProductVer.ToString & vbCrLf & vbCrLf & My.Resources.CubePlayerLocalization.Z00156_NOTVALID_LIC_1 & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Stop)

                        Me.SkipSavingStartPage = True

                        Me.ShutDownNOMessage = True
                        Me.ForceExit = True

                        fs = myAssembly.GetManifestResourceStream("CubePlayerLogo_Trial.jpg")
                    ElseIf Me.ProductVer.StartsWith("2.700") Or Me.ProductVer.StartsWith("2.703") Then
                        fs = myAssembly.GetManifestResourceStream("CubePlayerLogo_Professional27_Mamba.jpg")
                    ElseIf Me.ProductVer = "2.5" Then
                        fs = myAssembly.GetManifestResourceStream("CubePlayerLogo_Professional25.jpg")

                    Else
                        fs = myAssembly.GetManifestResourceStream("CubePlayerLogo_Professional.jpg")
                    End If

                Case License.ProductLevelEnum.Standard

                    ' Same refusal rule as the Professional branch, with the Standard images.
                    If Me.ProductVer.StartsWith("2.701") Or Me.ProductVer.StartsWith("2.702") Then
                        MessageBox.Show(My.Resources.CubePlayerLocalization.Z00156_NOTVALID_LIC_0 & "." & vbCrLf & vbCrLf & ">> " & ProductVer.ToString & vbCrLf & vbCrLf & My.Resources.CubePlayerLocalization.Z00156_NOTVALID_LIC_1 & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Stop)

                        Me.SkipSavingStartPage = True

                        Me.ShutDownNOMessage = True
                        Me.ForceExit = True

                        fs = myAssembly.GetManifestResourceStream("CubePlayerLogo_Trial.jpg")
                    ElseIf Me.ProductVer.StartsWith("2.700") Or Me.ProductVer.StartsWith("2.703") Then
                        fs = myAssembly.GetManifestResourceStream("CubePlayerLogo_Standard27_Mamba.jpg")
                    ElseIf Me.ProductVer = "2.5" Then
                        fs = myAssembly.GetManifestResourceStream("CubePlayerLogo_Standard25.jpg")

                    Else
                        fs = myAssembly.GetManifestResourceStream("CubePlayerLogo_Standard.jpg")
                    End If

                Case License.ProductLevelEnum.ExpressEdition
                    ' Every Express branch loads the same image, whatever the version.
                    If Me.ProductVer = "2.6" Or Me.ProductVer.StartsWith("2.7") Then
                        fs = myAssembly.GetManifestResourceStream("CubePlayerLogo_Express20.jpg")
                    ElseIf Me.ProductVer = "2.5" Then
                        fs = myAssembly.GetManifestResourceStream("CubePlayerLogo_Express20.jpg")

                    Else
                        fs = myAssembly.GetManifestResourceStream("CubePlayerLogo_Express20.jpg")
                    End If

                ' Covers every edition other than Professional, Standard and Express; unlike those
                ' branches it also has an exact "2.6" case.
                Case Else
                    If Me.ProductVer.StartsWith("2.701") Or Me.ProductVer.StartsWith("2.702") Then
                        MessageBox.Show(My.Resources.CubePlayerLocalization.Z00156_NOTVALID_LIC_0 & "." & vbCrLf & vbCrLf & ">> " & ProductVer.ToString & vbCrLf & vbCrLf & My.Resources.CubePlayerLocalization.Z00156_NOTVALID_LIC_1 & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                        Me.SkipSavingStartPage = True

                        Me.ShutDownNOMessage = True
                        Me.ForceExit = True

                        fs = myAssembly.GetManifestResourceStream("CubePlayerLogo_Trial.jpg")
                    ElseIf Me.ProductVer.StartsWith("2.700") Or Me.ProductVer.StartsWith("2.703") Then

                        fs = myAssembly.GetManifestResourceStream("CubePlayerLogo27_Mamba.jpg")
                    ElseIf Me.ProductVer = "2.6" Then
                        fs = myAssembly.GetManifestResourceStream("CubePlayerLogo26.jpg")
                    ElseIf Me.ProductVer = "2.5" Then

                        fs = myAssembly.GetManifestResourceStream("CubePlayerLogo25.jpg")
                    Else
                        fs = myAssembly.GetManifestResourceStream("CubePlayerLogo.jpg")
                    End If
            End Select
        End If
        ' Always False here and handed to the splash screen unchanged.
        Dim CustomBitMap As Boolean = False
        Try
            splashImage = New Drawing.Bitmap(fs)
        Catch ex As Exception
            splashImage = New Drawing.Bitmap(fs)
        End Try

        ' The splash is created only after the image is loaded, so every InfoText update below has
        ' a screen to show on.
        mySplashScreen = New SplashScreen(splashImage, CustomBitMap)

        Me.StartPosition = FormStartPosition.CenterScreen


        ' The window keeps a 50-pixel margin on every side of the primary screen's working area;
        ' for example a 1920×1040 working area gives an 1820×940 window placed at (50,50).
        Dim myScreenBounds As Drawing.Rectangle = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea

        Me.Size = New Size(myScreenBounds.Width - 100, myScreenBounds.Height - 100)
        Me.Location = New Point(50, 50)

        If mvarCulture Is Nothing Then
            mvarCulture = System.Globalization.CultureInfo.CurrentCulture
            mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture(String.Empty)
            My.Resources.CubePlayerLocalization.Culture = mvarCulture

        End If

        '#Region ".. PrepareIcons"
        PrepareIcons16KPI()

        ' Each InfoText update marks progress between preparation steps, so the splash shows which
        ' step is running.
        mySplashScreen.InfoText = My.Resources.CubePlayerLocalization.Z00138_FLASH_13 + " ..."


        PrepareIcons32KPI()

        mySplashScreen.InfoText = My.Resources.CubePlayerLocalization.Z00138_FLASH_14 + " ..."
        PrepareIcons32()

        mySplashScreen.InfoText = My.Resources.CubePlayerLocalization.Z00138_FLASH_15 + " ..."
        PrepareIcons()

        mySplashScreen.InfoText = My.Resources.CubePlayerLocalization.Z00138_FLASH_16 + " ..."
        PrepareOlapIcons()

        mySplashScreen.InfoText = My.Resources.CubePlayerLocalization.Z00138_FLASH_17 + " ..."

        Try
            ' A failure to set the icon or the renderer is ignored, so startup goes on with the
            ' defaults.
            Me.Icon = CPIconsLarge.CubePlayerIcon
        Catch ex As Exception

        End Try

        Try

            ' ToolStripManager.Renderer applies to every ToolStrip in the application that uses
            ' the managed render mode, not just this form.
            ToolStripManager.Renderer = New CubesPlayer.Office2007Renderer.Office2007Renderer
        Catch ex As Exception

        End Try


        PrepareMenus()

        mySplashScreen.InfoText = My.Resources.CubePlayerLocalization.Z00138_FLASH_1 + " ..."

        PrepareGeneralToolbar()

        mySplashScreen.InfoText = My.Resources.CubePlayerLocalization.Z00138_FLASH_2 + " ..."

        PrepareApplicationToolbar()

        mySplashScreen.InfoText = My.Resources.CubePlayerLocalization.Z00138_FLASH_3 + " ..."

        SetMainFormEdition()


        mySplashScreen.InfoText = My.Resources.CubePlayerLocalization.Z00138_FLASH_4 + " ..."
        ' Creating the configuration here is what the repository, tooltip and graph colour steps
        ' below rely on.
        mvarCPConfiguration = New CPConfiguration()


        mySplashScreen.InfoText = My.Resources.CubePlayerLocalization.Z00138_FLASH_5 + " ..."
        mySplashScreen.InfoText = "Configuring client ..."

        ' Reads MainForm.ProductEdition, which is why MainForm was set at the start of the method.
        mvarSolutionClient = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Client(MainForm.ProductEdition)

        ' The same setting goes to both the client and this form.
        mvarSolutionClient.UserSelectedLicenseMod = CPConfiguration.Designer.SX1
        Me.UserSelectedLicenseMod = CPConfiguration.Designer.SX1

        ' The client's help path and NewHelpPath come from one setting, so they match.
        mvarSolutionClient.HelpFilePath = CPConfiguration.Designer.SX2
        NewHelpPath = CPConfiguration.Designer.SX2

        ' Version and edition are pushed to the client and also briefly shown on the splash.
        mvarSolutionClient.CPEditionVersion = ProductVer
        mySplashScreen.InfoText = ProductVer


        mvarSolutionClient.CPEditionShortSet = PEdition
        mySplashScreen.InfoText = PEdition

        ' Display options are copied one at a time from the designer settings to the client.
        mvarSolutionClient.SetIsCubePlayerUseNonFormatedValue = CPConfiguration.Designer.UseNonFormatedValue
        mvarSolutionClient.SetIsCubePlayerHeirarchyShortNameValue = CPConfiguration.Designer.UseHeirarchyShortName
        mvarSolutionClient.SetIsCubePlayerUseDoubleBlanksValue = CPConfiguration.Designer.UseDoubleBlanks
        mvarSolutionClient.SetCubePlayerStringForcedLineBreak = CPConfiguration.Designer.StringForcedLineBreak

        mvarSolutionClient.SetCubePlayerUseX6 = CPConfiguration.Designer.UseX6
        mvarSolutionClient.SetCubePlayerUseX5 = CPConfiguration.Designer.UseX5


        ' A blank or whitespace-only setting falls back to notepad.exe as the external viewer.
        If String.IsNullOrEmpty(CPConfiguration.Designer.SX4.Trim()) Then
            mvarSolutionClient.OpenWithApplication = "notepad.exe"
        Else
            mvarSolutionClient.OpenWithApplication = CPConfiguration.Designer.SX4


        End If

        ' The graph colour schema the user set as default is the client's default again.
        mvarCPConfiguration.SetDefaultGraphColorSchema()

        mySplashScreen.InfoText = My.Resources.CubePlayerLocalization.Z00138_FLASH_6 + " ..."
        '#Region ".. SolutionClient.LocalRepositories.Register"
        Dim MadeRootPanel As Boolean = False
        ' If repositories already exist, those under the client's root folder are unregistered; if
        ' the list is empty, a default repository is created under Documents and MadeRootPanel
        ' flags the start page for its first save further down.
        Try
            ' A Nothing repository list skips both branches, leaving MadeRootPanel False.
            If mvarCPConfiguration.LocalRepositories IsNot Nothing Then
                If mvarCPConfiguration.LocalRepositories.Count > 0 Then

                    Dim tmpLocList As New GarroTix.Strings.CPStrings

                    Dim _Active As Boolean = False
                    For Each lc As LocalRepository In mvarCPConfiguration.LocalRepositories
                        ' Both sides are upper-cased, so the match ignores case; Contains also
                        ' matches nested paths, so a root of "C:\Data" matches "c:\data\sub".
                        If lc.DisplayLocation.ToUpper.Contains(mvarSolutionClient.RootFolder.ToUpper()) Then
                            mySplashScreen.InfoText = "LC > : " + lc.DisplayName
                            tmpLocList.Add(lc.DisplayLocation)
                        End If
                    Next

                    ' Unregistering happens in a second pass over the collected locations, after
                    ' the enumeration ends; each location is looked up again and skipped if it no
                    ' longer resolves, for example when the same location was collected twice.
                    If tmpLocList.Count > 0 Then
                        For i As Integer = 0 To tmpLocList.Count - 1
                            If mvarCPConfiguration.LocalRepositories.Item(tmpLocList.Item(i)) IsNot Nothing Then
                                mvarCPConfiguration.UnregisterLocalRepository(mvarCPConfiguration.LocalRepositories.Item(tmpLocList.Item(i)))
                            End If
                        Next
                    End If

                Else


                    ' The default repository sits under the user's Documents (Personal) folder.
                    Dim locRep As String = String.Concat(System.Environment.GetFolderPath(Environment.SpecialFolder.Personal), "\GarroTix.CubePlayer\LocalRepository")

                    mvarCPConfiguration.AddLocalRepository(locRep, True)
                    ' It is the default one, the root folder of the working folders, whose control
                    ' panels (the user's own one first) the control panel list offers.
                    mvarCPConfiguration.RootFolder = locRep
                    mvarCPConfiguration.InitailiseWorkingDirectories()
                    ' Tells the start page step below to save the newly made panel.
                    MadeRootPanel = True

                End If

            End If
        Catch ex As Exception

        End Try




        '#Region ".. ReportClient"
        Try
            ' A failing constructor is swallowed, leaving mvarReportClient Nothing.
            mvarReportClient = New ReportClient
        Catch ex As Exception
        End Try


        '#Region ".. ShowToolTip"
        Try
            ' Restores the saved tooltip preference and makes the menu toggle show the same state.
            Me.ShowToolTip = mvarCPConfiguration.ShowToolTip

            Me.MenuViewToolTips.Pressed = Me.ShowToolTip


        Catch ex As Exception
        End Try


        mySplashScreen.InfoText = My.Resources.CubePlayerLocalization.Z00138_FLASH_7 + " ..."

        '#Region ".. Workspace Recovery"

        Try
            ' Workspace recovery is skipped entirely for the Standard edition.
            If MainForm.ProductEdition <> GarroTix.Common.Licensing.License.ProductLevelEnum.Standard Then
                Dim myWSFolder As String = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                myWSFolder = String.Concat(myWSFolder, "\GarroTix.CubePlayer.Client\CubePlayer.Workspace\Workspace")

                Dim myARE As RecoveryEngine
                ' The engine works on the Workspace subfolder under Documents and recovers
                ' dashboards before the workspace is registered.
                myARE = New RecoveryEngine(myWSFolder, "project-cfg")

                myARE.RecoverDashboards("DBGen")

                '#Region ".. Register recovered workspace, and delete recovered folder"
                Try
                    Dim wFolder As String = myWSFolder
                    Dim Recovered As Integer = 0
                    ' Only when the engine found workspaces and registration succeeds is the
                    ' folder deleted and recovery marked Done; a failed delete is logged but still
                    ' counts as recovered.
                    If myARE.Workspaces.Count > 0 Then
                        If MainForm.SolutionClient.RegisterLastWorkspace(wFolder) Then
                            Recovered += 1
                            Try
                                System.IO.Directory.Delete(wFolder, True)
                            Catch ex As Exception
                                GarroTix.Utility.Ostalo.E(ex)
                            End Try
                            Me.wsRecovery = WorkspaceRecovery.Done
                        End If
                    End If
                Catch ex As Exception

                End Try

                ' Afterwards every subfolder of the workspace root is deleted, whether or not
                ' registration succeeded; each failed delete is reported in a message box and the
                ' loop carries on with the next folder.
                Dim dirwks As System.IO.DirectoryInfo
                dirwks = New System.IO.DirectoryInfo(String.Concat(System.Environment.GetFolderPath(Environment.SpecialFolder.Personal), "\GarroTix.CubePlayer.Client\CubePlayer.Workspace"))
                If dirwks.Exists Then
                    Dim myDirWks As System.IO.DirectoryInfo = Nothing
                    For Each myDirWks In dirwks.GetDirectories()
                        Try
                            myDirWks.Delete(True)
                        Catch exCW As Exception
                            MessageBox.Show("Error deleting" + vbCrLf + vbCrLf + myDirWks.FullName + vbCrLf + vbCrLf + exCW.Message.ToString(), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                    Next
                End If

            End If
        Catch ex As Exception
            GarroTix.Utility.Ostalo.E(ex)
        End Try


        '#Region ".. CP program folders"

        mySplashScreen.InfoText = My.Resources.CubePlayerLocalization.Z00138_FLASH_18 + " ..."

        ' The MG and MMG folders under Documents are created if missing; failures are logged and
        ' startup continues.
        Try
            Dim v_CPMGFolder As String = ""
            v_CPMGFolder = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            v_CPMGFolder = String.Concat(v_CPMGFolder, "\GarroTix.CubePlayer\MG")

            ' CreateDirectory also creates the missing parent folder GarroTix.CubePlayer.
            If Not System.IO.Directory.Exists(v_CPMGFolder) Then
                System.IO.Directory.CreateDirectory(v_CPMGFolder)
            End If
        Catch ex As Exception
            GarroTix.Utility.Ostalo.E(ex)
        End Try


        Try
            Dim v_CPMGFolder As String = ""
            v_CPMGFolder = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            v_CPMGFolder = String.Concat(v_CPMGFolder, "\GarroTix.CubePlayer\MMG")

            If Not System.IO.Directory.Exists(v_CPMGFolder) Then
                System.IO.Directory.CreateDirectory(v_CPMGFolder)
            End If
        Catch ex As Exception
            GarroTix.Utility.Ostalo.E(ex)
        End Try


        mySplashScreen.InfoText = My.Resources.CubePlayerLocalization.Z00138_FLASH_8 + " ..."

        '#Region ".. InitailiseDockingContents"
        If InitailiseDockingContents() Then
            ' Docking contents that report a restored layout also count as a recovered workspace.
            Me.wsRecovery = WorkspaceRecovery.Done
        End If

        mySplashScreen.InfoText = My.Resources.CubePlayerLocalization.Z00138_FLASH_19 + " ..."
        '#Region ".. Initialise Startpage"
        InitialiseStartpage()
        ' The user's own panel made above is written as the panel writes itself, its first state
        ' the one it keeps: saving it unchanged records no change (closing asks nothing).
        If MadeRootPanel Then
            DCStartPage.StartPage.SaveReport(False)
            DCStartPage.StartPage.CPInternalQueries.Clear()
            DCStartPage.StartPage.RecordChanges(True)
        End If
        mySplashScreen.InfoText = My.Resources.CubePlayerLocalization.Z00138_FLASH_20 + " ..."
        '#Region ".. InitialiseMenuState"
        InitialiseMenuState()
        ' The growing indent of the arrows in the last few messages serves as a simple progress
        ' indicator.
        mySplashScreen.InfoText = ">>>  ..."
        '#Region ".. InitialiseGeneralToolbar"
        InitialiseGeneralToolbar()
        mySplashScreen.InfoText = "   >>>  ..."

        '#Region ".. InitialiseApplicationToolbar"

        InitialiseApplicationToolbar()
        mySplashScreen.InfoText = "      >>>  ..."

        '#Region ".. Measures"

        RTMeasures.Visible = False

        PrepareControlPanelMenus()

        mySplashScreen.InfoText = "         >>>  ..."

        '#Region ".. InitializeView" 
        Me.Cursor = Cursors.Default

        ' The first-pass flag and the arguments are stored only after every initialisation step
        ' above has run.
        mvarFirstPass = True
        mvarCmdArgs = MyCmdArgs

        Me.AllowDrop = True

        Try
            If Not ControlQueryMdxCommandSource Is Nothing Then

            End If
        Catch ex As Exception

        End Try

        Try

            SetMainCaption()

            ' SetMainCaption and this image lookup share the outer handler with the extension
            ' loading, so an exception in either one skips loading extensions without telling the
            ' user.
            Me.SBPanelFilter.SmallImage = ImageList16.Images.Item(142)

            '#Region ".. Extensions Load (Workspace View)"
            Try
                ' Every DLL in the Extensions folder beside the executable is loaded in turn, then
                ' all are initialised once; if the folder is missing, nothing is loaded and no
                ' Extensions tab appears.
                Dim dirPath As String = String.Format("{0}\Extensions", Application.StartupPath)
                If Directory.Exists(dirPath) Then
                    ' get files
                    Dim dir As New DirectoryInfo(dirPath)
                    Dim files() As FileInfo = dir.GetFiles("*.dll")
                    Dim f As FileInfo

                    For Each f In files
                        Extensions_Load(f.FullName)
                    Next

                    Extensions_Initialize()

                End If
            Catch ex As Exception
                GarroTix.Orion.Utility.E(ex)
            End Try

        Catch ex As Exception

        End Try

        ' The splash is closed before a forced exit, so it never stays on screen while the licence
        ' exit runs.
        IsItStartUpSequence = False

        mySplashScreen.Close()
        If ForceExit Then
            ' A refused licence version ends the application here, after the whole startup has
            ' run.
            MainForm.OnLicenceChnageExit(True)

        End If


    End Sub


    ''' <summary>
    ''' Scans each type in the assembly and creates those implementing IExtension through their
    ''' parameterless constructor, keeping only extensions whose Initialize returns True. Any
    ''' exception, such as an unloadable file, a failing GetTypes or a constructor that throws, is
    ''' logged and stops the rest of that file, but other files still load.
    ''' </summary>
    Public Sub Extensions_Load(ByVal f As String) Implements IApplication.Extensions_Load

        Try
            Dim extensionAssembly As Assembly = Assembly.LoadFrom(f)
            ' try loading an extension

            Dim types() As Type = extensionAssembly.GetTypes()
            For Each Typeinfo As Type In types
                ' The interface is matched by its full name as a string, not by type identity.
                If Not Typeinfo.GetInterface("GarroTix.Orion.Extensions.IExtension") Is Nothing Then
                    Dim extension As IExtension = CType(Activator.CreateInstance(Typeinfo), IExtension)

                    If extension.Initialize(Me) Then
                        Extensions.Add(extension)
                    End If

                End If
            Next

        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The tab is added once, only when the list is not empty; each extension is then initialised
    ''' again with this form and given its ribbon group, and an exception from one is logged before
    ''' moving on to the next.
    ''' </summary>
    Public Sub Extensions_Initialize() Implements IApplication.Extensions_Initialize

        If Extensions.Count > 0 Then
            CPRibbon.Tabs.Add(RTExtensions)
        End If

        For Each extension As IExtension In Extensions
            Try
                extension.Initialize(Me)
                Extensions_CreateGroup(extension)
            Catch ex As Exception
                GarroTix.Orion.Utility.E(ex)
            End Try
        Next extension
    End Sub

    ''' <summary>
    ''' One group per extension, captioned with the extension's caption, holding one button per
    ''' command; each command is kept in its button's Tag so a single shared click handler can serve
    ''' them all.
    ''' </summary>
    Private Sub Extensions_CreateGroup(ByVal e As IExtension)

        Dim group As New RibbonGroup(e.Caption)

        For Each command As IExecutableCommand In e.Commands
            Dim button As New RibbonButton(command.Caption)
            button.Tag = command
            AddHandler button.Click, AddressOf Extensions_ButtonClick
            group.Items.Add(button)
        Next command
        RTExtensions.Groups.Add(group)
    End Sub

    Private Sub Extensions_ButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        ' Casts back the sender and the Tag set in Extensions_CreateGroup; a button click always
        ' runs its command with Nothing as args.
        Dim button As RibbonButton = CType(sender, RibbonButton)
        Dim command As IExecutableCommand = CType(button.Tag, IExecutableCommand)
        Extensions_Execute(command, Nothing)
    End Sub

    ''' <summary>
    ''' If Execute throws, the error is logged and Nothing is returned; if only the result handling
    ''' throws, the result is still returned.
    ''' </summary>
    Public Function Extensions_Execute(ByVal c As IExecutableCommand, ByVal args As Object) As Object Implements IApplication.Extensions_Execute
        Dim result As Object = Nothing

        Try
            result = c.Execute(args)
            Extensions_HandleResult(result)
        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' A Nothing result gives False.
    ''' </summary>
    Public Function Extensions_HandleResult(ByVal o As Object) As Boolean Implements IApplication.Extensions_HandleResult
        If o Is Nothing Then

            Return False
        Else

        End If
    End Function

    ''' <summary>
    ''' Builds the title from three parts: a product name chosen by version (for 2.7.x a free
    ''' licence adds "Free"), an edition abbreviation, and a suffix for the licence kind. For
    ''' example Professional, version 2.7x, not free, neither master nor trial gives the product
    ''' name, then "PE", then "Standard".
    ''' </summary>
    Public Sub SetMainCaption()

        Dim _ProductName As String

        _ProductName = "CubePlayer 2008"


        If ProductVer = "2.0" Then
            _ProductName = "CubePlayer 2008"
        ElseIf ProductVer = "2.5" Then
            _ProductName = "CubePlayer"
        ElseIf ProductVer = "2.6" Then
            _ProductName = "CubePlayer"
        ElseIf ProductVer.StartsWith("2.7") Then
            If IsItFree Then
                _ProductName = "CubePlayer Free"
            Else
                _ProductName = "CubePlayer"
            End If

        Else
            _ProductName = "CubePlayer"
        End If


        Dim _Edition As String

        _Edition = ""
        ' Editions not listed leave the abbreviation empty, so the title then has two spaces
        ' before its suffix.
        If MainForm.ProductEdition = License.ProductLevelEnum.EnterpriseEdition Then
            _Edition = "EE"
        ElseIf MainForm.ProductEdition = License.ProductLevelEnum.Professional Then
            _Edition = "PE"
        ElseIf MainForm.ProductEdition = License.ProductLevelEnum.Standard Then
            _Edition = "SE"
        ElseIf MainForm.ProductEdition = License.ProductLevelEnum.HomeEdition Then
            _Edition = "HE"
        ElseIf MainForm.ProductEdition = License.ProductLevelEnum.TryandBuy Then
            _Edition = "TE"
        ElseIf MainForm.ProductEdition = License.ProductLevelEnum.SubscriptionEdition Then
            _Edition = "SubScriptE"
        ElseIf MainForm.ProductEdition = License.ProductLevelEnum.ExpressEdition Then
            _Edition = "Express Edition"
        End If


        ' Master is checked before trial, so a master licence always shows "Master"; the trial
        ' title leaves out the edition.
        If MainForm.IsMasterLicence Then
            Me.Text = _ProductName + " " + _Edition + " Master"
        ElseIf MainForm.IsTrialLicence Then
            Me.Text = _ProductName + " (Trial)"
        Else
            Me.Text = _ProductName + " " + _Edition + " Standard"

        End If


    End Sub


#End Region


End Class

End Namespace
