' Handles the context menu of the query designer's tree view: it creates measure groups, measures
' and local calculated members, copies and pastes measures, deletes items and opens KPIs. Each
' handler first checks mvarDisplayMode, the selected node and the exact runtime type of that
' node's Tag, then calls the server object model, and only when that call succeeds does it add or
' remove a tree node to match. Copy and paste share state through menuCopy.Tag, which holds the
' copied Measure until a paste reads it. New nodes are selected through SelectNode, which finds a
' child by its text and passes it to OnMenuRefresh. Deleting an inner query or inner query group
' is only announced through PropertyChanged; this code does not remove those nodes.
Imports GarroTix.Common.Connector
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports stdole
Imports C1.Win.C1Ribbon

Namespace Controls.MSOlap80.InteropAdomd

Partial Public Class QueryDesignerDimensionSource
    Inherits DimensionAllSource

#Region "Measure/MeasureGroup Context Menu"

    ''' <summary>
    ''' Adds a measure group under a selected Dimension node. It runs only in
    ''' MeasuresAndCalculatedMembers mode with mvarMeasureLevel set. The check uses an exact type
    ''' comparison, so a Tag of a type derived from Dimension is rejected.
    ''' </summary>
    Public Sub OnMenuCreateMeasureGroup(ByVal sender As Object, ByVal e As EventArgs) Handles menuCreateMeasureGroup.Click

        If mvarDisplayMode <> DimensionSource.DisplayModeEnum.MeasuresAndCalculatedMembers _
        Then Exit Sub

        If mvarMeasureLevel Is Nothing Then Exit Sub

        If TreeViewControl.SelectedNode Is Nothing Then Exit Sub

        If TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub

        If TreeViewControl.SelectedNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension) _
        = False Then Exit Sub

        Dim newMeasureGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup
        newMeasureGroup = CreateNewMeasureGroup()
        ' If CreateNewMeasureGroup returns Nothing, the tree is left unchanged.
        If newMeasureGroup Is Nothing Then Exit Sub


        ' Image index 62 is used both as the node's image and as its selected image.
        Dim newNode As TreeNode = New GarroTix.Controls.MSOlap80.AdomdControlBase.VisibilitySupportedNode(newMeasureGroup.Name, 62, 62)
        newNode.Tag = newMeasureGroup

        TreeViewControl.SelectedNode.Nodes.Add(newNode)
        ' SelectNode looks for the new child by name under the still-selected parent and moves the
        ' selection to it. If two children share the name, the first one found is chosen.
        SelectNode(TreeViewControl.SelectedNode, newMeasureGroup.Name)

    End Sub

    ''' <summary>
    ''' Adds a measure to a selected CPMeasureGroup node. The mode and measure level rules are the
    ''' same as for creating a group.
    ''' </summary>
    Public Sub OnMenuCreateMeasure(ByVal sender As Object, ByVal e As EventArgs) Handles menuCreateMeasure.Click

        If mvarDisplayMode <> DimensionSource.DisplayModeEnum.MeasuresAndCalculatedMembers _
        Then Exit Sub
        If mvarMeasureLevel Is Nothing Then Exit Sub

        If TreeViewControl.SelectedNode Is Nothing Then Exit Sub

        If TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub

        If TreeViewControl.SelectedNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup) _
        = False Then Exit Sub

        Dim measureGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup
        ' The exact type check above ensures this late-bound assignment of the Tag to a
        ' CPMeasureGroup succeeds.
        measureGroup = TreeViewControl.SelectedNode.Tag


        Dim newMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure

        newMeasure = CreateNewMeasure(measureGroup)


        If newMeasure Is Nothing Then Exit Sub

        Dim newNode As TreeNode
        ' A measure with an empty MemberExpression gets image index 30, and any other measure gets
        ' 31. OnMenuPaste uses the same rule, so created and pasted measures look alike.
        If newMeasure.MemberExpression = "" Then
            newNode = New TreeNode(newMeasure.MemberCaption, 30, 30)
        Else
            newNode = New TreeNode(newMeasure.MemberCaption, 31, 31)
        End If
        newNode.Tag = newMeasure

        TreeViewControl.SelectedNode.Nodes.Add(newNode)
        ' The parent is still the selected node at this point, so SelectNode moves the selection
        ' to the new measure by its caption.
        SelectNode(TreeViewControl.SelectedNode, newNode.Text)
        TreeViewControl.Refresh()

    End Sub

    ''' <summary>
    ''' Records the selected Measure as the source for a later paste.
    ''' </summary>
    Private Sub OnMenuCopy(ByVal sender As Object, ByVal e As EventArgs) Handles menuCopy.Click

        ' The Tag is cleared before any check, so a copy that fails a check leaves nothing to
        ' paste instead of an older measure.
        menuCopy.Tag = Nothing


        If mvarDisplayMode <> DimensionSource.DisplayModeEnum.MeasuresAndCalculatedMembers _
        Then Exit Sub

        If mvarMeasureLevel Is Nothing Then Exit Sub

        If TreeViewControl.SelectedNode Is Nothing Then Exit Sub

        If TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub

        If TreeViewControl.SelectedNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) _
        = False Then Exit Sub


        Dim measure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
        measure = TreeViewControl.SelectedNode.Tag

        Dim measuregroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup
        measuregroup = measure.MeasureGroup


        If measure Is Nothing Then Exit Sub

        If measuregroup Is Nothing Then Exit Sub

        ' Only the measure reference is stored here. OnMenuPaste passes it to AddMeasure of the
        ' target group.
        menuCopy.Tag = measure
    End Sub

    ''' <summary>
    ''' Deletes according to the display mode and the exact type of the selected Tag. Each branch
    ''' asks for confirmation, calls a Remove method on the item's owner and removes the tree node
    ''' only if that call returns True.
    ''' </summary>
    Private Sub OnMenuDelete(ByVal sender As Object, ByVal e As EventArgs) Handles menuDelete.Click
        If TreeViewControl.SelectedNode Is Nothing Then Exit Sub
        ' The Tag is known to be non-null from here on, so the GetType calls in the
        ' non-short-circuit And conditions below cannot fail on a missing Tag.
        If TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub


        Select Case mvarDisplayMode

            Case DimensionSource.DisplayModeEnum.MeasuresAndCalculatedMembers

                ' In this mode both branches need mvarMeasureLevel. Without it, nothing is
                ' deleted.
                Dim measureLevelIsSelected As Boolean = True
                If mvarMeasureLevel Is Nothing Then
                    measureLevelIsSelected = False
                End If


                If measureLevelIsSelected = True _
                And TreeViewControl.SelectedNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup) = True Then

                    Dim measureGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup
                    measureGroup = TreeViewControl.SelectedNode.Tag


                    If measureGroup Is Nothing Then Exit Sub

                    ' The prompt is the quoted name followed by the localized text. Any answer
                    ' other than Yes cancels before the model is touched.
                    If MessageBox.Show("'" & measureGroup.Name & "'" & My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_DELETED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub

                    Dim result As Boolean
                    result = mvarMeasureLevel.RemoveMeasureGroup(measureGroup)
                    ' A False result from RemoveMeasureGroup leaves both the model and the tree
                    ' unchanged.
                    If result = True Then TreeViewControl.SelectedNode.Remove() ' removes from tree view

                ElseIf measureLevelIsSelected = True _
                And TreeViewControl.SelectedNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) = True Then

                    Dim measure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
                    measure = TreeViewControl.SelectedNode.Tag
                    ' The owning group is taken from the measure itself, so RemoveMeasure is
                    ' called on that group and not looked up through the parent tree node.
                    Dim measureGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup = measure.MeasureGroup

                    If measure Is Nothing Then Exit Sub
                    If measureGroup Is Nothing Then Exit Sub

                    If MessageBox.Show("'" & measure.Name & "'" & My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_DELETED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub

                    Dim result As Boolean

                    result = measureGroup.RemoveMeasure(measure)

                    If result = True Then TreeViewControl.SelectedNode.Remove() ' removes from tree view
                End If


            ' In these two modes measureLevelIsSelected is always True, so only the Tag type
            ' chooses a branch. Calculated members and calculated sets are both removed through
            ' their own Heirarchy.
            Case DimensionSource.DisplayModeEnum.MeasuresOnly, DimensionSource.DisplayModeEnum.CalculatedMembersOnly

                Dim measureLevelIsSelected As Boolean = True

                If measureLevelIsSelected = True _
                And TreeViewControl.SelectedNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember) = True Then

                    Dim calculatedMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember
                    calculatedMember = TreeViewControl.SelectedNode.Tag
                    Dim heirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = calculatedMember.Heirarchy
                    ' A calculated member without a Heirarchy cannot be removed, so the handler
                    ' exits before prompting.
                    If heirarchy Is Nothing Then Exit Sub

                    If calculatedMember Is Nothing Then Exit Sub

                    If MessageBox.Show("'" & calculatedMember.Name & "'" & My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_DELETED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub

                    Dim result As Boolean
                    result = heirarchy.RemoveLocalCalculatedMember(calculatedMember)

                    If result = True Then TreeViewControl.SelectedNode.Remove() ' removes from tree view

                ElseIf measureLevelIsSelected = True _
                And TreeViewControl.SelectedNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet) = True Then

                    Dim calculatedSet As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet
                    calculatedSet = TreeViewControl.SelectedNode.Tag
                    Dim heirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = calculatedSet.Heirarchy


                    ' The same rule applies to calculated sets: no Heirarchy means no prompt and
                    ' no removal.
                    If heirarchy Is Nothing Then Exit Sub

                    If calculatedSet Is Nothing Then Exit Sub

                    If MessageBox.Show("'" & calculatedSet.Name & "'" & My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_DELETED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub

                    Dim result As Boolean
                    result = heirarchy.RemoveLocalCalculatedSet(calculatedSet)

                    If result = True Then TreeViewControl.SelectedNode.Remove() ' removes from tree view

                End If


            ' In NamedSets mode, a named set group is removed through its Cube and a named set
            ' through its NamedSetGroup. Inner queries and inner query groups are only reported
            ' through events.
            Case DimensionSource.DisplayModeEnum.NamedSets

                Dim measureLevelIsSelected As Boolean = True

                If measureLevelIsSelected = True _
                And TreeViewControl.SelectedNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSetGroup) = True Then

                    Dim namedSetGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSetGroup
                    namedSetGroup = TreeViewControl.SelectedNode.Tag


                    If namedSetGroup Is Nothing Then Exit Sub

                    ' A group without a Cube has no owner to remove it from, so the handler exits
                    ' before prompting.
                    If namedSetGroup.Cube Is Nothing Then Exit Sub

                    If MessageBox.Show("'" & namedSetGroup.Name & "'" & My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_DELETED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub

                    Dim result As Boolean
                    result = namedSetGroup.Cube.RemoveNamedSetGroup(namedSetGroup)

                    If result = True Then TreeViewControl.SelectedNode.Remove() ' removes from tree view


                ElseIf measureLevelIsSelected = True _
                And TreeViewControl.SelectedNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet) = True Then

                    Dim namedSet As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet
                    namedSet = TreeViewControl.SelectedNode.Tag

                    If namedSet Is Nothing Then Exit Sub

                    ' The same applies to a named set that has no NamedSetGroup.
                    If namedSet.NamedSetGroup Is Nothing Then Exit Sub

                    If MessageBox.Show("'" & namedSet.Name & "'" & My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_DELETED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub

                    Dim result As Boolean
                    result = namedSet.NamedSetGroup.RemoveNamedSet(namedSet)

                    If result = True Then TreeViewControl.SelectedNode.Remove() ' removes from tree view


                ElseIf measureLevelIsSelected = True _
                And TreeViewControl.SelectedNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQuery) = True Then

                    Dim innerQuery As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQuery
                    innerQuery = TreeViewControl.SelectedNode.Tag

                    If innerQuery Is Nothing Then Exit Sub

                    ' Unlike the other prompts, this one puts a space between the quoted name and
                    ' the localized text.
                    If MessageBox.Show("'" & innerQuery.Name & "' " & My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_DELETED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub


                    ' The tree node is not removed here. The node itself is passed to listeners
                    ' with NamedSet_DeleteItem.
                    RaiseEvent PropertyChanged(Me, PropertyEnum.NamedSet_DeleteItem, TreeViewControl.SelectedNode)


                ElseIf measureLevelIsSelected = True _
                And TreeViewControl.SelectedNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQueryGroup) = True Then

                    Dim innerQueryGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQueryGroup
                    innerQueryGroup = TreeViewControl.SelectedNode.Tag

                    If innerQueryGroup Is Nothing Then Exit Sub

                    If MessageBox.Show("'" & innerQueryGroup.Name & "' " & My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_DELETED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub


                    ' The group node is also passed on to listeners, here with
                    ' NamedSetGroup_DeleteItem, and is not removed here.
                    RaiseEvent PropertyChanged(Me, PropertyEnum.NamedSetGroup_DeleteItem, TreeViewControl.SelectedNode)

                End If

        End Select

    End Sub

    ''' <summary>
    ''' Pastes the Measure saved by OnMenuCopy into the selected CPMeasureGroup. menuCopy.Tag is not
    ''' cleared, so the same measure can be pasted again into several groups.
    ''' </summary>
    Private Sub OnMenuPaste(ByVal sender As Object, ByVal e As EventArgs) Handles menuPaste.Click

        If mvarDisplayMode <> DimensionSource.DisplayModeEnum.MeasuresAndCalculatedMembers _
        Then Exit Sub
        If mvarMeasureLevel Is Nothing Then Exit Sub

        If TreeViewControl.SelectedNode Is Nothing Then Exit Sub

        If TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub

        If TreeViewControl.SelectedNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup) _
        = False Then Exit Sub

        If menuCopy Is Nothing Then Exit Sub

        If menuCopy.Tag Is Nothing Then Exit Sub

        ' The stored item must be exactly a Measure; OnMenuCopy only ever stores one.
        If menuCopy.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) _
        = False Then Exit Sub

        Dim cpMeasureGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup
        cpMeasureGroup = TreeViewControl.SelectedNode.Tag

        Dim cpMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
        cpMeasure = menuCopy.Tag

        If cpMeasure Is Nothing Then Exit Sub

        If cpMeasureGroup Is Nothing Then Exit Sub

        Dim newMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
        ' The node is built from the Measure returned by AddMeasure, not from the copied one, so
        ' its caption and icon follow the added measure.
        newMeasure = cpMeasureGroup.AddMeasure(cpMeasure)

        If newMeasure Is Nothing Then Exit Sub

        Dim newNode As TreeNode
        ' Uses the same icon rule as OnMenuCreateMeasure: 30 for an empty MemberExpression, 31
        ' otherwise.
        If newMeasure.MemberExpression = "" Then
            newNode = New TreeNode(newMeasure.MemberCaption, 30, 30)
        Else
            newNode = New TreeNode(newMeasure.MemberCaption, 31, 31)
        End If

        newNode.Tag = newMeasure

        TreeViewControl.SelectedNode.Nodes.Add(newNode)
        SelectNode(TreeViewControl.SelectedNode, newNode.Text)

    End Sub

    ''' <summary>
    ''' Only acts in KPIs mode on a node whose Tag is exactly a KPIs object. That object, not the
    ''' node, is passed on in the KPI_ViewKPIs event.
    ''' </summary>
    Private Sub OnMenuViewKPIs(ByVal sender As Object, ByVal e As EventArgs) Handles menuViewKPIs.Click

        If mvarDisplayMode <> DimensionSource.DisplayModeEnum.KPIs Then Exit Sub

        If TreeViewControl.SelectedNode Is Nothing Then Exit Sub

        If TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub

        If TreeViewControl.SelectedNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.KPIs) _
        = False Then Exit Sub


        RaiseEvent PropertyChanged(Me, PropertyEnum.KPI_ViewKPIs, TreeViewControl.SelectedNode.Tag)


    End Sub

    'INICIO--SP1
    Private Sub OnMenuCreateCalculatedMember(ByVal sender As Object, ByVal e As EventArgs) Handles menuCreateCalculatedMember.Click

        ' The calculated member's target depends on the selected Tag: a Heirarchy, its
        ' LocalCalculatedMembers folder, or a LocalCalculatedSet.
        If TreeViewControl.SelectedNode Is Nothing Then Exit Sub

        If TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub

        If TreeViewControl.SelectedNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) _
        = True Then

            '-------- Folder
            Dim folderNode As System.Windows.Forms.TreeNode
            folderNode = Me.TreeViewControl.SelectedNode
            If folderNode Is Nothing Then Exit Sub
            If folderNode.Tag Is Nothing Then Exit Sub
            If folderNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) = False _
            Then Exit Sub
            ' The folder for the new member is looked for among the hierarchy's children, so a
            ' hierarchy node with no children cannot receive one.
            If folderNode.Nodes.Count <= 0 Then Exit Sub

            Dim heirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
            heirarchy = TreeViewControl.SelectedNode.Tag

            If heirarchy Is Nothing Then Exit Sub

            Dim selectfolder As TreeNode = Nothing
            ' The first child tagged with LocalCalculatedMembers becomes the target. This lookup
            ' runs before CreateLocalCalculatedMember, so nothing is created when the folder is
            ' absent.
            For Each tNode As TreeNode In folderNode.Nodes
                If tNode.Tag IsNot Nothing AndAlso tNode.Tag.[GetType]() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMembers) Then
                    selectfolder = tNode
                    Exit For
                End If
            Next
            If selectfolder Is Nothing Then
                Exit Sub
            End If

            Dim calculatedMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember
            calculatedMember = CreateLocalCalculatedMember(heirarchy)


            If calculatedMember Is Nothing Then Exit Sub

            ' Image index 34 is used for local calculated member nodes in all three branches.
            Dim newNode As New TreeNode(calculatedMember.Name, 34, 34)
            newNode.Tag = calculatedMember

            selectfolder.Nodes.Add(newNode)
            ' This branch expands the folder and scrolls to the new node without calling
            ' SelectNode, so the selection stays on the hierarchy node.
            selectfolder.Expand()

            newNode.EnsureVisible()

        ElseIf TreeViewControl.SelectedNode.Tag.GetType Is _
        GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMembers) = True Then


            '--------- Folder

            Dim heirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
            ' When the folder itself is selected, its Heirarchy is the owner and the folder node
            ' is the parent of the new member.
            heirarchy = CType(TreeViewControl.SelectedNode.Tag, LocalCalculatedMembers).Heirarchy

            If heirarchy Is Nothing Then Exit Sub

            Dim calculatedMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember
            calculatedMember = CreateLocalCalculatedMember(heirarchy)


            If calculatedMember Is Nothing Then Exit Sub

            Dim newNode As New TreeNode(calculatedMember.Name, 34, 34)
            newNode.Tag = calculatedMember

            TreeViewControl.SelectedNode.Nodes.Add(newNode)
            ' Here the new node is selected through SelectNode, and the tree is then refreshed.
            SelectNode(TreeViewControl.SelectedNode, newNode.Text)
            TreeViewControl.Refresh()

        ElseIf TreeViewControl.SelectedNode.Tag.GetType Is _
        GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet) = True Then


            '--------- folder
            Dim selectfolder As TreeNode = TreeViewControl.SelectedNode
            '------
            Dim calculatedSet As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet
            calculatedSet = TreeViewControl.SelectedNode.Tag

            If calculatedSet Is Nothing Then Exit Sub

            Dim calculatedMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember
            ' The member is created from the calculated set through the set overload of
            ' CreateLocalCalculatedMember.
            calculatedMember = CreateLocalCalculatedMember(calculatedSet)

            If calculatedMember Is Nothing Then Exit Sub

            ' The target folder is searched among the children of the set node's grandparent, so
            ' the set must sit at least two levels below a node.
            If selectfolder.Parent Is Nothing Then Exit Sub
            If selectfolder.Parent.Parent Is Nothing Then Exit Sub

            Dim selectfolder2 As TreeNode = Nothing
            ' As in the hierarchy branch, the first grandparent child tagged
            ' LocalCalculatedMembers is used.
            For Each tNode As TreeNode In selectfolder.Parent.Parent.Nodes
                If tNode.Tag IsNot Nothing AndAlso tNode.Tag.[GetType]() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMembers) Then
                    selectfolder2 = tNode
                    Exit For
                End If
            Next
            If selectfolder2 Is Nothing Then
                Exit Sub
            End If

            Dim newNode As New TreeNode(calculatedMember.Name, 34, 34)
            newNode.Tag = calculatedMember

            selectfolder2.Nodes.Add(newNode)
            ' The new member is selected inside that folder, which is then expanded and scrolled
            ' into view.
            SelectNode(selectfolder2, newNode.Text)

            selectfolder2.Expand()

            newNode.EnsureVisible()

        End If


    End Sub
    'FIM--SP1

    Public Sub SelectNode(ByVal parentNode As TreeNode, ByVal newName As String)

        'select new node and update Properties grid too
        Dim newselectNode As TreeNode = Nothing
        ' Finds the first child whose Text equals newName exactly.
        If Not parentNode.Nodes Is Nothing Then
            For Each node As TreeNode In parentNode.Nodes
                If node.Text = newName Then
                    newselectNode = node
                    Exit For
                End If
            Next
        End If

        ' With no match, the selection and the node colours stay as they were.
        If newselectNode Is Nothing Then Exit Sub
        ' The node that is selected now is reset to white background and black text before the
        ' selection moves.
        TreeViewControl.SelectedNode.BackColor = Color.White
        TreeViewControl.SelectedNode.ForeColor = Color.Black
        If Not newselectNode Is Nothing Then

            TreeViewControl.SelectedNode = Nothing
            TreeViewControl.SelectedNode = newselectNode
            ' mvarSelectedNode is updated together with the tree's selection, and OnMenuRefresh
            ' receives it below.
            mvarSelectedNode = newselectNode

        End If

        ' A label edit event is built for the selected node with newName as its label and passed
        ' to OnMenuRefresh. Reaching this line needs a match, so mvarSelectedNode is always the
        ' node just found.
        Dim newlabel As New NodeLabelEditEventArgs(mvarSelectedNode, newName)
        OnMenuRefresh(Me.TreeViewControl, newlabel)
    End Sub

#End Region

End Class

End Namespace
