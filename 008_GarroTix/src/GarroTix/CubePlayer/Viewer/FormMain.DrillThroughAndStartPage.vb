' Opens drill-through documents for OLAP actions and builds and drives the start page (control
' panel) ribbon menu of the main form. The drill-through methods take the source control that
' raised the action (dashboard panel, query designer or query editor). Each creates a
' FormQueryDrillThrough, docks it, writes the cube's server, database and cube name to the status
' bar, and then runs its query while the UI shows a busy state. The shared IsTabChecking flag is
' raised around the docking steps and always cleared again, on success or in the Catch.
' PrepareControlPanelMenus fills the ToolButtonStartPage items with buttons and menus, and every
' click on them goes to OnControlPanelChanged, which loads the chosen file into DCStartPage. The
' remaining handlers show the start page, change its skin or node size, or open its options.
#Region " Imports "
Imports C1.Win.C1Ribbon
Imports C1.Win.C1Preview
Imports GarroTix.Common.Constants
Imports GarroTix.CubePlayer.Viewer.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Wrapper
Imports GarroTix.export
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Common.MdxParser
Imports GarroTix.Common.StringFunctions
Imports GarroTix.Connectors.MSOlap80.Forms.AdomdControlBase
Imports System.IO
Imports Garrotix.Orion.Applications
Imports Garrotix.Utility
Imports GarroTix.Orion.Core
Imports GarroTix.CP3.Expressions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Wrapper.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Common
Imports GarroTix.CubePlayer.Viewer.Forms
Imports GarroTix.CubePlayer.Common
Imports GarroTix.Version
Imports GarroTix.Common.LocalRepositories.Definitions
Imports GarroTix.LocalRepositories
Imports GarroTix.CubePlayer.services.Constants
Imports GarroTix.Common.Licensing
Imports GarroTix.CriteriaBuilder
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.Common.Constants
Imports GarroTix.Common.Utility
Imports GarroTix.Connectors.MSOlap80.Common
Imports GarroTix.ReportingServices
#End Region

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
    Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase

#Region " Panels Declerations "
#End Region

#Region "Properties"
#End Region

#Region "Methods"

    ''' <summary>
    ''' Opens a drill-through document for an action raised from a dashboard panel, then runs its
    ''' query. The steps are: build the form, title it, dock it as a document, fill the status bar,
    ''' hide the other docking contents and execute. A failure anywhere is reported in a message box
    ''' rather than thrown, and the document is not closed if it was already shown.
    ''' </summary>
    Friend Sub RunActionAsDrillThrough(ByRef MyAction As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Action, ByVal QDashbaordPanel As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel, Optional ByVal IsItFromOutside As Boolean = False)
        Try
            Dim DTFrom As FormQueryDrillThrough = _
                New FormQueryDrillThrough(MyAction, QDashbaordPanel)
            ' The flag stays raised through Show and HideAllDockingContents. It is lowered before
            ' Refresh and DoEvents, so any messages pumped there are handled with tab checking
            ' active again.
            IsTabChecking = True ' To disable the OnTabChanged method

            ' Example: a 40-character name becomes its first 35 characters plus "...", 38
            ' characters in all. A name of exactly 35 characters is kept whole.
            If (MyAction.Name.Length > 35) Then
                DTFrom.Text = MyAction.Name.Substring(0, System.Math.Min(35, MyAction.Name.Length)) & "..."
            Else
                DTFrom.Text = MyAction.Name
            End If
            ' Here the tab label follows the possibly truncated title. The RunDrillThrough
            ' overloads use a fixed "DT" label instead.
            DTFrom.TabText = DTFrom.Text
            DTFrom.DockAreas = GarroTix.DockingManager.DockAreas.Document
            DTFrom.DockPadding.All = 0
            DTFrom.CloseButton = True
            DTFrom.HideOnClose = False
            DTFrom.DockPanel = Me.DockingManager
            ' The action object itself rides on the form's Tag, next to the copy the constructor
            ' received.
            DTFrom.Tag = MyAction
            DTFrom.Show()

            ' These lines read MyAction.Cube and its Server and Database. If any of them is
            ' Nothing, the Catch runs after the document is already docked and visible.
            Me.SBPanelServer.Text = MyAction.Cube.Server.NetworkName
            Me.SBPanelDatabase.Text = MyAction.Cube.Database.Name
            Me.SBPanelCube.Text = MyAction.Cube.Name

            ' Initialise the status bar
            Me.SBPanelProgress.Text = ""
            ' Sets the localized "executing drill-through" text before the query starts, so the
            ' user sees it while ExecuteQuery blocks.
            SetPanelToStateExecutingDrillThrough()

            ' Set the docking content invisible
            HideAllDockingContents()

            IsTabChecking = False ' Allow tab changes afterwards
            Me.Refresh()
            ' Refresh and DoEvents paint the new document and the status text before ExecuteQuery
            ' runs on the UI thread.
            System.Windows.Forms.Application.DoEvents()

            ' The wait cursor covers only ExecuteQuery. The success path and the Catch both put
            ' the default cursor back.
            Me.Cursor = Cursors.WaitCursor

            ' Run the drill-through query
            DTFrom.ExecuteQuery()

            Me.Cursor = Cursors.Default

            ' The success path clears the status text and rebuilds the menu state, the same end
            ' state the Catch produces.
            SetPanelStatus("")
            InitialiseMenuState()
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Initialise the status bar
            SetPanelStatus("")
            ' Revert the tab checking
            IsTabChecking = False
            InitialiseMenuState()
            ' The message box uses the main form's title as its caption and shows only the
            ' exception message.
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence as the dashboard-panel overload, but the action comes from a query designer,
    ''' which is passed to the form constructor.
    ''' </summary>
    Friend Sub RunActionAsDrillThrough(ByRef MyAction As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Action, ByVal QDesigner As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner, Optional ByVal IsItFromOutside As Boolean = False)
        Try
            Dim DTFrom As FormQueryDrillThrough = _
                New FormQueryDrillThrough(MyAction, QDesigner)

            IsTabChecking = True ' To disable the OnTabChanged method

            If (MyAction.Name.Length > 35) Then
                DTFrom.Text = MyAction.Name.Substring(0, System.Math.Min(35, MyAction.Name.Length)) & "..."
            Else
                DTFrom.Text = MyAction.Name
            End If
            DTFrom.TabText = DTFrom.Text
            DTFrom.DockAreas = GarroTix.DockingManager.DockAreas.Document
            DTFrom.DockPadding.All = 0
            DTFrom.CloseButton = True
            DTFrom.HideOnClose = False
            DTFrom.DockPanel = Me.DockingManager
            DTFrom.Tag = MyAction
            DTFrom.Show()

            Me.SBPanelServer.Text = MyAction.Cube.Server.NetworkName
            Me.SBPanelDatabase.Text = MyAction.Cube.Database.Name
            Me.SBPanelCube.Text = MyAction.Cube.Name

            ' Initialise the status bar
            Me.SBPanelProgress.Text = ""
            SetPanelToStateExecutingDrillThrough()

            ' Set the docking content invisible
            HideAllDockingContents()

            IsTabChecking = False ' Allow tab changes afterwards
            Me.Refresh()
            System.Windows.Forms.Application.DoEvents()

            Me.Cursor = Cursors.WaitCursor

            ' Run the drill-through query
            DTFrom.ExecuteQuery()

            Me.Cursor = Cursors.Default

            SetPanelStatus("")
            InitialiseMenuState()
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Initialise the status bar
            SetPanelStatus("")
            ' Revert the tab checking
            IsTabChecking = False
            InitialiseMenuState()
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the status text as the localized resource string followed by " ...".
    ''' </summary>
    Private Sub SetPanelToStateExecutingDrillThrough()
        SetPanelStatus(My.Resources.CubePlayerLocalization.Z00097_Executing_DT & " ...")
    End Sub


    ''' <summary>
    ''' Differs from RunActionAsDrillThrough in two ways: the tab label is the fixed text "DT", and
    ''' the form's bIsDrillThrough flag is set. The source here is a query editor.
    ''' </summary>
    Friend Sub RunDrillThrough(ByRef MyAction As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Action, _
        ByVal QEditor As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor, Optional ByVal IsItFromOutside As Boolean = False)

        Try
            Dim DTFrom As FormQueryDrillThrough = _
                New FormQueryDrillThrough(MyAction, QEditor)

            IsTabChecking = True ' To disable the OnTabChanged method

            If (MyAction.Name.Length > 35) Then
                DTFrom.Text = MyAction.Name.Substring(0, System.Math.Min(35, MyAction.Name.Length)) & "..."
            Else
                DTFrom.Text = MyAction.Name
            End If
            ' The window Text keeps the truncated action name, while the tab always reads "DT".
            DTFrom.TabText = "DT"
            DTFrom.DockAreas = GarroTix.DockingManager.DockAreas.Document
            DTFrom.DockPadding.All = 0
            DTFrom.CloseButton = True
            DTFrom.HideOnClose = False
            DTFrom.DockPanel = Me.DockingManager
            DTFrom.Tag = MyAction
            ' Set before Show and ExecuteQuery, so both run with the flag already true.
            DTFrom.bIsDrillThrough = True
            DTFrom.Show()

            Me.SBPanelServer.Text = MyAction.Cube.Server.NetworkName
            Me.SBPanelDatabase.Text = MyAction.Cube.Database.Name
            Me.SBPanelCube.Text = MyAction.Cube.Name

            ' Initialise the status bar
            Me.SBPanelProgress.Text = ""
            SetPanelToStateExecutingDrillThrough()

            ' Set the docking content invisible
            HideAllDockingContents()

            IsTabChecking = False ' Allow tab changes afterwards
            Me.Refresh()
            System.Windows.Forms.Application.DoEvents()

            Me.Cursor = Cursors.WaitCursor

            ' Run the drill-through query
            DTFrom.ExecuteQuery()

            Me.Cursor = Cursors.Default

            SetPanelStatus("")
            InitialiseMenuState()
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Initialise the status bar
            SetPanelStatus("")
            ' Revert the tab checking
            IsTabChecking = False
            InitialiseMenuState()
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Open a drill-through document for the selected action and run its query.
    ''' </summary>
    ''' <param name="MyAction">The selected action to be invoked.</param>
    ''' <param name="QDashbaordPanel">The selected dashboard panel.</param>
    Friend Sub RunDrillThrough(ByRef MyAction As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Action, _
        ByVal QDashbaordPanel As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel, Optional ByVal IsItFromOutside As Boolean = False)

        Try
            ' Same steps as the query-editor overload; only the source handed to the constructor
            ' differs.
            Dim DTFrom As FormQueryDrillThrough = New FormQueryDrillThrough(MyAction, QDashbaordPanel)

            IsTabChecking = True ' To disable the OnTabChanged method

            If (MyAction.Name.Length > 35) Then
                DTFrom.Text = MyAction.Name.Substring(0, System.Math.Min(35, MyAction.Name.Length)) & "..."
            Else
                DTFrom.Text = MyAction.Name
            End If
            DTFrom.TabText = "DT"
            DTFrom.DockAreas = GarroTix.DockingManager.DockAreas.Document
            DTFrom.DockPadding.All = 0
            DTFrom.CloseButton = True
            DTFrom.HideOnClose = False
            DTFrom.DockPanel = Me.DockingManager
            DTFrom.Tag = MyAction
            DTFrom.bIsDrillThrough = True
            DTFrom.Show()

            Me.SBPanelServer.Text = MyAction.Cube.Server.NetworkName
            Me.SBPanelDatabase.Text = MyAction.Cube.Database.Name
            Me.SBPanelCube.Text = MyAction.Cube.Name

            ' Initialise the status bar
            Me.SBPanelProgress.Text = ""
            SetPanelToStateExecutingDrillThrough()

            ' Set the docking content invisible
            HideAllDockingContents()

            IsTabChecking = False ' Allow tab changes afterwards
            Me.Refresh()
            System.Windows.Forms.Application.DoEvents()

            Me.Cursor = Cursors.WaitCursor

            ' Run the drill-through query
            DTFrom.ExecuteQuery()

            Me.Cursor = Cursors.Default

            SetPanelStatus("")
            InitialiseMenuState()
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Initialise the status bar
            SetPanelStatus("")
            ' Revert the tab checking
            IsTabChecking = False
            InitialiseMenuState()
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Open a drill-through document for the selected action and run its query.
    ''' </summary>
    ''' <param name="MyAction">The selected action to be invoked.</param>
    ''' <param name="QDesigner">The selected query designer control.</param>
    Friend Sub RunDrillThrough(ByRef MyAction As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Action, _
        ByVal QDesigner As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner, Optional ByVal IsItFromOutside As Boolean = False)

        Try
            ' Same steps as the query-editor overload, with a query designer as the source.
            Dim DTFrom As FormQueryDrillThrough = New FormQueryDrillThrough(MyAction, QDesigner)

            IsTabChecking = True ' To disable the OnTabChanged method

            If (MyAction.Name.Length > 35) Then
                DTFrom.Text = MyAction.Name.Substring(0, System.Math.Min(35, MyAction.Name.Length)) & "..."
            Else
                DTFrom.Text = MyAction.Name
            End If
            DTFrom.TabText = "DT"
            DTFrom.DockAreas = GarroTix.DockingManager.DockAreas.Document
            DTFrom.DockPadding.All = 0
            DTFrom.CloseButton = True
            DTFrom.HideOnClose = False
            DTFrom.DockPanel = Me.DockingManager
            DTFrom.Tag = MyAction
            DTFrom.bIsDrillThrough = True
            DTFrom.Show()

            Me.SBPanelServer.Text = MyAction.Cube.Server.NetworkName
            Me.SBPanelDatabase.Text = MyAction.Cube.Database.Name
            Me.SBPanelCube.Text = MyAction.Cube.Name

            ' Initialise the status bar
            Me.SBPanelProgress.Text = ""
            SetPanelToStateExecutingDrillThrough()

            ' Set the docking content invisible
            HideAllDockingContents()

            IsTabChecking = False ' Allow tab changes afterwards
            Me.Refresh()
            System.Windows.Forms.Application.DoEvents()

            Me.Cursor = Cursors.WaitCursor

            ' Run the drill-through query
            DTFrom.ExecuteQuery()

            Me.Cursor = Cursors.Default

            SetPanelStatus("")
            InitialiseMenuState()
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Initialise the status bar
            SetPanelStatus("")
            ' Revert the tab checking
            IsTabChecking = False
            InitialiseMenuState()
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Rebuilds the start page menu in three steps: unhook the old buttons, clear the items, then
    ''' add entries from the local repository and the master catalogs. Every exception is swallowed.
    ''' A failure part-way leaves whatever items were added before it.
    ''' </summary>
    Friend Sub PrepareControlPanelMenus()
        Try
            ' Click handlers are removed before Items.Clear so the discarded buttons no longer
            ' reference OnControlPanelChanged. Only top-level RibbonButton items are unhooked;
            ' buttons nested inside RibbonMenu entries are not visited.
            If ToolButtonStartPage.Items.Count > 0 Then
                For i As Integer = 0 To ToolButtonStartPage.Items.Count - 1
                    ' GetType() Is compares exact types, so an item whose type only derives from
                    ' RibbonButton is not unhooked.
                    If ToolButtonStartPage.Items(i).GetType() Is GetType(RibbonButton) Then
                        RemoveHandler CType(ToolButtonStartPage.Items(i), RibbonButton).Click, AddressOf OnControlPanelChanged
                    End If
                Next
            End If

        Catch ex As Exception

        End Try
        ' Separate Try, so a failure while unhooking never stops the clear-and-rebuild below.
        Try
            ' Reset the comboboxes
            ToolButtonStartPage.Items.Clear()

            ' The repository section builds buttons only from the repository whose DisplayLocation
            ' matches the configured root folder.
            If Not CPConfiguration.LocalRepositories Is Nothing _
            AndAlso CPConfiguration.LocalRepositories.Count > 0 Then
                For Each LRepository As LocalRepository In MainForm.CPConfiguration.LocalRepositories
                    ' The match ignores case; a missing location or root folder is no match. Only the
                    ' first matching repository is used, because of the Exit For below.
                    If Not LRepository.DisplayLocation Is Nothing AndAlso String.Equals(LRepository.DisplayLocation, Me.CPConfiguration.RootFolder, System.StringComparison.CurrentCultureIgnoreCase) Then
                        If LRepository.LocalRepositoryFolders Is Nothing Then
                            ' If the matching repository has no folders, the repository loop ends
                            ' here and the master catalog menus below are still built.
                            Exit For
                        End If
                        ' An empty folder list also ends the repository loop, and the catalog
                        ' section still runs.
                        If LRepository.LocalRepositoryFolders.Count <= 0 Then
                            Exit For
                        End If

                        For Each LRepositoryFolder As LocalRepositoryFolder In LRepository.LocalRepositoryFolders
                            ' Only control-panel folders with at least one file are read. Other
                            ' folder types add nothing.
                            If LRepositoryFolder.FolderType = LocalRepositoryFileEnum.ControlPanel _
                            AndAlso LRepositoryFolder.LocalRepositoryFiles.Count > 0 Then

                                For Each LRepositoryFile As LocalRepositoryFile In LRepositoryFolder.LocalRepositoryFiles
                                    ' A file gets a button only if it is valid, has the
                                    ' control-panel type and still exists on disk at DisplayFile.
                                    If LRepositoryFile.IsValid AndAlso _
                                    LRepositoryFile.FileType = LocalRepositoryFileEnum.ControlPanel Then

                                        ' Check whether the file exists
                                        Dim rFile As New System.IO.FileInfo(LRepositoryFile.DisplayFile)
                                        ' A file that exists on disk is wrapped in a fresh
                                        ' LocalRepositoryFile built from its FileInfo. That new
                                        ' object, not the repository entry, becomes the button's
                                        ' Tag.
                                        If rFile.Exists Then
                                            ' Populate the local files
                                            Dim LStartFile As New LocalRepositoryFile(rFile)

                                            ' A rebuilt entry with an empty DisplayFile gets no
                                            ' button.
                                            If LStartFile.DisplayFile <> "" Then
                                                Dim LToolButtonStartPage As New RibbonButton(LStartFile.DisplayName)
                                                LToolButtonStartPage.Tag = LStartFile
                                                ' Repository buttons carry a LocalRepositoryFile in
                                                ' Tag; OnControlPanelChanged handles that case
                                                ' separately from string tags.
                                                AddHandler LToolButtonStartPage.Click, AddressOf OnControlPanelChanged
                                                ToolButtonStartPage.Items.Add(LToolButtonStartPage)
                                                ' The cap leaves only the current folder's file
                                                ' loop, and the folder loop goes on. Example: with
                                                ' 20 items already present, a later control-panel
                                                ' folder with five existing files adds one button,
                                                ' reaching 21, and then stops.
                                                If ToolButtonStartPage.Items.Count >= 20 Then
                                                    Exit For
                                                End If
                                            End If
                                        End If
                                    End If
                                Next

                            End If
                        Next

                        ' After the first matching repository is processed, no other repository is
                        ' examined.
                        Exit For
                    End If
                Next
            End If

            ' Catalog menus are appended after the repository buttons and are not subject to the
            ' 20-item cap.
            If Not CPConfiguration.MasterCatalogs Is Nothing AndAlso _
            CPConfiguration.MasterCatalogs.Count > 0 Then

                For Each MtrCatalogName As String In Me.CPConfiguration.MasterCatalogs
                    Dim MtrCatalog As CPCatalog = Nothing
                    Dim RbnDropDownButton As TreeNode = Nothing

                    ' An empty name ends the whole catalog loop. Example: names "A", "", "B" build
                    ' menus only from "A".
                    If Not MtrCatalogName.Equals(String.Empty) Then
                        MtrCatalog = New CPCatalog(MtrCatalogName, CPCatalogTypeEnum.Master)
                    Else
                        Exit For
                    End If

                    ' Check whether the catalog is OK
                    If MtrCatalog.IsValid Then

                        ' Only top-level folders of the Folder type are expanded. Local-repository
                        ' folders are skipped and Program folders add nothing.
                        If Not MtrCatalog.CPCatalogFolders Is Nothing AndAlso _
                        MtrCatalog.CPCatalogFolders.Count > 0 Then

                            For Each MtrCatalogFolder As CPCatalogFolder In MtrCatalog.CPCatalogFolders

                                If MtrCatalogFolder.IsValid Then
                                    Dim RibbonCatalog As TreeNode = Nothing

                                    Select Case MtrCatalogFolder.FolderType

                                        Case CPCatalogObjectTypeEnum.LocalRepositoryFolder  ' 1
                                            ' Do not include this type of folder.

                                        Case CPCatalogObjectTypeEnum.Folder  ' 2
                                            ' Within a Folder, only valid sub-folders of the
                                            ' drop-down menu type become entries; other sub-folder
                                            ' types are ignored.
                                            If Not MtrCatalogFolder.CPCatalogFolders Is Nothing AndAlso _
                                            MtrCatalogFolder.CPCatalogFolders.Count > 0 Then

                                                For Each CatalogFolder As CPCatalogFolder In MtrCatalogFolder.CPCatalogFolders
                                                    ' Check whether the sub-folder is still valid,
                                                    ' before including it.
                                                    If CatalogFolder.IsValid Then
                                                        Dim DropDownSubMenu As TreeNode = Nothing

                                                        Select Case CatalogFolder.FolderType

                                                            ' Each drop-down sub-folder becomes one RibbonMenu.
                                                            ' Its text and tag are the sub-folder catalog's
                                                            ' DisplayName, and it holds one button per file.
                                                            Case CPCatalogObjectTypeEnum.DropDownMenu   ' 16
                                                                ' The menu is added only after all its buttons are
                                                                ' built. A failure inside this Try therefore drops
                                                                ' that one menu, and the loop continues with the
                                                                ' next sub-folder.
                                                                Try
                                                                    Dim DropDownButtonControls As New RibbonMenu
                                                                    DropDownButtonControls.Tag = CatalogFolder.CPCatalog.DisplayName
                                                                    DropDownButtonControls.Text = CatalogFolder.CPCatalog.DisplayName

                                                                    ' Check whether there are any files in this menu
                                                                    For Each SubFile As CPCatalogFile In CatalogFolder.CPCatalogFiles
                                                                        Dim StaticMenuStrip As New RibbonButton(SubFile.DisplayName)
                                                                        ' Catalog buttons carry the file path as a plain
                                                                        ' String in Tag. Unlike repository files, the path
                                                                        ' is not checked on disk here; the check happens on
                                                                        ' click.
                                                                        StaticMenuStrip.Tag = SubFile.DisplayFile

                                                                        ' assign the event handler and tag to the static menu strips
                                                                        AddHandler StaticMenuStrip.Click, AddressOf OnControlPanelChanged

                                                                        ' Add the menu strip to the drop down menu
                                                                        DropDownButtonControls.Items.Add(StaticMenuStrip)
                                                                    Next

                                                                    ' Add the drop down menu to the control panel
                                                                    ToolButtonStartPage.Items.Add(DropDownButtonControls)
                                                                Catch ex As Exception

                                                                End Try
                                                        End Select
                                                    End If
                                                Next
                                            End If
                                        ' Program folders fall into an empty case and produce no
                                        ' menu entry.
                                        Case CPCatalogObjectTypeEnum.Program    ' 3

                                    End Select
                                End If
                            Next
                        End If
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Catch the drop down lists change events
    ''' </summary>
    Private Sub OnControlPanelChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Resolves the clicked button to a start page file and loads it into DCStartPage.
        ' Repository tags give their DisplayFile directly. String tags must name an existing file,
        ' or the click does nothing.
        Dim StartPageFile As String

        ' The sender must be exactly a RibbonButton with a Tag. Any other sender, including a
        ' RibbonMenu, returns without action.
        If sender Is Nothing Then
            Exit Sub
        ElseIf Not sender.GetType Is GetType(RibbonButton) _
        Then
            Exit Sub
        End If

        Dim CPStartPage As RibbonButton = CType(sender, RibbonButton)

        If CPStartPage Is Nothing Then
            Exit Sub
        End If

        If CPStartPage.Tag Is Nothing Then
            Exit Sub
        End If

        StartPageFile = ""

        ' maybe this tag hold LocalRepositoryFile 
        If Not CPStartPage.Tag.GetType Is GetType(LocalRepositoryFile) _
        Then
            ' Check whether the tag is really a file
            Dim CPSFileInfo As System.IO.FileInfo = _
                New System.IO.FileInfo(CType(CPStartPage.Tag, String))
            ' A Tag that is neither a LocalRepositoryFile nor a String fails in the CType above.
            ' That happens outside the Try below, so the exception leaves this handler.
            If CPSFileInfo.Exists Then
                StartPageFile = CType(CPStartPage.Tag, String)
            Else
                Exit Sub
            End If
        Else
            Dim CPSFile As LocalRepositoryFile = _
                CType(CPStartPage.Tag, LocalRepositoryFile)
            ' A repository file is used as is. Its existence was checked when the menu was built,
            ' not at click time.
            StartPageFile = CPSFile.DisplayFile
        End If

        Try
            ' Loads the file, reinitialises the start page control state, activates the page if it
            ' was hidden and repaints it. Any failure in these steps is swallowed.
            MainForm.DCStartPage.StartPage.ChangeStartPage(StartPageFile, False, True)
            MainForm.DCStartPage.InitialiseControl_MojState()
            If MainForm.DCStartPage.IsHidden Then
                MainForm.DCStartPage.Activate()
            End If
            MainForm.DCStartPage.Refresh()
        Catch ex As Exception
        End Try

        ' The cursor is reset whether or not loading succeeded. A string tag whose file has
        ' vanished exits earlier, before this line.
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Clicking the start page button always shows DCStartPage. Only a page that was already
    ''' visible is also brought to the front.
    ''' </summary>
    Private Sub OnToolButtonStartPage(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolButtonStartPage.Click
        If Not DCStartPage Is Nothing Then
            If DCStartPage.IsHidden Then
                DCStartPage.Show()
            Else
                ' Bring this panel to the front
                DCStartPage.Show()
                DCStartPage.BringToFront()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike the button handler, this acts only when the start page is visible. A hidden start
    ''' page stays hidden.
    ''' </summary>
    Friend Sub ShowControlPanel()
        If Not DCStartPage Is Nothing Then
            If Not DCStartPage.IsHidden Then
                ' Bring this panel to the front
                DCStartPage.Show()
                DCStartPage.BringToFront()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each skin button calls one skin setter on the start page. These handlers expect DCStartPage
    ''' to be set, since there is no Nothing check or Try.
    ''' </summary>
    Private Sub ToolButtonStartPageSkinsBlueWhite_Click(sender As Object, e As System.EventArgs) Handles ToolButtonStartPageSkinsBlueWhite.Click
        Me.DCStartPage.StartPage.SetAsBlueWhite()
    End Sub

    Private Sub ToolButtonStartPageSkinsBlackWhite_Click(sender As Object, e As System.EventArgs) Handles ToolButtonStartPageSkinsBlackWhite.Click
        Me.DCStartPage.StartPage.SetAsBlackWhiteSkin()
    End Sub

    Private Sub ToolButtonStartPageSkinsSilverWhite_Click(sender As Object, e As System.EventArgs) Handles ToolButtonStartPageSkinsSilverWhite.Click
        Me.DCStartPage.StartPage.SetAsSilverWhiteSkin()
    End Sub

    Private Sub ToolButtonStartPageSkinsBlack_Click(sender As Object, e As System.EventArgs) Handles ToolButtonStartPageSkinsBlack.Click
        Me.DCStartPage.StartPage.SetAsBlackSkin()
    End Sub

    Private Sub ToolButtonStartPageSkinsBlue_Click(sender As Object, e As System.EventArgs) Handles ToolButtonStartPageSkinsBlue.Click
        Me.DCStartPage.StartPage.SetAsBlueSkin()
    End Sub

    Private Sub ToolButtonStartPageSkinsSilver_Click(sender As Object, e As System.EventArgs) Handles ToolButtonStartPageSkinsSilver.Click
        Me.DCStartPage.StartPage.SetAsSilverSkin()
    End Sub

    ''' <summary>
    ''' Switches the start page nodes to the large size. The body string is rebuilt after the size
    ''' is set, so it is produced with the new size, and the change is then recorded. If the size is
    ''' already large, the method returns without rebuilding or recording anything. Errors are
    ''' swallowed.
    ''' </summary>
    Private Sub ToolButtonStartPageNodeSizeLarge_Click(sender As Object, e As System.EventArgs) Handles ToolButtonStartPageNodeSizeLarge.Click
        Try
            If Me.DCStartPage.MainPanel.SuperNodeSize = Cydalio.SuperLibrary.Controls.DimensionTree.SuperTree.SuperNodeSizeEnum.Large Then
                Return
            End If

            Me.DCStartPage.MainPanel.SuperNodeSize = Cydalio.SuperLibrary.Controls.DimensionTree.SuperTree.SuperNodeSizeEnum.Large
            DCStartPage.StartPage.Body = MainForm.DCStartPage.MainPanel.BuildString
            DCStartPage.StartPage.RecordChanges(True)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same steps as the large-size handler, for the medium size.
    ''' </summary>
    Private Sub ToolButtonStartPageNodeSizeMedium_Click(sender As Object, e As System.EventArgs) Handles ToolButtonStartPageNodeSizeMedium.Click
        Try
            If Me.DCStartPage.MainPanel.SuperNodeSize = Cydalio.SuperLibrary.Controls.DimensionTree.SuperTree.SuperNodeSizeEnum.Medium Then
                Return
            End If

            Me.DCStartPage.MainPanel.SuperNodeSize = Cydalio.SuperLibrary.Controls.DimensionTree.SuperTree.SuperNodeSizeEnum.Medium
            DCStartPage.StartPage.Body = MainForm.DCStartPage.MainPanel.BuildString
            DCStartPage.StartPage.RecordChanges(True)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same steps as the large-size handler, for the small size.
    ''' </summary>
    Private Sub ToolButtonStartPageNodeSizeSmall_Click(sender As Object, e As System.EventArgs) Handles ToolButtonStartPageNodeSizeSmall.Click
        Try
            If Me.DCStartPage.MainPanel.SuperNodeSize = Cydalio.SuperLibrary.Controls.DimensionTree.SuperTree.SuperNodeSizeEnum.Small Then
                Return
            End If

            Me.DCStartPage.MainPanel.SuperNodeSize = Cydalio.SuperLibrary.Controls.DimensionTree.SuperTree.SuperNodeSizeEnum.Small
            DCStartPage.StartPage.Body = MainForm.DCStartPage.MainPanel.BuildString
            DCStartPage.StartPage.RecordChanges(True)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reuses the control panel configuration menu handler, passing a Nothing sender and empty
    ''' event args.
    ''' </summary>
    Private Sub ToolButtonStartPageOptions_Click(sender As Object, e As System.EventArgs) Handles ToolButtonStartPageOptions.Click
        OnMenuConfigControlPanel(Nothing, EventArgs.Empty)
    End Sub

#End Region

End Class
End Namespace
