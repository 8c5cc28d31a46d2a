Imports System.Reflection
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

Partial Public Class DesignerWindowTests

    ''' <summary>
    ''' Bikes and Clothing on the rows, both selected, Create Member as a Simple Calculation (Sum)
    ''' and as an MDX Query Expression (the + operator): both members stand in the list, the query
    ''' declares them, and each region shows the two categories' sum (they ran as their base member
    ''' Clothing, without a WITH MEMBER).
    ''' </summary>
    <Fact>
    Public Sub CreateMember_BothKinds_RunAsTheSumOfTheSelectedMembers()
        Dim MyWindow As FormQueryDesignerSource = Open(NewDesigner())
        MyWindow.IsAutoExecution = False
        Dim MyRows As QueryDesignerDataSource = MyWindow.RowDataSource
        For Each category As String In {"Bikes", "Clothing"}
            MyRows.DropItemOnListView(MyWindow.QueryDesigner.Cube.MemberFromUniqueName("[Product].[Product].[Category].&[" & category & "]"))
        Next
        MyWindow.ColumnDataSource.DropItemOnListView(MyWindow.QueryDesigner.Cube.LevelFromUniqueName("[Region].[Region].[Region]"))
        MyWindow.MeasureDataSource.DropItemOnListView(MyWindow.QueryDesigner.Cube.Measures.ItemByUniqueName("[Measures].[Amount]"))
        Dim Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        For Each kind As String In {"RBSimple", "RBMdx"}
            For Each MyItem As ListViewItem In MyRows.ListViewControl.Items
                MyItem.Selected = MyItem.Index < 2
            Next
            Dim MyPoint As Point = MyRows.ListViewControl.Items(1).Bounds.Location + New Size(4, 4)
            GetType(QueryDesignerDataSource).GetMethod("OnListViewMouseDown", Hidden).Invoke(MyRows, {MyRows.ListViewControl, New MouseEventArgs(MouseButtons.Right, 1, MyPoint.X, MyPoint.Y, 0)})
            Dim MyCreate As Action = Sub() GetType(QueryDesignerDataSource).GetMethod("OnMenuCreateMember", Hidden, Nothing, {GetType(Object), GetType(MouseEventArgs)}, Nothing).Invoke(MyRows, {New ToolStripMenuItem(), New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)})
            Dim MyDialogs As Action = If(kind = "RBSimple",
                Sub() StaticReportTests.Answering(Of GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogMeasureCalculateSimple)(Sub(f)
                              CType(f.GetType().GetProperty("TextBoxName", Hidden).GetValue(f), TextBox).Text = "BikesPlusClothing"
                              CType(f.GetType().GetProperty("CboOperator", Hidden).GetValue(f), ComboBox).SelectedIndex = 0
                              CType(f.Controls.Find("ButtonOk", True)(0), Button).PerformClick()
                          End Sub, MyCreate),
                Sub() StaticReportTests.Answering(Of FormSelectOperator_New)(Sub(f) f.AcceptButton.PerformClick(),
                          Sub() StaticReportTests.Answering(Of GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogCalculatedMemberDesigner)(Sub(f)
                                        CType(GetType(GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogDefinitionEditorBase).GetProperty("txtItemName", Hidden).GetValue(f), TextBox).Text = "BikesClothingMdx"
                                        CType(f.Controls.Find("ButtonOk", True)(0), Button).PerformClick()
                                    End Sub, MyCreate)))
            StaticReportTests.Answering(Of FormMemberDialogsOption)(Sub(f)
                          CType(f.GetType().GetField(kind, Hidden).GetValue(f), RadioButton).Checked = True
                          f.AcceptButton.PerformClick()
                      End Sub, MyDialogs)
        Next
        For Each MyItem As ListViewItem In MyRows.ListViewControl.Items
            MyItem.Checked = MyItem.Index >= 2
        Next

        GetType(FormMain).GetMethod("ExecuteCurrentObject", Hidden).Invoke(mvarProgram.MainWindow, Nothing)
        Assert.Matches("MEMBER\s+\[Product\]\.\[Product\]\.\[BikesPlusClothing\]", MyWindow.QueryDesigner.MdxCommand)
        Assert.Matches("MEMBER\s+\[Product\]\.\[Product\]\.\[BikesClothingMdx\]", MyWindow.QueryDesigner.MdxCommand)
        Dim MySums As IEnumerable(Of Double) = Enumerable.Range(0, 4).Select(Function(r) Amount("Bikes", r) + Amount("Clothing", r))
        Assert.Equal(MySums.Concat(MySums), Numbers(MyWindow))

        ' Saved, closed and opened again from its file: both members come back and run the same.
        MyWindow.OnSave(Nothing, EventArgs.Empty)
        MyWindow.DockHandler.Close()
        MyWindow = Open(New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner(mvarSolution, MyWindow.QueryDesigner.ItemFile))
        GetType(FormMain).GetMethod("ExecuteCurrentObject", Hidden).Invoke(mvarProgram.MainWindow, Nothing)
        Assert.Equal(MySums.Concat(MySums), Numbers(MyWindow).Skip(8))
    End Sub
End Class
