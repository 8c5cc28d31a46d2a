' Implements part of the main viewer window: ribbon tab selection, access to the report and
' solution clients and configuration, licence state, lookups of open history documents and server
' connections, hiding and restoring the docking panels, and the rules for which explorer panels
' suit the active document. Every licence property first checks ModuleMain.IsRegistered and a
' non-Nothing Registration, and the edition answers also depend on UserSelectedLicenseMod.
' HideAllDockingContents_1 saves each panel's hidden flag into the Old* fields and
' ShowAllDockingContents_1 reads them back and then resets them, so a hide must come before the
' matching show. The explorer checks all test the active document and its form's Tag first, then
' compare the form's full type name as a string.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart

Imports GarroTix.Common.Licensing
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Imports GarroTix.Connectors.MSOlap80.Adapters

Imports GarroTix.Forms.MSOlap80
Imports GarroTix.Forms.MSOlap80.Winows
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Forms.MSOlap80.InteropAdomd

Imports GarroTix.Forms.Winows.MainForms.Internals
Imports GarroTix.Forms.Winows.MainForms.ribbon

Imports GarroTix.Winows.Controls.GridPrintable

Imports GarroTix.UnsafeControls.Winows.Controls

Imports GarroTix.Forms.Cubes.QueryDashboard
Imports GarroTix.Forms.Cubes.QueryResults
Imports GarroTix.Forms.Cubes.QueryMultiResults

Imports GarroTix.Forms.Cubes.QueryStaticReportSingle
Imports GarroTix.Forms.Cubes.QueryStaticReportMulti

Imports GarroTix.Forms.Cubes.QueryPrint

Imports GarroTix.Forms.Cubes.QueryPrintedit
Imports GarroTix.Forms.Cubes.ABCAnalysisDesigner
Imports GarroTix.Forms.Cubes.ReportViewer

Imports GarroTix.Forms.CubeExplorers.ProjectExplorers

Imports GarroTix.Repositories.MSOlap80
Imports GarroTix.Repositories.MSOlap80.Licence

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
    Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization
    Implements GarroTix.Orion.Applications.IApplication
    Implements GarroTix.Orion.Core.IParticle


    ''' <summary>
    ''' Compares SelectedTab with each ribbon tab's ID in a fixed order (Home, Edit, Designer,
    ''' Table, Graph, Dashboard, Measures) and selects the first match; an ID that matches none
    ''' leaves the current selection unchanged.
    ''' </summary>
    Private Sub SetActiveRibbonTab(ByVal SelectedTab As String)
        ' Nothing or an empty string returns at once, so the current tab stays selected.
        If String.IsNullOrEmpty(SelectedTab) = True Then
            Exit Sub
        End If
        ' Any exception while selecting a tab is swallowed, so the caller gets no sign that the
        ' tab was not selected.
        Try
            If (RTHome.ID = SelectedTab) Then
                RTHome.Selected = True
            ElseIf (RTEdit.ID = SelectedTab) Then
                RTEdit.Selected = True
            ElseIf (RTDesigner.ID = SelectedTab) Then
                RTDesigner.Selected = True
            ElseIf (RTTable.ID = SelectedTab) Then
                RTTable.Selected = True
            ElseIf (RTGraph.ID = SelectedTab) Then
                RTGraph.Selected = True
            ElseIf (RTDashboard.ID = SelectedTab) Then
                RTDashboard.Selected = True
            ElseIf (RTMeasures.ID = SelectedTab) Then
                RTMeasures.Selected = True

            End If
        Catch ex As Exception
            'Do nothing in Particular situation
        End Try

    End Sub

    ''' <summary>
    ''' Gets ReportClient
    ''' </summary>
    Public ReadOnly Property ReportClient() As ReportClient
        Get
            ' Returns the backing field as it stands; nothing is created here, so callers can
            ' receive Nothing if the field has not been set.
            Return mvarReportClient
        End Get
    End Property

    ''' <summary>
    ''' Gets SolutionClient
    ''' </summary>
    Public ReadOnly Property SolutionClient() As Solutions.Client
        Get
            ' Returns the stored field as is; GetConnectionByID and GetConnectionByName both go
            ' through this same field and return Nothing while it is empty.
            Return mvarSolutionClient
        End Get
    End Property

    Friend ReadOnly Property RepositoryDashBoardDirectory() As String
        Get

            ' Returns an empty string instead of Nothing when the repository tree is missing, so
            ' callers can join paths without a null check; DCProjectExplorer itself is still
            ' dereferenced and must exist.
            If DCProjectExplorer.tvRFRepository Is Nothing Then Return "" Else Return DCProjectExplorer.tvRFRepository.DashBoardDirectory
        End Get
    End Property

    ''' <summary>
    ''' Plain wrapper over mvarTabCheck with no side effects; the flag only changes when a caller
    ''' sets it.
    ''' </summary>
    Friend Property IsTabChecking() As Boolean
        Get
            Return mvarTabCheck
        End Get
        Set(ByVal value As Boolean)
            mvarTabCheck = value
        End Set
    End Property

    Public ReadOnly Property CPConfiguration() As CPConfiguration
        Get
            ' Returns the current field; ResetConfiguration replaces this instance, so a reference
            ' kept from before a reset keeps pointing at the old configuration.
            Return mvarCPConfiguration
        End Get
    End Property

    ''' <summary>
    ''' Discards the whole current configuration and starts a new one holding a single local
    ''' repository.
    ''' </summary>
    Public Sub ResetConfiguration()
        mvarCPConfiguration = New CPConfiguration()
        ' Builds the path by plain concatenation onto the user's Personal folder, giving
        ' "<Personal>\GarroTix.CubePlayer\LocalRepository".
        Dim DefaultRepository As String = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal) + "\GarroTix.CubePlayer\LocalRepository"
        mvarCPConfiguration.AddLocalRepository(DefaultRepository, True)

    End Sub

    ''' <summary>
    ''' Gets MdxCommand Source - Helps to create MdxCommand list in the specific Cube
    ''' </summary>
    Public ReadOnly Property ControlQueryMdxCommandSource() As QueryMdxCommandSource
        Get
            ' Created on first read and reused afterwards, so every caller shares one instance;
            ' there is no locking around the creation.
            If mvarControlQueryMdxCommandSource Is Nothing Then
                mvarControlQueryMdxCommandSource = New QueryMdxCommandSource()
            End If

            Return mvarControlQueryMdxCommandSource
        End Get
    End Property

    ''' <summary>
    ''' Checks if the current licence is a master licence
    ''' </summary>
    Public ReadOnly Property IsMasterLicence() As Boolean Implements GarroTix.Orion.Applications.IApplication.IsMasterLicence
        Get
            ' An unregistered install, or one with no Registration object, is never a master
            ' licence.
            If ModuleMain.IsRegistered AndAlso Not ModuleMain.Registration Is Nothing Then
                'If User Selected Licence is PE and Current Licence is CP3, then the user is not permitted to use MasetrLicence.
                If ModuleMain.Registration.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.CP3 AndAlso UserSelectedLicenseMod = "PE" Then
                    Return False
                ElseIf ModuleMain.Registration.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.CP3 AndAlso UserSelectedLicenseMod = "SE" Then
                    Return False
                Else
                    Return ModuleMain.Registration.IsMasterLicence
                End If
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets the current product edition
    ''' </summary>
    Public ReadOnly Property ProductEdition() As GarroTix.Common.Licensing.License.ProductLevelEnum Implements GarroTix.Orion.Applications.IApplication.ProductLevel
        Get
            ' Maps the registered edition through the user's chosen mode: CP3 with "PE" gives PE,
            ' CP3 with "SE" gives CP2, anything else returns the registered edition unchanged; an
            ' unregistered install reports CP2.
            If ModuleMain.IsRegistered AndAlso Not ModuleMain.Registration Is Nothing Then
                If ModuleMain.Registration.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.CP3 AndAlso UserSelectedLicenseMod = "PE" Then
                    Return License.ProductLevelEnum.PE

                ElseIf ModuleMain.Registration.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.CP3 AndAlso UserSelectedLicenseMod = "SE" Then
                    ' Example: a registered CP3 licence with UserSelectedLicenseMod "SE" reports
                    ' CP2 here, and IsMasterLicence returns False for the same state.
                    Return License.ProductLevelEnum.CP2
                Else
                    Return ModuleMain.Registration.ProductEdition
                End If
            Else
                Return License.ProductLevelEnum.CP2
            End If

        End Get
    End Property

    ''' <summary>
    ''' Gives an empty string rather than Nothing when unregistered, so callers can show or compare
    ''' the version without a null check.
    ''' </summary>
    Public ReadOnly Property ProductVer() As String Implements GarroTix.Orion.Applications.IApplication.ProductVer
        Get
            If ModuleMain.IsRegistered AndAlso Not ModuleMain.Registration Is Nothing Then

                Return ModuleMain.Registration.ProductVersion
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' An unregistered install reports False, so it is not reported as a trial; only a registration
    ''' flagged as trial returns True.
    ''' </summary>
    Public ReadOnly Property IsTrialLicence() As Boolean Implements GarroTix.Orion.Applications.IApplication.IsTrialLicence
        Get
            If ModuleMain.IsRegistered AndAlso Not ModuleMain.Registration Is Nothing Then
                Return ModuleMain.Registration.IsTrialLicence
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Scans the open documents for a FormQueryHistoryEditorSource whose Tag is a CPHistory with
    ''' the same ObjectID as MyItem, returning the first such document or Nothing. MyItem is passed
    ''' ByRef but never reassigned.
    ''' </summary>
    Private Function CheckObjectExists(ByRef MyItem As CPHistory) As FormQueryHistoryEditorSource

        ' With no active document the scan is skipped and Nothing is returned, even if other
        ' documents are open.
        If Me.DockingManager.ActiveDocument Is Nothing Then
            Return Nothing
        End If
        If Me.DockingManager.DocumentsCount <= 0 Then
            Return Nothing
        End If


        Dim MyDocument As GarroTix.DockingManager.DockContent
        Dim AObject As CPHistory
        ' Any exception, for example MyItem or an ObjectID being Nothing, is caught and returns
        ' Nothing, so a failure looks the same as "not found".
        Try
            For Each MyDocument In Me.DockingManager.Documents

                If Not MyDocument.Tag Is Nothing Then
                    ' Exact type comparison, so a class derived from FormQueryHistoryEditorSource
                    ' is never matched.
                    If (MyDocument).GetType Is GetType(FormQueryHistoryEditorSource) Then
                        If MyDocument.Tag.GetType Is GetType(CPHistory) Then

                            AObject = DirectCast(MyDocument.Tag, CPHistory)
                            ' Both IDs are upper-cased before comparing, so "abc" and "ABC" count
                            ' as the same history item.
                            If AObject.ObjectID.ToUpper.Equals(MyItem.ObjectID.ToUpper) Then
                                Return MyDocument

                            End If
                        End If
                    End If
                End If

            Next
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try


    End Function

    ''' <summary>
    ''' Walks the guard chain from the solution client down to its connection list, returning
    ''' Nothing at the first missing or empty link, then returns the first connection whose ObjectID
    ''' equals MyID.
    ''' </summary>
    Friend Function GetConnectionByID(ByVal MyID As String) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection
        If mvarSolutionClient Is Nothing Then
            Return Nothing
        End If
        If mvarSolutionClient.InteropAdomdServerClient Is Nothing Then
            Return Nothing
        End If
        If mvarSolutionClient.InteropAdomdServerClient.Connections Is Nothing Then
            Return Nothing
        End If
        If mvarSolutionClient.InteropAdomdServerClient.Connections.Count <= 0 Then
            Return Nothing
        End If

        For Each MyConnection As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection In mvarSolutionClient.InteropAdomdServerClient.Connections
            ' String.Equals is case-sensitive here, unlike the upper-cased comparison in
            ' CheckObjectExists; a Nothing MyID matches no connection and the function returns
            ' Nothing.
            If MyConnection.ObjectID.Equals(MyID) Then
                Return MyConnection
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Same guard chain as GetConnectionByID but matches on DisplayName; with duplicate display
    ''' names the first connection in list order wins.
    ''' </summary>
    Friend Function GetConnectionByName(ByVal MyName As String) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection
        If mvarSolutionClient Is Nothing Then
            Return Nothing
        End If
        If mvarSolutionClient.InteropAdomdServerClient Is Nothing Then
            Return Nothing
        End If
        If mvarSolutionClient.InteropAdomdServerClient.Connections Is Nothing Then
            Return Nothing
        End If
        If mvarSolutionClient.InteropAdomdServerClient.Connections.Count <= 0 Then
            Return Nothing
        End If

        For Each MyConnection As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection In mvarSolutionClient.InteropAdomdServerClient.Connections
            ' Case-sensitive comparison, so "Sales" does not match "sales".
            If MyConnection.DisplayName.Equals(MyName) Then
                Return MyConnection
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Clears the child controls of five panels and hides fifteen, without saving their previous
    ''' state. The project and workspace explorers are left alone, and ShowAllDockingContents_1
    ''' cannot restore a layout hidden this way.
    ''' </summary>
    Friend Sub HideAllDockingContents()
        ' Clearing removes the hosted controls, not just their visibility, so these five panels
        ' stay empty when next shown until controls are added to them again.
        DCCubeExplorer.Controls.Clear()
        DCMemberPropertyExplorer.Controls.Clear()
        DCQueryEditorExplorer.Controls.Clear()
        DCQuerySettingsTableExplorer.Controls.Clear()
        DCQuerySettingsGraph2DExplorer.Controls.Clear()

        DCCubeExplorer.IsHidden = True
        DCFunctionsExplorer.IsHidden = True
        DCMemberPropertyExplorer.IsHidden = True
        DCQueryEditorExplorer.IsHidden = True
        DCQuerySettingsTableExplorer.IsHidden = True
        DCQuerySettingsGraph2DExplorer.IsHidden = True
        DCDesignerDataSource.IsHidden = True
        DCDesignerMeasureSource.IsHidden = True
        DCFilterExplorer.IsHidden = True
        DCCommentExplorer.IsHidden = True
        DCABCDesignerData.IsHidden = True
        DCABCGraph2DSegments.IsHidden = True
        DCFormAnalysisExplorer.IsHidden = True
        DCABCGraph2DPareto.IsHidden = True
        DCFindReplace.IsHidden = True

    End Sub
    ''' <summary>
    ''' Which panels were hidden when HideAllDockingContents_1 took its snapshot.
    ''' </summary>
    Private OldWorkSpaceHidden, OldRegObjectsHidden, OldDCCubeExplorerHidden, OldDCFunctionsExplorerHidden, OldDCCommentExplorerHidden, OldDCFilterExplorerHidden As Boolean
    ''' <summary>
    ''' Every Old* flag is read back by ShowAllDockingContents_1 and then reset to False there; the
    ''' WasIt* pair stores the same project-explorer and workspace states a second time, inside
    ''' HideAllDockingContents_1.
    ''' </summary>
    Private OldDCDesignerDataSourceHidden, OldDCDesignerMeasureSourceHidden, OldDCMemberPropertyExplorerHidden, OldDCQueryEditorExplorerHidden, OldDCQuerySettingsTableExplorerHidden, OldDCQuerySettingsGraph2DExplorerHidden As Boolean
    Private OldDCABCDesignerDataHidden, OldDCABCGraph2DSegmentsHidden, OldDCFormAnalysisExplorerHidden, OldDCABCGraph2DParetoHidden, WasItRegObjectsHidden, WasItWorkSpaceHidden As Boolean

    ''' <summary>
    ''' Saves the hidden flag of sixteen panels, then clears and hides the same set as
    ''' HideAllDockingContents and also hides the project and workspace explorers. DCFindReplace is
    ''' hidden but not saved. Calling this twice with no show in between overwrites the saved state
    ''' with all True, so the following show restores nothing.
    ''' </summary>
    Private Sub HideAllDockingContents_1()
        ' The snapshot must be taken before any panel is hidden below; otherwise every saved value
        ' would be True and the restore would keep everything hidden.
        OldWorkSpaceHidden = DCWorkspaceExplorer.IsHidden
        OldRegObjectsHidden = DCProjectExplorer.IsHidden
        OldDCCubeExplorerHidden = DCCubeExplorer.IsHidden
        OldDCFunctionsExplorerHidden = DCFunctionsExplorer.IsHidden

        OldDCCommentExplorerHidden = DCCommentExplorer.IsHidden
        OldDCFilterExplorerHidden = DCFilterExplorer.IsHidden

        OldDCDesignerDataSourceHidden = DCDesignerDataSource.IsHidden
        OldDCDesignerMeasureSourceHidden = DCDesignerMeasureSource.IsHidden
        OldDCMemberPropertyExplorerHidden = DCMemberPropertyExplorer.IsHidden

        OldDCQueryEditorExplorerHidden = DCQueryEditorExplorer.IsHidden
        OldDCQuerySettingsTableExplorerHidden = DCQuerySettingsTableExplorer.IsHidden
        OldDCQuerySettingsGraph2DExplorerHidden = DCQuerySettingsGraph2DExplorer.IsHidden
        OldDCABCDesignerDataHidden = DCABCDesignerData.IsHidden
        OldDCABCGraph2DSegmentsHidden = DCABCGraph2DSegments.IsHidden
        OldDCFormAnalysisExplorerHidden = DCFormAnalysisExplorer.IsHidden
        OldDCABCGraph2DParetoHidden = DCABCGraph2DPareto.IsHidden


        ' Done after the snapshot, so the saved flags describe the layout as the user had it, not
        ' the cleared one.
        DCCubeExplorer.Controls.Clear()
        DCMemberPropertyExplorer.Controls.Clear()
        DCQueryEditorExplorer.Controls.Clear()
        DCQuerySettingsTableExplorer.Controls.Clear()
        DCQuerySettingsGraph2DExplorer.Controls.Clear()

        DCCubeExplorer.IsHidden = True
        DCFunctionsExplorer.IsHidden = True
        DCMemberPropertyExplorer.IsHidden = True
        DCQueryEditorExplorer.IsHidden = True
        DCQuerySettingsTableExplorer.IsHidden = True
        DCQuerySettingsGraph2DExplorer.IsHidden = True
        DCDesignerDataSource.IsHidden = True
        DCDesignerMeasureSource.IsHidden = True
        DCFilterExplorer.IsHidden = True
        DCCommentExplorer.IsHidden = True
        DCABCDesignerData.IsHidden = True
        DCABCGraph2DSegments.IsHidden = True
        DCFormAnalysisExplorer.IsHidden = True
        DCABCGraph2DPareto.IsHidden = True
        DCFindReplace.IsHidden = True


        ' The project explorer is hidden only when it was visible, and WasItRegObjectsHidden
        ' records which case applied.
        If DCProjectExplorer.IsHidden = True Then
            WasItRegObjectsHidden = True
        Else
            WasItRegObjectsHidden = False
            DCProjectExplorer.IsHidden = True
        End If

        ' Same pattern for the workspace explorer, with the prior state kept in
        ' WasItWorkSpaceHidden.
        If DCWorkspaceExplorer.IsHidden = True Then
            WasItWorkSpaceHidden = True
        Else
            WasItWorkSpaceHidden = False
            DCWorkspaceExplorer.IsHidden = True
        End If
    End Sub

    ''' <summary>
    ''' Puts back each panel's hidden flag from the snapshot taken by HideAllDockingContents_1, then
    ''' resets every Old* flag to False. A second call without a new hide therefore unhides every
    ''' panel except find/replace.
    ''' </summary>
    Private Sub ShowAllDockingContents_1()

        ' Only the cube explorer also gets an explicit Show() after being unhidden; the other
        ' panels only have IsHidden set.
        DCCubeExplorer.IsHidden = OldDCCubeExplorerHidden
        If DCCubeExplorer.IsHidden = False Then
            DCCubeExplorer.Show()
        End If
        DCFunctionsExplorer.IsHidden = OldDCFunctionsExplorerHidden

        DCMemberPropertyExplorer.IsHidden = OldDCMemberPropertyExplorerHidden

        DCQueryEditorExplorer.IsHidden = OldDCQueryEditorExplorerHidden
        DCQuerySettingsTableExplorer.IsHidden = OldDCQuerySettingsTableExplorerHidden
        DCQuerySettingsGraph2DExplorer.IsHidden = OldDCQuerySettingsGraph2DExplorerHidden

        DCDesignerDataSource.IsHidden = OldDCDesignerDataSourceHidden
        DCDesignerMeasureSource.IsHidden = OldDCDesignerMeasureSourceHidden
        DCFilterExplorer.IsHidden = OldDCFilterExplorerHidden
        DCCommentExplorer.IsHidden = OldDCCommentExplorerHidden
        DCABCDesignerData.IsHidden = OldDCABCDesignerDataHidden
        DCABCGraph2DSegments.IsHidden = OldDCABCGraph2DSegmentsHidden
        DCFormAnalysisExplorer.IsHidden = OldDCFormAnalysisExplorerHidden
        DCABCGraph2DPareto.IsHidden = OldDCABCGraph2DParetoHidden
        ' Find/replace is never restored and is always left hidden, because its state was not
        ' saved.
        DCFindReplace.IsHidden = True

        ' A workspace that was hidden at snapshot time is left untouched; it is still hidden from
        ' HideAllDockingContents_1, so only the visible case needs work.
        If OldWorkSpaceHidden = True Then
            'Do nothing
        Else
            DCWorkspaceExplorer.IsHidden = False
            DCWorkspaceExplorer.Show()
        End If

        ' Same rule for the project explorer: it is only ever unhidden and shown here, never
        ' hidden.
        If OldRegObjectsHidden = True Then
        Else
            DCProjectExplorer.IsHidden = False
            DCProjectExplorer.Show()
        End If


        ' Resetting to False makes "visible" the default, so the next restore without a fresh
        ' snapshot shows every panel.
        OldWorkSpaceHidden = False
        OldRegObjectsHidden = False
        OldDCCubeExplorerHidden = False
        OldDCFunctionsExplorerHidden = False

        OldDCCommentExplorerHidden = False
        OldDCFilterExplorerHidden = False

        OldDCDesignerDataSourceHidden = False
        OldDCDesignerMeasureSourceHidden = False
        OldDCMemberPropertyExplorerHidden = False


        OldDCQueryEditorExplorerHidden = False
        OldDCQuerySettingsTableExplorerHidden = False
        OldDCQuerySettingsGraph2DExplorerHidden = False
        OldDCABCDesignerDataHidden = False
        OldDCABCGraph2DSegmentsHidden = False
        OldDCFormAnalysisExplorerHidden = False
        OldDCABCGraph2DParetoHidden = False
    End Sub

#Region " Explorer Enabling "
    ''' <summary>
    ''' Run is allowed for the query designer and MDX query forms, and for the report viewer only
    ''' when that viewer says so; every other case returns False. Because matching uses type-name
    ''' strings, renaming or moving a form class silently disables it here.
    ''' </summary>
    Private Function IsRunEnabled() As Boolean
        If Me.DockingManager.ActiveDocument Is Nothing Then
            Return False
        End If
        ' A document whose form has no Tag is treated as having nothing to run, whatever its type.
        If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
            Return False
        End If
        Dim TypeValue As String = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

        If TypeValue = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then
            Return True

        ElseIf TypeValue = "GarroTix.CubePlayer.Viewer.FormMDXQuerySource" Then
            Return True

        ElseIf TypeValue = "GarroTix.CubePlayer.Viewer.FormReportViewer" Then
            ' The cast is applied to ActiveDocument itself while the type name came from
            ' DockHandler.Form, so this relies on the two being the same object.
            Return CType(Me.DockingManager.ActiveDocument, FormReportViewer).IsRunEnabled
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' The cube explorer applies to three forms: the query designer, the ABC analysis designer and
    ''' the MDX query source.
    ''' </summary>
    Private Function IsCubeExplorerEnabled() As Boolean
        If Me.DockingManager.ActiveDocument Is Nothing Then
            Return False
        End If
        If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
            Return False
        End If
        Dim TypeValue As String = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

        If TypeValue = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then
            Return True
        ElseIf TypeValue = "GarroTix.CubePlayer.Viewer.FormABCAnalysisDesigner" Then
            Return True
        ElseIf TypeValue = "GarroTix.CubePlayer.Viewer.FormMDXQuerySource" Then
            Return True

        Else
            Return False
        End If



    End Function

    ''' <summary>
    ''' The function explorer applies only to the MDX query source, the one editor in this file that
    ''' takes typed MDX.
    ''' </summary>
    Private Function IsFunctionDataExplorerEnabled() As Boolean
        If Me.DockingManager.ActiveDocument Is Nothing Then
            Return False
        End If
        If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
            Return False
        End If
        Dim TypeValue As String = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

        If TypeValue = "GarroTix.CubePlayer.Viewer.FormMDXQuerySource" Then
            Return True

        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Member data applies to the query designer and the ABC analysis designer, but not to the MDX
    ''' query source.
    ''' </summary>
    Private Function IsMemberDataExplorerEnabled() As Boolean
        If Me.DockingManager.ActiveDocument Is Nothing Then
            Return False
        End If
        If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
            Return False
        End If
        Dim TypeValue As String = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

        If TypeValue = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then
            Return True
        ElseIf TypeValue = "GarroTix.CubePlayer.Viewer.FormABCAnalysisDesigner" Then
            Return True

        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Measure data applies to the query designer alone, a narrower set than the cube explorer's
    ''' three forms.
    ''' </summary>
    Private Function IsMeasureDataExplorerEnabled() As Boolean
        If Me.DockingManager.ActiveDocument Is Nothing Then
            Return False
        End If
        If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
            Return False
        End If
        Dim TypeValue As String = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

        If TypeValue = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then
            Return True

        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Member properties likewise apply to the query designer alone.
    ''' </summary>
    Private Function IsMemberPropertyExplorerEnabled() As Boolean
        If Me.DockingManager.ActiveDocument Is Nothing Then
            Return False
        End If
        If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
            Return False
        End If
        Dim TypeValue As String = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

        If TypeValue = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then
            Return True

        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' The dashboard and results forms defer to their own IsTableDisplayEnabled, the designer
    ''' always qualifies and the print form never does.
    ''' </summary>
    Private Function IsQueryCommandExplorerEnabled() As Boolean
        If Me.DockingManager.ActiveDocument Is Nothing Then
            Return False
        End If

        If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
            Return False
        End If

        Dim TypeValue As String = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

        If TypeValue = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource" Then
            Return CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).IsTableDisplayEnabled

        ElseIf TypeValue = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then
            Return True

        ElseIf TypeValue = "GarroTix.CubePlayer.Viewer.FormQueryPrintSource" Then
            Return False

        ElseIf TypeValue = "GarroTix.CubePlayer.Viewer.FormQueryResultsSource" Then
            Return CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).IsTableDisplayEnabled
        ElseIf TypeValue = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource" Then
        ElseIf TypeValue = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource" Then

        Else
            Return False
        End If

        Return False
    End Function
    ''' <summary>
    ''' Query settings apply only to the query designer; every other form type, including the
    ''' dashboard and results forms, returns False.
    ''' </summary>
    Private Function IsQuerySettingsExplorerEnabled() As Boolean
        If Me.DockingManager.ActiveDocument Is Nothing Then
            Return False
        End If
        If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
            Return False
        End If
        Dim TypeValue As String = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

        If TypeValue = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then
            Return True

        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Every table-capable form defers to its own IsTableDisplayEnabled, including both static
    ''' report forms; only the print form is refused outright.
    ''' </summary>
    Private Function IsTableSettingsExplorerEnabled() As Boolean
        If Me.DockingManager.ActiveDocument Is Nothing Then
            Return False
        End If

        If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
            Return False
        End If

        Dim TypeValue As String = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
        If TypeValue = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource" Then
            Return CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).IsTableDisplayEnabled

        ElseIf TypeValue = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then
            Return CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).IsTableDisplayEnabled

        ElseIf TypeValue = "GarroTix.CubePlayer.Viewer.FormQueryPrintSource" Then
            Return False

        ElseIf TypeValue = "GarroTix.CubePlayer.Viewer.FormQueryResultsSource" Then
            Return CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).IsTableDisplayEnabled

        ElseIf TypeValue = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource" Then
            Return CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).IsTableDisplayEnabled

        ElseIf TypeValue = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource" Then
            Return CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).IsTableDisplayEnabled

        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' The dashboard, designer and results forms defer to IsGraphPanelPresent; the print and both
    ''' static report branches are empty and end at the final Return False.
    ''' </summary>
    Private Function IsGraph2DSettingsExplorerEnabled() As Boolean
        If Me.DockingManager.ActiveDocument Is Nothing Then
            Return False
        End If
        If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
            Return False
        End If
        Dim TypeValue As String = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
        If TypeValue = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource" Then
            Return CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).IsGraphPanelPresent()

        ElseIf TypeValue = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then
            Return CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).IsGraphPanelPresent()

        ElseIf TypeValue = "GarroTix.CubePlayer.Viewer.FormQueryPrintSource" Then

        ElseIf TypeValue = "GarroTix.CubePlayer.Viewer.FormQueryResultsSource" Then
            Return CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).IsGraphPanelPresent()

        ElseIf TypeValue = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource" Then

        ElseIf TypeValue = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource" Then

        End If

        ' Reached by the empty print and static report branches as well as by any unmatched type,
        ' so all of them disable the graph settings.
        Return False
    End Function
#End Region

End Class
End Namespace
