' Saves the start page's state into an XML document held in shared fields, and also looks up
' solutions, static reports and query dashboards by display name. SaveConnection, SaveWorkspace
' and SaveReport each clear and rebuild one child section under mvarUsersNode from the tree nodes
' on mvarFormStartPage. Each can write mvarDocument to mvarFileName, either directly or through
' OnSaveDocument when TestingSave is True. SaveControlPanel and SaveControlPanel_Moj copy the
' current user node into a new document and write it to a chosen file. Each save path also sets
' strIsReadOnlyPanel_str to "True" when it fails.
Imports GarroTix.CP3.Expressions

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports Cydalio.SuperLibrary.Controls.DimensionTree
Imports GarroTix.Orion.Core
Imports GarroTix.Connectors.MSOlap80
Imports System.Xml


Namespace GarroTix.CubePlayer.Viewer

    Partial Public Class StartPage

#Region " Variables "
#End Region

#Region " Constants "
#End Region

#Region " Gets "
        ''' <summary>
        ''' Walks the chain from FormMain.MainForm down to the project's Solutions collection and
        ''' returns teret as Nothing if the name is Nothing or "" or if any link in the chain is
        ''' Nothing. Otherwise it uses the collection's Item lookup by display name.
        ''' </summary>
        Friend Function GetSolution(ByVal MyDisplayName As String) As Solution

            Dim teret As Solution = Nothing

            If MyDisplayName Is Nothing Then Return teret
            If MyDisplayName = "" Then Return teret

            If FormMain.MainForm.DCProjectExplorer Is Nothing Then Return teret
            If FormMain.MainForm.DCProjectExplorer.DynamicDocumentExplorerControl Is Nothing Then Return teret
            If FormMain.MainForm.DCProjectExplorer.DynamicDocumentExplorerControl.Project Is Nothing Then Return teret
            If FormMain.MainForm.DCProjectExplorer.DynamicDocumentExplorerControl.Project.Solutions Is Nothing Then Return teret

            ' An empty collection returns Nothing before Item is called, so the lookup only runs
            ' when the collection has at least one solution.
            If FormMain.MainForm.DCProjectExplorer.DynamicDocumentExplorerControl.Project.Solutions.Count <= 0 Then Return teret

            teret = FormMain.MainForm.DCProjectExplorer.DynamicDocumentExplorerControl.Project.Solutions.Item(MyDisplayName)

            Return teret

        End Function

        ''' <summary>
        ''' Follows the same guard pattern as GetSolution, but reads SolutionClient.StaticReports. A
        ''' Nothing or "" name, a missing client or collection, or a count of zero all give Nothing.
        ''' </summary>
        Friend Function GetStaticReport(ByVal MyDisplayName As String) As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.StaticReport

            Dim teret As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.StaticReport = Nothing

            If MyDisplayName Is Nothing Then Return teret
            If MyDisplayName = "" Then Return teret

            If FormMain.MainForm.SolutionClient Is Nothing Then Return teret
            If FormMain.MainForm.SolutionClient.StaticReports Is Nothing Then Return teret

            If FormMain.MainForm.SolutionClient.StaticReports.Count <= 0 Then Return teret

            teret = FormMain.MainForm.SolutionClient.StaticReports.Item(MyDisplayName)

            Return teret

        End Function

        ''' <summary>
        ''' Works like GetStaticReport, but looks in SolutionClient.QueryDashBoards. The result is
        ''' Nothing for the same empty-name, missing-object and zero-count cases.
        ''' </summary>
        Friend Function GetQueryDashBoard(ByVal MyDisplayName As String) As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard

            Dim teret As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard = Nothing

            If MyDisplayName Is Nothing Then Return teret
            If MyDisplayName = "" Then Return teret

            If FormMain.MainForm.SolutionClient Is Nothing Then Return teret
            If FormMain.MainForm.SolutionClient.QueryDashBoards Is Nothing Then Return teret

            If FormMain.MainForm.SolutionClient.QueryDashBoards.Count <= 0 Then Return teret

            teret = FormMain.MainForm.SolutionClient.QueryDashBoards.Item(MyDisplayName)

            Return teret

        End Function
#End Region

#Region " Save Connection "
        ''' <summary>
        ''' Rebuilds the connections section from the default connection node and its siblings on
        ''' the same level. It returns without touching the document if SNDefaultConnection is
        ''' Nothing. MyRecordChange is passed on to RecordChanges, and that call is reached only
        ''' when the level has more than one node.
        ''' </summary>
        Friend Sub SaveConnection(Optional ByVal MyRecordChange As Boolean = True)

            Try

                If mvarFormStartPage.SNDefaultConnection Is Nothing Then Exit Sub

                ' The connections element is created and appended under mvarUsersNode on first
                ' use, and reused on later calls.
                If (mvarConnectionsNode Is Nothing) Then
                    mvarConnectionsNode = mvarDocument.CreateElement(ELEMENT_CONNECTIONS)
                    mvarUsersNode.AppendChild(mvarConnectionsNode)
                End If

                ' Removes the section's existing children, and its attributes too through
                ' RemoveAll, so the DisplayName and Property written below replace the earlier
                ' content instead of being added to it.
                If mvarConnectionsNode.ChildNodes.Count > 0 Then
                    mvarConnectionsNode.RemoveAll()
                End If

                ' All three values come from the default node, and its caption and build string
                ' are written first. CDATA sections keep any markup characters in them from being
                ' parsed as XML.
                Dim frame As SuperLevel = mvarFormStartPage.SNDefaultConnection.SuperLevel
                Dim caption As String = mvarFormStartPage.SNDefaultConnection.Caption
                Dim Buildstring As String = mvarFormStartPage.SNDefaultConnection.BuildString()

                Dim xmlElement As XmlElement
                Dim xmlCDataSection As XmlCDataSection

                xmlElement = mvarDocument.CreateElement("DisplayName")
                mvarConnectionsNode.AppendChild(xmlElement)
                xmlCDataSection = mvarDocument.CreateCDataSection(caption)
                xmlElement.AppendChild(xmlCDataSection)

                xmlElement = mvarDocument.CreateElement("Property")
                mvarConnectionsNode.AppendChild(xmlElement)
                xmlCDataSection = mvarDocument.CreateCDataSection(Buildstring)
                xmlElement.AppendChild(xmlCDataSection)

                ' If the default node has no level or no node list, the method leaves here. The
                ' new DisplayName and Property stay only in the in-memory document, because the
                ' save below is not reached.
                If frame Is Nothing Then Exit Sub
                If frame.SuperNodes Is Nothing Then Exit Sub
                ' With only the default node on the level, there is nothing more to add. The
                ' document is written to disk here, and the method exits before RecordChanges.
                ' When TestingSave is False, a Save failure goes to the Catch below.
                If frame.SuperNodes.Count <= 1 Then
                    If TestingSave = True Then
                        OnSaveDocument()
                    Else
                        mvarDocument.Save(mvarFileName)
                    End If
                    Exit Sub
                End If

                Dim myConnection As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection
                Dim index As Integer

                If frame.SuperNodes.Count > 1 Then
                    ' The loop starts at index 1, so node 0 is never handed to AddConnection. For
                    ' example, with a count of 3 only indices 1 and 2 are processed. Nodes that
                    ' are Nothing or have a Nothing Tag are skipped.
                    For index = 1 To frame.SuperNodes.Count - 1
                        If Not (frame.SuperNodes(index) Is Nothing) AndAlso Not (frame.SuperNodes(index).Tag Is Nothing) Then
                            ' The type test uses GetType Is, so it needs an exact type match. A
                            ' Tag whose type derives from Connection does not pass.
                            If (frame.SuperNodes(index).Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection)) Then
                                myConnection = frame.SuperNodes(index).Tag
                                ' The node caption is brought in line with the connection's
                                ' DisplayName before BuildString is read. A rename on the
                                ' connection object is therefore carried over to the tree node.
                                If Not myConnection.DisplayName.Equals(frame.SuperNodes(index).Caption) Then
                                    frame.SuperNodes(index).Caption = myConnection.DisplayName
                                End If
                                Dim Empty As VirtualErrorInfoBase = Nothing
                                AddConnection(myConnection, Empty, frame.SuperNodes(index).BuildString())
                            End If
                        End If
                    Next
                End If

                ' On this path the document is not written to disk within this method. Only
                ' RecordChanges is called after the connections are added.
                RecordChanges(MyRecordChange)

            Catch ex As Exception
                ' The message joins a localized text, a period, two line breaks and the exception
                ' text. After it is shown, strIsReadOnlyPanel_str is set to "True".
                Dim tempMessage As String = ""
                tempMessage = My.Resources.CubePlayerLocalization.Z00106_CPanel & "." & vbCrLf & vbCrLf
                tempMessage &= ex.Message
                System.Windows.Forms.MessageBox.Show(tempMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                MyRecordChange = False
                strIsReadOnlyPanel_str = "True"
            End Try

        End Sub
#End Region

#Region " Save Workspace "
        ''' <summary>
        ''' Mirrors SaveConnection for workspaces. It rebuilds mvarWorkspacesNode from
        ''' SNDefaultWorkspace and then goes through the other nodes on its level. The early exits,
        ''' the disk write for a single-node level and the RecordChanges call follow the same order.
        ''' </summary>
        Friend Sub SaveWorkspace(Optional ByVal MyRecordChange As Boolean = True)

            Try

                If mvarFormStartPage.SNDefaultWorkspace Is Nothing Then Exit Sub

                If (mvarWorkspacesNode Is Nothing) Then
                    mvarWorkspacesNode = mvarDocument.CreateElement(ELEMENT_WORKSPACES)
                    mvarUsersNode.AppendChild(mvarWorkspacesNode)
                End If

                If mvarWorkspacesNode.ChildNodes.Count > 0 Then
                    mvarWorkspacesNode.RemoveAll()
                End If

                Dim frame As SuperLevel = mvarFormStartPage.SNDefaultWorkspace.SuperLevel
                Dim caption As String = mvarFormStartPage.SNDefaultWorkspace.Caption
                Dim Buildstring As String = mvarFormStartPage.SNDefaultWorkspace.BuildString()

                Dim xmlElement As XmlElement
                Dim xmlCDataSection As XmlCDataSection

                xmlElement = mvarDocument.CreateElement("DisplayName")
                mvarWorkspacesNode.AppendChild(xmlElement)
                xmlCDataSection = mvarDocument.CreateCDataSection(caption)
                xmlElement.AppendChild(xmlCDataSection)

                xmlElement = mvarDocument.CreateElement("Property")
                mvarWorkspacesNode.AppendChild(xmlElement)
                xmlCDataSection = mvarDocument.CreateCDataSection(Buildstring)
                xmlElement.AppendChild(xmlCDataSection)

                If frame Is Nothing Then Exit Sub
                If frame.SuperNodes Is Nothing Then Exit Sub

                If frame.SuperNodes.Count <= 1 Then
                    If TestingSave = True Then
                        OnSaveDocument()
                    Else
                        mvarDocument.Save(mvarFileName)
                    End If
                    Exit Sub
                End If

                Dim mySolution As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project
                Dim index As Integer

                If frame.SuperNodes.Count > 1 Then
                    For index = 1 To frame.SuperNodes.Count - 1
                        If Not (frame.SuperNodes(index) Is Nothing) AndAlso Not (frame.SuperNodes(index).Tag Is Nothing) Then
                            ' Only Tags whose exact type is Project are taken. The node caption is
                            ' synced to the project's ItemName before its build string is read.
                            If (frame.SuperNodes(index).Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project)) Then
                                mySolution = frame.SuperNodes(index).Tag
                                If Not mySolution.ItemName.Equals(frame.SuperNodes(index).Caption) Then
                                    frame.SuperNodes(index).Caption = mySolution.ItemName
                                End If
                                ' The second argument is passed as Nothing, while SaveConnection
                                ' passes a typed Nothing variable in the same position.
                                AddWorkSpace(mySolution, Nothing, frame.SuperNodes(index).BuildString())
                            End If
                        End If
                    Next
                End If

                RecordChanges(MyRecordChange)

            Catch ex As Exception
                Dim tempMessage As String = ""
                tempMessage = My.Resources.CubePlayerLocalization.Z00106_CPanel & "." & vbCrLf & vbCrLf
                tempMessage &= ex.Message
                System.Windows.Forms.MessageBox.Show(tempMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                MyRecordChange = False
                strIsReadOnlyPanel_str = "True"
            End Try

        End Sub
#End Region

#Region " Save Reports "
        ''' <summary>
        ''' Rebuilds the report-groups section. It writes five fixed groups from SNDefaultReport1 to
        ''' SNDefaultReport5, then one group for each qualifying extra report level. Unlike the
        ''' connection and workspace saves, it always writes the document to disk before
        ''' RecordChanges.
        ''' </summary>
        Friend Sub SaveReport(Optional ByVal MyRecordChange As Boolean = True)
            Try

                'U ovoj proceduri sacuvaju se izvestaji prikaceni za tabs na Control Panel formi

                If mvarFormStartPage.SNDefaultReport1 Is Nothing Then Exit Sub
                ' If any of the five default report nodes is Nothing, the method exits before the
                ' section is cleared. The stored report groups then stay exactly as they were.
                If mvarFormStartPage.SNDefaultReport2 Is Nothing Then Exit Sub
                If mvarFormStartPage.SNDefaultReport3 Is Nothing Then Exit Sub
                If mvarFormStartPage.SNDefaultReport4 Is Nothing Then Exit Sub
                If mvarFormStartPage.SNDefaultReport5 Is Nothing Then Exit Sub

                If (mvarReportGroupsNode Is Nothing) Then
                    mvarReportGroupsNode = mvarDocument.CreateElement(ELEMENT_REPORT_GROUPS)
                    mvarUsersNode.AppendChild(mvarReportGroupsNode)
                End If

                ' Clears the old groups so the section holds only the groups written in this call.
                If mvarReportGroupsNode.ChildNodes.Count > 0 Then
                    mvarReportGroupsNode.RemoveAll()
                End If

                Dim frame As SuperLevel = mvarFormStartPage.SNDefaultReport1.SuperLevel
                Dim caption As String = mvarFormStartPage.SNDefaultReport1.Caption
                Dim Buildstring As String = mvarFormStartPage.SNDefaultReport1.BuildString()

                Dim xmlElementRG As XmlElement
                Dim xmlElement As XmlElement
                Dim xmlCDataSection As XmlCDataSection

                ' Each group element holds three children in a fixed order: DisplayName with the
                ' node caption, Property with its build string, and a reports element. The five
                ' fixed groups appear in the XML in order 1 to 5.
                xmlElementRG = mvarDocument.CreateElement(ELEMENT_REPORT_GROUP)
                mvarReportGroupsNode.AppendChild(xmlElementRG)

                xmlElement = mvarDocument.CreateElement("DisplayName")
                xmlElementRG.AppendChild(xmlElement)
                xmlCDataSection = mvarDocument.CreateCDataSection(caption)
                xmlElement.AppendChild(xmlCDataSection)

                xmlElement = mvarDocument.CreateElement("Property")
                xmlElementRG.AppendChild(xmlElement)
                xmlCDataSection = mvarDocument.CreateCDataSection(Buildstring)
                xmlElement.AppendChild(xmlCDataSection)

                ' The empty reports element is appended first and then filled by the SaveReport
                ' overload that takes a level and an element. The reports of the default node's
                ' level are nested inside this group.
                xmlElement = mvarDocument.CreateElement(ELEMENT_REPORTS)
                xmlElementRG.AppendChild(xmlElement)
                SaveReport(frame, xmlElement)


                ' Reuses the same locals for the second default report node. The element variables
                ' are reassigned, so each group is a new element appended after the previous one.
                frame = mvarFormStartPage.SNDefaultReport2.SuperLevel
                caption = mvarFormStartPage.SNDefaultReport2.Caption
                Buildstring = mvarFormStartPage.SNDefaultReport2.BuildString()

                xmlElementRG = mvarDocument.CreateElement(ELEMENT_REPORT_GROUP)
                mvarReportGroupsNode.AppendChild(xmlElementRG)

                xmlElement = mvarDocument.CreateElement("DisplayName")
                xmlElementRG.AppendChild(xmlElement)
                xmlCDataSection = mvarDocument.CreateCDataSection(caption)
                xmlElement.AppendChild(xmlCDataSection)

                xmlElement = mvarDocument.CreateElement("Property")
                xmlElementRG.AppendChild(xmlElement)
                xmlCDataSection = mvarDocument.CreateCDataSection(Buildstring)
                xmlElement.AppendChild(xmlCDataSection)

                xmlElement = mvarDocument.CreateElement(ELEMENT_REPORTS)
                xmlElementRG.AppendChild(xmlElement)
                SaveReport(frame, xmlElement)

                frame = mvarFormStartPage.SNDefaultReport3.SuperLevel
                caption = mvarFormStartPage.SNDefaultReport3.Caption
                Buildstring = mvarFormStartPage.SNDefaultReport3.BuildString()

                xmlElementRG = mvarDocument.CreateElement(ELEMENT_REPORT_GROUP)
                mvarReportGroupsNode.AppendChild(xmlElementRG)

                xmlElement = mvarDocument.CreateElement("DisplayName")
                xmlElementRG.AppendChild(xmlElement)
                xmlCDataSection = mvarDocument.CreateCDataSection(caption)
                xmlElement.AppendChild(xmlCDataSection)

                xmlElement = mvarDocument.CreateElement("Property")
                xmlElementRG.AppendChild(xmlElement)
                xmlCDataSection = mvarDocument.CreateCDataSection(Buildstring)
                xmlElement.AppendChild(xmlCDataSection)

                xmlElement = mvarDocument.CreateElement(ELEMENT_REPORTS)
                xmlElementRG.AppendChild(xmlElement)
                SaveReport(frame, xmlElement)


                frame = mvarFormStartPage.SNDefaultReport4.SuperLevel
                caption = mvarFormStartPage.SNDefaultReport4.Caption
                Buildstring = mvarFormStartPage.SNDefaultReport4.BuildString()

                xmlElementRG = mvarDocument.CreateElement(ELEMENT_REPORT_GROUP)
                mvarReportGroupsNode.AppendChild(xmlElementRG)

                xmlElement = mvarDocument.CreateElement("DisplayName")
                xmlElementRG.AppendChild(xmlElement)
                xmlCDataSection = mvarDocument.CreateCDataSection(caption)
                xmlElement.AppendChild(xmlCDataSection)

                xmlElement = mvarDocument.CreateElement("Property")
                xmlElementRG.AppendChild(xmlElement)
                xmlCDataSection = mvarDocument.CreateCDataSection(Buildstring)
                xmlElement.AppendChild(xmlCDataSection)

                xmlElement = mvarDocument.CreateElement(ELEMENT_REPORTS)
                xmlElementRG.AppendChild(xmlElement)
                SaveReport(frame, xmlElement)

                frame = mvarFormStartPage.SNDefaultReport5.SuperLevel
                caption = mvarFormStartPage.SNDefaultReport5.Caption
                Buildstring = mvarFormStartPage.SNDefaultReport5.BuildString()

                xmlElementRG = mvarDocument.CreateElement(ELEMENT_REPORT_GROUP)
                mvarReportGroupsNode.AppendChild(xmlElementRG)

                xmlElement = mvarDocument.CreateElement("DisplayName")
                xmlElementRG.AppendChild(xmlElement)
                xmlCDataSection = mvarDocument.CreateCDataSection(caption)
                xmlElement.AppendChild(xmlCDataSection)

                xmlElement = mvarDocument.CreateElement("Property")
                xmlElementRG.AppendChild(xmlElement)
                xmlCDataSection = mvarDocument.CreateCDataSection(Buildstring)
                xmlElement.AppendChild(xmlCDataSection)

                xmlElement = mvarDocument.CreateElement(ELEMENT_REPORTS)
                xmlElementRG.AppendChild(xmlElement)
                SaveReport(frame, xmlElement)

                ' The extra groups are appended after the five fixed ones, in the order the levels
                ' appear in MainPanel.SuperLevels.
                For Each Item As SuperLevel In mvarFormStartPage.MainPanel.SuperLevels
                    ' Only deletable report levels (those New Report Group adds) with at least one node are saved. The group's
                    ' name and property string come from that level's first node.
                    If Item.LevelType = SuperLevelTypeEnum.Report AndAlso Item.CanBeDeleted AndAlso Item.SuperNodes.Count >= 1 Then
                        caption = Item.SuperNodes(0).Caption
                        Buildstring = Item.SuperNodes(0).BuildString()

                        xmlElementRG = mvarDocument.CreateElement(ELEMENT_REPORT_GROUP)
                        mvarReportGroupsNode.AppendChild(xmlElementRG)

                        xmlElement = mvarDocument.CreateElement("DisplayName")
                        xmlElementRG.AppendChild(xmlElement)
                        xmlCDataSection = mvarDocument.CreateCDataSection(caption)
                        xmlElement.AppendChild(xmlCDataSection)

                        xmlElement = mvarDocument.CreateElement("Property")
                        xmlElementRG.AppendChild(xmlElement)
                        xmlCDataSection = mvarDocument.CreateCDataSection(Buildstring)
                        xmlElement.AppendChild(xmlCDataSection)

                        xmlElement = mvarDocument.CreateElement(ELEMENT_REPORTS)
                        xmlElementRG.AppendChild(xmlElement)
                        SaveReport(Item, xmlElement)
                    End If
                Next

                ' When TestingSave is True, a write failure is reported inside OnSaveDocument and
                ' does not reach the Catch below, so RecordChanges still runs. When it is False, a
                ' failure skips RecordChanges.
                If TestingSave = True Then
                    OnSaveDocument()
                Else
                    mvarDocument.Save(mvarFileName)
                End If

                RecordChanges(MyRecordChange)


            Catch ex As Exception
                Dim tempMessage As String = ""
                tempMessage = My.Resources.CubePlayerLocalization.Z00106_CPanel & "." & vbCrLf & vbCrLf
                tempMessage &= ex.Message
                System.Windows.Forms.MessageBox.Show(tempMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                MyRecordChange = False
                strIsReadOnlyPanel_str = "True"
            End Try

        End Sub
#End Region

#Region " Save Document "
        ''' <summary>
        ''' Writes mvarDocument to mvarFileName. It returns True on success, or False after showing
        ''' the localized error message and setting strIsReadOnlyPanel_str to "True".
        ''' </summary>
        Public Function OnSaveDocument() As Boolean

            OnSaveDocument = True
            Try
                mvarDocument.Save(mvarFileName)

            Catch ex As Exception
                Dim tempMessage As String = ""
                tempMessage = My.Resources.CubePlayerLocalization.Z00106_CPanel & "." & vbCrLf & vbCrLf
                tempMessage &= ex.Message
                System.Windows.Forms.MessageBox.Show(tempMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                OnSaveDocument = False
                strIsReadOnlyPanel_str = "True"
            End Try

        End Function
#End Region

#Region " Save Control Panel "
        ''<summary>Sacuvaj control panel</summary>
        ''<MyOpen>Da li da se nakon sacuvanog fajla automatski zapisuje</MyOpen>
        ''<MyClearHistory>Da li da se ocisti istorija</MyClearHistory>
        Friend Function SaveControlPanel(ByVal MyFileName As String, Optional ByVal MyOpen As Boolean = False, Optional ByVal MyClearHistory As Boolean = False, Optional ByVal hacketUsername As String = Nothing, Optional ByVal hacketAccountName As String = Nothing) As Boolean

            Try

                ' Builds a new standalone document with the structure Root, then Users, then one
                ' User. The shared mvarDocument is not modified.
                Dim tempDocument As New Garrotix.Orion.Core.CubePlayerXmlDocument

                ' The declaration asks for UTF-16, but XmlDocument.Save with a TextWriter writes
                ' the writer's encoding into the declaration. The file therefore carries
                ' GetDefaultCubePlayerEncoding's encoding.
                Dim tempXmlDeclaration As XmlDeclaration = tempDocument.CreateXmlDeclaration("1.0", "UTF-16", "")
                Dim tempRoot As XmlElement = tempDocument.CreateElement("Root")
                tempDocument.AppendChild(tempRoot)
                tempDocument.InsertBefore(tempXmlDeclaration, tempRoot)

                Dim tempUsers As XmlElement = tempDocument.CreateElement("Users")
                tempRoot.AppendChild(tempUsers)

                Dim tempUser As XmlElement = tempDocument.CreateElement("User")

                ' Hakujem ovo
                'kad sam radio defautl rolap konekciju,  ovo bi pravilo gresku, zbog konekiociej TclCubePlayer
                If hacketUsername IsNot Nothing AndAlso hacketAccountName IsNot Nothing Then

                    tempUser.SetAttribute("name", hacketUsername)
                    tempUser.SetAttribute("account", hacketAccountName)

                Else '  ovo je orig
                    ' The comparison ignores case. For example, with a master licence,
                    ' mvarUserName "ADMIN" and Username "admin", both lower to "admin", so the
                    ' mvar values are written. Username and AccountName are used only when the
                    ' lowered names differ.
                    If FormMain.MainForm.IsMasterLicence AndAlso mvarUserName.ToLower <> Username.ToLower Then
                        tempUser.SetAttribute("name", Username)
                        tempUser.SetAttribute("account", AccountName)
                    Else
                        tempUser.SetAttribute("name", mvarUserName)
                        tempUser.SetAttribute("account", mvarAccountName)
                    End If
                End If

                tempUsers.AppendChild(tempUser)

                ' Setting InnerXml replaces the User element's children with a copy of the current
                ' user node's content. The name and account attributes set above are attributes,
                ' so they stay in place.
                tempUser.InnerXml = mvarUserNode.InnerXml

                ' The False argument makes the writer overwrite an existing file instead of
                ' appending to it. The Finally block closes the writer even if Save throws.
                Dim tempStreamWriter As New System.IO.StreamWriter(MyFileName, False, GarroTix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding())
                Try
                    tempDocument.Save(tempStreamWriter)
                Finally
                    If tempStreamWriter Is Nothing = False Then
                        tempStreamWriter.Close()
                        tempStreamWriter.Dispose()
                    End If
                End Try

                ' Runs only after a successful write. It registers the file with the repository
                ' explorer and then rebuilds the control panel menus, so the new file can show up
                ' there.
                FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.AddFile(MyFileName)
                FormMain.MainForm.PrepareControlPanelMenus()
                ' With MyOpen True, the saved file is opened as the start page, but only if it
                ' exists on disk after the write.
                If MyOpen = True Then
                    If System.IO.File.Exists(MyFileName) Then
                        ChangeStartPage(MyFileName, True, False)
                    End If
                End If

                ' Returns True only when every step above succeeded. Any exception shows the raw
                ' exception message, with no localized prefix, and then falls through to Return
                ' False.
                Return True
            Catch ex As Exception
                Dim tempMessage As String = ""
                tempMessage = ex.Message
                System.Windows.Forms.MessageBox.Show(tempMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try

            Return False


        End Function

        ''<summary>Sacuvaj control panel</summary>
        ''<MyOpen>Da li da se nakon sacuvanog fajla automatski zapisuje</MyOpen>
        Friend Sub SaveControlPanel_Moj(ByVal MyFileName As String, Optional ByVal MyOpen As Boolean = False, Optional ByVal MyClearHistory As Boolean = False, Optional ByVal hacketUsername As String = Nothing, Optional ByVal hacketAccountName As String = Nothing)
            ' Builds and writes the same document as SaveControlPanel, with the same
            ' user-attribute rules and post-save steps. The differences are that the writer is
            ' only closed, and that as a Sub it returns no result and shows no message when an
            ' exception occurs.
            Try

                Dim tempDocument As New Garrotix.Orion.Core.CubePlayerXmlDocument

                Dim tempXmlDeclaration As XmlDeclaration = tempDocument.CreateXmlDeclaration("1.0", "UTF-16", "")
                Dim tempRoot As XmlElement = tempDocument.CreateElement("Root")
                tempDocument.AppendChild(tempRoot)
                tempDocument.InsertBefore(tempXmlDeclaration, tempRoot)

                Dim tempUsers As XmlElement = tempDocument.CreateElement("Users")
                tempRoot.AppendChild(tempUsers)

                Dim tempUser As XmlElement = tempDocument.CreateElement("User")

                ' Hakujem ovo
                'kad sam radio defautl rolap konekciju,  ovo bi pravilo gresku, zbog konekiociej TclCubePlayer
                If hacketUsername IsNot Nothing AndAlso hacketAccountName IsNot Nothing Then

                    tempUser.SetAttribute("name", hacketUsername)
                    tempUser.SetAttribute("account", hacketAccountName)

                Else '  ovo je orig
                    If FormMain.MainForm.IsMasterLicence AndAlso mvarUserName.ToLower <> Username.ToLower Then
                        tempUser.SetAttribute("name", Username)
                        tempUser.SetAttribute("account", AccountName)
                    Else
                        tempUser.SetAttribute("name", mvarUserName)
                        tempUser.SetAttribute("account", mvarAccountName)
                    End If
                End If


                tempUsers.AppendChild(tempUser)

                tempUser.InnerXml = mvarUserNode.InnerXml

                Dim sWriter As New System.IO.StreamWriter(MyFileName, False, GarroTix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding())
                Try
                    tempDocument.Save(sWriter)
                Finally
                    If Not sWriter Is Nothing Then
                        sWriter.Close()
                    End If
                End Try

                FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.AddFile(MyFileName)

                FormMain.MainForm.PrepareControlPanelMenus()
                If MyOpen = True Then
                    If System.IO.File.Exists(MyFileName) Then
                        ChangeStartPage(MyFileName, True, False)
                    End If
                End If

            Catch ex As Exception
            End Try
        End Sub
#End Region

#Region " Security "
#End Region

#Region " Load Data "

#End Region

    End Class

End Namespace
