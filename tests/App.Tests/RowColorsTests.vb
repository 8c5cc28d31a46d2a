Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

Partial Public Class ResultsWindowTests

    ''' <summary>
    ''' Table > Extended Table Settings > Row colors: Bikes picked in the member dialog, given a
    ''' yellow back and the first condition, colours the Bikes row of a designer's categories by
    ''' regions in its default (partial) display and in the full one; the other rows stay plain (the
    ''' painter compared modes no display held, and the member dialog added the level to the name).
    ''' </summary>
    <Fact>
    Public Sub RowColors_PaintTheRuleRowInPartialAndFull()
        mvarProgram.MainWindow.Show()
        Dim MyDesigner As QueryDesigner = NewDesigner()
        Run("ViewItem", MyDesigner)
        Dim designer As FormQueryDesignerSource = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, FormQueryDesignerSource)
        Dim table As CubePlayerResultsTableSource = TableOf(designer)
        Try
            designer.RowDataSource.DropItemOnListView(MyDesigner.Cube.LevelFromUniqueName("[Product].[Product].[Category]"))
            WaitForResult(table, 4)
            designer.ColumnDataSource.DropItemOnListView(MyDesigner.Cube.LevelFromUniqueName("[Region].[Region].[Region]"))
            WaitUntil(Function() table.GridQueryResults.Cols.Count = 5)
            StaticReportTests.Answering(Of DialogTableSettingsExtended)(
                Sub(f)
                    Dim MyRules As C1.Win.C1FlexGrid.C1FlexGrid = CType(f.Controls.Find("gridColors", True)(0), C1.Win.C1FlexGrid.C1FlexGrid)
                    CType(MyRules.Parent.Parent, TabControl).SelectedTab = CType(MyRules.Parent, TabPage)
                    StaticReportTests.Answering(Of GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogOrganizeAllDimensionMembersColors)(
                        Sub(d)
                            For Each MyNode As TreeNode In CType(d.Controls.Find("tvRowMembers", True)(0), TreeView).Nodes(0).Nodes(0).Nodes
                                MyNode.Checked = MyNode.Text = "Bikes"
                            Next
                            CType(d.Controls.Find("ButtonOk", True)(0), Button).PerformClick()
                        End Sub,
                        Sub() CType(f.Controls.Find("ButtonColors", True)(0), Button).PerformClick())
                    MyRules(1, MyRules.Cols("back").Index) = Color.Yellow
                    MyRules(1, MyRules.Cols("conditions").Index) = "1 - none ..."
                    ' The member dialog hides; the settings dialog takes clicks again once its own loop is
                    ' idle (the program gives back the forms of hidden dialogs then), so it is accepted
                    ' from a timer of that loop rather than by waiting here.
                    Dim accept As New Timer With {.Interval = 100}
                    AddHandler accept.Tick, Sub()
                                                If Not f.Controls.Find("btnOk", True)(0).CanSelect Then Return
                                                accept.Stop()
                                                CType(f.Controls.Find("btnOk", True)(0), Button).PerformClick()
                                            End Sub
                    accept.Start()
                End Sub,
                Sub() Click("rbtTableSettingsExtended"))
            Dim Painted As Func(Of String, Boolean) = Function(caption)
                                                          Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = table.GridQueryResults
                                                          Dim r As Integer = Enumerable.Range(0, grid.Rows.Count).First(Function(i) {0, 1}.Any(Function(c) Convert.ToString(grid(i, c)).TrimStart("·"c, " "c) = caption))
                                                          Return grid.GetCellStyle(r, grid.Cols.Count - 1).BackColor.ToArgb() = Color.Yellow.ToArgb()
                                                      End Function
            Assert.Equal({True, False, False}, {"Bikes", "Clothing", "Accessories"}.Select(Painted))
            Click("MenuTableDisplayFull")
            Assert.Equal({True, False, False}, {"Bikes", "Clothing", "Accessories"}.Select(Painted))
        Finally
            designer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Row colors with a rule for each category: Delete of the first rule leaves the other two under
    ''' the grid's captions, with an empty last row, and Accept saves those two (the grid stand-in
    ''' made its columns again on each change of the table, kept the deleted rule's row and put no
    ''' header text in a Color column).
    ''' </summary>
    <Fact>
    Public Sub RowColors_DeleteLeavesTheOtherRulesShownAndSaved()
        mvarProgram.MainWindow.Show()
        Dim MyDesigner As QueryDesigner = NewDesigner()
        Run("ViewItem", MyDesigner)
        Dim designer As FormQueryDesignerSource = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, FormQueryDesignerSource)
        Dim table As CubePlayerResultsTableSource = TableOf(designer)
        Dim MyShown As String = "", MyCaptions As String = ""
        Try
            designer.RowDataSource.DropItemOnListView(MyDesigner.Cube.LevelFromUniqueName("[Product].[Product].[Category]"))
            WaitForResult(table, 4)
            designer.ColumnDataSource.DropItemOnListView(MyDesigner.Cube.LevelFromUniqueName("[Region].[Region].[Region]"))
            WaitUntil(Function() table.GridQueryResults.Cols.Count = 5)
            StaticReportTests.Answering(Of DialogTableSettingsExtended)(
                Sub(f)
                    Dim MyRules As C1.Win.C1FlexGrid.C1FlexGrid = CType(f.Controls.Find("gridColors", True)(0), C1.Win.C1FlexGrid.C1FlexGrid)
                    CType(MyRules.Parent.Parent, TabControl).SelectedTab = CType(MyRules.Parent, TabPage)
                    StaticReportTests.Answering(Of GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogOrganizeAllDimensionMembersColors)(
                        Sub(d) CType(d.Controls.Find("ButtonOk", True)(0), Button).PerformClick(),
                        Sub() CType(f.Controls.Find("ButtonColors", True)(0), Button).PerformClick())
                    Dim accept As New Timer With {.Interval = 100}
                    AddHandler accept.Tick, Sub()
                                                If Not f.Controls.Find("btnOk", True)(0).CanSelect Then Return
                                                accept.Stop()
                                                MyRules.Select(1, 1)
                                                CType(f.Controls.Find("ButtonClear", True)(0), Button).PerformClick()
                                                MyShown = String.Join(",", Enumerable.Range(1, MyRules.Rows.Count - 1).Select(Function(r) MyRules.GetDataDisplay(r, MyRules.Cols("mcaption").Index)))
                                                MyCaptions = String.Join(",", Enumerable.Range(1, 8).Select(Function(c) MyRules.Cols(c).Caption))
                                                CType(f.Controls.Find("btnOk", True)(0), Button).PerformClick()
                                            End Sub
                    accept.Start()
                End Sub,
                Sub() Click("rbtTableSettingsExtended"))
            Assert.Equal("Clothing,Accessories,", MyShown)
            Assert.DoesNotContain(MyCaptions.Split(","c), Function(caption) {"hierarchy", "member", "mcaption", "fore", "back"}.Contains(caption))
            Dim MySaved As String = table.IQueryTableStyle.GetValue(Of String)("RowColors")
            Assert.Equal({False, True, True}, {"Bikes", "Clothing", "Accessories"}.Select(Function(m) MySaved.Contains(".&[" & m & "]||")))
        Finally
            designer.Close()
        End Try
    End Sub
End Class
