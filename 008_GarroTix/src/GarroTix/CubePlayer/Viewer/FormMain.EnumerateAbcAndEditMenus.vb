' Menu and toolbar handlers of the main form: option dialogs, a GDI headroom check, hiding and
' restoring docked panels, the comment and ABC analysis explorers, table enumeration, history
' navigation, connection change and the Edit menu. Most handlers first require
' DockingManager.ActiveDocument and a non-Nothing Tag on its form. They then compare the form's
' runtime type against known document forms and forward the command to the matching one, ignoring
' every other type. Shared state is small: IsHideAll remembers the hide/show toggle,
' DCFormAnalysisExplorer is built once and reused, and mvarABCAnalysisClient is created on first
' read of ABCAnalysisClient. The query designer options flow runs in a fixed order: dialog, copy
' of the settings into mvarSolutionClient, optional licence-mode prompt, dispose, save, then
' either exit or an information message.
Imports GarroTix.Utility.Documents
Imports GarroTix.Utility

Imports GarroTix.Orion.Core
Imports GarroTix.Orion.Applications
Imports GarroTix.Connectors.MSOlap80.Parser
Imports GarroTix.Connectors.MSOlap80.Functions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.Interfaces
Imports GarroTix.QueryDesignerX.UI
Imports GarroTix.Connectors.MSOlap80.InteropAdomd.Source
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.DockingManager
Imports GarroTix.KPIDesigner
Imports GarroTix.Connectors.MSOlap80.Repository
Imports GarroTix.Connectors.MSOlap80.AdomdConasZiv.Dimensions
Imports GarroTix.Common
Imports GarroTix.BIAnalysis.ABC

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
    Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization, IApplication, IParticle


    ''' <summary>
    ''' Shows the query designer options and, on OK, pushes the new settings into the solution
    ''' client, saves the configuration and either starts a licence-change exit or tells the user
    ''' the change applies to new objects.
    ''' </summary>
    Private Sub OnMenuConfigQueryDesigner(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuConfigQueryDesigner.Click
        ' Captured before anything is copied, because UserSelectedLicenseMod is overwritten
        ' further down and the licence comparison needs the earlier value.
        Dim oldUserSelectedLicenseMod As String = mvarSolutionClient.UserSelectedLicenseMod
        Dim UpdateUI As Boolean = False

        Dim FormConfigQueryDesigner As New DialogOptionQueryDesigner
        Dim UserHasLicenceChange As Boolean = False
        Dim ex As Exception

        ' The dialog gets LicMod "EE" only for the CubePlayerEnterprise edition; every other
        ' edition gets "OTHER".
        If ModuleMain.Registration.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.CubePlayerEnterprise Then
            FormConfigQueryDesigner.LicMod = "EE"
        Else
            FormConfigQueryDesigner.LicMod = "OTHER"
        End If

        ' Modal, owned by MainForm, so nothing below runs until the user closes it.
        FormConfigQueryDesigner.ShowDialog(MainForm)
        ' Settings are applied only when the dialog reports OK; UpdateUI records that the save and
        ' follow-up message must run after the dialog is released.
        If FormConfigQueryDesigner.DialogOk Then
            UpdateUI = True
            Try
                ' These values are read from CPConfiguration.Designer, which the dialog has
                ' already updated, rather than from the dialog object itself.
                mvarSolutionClient.SetIsCubePlayerUseNonFormatedValue = CPConfiguration.Designer.UseNonFormatedValue
                mvarSolutionClient.SetIsCubePlayerHeirarchyShortNameValue = CPConfiguration.Designer.UseHeirarchyShortName
                mvarSolutionClient.SetIsCubePlayerUseDoubleBlanksValue = CPConfiguration.Designer.UseDoubleBlanks
                mvarSolutionClient.SetCubePlayerStringForcedLineBreak = CPConfiguration.Designer.StringForcedLineBreak
                mvarSolutionClient.SetCubePlayerUseX6 = CPConfiguration.Designer.UseX6
                mvarSolutionClient.SetCubePlayerUseX5 = CPConfiguration.Designer.UseX5

                ' The two autosize thresholds are the exception: they come straight from the
                ' dialog instance, so they must be read before it is disposed below.
                mvarSolutionClient.AutoSizeColTreshold = FormConfigQueryDesigner.AutoSizeColTreshold
                mvarSolutionClient.AutoSizeRowTreshold = FormConfigQueryDesigner.AutoSizeRowTreshold
                mvarSolutionClient.OpenWithApplication = CPConfiguration.Designer.SX4
                ' This overwrites the client's licence mode; the check that follows compares
                ' against the copy taken at the start of the method.
                mvarSolutionClient.UserSelectedLicenseMod = CPConfiguration.Designer.SX1
                mvarSolutionClient.HelpFilePath = CPConfiguration.Designer.SX2
                ' The same SX2 value goes to both the client and the HTML help path, keeping the
                ' two in step.
                HTMLHelp.HTMLHelp.NewHelpPath = CPConfiguration.Designer.SX2
                If ModuleMain.Registration.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.CubePlayerEnterprise Then
                    ' An empty or Nothing previous mode is treated as "EE", so an unset old value
                    ' compared with an SX1 of "EE" raises no prompt.
                    If String.IsNullOrEmpty(oldUserSelectedLicenseMod) Then
                        oldUserSelectedLicenseMod = "EE"
                    End If
                    ' Only a real change of mode asks the user; on Yes both shutdown flags are set
                    ' so the coming exit runs without further messages, and UserHasLicenceChange
                    ' selects the exit path after saving.
                    If oldUserSelectedLicenseMod <> CPConfiguration.Designer.SX1 Then
                        If MessageBox.Show(My.Resources.CubePlayerLocalization.Z00154_IL_0 + " " + oldUserSelectedLicenseMod + " " + My.Resources.CubePlayerLocalization.Z00154_IL_1 + " " + CPConfiguration.Designer.SX1 + " " + My.Resources.CubePlayerLocalization.Z00154_IL_2 + vbCrLf + My.Resources.CubePlayerLocalization.Z00154_IL_3 + "." + vbCrLf + vbCrLf + My.Resources.CubePlayerLocalization.Z00154_IL4 + "?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                            ShutDownWithNoMesage = True
                            ShutDownNOMessage = True
                            UserHasLicenceChange = True
                        End If
                    End If
                End If
            Catch ex
            End Try
        End If
        ' The dialog is released whatever the outcome, and before the save, so the thresholds and
        ' designer values must already have been copied.
        Me.RemoveOwnedForm(FormConfigQueryDesigner)
        FormConfigQueryDesigner.Dispose()
        FormConfigQueryDesigner = Nothing

        If (UpdateUI) Then
            ' Saving comes first so the new settings, including a changed licence mode, are
            ' persisted before the application exits or the message is shown.
            MainForm.CPConfiguration.SAVE()
            Dim MessageString As String = ""
            If UserHasLicenceChange Then
                ' With a confirmed licence change the form exits through OnLicenceChnageExit
                ' instead of showing the information message.
                MainForm.OnLicenceChnageExit(True)
            Else
                ' Two localized lines joined with CR/LF form the message shown when no licence
                ' change is involved.
                MessageString = My.Resources.CubePlayerLocalization.Z00051_CHANGE_WILL_AFFECT_NEW_OBJECT_1 + ControlChars.CrLf
                MessageString += My.Resources.CubePlayerLocalization.Z00051_CHANGE_WILL_AFFECT_NEW_OBJECT_2 + ControlChars.CrLf

                MessageBox.Show(MessageString, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the docking windows options without an owner; nothing is applied here on OK, and the
    ''' dialog is released afterwards.
    ''' </summary>
    Private Sub OnMenuConfigDockingWindows(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuConfigDockingWindows.Click
        Dim FormConfigDockingWindows As New DialogOptionDockingWindows
        FormConfigDockingWindows.ShowDialog()
        If FormConfigDockingWindows.DialogOk Then
        End If
        Me.RemoveOwnedForm(FormConfigDockingWindows)
        FormConfigDockingWindows.Dispose()
        FormConfigDockingWindows = Nothing
    End Sub

    ''' <summary>
    ''' Returns True when the GDI objects already in use plus the expected cost of a new panel (200
    ''' by default) stay within RegistryGDICount; otherwise it warns and returns False. Example:
    ''' with 9850 in use and a limit of 10000, 9850 + 200 = 10050 exceeds the limit and the warning
    ''' appears; with 9800 in use the sum is exactly 10000, which is allowed.
    ''' </summary>
    Friend Function IsNewWindowCreateable(Optional ByVal MyGDICount As Integer = 200) As Boolean
        Dim GDIC As New Connectors.MSOlap80.AdomdInterop.QueryContext.GDICounter
        If GDIC Is Nothing Then Return False
        ' Strictly greater than, so reaching the limit exactly still counts as room for the new
        ' panel.
        If (GDIC.GDICount + MyGDICount) > GDIC.RegistryGDICount Then
            Dim MessageString As String = String.Empty
            MessageString = "Executing new panel would exceede the maximum number of available GDI objects on your system." & vbCrLf
            MessageString &= "To execute new panel, please increase your registry setting:" & vbCrLf
            MessageString &= "Software\Microsoft\Windows NT\CurrentVersion\Windows\GDIProcessHandleQuota" & vbCrLf
            MessageString &= "to 16384 instead of the default value, or contact your administrator." & vbCrLf
            MessageString &= "If you do not succeed,please close the already opened document." & vbCrLf
            MessageString &= vbCrLf

            ' The statistics section adds the current count and the limit so the user can compare
            ' the two.
            MessageString &= "Statistics: " & vbCrLf
            MessageString &= "Current Usage of GDI by CubePlayer is : " & GDIC.GDICount.ToString() & vbCrLf
            MessageString &= "System default Usage of GDI is : " & GDIC.RegistryGDICount.ToString


            ' The caller receives False only after the user has dismissed this warning.
            MessageBox.Show(MessageString, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' The toolbar button reuses the menu handler, passing Nothing as sender.
    ''' </summary>
    Private Sub OnToolButtonShowFilters(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolButtonShowFilters.Click
        OnMenuShowFilters(Nothing, EventArgs.Empty)
    End Sub
    ''' <summary>
    ''' Filled on first read of ABCAnalysisClient and reused afterwards.
    ''' </summary>
    Friend mvarABCAnalysisClient As GarroTix.BIAnalysis.ABC.ABCAnalysisClient
    ''' <summary>
    ''' True while the panels are hidden by the hide/show toolbar button; it starts False, so the
    ''' first click hides.
    ''' </summary>
    Private IsHideAll As Boolean

    Private Sub OnToolButtonShowCloseAll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolButtonShowHideAll.Click
        Try
            ' The button text always names the action the next click will perform.
            If IsHideAll Then
                ' Panels are brought back to the visibility HideAllDockingContents_1 saved.
                ShowAllDockingContents_1()
                Me.ToolButtonShowHideAll.Text = My.Resources.CubePlayerLocalization.Z00094_HIDE
            Else
                HideAllDockingContents_1()
                Me.ToolButtonShowHideAll.Text = My.Resources.CubePlayerLocalization.Z00094_SHOW

            End If
            ' The flag flips only after the hide or show and the text change succeed; if either
            ' throws, the flag stays as it was and the next click attempts the same action again.
            Me.IsHideAll = Not (Me.IsHideAll)
        Catch ex As Exception
            Dim x As Integer = 0
        End Try
    End Sub
    ''' <summary>
    ''' Brings the comment explorer back for the active document. A Nothing sender skips Show, so a
    ''' caller passing Nothing only clears the hidden state and re-initialises the explorer.
    ''' </summary>
    Private Sub OnShowComments(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolButtonShowComments.Click
        If DockingManager.ActiveDocument Is Nothing Then Exit Sub
        If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub
        If DCCommentExplorer IsNot Nothing Then
            If DCCommentExplorer.IsHidden Then
                DCCommentExplorer.IsHidden = False
            End If
            If Not sender Is Nothing Then
                DCCommentExplorer.Show()
            End If
            ' Re-initialisation runs on every call, clicked or not, as long as the explorer
            ' exists.
            DCCommentExplorer.InitialiseControlState(False)
        End If
    End Sub
    ''' <summary>
    ''' Forwards enumerate-both to the active document when it is a dashboard, designer or results
    ''' form. Types are compared by full name, and ActiveDocument itself is then cast, so the cast
    ''' relies on it being the form that DockHandler.Form reports.
    ''' </summary>
    Private Sub OnMenuEnumerateBoth(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolButtonTableEnumerateBoth.Click
        If DockingManager.ActiveDocument Is Nothing Then Exit Sub
        If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub
        Dim fn As String = DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

        If fn = GetType(FormQueryDashboardSource).FullName Then
            CType(DockingManager.ActiveDocument, FormQueryDashboardSource).OnTableEnumerateBoth()
        ElseIf fn = GetType(FormQueryDesignerSource).FullName Then
            CType(DockingManager.ActiveDocument, FormQueryDesignerSource).OnTableEnumerateBoth()
        ElseIf fn = GetType(FormQueryResultsSource).FullName Then
            CType(DockingManager.ActiveDocument, FormQueryResultsSource).OnTableEnumerateBoth()
        End If
    End Sub
    ''' <summary>
    ''' Same dispatch as enumerate-both, forwarding the row-only enumeration.
    ''' </summary>
    Private Sub OnMenuEnumerateRow(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolButtonTableEnumerateRow.Click
        If DockingManager.ActiveDocument Is Nothing Then Exit Sub
        If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub
        Dim fn As String = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

        If fn = GetType(FormQueryDashboardSource).FullName Then
            CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).OnTableEnumerateRow()
        ElseIf fn = GetType(FormQueryDesignerSource).FullName Then
            CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).OnTableEnumerateRow()
        ElseIf fn = GetType(FormQueryResultsSource).FullName Then
            CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).OnTableEnumerateRow()
        End If

    End Sub
    ''' <summary>
    ''' Same dispatch again, forwarding the column-only enumeration.
    ''' </summary>
    Private Sub OnMenuEnumerateColumn(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolButtonTableEnumerateColumn.Click
        If DockingManager.ActiveDocument Is Nothing Then Exit Sub
        If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub
        Dim fn As String = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

        If fn = GetType(FormQueryDashboardSource).FullName Then
            CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).OnTableEnumerateColumn()
        ElseIf fn = GetType(FormQueryDesignerSource).FullName Then
            CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).OnTableEnumerateColumn()
        ElseIf fn = GetType(FormQueryResultsSource).FullName Then
            CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).OnTableEnumerateColumn()
        End If


    End Sub

    ''' <summary>
    ''' Makes sure the analysis explorer exists and is shown before asking it for a new ABC
    ''' analysis; the check below covers the case where creation failed to assign it.
    ''' </summary>
    Private Sub OnMenuFileNewABCAnalysis(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFileNewABCAnalysis.Click
        OnMenuAnalysisABC(Nothing, EventArgs.Empty)
        If DCFormAnalysisExplorer IsNot Nothing Then
            DCFormAnalysisExplorer.NewABCAnalysis()
        End If
    End Sub

    ''' <summary>
    ''' Creates the analysis explorer on first use and shows it again on later calls. HideOnClose
    ''' keeps the instance after the user closes it, so later calls take the Else branch and reuse
    ''' it.
    ''' </summary>
    Private Sub OnMenuAnalysisABC(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAnalysisABC.Click
        If DCFormAnalysisExplorer Is Nothing Then
            DCFormAnalysisExplorer = New FormAnalysisExplorer
            DCFormAnalysisExplorer.ResetLocalization()
            DCFormAnalysisExplorer.InitialiseControlState()
            DCFormAnalysisExplorer.DockPanel = DockingManager
            ' Docks into the cube explorer's pane, so DCCubeExplorer must already exist when the
            ' explorer is first created.
            DCFormAnalysisExplorer.PanelPane = DCCubeExplorer.PanelPane
            DCFormAnalysisExplorer.DockPadding.Bottom = 2
            DCFormAnalysisExplorer.DockPadding.Top = 2
            DCFormAnalysisExplorer.DockState = GarroTix.DockingManager.DockState.DockLeft
            DCFormAnalysisExplorer.DockAreas = GarroTix.DockingManager.DockAreas.DockLeft Or GarroTix.DockingManager.DockAreas.DockRight Or GarroTix.DockingManager.DockAreas.DockTop Or GarroTix.DockingManager.DockAreas.DockBottom
            DCFormAnalysisExplorer.HideOnClose = True
            DCFormAnalysisExplorer.CloseButton = True
            DCFormAnalysisExplorer.Parent = Me
            DCFormAnalysisExplorer.Icon = GetIcon(GarroTix.Controls.MSOlap80.AdomdControlBase.GeneralIcons16.StyleWhite)
            ' Hide before Show(DockingManager) so the panel is shown through the docking manager
            ' after all its docking properties have been set.
            DCFormAnalysisExplorer.Hide()
            DCFormAnalysisExplorer.Show(DockingManager)
            DCFormAnalysisExplorer.Activate()
        Else
            DCFormAnalysisExplorer.Show(DockingManager)
            DCFormAnalysisExplorer.Activate()
        End If

    End Sub

    ''' <summary>
    ''' Lazily builds the ABC analysis client on the solution client's InteropAdomdServerClient at
    ''' first access; later reads return the same instance.
    ''' </summary>
    Public ReadOnly Property ABCAnalysisClient() As GarroTix.BIAnalysis.ABC.ABCAnalysisClient
        Get
            If mvarABCAnalysisClient Is Nothing Then
                mvarABCAnalysisClient = New GarroTix.BIAnalysis.ABC.ABCAnalysisClient(SolutionClient.InteropAdomdServerClient)
            End If
            Return mvarABCAnalysisClient

        End Get
    End Property

    ''' <summary>
    ''' Lets the active document refresh its tab menus. Select Case True takes the first case whose
    ''' exact type test (Is, not a subclass test) holds; the ABC designer matches but does nothing,
    ''' and any other type falls through untouched.
    ''' </summary>
    Private Sub UpdateActiveDocumentPopupMenu()
        If DockingManager.ActiveDocument Is Nothing Then Exit Sub
        If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub
        Select Case True
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDashboardSource)
                CType(DockingManager.ActiveDocument, FormQueryDashboardSource).OnUpdateTabMenus()
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource)
                CType(DockingManager.ActiveDocument, FormQueryDesignerSource).OnUpdateTabMenus()
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryResultsSource)
                CType(DockingManager.ActiveDocument, FormQueryResultsSource).OnUpdateTabMenus()
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportSingleSource)
                CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).OnUpdateTabMenus()
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportMultiSource)
                CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).OnUpdateTabMenus()
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormABCAnalysisDesigner)
        End Select
    End Sub

    ''' <summary>
    ''' Both menus are disabled first, so they stay off when there is no active document or it is of
    ''' a type that does not refresh them.
    ''' </summary>
    Private Sub SetMoveIcons()

        Me.MenuEditGotoFirst.Enabled = False
        Me.MenuEditGotoLast.Enabled = False
        If DockingManager.ActiveDocument Is Nothing Then Exit Sub
        If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub
        ' Only the start page and the dashboard, designer and results forms update the history
        ' menus; static reports and the ABC designer match a case but leave both items disabled.
        Select Case True
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormStartPage)
                CType(DockingManager.ActiveDocument, FormStartPage).StartPage.UpdateHistoryMenus()
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDashboardSource)
                CType(DockingManager.ActiveDocument, FormQueryDashboardSource).UpdateHistoryMenus()
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource)
                CType(DockingManager.ActiveDocument, FormQueryDesignerSource).UpdateHistoryMenus()
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryResultsSource)
                CType(DockingManager.ActiveDocument, FormQueryResultsSource).UpdateHistoryMenus()
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportSingleSource)
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportMultiSource)
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormABCAnalysisDesigner)
        End Select
    End Sub

    ''' <summary>
    ''' Jumps to the first history entry of the active document, using the same type dispatch as
    ''' SetMoveIcons; the start page delegates to its inner StartPage.
    ''' </summary>
    Private Sub ToolButtonMoveFirst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEditGotoFirst.Click
        If DockingManager.ActiveDocument Is Nothing Then Exit Sub
        If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub
        Select Case True
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormStartPage)
                CType(DockingManager.ActiveDocument, FormStartPage).StartPage.MoveFirst()
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDashboardSource)
                CType(DockingManager.ActiveDocument, FormQueryDashboardSource).MoveFirst()
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource)
                CType(DockingManager.ActiveDocument, FormQueryDesignerSource).MoveFirst()
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryResultsSource)
                CType(DockingManager.ActiveDocument, FormQueryResultsSource).MoveFirst()
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportSingleSource)
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportMultiSource)
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormABCAnalysisDesigner)
        End Select
    End Sub

    ''' <summary>
    ''' Mirror of the first-entry handler, jumping to the last entry.
    ''' </summary>
    Private Sub ToolButtonMoveLast_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEditGotoLast.Click
        If DockingManager.ActiveDocument Is Nothing Then Exit Sub
        If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub
        Select Case True
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormStartPage)
                CType(DockingManager.ActiveDocument, FormStartPage).StartPage.MoveLast()
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDashboardSource)
                CType(DockingManager.ActiveDocument, FormQueryDashboardSource).MoveLast()
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource)
                CType(DockingManager.ActiveDocument, FormQueryDesignerSource).MoveLast()
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryResultsSource)
                CType(DockingManager.ActiveDocument, FormQueryResultsSource).MoveLast()
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportSingleSource)
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportMultiSource)
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormABCAnalysisDesigner)
        End Select
    End Sub

    ''' <summary>
    ''' Changing connection with documents open requires confirmation; on No nothing is closed and
    ''' the dialog never appears. With no active document the dialog opens straight away.
    ''' </summary>
    Private Sub OnMenuToolsChangeConnection(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuToolsChangeConnection.Click
        If Not Me.DockingManager.ActiveDocument Is Nothing Then
            If MessageBox.Show(My.Resources.CubePlayerLocalization.MESSAGE_CLOSE_ALL_DOCUMENTS, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                Exit Sub
            End If

            ' Order matters: windows are closed before reconfiguring and disconnecting, then the
            ' connection states are refreshed for the dialog that follows.
            OnMenuWindowsCloseAll(Nothing, EventArgs.Empty)
            Dim ClosedWindowInfo As Boolean = True
            Configure(ClosedWindowInfo)
            MainForm.OdspojiSve()
            HelperClass.RefreshConnectionsState()
        End If
        Dim newDialog As New DialogPopupChangeConnection
        newDialog.InitailseControlState()

        newDialog.ShowDialog(Me)
        ' OK needs no handling here; the dialog is released either way.
        If newDialog.DialogOk Then

        End If
        Me.RemoveOwnedForm(newDialog)
        newDialog.Dispose()
        newDialog = Nothing
    End Sub
    ''' <summary>
    ''' Copy is forwarded only to the MDX query editor; every other document type ignores it.
    ''' </summary>
    Private Sub MenuEditCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEditCopy.Click


        If DockingManager.ActiveDocument Is Nothing Then Exit Sub
        If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub
        If DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormMDXQuerySource) Then
            CType(DockingManager.ActiveDocument, FormMDXQuerySource).OnMenuCopy(Nothing, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Cut follows the copy pattern and reaches only the MDX query editor.
    ''' </summary>
    Private Sub MenuEditCut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEditCut.Click

        If DockingManager.ActiveDocument Is Nothing Then Exit Sub
        If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub
        If DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormMDXQuerySource) Then
            CType(DockingManager.ActiveDocument, FormMDXQuerySource).OnMenuCut(Nothing, EventArgs.Empty)
        End If

    End Sub

    ''' <summary>
    ''' Find is likewise limited to the MDX query editor.
    ''' </summary>
    Private Sub MenuEditFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEditFind.Click
        If DockingManager.ActiveDocument Is Nothing Then Exit Sub
        If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub
        If DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormMDXQuerySource) Then
            CType(DockingManager.ActiveDocument, FormMDXQuerySource).OnMenuFind(Nothing, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Paste is forwarded only when the MDX query editor is active.
    ''' </summary>
    Private Sub MenuEditPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEditPaste.Click
        If DockingManager.ActiveDocument Is Nothing Then Exit Sub
        If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub
        If DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormMDXQuerySource) Then
            CType(DockingManager.ActiveDocument, FormMDXQuerySource).OnMenuPaste(Nothing, EventArgs.Empty)
        End If
    End Sub

    Private Sub MenuEditReplace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEditReplace.Click
        If DockingManager.ActiveDocument Is Nothing Then Exit Sub
        If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub
        If DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormMDXQuerySource) Then
            CType(DockingManager.ActiveDocument, FormMDXQuerySource).OnMenuFind(Nothing, EventArgs.Empty)
        End If
    End Sub


    ''' <summary>
    ''' For the start page and the dashboard, designer and results forms, Undo steps back through
    ''' history with MovePrevious; the MDX editor gets its own undo handler, and static reports and
    ''' the ABC designer ignore it.
    ''' </summary>
    Private Sub OnMenuEditUndo(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEditUndo.Click
        If DockingManager.ActiveDocument Is Nothing Then Exit Sub
        If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub
        Select Case True
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormStartPage)
                CType(DockingManager.ActiveDocument, FormStartPage).StartPage.MovePrevious()
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDashboardSource)
                CType(DockingManager.ActiveDocument, FormQueryDashboardSource).MovePrevious()
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource)
                CType(DockingManager.ActiveDocument, FormQueryDesignerSource).MovePrevious()
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryResultsSource)
                CType(DockingManager.ActiveDocument, FormQueryResultsSource).MovePrevious()
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportSingleSource)
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportMultiSource)
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormABCAnalysisDesigner)
            Case DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormMDXQuerySource)
                CType(DockingManager.ActiveDocument, FormMDXQuerySource).OnMenuUndo(Nothing, EventArgs.Empty)
        End Select
    End Sub


End Class
End Namespace
