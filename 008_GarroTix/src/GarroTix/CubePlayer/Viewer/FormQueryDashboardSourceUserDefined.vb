' Handles the dashboard-source form's ties to the main form: DA mode switching, saving and mailing
' its dashboard, and dropping items onto its smart panels. Dropped repository files and catalog
' files are turned into dashboards, solutions, static reports, designers or query editors through
' the main form's project and workspace explorers. Most of these then open a
' DialogSelectSingleQuery, where the user picks one item, and that item is passed to a
' DropItemOnSmartPanel overload. Catalog table styles and 2D graph settings go instead to the
' current panel's data source, which is activated first so that this form's table and graph
' sources refer to it. Saving and mailing both need the form's Tag to hold a QueryDashBoard and
' the main form's dashboard explorer to exist.
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Utility
Imports GarroTix.Compatibility
Imports GarroTix.Connectors.MSOlap80.Constants.EnumNames

Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class FormQueryDashboardSource
        Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDashBoardSource
        Implements GarroTix.Utility.Documents.ISavableDocument

#Region " Dashboard View Tables "

        ''' <summary>
        ''' Lets the base class switch DA mode first, then rebuilds the main form's menu state and
        ''' both toolbars; the rebuild is skipped while the main form's IsTabChecking is True.
        ''' </summary>
        Public Overrides Sub OnMenuDashboardDAmode( _
            ByVal MySender As Object, _
            ByVal MyEvent As EventArgs, _
            ByVal DAmode As Boolean)
            MyBase.OnMenuDashboardDAmode( _
                MySender, _
                MyEvent, _
                DAmode)

            If FormMain.MainForm.IsTabChecking = False Then
                FormMain.MainForm.InitialiseMenuState()
                FormMain.MainForm.InitialiseGeneralToolbar()
                FormMain.MainForm.InitialiseApplicationToolbar()
            End If
        End Sub

        Public Overrides Sub SyncDAModeButton(ByVal IsDAMode As Boolean)
            Dim Status As String = ""
            ' Keeps the main form's DA mode menu button in step with IsDAMode.
            FormMain.MainForm.MenuDashboardDAmode.Pressed = IsDAMode

        End Sub
#End Region

#Region " Document Saving "

        Public Overrides Sub OnSave( _
            ByVal MySender As Object, _
            ByVal MyEvent As EventArgs) Implements GarroTix.Utility.Documents.ISavableDocument.OnSave

            Dim MyQueryDashBoard As QueryDashBoard
            If Me.Tag Is Nothing Then Exit Sub
            ' The type test is exact, so a Tag holding a subclass of QueryDashBoard is ignored
            ' just like a missing Tag; every guard exits without saving or reporting anything.
            If Me.Tag.GetType Is GetType(QueryDashBoard) = False Then Exit Sub
            If FormMain.MainForm.DCProjectExplorer Is Nothing Then Exit Sub
            If FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl Is Nothing Then Exit Sub

            MyQueryDashBoard = CType(Me.Tag, QueryDashBoard)
            SaveQueryDashBoard(MyQueryDashBoard)

        End Sub

        ''' <summary>
        ''' Writes the form's dashboard into a new GUID-named folder under the workspace mail
        ''' directory as &lt;item&gt;.dashboard-cfg and returns that path. It returns an empty
        ''' string when a guard fails, the dashboard has no inner XML, the written file does not
        ''' load as a valid dashboard, or any exception occurs; exceptions are swallowed. MyItemName
        ''' is set to the dashboard's item name once the guards pass, even if the function later
        ''' returns empty.
        ''' </summary>
        Friend Function GetMailFile(ByRef MyItemName As String) As String
            Dim MyQueryDashBoard As QueryDashBoard
            Dim MyDescription, MyInnerXml As String
            Dim MyFileName As String = ""
            Dim MyDirectoryName As String = ""
            MyDescription = ""
            MyInnerXml = ""
            Dim MyRoot As System.Xml.XmlElement
            Dim MyDeclaration As System.Xml.XmlDeclaration
            Dim MyXmlDocument As Garrotix.Orion.Core.CubePlayerXmlDocument
            Dim MyDirectory As System.IO.DirectoryInfo
            Dim MyNewDashBoard As QueryDashBoard
            Dim MyClient As Client

            If Me.Tag Is Nothing Then Return ""
            If Me.Tag.GetType Is GetType(QueryDashBoard) = False Then Return ""
            If FormMain.MainForm.DCProjectExplorer Is Nothing Then Return ""
            If FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl Is Nothing Then Return ""

            MyQueryDashBoard = CType(Me.Tag, QueryDashBoard)
            MyItemName = MyQueryDashBoard.ItemName
            Try
                ' Example: for item name Sales the file becomes <mail
                ' directory>\<guid>\Sales.dashboard-cfg; a new GUID on each call keeps repeated
                ' mailings out of each other's folders.
                MyDirectoryName = FormMain.MainForm.DCWorkspaceExplorer.MailDirectory.FullName & "\" & GarroTix.Strings.GuidHelper.GetGUID(False, True)
                MyFileName = MyDirectoryName & "\" & MyItemName & ".dashboard-cfg"
                MyInnerXml = MyQueryDashBoard.GetInnerXML
                ' Empty inner XML means there is nothing to mail, so no folder or file is created.
                If MyInnerXml = "" Then Return ""

                ' Creating the item-named subfolder also creates the GUID folder that holds the
                ' file, because DirectoryInfo.Create builds any missing parents; an existing
                ' folder of that name is first deleted with its contents.
                MyDirectory = New System.IO.DirectoryInfo(MyDirectoryName & "\" & MyItemName)
                If MyDirectory.Exists Then MyDirectory.Delete(True)
                MyDirectory.Create()

                MyXmlDocument = New Garrotix.Orion.Core.CubePlayerXmlDocument
                ' The root carries the item name, the dashboard's Direction by declared name, and
                ' empty location and description. The declaration is inserted ahead of the root
                ' after the root is appended, so it stays the first node, and the dashboard's
                ' inner XML then becomes the root's children.
                MyDeclaration = MyXmlDocument.CreateXmlDeclaration("1.0", "UTF-16", "")
                MyRoot = MyXmlDocument.CreateElement("QueryDashBoard")
                MyRoot.SetAttribute("name", MyItemName)
                MyRoot.SetAttribute("location", "")
                MyRoot.SetAttribute("Direction", DeclaredName(MyQueryDashBoard.Direction))
                MyRoot.SetAttribute("description", MyDescription)
                MyXmlDocument.AppendChild(MyRoot)
                MyXmlDocument.InsertBefore(MyDeclaration, MyRoot)
                MyRoot.InnerXml = MyInnerXml
                MyXmlDocument.Save(MyFileName)

                MyClient = FormMain.MainForm.SolutionClient
                ' The saved file is read back into a new QueryDashBoard with the solution client;
                ' only if it loads as a valid document is it passed, together with the original,
                ' to SaveQueryDashBoard and its path returned.
                MyNewDashBoard = New QueryDashBoard(MyClient, MyFileName)
                If MyNewDashBoard.IsValidDocument Then
                    SaveQueryDashBoard(MyQueryDashBoard, MyNewDashBoard)
                    Return MyFileName
                End If
            Catch ex As Exception
            End Try

            ' Reached when the reloaded file is not a valid document or an exception was caught;
            ' any folder and file already written are left in place.
            Return ""

        End Function


#End Region

#Region " Smart Panels "

        ''' <summary>
        ''' Makes the active panel current before the base drop, and always passes the base a local
        ''' False flag, so the caller's MyFireEvent value is neither used nor changed.
        ''' </summary>
        Protected Overrides Sub DropItemOnSmartPanel(ByVal MyDataObject As Object, Optional ByRef MyFireEvent As Boolean = True)
            Dim MyFire As Boolean = False
            MyBase.SetActivePanel()
            MyBase.DropItemOnSmartPanel(MyDataObject, MyFire)

        End Sub
        ''' <summary>
        ''' Public counterpart of the Object overload above, doing the same activate-then-drop with
        ''' a False fire flag.
        ''' </summary>
        Public Sub DropItemOnSmartPanel1(ByVal MyDataObject As Object, Optional ByRef MyFireEvent As Boolean = True, Optional ByVal mypath As String = "", Optional ByVal finfo As System.IO.FileInfo = Nothing)
            Dim MyFire As Boolean = False
            MyBase.SetActivePanel()
            MyBase.DropItemOnSmartPanel(MyDataObject, MyFire)

        End Sub
        ''' <summary>
        ''' Asks the user to choose one item from the dropped dashboard and drops it only if it is a
        ''' QueryDashBoardPanel; a cancelled dialog or a selection of another type ends the drop
        ''' with nothing changed.
        ''' </summary>
        Protected Overrides Sub DropItemOnSmartPanel(ByRef MyItem As QueryDashBoard)
            If MyItem Is Nothing Then Exit Sub
            Dim MySelectedObject As Object = Nothing
            Dim mydlgDashboardSource As New DialogSelectSingleQuery
            mydlgDashboardSource.InitialiseControlState( _
                MyItem.ItemName, _
                MyItem)
            mydlgDashboardSource.ShowDialog(Me)

            If mydlgDashboardSource.DialogOk = True Then
                MySelectedObject = mydlgDashboardSource.SelectedObject
            End If

            ' The dialog is detached from this form and disposed before the selection is used, so
            ' only the SelectedObject reference read above outlives it.
            Me.RemoveOwnedForm(mydlgDashboardSource)
            mydlgDashboardSource.Dispose()
            mydlgDashboardSource = Nothing

            If MySelectedObject Is Nothing Then Exit Sub
            If MySelectedObject.GetType Is GetType(QueryDashBoardPanel) = False Then Exit Sub
            Dim MyFire As Boolean = False
            ' MySelectedObject is typed Object, so this call resolves to the Object overload that
            ' performs the panel drop rather than re-entering this one.
            Me.DropItemOnSmartPanel(MySelectedObject, MyFire)
        End Sub
        ''' <summary>
        ''' Dispatches a remote repository file by its FileType; anything that is not exactly a
        ''' RepositoryFile, and file types with no Case, are ignored. Each case resolves the file
        ''' through a main-form explorer and exits silently if that yields Nothing.
        ''' </summary>
        Protected Overrides Sub DropRemoteRepositoryFileObject(ByVal MyDataObject As Object)
            If MyDataObject.GetType Is GetType(RepositoryFile) = False Then Exit Sub
            Dim MyRF As RepositoryFile = CType(MyDataObject, RepositoryFile)
            Select Case MyRF.FileType
                Case FileType.FileCydalioDashboard
                    Dim MyDashboardName As String = ""
                    Dim MyQueryDashboardItem As QueryDashBoard = Nothing
                    MyQueryDashboardItem = FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl.GetDashboardFromRFR(MyRF)
                    If MyQueryDashboardItem Is Nothing Then Exit Sub
                    ' The dialog title uses the repository file name without its extension rather
                    ' than the dashboard's own item name.
                    MyDashboardName = FormMain.MainForm.DCProjectExplorer.tvRFRepository.GetFileNameWithoutExtension(MyRF)

                    Dim MySelectedObject As Object = Nothing
                    Dim mydlgDashboardSource As New DialogSelectSingleQuery
                    mydlgDashboardSource.InitialiseControlState( _
                        MyDashboardName, _
                        MyQueryDashboardItem)
                    mydlgDashboardSource.ShowDialog(Me)
                    If mydlgDashboardSource.DialogOk = True Then
                        MySelectedObject = mydlgDashboardSource.SelectedObject
                    End If

                    Me.RemoveOwnedForm(mydlgDashboardSource)
                    mydlgDashboardSource.Dispose()
                    mydlgDashboardSource = Nothing

                    If MySelectedObject Is Nothing Then Exit Sub
                    If MySelectedObject.GetType Is GetType(QueryDashBoardPanel) = False Then Exit Sub
                    Me.DropItemOnSmartPanel(MySelectedObject, False)

                Case FileType.FileCydalioDocument
                    Dim MySolutionName As String = ""
                    Dim MySolution As Solution = Nothing
                    MySolution = FormMain.MainForm.DCProjectExplorer.DynamicDocumentExplorerControl.GetSolutionFromRFR(MyRF)
                    If MySolution Is Nothing Then Exit Sub
                    Dim MyQueryDesignersExist As Boolean = False
                    Dim MyQueryEditorsExist As Boolean = False
                    Dim MyResult As Boolean = True
                    ' MyResult is True, so these tests amount to count > 0. The ElseIf is reached
                    ' only when there are no designers, so at most one flag is set, and the
                    ' solution is rejected only when it has neither designers nor editors.
                    If MyResult = (MySolution.QueryDesigners.Count > 0) Then
                        MyQueryDesignersExist = True
                    ElseIf MyResult = (MySolution.QueryEditors.Count > 0) Then
                        MyQueryEditorsExist = True
                    End If

                    If (MyQueryDesignersExist Or MyQueryEditorsExist) = False Then Exit Sub

                    MySolutionName = FormMain.MainForm.DCProjectExplorer.tvRFRepository.GetFileNameWithoutExtension(MyRF)
                    Dim MySelectedObject As Object = Nothing
                    Dim mydlgSolutionSource As New DialogSelectSingleQuery
                    mydlgSolutionSource.InitialiseControlState( _
                        MySolutionName, _
                        MySolution)
                    mydlgSolutionSource.ShowDialog(Me)
                    If mydlgSolutionSource.DialogOk = True Then
                        MySelectedObject = mydlgSolutionSource.SelectedObject
                    End If

                    Me.RemoveOwnedForm(mydlgSolutionSource)
                    mydlgSolutionSource.Dispose()
                    mydlgSolutionSource = Nothing

                    If MySelectedObject Is Nothing Then Exit Sub
                    ' Unlike the dashboard cases, the selected object is passed on without a type
                    ' check.
                    Me.DropItemOnSmartPanel(MySelectedObject, False)

                Case FileType.FileCydalioStaticReport
                    Dim MySRName As String = ""
                    Dim MySR As StaticReport = Nothing
                    MySR = FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.GetStaticReportFromRFR(MyRF)
                    If MySR Is Nothing Then Exit Sub
                    MySRName = FormMain.MainForm.DCProjectExplorer.tvRFRepository.GetFileNameWithoutExtension(MyRF)

                    Dim MySelectedObject As Object = Nothing
                    Dim UseParentName As Boolean = False
                    Dim mydlgStaticReportSource As New DialogSelectSingleQuery
                    mydlgStaticReportSource.InitialiseControlState( _
                        MySRName, _
                        MySR)
                    mydlgStaticReportSource.ShowDialog(Me)
                    If mydlgStaticReportSource.DialogOk = True Then
                        MySelectedObject = mydlgStaticReportSource.SelectedObject
                        ' UseParentName is read only from an accepted dialog; otherwise it stays
                        ' False, and the drop is skipped anyway because nothing was selected.
                        UseParentName = mydlgStaticReportSource.UseParentName
                    End If

                    Me.RemoveOwnedForm(mydlgStaticReportSource)
                    mydlgStaticReportSource.Dispose()
                    mydlgStaticReportSource = Nothing

                    If MySelectedObject Is Nothing Then Exit Sub
                    If MySelectedObject.GetType Is GetType(QueryStaticReportPanel) = False Then Exit Sub
                    ' The cast makes the argument a QueryStaticReportPanel, so overload resolution
                    ' picks the static-report overload, with UseParentName as its second argument,
                    ' instead of the Object overload.
                    Me.DropItemOnSmartPanel(CType(MySelectedObject, QueryStaticReportPanel), UseParentName)

                Case FileType.FileCydalioOlapQuery
                    ' An OLAP query file yields a single QueryEditor, which is dropped directly
                    ' without a selection dialog.
                    Dim MyQueryEditor As QueryEditor = FormMain.MainForm.DCProjectExplorer.tvRFRepository.GetQueryEditor(MyRF)
                    If MyQueryEditor Is Nothing Then Exit Sub

                    Me.DropItemOnSmartPanel(MyQueryEditor, False)

                Case FileType.Manager4Analysis
                    Dim MySolutionName As String = ""
                    Dim MySolution As Solution = Nothing
                    ' Same flow as the document case, except that the solution comes from the
                    ' repository tree view rather than the dynamic document explorer.
                    MySolution = FormMain.MainForm.DCProjectExplorer.tvRFRepository.GetSolution(MyRF)
                    If MySolution Is Nothing Then Exit Sub
                    Dim MyQueryDesignersExist As Boolean = False
                    Dim MyQueryEditorsExist As Boolean = False
                    Dim MyResult As Boolean = True
                    If MyResult = (MySolution.QueryDesigners.Count > 0) Then
                        MyQueryDesignersExist = True
                    ElseIf MyResult = (MySolution.QueryEditors.Count > 0) Then
                        MyQueryEditorsExist = True
                    End If

                    If (MyQueryDesignersExist Or MyQueryEditorsExist) = False Then Exit Sub

                    MySolutionName = FormMain.MainForm.DCProjectExplorer.tvRFRepository.GetFileNameWithoutExtension(MyRF)
                    Dim MySelectedObject As Object = Nothing
                    Dim mydlgSolutionSource As New DialogSelectSingleQuery
                    mydlgSolutionSource.InitialiseControlState( _
                        MySolutionName, _
                        MySolution)
                    mydlgSolutionSource.ShowDialog(Me)
                    If mydlgSolutionSource.DialogOk = True Then
                        MySelectedObject = mydlgSolutionSource.SelectedObject
                    End If

                    Me.RemoveOwnedForm(mydlgSolutionSource)
                    mydlgSolutionSource.Dispose()
                    mydlgSolutionSource = Nothing

                    If MySelectedObject Is Nothing Then Exit Sub
                    Me.DropItemOnSmartPanel(MySelectedObject, False)

            End Select
        End Sub
        ''' <summary>
        ''' Catalog table styles and 2D graph settings are applied to the current panel and end the
        ''' method; every other catalog file falls through and is reopened by its DisplayFile as a
        ''' local repository file.
        ''' </summary>
        Protected Overrides Sub DropCatalogFileObject(ByVal MyDataObject As Object)

            If MyDataObject.GetType Is GetType(CPCatalogFile) = False Then Exit Sub

            Select Case CType(MyDataObject, CPCatalogFile).FileType
                Case CPCatalogObjectTypeEnum.Presentation_TableStyle

                    ' Both style cases need the current panel's first control to be exactly a
                    ' CubePlayerDashboardDataSource whose table result holds a cell set with at
                    ' least one axis; otherwise there is nothing to style and the drop is ignored.
                    If mvarCurrentPanel.Controls.Count <= 0 Then Exit Sub
                    If mvarCurrentPanel.Controls(0).GetType Is GetType(CubePlayerDashboardDataSource) = False Then Exit Sub
                    Dim MyCPDS As CubePlayerDashboardDataSource = mvarCurrentPanel.Controls(0)
                    If MyCPDS Is Nothing Then Exit Sub
                    If MyCPDS.CubePlayerResultsTableSource.QueryTableResult Is Nothing Then Exit Sub
                    If MyCPDS.CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing Then Exit Sub
                    If MyCPDS.CubePlayerResultsTableSource.QueryTableResult.CellSet.Axes.Count = 0 Then Exit Sub
                    ' The panel is made the current one before the style is applied, so this
                    ' form's table source below is the panel's.
                    Me.OnQueryDocumentDataSource(MyCPDS, CubePlayerMultiResultsDataSource.PropertyEnum.Activated, -1, Nothing)

                    ' Style is applied only when table display is enabled; by this point the panel
                    ' has already been activated, even if no style is applied.
                    If IsTableDisplayEnabled = False Then Exit Sub
                    Dim MyTableInterfaceElements As QueryTableSetting = Nothing
                    MyTableInterfaceElements = CType(MyDataObject, CPCatalogFile).GetTableStyle
                    ' A catalog file without a table style leaves the table unchanged.
                    If MyTableInterfaceElements Is Nothing = False Then

                        CubePlayerResultsTableSource.SetTableStyle(MyTableInterfaceElements, False)
                    End If
                    Exit Sub
                Case CPCatalogObjectTypeEnum.Presentation_Graph2DDashboard
                    If mvarCurrentPanel.Controls.Count <= 0 Then Exit Sub
                    If mvarCurrentPanel.Controls(0).GetType Is GetType(CubePlayerDashboardDataSource) = False Then Exit Sub
                    Dim MyCPDS As CubePlayerDashboardDataSource = mvarCurrentPanel.Controls(0)
                    If MyCPDS Is Nothing Then Exit Sub
                    If MyCPDS.CubePlayerResultsTableSource.QueryTableResult Is Nothing Then Exit Sub
                    If MyCPDS.CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing Then Exit Sub
                    If MyCPDS.CubePlayerResultsTableSource.QueryTableResult.CellSet.Axes.Count = 0 Then Exit Sub
                    ' The panel is made the current one before the graph checks, so this form's
                    ' graph source below is the panel's.
                    Me.OnQueryDocumentDataSource(MyCPDS, CubePlayerMultiResultsDataSource.PropertyEnum.Activated, -1, Nothing)


                    If IsTableDisplayEnabled = False Then Exit Sub
                    ' Graph settings also need table display and a graph panel; a blank setting
                    ' string, or a missing graph source or setting object, ends the drop without
                    ' change.
                    If IsGraphPanelPresent() = False Then Exit Sub
                    Try
                        Dim m_str2DGraphTree As String = ""


                        m_str2DGraphTree = CType(MyDataObject, CPCatalogFile).GetCPGraph2DSetting
                        If m_str2DGraphTree = "" Then Exit Sub
                        If Me.CubePlayerResultsGraph2DSource Is Nothing Then Exit Sub
                        If Me.CubePlayerResultsGraph2DSource.CPGraph2DSetting Is Nothing Then Exit Sub
                        ' The catalog's setting XML is loaded into the current graph setting, and
                        ' the main form's Graph2D reset handler is then run.
                        Me.CubePlayerResultsGraph2DSource.CPGraph2DSetting.SetnnerXML(m_str2DGraphTree)
                        FormMain.MainForm.OnMenuGraph2DReset(Nothing, EventArgs.Empty)

                    Catch ex As Exception
                        ' Any failure while reading or applying the graph setting is shown in an
                        ' error message box titled with this form's caption instead of being
                        ' propagated.
                        System.Windows.Forms.MessageBox.Show(Me, ex.Message, Me.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                    End Try
                    Exit Sub
            End Select

            Dim MyLocal_RepositoryFile As New LocalRepositoryFile(CType(MyDataObject, CPCatalogFile).DisplayFile)


            If MyLocal_RepositoryFile Is Nothing Then Exit Sub
            ' Files that LocalRepositoryFile does not accept as valid are ignored.
            If MyLocal_RepositoryFile.IsValid = False Then Exit Sub
            Select Case MyLocal_RepositoryFile.FileType
                Case LocalRepositoryFileEnum.Selection
                Case LocalRepositoryFileEnum.Dashboard
                    Dim MyQueryDashboardItem As QueryDashBoard = Nothing

                    ' Local dashboards follow the same select-a-panel flow as remote ones, titled
                    ' with the file's display name.
                    MyQueryDashboardItem = FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl.GetDashboardfromLRF(MyLocal_RepositoryFile, False)
                    If MyQueryDashboardItem Is Nothing Then Exit Sub


                    Dim MySelectedObject As Object = Nothing

                    Dim mydlgDashboardSource As New DialogSelectSingleQuery
                    mydlgDashboardSource.InitialiseControlState( _
               MyLocal_RepositoryFile.DisplayName, _
               MyQueryDashboardItem)
                    mydlgDashboardSource.ShowDialog(Me)

                    If mydlgDashboardSource.DialogOk = True Then
                        MySelectedObject = mydlgDashboardSource.SelectedObject
                    End If

                    Me.RemoveOwnedForm(mydlgDashboardSource)
                    mydlgDashboardSource.Dispose()
                    mydlgDashboardSource = Nothing

                    If MySelectedObject Is Nothing Then Exit Sub
                    If MySelectedObject.GetType Is GetType(QueryDashBoardPanel) = False Then Exit Sub
                    Me.DropItemOnSmartPanel(MySelectedObject, False)
                    Exit Sub

                Case LocalRepositoryFileEnum.Designer
                    Dim MyQueryDesigner As QueryDesigner = Nothing
                    ' Designer files skip the dialog: the workspace explorer loads the designer
                    ' from the display file and it is dropped directly.
                    MyQueryDesigner = FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.GetDesignerfromLRF(MyLocal_RepositoryFile.DisplayFile)
                    If MyQueryDesigner Is Nothing Then Exit Sub
                    Me.DropItemOnSmartPanel(MyQueryDesigner, False)

                Case LocalRepositoryFileEnum.Document
                    Dim MyTotalSolutionItems As Integer = 0
                    Dim MySolution As Solution = Nothing
                    MySolution = FormMain.MainForm.DCProjectExplorer.DynamicDocumentExplorerControl.GetSolutionFromLRF(MyLocal_RepositoryFile, False)
                    If MySolution Is Nothing Then Exit Sub
                    Dim MyQueryDesignersExist As Boolean = False
                    Dim MyQueryEditorsExist As Boolean = False
                    Dim MyResult As Boolean = True
                    If MyResult = (MySolution.QueryDesigners.Count > 0) Then
                        MyQueryDesignersExist = True
                    ElseIf MyResult = (MySolution.QueryEditors.Count > 0) Then
                        MyQueryEditorsExist = True
                    End If

                    If (MyQueryDesignersExist Or MyQueryEditorsExist) = False Then Exit Sub

                    MyTotalSolutionItems = MySolution.QueryDesigners.Count + MySolution.QueryEditors.Count
                    ' Example: 2 designers and 1 editor give a total of 3, so the user chooses. 1
                    ' designer and 0 editors give 1, so the dialog is skipped and
                    ' QueryDesigners(0) is dropped. With exactly one item overall, whichever list
                    ' holds it supplies the drop.
                    If MyTotalSolutionItems > 1 Then
                        ' This section presents a dialog and allows the user to select the item that is required
                        Dim MySelectedObject As Object = Nothing
                        Dim mydlgSolutionSource As New DialogSelectSingleQuery
                        mydlgSolutionSource.InitialiseControlState( _
                            MyLocal_RepositoryFile.DisplayName, _
                            MySolution)
                        mydlgSolutionSource.ShowDialog(Me)
                        If mydlgSolutionSource.DialogOk = True Then
                            MySelectedObject = mydlgSolutionSource.SelectedObject
                        End If

                        Me.RemoveOwnedForm(mydlgSolutionSource)
                        mydlgSolutionSource.Dispose()
                        mydlgSolutionSource = Nothing

                        If MySelectedObject Is Nothing Then Exit Sub
                        Me.DropItemOnSmartPanel(MySelectedObject, False)
                        ' --- End of special section

                    ElseIf MySolution.QueryDesigners.Count > 0 Then
                        Me.DropItemOnSmartPanel(MySolution.QueryDesigners(0), False)

                    ElseIf MySolution.QueryEditors.Count > 0 Then
                        Me.DropItemOnSmartPanel(MySolution.QueryEditors(0), False)

                    End If

                Case LocalRepositoryFileEnum.StaticReport
                    Dim MySR As StaticReport = Nothing
                    ' Static reports use the same dialog, UseParentName handling and typed drop as
                    ' the remote static-report case.
                    MySR = FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.GetStaticReportFromLRF(MyLocal_RepositoryFile)
                    If MySR Is Nothing Then Exit Sub

                    Dim MySelectedObject As Object = Nothing

                    Dim UseParentName As Boolean = False
                    Dim mydlgStaticReportSource As New DialogSelectSingleQuery

                    mydlgStaticReportSource.InitialiseControlState( _
                        MyLocal_RepositoryFile.DisplayName, _
                        MySR)
                    mydlgStaticReportSource.ShowDialog(Me)
                    If mydlgStaticReportSource.DialogOk = True Then
                        MySelectedObject = mydlgStaticReportSource.SelectedObject
                        UseParentName = mydlgStaticReportSource.UseParentName
                    End If

                    Me.RemoveOwnedForm(mydlgStaticReportSource)
                    mydlgStaticReportSource.Dispose()
                    mydlgStaticReportSource = Nothing

                    If MySelectedObject Is Nothing Then Exit Sub
                    If MySelectedObject.GetType Is GetType(QueryStaticReportPanel) = False Then Exit Sub
                    Me.DropItemOnSmartPanel(CType(MySelectedObject, QueryStaticReportPanel), UseParentName)

            End Select

        End Sub
#End Region

    End Class
End Namespace
