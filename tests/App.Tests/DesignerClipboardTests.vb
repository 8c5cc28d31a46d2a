Imports System.Reflection
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.CubePlayer.Viewer
Imports Xunit
Imports Server = GarroTix.Connectors.MSOlap80.AdomdInterop.Server

''' <summary>
''' The designer lists' Copy and Paste, which reach the main window's designer clipboard by
''' reflection (DesignerClipboardDispatcher).
''' </summary>
Partial Public Class DesignerWindowTests

    ''' <summary>
    ''' Copy on the Rows list's menu, Delete, then a right press on the Columns list (Paste is
    ''' enabled once something is copied) and its Paste: the categories are on the columns and the
    ''' query runs with the stand-in's totals.
    ''' </summary>
    <Fact>
    Public Sub ListMenus_CopyFromRowsAndPasteIntoColumns()
        Dim MyWindow As FormQueryDesignerSource = Open(NewDesigner())
        MyWindow.IsAutoExecution = False
        MyWindow.RowDataSource.DropItemOnListView(MyWindow.QueryDesigner.Cube.LevelFromUniqueName("[Product].[Product].[Category]"))
        MyWindow.MeasureDataSource.DropItemOnListView(MyWindow.QueryDesigner.Cube.Measures.ItemByUniqueName("[Measures].[Amount]"))
        Dim MyRows As QueryDesignerDataSource = MyWindow.RowDataSource
        Dim MyColumns As QueryDesignerDataSource = MyWindow.ColumnDataSource

        MyRows.ListViewControl.Items(0).Selected = True
        MyRows.OnMenuCopyToClipboard_External(Menu(MyRows, "MenuCopyToClipboard"), New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))
        Click(MyRows, "MenuDelete")
        Assert.Equal(0, MyRows.ListViewControl.Items.Count)

        GetType(QueryDesignerDataSource).GetMethod("OnListViewMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(MyColumns, {MyColumns.ListViewControl, New MouseEventArgs(MouseButtons.Right, 1, 4, 4, 0)})
        Assert.True(Menu(MyColumns, "MenuPasteFromClipboard").Enabled)
        Click(MyColumns, "MenuPasteFromClipboard")
        Assert.Equal({"Category"}, MyColumns.ListViewControl.Items.Cast(Of ListViewItem).Select(Function(i) CType(i.Tag, Server.Level).Name))
        Assert.Contains("[Product].[Product].[Category]", MyWindow.QueryDesigner.MdxCommand)

        GetType(FormMain).GetMethod("ExecuteCurrentObject", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(mvarProgram.MainWindow, Nothing)
        Dim MyNumbers As List(Of Double) = Numbers(MyWindow)
        For Each category As String In {"Bikes", "Clothing", "Accessories"}
            Assert.Contains(Enumerable.Range(0, 4).Sum(Function(r) Amount(category, r)), MyNumbers)
        Next
    End Sub

    Private Shared Function Menu(ByVal MyList As QueryDesignerDataSource, ByVal name As String) As ToolStripMenuItem
        Return CType(GetType(QueryDesignerDataSource).GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(MyList), ToolStripMenuItem)
    End Function

    ''' <summary>A left click on one of the list's menu items, as its MouseUp handler receives it.</summary>
    Private Shared Sub Click(ByVal MyList As QueryDesignerDataSource, ByVal name As String)
        Dim MyHandler As String = If(name = "MenuPasteFromClipboard", "OnMenuPasteFromClipboard_External", "On" & name)
        GetType(QueryDesignerDataSource).GetMethod(MyHandler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(MyList, {Menu(MyList, name), New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)})
    End Sub
End Class
