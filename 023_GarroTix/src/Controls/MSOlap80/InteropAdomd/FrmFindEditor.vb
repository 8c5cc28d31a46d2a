' Dialog that searches the node captions of every cube-metadata tree shown in a tab control and
' lists the matches in a grouped ListView. The constructor collects each tab's tree once; after
' that, any edit to the three criteria boxes, or the Find button, runs Find. Find walks every tree
' through the recursive FindNodes, sorts the matched nodes into groups by the type of their Tag,
' and fills four columns. Activating a result item switches the tab control to the tab that owns
' the node and selects the node in its tree.
Imports System.Collections.Generic
Imports GarroTix.Controls.ControlBase

Namespace Controls.MSOlap80.InteropAdomd
Public Class FrmFindEditor
    Private CriteriaStartsWith As Boolean = False
    Private CriteriaContains As Boolean = False
    Private CriteriaEndsWith As Boolean = False
    ''' <summary>
    ''' Trees gathered once in the constructor; tabs added to the tab control later are not
    ''' searched.
    ''' </summary>
    Private trees As New List(Of Windows.Forms.TreeView)
    ''' <summary>
    ''' Kept as passed in; searching and selection go through the trees list and the node's own
    ''' parents instead.
    ''' </summary>
    Private src As SuperTabControl

    Public Sub New(ByVal src As SuperTabControl)
        MyBase.New()
        InitializeComponent()

        Try
            Me.StartPosition = FormStartPosition.Manual
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
            Me.src = src

            ' Only tabs whose first control is exactly a CalculatedDimensionSource contribute a
            ' tree, because the type test uses Is and so skips subclasses.
            For Each t As SuperTabPage In src.SuperTabPages
                If t.Controls.Item(0).GetType Is GetType(CalculatedDimensionSource) Then
                    trees.Add(DirectCast(t.Controls.Item(0), CalculatedDimensionSource).TreeViewControl)
                End If
            Next t


            ' Result items reuse each node's ImageIndex, so the list takes the first tree's image
            ' list and indexes resolve against that list.
            If trees.Count > 0 Then lstResult.SmallImageList = trees(0).ImageList

            Me.Text = My.Resources.CubePlayerLocalization.Z00014_FIND
            Me.btnFind.Text = My.Resources.CubePlayerLocalization.Z00014_FIND
            Me.chkSensitive.Text = My.Resources.CubePlayerLocalization.Z00014_CASE_SENSITIV

            ' The case option stays hidden and disabled because FindNodes infers case sensitivity
            ' from the criteria text.
            Me.chkSensitive.Visible = False
            Me.chkSensitive.Enabled = False

            Me.InitColors()

            lstResult.View = View.Details
        Catch ex As Exception

        End Try
    End Sub

    Public Sub InitColors()
        Dim isNewVersion As Boolean = True
        Try
            ' isNewVersion is always True, so each branch is simply an exact type test on the
            ' current ToolStrip renderer that picks a matching ribbon visual style.
            If isNewVersion = (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
            ElseIf isNewVersion = (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                Me.BackColor = Color.White
            ElseIf isNewVersion = (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
            Else
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
            End If

            ' Every path ends with a white background, including the exception path.
            Me.BackColor = Color.White
        Catch ex As Exception
            Me.BackColor = Color.White
        End Try
    End Sub

    ''' <summary>
    ''' Clearing the boxes raises each TextChanged handler, so Find can run again while the boxes
    ''' are being emptied.
    ''' </summary>
    Public Sub Clear()
        txtCriteriaStartWith.Text = String.Empty
        txtCriteriaContains.Text = String.Empty
        txtCriteriaEndsWith.Text = String.Empty
        lstResult.Items.Clear()
    End Sub

    ''' <summary>
    ''' Appends t and any descendants whose Text meets all three criteria to result, depth-first
    ''' with the parent before its children.
    ''' </summary>
    Private Sub FindNodes(ByVal result As List(Of TreeNode), ByVal t As TreeNode, ByVal cStarts As String, ByVal cContains As String, ByVal cEnds As String)
        Dim isName As Boolean = False
        Dim caseSensitive As Boolean = True

        ' The lowercased criteria equal the originals only when they hold no uppercase letter. For
        ' example, "sal" matches "Sales" and "SALES", while "Sal" matches "Sales" but not "SALES".
        If (cStarts.ToLower + cContains.ToLower + cEnds.ToLower) = (cStarts + cContains + cEnds) Then
            caseSensitive = False
        End If

        If caseSensitive Then
            ' Empty criteria always pass StartsWith, Contains and EndsWith, so with all three
            ' boxes empty every node matches.
            If (t.Text.StartsWith(cStarts) AndAlso t.Text.Contains(cContains) AndAlso t.Text.EndsWith(cEnds)) Then isName = True
        Else
            If (t.Text.ToLower.StartsWith(cStarts.ToLower) AndAlso t.Text.ToLower.Contains(cContains.ToLower) AndAlso t.Text.ToLower.EndsWith(cEnds.ToLower)) Then isName = True
        End If

        If isName Then result.Add(t)
        ' Recursion runs once per tree level, so the call depth equals the depth of the tree.
        For Each node As TreeNode In t.Nodes
            FindNodes(result, node, cStarts, cContains, cEnds)
        Next node
        lstResult.View = View.Details
    End Sub

    ''' <summary>
    ''' Rebuilds the result list from scratch on each call. BeginUpdate and EndUpdate bracket the
    ''' work so the control repaints only once.
    ''' </summary>
    Private Sub Find()
        Try
            ' The starts-with text is read into both nameStart and nameFind, and nameFind is the
            ' one passed to FindNodes.
            Dim nameStart = Me.txtCriteriaStartWith.Text
            Dim nameFind = Me.txtCriteriaStartWith.Text
            Dim nameContain = Me.txtCriteriaContains.Text
            Dim nameEnd = Me.txtCriteriaEndsWith.Text


            Me.lstResult.BeginUpdate()
            lstResult.View = View.Details
            Me.lstResult.Groups.Clear()
            Me.lstResult.Items.Clear()
            ' ListView.Clear also removes the columns, so the four columns are added again on
            ' every search.
            Me.lstResult.Clear()

            ' The column order must match the order of the sub-items added to each ListViewItem
            ' below: caption, dimension, hierarchy, path.
            Me.lstResult.Columns.Add("Caption")
            Me.lstResult.Columns.Add("Dimension")
            Me.lstResult.Columns.Add("Hierarchy")
            Me.lstResult.Columns.Add("Path")

            Me.lstResult.HeaderStyle = Windows.Forms.ColumnHeaderStyle.Clickable

            Me.lstResult.Columns(0).Text = My.Resources.CubePlayerLocalization.Z00018_CAPTION
            Me.lstResult.Columns(1).Text = My.Resources.CubePlayerLocalization.Z00018_DIMENSION
            Me.lstResult.Columns(2).Text = My.Resources.CubePlayerLocalization.Z00018_HIERARCHY
            Me.lstResult.Columns(3).Text = My.Resources.CubePlayerLocalization.Z00018_PATH


            Dim result As New List(Of TreeNode)

            For Each tr As TreeView In Me.trees
                For Each topLvlNode As TreeNode In tr.Nodes
                    FindNodes(result, topLvlNode, nameFind, nameContain, nameEnd)
                Next topLvlNode
            Next tr

            Dim resultLV As New SortedList(Of String, ListViewGroup)
            Dim groupSource As Boolean = False
            ' The group headers come from localized resources, except the KPI header, which is a
            ' literal.
            Dim dimGrp As New ListViewGroup(My.Resources.CubePlayerLocalization.Z00018_DIMENSION)
            Dim hierGroup As New ListViewGroup(My.Resources.CubePlayerLocalization.Z00018_HIERARCHY)
            Dim levelGroup As New ListViewGroup(My.Resources.CubePlayerLocalization.Z00018_LEVEL)
            Dim measuresGroup As New ListViewGroup(My.Resources.CubePlayerLocalization.Z00018_MEASURE)
            Dim kpiGroup As New ListViewGroup("KPI")
            Dim lcmsGroup As New ListViewGroup(My.Resources.CubePlayerLocalization.Z00018_LCM)
            Dim lcsGroup As New ListViewGroup(My.Resources.CubePlayerLocalization.Z00018_LCS)
            Dim NSGroup As New ListViewGroup(My.Resources.CubePlayerLocalization.Z00018_NS)
            Dim IQGroup As New ListViewGroup(My.Resources.CubePlayerLocalization.Z00018_IQ)

            ' Every group is added before any item so that items can be placed in them. The groups
            ' that stay empty are removed afterwards.
            Me.lstResult.Groups.Add(dimGrp)
            Me.lstResult.Groups.Add(hierGroup)
            Me.lstResult.Groups.Add(levelGroup)
            Me.lstResult.Groups.Add(measuresGroup)
            Me.lstResult.Groups.Add(lcmsGroup)
            Me.lstResult.Groups.Add(kpiGroup)
            Me.lstResult.Groups.Add(lcsGroup)
            Me.lstResult.Groups.Add(NSGroup)
            Me.lstResult.Groups.Add(IQGroup)

            For Each TkeyValue As TreeNode In result
                Dim db As Object = TkeyValue.Tag
                ' Nodes without a Tag cannot be classified, so they are not listed.
                If db Is Nothing Then Continue For
                Dim dbType = db.GetType
                Dim [dim] As String
                Dim hier As String
                Dim LVText As String
                Dim grp As ListViewGroup


                ' Select Case True takes the first Case whose exact type test holds. Any Tag type
                ' not named here falls to Case Else and is skipped.
                Select Case True
                    Case dbType Is GetType(Connectors.MSOlap80.AdomdInterop.Server.HierarchyGroup)
                        [dim] = (DirectCast(db, Connectors.MSOlap80.AdomdInterop.Server.HierarchyGroup)).Dimension.Name
                        hier = String.Empty
                        LVText = TkeyValue.Text
                        grp = dimGrp

                    Case dbType Is GetType(Connectors.MSOlap80.AdomdInterop.Server.Dimension) Or dbType Is GetType(Connectors.MSOlap80.AdomdInterop.Server.HierarchyGroup)
                        [dim] = (DirectCast(db, Connectors.MSOlap80.AdomdInterop.Server.Dimension)).Name
                        hier = String.Empty
                        LVText = TkeyValue.Text
                        grp = dimGrp
                    Case dbType Is GetType(Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                        ' Hierarchy nodes whose Name is "Cached|Members" are kept out of the
                        ' results.
                        If TkeyValue.Name = "Cached|Members" Then Continue For
                        [dim] = (DirectCast(db, Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)).Dimension.Name
                        hier = DirectCast(db, Connectors.MSOlap80.AdomdInterop.Server.Heirarchy).Name
                        LVText = TkeyValue.Text
                        grp = hierGroup
                    Case dbType Is GetType(Connectors.MSOlap80.AdomdInterop.Server.Level)
                        [dim] = (DirectCast(db, Connectors.MSOlap80.AdomdInterop.Server.Level)).Dimension.Name
                        hier = (DirectCast(db, Connectors.MSOlap80.AdomdInterop.Server.Level)).Heirarchy.Name
                        LVText = TkeyValue.Text
                        grp = levelGroup

                    Case dbType Is GetType(Connectors.MSOlap80.AdomdInterop.Server.Measure)
                        [dim] = (DirectCast(db, Connectors.MSOlap80.AdomdInterop.Server.Measure)).Dimension.Name
                        hier = (DirectCast(db, Connectors.MSOlap80.AdomdInterop.Server.Measure)).Heirarchy.Name
                        LVText = TkeyValue.Text
                        grp = measuresGroup

                    Case dbType Is GetType(Connectors.MSOlap80.AdomdInterop.Server.KPI)
                        ' KPIs have no dimension, so their display folder fills the Dimension
                        ' column.
                        [dim] = (DirectCast(db, Connectors.MSOlap80.AdomdInterop.Server.KPI)).[DisplayFolder]
                        hier = String.Empty
                        LVText = TkeyValue.Text
                        grp = kpiGroup
                    Case dbType Is GetType(Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)
                        [dim] = (DirectCast(db, Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)).Dimension.Name
                        hier = (DirectCast(db, Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)).Heirarchy.Name
                        LVText = TkeyValue.Text
                        grp = lcmsGroup

                    Case dbType Is GetType(Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)
                        [dim] = (DirectCast(db, Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)).Dimension.Name
                        hier = (DirectCast(db, Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)).Heirarchy.Name
                        LVText = TkeyValue.Text
                        grp = lcsGroup

                    ' Named sets leave the Dimension and Hierarchy columns blank.
                    Case dbType Is GetType(Connectors.MSOlap80.AdomdInterop.Server.NamedSet)
                        [dim] = String.Empty
                        hier = String.Empty
                        grp = NSGroup
                    Case Else
                        Continue For
                End Select

                ' The item caption comes straight from the node text, so it does not depend on the
                ' LVText assigned in the branches above.
                Dim lvt As ListViewItem = New ListViewItem(TkeyValue.Text, TkeyValue.ImageIndex, grp)
                ' The TreeNode is stored so that lstResult_ItemActivate can navigate back to it.
                lvt.Tag = CObj(TkeyValue)
                lvt.SubItems.Add([dim])
                lvt.SubItems.Add(hier)
                ' FullPath joins the captions from the root to this node with the tree's path
                ' separator.
                lvt.SubItems.Add(TkeyValue.FullPath)
                Me.lstResult.Items.Add(lvt)
            Next TkeyValue


            ' No branch above assigns IQGroup, so it is always removed here.
            If dimGrp.Items.Count < 1 Then Me.lstResult.Groups.Remove(dimGrp)
            If hierGroup.Items.Count < 1 Then Me.lstResult.Groups.Remove(hierGroup)
            If levelGroup.Items.Count < 1 Then Me.lstResult.Groups.Remove(levelGroup)
            If measuresGroup.Items.Count < 1 Then Me.lstResult.Groups.Remove(measuresGroup)
            If lcmsGroup.Items.Count < 1 Then Me.lstResult.Groups.Remove(lcmsGroup)
            If kpiGroup.Items.Count < 1 Then Me.lstResult.Groups.Remove(kpiGroup)
            If lcsGroup.Items.Count < 1 Then Me.lstResult.Groups.Remove(lcsGroup)
            If NSGroup.Items.Count < 1 Then Me.lstResult.Groups.Remove(NSGroup)
            If IQGroup.Items.Count < 1 Then Me.lstResult.Groups.Remove(IQGroup)
            Me.lstResult.Columns(0).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)
            Me.lstResult.Columns(1).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)
            Me.lstResult.Columns(2).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)
            Me.lstResult.Columns(3).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)

            result.Clear()
            ' With no matches, the columns are removed as well and the header is hidden, leaving
            ' an empty list.
            If Me.lstResult.Items.Count < 1 Then
                Me.lstResult.Clear()
                Me.lstResult.HeaderStyle = Windows.Forms.ColumnHeaderStyle.None
            End If
        Catch ex As Exception

        Finally
            ' Runs even when the search fails, so the list is never left in update mode.
            Me.lstResult.EndUpdate()
        End Try

    End Sub

    ''' <summary>
    ''' Relies on a fixed control nesting: the tree sits directly in a CalculatedDimensionSource,
    ''' which sits in a SuperTabPage, and a SuperTabStandard sits two levels above that page.
    ''' </summary>
    Private Sub SelectNode(ByVal t As TreeNode)
        Try
            ' The page is selected first so that the tree is visible before its node gets
            ' selected.
            Dim tab As SuperTabPage = DirectCast(t.TreeView.Parent.Parent, ControlBase.SuperTabPage)
            Dim tabStd As SuperTabStandard = DirectCast(t.TreeView.Parent.Parent.Parent.Parent, ControlBase.SuperTabStandard)
            tabStd.SelectedTabPage = tab

            Dim tr As CalculatedDimensionSource = DirectCast(t.TreeView.Parent, CalculatedDimensionSource)
            tr.SelectNode(t)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' These handlers run Find on every keystroke, so the results follow the text as it is typed.
    ''' The Criteria flags they set are not read anywhere in this class.
    ''' </summary>
    Private Sub txtCriteriaStartsWith_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCriteriaStartWith.TextChanged
        If (txtCriteriaStartWith.Text <> "") Then
            CriteriaStartsWith = True
        Else
            CriteriaStartsWith = False
        End If
        Find()
    End Sub

    Private Sub txtCriteriaEndsWith_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCriteriaEndsWith.TextChanged
        If (txtCriteriaEndsWith.Text <> "") Then
            CriteriaEndsWith = True
        Else
            CriteriaEndsWith = False
        End If
        Find()
    End Sub

    Private Sub txtCriteriaContains_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCriteriaContains.TextChanged
        If (txtCriteriaContains.Text <> "") Then
            CriteriaContains = True
        Else
            CriteriaContains = False
        End If
        Find()
    End Sub

    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click
        Find()
    End Sub

    ''' <summary>
    ''' ItemActivate can fire for several selected items, but only the first selected item is used.
    ''' </summary>
    Private Sub lstResult_ItemActivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstResult.ItemActivate
        Try
            ' The Tag is the TreeNode stored when Find built the item.
            Dim t As TreeNode = DirectCast(lstResult.SelectedItems(0).Tag, TreeNode)
            SelectNode(t)
        Catch ex As Exception

        End Try

    End Sub

    Private Sub lstResult_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstResult.MouseDown

    End Sub

    ''' <summary>
    ''' Handles keys for the form itself, so the controls only pass keys here if the form previews
    ''' key events.
    ''' </summary>
    Private Sub DialogPopupCreateFile_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Return 'Enter
                ' Enter runs Find only when all three boxes are empty, which lists every node that
                ' has a recognized Tag.
                If Me.txtCriteriaStartWith.Text = "" AndAlso Me.txtCriteriaEndsWith.Text = "" AndAlso Me.txtCriteriaContains.Text = "" Then
                    Me.Find()
                End If
            ' Escape closes the dialog. A later search needs a new instance of the form.
            Case Keys.Escape 'Escape
                Me.Close()
        End Select
    End Sub
End Class
End Namespace
