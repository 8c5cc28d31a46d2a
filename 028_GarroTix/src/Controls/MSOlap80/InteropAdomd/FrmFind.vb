' Implements a find dialog that searches the dimension trees of a query designer's tab pages and
' lists the matching nodes, grouped by the kind of object each node is tagged with. The
' constructor collects the tree views once. Each edit in a criteria box runs Find, which walks
' every tree through FindNodes and then fills lstResult. The public unique-name fields can narrow
' the next Find to one hierarchy or member. Activating a result item switches to the tab that owns
' the node and selects it there through SelectNode.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Windows.Forms

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Namespace Controls.MSOlap80.InteropAdomd
Public Class FrmFind
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    ''' <summary>
    ''' Filled once in the constructor and read by every Find, so tab pages added later are not
    ''' searched by this instance.
    ''' </summary>
    Dim trees As List(Of TreeView) = New List(Of TreeView)
    Dim src As SuperTabControl

    ''' <summary>
    ''' Each flag records whether its criteria box is non-empty and is updated by that box's
    ''' TextChanged handler.
    ''' </summary>
    Private CriteriaStartsWith As Boolean = False
    Private CriteriaContains As Boolean = False
    Private CriteriaEndsWith As Boolean = False
    ''' <summary>
    ''' Public so other code can narrow the next search: a non-empty HUniquenameToFind filters
    ''' hierarchies, levels, measures and calculated items by hierarchy unique name, and
    ''' CheckUniqueName adds a per-kind unique-name check. Find sets CheckUniqueName back to False
    ''' when it ends, so that check holds for one run only.
    ''' </summary>
    Public UniqueNameToFind As String = ""
    Public HUniquenameToFind As String = ""
    Public CheckUniqueName As Boolean = False
    ''' <summary>
    ''' Stays True until the starts-with box first changes, so edits to the other two boxes keep the
    ''' unique-name filters until then.
    ''' </summary>
    Private firstPass As Boolean = True


    Public Sub New(ByVal src As SuperTabControl)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Try
            Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
            Me.src = src
            For Each f As SuperTabPage In src.SuperTabPages
                ' The type test is an exact match, so a page whose first control is a subclass of
                ' QueryDesignerDimensionSource is not searched.
                If f.Controls(0).GetType() Is GetType(QueryDesignerDimensionSource) Then
                    trees.Add(CType(CType(f.Controls(0), QueryDesignerDimensionSource), AdomdControlBase.BaseHeaderTreeView).TreeViewControl)
                End If
            Next
            If trees.Count > 0 Then
                ' Result items reuse each tree node's ImageIndex, so the first tree's image list
                ' is shared by all results; this assumes every tree uses the same image order.
                lstResult.SmallImageList = trees(0).ImageList
            End If
            Me.Text = My.Resources.CubePlayerLocalization.Z0036_FIND

            Me.btnFind.Text = My.Resources.CubePlayerLocalization.Z0036_FIND
            Me.chkSensitive.Text = My.Resources.CubePlayerLocalization.Z0036_CASE_SENSITIV
            ' The case-sensitivity option is hidden and disabled because FindNodes chooses the
            ' case mode from the typed text instead.
            Me.chkSensitive.Visible = False
            Me.chkSensitive.Enabled = False

            InitColors()

            Me.lstResult.View = Windows.Forms.View.Details

        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        End Try
    End Sub

    Public Sub InitColors()
        Try

            ' Select Case True takes the first branch whose renderer type matches exactly; any
            ' other renderer falls through to Office2010Blue.
            Select Case True
                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                    Me.BackColor = Color.White
                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
                Case Else
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
            End Select
            ' Every path, including a failure in the type checks, ends with a white background.
            Me.BackColor = Color.White
        Catch ex As Exception
            Me.BackColor = Color.White
        End Try

    End Sub

    Public Sub Clear()
        txtCriteriaStartWith.Text = String.Empty
        txtCriteriaContains.Text = String.Empty
        txtCriteriaEndsWith.Text = String.Empty

        lstResult.Items.Clear()
    End Sub

    ''' <summary>
    ''' Adds t and then its descendants, depth first and parent before child, to result whenever the
    ''' node text meets all three criteria. An empty criterion matches any text, so three empty
    ''' boxes list every node.
    ''' </summary>
    Private Sub FindNodes(ByVal result As List(Of TreeNode), ByVal t As TreeNode, ByVal cStarts As String, ByVal cContains As String, ByVal cEncs As String)
        Dim matchedCriteria As Boolean = False
        Dim proceedToCompare As Boolean = True
        ' Uses smart case: when none of the criteria contain an upper-case letter, lowering them
        ' changes nothing and the comparison ignores case; otherwise it is case-sensitive. For
        ' example, "sal" matches "Sales", while "Sal" matches "Sales" but not "sales".
        If cStarts.ToLower + cContains.ToLower + cEncs.ToLower = cStarts + cContains + cEncs Then
            proceedToCompare = False
        End If

        If proceedToCompare Then
            If t.Text.StartsWith(cStarts) AndAlso t.Text.Contains(cContains) AndAlso t.Text.EndsWith(cEncs) Then
                matchedCriteria = True
            End If

        Else
            If t.Text.ToLower.StartsWith(cStarts.ToLower) AndAlso t.Text.ToLower.Contains(cContains.ToLower) AndAlso t.Text.ToLower.EndsWith(cEncs.ToLower) Then
                matchedCriteria = True
            End If

        End If

        If matchedCriteria Then
            result.Add(t)
        End If

        ' The recursion runs over every child even when the parent did not match, so deep matches
        ' under non-matching parents are still found.
        For Each c As TreeNode In t.Nodes
            FindNodes(result, c, cStarts, cContains, cEncs)
        Next

        lstResult.View = Windows.Forms.View.Details
    End Sub

    ''' <summary>
    ''' Rebuilds lstResult from scratch on each call: columns, groups and items are recreated,
    ''' matching nodes are collected from every tree and each tagged node becomes a row in its
    ''' kind's group. Rows read caption, dimension, hierarchy and the node's full tree path.
    ''' </summary>
    Public Sub Find()
        Try
            Dim criteriaStart As String = Me.txtCriteriaStartWith.Text
            Dim criteriaStart_NA As String = Me.txtCriteriaStartWith.Text
            Dim criteriaContains As String = Me.txtCriteriaContains.Text
            Dim criteriaEncs As String = Me.txtCriteriaEndsWith.Text

            ' BeginUpdate is paired with EndUpdate in the Finally block, so painting resumes even
            ' when the search fails.
            Me.lstResult.BeginUpdate()
            lstResult.View = Windows.Forms.View.Details

            lstResult.Groups.Clear()
            lstResult.Items.Clear()
            ' Clear also removes the columns, which is why they are added again on every run.
            lstResult.Clear()
            lstResult.Columns.Add("Caption")
            lstResult.Columns.Add("Dimension")
            lstResult.Columns.Add("Hierarchy")
            lstResult.Columns.Add("Path")
            lstResult.HeaderStyle = Windows.Forms.ColumnHeaderStyle.Clickable

            lstResult.Columns(0).Text = My.Resources.CubePlayerLocalization.Z0059_CAPTION
            lstResult.Columns(1).Text = My.Resources.CubePlayerLocalization.Z0059_DIMENSION
            lstResult.Columns(2).Text = My.Resources.CubePlayerLocalization.Z0059_HIERARCHY
            lstResult.Columns(3).Text = My.Resources.CubePlayerLocalization.Z0059_PATH


            Dim result As List(Of TreeNode) = New List(Of TreeNode)

            For Each t As TreeView In trees
                Dim path As String = ""

                For Each c As TreeNode In t.Nodes
                    ' Only the starts-with, contains and ends-with texts are passed; the case mode
                    ' is worked out inside FindNodes.
                    FindNodes(result, c, criteriaStart_NA, criteriaContains, criteriaEncs)
                Next
            Next

            Dim listgroups As New SortedList(Of String, ListViewGroup)
            Dim groupDimensions As New ListViewGroup(My.Resources.CubePlayerLocalization.Z0059_DIMENSION)
            Dim groupHierarcies As New ListViewGroup(My.Resources.CubePlayerLocalization.Z0059_HIERARCHY)
            Dim groupLevels As New ListViewGroup(My.Resources.CubePlayerLocalization.Z0059_LEVEL)
            Dim groupMeasures As New ListViewGroup(My.Resources.CubePlayerLocalization.Z0059_MEASURE)
            Dim groupKPIs As New ListViewGroup("KPI")
            Dim groupCalcs As New ListViewGroup(My.Resources.CubePlayerLocalization.Z0059_LCM)
            Dim groupSets As New ListViewGroup(My.Resources.CubePlayerLocalization.Z0059_LCS)
            Dim groupNamedSets As New ListViewGroup(My.Resources.CubePlayerLocalization.Z0059_NS)
            Dim groupInvoicedObjects As New ListViewGroup(My.Resources.CubePlayerLocalization.Z0059_IQ)


            ' The order in which the groups are added is the order they appear in, so KPIs are
            ' shown after calculated members even though they are created earlier.
            lstResult.Groups.Add(groupDimensions)
            lstResult.Groups.Add(groupHierarcies)
            lstResult.Groups.Add(groupLevels)
            lstResult.Groups.Add(groupMeasures)
            lstResult.Groups.Add(groupCalcs)
            lstResult.Groups.Add(groupKPIs)
            lstResult.Groups.Add(groupSets)
            lstResult.Groups.Add(groupNamedSets)
            lstResult.Groups.Add(groupInvoicedObjects)
            Dim dimension As String
            Dim hieararchy As String
            Dim _group As ListViewGroup
            Dim item As ListViewItem
            For Each t As TreeNode In result
                Dim tagObject = t.Tag
                ' Nodes with no Tag cannot be classified, so they are left out of the list even
                ' when their text matches.
                If tagObject Is Nothing Then
                    Continue For
                End If
                ' Matching is on the exact runtime type of the Tag; any other type, including
                ' subclasses, reaches Case Else and is skipped.
                Select Case tagObject.GetType()
                    Case GetType(HierarchyGroup)
                        Dim tHierarchyGroup As HierarchyGroup = CType(tagObject, HierarchyGroup)
                        dimension = tHierarchyGroup.Dimension.Name
                        hieararchy = String.Empty
                        Dim caption As String = t.Text
                        _group = groupDimensions
                    Case GetType(Connectors.MSOlap80.AdomdInterop.Server.Dimension), GetType(HierarchyGroup)
                        Dim tDimension As Connectors.MSOlap80.AdomdInterop.Server.Dimension = CType(tagObject, Connectors.MSOlap80.AdomdInterop.Server.Dimension)
                        dimension = tDimension.Name
                        hieararchy = String.Empty
                        Dim caption As String = t.Text
                        _group = groupDimensions
                    Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                        ' Nodes named "Cached|Members" are tagged with a hierarchy but are left
                        ' out of the results.
                        If CType(t, TreeNode).Name = "Cached|Members" Then
                            Continue For
                        End If
                        Dim tHeirarchy As Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = CType(tagObject, Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                        dimension = tHeirarchy.Dimension.Name
                        hieararchy = tHeirarchy.Name
                        ' With CheckUniqueName set, only the hierarchy whose inner unique name
                        ' equals HUniquenameToFind survives. The following block applies the same
                        ' filter through the wrapper's own UniqueName whenever HUniquenameToFind
                        ' is non-empty.
                        If CheckUniqueName Then
                            If tHeirarchy.Heirarchy.UniqueName <> Me.HUniquenameToFind Then
                                Continue For
                            End If
                        End If
                        If HUniquenameToFind <> "" Then
                            If HUniquenameToFind <> tHeirarchy.UniqueName Then
                                Continue For
                            End If
                        End If

                        Dim caption As String = t.Text
                        _group = groupHierarcies
                    Case GetType(Connectors.MSOlap80.AdomdInterop.Server.Level)
                        Dim tLevel As Connectors.MSOlap80.AdomdInterop.Server.Level = CType(tagObject, Connectors.MSOlap80.AdomdInterop.Server.Level)
                        dimension = tLevel.Dimension.Name
                        hieararchy = tLevel.Heirarchy.Name
                        ' For levels the per-kind check compares the level's own unique name with
                        ' UniqueNameToFind, while the second filter still compares its hierarchy
                        ' with HUniquenameToFind.
                        If CheckUniqueName Then
                            If tLevel.UniqueName <> Me.UniqueNameToFind Then
                                Continue For
                            End If
                        End If
                        If HUniquenameToFind <> "" Then
                            If HUniquenameToFind <> tLevel.Heirarchy.UniqueName Then
                                Continue For
                            End If
                        End If

                        Dim caption As String = t.Text
                        _group = groupLevels
                    Case GetType(Connectors.MSOlap80.AdomdInterop.Server.Measure)
                        Dim tMeasure As Connectors.MSOlap80.AdomdInterop.Server.Measure = CType(tagObject, Connectors.MSOlap80.AdomdInterop.Server.Measure)
                        dimension = tMeasure.Dimension.Name
                        hieararchy = tMeasure.Heirarchy.Name
                        If CheckUniqueName Then

                            If tMeasure.UniqueName <> Me.UniqueNameToFind Then
                                Continue For
                            End If
                        End If
                        If HUniquenameToFind <> "" Then
                            If HUniquenameToFind <> tMeasure.Heirarchy.UniqueName Then
                                Continue For
                            End If
                        End If
                        Dim caption As String = t.Text
                        _group = groupMeasures
                    Case GetType(Connectors.MSOlap80.AdomdInterop.Server.Kpi)
                        Dim tMeasure As Connectors.MSOlap80.AdomdInterop.Server.Kpi = CType(tagObject, Connectors.MSOlap80.AdomdInterop.Server.Kpi)
                        ' KPIs carry no dimension, so their display folder fills the Dimension
                        ' column.
                        dimension = tMeasure.DisplayFolder
                        hieararchy = String.Empty
                        Dim caption As String = t.Text
                        _group = groupKPIs
                    Case GetType(Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)
                        Dim tCalc As Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember = CType(tagObject, Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)
                        dimension = tCalc.Dimension.Name
                        hieararchy = tCalc.Heirarchy.Name
                        ' Calculated members and sets are filtered by their hierarchy's unique
                        ' name in both checks, so UniqueNameToFind has no effect on them.
                        If CheckUniqueName Then
                            If tCalc.Heirarchy.UniqueName <> Me.HUniquenameToFind Then
                                Continue For
                            End If
                        End If
                        If HUniquenameToFind <> "" Then
                            If HUniquenameToFind <> tCalc.Heirarchy.UniqueName Then
                                Continue For
                            End If
                        End If
                        Dim caption As String = t.Text
                        _group = groupCalcs
                    Case GetType(Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)
                        Dim tCalc As Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet = CType(tagObject, Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)
                        dimension = tCalc.Dimension.Name
                        hieararchy = tCalc.Heirarchy.Name
                        If CheckUniqueName Then
                            If tCalc.Heirarchy.UniqueName <> Me.HUniquenameToFind Then
                                Continue For
                            End If
                        End If
                        If HUniquenameToFind <> "" Then
                            If HUniquenameToFind <> tCalc.Heirarchy.UniqueName Then
                                Continue For
                            End If
                        End If

                        Dim caption As String = t.Text
                        _group = groupSets
                    Case GetType(Connectors.MSOlap80.AdomdInterop.Server.NamedSet)
                        ' Named sets are listed with empty Dimension and Hierarchy columns and
                        ' skip both unique-name filters.
                        dimension = String.Empty
                        hieararchy = String.Empty
                        _group = groupNamedSets

                    Case Else
                        Continue For
                End Select


                ' The tree node is kept in the item's Tag so ItemActivate can jump back to it. The
                ' sub-items are added in the same order as the columns.
                item = New ListViewItem(t.Text, t.ImageIndex, _group)
                item.Tag = t
                item.SubItems.Add(dimension)
                item.SubItems.Add(hieararchy)
                item.SubItems.Add(t.FullPath)

                lstResult.Items.Add(item)
            Next

            ' Groups that received no items are removed so that empty headers are not shown.
            If groupDimensions.Items.Count < 1 Then lstResult.Groups.Remove(groupDimensions)
            If groupHierarcies.Items.Count < 1 Then lstResult.Groups.Remove(groupHierarcies)
            If groupLevels.Items.Count < 1 Then lstResult.Groups.Remove(groupLevels)
            If groupMeasures.Items.Count < 1 Then lstResult.Groups.Remove(groupMeasures)
            If groupCalcs.Items.Count < 1 Then lstResult.Groups.Remove(groupCalcs)
            If groupKPIs.Items.Count < 1 Then lstResult.Groups.Remove(groupKPIs)
            If groupSets.Items.Count < 1 Then lstResult.Groups.Remove(groupSets)
            If groupNamedSets.Items.Count < 1 Then lstResult.Groups.Remove(groupNamedSets)
            If groupInvoicedObjects.Items.Count < 1 Then lstResult.Groups.Remove(groupInvoicedObjects)


            lstResult.Columns(0).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)
            lstResult.Columns(1).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)
            lstResult.Columns(2).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)
            lstResult.Columns(3).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)

            result.Clear()
            ' With no matches the columns are removed and the header is hidden, leaving a blank
            ' list instead of empty headings.
            If lstResult.Items.Count < 1 Then
                lstResult.Clear()
                lstResult.HeaderStyle = Windows.Forms.ColumnHeaderStyle.None

            End If
        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        Finally
            Me.lstResult.EndUpdate()
        End Try

        ' Placed after the Try block, so the one-shot unique-name check is reset even when the
        ' search throws.
        CheckUniqueName = False

    End Sub

    ''' <summary>
    ''' Relies on a fixed parent chain: the node's tree view sits in a QueryDesignerDimensionSource,
    ''' two levels up is its SuperTabPage and four levels up the SuperTabStandard. The tab is
    ''' selected first so the node is visible when the dimension source selects it. A different
    ''' chain fails the casts and goes to the Catch.
    ''' </summary>
    Private Sub SelectNode(ByVal t As TreeNode)
        Try
            Dim tabpage = CType(t.TreeView.Parent.Parent, SuperTabPage)
            Dim tabcontrol = CType(t.TreeView.Parent.Parent.Parent.Parent, SuperTabStandard)
            tabcontrol.SelectedTabPage = tabpage


            Dim dimSource As QueryDesignerDimensionSource = CType(t.TreeView.Parent, QueryDesignerDimensionSource)
            dimSource.SelectNode(t)
        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)

        End Try
    End Sub

    Private Sub txtCriteriaStartsWith_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtCriteriaStartWith.TextChanged
        ' Typing clears the unique-name filters only when both are set and the starts-with box has
        ' changed at least once, so a free-text search is no longer narrowed to one hierarchy.
        If Me.UniqueNameToFind <> "" AndAlso Me.HUniquenameToFind <> "" AndAlso Not firstPass Then
            Me.UniqueNameToFind = ""
            Me.HUniquenameToFind = ""
            Me.CheckUniqueName = False
        End If
        firstPass = False

        If txtCriteriaStartWith.Text <> "" Then
            CriteriaStartsWith = True
        Else
            CriteriaStartsWith = False
        End If
        ' Each keystroke reruns the whole search over every tree.
        Find()
    End Sub

    Private Sub txtCriteriaEndsWith_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtCriteriaEndsWith.TextChanged
        If Me.UniqueNameToFind <> "" AndAlso Me.HUniquenameToFind <> "" AndAlso Not firstPass Then
            Me.UniqueNameToFind = ""
            Me.HUniquenameToFind = ""
            Me.CheckUniqueName = False
        End If

        If txtCriteriaEndsWith.Text <> "" Then
            CriteriaEndsWith = True
        Else
            CriteriaEndsWith = False
        End If


        Find()
    End Sub

    Private Sub txtCriteriaContains_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtCriteriaContains.TextChanged
        If Me.UniqueNameToFind <> "" AndAlso Me.HUniquenameToFind <> "" AndAlso Not firstPass Then
            Me.UniqueNameToFind = ""
            Me.HUniquenameToFind = ""
            Me.CheckUniqueName = False
        End If
        If txtCriteriaContains.Text <> "" Then
            CriteriaContains = True
        Else
            CriteriaContains = False
        End If

        Find()
    End Sub

    Private Sub btnFind_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFind.Click
        Find()
    End Sub

    Private Sub lstResult_ItemActivate(ByVal sender As Object, ByVal e As EventArgs) Handles lstResult.ItemActivate
        Try

            ' With no selected item the index fails and the empty Catch ignores it, so activation
            ' does nothing.
            Dim t As TreeNode = CType(lstResult.SelectedItems(0).Tag, TreeNode)

            SelectNode(t)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub lstResult_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstResult.MouseDown


    End Sub


    Private Sub DialogPopupCreateFile_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        Dim textBoxInfo As String = ""
        Select Case e.KeyCode
            Case Keys.Enter
                ' Enter only searches when all three boxes are empty, because any typed text has
                ' already run Find through TextChanged; this lists every tagged node.
                If txtCriteriaStartWith.Text = "" AndAlso txtCriteriaEndsWith.Text = "" AndAlso txtCriteriaContains.Text = "" Then
                    Find()
                End If

            Case Keys.Escape
                ' Escape hides the dialog rather than closing it, so this instance keeps its
                ' trees, criteria and results.
                Me.Hide()
        End Select
    End Sub


    Private Sub lstResult_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstResult.SelectedIndexChanged

    End Sub

    Private Sub LabelStarts_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LabelStarts.Click

    End Sub
End Class
End Namespace
