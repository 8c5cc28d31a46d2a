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
End Class
