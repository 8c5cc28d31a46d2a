' Builds a query in the designer as a user would, with two product categories on the rows, the
' region level on the columns and the amount measure, then selects both row items. It raises the
' private right-click and Create Set handlers by reflection while nested answerers accept the
' operator dialog and name the set in the editor. The query then runs once, and the test checks
' that the MDX declares the named set and that both categories' amounts appear among the results.
Imports System.Reflection
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

Partial Public Class DesignerWindowTests

    ''' <summary>
    ''' Bikes and Clothing on the rows, both selected, Create Set with the operator dialog and the
    ''' set editor accepted: the set stands on the rows in their place, declared by the query, which
    ''' gives the two categories' amounts (it was refused as spanning hierarchies).
    ''' </summary>
    <Fact>
    Public Sub CreateSet_OverTwoMembersOfOneHierarchy_IsMadeAndUsed()
        Dim MyWindow As FormQueryDesignerSource = Open(NewDesigner())
        ' Automatic execution is off, so the query runs only through the explicit execute call
        ' after the set exists.
        MyWindow.IsAutoExecution = False
        Dim MyRows As QueryDesignerDataSource = MyWindow.RowDataSource
        For Each category As String In {"Bikes", "Clothing"}
            MyRows.DropItemOnListView(MyWindow.QueryDesigner.Cube.MemberFromUniqueName("[Product].[Product].[Category].&[" & category & "]"))
        Next
        MyWindow.ColumnDataSource.DropItemOnListView(MyWindow.QueryDesigner.Cube.LevelFromUniqueName("[Region].[Region].[Region]"))
        MyWindow.MeasureDataSource.DropItemOnListView(MyWindow.QueryDesigner.Cube.Measures.ItemByUniqueName("[Measures].[Amount]"))
        For Each MyItem As ListViewItem In MyRows.ListViewControl.Items
            MyItem.Selected = True
        Next
        ' The point is offset 4 pixels into the second item's bounds, so the click falls on an
        ' item rather than on its edge.
        Dim MyPoint As Point = MyRows.ListViewControl.Items(1).Bounds.Location + New Size(4, 4)
        GetType(QueryDesignerDataSource).GetMethod("OnListViewMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(MyRows, {MyRows.ListViewControl, New MouseEventArgs(MouseButtons.Right, 1, MyPoint.X, MyPoint.Y, 0)})

        ' Kept as an action so that it runs innermost, after both dialog answerers are in place.
        Dim MyCreateSet As Action = Sub() GetType(QueryDesignerDataSource).GetMethod("OnMenuCreateSet1", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(MyRows, {Nothing, New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)})
        ' The outer answerer accepts the operator dialog, and the inner one fills the set editor.
        StaticReportTests.Answering(Of FormSelectOperator_New)(Sub(f) f.AcceptButton.PerformClick(),
                  Sub() StaticReportTests.Answering(Of GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogCalculatedSetEditor)(Sub(f)
                                      ' The name box is a non-public property of the editor's base
                                      ' class, so it is reached by reflection.
                                      CType(GetType(GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogDefinitionEditorBase).GetProperty("txtItemName", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), TextBox).Text = "BikesClothing"
                                      CType(f.Controls.Find("ButtonOk", True)(0), Button).PerformClick()
                                  End Sub, MyCreateSet))

        GetType(FormMain).GetMethod("ExecuteCurrentObject", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(mvarProgram.MainWindow, Nothing)
        ' The pattern allows any whitespace between SET, the set's name and AS.
        Assert.Matches("SET\s+\[BikesClothing\]\s+AS", MyWindow.QueryDesigner.MdxCommand)
        Dim MyNumbers As List(Of Double) = Numbers(MyWindow)
        Assert.Contains(Amount("Bikes", 0), MyNumbers)
        Assert.Contains(Amount("Clothing", 3), MyNumbers)
    End Sub
End Class
