' Switches groups of menu and ribbon buttons on or off, reopens the start page, and builds the
' main form's docking layout. ReadDockPanelConfiguration first tries to restore a saved layout
' from an XML file under My Documents through the ReloadContent callback. When that file is
' missing, it reads configuration flags that decide where the workspace and registered-objects
' explorers sit and whether they are shown. It then creates each docking panel whose field is
' still Nothing, chaining every new panel into the pane of the one before it, and calls
' HideAllDockingContents. Last, it re-shows explorers as the configuration says.
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports Microsoft.AnalysisServices.AdomdClient
Imports C1.Win.C1Preview
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Cubes
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.CP3.Expressions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.MdServers
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Dimensions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.MdQueryDefinition
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Reports.MSOlap80.Definitions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Common
Imports GarroTix.DockingManager

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
    Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase
    Implements ILocalization
    Implements GarroTix.Orion.Applications.IApplication
    Implements GarroTix.Orion.Core.IParticle

#Region "DockingManager"
#End Region
#Region "Cubes"

#End Region
#Region "auto Execution of Player ,Pause dashboard"

#End Region
#Region "Font Size "

#End Region
    Friend WithEvents DCFormAnalysisExplorer As FormAnalysisExplorer

#Region " Constants and Writted Functions"
#Region "Writtien "
    ''' <summary>
    ''' All three items take the value of IsDesigner: True enables the auto-run and auto-run pause
    ''' menu items and the cell-properties button, and False disables them.
    ''' </summary>
    Private Sub AutoExecutionPlaye_Pause_Enabled(ByVal IsDesigner As Boolean)
        If IsDesigner = True Then
            Me.MenuFileAutoRun.Enabled = True
            Me.MenuFileAutoRunPause.Enabled = True
            Me.RBCellProperties.Enabled = True
        Else
            Me.MenuFileAutoRun.Enabled = False
            Me.MenuFileAutoRunPause.Enabled = False
            Me.RBCellProperties.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' RBDesignerCubeView is the only button here whose Visible also follows B, so False hides it
    ''' completely. The other two stay visible but greyed out.
    ''' </summary>
    Private Sub LOCAL_CUBE_Set_Buttons_State(ByVal B As Boolean)
        Me.RBCLCube.Enabled = B
        Me.RBCLCubeEdit.Enabled = B
        Me.RBDesignerCubeView.Enabled = B
        Me.RBDesignerCubeView.Visible = B
    End Sub
    ''' <summary>
    ''' Of the dashboard menu items, only the DA-mode one follows B.
    ''' </summary>
    Private Sub DASHBOARD_Buttons_State(ByVal B As Boolean)
        Me.MenuDashboardDAmode.Enabled = B
    End Sub
    ''' <summary>
    ''' The three font-size buttons and the extended table settings button are always switched
    ''' together.
    ''' </summary>
    Private Sub FontSize_Buttons_State(ByVal B As Boolean)
        Me.RBA.Enabled = B
        Me.RBAA.Enabled = B
        Me.RBAAA.Enabled = B
        Me.rbtTableSettingsExtended.Enabled = B
    End Sub
#End Region
#End Region

#Region " Variable Declarations "
    ''' <summary>
    ''' Set by ReadDockPanelConfiguration to the My Documents folder plus the client's MyDockPanel
    ''' subfolder.
    ''' </summary>
    Private mvarDockPanelPath As String
    ''' <summary>
    ''' Full path of the saved layout file inside mvarDockPanelPath. It is rebuilt on every call to
    ''' ReadDockPanelConfiguration.
    ''' </summary>
    Private mvarDockPanelFile As String
#End Region
#Region " WinForm Interaction "
    ''' <summary>
    ''' Creates the start page document on the first call and unhides it on later calls, then clears
    ''' the status bar. IsTabChecking is True while this runs and is reset only at the end, so an
    ''' exception thrown midway leaves it True.
    ''' </summary>
    Private Sub InitialiseStartpage()
        ' Becomes True only when the start page is created in this call. That decides between Show
        ' and unhiding the existing page.
        Dim IsNewCreated As Boolean
        IsTabChecking = True

        If DCStartPage Is Nothing Then
            DCStartPage = New FormStartPage
            DCStartPage.Text = "Control Panel"
            DCStartPage.DockAreas = DockAreas.Document
            DCStartPage.DockPadding.All = 0
            DCStartPage.CloseButton = True
            ' With HideOnClose, closing the page keeps the form, so DCStartPage stays non-Nothing
            ' and later calls reach the unhide branch instead of creating a new page.
            DCStartPage.HideOnClose = True
            DCStartPage.DockPanel = DockingManager
            DCStartPage.ShowHint = DockState.Document
            IsNewCreated = True
        End If
        ' The solution client is passed through Tag before InitialiseControlState runs. When
        ' mvarSolutionClient is Nothing, the page keeps whatever Tag it had before.
        If Not mvarSolutionClient Is Nothing Then DCStartPage.Tag = mvarSolutionClient
        DCStartPage.InitialiseControlState()
        ' A newly created content has to be shown once to attach to DockingManager. An existing
        ' hidden one only needs IsHidden cleared.
        If IsNewCreated Then DCStartPage.Show() Else DCStartPage.IsHidden = False
        SetPanelStatus("")
        SBPanelProgress.Text = ""
        SBPanelServer.Text = ""
        SBPanelDatabase.Text = ""
        SBPanelCube.Text = ""
        IsTabChecking = False
    End Sub
    ''' <summary>
    ''' Returns the result of the workspace explorer's InitialiseControlState only when that
    ''' explorer is created in this call. If it already existed, the result is False.
    ''' </summary>
    Private Function ReadDockPanelConfiguration() As Boolean
        mvarDockPanelPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments)
        mvarDockPanelPath += "\GarroTix.CubePlayer.Client\MyDockPanel"
        mvarDockPanelFile = mvarDockPanelPath + "\DockPanel.cpdock1-cfg"
        ' These defaults matter only when no layout file exists. With a saved file,
        ' IsArrangeStarted stays False and none of these values are read later.
        Dim IsExplorerShowed As Boolean = False
        Dim IsObjectShowed As Boolean = False
        Dim IsArrangeStarted As Boolean = False
        Dim DWOptions As CPConfiguration.DWOptionsEnum = CPConfiguration.DWOptionsEnum.WSAboveRS
        Dim IsCreated As Boolean = False
        Try
            ' With a saved layout, LoadFromXml hands each persisted content to ReloadContent.
            ' Without one, IsArrangeStarted is set and the configuration values captured here
            ' drive placement and visibility further down.
            If System.IO.File.Exists(mvarDockPanelFile) Then
                Dim deserializeDockContent As DeserializeDockContent = New DeserializeDockContent(AddressOf Me.ReloadContent)
                Me.DockingManager.LoadFromXml(mvarDockPanelFile, deserializeDockContent)
            Else
                IsArrangeStarted = True
                IsExplorerShowed = CPConfiguration.ShowWorkspaceExplorer
                IsObjectShowed = CPConfiguration.ShowRegisteredObjectsExplorer
                DWOptions = Me.CPConfiguration.DWOptions
            End If
        Catch ex As Exception

        End Try
        ' Every panel from here on is created only if its field is still Nothing, so contents that
        ' already exist are left where they are.
        If DCWorkspaceExplorer Is Nothing Then
            DCWorkspaceExplorer = New DockContentWorkspaceExplorer
            DCWorkspaceExplorer.Text = "Workspace"
            ' Only this explorer's InitialiseControlState result is kept, and it becomes the
            ' function's return value.
            IsCreated = DCWorkspaceExplorer.InitialiseControlState()

            DCWorkspaceExplorer.DockPanel = Me.DockingManager
            DCWorkspaceExplorer.DockState = DockState.DockRight

            DCWorkspaceExplorer.Icon = GetIcon(GeneralIcons16.ICON_WORKSPACE)
        End If
        If DCProjectExplorer Is Nothing Then
            DCProjectExplorer = New DockContentRegisteredObjects
            DCProjectExplorer.Text = "Registered Objects"
            DCProjectExplorer.InitialiseControlState()

            DCProjectExplorer.DockPanel = Me.DockingManager
            DCProjectExplorer.DockState = DockState.DockRight

            DCProjectExplorer.Icon = GetIcon(GeneralIcons16.ICON_PROJECT)
        End If
        ' The If expression yields the Integer 1 or 0, which is converted to True or False. Both
        ' explorers are set just above whenever they were missing, so this normally evaluates to
        ' True.
        Dim IsExplorerObjectNotNothing As Boolean = If(DCWorkspaceExplorer IsNot Nothing AndAlso DCProjectExplorer IsNot Nothing, 1, 0)

        If IsExplorerObjectNotNothing Then
            ' The temporary solution and static report folder are prepared only when the workspace
            ' explorer has a project. The repository, dashboard and dynamic document directories
            ' depend on SolutionDirectory instead.
            If Not DCWorkspaceExplorer.WorkspaceExplorerControl.Project Is Nothing Then
                If Not DCWorkspaceExplorer.DocumentGeneratorControl Is Nothing Then DCWorkspaceExplorer.DocumentGeneratorControl.CreateTempSolution()
            End If

            If Not DCWorkspaceExplorer.WorkspaceExplorerControl.Project Is Nothing Then
                If Not DCWorkspaceExplorer.StaticReportGeneratorControl Is Nothing Then DCWorkspaceExplorer.StaticReportGeneratorControl.CreateStaticReportFolder()
            End If
            If Not DCWorkspaceExplorer.SolutionDirectory Is Nothing Then DCProjectExplorer.tvRFRepository.PrepareTempProject()
            If Not DCWorkspaceExplorer.SolutionDirectory Is Nothing Then DCProjectExplorer.DashBoardExplorerControl.CreateDashBoardDirectory()
            If Not DCWorkspaceExplorer.SolutionDirectory Is Nothing Then DCProjectExplorer.DynamicDocumentExplorerControl.CreateDynamicDocumentDirectory()

        End If
        ' Runs only for a fresh layout. In the two Above options, both explorers are shown
        ' straight into DockingManager on the right, in the listed order. In the two Below
        ' options, the second explorer is shown with Show(pane, content) into the first one's
        ' PanelPane, so the first must already be shown.
        If IsArrangeStarted Then
            Select Case DWOptions
                Case CPConfiguration.DWOptionsEnum.PSAboveWS
                    DCProjectExplorer.DockState = DockState.DockRight
                    DCProjectExplorer.Show(Me.DockingManager)

                    DCWorkspaceExplorer.DockState = DockState.DockRight
                    DCWorkspaceExplorer.Show(Me.DockingManager)
                Case CPConfiguration.DWOptionsEnum.PSBelowWS
                    DCProjectExplorer.DockState = DockState.DockRight
                    DCProjectExplorer.Show(Me.DockingManager)
                    DCWorkspaceExplorer.DockState = DockState.DockRight
                    DCWorkspaceExplorer.Show(DCProjectExplorer.PanelPane, DCProjectExplorer)
                Case CPConfiguration.DWOptionsEnum.WSAboveRS
                    DCWorkspaceExplorer.DockState = DockState.DockRight
                    DCWorkspaceExplorer.Show(Me.DockingManager)
                    DCProjectExplorer.DockState = DockState.DockRight
                    DCProjectExplorer.Show(Me.DockingManager)
                Case CPConfiguration.DWOptionsEnum.WSBelowRS
                    DCWorkspaceExplorer.DockState = DockState.DockRight
                    DCWorkspaceExplorer.Show(Me.DockingManager)
                    DCProjectExplorer.DockState = DockState.DockRight
                    DCProjectExplorer.Show(DCWorkspaceExplorer.PanelPane, DCWorkspaceExplorer)
            End Select
        End If

        ' Left side: the cube explorer is shown first. The functions explorer is then docked at
        ' the bottom of its pane with a 0.2 proportion, and the analysis explorer is added to the
        ' functions pane. Each step uses the PanelPane of the previous content, so the order
        ' cannot change.
        If DCCubeExplorer Is Nothing Then
            DCCubeExplorer = New DockContentCubeExplorer
            DCCubeExplorer.Text = "Cube Explorer"
            DCCubeExplorer.TabText = "Cube Explorer"
            DCCubeExplorer.DockPanel = Me.DockingManager
            DCCubeExplorer.Icon = GetIcon(GeneralIcons16.ICON_CUBEEXPLORER)
            DCCubeExplorer.DockState = DockState.DockLeft
            DCCubeExplorer.ShowHint = DockState.DockLeft
            DCCubeExplorer.Show(Me.DockingManager)
        End If
        If DCFunctionsExplorer Is Nothing Then
            DCFunctionsExplorer = New DockContentFunctionExplorer
            DCFunctionsExplorer.Text = "Functions"
            DCFunctionsExplorer.TabText = "Functions"
            DCFunctionsExplorer.DockPanel = Me.DockingManager
            DCFunctionsExplorer.Icon = GetIcon(GeneralIcons16.ICON_FUNCTIONSMANAGEMENT)
            DCFunctionsExplorer.DockState = DockState.DockLeft
            DCFunctionsExplorer.ShowHint = DockState.DockLeft
            DCFunctionsExplorer.Show(DCCubeExplorer.PanelPane, DockAlignment.Bottom, 0.2)
        End If
        If DCFormAnalysisExplorer Is Nothing Then
            DCFormAnalysisExplorer = New FormAnalysisExplorer
            DCFormAnalysisExplorer.InitialiseControlState()
            DCFormAnalysisExplorer.DockPanel = Me.DockingManager
            DCFormAnalysisExplorer.Icon = GetIcon(GeneralIcons16.ICON_MEASUREDEFINITION)
            DCFormAnalysisExplorer.DockState = DockState.DockLeft
            DCFormAnalysisExplorer.ShowHint = DockState.DockLeft
            DCFormAnalysisExplorer.Show(DCFunctionsExplorer.PanelPane, DCFunctionsExplorer)
        End If
        ' Bottom side, in chain order: Pareto, segments, ABC member data, find and replace,
        ' comments, filters, Graph2D settings, table settings, MDX command, member property, set
        ' functions, designer member data. Each is shown into the previous content's PanelPane, so
        ' reordering or removing a block changes the grouping or breaks the next Show.
        If DCABCGraph2DPareto Is Nothing Then
            DCABCGraph2DPareto = New DockContentABCGraph2DPareto
            DCABCGraph2DPareto.Text = "Pareto"
            DCABCGraph2DPareto.TabText = "Pareto"
            DCABCGraph2DPareto.DockPanel = Me.DockingManager
            DCABCGraph2DPareto.DockState = DockState.DockBottom
            DCABCGraph2DPareto.Icon = GetIcon(GeneralIcons16.ICON_ABC)
            DCABCGraph2DPareto.Show(DockingManager)
        End If
        If DCABCGraph2DSegments Is Nothing Then
            DCABCGraph2DSegments = New DockContentABCGraph2DSegments
            DCABCGraph2DSegments.Text = "Segments"
            DCABCGraph2DSegments.TabText = "Segments"
            DCABCGraph2DSegments.DockPanel = Me.DockingManager
            DCABCGraph2DSegments.DockState = DockState.DockBottom
            DCABCGraph2DSegments.Icon = GetIcon(GeneralIcons16.ICON_ABC)
            ' If Pareto already existed but was never shown, its PanelPane may not be set. The
            ' same dependency holds for every later block in this chain.
            DCABCGraph2DSegments.Show(DCABCGraph2DPareto.PanelPane, DCABCGraph2DPareto)
        End If
        If DCABCDesignerData Is Nothing Then
            DCABCDesignerData = New FormDCABCDesignerData
            DCABCDesignerData.Text = "Member , Filter, Measures - Members"
            DCABCDesignerData.TabText = "Member Data"
            DCABCDesignerData.DockPanel = Me.DockingManager
            DCABCDesignerData.DockState = DockState.DockBottom
            DCABCDesignerData.Icon = GetIcon(GeneralIcons16.ICON_DESIGNERDATA)
            DCABCDesignerData.Show(DCABCGraph2DSegments.PanelPane, DCABCGraph2DSegments)
        End If
        If DCFindReplace Is Nothing Then
            DCFindReplace = New DockContentFindReplace()
            DCFindReplace.Text = "Find and Replace"
            DCFindReplace.TabText = "Find and Replace"
            DCFindReplace.DockPanel = Me.DockingManager
            DCFindReplace.DockState = DockState.DockBottom
            DCFindReplace.Icon = GetIcon(GeneralIcons16.ICON_FIND)
            DCFindReplace.Show(DCABCDesignerData.PanelPane, DCABCDesignerData)
        End If

        If DCCommentExplorer Is Nothing Then
            DCCommentExplorer = New FormQueryCommentSource
            DCCommentExplorer.Text = "Comments"
            DCCommentExplorer.TabText = "Comments"
            DCCommentExplorer.DockPanel = Me.DockingManager
            DCCommentExplorer.DockState = DockState.DockBottom
            DCCommentExplorer.Icon = GetIcon(GeneralIcons16.ICON_COMMENT)
            DCCommentExplorer.Show(DCFindReplace.PanelPane, DCFindReplace)

        End If
        If DCFilterExplorer Is Nothing Then
            DCFilterExplorer = New FormQueryFilterSource
            DCFilterExplorer.Text = "Filters"
            DCFilterExplorer.TabText = "Filters"
            DCFilterExplorer.DockPanel = Me.DockingManager
            DCFilterExplorer.DockState = DockState.DockBottom
            DCFilterExplorer.Icon = GetIcon(GeneralIcons16.ICON_FILTER)
            DCFilterExplorer.Show(DCCommentExplorer.PanelPane, DCCommentExplorer)
        End If
        If DCQuerySettingsGraph2DExplorer Is Nothing Then
            DCQuerySettingsGraph2DExplorer = New DockContentGraph2DStyle
            DCQuerySettingsGraph2DExplorer.Text = "Graph2D Settings"
            DCQuerySettingsGraph2DExplorer.TabText = "Graph2D Settings"
            DCQuerySettingsGraph2DExplorer.DockPanel = Me.DockingManager
            DCQuerySettingsGraph2DExplorer.DockState = DockState.DockBottom
            DCQuerySettingsGraph2DExplorer.Icon = GetIcon(GeneralIcons16.ICON_GRAPH2DSTYLE)
            DCQuerySettingsGraph2DExplorer.Show(DCFilterExplorer.PanelPane, DCFilterExplorer)
        End If
        If DCQuerySettingsTableExplorer Is Nothing Then
            DCQuerySettingsTableExplorer = New DockContentTableStyle
            DCQuerySettingsTableExplorer.Text = "Table Settings"
            DCQuerySettingsTableExplorer.TabText = "Table Settings"
            DCQuerySettingsTableExplorer.DockPanel = Me.DockingManager
            DCQuerySettingsTableExplorer.DockState = DockState.DockBottom
            DCQuerySettingsTableExplorer.Icon = GetIcon(GeneralIcons16.ICON_OPTIONS)
            DCQuerySettingsTableExplorer.Show(DCQuerySettingsGraph2DExplorer.PanelPane, DCQuerySettingsGraph2DExplorer)
        End If
        If DCQueryEditorExplorer Is Nothing Then
            DCQueryEditorExplorer = New DockContentMDXCommand
            DCQueryEditorExplorer.Text = "Mdx Command"
            DCQueryEditorExplorer.TabText = "Mdx Command"
            DCQueryEditorExplorer.DockPanel = Me.DockingManager
            DCQueryEditorExplorer.DockState = DockState.DockBottom
            DCQueryEditorExplorer.Icon = GetIcon(GeneralIcons16.ICON_COMMAND_MDX)
            DCQueryEditorExplorer.Show(DCQuerySettingsTableExplorer.PanelPane, DCQuerySettingsTableExplorer)

        End If
        If DCMemberPropertyExplorer Is Nothing Then
            DCMemberPropertyExplorer = New DockContentMemberProperty
            DCMemberPropertyExplorer.Text = "Member Property"
            DCMemberPropertyExplorer.TabText = "Member Property"
            DCMemberPropertyExplorer.DockPanel = Me.DockingManager
            DCMemberPropertyExplorer.DockState = DockState.DockBottom
            DCMemberPropertyExplorer.Icon = GetIcon(GeneralIcons16.ICON_OBJECTPROPERTY)
            DCMemberPropertyExplorer.Show(DCQueryEditorExplorer.PanelPane, DCQueryEditorExplorer)

        End If
        If DCDesignerMeasureSource Is Nothing Then
            DCDesignerMeasureSource = New DockContentSetFunctions
            DCDesignerMeasureSource.Text = "Row, Column Set Functions"
            DCDesignerMeasureSource.TabText = "Set Function"
            DCDesignerMeasureSource.DockPanel = Me.DockingManager
            DCDesignerMeasureSource.DockState = DockState.DockBottom
            DCDesignerMeasureSource.Icon = GetIcon(GeneralIcons16.ICON_DIMENSIONFUNCTION)
            DCDesignerMeasureSource.Show(DCMemberPropertyExplorer.PanelPane, DCMemberPropertyExplorer)
        End If
        If DCDesignerDataSource Is Nothing Then
            DCDesignerDataSource = New DockContentDesignerData
            DCDesignerDataSource.Text = "Row , Column , Filter, Measures - Members"
            DCDesignerDataSource.TabText = "Member Data"
            DCDesignerDataSource.DockPanel = Me.DockingManager
            DCDesignerDataSource.DockState = DockState.DockBottom
            DCDesignerDataSource.Icon = GetIcon(GeneralIcons16.ICON_DESIGNERDATA)
            DCDesignerDataSource.Show(DCDesignerMeasureSource.PanelPane, DCDesignerMeasureSource)
        End If

        ' Everything built above is hidden again. The analysis explorer is flagged hidden
        ' explicitly before HideAllDockingContents is called.
        DCFormAnalysisExplorer.IsHidden = True
        HideAllDockingContents()
        ' When a saved layout was loaded, this block is skipped and visibility comes from the XML.
        ' Otherwise each explorer is shown and activated, or hidden, according to its
        ' configuration flag.
        If IsArrangeStarted Then
            If IsExplorerShowed Then
                DCWorkspaceExplorer.Show(Me.DockingManager)
                DCWorkspaceExplorer.Activate()
            Else
                DCWorkspaceExplorer.DockHandler.Hide()
            End If
            If IsObjectShowed Then
                DCProjectExplorer.Show(Me.DockingManager)
                DCProjectExplorer.Activate()
            Else
                DCProjectExplorer.DockHandler.Hide()
            End If

            ' When both explorers are visible, the one activated last ends up active. PSBelowWS
            ' re-activates the registered-objects explorer and WSBelowRS the workspace explorer.
            ' The other options keep the order above, where the registered-objects explorer is
            ' activated last.
            If IsExplorerShowed AndAlso IsObjectShowed Then
                Select Case DWOptions
                    Case CPConfiguration.DWOptionsEnum.PSBelowWS
                        DCProjectExplorer.Activate()
                    Case CPConfiguration.DWOptionsEnum.WSBelowRS
                        DCWorkspaceExplorer.Activate()
                End Select

            End If

        End If
        ' Reports whether the workspace explorer was newly created and its control state
        ' initialised. A restored or already existing explorer yields False.
        Return IsCreated

    End Function
    ''' <summary>
    ''' Acts on MainForm rather than Me: it brings that form to the front, gives it focus and
    ''' repaints it, in that order.
    ''' </summary>
    Public Sub FocusEnsure() Implements GarroTix.Orion.Core.IParticle.FocusEnsure

        MainForm.BringToFront()
        MainForm.Focus()
        MainForm.Refresh()
    End Sub


#End Region


End Class
End Namespace
