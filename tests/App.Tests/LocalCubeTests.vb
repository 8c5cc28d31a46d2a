Imports System.IO
Imports System.Xml.Linq
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.CubePlayer.Viewer
Imports Xunit
Imports Server = GarroTix.Connectors.MSOlap80.AdomdInterop.Server

''' <summary>
''' The designer's local cube commands as the main window's Create Local Cube and Edit Local Cube
''' buttons run them: the create dialog's file and cube name go into a CREATE GLOBAL CUBE statement
''' the stand-in server carries out, writing the cube file; the edit command opens the statement for
''' the same file and cube in the MDX editor.
''' </summary>
<Collection("Program")>
Public Class LocalCubeTests
    Implements IClassFixture(Of OlapServerFixture), IDisposable

    Private ReadOnly mvarServer As OlapServerFixture
    Private ReadOnly mvarProgram As ProgramFixture
    Private ReadOnly mvarRoot As String = Path.Combine(Path.GetTempPath(), "App.Tests." & Guid.NewGuid().ToString("N"))

    Public Sub New(ByVal program As ProgramFixture, ByVal server As OlapServerFixture)
        mvarProgram = program
        mvarServer = server
        Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Designers"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(mvarRoot, True)
    End Sub

    ''' <summary>A designer item of a solution on the stand-in's connection, as the workspace explorer registers one.</summary>
    Private Function NewDesigner() As QueryDesigner
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyProjectFile As String = Path.Combine(mvarRoot, "Sales.project-cfg")
        File.WriteAllText(MyProjectFile, String.Format("<Project name=""Sales"" location=""{0}"" description=""""><Solutions /></Project>", mvarRoot))
        Dim MyClient As New Client(mvarRoot)
        Dim MyProject As New Project(MyClient, MyProjectFile)
        Assert.True(MyClient.RegisterProject(MyProject, MyError), "project")
        Dim MySolution As New Solution(MyProject) With {.ItemName = "Main", .ServerName = mvarServer.SalesConnection.ServerName, .DatabaseName = "Sales", .CubeName = "Sales"}
        Assert.True(MyProject.RegisterSolution(MySolution, MyError), "solution")
        MyClient.InteropAdomdServerClient.RegisterConnection(New Server.Connection(MyClient.InteropAdomdServerClient, "Sales " & mvarServer.Port, "", MySolution.ServerName, "", "Sales", "Sales", Date.Now, "u"), MyError)
        ' Edit opens the statement in a workspace editor: the program's own client needs the connection too.
        Dim MyProgramClient As Server.Client = mvarProgram.MainWindow.SolutionClient.InteropAdomdServerClient
        MyProgramClient.RegisterConnection(New Server.Connection(MyProgramClient, "Sales " & mvarServer.Port, "", MySolution.ServerName, "", "Sales", "Sales", Date.Now, "u"), MyError)
        Dim MyFile As String = Path.Combine(mvarRoot, "Main", "Designers", "Local.designer-cfg")
        File.WriteAllText(MyFile, String.Format("<QueryDesigner name=""Local"" description=""""><Server name=""{0}"" /><Database name=""Sales"" /><Cube name=""Sales"" /><QueryCommand /><QueryParameters /></QueryDesigner>", MySolution.ServerName))
        Dim MyDesigner As New QueryDesigner(MySolution, MyFile)
        Assert.True(MySolution.RegisterDesignerQuery(MyDesigner, MyError), "designer")
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() MyDesigner.Cube))
        Return MyDesigner
    End Function

    ''' <summary>
    ''' Runs a call that shows the create dialog (answered with the folder, file and cube name), the
    ''' password dialog and message boxes (answered with their first button, OK or Yes); the texts
    ''' of the boxes are kept.
    ''' </summary>
    Private Shared Sub WithDialogsAnswered(ByVal work As Action, ByVal folder As String, ByVal messages As List(Of String))
        Dim answer As New Timer With {.Interval = 100}
        AddHandler answer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                    If Not f.Visible Then Continue For
                    If TypeOf f Is GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogCreateLocalCube Then
                        Dim MyDialog = CType(f, GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogCreateLocalCube)
                        MyDialog.ItemLocation = folder
                        MyDialog.Controls.Find("txtItemName", True)(0).Text = "Bikes"
                        MyDialog.Controls.Find("TxtBoxCubeName", True)(0).Text = "Local Sales"
                        CType(MyDialog.Controls.Find("ButtonOk", True)(0), Button).PerformClick()
                    ElseIf TypeOf f Is Server.DialogPassword Then
                        f.Controls.Find("TextBoxPassword", True)(0).Text = "p"
                        CType(f.Controls.Find("ButtonAccept", True)(0), Button).PerformClick()
                    ElseIf f.GetType().Name = "MessageBoxForm" Then
                        messages.Add(f.Text & ": " & String.Join(" ", f.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Where(Function(x) x.FieldType Is GetType(String)).Select(Function(x) CStr(x.GetValue(f)))))
                        AllButtons(f).First().PerformClick()
                    End If
                Next
            End Sub
        answer.Start()
        Try
            work()
        Finally
            answer.Stop()
        End Try
    End Sub

    Private Shared Function AllButtons(ByVal parent As Control) As IEnumerable(Of Button)
        Return parent.Controls.OfType(Of Button)().Concat(parent.Controls.Cast(Of Control)().SelectMany(Function(c) AllButtons(c)))
    End Function

    <Fact>
    Public Sub CreateThenEdit_WritesTheCubeFileAndReopensItsStatement()
        Dim MyDesigner As QueryDesigner = NewDesigner()
        Dim MyCube As Server.Cube = MyDesigner.Cube
        Dim MyWindow As New FormQueryDesignerSource(MyDesigner) With {.Tag = MyDesigner}
        MyWindow.IsAutoExecution = False
        MyWindow.MeasureDataSource.DropItemOnListView(MyCube.Measures.ItemByUniqueName("[Measures].[Amount]"))
        MyWindow.RowDataSource.DropItemOnListView(MyCube.Dimensions.Cast(Of Server.Dimension)().First(Function(d) d.Name = "Product").Heirarchies(0))

        Dim MyMessages As New List(Of String)
        WithDialogsAnswered(Sub() MyWindow.LOCAL_CUBE_CreateLocalCube(), mvarRoot, MyMessages)
        Dim MyFile As String = Path.Combine(mvarRoot, "Bikes.cub")
        Assert.True(File.Exists(MyFile), String.Join(" | ", MyMessages))

        ' One cell per sold product, its Amount the sum of the stand-in's fact rows (product 2 never sold).
        Dim MyCells = XDocument.Load(MyFile).Root.Elements("Cell").ToDictionary(Function(c) c.Element("Member").Value, Function(c) CDbl(c.Element("Value").Value))
        Dim MyPrices As Double() = {1000, 1200, 300, 50, 20, 35, 5}
        Dim MyNames As String() = {"Mountain Bike", "Road Bike", "Kids Bike", "Jersey", "Gloves", "Helmet", "Bottle"}
        Assert.Equal(6, MyCells.Count)
        For p As Integer = 0 To 6
            If p = 2 Then Continue For
            Dim MyAmount As Double = 0
            For m As Integer = 0 To 23
                For r As Integer = 0 To 3
                    If (p + m + r) Mod 5 <> 0 Then MyAmount += (1 + (3 * p + 5 * m + 7 * r) Mod 9) * MyPrices(p)
                Next
            Next
            Assert.Equal(MyAmount, MyCells(MyNames(p)))
        Next

        ' Edit reopens the statement of the same cube and file in the MDX editor.
        MyMessages.Clear()
        WithDialogsAnswered(Sub() MyWindow.LOCAL_CUBE_EditLocalCube(), mvarRoot, MyMessages)
        Assert.Empty(MyMessages)
        Dim MyEditor As FormMDXQuerySource = mvarProgram.MainWindow.DockingManager.Documents.OfType(Of FormMDXQuerySource)().Last()
        Dim MyStatement As String = MyEditor.QueryEditor.MdxCommand
        Assert.StartsWith("CREATE GLOBAL CUBE [Local Sales]", MyStatement)
        Assert.Contains("'" & mvarRoot & "\Bikes.cub'", MyStatement)
        Assert.Contains("MEASURE [Sales].[Amount]", MyStatement)

        ' Run (File > Run) carries the statement out as F5 in the editor does: the cube file again,
        ' and the message that it was made (not a results window that finds no cellset).
        File.Delete(MyFile)
        MyEditor.Activate()
        WithDialogsAnswered(Sub() GetType(FormMain).GetMethod("OnMenuFileRun", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(mvarProgram.MainWindow, {Nothing, EventArgs.Empty}), mvarRoot, MyMessages)
        Assert.True(File.Exists(MyFile), String.Join(" | ", MyMessages))
        Assert.Contains(MyMessages, Function(m) m.Contains("Bikes.cub"))
        MyEditor.Close()
        MyWindow.Dispose()
    End Sub
End Class
