Imports System.IO
Imports System.Reflection
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.CubePlayer.Viewer
Imports GarroTix.Orion.Applications
Imports GarroTix.Orion.Extensions
Imports Xunit

''' <summary>
''' The main window's own commands, as a user reaches them: an extension's ribbon tab, the F5 key,
''' the skins and the View menu's areas of the active designer.
''' </summary>
<Collection("Program")>
Public Class MainWindowTests
    Implements IClassFixture(Of OlapServerFixture), IDisposable

    Private ReadOnly mvarServer As OlapServerFixture
    Private ReadOnly mvarProgram As ProgramFixture
    Private ReadOnly mvarRoot As String = Path.Combine(Path.GetTempPath(), "App.Tests." & Guid.NewGuid().ToString("N"))

    Public Sub New(ByVal program As ProgramFixture, ByVal server As OlapServerFixture)
        mvarProgram = program
        mvarServer = server
        Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Editors"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(mvarRoot, True)
    End Sub

    ''' <summary>A member of the program that the tests reach as the program itself does (Friend ones included).</summary>
    Friend Shared Function Member(ByVal MyObject As Object, ByVal MyName As String) As Object
        Const Flags As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance
        For Each MyType As Type In {MyObject.GetType(), MyObject.GetType().BaseType, MyObject.GetType().BaseType.BaseType}
            Dim MyProperty As PropertyInfo = MyType.GetProperty(MyName, Flags Or BindingFlags.DeclaredOnly)
            If MyProperty IsNot Nothing Then Return MyProperty.GetValue(MyObject)
            Dim MyField As FieldInfo = MyType.GetField(MyName, Flags Or BindingFlags.DeclaredOnly)
            If MyField IsNot Nothing Then Return MyField.GetValue(MyObject)
        Next
        Throw New MissingMemberException(MyName)
    End Function

    Friend Shared Function Invoke(ByVal MyObject As Object, ByVal MyName As String, ByVal ParamArray MyArguments As Object()) As Object
        Dim MyMethod As MethodInfo = MyObject.GetType().GetMethods(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance).First(Function(m) m.Name = MyName AndAlso m.GetParameters().Length = MyArguments.Length AndAlso m.GetParameters().Select(Function(p, i) MyArguments(i) Is Nothing OrElse p.ParameterType.GetElementType() Is Nothing AndAlso p.ParameterType.IsInstanceOfType(MyArguments(i)) OrElse p.ParameterType.GetElementType() IsNot Nothing AndAlso p.ParameterType.GetElementType().IsInstanceOfType(MyArguments(i))).All(Function(b) b))
        Return MyMethod.Invoke(MyObject, MyArguments)
    End Function

    ''' <summary>The view of a ribbon item (tab, group item or menu entry) that the user clicks.</summary>
    Friend Shared Function RibbonView(ByVal MyParent As Control, ByVal MyId As String) As ToolStripItem
        For Each MyStrip As ToolStrip In AllControls(MyParent).OfType(Of ToolStrip)()
            For Each MyItem As ToolStripItem In MyStrip.Items
                For Each MyView As ToolStripItem In {MyItem}.Concat(If(TypeOf MyItem Is ToolStripDropDownItem, CType(MyItem, ToolStripDropDownItem).DropDownItems.Cast(Of ToolStripItem)(), {}))
                    If TypeOf MyView.Tag Is C1.Win.C1Ribbon.RibbonItem AndAlso CType(MyView.Tag, C1.Win.C1Ribbon.RibbonItem).ID = MyId Then Return MyView
                Next
            Next
        Next
        Return Nothing
    End Function

    Friend Shared Function AllControls(ByVal MyParent As Control) As IEnumerable(Of Control)
        Return MyParent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    ''' <summary>
    ''' A query editor of a solution on the stand-in's connection, its cube opened, as
    ''' RangeAnalysisTests.NewEditor makes one; the connection's name is registered once a server.
    ''' </summary>
    Friend Shared Function NewEditor(ByVal MyRoot As String, ByVal MyServer As OlapServerFixture, ByVal MyMdx As String) As QueryEditor
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyProjectFile As String = Path.Combine(MyRoot, "Sales.project-cfg")
        File.WriteAllText(MyProjectFile, String.Format("<Project name=""Sales"" location=""{0}"" description=""""><Solutions /></Project>", MyRoot))
        Dim MyClient As New Client(MyRoot)
        Dim MyProject As New Project(MyClient, MyProjectFile)
        Assert.True(MyClient.RegisterProject(MyProject, MyError), "project")
        Dim MySolution As New Solution(MyProject) With {.ItemName = "Main", .ServerName = MyServer.SalesConnection.ServerName, .DatabaseName = "Sales", .CubeName = "Sales"}
        Assert.True(MyProject.RegisterSolution(MySolution, MyError), "solution")
        MyClient.InteropAdomdServerClient.RegisterConnection(New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection(MyClient.InteropAdomdServerClient, "Sales " & MyServer.Port, "", MySolution.ServerName, "", "Sales", "Sales", Date.Now, "u"), MyError)
        Dim MyMdxFile As String = Path.Combine(MyRoot, "Query.mdx")
        File.WriteAllText(MyMdxFile, MyMdx, Text.Encoding.Unicode)
        Dim MyTemp As QueryTempEditor = MySolution.ParseManager4Query(MyMdxFile)(0)
        MyTemp.ServerName = MySolution.ServerName
        MyTemp.DatabaseName = MySolution.DatabaseName
        MyTemp.CubeName = MySolution.CubeName
        Dim MyEditor As QueryEditor = MySolution.AddManager4Query(MyTemp)
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() MyEditor.Cube))
        Return MyEditor
    End Function

    ''' <summary>A designer item of a solution on the stand-in's connection, its cube opened, as the workspace writes one.</summary>
    Friend Shared Function NewDesigner(ByVal MyRoot As String, ByVal MyServer As OlapServerFixture) As QueryDesigner
        Dim MySolution As Solution = NewEditor(MyRoot, MyServer, "SELECT {} ON 0 FROM [Sales]").Solution
        Directory.CreateDirectory(Path.Combine(MyRoot, "Main", "Designers"))
        Dim MyFile As String = Path.Combine(MyRoot, "Main", "Designers", "Layout.designer-cfg")
        File.WriteAllText(MyFile, String.Format("<QueryDesigner name=""Layout"" description=""""><Server name=""{0}"" /><Database name=""Sales"" /><Cube name=""Sales"" /><QueryCommand /><QueryParameters /></QueryDesigner>", MySolution.ServerName))
        Dim MyDesigner As New QueryDesigner(MySolution, MyFile)
        Dim MyError As VirtualErrorInfoBase = Nothing
        Assert.True(MySolution.RegisterDesignerQuery(MyDesigner, MyError), "designer")
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() MyDesigner.Cube))
        Return MyDesigner
    End Function

    <Fact>
    Public Sub AnExtensionGetsItsRibbonTab_AndItsCommandRuns()
        Dim window As FormMain = mvarProgram.MainWindow
        ' As the start loads each DLL of the Extensions folder, then makes their ribbon tab.
        window.Extensions_Load(GetType(CountingExtension).Assembly.Location)
        window.Extensions_Initialize()
        Dim ribbon As C1.Win.C1Ribbon.C1Ribbon = CType(Member(window, "CPRibbon"), C1.Win.C1Ribbon.C1Ribbon)
        Assert.Contains(window.RTExtensions, ribbon.Tabs.Cast(Of C1.Win.C1Ribbon.RibbonTab)())
        RibbonView(window, "RTExtensions").PerformClick()
        Dim button As ToolStripItem = AllControls(window).OfType(Of ToolStrip)().SelectMany(Function(s) s.Items.Cast(Of ToolStripItem)()).First(Function(t) t.Text = "Count")
        Dim before As Integer = CountingExtension.Runs
        button.PerformClick()
        Assert.Equal(before + 1, CountingExtension.Runs)
    End Sub

    ''' <summary>
    ''' F5 pressed in the MDX editor reaches the main window first (its key preview) and runs the
    ''' editor's query: a DRILLTHROUGH opens the fact rows of its cell in a drill-through document.
    ''' </summary>
    <Fact>
    Public Sub F5_RunsTheActiveQuery()
        Dim window As FormMain = mvarProgram.MainWindow
        Dim editor As QueryEditor = NewEditor(mvarRoot, mvarServer, "DRILLTHROUGH SELECT {[Measures].[Quantity]} ON 0 FROM [Sales] WHERE ([Date].[Date].[Month].&[202302], [Product].[Product].[Category].&[Clothing])")
        Dim source As New FormMDXQuerySource(editor)
        source.Show(window.DockingManager)
        Dim area As Control = CType(Member(source, "MdxQueryEditor"), ICSharpCode.TextEditor.TextEditorControl).ActiveTextAreaControl.TextArea
        Dim key As Message = Message.Create(area.Handle, &H100, New IntPtr(Keys.F5), IntPtr.Zero)
        GetType(Control).GetMethod("ProcessKeyMessage", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(area, {key})

        Dim drill As FormQueryDrillThrough = window.DockingManager.Documents.OfType(Of FormQueryDrillThrough)().Last()
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = AllControls(drill).OfType(Of C1.Win.C1FlexGrid.C1FlexGrid)().First()
        ' February 2023 (month 1), products 3 and 4 (Clothing), regions 0-3 where (p + m + r) mod 5 is not 0.
        Dim expected As Integer = Enumerable.Range(3, 2).Sum(Function(p) Enumerable.Range(0, 4).Count(Function(r) (p + 1 + r) Mod 5 <> 0))
        Assert.Equal(expected, grid.Rows.Count - grid.Rows.Fixed)
        drill.OnClose(Nothing, EventArgs.Empty)
        source.OnClose(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Each skin gives the ribbon its colours and is kept in the configuration; at the next start
    ''' the window's first activation puts the kept skin on again.
    ''' </summary>
    <Fact>
    Public Sub Skins_ColourTheRibbon_AndComeBackAtTheNextStart()
        Dim window As FormMain = mvarProgram.MainWindow
        Dim ribbon As Control = CType(Member(window, "CPRibbon"), Control)
        Dim colours As New Dictionary(Of String, Color)
        For Each skin As String In {"MenuSkinsBlack", "MenuSkinsSilver", "MenuSkinsBlue"}
            RibbonView(window, skin).PerformClick()
            colours(skin) = ribbon.BackColor
        Next
        Assert.Equal(3, colours.Values.Distinct().Count())
        RibbonView(window, "MenuSkinsSilver").PerformClick()

        ' A new start: the configuration is read again and the window opens in the default style.
        Dim kept As New CPConfiguration()
        Assert.Equal(C1.Win.C1Ribbon.VisualStyle.Office2007Silver, kept.VisualStyle)
        window.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
        GetType(FormMain).GetField("mvarFirstPass", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(window, True)
        GetType(Form).GetMethod("OnActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(window, {EventArgs.Empty})
        Assert.Equal(colours("MenuSkinsSilver"), ribbon.BackColor)
        RibbonView(window, "MenuSkinsBlue").PerformClick()
    End Sub

    ''' <summary>View > Mdx Command shows the active designer's MDX, View > Member Property its member property list.</summary>
    <Fact>
    Public Sub ViewMenu_ShowsTheActiveDesignersMdxAndMemberProperties()
        Dim window As FormMain = mvarProgram.MainWindow
        Dim designer As QueryDesigner = NewDesigner(mvarRoot, mvarServer)
        Invoke(window, "ViewItem", designer)
        Dim document As FormQueryDesignerSource = CType(window.DockingManager.ActiveDocument, FormQueryDesignerSource)
        document.IsAutoExecution = False
        document.MeasureDataSource.DropItemOnListView(designer.Cube.Measures.ItemByUniqueName("[Measures].[Amount]"))
        document.RowDataSource.DropItemOnListView(designer.Cube.LevelFromUniqueName("[Date].[Date].[Year]"))
        Invoke(window, "InitialiseMenuState")

        RibbonView(window, "MenuViewMdxCommandArea").PerformClick()
        Dim shown As Control = CType(Member(window, "DCQueryEditorExplorer"), Control).Controls.Cast(Of Control)().Single()
        Assert.Same(document.QueryEditorSource, shown)
        Assert.Contains("[Date].[Date].[Year].Members", document.QueryEditorSource.MdxCommand)

        RibbonView(window, "MenuViewMemberPropertyArea").PerformClick()
        Assert.Same(document.MemberPropertyDataSource, CType(Member(window, "DCMemberPropertyExplorer"), Control).Controls.Cast(Of Control)().Single())
        document.OnClose(Nothing, EventArgs.Empty)
    End Sub
End Class

''' <summary>A tiny extension, as a DLL in the program's Extensions folder holds one: a command that counts its runs.</summary>
Public Class CountingExtension
    Inherits GarroTix.Orion.Core.Particle
    Implements IExtension

    Public Shared Runs As Integer

    Public Class CountCommand
        Inherits CommandBase
        Public Sub New()
            Caption = "Count"
        End Sub
        Public Overrides Function Execute(ByVal args As Object) As Object
            Runs += 1
            Return Runs
        End Function
    End Class

    Public Class CommandList
        Inherits GarroTix.Orion.Objekti.Lista(Of IExecutableCommand)
        Implements IExecutableCommands
        Public Function AllStatuses(ByVal s As CommandStatus) As Boolean Implements IExecutableCommands.AllStatuses
            Return Me.All(Function(c) c.Status = s)
        End Function
    End Class

    Public Sub New()
        Caption = "Counting"
        Commands = New CommandList From {New CountCommand()}
    End Sub

    Public Property AutoInit As Boolean Implements IExtension.AutoInit
    Public Property Commands As IExecutableCommands Implements IExtension.Commands

    Public Sub Quit() Implements IExtension.Quit
    End Sub

    Public Function Initialize(ByVal app As IApplication) As Boolean Implements IExtension.Initialize
        Return True
    End Function
End Class
