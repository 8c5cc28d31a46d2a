' Creates calculated members in the query designer through both dialog paths and checks the query
' text and the numbers it returns. Each test fills the designer's lists and makes a right press to
' prepare a list's menu. It then calls the Create Member handler inside nested dialog answers that
' pick the kind of member, name it and choose its operator. After the query runs, the test
' compares the grid's numbers with sums worked out from Amount. It then saves the designer,
' reopens it from its item file and runs it again to show that the members come back.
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
        ' With automatic execution off, the query runs only when the test invokes
        ' ExecuteCurrentObject.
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
                ' The selection is set again on each pass, because the first pass adds a third
                ' item; only Bikes and Clothing (indexes 0 and 1) stay selected.
                MyItem.Selected = MyItem.Index < 2
            Next
            Dim MyPoint As Point = MyRows.ListViewControl.Items(1).Bounds.Location + New Size(4, 4)
            ' A right mouse-down inside item 1's bounds, 4 pixels in, prepares the list's menu the
            ' way a user's click would.
            GetType(QueryDesignerDataSource).GetMethod("OnListViewMouseDown", Hidden).Invoke(MyRows, {MyRows.ListViewControl, New MouseEventArgs(MouseButtons.Right, 1, MyPoint.X, MyPoint.Y, 0)})
            ' The parameter types pick the OnMenuCreateMember overload that takes (Object,
            ' MouseEventArgs).
            Dim MyCreate As Action = Sub() GetType(QueryDesignerDataSource).GetMethod("OnMenuCreateMember", Hidden, Nothing, {GetType(Object), GetType(MouseEventArgs)}, Nothing).Invoke(MyRows, {New ToolStripMenuItem(), New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)})
            ' Each Answering call takes a dialog's answer and the action that brings that dialog
            ' up. Nesting the calls leaves MyCreate innermost, so one Create Member call meets the
            ' option dialog and then the chosen kind's dialogs, in that order.
            Dim MyDialogs As Action = If(kind = "RBSimple",
                Sub() StaticReportTests.Answering(Of GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogMeasureCalculateSimple)(Sub(f)
                              CType(f.GetType().GetProperty("TextBoxName", Hidden).GetValue(f), TextBox).Text = "BikesPlusClothing"
                              CType(f.GetType().GetProperty("CboOperator", Hidden).GetValue(f), ComboBox).SelectedIndex = 0
                              CType(f.Controls.Find("ButtonOk", True)(0), Button).PerformClick()
                          End Sub, MyCreate),
                Sub() StaticReportTests.Answering(Of FormSelectOperator_New)(Sub(f) f.AcceptButton.PerformClick(),
                          Sub() StaticReportTests.Answering(Of GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogCalculatedMemberDesigner)(Sub(f)
                                        ' txtItemName is declared on the editor's base type, so
                                        ' the property is looked up on that type rather than on
                                        ' the dialog's own type.
                                        CType(GetType(GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogDefinitionEditorBase).GetProperty("txtItemName", Hidden).GetValue(f), TextBox).Text = "BikesClothingMdx"
                                        CType(f.Controls.Find("ButtonOk", True)(0), Button).PerformClick()
                                    End Sub, MyCreate)))
            StaticReportTests.Answering(Of FormMemberDialogsOption)(Sub(f)
                          CType(f.GetType().GetField(kind, Hidden).GetValue(f), RadioButton).Checked = True
                          f.AcceptButton.PerformClick()
                      End Sub, MyDialogs)
        Next
        For Each MyItem As ListViewItem In MyRows.ListViewControl.Items
            ' Only the created members (index 2 onward) are checked, so the rows show the two new
            ' members and not Bikes and Clothing themselves.
            MyItem.Checked = MyItem.Index >= 2
        Next

        GetType(FormMain).GetMethod("ExecuteCurrentObject", Hidden).Invoke(mvarProgram.MainWindow, Nothing)
        ' \s+ accepts any whitespace between MEMBER and the member's name in the query text.
        Assert.Matches("MEMBER\s+\[Product\]\.\[Product\]\.\[BikesPlusClothing\]", MyWindow.QueryDesigner.MdxCommand)
        Assert.Matches("MEMBER\s+\[Product\]\.\[Product\]\.\[BikesClothingMdx\]", MyWindow.QueryDesigner.MdxCommand)
        Dim MySums As IEnumerable(Of Double) = Enumerable.Range(0, 4).Select(Function(r) Amount("Bikes", r) + Amount("Clothing", r))
        ' Both members give the same four sums, one for each region, so the expected list is those
        ' four values twice, eight in all.
        Assert.Equal(MySums.Concat(MySums), Numbers(MyWindow))

        ' Saved, closed and opened again from its file: both members come back and run the same.
        MyWindow.OnSave(Nothing, EventArgs.Empty)
        MyWindow.DockHandler.Close()
        ' Reopens the designer from the file it was just saved to, so the second check runs on
        ' what came back from disk.
        MyWindow = Open(New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner(mvarSolution, MyWindow.QueryDesigner.ItemFile))
        GetType(FormMain).GetMethod("ExecuteCurrentObject", Hidden).Invoke(mvarProgram.MainWindow, Nothing)
        Assert.Equal(MySums.Concat(MySums), Numbers(MyWindow))
    End Sub

    ''' <summary>
    ''' Categories on the rows; North and South on the columns, Create Member (Simple Calculation,
    ''' Sum) of the two; 2023 and 2024 in the filter, their Difference: each category shows the
    ''' North and South amount of 2023 less that of 2024, and the same after the designer is saved
    ''' and opened again from its file (the two members came back, no missing-element box).
    ''' </summary>
    <Fact>
    Public Sub CreateMember_InColumnsAndFilter_ComeBackFromTheFile()
        Dim MyWindow As FormQueryDesignerSource = Open(NewDesigner())
        MyWindow.IsAutoExecution = False
        Dim MyCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube = MyWindow.QueryDesigner.Cube
        MyWindow.RowDataSource.DropItemOnListView(MyCube.LevelFromUniqueName("[Product].[Product].[Category]"))
        MyWindow.MeasureDataSource.DropItemOnListView(MyCube.Measures.ItemByUniqueName("[Measures].[Amount]"))
        Dim Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        ' The columns are filled first, then the filter; MyFilter chooses the members, the name
        ' and the operator for each list.
        For Each MyList As QueryDesignerDataSource In {MyWindow.ColumnDataSource, MyWindow.FilterDataSource}
            Dim MyFilter As Boolean = MyList Is MyWindow.FilterDataSource
            For Each MyName As String In If(MyFilter, {"[Date].[Date].[Year].&[2023]", "[Date].[Date].[Year].&[2024]"}, {"[Region].[Region].[Region].&[North]", "[Region].[Region].[Region].&[South]"})
                MyList.DropItemOnListView(MyCube.MemberFromUniqueName(MyName))
            Next
            MyList.ListViewControl.Items(0).Selected = True
            MyList.ListViewControl.Items(1).Selected = True
            Dim MyPoint As Point = MyList.ListViewControl.Items(1).Bounds.Location + New Size(4, 4)
            GetType(QueryDesignerDataSource).GetMethod("OnListViewMouseDown", Hidden).Invoke(MyList, {MyList.ListViewControl, New MouseEventArgs(MouseButtons.Right, 1, MyPoint.X, MyPoint.Y, 0)})
            Dim MyCreate As Action = Sub() GetType(QueryDesignerDataSource).GetMethod("OnMenuCreateMember", Hidden, Nothing, {GetType(Object), GetType(MouseEventArgs)}, Nothing).Invoke(MyList, {New ToolStripMenuItem(), New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)})
            StaticReportTests.Answering(Of FormMemberDialogsOption)(Sub(f)
                          CType(f.GetType().GetField("RBSimple", Hidden).GetValue(f), RadioButton).Checked = True
                          f.AcceptButton.PerformClick()
                      End Sub,
                Sub() StaticReportTests.Answering(Of GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogMeasureCalculateSimple)(Sub(f)
                              CType(f.GetType().GetProperty("TextBoxName", Hidden).GetValue(f), TextBox).Text = If(MyFilter, "YearsDifference", "NorthPlusSouth")
                              ' Index 0 gives the Sum used for North and South, and index 1 gives
                              ' the Difference used for the two years.
                              CType(f.GetType().GetProperty("CboOperator", Hidden).GetValue(f), ComboBox).SelectedIndex = If(MyFilter, 1, 0)
                              CType(f.Controls.Find("ButtonOk", True)(0), Button).PerformClick()
                          End Sub, MyCreate))
            For Each MyItem As ListViewItem In MyList.ListViewControl.Items
                MyItem.Checked = MyItem.Index >= 2
            Next
        Next
        GetType(FormMain).GetMethod("ExecuteCurrentObject", Hidden).Invoke(mvarProgram.MainWindow, Nothing)
        ' One value for each category: the North and South amounts of 2023 less those of 2024,
        ' following the order that Amount's indexes take.
        Dim MyDifferences As List(Of Double) = {"Bikes", "Clothing", "Accessories"}.Select(Function(c) Amount(c, 0, 0) + Amount(c, 1, 0) - Amount(c, 0, 1) - Amount(c, 1, 1)).ToList()
        Assert.Equal(MyDifferences, Numbers(MyWindow))

        ' Saved, closed and opened again from its file; a message box (missing element) is noted and closed.
        MyWindow.OnSave(Nothing, EventArgs.Empty)
        MyWindow.DockHandler.Close()
        Dim MyBoxes As New List(Of String)
        ' Every 100 ms the timer records the title of any visible message box and closes it, so a
        ' missing-element box cannot block the reopen.
        Dim MyAnswer As New Timer With {.Interval = 100}
        AddHandler MyAnswer.Tick, Sub()
                                      For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.GetType().Name = "MessageBoxForm").ToArray()
                                          MyBoxes.Add(f.Text)
                                          f.Close()
                                      Next
                                  End Sub
        MyAnswer.Start()
        Try
            MyWindow = Open(New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner(mvarSolution, MyWindow.QueryDesigner.ItemFile))
            GetType(FormMain).GetMethod("ExecuteCurrentObject", Hidden).Invoke(mvarProgram.MainWindow, Nothing)
            Assert.Equal(MyDifferences, Numbers(MyWindow))
        Finally
            ' The timer is stopped in Finally so it keeps no hold on later tests even when an
            ' assertion fails.
            MyAnswer.Stop()
        End Try
        ' An empty list shows that no message box came up while the designer reopened and ran.
        Assert.Empty(MyBoxes)
    End Sub
End Class
