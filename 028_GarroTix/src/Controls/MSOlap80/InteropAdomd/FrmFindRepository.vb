' Provides a find dialog over a list of TreeViews that hold cube metadata. Text typed into three
' criteria boxes (starts with, contains, ends with) is matched against every node's text, and the
' matches are listed in a grouped ListView. Each text change, Find click or qualifying Enter key
' reruns Find, which walks all trees through the recursive FindNodes and then files each hit into
' a group chosen by the type of the object in the node's Tag. Callers can narrow the hits by
' setting the public unique-name fields before a search. Activating a result calls SelectNode,
' which brings the owning tab forward, expands the node's ancestors, selects the node and hides
' the dialog with an OK result.
Imports C1.Win.C1Ribbon
Imports GarroTix.Orion
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class FrmFindRepository
    Inherits C1RibbonForm

    ''' <summary>
    ''' Keeps the caller's tree list and uses the first tree's ImageList for the results, so each
    ''' row's ImageIndex, copied from its tree node, indexes into that list; with an empty list no
    ''' image list is set. Any failure during setup is passed to Orion.Utility.E and not thrown.
    ''' </summary>
    Sub New(ByVal atrees As List(Of TreeView))
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Try
            Me.StartPosition = FormStartPosition.Manual
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
            Me.src = src
            Me.trees = atrees
            If trees.Count > 0 Then
                Me.lstResult.SmallImageList = trees.Item(0).ImageList
            End If

            Me.Text = My.Resources.CubePlayerLocalization.Z0036_FIND 'translatable
            Me.btnFind.Text = My.Resources.CubePlayerLocalization.Z0036_FIND 'translatable
            Me.chkSensitive.Text = My.Resources.CubePlayerLocalization.Z0036_CASE_SENSITIV 'translatable
            ' The case-sensitivity box is hidden and disabled; FindNodes works out case
            ' sensitivity from the criteria text itself.
            Me.chkSensitive.Visible = False
            Me.chkSensitive.Enabled = False
            InitColors()
            Me.lstResult.View = View.Details
        Catch ex As Exception
            Orion.Utility.E(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Matches the exact runtime type of the global ToolStrip renderer (Is compares types, so a
    ''' subclass falls to Case Else) and picks the ribbon visual style from it. The back colour ends
    ''' up white on every path, including a failure while reading the renderer.
    ''' </summary>
    Public Sub InitColors()
        Try
            Select Case True
                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
                    ' Black								
                    Me.VisualStyle = VisualStyle.Office2007Black

                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)
                    ' Blue								
                    Me.VisualStyle = VisualStyle.Office2007Blue
                    Me.BackColor = Color.White

                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
                    ' Silver	
                    Me.VisualStyle = VisualStyle.Office2007Silver

                Case Else
                    ' Backwards compatibility.							
                    Me.VisualStyle = VisualStyle.Office2007Blue
            End Select

            Me.BackColor = Color.White

        Catch ex As Exception
            Me.BackColor = Color.White
        End Try
    End Sub

#Region "variables and declarations"
    ''' <summary>
    ''' Trees searched by Find, in list order; replaced by the constructor's list.
    ''' </summary>
    Private trees As List(Of TreeView) = New List(Of TreeView)()
    Dim src As SuperTabControl
    ''' <summary>
    ''' Set by the text-change handlers to whether their box holds text.
    ''' </summary>
    Dim CriteriaStartsWith As Boolean = False
    Dim CriteriaContains As Boolean = False
    Dim CriteriaEndsWith As Boolean = False

    Private mvarTreeNode As TreeNode
    Property SelectedNode() As TreeNode
        Get
            Return mvarTreeNode
        End Get
        Set(ByVal value As TreeNode)
            mvarTreeNode = value
        End Set
    End Property
    ''' <summary>
    ''' Filters set by a caller before Find. UniqueNameToFind is compared with Level and Measure
    ''' unique names when CheckUniqueName is on. HUniquenameToFind is compared with hierarchy unique
    ''' names whenever it is non-empty.
    ''' </summary>
    Public UniqueNameToFind As String = ""
    Public HUniquenameToFind As String = ""
    Public CheckUniqueName As Boolean = False
    ''' <summary>
    ''' Lets the first start-with text change keep the caller's unique-name filters; only that
    ''' handler clears this flag.
    ''' </summary>
    Dim firstPass As Boolean = True
#End Region


    ''' <summary>
    ''' Empties the criteria boxes and result rows. Each box whose text actually changes raises its
    ''' TextChanged handler, which reruns Find.
    ''' </summary>
    Public Sub Clear()
        Me.txtCriteriaStartWith.Text = String.Empty
        Me.txtCriteriaContains.Text = String.Empty
        Me.txtCriteriaEndsWith.Text = String.Empty
        Me.lstResult.Items.Clear()
    End Sub

    ''' <summary>
    ''' Depth-first: tests node t, appends it to result on a match, then recurses into every child,
    ''' so a parent always comes before its descendants in result.
    ''' </summary>
    Private Sub FindNodes(ByVal result As List(Of TreeNode), ByVal t As TreeNode, ByVal cStarts As String, ByVal cContains As String, ByVal cEnds As String)
        Dim trovato As Boolean = False
        Dim sensitive As Boolean = True

        ' Case sensitivity is inferred: if lower-casing the joined criteria leaves them unchanged,
        ' the match ignores case. Example: 'sal' matches both 'Sales' and 'SALES', while 'Sal'
        ' matches 'Sales' only. An empty criterion passes its test, so three empty boxes match
        ' every node.
        If cStarts.ToLower + cContains.ToLower + cEnds.ToLower = cStarts + cContains + cEnds Then
            sensitive = False
        End If

        If (sensitive) Then
            If t.Text.StartsWith(cStarts) AndAlso t.Text.Contains(cContains) AndAlso t.Text.EndsWith(cEnds) Then
                trovato = True
            End If
        Else
            If t.Text.ToLower.StartsWith(cStarts.ToLower) AndAlso t.Text.ToLower.Contains(cContains.ToLower) AndAlso t.Text.ToLower.EndsWith(cEnds.ToLower) Then
                trovato = True
            End If
        End If


        If trovato Then
            result.Add(t)
        End If


        Dim dn As TreeNode
        For Each dn In t.Nodes
            ' Expanding and then collapsing a node with children raises the tree's expand and
            ' collapse events for it and leaves it collapsed before its children are visited.
            If dn.Nodes.Count > 0 Then
                dn.Expand()
                dn.Collapse()
            End If
            FindNodes(result, dn, cStarts, cContains, cEnds)
        Next

        Me.lstResult.View = View.Details
    End Sub
    ''' <summary>
    ''' Rebuilds the results from scratch: reads the three boxes, resets groups, items and columns,
    ''' collects matches from every tree, then turns each match into a grouped row. BeginUpdate is
    ''' paired with EndUpdate in Finally, so painting resumes even when a step fails.
    ''' </summary>
    Public Sub Find()
        Try
            Dim cStarts As String = Me.txtCriteriaStartWith.Text
            Dim cstartsor As String = Me.txtCriteriaStartWith.Text
            Dim cContains As String = Me.txtCriteriaContains.Text
            Dim cEnds As String = Me.txtCriteriaEndsWith.Text
            Me.lstResult.BeginUpdate()
            Me.lstResult.View = View.Details
            Me.lstResult.Groups.Clear()
            Me.lstResult.Items.Clear()
            ' ListView.Clear also removes the columns, so the four columns are added and their
            ' headers localised again on every run.
            Me.lstResult.Clear()
            Me.lstResult.Columns.Add("Caption")
            Me.lstResult.Columns.Add("Dimension")
            Me.lstResult.Columns.Add("Hierarchy")
            Me.lstResult.Columns.Add("Path")
            Me.lstResult.HeaderStyle = ColumnHeaderStyle.Clickable
            Me.lstResult.Columns(0).Text = My.Resources.CubePlayerLocalization.Z0059_CAPTION
            Me.lstResult.Columns(1).Text = My.Resources.CubePlayerLocalization.Z0059_DIMENSION
            Me.lstResult.Columns(2).Text = My.Resources.CubePlayerLocalization.Z0059_HIERARCHY
            Me.lstResult.Columns(3).Text = My.Resources.CubePlayerLocalization.Z0059_PATH


            ' r is filled tree by tree, and within each tree in depth-first node order.
            Dim r As List(Of TreeNode) = New List(Of TreeNode)()
            For Each t As TreeView In trees
                Dim s As String = ""
                For Each dn As TreeNode In t.Nodes
                    FindNodes(r, dn, cstartsor, cContains, cEnds)
                Next
            Next


            Dim kvp As SortedList(Of String, ListViewGroup) = New SortedList(Of String, ListViewGroup)
            Dim lg As ListViewGroup
            Dim refresh As Boolean = False


            ' One group per object kind. Groups show in the order they are added, so the local
            ' calculated member group appears before KPI. Groups left empty are removed after
            ' filling.
            Dim g1 As ListViewGroup = New ListViewGroup(My.Resources.CubePlayerLocalization.Z0059_DIMENSION)
            Dim g2 As ListViewGroup = New ListViewGroup(My.Resources.CubePlayerLocalization.Z0059_HIERARCHY)
            Dim g3 As ListViewGroup = New ListViewGroup(My.Resources.CubePlayerLocalization.Z0059_LEVEL)
            Dim g4 As ListViewGroup = New ListViewGroup(My.Resources.CubePlayerLocalization.Z0059_MEASURE)
            Dim g5 As ListViewGroup = New ListViewGroup("KPI")
            Dim g6 As ListViewGroup = New ListViewGroup(My.Resources.CubePlayerLocalization.Z0059_LCM)
            Dim g7 As ListViewGroup = New ListViewGroup(My.Resources.CubePlayerLocalization.Z0059_LCS)
            Dim g8 As ListViewGroup = New ListViewGroup(My.Resources.CubePlayerLocalization.Z0059_NS)
            Dim g9 As ListViewGroup = New ListViewGroup(My.Resources.CubePlayerLocalization.Z0059_IQ)
            Me.lstResult.Groups.Add(g1)
            Me.lstResult.Groups.Add(g2)
            Me.lstResult.Groups.Add(g3)
            Me.lstResult.Groups.Add(g4)
            Me.lstResult.Groups.Add(g6)
            Me.lstResult.Groups.Add(g5)
            Me.lstResult.Groups.Add(g7)
            Me.lstResult.Groups.Add(g8)
            Me.lstResult.Groups.Add(g9)


            For Each t As TreeNode In r
                ' The Tag's type decides the group and the column values; nodes with no Tag are
                ' skipped.
                Dim obj As Object = t.Tag
                If obj Is Nothing Then
                    Continue For
                End If

                Dim cObjType As Type = obj.GetType

                Dim dimName As String
                Dim hierName As String
                Dim caption As String
                Select Case True
                    ' Repository names and catalog files are matched by type name instead of by
                    ' type. Both go to the dimension group, with the node text in the dimension
                    ' column.
                    Case (cObjType.Name = "LocalRepositoryName")
                        dimName = t.Text
                        hierName = String.Empty
                        caption = t.Text
                        lg = g1


                    Case cObjType.Name = "CPCatalogFile"
                        dimName = t.Text
                        hierName = String.Empty
                        caption = t.Text
                        lg = g1

                    Case cObjType Is GetType(Heirarchy)
                        ' Nodes named Cached|Members are skipped even though their Tag is a
                        ' Heirarchy.
                        If t.Name = "Cached|Members" Then
                            Continue For
                        Else
                            dimName = CType(obj, Heirarchy).Dimension.Name
                            hierName = CType(obj, Heirarchy).Name


                            ' With CheckUniqueName on, a hierarchy is kept only if its inner
                            ' Heirarchy's unique name equals HUniquenameToFind. A non-empty
                            ' HUniquenameToFind must also equal the object's own unique name.
                            If CheckUniqueName Then
                                If CType(obj, Heirarchy).Heirarchy.UniqueName <> HUniquenameToFind Then
                                    Continue For
                                End If
                            End If
                            If HUniquenameToFind <> "" Then
                                If HUniquenameToFind <> CType(obj, Heirarchy).UniqueName Then
                                    Continue For
                                End If
                            End If


                            caption = t.Text
                            lg = g2

                        End If


                    Case cObjType Is GetType(Level)
                        dimName = CType(obj, Level).Dimension.Name
                        hierName = CType(obj, Level).Heirarchy.Name

                        ' Levels are narrowed by their own unique name against UniqueNameToFind,
                        ' and by their hierarchy's unique name against HUniquenameToFind.
                        If CheckUniqueName Then
                            If CType(obj, Level).UniqueName <> UniqueNameToFind Then
                                Continue For
                            End If
                        End If
                        If HUniquenameToFind <> "" Then
                            If HUniquenameToFind <> CType(obj, Level).Heirarchy.UniqueName Then
                                Continue For
                            End If
                        End If
                        caption = t.Text
                        lg = g3


                    Case cObjType Is GetType(Measure)
                        dimName = CType(obj, Measure).Dimension.Name
                        hierName = CType(obj, Measure).Heirarchy.Name
                        If CheckUniqueName Then
                            If CType(obj, Measure).UniqueName <> UniqueNameToFind Then
                                Continue For
                            End If
                        End If
                        If HUniquenameToFind <> "" Then
                            If HUniquenameToFind <> CType(obj, Measure).Heirarchy.UniqueName Then
                                Continue For
                            End If
                        End If
                        caption = t.Text
                        lg = g4


                    ' KPIs put their display folder in the dimension column and are not checked
                    ' against the unique-name filters.
                    Case cObjType Is GetType(KPI)
                        dimName = CType(obj, KPI).DisplayFolder
                        hierName = String.Empty
                        caption = t.Text
                        lg = g5

                    Case cObjType Is GetType(LocalCalculatedMember)
                        dimName = CType(obj, LocalCalculatedMember).Dimension.Name
                        hierName = CType(obj, LocalCalculatedMember).Heirarchy.Name
                        ' For local calculated members, and for sets below, both filters compare
                        ' the hierarchy's unique name with HUniquenameToFind.
                        If CheckUniqueName Then
                            If CType(obj, LocalCalculatedMember).Heirarchy.UniqueName <> HUniquenameToFind Then
                                Continue For
                            End If
                        End If
                        If HUniquenameToFind <> "" Then
                            If HUniquenameToFind <> CType(obj, LocalCalculatedMember).Heirarchy.UniqueName Then
                                Continue For
                            End If
                        End If
                        caption = t.Text
                        lg = g6

                    Case cObjType Is GetType(LocalCalculatedSet)
                        dimName = CType(obj, LocalCalculatedSet).Dimension.Name
                        hierName = CType(obj, LocalCalculatedSet).Heirarchy.Name

                        If CheckUniqueName Then
                            If CType(obj, LocalCalculatedSet).Heirarchy.UniqueName <> HUniquenameToFind Then
                                Continue For
                            End If
                        End If
                        If HUniquenameToFind <> "" Then
                            If HUniquenameToFind <> CType(obj, LocalCalculatedSet).Heirarchy.UniqueName Then
                                Continue For
                            End If
                        End If

                        caption = t.Text
                        lg = g7

                    ' Named sets leave the dimension and hierarchy columns empty.
                    Case cObjType Is GetType(NamedSet)
                        dimName = String.Empty
                        hierName = String.Empty

                        lg = g8

                    ' A Tag of any other type keeps the node out of the results.
                    Case Else
                        Continue For
                End Select


                ' Each row shows the node's text and image and keeps the node itself in Tag for
                ' lstResult_ItemActivate. Dimension, hierarchy and the node's FullPath are added
                ' as sub-items.
                Dim subit As ListViewItem = New ListViewItem(t.Text, t.ImageIndex, lg)
                subit.Tag = t
                subit.SubItems.Add(dimName)
                subit.SubItems.Add(hierName)
                subit.SubItems.Add(t.FullPath)
                Me.lstResult.Items.Add(subit)
            Next
            If g1.Items.Count < 1 Then
                Me.lstResult.Groups.Remove(g1)
            End If
            If g2.Items.Count < 1 Then
                Me.lstResult.Groups.Remove(g2)
            End If
            If g3.Items.Count < 1 Then
                Me.lstResult.Groups.Remove(g3)
            End If
            If g4.Items.Count < 1 Then
                Me.lstResult.Groups.Remove(g4)
            End If
            If g6.Items.Count < 1 Then
                Me.lstResult.Groups.Remove(g6)
            End If
            If g5.Items.Count < 1 Then
                Me.lstResult.Groups.Remove(g5)
            End If
            If g7.Items.Count < 1 Then
                Me.lstResult.Groups.Remove(g7)
            End If
            If g8.Items.Count < 1 Then
                Me.lstResult.Groups.Remove(g8)
            End If
            If g9.Items.Count < 1 Then
                Me.lstResult.Groups.Remove(g9)
            End If

            ' Columns are sized to their content only after all rows exist.
            Me.lstResult.Columns(0).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)
            Me.lstResult.Columns(1).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)
            Me.lstResult.Columns(2).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)
            Me.lstResult.Columns(3).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)

            r.Clear()
            ' With no hits, the columns are removed and the header hidden, leaving an empty list.
            If Me.lstResult.Items.Count < 1 Then
                Me.lstResult.Clear()
                Me.lstResult.HeaderStyle = ColumnHeaderStyle.None
            End If
        Catch ex As Exception
            Orion.Utility.E(ex)
        Finally
            Me.lstResult.EndUpdate()
        End Try
        ' Runs after the Try, so CheckUniqueName is off after every Find, whether it succeeded or
        ' failed; a caller must set it again before each filtered search.
        CheckUniqueName = False
    End Sub

    ''' <summary>
    ''' Resets the current selection's colours to black on white and ends with parentNode selected
    ''' in tv. Clearing SelectedNode first makes the following assignment a change even when
    ''' parentNode was already selected.
    ''' </summary>
    Public Sub SelectNode(ByRef tv As TreeView, ByVal parentNode As TreeNode, ByVal newName As String)
        Dim o As TreeNode = Nothing
        If Not parentNode.Nodes Is Nothing Then
            For Each Node As TreeNode In parentNode.Nodes
                If Node.Text = newName Then
                    o = Node
                    Exit For
                End If
            Next
        End If
        If Not tv.SelectedNode Is Nothing Then
            tv.SelectedNode.BackColor = Color.White
            tv.SelectedNode.ForeColor = Color.Black
        End If
        o = parentNode
        If Not o Is Nothing Then
            tv.SelectedNode = Nothing
            tv.SelectedNode = o
            tv.SelectedNode = parentNode
        End If
    End Sub
    ''' <summary>
    ''' Same steps as the public SelectNode; the private overload calls it after a result is
    ''' activated.
    ''' </summary>
    Private Sub SelectNode2(ByRef tv As TreeView, ByRef parentNode As TreeNode, ByVal newName As String)
        Dim o As TreeNode = Nothing
        If Not parentNode.Nodes Is Nothing Then
            For Each Node As TreeNode In parentNode.Nodes
                If Node.Text = newName Then
                    o = Node
                    Exit For
                End If
            Next
        End If
        If Not tv.SelectedNode Is Nothing Then
            tv.SelectedNode.BackColor = Color.White
            tv.SelectedNode.ForeColor = Color.Black
        End If
        o = parentNode
        If Not o Is Nothing Then
            tv.SelectedNode = Nothing
            tv.SelectedNode = o
            tv.SelectedNode = parentNode
        End If
    End Sub
    ''' <summary>
    ''' Depends on the tree's nesting: its parent's parent must be a SuperTabPage, and two levels
    ''' above that a SuperTabStandard. With any other nesting a cast fails and the error is reported
    ''' instead of a node being selected.
    ''' </summary>
    Private Sub SelectNode(ByVal t As TreeNode)
        Try
            Dim tabPage As SuperTabPage = CType(t.TreeView.Parent.Parent, SuperTabPage)
            Dim sT As SuperTabStandard = CType(t.TreeView.Parent.Parent.Parent.Parent, SuperTabStandard)
            sT.SelectedTabPage = tabPage
            Dim tSelect As TreeNode = t
            t.TreeView.Select()
            t.Expand()
            ' Walks up to the root, expanding each ancestor so the selected node is visible;
            ' afterwards t is the top-level node, which belongs to the same TreeView.
            While Not t.Parent Is Nothing
                If t.Parent.GetType Is GetType(TreeNode) Then
                    t.Parent.Expand()
                End If
                t = t.Parent
            End While
            Dim tv As TreeView = t.TreeView
            tv.SelectedNode = tSelect

            Dim i As Integer = 0
            SelectNode2(tv, tSelect, tSelect.Text)

            ' Hide, not Close, keeps the dialog and its results for reuse, and the caller sees OK.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Hide()
        Catch ex As Exception
            Orion.Utility.E(ex)
        End Try
    End Sub


    Private Sub txtCriteriaStartsWith_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCriteriaStartWith.TextChanged
        ' After the first pass, typing drops the caller's unique-name filters, but only when both
        ' names were set; the search then covers every node.
        If UniqueNameToFind <> "" AndAlso HUniquenameToFind <> "" AndAlso firstPass = False Then
            UniqueNameToFind = ""
            HUniquenameToFind = ""
            CheckUniqueName = False
        End If
        ' Only this handler ends firstPass, so the other two handlers can clear the filters only
        ' after the start-with box has changed once.
        firstPass = False

        If Me.txtCriteriaStartWith.Text <> "" Then
            CriteriaStartsWith = True
        Else
            CriteriaStartsWith = False
        End If
        Find()
    End Sub

    Private Sub txtCriteriaEndsWith_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCriteriaEndsWith.TextChanged
        If UniqueNameToFind <> "" AndAlso HUniquenameToFind <> "" AndAlso firstPass = False Then
            UniqueNameToFind = ""
            HUniquenameToFind = ""
            CheckUniqueName = False
        End If
        If Me.txtCriteriaEndsWith.Text <> "" Then
            CriteriaEndsWith = True
        Else
            CriteriaEndsWith = False
        End If
        Find()
    End Sub

    Private Sub txtCriteriaContains_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCriteriaContains.TextChanged
        If UniqueNameToFind <> "" AndAlso HUniquenameToFind <> "" AndAlso firstPass = False Then
            UniqueNameToFind = ""
            HUniquenameToFind = ""
            CheckUniqueName = False
        End If
        If Me.txtCriteriaContains.Text <> "" Then
            CriteriaContains = True
        Else
            CriteriaContains = False
        End If
        Find()

    End Sub
    ''' <summary>
    ''' Reruns the search with the current criteria and filters.
    ''' </summary>
    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click
        Find()

    End Sub


    ''' <summary>
    ''' Opens the node behind the first selected row. Any exception, such as one raised when no row
    ''' is selected, is discarded without reporting.
    ''' </summary>
    Private Sub lstResult_ItemActivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstResult.ItemActivate
        Try
            If Not Me.lstResult.SelectedItems Is Nothing AndAlso Me.lstResult.SelectedItems.Count > 0 Then
            Else
                Dim i As String = ""
            End If

            Dim node As TreeNode = CType(Me.lstResult.SelectedItems.Item(0).Tag, TreeNode)
            SelectNode(node)

        Catch ex As Exception

        End Try
    End Sub

    Private Sub lstResult_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstResult.MouseDown

    End Sub
    ''' <summary>
    ''' Enter runs Find only when all three boxes are empty, which lists every matching node of a
    ''' known kind; typing in a box already searches. Escape hides the dialog without setting a
    ''' result.
    ''' </summary>
    Private Sub DialogPopupCreateFile_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim ret As String = ""
        Select Case e.KeyCode
            Case Keys.Enter
                If Me.txtCriteriaStartWith.Text = "" AndAlso _
                    Me.txtCriteriaEndsWith.Text = "" AndAlso _
                    Me.txtCriteriaContains.Text = "" Then
                    Find()

                End If
            Case Keys.Escape
                Me.Hide()
        End Select
    End Sub

    Private Sub lstResult_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstResult.SelectedIndexChanged
    End Sub
End Class
End Namespace
