Imports System.Reflection
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

Partial Public Class DesignerWindowTests

    ''' <summary>
    ''' A region's Add To Rows > ">>> : South" and "East : &lt;&lt;&lt;" (a range with a NULL end) added after
    ''' Bikes on the columns: the rows are the level's members from its start to South and from East
    ''' to its end, with Bikes' amounts (the OLAP stand-in refused a range with a NULL end; an added
    ''' range did not rebuild the query, and Run ran the one without it).
    ''' </summary>
    <Fact>
    Public Sub RangeFromTheStartAndToTheEnd_GiveTheLevelsMembers()
        Dim MyWindow As FormQueryDesignerSource = Open(NewDesigner())
        MyWindow.IsAutoExecution = False
        Dim MyCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube = MyWindow.QueryDesigner.Cube
        Dim MyRows As QueryDesignerDataSource = MyWindow.RowDataSource
        MyWindow.ColumnDataSource.DropItemOnListView(MyCube.MemberFromUniqueName("[Product].[Product].[Category].&[Bikes]"))
        For Each MyRange As String() In {New String() {"FromStartMenuClicked", "South"}, New String() {"UpToEndMenuClicked", "East"}}
            Dim MyItem As New ToolStripMenuItem With {.Tag = MyCube.MemberFromUniqueName("[Region].[Region].[Region].&[" & MyRange(1) & "]")}
            GetType(QueryDesignerDataSource).GetMethod(MyRange(0), BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(MyRows, {MyItem, EventArgs.Empty})
        Next

        GetType(FormMain).GetMethod("ExecuteCurrentObject", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(mvarProgram.MainWindow, Nothing)
        Assert.Equal(Enumerable.Range(0, 4).Select(Function(r) Amount("Bikes", r)), Numbers(MyWindow))
    End Sub

    ''' <summary>
    ''' Add To Rows > First Child of the Region hierarchy's All member with Bikes on the columns: the row
    ''' is North, with Bikes' amount there (the designer set an option that the member's name never
    ''' read, so the row was All, with the amount of every region).
    ''' </summary>
    <Fact>
    Public Sub FirstChild_GivesTheMembersFirstChild()
        Dim MyWindow As FormQueryDesignerSource = Open(NewDesigner())
        MyWindow.IsAutoExecution = False
        Dim MyCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube = MyWindow.QueryDesigner.Cube
        MyWindow.ColumnDataSource.DropItemOnListView(MyCube.MemberFromUniqueName("[Product].[Product].[Category].&[Bikes]"))
        Dim MyItem As New ToolStripMenuItem With {.Tag = MyCube.MemberFromUniqueName("[Region].[Region].[All]")}
        GetType(QueryDesignerDataSource).GetMethod("FirstChildMenuClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(MyWindow.RowDataSource, {MyItem, EventArgs.Empty})

        GetType(FormMain).GetMethod("ExecuteCurrentObject", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(mvarProgram.MainWindow, Nothing)
        Assert.Equal({Amount("Bikes", 0)}, Numbers(MyWindow))
    End Sub

    ''' <summary>
    ''' Add To Rows > Last Child and Children of the Region hierarchy's All member with Bikes on the
    ''' columns, run at once and again after the designer is saved, closed and opened from its file:
    ''' the rows are West, then North to West, with Bikes' amounts (the entries took options that no
    ''' name builder read, so both rows were All; the file's reader knew no such entry).
    ''' </summary>
    <Fact>
    Public Sub LastChildAndChildren_GiveTheMembersChildren()
        Dim MyWindow As FormQueryDesignerSource = Open(NewDesigner())
        MyWindow.IsAutoExecution = False
        Dim MyCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube = MyWindow.QueryDesigner.Cube
        MyWindow.ColumnDataSource.DropItemOnListView(MyCube.MemberFromUniqueName("[Product].[Product].[Category].&[Bikes]"))
        For Each MyHandler As String In {"LasttChildMenuClicked", "ChildrenMenuClicked"}
            Dim MyItem As New ToolStripMenuItem With {.Tag = MyCube.MemberFromUniqueName("[Region].[Region].[All]")}
            GetType(QueryDesignerDataSource).GetMethod(MyHandler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(MyWindow.RowDataSource, {MyItem, EventArgs.Empty})
        Next
        Dim MyAmounts As IEnumerable(Of Double) = {3, 0, 1, 2, 3}.Select(Function(r) Amount("Bikes", r))

        GetType(FormMain).GetMethod("ExecuteCurrentObject", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(mvarProgram.MainWindow, Nothing)
        Assert.Equal(MyAmounts, Numbers(MyWindow))
        MyWindow.OnSave(Nothing, EventArgs.Empty)
        MyWindow.DockHandler.Close()
        ' Opened again from its file (a missing-member box is closed; the entries are then gone).
        ExplorerMenuTests.AnsweringMessageBoxes("OK", Sub() MyWindow = Open(New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner(mvarSolution, MyWindow.QueryDesigner.ItemFile)))
        GetType(FormMain).GetMethod("ExecuteCurrentObject", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(mvarProgram.MainWindow, Nothing)
        Assert.Equal(MyAmounts, Numbers(MyWindow))
    End Sub

    ''' <summary>
    ''' Add To Rows > Descendants of the Region hierarchy's All member at the Region level with Bikes on
    ''' the columns, then Run: the rows are the four regions (the list raised a name the designer did
    ''' not handle, so Run ran the query without them).
    ''' </summary>
    <Fact>
    Public Sub Descendants_ChangeTheQueryAtOnce()
        Dim MyWindow As FormQueryDesignerSource = Open(NewDesigner())
        MyWindow.IsAutoExecution = False
        Dim MyCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube = MyWindow.QueryDesigner.Cube
        MyWindow.ColumnDataSource.DropItemOnListView(MyCube.MemberFromUniqueName("[Product].[Product].[Category].&[Bikes]"))
        Dim MyLevel As New ToolStripMenuItem With {.Tag = MyCube.LevelFromUniqueName("[Region].[Region].[Region]")}
        Dim MyMember As New ToolStripMenuItem With {.Tag = MyCube.MemberFromUniqueName("[Region].[Region].[All]")}
        MyMember.DropDownItems.Add(MyLevel)
        GetType(QueryDesignerDataSource).GetMethod("DrillDownMemberDescendantLevel", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(MyWindow.RowDataSource, {MyLevel, EventArgs.Empty})

        GetType(FormMain).GetMethod("ExecuteCurrentObject", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(mvarProgram.MainWindow, Nothing)
        Assert.Equal(Enumerable.Range(0, 4).Select(Function(r) Amount("Bikes", r)), Numbers(MyWindow))
    End Sub
End Class
