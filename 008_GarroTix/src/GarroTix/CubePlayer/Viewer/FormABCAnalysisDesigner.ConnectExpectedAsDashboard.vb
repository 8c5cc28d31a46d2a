' Turns the current ABC analysis's expected results into a new designer dashboard. After a
' direction prompt, it lays out panels Ae, Be, Ce, De, Ee, Fe and Aggregate in one or two groups,
' then fills each panel with a query editor built from the current simulation's MDX. The single
' override works in three stages: build the empty panel tree, create and validate the dashboard's
' XML node, then walk every group's panels with one running index. That index picks both the MDX
' builder and the editor name, and panels whose query comes back empty are dropped. The dashboard
' is handed to the main form only at the very end, so a failure or an invalid document before then
' leaves it unregistered, while editors already created stay in the workspace.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.Remoting
Imports System.ServiceProcess
Imports C1.C1Excel
Imports C1.Win.C1FlexGrid
Imports GarroTix.Utility
Imports GarroTix.Utility.Documents
Imports GarroTix.Common.Tooltips
Imports GarroTix.WinForms.Windows
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.Orion.Core.Connectors
Imports GarroTix.BIAnalysis.ABC
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo

Namespace GarroTix.CubePlayer.Viewer
' ***********************************************************************************
'  Form: FormABCAnalysisDesigner
'        Re-display an ABC analysis(Same cube or Different cube) in dashboard
'
Partial Public Class FormABCAnalysisDesigner
    Inherits ABCAnalysisResultSource
    Implements ISavableDocument

#Region "Connect ABC Expected as Dashboard"
    ''' <summary>
    ''' Takes no arguments and reports nothing back. The MDX inputs are read from ABCAnalysisTree
    ''' and from the current simulation of ABCAnalysisTableExpectedSource, and any exception while
    ''' using them is swallowed by the two Try blocks below rather than raised to the caller.
    ''' </summary>
    Protected Overrides Sub OnConnectABCExpectedAsDashboard()

        ' Tag carries the analysis this form is showing. With no Tag there is no name for the
        ' dashboard, so nothing is built and no prompt appears.
        If Me.Tag Is Nothing Then
            Exit Sub
        End If
        ' This is an exact type match, so a Tag holding a subclass of ABCAnalysisParameter also
        ' ends the call here.
        If Me.Tag.GetType() Is GetType(ABCAnalysisParameter) = False Then
            Exit Sub
        End If

        ' Only the Name of this parameter is used, to form the dashboard document name. The cube
        ' name and member limit passed to the MDX builders come from
        ' ABCAnalysisTree.ABCAnalysisParameter instead.
        Dim objABCAnalysisParameter As ABCAnalysisParameter = Me.Tag
        ' Editor files are written under the solution's project location, so without a solution
        ' the method stops before the user is prompted.
        Dim objSolution As Solution = GetSolution("")
        If objSolution Is Nothing Then
            Exit Sub
        End If

        ' bOk and eDirection start as cancelled and Vertical, and they are overwritten only when
        ' the user confirms the dialog.
        Dim dlgDirection As New DialogDocumentDirection
        Dim bOk As Boolean = False
        Dim eDirection As QueryDocumentDirection = QueryDocumentDirection.Vertical

        ' ShowDialog blocks until the user closes the dialog. DialogOk and Direction are read
        ' after that and copied out before the dialog is disposed.
        dlgDirection.ShowDialog()
        If dlgDirection.DialogOk = True Then
            bOk = True
            eDirection = dlgDirection.Direction
        End If

        ' Close and Dispose run only after the needed values have been copied, so nothing below
        ' touches the dialog again.
        dlgDirection.Close()
        dlgDirection.Dispose()
        dlgDirection = Nothing

        ' Cancelling the direction dialog ends the call with no dashboard, panel or editor
        ' created.
        If bOk = False Then
            Exit Sub
        End If

        ' The initial document name is replaced a few lines down by the analysis name plus the
        ' .ABCExpected suffix; for example, an analysis named Sales gives Sales.ABCExpected.
        Dim sFileName As String = ""
        Dim sDocumentName As String = "Dashboard"
        Dim objQueryDashBoard As QueryDashBoard = Nothing
        Dim objVirtualErrorInfoBase As VirtualErrorInfoBase = Nothing
        sDocumentName = objABCAnalysisParameter.Name
        sDocumentName &= ".ABCExpected"
        ' The dashboard file path comes from HelperClass.GetFileName using the repository
        ' dashboard directory, the document name and the .dashboard-cfg extension. The same
        ' directory is stored as ItemLocation below.
        sFileName = HelperClass.GetFileName(FormMain.MainForm.RepositoryDashBoardDirectory, sDocumentName, ".dashboard-cfg", 100000)
        ' The chosen direction is inverted before it is applied: picking Vertical in the dialog
        ' gives a Horizontal dashboard, and the other way round. Any other enum value passes
        ' through unchanged.
        Select Case eDirection
            Case QueryDocumentDirection.Vertical
                eDirection = QueryDocumentDirection.Horizontal
            Case QueryDocumentDirection.Horizontal
                eDirection = QueryDocumentDirection.Vertical
        End Select

        ' The dashboard is built in memory against the main form's solution client. It is not
        ' added to any list until the end of the second Try.
        objQueryDashBoard = New QueryDashBoard(FormMain.MainForm.SolutionClient)
        objQueryDashBoard.Direction = eDirection
        objQueryDashBoard.ItemName = sDocumentName
        objQueryDashBoard.ItemFile = sFileName
        objQueryDashBoard.ItemLocation = FormMain.MainForm.RepositoryDashBoardDirectory

        ' Group 1 always receives Ae, Be and Ce in this order, which fixes their running panel
        ' indexes as 0, 1 and 2 for the fill loop below.
        Dim objQueryDashBoardGroup As New QueryDashBoardGroup(objQueryDashBoard)
        objQueryDashBoardGroup.ItemName = "Group 1"
        objQueryDashBoard.QueryDashBoardGroups.Add(objQueryDashBoardGroup)

        Dim objQueryDashBoardPanel As New QueryDashBoardPanel(objQueryDashBoardGroup)
        objQueryDashBoardPanel.ItemName = "Ae"
        objQueryDashBoardGroup.QueryDashBoardPanels.Add(objQueryDashBoardPanel)
        ' The same variable is reused for each new panel; each instance is added to the group
        ' before the variable is pointed at the next one.
        objQueryDashBoardPanel = New QueryDashBoardPanel(objQueryDashBoardGroup)
        objQueryDashBoardPanel.ItemName = "Be"
        objQueryDashBoardGroup.QueryDashBoardPanels.Add(objQueryDashBoardPanel)
        objQueryDashBoardPanel = New QueryDashBoardPanel(objQueryDashBoardGroup)
        objQueryDashBoardPanel.ItemName = "Ce"
        objQueryDashBoardGroup.QueryDashBoardPanels.Add(objQueryDashBoardPanel)

        ' The D segment is fetched here only to choose the layout. It is requested again with the
        ' same arguments when the De panel is filled later.
        Try
            Dim sMdxSegement As String = ""
            sMdxSegement = String.Empty
            sMdxSegement = ABCAnalysisTableExpectedSource.CurrentABCAnalysisSimulation.GetMdxSegement_D_Expected(ABCAnalysisTree.ColumnClause, _
                                                                       ABCAnalysisTree.WhereClause, _
                                                                       ABCAnalysisTree.DrilldownMember, _
                                                                       ABCAnalysisTree.DrilldownLevel, _
                                                                       ABCAnalysisTree.MeasureName, _
                                                                       ABCAnalysisTree.ABCAnalysisParameter.CubeName, _
                                                                       ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)
            ' With a non-empty D segment, the remaining four panels go into a new Group 2.
            ' Otherwise objQueryDashBoardGroup still refers to Group 1, and they are appended
            ' there, giving one group of seven panels.
            If sMdxSegement <> "" Then
                objQueryDashBoardGroup = New QueryDashBoardGroup(objQueryDashBoard)
                objQueryDashBoardGroup.ItemName = "Group 2"
                objQueryDashBoard.QueryDashBoardGroups.Add(objQueryDashBoardGroup)
                objQueryDashBoardPanel = New QueryDashBoardPanel(objQueryDashBoardGroup)
                objQueryDashBoardPanel.ItemName = "De"
                objQueryDashBoardGroup.QueryDashBoardPanels.Add(objQueryDashBoardPanel)
                objQueryDashBoardPanel = New QueryDashBoardPanel(objQueryDashBoardGroup)
                objQueryDashBoardPanel.ItemName = "Ee"
                objQueryDashBoardGroup.QueryDashBoardPanels.Add(objQueryDashBoardPanel)
                objQueryDashBoardPanel = New QueryDashBoardPanel(objQueryDashBoardGroup)
                objQueryDashBoardPanel.ItemName = "Fe"
                objQueryDashBoardGroup.QueryDashBoardPanels.Add(objQueryDashBoardPanel)
                objQueryDashBoardPanel = New QueryDashBoardPanel(objQueryDashBoardGroup)
                objQueryDashBoardPanel.ItemName = "Aggregate"
                objQueryDashBoardGroup.QueryDashBoardPanels.Add(objQueryDashBoardPanel)
            Else
                ' These are the same four panels in the same order as the branch above, so in
                ' either layout the running index maps De, Ee, Fe and Aggregate to 3 through 6.
                objQueryDashBoardPanel = New QueryDashBoardPanel(objQueryDashBoardGroup)
                objQueryDashBoardPanel.ItemName = "De"
                objQueryDashBoardGroup.QueryDashBoardPanels.Add(objQueryDashBoardPanel)
                objQueryDashBoardPanel = New QueryDashBoardPanel(objQueryDashBoardGroup)
                objQueryDashBoardPanel.ItemName = "Ee"
                objQueryDashBoardGroup.QueryDashBoardPanels.Add(objQueryDashBoardPanel)
                objQueryDashBoardPanel = New QueryDashBoardPanel(objQueryDashBoardGroup)
                objQueryDashBoardPanel.ItemName = "Fe"
                objQueryDashBoardGroup.QueryDashBoardPanels.Add(objQueryDashBoardPanel)
                objQueryDashBoardPanel = New QueryDashBoardPanel(objQueryDashBoardGroup)
                objQueryDashBoardPanel.ItemName = "Aggregate"
                objQueryDashBoardGroup.QueryDashBoardPanels.Add(objQueryDashBoardPanel)
            End If
        Catch ex As Exception
        End Try
        ' If the first Try failed part way, the panels added so far remain and the rest are simply
        ' absent; the loop below walks the actual panel lists, so it only fills what exists. The
        ' XML node is created before any editor is made or pasted.
        Try
            ' Create Dashboard
            objQueryDashBoard.CreateXMLNode()
            ' An invalid document ends the call here, before any editor file is created or
            ' anything is registered.
            If objQueryDashBoard.IsValidDocument = False Then
                Exit Sub
            End If

            ' intPanelIndex is declared outside the group loop and never reset, so it counts
            ' panels across all groups; for example, Group 2's De is index 3, not 0. Inserting or
            ' reordering panels above would shift which builder and name each panel gets.
            Dim intPanelIndex As Integer = 0
            For Each objQueryDashBoardGroup In objQueryDashBoard.QueryDashBoardGroups
                ' A group with no panel list, or with zero panels, is skipped without advancing
                ' the index.
                If objQueryDashBoardGroup.QueryDashBoardPanels Is Nothing = False Then
                    If objQueryDashBoardGroup.QueryDashBoardPanels.Count > 0 Then
                        ' Panels whose editor could not be made are gathered here and removed only
                        ' after the For Each over this group's panels finishes, so the list being
                        ' walked is not changed mid-loop.
                        Dim alQueryDashBoardGroup As New ArrayList
                        For Each objQueryDashBoardPanel In objQueryDashBoardGroup.QueryDashBoardPanels
                            Dim sMdx As String = ""
                            Dim objQueryEditor As QueryEditor = Nothing
                            ' Each case fetches one segment from the current simulation, shrinks
                            ' it with OptimizeMdxCommand and creates an editor file named after
                            ' the panel. An empty segment leaves objQueryEditor as Nothing, which
                            ' marks the panel for removal.
                            Select Case intPanelIndex
                                Case 0
                                    sMdx = ABCAnalysisTableExpectedSource.CurrentABCAnalysisSimulation.GetMdxSegement_A_Expected(ABCAnalysisTree.ColumnClause, _
                                                                       ABCAnalysisTree.WhereClause, _
                                                                       ABCAnalysisTree.DrilldownMember, _
                                                                       ABCAnalysisTree.DrilldownLevel, _
                                                                       ABCAnalysisTree.MeasureName, _
                                                                       ABCAnalysisTree.ABCAnalysisParameter.CubeName, _
                                                                       ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)
                                    If sMdx.Equals(String.Empty) = False Then
                                        Dim sStudioPath As String = ""
                                        Dim sEditorFile As String = ""
                                        Dim sEditorName As String = ""
                                        ' Optimizing is applied only to non-empty MDX, and the
                                        ' optimized text is what both the new editor and the later
                                        ' Paste receive.
                                        sMdx = CommonRoutines.OptimizeMdxCommand(sMdx)
                                        ' For example, project location P and solution item name S
                                        ' give P\S\Editors\Ae.editor-cfg, with the editor named Ae
                                        ' to match its panel.
                                        sStudioPath = objSolution.Project.ItemLocation & "\" & objSolution.ItemName & "\" & "Editors"
                                        sEditorName = "Ae"
                                        sEditorFile = sStudioPath & "\" & sEditorName & ".editor-cfg"
                                        ' The error-info variable is reset before each call that
                                        ' takes it, so a value left from an earlier step is not
                                        ' handed on to this one.
                                        objVirtualErrorInfoBase = Nothing
                                        ' A Nothing result from CreateQueryFile is treated the
                                        ' same as empty MDX: the panel is queued for removal
                                        ' below.
                                        objQueryEditor = CreateQueryFile(objSolution, sEditorFile, sEditorName, sMdx, objVirtualErrorInfoBase)
                                    End If
                                ' Cases 1 through 5 repeat case 0 using the B, C, D, E and F
                                ' builders and the names Be, Ce, De, Ee and Fe.
                                Case 1
                                    sMdx = ""
                                    sMdx = ABCAnalysisTableExpectedSource.CurrentABCAnalysisSimulation.GetMdxSegement_B_Expected(ABCAnalysisTree.ColumnClause, _
                                                                                                                               ABCAnalysisTree.WhereClause, _
                                                                                                                               ABCAnalysisTree.DrilldownMember, _
                                                                                                                               ABCAnalysisTree.DrilldownLevel, _
                                                                                                                               ABCAnalysisTree.MeasureName, _
                                                                       ABCAnalysisTree.ABCAnalysisParameter.CubeName, _
                                                                       ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)
                                    If sMdx.Equals(String.Empty) = False Then
                                        Dim sStudioPath As String = ""
                                        Dim sEditorFile As String = ""
                                        Dim sEditorName As String = ""
                                        sMdx = CommonRoutines.OptimizeMdxCommand(sMdx)
                                        sStudioPath = objSolution.Project.ItemLocation & "\" & objSolution.ItemName & "\" & "Editors"
                                        sEditorName = "Be"
                                        sEditorFile = sStudioPath & "\" & sEditorName & ".editor-cfg"
                                        objVirtualErrorInfoBase = Nothing
                                        objQueryEditor = CreateQueryFile(objSolution, sEditorFile, sEditorName, sMdx, objVirtualErrorInfoBase)
                                    End If
                                Case 2
                                    sMdx = ""
                                    sMdx = ABCAnalysisTableExpectedSource.CurrentABCAnalysisSimulation.GetMdxSegement_C_Expected(ABCAnalysisTree.ColumnClause, _
                                                                                                                               ABCAnalysisTree.WhereClause, _
                                                                                                                               ABCAnalysisTree.DrilldownMember, _
                                                                                                                               ABCAnalysisTree.DrilldownLevel, _
                                                                                                                               ABCAnalysisTree.MeasureName, _
                                                                       ABCAnalysisTree.ABCAnalysisParameter.CubeName, _
                                                                       ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)
                                    If sMdx.Equals(String.Empty) = False Then
                                        Dim sStudioPath As String = ""
                                        Dim sEditorFile As String = ""
                                        Dim sEditorName As String = ""
                                        sMdx = CommonRoutines.OptimizeMdxCommand(sMdx)
                                        sStudioPath = objSolution.Project.ItemLocation & "\" & objSolution.ItemName & "\" & "Editors"
                                        sEditorName = "Ce"
                                        sEditorFile = sStudioPath & "\" & sEditorName & ".editor-cfg"
                                        objVirtualErrorInfoBase = Nothing
                                        objQueryEditor = CreateQueryFile(objSolution, sEditorFile, sEditorName, sMdx, objVirtualErrorInfoBase)
                                    End If
                                ' This calls the same D builder used earlier to pick the layout.
                                ' When it was empty then, De sits in Group 1, and if it is still
                                ' empty here, that panel is removed.
                                Case 3
                                    sMdx = ""
                                    sMdx = ABCAnalysisTableExpectedSource.CurrentABCAnalysisSimulation.GetMdxSegement_D_Expected(ABCAnalysisTree.ColumnClause, _
                                                                                                                               ABCAnalysisTree.WhereClause, _
                                                                                                                               ABCAnalysisTree.DrilldownMember, _
                                                                                                                               ABCAnalysisTree.DrilldownLevel, _
                                                                                                                               ABCAnalysisTree.MeasureName, _
                                                                       ABCAnalysisTree.ABCAnalysisParameter.CubeName, _
                                                                       ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)
                                    If sMdx.Equals(String.Empty) = False Then
                                        Dim sStudioPath As String = ""
                                        Dim sEditorFile As String = ""
                                        Dim sEditorName As String = ""
                                        sMdx = CommonRoutines.OptimizeMdxCommand(sMdx)
                                        sStudioPath = objSolution.Project.ItemLocation & "\" & objSolution.ItemName & "\" & "Editors"
                                        sEditorName = "De"
                                        sEditorFile = sStudioPath & "\" & sEditorName & ".editor-cfg"
                                        objVirtualErrorInfoBase = Nothing
                                        objQueryEditor = CreateQueryFile(objSolution, sEditorFile, sEditorName, sMdx, objVirtualErrorInfoBase)
                                    End If
                                Case 4
                                    sMdx = ""
                                    sMdx = ABCAnalysisTableExpectedSource.CurrentABCAnalysisSimulation.GetMdxSegement_E_Expected(ABCAnalysisTree.ColumnClause, _
                                                                                                                               ABCAnalysisTree.WhereClause, _
                                                                                                                               ABCAnalysisTree.DrilldownMember, _
                                                                                                                               ABCAnalysisTree.DrilldownLevel, _
                                                                                                                               ABCAnalysisTree.MeasureName, _
                                                                       ABCAnalysisTree.ABCAnalysisParameter.CubeName, _
                                                                       ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)
                                    If sMdx.Equals(String.Empty) = False Then
                                        Dim sStudioPath As String = ""
                                        Dim sEditorFile As String = ""
                                        Dim sEditorName As String = ""
                                        sMdx = CommonRoutines.OptimizeMdxCommand(sMdx)
                                        sStudioPath = objSolution.Project.ItemLocation & "\" & objSolution.ItemName & "\" & "Editors"
                                        sEditorName = "Ee"
                                        sEditorFile = sStudioPath & "\" & sEditorName & ".editor-cfg"
                                        objVirtualErrorInfoBase = Nothing
                                        objQueryEditor = CreateQueryFile(objSolution, sEditorFile, sEditorName, sMdx, objVirtualErrorInfoBase)
                                    End If
                                Case 5
                                    sMdx = ""
                                    sMdx = ABCAnalysisTableExpectedSource.CurrentABCAnalysisSimulation.GetMdxSegement_F_Expected(ABCAnalysisTree.ColumnClause, _
                                                                                                                               ABCAnalysisTree.WhereClause, _
                                                                                                                               ABCAnalysisTree.DrilldownMember, _
                                                                                                                               ABCAnalysisTree.DrilldownLevel, _
                                                                                                                               ABCAnalysisTree.MeasureName, _
                                                                       ABCAnalysisTree.ABCAnalysisParameter.CubeName, _
                                                                       ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)
                                    If sMdx.Equals(String.Empty) = False Then
                                        Dim sStudioPath As String = ""
                                        Dim sEditorFile As String = ""
                                        Dim sEditorName As String = ""
                                        sMdx = CommonRoutines.OptimizeMdxCommand(sMdx)
                                        sStudioPath = objSolution.Project.ItemLocation & "\" & objSolution.ItemName & "\" & "Editors"
                                        sEditorName = "Fe"
                                        sEditorFile = sStudioPath & "\" & sEditorName & ".editor-cfg"
                                        objVirtualErrorInfoBase = Nothing
                                        objQueryEditor = CreateQueryFile(objSolution, sEditorFile, sEditorName, sMdx, objVirtualErrorInfoBase)
                                    End If
                                ' Index 6 is the last panel created. The Aggregate builder also
                                ' takes DrilldownHierarchy, passed just before MaxMembers.
                                Case 6
                                    sMdx = ""
                                    sMdx = ABCAnalysisTableExpectedSource.CurrentABCAnalysisSimulation.GetMdxSegement_Aggregate_Expected(ABCAnalysisTree.ColumnClause, _
                                                                                                                               ABCAnalysisTree.WhereClause, _
                                                                                                                               ABCAnalysisTree.DrilldownMember, _
                                                                                                                               ABCAnalysisTree.DrilldownLevel, _
                                                                                                                               ABCAnalysisTree.MeasureName, _
                                                                       ABCAnalysisTree.ABCAnalysisParameter.CubeName, _
               ABCAnalysisTree.DrilldownHierarchy, _
                                                                       ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)
                                    If sMdx.Equals(String.Empty) = False Then
                                        Dim sStudioPath As String = ""
                                        Dim sEditorFile As String = ""
                                        Dim sEditorName As String = ""
                                        sMdx = CommonRoutines.OptimizeMdxCommand(sMdx)
                                        sStudioPath = objSolution.Project.ItemLocation & "\" & objSolution.ItemName & "\" & "Editors"
                                        sEditorName = "Aggregate"
                                        sEditorFile = sStudioPath & "\" & sEditorName & ".editor-cfg"
                                        objVirtualErrorInfoBase = Nothing
                                        objQueryEditor = CreateQueryFile(objSolution, sEditorFile, sEditorName, sMdx, objVirtualErrorInfoBase)
                                    End If
                            End Select

                            ' Only panels that got an editor are kept: the editor is added to the
                            ' workspace first, then its query text is pasted into the panel.
                            If Not objQueryEditor Is Nothing Then
                                Me.AddQueryEditorToWorkspace(objQueryEditor)
                                objQueryDashBoardPanel.Paste(objQueryEditor, _
                                                       sMdx, _
                                                       False)
                                ' After pasting, each panel is renamed to the same name it was
                                ' created with. This index-to-name mapping must stay in step with
                                ' the first Select Case and with the panel creation order.
                                Select Case intPanelIndex
                                    Case 0
                                        objQueryDashBoard.RenameQueryDocumentPanel(objQueryDashBoardPanel, "Ae", objVirtualErrorInfoBase, False)
                                    Case 1
                                        objQueryDashBoard.RenameQueryDocumentPanel(objQueryDashBoardPanel, "Be", objVirtualErrorInfoBase, False)
                                    Case 2
                                        objQueryDashBoard.RenameQueryDocumentPanel(objQueryDashBoardPanel, "Ce", objVirtualErrorInfoBase, False)
                                    Case 3
                                        objQueryDashBoard.RenameQueryDocumentPanel(objQueryDashBoardPanel, "De", objVirtualErrorInfoBase, False)
                                    Case 4
                                        objQueryDashBoard.RenameQueryDocumentPanel(objQueryDashBoardPanel, "Ee", objVirtualErrorInfoBase, False)
                                    Case 5
                                        objQueryDashBoard.RenameQueryDocumentPanel(objQueryDashBoardPanel, "Fe", objVirtualErrorInfoBase, False)
                                    Case 6
                                        objQueryDashBoard.RenameQueryDocumentPanel(objQueryDashBoardPanel, "Aggregate", objVirtualErrorInfoBase, False)
                                End Select

                            Else
                                ' No editor means this panel has no query, so it is queued for
                                ' removal after the group's loop.
                                alQueryDashBoardGroup.Add(objQueryDashBoardPanel)

                            End If
                            ' The index advances for every panel, kept or not, so a dropped panel
                            ' does not shift the builders used for later panels.
                            intPanelIndex += 1
                        Next
                        ' Removal runs once per group, after all of that group's panels have been
                        ' visited.
                        If alQueryDashBoardGroup.Count > 0 Then
                            Dim enmuQueryDashBoardPanel As IEnumerator = alQueryDashBoardGroup.GetEnumerator()
                            While (enmuQueryDashBoardPanel.MoveNext())
                                ' Only objects of exactly type QueryDashBoardPanel are
                                ' unregistered, which matches everything the list is given above.
                                If enmuQueryDashBoardPanel.Current.GetType() Is GetType(QueryDashBoardPanel) Then
                                    objQueryDashBoardPanel = enmuQueryDashBoardPanel.Current
                                    Try
                                        objVirtualErrorInfoBase = Nothing
                                        ' Each removal has its own Try, so one failing unregister
                                        ' does not stop the others in the group. Its last argument
                                        ' is True, unlike the False passed to Paste and
                                        ' RenameQueryDocumentPanel.
                                        objQueryDashBoardGroup.UnRegisterQueryLayoutPanel(objQueryDashBoardPanel, _
                                                                                          objVirtualErrorInfoBase, _
                                                                                          True)
                                    Catch ex As Exception
                                        ' Do nothing
                                    End Try
                                End If
                            End While
                        End If
                    End If
                End If
            Next objQueryDashBoardGroup
            ' The Designer type and the friendly name are set only after every panel has been
            ' filled or removed.
            objQueryDashBoard.Type = DashBoardType.Designer
            objQueryDashBoard.FriendlyName = sDocumentName
            ' The finished dashboard is added to the solution client's TempQueryDashBoards list,
            ' then shown through the workspace explorer's dashboard generator control.
            FormMain.MainForm.SolutionClient.TempQueryDashBoards.Add(objQueryDashBoard)
            FormMain.MainForm.DCWorkspaceExplorer.DashBoardGeneratorControl.AddQueryDashBoard(objQueryDashBoard, True)
        Catch ex As Exception
            ' Any exception from XML creation onward ends the call silently. Editors already added
            ' to the workspace remain, and the dashboard stays unregistered if the failure came
            ' before the two registration calls above.
            Return
        End Try
    End Sub

#End Region

End Class
End Namespace
