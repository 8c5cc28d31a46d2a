' Exercises the tree control inside a real shown form. ShowTree builds levels of two captioned
' nodes, shows the form and pumps messages, so layout and painting have run before any bounds are
' read. Mouse downs and drops are fed straight to the container's protected Control handlers
' through reflection, so the hit tests get exact coordinates without a real pointer. Each layout
' test disposes its form in Finally, and the last test checks a node's style text round trip
' without any window.
Imports System.Reflection
Imports Cydalio.SuperLibrary.Controls.DimensionTree
Imports Xunit

Public Class SuperTreeTests

    ' A shown tree of MyLevels levels with two captioned nodes each.
    Private Shared Function ShowTree(ByVal MyLevels As Integer, ByVal MyHeight As Integer, ByRef MyForm As Form) As SuperTree
        ' The form comes back through ByRef so the caller can dispose it; the client area is 400
        ' pixels wide and MyHeight tall, which decides how many levels fit in view.
        Dim myTree As New SuperTree With {.Dock = DockStyle.Fill}
        MyForm = New Form With {.ClientSize = New Size(400, MyHeight)}
        MyForm.Controls.Add(myTree)
        For myIndex As Integer = 0 To MyLevels - 1
            Dim myLevel As New SuperLevel
            myTree.SuperLevels.Add(myLevel)
            For myNodeIndex As Integer = 0 To 1
                Dim myNode As New SuperNode
                myLevel.SuperNodes.Add(myNode)
                myNode.Caption = "Node " & myIndex & "." & myNodeIndex
            Next
        Next
        ' Show followed by DoEvents creates the handles and lets layout run; Refresh then paints
        ' at once, and the tests read DrawBounds only after that paint.
        MyForm.Show()
        Application.DoEvents()
        myTree.SuperTreeContainer.Refresh()
        Return myTree
    End Function

    ' Presses the mouse on the container as the window system would, and returns the node reported.
    Private Shared Function MouseDownAt(ByVal MyTree As SuperTree, ByVal MyPoint As Point) As SuperNode
        ' Each test calls this once per tree, so the single handler records the node of that one
        ' press.
        Dim myNode As SuperNode = Nothing
        AddHandler MyTree.SuperNodeMouseDown, Sub(s, e) myNode = e.SuperNode
        ' OnMouseDown is protected, so it is reached by reflection on Control; the arguments are
        ' client coordinates of the container, one click and no wheel delta.
        GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(MyTree.SuperTreeContainer, {New MouseEventArgs(MouseButtons.Left, 1, MyPoint.X, MyPoint.Y, 0)})
        Return myNode
    End Function

    Private Shared Function Centre(ByVal MyRectangle As Rectangle) As Point
        ' Integer division rounds down, so a rectangle at X 10 that is 41 pixels wide gives a
        ' centre X of 10 + 20 = 30.
        Return New Point(MyRectangle.X + MyRectangle.Width \ 2, MyRectangle.Y + MyRectangle.Height \ 2)
    End Function

    <Fact>
    Public Sub LaysOutPaintsAndHitTestsNodes()
        Dim myForm As Form = Nothing
        Dim myTree As SuperTree = ShowTree(2, 300, myForm)
        Try
            Dim myLevel0 As SuperLevel = myTree.SuperLevels(0)
            Dim myLevel1 As SuperLevel = myTree.SuperLevels(1)
            ' Levels stack downwards and the nodes of a level run left to right, each with a
            ' strict gap: level 1 starts below level 0's Bottom and node 1 starts past node 0's
            ' Right.
            Assert.True(myLevel0.Bounds.Height > 0)
            Assert.True(myLevel1.Bounds.Y > myLevel0.Bounds.Bottom)
            Assert.True(myLevel1.SuperNodes(1).Bounds.X > myLevel1.SuperNodes(0).Bounds.Right)

            Dim myTarget As SuperNode = myLevel1.SuperNodes(1)
            Assert.True(myTarget.DrawBounds.Width > 0)
            ' The press lands at the centre of the painted rectangle, so the hit test must map it
            ' back to that same node instance.
            Assert.Same(myTarget, MouseDownAt(myTree, Centre(myTarget.DrawBounds)))
        Finally
            myForm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ScrollPositionMovesTheHitTest()
        Dim myForm As Form = Nothing
        ' Six levels in a 150-pixel client area overflow the view, so the vertical scroll range
        ' must reach at least the top of level 2.
        Dim myTree As SuperTree = ShowTree(6, 150, myForm)
        Try
            Dim myLevel2 As SuperLevel = myTree.SuperLevels(2)
            Assert.True(myTree.MaximumVScroll >= myLevel2.Bounds.Y)
            ' The position is given as a negative offset equal to level 2's top, and the read back
            ' after Refresh must return that same value unchanged.
            myTree.CustomScrollPosition = New Point(0, -myLevel2.Bounds.Y)
            myTree.SuperTreeContainer.Refresh()
            Assert.Equal(-myLevel2.Bounds.Y, myTree.CustomScrollPosition.Y)

            ' The top of the view now shows level 2, where level 0 stood before.
            Dim myPoint As Point = Centre(myTree.SuperLevels(0).SuperNodes(0).Bounds)
            ' Level 0's unscrolled bounds are used only as a client point; with the offset
            ' applied, that point must resolve to level 2's first node.
            Assert.Same(myLevel2.SuperNodes(0), MouseDownAt(myTree, myPoint))
        Finally
            myForm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub DropOnALevelOutsideItsNodesRaisesTheLevelDrop()
        Dim myForm As Form = Nothing
        Dim myTree As SuperTree = ShowTree(2, 300, myForm)
        Try
            Dim myLevel As SuperLevel = myTree.SuperLevels(1)
            Dim myDropped As SuperLevel = Nothing
            AddHandler myTree.SuperLevelDragDrop, Sub(s, e) myDropped = e.SuperLevel
            ' The level's right end, past its two nodes, in screen coordinates as a drop gives them.
            Dim myPoint As Point = myTree.SuperTreeContainer.PointToScreen(New Point(myLevel.Bounds.Right - 2, Centre(myLevel.Bounds).Y))
            ' DragEventArgs carries screen coordinates, so the handler must convert the point back
            ' to the container. No node covers the point, so the level drop event is expected for
            ' level 1.
            GetType(Control).GetMethod("OnDragDrop", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(myTree.SuperTreeContainer, {New DragEventArgs(New DataObject("x"), 0, myPoint.X, myPoint.Y, DragDropEffects.Copy, DragDropEffects.Copy)})
            Assert.Same(myLevel, myDropped)
        Finally
            myForm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub NodeStyleSurvivesBuildAndParse()
        Dim myNode As New SuperNode
        myNode.Font = New Font(FontFamily.GenericSansSerif, 10, FontStyle.Bold)
        myNode.BackColor1 = Color.FromArgb(0, 192, 0)
        myNode.BackColor2 = Color.FromArgb(192, 255, 192)
        myNode.ForeColor = Color.Navy
        myNode.BorderColor = Color.FromArgb(255, 0, 0)
        myNode.GradientMode = SuperLinearGradientMode.BackwardDiagonal

        Dim myCopy As New SuperNode
        ' ParseString reads the text that BuildString writes. Comparing the two built strings
        ' checks every stored style field at once, and font style and gradient mode are also
        ' checked directly.
        myCopy.ParseString(myNode.BuildString())

        Assert.Equal(myNode.BuildString(), myCopy.BuildString())
        Assert.Equal(FontStyle.Bold, myCopy.Font.Style)
        Assert.Equal(SuperLinearGradientMode.BackwardDiagonal, myCopy.GradientMode)
    End Sub
End Class
