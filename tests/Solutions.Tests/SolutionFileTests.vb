Imports System.IO
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports Xunit

Public Class SolutionFileTests
    Implements IDisposable

    Private ReadOnly mvarRoot As String = Path.Combine(Path.GetTempPath(), "Solutions.Tests." & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(mvarRoot)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Directory.Delete(mvarRoot, True)
        Catch
        End Try
    End Sub

    ' A project with a solution holding one query is saved to the project file and the editor
    ' file, and a second client reads the query back from them.
    <Fact>
    Public Sub ProjectSolutionAndQuerySurviveSaveAndLoad()
        Const Mdx As String = "SELECT [Measures].[Amount] ON 0 FROM [Sales]"
        Dim MyError As VirtualErrorInfoBase = Nothing

        ' The project file as the workspace dialog writes it: a Project root with an empty
        ' Solutions element.
        Dim MyProjectFile As String = Path.Combine(mvarRoot, "Sales.project-cfg")
        File.WriteAllText(MyProjectFile, String.Format("<Project name=""Sales"" location=""{0}"" description=""""><Solutions /></Project>", mvarRoot))

        Dim MyClient As New Client(mvarRoot)
        Dim MyProject As New Project(MyClient, MyProjectFile)
        Assert.True(MyProject.IsValidDocument)
        Assert.True(MyClient.RegisterProject(MyProject, MyError))

        ' The solution folder with its Editors folder, as the workspace dialog creates it.
        Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Editors"))
        Dim MySolution As New Solution(MyProject)
        MySolution.ItemName = "Main"
        MySolution.ServerName = "localhost"
        MySolution.DatabaseName = "SalesDb"
        MySolution.CubeName = "Sales"
        Assert.True(MyProject.RegisterSolution(MySolution, MyError))
        ' The first solution of a project is the one its list holds, not a copy read from the file.
        Assert.Same(MySolution, MyProject.Solutions("Main"))

        ' A plain MDX file, in the program's Unicode encoding, is imported as one query named
        ' after the file.
        Dim MyMdxFile As String = Path.Combine(mvarRoot, "Amounts.mdx")
        File.WriteAllText(MyMdxFile, Mdx, System.Text.Encoding.Unicode)
        Dim MyTemps As QueryTempEditors = MySolution.ParseManager4Query(MyMdxFile)
        Assert.Equal(1, MyTemps.Count)
        ' As the repository explorer does, the query takes the solution's connection.
        MyTemps(0).ServerName = MySolution.ServerName
        MyTemps(0).DatabaseName = MySolution.DatabaseName
        MyTemps(0).CubeName = MySolution.CubeName
        Dim MyEditor As QueryEditor = MySolution.AddManager4Query(MyTemps(0))
        Assert.NotNull(MyEditor)
        Assert.True(MySolution.RegisterEditorQuery(MyEditor, MyError))

        Dim MyReadProject As New Project(New Client(mvarRoot), MyProjectFile)
        Dim MyReadSolution As Solution = MyReadProject.Solutions("Main")
        Assert.NotNull(MyReadSolution)
        Assert.Equal("SalesDb", MyReadSolution.DatabaseName)
        Assert.Equal(1, MyReadSolution.QueryEditors.Count)
        Assert.Equal(Mdx, MyReadSolution.QueryEditors(0).MdxCommand)
    End Sub

    ' A description given to a loaded project, as the workspace dialog's edit gives it, is in
    ' the project file when the project is read again.
    <Fact>
    Public Sub ProjectDescriptionIsSavedToTheProjectFile()
        Dim MyProjectFile As String = Path.Combine(mvarRoot, "Sales.project-cfg")
        File.WriteAllText(MyProjectFile, String.Format("<Project name=""Sales"" location=""{0}"" description=""""><Solutions /></Project>", mvarRoot))
        Dim MyProject As New Project(New Client(mvarRoot), MyProjectFile)

        MyProject.ItemDescription = "Monthly sales"

        Assert.Equal("Monthly sales", New Project(New Client(mvarRoot), MyProjectFile).ItemDescription)
    End Sub

    ' The last session's workspace, registered at the next start with no project registered: a
    ' CPRec folder left by an unregistered project keeps its file, and the query goes to CPRec1.
    <Fact>
    Public Sub LastWorkspaceSkipsTheFolderOfAnUnregisteredProject()
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyLast As String = Path.Combine(mvarRoot, "Workspace")
        Directory.CreateDirectory(Path.Combine(MyLast, "Main", "Editors"))
        Dim MyProjectFile As String = Path.Combine(MyLast, "Workspace.project-cfg")
        File.WriteAllText(MyProjectFile, String.Format("<Project name=""Workspace"" location=""{0}"" description=""""><Solutions /></Project>", MyLast))
        Dim MyProject As New Project(New Client(mvarRoot), MyProjectFile)
        Assert.True(MyProject.IsValidDocument)
        Dim MySolution As New Solution(MyProject)
        MySolution.ItemName = "Main"
        MySolution.ServerName = "localhost"
        MySolution.DatabaseName = "SalesDb"
        MySolution.CubeName = "Sales"
        Assert.True(MyProject.RegisterSolution(MySolution, MyError))
        Dim MyMdxFile As String = Path.Combine(mvarRoot, "Amounts.mdx")
        File.WriteAllText(MyMdxFile, "SELECT [Measures].[Amount] ON 0 FROM [Sales]", System.Text.Encoding.Unicode)
        Dim MyTemp As QueryTempEditor = MySolution.ParseManager4Query(MyMdxFile)(0)
        MyTemp.ServerName = "localhost"
        MyTemp.DatabaseName = "SalesDb"
        MyTemp.CubeName = "Sales"
        Assert.True(MySolution.RegisterEditorQuery(MySolution.AddManager4Query(MyTemp), MyError))

        Dim MyOld As String = Path.Combine(mvarRoot, "QueryWorkspaces", "CPRec", "CPRec.project-cfg")
        Directory.CreateDirectory(Path.GetDirectoryName(MyOld))
        File.WriteAllText(MyOld, "kept")
        Assert.True(New Client(mvarRoot).RegisterLastWorkspace(MyLast))
        Assert.Equal("kept", File.ReadAllText(MyOld))
        Assert.Equal(1, New Client(mvarRoot).Projects("CPRec1").Solutions("Main").QueryEditors.Count)
    End Sub

    ' Change Connection over a query whose parameter reads its members through a connection string,
    ' as the Dynamic Documents list hands the query on: the server is replaced, and the rest of the
    ' connection string, a password included, keeps its case in the saved file.
    <Fact>
    Public Sub ChangedConnectionKeepsTheCaseOfAParameterConnectionString()
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyProjectFile As String = Path.Combine(mvarRoot, "Moved.project-cfg")
        File.WriteAllText(MyProjectFile, String.Format("<Project name=""Moved"" location=""{0}"" description=""""><Solutions /></Project>", mvarRoot))
        Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Editors"))
        Dim MyProject As New Project(New Client(mvarRoot), MyProjectFile)
        Dim MySolution As New Solution(MyProject)
        MySolution.ItemName = "Main"
        Assert.True(MyProject.RegisterSolution(MySolution, MyError))
        Dim MyMdxFile As String = Path.Combine(mvarRoot, "Amounts.mdx")
        File.WriteAllText(MyMdxFile, "SELECT [Measures].[Amount] ON 0 FROM [Sales]", System.Text.Encoding.Unicode)
        Dim MyTemp As QueryTempEditor = MySolution.ParseManager4Query(MyMdxFile)(0)
        MyTemp.ServerName = "srv1"
        MyTemp.DatabaseName = "SalesDb"
        MyTemp.CubeName = "Sales"
        Dim MyEditor As QueryEditor = MySolution.AddManager4Query(MyTemp)
        MyEditor.ItemRoot.SelectSingleNode("QueryParameters").InnerXml = "<QueryParameter><QueryParameterSubstitutionMdxCommand><Properties><Property name=""Server"" value=""srv1"" /><Property name=""Database"" value=""SalesDb"" /><Property name=""Cube"" value=""Sales"" /></Properties><ConnectionString><![CDATA[Provider=MSOLAP;Data Source=srv1;Password=AbC]]></ConnectionString></QueryParameterSubstitutionMdxCommand></QueryParameter>"

        MyEditor.ChangeConnection("Srv2", "SalesDb", "Sales", "srv1", "SalesDb", "Sales")

        Dim MyDocument As New Xml.XmlDocument()
        MyDocument.Load(MyEditor.ItemFile)
        Assert.Equal("Provider=MSOLAP;DATA SOURCE=Srv2;Password=AbC", MyDocument.SelectSingleNode("//ConnectionString").InnerText)
    End Sub

    ' A briefing-book file (.bbk) is imported through the converter as one query holding the
    ' page's MDX command.
    <Fact>
    Public Sub BriefingBookImportsItsPageQuery()
        Const Mdx As String = "SELECT [Measures].[Amount] ON 0 FROM [Sales]"
        Dim MyProjectFile As String = Path.Combine(mvarRoot, "Books.project-cfg")
        File.WriteAllText(MyProjectFile, String.Format("<Project name=""Books"" location=""{0}"" description=""""><Solutions /></Project>", mvarRoot))
        Dim MySolution As New Solution(New Project(New Client(mvarRoot), MyProjectFile))

        Dim MyBookFile As String = Path.Combine(mvarRoot, "Sales.bbk")
        File.WriteAllText(MyBookFile, "<BriefingBook><BriefingPage><MdxCommand><![CDATA[" & Mdx & "]]></MdxCommand></BriefingPage></BriefingBook>")
        Dim MyTemps As QueryTempEditors = MySolution.ParseManager4Query(MyBookFile)

        Assert.Equal(1, MyTemps.Count)
        Assert.Equal(Mdx, MyTemps(0).MdxCommand)

        ' A book of two pages gives a query for each page.
        MyBookFile = Path.Combine(mvarRoot, "Year.bbk")
        File.WriteAllText(MyBookFile, "<BriefingBook><BriefingPage><MdxCommand>" & Mdx & "</MdxCommand></BriefingPage><BriefingPage><MdxCommand>" & Mdx & " WHERE [North]</MdxCommand></BriefingPage></BriefingBook>")
        MyTemps = MySolution.ParseManager4Query(MyBookFile)

        Assert.Equal(2, MyTemps.Count)
        Assert.Equal(Mdx & " WHERE [North]", MyTemps(1).MdxCommand)
    End Sub

    ' A query file whose name holds an apostrophe is imported under that name.
    <Fact>
    Public Sub QueryFileWithAnApostropheInItsNameIsImported()
        Dim MyProjectFile As String = Path.Combine(mvarRoot, "Named.project-cfg")
        File.WriteAllText(MyProjectFile, String.Format("<Project name=""Named"" location=""{0}"" description=""""><Solutions /></Project>", mvarRoot))
        Dim MySolution As New Solution(New Project(New Client(mvarRoot), MyProjectFile))
        Dim MyMdxFile As String = Path.Combine(mvarRoot, "O'Neil.mdx")
        File.WriteAllText(MyMdxFile, "SELECT [Measures].[Amount] ON 0 FROM [Sales]", System.Text.Encoding.Unicode)

        Assert.Equal("O'Neil.mdx", MySolution.ParseManager4Query(MyMdxFile)(0).ItemName)
    End Sub

    ' A first start writes the default table and graph settings from the part's resources, and
    ' each then holds the DEFAULT style.
    <Fact>
    Public Sub NewClientGetsDefaultTableAndGraphSettings()
        Dim MyClient As New Client(mvarRoot)

        Assert.True(File.Exists(Path.Combine(mvarRoot, "RegisteredTableStyles.spm-cfg")))
        Assert.Equal("DEFAULT", MyClient.TableStyles(0).ItemName)
        Assert.Equal("DEFAULT", MyClient.CPGraph2DSettings(0).ItemName)
    End Sub

    ' Table style and graph settings files that hold only another user's entry get the current
    ' user's default entry beside it; the other user's styles stay in the files.
    <Fact>
    Public Sub NewUserKeepsOtherUsersTableAndGraphSettings()
        Dim MyTableFile As String = Path.Combine(mvarRoot, "RegisteredTableStyles.spm-cfg")
        Dim MyGraphFile As String = Path.Combine(mvarRoot, "RegisteredGraphSetings.spm-cfg")
        File.WriteAllText(MyTableFile, "<Root><Users><User name=""OTHER"" account=""OTHER""><QueryTableStyles><QueryTableStyle name=""Mine"" /></QueryTableStyles></User></Users></Root>")
        File.WriteAllText(MyGraphFile, "<Root><Users><User name=""OTHER"" account=""OTHER""><CPGraph2DSettings><CPGraph2DSetting name=""Mine"" /></CPGraph2DSettings></User></Users></Root>")

        Dim MyClient As New Client(mvarRoot)

        Assert.Equal("DEFAULT", MyClient.TableStyles(0).ItemName)
        Assert.Equal("DEFAULT", MyClient.CPGraph2DSettings(0).ItemName)
        Assert.Contains("<QueryTableStyle name=""Mine""", File.ReadAllText(MyTableFile))
        Assert.Contains("<CPGraph2DSetting name=""Mine""", File.ReadAllText(MyGraphFile))
    End Sub

    ' A solution one of whose query files is damaged still lists its other query: the damaged
    ' one is skipped as invalid instead of its load throwing out of the list.
    <Fact>
    Public Sub DamagedQueryFileIsSkippedFromTheList()
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyProjectFile As String = Path.Combine(mvarRoot, "Sales.project-cfg")
        File.WriteAllText(MyProjectFile, String.Format("<Project name=""Sales"" location=""{0}"" description=""""><Solutions /></Project>", mvarRoot))
        Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Editors"))
        Dim MySolution As New Solution(New Project(New Client(mvarRoot), MyProjectFile)) With {.ItemName = "Main", .ServerName = "localhost", .DatabaseName = "SalesDb", .CubeName = "Sales"}
        Assert.True(MySolution.Project.RegisterSolution(MySolution, MyError))
        Dim MyFiles As New List(Of String)
        For Each MyName As String In {"Amounts", "Quantities"}
            Dim MyMdxFile As String = Path.Combine(mvarRoot, MyName & ".mdx")
            File.WriteAllText(MyMdxFile, "SELECT [Measures].[Amount] ON 0 FROM [Sales]", System.Text.Encoding.Unicode)
            Dim MyTemp As QueryTempEditor = MySolution.ParseManager4Query(MyMdxFile)(0)
            MyTemp.ServerName = "localhost" : MyTemp.DatabaseName = "SalesDb" : MyTemp.CubeName = "Sales"
            Dim MyEditor As QueryEditor = MySolution.AddManager4Query(MyTemp)
            Assert.True(MySolution.RegisterEditorQuery(MyEditor, MyError))
            MyFiles.Add(MyEditor.ItemFile)
        Next
        File.WriteAllText(MyFiles(0), "<QueryEditor name=""Amounts.mdx""")
        ' A registered designer whose file is gone is skipped too.
        Dim MyDesignerFile As String = Path.Combine(mvarRoot, "Main", "Designers", "Layout.designer-cfg")
        Directory.CreateDirectory(Path.GetDirectoryName(MyDesignerFile))
        File.WriteAllText(MyDesignerFile, "<QueryDesigner name=""Layout"" description=""""><Server name=""localhost"" /><Database name=""SalesDb"" /><Cube name=""Sales"" /><QueryCommand /><QueryParameters /></QueryDesigner>")
        Assert.True(MySolution.RegisterDesignerQuery(New QueryDesigner(MySolution, MyDesignerFile), MyError))
        File.Delete(MyDesignerFile)
        ' A registered dashboard whose file is gone is skipped, and the one after it is listed.
        For Each MyName As String In {"Gone", "Kept"}
            Dim MyBoardFile As String = Path.Combine(mvarRoot, "Main", "Dashboards", MyName & ".dashboard-cfg")
            Directory.CreateDirectory(Path.GetDirectoryName(MyBoardFile))
            File.WriteAllText(MyBoardFile, String.Format("<QueryDashBoard name=""{0}"" location=""{1}"" Direction=""Horizontal""><QueryDashBoardGroups><QueryDashBoardGroup name=""G""><QueryDashBoardPanels><QueryDashBoardPanel /></QueryDashBoardPanels></QueryDashBoardGroup></QueryDashBoardGroups></QueryDashBoard>", MyName, mvarRoot))
            Assert.True(MySolution.RegisterQueryDashboard(New QueryDashBoard(MySolution.Client, MyBoardFile, True)))
        Next
        File.Delete(Path.Combine(mvarRoot, "Main", "Dashboards", "Gone.dashboard-cfg"))

        Dim MyReloaded As Solution = New Project(New Client(mvarRoot), MyProjectFile).Solutions("Main")
        Assert.Equal({"Quantities.mdx"}, MyReloaded.QueryEditors.Cast(Of QueryEditor).Select(Function(q) q.ItemName))
        Assert.Empty(MyReloaded.QueryDesigners)
        Assert.Equal({"Kept"}, MyReloaded.QueryDashboards.Cast(Of QueryDashBoard).Select(Function(q) q.ItemName))
    End Sub
    ' A query whose file holds an empty QueryCommand element gets the command assigned to it
    ' into that element, so the query read again from the file has it.
    <Fact>
    Public Sub CommandAssignedToAnEmptyQueryCommandIsSaved()
        Const Mdx As String = "SELECT [Measures].[Amount] ON 0 FROM [Sales]"
        Dim MyEditor As QueryEditor = NewEditor()
        Dim MyDocument As New Xml.XmlDocument()
        MyDocument.Load(MyEditor.ItemFile)
        MyDocument.SelectSingleNode("//QueryCommand").RemoveAll()
        MyDocument.Save(MyEditor.ItemFile)

        Dim MyLoaded As New QueryEditor(MyEditor.Solution, MyEditor.ItemFile)
        MyLoaded.MdxCommand = Mdx

        Dim MyRead As New QueryEditor(MyEditor.Solution, MyEditor.ItemFile)
        Assert.True(MyRead.IsValidDocument)
        Assert.Equal(Mdx, MyRead.MdxCommand)
    End Sub

    ' A history step's exceptions rebuilt from a first measure that has no exception (the rebuild
    ' flag on its call) lose the exception stored before.
    <Fact>
    Public Sub HistoryExceptionsRebuiltFromAMeasureWithoutExceptionAreCleared()
        Dim MyEditor As QueryEditor = NewEditor()
        Dim MyHistory As New QueryHistory(MyEditor, InternalDrillTypeEnum.Base)
        Assert.True(MyHistory.CreateXMLNode(MyEditor.MdxCommand))
        Dim MyAmount As New QueryMeasure With {.MeasureName = "[Measures].[Amount]", .MeasureCaption = "Amount", .IsExceptionDefined = True}
        MyHistory.AddExceptionMember(MyAmount, "BackColor:Red;", "BackColor:Blue;", True, True)
        Assert.True(MyHistory.IsExceptionDefined)

        Dim MyQuantity As New QueryMeasure With {.MeasureName = "[Measures].[Quantity]", .MeasureCaption = "Quantity"}
        MyHistory.AddExceptionMember(MyQuantity, "", "", True, True)

        Assert.False(MyHistory.IsExceptionDefined)
    End Sub

    ' An editor query of a registered solution, as the import of an MDX file makes it.
    Private Function NewEditor() As QueryEditor
        Dim MyProjectFile As String = Path.Combine(mvarRoot, "Sales.project-cfg")
        File.WriteAllText(MyProjectFile, String.Format("<Project name=""Sales"" location=""{0}"" description=""""><Solutions /></Project>", mvarRoot))
        Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Editors"))
        Dim MySolution As New Solution(New Project(New Client(mvarRoot), MyProjectFile)) With {.ItemName = "Main", .ServerName = "localhost", .DatabaseName = "SalesDb", .CubeName = "Sales"}
        Assert.True(MySolution.Project.RegisterSolution(MySolution, Nothing))
        Dim MyMdxFile As String = Path.Combine(mvarRoot, "Amounts.mdx")
        File.WriteAllText(MyMdxFile, "SELECT [Measures].[Amount] ON 0 FROM [Sales]", System.Text.Encoding.Unicode)
        Dim MyTemp As QueryTempEditor = MySolution.ParseManager4Query(MyMdxFile)(0)
        MyTemp.ServerName = "localhost" : MyTemp.DatabaseName = "SalesDb" : MyTemp.CubeName = "Sales"
        Return MySolution.AddManager4Query(MyTemp)
    End Function
End Class
