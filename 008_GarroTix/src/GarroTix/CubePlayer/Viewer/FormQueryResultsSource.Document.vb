' The results window as a document of the main window: how it is opened on a query item, the
' query and connection it shows (FormMain.ActiveDocument), its save commands, and its notes and
' mail files.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryResultsSource

    Public Sub New(ByVal MyItem As QueryDesigner)
        MyBase.New()
        InitialiseDocument(MyItem)
    End Sub

    Public Sub New(ByVal MyItem As QueryEditor)
        MyBase.New()
        InitialiseDocument(MyItem)
    End Sub

    Public Sub New(ByVal MyItem As QueryHistory)
        MyBase.New()
        InitialiseDocument(MyItem)
    End Sub

    Public Sub New(ByVal MyItem As QueryParameter)
        MyBase.New()
        InitialiseDocument(MyItem)
    End Sub

    ''' <summary>
    ''' The item is the Tag until the caller sets it; the table panel is built before any query runs.
    ''' </summary>
    Private Sub InitialiseDocument(ByVal MyItem As Object)
        Tag = MyItem
        ' The table's header and KPI pictures are the main window's, handed on by InitialiseControls.
        ImageList16 = FormMain.MainForm.ImageList16
        ImageList16Olap = FormMain.MainForm.ImageList16Olap
        ImageList16KPI = FormMain.MainForm.ImageList16KPI
        ImageList32KPI = FormMain.MainForm.ImageList32KPI
        InitialiseControls()
    End Sub

    Private mvarDocumentLastTab As String = "RTTable"

    Public Property LastTab() As String Implements GarroTix.Utility.Documents.ISavableDocument.LastTab
        Get
            Return mvarDocumentLastTab
        End Get
        Set(ByVal value As String)
            mvarDocumentLastTab = value
        End Set
    End Property

    Public Property MultidimensionalExpression() As String Implements GarroTix.Utility.Documents.ISavableDocument.MultidimensionalExpression
        Get
            If QueryTableResult Is Nothing Then Return ""
            Return QueryTableResult.SourceMdx
        End Get
        Set(ByVal value As String)
            ' The query comes from the item the window runs, as in the MDX editor's document.
            Throw New Exception("set_MultidimensionalExpression() is not implemented")
        End Set
    End Property

    Public ReadOnly Property ServerName() As String Implements GarroTix.Utility.Documents.ISavableDocument.ServerName
        Get
            If QueryTableResult Is Nothing OrElse QueryTableResult.SelectedCube Is Nothing Then Return ""
            Return QueryTableResult.SelectedCube.Server.NetworkName
        End Get
    End Property

    Public ReadOnly Property DatabaseName() As String Implements GarroTix.Utility.Documents.ISavableDocument.DatabaseName
        Get
            If QueryTableResult Is Nothing OrElse QueryTableResult.SelectedCube Is Nothing Then Return ""
            Return QueryTableResult.SelectedCube.Database.Name
        End Get
    End Property

    Public ReadOnly Property CubeName() As String Implements GarroTix.Utility.Documents.ISavableDocument.CubeName
        Get
            If QueryTableResult Is Nothing OrElse QueryTableResult.SelectedCube Is Nothing Then Return ""
            Return QueryTableResult.SelectedCube.Name
        End Get
    End Property

    ''' <summary>
    ''' Saves the query item the window runs to its own file: a designer or editor with its
    ''' parameters and histories, a history into its parent's document.
    ''' </summary>
    Public Overrides Sub OnSave(ByVal MySender As Object, ByVal MyEvent As EventArgs) Implements GarroTix.Utility.Documents.ISavableDocument.OnSave
        Try
            If TypeOf Tag Is QueryBase Then
                CType(Tag, QueryBase).Save(CType(Tag, QueryBase).ItemFile, True, True)
            ElseIf TypeOf Tag Is QueryHistory Then
                CType(Tag, QueryHistory).SaveDocument()
            End If
        Catch ex As Exception
            GarroTix.Utility.Ostalo.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The main form's save commands: Excel buttons (MiniGraph) export the grid, Report saves a
    ''' static report and MDox saves the item. Other types return False.
    ''' </summary>
    Public Function Save(ByVal type As GarroTix.Utility.Management.DocumentType) As Boolean Implements GarroTix.Utility.Documents.ISavableDocument.Save
        Select Case type
            Case GarroTix.Utility.Management.DocumentType.MiniGraph, GarroTix.Utility.Management.DocumentType.ExportExcel, GarroTix.Utility.Management.DocumentType.XLSX
                OnMenuExportToExcel(Nothing, EventArgs.Empty)
            Case GarroTix.Utility.Management.DocumentType.Report
                OnSaveAsStaticReport()
            Case GarroTix.Utility.Management.DocumentType.MDox
                OnSave(Nothing, EventArgs.Empty)
            Case Else
                Return False
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Shows the notes of the result table, as the dashboard does for its panel.
    ''' </summary>
    Public Sub OnNotes(ByVal sender As Object, ByVal e As EventArgs)
        If CubePlayerResultsTableSource Is Nothing Then Exit Sub
        CubePlayerResultsTableSource.OnShowNotes(sender, e)
    End Sub

    ''' <summary>
    ''' Writes the query item into a new folder under the mail directory and returns the file's full
    ''' path; MyItemName receives the item's name. Returns "" without a designer or editor item or
    ''' when writing fails.
    ''' </summary>
    Friend Function GetMailFile(ByRef MyItemName As String) As String
        Return GetMailItemFile(Tag, MyItemName)
    End Function

    Friend Shared Function GetMailItemFile(ByVal MyItem As Object, ByRef MyItemName As String) As String
        Try
            If Not TypeOf MyItem Is QueryBase Then Return ""
            Dim MyQuery As QueryBase = CType(MyItem, QueryBase)
            MyItemName = MyQuery.ItemName
            Dim MyDirectory As String = FormMain.MainForm.DCWorkspaceExplorer.MailDirectory.FullName & "\" & GarroTix.Strings.GuidHelper.GetGUID(False, True)
            IO.Directory.CreateDirectory(MyDirectory)
            Dim MyFileName As String = MyDirectory & "\" & MyItemName & IO.Path.GetExtension(MyQuery.ItemFile)
            MyQuery.Save(MyFileName, True, True)
            Return MyFileName
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Ctrl+N: a new window, as the New Window command.
    ''' </summary>
    Private Sub OnControlKey(ByVal MyNewWindow As Boolean)
        If MyNewWindow Then CreateNewWindow()
    End Sub

    ''' <summary>
    ''' The item of this window runs again in a results window of its own.
    ''' </summary>
    Protected Overrides Sub CreateNewWindow()
        If TypeOf Tag Is QueryDesigner Then
            FormMain.MainForm.RunItem(CType(Tag, QueryDesigner))
        ElseIf TypeOf Tag Is QueryEditor Then
            FormMain.MainForm.RunItem(CType(Tag, QueryEditor))
        ElseIf TypeOf Tag Is QueryHistory Then
            FormMain.MainForm.RunItem(CType(Tag, QueryHistory))
        End If
    End Sub

    Private Sub CreateExceptionEditor(ByVal MyMdx As String, Optional ByVal MySuffix As String = "")
        CreateItemEditor(Me, Tag, MyMdx, MySuffix)
    End Sub

    ''' <summary>
    ''' The exception query the table hands over opens in a results window of its own, through an
    ''' editor of the item's solution named as the summary or the exception of the item.
    ''' </summary>
    Private Sub CreateNewWindowByControlKey(ByVal MyMdx As String, ByVal MyIsSummary As Boolean)
        CreateItemEditor(Me, Tag, MyMdx, If(MyIsSummary, ".Summary", ".Exception"))
    End Sub

    ''' <summary>
    ''' Writes a query editor holding MyMdx and the server, database and cube of the form's result
    ''' into the Editors folder of the item's solution, named after the item and MySuffix, registers
    ''' it with the solution, copies the item's settings into it and runs it in a results window of
    ''' its own. Given MyGeneratorSolution, the editor is written there instead and returned without
    ''' being run (the document generator lists it). Nothing happens without an item of a solution, a
    ''' result, or a writable folder.
    ''' </summary>
    Friend Shared Function CreateItemEditor(ByVal MyForm As GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource, ByVal MyItem As Object, ByVal MyMdx As String, ByVal MySuffix As String, Optional ByVal MyGeneratorSolution As Solution = Nothing) As QueryEditor
        Dim MySolution As Solution = Nothing
        Dim MyName As String = ""
        If TypeOf MyItem Is QueryBase Then
            MySolution = CType(MyItem, QueryBase).Solution
            MyName = CType(MyItem, QueryBase).ItemName
        ElseIf TypeOf MyItem Is QueryHistory Then
            MySolution = CType(MyItem, QueryHistory).Solution
            MyName = CType(MyItem, QueryHistory).ItemName
        End If
        If Not MyGeneratorSolution Is Nothing Then MySolution = MyGeneratorSolution
        If MySolution Is Nothing OrElse MyForm.QueryTableResult Is Nothing OrElse MyForm.QueryTableResult.SelectedCube Is Nothing Then Return Nothing
        If MyName = "" Then MyName = "Query"
        MyName &= MySuffix
        Dim MyPath As String = MySolution.Project.ItemLocation & "\" & MySolution.ItemName & "\Editors"
        If Not FormMain.MainForm.CheckFolderExists(MyPath) Then Return Nothing
        Dim MyFile As String = FormMain.MainForm.CheckFileExists(MyPath, MyName)
        Try
            Dim MyDocument As New Garrotix.Orion.Core.CubePlayerXmlDocument
            Dim MyRoot As System.Xml.XmlElement = MyDocument.CreateElement("QueryEditor")
            MyRoot.SetAttribute("name", MyName)
            MyRoot.SetAttribute("description", "")
            MyDocument.AppendChild(MyRoot)
            MyDocument.InsertBefore(MyDocument.CreateXmlDeclaration("1.0", "UTF-16", ""), MyRoot)
            Dim MyCube = MyForm.QueryTableResult.SelectedCube
            Dim MyParts(,) As String = {{"Server", MyCube.Server.DisplayName}, {"Database", MyCube.Database.Name}, {"Cube", MyCube.Name}}
            For i As Integer = 0 To MyParts.GetUpperBound(0)
                Dim MyElement As System.Xml.XmlElement = MyDocument.CreateElement(MyParts(i, 0))
                MyElement.SetAttribute("name", MyParts(i, 1))
                MyRoot.AppendChild(MyElement)
            Next
            MyRoot.AppendChild(MyDocument.CreateElement("QueryCommand")).AppendChild(MyDocument.CreateCDataSection(MyMdx))
            For Each MyPart As String In New String() {"QueryInternalQueries", "QueryParameters", "QueryLayouts", "QueryProperties"}
                MyRoot.AppendChild(MyDocument.CreateElement(MyPart))
            Next
            Using MyWriter As New IO.StreamWriter(MyFile, False, Garrotix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding())
                MyDocument.Save(MyWriter)
            End Using
            Dim MyEditor As New QueryEditor(MySolution, MyFile)
            If Not MyEditor.IsValidDocument Then Return Nothing
            If Not MySolution.RegisterEditorQuery(MyEditor, Nothing) Then Return Nothing
            MyEditor.Paste(MyItem)
            If MyGeneratorSolution Is Nothing Then FormMain.MainForm.RunItem(MyEditor)
            Return MyEditor
        Catch ex As Exception
            GarroTix.Utility.Ostalo.E(ex)
        End Try
        Return Nothing
    End Function

End Class
End Namespace
