' Copies and routes items from a query designer's OLAP dimension tree. CloneListViewItem builds a
' new list item for a tag: cube objects are looked up again by unique name in Cube, and calculated
' objects are cloned. The clipboard handler wraps the selected tree node in a throwaway ListView
' and passes it by reflection to a method on a distant ancestor form. m_AddCubeViews fills
' menuCubeViews with the cube views of one type. The two add-members handlers collect
' Member-tagged nodes around TreeViewControl.SelectedNode and report them through the
' PropertyChanged event.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Imports GarroTix.Controls.ControlBase
Imports System.Reflection

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDimensionSource
    Inherits DimensionAllSource

    ''' <summary>
    ''' Picks a branch by the tag's exact runtime type, so a subclass of a listed type matches no
    ''' branch. The result is an empty item (no Text, no Tag) when a lookup returns Nothing, when
    ''' the type is not listed, or when anything throws, because the Catch swallows every exception.
    ''' A Nothing tag also ends up here as an empty item.
    ''' </summary>
    Private Function CloneListViewItem(ByVal lv As ListViewItem) As ListViewItem
        Dim objLVI As New ListViewItem

        Try
            Dim m As Member
            Dim cm As LocalCalculatedSet
            Dim ns As NamedSet
            Dim lcm As LocalCalculatedMember
            Dim hir As Heirarchy
            Dim [dim] As Dimension

            ' Member, Heirarchy, Dimension and Level tags are not copied. Each is looked up again
            ' in Cube by its UniqueName, so the new item points at the object Cube holds for that
            ' name.
            If lv.Tag.GetType Is GetType(Member) Then
                m = _
                    Cube.MemberFromUniqueName( _
                        CType(CType(lv.Tag, Member).UniqueName, String))
                If m Is Nothing Then
                    Return objLVI
                End If
                objLVI.Text = m.Caption
                objLVI.Tag = m

            ElseIf lv.Tag.GetType() Is GetType(LocalCalculatedSet) Then
                hir = CType(lv.Tag, LocalCalculatedSet).Heirarchy
                ' The instance built from the hierarchy only serves as the receiver for Clone. The
                ' item takes the object Clone returns, with the source's Name passed on.
                cm = New LocalCalculatedSet(hir)
                cm = _
                    cm.Clone( _
                        CType(lv.Tag, LocalCalculatedSet), _
                        CType(CType(lv.Tag, LocalCalculatedSet), LocalCalculatedSet).Name)
                If cm Is Nothing Then Return objLVI
                objLVI.Text = cm.Caption
                objLVI.Tag = cm

            ElseIf lv.Tag.GetType Is GetType(NamedSet) Then

                Dim nsGrp As NamedSetGroup
                nsGrp = CType(lv.Tag, NamedSet).NamedSetGroup
                ' Same pattern as the calculated set: a NamedSet is built on the source's
                ' NamedSetGroup and then replaced by Clone's result.
                ns = New NamedSet(nsGrp)
                ns = _
                    ns.Clone( _
                        CType(lv.Tag, NamedSet), _
                        CType(CType(lv.Tag, NamedSet), NamedSet).Name)
                If ns Is Nothing Then Return objLVI
                objLVI.Text = ns.Caption
                objLVI.Tag = ns

            ElseIf lv.Tag.GetType Is GetType(LocalCalculatedMember) Then

                Dim lmParentMember As Member
                lmParentMember = _
                    CType(lv.Tag, LocalCalculatedMember).ParentMember
                ' A LocalCalculatedMember is built on the source's ParentMember and then replaced
                ' by Clone's result.
                lcm = New LocalCalculatedMember(lmParentMember)
                lcm = _
                    lcm.Clone( _
                        CType(lv.Tag, LocalCalculatedMember), _
                        CType(CType(lv.Tag, LocalCalculatedMember), LocalCalculatedMember).Name)
                If lcm Is Nothing Then Return objLVI
                objLVI.Text = lcm.Caption
                objLVI.Tag = lcm

            ElseIf lv.Tag.GetType Is GetType(Heirarchy) Then
                hir = _
                    Cube.HeirarchyFromUniqueName( _
                        CType(CType(lv.Tag, Heirarchy).UniqueName, String))
                If hir Is Nothing Then
                    Return objLVI
                End If
                objLVI.Text = hir.Caption
                objLVI.Tag = hir

            ElseIf lv.Tag.GetType Is GetType(Dimension) Then
                [dim] = _
                    Cube.DimensionFromUniqueName( _
                        CType(CType(lv.Tag, Dimension).UniqueName, String))
                If [dim] Is Nothing Then
                    Return objLVI
                End If
                objLVI.Text = [dim].Caption
                objLVI.Tag = [dim]

            ElseIf lv.Tag.GetType Is GetType(CPMember) Then
                Dim oM As CPMember
                Dim oMnew As CPMember

                oM = CType(lv.Tag, CPMember)
                If oM Is Nothing Then Return objLVI
                ' CPMember is cloned straight from the tag with no Cube lookup, so its copy does
                ' not depend on the current cube.
                oMnew = oM.Clone(CType(lv.Tag, CPMember))
                objLVI.Text = oMnew.Caption
                objLVI.Tag = oMnew

            ElseIf lv.Tag.GetType Is GetType(Level) Then

                Dim oL As Level

                oL = _
                    Cube.LevelFromUniqueName( _
                        CType(CType(lv.Tag, Level).UniqueName, String))
                If oL Is Nothing Then
                    Return objLVI
                End If
                objLVI.Text = oL.Caption
                objLVI.Tag = oL

            ElseIf lv.Tag.GetType Is GetType(CPLevel) Then
                Dim oL As Level
                Dim oLCP, oLCPnew As CPLevel

                ' Finds the cube's Level by the tag's unique name, then clones the CPLevel with
                ' that Level as its new parent. If the level is not found, the result is an empty
                ' item.
                oL = _
                    Cube.LevelFromUniqueName( _
                        CType(CType(lv.Tag, Level).UniqueName, String))
                If oL Is Nothing Then
                    Return objLVI
                End If
                oLCP = CType(lv.Tag, CPLevel)
                oLCPnew = oLCP.CloneSetNewParent(oLCP, oL)

                objLVI.Text = oLCPnew.Caption
                objLVI.Tag = oLCPnew

            ElseIf lv.Tag.GetType Is GetType(Measure) Then

                Dim oM As Measure

                oM = _
                    Cube.MeasureFromUniqueName( _
                        CType(CType(lv.Tag, Measure).UniqueName, String))
                ' Unlike the other lookup branches, a Measure missing from Cube does not give an
                ' empty item: the copy keeps the original Measure object and caption.
                If oM Is Nothing Then
                    objLVI.Text = CType(lv.Tag, Measure).Caption
                    objLVI.Tag = CType(lv.Tag, Measure)
                Else
                    objLVI.Text = oM.Caption
                    objLVI.Tag = oM

                End If

            ElseIf lv.Tag.GetType Is GetType(RangeMember) Then
                Dim oRM, oRMnew As RangeMember
                Dim MStart, MEnd As Member
                Dim oPTD, oPTDnew As CPPeriodsToDate
                Dim oPP, oPpn As CPParallelPeriod
                Dim oL As Level

                ' A RangeMember is rebuilt rather than cloned. Its start and end members are
                ' reused as they are, not looked up again in Cube, and each periods-to-date and
                ' parallel-period entry is recreated for the new range.
                oRM = CType(lv.Tag, RangeMember)
                If oRM Is Nothing Then Return objLVI
                MStart = oRM.StartMember
                MEnd = oRM.EndMember
                oRMnew = New RangeMember(MStart, MEnd)

                For Each oPTD In oRM.CPPeriodsToDates

                    MEnd = oRM.EndMember
                    oL = Nothing
                    ' The constructor gets a Nothing level, and the source entry's Level is
                    ' assigned right after, so the copy ends up with the original level.
                    oPTDnew = New CPPeriodsToDate(MEnd, oL)
                    oPTDnew.Level = oPTD.Level

                    oRMnew.CPPeriodsToDates.Add(oPTDnew)

                Next

                For Each oPP In oRM.CPParallelPeriods

                    ' Each parallel period is recreated with the new RangeMember as its owner and
                    ' the original's level, lag and option. The copies belong to oRMnew, not to
                    ' the source range.
                    oPpn = New CPParallelPeriod(oRMnew, oPP.Level, oPP.Lag, oPP.CPParallelPeriodOption)

                    oRMnew.CPParallelPeriods.Add(oPpn)

                Next

                oRMnew.DefaultAction = oRM.DefaultAction

                objLVI.Text = oRMnew.Caption
                objLVI.Tag = oRMnew

            ElseIf lv.Tag.GetType Is GetType(TimeMember) Then
                Dim oTimeMember, oTMnew As TimeMember
                Dim oMember As Member
                Dim oPTD, oPTDnm As CPPeriodsToDate
                Dim oPP, oPPnm As CPParallelPeriod
                Dim oL As Level

                oTimeMember = CType(lv.Tag, TimeMember)
                If oTimeMember Is Nothing Then Return objLVI
                ' The time member's underlying Member is looked up again in Cube. The
                ' periods-to-date and parallel-period copies below are all built on that looked-up
                ' member.
                oMember = _
                    Cube.MemberFromUniqueName( _
                        oTimeMember.Member.UniqueName)

                oTMnew = New TimeMember(oMember)

                For Each oPTD In oTimeMember.CPPeriodsToDates
                    oL = Nothing
                    oPTDnm = New CPPeriodsToDate(oMember, oL)
                    oPTDnm.Level = oPTD.Level
                    oTMnew.CPPeriodsToDates.Add(oPTDnm)
                Next

                For Each oPP In oTimeMember.CPParallelPeriods

                    ' Level and option are set explicitly after construction, so the copy carries
                    ' the source's option even though the constructor is called without one.
                    oPPnm = New CPParallelPeriod(oMember, oPP.Level, oPP.Lag)
                    oPPnm.Level = oPP.Level
                    oPPnm.CPParallelPeriodOption = oPP.CPParallelPeriodOption
                    oTMnew.CPParallelPeriods.Add(oPPnm)
                Next

                oTMnew.DefaultAction = oTimeMember.DefaultAction
                objLVI.Text = oTMnew.Caption
                objLVI.Tag = oTMnew

            End If

        Catch ex As Exception

        End Try

        Return objLVI

    End Function

    ''' <summary>
    ''' The form eight Parent steps up receives the copy. Its public DesignerClipboardDispatcher is
    ''' found by name through reflection and given the sender, EventArgs.Empty (not the mouse
    ''' arguments), the ListView and a command string. If that method is absent, mi is Nothing, and
    ''' the failing Invoke is swallowed by the Catch.
    ''' </summary>
    Public Sub OnMenuCopyToClipboard_External(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Dim P As Form = Me.FindForm
        Dim otherControl As Form = Me.Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent
        If otherControl Is Nothing Then Exit Sub

        Dim otherControlType As Type = otherControl.GetType
        Dim mi As MethodInfo

        'Can't guarantee the reflected method will have a name mangled Method() at compile time
        'so build the name here and pass to the reflected invoker
        mi = otherControlType.GetMethod("DesignerClipboardDispatcher")
        Dim MessageString, skeywordlist, sListViewText, sCommand As String
        Dim lvl As ListView
        MessageString = ""
        skeywordlist = ""
        sListViewText = ""
        sCommand = ""

        ' The ListView is never shown. It only carries the items across the reflected call.
        lvl = New ListView

        Try
            If Not TreeViewControl.SelectedNode Is Nothing Then
                ' The item shares the tree node's Tag object rather than a copy, and takes both
                ' its Text and Name from the node's text.
                Dim newLVI As New ListViewItem
                newLVI.Tag = TreeViewControl.SelectedNode.Tag
                newLVI.Text = TreeViewControl.SelectedNode.Text
                newLVI.Name = TreeViewControl.SelectedNode.Text
                lvl.Items.Add(newLVI)
                sCommand = "COPY"
            End If
            ' Invoke runs even when no node is selected, in which case the receiver gets an empty
            ' list and an empty command instead of "COPY".
            mi.Invoke(otherControl, New Object() {sender, EventArgs.Empty, lvl, sCommand})

            Return
        Catch ex As Exception
            Return
        End Try

    End Sub

    ''' <summary>
    ''' A menu item is built for every cube view, but only views of the requested type are added;
    ''' the rest are dropped. The view equal by reference to SelectedCubeView is checked, and the
    ''' image index depends on the view type: MDX 5, VisualMDX 29, anything else 32.
    ''' </summary>
    Private Sub m_AddCubeViews(ByVal OfType As CubeView.CubeViewTypeEnum)
        Dim objCV As CubeView
        Dim WasAdded As Boolean = False
        Dim mnuCV As ToolStripMenuItem

        For Each objCV In QueryDesigner.Cube.CubeViews
            mnuCV = New ToolStripMenuItem(objCV.Name)
            mnuCV.Tag = objCV

            If objCV.Type = OfType Then
                If SelectedCubeView Is objCV Then
                    mnuCV.Checked = True
                End If

                If objCV.Type = CubeView.CubeViewTypeEnum.MDX Then
                    mnuCV.Image = ImageList16Olap.Images.Item(5)
                ElseIf objCV.Type = CubeView.CubeViewTypeEnum.VisualMDX Then
                    mnuCV.Image = ImageList16Olap.Images.Item(29)
                Else
                    mnuCV.Image = ImageList16Olap.Images.Item(32)
                End If

                menuCubeViews.DropDownItems.Add(mnuCV)
                WasAdded = True
            End If
        Next

        ' The trailing separator is added only when at least one view matched, so calling this
        ' once per type gives groups of views split by separators, with no empty groups.
        If WasAdded Then
            menuCubeViews.DropDownItems.Add(New ToolStripSeparator)
        End If
    End Sub

#Region "    event OnMenuOlapAddMemberToRows               "

    ''' <summary>
    ''' Shadows hides any base member of the same name. Only calls through a
    ''' QueryDesignerDimensionSource reference reach this getter, which returns mvarQueryDesigner.
    ''' </summary>
    Public Shadows ReadOnly Property QueryDesigner() As QueryDesigner
        Get
            Return mvarQueryDesigner
        End Get
    End Property

    ''' <summary>
    ''' Runs only when the sender is a ToolStripMenuItem with a non-Nothing Tag and the selected
    ''' node has a Tag. The menu Tag is only checked, never read.
    ''' </summary>
    Private Sub OnMenuOlapAddMembersToRows(ByVal MySender As Object, ByVal e As System.EventArgs) Handles menuOlapAddMembersToRows.Click
        Dim m1 As ToolStripMenuItem
        Dim t1 As TreeNode
        Dim alTNM As ArrayList

        If MySender Is Nothing Then Return
        If Not MySender.GetType Is GetType(ToolStripMenuItem) Then Return
        m1 = CType(MySender, ToolStripMenuItem)
        If m1 Is Nothing Then Return
        If m1.Tag Is Nothing Then Return
        If TreeViewControl.SelectedNode Is Nothing Then Return
        If TreeViewControl.SelectedNode.Tag Is Nothing Then Return


        alTNM = New ArrayList

        ' For a selected Member, every Member-tagged sibling is gathered, including the selected
        ' node itself. This needs a parent node that has a Tag. For example, a parent with four
        ' children, three tagged Member and one tagged LocalCalculatedMember, yields three nodes.
        If TreeViewControl.SelectedNode.Tag.GetType Is GetType(Member) Then
            If TreeViewControl.SelectedNode.Parent Is Nothing Then
                Exit Sub
            End If
            If TreeViewControl.SelectedNode.Parent.Tag Is Nothing Then
                Exit Sub
            End If
            ' GetNodeCount(False) counts only direct children, so deeper descendants are never
            ' gathered.
            If TreeViewControl.SelectedNode.Parent.GetNodeCount(False) > 0 Then
                For Each t1 In TreeViewControl.SelectedNode.Parent.Nodes
                    If Not t1.Tag Is Nothing AndAlso t1.Tag.GetType Is GetType(Member) Then
                        alTNM.Add(t1)
                    End If
                Next
            End If
        ElseIf TreeViewControl.SelectedNode.Tag.GetType Is GetType(Level) Then
            If TreeViewControl.SelectedNode Is Nothing Then Exit Sub
            If TreeViewControl.SelectedNode.Tag Is Nothing Then
                Exit Sub
            End If
            If TreeViewControl.SelectedNode.GetNodeCount(False) > 0 Then
                For Each t1 In TreeViewControl.SelectedNode.Nodes
                    If Not t1.Tag Is Nothing AndAlso t1.Tag.GetType Is GetType(Member) Then
                        alTNM.Add(t1)
                    End If
                Next
            End If
        ElseIf TreeViewControl.SelectedNode.Tag.GetType Is GetType(Heirarchy) AndAlso TreeViewControl.SelectedNode.Name.StartsWith("Cached|Members") Then
            If TreeViewControl.SelectedNode Is Nothing Then Exit Sub
            If TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub
            If TreeViewControl.SelectedNode.GetNodeCount(False) > 0 Then
                For Each t1 In TreeViewControl.SelectedNode.Nodes
                    If Not t1.Tag Is Nothing AndAlso t1.Tag.GetType Is GetType(Member) Then
                        alTNM.Add(t1)
                    End If
                Next
            End If
        End If

        ' The event is raised only for a non-empty list. Receivers get TreeNode objects, not
        ' Member objects, and must read each node's Tag.
        If alTNM.Count > 0 Then

            RaiseEvent PropertyChanged(Me, PropertyEnum.AddMembersToRows, alTNM)

        End If


    End Sub


    ''' <summary>
    ''' Mirrors OnMenuOlapAddMembersToRows exactly, apart from raising
    ''' PropertyEnum.AddMembersToColumns, so a change to the selection rules must be made in both
    ''' handlers.
    ''' </summary>
    Private Sub OnMenuOlapAddMembersToColumns(ByVal MySender As Object, ByVal e As System.EventArgs) Handles menuOlapAddMembersToColumns.Click
        Dim m1 As ToolStripMenuItem
        Dim t1 As TreeNode
        Dim alTNM As ArrayList

        If MySender Is Nothing Then Return
        If Not MySender.GetType Is GetType(ToolStripMenuItem) Then Return
        m1 = CType(MySender, ToolStripMenuItem)
        If m1 Is Nothing Then Return
        If m1.Tag Is Nothing Then Return
        If TreeViewControl.SelectedNode Is Nothing Then Return
        If TreeViewControl.SelectedNode.Tag Is Nothing Then Return


        alTNM = New ArrayList

        If TreeViewControl.SelectedNode.Tag.GetType Is GetType(Member) Then
            If TreeViewControl.SelectedNode.Parent Is Nothing Then
                Exit Sub
            End If
            If TreeViewControl.SelectedNode.Parent.Tag Is Nothing Then
                Exit Sub
            End If
            If TreeViewControl.SelectedNode.Parent.GetNodeCount(False) > 0 Then
                For Each t1 In TreeViewControl.SelectedNode.Parent.Nodes
                    If Not t1.Tag Is Nothing AndAlso t1.Tag.GetType Is GetType(Member) Then
                        alTNM.Add(t1)
                    End If
                Next
            End If
        ElseIf TreeViewControl.SelectedNode.Tag.GetType Is GetType(Level) Then
            If TreeViewControl.SelectedNode Is Nothing Then Exit Sub
            If TreeViewControl.SelectedNode.Tag Is Nothing Then
                Exit Sub
            End If
            If TreeViewControl.SelectedNode.GetNodeCount(False) > 0 Then
                For Each t1 In TreeViewControl.SelectedNode.Nodes
                    If Not t1.Tag Is Nothing AndAlso t1.Tag.GetType Is GetType(Member) Then
                        alTNM.Add(t1)
                    End If
                Next
            End If
        ElseIf TreeViewControl.SelectedNode.Tag.GetType Is GetType(Heirarchy) AndAlso TreeViewControl.SelectedNode.Name.StartsWith("Cached|Members") Then
            If TreeViewControl.SelectedNode Is Nothing Then Exit Sub
            If TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub
            If TreeViewControl.SelectedNode.GetNodeCount(False) > 0 Then
                For Each t1 In TreeViewControl.SelectedNode.Nodes
                    If Not t1.Tag Is Nothing AndAlso t1.Tag.GetType Is GetType(Member) Then
                        alTNM.Add(t1)
                    End If
                Next
            End If
        End If

        If alTNM.Count > 0 Then

            ' Like the rows handler, this passes the gathered TreeNodes themselves, so listeners
            ' tell rows from columns only by the PropertyEnum value.
            RaiseEvent PropertyChanged(Me, PropertyEnum.AddMembersToColumns, alTNM)

        End If


    End Sub
#End Region

End Class
End Namespace
