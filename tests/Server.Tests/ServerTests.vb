' Checks the OLAP object model against a server that OlapServerFixture starts once and shares with
' every test in the class. The tests cover reading cube metadata, running MDX through
' ExecuteCellSet and CPAsynQuery, building captions and MDX for levels, members, time members and
' inner functions, searching levels and members, and grouping KPIs. Some tests change the
' registered connections file in the user's Personal folder and always put it back in a Finally
' block. Any message box the code under test opens is closed by a Windows Forms timer that polls
' Application.OpenForms while the call runs.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports Xunit

''' <summary>
''' The OLAP object model against the stand-in server: a registered connection opens its cube,
''' whose metadata and query results come from the server.
''' </summary>
Public Class ServerTests
    Implements IClassFixture(Of OlapServerFixture)

    ''' <summary>
    ''' xUnit builds this fixture once for the class and passes the same instance to every test, so
    ''' the server, its port and SalesCube are shared by all tests here.
    ''' </summary>
    Private ReadOnly mvarServer As OlapServerFixture
    ''' <summary>The file the client keeps its users' registered connections in.</summary>
    Private Shared ReadOnly RegisteredConnectionsFile As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "GarroTix.CubePlayer.Client", "RegisteredConnections.spm-cfg")

    ''' <summary>
    ''' xUnit creates a new ServerTests for each test and injects the shared fixture here.
    ''' </summary>
    Public Sub New(ByVal server As OlapServerFixture)
        mvarServer = server
    End Sub

    <Fact>
    Public Sub RegisteredConnection_ReadsCubeMetadataDownToMembers()
        Dim oCube As Cube = mvarServer.SalesCube
        Assert.NotNull(oCube)
        Assert.Equal("Sales", oCube.Name)
        Dim oDimension As Dimension = Nothing
        ' Takes the first dimension that is not the measures dimension, and Exit For stops at that
        ' first match.
        For i As Integer = 0 To oCube.Dimensions.Count - 1
            If oCube.Dimensions(i).UniqueName <> "[Measures]" Then oDimension = oCube.Dimensions(i) : Exit For
        Next
        Assert.NotNull(oDimension)
        Dim oHierarchy As Heirarchy = oDimension.Heirarchies(0)
        ' At least two levels are required, because the test reads the second level, Levels(1).
        Assert.True(oHierarchy.Levels.Count > 1)
        Dim oLevel As Level = oHierarchy.Levels(1)
        Assert.True(oLevel.Members.Count > 0)
        ' StartsWith takes the expected prefix first, so each member's unique name must begin with
        ' its level's, e.g. "[Product].[Product].[Category]" before
        ' "[Product].[Product].[Category].&[Bikes]".
        Assert.StartsWith(oLevel.UniqueName, oLevel.Members.Cast(Of Member)().First().UniqueName)
        Assert.True(oCube.Measures.Count > 0)
    End Sub

    <Fact>
    Public Sub ExecuteCellSet_ReturnsComputedCells()
        Dim errorInfo As VirtualErrorInfoBase = Nothing
        ' ExecuteCellSet gives the cell set as its result and reports a failure only through the
        ' ByRef errorInfo.
        Dim cs = mvarServer.SalesCube.ExecuteCellSet("SELECT [Measures].MEMBERS ON 0 FROM [Sales]", errorInfo)
        Assert.Null(errorInfo)
        Assert.True(cs.Cells.Count > 0)
        ' The value must be IConvertible so callers can turn it into a number with CDbl.
        Assert.IsAssignableFrom(Of IConvertible)(cs.Cells(0).Value)
    End Sub

    ''' <summary>
    ''' A synchronous run on a connection the caller opened, while the cube's database is not
    ''' connected: the query runs on that connection.
    ''' </summary>
    <Fact>
    Public Sub AsynQuery_SynchronousRunWhileTheDatabaseIsNotConnected_GivesTheCellset()
        ' The Database and Cube are built new here rather than taken from the fixture, so the
        ' database has no connection; the query can only run on the connection passed at
        ' ExecuteQuery.
        Dim oCube As New Cube(New Database(mvarServer.SalesCube.Server, "Sales"), "Sales")
        Dim oConnection As New Microsoft.AnalysisServices.AdomdClient.AdomdConnection("Data Source=http://127.0.0.1:" & mvarServer.Port & "/xmla;Catalog=Sales;User ID=u;Password=p")
        oConnection.Open()
        Dim oQuery As New CPAsynQuery(oCube) With {.MdxCommand = "SELECT [Measures].MEMBERS ON 0 FROM [Sales]"}
        ' The connection opened above is handed in, and the run completes before the call returns,
        ' so LastError and Cellset can be read right after.
        oQuery.ExecuteQuery(oConnection)
        Assert.Null(oQuery.LastError)
        Assert.True(oQuery.Cellset.Cells.Count > 0)
    End Sub

    <Fact>
    Public Sub ExecuteCellSet_OnUnknownCube_ReturnsServerError()
        Dim errorInfo As VirtualErrorInfoBase = Nothing
        ' An unknown cube must come back as Nothing plus an error object; if ExecuteCellSet threw
        ' instead, this test would fail.
        Dim cs = mvarServer.SalesCube.ExecuteCellSet("SELECT [Measures].MEMBERS ON 0 FROM [NoSuchCube]", errorInfo)
        Assert.Null(cs)
        Assert.NotNull(errorInfo)
    End Sub

    <Fact>
    Public Sub ExecuteCellSet_SetInSlicerTuple_IsCrossJoinedWithTheTuplesMembers()
        Dim errorInfo As VirtualErrorInfoBase = Nothing
        ' The slicer tuple mixes a measure with a set of two regions, so the single cell is
        ' expected to hold Bikes' Amount over North and South together, 428000.
        Dim cs = mvarServer.SalesCube.ExecuteCellSet("SELECT [Product].[Product].[Category].&[Bikes] ON 0 FROM [Sales] WHERE ([Measures].[Amount], " &
                                                     "{[Region].[Region].[Region].&[North], [Region].[Region].[Region].&[South]})", errorInfo)
        Assert.Null(errorInfo)
        Assert.Equal(428000.0, CDbl(cs.Cells(0).Value))
    End Sub

    <Fact>
    Public Sub ExecuteCellSet_CalculatedMeasureOverSlicerOfSeveralMembers_IsComputedFromTheirTotals()
        Dim errorInfo As VirtualErrorInfoBase = Nothing
        Dim cs = mvarServer.SalesCube.ExecuteCellSet("SELECT [Measures].[Average Price] ON 0, [Product].[Product].[Category].&[Bikes] ON 1 FROM [Sales] " &
                                                     "WHERE {[Region].[Region].[Region].&[North], [Region].[Region].[Region].&[South]}", errorInfo)
        Assert.Null(errorInfo)
        ' The third argument of Assert.Equal is the precision, here 6 decimal places. The expected
        ' value is the 428000 total divided by 390, so the calculated measure must be taken from
        ' the totals over both regions, not region by region.
        Assert.Equal(428000.0 / 390, CDbl(cs.Cells(0).Value), 6)
    End Sub

    <Fact>
    Public Sub LevelCaption_ShowsEachLevelsOwnFunction()
        Dim oCategory As Level = mvarServer.SalesCube.LevelFromUniqueName("[Product].[Product].[Category]")
        Dim oTopTwo As New CPInnerFunction With {.FunctionName = "TopCount"}
        oTopTwo.FunctionParameters.Add(New CPInnerFunctionParameter With {.ParameterValueNumeric = 2, .ParameterExpression = "[Measures].[Amount]"})
        ' The caption is the level's caption followed by " , " and the function; the numeric
        ' parameter comes first, and the measure appears by its caption (Amount), not its unique
        ' name.
        Assert.Equal("Category , TopCount(2, Amount)", New CPLevel(oCategory) With {.CPInnerFunction = oTopTwo}.Caption)

        Dim oOverHundred As New CPInnerFunction With {.FunctionName = "Filter"}
        ' OperatorMore is written as ">" in the caption, giving "Filter(Amount > 100)".
        oOverHundred.FunctionParameters.Add(New CPInnerFunctionParameter With {.ParameterValueNumeric = 100, .ParameterExpression = "[Measures].[Amount]",
                                                                               .ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorMore})
        Dim oFiltered As New CPLevel(oCategory) With {.CPInnerFunction = oOverHundred}
        ' A CPLevel wrapping another CPLevel with no function of its own shows only the inner
        ' level's caption and function.
        Assert.Equal("Category , Filter(Amount > 100)", New CPLevel(oFiltered).Caption)
        ' When both levels carry a function, the inner one's comes first and the outer one's is
        ' appended after a further " , ".
        Assert.Equal("Category , Filter(Amount > 100) , TopCount(2, Amount)", New CPLevel(oFiltered) With {.CPInnerFunction = oTopTwo}.Caption)
    End Sub

    <Fact>
    Public Sub InnerFunctionWithMembers_TakeOnlyTheHelperRecordsTheParameterNames()
        Dim oFunction As New CPInnerFunction With {.FunctionName = "TopCount"}
        ' Two helper records are separated by "€$€$€$€$€". Inside each record, fields are
        ' KEY|=|;value pairs joined by "€€||€€||€€". The first record has UNIQUENAMETOCOMPARE
        ' "[Two Bikes].Item(0)", and the second is the [Extra] member.
        oFunction.FunctionHelperExpression = "UNIQUENAME|=|;[Two Bikes]€€||€€||€€UNIQUENAMETOCOMPARE|=|;[Two Bikes].Item(0)€€||€€||€€ISSERVERDEFINED|=|;NO€€||€€||€€" &
            "EXPRESSION|=|;{[Product].[Product].[Category].&[Bikes]}€€||€€||€€HIERARCHY|=|;[Product].[Product]€€||€€||€€NAME|=|;Two Bikes€€||€€||€€TYPE|=|;LCS" &
            "€$€$€$€$€UNIQUENAME|=|;[Product].[Product].[All].[Extra]€€||€€||€€UNIQUENAMETOCOMPARE|=|;[Product].[Product].[All].[Extra]€€||€€||€€" &
            "ISSERVERDEFINED|=|;NO€€||€€||€€EXPRESSION|=|;1€€||€€||€€HIERARCHY|=|;[Product].[Product]€€||€€||€€NAME|=|;Extra€€||€€||€€TYPE|=|;LCM"
        Dim oParameter As New CPInnerFunctionParameter With {.ParameterValueNumeric = 2, .ParameterExpression = "[Measures].[Amount]",
                                                             .ParameterMembersExpression = "[Product].[Product].[Category].&[Clothing]"}
        oFunction.FunctionParameters.Add(oParameter)
        ' The parameter's members expression refers to no helper record, so no WITH declaration is
        ' produced.
        oFunction.PrepareWithMembers(mvarServer.SalesCube)
        Assert.Equal("", oFunction.WithExpression)

        ' Pieces of a members expression are separated by "|". The added "[Two Bikes].Item(0)"
        ' matches the first record's UNIQUENAMETOCOMPARE, so only that record is used.
        oParameter.ParameterMembersExpression = "[Product].[Product].[Category].&[Clothing]|[Two Bikes].Item(0)"
        oFunction.PrepareWithMembers(mvarServer.SalesCube)
        ' Only the set named by the parameter is declared, with tokens joined by "|". The [Extra]
        ' record, which no parameter names, does not appear.
        Assert.Equal("SET|[Two Bikes]|AS|'|{[Product].[Product].[Category].&[Bikes]}|'||", oFunction.WithExpression)
    End Sub

    ''' <summary>
    ''' An Oracle-style server name that no registered connection names: the program asks for the
    ''' password (the user from the name), connects with it, and then finds that server connected.
    ''' </summary>
    <Fact>
    Public Sub OracleNameWithoutConnection_AsksThePassword_AndFindsTheServerConnected()
        Dim MyClient As New Client()
        ' The "ORACLE:" prefix is followed by a connection string that gives a User ID but no
        ' password.
        Dim MyName As String = "ORACLE:Data Source=http://127.0.0.1:" & mvarServer.Port & "/xmla;User ID=u"
        Dim MyError As VirtualErrorInfoBase = Nothing
        ' The fixture's helper answers the password dialog that this Cube call opens; without it
        ' the call would wait on the modal dialog.
        Dim MyCube As Cube = OlapServerFixture.WithPasswordAnswered(Function() MyClient.Cube(MyName, "Sales", "Sales", MyError))
        Assert.Equal("Sales", MyCube.Name)
        ' The client must hand back the very same Server object for that name, which shows the
        ' connection made while asking for the password is kept under the name.
        Assert.Same(MyCube.Server, MyClient.Server(MyName))
    End Sub

    ''' <summary>
    ''' A registration whose file cannot be written is not saved with the next registration.
    ''' </summary>
    <Fact>
    Public Sub RegistrationThatCouldNotBeSaved_IsNotSavedLater()
        Dim MyClient As New Client()
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyFile As String = RegisteredConnectionsFile
        ' The real file is moved aside and a directory is created at its path, so any attempt to
        ' write the file fails.
        IO.File.Move(MyFile, MyFile & ".bak")
        IO.Directory.CreateDirectory(MyFile)
        Try
            ' RegisterConnection reports the failed save by returning False.
            Assert.False(MyClient.RegisterConnection(New Connection(MyClient, "Failed", "", "http://127.0.0.1:1/xmla", "", "Sales", "Sales", Date.Now), MyError))
        Finally
            ' The directory must be removed before the backup can be moved back onto the same
            ' path.
            IO.Directory.Delete(MyFile)
            IO.File.Move(MyFile & ".bak", MyFile)
        End Try
        ' This save rewrites the file from the client's list, so "Failed" in the text would mean
        ' the refused registration had been kept in memory.
        Assert.True(MyClient.RegisterConnection(New Connection(MyClient, "Saved", "", "http://127.0.0.1:1/xmla", "", "Sales", "Sales", Date.Now), MyError))
        Dim MyText As String = IO.File.ReadAllText(MyFile)
        Assert.Contains("Saved", MyText)
        Assert.DoesNotContain("Failed", MyText)
    End Sub

    ''' <summary>
    ''' A registered connection's password is not written in clear text, and reads back; one saved
    ''' in clear text before still loads.
    ''' </summary>
    <Fact>
    Public Sub RegisteredPassword_IsNotSavedInClearText_AndReadsBack()
        Dim MyClient As New Client()
        ' This Connection overload also takes the user and password to store.
        Assert.True(MyClient.RegisterConnection(New Connection(MyClient, "WithPassword", "", "http://127.0.0.1:1/xmla", "", "Sales", "Sales", Date.Now, "u", "Secret7"), Nothing))
        Dim MyText As String = IO.File.ReadAllText(RegisteredConnectionsFile)
        Assert.DoesNotContain("Secret7", MyText)
        ' Each call builds a new Client, which reads the file again, and Single fails if the entry
        ' is missing or appears twice.
        Dim PasswordOf As Func(Of String) = Function() New Client().Connections.Cast(Of Connection)().Single(Function(c) c.DisplayName = "WithPassword").Password
        Assert.Equal("Secret7", PasswordOf())
        Dim MyDocument As New Xml.XmlDocument()
        MyDocument.LoadXml(MyText)
        ' Writes a clear-text password straight into the file, so the read below shows that old
        ' clear-text entries still load as written.
        MyDocument.SelectSingleNode("//RegisteredConnection[DisplayName='WithPassword']/Password").InnerText = "Old7"
        MyDocument.Save(RegisteredConnectionsFile)
        Assert.Equal("Old7", PasswordOf())
    End Sub

    <Fact>
    Public Sub CPMember_LastPeriodsOfAMembersChildren_IsTakenPerChild()
        ' Uses the first member of the Year level, whatever year that is on this server.
        Dim oYear As Member = mvarServer.SalesCube.LevelFromUniqueName("[Date].[Date].[Year]").Members.Cast(Of Member)().First()
        Dim oChildren As New CPMember(oYear) With {.CPMemberOption = CPMember.CPOption.CPOption_Children}
        ' The CPMember built on the children option is passed as the second argument, and the
        ' last-periods option with Lag 2 then applies to it.
        Dim oLastPeriods As New CPMember(oYear, oChildren) With {.CPMemberOption = CPMember.CPOption.CPOption_LastPeriods, .Lag = 2}
        ' The unique name must begin with a Generate over the year's CHILDREN, which applies the
        ' last periods to each child in turn. The "|" marks are kept as they are in the expected
        ' prefix.
        Assert.StartsWith("Generate (|{" & oYear.UniqueName & ".CHILDREN},|", oLastPeriods.UniqueName)
    End Sub

    <Fact>
    Public Sub CPMember_ChildrenOfAMathMember_TakeTheMathMembersCaption()
        Dim oYear As Member = mvarServer.SalesCube.LevelFromUniqueName("[Date].[Date].[Year]").Members.Cast(Of Member)().First()
        Dim oMath As New CPMember(oYear) With {.CPMemberOption = CPMember.CPOption.CPOption_Math, .MathCaptionByUser = "Total"}
        ' The children member's caption is the math member's user caption followed by ",
        ' Children".
        Assert.Equal("Total, Children", New CPMember(oYear, oMath) With {.CPMemberOption = CPMember.CPOption.CPOption_Children}.Caption)
    End Sub

    <Fact>
    Public Sub CPMember_ChildrenOfAnAggregate_TakeTheAggregatesCaption()
        Dim oYear As Member = mvarServer.SalesCube.LevelFromUniqueName("[Date].[Date].[Year]").Members.Cast(Of Member)().First()
        Dim oAggregate As CPMember = CPMember.CreateCPMemberAggregate(New CPMember(oYear) With {.CPMemberOption = CPMember.CPOption.CPOption_Children})
        ' The same rule holds for an aggregate: its own caption followed by ", Children".
        Assert.Equal(oAggregate.Caption & ", Children", New CPMember(oYear, oAggregate) With {.CPMemberOption = CPMember.CPOption.CPOption_Children}.Caption)
    End Sub

    <Fact>
    Public Sub CPMember_SetWithAThirdMember_ListsItsHierarchyAndExpression()
        Dim oQuarters As List(Of Member) = mvarServer.SalesCube.LevelFromUniqueName("[Date].[Date].[Quarter]").Members.Cast(Of Member)().ToList()
        ' Builds a set from the first two quarters.
        Dim oSet As CPMember = CPMember.CreateSet(oQuarters(0), oQuarters(1), True)
        Dim oNewSet As New CPMember(oSet.Parent)
        ' Copies oSet into oNewSet, placing the third quarter at the position equal to the set's
        ' current member count, i.e. at the end.
        Assert.True(oNewSet.CloneSet_AddToSet(oSet, oSet.TupleMembersStrings.Count, oQuarters(2)))
        Assert.Equal(3, oNewSet.TupleHierarchiesCount)
        ' Each hierarchy added to the tuple list is appended after "||", here a third
        ' [Date].[Date].
        Assert.Equal(oSet.TupleHierarchiesUN & "||[Date].[Date]", oNewSet.TupleHierarchiesUN)
        ' Packing the set's WITH expression and unpacking it again must give all three members
        ' back.
        Assert.Equal(3, oNewSet.SetWithExpressionUnPack(oNewSet.SetWithExpressionPack()).Count)
    End Sub

    <Fact>
    Public Sub TimeMember_ParallelPeriodToDateOfTwoLevels_ListsEveryExpressionOnce()
        Dim oYear As Level = mvarServer.SalesCube.LevelFromUniqueName("[Date].[Date].[Year]")
        Dim oQuarter As Level = mvarServer.SalesCube.LevelFromUniqueName("[Date].[Date].[Quarter]")
        Dim oMember As Member = oQuarter.Members.Cast(Of Member)().First()
        Dim oTime As New TimeMember(oMember)
        oTime.CPPeriodsToDates.Add(New CPPeriodsToDate(oMember, oYear))
        oTime.CPPeriodsToDates.Add(New CPPeriodsToDate(oMember, oQuarter))
        oTime.CPParallelPeriods.Add(New CPParallelPeriod(oMember, oYear))
        ' The MDX is split on "," followed by a newline. Three periods were added, and the test
        ' expects four pieces, none of them empty, so there is no doubled or trailing separator.
        Dim sExpressions As String() = oTime.GetMdx(False, False).Split(New String() {"," & vbNewLine}, StringSplitOptions.None)
        Assert.Equal(4, sExpressions.Length)
        Assert.DoesNotContain("", sExpressions)
    End Sub

    <Fact>
    Public Sub TimeMember_AggregateWithoutPeriods_ShowsItsTooltip()
        Dim oMember As Member = mvarServer.SalesCube.LevelFromUniqueName("[Date].[Date].[Quarter]").Members.Cast(Of Member)().First()
        ' No periods-to-date or parallel periods are added, so only the default aggregate action
        ' is left to describe in the tooltip.
        Dim oTime As New TimeMember(oMember) With {.DefaultAction = CPParallelPeriod.CPOption.CPOption_Aggregate}
        Assert.Contains("Aggregate", oTime.ShortTooltip)
    End Sub

    ''' <summary>
    ''' The registered connections file holds another user's entry with a name only, before this
    ''' user's entry: this user's connection is still listed.
    ''' </summary>
    <Fact>
    Public Sub RegisteredConnections_AreListedPastAnotherUsersEntryWithANameOnly()
        Dim MyFile As String = RegisteredConnectionsFile
        ' Keeps the file's bytes to restore it later. Nothing means there was no file, and the
        ' Finally block then deletes the one this test creates.
        Dim MySaved As Byte() = If(System.IO.File.Exists(MyFile), System.IO.File.ReadAllBytes(MyFile), Nothing)
        Try
            ' A client started without the file writes it with this user's entry.
            System.IO.File.Delete(MyFile)
            Dim MyFirst As New Client()
            Dim MyDocument As New Xml.XmlDocument()
            MyDocument.Load(MyFile)
            ' The file written just before holds a single User element, this user's, so the first
            ' match is it.
            Dim MyUser As Xml.XmlElement = CType(MyDocument.SelectSingleNode("/Root/Users/User"), Xml.XmlElement)
            Dim MyOther As Xml.XmlElement = MyDocument.CreateElement("User")
            MyOther.SetAttribute("name", "SOMEONE ELSE")
            ' The other user's element has only a name attribute. Placing it first makes the
            ' reader pass over it before reaching this user's entry.
            MyUser.ParentNode.InsertBefore(MyOther, MyUser)
            Dim MyEntry As Xml.XmlElement = MyDocument.CreateElement("RegisteredConnection")
            ' Only the display, server, database and cube names are written; no user or password.
            For Each MyValue As String() In {({"DisplayName", "Sales"}), ({"ServerName", "http://127.0.0.1:1/xmla"}), ({"DatabaseName", "Sales"}), ({"CubeName", "Sales"})}
                MyEntry.AppendChild(MyDocument.CreateElement(MyValue(0))).InnerText = MyValue(1)
            Next
            ' The indexer returns the first child element named RegisteredConnections, which the
            ' newly written file already contains.
            MyUser("RegisteredConnections").AppendChild(MyEntry)
            MyDocument.Save(MyFile)

            Dim MyClient As New Client()
            ' Exactly one connection is expected: the other user's element adds none and does not
            ' stop this user's entry from being read.
            Assert.Equal({"Sales"}, MyClient.Connections.Cast(Of Connection)().Select(Function(c) c.DisplayName).ToArray())
        Finally
            If MySaved IsNot Nothing Then System.IO.File.WriteAllBytes(MyFile, MySaved) Else System.IO.File.Delete(MyFile)
        End Try
    End Sub

    <Fact>
    Public Sub GetMembers_OfAnAxisTheQueryLacks_ReturnsNothing()
        ' The query has only axis 0, so asking for axis 1 gives Nothing rather than an error.
        Assert.Null(mvarServer.SalesCube.GetMembers("SELECT [Measures].MEMBERS ON 0 FROM [Sales]", 1))
    End Sub

    <Fact>
    Public Sub KPIGroups_NestEachDisplayFolderOnceWithItsKPIs()
        ' The cube is built without a database, so grouping KPIs needs no server.
        Dim oCube As New Cube(Nothing, "Sales")
        ' "Finance\Sales" is given twice, to check that a repeated folder makes one group holding
        ' both KPIs.
        For Each folder As String In {"Finance", "Finance\Sales", "Finance\Sales", "Finance\Sales\Europe"}
            Dim oKpi As New KPI(oCube, Nothing)
            ' The count before Add gives the names KPI0 to KPI3.
            oKpi.Name = "KPI" & oCube.KPIs_Later.Count
            oKpi.DisplayFolder = folder
            ' Depth is the number of backslash-separated parts, e.g. 3 for "Finance\Sales\Europe".
            oKpi.GroupLevelDepth = folder.Split("\"c).Length
            oCube.KPIs_Later.Add(oKpi)
        Next
        ' Single fails unless exactly one top group exists, so all three folder paths must share
        ' the Finance group.
        Dim oFinance As KPIGroup = oCube.KPIGroups.Cast(Of KPIGroup)().Single()
        Dim oSales As KPIGroup = oFinance.KpiSubGroups.Cast(Of KPIGroup)().Single()
        Assert.Equal("Sales", oSales.Name)
        ' The Sales group holds the two KPIs with the repeated folder, while the deeper one goes
        ' to its Europe subgroup.
        Assert.Equal(2, oSales.Kpis.Count)
        Dim oEurope As KPIGroup = oSales.KpiSubGroups.Cast(Of KPIGroup)().Single()
        Assert.Equal("Europe", oEurope.Name)
        Assert.Equal(1, oEurope.Kpis.Count)
    End Sub

    <Fact>
    Public Sub LevelAndMemberSearch_JoinSeveralConditionsAndTellGreaterOrEqualFromGreater()
        Dim oLevel As Level = mvarServer.SalesCube.LevelFromUniqueName("[Product].[Product].[Category]")
        Dim Conditions As New LevelSearchConditions
        Conditions.Add(New LevelSearchCondition(oLevel, SearchOperatorTypeEnum.OperatorNone, SearchConditionTypeEnum.Unlimited, ""))
        ' Together with the unlimited condition, the Equals condition still narrows the result to
        ' Bikes alone.
        Conditions.Add(New LevelSearchCondition(oLevel, SearchOperatorTypeEnum.OperatorNone, SearchConditionTypeEnum.Equals, "Bikes"))
        Assert.Equal({"Bikes"}, LevelSearch.Search(Conditions).Cast(Of Member)().Select(Function(m) m.MemberCaption))

        Conditions = New LevelSearchConditions
        Conditions.Add(New LevelSearchCondition(oLevel, SearchOperatorTypeEnum.OperatorNone, SearchConditionTypeEnum.GreaterOrEqual, "Clothing"))
        ' GreaterOrEqual includes a caption equal to the value, while Greater, below, leaves no
        ' category on this cube.
        Assert.Equal({"Clothing"}, LevelSearch.Search(Conditions).Cast(Of Member)().Select(Function(m) m.MemberCaption))
        ' The condition is changed in place, and Search reads it again on the next call.
        Conditions(0).ConditionType = SearchConditionTypeEnum.Greater
        Assert.Empty(LevelSearch.Search(Conditions))

        Conditions = New LevelSearchConditions
        Conditions.Add(New LevelSearchCondition(oLevel, SearchOperatorTypeEnum.OperatorNone, SearchConditionTypeEnum.Contains, "s"))
        Conditions.Add(New LevelSearchCondition(oLevel, SearchOperatorTypeEnum.OperatorNone, SearchConditionTypeEnum.BeginsWith, "B"))
        ' Of the categories containing "s", only Bikes also begins with "B", so both conditions
        ' must hold.
        Assert.Equal({"Bikes"}, LevelSearch.DistinctSearch(Conditions).Cast(Of Member)().Select(Function(m) m.MemberCaption))

        Dim oBikes As Member = oLevel.MemberFromUniqueName("[Product].[Product].[Category].&[Bikes]")
        Dim MemberConditions As New MemberSearchConditions
        ' Member conditions are built on the Bikes member, and the search finds Road Bike among
        ' the members it covers, which contains "o" and begins with "R".
        MemberConditions.Add(New MemberSearchCondition(oBikes, SearchOperatorTypeEnum.OperatorNone, SearchConditionTypeEnum.Contains, "o"))
        MemberConditions.Add(New MemberSearchCondition(oBikes, SearchOperatorTypeEnum.OperatorNone, SearchConditionTypeEnum.BeginsWith, "R"))
        Assert.Equal({"Road Bike"}, MemberSearch.DistinctSearch(MemberConditions).Cast(Of Member)().Select(Function(m) m.MemberCaption))
    End Sub

    ''' <summary>
    ''' A database list that holds no open connection of its own reads the database from the server
    ''' with the string the server connected with.
    ''' </summary>
    <Fact>
    Public Sub DatabasesWithoutAnOpenConnection_FindTheDatabaseOnTheServer()
        ' The list is built from the server alone and has no connection of its own, so the lookup
        ' has to go to the server.
        Dim oDatabases As New Databases(mvarServer.SalesCube.Server)
        ' A failed read shows the program's message box: it is closed, and the lookup gives Nothing.
        Dim oClose As New Windows.Forms.Timer With {.Interval = 100}
        ' Polls every 100 ms and closes any visible message box by its form type name, so a failed
        ' lookup cannot block the test.
        AddHandler oClose.Tick, Sub() Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList().ForEach(Sub(f) f.Close())
        oClose.Start()
        Try
            ' The null-conditional gives Nothing when the lookup fails, so the assertion fails
            ' instead of throwing.
            Assert.Equal("Sales", oDatabases("Sales")?.Name)
        Finally
            oClose.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub CloneFromMember_IsDeclaredUnderTheMemberWithItsCaptionAndTheGivenName()
        Dim oBikes As Member = mvarServer.SalesCube.LevelFromUniqueName("[Product].[Product].[Category]").MemberFromUniqueName("[Product].[Product].[Category].&[Bikes]")
        ' The copy is made from a calculated member built on Bikes, with the name passed in; its
        ' parent and caption come from Bikes.
        Dim oCopy As LocalCalculatedMember = New LocalCalculatedMember(oBikes).CloneFromMember(oBikes, "Bikes Copy")
        Assert.Same(oBikes, oCopy.ParentMember)
        Assert.Equal("Bikes Copy", oCopy.Name)
        Assert.Equal(oBikes.Caption, oCopy.Caption)
    End Sub

    <Fact>
    Public Sub MeasureTemplate305_OnRowsWithOnlyTheRowPart_DefinesTheTotalSetItSumsOver()
        ' The seventh argument is ten "|" marks followed by the row part only. With "Axis(1)", the
        ' template must declare the total set it sums over.
        Dim oShare As Measure = mvarServer.SalesCube.Measures(0).MeasureTemplate("305", "", "", "", "", "", "||||||||||[Product].[Product].CurrentMember", "Axis(1)")
        Assert.Contains("[TotalSetOneMeasureOnAxes]", oShare.MemberExpression)
        ' The WITH part declares it as SET, a line break, then [TotalSetOneMeasureOnAxes].
        Assert.Contains("SET" & vbCrLf & "[TotalSetOneMeasureOnAxes]", oShare.TupleWithMemberExpressionMDX)
    End Sub
End Class
