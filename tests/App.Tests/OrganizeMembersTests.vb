' Checks that the main window's Organize Members command on a designer's default display fills the
' dialog's row and column member trees, and that unchecking one member and accepting reruns the
' designer's query without it. The dialog handler records every member caption, unchecks West and
' clicks OK. The command itself is reached through the main window's private menu handler. The
' designer's numbers are then read until the dropped value is gone.
Imports System.Reflection
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

Partial Public Class DesignerWindowTests

    ''' <summary>
    ''' Table > Organize Members in a designer's default (partial) display lists the rows' and
    ''' columns' members (both lists were empty); West unchecked and accepted, the designer runs
    ''' the table's query without it.
    ''' </summary>
    <Fact>
    Public Sub OrganizeMembers_InADesigner_ListsAndRunsTheMembers()
        Dim MyWindow As FormQueryDesignerSource = RunLayout()
        Dim MyListed As New List(Of String)
        ' The first lambda receives the dialog once it is up; the second opens it by invoking the
        ' private handler with a null sender, as the menu would.
        StaticReportTests.Answering(Of GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogOrganizeAllDimensionMembers)(Sub(f)
                      For Each MyTree As TreeView In {"tvRowMembers", "tvColumnMembers"}.Select(Function(n) CType(f.Controls.Find(n, True)(0), TreeView))
                          ' Members sit two levels below the tree's single root, under one node
                          ' per group (h), so SelectMany flattens them in group order.
                          For Each MyNode As TreeNode In MyTree.Nodes(0).Nodes.Cast(Of TreeNode)().SelectMany(Function(h) h.Nodes.Cast(Of TreeNode)())
                              MyListed.Add(MyNode.Text)
                              ' The caption is recorded before the uncheck, so West still appears
                              ' in the expected list.
                              If MyNode.Text = "West" Then MyNode.Checked = False
                          Next
                      Next
                      CType(f.Controls.Find("ButtonOk", True)(0), Button).PerformClick()
                  End Sub,
                  Sub() GetType(FormMain).GetMethod("OnMenuTableOrganizeMembers", BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {GetType(Object), GetType(EventArgs)}, Nothing).Invoke(mvarProgram.MainWindow, {Nothing, EventArgs.Empty}))
        ' Row tree first, then column tree, each in its groups' node order; any change in grouping
        ' or order fails this equality.
        Assert.Equal({"Bikes", "Clothing", "Accessories", "North", "South", "East", "West", "Amount", "Quantity"}, MyListed)
        ' The predicate ends the wait once Bikes at 3 is missing, so the check below only confirms
        ' it, while Bikes at 2 must survive the rerun.
        Dim MyNumbers As List(Of Double) = NumbersUntil(MyWindow, Function(n) Not n.Contains(Amount("Bikes", 3)))
        Assert.DoesNotContain(Amount("Bikes", 3), MyNumbers)
        Assert.Contains(Amount("Bikes", 2), MyNumbers)
    End Sub
End Class
