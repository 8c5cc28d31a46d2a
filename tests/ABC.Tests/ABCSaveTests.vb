Imports System.IO
Imports System.Reflection
Imports GarroTix.BIAnalysis.ABC
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports Xunit

' The tests make controls and pictures, which Mono's drawing library does not take from two threads at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' An ABC analysis saved by its client and read again by a new client on the same file, as the
''' program does over a restart: the member and measure come back, and the segment table of the
''' reopened analysis shows each drilled node's own members, subtotals and segment rows.
''' </summary>
Public Class ABCSaveTests
    Implements IClassFixture(Of OlapServerFixture)

    Private ReadOnly mvarServer As OlapServerFixture

    Public Sub New(ByVal server As OlapServerFixture)
        mvarServer = server
    End Sub

    Private Shared Function CallFriend(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(target, args)
    End Function

    ''' <summary>The rows of the segment table as "caption|segment|name|value".</summary>
    Private Shared Function GridRows(ByVal table As ABCAnalysisTable) As String()
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = table.GridQueryControl
        Return Enumerable.Range(1, grid.Rows.Count - 1).Select(Function(r) grid.Rows(r).Caption & "|" & CStr(grid(r, 1)) & "|" & CStr(grid(r, 2)) & "|" & CStr(grid(r, 3))).ToArray()
    End Function

    ''' <summary>
    ''' The first group of a new file, its first subgroup and its first analysis, as the explorer's
    ''' New Group and New Analysis make them, are the ones the client lists: each is renamed and
    ''' then deleted through the item returned, and none is left.
    ''' </summary>
    <Fact>
    Public Sub FirstItems_AreRenamedAndDeletedThroughTheItemsReturned()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".spm-cfg")
        Dim client As New ABCAnalysisClient(mvarServer.AdomdClient, file)
        Dim group As ABCAnalysisGroup = client.RegisterABCAnalyisisGroup(Nothing)
        Dim subGroup As ABCAnalysisGroup = client.RegisterABCAnalyisisGroup(group)
        Dim analysis As ABCAnalysisParameter = client(mvarServer.SalesConnection, group)
        Assert.True(client.RenameABCAnalysisParameter(analysis, "Regions") AndAlso client.UnRegisterABCAnalysisParameter(analysis), "analysis")
        Assert.True(client.RenameABCAnalysisGroup(subGroup, "Years") AndAlso client.UnRegisterABCAnalysisGroup(subGroup), "subgroup")
        Assert.True(client.RenameABCAnalysisGroup(group, "Sales") AndAlso client.UnRegisterABCAnalysisGroup(group), "group")
        Assert.Equal(0, client.ABCAnalysisGroups.Count)
        IO.File.Delete(file)
    End Sub

    ''' <summary>
    ''' A new analysis registered on a reopened file before its analyses are listed takes the next
    ''' free name, and the saved analysis stays in the list.
    ''' </summary>
    <Fact>
    Public Sub NewAnalysis_KeepsTheSavedOnesListed()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".spm-cfg")
        Dim saved As ABCAnalysisParameter = New ABCAnalysisClient(mvarServer.AdomdClient, file).RegisterABCAnalysisParameter(mvarServer.SalesConnection, Nothing)
        Dim client As New ABCAnalysisClient(mvarServer.AdomdClient, file)
        Dim added As ABCAnalysisParameter = client(mvarServer.SalesConnection, Nothing)
        Assert.Equal({"ABCAnalysis", "ABCAnalysis 1"}, client.ABCAnalysisParameters.Cast(Of ABCAnalysisParameter)().Select(Function(p) p.Name).ToArray())
        Assert.Same(added, client.ABCAnalysisParameters(1))
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub SavedAnalysis_ReopensWithItsMemberAndSegmentsEachDrilledNode()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".spm-cfg")
        Dim client As New ABCAnalysisClient(mvarServer.AdomdClient, file)
        Dim saved As ABCAnalysisParameter = client(mvarServer.SalesConnection, Nothing)
        Dim cube As Cube = saved.Cube
        Dim product As Heirarchy = cube.Dimensions.Cast(Of Dimension)().First(Function(d) d.Name = "Product").Heirarchies(0)
        Dim members As New ParserObjects(True, True)
        members.Add(New ParserObject(product.Levels(0).Members.Cast(Of Member)().First()))
        Dim measures As New ParserObjects(True, True)
        measures.Add(New ParserObject(cube.Measures.ItemByUniqueName("[Measures].[Amount]")))
        CallFriend(saved, "AddMemberMembers", members)
        CallFriend(saved, "AddMeasureMembers", measures)

        ' The program started again: a new client reads the file, and the designer's lists ask for its items.
        Dim reopened As ABCAnalysisParameter = New ABCAnalysisClient(mvarServer.AdomdClient, file).ABCAnalysisParameters(0)
        Assert.Equal("[Product].[Product].[All]", CType(OlapServerFixture.WithPasswordAnswered(Function() CallFriend(reopened, "GetMemberMembers")), ParserObjects).Cast(Of ParserObject)().Single().UniqueName)
        Assert.Equal("[Measures].[Amount]", CType(CallFriend(reopened, "GetMeasureMembers"), ParserObjects).Cast(Of ParserObject)().Single().UniqueName)

        Dim tree As New ABCAnalysisControl()
        For i As Integer = 1 To 400
            tree.ImageList16.Images.Add(New Drawing.Bitmap(16, 16))
            tree.ImageList16Olap.Images.Add(New Drawing.Bitmap(16, 16))
        Next
        CallFriend(tree, "PrepareToolbar")
        tree.ExecuteAnalyis(reopened)
        Dim table As New ABCAnalysisTableFoundSource()
        Dim simulation As New ABCAnalysisSimulationSource(reopened)
        simulation.SetValues(SimulationType.Simulation_ABC, "A:34;B:33;C:33;", "A:60;B:25;C:15;")

        ' The root's categories, then Bikes' products, in the same table.
        tree.ExecuteSelectedNode(tree.RootLevel.ABCAnalysisNodes(0))
        CallFriend(table, "PrepareGrid", tree.DataArray, simulation.ABCAnalysisSimulation)
        Assert.Contains("Total A|A Segment|1 Members|863600", GridRows(table))
        tree.ExecuteSelectedNode(tree.SuperLevels(1).ABCAnalysisNodes(0))
        CallFriend(table, "PrepareGrid", tree.DataArray, simulation.ABCAnalysisSimulation)
        Assert.Equal({"|A|Road Bike|471600", "Total A|A Segment|1 Members|471600", "|B|Mountain Bike|392000", "Total B|B Segment|1 Members|392000", "Total |Total|2 Members|863600"}, GridRows(table))
    End Sub
End Class
