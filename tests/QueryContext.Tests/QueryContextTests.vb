' Runs the MDX query pipeline against the Sales cube of the shared OlapServerFixture.
' ParserDesigner writes select and from clauses from axis objects. QueryMDXParser and
' CommonRoutines.ParseMdxCommand read a query back into clauses or into a QueryResult. The
' result's QueryDrillDown and GetIsolateMdxCommand then derive filtered, sorted and isolated
' queries. Each test either compares clause text or runs the produced MDX through Execute and
' checks an axis's captions, relying on the cube's order Bikes, Clothing, Accessories and North,
' South, East, West.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports Xunit
Imports Adomd = Microsoft.AnalysisServices.AdomdClient

''' <summary>
''' The MDX parser and the query context against the stand-in server: the
''' designer writes a query from its axis objects, the query context parses it back, builds the
''' headers of its result and derives filtered and sorted queries from it.
''' </summary>
Public Class QueryContextTests
    Implements IClassFixture(Of OlapServerFixture)

    ''' <summary>
    ''' Three row positions, one per category, against a single Amount column.
    ''' </summary>
    Private Const CategoriesByAmount As String = "SELECT {[Measures].[Amount]} ON AXIS(0), {[Product].[Product].[Category].Members} ON AXIS(1) FROM [Sales]"
    ''' <summary>
    ''' Crosses the three categories with the four regions: twelve row positions, each holding a
    ''' category member then a region member.
    ''' </summary>
    Private Const CategoriesByRegions As String = "SELECT {[Measures].[Amount]} ON AXIS(0), {[Product].[Product].[Category].Members} * {[Region].[Region].[Region].Members} ON AXIS(1) FROM [Sales]"
    ''' <summary>
    ''' The fixture is created once for the class by xUnit's IClassFixture, so every test shares one
    ''' server and one SalesCube.
    ''' </summary>
    Private ReadOnly mvarServer As OlapServerFixture

    Public Sub New(ByVal server As OlapServerFixture)
        mvarServer = server
    End Sub

    ''' <summary>
    ''' The cube reports failure through errorInfo rather than by throwing, so the assertion turns
    ''' any error into a test failure with the MDX as its message; the cell set is returned only
    ''' when no error was reported.
    ''' </summary>
    Private Function Execute(ByVal mdx As String) As Adomd.CellSet
        Dim errorInfo As VirtualErrorInfoBase = Nothing
        Dim cellSet As Adomd.CellSet = mvarServer.SalesCube.ExecuteCellSet(mdx, errorInfo)
        Assert.True(errorInfo Is Nothing, mdx)
        Return cellSet
    End Function

    ''' <summary>
    ''' Reads only Members(0) of each position, so on a crossjoined axis it gives the outer
    ''' hierarchy's captions, one per position.
    ''' </summary>
    Private Shared Function Captions(ByVal axis As Adomd.Axis) As String()
        Return axis.Positions.Cast(Of Adomd.Position)().Select(Function(p) p.Members(0).Caption).ToArray()
    End Function

    ''' <summary>
    ''' Parses the text into a fresh QueryResult first, then executes it and attaches the cell set.
    ''' The ByRef cell set lets the caller take members from the same cell set the result holds,
    ''' which the drill-down calls below are given.
    ''' </summary>
    Private Function ParsedResult(ByVal mdx As String, ByRef cellSet As Adomd.CellSet) As QueryResult
        Dim result As New QueryResult(mvarServer.SalesCube, mdx)
        CommonRoutines.ParseMdxCommand(mdx, result)
        cellSet = Execute(mdx)
        result.CellSet = cellSet
        Return result
    End Function

    ''' <summary>
    ''' The row designer, given a level, writes AllMembers rather than Members; the parser's
    ''' FromClause gives the cube name without its brackets.
    ''' </summary>
    <Fact>
    Public Sub DesignerQuery_ParsesBackIntoItsAxes()
        Dim cube As Server.Cube = mvarServer.SalesCube
        Dim columns As New ParserObjects
        columns.Add(New ParserObject(cube.Measures.Cast(Of Server.Measure)().First(Function(m) m.UniqueName = "[Measures].[Amount]")))
        Dim rows As New ParserObjects
        rows.Add(New ParserObject(cube.LevelFromUniqueName("[Product].[Product].[Category]")))
        ' SelectClause is read only after PrepareMdxCommand has returned True for the axis it was
        ' prepared for.
        Dim columnDesigner As New ParserDesigner(columns, "", "", True, True, False)
        Assert.True(columnDesigner.PrepareMdxCommand(ParserAxisIndex.AxisIndexColumns))
        Dim rowDesigner As New ParserDesigner(rows, "", "", True, True, False)
        Assert.True(rowDesigner.PrepareMdxCommand(ParserAxisIndex.AxisIndexRows))
        ' The pieces are joined in query order: the AXIS(0) clause, then the AXIS(1) clause, then
        ' FROM with the cube's name.
        Dim mdx As String = columnDesigner.SelectClause & rowDesigner.SelectClause & columnDesigner.FromClause(cube.Name)

        Dim parsed As New QueryMDXParser(mdx)
        Assert.Contains("[Measures].[Amount]", parsed.Axis0Clause)
        Assert.Contains("[Product].[Product].[Category].AllMembers", parsed.Axis1Clause)
        Assert.Equal("Sales", parsed.FromClause)
        Dim cellSet As Adomd.CellSet = Execute(mdx)
        Assert.Equal({"Bikes", "Clothing", "Accessories"}, Captions(cellSet.Axes(1)))
    End Sub

    ''' <summary>
    ''' The function is attached to the Product hierarchy, not to the level, and the designer wraps
    ''' the level's set in it. TopCount by 2 on Amount leaves the two largest categories, Bikes then
    ''' Clothing in this cube.
    ''' </summary>
    <Fact>
    Public Sub DesignerQuery_WrapsHierarchyInItsFunctions()
        Dim cube As Server.Cube = mvarServer.SalesCube
        Dim rows As New ParserObjects
        rows.Add(New ParserObject(cube.LevelFromUniqueName("[Product].[Product].[Category]")))
        Dim topTwo As New Server.CPInnerFunction With {.FunctionName = "TopCount"}
        topTwo.FunctionParameters.Add(New Server.CPInnerFunctionParameter With {.ParameterValueNumeric = 2, .ParameterExpression = "[Measures].[Amount]"})
        Dim product As New Server.CPHeirarchy(cube.HeirarchyFromUniqueName("[Product].[Product]"))
        product.CPInnerFunctions.Add(topTwo, True)
        Dim rowDesigner As New ParserDesigner(rows, "", "", True, True, False)
        rowDesigner.CPHeirarchies = New Server.CPHeirarchies From {product}
        Assert.True(rowDesigner.PrepareMdxCommand(ParserAxisIndex.AxisIndexRows))

        Dim mdx As String = "SELECT {[Measures].[Amount]} ON AXIS(0)" & rowDesigner.SelectClause & rowDesigner.FromClause(cube.Name)
        Assert.Contains("TopCount", mdx)
        Assert.Equal({"Bikes", "Clothing"}, Captions(Execute(mdx).Axes(1)))
    End Sub

    ''' <summary>
    ''' Three hierarchies on one axis through the subtotal preparation; only the clause's shape is
    ''' checked, beginning with SELECT and ending with the axis suffix.
    ''' </summary>
    <Fact>
    Public Sub DesignerSubTotals_KeepTheSelectOfThreeHierarchies()
        Dim cube As Server.Cube = mvarServer.SalesCube
        Dim columns As New ParserObjects
        For Each level As String In {"[Product].[Product].[Category]", "[Date].[Date].[Year]", "[Region].[Region].[Region]"}
            columns.Add(New ParserObject(cube.LevelFromUniqueName(level)))
        Next
        Dim designer As New ParserDesigner(columns, "", "", True, True, False)
        designer.PrepareSubTotalMdxCommand1(ParserAxisIndex.AxisIndexColumns)
        Assert.StartsWith("SELECT", designer.SelectClause)
        Assert.EndsWith("ON AXIS(0)", designer.SelectClause)
    End Sub

    ''' <summary>
    ''' The axes are numbered bare (ON 0 to ON 3). SelectClause joins the four sets with a comma and
    ''' CRLF, in axis order, and ParseMdxCommand makes one query axis object per axis.
    ''' </summary>
    <Fact>
    Public Sub FourAxisQuery_ParsesEveryAxis()
        Dim mdx As String = "SELECT {[Measures].[Amount]} ON 0, {[Product].[Product].[Category].Members} ON 1, {[Date].[Date].[Year].Members} ON 2, {[Region].[Region].[Region].Members} ON 3 FROM [Sales]"
        Dim parsed As New QueryMDXParser(mdx)
        Assert.Equal(String.Join("," & vbCrLf, "{[Measures].[Amount]}", "{[Product].[Product].[Category].Members}", "{[Date].[Date].[Year].Members}", "{[Region].[Region].[Region].Members}"), parsed.SelectClause)
        Dim result As New QueryResult(mvarServer.SalesCube, mdx)
        CommonRoutines.ParseMdxCommand(mdx, result)
        Assert.Equal(4, result.QueryAxisObjects.Count)
        Assert.Contains("{[Date].[Date].[Year].Members}", result.SelectClause)
    End Sub

    ''' <summary>
    ''' Each axis gets its own QueryTableParser, and both fill one shared properties collection,
    ''' rows before columns. The row parser keeps the row captions in cell set order.
    ''' </summary>
    <Fact>
    Public Sub CellSetAxes_BuildRowAndColumnHeaders()
        Dim cellSet As Adomd.CellSet = Execute("SELECT {[Region].[Region].[Region].Members} ON AXIS(0), {[Product].[Product].[Category].Members} ON AXIS(1) FROM [Sales] WHERE [Measures].[Amount]")
        Dim properties As New CPTableMemberProperties
        Dim rowParser As New QueryTableParser(Nothing, mvarServer.SalesCube, cellSet.Axes(1))
        rowParser.PrepareTableGridInfo(properties, TableAxisIndexEnum.AxisIndexRow)
        Dim columnParser As New QueryTableParser(Nothing, mvarServer.SalesCube, cellSet.Axes(0))
        columnParser.PrepareTableGridInfo(properties, TableAxisIndexEnum.AxisIndexColumn)

        Assert.True(rowParser.ParserOK)
        Assert.Equal("[Product].[Product]", rowParser.Hierarchies(0).HiearchyUniqueName)
        Assert.Equal({"Bikes", "Clothing", "Accessories"}, rowParser.Hierarchies(0).ParserMembers.Cast(Of QueryTableParserMember)().Select(Function(m) m.Caption).ToArray())
        Assert.True(columnParser.ParserOK)
        Assert.Equal({"North", "South", "East", "West"}, columnParser.Hierarchies(0).ParserMembers.Cast(Of QueryTableParserMember)().Select(Function(m) m.Caption).ToArray())
        ' With a single hierarchy on the rows, the rendered row header is expected to take one
        ' fixed column.
        Assert.Equal(1, rowParser.GetFixedColumnCount(DisplayModeEnum.Rendering))
    End Sub

    ''' <summary>
    ''' Bikes is the first row position. A row TableMember of the Category level makes GetFilterMdx
    ''' drop that member, leaving Clothing and Accessories in their order.
    ''' </summary>
    <Fact>
    Public Sub FilterOnRowMember_DropsItFromTheResult()
        Dim cellSet As Adomd.CellSet = Nothing
        Dim result As QueryResult = ParsedResult(CategoriesByAmount, cellSet)
        Dim bikes As Adomd.Member = cellSet.Axes(1).Positions(0).Members(0)
        Dim category As Server.Level = mvarServer.SalesCube.LevelFromUniqueName("[Product].[Product].[Category]")

        Dim filtered As String = result.QueryDrillDown.GetFilterMdx(New TableMember(bikes, category, TableAxisIndexEnum.AxisIndexRow))
        Assert.Equal({"Clothing", "Accessories"}, Captions(Execute(filtered).Axes(1)))
    End Sub

    ''' <summary>
    ''' Sorts the rows by the North column: cellMembers holds only the column member, and the cell
    ''' pairs it with the first parsed measure.
    ''' </summary>
    <Fact>
    Public Sub SortOnCell_OrdersRowsByItsColumn()
        Dim cellSet As Adomd.CellSet = Nothing
        Dim result As QueryResult = ParsedResult("SELECT {[Region].[Region].[Region].Members} ON AXIS(0), {[Product].[Product].[Category].Members} ON AXIS(1) FROM [Sales] WHERE ([Measures].[Amount])", cellSet)
        Dim north As Adomd.Member = cellSet.Axes(0).Positions(0).Members(0)
        Dim region As Server.Level = mvarServer.SalesCube.LevelFromUniqueName("[Region].[Region].[Region]")
        Dim cellMembers As New List(Of ITableMember) From {New TableMember(north, region, TableAxisIndexEnum.AxisIndexColumn)}
        Dim cell As New TableCell(result.QueryMeasures(0), cellMembers)

        ' BASC is the MDX Order flag that sorts ascending across hierarchy boundaries.
        Dim sorted As Adomd.CellSet = Execute(result.QueryDrillDown.OnIsolateCellOrder(cellMembers(0), cell, "BASC"))
        ' Cells(0, r) is column 0, North, at row r; the three rows are the three categories.
        Dim northAmounts = Enumerable.Range(0, 3).Select(Function(r) Convert.ToDouble(sorted.Cells(0, r).Value)).ToArray()
        Assert.Equal(northAmounts.OrderBy(Function(v) v).ToArray(), northAmounts)
        Assert.NotEqual({"Bikes", "Clothing", "Accessories"}, Captions(sorted.Axes(1)))
    End Sub

    ''' <summary>
    ''' Categories sit on columns here, so Cells(c) indexes the single row by column. The threshold
    ''' is the second largest amount: amounts 500, 100, 300 give 300, so the two columns holding 500
    ''' and 300 are expected, in their axis order.
    ''' </summary>
    <Fact>
    Public Sub IsolateCellMax_OnColumnsOnly_KeepsTheColumnsAtOrAboveTheValue()
        Dim cellSet As Adomd.CellSet = Nothing
        Dim result As QueryResult = ParsedResult("SELECT {[Product].[Product].[Category].Members} ON AXIS(0) FROM [Sales] WHERE ([Measures].[Amount])", cellSet)
        Dim amounts = Enumerable.Range(0, 3).Select(Function(c) Convert.ToDouble(cellSet.Cells(c).Value)).ToArray()
        Dim threshold As Double = amounts.OrderByDescending(Function(v) v).ElementAt(1)
        Dim bikes As Adomd.Member = cellSet.Axes(0).Positions(0).Members(0)
        Dim category As Server.Level = mvarServer.SalesCube.LevelFromUniqueName("[Product].[Product].[Category]")
        Dim cellMembers As New List(Of ITableMember) From {New TableMember(bikes, category, TableAxisIndexEnum.AxisIndexColumn)}

        Dim isolated As String = result.QueryDrillDown.GetIsolateCellMax(cellMembers(0), New TableCell(result.QueryMeasures(0), cellMembers), threshold)
        ' The indexed Where pairs each caption with the amount at the same position, since both
        ' come from axis 0 in order.
        Dim expected = Captions(cellSet.Axes(0)).Where(Function(name, c) amounts(c) >= threshold).ToArray()
        Assert.Equal(expected, Captions(Execute(isolated).Axes(0)))
    End Sub

    ''' <summary>
    ''' A subselect in FROM is exposed as InnerQuery with its own axis clauses. ChangeCubeName keeps
    ''' the parenthesised subselect instead of writing a bare cube name; the pattern allows any
    ''' whitespace around the parenthesis.
    ''' </summary>
    <Fact>
    Public Sub SubqueryInFrom_IsKeptWhenTheCubeNameChanges()
        Dim parsed As New QueryMDXParser("SELECT {[Measures].[Amount]} ON AXIS(0) FROM (SELECT {[Product].[Product].[Category].Members} ON AXIS(0) FROM [Sales])")
        Assert.NotNull(parsed.InnerQuery)
        Assert.Contains("[Product].[Product].[Category].Members", parsed.InnerQuery.Axis0Clause)
        Dim rebuilt As String = parsed.ChangeCubeName("Sales")
        Assert.Matches("FROM\s*\(\s*SELECT", rebuilt)
    End Sub

    ''' <summary>
    ''' Empty set on columns, shown as a pivot axis set.
    ''' </summary>
    <Fact>
    Public Sub ExtractDimensions_WithNothingOnColumns_StillListsTheRowHierarchy()
        Dim cellSet As Adomd.CellSet = Nothing
        Dim result As QueryResult = ParsedResult("SELECT {} ON AXIS(0), {[Product].[Product].[Category].Members} ON AXIS(1) FROM [Sales]", cellSet)
        result.DisplayMode = DisplayModeEnum.dmPivot_AxisSet
        Dim rows As GarroTix.Strings.CPStrings = Nothing
        Dim columns As GarroTix.Strings.CPStrings = Nothing

        ' Both lists go in as Nothing and come back filled: rows with the Product hierarchy,
        ' columns empty.
        result.ExtractDimensions(rows, columns)
        Assert.Equal({"[Product].[Product]"}, rows.Cast(Of String)().ToArray())
        Assert.Empty(columns)
    End Sub

    ''' <summary>
    ''' A ParserObject made from a plain string has no known object type.
    ''' </summary>
    <Fact>
    Public Sub NonEmptyCrossJoinSlicer_AddsNoMemberForAnObjectOfNoType()
        Dim bikes As New ParserObject(mvarServer.SalesCube.MemberFromUniqueName("[Product].[Product].[Category].&[Bikes]"))
        Dim alone As String = New ParserNonEmptyCrossJoin().WhereClause(New ParserObjects From {bikes})
        ' The WHERE clause for Bikes alone must equal the one for Bikes plus the untyped object,
        ' so the untyped object adds nothing.
        Assert.Equal(alone, New ParserNonEmptyCrossJoin().WhereClause(New ParserObjects From {bikes, New ParserObject(CObj("none"))}))
    End Sub

    ''' <summary>
    ''' Hierarchies are added in the axis's order, Product then Region.
    ''' </summary>
    <Fact>
    Public Sub QueryHierarchies_CrossJoinTheMembersOfEveryHierarchyOnTheAxis()
        Dim cellSet As Adomd.CellSet = Execute(CategoriesByRegions)
        Dim hierarchies As New CPQueryHierarchies
        hierarchies.Add(mvarServer.SalesCube.HeirarchyFromUniqueName("[Product].[Product]"))
        hierarchies.Add(mvarServer.SalesCube.HeirarchyFromUniqueName("[Region].[Region]"))
        ' The set built from axis 1 is optimized and wrapped in braces; it must give 3 categories
        ' times 4 regions, 12 positions.
        Dim rows As String = CommonRoutines.OptimizeMdxCommand(hierarchies.GetDimensionMdxCommand(mvarServer.SalesCube, cellSet.Axes(1), False))
        Assert.Equal(12, Execute("SELECT {[Measures].[Amount]} ON AXIS(0), {" & rows & "} ON AXIS(1) FROM [Sales]").Axes(1).Positions.Count)
    End Sub

    ''' <summary>
    ''' Isolating Bikes on a two-hierarchy row axis in simple grid display.
    ''' </summary>
    <Fact>
    Public Sub IsolateRowMember_OfTwoRowHierarchies_KeepsTheOtherHierarchysMembers()
        Dim cellSet As Adomd.CellSet = Nothing
        Dim result As QueryResult = ParsedResult(CategoriesByRegions, cellSet)
        result.DisplayMode = DisplayModeEnum.SimpleGrid
        Dim bikes As Adomd.Member = cellSet.Axes(1).Positions(0).Members(0)
        ' The isolated set keeps Bikes as the first member of every position and each of the four
        ' regions as the second, so four positions.
        Dim rows As String = CommonRoutines.OptimizeMdxCommand(result.GetIsolateMdxCommand(bikes, TableAxisIndexEnum.axRowIndex))
        Dim isolated As Adomd.Axis = Execute("SELECT {[Measures].[Amount]} ON AXIS(0), " & rows & " ON AXIS(1) FROM [Sales]").Axes(1)
        Assert.Equal({"North", "South", "East", "West"}, isolated.Positions.Cast(Of Adomd.Position)().Select(Function(p) p.Members(1).Caption).ToArray())
        Assert.All(Captions(isolated), Sub(c) Assert.Equal("Bikes", c))
    End Sub

    ''' <summary>
    ''' Two PrepareWithMembers calls must leave the function's WITH text equal to the member's own
    ''' single declaration, not two copies.
    ''' </summary>
    <Fact>
    Public Sub FunctionWithMembers_PreparedTwice_DeclaresTheLocalMemberOnce()
        Dim product As Server.Heirarchy = mvarServer.SalesCube.HeirarchyFromUniqueName("[Product].[Product]")
        Dim twice As New Server.LocalCalculatedMember(mvarServer.SalesCube.MemberFromUniqueName("[Product].[Product].[Category].&[Bikes]")) With {
            .Name = "Twice", .UniqueName = "[Product].[Product].[Twice]", .Expression = "[Product].[Product].[Category].&[Bikes] * 2"}
        product.LocalCalculatedMembers.Add(twice)
        ' The member is added to the hierarchy the whole class shares, so Finally removes it even
        ' when an assertion fails, leaving the hierarchy as the other tests expect it.
        Try
            Dim topTwo As New ParserFunction With {.FunctionName = "TopCount"}
            topTwo.FunctionParameters.Add(New ParserFunctionParameter With {.ParameterExpression = "[Measures].[Amount]", .ParameterMembersExpression = twice.UniqueName})
            topTwo.PrepareWithMembers(mvarServer.SalesCube)
            topTwo.PrepareWithMembers(mvarServer.SalesCube)
            Assert.Equal(twice.WithMemberExpression, topTwo.WithMemberExpression)
        Finally
            product.LocalCalculatedMembers.Remove(twice)
        End Try
    End Sub

    ''' <summary>
    ''' A Filter function whose parameter carries the NOT operator and a NOT condition excluding
    ''' Bikes.
    ''' </summary>
    <Fact>
    Public Sub NonEmptyCrossJoinFilter_WithNot_LeavesTheMemberOut()
        Dim notBikes As New ParserFunction With {.FunctionName = "Filter"}
        notBikes.FunctionParameters.Add(New ParserFunctionParameter With {.ParameterOperator = ParserParameterOperator.OperatorNot,
            .ParameterMembersExpression = "NOT ([Product].[Product].CurrentMember IS [Product].[Product].[Category].&[Bikes])"})
        Dim crossJoin As New ParserNonEmptyCrossJoin With {.ParserFunctions = New ParserFunctions From {notBikes}}
        ' The function is given the text Filter( and the category set joined by a bar; its
        ' optimized output must leave Clothing and Accessories only.
        Dim rows As String = CommonRoutines.OptimizeMdxCommand(crossJoin.GetSetFunctionMDX("Filter(|{[Product].[Product].[Category].Members}"))
        Assert.Equal({"Clothing", "Accessories"}, Captions(Execute("SELECT {[Measures].[Amount]} ON AXIS(0), " & rows & " ON AXIS(1) FROM [Sales]").Axes(1)))
    End Sub
End Class
