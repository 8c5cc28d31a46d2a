Imports System.Reflection
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

Partial Public Class DesignerWindowTests

    ''' <summary>
    ''' Table > Add Cube Dimensions on a designer opens the table's dimension dialog on the cube
    ''' (the main window forwarded the command to a method only the multi-results window has).
    ''' </summary>
    <Fact>
    Public Sub AddCubeDimensions_OnADesigner_OpensTheDimensionDialog()
        RunLayout()
        Dim MyShown As Boolean = False
        StaticReportTests.Answering(Of GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectDimension)(Sub(f)
                      MyShown = True
                      CType(f.Controls.Find("ButtonCancel", True)(0), Button).PerformClick()
                  End Sub,
                  Sub() GetType(FormMain).GetMethod("OnMenuTableAddCubeDimensions", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(mvarProgram.MainWindow, {Nothing, EventArgs.Empty}))
        Assert.True(MyShown)
    End Sub

    ''' <summary>
    ''' The row header menu's Add Cube Dimensions offers the dimensions the table does not show,
    ''' and its Date > Year, placed after the categories, runs the table with the years (the fast
    ''' display kept the item made without a handler after a run, so it offered nothing).
    ''' </summary>
    <Fact>
    Public Sub RowHeaderAddCubeDimensions_OffersTheOtherDimensionsAndRunsWithTheChosenOne()
        Dim MyWindow As FormQueryDesignerSource = RunLayout()
        Dim MyTable As Object = MyWindow.CubePlayerResultsTableSource
        Dim MyGrid As C1.Win.C1FlexGrid.C1FlexGrid = CType(MyTable, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).GridQueryResults
        Dim MyCell As Rectangle = MyGrid.GetCellRect(Enumerable.Range(0, MyGrid.Rows.Count).First(Function(r) Convert.ToString(MyGrid(r, 0)).Contains("Bikes")), 0)
        Dim MyArgs As New MouseEventArgs(MouseButtons.Right, 1, MyCell.X + 5, MyCell.Y + MyCell.Height \ 2, 0)
        GetType(Control).GetMethod("OnMouseMove", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(MyGrid, {MyArgs})
        GetType(Control).GetMethod("OnMouseUp", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(MyGrid, {MyArgs})
        Dim MyMenu As ContextMenuStrip = CType(WorkspaceTests.Member(MyTable, "PopupMenu"), ContextMenuStrip)
        Dim MyAdd As ToolStripMenuItem = CType(WorkspaceTests.Member(MyTable, "menuAddDimension"), ToolStripMenuItem)
        Assert.Contains(MyAdd, MyMenu.Items.Cast(Of ToolStripItem)())
        MyAdd.PerformClick()
        MyMenu.Close()
        Assert.Equal({"Date"}, MyAdd.DropDownItems.Cast(Of ToolStripItem)().Select(Function(i) i.Text))
        MyAdd.DropDownItems(0).PerformClick()
        MyMenu.Close()
        Dim MyYear As ToolStripItem = CType(CType(MyAdd.DropDownItems(0), ToolStripMenuItem).DropDownItems(0), ToolStripMenuItem).DropDownItems.Cast(Of ToolStripItem)().First(Function(i) i.Text = "Year")
        StaticReportTests.Answering(Of GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectMembersWarning)(Sub(f)
                      CType(f.Controls.Find("rbSelectAll", True)(0), RadioButton).Checked = True
                      CType(f.Controls.Find("ButtonOk", True)(0), Button).PerformClick()
                  End Sub, Sub() StaticReportTests.Answering(Of GarroTix.Dialogs.MSOlap80.InteropAdomd.FrmSelectOption)(Sub(f) CType(f.Controls.Find("btnB", True)(0), Button).PerformClick(), AddressOf MyYear.PerformClick))
        ' Bikes in the North in 2023 and in 2024, from the stand-in's fact rule.
        Assert.Contains(102600.0, NumbersUntil(MyWindow, Function(n) n.Contains(102600.0)))
        Assert.Contains(108600.0, Numbers(MyWindow))
    End Sub
End Class
