' Routes ribbon and menu commands to whichever document tab is active in the docking manager, and
' opens query designers, history items and query results as new document tabs. Each command
' handler reads DockingManager.ActiveDocument and returns when there is none or when its form has
' no Tag. It then compares the form's full type name with each document form type and calls that
' form's own handler. Dashboard group and panel commands instead find the matching node in the
' workspace explorer's dashboard tree and run that tree's menu action on it. ViewItem and RunItem
' build a form, set its title, docking options and Tag, show it, and then update the side panels
' and status bar; RunItem then executes the query.
Imports C1.Win.C1Ribbon

Imports GarroTix.CubePlayer.Viewer
Imports GarroTix.CubePlayer.Viewer.Constants
Imports GarroTix.Utility.Ostalo

Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.Solutions.IO


Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class FormMain
        Inherits MainFormBase
        Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization
        Implements GarroTix.Orion.Applications.IApplication
        Implements GarroTix.Orion.Core.IParticle

#Region " Declaraciones "

        ''' <summary>
        ''' Set to True while ViewItem for a history item and each RunItem build and show their tab,
        ''' and back to False once the other docking contents have been hidden.
        ''' </summary>
        Private mvarTabCheck As Boolean

#End Region

#Region " METODI locale "

#Region " GESTIONE DOCUMENTI  "

        'Nuova Finestra
        Public Sub OnMenuWindowsNewDocument(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuWindowsNewDocument.Click, ToolButtonCreateLocalCube.Click
            ' Handles both the new-window menu item and the create-local-cube button, so either
            ' one does whatever the active tab's type maps to below. Print tabs do nothing, static
            ' report tabs reconnect their table, and any exception is passed to Ostalo.E instead
            ' of escaping the click.
            Try
                If DockingManager.ActiveDocument Is Nothing Then
                    Return
                End If

                ' Documents opened by ViewItem and RunItem carry their item in Tag, and a form
                ' whose Tag is empty gets no action here.
                If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                    Return
                End If

                ' The match is on the exact full type name, so a form derived from one of these
                ' document types matches no branch and nothing happens.
                Dim mvarClassName As String = DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

                If mvarClassName = GetType(FormQueryDashboardSource).FullName Then
                    CType(DockingManager.ActiveDocument, FormQueryDashboardSource).OnMenuNewWindow(Nothing, EventArgs.Empty)
                ElseIf mvarClassName = GetType(FormQueryDesignerSource).FullName Then
                    CType(DockingManager.ActiveDocument, FormQueryDesignerSource).OnMenuMenuNewWindow(Nothing, EventArgs.Empty)
                ElseIf mvarClassName = GetType(FormQueryPrintSource).FullName Then
                    'nessuna nuova finestra
                ElseIf mvarClassName = GetType(FormQueryResultsSource).FullName Then
                    CType(DockingManager.ActiveDocument, FormQueryResultsSource).OnMenuMenuNewWindow(Nothing, EventArgs.Empty)
                ElseIf mvarClassName = GetType(FormQueryStaticReportSingleSource).FullName Then
                    CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).OnMenuTableConnect(Nothing, EventArgs.Empty)
                ElseIf mvarClassName = GetType(FormQueryStaticReportMultiSource).FullName Then
                    CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).OnTableConnectAsDashBoard()
                End If

            Catch ex As Exception
                GarroTix.Utility.Ostalo.E(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Acts only when the active tab is exactly a query designer, and then calls
        ''' OnMenuNewWindow. For designers the general new-document handler calls
        ''' OnMenuMenuNewWindow instead.
        ''' </summary>
        Private Sub OnMenuWindowsNewDesigner(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                If DockingManager.ActiveDocument Is Nothing Then
                    Return
                End If

                If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                    Return
                End If

                Dim mvarType As String = DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

                If mvarType = GetType(FormQueryDesignerSource).FullName Then
                    CType(DockingManager.ActiveDocument, FormQueryDesignerSource).OnMenuNewWindow(Nothing, EventArgs.Empty)
                End If

            Catch ex As Exception
                GarroTix.Utility.Ostalo.E(ex)
            End Try
        End Sub

#End Region 'GESTIONE DOCUMENTI 

#Region " MENU EDIT "

        ''' <summary>
        ''' The second refresh button forwards to the main refresh handler, so both buttons behave
        ''' identically.
        ''' </summary>
        Private Sub OnMenuEditRefresh1(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuEditRefresh1.Click
            OnMenuEditRefresh(sender, e)
        End Sub
        Private Sub OnMenuEditRefresh(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuEditRefresh.Click
            ' With no active document the empty branch does nothing, and neither the cursor nor
            ' the status panel is reset.
            If DockingManager.ActiveDocument Is Nothing Then
            Else
                If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                    Return
                End If

                Dim mvarType As String = DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
                If mvarType = GetType(FormQueryDashboardSource).FullName Then
                    CType(DockingManager.ActiveDocument, FormQueryDashboardSource).OnRefresh(Nothing, EventArgs.Empty)
                ElseIf mvarType = GetType(FormQueryDesignerSource).FullName Then
                    CType(DockingManager.ActiveDocument, FormQueryDesignerSource).OnRefresh(Nothing, EventArgs.Empty)
                ElseIf mvarType = GetType(FormQueryPrintSource).FullName Then
                ElseIf mvarType = GetType(FormQueryResultsSource).FullName Then
                    ' A results tab whose editor has at least one query parameter is rerun through
                    ' the workspace explorer's parameter execution, and the method returns before
                    ' the cursor and status reset below. For example, with 2 parameters the
                    ' parameter path runs, while with 0 parameters, or no parameter collection,
                    ' the tab's own OnRefresh runs.
                    Dim mvarDocument As FormQueryResultsSource = CType(DockingManager.ActiveDocument, FormQueryResultsSource)
                    If Not mvarDocument.CurrentEditor Is Nothing Then
                        If Not mvarDocument.CurrentEditor.QueryParameters Is Nothing Then
                            If mvarDocument.CurrentEditor.QueryParameters.Count > 0 Then
                                DCWorkspaceExplorer.WorkspaceExplorerControl.ExecuteWithParameters(mvarDocument.CurrentEditor, False, Nothing)
                                Return
                            End If
                        End If
                    End If
                    CType(DockingManager.ActiveDocument, FormQueryResultsSource).OnRefresh(Nothing, EventArgs.Empty)
                ElseIf mvarType = GetType(FormQueryStaticReportSingleSource).FullName Then
                    CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).OnRefresh(Nothing, EventArgs.Empty)
                ElseIf mvarType = GetType(FormQueryStaticReportMultiSource).FullName Then
                    CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).OnRefresh(Nothing, EventArgs.Empty)
                End If


                ' Reached after every type branch except the parameterised results path, including
                ' print tabs, which get no refresh of their own.
                Cursor = Cursors.Default
                SetPanelStatus("")
            End If
        End Sub

#End Region 'MENU EDIT

#Region " MENU FILE "

        Private Sub OnMenuFileAutoRun_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuFileAutoRun.Click
            ' Keeps the pause button the opposite of auto-run, and the ribbon's auto-execution
            ' button equal to auto-run. For example, pressing auto-run on gives AutoRun True,
            ' Pause False and TGS True.
            MenuFileAutoRunPause.Pressed = Not MenuFileAutoRun.Pressed
            'RESET DELLO STATUS SUL RIBBON
            MenuTGSAutoExecution.Pressed = MenuFileAutoRun.Pressed


            If DockingManager.ActiveDocument Is Nothing Then
            Else
                If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                    Return
                End If

                ' Only a tab whose form is exactly a query designer receives the new
                ' auto-execution flag. The ribbon buttons above have already changed whatever the
                ' active tab is.
                If DockingManager.ActiveDocument.DockHandler.Form.GetType IsNot GetType(FormQueryDesignerSource) Then
                    Return
                End If

                Dim designerDocument As FormQueryDesignerSource
                designerDocument = DockingManager.ActiveDocument
                If designerDocument Is Nothing Then
                    Return
                End If
                ' The designer follows the auto-run button's new state.
                designerDocument.IsAutoExecution = MenuFileAutoRun.Pressed
            End If
        End Sub
        Private Sub OnMenuFileAutoRunPause_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuFileAutoRunPause.Click
            ' Mirrors the auto-run handler. TGS is set to the negation of Pause, which equals
            ' AutoRun, so after either handler TGS always matches AutoRun.
            MenuFileAutoRun.Pressed = Not MenuFileAutoRunPause.Pressed
            'RESET DELLO STATUS SUL RIBBON
            MenuTGSAutoExecution.Pressed = Not MenuFileAutoRunPause.Pressed


            If DockingManager.ActiveDocument Is Nothing Then
            Else
                If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                    Return
                End If

                If DockingManager.ActiveDocument.DockHandler.Form.GetType IsNot GetType(FormQueryDesignerSource) Then
                    Return
                End If

                Dim designerDocument As FormQueryDesignerSource
                designerDocument = DockingManager.ActiveDocument
                If designerDocument Is Nothing Then
                    Return
                End If
                ' AutoRun was just set to the opposite of Pause, so pressing pause on turns the
                ' designer's auto-execution off.
                designerDocument.IsAutoExecution = MenuFileAutoRun.Pressed
            End If
        End Sub

#End Region 'MENU FILE

#Region " MENU WINDOWS "
        ''' <summary>
        ''' Works only on a dashboard tab whose Tag is exactly a QueryDashBoard, and adds a group by
        ''' driving the dashboard tree in the workspace explorer rather than changing the dashboard
        ''' object directly.
        ''' </summary>
        Private Sub OnMenuWindowsAddGroup(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuWindowsAddGroup.Click
            If DockingManager.ActiveDocument Is Nothing Then
            Else
                If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                    Return
                End If

                Dim mvarType As String = DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
                If mvarType = GetType(FormQueryDashboardSource).FullName Then
                    If DockingManager.ActiveDocument.DockHandler.Form.Tag.GetType IsNot GetType(QueryDashBoard) Then
                        Return
                    End If
                    Dim thisDocument As FormQueryDashboardSource
                    thisDocument = DockingManager.ActiveDocument
                    Dim dashBoard As QueryDashBoard = thisDocument.QueryDashBoard
                    If Not DCWorkspaceExplorer Is Nothing Then
                        If Not DCWorkspaceExplorer.DashBoardGeneratorControl Is Nothing Then
                            ' FindNode is cleared before the search so the check below depends
                            ' only on what FindTreeNode finds for this dashboard.
                            DCWorkspaceExplorer.DashBoardGeneratorControl.FindNode = Nothing
                            DCWorkspaceExplorer.DashBoardGeneratorControl.FindTreeNode(dashBoard, Nothing, True)
                            If Not DCWorkspaceExplorer.DashBoardGeneratorControl.FindNode Is Nothing Then
                                ' The node is made visible first, and then the tree's new-group
                                ' command runs; if the dashboard is not found in the tree, nothing
                                ' happens.
                                DCWorkspaceExplorer.DashBoardGeneratorControl.FindNode.EnsureVisible()
                                DCWorkspaceExplorer.DashBoardGeneratorControl.OnMenuNewDashboardGroup(Nothing, EventArgs.Empty)
                            End If
                        End If
                    End If
                ElseIf mvarType = GetType(FormQueryStaticReportMultiSource).FullName Then
                End If
            End If
        End Sub
        ''' <summary>
        ''' Adds a panel to the group that holds the tab's current panel. It returns quietly when
        ''' there is no current panel source, no panel, or no group.
        ''' </summary>
        Private Sub OnMenuWindowsAddPanel(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuWindowsAddPanel.Click
            If DockingManager.ActiveDocument Is Nothing Then
            Else
                If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                    Return
                End If

                Dim mvarType As String = DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
                If mvarType = GetType(FormQueryDashboardSource).FullName Then
                    If DockingManager.ActiveDocument.DockHandler.Form.Tag.GetType IsNot GetType(QueryDashBoard) Then
                        Return
                    End If
                    Dim thisDocument As FormQueryDashboardSource
                    thisDocument = CType(DockingManager.ActiveDocument, FormQueryDashboardSource)
                    Dim dashBoard As QueryDashBoard = thisDocument.QueryDashBoard
                    If thisDocument.CurrentPanelSource Is Nothing Then Return
                    If thisDocument.CurrentPanelSource.QueryDashBoardPanel Is Nothing Then Return
                    If thisDocument.CurrentPanelSource.QueryDashBoardPanel.QueryDashBoardGroup Is Nothing Then Return
                    Dim dashBoardGroup As QueryDashBoardGroup = thisDocument.CurrentPanelSource.QueryDashBoardPanel.QueryDashBoardGroup
                    If Not DCWorkspaceExplorer Is Nothing Then
                        If Not DCWorkspaceExplorer.DashBoardGeneratorControl Is Nothing Then
                            DCWorkspaceExplorer.DashBoardGeneratorControl.FindNode = Nothing
                            ' Searches the tree for the current group, not the dashboard, so the
                            ' new-panel command runs after that group's node is found and made
                            ' visible.
                            DCWorkspaceExplorer.DashBoardGeneratorControl.FindTreeNode(dashBoardGroup, Nothing, True)
                            If Not DCWorkspaceExplorer.DashBoardGeneratorControl.FindNode Is Nothing Then
                                DCWorkspaceExplorer.DashBoardGeneratorControl.FindNode.EnsureVisible()
                                DCWorkspaceExplorer.DashBoardGeneratorControl.OnMenuNewDashboardPanel(Nothing, EventArgs.Empty)
                            End If
                        End If
                    End If
                ElseIf mvarType = GetType(FormQueryStaticReportMultiSource).FullName Then
                End If
            End If
        End Sub

        ''' <summary>
        ''' Uses the same lookup as adding a panel, but runs the tree's delete command, so removing
        ''' a group deletes the group that contains the tab's current panel.
        ''' </summary>
        Private Sub OnMenuWindowsRemoveGroup(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuWindowsRemoveGroup.Click
            If DockingManager.ActiveDocument Is Nothing Then
            Else
                If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                    Return
                End If

                Dim mvarType As String = DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
                If mvarType = GetType(FormQueryDashboardSource).FullName Then
                    If DockingManager.ActiveDocument.DockHandler.Form.Tag.GetType IsNot GetType(QueryDashBoard) Then
                        Return
                    End If
                    Dim thisDocument As FormQueryDashboardSource
                    thisDocument = CType(DockingManager.ActiveDocument, FormQueryDashboardSource)
                    Dim dashBoard As QueryDashBoard = thisDocument.QueryDashBoard
                    If thisDocument.CurrentPanelSource Is Nothing Then Return
                    If thisDocument.CurrentPanelSource.QueryDashBoardPanel Is Nothing Then Return
                    If thisDocument.CurrentPanelSource.QueryDashBoardPanel.QueryDashBoardGroup Is Nothing Then Return
                    Dim dashBoardGroup As QueryDashBoardGroup = thisDocument.CurrentPanelSource.QueryDashBoardPanel.QueryDashBoardGroup
                    If Not DCWorkspaceExplorer Is Nothing Then
                        If Not DCWorkspaceExplorer.DashBoardGeneratorControl Is Nothing Then
                            DCWorkspaceExplorer.DashBoardGeneratorControl.FindNode = Nothing
                            DCWorkspaceExplorer.DashBoardGeneratorControl.FindTreeNode(dashBoardGroup, Nothing, True)
                            If Not DCWorkspaceExplorer.DashBoardGeneratorControl.FindNode Is Nothing Then
                                DCWorkspaceExplorer.DashBoardGeneratorControl.FindNode.EnsureVisible()
                                DCWorkspaceExplorer.DashBoardGeneratorControl.OnMenuDelete(Nothing, EventArgs.Empty)
                            End If
                        End If
                    End If
                ElseIf mvarType = GetType(FormQueryStaticReportMultiSource).FullName Then
                End If
            End If
        End Sub

        ''' <summary>
        ''' The comparison with True passes only when the active form is exactly a dashboard tab,
        ''' which then switches its own orientation.
        ''' </summary>
        Private Sub OnMenuDashboardChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolButtonDashBoardChange.Click
            If DockingManager.ActiveDocument Is Nothing Then
            Else
                If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                    Return
                End If
                Dim mvarBool As Boolean = True
                If mvarBool = (DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDashboardSource)) Then
                    Dim thisDocument As FormQueryDashboardSource
                    thisDocument = CType(DockingManager.ActiveDocument, FormQueryDashboardSource)
                    thisDocument.ChangeOrientation()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Finds the current panel itself in the tree, not its group, and runs the tree's delete
        ''' command on that node.
        ''' </summary>
        Private Sub OnMenuWindowsRemovePanel(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuWindowsRemovePanel.Click
            If DockingManager.ActiveDocument Is Nothing Then
            Else
                If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                    Return
                End If

                Dim mvarType As String = DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
                If mvarType = GetType(FormQueryDashboardSource).FullName Then
                    If DockingManager.ActiveDocument.DockHandler.Form.Tag.GetType IsNot GetType(QueryDashBoard) Then
                        Return
                    End If
                    Dim thisDocument As FormQueryDashboardSource
                    thisDocument = CType(DockingManager.ActiveDocument, FormQueryDashboardSource)
                    Dim dashBoard As QueryDashBoard = thisDocument.QueryDashBoard
                    If thisDocument.CurrentPanelSource Is Nothing Then Return
                    If thisDocument.CurrentPanelSource.QueryDashBoardPanel Is Nothing Then Return
                    Dim dashBoardPanel As QueryDashBoardPanel = thisDocument.CurrentPanelSource.QueryDashBoardPanel
                    If Not DCWorkspaceExplorer Is Nothing Then
                        If Not DCWorkspaceExplorer.DashBoardGeneratorControl Is Nothing Then
                            DCWorkspaceExplorer.DashBoardGeneratorControl.FindNode = Nothing
                            DCWorkspaceExplorer.DashBoardGeneratorControl.FindTreeNode(dashBoardPanel, Nothing, True)
                            If Not DCWorkspaceExplorer.DashBoardGeneratorControl.FindNode Is Nothing Then
                                DCWorkspaceExplorer.DashBoardGeneratorControl.FindNode.EnsureVisible()
                                DCWorkspaceExplorer.DashBoardGeneratorControl.OnMenuDelete(Nothing, EventArgs.Empty)
                            End If
                        End If
                    End If
                ElseIf mvarType = GetType(FormQueryStaticReportMultiSource).FullName Then
                End If
            End If
        End Sub
        ''' <summary>
        ''' Needs an active document with a Tag before it acts, yet the report group is added
        ''' through the start page and not through that document.
        ''' </summary>
        Private Sub OnMenuFileNewReportGroup(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuFileNewReportGroup.Click
            If DockingManager.ActiveDocument Is Nothing Then
            Else
                If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                    Return
                End If

                If DCStartPage Is Nothing Then Return
                If DCStartPage.StartPage Is Nothing Then Return
                DCStartPage.AddReportGroup()
            End If
        End Sub

        ''' <summary>
        ''' Shows the list of open documents as a modal dialog owned by this form.
        ''' </summary>
        Private Sub OnMenuWindowsWindows(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuWindowsWindows.Click
            If ActiveDocument Is Nothing Then
            Else
                Dim dialog As New DialogOpenedDocuments
                dialog.InitialiseControlState()
                ' Owned by the main window. The list is never activated, so no window takes the
                ' keys back when it closes: the document now active (chosen, or left) takes them.
                dialog.ShowDialog(Me)
                ' Focus is given back to the docking manager's active document once the dialog
                ' returns, whether or not the user picked one.
                DockingManager.ActiveDocument.DockHandler.Form.Focus()
                ' The dialog's OK result changes nothing here, and the dialog is closed and
                ' disposed on every path.
                If dialog.DialogOk Then
                    'nothing
                End If
                dialog.Close()
                dialog.Dispose()
                dialog = Nothing
            End If
        End Sub

#End Region

#End Region

#Region " INTERFACCIA "

        ''' <summary>
        ''' Opens a designer as a document tab; the cube explorer and the designer's data and set
        ''' function panels show its parts, as for an ABC analysis.
        ''' </summary>
        Friend Sub ViewItem(ByRef MyItem As Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner)
            ' A new designer tab is created on every call, even if the same designer is already
            ' open.
            Dim CurrentDocument As New FormQueryDesignerSource(MyItem)
            ' Names longer than 35 characters are cut to their first 35 characters plus "...". For
            ' example, a 40-character name becomes a 38-character title, and a 35-character name
            ' is kept whole.
            CurrentDocument.Text = If(MyItem.ItemName.Length > 35, MyItem.ItemName.Substring(0, 35) + "...", MyItem.ItemName)
            CurrentDocument.TabText = CurrentDocument.Text
            CurrentDocument.DockAreas = GarroTix.DockingManager.DockAreas.Document
            CurrentDocument.CloseButton = True
            CurrentDocument.HideOnClose = False
            ' Tag holds the designer item, which lets the menu handlers above recognise this tab
            ' as an item document.
            CurrentDocument.Tag = MyItem
            CurrentDocument.Show(DockingManager)
            ' The panels' menu commands follow the new active document, else showing a panel hides it again.
            InitialiseMenuState()
            ' Each of the three panels is shown if hidden and then bound to the new tab. The cube
            ' explorer receives the tab's dimension browser, while the data and measure panels
            ' receive the form itself.
            If DCCubeExplorer.IsHidden Then DCCubeExplorer.Show()
            DCCubeExplorer.ViewItem(CurrentDocument.TabDimensionBrowser)
            If DCDesignerDataSource.IsHidden Then DCDesignerDataSource.Show()
            DCDesignerDataSource.ViewItem(CurrentDocument)
            If DCDesignerMeasureSource.IsHidden Then DCDesignerMeasureSource.Show()
            DCDesignerMeasureSource.ViewItem(CurrentDocument)
        End Sub
        ''' <summary>
        ''' Opens a query editor in the MDX editor, or brings its open tab to the front.
        ''' </summary>
        Friend Sub ViewItem(ByRef MyItem As Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor)
            ' Opening or refocusing the editor tab is left entirely to the workspace explorer
            ' control.
            DCWorkspaceExplorer.WorkspaceExplorerControl.EditItem(MyItem)
        End Sub
        Friend Sub ViewItem(ByRef MyItem As Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory)
        End Sub

        Friend Sub ViewItem(ByRef MyItem As CPHistory)
            mvarTabCheck = True
            ' CheckObjectExists returns an open history editor for this item, or Nothing, so the
            ' same history item never gets a second tab.
            Dim CurrentDocument As FormQueryHistoryEditorSource = CheckObjectExists(MyItem)
            If CurrentDocument Is Nothing Then
                CurrentDocument = New FormQueryHistoryEditorSource
                CurrentDocument.InitialiseControlState(MyItem)
                ' Uses the same 35-character title rule as the designer tab, for example a
                ' 50-character name shows its first 35 characters plus "...".
                If MyItem.ItemName.Length > 35 Then
                    CurrentDocument.Text = MyItem.ItemName.Substring(0, System.Math.Min(35, MyItem.ItemName.Length)) + "..."
                Else
                    CurrentDocument.Text = MyItem.ItemName
                End If
                CurrentDocument.TabText = CurrentDocument.Text
                CurrentDocument.DockAreas = GarroTix.DockingManager.DockAreas.Document
                CurrentDocument.DockPadding.All = 0
                CurrentDocument.CloseButton = True
                CurrentDocument.HideOnClose = False
                ' DockPanel is set before Show is called with the same docking manager.
                CurrentDocument.DockPanel = DockingManager
                ' History tabs get the history editor icon, while result tabs get the open-folder
                ' icon.
                CurrentDocument.Icon = GetIcon(GarroTix.Controls.MSOlap80.AdomdControlBase.GeneralIcons16.HistoryEditor)
                CurrentDocument.Tag = MyItem
                CurrentDocument.Show(DockingManager)
            Else
                ' An already open tab is shown again and brought to the front, and none of its
                ' settings are rebuilt.
                CurrentDocument.Show(DockingManager)
                CurrentDocument.BringToFront()
            End If
            ' Other docking contents are hidden after both the new-tab path and the existing-tab
            ' path.
            HideAllDockingContents()
            mvarTabCheck = False

        End Sub

        Friend Sub RunItem(ByRef MyItem As Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner)
            ' A missing, empty or whitespace-only MDX command returns before any tab is created.
            ' For example, "   " trims to length 0, so it returns.
            If MyItem.MdxCommand Is Nothing Then Return
            If MyItem.MdxCommand = "" Then Return
            If MyItem.MdxCommand.Trim.Length = 0 Then Return
            ' A new results tab is created on every run, so running the same designer twice gives
            ' two tabs.
            Dim CurrentDocument As New FormQueryResultsSource(MyItem)
            mvarTabCheck = True
            If MyItem.ItemName.Length > 35 Then
                CurrentDocument.Text = MyItem.ItemName.Substring(0, System.Math.Min(35, MyItem.ItemName.Length)) + "..."
            Else
                CurrentDocument.Text = MyItem.ItemName
            End If
            ' The solution's short name is prefixed after truncation, so the title can be longer
            ' than 38 characters. For example, short name "Sales" with item "Top" gives
            ' "Sales_Top".
            If MyItem.Solution.ShortName <> "" Then CurrentDocument.Text = MyItem.Solution.ShortName & "_" & CurrentDocument.Text
            CurrentDocument.TabText = CurrentDocument.Text
            CurrentDocument.DockAreas = GarroTix.DockingManager.DockAreas.Document
            CurrentDocument.DockPadding.All = 0
            CurrentDocument.CloseButton = True
            CurrentDocument.HideOnClose = False
            CurrentDocument.DockPanel = DockingManager
            CurrentDocument.Icon = GetIcon(GarroTix.Controls.MSOlap80.AdomdControlBase.GeneralIcons16.FolderOpen)
            CurrentDocument.Tag = MyItem
            ' Show is called without arguments and relies on the DockPanel set just above to place
            ' the tab in the docking manager.
            CurrentDocument.Show()
            ' The status bar shows the server, database and cube the query runs against.
            SBPanelServer.Text = MyItem.ServerName
            SBPanelDatabase.Text = MyItem.DatabaseName
            SBPanelCube.Text = MyItem.CubeName

            HideAllDockingContents()
            mvarTabCheck = False
            ' Refresh and DoEvents let pending paint messages run, so the new tab and status
            ' labels appear before ExecuteQuery is called.
            Refresh()
            System.Windows.Forms.Application.DoEvents()
            CurrentDocument.ExecuteQuery(MyItem)
        End Sub
        ''' <summary>
        ''' Follows the same guards, title rule and tab setup as the designer overload, and also
        ''' clears the hidden docking contents and repaints before running.
        ''' </summary>
        Friend Sub RunItem(ByRef MyItem As Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor)
            If MyItem.MdxCommand Is Nothing Then Return
            If MyItem.MdxCommand = "" Then Return
            If MyItem.MdxCommand.Trim.Length = 0 Then Return
            Dim CurrentDocument As New FormQueryResultsSource(MyItem)
            mvarTabCheck = True
            If MyItem.ItemName.Length > 35 Then
                CurrentDocument.Text = MyItem.ItemName.Substring(0, System.Math.Min(35, MyItem.ItemName.Length)) + "..."
            Else
                CurrentDocument.Text = MyItem.ItemName
            End If
            If MyItem.Solution.ShortName <> "" Then CurrentDocument.Text = MyItem.Solution.ShortName & "_" & CurrentDocument.Text
            CurrentDocument.TabText = CurrentDocument.Text
            CurrentDocument.DockAreas = GarroTix.DockingManager.DockAreas.Document
            CurrentDocument.DockPadding.All = 0
            CurrentDocument.CloseButton = True
            CurrentDocument.HideOnClose = False
            CurrentDocument.DockPanel = DockingManager
            CurrentDocument.Icon = GetIcon(GarroTix.Controls.MSOlap80.AdomdControlBase.GeneralIcons16.FolderOpen)
            CurrentDocument.Tag = MyItem
            CurrentDocument.Show()
            SBPanelServer.Text = MyItem.ServerName
            SBPanelDatabase.Text = MyItem.DatabaseName
            SBPanelCube.Text = MyItem.CubeName
            HideAllDockingContents()
            mvarTabCheck = False
            Refresh()
            System.Windows.Forms.Application.DoEvents()
            ' Unlike the designer overload, this one passes True as ExecuteQuery's second
            ' argument.
            CurrentDocument.ExecuteQuery(MyItem, True)
        End Sub
#End Region

    End Class
End Namespace
