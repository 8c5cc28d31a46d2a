' Adds an imported measure, calculated member, calculated set or named set to the object tree
' under the selected container node. Each handler branches on the exact runtime type of the
' selected node's Tag and checks the current display mode. It then raises
' PropertyChangedImportLocal with a PropertyImportLocal code and the container (or its Heirarchy),
' and reads the result back from the last argument. If that argument comes back as an object of
' the expected type, a child node is built from it. The master handler also moves the selection to
' the new node, stores it in mvarSelectedNode and calls OnMenuRefresh; the local handler only adds
' the node.
Imports GarroTix.Common.Tooltips
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.WinForms.SwitchButton
Imports GarroTix.Controls
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class QueryDesignerDimensionSource
        Inherits DimensionAllSource

#Region "Menu Handlers"
        ''' <summary>
        ''' Handles the master import menu item by raising the event with the Master* codes. After
        ''' adding the child it recolours the container, selects the new node and refreshes. With no
        ''' selected node or no Tag, nothing happens.
        ''' </summary>
        Private Sub OnMenuImportMaster(ByVal sender As Object, ByVal e As EventArgs) Handles MenuImportMaster.Click
            If TreeViewControl.SelectedNode Is Nothing Then Exit Sub
            If TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub

            ' The match is on the exact type, so a Tag whose type derives from one of these four
            ' classes falls through every branch and the click does nothing.
            If TreeViewControl.SelectedNode.Tag.GetType Is GetType(Server.CPMeasureGroup) Then
                ' Measures can be imported only in MeasureSelector mode, and only once
                ' mvarMeasureLevel is set.
                If Not mvarDisplayMode = DimensionSource.DisplayModeEnum.MeasureSelector Then Exit Sub
                If mvarMeasureLevel Is Nothing Then Exit Sub
                If mvarMeasureLevel Is Nothing Then Exit Sub
                If TreeViewControl.SelectedNode Is Nothing Then Exit Sub
                If TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub
                If Not TreeViewControl.SelectedNode.Tag.GetType Is GetType(Server.CPMeasureGroup) Then Exit Sub
                Dim cpmeasureGroup As Server.CPMeasureGroup = TreeViewControl.SelectedNode.Tag
                Dim mvarMeasure As Server.Measure = Nothing
                Dim mea1 As Object = Nothing
                ' The measure group itself is the payload, and mea1 starts as Nothing. Any
                ' listener supplies the imported object through this last argument. If it is still
                ' Nothing afterwards, the import is treated as cancelled.
                RaiseEvent PropertyChangedImportLocal(Me, PropertyImportLocal.MasterCPMeasureGroup, cpmeasureGroup, mea1)
                If mea1 Is Nothing Then Exit Sub
                ' The result must be exactly Server.Measure; an object of any other type,
                ' including a subclass, is ignored without adding a node.
                If Not mea1.GetType Is GetType(Server.Measure) Then Exit Sub
                mvarMeasure = mea1
                If mvarMeasure Is Nothing Then Exit Sub
                Dim mnode As TreeNode
                ' The node's image and selected image both come from MemberExpression. For
                ' example, a measure whose MemberExpression is "" shows index 30, and any
                ' non-empty expression shows index 31. The caption, not the Name, becomes the node
                ' text.
                If mvarMeasure.MemberExpression = "" Then
                    mnode = New TreeNode(mvarMeasure.MemberCaption, 30, 30)
                Else
                    mnode = New TreeNode(mvarMeasure.MemberCaption, 31, 31)
                End If
                mnode.Tag = mvarMeasure
                ' The new node is appended as the last child of the container. The container is
                ' still the selected node at this point.
                TreeViewControl.SelectedNode.Nodes.Add(mnode)
                ' Any exception from recolouring, reselecting or refreshing is discarded, and the
                ' child node added above stays in the tree.
                Try
                    ' The recolouring must come before the selection moves, because SelectedNode
                    ' still refers to the container here.
                    TreeViewControl.SelectedNode.BackColor = Color.White
                    TreeViewControl.SelectedNode.ForeColor = Color.Black
                    If Not mnode Is Nothing Then
                        ' The selection is cleared and then set to the new node, and
                        ' mvarSelectedNode is kept pointing at the same node so later handlers see
                        ' it.
                        TreeViewControl.SelectedNode = Nothing
                        TreeViewControl.SelectedNode = mnode
                        mvarSelectedNode = mnode
                    End If
                    ' The label passed on is the measure's Name, while the node text shows
                    ' MemberCaption. The two can therefore differ.
                    Dim blea As New NodeLabelEditEventArgs(mvarSelectedNode, mvarMeasure.Name)
                    OnMenuRefresh(TreeViewControl, blea)
                Catch ex As Exception
                End Try
            ElseIf TreeViewControl.SelectedNode.Tag.GetType Is GetType(Server.LocalCalculatedMembers) Then
                ' Calculated members are importable in every mode except MeasureSelector and
                ' NamedSet.
                If mvarDisplayMode = DimensionSource.DisplayModeEnum.MeasureSelector Then Exit Sub
                If mvarDisplayMode = DimensionSource.DisplayModeEnum.NamedSet Then Exit Sub
                Dim mvarLocalCalculatedMembers As Server.LocalCalculatedMembers = TreeViewControl.SelectedNode.Tag
                Dim mvarLocalCalculatedMember As Server.LocalCalculatedMember = Nothing
                Dim mea1 As Object = Nothing
                If mvarLocalCalculatedMembers Is Nothing Then Exit Sub
                If mvarLocalCalculatedMembers.Heirarchy Is Nothing Then Exit Sub
                ' Unlike the measure and named set branches, the payload is the container's
                ' Heirarchy rather than the container. A container without a Heirarchy stops here.
                RaiseEvent PropertyChangedImportLocal(Me, PropertyImportLocal.MasterLocalCalculatedMembers, mvarLocalCalculatedMembers.Heirarchy, mea1)
                If mea1 Is Nothing Then Exit Sub
                If Not mea1.GetType Is GetType(Server.LocalCalculatedMember) Then Exit Sub
                mvarLocalCalculatedMember = mea1
                If mvarLocalCalculatedMember Is Nothing Then Exit Sub
                ' Calculated members always use image index 34.
                Dim mnode As New TreeNode(mvarLocalCalculatedMember.Name, 34, 34)
                mnode.Tag = mvarLocalCalculatedMember
                TreeViewControl.SelectedNode.Nodes.Add(mnode)
                Try
                    TreeViewControl.SelectedNode.BackColor = Color.White
                    TreeViewControl.SelectedNode.ForeColor = Color.Black
                    If Not mnode Is Nothing Then
                        TreeViewControl.SelectedNode = Nothing
                        TreeViewControl.SelectedNode = mnode
                        mvarSelectedNode = mnode
                    End If
                    ' mnode.Text was set from the member's Name, so the label equals that Name.
                    Dim blea As New NodeLabelEditEventArgs(mvarSelectedNode, mnode.Text)
                    OnMenuRefresh(TreeViewControl, blea)
                Catch ex As Exception
                End Try
            ElseIf TreeViewControl.SelectedNode.Tag.GetType Is GetType(Server.LocalCalculatedSets) Then
                ' Uses the same mode rule as calculated members: not MeasureSelector and not
                ' NamedSet.
                If mvarDisplayMode = DimensionSource.DisplayModeEnum.MeasureSelector Then Exit Sub
                If mvarDisplayMode = DimensionSource.DisplayModeEnum.NamedSet Then Exit Sub
                If TreeViewControl.SelectedNode Is Nothing Then Exit Sub
                If TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub
                If Not TreeViewControl.SelectedNode.Tag.GetType Is GetType(Server.LocalCalculatedSets) Then Exit Sub
                Dim mvarLocalCalculatedSet As Server.LocalCalculatedSet = Nothing
                Dim mea1 As Object = Nothing
                Dim mvarLocalCalculatedSets As Server.LocalCalculatedSets = TreeViewControl.SelectedNode.Tag
                If mvarLocalCalculatedSets Is Nothing Then Exit Sub
                If mvarLocalCalculatedSets.Heirarchy Is Nothing Then Exit Sub
                ' The Heirarchy is passed again here, with the MasterLocalCalculatedSets code.
                RaiseEvent PropertyChangedImportLocal(Me, PropertyImportLocal.MasterLocalCalculatedSets, mvarLocalCalculatedSets.Heirarchy, mea1)
                If mea1 Is Nothing Then Exit Sub
                If Not mea1.GetType Is GetType(Server.LocalCalculatedSet) Then Exit Sub
                mvarLocalCalculatedSet = mea1
                If mvarLocalCalculatedSet Is Nothing Then Exit Sub
                ' Calculated sets use image index 42, the same index the named set branch uses.
                Dim mnode As New TreeNode(mvarLocalCalculatedSet.Name, 42, 42)
                mnode.Tag = mvarLocalCalculatedSet
                TreeViewControl.SelectedNode.Nodes.Add(mnode)
                Try
                    TreeViewControl.SelectedNode.BackColor = Color.White
                    TreeViewControl.SelectedNode.ForeColor = Color.Black
                    If Not mnode Is Nothing Then
                        TreeViewControl.SelectedNode = Nothing
                        TreeViewControl.SelectedNode = mnode
                        mvarSelectedNode = mnode
                    End If
                    Dim blea As New NodeLabelEditEventArgs(mvarSelectedNode, mvarLocalCalculatedSet.Name)
                    OnMenuRefresh(TreeViewControl, blea)
                Catch ex As Exception
                End Try
            ElseIf TreeViewControl.SelectedNode.Tag.GetType Is GetType(Server.NamedSetGroup) Then
                ' Named sets are importable only in NamedSet mode, and only when mvarCube is set.
                If Not mvarDisplayMode = DimensionSource.DisplayModeEnum.NamedSet Then Exit Sub
                If mvarCube Is Nothing Then Exit Sub
                If TreeViewControl.SelectedNode Is Nothing Then Exit Sub
                If TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub
                If Not TreeViewControl.SelectedNode.Tag.GetType Is GetType(Server.NamedSetGroup) Then Exit Sub

                Dim mvarOlapNamedSet As Server.NamedSet = Nothing
                Dim mvarNamedSetGroup As Server.NamedSetGroup = TreeViewControl.SelectedNode.Tag
                Dim mea1 As Object = Nothing
                If mvarNamedSetGroup Is Nothing Then Exit Sub
                ' The named set group itself is the payload, not a hierarchy.
                RaiseEvent PropertyChangedImportLocal(Me, PropertyImportLocal.MasterNamedSetGroup, mvarNamedSetGroup, mea1)
                If mea1 Is Nothing Then Exit Sub
                If Not mea1.GetType Is GetType(Server.NamedSet) Then Exit Sub
                mvarOlapNamedSet = mea1
                If mvarOlapNamedSet Is Nothing Then Exit Sub
                Dim mnode As New TreeNode(mvarOlapNamedSet.Name, 42, 42)
                mnode.Tag = mvarOlapNamedSet
                TreeViewControl.SelectedNode.Nodes.Add(mnode)
                ' EnsureVisible expands the ancestors of the new node and scrolls it into view.
                ' Only the named set branches do this.
                mnode.EnsureVisible()
                Try
                    TreeViewControl.SelectedNode.BackColor = Color.White
                    TreeViewControl.SelectedNode.ForeColor = Color.Black
                    If Not mnode Is Nothing Then
                        TreeViewControl.SelectedNode = Nothing
                        TreeViewControl.SelectedNode = mnode
                        mvarSelectedNode = mnode
                    End If
                    Dim blea As New NodeLabelEditEventArgs(mvarSelectedNode, mvarOlapNamedSet.Name)
                    OnMenuRefresh(TreeViewControl, blea)
                Catch ex As Exception
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Mirrors OnMenuImportMaster with the same type dispatch, mode rules and result checks,
        ''' but raises the non-Master PropertyImportLocal codes. It only appends the child node. The
        ''' selection, colours and mvarSelectedNode are left unchanged, OnMenuRefresh is not called,
        ''' and there is no exception handler around the tree updates.
        ''' </summary>
        Private Sub OnMenuImportLocal(ByVal sender As Object, ByVal e As EventArgs) Handles MenuImportLocal.Click
            If TreeViewControl.SelectedNode Is Nothing Then Exit Sub
            If TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub

            If TreeViewControl.SelectedNode.Tag.GetType Is GetType(Server.CPMeasureGroup) Then
                If Not mvarDisplayMode = DimensionSource.DisplayModeEnum.MeasureSelector Then Exit Sub
                If mvarMeasureLevel Is Nothing Then Exit Sub
                If mvarMeasureLevel Is Nothing Then Exit Sub
                If TreeViewControl.SelectedNode Is Nothing Then Exit Sub
                If TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub
                If Not TreeViewControl.SelectedNode.Tag.GetType Is GetType(Server.CPMeasureGroup) Then Exit Sub
                Dim cpmeasureGroup As Server.CPMeasureGroup = TreeViewControl.SelectedNode.Tag
                Dim mvarMeasure As Server.Measure = Nothing
                Dim mea1 As Object = Nothing
                ' The non-Master CPMeasureGroup code lets any listener tell a local import apart
                ' from a master one for the same group.
                RaiseEvent PropertyChangedImportLocal(Me, PropertyImportLocal.CPMeasureGroup, cpmeasureGroup, mea1)
                If mea1 Is Nothing Then Exit Sub
                If Not mea1.GetType Is GetType(Server.Measure) Then Exit Sub
                mvarMeasure = mea1
                If mvarMeasure Is Nothing Then Exit Sub
                Dim mnode As TreeNode
                ' Uses the same image rule as the master path: index 30 for an empty
                ' MemberExpression, 31 otherwise.
                If mvarMeasure.MemberExpression = "" Then
                    mnode = New TreeNode(mvarMeasure.MemberCaption, 30, 30)
                Else
                    mnode = New TreeNode(mvarMeasure.MemberCaption, 31, 31)
                End If
                mnode.Tag = mvarMeasure
                ' Selection stays on the measure group, so a repeated click imports another
                ' measure into the same group.
                TreeViewControl.SelectedNode.Nodes.Add(mnode)

            ElseIf TreeViewControl.SelectedNode.Tag.GetType Is GetType(Server.LocalCalculatedMembers) Then
                If mvarDisplayMode = DimensionSource.DisplayModeEnum.MeasureSelector Then Exit Sub
                If mvarDisplayMode = DimensionSource.DisplayModeEnum.NamedSet Then Exit Sub
                Dim mvarLocalCalculatedMembers As Server.LocalCalculatedMembers = TreeViewControl.SelectedNode.Tag
                Dim mvarLocalCalculatedMember As Server.LocalCalculatedMember = Nothing
                Dim mea1 As Object = Nothing
                If mvarLocalCalculatedMembers Is Nothing Then Exit Sub
                If mvarLocalCalculatedMembers.Heirarchy Is Nothing Then Exit Sub
                ' Passes the container's Heirarchy with the LocalCalculatedMembers code. A null
                ' Heirarchy stops the import before the event is raised.
                RaiseEvent PropertyChangedImportLocal(Me, PropertyImportLocal.LocalCalculatedMembers, mvarLocalCalculatedMembers.Heirarchy, mea1)
                If mea1 Is Nothing Then Exit Sub
                If Not mea1.GetType Is GetType(Server.LocalCalculatedMember) Then Exit Sub
                mvarLocalCalculatedMember = mea1
                If mvarLocalCalculatedMember Is Nothing Then Exit Sub
                Dim mnode As New TreeNode(mvarLocalCalculatedMember.Name, 34, 34)
                mnode.Tag = mvarLocalCalculatedMember
                TreeViewControl.SelectedNode.Nodes.Add(mnode)

            ElseIf TreeViewControl.SelectedNode.Tag.GetType Is GetType(Server.LocalCalculatedSets) Then
                If mvarDisplayMode = DimensionSource.DisplayModeEnum.MeasureSelector Then Exit Sub
                If mvarDisplayMode = DimensionSource.DisplayModeEnum.NamedSet Then Exit Sub
                If TreeViewControl.SelectedNode Is Nothing Then Exit Sub
                If TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub
                If Not TreeViewControl.SelectedNode.Tag.GetType Is GetType(Server.LocalCalculatedSets) Then Exit Sub
                Dim mvarLocalCalculatedSet As Server.LocalCalculatedSet = Nothing
                Dim mea1 As Object = Nothing
                Dim mvarLocalCalculatedSets As Server.LocalCalculatedSets = TreeViewControl.SelectedNode.Tag
                If mvarLocalCalculatedSets Is Nothing Then Exit Sub
                If mvarLocalCalculatedSets.Heirarchy Is Nothing Then Exit Sub
                ' Passes the container's Heirarchy with the LocalCalculatedSets code. The result
                ' must be exactly Server.LocalCalculatedSet.
                RaiseEvent PropertyChangedImportLocal(Me, PropertyImportLocal.LocalCalculatedSets, mvarLocalCalculatedSets.Heirarchy, mea1)
                If mea1 Is Nothing Then Exit Sub
                If Not mea1.GetType Is GetType(Server.LocalCalculatedSet) Then Exit Sub
                mvarLocalCalculatedSet = mea1
                If mvarLocalCalculatedSet Is Nothing Then Exit Sub
                Dim mnode As New TreeNode(mvarLocalCalculatedSet.Name, 42, 42)
                mnode.Tag = mvarLocalCalculatedSet
                TreeViewControl.SelectedNode.Nodes.Add(mnode)
            ElseIf TreeViewControl.SelectedNode.Tag.GetType Is GetType(Server.NamedSetGroup) Then
                If Not mvarDisplayMode = DimensionSource.DisplayModeEnum.NamedSet Then Exit Sub
                If mvarCube Is Nothing Then Exit Sub
                If TreeViewControl.SelectedNode Is Nothing Then Exit Sub
                If TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub
                If Not TreeViewControl.SelectedNode.Tag.GetType Is GetType(Server.NamedSetGroup) Then Exit Sub

                Dim mvarOlapNamedSet As Server.NamedSet = Nothing
                Dim mvarNamedSetGroup As Server.NamedSetGroup = TreeViewControl.SelectedNode.Tag
                Dim mea1 As Object = Nothing
                If mvarNamedSetGroup Is Nothing Then Exit Sub
                ' Passes the group itself with the NamedSetGroup code. The result must be exactly
                ' Server.NamedSet.
                RaiseEvent PropertyChangedImportLocal(Me, PropertyImportLocal.NamedSetGroup, mvarNamedSetGroup, mea1)
                If mea1 Is Nothing Then Exit Sub
                If Not mea1.GetType Is GetType(Server.NamedSet) Then Exit Sub
                mvarOlapNamedSet = mea1
                If mvarOlapNamedSet Is Nothing Then Exit Sub
                Dim mnode As New TreeNode(mvarOlapNamedSet.Name, 42, 42)
                mnode.Tag = mvarOlapNamedSet
                TreeViewControl.SelectedNode.Nodes.Add(mnode)
                ' The node is scrolled into view even though the selection stays on the group.
                mnode.EnsureVisible()
            End If
        End Sub
#End Region

    End Class
End Namespace
