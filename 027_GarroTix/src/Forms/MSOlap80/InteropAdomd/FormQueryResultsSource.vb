' Shows one query's result as a docked document: a results table in a panel of MainPanelViewer,
' with an optional graph panel that is filled from that table. An inheritor calls
' InitialiseControls before any ExecuteQuery overload, because every overload and table command
' goes through QueryTableSource. Each overload sets the first-time flag and most of them record
' the editor that later commands use, then hand the item to the table source. The Is...Enabled
' properties read the table's current cell set and gate the table and graph commands. Printing and
' the language setter read the same two sources.
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.Constants

Namespace Forms.MSOlap80.InteropAdomd

    ''' <summary>
    ''' The results window of one query: a docked document whose table panel holds a
    ''' CubePlayerResultsTableSource, with an optional 2D graph panel beside it. The query
    ''' designer and the viewer's results window inherit it; written from what they
    ''' call, after the static-report window FormQueryStaticReportSingleSource.
    ''' </summary>
    Partial Public Class FormQueryResultsSource
        Inherits GarroTix.DockingManager.DockContent
        Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

        ''' <summary>
        ''' IsGraphPanelPresent finds the graph panel only by this name, so it must differ from
        ''' TABLE_PANEL_NAME, or the table panel alone would count as a graph.
        ''' </summary>
        Protected Const TABLE_PANEL_NAME As String = "TablePanel"
        Protected Const GRAPH_PANEL_NAME As String = "GraphPanel"

        ''' <summary>
        ''' WithEvents lets the Handles clauses of the two PropertyChanged receivers follow
        ''' whichever instance the field holds, so each new graph source made by
        ''' SplitWindowVertically is wired up again.
        ''' </summary>
        Protected WithEvents QueryTableSource As CubePlayerResultsTableSource
        Protected WithEvents QueryGraph2DSource As CubePlayerResultsGraph2DSource

        ''' <summary>
        ''' GraphPanel is Nothing until the first split, and after RemoveSplit it still refers to
        ''' the panel that was taken out of the viewer.
        ''' </summary>
        Protected TablePanel As GarroTix.Controls.SmartPanel.SmartPanel
        Protected GraphPanel As GarroTix.Controls.SmartPanel.SmartPanel

        Protected mvarMenuExportToExcel As System.Windows.Forms.ToolStripMenuItem
        Protected mvarMenuExportToPDF As System.Windows.Forms.ToolStripMenuItem

        ''' <summary>
        ''' mvarCulture stays Nothing until the setter gets a language other than the current one,
        ''' so until then ResetLocalization leaves the resource culture as it is.
        ''' </summary>
        Protected mvarSelectedLanguage As LanguageEnum = LanguageEnum.English
        Protected mvarCulture As System.Globalization.CultureInfo

        ''' <summary>
        ''' Every ExecuteQuery overload sets the first-time flag to True and ExecuteGraph sets it to
        ''' False. mvarIsEditorItem changes only in the editor overload that takes the flag, so
        ''' other runs keep the last value.
        ''' </summary>
        Protected mvarIsFirstTimeExecution As Boolean
        Protected mvarIsEditorItem As Boolean
        Protected mvarCurrentEditor As QueryEditor

        ''' <summary>
        ''' The constructor does not build the table, so QueryTableSource stays Nothing until an
        ''' inheritor calls InitialiseControls.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            InitializeComponent()
        End Sub

#Region " Initialisation "

        ''' <summary>
        ''' Builds the table panel and its results source; inheritors call it from their
        ''' constructor before any query runs.
        ''' </summary>
        Protected Overridable Sub InitialiseControls()
            ' The panel is linked to the viewer and then added to its SmartPanels, which is where
            ' IsGraphPanelPresent and RemoveSplit later search.
            TablePanel = New GarroTix.Controls.SmartPanel.SmartPanel
            TablePanel.SmartPanelViewer = MainPanelViewer
            TablePanel.Name = TABLE_PANEL_NAME
            MainPanelViewer.SmartPanels.Add(TablePanel)

            QueryTableSource = New CubePlayerResultsTableSource
            QueryTableSource.Dock = DockStyle.Fill
            QueryTableSource.ShowHeaders = True
            QueryTableSource.ImageList16 = ImageList16
            QueryTableSource.ImageList16Olap = ImageList16Olap
            QueryTableSource.ImageList16KPI = ImageList16KPI
            QueryTableSource.ImageList32KPI = ImageList32KPI
            QueryTableSource.PreparePopupMenu()
            ' The table starts in the form's language, and ResetLocalization pushes any later
            ' change to it.
            QueryTableSource.SelectedLanguage = SelectedLanguage
            TablePanel.Controls.Add(QueryTableSource)
        End Sub

        ''' <summary>
        ''' Adds the graph panel beside the table and fills it from the current table result.
        ''' </summary>
        Protected Overridable Sub SplitWindowVertically()
            ' Each call adds another panel and a new graph source, so both callers first make sure
            ' no graph panel is present.
            GraphPanel = New GarroTix.Controls.SmartPanel.SmartPanel
            GraphPanel.SmartPanelViewer = MainPanelViewer
            GraphPanel.Name = GRAPH_PANEL_NAME
            MainPanelViewer.SmartPanels.Add(GraphPanel)

            ' IQueryGraphStyle is Nothing unless the Tag has a graph style, and in that case the
            ' graph is built with its default style.
            If IQueryGraphStyle Is Nothing Then
                QueryGraph2DSource = New CubePlayerResultsGraph2DSource
            Else
                QueryGraph2DSource = New CubePlayerResultsGraph2DSource(IQueryGraphStyle)
            End If
            QueryGraph2DSource.Dock = DockStyle.Fill
            QueryGraph2DSource.ShowHeaders = True
            QueryGraph2DSource.ImageList16 = ImageList16
            QueryGraph2DSource.ImageList16Olap = ImageList16Olap
            ' Unlike the table, the graph gets no KPI image lists before its popup menu is
            ' prepared.
            QueryGraph2DSource.PreparePopupMenu()
            QueryGraph2DSource.SelectedLanguage = SelectedLanguage
            GraphPanel.Controls.Add(QueryGraph2DSource)

            ' The table result's first-pass flag is cleared before the graph is run against the
            ' table source, which is passed in itself rather than the query item.
            If QueryTableResult IsNot Nothing Then QueryTableResult.GraphExecutionFirstPass = False
            QueryGraph2DSource.ExecuteQuery(QueryTableSource)
        End Sub

        ''' <summary>
        ''' True while the viewer holds a panel named GRAPH_PANEL_NAME.
        ''' </summary>
        Public Overridable Function IsGraphPanelPresent() As Boolean
            ' The search returns False, and does not throw, when the viewer or its panel list is
            ' missing. String.Equals is an ordinal, case-sensitive match.
            If MainPanelViewer Is Nothing OrElse MainPanelViewer.SmartPanels Is Nothing Then Return False
            For Each mySmartPanel As GarroTix.Controls.SmartPanel.SmartPanel In MainPanelViewer.SmartPanels
                If mySmartPanel.Name.Equals(GRAPH_PANEL_NAME) Then Return True
            Next
            Return False
        End Function

        Protected Overridable Sub RemoveSplit()
            ' Only the panel is removed. QueryGraph2DSource keeps its old instance, which is why
            ' ExecuteGraph and printing also test IsGraphPanelPresent.
            If IsGraphPanelPresent() Then MainPanelViewer.SmartPanels.Remove(GraphPanel)
        End Sub

#End Region

#Region " Query "

        Public Overridable Sub ExecuteQuery(ByRef MyItem As QueryDesigner)
            ' A designer run does not touch mvarCurrentEditor, so CurrentEditor still returns the
            ' editor of an earlier run, or the Tag if there was none.
            mvarIsFirstTimeExecution = True
            QueryTableSource.ExecuteQuery(MyItem)
        End Sub

        ''' <summary>
        ''' MyIsEditorItem marks a window opened on a query editor's own item (IsEditorItem).
        ''' </summary>
        Public Overridable Sub ExecuteQuery(ByRef MyItem As QueryEditor, Optional ByVal MyIsEditorItem As Boolean = False)
            ' OnRefresh passes the stored mvarIsEditorItem back in, so a refresh keeps the window
            ' marked the way it was opened.
            mvarCurrentEditor = MyItem
            mvarIsEditorItem = MyIsEditorItem
            mvarIsFirstTimeExecution = True
            QueryTableSource.ExecuteQuery(MyItem)
        End Sub

        Public Overridable Sub ExecuteQuery(ByRef MyItem As QueryEditor, ByRef MyCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet)
            mvarCurrentEditor = MyItem
            ' This overload takes a cell set that was already produced and leaves mvarIsEditorItem
            ' unchanged.
            mvarIsFirstTimeExecution = True
            QueryTableSource.ExecuteQuery(MyItem, MyCellSet)
        End Sub

        Public Overridable Sub ExecuteQuery(ByRef MyItem As QueryEditor, ByRef MyCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet, ByRef MyParameters As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Parameters)
            mvarCurrentEditor = MyItem
            mvarIsFirstTimeExecution = True
            QueryTableSource.ExecuteQuery(MyItem, MyCellSet, MyParameters)
        End Sub

        ''' <summary>
        ''' A history step's commands write their table operations to the query editor the step belongs to.
        ''' </summary>
        Public Overridable Sub ExecuteQuery(ByRef MyItem As QueryHistory)
            ' TryCast gives Nothing when the step's parent is not a QueryEditor, and CurrentEditor
            ' then falls back to the Tag.
            mvarCurrentEditor = TryCast(MyItem.Parent, QueryEditor)
            mvarIsFirstTimeExecution = True
            QueryTableSource.ExecuteQuery(MyItem)
        End Sub

        ''' <summary>
        ''' A query parameter's own query (FormMain.RunItem), run through its parent's settings; its
        ''' commands write their table operations to that parent query editor.
        ''' </summary>
        Public Overridable Sub ExecuteQuery(ByRef MyItem As QueryParameter)
            mvarCurrentEditor = TryCast(MyItem.Parent, QueryEditor)
            mvarIsFirstTimeExecution = True
            QueryTableSource.ExecuteQuery(MyItem)
        End Sub

        Public Overridable Sub OnRefresh(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            ' A refresh re-runs only from the Tag, and only by the designer, editor or history
            ' overloads. Any other Tag, such as a QueryParameter, leaves the window unchanged, and
            ' a supplied cell set is not reused.
            If TypeOf Tag Is QueryDesigner Then
                ExecuteQuery(CType(Tag, QueryDesigner))
            ElseIf TypeOf Tag Is QueryEditor Then
                ExecuteQuery(CType(Tag, QueryEditor), mvarIsEditorItem)
            ElseIf TypeOf Tag Is QueryHistory Then
                ExecuteQuery(CType(Tag, QueryHistory))
            End If
        End Sub

        Protected Overridable Sub ExecuteGraph()
            ' The flag is cleared even when no graph panel is shown, so after this
            ' IsFirstTimeExecution is False until the next ExecuteQuery.
            mvarIsFirstTimeExecution = False
            If IsGraphPanelPresent() AndAlso Not QueryGraph2DSource Is Nothing Then QueryGraph2DSource.ExecuteQuery(QueryTableSource)
        End Sub

#End Region

#Region " Properties "

        Public ReadOnly Property CubePlayerResultsTableSource() As CubePlayerResultsTableSource
            Get
                Return QueryTableSource
            End Get
        End Property

        Public ReadOnly Property CubePlayerResultsGraph2DSource() As CubePlayerResultsGraph2DSource
            Get
                Return QueryGraph2DSource
            End Get
        End Property

        Protected ReadOnly Property Graph2DSource() As CubePlayerBaseSource
            Get
                Return QueryGraph2DSource
            End Get
        End Property

        Public ReadOnly Property QueryTableResult() As QueryTableResult
            Get
                ' This returns Nothing before InitialiseControls, and every enablement property
                ' below is built on this property.
                If QueryTableSource Is Nothing Then Return Nothing
                Return QueryTableSource.QueryTableResult
            End Get
        End Property

        ''' <summary>
        ''' The graph style of the item shown (a query designer or editor), or Nothing.
        ''' </summary>
        Protected Overridable ReadOnly Property IQueryGraphStyle() As IQueryGraphStyle
            Get
                Return TryCast(Tag, IQueryGraphStyle)
            End Get
        End Property

        ''' <summary>
        ''' The query editor of this window: the one passed to ExecuteQuery (for a history step, the step's query), else the Tag.
        ''' </summary>
        Public ReadOnly Property CurrentEditor() As QueryEditor
            Get
                ' For example, after a history run whose parent is an editor, that editor wins
                ' over a QueryEditor held in Tag.
                If Not mvarCurrentEditor Is Nothing Then Return mvarCurrentEditor
                Return TryCast(Tag, QueryEditor)
            End Get
        End Property

        Public ReadOnly Property IsEditorItem() As Boolean
            Get
                Return mvarIsEditorItem
            End Get
        End Property

        Public ReadOnly Property IsFirstTimeExecution() As Boolean
            Get
                Return mvarIsFirstTimeExecution
            End Get
        End Property

        Private ReadOnly Property HasCellSet() As Boolean
            Get
                ' This is the shared precondition of every table and graph gate: a result must
                ' exist and it must hold a cell set.
                Return Not QueryTableResult Is Nothing AndAlso Not QueryTableResult.CellSet Is Nothing
            End Get
        End Property

        Public Overridable ReadOnly Property IsTableDisplayEnabled() As Boolean
            Get
                ' For example, 2 axes enable display and, in an unmixed table, axis swapping. With
                ' 3 axes display stays on but axis swapping and the graph are off. With 0 axes all
                ' are off.
                Return HasCellSet AndAlso QueryTableResult.CellSet.Axes.Count > 0
            End Get
        End Property

        Public Overridable ReadOnly Property IsTableChangeAxesEnabled() As Boolean
            Get
                Return HasCellSet AndAlso QueryTableResult.CellSet.Axes.Count = 2 AndAlso Not QueryTableResult.IsMixedTable
            End Get
        End Property

        ''' <summary>
        ''' A graph needs one or two axes and at least one numeric measure.
        ''' </summary>
        Public Overridable ReadOnly Property IsGraph2DEnabled() As Boolean
            Get
                If Not HasCellSet Then Return False
                ' Or evaluates both tests, so only a cell set with 1 or 2 axes goes on to the
                ' measure check.
                If QueryTableResult.CellSet.Axes.Count > 2 Or QueryTableResult.CellSet.Axes.Count < 1 Then Return False
                If QueryTableResult.QueryMeasures Is Nothing Then Return False
                ' The first numeric measure decides the result, and an empty measure list gives
                ' False.
                For Each MyMeasure As QueryMeasure In QueryTableResult.QueryMeasures
                    If MyMeasure.IsNumeric Then Return True
                Next
                Return False
            End Get
        End Property

        Public Overridable ReadOnly Property IsEditEnabled() As Boolean
            Get
                ' Editing needs only a result, even one without a cell set.
                Return Not QueryTableResult Is Nothing
            End Get
        End Property

        Public Overridable ReadOnly Property IsTableExceptionEnabled() As Boolean
            Get
                ' Exceptions, filter and show-as all share the display gate. OnTableExceptions and
                ' OnTableFilter themselves check only that the table source exists.
                Return IsTableDisplayEnabled
            End Get
        End Property

        Public Overridable ReadOnly Property IsTableFilterEnabled() As Boolean
            Get
                Return IsTableDisplayEnabled
            End Get
        End Property

        Public Overridable ReadOnly Property IsTableShowAsEnabled() As Boolean
            Get
                Return IsTableDisplayEnabled
            End Get
        End Property

#End Region

#Region " Table commands "

        ''' <summary>
        ''' Runs a show-as command on the table: the normal-plus-subtotal view is left first, and
        ''' its flag is remembered only while the command runs.
        ''' </summary>
        Private Sub RunShowAs(ByVal MyCommand As Action(Of Object, EventArgs))
            ' A trace with the subtotal view on: the view flag becomes False, PreviousView becomes
            ' True, the command runs, and then PreviousView goes back to False. The subtotal view
            ' stays off afterwards.
            If Not IsTableDisplayEnabled Then Exit Sub
            If QueryTableResult.IsNormalPlusSubTotalView Then
                QueryTableResult.IsNormalPlusSubTotalView = False
                QueryTableResult.IsNormalPlusSubTotalView_PreviousView = True
            End If
            MyCommand(Nothing, EventArgs.Empty)
            QueryTableResult.IsNormalPlusSubTotalView_PreviousView = False
        End Sub

        ''' <summary>
        ''' The table's display modes (the main window's Table > Display commands), the table
        ''' marked as only changing its view while it redraws.
        ''' </summary>
        Public Overridable Sub OnTableDisplaySimple(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            ' Each display mode passes the table's own menu handler to RunDisplay, which applies
            ' the display gate and the changed-view flag.
            RunDisplay(AddressOf QueryTableSource.OnMenuTableDisplaySimple)
        End Sub
        Public Overridable Sub OnTableDisplayPartial(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            RunDisplay(AddressOf QueryTableSource.OnMenuTableDisplayPartial)
        End Sub
        Public Overridable Sub OnTableDisplayFull(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            RunDisplay(AddressOf QueryTableSource.OnMenuTableDisplayFull)
        End Sub
        ''' <summary>
        ''' Table > Add Cube Dimensions: the table's dialog adds the chosen dimension and re-runs,
        ''' as the multi-results window's command does.
        ''' </summary>
        Public Overridable Sub OnAddCubeDimensions(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            If Not IsTableDisplayEnabled Then Exit Sub
            ' Adding a dimension also needs a cell set with at least one axis. Calling the table's
            ' handler directly skips the IsItChangedView flag.
            QueryTableSource.AddDimension(Nothing, EventArgs.Empty)
        End Sub
        Private Sub RunDisplay(ByVal MyCommand As Action(Of Object, EventArgs))
            If Not IsTableDisplayEnabled Then Exit Sub
            ' IsItChangedView is True only while the command runs and is reset afterwards, so
            ' later runs are not treated as view changes.
            QueryTableSource.IsItChangedView = True
            MyCommand(Nothing, EventArgs.Empty)
            QueryTableSource.IsItChangedView = False
        End Sub

        Public Overridable Sub OnTableShowAsNormal(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            ' The show-as commands go through RunShowAs, so running any of them leaves the
            ' normal-plus-subtotal view.
            RunShowAs(AddressOf QueryTableSource.OnMenuTableResultsDisplayQueryResults)
        End Sub
        Public Overridable Sub OnTableShowAsSumsRight(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            RunShowAs(AddressOf QueryTableSource.OnMenuTableResultsDisplaySumsRight)
        End Sub
        Public Overridable Sub OnTableShowAsSumsBottom(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            RunShowAs(AddressOf QueryTableSource.OnMenuTableResultsDisplaySumsBottom)
        End Sub
        Public Overridable Sub OnTableShowAsSumsBoth(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            RunShowAs(AddressOf QueryTableSource.OnMenuTableResultsDisplaySumsBoth)
        End Sub
        Public Overridable Sub OnTableShowAsPercentSet(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            RunShowAs(AddressOf QueryTableSource.OnMenuTableResultsDisplayPercentSet)
        End Sub
        Public Overridable Sub OnTableShowAsPercentSeries(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            RunShowAs(AddressOf QueryTableSource.OnMenuTableResultsDisplayPercentSeries)
        End Sub
        Public Overridable Sub OnTableShowAsMaxMin(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            RunShowAs(AddressOf QueryTableSource.OnMenuTableResultsDisplayMaxMin)
        End Sub
        Public Overridable Sub OnTableShowAsDifference(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            RunShowAs(AddressOf QueryTableSource.OnMenuTableResultsDisplayDifference)
        End Sub
        Public Overridable Sub OnTableShowAsAverage(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            RunShowAs(AddressOf QueryTableSource.OnMenuTableResultsDisplayAverage)
        End Sub
        Public Overridable Sub OnTableShowAsRank(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            RunShowAs(AddressOf QueryTableSource.OnMenuTableResultsDisplayRank)
        End Sub
        Public Overridable Sub OnTableShowAsDissipationInSet(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            ' Dissipation is called directly rather than through RunShowAs, so an active subtotal
            ' view flag is left as it is.
            If Not IsTableDisplayEnabled Then Exit Sub
            QueryTableSource.OnMenuTableResultsDisplayDissipationInSet(Nothing, EventArgs.Empty)
        End Sub
        Public Overridable Sub OnTableShowAsNormalSubtotal(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            If Not IsTableDisplayEnabled Then Exit Sub
            ' The view flag is set before the command runs, so the table sees the subtotal view,
            ' and PreviousView is then cleared the way RunShowAs clears it.
            QueryTableResult.IsNormalPlusSubTotalView = True
            QueryTableSource.OnMenuTableResultsDisplayNormalSubTotal(Nothing, EventArgs.Empty)
            QueryTableResult.IsNormalPlusSubTotalView_PreviousView = False
        End Sub

        Public Overridable Sub OnTableShowAsABC()
        End Sub
        Public Overridable Sub OnTableShowAsDistribution()
        End Sub
        Public Overridable Sub OnTableShowAsRangeAnalysis()
        End Sub

        Public Overridable Sub OnTableOrganizeMembers()
            ' These commands check only that the table exists, not any Is...Enabled property.
            If QueryTableSource Is Nothing Then Exit Sub
            QueryTableSource.OnOrganizeMembers(Nothing, EventArgs.Empty)
        End Sub
        Public Overridable Sub OnTableExceptions(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            If QueryTableSource Is Nothing Then Exit Sub
            QueryTableSource.OnMenuTableDefineExceptions(Nothing, EventArgs.Empty)
        End Sub
        Public Overridable Sub OnTableFilter(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            If QueryTableSource Is Nothing Then Exit Sub
            QueryTableSource.OnFilterMemberMoreOptions(Nothing, EventArgs.Empty)
        End Sub
        Public Overridable Sub OnTableEnumerateBoth()
            If QueryTableSource Is Nothing Then Exit Sub
            QueryTableSource.OnEnumerateBoth()
        End Sub
        Public Overridable Sub OnTableEnumerateRow()
            If QueryTableSource Is Nothing Then Exit Sub
            QueryTableSource.OnEnumerateRow()
        End Sub
        Public Overridable Sub OnTableEnumerateColumn()
            If QueryTableSource Is Nothing Then Exit Sub
            QueryTableSource.OnEnumerateColumn()
        End Sub
        Public Overridable Sub OnTableChangeAxes(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            If QueryTableSource Is Nothing Then Exit Sub
            QueryTableSource.OnMenuTableChangeAxis(Nothing, EventArgs.Empty)
        End Sub

#End Region

#Region " Graph, window and export commands "

        ''' <summary>
        ''' Toggles the graph panel: added when the result can be drawn, removed when present.
        ''' </summary>
        Public Overridable Sub OnShowGraph2D(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            ' IsGraph2DEnabled is checked only when the panel is added, so a shown graph can
            ' always be removed even after the result can no longer be drawn.
            If IsGraphPanelPresent() Then
                RemoveSplit()
            ElseIf IsGraph2DEnabled Then
                SplitWindowVertically()
            End If
        End Sub

        ''' <summary>
        ''' Shows the graph panel on opening, when the item asks for it and the result allows it.
        ''' </summary>
        Public Overridable Sub OnShowGraph2D_Init(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            ' Unlike OnShowGraph2D, this never removes a panel, so a graph already shown stays.
            If Not IsGraphPanelPresent() AndAlso IsGraph2DEnabled Then SplitWindowVertically()
        End Sub

        Public Overridable Sub OnUpdateTabMenus()
        End Sub

        Public Overridable Sub OnSave(ByVal MySender As Object, ByVal MyEvent As EventArgs)
        End Sub

        Public Overridable Sub OnSaveAsStaticReport()
        End Sub

        Public Overridable Sub SetCaption_Ctrl()
        End Sub

        Protected Overridable Sub CreateNewWindow()
        End Sub

        Public Overridable Sub OnMenuMenuNewWindow(ByVal sender As Object, ByVal e As EventArgs)
            ' The new window is made by the overridable CreateNewWindow.
            CreateNewWindow()
        End Sub

        Public Overridable Sub OnMenuAddtoDocumentGenerator(ByVal sender As Object, ByVal e As EventArgs)
        End Sub

        Public Overridable Sub OnMenuAddToStaticReport(ByVal sender As Object, ByVal e As EventArgs)
            ' The menu handler forwards to the overridable AddtoStaticReportGenerator.
            AddtoStaticReportGenerator()
        End Sub

        ''' <summary>
        ''' Adds the result shown to the static report generator; a window that can do so overrides it.
        ''' </summary>
        Protected Overridable Sub AddtoStaticReportGenerator()
        End Sub

        Public Overridable Sub OnMenuExportToExcel(ByVal sender As Object, ByVal e As EventArgs)
        End Sub

        Public Overridable Sub OnMenuExportToPDF(ByVal sender As Object, ByVal e As EventArgs)
        End Sub

        ''' <summary>
        ''' Print Preview (and Page Setup): a print preview document of the result beside this
        ''' window, as the static report window opens its own.
        ''' </summary>
        Public Overridable Sub OnPrintSetup(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            ' MyForm is declared outside Try so that the Catch can close a preview that has been
            ' created but failed while it was shown or filled.
            Dim MyForm As QueryContextPrintSource = Nothing
            Try
                ' The preview is given GeneratePrintDocumentContents as a callback, so its pages
                ' are built from this window's grid and graph. Copying Tag gives it the same title
                ' source.
                MyForm = New QueryContextPrintSource(AddressOf GeneratePrintDocumentContents)
                MyForm.Text = TabText
                MyForm.TabText = TabText
                MyForm.DockAreas = GarroTix.DockingManager.DockAreas.Document
                MyForm.CloseButton = True
                MyForm.HideOnClose = False
                MyForm.Tag = Tag
                MyForm.Show(DockPanel)
                MyForm.DisplayDocument()
            Catch ex As Exception
                If Not MyForm Is Nothing Then MyForm.Close()
                MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Print and Print Document: the result's pages sent to the printer.
        ''' </summary>
        Public Overridable Sub OnPrint(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            Try
                ' A new document is built on each print and sent with the printer settings of its
                ' own page layout. Any failure is reported with the localized printing-error text.
                Dim MyPrintDocument As New QueryContextPrintDocument
                GeneratePrintDocumentContents(MyPrintDocument)
                MyPrintDocument.Print(MyPrintDocument.PageLayout.PageSettings.ToPageSettings.PrinterSettings, True)
            Catch ex As Exception
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_UNKNOWN & " " & ex.Message, My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_MESSAGE_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        ''' <summary>
        ''' The title page, the table as shown and, when the graph panel is shown, the graph on a
        ''' page of its own.
        ''' </summary>
        Protected Overridable Sub GeneratePrintDocumentContents(ByVal MyPrintDocument As QueryContextPrintDocument)
            With MyPrintDocument
                ' The title comes from ItemName only when the Tag is a Solutions BaseObject.
                ' Otherwise DocumentInfo.Title keeps its existing value.
                If TypeOf Tag Is GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject Then .DocumentInfo.Title = CType(Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemName
                ' Content is inserted between StartDoc and EndDoc, and the title page comes first.
                .StartDoc()
                .GenerateTitlePage(.DocumentInfo.Title)
                .InsertC1FlexGrid(QueryTableSource.GridQueryControl)
                ' The chart is printed, on a new page, only while the graph panel is shown, so a
                ' graph source kept after RemoveSplit is not printed.
                If IsGraphPanelPresent() AndAlso Not QueryGraph2DSource Is Nothing Then
                    .NewPage()
                    .InsertC1Chart2D(CType(QueryGraph2DSource.Chart2DControl, C1.Win.C1Chart.C1Chart))
                End If
                .EndDoc()
            End With
        End Sub

        ''' <summary>
        ''' Cancels a running query and closes the window.
        ''' </summary>
        Public Overridable Sub OnClose(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            ' A busy asynchronous table query is cancelled before the window closes. The null
            ' checks let a window that never ran a query close as well.
            If Not QueryTableSource Is Nothing AndAlso Not QueryTableSource.CPAsynQuery Is Nothing AndAlso QueryTableSource.CPAsynQuery.IsBusy Then
                QueryTableSource.CancelQuery()
            End If
            Close()
        End Sub

        ''' <summary>
        ''' These are overridable receivers of the two sources' PropertyChanged events, and the
        ''' Handles clauses bind them to the current field instances.
        ''' </summary>
        Protected Overridable Sub OnQueryResultsTableSource(ByRef MySender As CubePlayerBaseSource, ByVal MyProperty As CubePlayerBaseSource.PropertyEnum, ByRef MyData As Object) Handles QueryTableSource.PropertyChanged
        End Sub

        Protected Overridable Sub OnQueryResultsGraph2DSource(ByRef MySender As CubePlayerBaseSource, ByVal MyProperty As CubePlayerBaseSource.PropertyEnum, ByRef MyData As Object) Handles QueryGraph2DSource.PropertyChanged
        End Sub

#End Region

#Region " Localization "

        Public Overridable Sub ResetLocalization() Implements ILocalization.ResetLocalization
            ' The resource culture is changed only once a culture has been chosen. Sources not yet
            ' created are skipped, and InitialiseControls and SplitWindowVertically copy the
            ' language when they create them.
            If Not mvarCulture Is Nothing Then My.Resources.CubePlayerLocalization.Culture = mvarCulture
            If Not QueryTableSource Is Nothing Then QueryTableSource.SelectedLanguage = SelectedLanguage
            If Not QueryGraph2DSource Is Nothing Then QueryGraph2DSource.SelectedLanguage = SelectedLanguage
        End Sub

        Public Overridable Property SelectedLanguage() As LanguageEnum Implements ILocalization.SelectedLanguage
            Get
                Return mvarSelectedLanguage
            End Get
            Set(ByVal value As LanguageEnum)
                ' Setting the same language returns early without resetting anything. For example,
                ' setting German creates de-DE, applies it to the resources and passes the
                ' language to both sources.
                If mvarSelectedLanguage = value Then Exit Property
                mvarSelectedLanguage = value
                Select Case value
                    Case LanguageEnum.Croatian : mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("hr-HR")
                    Case LanguageEnum.French : mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("fr-FR")
                    Case LanguageEnum.German : mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("de-DE")
                    Case LanguageEnum.Spanish : mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("es-ES")
                    Case Else : mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                End Select
                ResetLocalization()
            End Set
        End Property

#End Region

    End Class

End Namespace
