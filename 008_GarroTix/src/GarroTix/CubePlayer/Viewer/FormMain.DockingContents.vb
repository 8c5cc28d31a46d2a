' Creates the main form's docked tool windows from saved layout names, arranges the workspace and
' registered-objects explorers, and handles the Window menu commands for the layout. ReloadContent
' turns a persist string into a newly built window, stores it in the matching form field and
' returns it. PrepareWSandRSExplorer then places those two explorers by the configured option.
' InitailiseDockingContents sets the document style, reads the stored panel configuration and only
' then enables active-content checks. The menu handlers delete or rewrite the layout file at
' mvarDockPanelFile and update the configuration flags that control which explorers show and how
' they are stacked.
#Region "Imports"

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports C1.C1Excel

Imports Microsoft.Win32

Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.ComponentModel

Imports GarroTix.Utility
Imports GarroTix.Common.Tooltips
Imports GarroTix.ReportingServices
Imports GarroTix.Common.AlphaImageList

Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Di.MSOlap80.AdomdDimensionSource
Imports GarroTix.Fs.MSOlap80.AdomdFunctionSource
Imports GarroTix.Se.MSOlap80.AdomdServerSource
Imports GarroTix.Cs.MSOlap80.AdomdControlledServer
Imports GarroTix.Qc.MSOlap80.AdomdQueryContext
Imports GarroTix.Qs.MSOlap80.AdomdQuerySolver
Imports GarroTix.Qd.MSOlap80.AdomdQueryDesigner
Imports GarroTix.Parser.MSOlap80.AdomdParser
Imports GarroTix.Connectors.MSOlap80.Constants

Imports GarroTix.Orion
Imports GarroTix.Orion.Util
Imports GarroTix.Orion.Tools
Imports GarroTix.Orion.core
Imports GarroTix.Orion.Applications
Imports GarroTix.Orion.Repositories

Imports GarroTix.Cube.Design
Imports GarroTix.Cube.Solution
Imports GarroTix.CubePlayer.Viewer.ModuleMain
Imports GarroTix.DockingManager

Imports C1.Win.C1Chart3D

#End Region

Namespace GarroTix.CubePlayer.Viewer
    Public Partial Class FormMain
        Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase
        Implements ILocalization, IApplication, IParticle

#Region "Intialise Working Environment"
        ''' <summary>
        ''' Maps a persist string from a saved layout to a newly created dock content. Each Case
        ''' accepts both the bare class name and the namespace-qualified name, so
        ''' "DockContentCubeExplorer" and "GarroTix.CubePlayer.Viewer.DockContentCubeExplorer" yield
        ''' the same window. The new instance is also stored in its form field, so a second call
        ''' with the same string replaces the earlier reference.
        ''' </summary>
        Private Function ReloadContent(ByVal MyPersistString As String) As IDockContent
            Select Case MyPersistString
                ' Only the start page gets its dock panel, document-only dock area and show hint
                ' here. The other contents return with just captions and icons.
                Case "FormStartPage", "GarroTix.CubePlayer.Viewer.FormStartPage"
                    DCStartPage = New FormStartPage
                    DCStartPage.Text = "Control Panel"
                    DCStartPage.DockAreas = DockAreas.Document

                    ' Zero padding lets the start page fill the whole document area.
                    DCStartPage.DockPadding.All = 0
                    DCStartPage.CloseButton = True
                    DCStartPage.HideOnClose = True
                    DCStartPage.DockPanel = DockingManager
                    DCStartPage.ShowHint = DockState.Document
                    Return DCStartPage

                ' Both placeholder contents are created with no caption, icon or settings. They
                ' are only kept in their fields and returned.
                Case "DockDummyContentLeft", "GarroTix.CubePlayer.Viewer.DockDummyContentLeft"
                    DCDummyLeft = New DockDummyContentLeft
                    Return DCDummyLeft

                Case "DockDummyContentBottom", "GarroTix.CubePlayer.Viewer.DockDummyContentBottom"
                    DCDummyBottom = New DockDummyContentBottom
                    Return DCDummyBottom

                ' The registered-objects explorer prepares its control state before the icon is
                ' set. Its docking settings are applied later in PrepareWSandRSExplorer.
                Case "DockContentRegisteredObjects", "GarroTix.CubePlayer.Viewer.DockContentRegisteredObjects"
                    DCProjectExplorer = New DockContentRegisteredObjects
                    DCProjectExplorer.Text = "Registered Objects"
                    DCProjectExplorer.InitialiseControlState()
                    DCProjectExplorer.Icon = GetIcon(GeneralIcons16.ListInSolutionExplorer)
                    Return DCProjectExplorer

                Case "DockContentWorkspaceExplorer", "GarroTix.CubePlayer.Viewer.DockContentWorkspaceExplorer"
                    DCWorkspaceExplorer = New DockContentWorkspaceExplorer
                    DCWorkspaceExplorer.Text = "Workspace"

                    ' A True result from the workspace explorer's initialisation records in
                    ' wsRecovery that recovery was done during layout reload. A False result
                    ' leaves wsRecovery as it was.
                    If DCWorkspaceExplorer.InitialiseControlState() Then
                        wsRecovery = WorkspaceRecovery.DoneByReloadContent
                    End If

                    DCWorkspaceExplorer.Icon = GetIcon(GeneralIcons16.WorkspaceExplorer)
                    Return DCWorkspaceExplorer

                ' Unlike the cases around it, this one sets no Text or TabText, so the caption
                ' comes from the form itself.
                Case "FormAnalysisExplorer", "GarroTix.CubePlayer.Viewer.FormAnalysisExplorer"
                    DCFormAnalysisExplorer = New FormAnalysisExplorer
                    DCFormAnalysisExplorer.InitialiseControlState()
                    DCFormAnalysisExplorer.Icon = GetIcon(GeneralIcons16.DataComparison)
                    Return DCFormAnalysisExplorer

                Case "DockContentFunctionExplorer", "GarroTix.CubePlayer.Viewer.DockContentFunctionExplorer"
                    DCFunctionsExplorer = New DockContentFunctionExplorer
                    DCFunctionsExplorer.Text = "Functions"
                    DCFunctionsExplorer.TabText = "Functions"
                    DCFunctionsExplorer.Icon = GetIcon(GeneralIcons16.VariablesFunctions)
                    Return DCFunctionsExplorer

                Case "DockContentCubeExplorer", "GarroTix.CubePlayer.Viewer.DockContentCubeExplorer"
                    DCCubeExplorer = New DockContentCubeExplorer
                    DCCubeExplorer.Text = "Cube Explorer"
                    DCCubeExplorer.TabText = "Cube Explorer"
                    DCCubeExplorer.Icon = GetIcon(GeneralIcons16.CubeDescription)
                    Return DCCubeExplorer

                ' The Pareto and Segments graph contents share the same icon and differ only in
                ' type and caption.
                Case "DockContentABCGraph2DPareto", "GarroTix.CubePlayer.Viewer.DockContentABCGraph2DPareto"
                    DCABCGraph2DPareto = New DockContentABCGraph2DPareto
                    DCABCGraph2DPareto.Text = "Pareto"
                    DCABCGraph2DPareto.TabText = "Pareto"
                    DCABCGraph2DPareto.Icon = GetIcon(GeneralIcons16.Pareto)
                    Return DCABCGraph2DPareto

                Case "DockContentABCGraph2DSegments", "GarroTix.CubePlayer.Viewer.DockContentABCGraph2DSegments"
                    DCABCGraph2DSegments = New DockContentABCGraph2DSegments
                    DCABCGraph2DSegments.Text = "Segments"
                    DCABCGraph2DSegments.TabText = "Segments"
                    DCABCGraph2DSegments.Icon = GetIcon(GeneralIcons16.Pareto)
                    Return DCABCGraph2DSegments

                ' Text holds the long descriptive title, while TabText stays short for the tab
                ' strip. The same pattern is used for the designer data content below.
                Case "FormDCABCDesignerData", "GarroTix.CubePlayer.Viewer.FormDCABCDesignerData"
                    DCABCDesignerData = New FormDCABCDesignerData
                    DCABCDesignerData.Text = "Member , Filter, Measures - Members"
                    DCABCDesignerData.TabText = "Member Data"
                    DCABCDesignerData.Icon = GetIcon(GeneralIcons16.Member_data)
                    Return DCABCDesignerData

                Case "FormQueryCommentSource", "GarroTix.CubePlayer.Viewer.FormQueryCommentSource"

                    DCCommentExplorer = New FormQueryCommentSource
                    DCCommentExplorer.Text = "Comments"
                    DCCommentExplorer.TabText = "Comments"
                    DCCommentExplorer.Icon = GetIcon(GeneralIcons16.Comment)

                    Return DCCommentExplorer

                Case "FormQueryFilterSource", "GarroTix.CubePlayer.Viewer.FormQueryFilterSource"

                    DCFilterExplorer = New FormQueryFilterSource
                    ' HideOnClose keeps this filter window alive when the user closes it, so the
                    ' field still refers to the same instance.
                    DCFilterExplorer.HideOnClose = True

                    DCFilterExplorer.Text = "Filters"
                    DCFilterExplorer.TabText = "Filters"
                    DCFilterExplorer.Icon = GetIcon(GeneralIcons16.Filter)

                    Return DCFilterExplorer

                Case "DockContentGraph2DStyle", "GarroTix.CubePlayer.Viewer.DockContentGraph2DStyle"
                    DCQuerySettingsGraph2DExplorer = New DockContentGraph2DStyle
                    DCQuerySettingsGraph2DExplorer.Text = "Graph2D Settings"
                    DCQuerySettingsGraph2DExplorer.TabText = "Graph2D Settings"
                    DCQuerySettingsGraph2DExplorer.Icon = GetIcon(GeneralIcons16.CubeFireSection)
                    Return DCQuerySettingsGraph2DExplorer

                Case "DockContentTableStyle", "GarroTix.CubePlayer.Viewer.DockContentTableStyle"
                    DCQuerySettingsTableExplorer = New DockContentTableStyle
                    DCQuerySettingsTableExplorer.Text = "Table Settings"
                    DCQuerySettingsTableExplorer.TabText = "Table Settings"
                    DCQuerySettingsTableExplorer.Icon = GetIcon(GeneralIcons16.Cube)
                    Return DCQuerySettingsTableExplorer


                ' The MDX command editor is stored in DCQueryEditorExplorer, so code that reaches
                ' the editor through that field gets this instance after a reload.
                Case "DockContentMDXCommand", "GarroTix.CubePlayer.Viewer.DockContentMDXCommand"
                    DCQueryEditorExplorer = New DockContentMDXCommand
                    DCQueryEditorExplorer.Text = "Mdx Command"
                    DCQueryEditorExplorer.TabText = "Mdx Command"
                    DCQueryEditorExplorer.Icon = GetIcon(GeneralIcons16.DataExport)
                    Return DCQueryEditorExplorer

                Case "DockContentFindReplace", "GarroTix.CubePlayer.Viewer.DockContentFindReplace"
                    DCFindReplace = New DockContentFindReplace
                    DCFindReplace.Text = "Find and Replace"
                    DCFindReplace.TabText = "Find and Replace"
                    DCFindReplace.Icon = GetIcon(GeneralIcons16.Find)
                    Return DCFindReplace

                Case "DockContentMemberProperty", "GarroTix.CubePlayer.Viewer.DockContentMemberProperty"
                    DCMemberPropertyExplorer = New DockContentMemberProperty
                    DCMemberPropertyExplorer.Text = "Member Property"
                    DCMemberPropertyExplorer.TabText = "Member Property"
                    DCMemberPropertyExplorer.Icon = GetIcon(GeneralIcons16.Property)
                    Return DCMemberPropertyExplorer

                Case "DockContentSetFunctions", "GarroTix.CubePlayer.Viewer.DockContentSetFunctions"
                    DCDesignerMeasureSource = New DockContentSetFunctions
                    DCDesignerMeasureSource.Text = "Row, Column Set Functions"
                    DCDesignerMeasureSource.TabText = "Set Function"
                    DCDesignerMeasureSource.Icon = GetIcon(GeneralIcons16.SetFunctions)
                    Return DCDesignerMeasureSource

                Case "DockContentDesignerData", "GarroTix.CubePlayer.Viewer.DockContentDesignerData"
                    DCDesignerDataSource = New DockContentDesignerData
                    DCDesignerDataSource.Text = "Row , Column , Filter, Measures - Members"
                    DCDesignerDataSource.TabText = "Member Data"
                    DCDesignerDataSource.Icon = GetIcon(GeneralIcons16.Member_data)
                    Return DCDesignerDataSource

                ' An unknown persist string gets no content and none of the fields are touched.
                Case Else
                    Return Nothing
            End Select
        End Function
        ''' <summary>
        ''' Applies the same docking setup to the workspace and registered-objects explorers:
        ''' right-side dock state, any of the four edges allowed, and close-to-hide. The configured
        ''' option then decides the show order and whether one is placed into the other's pane.
        ''' MyCheckState is not read. Each explorer is skipped when its field is Nothing.
        ''' </summary>
        Private Sub PrepareWSandRSExplorer(Optional ByVal MyCheckState As Boolean = False)
            ' There is no Case Else, so a DWOptions value outside these four leaves both explorers
            ' untouched.
            Select Case CPConfiguration.DWOptions
                ' Registered objects is shown first and the workspace second, each as its own
                ' window on the right edge.
                Case CPConfiguration.DWOptionsEnum.None
                    If DCProjectExplorer IsNot Nothing Then
                        DCProjectExplorer.Text = "Registered Objects"
                        DCProjectExplorer.DockPanel = DockingManager
                        DCProjectExplorer.DockPadding.All = 0
                        DCProjectExplorer.CloseButton = True
                        DCProjectExplorer.HideOnClose = True
                        ' The Document area is left out of the allowed areas, so these explorers
                        ' can dock only to the panel edges, not into the document tab area.
                        DCProjectExplorer.DockAreas = DockAreas.DockLeft Or DockAreas.DockRight Or DockAreas.DockTop Or DockAreas.DockBottom
                        DCProjectExplorer.Icon = GetIcon(GeneralIcons16.ListInSolutionExplorer)
                        DCProjectExplorer.DockState = DockState.DockRight
                        DCProjectExplorer.ShowHint = DockState.DockRight
                        DCProjectExplorer.Show(DockingManager)
                    End If
                    If DCWorkspaceExplorer IsNot Nothing Then
                        DCWorkspaceExplorer.Text = "Workspace"
                        DCWorkspaceExplorer.DockPanel = DockingManager
                        DCWorkspaceExplorer.DockPadding.All = 0
                        DCWorkspaceExplorer.CloseButton = True
                        DCWorkspaceExplorer.HideOnClose = True
                        DCWorkspaceExplorer.DockAreas = DockAreas.DockLeft Or DockAreas.DockRight Or DockAreas.DockTop Or DockAreas.DockBottom
                        DCWorkspaceExplorer.Icon = GetIcon(GeneralIcons16.WorkspaceExplorer)
                        DCWorkspaceExplorer.DockState = DockState.DockRight
                        DCWorkspaceExplorer.ShowHint = DockState.DockRight
                        DCWorkspaceExplorer.Show(DockingManager)
                    End If

                ' The registered-objects explorer is shown first so that its pane exists when the
                ' workspace explorer is added.
                Case CPConfiguration.DWOptionsEnum.WorkspaceOnly
                    If DCProjectExplorer IsNot Nothing Then
                        DCProjectExplorer.Text = "Registered Objects"
                        DCProjectExplorer.DockPanel = DockingManager
                        DCProjectExplorer.DockPadding.All = 0
                        DCProjectExplorer.CloseButton = True
                        DCProjectExplorer.HideOnClose = True
                        DCProjectExplorer.DockAreas = DockAreas.DockLeft Or DockAreas.DockRight Or DockAreas.DockTop Or DockAreas.DockBottom

                        DCProjectExplorer.Icon = GetIcon(GeneralIcons16.ListInSolutionExplorer)
                        DCProjectExplorer.DockState = DockState.DockRight
                        DCProjectExplorer.ShowHint = DockState.DockRight
                        DCProjectExplorer.Show(DockingManager)
                    End If
                    If DCWorkspaceExplorer IsNot Nothing Then
                        DCWorkspaceExplorer.Text = "Workspace"
                        DCWorkspaceExplorer.DockPanel = DockingManager
                        DCWorkspaceExplorer.DockPadding.All = 0
                        DCWorkspaceExplorer.CloseButton = True
                        DCWorkspaceExplorer.HideOnClose = True
                        DCWorkspaceExplorer.DockAreas = DockAreas.DockLeft Or DockAreas.DockRight Or DockAreas.DockTop Or DockAreas.DockBottom
                        DCWorkspaceExplorer.Icon = GetIcon(GeneralIcons16.WorkspaceExplorer)
                        DCWorkspaceExplorer.DockState = DockState.DockRight
                        DCWorkspaceExplorer.ShowHint = DockState.DockRight
                        ' The workspace explorer is placed into the pane of the registered-objects
                        ' explorer, so that explorer must already be shown by the block above. If
                        ' the registered-objects explorer is Nothing, the workspace explorer is
                        ' shown on its own.
                        If DCProjectExplorer Is Nothing Then
                            DCWorkspaceExplorer.Show(DockingManager)
                        Else
                            DCWorkspaceExplorer.Show(DCProjectExplorer.PanelPane, DCProjectExplorer)
                        End If
                    End If

                ' Shows the same two separate right-docked windows as the None case, but with the
                ' workspace shown first.
                Case CPConfiguration.DWOptionsEnum.ProjectOnly
                    If DCWorkspaceExplorer IsNot Nothing Then
                        DCWorkspaceExplorer.Text = "Workspace"
                        DCWorkspaceExplorer.DockPanel = DockingManager
                        DCWorkspaceExplorer.DockPadding.All = 0
                        DCWorkspaceExplorer.CloseButton = True
                        DCWorkspaceExplorer.HideOnClose = True
                        DCWorkspaceExplorer.DockAreas = DockAreas.DockLeft Or DockAreas.DockRight Or DockAreas.DockTop Or DockAreas.DockBottom
                        DCWorkspaceExplorer.Icon = GetIcon(GeneralIcons16.WorkspaceExplorer)
                        DCWorkspaceExplorer.DockState = DockState.DockRight
                        DCWorkspaceExplorer.ShowHint = DockState.DockRight
                        DCWorkspaceExplorer.Show(DockingManager)
                    End If
                    If DCProjectExplorer IsNot Nothing Then
                        DCProjectExplorer.Text = "Registered Objects"
                        DCProjectExplorer.DockPanel = DockingManager
                        DCProjectExplorer.DockPadding.All = 0
                        DCProjectExplorer.CloseButton = True
                        DCProjectExplorer.HideOnClose = True
                        DCProjectExplorer.DockAreas = DockAreas.DockLeft Or DockAreas.DockRight Or DockAreas.DockTop Or DockAreas.DockBottom
                        DCProjectExplorer.Icon = GetIcon(GeneralIcons16.ListInSolutionExplorer)
                        DCProjectExplorer.DockState = DockState.DockRight
                        DCProjectExplorer.ShowHint = DockState.DockRight
                        DCProjectExplorer.Show(DockingManager)
                    End If

                ' The workspace explorer is shown first, and the registered-objects explorer is
                ' then placed into its pane. This is the reverse of the WorkspaceOnly nesting.
                Case CPConfiguration.DWOptionsEnum.WSAboveRS
                    If DCWorkspaceExplorer IsNot Nothing Then
                        DCWorkspaceExplorer.Text = "Workspace"
                        DCWorkspaceExplorer.DockPanel = DockingManager
                        DCWorkspaceExplorer.DockPadding.All = 0
                        DCWorkspaceExplorer.CloseButton = True
                        DCWorkspaceExplorer.HideOnClose = True
                        DCWorkspaceExplorer.DockAreas = DockAreas.DockLeft Or DockAreas.DockRight Or DockAreas.DockTop Or DockAreas.DockBottom
                        DCWorkspaceExplorer.Icon = GetIcon(GeneralIcons16.WorkspaceExplorer)
                        DCWorkspaceExplorer.DockState = DockState.DockRight
                        DCWorkspaceExplorer.ShowHint = DockState.DockRight
                        DCWorkspaceExplorer.Show(DockingManager)
                    End If
                    If DCProjectExplorer IsNot Nothing Then
                        DCProjectExplorer.Text = "Registered Objects"
                        DCProjectExplorer.DockPanel = DockingManager
                        DCProjectExplorer.DockPadding.All = 0
                        DCProjectExplorer.CloseButton = True
                        DCProjectExplorer.HideOnClose = True
                        DCProjectExplorer.DockAreas = DockAreas.DockLeft Or DockAreas.DockRight Or DockAreas.DockTop Or DockAreas.DockBottom
                        DCProjectExplorer.Icon = GetIcon(GeneralIcons16.ListInSolutionExplorer)
                        DCProjectExplorer.DockState = DockState.DockRight
                        DCProjectExplorer.ShowHint = DockState.DockRight
                        ' When the workspace explorer is Nothing, the registered-objects explorer
                        ' is shown on its own on the docking panel.
                        If DCWorkspaceExplorer Is Nothing Then
                            DCProjectExplorer.Show(DockingManager)
                        Else
                            DCProjectExplorer.Show(DCWorkspaceExplorer.PanelPane, DCWorkspaceExplorer)
                        End If
                    End If

            End Select

        End Sub
        ''' <summary>
        ''' Sets the document style, then returns whatever ReadDockPanelConfiguration reports.
        ''' </summary>
        Private Function InitailiseDockingContents() As Boolean

            ' The document style is set before the configuration is read, so any documents it
            ' restores use docking-window style.
            DockingManager.DocumentStyle = DocumentStyle.DockingWindow

            InitailiseDockingContents = ReadDockPanelConfiguration()
            ' The active-content check flag is raised after reading, whether the read returned
            ' True or False.
            mvarCanCheckActiveContent = True
        End Function
#End Region

#Region "Window Menu"

#Region "Restore Default"

        ''' <summary>
        ''' After the user confirms, deletes the saved layout file and resets the explorer settings.
        ''' The stored defaults become: both explorers visible, workspace stacked with registered
        ''' objects (WSAboveRS). Windows that are open now are not moved by this handler.
        ''' </summary>
        Private Sub OnMenuWindowsReset(ByVal sender As Object, ByVal e As EventArgs) Handles MenuWindowsReset.Click

            Dim lstText As String = ""
            lstText = My.Resources.CubePlayerLocalization.Z00143_WINDOWS_1 & "?" & vbNewLine

            ' Answering No returns before any file or setting is changed.
            If MessageBox.Show(lstText, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Sub

            Try
                ' The directory is created even though only a delete follows, so the layout folder
                ' exists for later saves.
                If Not (Directory.Exists(mvarDockPanelPath)) Then
                    Directory.CreateDirectory(mvarDockPanelPath)
                End If

                ' Deleting a file that is not there is avoided by the existence check. Failures
                ' such as a locked file go to the catch block and are shown to the user.
                If File.Exists(mvarDockPanelFile) Then File.Delete(mvarDockPanelFile)

                ' The flags are set only after the file delete succeeds. An exception there leaves
                ' the configuration unchanged.
                CPConfiguration.ShowRegisteredObjectsExplorer = True
                CPConfiguration.ShowWorkspaceExplorer = True

                CPConfiguration.DWOptions = CPConfiguration.DWOptionsEnum.WSAboveRS

            Catch ex As Exception
                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

#End Region

        ''' <summary>
        ''' Backing field for PEdition. It starts empty and is returned only when neither
        ''' licence-mode override in the getter applies.
        ''' </summary>
        Friend PrEdition As String = ""

        ''' <summary>
        ''' The type of the form in the active document window; Nothing when no document is open.
        ''' </summary>
        Private ReadOnly Property ActiveDocumentType() As Type
            Get
                ' The guard returns Nothing before the form is reached, so the property is never
                ' read through a missing document.
                If DockingManager.ActiveDocument Is Nothing Then Return Nothing
                Return DockingManager.ActiveDocument.DockHandler.Form.GetType()
            End Get
        End Property

        ''' <summary>
        ''' Compares Type objects by reference, so only the exact runtime type matches and a
        ''' subclass of MyType gives False. With no document open, ActiveDocumentType is Nothing, so
        ''' passing Nothing gives True.
        ''' </summary>
        Private Function IsActiveDocumentType(ByVal MyType As Type) As Boolean
            Return ActiveDocumentType Is MyType
        End Function

        ''' <summary>
        ''' For a ProductEdition registration, the user-selected licence mode overrides the stored
        ''' value: mode "PE" returns "PE" and mode "SE" returns "SE". Any other registration or mode
        ''' returns the field PrEdition.
        ''' </summary>
        Public Property PEdition() As String
            Get
                If (ModuleMain.Registration.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.ProductEdition AndAlso UserSelectedLicenseMod = "PE") Then Return "PE"
                If (ModuleMain.Registration.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.ProductEdition AndAlso UserSelectedLicenseMod = "SE") Then Return "SE"
                Return PrEdition
            End Get
            Set(ByVal Value As String)
                ' The setter only writes PrEdition. While a ProductEdition registration has mode
                ' "PE" or "SE", a value set here is not what the getter returns.
                PrEdition = Value
            End Set
        End Property
        ''' <summary>
        ''' Writes the current panel layout to mvarDockPanelFile. When a document is open, the user
        ''' must first agree to close all documents.
        ''' </summary>
        Private Sub OnMenuWindowsSave(ByVal sender As Object, ByVal e As EventArgs) Handles MenuWindowsSave.Click

            Try

                If Me.DockingManager.ActiveDocument IsNot Nothing Then

                    ' Answering No cancels the whole save, not just the document close, so the old
                    ' layout file stays as it was.
                    If MessageBox.Show(My.Resources.CubePlayerLocalization.MESSAGE_CLOSE_ALL_DOCUMENTS, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Sub

                    ' The close-all menu handler is called directly with a Nothing sender and
                    ' empty arguments before the layout is written.
                    OnMenuWindowsCloseAll(Nothing, EventArgs.Empty)

                End If

                If Not (Directory.Exists(mvarDockPanelPath)) Then
                    Directory.CreateDirectory(mvarDockPanelPath)
                End If

                ' The old file is removed first, so a later existence check reflects only the new
                ' write.
                If File.Exists(mvarDockPanelFile) Then File.Delete(mvarDockPanelFile)


                ' The layout is written as XML using the application's default encoding from
                ' EncodingUtility.
                DockingManager.SaveAsXml(mvarDockPanelFile, EncodingUtility.GetDefaultCubePlayerEncoding)

                ' The confirmation appears only when the file exists after saving. Any exception
                ' above skips it and is reported instead.
                If File.Exists(mvarDockPanelFile) Then _
MessageBox.Show(My.Resources.CubePlayerLocalization.MESSAGE_LAYOUT_SAVED, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Catch ex As Exception
                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End Sub

        ''' <summary>
        ''' Toggles whether the window layout is saved when the application closes. The menu's
        ''' pressed state is then set from the stored flag, so the check mark always matches the
        ''' configuration.
        ''' </summary>
        Private Sub OnMenuWindowsSaveOnExit(ByVal sender As Object, ByVal e As EventArgs) Handles MenuWindowsSaveOnExit.Click

            Try

                ' Flipping the stored value first and reading it back keeps the flag and the menu
                ' state in step even if they differed before the click.
                CPConfiguration.SaveWindowLayout = Not (CPConfiguration.SaveWindowLayout)
                MenuWindowsSaveOnExit.Pressed = CPConfiguration.SaveWindowLayout

                ' The message tells the user what happens on the next start, depending on the new
                ' state of the toggle.
                If Not (MenuWindowsSaveOnExit.Pressed) Then
                    Dim lstText As String = ""
                    lstText = "You have selected not to save the window layout." & vbNewLine
                    lstText = lstText & "Next time CubePlayer starts with the last saved window layout."
                    MessageBox.Show(lstText, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    Dim lstText As String = ""
                    lstText = "You have selected to save the window layout." & vbNewLine
                    lstText = lstText & "The window layout will be saved when CubePlayer is closed ." & vbNewLine
                    lstText = lstText & "Next time CubePlayer starts with the saved window layout."
                    MessageBox.Show(lstText, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)

                End If
            Catch ex As Exception
            End Try
        End Sub

#End Region


    End Class

End Namespace
