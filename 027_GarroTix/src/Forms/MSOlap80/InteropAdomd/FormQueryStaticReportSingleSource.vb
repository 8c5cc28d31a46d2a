' Hosts one static report result in a dockable document: a table pane that is always built and an
' optional 2D graph pane, both kept as SmartPanels in MainPanelViewer. The form's Tag carries the
' report item: its direction, table/graph ratio and graph style are read when panes are built, and
' its Show2DGraph flag is written back when the graph is added or removed. Table and graph menu
' commands check the current QueryStaticResult, then pass the work to the table or graph source.
' Printing builds a document either from grid and chart or from a bitmap of the whole viewer.
Imports GarroTix.Controls
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.Constants

Namespace Forms.MSOlap80.InteropAdomd
Public Class FormQueryStaticReportSingleSource
    Inherits GarroTix.DockingManager.DockContent
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization
#Region " Form code "
    ''' <summary>
    ''' Panels are later found by Name, not by reference: IsGraphPanelPresent and RemoveSplit
    ''' compare against GRAPH_PANEL_NAME, so every graph panel created here must carry this name.
    ''' </summary>
    Protected Const TABLE_PANEL_NAME As String = "TablePanel"
    Protected Const GRAPH_PANEL_NAME As String = "GraphPanel"

    ''' <summary>
    ''' The table source owns the result for this form: the readiness checks and most print steps go
    ''' through CubePlayerResultsTableSource, which returns this field. WithEvents lets
    ''' OnQueryResultsTableSource receive its PropertyChanged.
    ''' </summary>
    Protected WithEvents QueryTableSource As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportTableSource
    ''' <summary>
    ''' Stays Nothing until a graph pane is built; ResetLocalization checks for that, while
    ''' ExecuteGraph relies on IsGraphPanelPresent before using it.
    ''' </summary>
    Protected WithEvents QueryGraph2DSource As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource

#Region "Panels"
    Protected TablePanel As GarroTix.Controls.SmartPanel.SmartPanel
    Protected GraphPanel As GarroTix.Controls.SmartPanel.SmartPanel
#End Region

    ''' <summary>
    ''' Set True by InitialiseControls() and cleared when the item's PanelLag is outside 1 to 100;
    ''' once False, SplitWindowVertically adds the graph pane without setting its ratio or
    ''' rearranging the panels.
    ''' </summary>
    Protected mvarCheckOrinetation As Boolean
    ''' <summary>
    ''' Set True by ExecuteQuery and cleared on every path of OnShowGraph2D and by ExecuteGraph, so
    ''' only the first graph command after a query refreshes an existing graph instead of toggling
    ''' it.
    ''' </summary>
    Protected mvarIsFirstTimeExecution As Boolean
    Public Sub New()
        MyBase.New()

        InitializeComponent()

        ' Starting False means a graph command before any query toggles the graph pane rather than
        ' refreshing it.
        mvarIsFirstTimeExecution = False

    End Sub

#Region "Data as properties"

#End Region

#Region "Initialisation"
    ''' <summary>
    ''' Returns True only when the trimmed name contains none of the listed characters, which are
    ''' the ones Windows does not allow in file names; otherwise the result stays at its default
    ''' False. Leading and trailing spaces are ignored because of Trim, and MyName must not be
    ''' Nothing. Example: "Sales 2" gives True, "Sales/2" gives False.
    ''' </summary>
    Protected Overridable Function CheckItemName(ByVal MyName As String) As Boolean
        Dim MyNewName As String
        MyNewName = MyName.Trim

        If MyNewName.IndexOfAny(New Char() {"\"c, "/"c, ":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c}) = -1 Then
            CheckItemName = True
        End If
    End Function

#End Region

#Region "Initialisation"
    ''' <summary>
    ''' While this is False, the guarded "show as" handlers skip the OnTableShowAsPrepare readiness
    ''' check and redraw whatever QueryStaticResult currently holds.
    ''' </summary>
    Dim PrivremeniTest As Boolean = False

    ''' <summary>
    ''' Builds the table pane: a SmartPanel named TABLE_PANEL_NAME added to the viewer, holding a
    ''' QueryTableSource that fills it. Image lists and the language come from the form so the
    ''' table's icons and texts match it. This must run before the overload taking an item, because
    ''' that overload sets the table/graph ratio only when TablePanel exists.
    ''' </summary>
    Protected Overridable Sub InitialiseControls()
        TablePanel = New GarroTix.Controls.SmartPanel.SmartPanel
        TablePanel.SmartPanelViewer = MainPanelViewer
        TablePanel.Name = TABLE_PANEL_NAME


        MainPanelViewer.SmartPanels.Add(TablePanel)

        QueryTableSource = New GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportTableSource
        QueryTableSource.Dock = DockStyle.Fill

        QueryTableSource.ShowHeaders = True
        QueryTableSource.ImageList16 = ImageList16
        QueryTableSource.ImageList16Olap = ImageList16Olap

        QueryTableSource.ImageList16KPI = ImageList16KPI
        QueryTableSource.ImageList32KPI = ImageList32KPI

        QueryTableSource.PreparePopupMenu()
        QueryTableSource.SelectedLanguage = SelectedLanguage

        TablePanel.Controls.Add(QueryTableSource)

        ' A freshly built table pane allows the saved ratio to be applied; the item overload may
        ' clear this again.
        mvarCheckOrinetation = True
    End Sub
    ''' <summary>
    ''' Applies a report item's layout to the panes built by InitialiseControls(): splitter
    ''' direction, the table's share of the space and, when the item asks for it, a graph pane.
    ''' Failures while setting direction and ratio are swallowed, but the Show2DGraph read sits
    ''' outside any Try, so MyItem must not be Nothing.
    ''' </summary>
    Protected Overridable Sub InitialiseControls(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportPanel)

        'Assign panel direction
        Try

            ' The names cross over: a horizontal document layout becomes a vertical splitter and a
            ' vertical one a horizontal splitter. Any other direction value leaves the viewer's
            ' direction unchanged.
            Select Case MyItem.PanelDirection
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDocumentDirection.Hotizontal
                    MainPanelViewer.PanelDirection = SmartPanel.SmartPanelViewer.PanelDirectionEnum.VerticalSplitter
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDocumentDirection.Vertical
                    MainPanelViewer.PanelDirection = SmartPanel.SmartPanelViewer.PanelDirectionEnum.HorizontalSplitter
            End Select

            'Assign Graph/Table ratio
            If MyItem.PanelLag > 0 AndAlso MyItem.PanelLag <= 100 AndAlso Not TablePanel Is Nothing Then
                ' PanelLag acts as the table's percentage: with PanelLag 70 the table gets 70 here
                ' and the graph later gets 30. A value of 0 or above 100 skips both and clears
                ' mvarCheckOrinetation.
                TablePanel.Lag = MyItem.PanelLag
            Else
                ' Remembering the out-of-range ratio stops SplitWindowVertically from applying it
                ' when the graph is shown later.
                mvarCheckOrinetation = False
            End If
        Catch ex As Exception

        End Try


        ' The graph pane is created only when the item records its graph as shown.
        If MyItem.Show2DGraph Then
            Try
                ' The item itself supplies the graph style through its IQueryGraphStyle
                ' implementation, so the graph uses the chart settings stored with the report.
                Dim myOptions As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryGraphStyle = MyItem

                GraphPanel = New GarroTix.Controls.SmartPanel.SmartPanel
                GraphPanel.SmartPanelViewer = MainPanelViewer
                GraphPanel.Name = GRAPH_PANEL_NAME


                ' Added after the table panel, so the viewer then holds two panels and
                ' ArrangePanels below can split them.
                MainPanelViewer.SmartPanels.Add(GraphPanel)

                ' Falls back to a graph source with default options when no style is available.
                If Not myOptions Is Nothing Then
                    QueryGraph2DSource = New GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource(myOptions)
                Else
                    QueryGraph2DSource = New GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource
                End If


                QueryGraph2DSource.Dock = DockStyle.Fill
                QueryGraph2DSource.ShowHeaders = True
                QueryGraph2DSource.ImageList16 = ImageList16
                QueryGraph2DSource.ImageList16Olap = ImageList16Olap
                QueryGraph2DSource.PreparePopupMenu()
                QueryGraph2DSource.SelectedLanguage = SelectedLanguage

                GraphPanel.Controls.Add(QueryGraph2DSource)

                If MyItem.PanelLag > 0 AndAlso MyItem.PanelLag <= 100 AndAlso Not TablePanel Is Nothing Then
                    ' The graph takes what the table leaves: with PanelLag 25 the table has 25 and
                    ' the graph 75. Without InitialiseControls() first, TablePanel is Nothing and
                    ' both panes keep their default sizes.
                    GraphPanel.Lag = 100 - MyItem.PanelLag

                    ' ArrangePanels runs only once both Lag values are set and at least two panels
                    ' exist.
                    If Not MainPanelViewer.SmartPanels Is Nothing AndAlso MainPanelViewer.SmartPanels.Count > 1 Then MainPanelViewer.ArrangePanels()
                End If
            Catch ex As Exception

            End Try

        End If

    End Sub
    ''' <summary>
    ''' Adds a graph pane and runs the graph query at once, taking the style from the Tag when it is
    ''' a QueryStaticReportPanel. Unlike SplitWindowVertically it never applies the saved
    ''' table/graph ratio and never calls ArrangePanels.
    ''' </summary>
    Protected Overridable Sub SplitWindowVertically1()
        Dim myOptions As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryGraphStyle = Nothing
        Dim myItem As QueryStaticReportPanel = Nothing
        GraphPanel = New SmartPanel.SmartPanel
        GraphPanel.SmartPanelViewer = MainPanelViewer
        GraphPanel.Name = GRAPH_PANEL_NAME
        MainPanelViewer.SmartPanels.Add(GraphPanel)


        Try
            ' The test is an exact type match: a subclass of QueryStaticReportPanel in Tag is not
            ' used, and the graph then gets default options.
            If Not Me.Tag Is Nothing AndAlso Me.Tag.GetType Is GetType(QueryStaticReportPanel) Then
                myItem = Me.Tag
                myOptions = Me.Tag
                ' Records in the report item that the graph is shown; RemoveSplit sets it back to
                ' False.
                DirectCast(Me.Tag, QueryStaticReportPanel).Show2DGraph = True
            End If

        Catch ex As Exception

        End Try

        If Not myOptions Is Nothing Then
            QueryGraph2DSource = New GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource(myOptions)
        Else
            QueryGraph2DSource = New GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource
        End If


        QueryGraph2DSource.Dock = DockStyle.Fill
        QueryGraph2DSource.ShowHeaders = True
        QueryGraph2DSource.ImageList16 = ImageList16
        QueryGraph2DSource.ImageList16Olap = ImageList16Olap

        QueryGraph2DSource.PreparePopupMenu()
        QueryGraph2DSource.SelectedLanguage = SelectedLanguage

        GraphPanel.Controls.Add(QueryGraph2DSource)

        ' The graph draws from the table source's result, so the table query must already have
        ' run.
        QueryGraph2DSource.ExecuteQuery(QueryTableSource)
    End Sub

    ''' <summary>
    ''' Re-attaches an existing QueryGraph2DSource to GraphPanel in 2D mode: shows the 2D chart,
    ''' hides the 3D chart and the splitter, and points the graph at the table's grid. Both
    ''' QueryGraph2DSource and GraphPanel must already exist; any failure shows a message box
    ''' instead of propagating.
    ''' </summary>
    Private Sub InitializeGraph2Dand3D()
        Try

            ' Because this local flag is False, only the 2D branch below runs.
            Dim PrivremeniTest_3D As Boolean = False
            If PrivremeniTest_3D Then

            Else
                QueryGraph2DSource.Dock = DockStyle.Fill

                QueryGraph2DSource.ShowHeaders = True
                QueryGraph2DSource.ImageList16 = ImageList16
                QueryGraph2DSource.ImageList16Olap = ImageList16Olap
                QueryGraph2DSource.SelectedLanguage = SelectedLanguage


                QueryGraph2DSource.GraphControl.Dock = DockStyle.Fill


                QueryGraph2DSource.GraphControl.Visible = True
                QueryGraph2DSource.GraphControl3D.Visible = False


                QueryGraph2DSource.Splitter1.Visible = False
            End If 'if 3D


            ' A failure to bind the grid is reported and the grid reset to Nothing, so the graph
            ' is still added to the panel, just without a grid.
            Try
                QueryGraph2DSource.Grid = CubePlayerResultsTableSource.GridQueryControl
            Catch ex120 As Exception
                MessageBox.Show("InitializeGraph2Dand3D - FQRS 605" & vbNewLine & ex120.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                QueryGraph2DSource.Grid = Nothing
            End Try
            GraphPanel.Controls.Add(QueryGraph2DSource)

        Catch ex As Exception
            MessageBox.Show("Grid to GraphControl static - FQRS 622" & vbNewLine & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub
	
    ''' <summary>
    ''' The "show" half of the graph toggle: builds a named graph panel, adds a graph source styled
    ''' from the Tag, marks the Tag's Show2DGraph True, applies the saved ratio when allowed, then
    ''' runs the graph query against the table source. OnShowGraph2D calls it when no graph panel is
    ''' present.
    ''' </summary>
    Protected Overridable Sub SplitWindowVertically()
        Dim myOptions As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryGraphStyle = Nothing
        Dim myItem As QueryStaticReportPanel = Nothing

        GraphPanel = New SmartPanel.SmartPanel
        GraphPanel.SmartPanelViewer = MainPanelViewer
        GraphPanel.Name = GRAPH_PANEL_NAME
        MainPanelViewer.SmartPanels.Add(GraphPanel)


        Try
            ' With any Tag other than exactly a QueryStaticReportPanel, the graph uses default
            ' options and the ratio step below is skipped because myItem stays Nothing.
            If Not Me.Tag Is Nothing AndAlso Me.Tag.GetType Is GetType(QueryStaticReportPanel) Then
                myItem = Me.Tag
                myOptions = Me.Tag
                DirectCast(Me.Tag, QueryStaticReportPanel).Show2DGraph = True
            End If
        Catch ex As Exception

        End Try


        If Not myOptions Is Nothing Then
            QueryGraph2DSource = New GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource(myOptions)
        Else
            QueryGraph2DSource = New GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource
        End If

        QueryGraph2DSource.Dock = DockStyle.Fill

        QueryGraph2DSource.ShowHeaders = True
        QueryGraph2DSource.ImageList16 = ImageList16
        QueryGraph2DSource.ImageList16Olap = ImageList16Olap
        QueryGraph2DSource.PreparePopupMenu()
        QueryGraph2DSource.SelectedLanguage = SelectedLanguage
        GraphPanel.Controls.Add(QueryGraph2DSource)

        ' The ratio is applied only if mvarCheckOrinetation is still True and the Tag is a report
        ' item. Example: PanelLag 40 gives the graph 60; PanelLag 0 skips the ratio and clears the
        ' flag, so later calls skip this block entirely.
        If mvarCheckOrinetation AndAlso Not myItem Is Nothing Then
            Try

                If myItem.PanelLag > 0 AndAlso myItem.PanelLag <= 100 AndAlso Not TablePanel Is Nothing Then
                    GraphPanel.Lag = 100 - myItem.PanelLag
                    If Not MainPanelViewer.SmartPanels Is Nothing AndAlso MainPanelViewer.SmartPanels.Count > 1 Then MainPanelViewer.ArrangePanels()
                Else
                    mvarCheckOrinetation = False
                End If
            Catch ex As Exception

            End Try
        End If

        ' The query runs last, after the source has been parented, styled and given its language.
        QueryGraph2DSource.ExecuteQuery(QueryTableSource)
    End Sub

    ''' <summary>
    ''' Looks for a panel named GRAPH_PANEL_NAME rather than testing the GraphPanel field, so any
    ''' panel under that name counts. Each panel's Name must not be Nothing, since Equals is called
    ''' on it. Returns False when there is no viewer or the viewer has no panels.
    ''' </summary>
    Public Overridable Function IsGraphPanelPresent() As Boolean
        If MainPanelViewer Is Nothing Then Return False
        If MainPanelViewer.SmartPanels Is Nothing Then Return False
        If MainPanelViewer.SmartPanels.Count <= 0 Then Return False

        For Each mySmartPanel As GarroTix.Controls.SmartPanel.SmartPanel In MainPanelViewer.SmartPanels
            If mySmartPanel.Name.Equals(GRAPH_PANEL_NAME) Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' The "hide" half of the graph toggle. The name scan only decides whether to remove; the
    ''' object removed is the GraphPanel field, which must be the panel carrying the name.
    ''' QueryGraph2DSource and GraphPanel keep their references afterwards. The Tag's Show2DGraph is
    ''' then cleared when Tag is exactly a QueryStaticReportPanel, and any error there is swallowed.
    ''' </summary>
    Protected Overridable Sub RemoveSplit()
        Dim RemoveGraphPanel As Boolean
        If MainPanelViewer.SmartPanels.Count > 0 Then
            For Each mySmartPanel As SmartPanel.SmartPanel In MainPanelViewer.SmartPanels
                If mySmartPanel.Name.Equals(GRAPH_PANEL_NAME) Then RemoveGraphPanel = True
            Next
        End If
        If RemoveGraphPanel Then
            MainPanelViewer.SmartPanels.Remove(GraphPanel)

        End If

        Try
            If Not Me.Tag Is Nothing Then
                Dim myBoolean As Boolean = True
                If myBoolean = (Me.Tag.GetType Is GetType(QueryStaticReportPanel)) Then
                    DirectCast(Me.Tag, QueryStaticReportPanel).Show2DGraph = False
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Graph"

    ''' <summary>
    ''' Re-runs the graph query on the current table result when a graph pane exists. The first-run
    ''' flag is cleared first, so the next graph command toggles; errors, including a missing
    ''' QueryGraph2DSource, are swallowed.
    ''' </summary>
    Protected Overridable Sub ExecuteGraph()
        Try
            mvarIsFirstTimeExecution = False
            If Not IsGraphPanelPresent() Then Return
            QueryGraph2DSource.ExecuteQuery(QueryTableSource)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Handler for the graph command. It does nothing unless the table result has column and row
    ''' hierarchies and data. The first call after ExecuteQuery with a graph pane present refreshes
    ''' the graph, or removes it when no measure is numeric; every other call toggles the pane.
    ''' Example: after a query with the graph shown, the first click redraws it, the second removes
    ''' it, the third adds it back through SplitWindowVertically.
    ''' </summary>
    Public Overridable Sub OnShowGraph2D(ByVal MySender As Object, ByVal MyEvent As EventArgs)
        If CubePlayerResultsTableSource Is Nothing Then Return

        If CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then Return
        If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies Is Nothing Then Return
        If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Return

        If CubePlayerResultsTableSource.QueryStaticResult.RowHeirarchies Is Nothing Then Return
        If CubePlayerResultsTableSource.QueryStaticResult.RowHeirarchies.Count <= 0 Then Return

        If CubePlayerResultsTableSource.QueryStaticResult.DataArray Is Nothing Then Return
        If CubePlayerResultsTableSource.QueryStaticResult.DataArray.Length <= 0 Then Return

        ' This branch covers a pane built by InitialiseControls from an item with Show2DGraph set:
        ' after the first query that pane is filled with data rather than toggled off.
        If mvarIsFirstTimeExecution AndAlso IsGraphPanelPresent() Then
            mvarIsFirstTimeExecution = False
            If Not IsGraph2DEnabled Then

                RemoveSplit()
            Else
                ExecuteGraph()
            End If
        Else
            mvarIsFirstTimeExecution = False
            If IsGraphPanelPresent() Then
                RemoveSplit()
            Else
                SplitWindowVertically()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Overridable hook with an empty body here.
    ''' </summary>
    Protected Overridable Sub OnStatusChanged(ByVal MyStatusInfo As String)
    End Sub

#End Region

#Region "BaseMenu"
    ''' <summary>
    ''' Re-runs the query for the item in Tag, only when Tag is exactly a QueryStaticReportPanel;
    ''' going through ExecuteQuery also re-arms the first-run flag for graph commands.
    ''' </summary>
    Public Overridable Sub OnRefresh(ByVal MySender As Object, ByVal MyEvent As EventArgs)
        If Me.Tag Is Nothing Then Return
        If Not Me.Tag.GetType Is GetType(QueryStaticReportPanel) Then Return

        ExecuteQuery(DirectCast(Me.Tag, QueryStaticReportPanel))
    End Sub


    Public Overridable Sub OnProperties(ByVal MySender As Object, ByVal MyEvent As EventArgs)

    End Sub

    Public Overridable Sub OnFind(ByVal MySender As Object, ByVal MyEvent As EventArgs)

    End Sub
    ''' <summary>
    ''' Opens a print-preview document tab that uses GeneratePrintDocumentContents to build its
    ''' content. It returns early when the docking panel has no active document or that document's
    ''' form has no Tag. On any failure the half-built preview form is closed, this form
    ''' re-activated, and the message shown with the inner exception's message appended when there
    ''' is one.
    ''' </summary>
    Public Overridable Sub OnPrintSetup(ByVal MySender As Object, ByVal MyEvent As EventArgs)
        Dim MyTitle As String = String.Empty
        Dim MyForm As QueryContextPrintSource = Nothing


        Try
            If GetBaseForm.DockingPanel.ActiveDocument Is Nothing Then Return
            If GetBaseForm.DockingPanel.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return

            MyForm = New GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextPrintSource(AddressOf GeneratePrintDocumentContents)

            If Not Me.Tag Is Nothing AndAlso Me.Tag.GetType.IsSubclassOf(GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject)) Then
                MyTitle = CType(Me.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemName
            End If
            ' Tab titles are cut to 15 characters plus "...": "Quarterly Sales Report" becomes
            ' "Quarterly Sales...". Titles of 15 characters or fewer, including the empty default,
            ' are used unchanged.
            If MyTitle.Length > 15 Then
                MyForm.Text = MyTitle.Substring(0, System.Math.Min(15, MyTitle.Length)) & "..."
            Else
                MyForm.Text = MyTitle
            End If

            MyForm.TabText = MyForm.Text
            MyForm.DockAreas = GarroTix.DockingManager.DockAreas.Document
            MyForm.DockPadding.All = 2
            MyForm.CloseButton = True
            MyForm.HideOnClose = False
            MyForm.DockPanel = GetBaseForm.DockingPanel
            ' The preview gets this form's Tag, so it works from the same report item.
            MyForm.Tag = Me.Tag
            MyForm.DockState = GarroTix.DockingManager.DockState.Document
            MyForm.PanelPane = PanelPane
            MyForm.Show(GetBaseForm.DockingPanel)
            MyForm.DisplayDocument()

        Catch ex As Exception
            If Not MyForm Is Nothing Then
                MyForm.Close()
            End If
            Me.Activate()

            If Not ex.InnerException Is Nothing Then
                MessageBox.Show(ex.Message & "--" & ex.InnerException.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        End Try

    End Sub
    ''' <summary>
    ''' Prints straight to the printer given by the page layout's settings, with no preview. The
    ''' wait cursor covers only document generation; GeneratePrintDocumentContents handles its own
    ''' errors, so printing still runs after a generation failure. A Win32Exception whose ErrorCode
    ''' is &amp;H80004005 is reported with the printer-not-found text; every other error shows the
    ''' unknown-error text followed by its message.
    ''' </summary>
    Public Overridable Sub OnPrint(ByVal MySender As Object, ByVal MyEvent As EventArgs)
        Dim MyPrintDocument As GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextPrintDocument

        Try
            MyPrintDocument = New GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextPrintDocument
            Dim MyCursor As Cursor = Me.GetBaseForm.Cursor
            Me.GetBaseForm.Cursor = Cursors.WaitCursor

            GeneratePrintDocumentContents(MyPrintDocument)

            Me.GetBaseForm.Cursor = MyCursor

            MyPrintDocument.Print(MyPrintDocument.PageLayout.PageSettings.ToPageSettings.PrinterSettings, True)

        Catch ex2 As System.ComponentModel.Win32Exception
            If ex2.ErrorCode = &H80004005 Then
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_PRINTER_NOT_FOUND, My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_MESSAGE_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_UNKNOWN & " " & ex2.Message, My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_MESSAGE_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            MessageBox.Show(My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_UNKNOWN & " " & ex.Message, My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_MESSAGE_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Text passed to InsertQueryStaticResultPanelInfo when object properties are printed; empty
    ''' here so subclasses can supply it.
    ''' </summary>
    Protected Overridable Function GetComments() As String
        Return ""
    End Function

    ''' <summary>
    ''' Fills a print document in a fixed order: document info and report name, filter caption,
    ''' StartDoc, title page, an optional object-properties page, the table grid, and the chart on
    ''' its own page when a graph pane exists. The viewer is undocked while this runs so it can be
    ''' resized for the chart. Errors are shown in message boxes; the Finally restores the dock
    ''' style and calls EndDoc even when an earlier step failed.
    ''' </summary>
    Private Sub GeneratePrintDocumentContents(ByVal MyPrintDocument As GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextPrintDocument)
        Dim OldDockStyle As DockStyle
        Dim myOldStyle As New C1.C1Preview.Style
        Try
            OldDockStyle = MainPanelViewer.Dock
            MainPanelViewer.Dock = DockStyle.None

            With MyPrintDocument
                SetDocumentInfo(.DocumentInfo)

                If Not Me.Tag Is Nothing AndAlso Me.Tag.GetType.IsSubclassOf(GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject)) Then
                    .ReportName = CType(Me.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemName
                End If
                Dim myFilters As String = ""

                ' Filters print as the result's FilterCaption, or as empty text when no result is
                ' loaded.
                If Not CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then
                    myFilters = CubePlayerResultsTableSource.QueryStaticResult.FilterCaption
                End If

                .Filters = myFilters

                .StartDoc()

                If Not Me.Tag Is Nothing Then
                    If Me.Tag.GetType.IsSubclassOf(GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject)) Then
                        .DocumentInfo.Title = CType(Me.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemName
                    End If
                End If
                ' The title page uses the item name just set, which SetDocumentInfo also wrote.
                .GenerateTitlePage(.DocumentInfo.Title)

                ' The properties page casts Tag to BaseObject without checking, so this option
                ' needs a report item in Tag. Its heading copies the document's own style and
                ' swaps in a 16 pt bold font of the same family, so only the font differs.
                If .PageSettingsExtended.IncludeObjectProperties Then
                    myOldStyle.AssignNonInheritedFrom(MyPrintDocument.Style)

                    myOldStyle.Font = New Font(myOldStyle.Font.FontFamily, 16, FontStyle.Bold)
                    .RenderBlockText(CType(Me.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemName, myOldStyle)
                    .RenderBlockText(" ")
                    .InsertQueryStaticResultPanelInfo(Me.Tag, GetComments())
                    .NewPage()
                End If

                If Not CubePlayerResultsTableSource Is Nothing AndAlso Not CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then
                    .QueryStaticResult = CubePlayerResultsTableSource.QueryStaticResult
                End If
                ' The grid is inserted whether or not a result was handed over above; that check
                ' only guards the QueryStaticResult assignment.
                .InsertC1FlexGrid(CubePlayerResultsTableSource.GridQueryControl)

                ' The chart is printed only when a graph panel is found by name and the graph
                ' source has a chart control.
                If IsGraphPanelPresent() AndAlso Not CubePlayerResultsGraph2DSource.Chart2DControl Is Nothing Then
                    .NewPage()
                    ' The undocked viewer is sized to the pane's bounds less 5 pixels each way, or
                    ' to the page size when there is no pane, before the chart is inserted.
                    If Not PanelPane Is Nothing Then
                        MainPanelViewer.Left = PanelPane.Left
                        MainPanelViewer.Top = PanelPane.Top
                        MainPanelViewer.Width = PanelPane.Width - 5
                        MainPanelViewer.Height = PanelPane.Height - 5
                    Else
                        MainPanelViewer.Width = CType(.PageLayout.PageSettings.Width.Value, Integer)
                        MainPanelViewer.Height = CType(.PageLayout.PageSettings.Height.Value, Integer)
                    End If

                    .InsertC1Chart2D(CubePlayerResultsGraph2DSource.Chart2DControl)
                End If

            End With

        Catch ex As Exception
            If Not ex.InnerException Is Nothing Then
                MessageBox.Show(ex.Message & "--" & ex.InnerException.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Finally
            ' Undoes the undocking even when rendering failed.
            MainPanelViewer.Dock = OldDockStyle
            MyPrintDocument.EndDoc()
        End Try
    End Sub

    ''' <summary>
    ''' Hides the form; it is neither closed nor disposed here.
    ''' </summary>
    Public Overridable Sub OnClose(ByVal MySender As Object, ByVal MyEvent As EventArgs)
        Me.Hide()
    End Sub
#End Region

#Region "TableMenu"

    ''' <summary>
    ''' Passes to the table's simple display once the result has column hierarchies and data; row
    ''' hierarchies are not required here, unlike the graph and axis checks.
    ''' </summary>
    Public Overridable Sub OnTableDisplaySimple(ByVal MySender As Object, ByVal MyEvent As EventArgs)
        If CubePlayerResultsTableSource Is Nothing Then Return

        If CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then Return
        If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies Is Nothing Then Return
        If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Return

        If CubePlayerResultsTableSource.QueryStaticResult.DataArray Is Nothing Then Return

        If CubePlayerResultsTableSource.QueryStaticResult.DataArray.Length <= 0 Then Return

        CubePlayerResultsTableSource.OnTableDisplaySimple(Nothing, EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' Same readiness checks as the simple display, then the partial display.
    ''' </summary>
    Public Overridable Sub OnTableDisplayPartial(ByVal MySender As Object, ByVal MyEvent As EventArgs)
        If CubePlayerResultsTableSource Is Nothing Then Return

        If CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then Return
        If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies Is Nothing Then Return
        If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Return

        If CubePlayerResultsTableSource.QueryStaticResult.DataArray Is Nothing Then Return
        If CubePlayerResultsTableSource.QueryStaticResult.DataArray.Length <= 0 Then Return

        CubePlayerResultsTableSource.OnTableDisplayPartial(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Same readiness checks, then the full display; it does not consult
    ''' IsTableFullDisplayEnabled's IsFullViewAvailable test.
    ''' </summary>
    Public Overridable Sub OnTableDisplayFull(ByVal MySender As Object, ByVal MyEvent As EventArgs)
        If CubePlayerResultsTableSource Is Nothing Then Return


        If CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then Return
        If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies Is Nothing Then Return
        If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Return

        If CubePlayerResultsTableSource.QueryStaticResult.DataArray Is Nothing Then Return
        If CubePlayerResultsTableSource.QueryStaticResult.DataArray.Length <= 0 Then Return

        CubePlayerResultsTableSource.OnTableDisplayFull(Nothing, EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' Readiness check for the "show as" views: True only when the result has at least one column
    ''' hierarchy and non-empty data. Row hierarchies are not checked.
    ''' </summary>
    Private Function OnTableShowAsPrepare() As Boolean
        If CubePlayerResultsTableSource Is Nothing Then Return False
        If CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then Return False
        If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies Is Nothing Then Return False
        If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Return False

        If CubePlayerResultsTableSource.QueryStaticResult.DataArray Is Nothing Then Return False
        If CubePlayerResultsTableSource.QueryStaticResult.DataArray.Length <= 0 Then Return False

        Return True
    End Function

    ''' <summary>
    ''' When the result's ColapsExpandExtraColumns is set, the grid's columns are expanded before
    ''' the cellset is redrawn. A loaded QueryStaticResult is required, as there is no null check
    ''' here.
    ''' </summary>
    Private Sub CheckForColapsExpandColumns()
        If CubePlayerResultsTableSource.QueryStaticResult.ColapsExpandExtraColumns Then
            CubePlayerResultsTableSource.ExpandColumns(CubePlayerResultsTableSource.GridQueryControl)
        End If
    End Sub
    ''' <summary>
    ''' Every "show as" handler follows the same steps: redraw the cellset into the grid with the
    ''' OLAP icons, fix column widths, apply the view in the table source, then clear mini-graph
    ''' state. Normal always runs the readiness check and fixes widths both before and after the
    ''' view is applied.
    ''' </summary>
    Public Overridable Sub OnTableShowAsNormal(ByVal sender As Object, ByVal e As System.EventArgs)

        If Not OnTableShowAsPrepare() Then Return

        CheckForColapsExpandColumns()

        ' QueryTableSource only supplies ImageList16Olap here; the grid comes from the same table
        ' source through CubePlayerResultsTableSource.
        With QueryTableSource
            CubePlayerResultsTableSource.QueryStaticResult.DisplayCellset(CubePlayerResultsTableSource.GridQueryControl, .ImageList16Olap)
        End With


        'Conditional formating
        CubePlayerResultsTableSource.SetTableExtendedTableProperties_SetFixColumnWidth(True)
        CubePlayerResultsTableSource.OnTableShowAsNormal(Nothing, EventArgs.Empty)
        CubePlayerResultsTableSource.SetTableExtendedTableProperties_SetFixColumnWidth(True)
        ClearMiniGraph()
    End Sub
    ''' <summary>
    ''' Sums-right view; unlike Normal it does not expand columns first.
    ''' </summary>
    Public Overridable Sub OnTableShowAsSumsRight(ByVal sender As Object, ByVal e As System.EventArgs)


        If PrivremeniTest Then
            If Not OnTableShowAsPrepare() Then Return
        End If

        With QueryTableSource
            CubePlayerResultsTableSource.QueryStaticResult.DisplayCellset(CubePlayerResultsTableSource.GridQueryControl, .ImageList16Olap)
        End With
        CubePlayerResultsTableSource.SetTableExtendedTableProperties_SetFixColumnWidth(True)
        CubePlayerResultsTableSource.OnTableShowAsSumsRight(Nothing, EventArgs.Empty)
        ClearMiniGraph()

    End Sub
    ''' <summary>
    ''' Sums-bottom view expands columns before the redraw, as Normal does.
    ''' </summary>
    Public Overridable Sub OnTableShowAsSumsBottom(ByVal sender As Object, ByVal e As System.EventArgs)


        If PrivremeniTest Then
            If Not OnTableShowAsPrepare() Then Return
        End If
        CheckForColapsExpandColumns()
        With QueryTableSource
            CubePlayerResultsTableSource.QueryStaticResult.DisplayCellset(CubePlayerResultsTableSource.GridQueryControl, .ImageList16Olap)
        End With


        CubePlayerResultsTableSource.SetTableExtendedTableProperties_SetFixColumnWidth(True)
        CubePlayerResultsTableSource.OnTableShowAsSumsBottom(Nothing, EventArgs.Empty)
        ClearMiniGraph()
    End Sub
    ''' <summary>
    ''' Sums on both axes, without expanding columns first.
    ''' </summary>
    Public Overridable Sub OnTableShowAsSumsBoth(ByVal sender As Object, ByVal e As System.EventArgs)


        If PrivremeniTest Then
            If Not OnTableShowAsPrepare() Then Return
        End If

        With QueryTableSource
            CubePlayerResultsTableSource.QueryStaticResult.DisplayCellset(CubePlayerResultsTableSource.GridQueryControl, .ImageList16Olap)
        End With


        CubePlayerResultsTableSource.SetTableExtendedTableProperties_SetFixColumnWidth(True)
        CubePlayerResultsTableSource.OnTableShowAsSumsBoth(Nothing, EventArgs.Empty)
        ClearMiniGraph()
    End Sub
    ''' <summary>
    ''' When the table's mini-graph is active, it is cleared, the Display of every measure style and
    ''' every measure is dropped, and the panel's measure styles are rebuilt from the measures, so
    ''' mini-graph settings from the previous view do not carry into the new one. Errors are
    ''' swallowed.
    ''' </summary>
    Private Sub ClearMiniGraph()
        Try
            If CubePlayerResultsTableSource.MiniGraph.Active Then

                CubePlayerResultsTableSource.varMiniGraph.Clear()
                For Each MyQueryMeasureStyle As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryMeasureStyle In CubePlayerResultsTableSource.IQueryTableStyle.QueryMeasureStyles
                    MyQueryMeasureStyle.Display = Nothing
                Next

                For Each MyQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In CubePlayerResultsTableSource.QueryStaticResult.QueryMeasures
                    MyQueryMeasure.Display = Nothing
                Next
                CubePlayerResultsTableSource.QueryStaticResult.QueryStaticReportPanel.AddMeasureStyles(CubePlayerResultsTableSource.QueryStaticResult.QueryMeasures)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Percent-of-set view, built with the same steps as the sums-right view.
    ''' </summary>
    Public Overridable Sub OnTableShowAsPercentSet(ByVal sender As Object, ByVal e As System.EventArgs)

        If PrivremeniTest Then
            If Not OnTableShowAsPrepare() Then Return
        End If

        With QueryTableSource
            CubePlayerResultsTableSource.QueryStaticResult.DisplayCellset(CubePlayerResultsTableSource.GridQueryControl, .ImageList16Olap)
        End With

        CubePlayerResultsTableSource.SetTableExtendedTableProperties_SetFixColumnWidth(True)
        CubePlayerResultsTableSource.OnTableShowAsPercentSet(Nothing, EventArgs.Empty)
        ClearMiniGraph()
    End Sub
    ''' <summary>
    ''' Percent-of-series view, built with the same steps as the sums-right view.
    ''' </summary>
    Public Overridable Sub OnTableShowAsPercentSeries(ByVal sender As Object, ByVal e As System.EventArgs)
        If PrivremeniTest Then
            If Not OnTableShowAsPrepare() Then Return
        End If

        With QueryTableSource
            CubePlayerResultsTableSource.QueryStaticResult.DisplayCellset(CubePlayerResultsTableSource.GridQueryControl, .ImageList16Olap)
        End With

        CubePlayerResultsTableSource.SetTableExtendedTableProperties_SetFixColumnWidth(True)
        CubePlayerResultsTableSource.OnTableShowAsPercentSeries(Nothing, EventArgs.Empty)
        ClearMiniGraph()
    End Sub

    ''' <summary>
    ''' Max/min view expands columns before the redraw.
    ''' </summary>
    Public Overridable Sub OnTableShowAsMaxMin(ByVal sender As Object, ByVal e As System.EventArgs)


        If PrivremeniTest Then
            If Not OnTableShowAsPrepare() Then Return
        End If

        CheckForColapsExpandColumns()
        With QueryTableSource
            CubePlayerResultsTableSource.QueryStaticResult.DisplayCellset(CubePlayerResultsTableSource.GridQueryControl, .ImageList16Olap)
        End With

        CubePlayerResultsTableSource.SetTableExtendedTableProperties_SetFixColumnWidth(True)
        CubePlayerResultsTableSource.OnTableShowAsMaxMin(Nothing, EventArgs.Empty)
        ClearMiniGraph()
    End Sub
    ''' <summary>
    ''' Difference view expands columns before the redraw.
    ''' </summary>
    Public Overridable Sub OnTableShowAsDifference(ByVal sender As Object, ByVal e As System.EventArgs)


        If PrivremeniTest Then
            If Not OnTableShowAsPrepare() Then Return
        End If
        CheckForColapsExpandColumns()
        With QueryTableSource
            CubePlayerResultsTableSource.QueryStaticResult.DisplayCellset(CubePlayerResultsTableSource.GridQueryControl, .ImageList16Olap)
        End With

        'Conditional formating
        CubePlayerResultsTableSource.SetTableExtendedTableProperties_SetFixColumnWidth(True)
        CubePlayerResultsTableSource.OnTableShowAsDifference(Nothing, EventArgs.Empty)
        ClearMiniGraph()
    End Sub
    ''' <summary>
    ''' Dissipation-in-set view, without expanding columns first.
    ''' </summary>
    Public Overridable Sub OnTableShowAsDissipationInSet(ByVal sender As Object, ByVal e As System.EventArgs)
        If PrivremeniTest Then
            If Not OnTableShowAsPrepare() Then Return
        End If

        With QueryTableSource
            CubePlayerResultsTableSource.QueryStaticResult.DisplayCellset(CubePlayerResultsTableSource.GridQueryControl, .ImageList16Olap)
        End With

        'Conditional formating
        CubePlayerResultsTableSource.SetTableExtendedTableProperties_SetFixColumnWidth(True)
        CubePlayerResultsTableSource.OnTableShowAsDissipationInSet(Nothing, EventArgs.Empty)
        ClearMiniGraph()
    End Sub
    ''' <summary>
    ''' Average view leaves mini-graph state as it is, since ClearMiniGraph is not called here.
    ''' </summary>
    Public Overridable Sub OnTableShowAsAverage(ByVal sender As Object, ByVal e As System.EventArgs)
        If PrivremeniTest Then
            If Not OnTableShowAsPrepare() Then Return
        End If

        With QueryTableSource
            CubePlayerResultsTableSource.QueryStaticResult.DisplayCellset(CubePlayerResultsTableSource.GridQueryControl, .ImageList16Olap)
        End With

        CubePlayerResultsTableSource.SetTableExtendedTableProperties_SetFixColumnWidth(True)
        CubePlayerResultsTableSource.OnTableShowAsAverage(Nothing, EventArgs.Empty)
    End Sub
    ''' <summary>
    ''' Rank view also leaves mini-graph state untouched and does not expand columns.
    ''' </summary>
    Public Overridable Sub OnTableShowAsRank(ByVal sender As Object, ByVal e As System.EventArgs)
        If PrivremeniTest Then
            If Not OnTableShowAsPrepare() Then Return
        End If

        With QueryTableSource
            CubePlayerResultsTableSource.QueryStaticResult.DisplayCellset(CubePlayerResultsTableSource.GridQueryControl, .ImageList16Olap)
        End With

        CubePlayerResultsTableSource.SetTableExtendedTableProperties_SetFixColumnWidth(True)
        CubePlayerResultsTableSource.OnTableShowAsRank(Nothing, EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' Row numbers are removed before the subtotals are built. The cellset is redrawn first, as for
    ''' the other views: the table draws this view as Normal, which needs a freshly drawn grid.
    ''' </summary>
    Public Overridable Sub OnTableShowNormalSubtotal(ByVal sender As Object, ByVal e As System.EventArgs)
        If CubePlayerResultsTableSource Is Nothing Then Return


        If CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then Return
        If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies Is Nothing Then Return
        If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Return

        If CubePlayerResultsTableSource.QueryStaticResult.DataArray Is Nothing Then Return
        If CubePlayerResultsTableSource.QueryStaticResult.DataArray.Length <= 0 Then Return

        'Remove Row Numbers if have 
        If CubePlayerResultsTableSource.QueryStaticResult.DoIHaveRowNumbers Then
            CubePlayerResultsTableSource.OnMenu_RowNumbersRemove(Nothing, Nothing)
        End If

        CheckForColapsExpandColumns()
        With QueryTableSource
            CubePlayerResultsTableSource.QueryStaticResult.DisplayCellset(CubePlayerResultsTableSource.GridQueryControl, .ImageList16Olap)
        End With
        ' Unlike the other views, column widths are not fixed before the subtotals are applied.
        CubePlayerResultsTableSource.OnTableShowAsSubTotals(Nothing, EventArgs.Empty)

        ClearMiniGraph()
    End Sub

    ''' <summary>
    ''' Overridable hooks with empty bodies here, down to OnMenuTableConnect.
    ''' </summary>
    Public Overridable Sub OnTableShowAsABC()


    End Sub
    Public Overridable Sub OnTableShowAsDistribution()

    End Sub
    Public Overridable Sub OnTableShowAsRangeAnalysis()

        Try

        Catch ex As Exception

        End Try
    End Sub
    Public Overridable Sub OnMenuTableConnect(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
#End Region

    ''' <summary>
    ''' Returns the Tag as IQueryGraphStyle only when it is exactly a QueryStaticReportPanel; any
    ''' other Tag, Nothing, or an error while converting gives Nothing.
    ''' </summary>
    Protected Overridable ReadOnly Property IQueryGraphStyle() As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryGraphStyle
        Get
            Dim Returnable As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryGraphStyle = Nothing
            Try
                If Not Me.Tag Is Nothing Then
                    Select Case True
                        Case Me.Tag.GetType Is GetType(QueryStaticReportPanel)
                            Returnable = Me.Tag
                    End Select
                End If
            Catch ex As Exception

            End Try

            Return Returnable
        End Get

    End Property
    ''' <summary>
    ''' All handlers reach the table source through this; it is Nothing until InitialiseControls()
    ''' has run.
    ''' </summary>
    Public ReadOnly Property CubePlayerResultsTableSource() As CubePlayerStaticReportTableSource
        Get
            Return QueryTableSource
        End Get
    End Property

    Public ReadOnly Property CubePlayerResultsGraph2DSource() As CubePlayerStaticReportGraph2DSource
        Get
            Return QueryGraph2DSource
        End Get
    End Property

    ''' <summary>
    ''' Swapping axes needs row and column hierarchies plus data: the graph check without its
    ''' measure test.
    ''' </summary>
    Public Overridable ReadOnly Property IsTableChangeAxesEnabled() As Boolean
        Get
            If CubePlayerResultsTableSource Is Nothing Then Return False
            If CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then Return False
            If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies Is Nothing Then Return False
            If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Return False
            If CubePlayerResultsTableSource.QueryStaticResult.RowHeirarchies Is Nothing Then Return False
            If CubePlayerResultsTableSource.QueryStaticResult.RowHeirarchies.Count <= 0 Then Return False
            If CubePlayerResultsTableSource.QueryStaticResult.DataArray Is Nothing Then Return False
            If CubePlayerResultsTableSource.QueryStaticResult.DataArray.Length <= 0 Then Return False

            Return True
        End Get

    End Property

    ''' <summary>
    ''' The graph needs the table checks plus at least one numeric measure. Example: measures {text,
    ''' numeric} give True; measures that are all text give False.
    ''' </summary>
    Public Overridable ReadOnly Property IsGraph2DEnabled() As Boolean
        Get
            If CubePlayerResultsTableSource Is Nothing Then Return False
            If CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then Return False

            If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies Is Nothing Then Return False
            If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Return False

            If CubePlayerResultsTableSource.QueryStaticResult.RowHeirarchies Is Nothing Then Return False
            If CubePlayerResultsTableSource.QueryStaticResult.RowHeirarchies.Count <= 0 Then Return False
            If CubePlayerResultsTableSource.QueryStaticResult.DataArray Is Nothing Then Return False
            If CubePlayerResultsTableSource.QueryStaticResult.DataArray.Length <= 0 Then Return False
            If CubePlayerResultsTableSource.QueryStaticResult.QueryMeasures Is Nothing Then Return False
            If CubePlayerResultsTableSource.QueryStaticResult.QueryMeasures.Count <= 0 Then Return False

            For Each myQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In CubePlayerResultsTableSource.QueryStaticResult.QueryMeasures
                If myQueryMeasure.IsNumeric Then Return True
            Next

            Return False
        End Get
    End Property

    ''' <summary>
    ''' The common table check: column hierarchies and data only. The exception, filter, show-as and
    ''' print-preview properties below apply the same tests.
    ''' </summary>
    Public Overridable ReadOnly Property IsTableDisplayEnabled() As Boolean
        Get
            If CubePlayerResultsTableSource Is Nothing Then Return False

            If CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then Return False

            If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies Is Nothing Then Return False
            If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Return False

            If CubePlayerResultsTableSource.QueryStaticResult.DataArray Is Nothing Then Return False
            If CubePlayerResultsTableSource.QueryStaticResult.DataArray.Length <= 0 Then Return False
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Adds the report panel's IsFullViewAvailable to the common table check, and needs a report
    ''' panel on the result.
    ''' </summary>
    Public Overridable ReadOnly Property IsTableFullDisplayEnabled() As Boolean
        Get
            If CubePlayerResultsTableSource Is Nothing Then Return False


            If CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then Return False

            If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies Is Nothing Then Return False
            If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Return False


            If CubePlayerResultsTableSource.QueryStaticResult.DataArray Is Nothing Then Return False
            If CubePlayerResultsTableSource.QueryStaticResult.DataArray.Length <= 0 Then Return False

            If CubePlayerResultsTableSource.QueryStaticResult.QueryStaticReportPanel Is Nothing Then Return False

            If Not CubePlayerResultsTableSource.QueryStaticResult.QueryStaticReportPanel.IsFullViewAvailable Then Return False

            Return True
        End Get
    End Property

    Public Overridable ReadOnly Property IsTableExceptionEnabled() As Boolean
        Get
            If CubePlayerResultsTableSource Is Nothing Then Return False

            If CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then Return False

            If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies Is Nothing Then Return False
            If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Return False

            If CubePlayerResultsTableSource.QueryStaticResult.DataArray Is Nothing Then Return False
            If CubePlayerResultsTableSource.QueryStaticResult.DataArray.Length <= 0 Then Return False
            Return True
        End Get
    End Property

    Public Overridable ReadOnly Property IsTableFilterEnabled() As Boolean
        Get
            If CubePlayerResultsTableSource Is Nothing Then Return False

            If CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then Return False

            If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies Is Nothing Then Return False
            If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Return False

            If CubePlayerResultsTableSource.QueryStaticResult.DataArray Is Nothing Then Return False
            If CubePlayerResultsTableSource.QueryStaticResult.DataArray.Length <= 0 Then Return False
            Return True
        End Get
    End Property

    Public Overridable ReadOnly Property IsTableShowAsEnabled() As Boolean
        Get
            If CubePlayerResultsTableSource Is Nothing Then Return False

            If CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then Return False

            If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies Is Nothing Then Return False
            If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Return False

            If CubePlayerResultsTableSource.QueryStaticResult.DataArray Is Nothing Then Return False
            If CubePlayerResultsTableSource.QueryStaticResult.DataArray.Length <= 0 Then Return False
            Return True
        End Get
    End Property

    Public Overridable ReadOnly Property IsPrintPreviewEnabled() As Boolean
        Get
            If CubePlayerResultsTableSource Is Nothing Then Return False

            If CubePlayerResultsTableSource.QueryStaticResult Is Nothing Then Return False


            If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies Is Nothing Then Return False
            If CubePlayerResultsTableSource.QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Return False

            If CubePlayerResultsTableSource.QueryStaticResult.DataArray Is Nothing Then Return False
            If CubePlayerResultsTableSource.QueryStaticResult.DataArray.Length <= 0 Then Return False


            Return True
        End Get
    End Property

    ''' <summary>
    ''' Print and page setup are enabled exactly when print preview is.
    ''' </summary>
    Public Overridable ReadOnly Property IsPrintEnabled() As Boolean
        Get
            Return IsPrintPreviewEnabled
        End Get
    End Property

    Public Overridable ReadOnly Property IsPageSetupEnabled() As Boolean
        Get
            Return IsPrintPreviewEnabled
        End Get
    End Property


#End Region


#Region "InvokeQuery"
    ''' <summary>
    ''' Public method with an empty body here.
    ''' </summary>
    Public Sub SetTableExtendedTableProperties_Apply_On_CPTS()
    End Sub


    ''' <summary>
    ''' Marks the next graph command as the first after a query, then has the table source run it.
    ''' The flag is set even when there is no table source, and the graph is not refreshed here;
    ''' OnShowGraph2D does that.
    ''' </summary>
    Public Overridable Sub ExecuteQuery(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportPanel)
        mvarIsFirstTimeExecution = True

        If CubePlayerResultsTableSource Is Nothing Then Return
        CubePlayerResultsTableSource.ExecuteQuery(MyItem)
    End Sub

#End Region

#Region "Events - Public"

    Public Overridable Sub OnSave(ByVal MySender As Object, ByVal MyEvent As EventArgs)


    End Sub

    Public Overridable Sub OnUpdateTabMenus()

    End Sub

    ''' <summary>
    ''' Runs the table source's exceptions on the current result.
    ''' </summary>
    Public Overridable Sub OnTableExceptions(ByVal MySender As Object, ByVal MyEvent As EventArgs)
        If CubePlayerResultsTableSource Is Nothing Then Return
        CubePlayerResultsTableSource.ExecuteExceptions()
    End Sub
    ''' <summary>
    ''' These two handlers only check for a table source and then return; subclasses override them.
    ''' </summary>
    Public Overridable Sub OnTableFilter(ByVal MySender As Object, ByVal MyEvent As EventArgs)
        If CubePlayerResultsTableSource Is Nothing Then Return

    End Sub
    Public Overridable Sub OnTableChangeAxes(ByVal MySender As Object, ByVal MyEvent As EventArgs)
        If CubePlayerResultsTableSource Is Nothing Then Return

    End Sub

    ''' <summary>
    ''' Opens a preview tab whose content is a picture of the whole viewer, built by
    ''' GeneratePrintDocumentContentsAsImage. The title is "PP" unless Tag derives from BaseObject.
    ''' The preview's Tag comes from the active document's form, not from this form. On failure only
    ''' the message is shown; the preview form is not closed here.
    ''' </summary>
    Public Overridable Sub OnPrintPicture(ByVal MySender As Object, ByVal MyEvent As EventArgs)
        Dim MyTitle As String = "PP"
        Dim MyForm As GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextPrintSource
        Try
            If GetBaseForm.DockingPanel.ActiveDocument Is Nothing Then Return
            If GetBaseForm.DockingPanel.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return

            MyForm = New GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextPrintSource(AddressOf GeneratePrintDocumentContentsAsImage)

            If Not Me.Tag Is Nothing AndAlso Me.Tag.GetType.IsSubclassOf(GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject)) Then
                MyTitle = CType(Me.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemName
            End If
            If MyTitle.Length > 15 Then
                MyForm.Text = MyTitle.Substring(0, System.Math.Min(15, MyTitle.Length)) & "..."
            Else
                MyForm.Text = MyTitle
            End If

            MyForm.TabText = MyForm.Text
            MyForm.DockAreas = GarroTix.DockingManager.DockAreas.Document
            MyForm.DockPadding.All = 2
            MyForm.CloseButton = True
            MyForm.HideOnClose = False
            MyForm.DockPanel = GetBaseForm.DockingPanel
            MyForm.Tag = GetBaseForm.DockingPanel.ActiveDocument.DockHandler.Form.Tag
            MyForm.PanelPane = PanelPane
            MyForm.DockState = GarroTix.DockingManager.DockState.Document
            MyForm.Show(GetBaseForm.DockingPanel)
            MyForm.DisplayDocument()
        Catch ex As Exception

            If Not ex.InnerException Is Nothing Then
                MessageBox.Show(ex.Message & "--" & ex.InnerException.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Builds a landscape document with a title page followed by one image: a bitmap of
    ''' MainPanelViewer with all its panes, fitted to the page with its aspect ratio kept and
    ''' centred horizontally. The viewer is undocked and sized to the pane less 5 pixels, or to the
    ''' page, before the capture, and its dock style is restored in Finally. EndDoc is inside the
    ''' Try, so it is skipped when an earlier step fails.
    ''' </summary>
    Private Sub GeneratePrintDocumentContentsAsImage(ByVal MyPrintDocument As GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextPrintDocument)

        Dim OldDockStyle As DockStyle = MainPanelViewer.Dock

        Try
            With MyPrintDocument
                .PageLayouts.Default.PageSettings.Landscape = True

                SetDocumentInfo(.DocumentInfo)
                .DefaultUnit = CType(5, C1.C1Preview.UnitTypeEnum)
                .StartDoc()

                If Not Me.Tag Is Nothing Then
                    If Me.Tag.GetType.IsSubclassOf(GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject)) Then
                        .DocumentInfo.Title = CType(Me.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemName
                    End If
                End If
                .GenerateTitlePage(.DocumentInfo.Title)

                OldDockStyle = MainPanelViewer.Dock
                MainPanelViewer.Dock = DockStyle.None

                If Not PanelPane Is Nothing Then
                    MainPanelViewer.Left = PanelPane.Left
                    MainPanelViewer.Top = PanelPane.Top
                    MainPanelViewer.Width = PanelPane.Width - 5
                    MainPanelViewer.Height = PanelPane.Height - 5
                Else
                    MainPanelViewer.Width = CType(.PageLayout.PageSettings.Width.Value, Integer)
                    MainPanelViewer.Height = CType(.PageLayout.PageSettings.Height.Value, Integer)
                End If
                Dim bit As System.Drawing.Bitmap
                ' The bitmap takes its resolution from the viewer's Graphics, which is released
                ' before drawing. A pane 5 pixels wide or smaller gives a zero or negative size,
                ' which the Bitmap constructor rejects, ending in the Catch.
                Using myGraphics As System.Drawing.Graphics = MainPanelViewer.CreateGraphics()
                    bit = New System.Drawing.Bitmap(MainPanelViewer.Width, MainPanelViewer.Height, myGraphics)
                End Using
                MainPanelViewer.DrawToBitmap(bit, New Rectangle(0, 0, MainPanelViewer.Width, MainPanelViewer.Height))

                Dim ia As New C1.C1Preview.ImageAlign
                ia.BestFit = True
                ia.AlignHorz = C1.C1Preview.ImageAlignHorzEnum.Center
                ia.KeepAspectRatio = True

                ' Asks for 100% width and height with BestFit and KeepAspectRatio, so the capture
                ' is scaled to the page rather than stretched.
                .RenderBlockImage(bit, "100%", "100%", ia)


                .EndDoc()
            End With
        Catch ex As Exception

            If Not ex.InnerException Is Nothing Then
                MessageBox.Show(ex.Message & "--" & ex.InnerException.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        Finally
            MainPanelViewer.Dock = OldDockStyle
        End Try

    End Sub
#End Region

#Region "MainFormBase"
    ''' <summary>
    ''' Casts the parent form to MainFormBase: Nothing when there is no parent form, and a cast
    ''' error when the parent is another type. DockingPanel and CompanyName are reached through it.
    ''' </summary>
    Private Function GetBaseForm() As GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase
        Return CType(Me.ParentForm, GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase)
    End Function
#End Region

#Region "Print"

    ''' <summary>
    ''' Fills document metadata: the title from the item name when Tag derives from BaseObject
    ''' (subclasses only, not BaseObject itself), author and creator from the current user name,
    ''' company from the main form, and the current time. The comment is left empty.
    ''' </summary>
    Private Sub SetDocumentInfo(ByVal MyDocInfo As C1.C1Preview.DocumentInfo)
        With MyDocInfo
            If Not Me.Tag Is Nothing Then
                If Me.Tag.GetType.IsSubclassOf(GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject)) Then
                    .Title = CType(Me.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemName
                End If
            End If

            .Author = Environment.UserName
            .Creator = Environment.UserName
            .Comment = ""
            .Company = Me.GetBaseForm.CompanyName
            .CreationTime = Now
        End With
    End Sub
#End Region

#Region "Query results and regions for"
    ''' <summary>
    ''' Empty overridable handlers wired by Handles to the sources' PropertyChanged; an override in
    ''' a subclass receives these events without its own Handles clause.
    ''' </summary>
    Protected Overridable Sub OnQueryResultsTableSource(ByRef MySender As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportBaseSource, ByVal MyProperty As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportBaseSource.PropertyEnum, ByRef MyData As Object) Handles QueryTableSource.PropertyChanged
    End Sub
    Protected Overridable Sub OnQueryGraph2DSource(ByRef MySender As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportBaseSource, ByVal MyProperty As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportBaseSource.PropertyEnum, ByRef MyData As Object) Handles QueryGraph2DSource.PropertyChanged
    End Sub
#End Region

#Region "Override to comply to extended form"
    ''' <summary>
    ''' Export hooks with empty bodies, for extended forms to override.
    ''' </summary>
    Public Overridable Sub OnMenuExportToExcel(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Public Overridable Sub OnMenuExportToPDF(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
#End Region

#Region "ILocalisation"
    ''' <summary>
    ''' Pushes the current language to whichever sources exist; the SelectedLanguage setter calls
    ''' this after a change.
    ''' </summary>
    Public Overridable Sub ResetLocalization() Implements ILocalization.ResetLocalization
        If Not QueryTableSource Is Nothing Then QueryTableSource.SelectedLanguage = SelectedLanguage
        If Not QueryGraph2DSource Is Nothing Then QueryGraph2DSource.SelectedLanguage = SelectedLanguage
    End Sub

    ''' <summary>
    ''' Defaults to 0, so assigning 0 to a fresh form counts as no change and leaves mvarCulture
    ''' Nothing.
    ''' </summary>
    Protected mvarSelectedLanguage As LanguageEnum = 0
    Protected mvarCulture As System.Globalization.CultureInfo
    ''' <summary>
    ''' The setter acts only when the value changes: it picks a culture for values 0 to 4 and then
    ''' calls ResetLocalization. Example: setting 2 selects fr-FR and pushes 2 to both sources; a
    ''' value above 4 keeps the previous culture but still passes the language on.
    ''' </summary>
    Public Overridable Property SelectedLanguage() As LanguageEnum Implements ILocalization.SelectedLanguage
        Get
            Return mvarSelectedLanguage
        End Get
        Set(ByVal Value As LanguageEnum)
            If mvarSelectedLanguage <> Value Then
                mvarSelectedLanguage = Value
                ' The first change creates a culture before the Select, so mvarCulture is set even
                ' for values the Select does not cover.
                If mvarCulture Is Nothing Then
                    mvarCulture = System.Globalization.CultureInfo.CurrentCulture
                    mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                End If

                Select Case mvarSelectedLanguage
                    Case 0
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                    Case 1
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("hr-HR")
                    Case 2
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("fr-FR")
                    Case 4
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("de-DE")
                    Case 3
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("es-ES")
                End Select

                ResetLocalization()
            End If
        End Set
    End Property
#End Region

End Class
End Namespace
