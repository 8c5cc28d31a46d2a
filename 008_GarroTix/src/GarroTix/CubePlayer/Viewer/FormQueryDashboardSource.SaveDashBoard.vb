' Saves an open query dashboard to a .dashboard-cfg file, optionally registers it in the current
' solution, and keeps the explorer tree views in step. The one-argument SaveQueryDashBoard asks
' for a name and place through DialogCreateFile and clears any registered dashboard or file in the
' way. It then writes the XML and reloads the file as a new QueryDashBoard. That reloaded object
' goes to the two-argument overload, which copies panel sizes and current MDX from the on-screen
' smart panels by position. UpdateParameters rebuilds the parameter nodes of the current panel in
' the workspace tree, and SetPasteSpecialName refreshes the paste-member menu caption; most shared
' state is read through FormMain.MainForm.
Imports System
Imports System.Xml
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D
Imports C1.Win.C1Preview
Imports C1.C1Preview
Imports C1.Win.C1Input
Imports C1.Win.C1FlexGridPrintable
Imports C1.C1Excel
Imports System.IO
Imports Microsoft.AnalysisServices.AdomdClient
Imports System.Windows.Forms
Imports GarroTix
Imports GarroTix.CP3.Expressions
Imports GarroTix.CP3.Expressions.InformationSets
Imports Microsoft.ReportingServices
Imports GarroTix.WinForms
Imports GarroTix.WinForms.Tokenizer
Imports GarroTix.Shared.InteropAdomd
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Utility.Documents
Imports Garrotix.Utility
Imports GarroTix.Forms
Imports GarroTix.Forms.MSOlap80
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Common
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Common.Licensing
Imports GarroTix.Common.Version
Imports GarroTix.Shared.MSOLAP8
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.ABCAnalysis.InteropABCAnalysis
Imports GarroTix.ABCAnalysis.InteropABCAnalysis.QueryDesigner
Imports GarroTix.ABCAnalysis.InteropABCAnalysis.QueryBusinessControl
Imports GarroTix.Shared.InteropAdomd.QueryContext
Imports GarroTix.Connectors.MSOlap80.Constants.EnumNames

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryDashboardSource
    Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDashBoardSource
    Implements GarroTix.Utility.Documents.ISavableDocument


    ''' <summary>
    ''' Nothing is returned; every failure the code detects ends in a message box or a silent exit.
    ''' Any exception escaping the outer Try, including one raised inside the two-argument overload,
    ''' is shown as its message text.
    ''' </summary>
    Private Sub SaveQueryDashBoard(ByRef MyDashBoard As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard)
        Dim allowReplace As Boolean
        Dim errorMssg As String = ""
        Dim blnNew As Boolean = False
        Dim blnReplace As Boolean = False
        Dim strName As String = ""
        Dim strNameSource As String = ""
        Dim strLocation As String = ""
        Dim strDescription As String = ""
        Dim dashBoardInnerXml As String = ""
        Dim intPos As Int32
        Try

            ' The Essentials edition may not save dashboards: the restriction message keyed "DB"
            ' is shown and no dialog opens.
            If FormMain.MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.Essentials Then
                FormMain.MainForm.EditionRestrictionMessasge("DB")
                Exit Sub
            End If

            If FormMain.MainForm.SolutionClient Is Nothing Then Exit Sub

            ' The name returned here only decides whether to go on; an empty result stops the
            ' save, and strName is later overwritten by the dialog's ItemFile.
            strName = FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl.GetDashBoardFileName(strNameSource, 1, 100000)
            If strName = "" Then Exit Sub

            ' The inner XML is read before the dialog so that an empty dashboard stops early; the
            ' same string becomes the root element's content in the stable-build path.
            dashBoardInnerXml = MyDashBoard.GetInnerXML()
            If dashBoardInnerXml = "" Then Exit Sub

            DialogCreateFile.LocationList.Source1 = "DB"
            Dim SaveDialog As DialogCreateFile = New DialogCreateFile
            With SaveDialog
                .ItemExtension = ".dashboard-cfg"
                DialogCreateFile.LocationList.Source1 = "DB"
                .ItemName = MyDashBoard.ItemName


                .RegisteredLocation = FormMain.MainForm.SolutionClient.DashBoardDirectory
                ' Starting folder: if the configured dashboard directory is empty, the solution's
                ' directory is used; otherwise the dashboard's original location wins when it has
                ' one, else the configured directory.
                If FormMain.MainForm.CPConfiguration.DashBoardDirectory.Equals(String.Empty) Then
                    .ItemLocation = FormMain.MainForm.SolutionClient.DashBoardDirectory
                Else
                    If String.IsNullOrEmpty(MyDashBoard.ItemOriginalLocation) Then
                        .ItemLocation = FormMain.MainForm.CPConfiguration.DashBoardDirectory
                    Else
                        .ItemLocation = MyDashBoard.ItemOriginalLocation
                    End If
                End If

                .ItemExtension = ".dashboard-cfg"

                ' The Register box is pre-checked only when the original location matches the
                ' solution's dashboard directory ignoring case, so a dashboard opened from the
                ' solution defaults to being registered again.
                If Not String.IsNullOrEmpty(MyDashBoard.ItemOriginalLocation) AndAlso MyDashBoard.ItemOriginalLocation.ToUpper() = FormMain.MainForm.SolutionClient.DashBoardDirectory.ToUpper Then
                    .ChkRegister.Checked = True
                End If


                .AllowReplacing = True

                ' The dialog is modal and its values are read only when DialogOk is set; on both
                ' paths focus returns to the main form and the dialog is closed and disposed.
                .ShowDialog(FormMain.MainForm)
                If .DialogOk Then
                    blnNew = True

                    strNameSource = .ItemName
                    strName = .ItemFile
                    strLocation = .ItemLocation
                    ' blnReplace carries the dialog's Register choice: true means the file is also
                    ' registered in the solution, so any dashboard already registered under
                    ' strNameSource has to be removed first.
                    blnReplace = .Register
                    strDescription = .ItemDescription
                    allowReplace = .AllowReplacing
                End If
                FormMain.MainForm.FocusEnsure()
                .Close()
                .Dispose()
            End With
            SaveDialog = Nothing
            If Not blnNew Then Exit Sub


            ' blnNew is reused here to mean the target is clear to write. When registering, a
            ' dashboard already registered under that name must unregister successfully, and its
            ' tree node is then removed. A name with no registered dashboard is clear. In a
            ' solution with no dashboards, the target is clear only when an existing file at
            ' strName is deleted. Without registering, an existing file is deleted if allowReplace
            ' is set, and the target is clear either way.
            blnNew = False
            If blnReplace Then
                If allowReplace Then
                    Dim ParentDashBoard As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard
                    If FormMain.MainForm.SolutionClient.QueryDashBoards.Count > 0 Then
                        ParentDashBoard = FormMain.MainForm.SolutionClient.QueryDashBoards.Item(strNameSource)
                        If Not ParentDashBoard Is Nothing Then
                            ' FindNode is reset first so that a node left by an earlier search is
                            ' never removed; FindTreeNode fills it only when it finds the
                            ' dashboard's node.
                            FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl.FindNode = Nothing
                            FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl.FindTreeNode(ParentDashBoard, Nothing, False)
                            Dim objError As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
                            If ParentDashBoard.Client.UnRegisterDashBoard(ParentDashBoard, objError) Then
                                If Not FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl.FindNode Is Nothing Then
                                    intPos = FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl.FindNode.Index
                                    FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl.FindNode.Remove()
                                End If
                                blnNew = True
                            End If
                        Else
                            blnNew = True
                        End If
                    Else
                        If System.IO.File.Exists(strName) Then
                            System.IO.File.Delete(strName)
                            blnNew = True
                        End If
                    End If
                Else
                    blnNew = True
                End If
            Else
                If allowReplace Then

                    If System.IO.File.Exists(strName) Then
                        System.IO.File.Delete(strName)
                    End If
                    blnNew = True
                Else
                    blnNew = True
                End If
            End If
            ' Reached when registration was requested but the old entry or file could not be
            ' cleared; nothing is written.
            If Not blnNew Then
                errorMssg = "Could not add the dashboard." & ControlChars.CrLf
                errorMssg = errorMssg & "Could not replace the dashboard."
                MessageBox.Show(errorMssg, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            ' Stable builds go on to the hand-built XML below. Other builds serialize the form's
            ' QueryDashBoard straight to strName, with the dialog's name and description swapped
            ' in for the save and restored afterwards so the open dashboard keeps its own values
            ' in memory. That file is only added to the repository explorer and is not registered,
            ' whatever the Register box says.
            If GarroTix.Common.Version.VersionSwitch.IsStableVersion Then
            Else
                Dim strOldName As String = QueryDashBoard.ItemName
                QueryDashBoard.ItemName = strNameSource
                Dim strOldDescription As String = QueryDashBoard.ItemDescription
                QueryDashBoard.ItemDescription = strDescription
                QueryDashBoard.Save(strName)
                QueryDashBoard.ItemName = strOldName
                QueryDashBoard.ItemDescription = strOldDescription
                FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.AddFile(strName)
                Exit Sub
            End If

            ' The root element carries the chosen name, an empty location, the Direction as its
            ' declared name, and the description; the declaration is inserted before the root so
            ' it becomes the document's first node.
            Dim objDoc1 As Garrotix.Orion.Core.CubePlayerXmlDocument = New Garrotix.Orion.Core.CubePlayerXmlDocument()
            Dim xmlDec1 As XmlDeclaration = objDoc1.CreateXmlDeclaration("1.0", "UTF-16", "")
            Dim xmlElem1 As XmlElement = objDoc1.CreateElement("QueryDashBoard")
            xmlElem1.SetAttribute("name", strNameSource)
            xmlElem1.SetAttribute("location", "")
            xmlElem1.SetAttribute("Direction", DeclaredName(MyDashBoard.Direction))
            xmlElem1.SetAttribute("description", strDescription)
            objDoc1.AppendChild(xmlElem1)
            objDoc1.InsertBefore(xmlDec1, xmlElem1)
            xmlElem1.InnerXml = dashBoardInnerXml
            ' The group count is taken before the inner Try and drives the index walk over the XML
            ' groups below.
            Dim intMainGourpColl As Int32 = QueryDashBoard.QueryDashBoardGroups.Count
            Dim intChildCount As Integer = 0
            Try
                Dim strMdx As String = QueryDashBoard.QueryDashBoardGroups(0).QueryDashBoardPanels(0).DefaultMdxCommand
                ' Each panel that has histories gets its MdxCommand from the last history entry;
                ' with three histories, entry 2 is used. The root's inner XML is then taken again
                ' from MyDashBoard.
                For Each mainGroupImport As QueryDashBoardGroup In QueryDashBoard.QueryDashBoardGroups
                    For Each panelImport As QueryDashBoardPanel In mainGroupImport.QueryDashBoardPanels
                        If Not panelImport.QueryHistories Is Nothing AndAlso panelImport.QueryHistories.Count > 0 Then
                            panelImport.MdxCommand = panelImport.QueryHistories(panelImport.QueryHistories.Count - 1).MdxCommand
                        End If
                    Next
                Next
                xmlElem1.InnerXml = MyDashBoard.GetInnerXML()
                For countGrp As Integer = 0 To intMainGourpColl - 1
                    ' intChildCount is the last panel index, so a group with four panels runs 0 to
                    ' 3, and a group with none gives -1 and skips the inner loop.
                    intChildCount = QueryDashBoard.QueryDashBoardGroups(countGrp).QueryDashBoardPanels.Count - 1
                    For countPanel As Integer = 0 To intChildCount
                        ' The path assumes the saved XML mirrors the in-memory collections: root
                        ' child 1 holds the groups, each group's child 0 holds its panels, and
                        ' each panel's histories (QueryInternalQueries) are emptied. They are found
                        ' by name: a panel with a datasourceinfo element holds its MdxCommand at
                        ' the place they take in one without it.
                        xmlElem1.ChildNodes(1).ChildNodes(countGrp).ChildNodes(0).ChildNodes(countPanel).SelectSingleNode("QueryInternalQueries").RemoveAll()
                    Next
                Next
            Catch ex As Exception
            End Try

            ' Append is False, so an existing file at strName is overwritten; the encoding comes
            ' from EncodingUtility, and the Finally closes the writer even when Save throws.
            Dim sw_ As New StreamWriter(strName, False, GarroTix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding)
            Try
                objDoc1.Save(sw_)
            Finally
                If Not sw_ Is Nothing Then
                    sw_.Close()
                End If
            End Try

            ' The written file is read back as a new dashboard. An invalid document ends the save
            ' here without a message and without registering or listing the file.
            Dim newQDB1 As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard(FormMain.MainForm.SolutionClient, strName)
            If newQDB1.IsValidDocument Then
                ' The overload updates the reloaded object in memory only; the file written above
                ' is not rewritten here.
                SaveQueryDashBoard(MyDashBoard, newQDB1)
                If blnReplace Then
                    Dim ObjError As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
                    ' On success the project explorer is unhidden, brought to the front, switched
                    ' to tab page index 5, and given a node for the new dashboard; on failure the
                    ' user is told the dashboard is not valid.
                    If FormMain.MainForm.SolutionClient.RegisterDashBoard(newQDB1, ObjError) Then

                        If Not FormMain.MainForm.DCProjectExplorer Is Nothing Then
                            FormMain.MainForm.DCProjectExplorer.IsHidden = False
                            FormMain.MainForm.DCProjectExplorer.BringToFront()
                            If Not FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl Is Nothing Then
                                FormMain.MainForm.DCProjectExplorer.TabMain.SelectedPageIndex = 5
                                FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl.AddQueryDashBoard(newQDB1, False, -1, True)
                            End If
                        End If
                    Else
                        errorMssg = "Could not add the dashboard." & ControlChars.CrLf
                        errorMssg = errorMssg & "Dashboard is not valid."
                        MessageBox.Show(errorMssg, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                Else
                    ' Saves that are not registered only appear in the repository explorer's file
                    ' list.
                    FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.AddFile(strName)
                End If
            End If
        Catch ex As Exception
            Dim errormsg As String = ""
            errormsg = ex.Message
            MessageBox.Show(errormsg, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub


    ''' <summary>
    ''' Copies layout and current MDX from the on-screen smart panels into MyDestination, pairing
    ''' destination group intG with SmartPanelGroups(intG) and panel intP with SmartPanels(intP)
    ''' purely by position. With two destination groups holding three panels and one panel, the
    ''' pairs are (0,0), (0,1), (0,2) and (1,0). A destination of Nothing falls into the empty first
    ''' branch and nothing happens.
    ''' </summary>
    Private Sub SaveQueryDashBoard(ByRef MySource As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard, ByRef MyDestination As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard)
        If MyDestination Is Nothing Then
        ElseIf Not MyDestination.IsValidDocument Then
            Exit Sub
        ElseIf MyDestination.QueryDashBoardGroups Is Nothing Then
            Exit Sub
        ElseIf MyDestination.QueryDashBoardGroups.Count <= 0 Then
            Exit Sub
        ElseIf MainPanelGroup.SmartPanelGroups Is Nothing Then
            Exit Sub
        ElseIf MainPanelGroup.SmartPanelGroups.Count <= 0 Then
            Exit Sub
        Else
            Dim intG As Int32 = 0
            ' intG advances for every destination group, even one with no panels, so that later
            ' groups stay aligned with their smart groups.
            For Each ViewerDBGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardGroup In MyDestination.QueryDashBoardGroups
                If Not ViewerDBGroup.QueryDashBoardPanels Is Nothing Then
                    If ViewerDBGroup.QueryDashBoardPanels.Count > 0 Then
                        Dim intP As Int32 = 0
                        For Each VIewerDBPanel As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel In ViewerDBGroup.QueryDashBoardPanels
                            If Not MainPanelGroup.SmartPanelGroups(intG) Is Nothing Then
                                ' The group's Lag comes from its smart group's PanelPercent and is
                                ' set again for each panel, so a group with no panels keeps its
                                ' old Lag.
                                ViewerDBGroup.Lag = Convert.ToInt32(MainPanelGroup.SmartPanelGroups(intG).PanelPercent)
                                If Not MainPanelGroup.SmartPanelGroups(intG).SmartPanels(intP) Is Nothing Then
                                    If MainPanelGroup.SmartPanelGroups(intG).SmartPanels(intP).Controls.Count > 0 Then
                                        ' The test is for the exact type, so a control derived
                                        ' from CubePlayerDashboardDataSource does not match and
                                        ' its panel is left unchanged.
                                        If MainPanelGroup.SmartPanelGroups(intG).SmartPanels(intP).Controls(0).GetType() Is GetType(CubePlayerDashboardDataSource) Then
                                            Dim panelSource As CubePlayerDashboardDataSource = CType(MainPanelGroup.SmartPanelGroups(intG).SmartPanels(intP).Controls(0), CubePlayerDashboardDataSource)
                                            Dim strSourceMdx As String = String.Empty
                                            ' The checks below only reset strSourceMdx and never
                                            ' stop the block. A missing link therefore makes a
                                            ' later line throw, and the empty Catch leaves that
                                            ' panel's Lag and MdxCommand as they were.
                                            Try
                                                If panelSource Is Nothing Then
                                                    strSourceMdx = ""
                                                End If
                                                If panelSource.CubePlayerResultsTableSource Is Nothing Then
                                                    strSourceMdx = ""
                                                End If
                                                If CType(panelSource.CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult Is Nothing Then
                                                    strSourceMdx = ""
                                                End If
                                                If CType(CType(panelSource.CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult, QueryResult).SourceMdx Is Nothing Then
                                                    strSourceMdx = ""
                                                End If
                                                ' A parameterized panel takes its DefaultMdxCommand;
                                                ' other panels take the MDX their last result was
                                                ' run with.
                                                If panelSource.QueryDashBoardPanel.HasParameters Then
                                                    strSourceMdx = panelSource.QueryDashBoardPanel.DefaultMdxCommand
                                                Else
                                                    strSourceMdx = CType(CType(panelSource.CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult, QueryResult).SourceMdx
                                                End If
                                                VIewerDBPanel.Lag = Convert.ToInt32(MainPanelGroup.SmartPanelGroups(intG).SmartPanels(intP).PanelPercent)
                                                ' The command is replaced only when the MDX found is
                                                ' non-empty and the destination panel has no
                                                ' parameters of its own.
                                                If Not strSourceMdx.Equals(String.Empty) Then
                                                    If Not VIewerDBPanel.HasParameters Then
                                                        VIewerDBPanel.MdxCommand = strSourceMdx
                                                    End If
                                                End If
                                            Catch ex As Exception
                                            End Try
                                        End If
                                    End If
                                End If
                            End If
                            ' intP advances for every destination panel, matched or not, so
                            ' positions stay aligned within the group.
                            intP += 1
                        Next
                    End If
                End If
                intG += 1
            Next
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the parameter nodes of the current panel's entry in the dashboard generator tree.
    ''' It needs a current panel source whose dashboard panel has at least one parameter and whose
    ''' last result has non-empty SourceMdx. When CurrentPanelSource is Nothing, the empty first
    ''' branch makes the call do nothing.
    ''' </summary>
    Private Sub UpdateParameters()
        If CurrentPanelSource Is Nothing Then
        ElseIf CurrentPanelSource.QueryDashBoardPanel Is Nothing Then
            Exit Sub
        ElseIf CurrentPanelSource.QueryDashBoardPanel.QueryParameters Is Nothing Then
            Exit Sub
        ElseIf CurrentPanelSource.QueryDashBoardPanel.QueryParameters.Count <= 0 Then
            Exit Sub
        ElseIf CurrentPanelSource.QueryTableResult Is Nothing Then
            Exit Sub
        ElseIf CType(CurrentPanelSource.QueryTableResult, QueryResult).SourceMdx Is Nothing Then
            Exit Sub
        ElseIf CType(CurrentPanelSource.QueryTableResult, QueryResult).SourceMdx = "" Then
            Exit Sub
        Else

            Dim nodeParameterList As TreeNode = Nothing
            Dim nodeParameters As TreeNode = Nothing

            If Not FormMain.MainForm.DCWorkspaceExplorer Is Nothing Then
                If Not FormMain.MainForm.DCWorkspaceExplorer.DashBoardGeneratorControl Is Nothing Then
                    ' FindNode is cleared before the search so that only a node found for this
                    ' panel is used below.
                    FormMain.MainForm.DCWorkspaceExplorer.DashBoardGeneratorControl.FindNode = Nothing
                    FormMain.MainForm.DCWorkspaceExplorer.DashBoardGeneratorControl.FindTreeNode(CurrentPanelSource.QueryDashBoardPanel, Nothing, True)
                End If
            End If

            ' The found node is scrolled into view and becomes the parent whose children are
            ' rebuilt; if no node is found the method stops.
            If Not FormMain.MainForm.DCWorkspaceExplorer Is Nothing AndAlso Not FormMain.MainForm.DCWorkspaceExplorer.DashBoardGeneratorControl Is Nothing AndAlso Not FormMain.MainForm.DCWorkspaceExplorer.DashBoardGeneratorControl.FindNode Is Nothing Then
                FormMain.MainForm.DCWorkspaceExplorer.DashBoardGeneratorControl.FindNode.EnsureVisible()
                nodeParameterList = FormMain.MainForm.DCWorkspaceExplorer.DashBoardGeneratorControl.FindNode
            End If
            If nodeParameterList Is Nothing Then
                Exit Sub
            End If

            Try
                Dim strList As GarroTix.Strings.StringCollection = New GarroTix.Strings.StringCollection()
                Dim objPr As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter
                For Each objPr In CurrentPanelSource.QueryDashBoardPanel.QueryParameters
                    If Not objPr.MdxParameterDefaultValue Is Nothing Then
                        If Not CType(CurrentPanelSource.QueryTableResult, QueryResult).SourceMdx.Contains(objPr.MdxParameterDefaultValue) Then
                        End If
                    End If
                Next

                If strList.Count = 0 Then
                    Exit Sub
                End If

                Dim strParam As String = ""
                ' Each listed name is looked up in the panel's parameter collection and names not
                ' found are skipped. A found parameter is unregistered from its parent, and only
                ' on success is its link removed from the owning dashboard.
                For Each strParam In strList

                    objPr = Nothing
                    objPr = CurrentPanelSource.QueryDashBoardPanel.QueryParameters.Item(strParam)
                    If Not objPr Is Nothing Then

                        Dim objErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
                        If objPr.Parent.UnRegisterQueryParameter(objPr, objErrorInfo) Then
                            If Not CurrentPanelSource.QueryDashBoardPanel.QueryDashBoard Is Nothing Then
                                CurrentPanelSource.QueryDashBoardPanel.QueryDashBoard.RemoveLinkedParameter(CurrentPanelSource.QueryDashBoardPanel, strParam)
                            End If
                        End If
                    End If
                Next

                ' The panel node's children are replaced by a single "Parameters" node using image
                ' index 0, tagged with the parameter collection, and AddQueryParameters fills it.
                ' Any exception in this block is swallowed, which can leave the tree part-built.
                nodeParameterList.Nodes.Clear()
                nodeParameters = New TreeNode("Parameters", 0, 0)
                nodeParameters.Tag = CurrentPanelSource.QueryDashBoardPanel.QueryParameters
                nodeParameterList.Nodes.Add(nodeParameters)
                FormMain.MainForm.DCWorkspaceExplorer.DashBoardGeneratorControl.AddQueryParameters(CurrentPanelSource.QueryDashBoardPanel, nodeParameters)

            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The caption is reset to the localized paste-member text each time, so captions never pile
    ''' up. With a clipboard member captioned "Sales", the result is that text followed by "
    ''' (Sales)".
    ''' </summary>
    Protected Overrides Sub SetPasteSpecialName()
        Me.mvarMenuPasteMember.Text = My.Resources.CubePlayerLocalization.ELEMENT_PASTE_MEMBER
        If Not mvarQueryClipBoardMember Is Nothing Then
            Me.mvarMenuPasteMember.Text &= " (" & mvarQueryClipBoardMember.Caption & ")"
        End If
    End Sub

End Class

End Namespace
