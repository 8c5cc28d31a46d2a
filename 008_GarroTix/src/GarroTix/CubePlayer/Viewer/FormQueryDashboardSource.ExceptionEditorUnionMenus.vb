' Builds two parts of the dashboard viewer form: a query editor file made from an MDX string for
' the current panel, and the Union menu that lists other dashboard panels whose axes line up with
' the current panel's. CreateExceptionEditor writes a QueryEditor XML document into the solution's
' Editors folder, loads it back as a QueryEditor, registers it with the solution, pastes it into
' the current panel and opens it in a new window. PrepareUnionMenus reads the current panel's
' column and row hierarchies, walks every smart panel group and panel in MainPanelGroup, and calls
' CheckUnionMenus for each candidate on the same cube. The Enabled flags that CheckUnionMenus sets
' on three new menu items decide which items are kept and wired to the union click handlers. Both
' methods read the current panel source, and both swallow exceptions inside their Try blocks, so
' failures there end the method silently.
Imports System.Data.SqlTypes
Imports System.Xml
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports System.Runtime.InteropServices
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports System.ComponentModel
Imports System.IO
Imports System.ServiceProcess
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdParser

Imports Microsoft.AnalysisServices.AdomdClient

Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.SmartPanel
Imports GarroTix.Controls.SmartPanel.ChartPropertiesEditor
Imports GarroTix.Controls.SmartPanel.KPIPropertiesEditor
Imports C1.C1Excel
Imports C1.CF
Imports Garrotix.Utility.Documents
Imports GarroTix.Common.Defaults
Imports GarroTix.Common.Localizations
Imports GarroTix.Utility.Licensing
Imports GarroTix.Common.Cryptography
Imports GarroTix.Common.CommonUtility
Imports GarroTix.Common.Images
Imports GarroTix.Controls.CalendarDropDownControl
Imports GarroTix.Connectors.MSOlap80.AdomdUtils
Imports GarroTix.CP3.Expressions
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Strings
Imports GarroTix.Strings.Enumerables
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryProperties
Imports GarroTix.Orion.Core


Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class FormQueryDashboardSource
        Inherits Global.GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDashBoardSource

        Implements ISavableDocument


#Region "Custom Query Editor functions"


        ''' <summary>
        ''' Writes a new query editor file holding MyMdx for the current panel and opens it.
        ''' MySuffix is appended to the editor name, so callers can make distinct names for the same
        ''' panel. Nothing happens unless the form has a Tag, a solution, and a current panel source
        ''' with a panel and a results table source.
        ''' </summary>
        Private Sub CreateExceptionEditor(ByVal MyMdx As String, Optional ByVal MySuffix As String = "")
            Dim FWriter As StreamWriter
            Dim ErrorInfo As VirtualErrorInfoBase = Nothing
            Dim XSolution As Solution
            Dim StrEditor As String = ""
            Dim StrEditorPath As String = ""
            Dim StrEditorName As String = ""
            Dim XElement As XmlElement
            Dim XText As XmlCDataSection
            Dim XEditor As QueryEditor
            Dim XmlDeclare As XmlDeclaration
            Dim XmlFullDoc As CubePlayerXmlDocument
            Dim XmlQueryEditor As XmlElement
            Dim MyQueryDashBoardPanel As QueryDashBoardPanel

            'check if in scoring control mode or not, same as Form design mode
            If Me.Tag Is Nothing Then
                Exit Sub
            End If

            ' GetSolution supplies both the folder root for the file and the registry the new
            ' editor is added to below.
            XSolution = Me.GetSolution
            If XSolution Is Nothing Then
                Exit Sub
            Else

                If mvarCurrentPanelSource Is Nothing Then Exit Sub
                If mvarCurrentPanelSource.QueryDashBoardPanel Is Nothing Then Exit Sub

                ' The cast requires the current source to be a CubePlayerMultiResultsDataSource;
                ' it runs before the Try, so a source of another type raises to the caller instead
                ' of being swallowed.
                If CType(mvarCurrentPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource Is Nothing Then Exit Sub

                ' The panel's item name is used only when CheckItemName accepts it; otherwise the
                ' name falls back to "Query" below. Example: an accepted name "Sales" with
                ' MySuffix "_Ex" gives "Sales_Ex", while a rejected name with no suffix gives
                ' "Query".
                If CheckItemName(mvarCurrentPanelSource.QueryDashBoardPanel.ItemName) Then
                    StrEditorName = mvarCurrentPanelSource.QueryDashBoardPanel.ItemName
                End If


                If StrEditorName = "" Then StrEditorName = "Query"

                StrEditorName = StrEditorName & MySuffix

                ' Editors live in a folder named Editors under the solution's own folder inside
                ' the project location: ItemLocation P and solution name S give P\S\Editors.
                StrEditorPath = XSolution.Project.ItemLocation & "\" & XSolution.ItemName & "\" & "Editors"

                ' StrEditor stays empty unless the folder check passes and CheckFileExists hands
                ' back a path, and an empty StrEditor ends the method before any file is written.
                If CheckFolderExists(StrEditorPath) Then
                    StrEditor = CheckFileExists(StrEditorPath, StrEditorName, False)
                End If

                If StrEditor = "" Then
                    Exit Sub
                Else
                    If StrEditorName = "" Then
                        Exit Sub
                    End If
                    ErrorInfo = Nothing

                    Try
                        ' The document is built in memory first: the root QueryEditor with its
                        ' name attribute is appended, then the declaration is inserted ahead of
                        ' the root so it comes first in the saved text.
                        XmlFullDoc = New CubePlayerXmlDocument
                        XmlDeclare = XmlFullDoc.CreateXmlDeclaration("1.0", "UTF-16", "")

                        XmlQueryEditor = XmlFullDoc.CreateElement("QueryEditor")
                        XmlQueryEditor.SetAttribute("name", StrEditorName)
                        XmlQueryEditor.SetAttribute("description", "")

                        XmlFullDoc.AppendChild(XmlQueryEditor)
                        XmlFullDoc.InsertBefore(XmlDeclare, XmlQueryEditor)

                        ' Server, Database and Cube names come from the cube selected in the
                        ' current panel's result, so the new editor targets the same cube as the
                        ' panel it came from.
                        XElement = XmlFullDoc.CreateElement("Server")
                        XElement.SetAttribute("name", CType(CType(mvarCurrentPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.SelectedCube.Server.DisplayName)
                        XmlQueryEditor.AppendChild(XElement)

                        XElement = XmlFullDoc.CreateElement("Database")
                        XElement.SetAttribute("name", CType(CType(mvarCurrentPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.SelectedCube.Database.Name)
                        XmlQueryEditor.AppendChild(XElement)

                        XElement = XmlFullDoc.CreateElement("Cube")
                        XElement.SetAttribute("name", CType(CType(mvarCurrentPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.SelectedCube.Name)
                        XmlQueryEditor.AppendChild(XElement)

                        XElement = XmlFullDoc.CreateElement("QueryCommand")
                        XmlQueryEditor.AppendChild(XElement)
                        ' A CDATA section keeps the MDX text verbatim, so characters such as <, >
                        ' and & in the query need no escaping.
                        XText = XmlFullDoc.CreateCDataSection(MyMdx)
                        XElement.AppendChild(XText)

                        ' The remaining sections are written empty, giving the editor document its
                        ' full set of child elements with no internal queries, parameters, layouts
                        ' or properties.
                        XElement = XmlFullDoc.CreateElement("QueryInternalQueries")
                        XmlQueryEditor.AppendChild(XElement)

                        XElement = XmlFullDoc.CreateElement("QueryParameters")
                        XmlQueryEditor.AppendChild(XElement)

                        XElement = XmlFullDoc.CreateElement("QueryLayouts")
                        XmlQueryEditor.AppendChild(XElement)

                        XElement = XmlFullDoc.CreateElement("QueryProperties")
                        XmlQueryEditor.AppendChild(XElement)

                        ' The second argument False overwrites any existing file at StrEditor
                        ' instead of appending; the inner Finally closes the writer even when Save
                        ' throws, so the file handle is released before the outer Catch is
                        ' reached.
                        FWriter = New StreamWriter(StrEditor, False, GarroTix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding())
                        Try
                            XmlFullDoc.Save(FWriter)
                        Finally
                            If Not FWriter Is Nothing Then FWriter.Close()
                        End Try


                        ' The editor is loaded back from the file just written, so what gets
                        ' registered is exactly what is on disk. If the document is not valid or
                        ' registration fails, the method exits and the written file stays in the
                        ' folder without being opened.
                        XEditor = New QueryEditor(XSolution, StrEditor)
                        If XEditor.IsValidDocument Then

                            ' ErrorInfo is passed for RegisterEditorQuery to fill; its contents
                            ' are not read here. On success the editor is pasted into the current
                            ' dashboard panel before its window is created.
                            If XSolution.RegisterEditorQuery(XEditor, ErrorInfo) Then
                                MyQueryDashBoardPanel = mvarCurrentPanelSource.QueryDashBoardPanel
                                XEditor.Paste(MyQueryDashBoardPanel, False)
                            Else
                                Exit Sub
                            End If
                        Else
                            Exit Sub
                        End If

                        ' Reached only after a valid document was registered and pasted into the
                        ' panel.
                        CreateNewWindow(XEditor)

                    Catch ex As Exception

                    End Try

                End If
            End If
        End Sub

#End Region

#Region "Dashboard Dimension union handling"
        ''' <summary>
        ''' Compares a candidate panel's result against the current panel's hierarchies and reports
        ''' the answer through the Enabled flags of the three menu items passed in. Columns is
        ''' enabled when both column lists are non-empty, equally long and equal position by
        ''' position; Rows likewise for rows; Both only when both are. Order matters: current
        ''' columns [Time, Product] against candidate [Product, Time] have equal counts but differ
        ''' at position 0, so Columns stays disabled.
        ''' </summary>
        Private Sub CheckUnionMenus(ByRef MyQueryTableResult As QueryTableResult, ByVal MyCurrentColumnHeirarchies As CPStrings, ByVal MyCurrentRowHeirarchies As CPStrings, ByVal MyColumnsMenu As ToolStripMenuItem, ByVal MyRowsMenu As ToolStripMenuItem, ByVal MyBothMenu As ToolStripMenuItem)
            ' This sub checks if the query result MyQueryTableResult is formatted identically to MyCurrentColumnHeirarchies and MyCurrentRowHeirarchies

            Dim IMyRow As Integer
            Dim MyCalledColumnHeirarchies As New CPStrings
            Dim MyCalledRowHeirarchies As New CPStrings

            Try
                'initializing menu options
                MyColumnsMenu.Enabled = False
                MyRowsMenu.Enabled = False
                MyBothMenu.Enabled = False

                If MyQueryTableResult.QueryAxisObjects Is Nothing Then
                    Exit Sub
                End If


                If MyQueryTableResult.QueryAxisObjects.Count <= 0 Then
                    Exit Sub
                End If

                If MyQueryTableResult.QueryAxisObjects.Count > 0 Then
                    ' The first axis gives the column hierarchies; a candidate with no columns
                    ' cannot match, so the check stops.
                    MyQueryTableResult.ExtractColumnDimensions(MyCalledColumnHeirarchies, True)
                End If

                If MyCalledColumnHeirarchies.Count <= 0 Then
                    Exit Sub
                End If

                ' Row hierarchies exist only when there is a second axis; a one-axis result leaves
                ' the row list empty, which keeps Rows and Both disabled.
                If MyQueryTableResult.QueryAxisObjects.Count > 1 Then
                    MyQueryTableResult.ExtractRowDimensions(MyCalledRowHeirarchies, True)
                End If


                ' Check if MyCurrentColumnHeirarchies contains the same members as MyCalledColumnHeirarchies
                If 1 = 1 AndAlso MyCalledColumnHeirarchies.Count > 0 AndAlso MyCurrentColumnHeirarchies.Count > 0 AndAlso MyCalledColumnHeirarchies.Count = MyCurrentColumnHeirarchies.Count Then

                    ' Enabled is set first and cleared by any mismatching position in the loop
                    ' below; the loop runs to the end, so one mismatch anywhere is enough to
                    ' disable it.
                    MyColumnsMenu.Enabled = True

                    ' Comparing column heirarchies
                    For IMyRow = 0 To MyCalledColumnHeirarchies.Count - 1
                        If Not MyCalledColumnHeirarchies(IMyRow).Equals(MyCurrentColumnHeirarchies.Item(IMyRow)) Then
                            MyColumnsMenu.Enabled = False
                        End If
                    Next

                End If


                ' Check if MyCurrentRowHeirarchies contains the same members as MyCalledRowHeirarchies
                If 1 = 1 AndAlso MyCalledRowHeirarchies.Count > 0 AndAlso MyCurrentRowHeirarchies.Count > 0 AndAlso MyCalledRowHeirarchies.Count = MyCurrentRowHeirarchies.Count Then

                    MyRowsMenu.Enabled = True

                    ' Comparing row heirarchies
                    For IMyRow = 0 To MyCalledRowHeirarchies.Count - 1
                        If Not MyCalledRowHeirarchies(IMyRow).Equals(MyCurrentRowHeirarchies.Item(IMyRow)) Then
                            MyRowsMenu.Enabled = False
                        End If
                    Next

                End If

                ' Both follows from the two flags already computed and is never tested on its own.
                MyBothMenu.Enabled = MyColumnsMenu.Enabled AndAlso MyRowsMenu.Enabled

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Rebuilds the Union menu from scratch for the current panel. The tree is Union, then
        ''' Columns/Rows/Both, then one submenu per panel group, then one item per matching panel;
        ''' each level is added only when it has children, so empty branches never show. Each leaf
        ''' carries the candidate panel's QueryTableResult in its Tag and is wired to OnUnionColumn,
        ''' OnUnionRow or OnUnionBoth.
        ''' </summary>
        Protected Overrides Sub PrepareUnionMenus()
            Dim MyCurrentQueryDashBoardPanelName As String = ""
            Dim MyCurrentQueryDashBoardPanelGroup As String = ""

            Dim MyColumnsMenu As ToolStripMenuItem, MyRowsMenu As ToolStripMenuItem, MyBothMenu As ToolStripMenuItem

            Dim MyCurrentColumnHeirarchies As New CPStrings
            Dim MyCurrentRowHeirarchies As New CPStrings

            Dim MySmartPanelGroup As SmartPanelViewer
            Dim MyDashBoardDataSource As CubePlayerDashboardDataSource
            Dim BtnSmartPanelViewerColumns As ToolStripMenuItem, BtnSmartPanelViewerRows As ToolStripMenuItem, BtnSmartPanelViewerBoth As ToolStripMenuItem
            Dim LocalSmartPanelGroup As String = ""
            Dim BtnSmartPanelColumns As ToolStripMenuItem
            Dim SmartPanel As SmartPanel
            Dim BtnSmartPanelRows As ToolStripMenuItem, BtnSmartPanelBoth As ToolStripMenuItem
            Dim MyDashboardMultiContentPanel As String = ""

            Try

                ' Clearing first drops the items and handlers of the previous build, so the menu
                ' reflects only the current panel.
                Me.mvarMenuUnion.DropDownItems.Clear()


                ' Each guard uses Exit Try rather than Exit Sub so the Enabled update after the
                ' Try still runs, leaving an empty, disabled menu.
                If CurrentPanelSource Is Nothing Then Exit Try
                If CurrentPanelSource.QueryDashBoardPanel Is Nothing Then Exit Try
                If CurrentPanelSource.QueryDashBoardPanel.QueryDashBoardGroup Is Nothing Then Exit Try

                ' The current source is treated as a CubePlayerDashboardDataSource here; because
                ' this is inside the Try, a source of another type throws and is swallowed, ending
                ' the build.
                If CType(CurrentPanelSource, CubePlayerDashboardDataSource).CubePlayerResultsTableSource Is Nothing Then Exit Try
                If CType(CType(CurrentPanelSource, CubePlayerDashboardDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult Is Nothing Then Exit Try
                If CType(CType(CurrentPanelSource, CubePlayerDashboardDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.CellSet Is Nothing Then Exit Try

                ' insure the current panel has a table source, or the attempt to union is going to cause exceptions
                If CType(CType(CurrentPanelSource, CubePlayerDashboardDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.QueryAxisObjects Is Nothing Then Exit Try
                If CType(CType(CurrentPanelSource, CubePlayerDashboardDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.QueryAxisObjects.Count <= 0 Then Exit Try


                ' Same axis rule as in CheckUnionMenus: axis 0 gives columns, a second axis gives
                ' rows. These lists are the reference every candidate is compared against.
                If CType(CType(CurrentPanelSource, CubePlayerDashboardDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.QueryAxisObjects.Count > 0 Then
                    CType(CType(CurrentPanelSource, CubePlayerDashboardDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.ExtractColumnDimensions(MyCurrentColumnHeirarchies, True)
                End If

                If CType(CType(CurrentPanelSource, CubePlayerDashboardDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.QueryAxisObjects.Count > 1 Then
                    CType(CType(CurrentPanelSource, CubePlayerDashboardDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.ExtractRowDimensions(MyCurrentRowHeirarchies, True)
                End If

                ' A current result with no column hierarchies gets no union entries at all.
                If MyCurrentColumnHeirarchies.Count <= 0 Then Exit Try

                ' The top-level items are built before any candidate is found; they reach the menu
                ' only if a group submenu is added to them later.
                BtnSmartPanelColumns = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_ON_COLUMNS)
                BtnSmartPanelColumns.Image = Me.ImageList16.Images(10)

                BtnSmartPanelRows = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_ON_ROWS)
                BtnSmartPanelRows.Image = Me.ImageList16.Images(9)

                BtnSmartPanelBoth = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMTN_ON_BOTH)
                BtnSmartPanelBoth.Image = Me.ImageList16.Images(162)

                If MyCurrentRowHeirarchies.Count > 0 Then
                    BtnSmartPanelRows.Enabled = True
                End If

                If MyCurrentColumnHeirarchies.Count > 0 AndAlso MyCurrentRowHeirarchies.Count > 0 Then
                    BtnSmartPanelBoth.Enabled = True
                End If

                ' Both names are needed: the group name decides which branch handles a candidate,
                ' and the panel name keeps the current panel from being offered as a union with
                ' itself.
                MyCurrentQueryDashBoardPanelName = CurrentPanelSource.QueryDashBoardPanel.ItemName
                MyCurrentQueryDashBoardPanelGroup = CurrentPanelSource.QueryDashBoardPanel.QueryDashBoardGroup.ItemName

                If MyCurrentQueryDashBoardPanelName = "" Then Exit Try
                If MyCurrentQueryDashBoardPanelGroup = "" Then Exit Try


                If QueryDashBoard Is Nothing Then Exit Try
                If QueryDashBoard.QueryDashBoardGroups Is Nothing Then Exit Try
                If QueryDashBoard.QueryDashBoardGroups.Count <= 0 Then Exit Try

                ' Candidates are found by walking the SmartPanelGroups of MainPanelGroup;
                ' QueryDashBoard is only checked for having groups.
                If Me.MainPanelGroup Is Nothing Then Exit Try
                If Me.MainPanelGroup.SmartPanelGroups Is Nothing Then Exit Try
                If Me.MainPanelGroup.SmartPanelGroups.Count <= 0 Then Exit Try

                For Each MySmartPanelGroup In Me.MainPanelGroup.SmartPanelGroups
                    MyDashboardMultiContentPanel = ""
                    LocalSmartPanelGroup = ""
                    ' GetType Is requires the Tag's exact type, so a subclass of
                    ' QueryDashBoardGroup or any other Tag leaves the group name empty and the
                    ' group is skipped.
                    If Not MySmartPanelGroup.Tag Is Nothing AndAlso MySmartPanelGroup.Tag.GetType Is GetType(QueryDashBoardGroup) Then
                        ' the if condition is to filter different type in case a SmartPanelGroup was added to the SmartPanelViewer
                        LocalSmartPanelGroup = CType(MySmartPanelGroup.Tag, QueryDashBoardGroup).ItemName
                    End If

                    If MySmartPanelGroup.SmartPanels.Count > 0 AndAlso LocalSmartPanelGroup <> "" Then

                        ' Each group gets its own three submenus labelled with the group name;
                        ' they collect that group's matching panels.
                        BtnSmartPanelViewerColumns = New ToolStripMenuItem(LocalSmartPanelGroup)
                        BtnSmartPanelViewerColumns.Image = FormMain.MainForm.ImageList16.Images(107)

                        BtnSmartPanelViewerRows = New ToolStripMenuItem(LocalSmartPanelGroup)
                        BtnSmartPanelViewerRows.Image = FormMain.MainForm.ImageList16.Images(107)

                        BtnSmartPanelViewerBoth = New ToolStripMenuItem(LocalSmartPanelGroup)
                        BtnSmartPanelViewerBoth.Image = FormMain.MainForm.ImageList16.Images(107)

                        For Each SmartPanel In MySmartPanelGroup.SmartPanels

                            MyDashboardMultiContentPanel = ""

                            ' Only a panel whose first control is exactly a
                            ' CubePlayerDashboardDataSource is a candidate; any other content is
                            ' skipped.
                            If SmartPanel.Controls.Count > 0 AndAlso SmartPanel.Controls(0).GetType Is GetType(CubePlayerDashboardDataSource) Then

                                MyDashBoardDataSource = Nothing
                                MyDashBoardDataSource = CType(SmartPanel.Controls(0), CubePlayerDashboardDataSource)

                                If Not MyDashBoardDataSource Is Nothing Then
                                    ' A candidate needs a panel, a table source, a result with a
                                    ' cell set, and IsCubeSame must return True for the current
                                    ' and candidate results; only then are its axes compared.
                                    If Not MyDashBoardDataSource.QueryDashBoardPanel Is Nothing AndAlso Not CType(MyDashBoardDataSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource Is Nothing AndAlso Not CType(CType(MyDashBoardDataSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult Is Nothing AndAlso Not CType(CType(MyDashBoardDataSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.CellSet Is Nothing AndAlso IsCubeSame(CType(CType(CurrentPanelSource, CubePlayerDashboardDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult, CType(CType(MyDashBoardDataSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult) Then
                                        MyDashboardMultiContentPanel = CType(MyDashBoardDataSource, CubePlayerDashboardDataSource).QueryDashBoardPanel.ItemName

                                        ' Panels in other groups are always compared; in the
                                        ' current group the branch below first excludes a panel
                                        ' whose name equals the current panel's name.
                                        If LocalSmartPanelGroup <> MyCurrentQueryDashBoardPanelGroup Then
                                            MyColumnsMenu = New ToolStripMenuItem(MyDashboardMultiContentPanel)
                                            MyColumnsMenu.Image = FormMain.MainForm.ImageList16.Images(108)

                                            MyRowsMenu = New ToolStripMenuItem(MyDashboardMultiContentPanel)
                                            MyRowsMenu.Image = FormMain.MainForm.ImageList16.Images(108)

                                            MyBothMenu = New ToolStripMenuItem(MyDashboardMultiContentPanel)
                                            MyBothMenu.Image = FormMain.MainForm.ImageList16.Images(108)


                                            ' CheckUnionMenus sets the three Enabled flags; only
                                            ' enabled items are kept, each with the candidate's
                                            ' result in Tag for the click handler. Disabled items
                                            ' are dropped and never get a handler.
                                            CheckUnionMenus(CType(CType(MyDashBoardDataSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult, MyCurrentColumnHeirarchies, MyCurrentRowHeirarchies, MyColumnsMenu, MyRowsMenu, MyBothMenu)

                                            If MyColumnsMenu.Enabled Then
                                                MyColumnsMenu.Tag = CType(CType(MyDashBoardDataSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult
                                                AddHandler MyColumnsMenu.Click, AddressOf OnUnionColumn
                                                BtnSmartPanelViewerColumns.DropDownItems.Add(MyColumnsMenu)
                                            End If

                                            If MyRowsMenu.Enabled Then
                                                MyRowsMenu.Tag = CType(CType(MyDashBoardDataSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult
                                                AddHandler MyRowsMenu.Click, AddressOf OnUnionRow
                                                BtnSmartPanelViewerRows.DropDownItems.Add(MyRowsMenu)
                                            End If

                                            If MyBothMenu.Enabled Then
                                                MyBothMenu.Tag = CType(CType(MyDashBoardDataSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult
                                                AddHandler MyBothMenu.Click, AddressOf OnUnionBoth
                                                BtnSmartPanelViewerBoth.DropDownItems.Add(MyBothMenu)
                                            End If


                                        ElseIf LocalSmartPanelGroup = MyCurrentQueryDashBoardPanelGroup Then


                                            ' A group can hold several content panels; this name
                                            ' check skips the current one. The body below matches
                                            ' the other-group branch.
                                            If MyDashboardMultiContentPanel <> MyCurrentQueryDashBoardPanelName Then ' to handle multi content
                                                MyColumnsMenu = New ToolStripMenuItem(MyDashboardMultiContentPanel)
                                                MyColumnsMenu.Image = FormMain.MainForm.ImageList16.Images(108)

                                                MyRowsMenu = New ToolStripMenuItem(MyDashboardMultiContentPanel)
                                                MyRowsMenu.Image = FormMain.MainForm.ImageList16.Images(108)

                                                MyBothMenu = New ToolStripMenuItem(MyDashboardMultiContentPanel)
                                                MyBothMenu.Image = FormMain.MainForm.ImageList16.Images(108)


                                                ' Same check and wiring as for panels in other
                                                ' groups.
                                                CheckUnionMenus(CType(CType(MyDashBoardDataSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult, MyCurrentColumnHeirarchies, MyCurrentRowHeirarchies, MyColumnsMenu, MyRowsMenu, MyBothMenu)

                                                If MyColumnsMenu.Enabled Then
                                                    MyColumnsMenu.Tag = CType(CType(MyDashBoardDataSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult
                                                    AddHandler MyColumnsMenu.Click, AddressOf OnUnionColumn
                                                    BtnSmartPanelViewerColumns.DropDownItems.Add(MyColumnsMenu)
                                                End If

                                                If MyRowsMenu.Enabled Then
                                                    MyRowsMenu.Tag = CType(CType(MyDashBoardDataSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult
                                                    AddHandler MyRowsMenu.Click, AddressOf OnUnionRow
                                                    BtnSmartPanelViewerRows.DropDownItems.Add(MyRowsMenu)
                                                End If

                                                If MyBothMenu.Enabled Then
                                                    MyBothMenu.Tag = CType(CType(MyDashBoardDataSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult
                                                    AddHandler MyBothMenu.Click, AddressOf OnUnionBoth
                                                    BtnSmartPanelViewerBoth.DropDownItems.Add(MyBothMenu)
                                                End If

                                            End If

                                        End If

                                    End If
                                End If
                            End If


                        Next

                        ' A group submenu joins its top-level item only when at least one of its
                        ' panels matched for that union kind, e.g. a group whose panels match on
                        ' columns only appears under Columns and not under Rows or Both.
                        If BtnSmartPanelViewerColumns.DropDownItems.Count > 0 Then
                            BtnSmartPanelColumns.DropDownItems.Add(BtnSmartPanelViewerColumns)
                        End If

                        If BtnSmartPanelViewerRows.DropDownItems.Count > 0 Then
                            BtnSmartPanelRows.DropDownItems.Add(BtnSmartPanelViewerRows)
                        End If

                        If BtnSmartPanelViewerBoth.DropDownItems.Count > 0 Then
                            BtnSmartPanelBoth.DropDownItems.Add(BtnSmartPanelViewerBoth)
                        End If

                    End If

                Next


                ' Top-level items with no groups are dropped, so a union kind with no candidate
                ' anywhere is absent from the menu.
                If BtnSmartPanelColumns.DropDownItems.Count > 0 Then
                    Me.mvarMenuUnion.DropDownItems.Add(BtnSmartPanelColumns)
                End If

                If BtnSmartPanelRows.DropDownItems.Count > 0 Then
                    Me.mvarMenuUnion.DropDownItems.Add(BtnSmartPanelRows)
                End If

                If BtnSmartPanelBoth.DropDownItems.Count > 0 Then
                    Me.mvarMenuUnion.DropDownItems.Add(BtnSmartPanelBoth)
                End If

            Catch ex As Exception

            End Try


            ' This sits outside the Try, so it runs after every Exit Try and after a swallowed
            ' exception. The union menu is enabled exactly when it holds entries.
            Me.mvarMenuUnion.Enabled = (Me.mvarMenuUnion.DropDownItems.Count > 0)


        End Sub

#End Region

    End Class
End Namespace
