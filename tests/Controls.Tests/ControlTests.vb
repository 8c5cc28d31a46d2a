' Exercises the shared WinForms controls by building them directly, changing them the way the
' dialogs and panels do, and asserting the resulting selection, parenting, visibility and layout.
' Each test owns its controls and disposes of them through Using, so no control passes from one
' test to the next. The icon test reaches the main form's image lists through a small nested
' subclass. The dialog test only shows and closes forms, so it passes as long as constructing and
' loading them does not throw.
Imports System.Windows.Forms
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports Xunit

' The tab control of the dialogs, the dimension trees and the main window's icons.
Public Class ControlTests
    <Fact>
    Public Sub TabControlSelectsFirstPageAndMovesSelectionOnRemove()
        Using tabs As New SuperTabStandard()
            tabs.Size = New Drawing.Size(300, 200)
            Dim a As New SuperTabPage("A"), b As New SuperTabPage("B"), c As New SuperTabPage("C")
            Dim changes As Integer = 0
            ' The total checked below is 3, which fits one raise for each selection change the
            ' test makes: a when it is added first, index 2, and b after c is removed.
            AddHandler tabs.SelectionChanged, Sub(s, e) changes += 1
            tabs.SuperTabPages.Add(a)
            tabs.SuperTabPages.Add(b)
            tabs.SuperTabPages.Add(c)
            ' The first page added becomes selected without any explicit selection.
            Assert.Same(a, tabs.SelectedTabPage)
            ' The index is zero-based, so 2 is page c, and each page's Selected flag follows the
            ' control's selection.
            tabs.SelectedPageIndex = 2
            Assert.True(c.Selected)
            Assert.False(a.Selected)
            ' Removing the selected last page selects the one before it.
            tabs.SuperTabPages.Remove(c)
            Assert.Same(b, tabs.SelectedTabPage)
            Assert.True(b.Selected)
            Assert.Equal(3, changes)
            ' The tabs are laid out left to right in page order.
            Assert.True(a.DrawBounds.Width > 0)
            Assert.True(b.DrawBounds.X > a.DrawBounds.X)
        End Using
    End Sub

    <Fact>
    Public Sub TabPageContentLeavesTheHostPanelWhenReplacedOrCleared()
        Using tabs As New SuperTabStandard()
            tabs.Size = New Drawing.Size(300, 200)
            Dim oldContent As New Panel(), newContent As New Panel()
            Dim page As New SuperTabPage("A", oldContent)
            tabs.SuperTabPages.Add(page)
            ' The host panel is never referenced directly; it is read from the content's Parent
            ' after the page is added, and the later asserts compare against it.
            Dim host As Control = oldContent.Parent
            ' Assigning Control detaches the previous content, whose Parent becomes Nothing, and
            ' parents the new content to the same host.
            page.Control = newContent
            Assert.Null(oldContent.Parent)
            Assert.Same(host, newContent.Parent)
            ' A cleared page no longer places its content in the control.
            tabs.SuperTabPages.Clear()
            ' After Clear the page is no longer in the collection, so assigning content leaves it
            ' unparented instead of attaching it to the old host.
            page.Control = oldContent
            Assert.Null(oldContent.Parent)
        End Using
    End Sub

    <Fact>
    Public Sub DimensionTreeHidesEmptyParentsAndRestoresOrder()
        Dim root As New VisibilitySupportedNode("Cube")
        Dim dimension As New VisibilitySupportedNode("Product")
        root.AddNode(dimension)
        Dim category As New TreeNode("Category"), product As New TreeNode("Product")
        dimension.AddNode(category)
        dimension.AddNode(product)
        dimension.SetNodeVisibility(category, False)
        dimension.SetNodeVisibility(product, False)
        ' The dimension lost its last child, so it leaves the cube node too.
        Assert.Equal(0, root.Nodes.Count)
        ' Visibility comes back in the reverse of the order the nodes were added, product first,
        ' yet Category is expected at index 0 and Product at 1. Shown nodes therefore return to
        ' their original positions rather than being appended, and showing product also brings the
        ' dimension back under the cube.
        dimension.SetNodeVisibility(product, True)
        dimension.SetNodeVisibility(category, True)
        Assert.Equal(1, root.Nodes.Count)
        Assert.Same(category, dimension.Nodes(0))
        Assert.Same(product, dimension.Nodes(1))
    End Sub

    <Fact>
    Public Sub PanelViewerSharesWidthByTheSavedLag()
        Using viewer As New GarroTix.Controls.SmartPanel.SmartPanelViewer()
            viewer.Size = New Drawing.Size(406, 100)
            ' With 406 pixels of width and a 6-pixel splitter, 400 pixels remain for the two
            ' panels side by side.
            viewer.SplitterbarSize = 6
            viewer.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.Horizontal
            Dim table As New GarroTix.Controls.SmartPanel.SmartPanel(), graph As New GarroTix.Controls.SmartPanel.SmartPanel()
            ' The asserts expect Lag 25 on the first panel to give it 25 of every 100 pixels: 400
            ' × 25 / 100 = 100 for table, leaving 300 for graph.
            table.Lag = 25
            viewer.SmartPanels.Add(table)
            viewer.SmartPanels.Add(graph)
            viewer.ArrangePanels()
            Assert.Equal(100, table.Width)
            Assert.Equal(300, graph.Width)
            ' Graph starts after the table and the splitter: 100 + 6 = 106.
            Assert.Equal(106, graph.Left)
        End Using
    End Sub

    ''' <summary>
    ''' Subclasses the main form so the test can run its four icon preparation methods and read the
    ''' image lists they fill; Prepare returns the counts in the order 16, 16 Olap, 16 KPI, 32 KPI.
    ''' </summary>
    Private Class IconForm
        Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase
        Public Function Prepare() As Integer()
            PrepareIcons()
            PrepareOlapIcons()
            PrepareIcons16KPI()
            PrepareIcons32KPI()
            Return New Integer() {ImageList16.Images.Count, ImageList16Olap.Images.Count, ImageList16KPI.Images.Count, ImageList32KPI.Images.Count}
        End Function
    End Class

    <Fact>
    Public Sub MainWindowIconListsLoad()
        Using form As New IconForm()
            Dim counts() As Integer = form.Prepare()
            For Each count As Integer In counts
                ' An empty list fails the test, without fixing how many icons each list must hold.
                Assert.True(count > 0)
            Next
            ' Also checks that the dashboard icon lookup returns an object once the lists are
            ' prepared.
            Assert.NotNull(form.GetDashboardIcon())
        End Using
    End Sub

    <Fact>
    Public Sub DialogFormsOfTheControlBaseOpen()
        Using dialog As New GarroTix.Forms.FormBase.DialogBaseTab2()
            ' Show followed by DoEvents lets the form process its pending window messages, so its
            ' load and first layout run before it is closed.
            dialog.Show()
            Application.DoEvents()
            dialog.Close()
        End Using
        Using popup As New GarroTix.Forms.FormBase.DialogPopupBaseTab()
            popup.Show()
            Application.DoEvents()
            popup.Close()
        End Using
        ' The header trees make their tooltip window through the tooltip control's Win32 calls, which the shipped
        ' dll.config maps on Mono.
        Using tree As New GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderTree()
            ' Constructing the tree on its own is expected to create at least one child control.
            Assert.True(tree.Controls.Count > 0)
        End Using
    End Sub
End Class
