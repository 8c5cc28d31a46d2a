Imports System.IO
Imports System.Reflection
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

''' <summary>
''' The workspace and registered objects panels of the main window, driven through their menus,
''' labels and tree events as a user drives them; a timer answers the modal windows they open.
''' The panels' members are the program's own (Friend), reached by reflection.
''' </summary>
<Collection("Program")>
Public Class WorkspaceTests
    Implements IClassFixture(Of OlapServerFixture)

    Private Const AnyMember As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance
    Private ReadOnly mvarMain As FormMain
    Private ReadOnly mvarServer As OlapServerFixture
    Private ReadOnly mvarMessages As New List(Of String)

    Public Sub New(ByVal program As ProgramFixture, ByVal server As OlapServerFixture)
        mvarMain = program.MainWindow
        mvarServer = server
    End Sub

    ''' <summary>A field or property (WithEvents fields are properties) of the object or of one of its base classes.</summary>
    Friend Shared Function Member(ByVal MyObject As Object, ByVal MyName As String) As Object
        Dim MyType As Type = MyObject.GetType()
        While MyType IsNot Nothing
            Dim MyField As FieldInfo = MyType.GetField(MyName, AnyMember Or BindingFlags.DeclaredOnly)
            If MyField IsNot Nothing Then Return MyField.GetValue(MyObject)
            Dim MyProperty As PropertyInfo = MyType.GetProperty(MyName, AnyMember Or BindingFlags.DeclaredOnly)
            If MyProperty IsNot Nothing AndAlso MyProperty.GetIndexParameters().Length = 0 Then Return MyProperty.GetValue(MyObject)
            MyType = MyType.BaseType
        End While
        Throw New MissingMemberException(MyName)
    End Function

    ''' <summary>Calls the method of that name whose parameters take the arguments.</summary>
    Friend Shared Function Run(ByVal MyObject As Object, ByVal MyName As String, ParamArray MyArguments() As Object) As Object
        For Each MyMethod As MethodInfo In MyObject.GetType().GetMethods(AnyMember).Where(Function(m) m.Name = MyName)
            Dim MyParameters As ParameterInfo() = MyMethod.GetParameters()
            If MyParameters.Length < MyArguments.Length OrElse MyParameters.Skip(MyArguments.Length).Any(Function(p) Not p.IsOptional) Then Continue For
            If Enumerable.Range(0, MyArguments.Length).All(Function(i) MyArguments(i) Is Nothing OrElse (If(MyParameters(i).ParameterType.IsByRef, MyParameters(i).ParameterType.GetElementType(), MyParameters(i).ParameterType)).IsInstanceOfType(MyArguments(i))) Then
                Return MyMethod.Invoke(MyObject, MyArguments.Concat(MyParameters.Skip(MyArguments.Length).Select(Function(p) p.DefaultValue)).ToArray())
            End If
        Next
        Throw New MissingMethodException(MyName)
    End Function

    Private Shared Function Find(ByVal MyForm As Control, ByVal MyName As String) As Object
        Return MyForm.Controls.Find(MyName, True).Single()
    End Function

    ''' <summary>
    ''' Runs work while a timer offers each visible window to answer; message boxes are noted
    ''' and answered with their first button (Yes, OK).
    ''' </summary>
    Private Sub Answering(ByVal answer As System.Action(Of Form), ByVal work As System.Action)
        Dim MyTimer As New Timer With {.Interval = 200}
        AddHandler MyTimer.Tick, Sub()
                                     For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x IsNot mvarMain).ToList()
                                         If f.GetType().Name.Contains("MessageBox") Then
                                             mvarMessages.Add(f.Text)
                                             Dim MyButton As Button = f.Controls.OfType(Of Button)().OrderBy(Function(b) b.Left).FirstOrDefault()
                                             If MyButton IsNot Nothing Then MyButton.PerformClick() Else f.Close()
                                         ElseIf TypeOf f Is DialogPassword Then
                                             CType(Find(f, "TextBoxPassword"), TextBox).Text = "p"
                                             CType(Find(f, "ButtonAccept"), Button).PerformClick()
                                         Else
                                             answer(f)
                                         End If
                                     Next
                                 End Sub
        MyTimer.Start()
        Try
            work()
        Finally
            MyTimer.Stop()
        End Try
    End Sub

    Private ReadOnly Property Workspace As DockContentWorkspaceExplorer
        Get
            Return CType(Member(mvarMain, "DCWorkspaceExplorer"), DockContentWorkspaceExplorer)
        End Get
    End Property

    Private ReadOnly Property WorkspaceTree As WorkspaceExplorer
        Get
            Return CType(Member(Workspace, "WorkspaceExplorerControl"), WorkspaceExplorer)
        End Get
    End Property

    ''' <summary>The stand-in's connection, registered in the program's own client under a new name.</summary>
    Private Function NewConnection() As Connection
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyConnection As New Connection(mvarMain.SolutionClient.InteropAdomdServerClient, "Sales " & Guid.NewGuid().ToString("N").Substring(0, 8), "", mvarServer.SalesConnection.ServerName, "", "Sales", "Sales", Date.Now, "u")
        Assert.True(mvarMain.SolutionClient.InteropAdomdServerClient.RegisterConnection(MyConnection, MyError))
        Return MyConnection
    End Function

    ''' <summary>The tree node that shows MyItem (the explorer's own search), selected as a click selects it.</summary>
    Private Function SelectNode(ByVal MyTree As ObjectExplorer, ByVal MyItem As Object) As TreeNode
        MyTree.FindNode = Nothing
        Run(MyTree, "FindTreeNode", MyItem, Nothing, True)
        Return MyTree.FindNode
    End Function

    ''' <summary>The newest document whose tag is MyItem, once its table has its rows.</summary>
    Private Function ResultGrid(ByVal MyItem As Object) As C1.Win.C1FlexGrid.C1FlexGrid
        Dim MyWait As Stopwatch = Stopwatch.StartNew()
        Do
            Application.DoEvents()
            Dim MyForm As GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource = mvarMain.DockingManager.Documents.OfType(Of GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource)().LastOrDefault(Function(d) d.Tag Is MyItem)
            If MyForm IsNot Nothing AndAlso MyForm.CubePlayerResultsTableSource.GridQueryResults.Rows.Count > 1 Then Return MyForm.CubePlayerResultsTableSource.GridQueryResults
            Threading.Thread.Sleep(20)
        Loop While MyWait.Elapsed.TotalSeconds < 20
        Return Nothing
    End Function

    ''' <summary>
    ''' A query parameter: New Parameter on a query of the workspace tree opens part 029's dialog,
    ''' which refuses an empty name; the parameter defined on the query's category member gets its
    ''' node, and run from it with two values the query shows each value's numbers.
    ''' </summary>
    <Fact>
    Public Sub QueryParameter_CreatedFromTheTree_RunsTheQueryWithEachValue()
        Const Mdx As String = "SELECT {[Measures].[Amount]} ON COLUMNS, {[Product].[Product].[Category].&[Bikes]} ON ROWS FROM [Sales]"
        Const Fragment As String = "[Product].[Product].[Category].&[Bikes]"
        Dim MyConnection As Connection = NewConnection()
        Answering(Sub(f) Return, Sub() Assert.True(CBool(Run(Workspace, "ConnectToWorkspace", MyConnection, False, True))))
        Dim MyEditor As QueryEditor = Workspace.Project.Solutions.Cast(Of Solution)().Last().QueryEditors(0)
        ' As the MDX editor leaves it.
        MyEditor.MdxCommand = Mdx
        SelectNode(WorkspaceTree, MyEditor)

        Dim MyEmptyNameRefused As Boolean = False
        Answering(Sub(f)
                      If Not TypeOf f Is GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogCreateQueryParameter Then Return
                      Dim MyOk As Button = CType(Find(f, "ButtonOk"), Button)
                      If CType(Find(f, "txtParameterName"), TextBox).Text = "" Then
                          Find(f, "tabMain").SelectedTabPage = Find(f, "tpMdxCommand")
                          Find(f, "txtMdxCommand").Select(Mdx.IndexOf(Fragment), Fragment.Length)
                          CType(Find(f, "cmdSelect"), Button).PerformClick()
                          MyEmptyNameRefused = Not MyOk.Enabled
                          CType(Find(f, "txtParameterName"), TextBox).Text = "Category"
                      End If
                      MyOk.PerformClick()
                  End Sub, Sub() CType(Member(WorkspaceTree, "MenuNewQueryParameter"), ToolStripMenuItem).PerformClick())

        Assert.True(MyEmptyNameRefused)
        Dim MyParameter As QueryParameter = MyEditor.QueryParameters.Cast(Of QueryParameter)().Single()
        Assert.Equal("Category", MyParameter.MdxParameterName)
        Dim MyNode As TreeNode = SelectNode(WorkspaceTree, MyParameter)
        Assert.Same(MyParameter, MyNode.Tag)

        ' Each run: the select dialog takes a child of Bikes as its Change (the members picker)
        ' leaves it, substitutes it in the query, and the query runs with it.
        For Each MyChoice As String In {"Mountain Bike", "Road Bike"}
            Answering(Sub(f)
                          If Not TypeOf f Is GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectQueryParameter Then Return
                          MyParameter.MdxParameterCurrentValue = "[Product].[Product].[Product].&[" & MyChoice & "]"
                          Run(f, "InitialiseCurrentMdx")
                          CType(Find(f, "ButtonOk"), Button).PerformClick()
                      End Sub, Sub() CType(Member(WorkspaceTree, "MenuExecuteItem"), ToolStripMenuItem).PerformClick())
            Dim MyGrid As C1.Win.C1FlexGrid.C1FlexGrid = ResultGrid(MyParameter)
            Assert.NotNull(MyGrid)
            Dim MyExpected As Microsoft.AnalysisServices.AdomdClient.CellSet = mvarServer.SalesCube.ExecuteCellSet(Mdx.Replace(Fragment, "[Product].[Product].[Product].&[" & MyChoice & "]"))
            Assert.EndsWith(MyChoice, MyGrid(1, 0)?.ToString())
            Assert.Equal(MyExpected.Cells(0, 0).FormattedValue, MyGrid(1, 1)?.ToString())
        Next
    End Sub
End Class
