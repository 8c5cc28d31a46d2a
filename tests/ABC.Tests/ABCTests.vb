Imports System.IO
Imports System.Reflection
Imports GarroTix.BIAnalysis.ABC
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports Xunit

''' <summary>
''' The ABC analysis against the OLAP stand-in, joined as the result window joins it: a parameter
''' registered for the connection gets its members and measure, the tree runs the analysis and
''' drills into the root, and the found table segments the drilled members by the simulation.
''' </summary>
Public Class ABCTests
    Implements IClassFixture(Of OlapServerFixture)

    Private ReadOnly mvarServer As OlapServerFixture

    Public Sub New(ByVal server As OlapServerFixture)
        mvarServer = server
    End Sub

    ''' <summary>
    ''' The data lists hand their items to the parameter through these Friend members.
    ''' </summary>
    Private Shared Sub CallFriend(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object)
        target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(target, args)
    End Sub

    ''' <summary>
    ''' A parameter on the cube for the member of that caption in the hierarchy's level, measured
    ''' by Amount, and a tree ready to run it with the host's (blank) icon lists.
    ''' </summary>
    Private Function PrepareAnalysis(ByVal hierarchy As String, ByVal level As Integer, ByVal caption As String, ByRef parameter As ABCAnalysisParameter) As ABCAnalysisControl
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".spm-cfg")
        Dim abc As New ABCAnalysisClient(mvarServer.AdomdClient, file)
        parameter = abc(mvarServer.SalesConnection, Nothing)
        Dim cube As Cube = parameter.Cube
        Dim members As New ParserObjects(True, True)
        Dim measures As New ParserObjects(True, True)
        For i As Integer = 0 To cube.Dimensions.Count - 1
            For j As Integer = 0 To cube.Dimensions(i).Heirarchies.Count - 1
                If cube.Dimensions(i).Heirarchies(j).UniqueName = hierarchy Then
                    members.Add(New ParserObject(cube.Dimensions(i).Heirarchies(j).Levels(level).Members.Cast(Of Member)().First(Function(m) m.Caption = caption)))
                End If
            Next
        Next
        For i As Integer = 0 To cube.Measures.Count - 1
            If cube.Measures(i).Name = "Amount" Then measures.Add(New ParserObject(cube.Measures(i)))
        Next
        CallFriend(parameter, "AddMemberMembers", members)
        CallFriend(parameter, "AddMeasureMembers", measures)

        Dim tree As New ABCAnalysisControl()
        For i As Integer = 1 To 400
            tree.ImageList16.Images.Add(New Drawing.Bitmap(16, 16))
            tree.ImageList16Olap.Images.Add(New Drawing.Bitmap(16, 16))
        Next
        CallFriend(tree, "PrepareToolbar")
        Return tree
    End Function

    <Fact>
    Public Sub RegionsByAmount_AreSegmentedAtTheChosenMemberShares()
        Dim parameter As ABCAnalysisParameter = Nothing
        Dim tree As ABCAnalysisControl = PrepareAnalysis("[Region].[Region]", 0, "All", parameter)
        tree.ExecuteAnalyis(parameter)
        Dim root As ABCAnalysisNode = tree.RootLevel.ABCAnalysisNodes(0)
        tree.ExecuteSelectedNode(root)

        ' The four regions, largest first, together the root's total.
        Dim values As Double() = tree.DataArray.Cast(Of ABCAnalysisTableCell)().Select(Function(c) c.Value).ToArray()
        Assert.Equal(4, values.Length)
        Assert.Equal(values.OrderByDescending(Function(v) v).ToArray(), values)
        Assert.Equal(root.Value, values.Sum(), 2)
        Assert.Equal(values.Sum(), tree.ABCAnalysisSummary.RunningSum, 2)

        ' A takes 25% of the members, B 25%, C the rest.
        Dim simulation As New ABCAnalysisSimulationSource(parameter)
        simulation.SetValues(SimulationType.Simulation_ABC, "A:25;B:25;C:50;", "A:60;B:25;C:15;")
        simulation.ABCAnalysisSimulation.ParentSum = tree.ABCAnalysisSummary.ParentSum
        simulation.ABCAnalysisSimulation.RunningSum = tree.ABCAnalysisSummary.RunningSum
        Dim found As New ABCAnalysisTableFoundSource()
        CallFriend(found, "PrepareGrid", tree.DataArray, simulation.ABCAnalysisSimulation)
        Dim result As ABCAnalysisSimulation = found.CurrentABCAnalysisSimulation
        Assert.Equal({1, 1, 2}, {result.SegmentNumber_A, result.SegmentNumber_B, result.SegmentNumber_C})
        Assert.Equal(values(0), result.SegmentValue_A, 2)
        Assert.Equal(values(1), result.SegmentValue_B, 2)
        Assert.Equal(values(2) + values(3), result.SegmentValue_C, 2)
    End Sub

    <Fact>
    Public Sub MemberWithoutSales_LeavesTheTreeEmpty()
        ' "Kids Bike" is never sold, so the NON EMPTY query returns no position to root the tree on.
        Dim parameter As ABCAnalysisParameter = Nothing
        Dim tree As ABCAnalysisControl = PrepareAnalysis("[Product].[Product]", 2, "Kids Bike", parameter)
        Assert.NotEqual("", parameter.MDXCommand)
        tree.ExecuteAnalyis(parameter)
        Assert.Null(tree.RootLevel)
        Assert.Equal(0, tree.SuperLevels.Count)
    End Sub

    ''' <summary>
    ''' The segment graph of the drilled root shades A, B and C as bands that follow one another, so
    ''' the last one painted covers only its own range.
    ''' </summary>
    <Fact>
    Public Sub SegmentGraph_ZonesFollowOneAnother()
        Dim parameter As ABCAnalysisParameter = Nothing
        Dim tree As ABCAnalysisControl = PrepareAnalysis("[Region].[Region]", 0, "All", parameter)
        tree.ExecuteAnalyis(parameter)
        tree.ExecuteSelectedNode(tree.RootLevel.ABCAnalysisNodes(0))
        Dim graph As New ABCAnalysisGraph2DSourceSegments()
        graph.GetType().GetMethod("PrepareGraph", BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {GetType(Array).MakeByRefType(), GetType(ABCAnalysisSummary).MakeByRefType()}, Nothing).Invoke(graph, {tree.DataArray, tree.ABCAnalysisSummary})
        Dim zones = graph.Graph2DControl.ChartArea.PlotArea.AlarmZones.Cast(Of C1.Win.C1Chart.AlarmZone)().ToArray()
        Assert.Equal({"Zone A", "Zone B", "Zone C"}, zones.Select(Function(z) z.Name).ToArray())
        Assert.Equal({0, tree.ABCAnalysisSummary.SegmentValue_A, tree.ABCAnalysisSummary.SegmentValue_A + tree.ABCAnalysisSummary.SegmentValue_B}, zones.Select(Function(z) z.LowerExtent).ToArray())
    End Sub

    ''' <summary>
    ''' Change Connection to another cube points the analysis's query at that cube, and a root node
    ''' style saved with a fractional font size (the dialog's usual 8.25) comes back with that size.
    ''' </summary>
    <Fact>
    Public Sub ChangedCubeAndRootStyle_ReachTheQueryAndTheTree()
        Dim parameter As ABCAnalysisParameter = Nothing
        Dim tree As ABCAnalysisControl = PrepareAnalysis("[Region].[Region]", 0, "All", parameter)
        Dim style As New ABCAnalysisNode With {.Font = New Drawing.Font("Tahoma", 8.25F)}
        parameter.ItemRootNode = style.BuildString()
        tree.ExecuteAnalyis(parameter)
        Assert.Equal(8.25F, tree.RootLevel.ABCAnalysisNodes(0).Font.Size)

        parameter.ChangeConnection("", "", "Sales Copy")
        Assert.Contains("[Sales Copy]", parameter.MDXCommand)
    End Sub
End Class
