' The designer as a document of the main window: the query and connection of its designer item
' (FormMain.ActiveDocument), its save commands, its notes, mail file, new windows and the table
' caption.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryDesignerSource

    Public Sub New(ByRef MyQueryDesigner As QueryDesigner)
        MyBase.New(MyQueryDesigner)
        InitializeComponent()
        TabPageContextMenuStrip = TabPagePopupMenu
        ' The designer's lists and dimension browser are built with the main window's pictures.
        ImageList16 = FormMain.MainForm.ImageList16
        ImageList16Olap = FormMain.MainForm.ImageList16Olap
        InitialiseControls()
        ' Auto Run starts as the designer item keeps it.
        mvarIsAutoExecution = MyQueryDesigner.IsAutoExecution
    End Sub

    ''' <summary>
    ''' Auto Run is kept by the designer item too, so its file (which Save Workspace copies) holds it.
    ''' </summary>
    Public Overrides Property IsAutoExecution() As Boolean
        Get
            Return MyBase.IsAutoExecution
        End Get
        Set(ByVal value As Boolean)
            MyBase.IsAutoExecution = value
            If Not Me.QueryDesigner Is Nothing Then Me.QueryDesigner.IsAutoExecution = value
        End Set
    End Property

    Public Shadows Property LastTab() As String Implements GarroTix.Utility.Documents.ISavableDocument.LastTab
        Get
            Return MyBase.LastTab
        End Get
        Set(ByVal value As String)
            MyBase.LastTab = value
        End Set
    End Property

    Public Property MultidimensionalExpression() As String Implements GarroTix.Utility.Documents.ISavableDocument.MultidimensionalExpression
        Get
            If Me.QueryDesigner Is Nothing Then Return ""
            Return Me.QueryDesigner.MdxCommand
        End Get
        Set(ByVal value As String)
            ' The designer builds its query from its data sources, as the MDX editor's document.
            Throw New Exception("set_MultidimensionalExpression() is not implemented")
        End Set
    End Property

    Public ReadOnly Property ServerName() As String Implements GarroTix.Utility.Documents.ISavableDocument.ServerName
        Get
            If Me.QueryDesigner Is Nothing Then Return ""
            Return Me.QueryDesigner.ServerName
        End Get
    End Property

    Public ReadOnly Property DatabaseName() As String Implements GarroTix.Utility.Documents.ISavableDocument.DatabaseName
        Get
            If Me.QueryDesigner Is Nothing Then Return ""
            Return Me.QueryDesigner.DatabaseName
        End Get
    End Property

    Public ReadOnly Property CubeName() As String Implements GarroTix.Utility.Documents.ISavableDocument.CubeName
        Get
            If Me.QueryDesigner Is Nothing Then Return ""
            Return Me.QueryDesigner.CubeName
        End Get
    End Property

    ''' <summary>
    ''' Saves the designer item to its own file with its parameters and histories.
    ''' </summary>
    Public Overrides Sub OnSave(ByVal MySender As Object, ByVal MyEvent As EventArgs) Implements GarroTix.Utility.Documents.ISavableDocument.OnSave
        If Me.QueryDesigner Is Nothing Then Exit Sub
        Try
            Me.QueryDesigner.Save(Me.QueryDesigner.ItemFile, True, True)
        Catch ex As Exception
            GarroTix.Utility.Ostalo.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The main form's save commands: Excel buttons (MiniGraph) export the table, report server
    ''' buttons (RDL) publish to Reporting Services, Report adds a static report of the result and
    ''' MDox saves the designer. Other types return False.
    ''' </summary>
    Public Function Save(ByVal type As GarroTix.Utility.Management.DocumentType) As Boolean Implements GarroTix.Utility.Documents.ISavableDocument.Save
        Select Case type
            Case GarroTix.Utility.Management.DocumentType.MiniGraph, GarroTix.Utility.Management.DocumentType.ExportExcel, GarroTix.Utility.Management.DocumentType.XLSX
                OnMenuExportToExcel(Nothing, EventArgs.Empty)
            Case GarroTix.Utility.Management.DocumentType.RDL
                OnExportToReportingServices()
            Case GarroTix.Utility.Management.DocumentType.Report
                AddtoStaticReportGenerator()
            Case GarroTix.Utility.Management.DocumentType.MDox
                OnSave(Nothing, EventArgs.Empty)
            Case Else
                Return False
        End Select
        Return True
    End Function

    ''' <summary>The result table as shown, in the Excel file the user names.</summary>
    Public Overrides Sub OnMenuExportToExcel(ByVal sender As Object, ByVal e As EventArgs)
        If Me.QueryDesigner Is Nothing OrElse Not IsTableDisplayEnabled Then Exit Sub
        StaticReportSourceCommon.ExportToExcel(Me, Me.QueryDesigner.ItemName, {Me.QueryDesigner.ItemName}, {CubePlayerResultsTableSource.GridQueryControl})
    End Sub

    ''' <summary>
    ''' Shows the notes of the result table, as the dashboard does for its panel.
    ''' </summary>
    Public Sub OnNotes(ByVal sender As Object, ByVal e As EventArgs)
        If CubePlayerResultsTableSource Is Nothing Then Exit Sub
        CubePlayerResultsTableSource.OnShowNotes(sender, e)
    End Sub

    Friend Function GetMailFile(ByRef MyItemName As String) As String
        Return FormQueryResultsSource.GetMailItemFile(Me.QueryDesigner, MyItemName)
    End Function

    Public Sub OnMenuNewWindow(ByVal sender As Object, ByVal e As EventArgs)
        OnMenuMenuNewWindow(sender, e)
    End Sub

    ''' <summary>
    ''' A new designer window on the same designer item, docked beside this one.
    ''' </summary>
    Protected Overrides Sub CreateNewWindow()
        If Me.QueryDesigner Is Nothing Then Exit Sub
        Dim MyForm As New FormQueryDesignerSource(Me.QueryDesigner)
        MyForm.Text = Me.Text
        MyForm.TabText = Me.TabText
        MyForm.Icon = Me.Icon
        MyForm.DockAreas = GarroTix.DockingManager.DockAreas.Document
        MyForm.Tag = Me.QueryDesigner
        MyForm.Show(FormMain.MainForm.DockingManager)
    End Sub

    ''' <summary>
    ''' The table caption lists the user-defined filters of the result, or (***) for a WHERE clause
    ''' without them, as in the results window.
    ''' </summary>
    Public Sub SetCaption()
        If CubePlayerResultsTableSource Is Nothing OrElse QueryTableResult Is Nothing Then Exit Sub
        Dim MyResult As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult = CType(QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult)
        Dim MyFilters As String = ""
        If Not MyResult.QueryTableFilters Is Nothing Then
            For Each MyFilter As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableFilter In MyResult.QueryTableFilters
                If Not MyFilter.IsUserDefined Then Continue For
                If MyFilters <> "" Then MyFilters += ", "
                MyFilters += MyFilter.Caption
            Next
        End If
        If MyFilters = "" AndAlso MyResult.WhereClause <> "" Then MyFilters = "***"
        CubePlayerResultsTableSource.Caption = My.Resources.CubePlayerLocalization.Z00035_TABLE
        If MyFilters <> "" Then CubePlayerResultsTableSource.Caption += " (" + MyFilters + ")"
    End Sub

    Private Sub CreateExceptionEditor(ByVal MyMdx As String, Optional ByVal MySuffix As String = "")
        FormQueryResultsSource.CreateItemEditor(Me, Me.QueryDesigner, MyMdx, MySuffix)
    End Sub

    ''' <summary>
    ''' A query editor on the measure or set definition the table hands over, as the exception
    ''' editors are made.
    ''' </summary>
    Private Sub CreateQueryEditor(ByVal MyMdx As String, ByVal MyIsSet As Boolean)
        FormQueryResultsSource.CreateItemEditor(Me, Me.QueryDesigner, MyMdx, "")
    End Sub

    ''' <summary>
    ''' Document Generator > Dynamic: the designer's query goes to the document generator as a query
    ''' editor of the generator's solution, as a dashboard's panel goes.
    ''' </summary>
    Public Overrides Sub OnMenuAddtoDocumentGenerator(ByVal sender As Object, ByVal e As EventArgs)
        Dim MyGenerator As DocumentGenerator = FormMain.MainForm.DCWorkspaceExplorer.DocumentGeneratorControl
        If Me.QueryDesigner Is Nothing OrElse MultidimensionalExpression = "" OrElse MyGenerator.Solution Is Nothing Then Exit Sub
        Dim MyEditor As QueryEditor = FormQueryResultsSource.CreateItemEditor(Me, Me.QueryDesigner, MultidimensionalExpression, "", MyGenerator.Solution)
        If Not MyEditor Is Nothing Then MyGenerator.AddDocument(MyEditor)
    End Sub

    Private Sub MenuNewWindowQuery_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuNewWindowQuery.Click
        If Me.QueryDesigner Is Nothing Then Exit Sub
        FormMain.MainForm.RunItem(Me.QueryDesigner)
    End Sub

    ''' <summary>
    ''' A dashboard with a panel of this designer's query, as the exception dashboards are made.
    ''' </summary>
    Private Sub MenuNewDashboard_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuNewDashboard.Click
        If Me.QueryDesigner Is Nothing OrElse MultidimensionalExpression = "" Then Exit Sub
        Dim MyMdxs As New GarroTix.Strings.StringCollection
        MyMdxs.Add(MultidimensionalExpression)
        FormMain.MainForm.CreateExceptionDashboard(Me.QueryDesigner, MyMdxs)
    End Sub

    ''' <summary>
    ''' Puts the graph beside the table or under it, in turn.
    ''' </summary>
    Private Sub MenuChangeOrientation_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuChangeOrientation.Click
        If MainPanelViewer.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.Horizontal Then
            MainPanelViewer.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.Vertical
        Else
            MainPanelViewer.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.Horizontal
        End If
    End Sub

    ''' <summary>
    ''' The graph panel shown or removed: the graph commands follow it, as in the results window.
    ''' </summary>
    Public Overrides Sub OnShowGraph2D(ByVal MySender As Object, ByVal MyEvent As EventArgs)
        MyBase.OnShowGraph2D(MySender, MyEvent)
        If FormMain.MainForm.IsTabChecking = False Then
            FormMain.MainForm.InitialiseMenuState()
            FormMain.MainForm.InitialiseGeneralToolbar()
            FormMain.MainForm.InitialiseApplicationToolbar()
        End If
    End Sub

End Class
End Namespace
