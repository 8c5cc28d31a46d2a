' Builds a dashboard from an ABC analysis. After the user picks a layout direction, it lays out
' seven panels: segments A to F plus an aggregate. It then generates one MDX query per segment
' from the current simulation, writes each query as a query editor file in a freshly made
' workspace solution, and pastes those editors into the panels. OnConnectABCFoundAsDashboard
' drives the flow: it calls GetSolution first, then CreateQueryFile per panel, then
' AddQueryEditorToWorkspace for each editor that was made. Panels whose query is empty or whose
' editor cannot be written are removed, and the finished dashboard goes to the client's temporary
' dashboards and the generator view. Every query and every editor file takes its clauses,
' drilldown, measure, server, database and cube from ABCAnalysisTree and its parameter.
Imports GarroTix.CubePlayer.Viewer.CommonClass
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.MdxParser
Imports C1.C1Excel
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.MiniGraph
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports C1.Win.C1Chart
Imports GarroTix.BIAnalysis.ABC
Imports GarroTix.Utility
Imports GarroTix.Utility.Documents
Imports GarroTix.CubePlayer.Viewer.Parameters

Imports Microsoft.Reporting.WinForms

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormABCAnalysisDesigner
    Inherits ABCAnalysisResultSource
    Implements ISavableDocument

#Region "Create Target Data - 4. First Launch Type Pareto Chart"
    ''' <summary>
    ''' A wrong Tag, a missing solution or a cancelled dialog makes this return without a message,
    ''' and exceptions inside both Try blocks are swallowed, so callers see only whether a dashboard
    ''' appears in the workspace.
    ''' </summary>
    Protected Overrides Sub OnConnectABCFoundAsDashboard()
        If Tag Is Nothing Then Return

        ' The check compares exact runtime types, so a Tag whose type derives from
        ' ABCAnalysisParameter is also rejected.
        If Not Tag.GetType() Is GetType(ABCAnalysisParameter) Then Return

        ' The implicit cast depends on the exact type check just above.
        Dim MyParameter As ABCAnalysisParameter = Tag

        ' An empty display name makes GetSolution create and register a new solution folder, so
        ' one is made on each call before the dialog is even shown; cancelling the dialog later
        ' leaves that solution in the workspace.
        Dim mySolution As Solution = GetSolution("")

        If mySolution Is Nothing Then Return

        Dim DialogDirection As New DialogDocumentDirection

        Dim DialogOK As Boolean = False

        ' MyDirection stays 0 unless the user confirms the dialog.
        Dim MyDirection As QueryDocumentDirection = 0

        ' The dialog is modal, and its DialogOk and Direction are read after ShowDialog returns
        ' and before it is disposed, because those properties are the only way its choice reaches
        ' this method.
        DialogDirection.ShowDialog()

        If DialogDirection.DialogOk = True Then
            DialogOK = True
            MyDirection = DialogDirection.Direction
        End If

        ' The dialog is closed and disposed whether or not it was confirmed; DialogOK carries the
        ' outcome past this point.
        DialogDirection.Close()
        DialogDirection.Dispose()
        DialogDirection = Nothing

        If Not DialogOK Then Return

        Dim FileName As String = ""

        Dim DashBoardFriendlyName As String = "Dashboard"

        Dim dboard As QueryDashBoard = Nothing

        Dim myMessage As VirtualErrorInfoBase = Nothing

        DashBoardFriendlyName = MyParameter.Name
        DashBoardFriendlyName &= ".ABCFound"

        ' The friendly name is the parameter name plus ".ABCFound", so "Sales" gives
        ' "Sales.ABCFound"; HelperClass.GetFileName turns it into a file in the repository
        ' dashboard directory with the ".dashboard-cfg" extension.
        FileName = HelperClass.GetFileName(FormMain.MainForm.RepositoryDashBoardDirectory, DashBoardFriendlyName, ".dashboard-cfg", 100000)

        ' The chosen direction is swapped before it reaches the dashboard: Horizon becomes
        ' Vertical and Vertical becomes Horizon, while any other value passes through unchanged.
        Select Case MyDirection
            Case QueryDocumentDirection.Horizon
                MyDirection = QueryDocumentDirection.Vertical
            Case QueryDocumentDirection.Vertical
                MyDirection = QueryDocumentDirection.Horizon
        End Select

        ' The dashboard is bound to the main form's solution client, the same client whose
        ' TempQueryDashBoards receives it at the end.
        dboard = New QueryDashBoard(FormMain.MainForm.SolutionClient)

        dboard.Direction = MyDirection

        dboard.ItemName = DashBoardFriendlyName
        dboard.ItemFile = FileName
        ' ItemLocation is the same repository directory that was passed to GetFileName above.
        dboard.ItemLocation = FormMain.MainForm.RepositoryDashBoardDirectory

        ' Group 1 always receives Af, Bf and Cf in that order; the panel order across all groups
        ' must match the index i that assigns queries further down.
        Dim group As New QueryDashBoardGroup(dboard)

        group.ItemName = "Group 1"

        dboard.QueryDashBoardGroups.Add(group)

        Dim panel As New QueryDashBoardPanel(group)

        panel.ItemName = "Af"

        group.QueryDashBoardPanels.Add(panel)

        panel = New QueryDashBoardPanel(group)

        panel.ItemName = "Bf"

        group.QueryDashBoardPanels.Add(panel)

        panel = New QueryDashBoardPanel(group)

        panel.ItemName = "Cf"

        group.QueryDashBoardPanels.Add(panel)

        ' If building the D query throws, control skips both branches, so the dashboard keeps only
        ' Af, Bf and Cf and the index i below never reaches 3.
        Try
            Dim MdxCmd As String = ""

            MdxCmd = String.Empty

            ' The D segment query is built here only to choose the layout: a non-empty result puts
            ' Df, Ef, Ff and Aggregate into a new Group 2, and an empty one appends them to Group
            ' 1. The query is built again in case 3 below.
            MdxCmd = ABCAnalysisTableFoundSource.CurrentABCAnalysisSimulation.GetMdxSegement_D_Found(ABCAnalysisTree.ColumnClause, ABCAnalysisTree.WhereClause, ABCAnalysisTree.DrilldownMember, ABCAnalysisTree.DrilldownLevel, ABCAnalysisTree.MeasureName, ABCAnalysisTree.ABCAnalysisParameter.CubeName, ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)

            If MdxCmd <> "" Then

                group = New QueryDashBoardGroup(dboard)

                group.ItemName = "Group 2"

                dboard.QueryDashBoardGroups.Add(group)

                panel = New QueryDashBoardPanel(group)

                panel.ItemName = "Df"

                group.QueryDashBoardPanels.Add(panel)

                panel = New QueryDashBoardPanel(group)

                panel.ItemName = "Ef"

                group.QueryDashBoardPanels.Add(panel)

                panel = New QueryDashBoardPanel(group)

                panel.ItemName = "Ff"

                group.QueryDashBoardPanels.Add(panel)

                panel = New QueryDashBoardPanel(group)

                panel.ItemName = "Aggregate"

                group.QueryDashBoardPanels.Add(panel)

            Else

                ' group still refers to Group 1 here, so this branch yields one group holding all
                ' seven panels in the same order as the other layout.
                panel = New QueryDashBoardPanel(group)

                panel.ItemName = "Df"

                group.QueryDashBoardPanels.Add(panel)

                panel = New QueryDashBoardPanel(group)

                panel.ItemName = "Ef"

                group.QueryDashBoardPanels.Add(panel)

                panel = New QueryDashBoardPanel(group)

                panel.ItemName = "Ff"

                group.QueryDashBoardPanels.Add(panel)

                panel = New QueryDashBoardPanel(group)

                panel.ItemName = "Aggregate"

                group.QueryDashBoardPanels.Add(panel)

            End If


        Catch ex As Exception

        End Try

        Try
            ' CreateXMLNode builds the dashboard's XML from the groups and panels added above;
            ' when IsValidDocument is then false, the method returns before any editor file is
            ' written.
            dboard.CreateXMLNode()

            If Not dboard.IsValidDocument Then Return

            ' i is declared outside both loops and is never reset per group, so it numbers panels
            ' across the whole dashboard; with Group 2 present, Df is Group 2's first panel and
            ' still gets i = 3.
            Dim i As Integer = 0

            For Each DashboardGroup As QueryDashBoardGroup In dboard.QueryDashBoardGroups

                If Not DashboardGroup.QueryDashBoardPanels Is Nothing Then

                    If DashboardGroup.QueryDashBoardPanels.Count > 0 Then

                        ' Panels to drop are collected here and removed only after the inner For
                        ' Each finishes, because removing from QueryDashBoardPanels while
                        ' enumerating it would break the enumeration.
                        Dim ExcludeObjectItems As System.Collections.ArrayList = New ArrayList

                        For Each ItemPanel As QueryDashBoardPanel In DashboardGroup.QueryDashBoardPanels
                            Dim MdxCmd As String = ""

                            Dim MyEditor As QueryEditor = Nothing

                            ' Each case differs only in which segment query it builds and the
                            ' friendly name used for the editor file and the panel: 0 Af, 1 Bf, 2
                            ' Cf, 3 Df, 4 Ef, 5 Ff, 6 Aggregate. An empty query leaves MyEditor as
                            ' Nothing, which marks the panel for removal.
                            Select Case i
                                Case 0
                                    MdxCmd = ABCAnalysisTableFoundSource.CurrentABCAnalysisSimulation.GetMdxSegement_A_Found(ABCAnalysisTree.ColumnClause, ABCAnalysisTree.WhereClause, ABCAnalysisTree.DrilldownMember, ABCAnalysisTree.DrilldownLevel, ABCAnalysisTree.MeasureName, ABCAnalysisTree.ABCAnalysisParameter.CubeName, ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)

                                    If Not MdxCmd.Equals(String.Empty) Then

                                        Dim editorLocation As String = ""

                                        Dim editorFileName As String = ""

                                        Dim editorFriendlyName As String = ""

                                        ' The optimized text replaces MdxCmd, so the same
                                        ' optimized command goes both into the editor file and,
                                        ' later, into ItemPanel.Paste.
                                        MdxCmd = CommonRoutines.OptimizeMdxCommand(MdxCmd)

                                        ' For project location "Root" and solution "S1", this
                                        ' gives "Root\S1\Editors", and the file becomes
                                        ' "Root\S1\Editors\Af.editor-cfg".
                                        editorLocation = String.Format("{0}\{1}\Editors", MySolution.Project.ItemLocation, MySolution.ItemName)
                                        editorFriendlyName = "Af"

                                        editorFileName = String.Format("{0}\{1}.editor-cfg", editorLocation, editorFriendlyName)

                                        ' myMessage is cleared before each ByRef call so that an
                                        ' error reported for one panel is not carried over into
                                        ' the next.
                                        myMessage = Nothing

                                        ' A Nothing result, from a failed write, an invalid
                                        ' document or a refused registration, sends this panel to
                                        ' ExcludeObjectItems.
                                        MyEditor = CreateQueryFile(MySolution, editorFileName, editorFriendlyName, MdxCmd, myMessage)

                                    End If

                                Case 1
                                    MdxCmd = ""
                                    MdxCmd = ABCAnalysisTableFoundSource.CurrentABCAnalysisSimulation.GetMdxSegement_B_Found(ABCAnalysisTree.ColumnClause, ABCAnalysisTree.WhereClause, ABCAnalysisTree.DrilldownMember, ABCAnalysisTree.DrilldownLevel, ABCAnalysisTree.MeasureName, ABCAnalysisTree.ABCAnalysisParameter.CubeName, ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)


                                    If Not MdxCmd.Equals(String.Empty) Then

                                        Dim editorLocation As String = ""

                                        Dim editorFileName As String = ""

                                        Dim editorFriendlyName As String = ""

                                        MdxCmd = CommonRoutines.OptimizeMdxCommand(MdxCmd)

                                        editorLocation = String.Format("{0}\{1}\Editors", MySolution.Project.ItemLocation, MySolution.ItemName)
                                        editorFriendlyName = "Bf"

                                        editorFileName = String.Format("{0}\{1}.editor-cfg", editorLocation, editorFriendlyName)

                                        myMessage = Nothing

                                        MyEditor = CreateQueryFile(MySolution, editorFileName, editorFriendlyName, MdxCmd, myMessage)

                                    End If

                                Case 2

                                    MdxCmd = ""

                                    MdxCmd = ABCAnalysisTableFoundSource.CurrentABCAnalysisSimulation.GetMdxSegement_C_Found(ABCAnalysisTree.ColumnClause, ABCAnalysisTree.WhereClause, ABCAnalysisTree.DrilldownMember, ABCAnalysisTree.DrilldownLevel, ABCAnalysisTree.MeasureName, ABCAnalysisTree.ABCAnalysisParameter.CubeName, ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)

                                    If Not MdxCmd.Equals(String.Empty) Then

                                        Dim editorLocation As String = ""

                                        Dim editorFileName As String = ""

                                        Dim editorFriendlyName As String = ""

                                        MdxCmd = CommonRoutines.OptimizeMdxCommand(MdxCmd)

                                        editorLocation = String.Format("{0}\{1}\Editors", MySolution.Project.ItemLocation, MySolution.ItemName)
                                        editorFriendlyName = "Cf"

                                        editorFileName = String.Format("{0}\{1}.editor-cfg", editorLocation, editorFriendlyName)

                                        myMessage = Nothing

                                        MyEditor = CreateQueryFile(MySolution, editorFileName, editorFriendlyName, MdxCmd, myMessage)

                                    End If

                                Case 3
                                    MdxCmd = ""

                                    ' This is the same D query that chose the layout above, now
                                    ' built again for the Df editor.
                                    MdxCmd = ABCAnalysisTableFoundSource.CurrentABCAnalysisSimulation.GetMdxSegement_D_Found(ABCAnalysisTree.ColumnClause, ABCAnalysisTree.WhereClause, ABCAnalysisTree.DrilldownMember, ABCAnalysisTree.DrilldownLevel, ABCAnalysisTree.MeasureName, ABCAnalysisTree.ABCAnalysisParameter.CubeName, ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)

                                    If Not MdxCmd.Equals(String.Empty) Then

                                        Dim editorLocation As String = ""

                                        Dim editorFileName As String = ""

                                        Dim editorFriendlyName As String = ""

                                        MdxCmd = CommonRoutines.OptimizeMdxCommand(MdxCmd)

                                        editorLocation = String.Format("{0}\{1}\Editors", MySolution.Project.ItemLocation, MySolution.ItemName)
                                        editorFriendlyName = "Df"

                                        editorFileName = String.Format("{0}\{1}.editor-cfg", editorLocation, editorFriendlyName)

                                        myMessage = Nothing

                                        MyEditor = CreateQueryFile(MySolution, editorFileName, editorFriendlyName, MdxCmd, myMessage)

                                    End If

                                Case 4
                                    MdxCmd = ""

                                    MdxCmd = ABCAnalysisTableFoundSource.CurrentABCAnalysisSimulation.GetMdxSegement_E_Found(ABCAnalysisTree.ColumnClause, ABCAnalysisTree.WhereClause, ABCAnalysisTree.DrilldownMember, ABCAnalysisTree.DrilldownLevel, ABCAnalysisTree.MeasureName, ABCAnalysisTree.ABCAnalysisParameter.CubeName, ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)

                                    If Not MdxCmd.Equals(String.Empty) Then

                                        Dim editorLocation As String = ""

                                        Dim editorFileName As String = ""

                                        Dim editorFriendlyName As String = ""

                                        MdxCmd = CommonRoutines.OptimizeMdxCommand(MdxCmd)

                                        editorLocation = String.Format("{0}\{1}\Editors", MySolution.Project.ItemLocation, MySolution.ItemName)
                                        editorFriendlyName = "Ef"

                                        editorFileName = String.Format("{0}\{1}.editor-cfg", editorLocation, editorFriendlyName)

                                        myMessage = Nothing

                                        MyEditor = CreateQueryFile(MySolution, editorFileName, editorFriendlyName, MdxCmd, myMessage)

                                    End If

                                Case 5
                                    MdxCmd = ""

                                    MdxCmd = ABCAnalysisTableFoundSource.CurrentABCAnalysisSimulation.GetMdxSegement_F_Found(ABCAnalysisTree.ColumnClause, ABCAnalysisTree.WhereClause, ABCAnalysisTree.DrilldownMember, ABCAnalysisTree.DrilldownLevel, ABCAnalysisTree.MeasureName, ABCAnalysisTree.ABCAnalysisParameter.CubeName, ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)

                                    If Not MdxCmd.Equals(String.Empty) Then

                                        Dim editorLocation As String = ""

                                        Dim editorFileName As String = ""

                                        Dim editorFriendlyName As String = ""

                                        MdxCmd = CommonRoutines.OptimizeMdxCommand(MdxCmd)

                                        editorLocation = String.Format("{0}\{1}\Editors", MySolution.Project.ItemLocation, MySolution.ItemName)
                                        editorFriendlyName = "Ff"

                                        editorFileName = String.Format("{0}\{1}.editor-cfg", editorLocation, editorFriendlyName)

                                        myMessage = Nothing

                                        MyEditor = CreateQueryFile(MySolution, editorFileName, editorFriendlyName, MdxCmd, myMessage)

                                    End If

                                Case 6
                                    MdxCmd = ""

                                    ' Only the aggregate query also takes the drilldown hierarchy,
                                    ' passed just before the member limit.
                                    MdxCmd = ABCAnalysisTableFoundSource.CurrentABCAnalysisSimulation.GetMdxSegement_Aggregate_Found(ABCAnalysisTree.ColumnClause, ABCAnalysisTree.WhereClause, ABCAnalysisTree.DrilldownMember, ABCAnalysisTree.DrilldownLevel, ABCAnalysisTree.MeasureName, ABCAnalysisTree.ABCAnalysisParameter.CubeName, ABCAnalysisTree.DrilldownHierarchy, ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)

                                    If Not MdxCmd.Equals(String.Empty) Then

                                        Dim editorLocation As String = ""

                                        Dim editorFileName As String = ""

                                        Dim editorFriendlyName As String = ""

                                        MdxCmd = CommonRoutines.OptimizeMdxCommand(MdxCmd)

                                        editorLocation = String.Format("{0}\{1}\Editors", MySolution.Project.ItemLocation, MySolution.ItemName)
                                        editorFriendlyName = "Aggregate"

                                        editorFileName = String.Format("{0}\{1}.editor-cfg", editorLocation, editorFriendlyName)

                                        myMessage = Nothing

                                        MyEditor = CreateQueryFile(MySolution, editorFileName, editorFriendlyName, MdxCmd, myMessage)

                                    End If
                            End Select

                            ' A created editor is added to the workspace tree first, then pasted
                            ' into its panel, and the panel is renamed to the same friendly name
                            ' as the editor file.
                            If Not MyEditor Is Nothing Then

                                AddQueryEditorToWorkspace(MyEditor)

                                ' Paste receives the editor together with the optimized MDX text
                                ' that was written into its file.
                                ItemPanel.Paste(MyEditor, MdxCmd, False)

                                ' This uses the same mapping of i to names as the query cases
                                ' above, so a panel's name always matches its editor's friendly
                                ' name.
                                Select Case i
                                    Case 0
                                        dboard.RenameQueryDocumentPanel(ItemPanel, "Af", myMessage, False)
                                    Case 1
                                        dboard.RenameQueryDocumentPanel(ItemPanel, "Bf", myMessage, False)
                                    Case 2
                                        dboard.RenameQueryDocumentPanel(ItemPanel, "Cf", myMessage, False)
                                    Case 3
                                        dboard.RenameQueryDocumentPanel(ItemPanel, "Df", myMessage, False)
                                    Case 4
                                        dboard.RenameQueryDocumentPanel(ItemPanel, "Ef", myMessage, False)
                                    Case 5
                                        dboard.RenameQueryDocumentPanel(ItemPanel, "Ff", myMessage, False)
                                    Case 6
                                        dboard.RenameQueryDocumentPanel(ItemPanel, "Aggregate", myMessage, False)
                                End Select

                            Else
                                ' Panels are only collected here; removing them now would modify
                                ' the collection being enumerated.
                                ExcludeObjectItems.Add(ItemPanel)
                            End If

                            ' i advances for every panel, including panels that will be removed,
                            ' so later panels keep their position even when an earlier one fails.
                            i += 1
                        Next

                        ' Removal errors are swallowed per panel, so one failed unregister stops
                        ' neither the other removals nor the rest of the dashboard.
                        If ExcludeObjectItems.Count > 0 Then

                            For Each item As Object In ExcludeObjectItems
                                ' The type check guards the cast, since ArrayList holds its items
                                ' as Object.
                                If item.GetType() Is GetType(QueryDashBoardPanel) Then
                                    Dim itemPanel As QueryDashBoardPanel = item
                                    Try
                                        myMessage = Nothing
                                        DashboardGroup.UnRegisterQueryLayoutPanel(itemPanel, myMessage, True)
                                    Catch ex As Exception

                                    End Try
                                End If
                            Next

                        End If
                    End If

                End If

            Next

            ' Type and friendly name are set only after the panel loop. The dashboard is then kept
            ' in the client's temporary dashboards and shown by the generator control, and an
            ' exception anywhere before this point leaves it out of both.
            dboard.Type = DashBoardType.RelationalInfoAnalysis
            dboard.FriendlyName = DashBoardFriendlyName

            FormMain.MainForm.SolutionClient.TempQueryDashBoards.Add(dboard)
            FormMain.MainForm.DCWorkspaceExplorer.DashBoardGeneratorControl.AddQueryDashBoard(dboard, True)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The solution that takes the analysis' query editors: the workspace solution of that display
    ''' name, or, for an empty name, a new solution (with its Designers, Editors and Documents
    ''' folders) on the analysis' server, database and cube. Nothing when there is no workspace or
    ''' the new solution cannot be made.
    ''' </summary>
    Private Function GetSolution(ByVal MyDisplayName As String) As Solution
        Dim Explorer As DockContentWorkspaceExplorer = FormMain.MainForm.DCWorkspaceExplorer
        ' Any missing workspace piece yields Nothing, which the caller treats as a reason to stop.
        If Explorer Is Nothing OrElse Explorer.WorkspaceExplorerControl Is Nothing OrElse Explorer.Project Is Nothing Then Return Nothing
        If MyDisplayName <> "" Then
            ' With a display name, an existing solution is looked up, and an empty or missing
            ' collection gives Nothing instead of a lookup on it.
            If Explorer.Project.Solutions Is Nothing OrElse Explorer.Project.Solutions.Count <= 0 Then Return Nothing
            Return Explorer.Project.Solutions.Item(MyDisplayName)
        End If
        If Explorer.SolutionDirectory Is Nothing OrElse ABCAnalysisTree.ABCAnalysisParameter Is Nothing Then Return Nothing

        ' The new name comes from the explorer control; if a folder of that name already exists
        ' under SolutionDirectory, the method returns Nothing rather than reuse it.
        Dim SolutionName As String = Explorer.WorkspaceExplorerControl.GetSolutionName(1, 100000)
        Dim di As New System.IO.DirectoryInfo(Explorer.SolutionDirectory.FullName & "\" & SolutionName)
        If di.Exists Then Return Nothing
        ' The folder and its three subfolders are created before registration, and Editors is
        ' where this class later writes editor files; if RegisterSolution fails, the folders stay
        ' on disk while Nothing is returned.
        di.Create()
        di.CreateSubdirectory("Designers")
        di.CreateSubdirectory("Editors")
        di.CreateSubdirectory("Documents")

        Dim NewSolution As New Solution(Explorer.Project)
        NewSolution.ItemName = SolutionName
        NewSolution.DisplayName = SolutionName
        NewSolution.ItemDescription = ""
        ' These connection details are copied from the analysis parameter, the same values
        ' CreateQueryFile later writes into each editor file.
        NewSolution.ServerName = ABCAnalysisTree.ABCAnalysisParameter.ServerName
        NewSolution.DatabaseName = ABCAnalysisTree.ABCAnalysisParameter.DatabaseName
        NewSolution.CubeName = ABCAnalysisTree.ABCAnalysisParameter.CubeName
        Dim ErrorInfo As VirtualErrorInfoBase = Nothing
        If Not Explorer.Project.RegisterSolution(NewSolution, ErrorInfo) Then Return Nothing
        ' The solution is added to the explorer tree only after the project has accepted it.
        Explorer.WorkspaceExplorerControl.AddSolution(NewSolution, False, False)
        Return NewSolution
    End Function

    ''' <summary>
    ''' Writes a query editor file for MyMdx on the analysis' server, database and cube, and registers
    ''' it in MySolution. Nothing when the file is not a valid editor or registration fails.
    ''' </summary>
    Private Function CreateQueryFile(ByRef MySolution As Solution, ByVal MyFilename As String, ByVal MyItemName As String, ByVal MyMdx As String, ByRef MyErrorInfo As VirtualErrorInfoBase) As QueryEditor
        Try
            ' Both guards return Nothing before any file is touched.
            If MySolution Is Nothing OrElse ABCAnalysisTree.ABCAnalysisParameter Is Nothing Then Return Nothing
            Dim xmlDoc As New Global.GarroTix.Orion.Core.CubePlayerXmlDocument
            Dim root As System.Xml.XmlElement = xmlDoc.CreateElement("QueryEditor")
            root.SetAttribute("name", MyItemName)
            root.SetAttribute("description", "")
            xmlDoc.AppendChild(root)
            ' The declaration is inserted before root because root was appended first; when
            ' XmlDocument saves to a TextWriter, the declaration takes the writer's encoding, so
            ' the written bytes follow the StreamWriter's encoding.
            xmlDoc.InsertBefore(xmlDoc.CreateXmlDeclaration("1.0", "UTF-16", ""), root)

            Dim element As System.Xml.XmlElement = xmlDoc.CreateElement("Server")
            element.SetAttribute("name", ABCAnalysisTree.ABCAnalysisParameter.ServerName)
            root.AppendChild(element)
            element = xmlDoc.CreateElement("Database")
            element.SetAttribute("name", ABCAnalysisTree.ABCAnalysisParameter.DatabaseName)
            root.AppendChild(element)
            element = xmlDoc.CreateElement("Cube")
            element.SetAttribute("name", ABCAnalysisTree.ABCAnalysisParameter.CubeName)
            root.AppendChild(element)
            element = xmlDoc.CreateElement("QueryCommand")
            root.AppendChild(element)
            ' The MDX goes in as a CDATA section, so characters such as < and & in it are stored
            ' unescaped.
            element.AppendChild(xmlDoc.CreateCDataSection(MyMdx))
            ' These empty sections follow QueryCommand in this fixed order, giving the editor file
            ' its full set of child elements.
            For Each ElementName As String In New String() {"QueryInternalQueries", "QueryParameters", "QueryLayouts", "QueryProperties"}
                root.AppendChild(xmlDoc.CreateElement(ElementName))
            Next

            ' The False argument means an existing file at this path is overwritten rather than
            ' appended to.
            Using sw As New System.IO.StreamWriter(MyFilename, False, Global.GarroTix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding)
                xmlDoc.Save(sw)
            End Using

            ' The written file is read back as a QueryEditor; only an editor that parses as valid
            ' and that the solution accepts is returned, and otherwise the file stays on disk and
            ' Nothing is returned.
            Dim NewEditor As New QueryEditor(MySolution, MyFilename)
            If NewEditor.IsValidDocument AndAlso MySolution.RegisterEditorQuery(NewEditor, MyErrorInfo) Then Return NewEditor
        Catch ex As Exception
        End Try
        ' This is reached after any exception, a failed guard, an invalid document or a refused
        ' registration.
        Return Nothing
    End Function

    ''' <summary>
    ''' Shows a new editor under its solution in the workspace explorer and opens its results.
    ''' </summary>
    Private Sub CreateNewWindow(ByRef MyEditor As QueryEditor)
        If MyEditor Is Nothing Then Return
        AddQueryEditorToWorkspace(MyEditor)
        ' The editor is placed in the workspace tree before RunItem opens it.
        FormMain.MainForm.RunItem(MyEditor)
    End Sub

    ''' <summary>
    ''' Adds the editor as a child of its solution's query editors node in the workspace explorer
    ''' tree, and returns without doing anything when any object along that path is missing.
    ''' </summary>
    Private Sub AddQueryEditorToWorkspace(ByRef MyEditor As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor)
        If MyEditor Is Nothing Then Return


        If MyEditor.Solution Is Nothing Then Return

        If MyEditor.Solution.QueryEditors Is Nothing Then Return

        If FormMain.MainForm.DCWorkspaceExplorer Is Nothing Then Return

        If FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl Is Nothing Then Return


        ' FindNode is cleared first because FindTreeNode reports its match through it, so without
        ' the reset a node from an earlier search could be taken as this search's result.
        FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.FindNode = Nothing

        ' Searches the explorer tree for the node bound to the solution's QueryEditors collection.
        FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.FindTreeNode(MyEditor.Solution.QueryEditors, Nothing, True)

        ' If no node is bound to that collection, the editor is not added to the tree at all.
        If FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.FindNode Is Nothing Then Return

        ' The found node is brought into view before the editor item is added beneath it.
        FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.FindNode.EnsureVisible()

        FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.AddQueryEditorItem(MyEditor, FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.FindNode)
    End Sub

#End Region


End Class
End Namespace
