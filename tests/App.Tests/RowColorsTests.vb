Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

Partial Public Class ResultsWindowTests

    ''' <summary>
    ''' Table > Extended Table Settings > Row colors: Bikes picked in the member dialog, given a
    ''' yellow back and the first condition, colours the Bikes row of a designer's categories by
    ''' regions in its default (partial) display, in the full one, again in the partial one and after
    ''' Run (a new result's plain mode drew no colours when shown again) and in the simple one; the
    ''' other rows stay plain.
    ''' </summary>
    <Fact>
    Public Sub RowColors_PaintTheRuleRowInEachDisplayAndAfterRun()
        ColorRule("gridColors", "ButtonColors", "tvRowMembers", "Bikes",
                  Sub(table)
                      For Each MyCommand As String In {"", "MenuTableDisplayFull", "MenuTableDisplayPartial", "MenuFileRun", "MenuTableDisplaySimple"}
                          If MyCommand <> "" Then Click(MyCommand)
                          If MyCommand = "MenuFileRun" Then WaitForResult(table, 4)
                          Assert.True({True, False, False}.SequenceEqual({"Bikes", "Clothing", "Accessories"}.Select(Function(m) RowPainted(table, m))), MyCommand)
                      Next
                  End Sub)
    End Sub

    ''' <summary>
    ''' The same rule keeps the Bikes row painted after Show As > Normal, then Run and Display >
    ''' Partial (Show As > Normal's mode was a number the plain view's redraw had no case for).
    ''' </summary>
    <Fact>
    Public Sub RowColors_KeepTheRuleRowAfterShowAsNormal()
        ColorRule("gridColors", "ButtonColors", "tvRowMembers", "Bikes",
                  Sub(table)
                      For Each MyCommand As String In {"MenuTableResultsDisplayQueryResults", "MenuTableDisplayFull", "MenuTableDisplayPartial", "MenuFileRun"}
                          Click(MyCommand)
                          If MyCommand = "MenuFileRun" Then WaitForResult(table, 4)
                          Assert.True(RowPainted(table, "Bikes") AndAlso Not RowPainted(table, "Clothing"), MyCommand)
                      Next
                  End Sub)
    End Sub

    ''' <summary>Whether the row of the member's caption is painted yellow.</summary>
    Private Shared Function RowPainted(ByVal table As CubePlayerResultsTableSource, ByVal caption As String) As Boolean
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = table.GridQueryResults
        Dim r As Integer = Enumerable.Range(0, grid.Rows.Count).First(Function(i) {0, 1}.Any(Function(c) Convert.ToString(grid(i, c)).TrimStart("·"c, " "c) = caption))
        Return grid.GetCellStyle(r, grid.Cols.Count - 1).BackColor.ToArgb() = Color.Yellow.ToArgb()
    End Function

    ''' <summary>
    ''' Table > Extended Table Settings > column colors: North picked in the member dialog, given a
    ''' yellow back and the first condition, colours the North column in the partial, full and simple
    ''' displays (the painter compared modes no display held); South stays plain.
    ''' </summary>
    <Fact>
    Public Sub ColumnColors_PaintTheRuleColumnInEachDisplay()
        ColorRule("GridColorsColumns", "ButtonColorsColumn", "tvColumnMembers", "North",
                  Sub(table)
                      Dim Painted As Func(Of String, Boolean) = Function(caption)
                                                                    Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = table.GridQueryResults
                                                                    Dim c As Integer = Enumerable.Range(0, grid.Cols.Count).First(Function(i) Convert.ToString(grid(grid.Rows.Fixed - 1, i)).TrimStart("·"c, " "c) = caption)
                                                                    Return Enumerable.Range(grid.Rows.Fixed, 3).All(Function(r) grid.GetCellStyle(r, c).BackColor.ToArgb() = Color.Yellow.ToArgb())
                                                                End Function
                      For Each MyCommand As String In {"", "MenuTableDisplayFull", "MenuTableDisplaySimple"}
                          If MyCommand <> "" Then Click(MyCommand)
                          Assert.True({True, False}.SequenceEqual({"North", "South"}.Select(Painted)), MyCommand)
                      Next
                  End Sub)
    End Sub

    ''' <summary>
    ''' Row colors > Menu add with Bikes the only member ticked, none of the columns: the member
    ''' dialog's OK takes it (it was enabled by a ticked column member only) and the rule is kept.
    ''' </summary>
    <Fact>
    Public Sub RowColors_MemberDialogTakesARowMemberAlone()
        ColorRule("gridColors", "ButtonColors", "tvRowMembers", "Bikes",
                  Sub(table) Assert.Contains(".&[Bikes]||", table.IQueryTableStyle.GetValue(Of String)("RowColors")), alone:=True)
    End Sub

    ''' <summary>
    ''' A designer of categories by regions, with one rule of the settings dialog's grid (row or
    ''' column colours) for the member picked in the member dialog's tree, then the checks.
    ''' </summary>
    Private Sub ColorRule(ByVal rules As String, ByVal add As String, ByVal tree As String, ByVal caption As String, ByVal check As Action(Of CubePlayerResultsTableSource), Optional ByVal alone As Boolean = False)
        InExtendedSettings(rules,
            Sub(f, MyRules)
                StaticReportTests.Answering(Of GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogOrganizeAllDimensionMembersColors)(
                    Sub(d)
                        For Each MyNode As TreeNode In CType(d.Controls.Find(tree, True)(0), TreeView).Nodes(0).Nodes(0).Nodes
                            MyNode.Checked = MyNode.Text = caption
                        Next
                        If alone Then
                            For Each MyNode As TreeNode In CType(d.Controls.Find(If(tree = "tvRowMembers", "tvColumnMembers", "tvRowMembers"), True)(0), TreeView).Nodes(0).Nodes(0).Nodes
                                MyNode.Checked = False
                            Next
                            ' A click in the tree has the dialog weigh its OK button again.
                            GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(d.Controls.Find(tree, True)(0), {New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)})
                        End If
                        Dim MyOk As Button = CType(d.Controls.Find("ButtonOk", True)(0), Button)
                        CType(If(MyOk.Enabled, MyOk, d.Controls.Find("ButtonCancel", True)(0)), Button).PerformClick()
                    End Sub,
                    Sub() CType(f.Controls.Find(add, True)(0), Button).PerformClick())
                ' The rule's row, above the grid's empty last one (none if the member dialog was cancelled).
                If MyRules.Rows.Count > 2 Then
                    MyRules(1, MyRules.Cols("back").Index) = Color.Yellow
                    MyRules(1, MyRules.Cols("conditions").Index) = "1 - none ..."
                End If
            End Sub, Nothing, check)
    End Sub

    ''' <summary>
    ''' A designer of categories by regions; Table > Extended Table Settings on the tab of the rules
    ''' grid, filled; then, once the settings dialog takes clicks again, the last steps and Accept;
    ''' then the checks. The member dialog hides, and the settings dialog takes clicks again once its
    ''' own loop is idle (the program gives back the forms of hidden dialogs then), so it is accepted
    ''' from a timer of that loop rather than by waiting here.
    ''' </summary>
    Private Sub InExtendedSettings(ByVal rules As String, ByVal fill As Action(Of Form, C1.Win.C1FlexGrid.C1FlexGrid), ByVal beforeAccept As Action(Of Form, C1.Win.C1FlexGrid.C1FlexGrid), ByVal check As Action(Of CubePlayerResultsTableSource))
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
                    Dim MyRules As C1.Win.C1FlexGrid.C1FlexGrid = CType(f.Controls.Find(rules, True)(0), C1.Win.C1FlexGrid.C1FlexGrid)
                    CType(MyRules.Parent.Parent, TabControl).SelectedTab = CType(MyRules.Parent, TabPage)
                    fill(f, MyRules)
                    Dim accept As New Timer With {.Interval = 100}
                    AddHandler accept.Tick, Sub()
                                                If Not f.Controls.Find("btnOk", True)(0).CanSelect Then Return
                                                accept.Stop()
                                                If beforeAccept IsNot Nothing Then beforeAccept(f, MyRules)
                                                CType(f.Controls.Find("btnOk", True)(0), Button).PerformClick()
                                            End Sub
                    accept.Start()
                End Sub,
                Sub() Click("rbtTableSettingsExtended"))
            check(table)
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
        Dim MyShown As String = "", MyCaptions As String = ""
        InExtendedSettings("gridColors",
            Sub(f, MyRules) StaticReportTests.Answering(Of GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogOrganizeAllDimensionMembersColors)(
                                Sub(d) CType(d.Controls.Find("ButtonOk", True)(0), Button).PerformClick(),
                                Sub() CType(f.Controls.Find("ButtonColors", True)(0), Button).PerformClick()),
            Sub(f, MyRules)
                MyRules.Select(1, 1)
                CType(f.Controls.Find("ButtonClear", True)(0), Button).PerformClick()
                MyShown = String.Join(",", Enumerable.Range(1, MyRules.Rows.Count - 1).Select(Function(r) MyRules.GetDataDisplay(r, MyRules.Cols("mcaption").Index)))
                MyCaptions = String.Join(",", Enumerable.Range(1, 8).Select(Function(c) MyRules.Cols(c).Caption))
            End Sub,
            Sub(table)
                Assert.Equal("Clothing,Accessories,", MyShown)
                Assert.DoesNotContain(MyCaptions.Split(","c), Function(caption) {"hierarchy", "member", "mcaption", "fore", "back"}.Contains(caption))
                Dim MySaved As String = table.IQueryTableStyle.GetValue(Of String)("RowColors")
                Assert.Equal({False, True, True}, {"Bikes", "Clothing", "Accessories"}.Select(Function(m) MySaved.Contains(".&[" & m & "]||")))
            End Sub)
    End Sub

    ''' <summary>
    ''' Row and column colors with a rule for each member: Move Up on the grid's empty last row
    ''' moves no rule and leaves the grid drawing (its row was out of the table's range, and the
    ''' grid kept Redraw off).
    ''' </summary>
    <Fact>
    Public Sub RuleGrids_MoveUpOnTheEmptyLastRow_KeepTheRulesAndTheGridDrawing()
        For Each MyGrid As String() In {New String() {"gridColors", "ButtonColors", "ButtonMoveUp"}, New String() {"GridColorsColumns", "ButtonColorsColumn", "ButtonMoveUpColumns"}}
            Dim MyBefore As String = "", MyAfter As String = "", MyRedraw As Boolean = False
            InExtendedSettings(MyGrid(0),
                Sub(f, MyRules) StaticReportTests.Answering(Of GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogOrganizeAllDimensionMembersColors)(
                                    Sub(d) CType(d.Controls.Find("ButtonOk", True)(0), Button).PerformClick(),
                                    Sub() CType(f.Controls.Find(MyGrid(1), True)(0), Button).PerformClick()),
                Sub(f, MyRules)
                    Dim Shown As Func(Of String) = Function() String.Join(",", Enumerable.Range(1, MyRules.Rows.Count - 1).Select(Function(r) MyRules.GetDataDisplay(r, MyRules.Cols("mcaption").Index)))
                    MyBefore = Shown()
                    MyRules.Select(MyRules.Rows.Count - 1, 1)
                    CType(f.Controls.Find(MyGrid(2), True)(0), Button).PerformClick()
                    MyRedraw = MyRules.Redraw
                    MyAfter = Shown()
                End Sub,
                Sub(table)
                    Assert.True(MyBefore.Count(Function(c) c = ","c) > 2, MyBefore)
                    Assert.Equal(MyBefore, MyAfter)
                    Assert.True(MyRedraw, MyGrid(0))
                End Sub)
        Next
    End Sub

    ''' <summary>
    ''' Row and column colors with a rule for each member, the second given the second condition: Move
    ''' Up takes the condition along with the rule (the moved row was made again from six of its fields).
    ''' </summary>
    <Fact>
    Public Sub RuleGrids_MoveUp_KeepsTheRulesCondition()
        For Each MyGrid As String() In {New String() {"gridColors", "ButtonColors", "ButtonMoveUp"}, New String() {"GridColorsColumns", "ButtonColorsColumn", "ButtonMoveUpColumns"}}
            Dim MyMoved As Object = Nothing
            InExtendedSettings(MyGrid(0),
                Sub(f, MyRules) StaticReportTests.Answering(Of GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogOrganizeAllDimensionMembersColors)(
                                    Sub(d) CType(d.Controls.Find("ButtonOk", True)(0), Button).PerformClick(),
                                    Sub() CType(f.Controls.Find(MyGrid(1), True)(0), Button).PerformClick()),
                Sub(f, MyRules)
                    MyRules(2, MyRules.Cols("conditions").Index) = "2 - starts with ..."
                    MyRules(2, MyRules.Cols("conditions_string").Index) = "B"
                    MyRules.Select(2, 1)
                    CType(f.Controls.Find(MyGrid(2), True)(0), Button).PerformClick()
                    MyMoved = MyRules(1, MyRules.Cols("conditions").Index)
                End Sub,
                Sub(table) Assert.Equal("2 - starts with ...", Convert.ToString(MyMoved)))
        Next
    End Sub

    ''' <summary>
    ''' The static table settings' readers of saved row and column rules: two rules as the dialog
    ''' saves them, each ending with an empty condition text, give both rules (the second began with
    ''' an empty field, its caption was read as a colour and the reader stopped).
    ''' </summary>
    <Fact>
    Public Sub StaticRuleGrids_ReadEveryRuleAfterAnEmptyLastField()
        Dim MyDialog As Object = Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(Global.DialogTableSettingsExtendedStatic))
        Dim MySaved As String = String.Join("||||", {"Bikes", "Clothing"}.Select(Function(m) "[Product]||[Product].&[" & m & "]||" & m & "||-16777216||-256||Arial||1 - none ...||"))
        For Each MyReader As String In {"InitColors", "InitColColors"}
            Dim MyRules As New Data.DataTable
            For Each MyColumn As String In {"hierarchy", "member", "mcaption", "fore", "back", "font", "conditions", "conditions_string"}
                MyRules.Columns.Add(MyColumn, If(MyColumn = "fore" OrElse MyColumn = "back", GetType(Color), GetType(String)))
            Next
            GetType(Global.DialogTableSettingsExtendedStatic).GetMethod(MyReader, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, {GetType(String), GetType(Data.DataTable)}, Nothing).Invoke(MyDialog, {MySaved, MyRules})
            Assert.Equal({"Bikes", "Clothing"}, MyRules.Rows.Cast(Of Data.DataRow)().Select(Function(r) CStr(r("mcaption"))))
        Next
    End Sub
End Class
