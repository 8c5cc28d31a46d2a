' These menu handlers edit the designer's list of query items. They remove items by hierarchy
' unique name, add slicer members from a string list, push one member into the filter area, keep
' only items whose unique names match given prefixes, and move items up or down. Most handlers
' walk a ToList snapshot of the items, remove matches, call Refresh, and then raise
' PropertyChanged so listeners learn whether any items remain. Several External handlers first
' work out which designer instance the sender names; if it is a different instance, they hand off
' to that instance's _do_delete and stop. The mouse-up handlers for the menu items act only on the
' left button.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Strings


Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDataSource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseToolBarListView

    ''' <summary>
    ''' sender must be a CPStrings whose entries are member unique names. When TypeM is "201", the
    ''' members already shown for hierarchy Hun are removed first, so the new members replace that
    ''' hierarchy's filter instead of adding to it. The SlicerAddMember event fires once, after
    ''' every string has been handled.
    ''' </summary>
    Sub OnMenuAddFilter_External(sender As Object, e As EventArgs, Hun As String, TypeM As String, Optional MyMember As Object = Nothing, Optional MyMemberA As Microsoft.AnalysisServices.AdomdClient.Member = Nothing)

        If Not TypeOf sender Is CPStrings Then Exit Sub

        Dim sCPStrings As CPStrings = sender

        Dim LV As ListView = Me.ListViewControl
        Dim myself As QueryDesignerDataSource = Me

        If LV.Items Is Nothing Then Exit Sub
        If LV.Items.Count < 0 Then Exit Sub

        Dim myitem As ListViewItem

        Dim IsTheSame As Boolean = False
        Dim mycurrent As String = ""
        Dim myhier As IHierarchy = Nothing

        If TypeM = "201" Then
            If LV.SelectedItems.Count > -1 Then
                ' The loop enumerates a copy of the items, so LV.Items.Remove inside it does not
                ' disturb the enumeration.
                For Each myitem In LV.Items.Cast(Of ListViewItem).ToList()
                    Dim mymem As IBaseOlapElement = myitem.Tag

                    If Not TypeOf myitem.Tag Is IHierarchy Then
                        Continue For
                    End If

                    myhier = myitem.Tag

                    ' The test uses the owning hierarchy's unique name (Heirarchy.UniqueName), not
                    ' the item's own, so every item from hierarchy Hun is removed.
                    If myhier.Heirarchy.UniqueName = Hun Then
                        LV.Items.Remove(myitem)
                    End If
                Next
            End If
        End If

        LV.Refresh()

        ' Each non-empty entry is resolved through Cube.MemberFromUniqueName and dropped without
        ' the extra flag. Entries "A", "" and "B" give two drops, for A and B.
        For li As Integer = 0 To sCPStrings.StringsCount - 1

            Dim mMemberA As Member = Nothing

            If String.IsNullOrEmpty(sCPStrings(li)) Then Continue For

            mMemberA = Cube.MemberFromUniqueName(sCPStrings(li))
            DropItemOnListView(mMemberA, False)
        Next

        RaiseEvent PropertyChanged(Me, PropertyEnum.SlicerAddMember, Nothing)

        LV.Refresh()
    End Sub

    ''' <summary>
    ''' Removes every item whose owning hierarchy's unique name equals Hun, then updates the move
    ''' events and the delete button from how many items remain.
    ''' </summary>
    Sub OnMenuDeleteFilter_External(sender As Object, e As EventArgs, Hun As String)

        Dim LV As ListView = Me.ListViewControl
        Dim myself As QueryDesignerDataSource = Me

        If LV.Items Is Nothing Then Exit Sub
        If LV.Items.Count <= 0 Then Exit Sub

        Dim myhier As IHierarchy = Nothing

        If LV.SelectedItems.Count > -1 Then

            For Each myitem As ListViewItem In LV.Items.Cast(Of ListViewItem).ToList()
                Dim mymem As IBaseOlapElement = myitem.Tag

                If Not TypeOf myitem.Tag Is IHierarchy Then
                    Continue For
                End If

                myhier = myitem.Tag

                If myhier.Heirarchy.UniqueName = Hun Then
                    LV.Items.Remove(myitem)
                End If
            Next
        End If

        LV.Refresh()

        ' An empty list raises NoItemSelectedForMove and hides and disables the delete button. Any
        ' other count raises SelectedItemForMove, and this method does not show the button again.
        If LV.Items.Count = 0 Then
            RaiseEvent PropertyChanged(Me, PropertyEnum.NoItemSelectedForMove, Nothing)

            If Not ToolButtonDelete Is Nothing Then
                ToolButtonDelete.Enabled = False
                ToolButtonDelete.Visible = False
            End If

        Else
            RaiseEvent PropertyChanged(Me, PropertyEnum.SelectedItemForMove, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' A local calculated member with a parent is keyed by its parent's unique name plus its
    ''' bracketed Name: parent "P" and name "X" give "P.[X]". Anything else gives "".
    ''' </summary>
    Private Shared Function ParentQualifiedName(ByVal mymem As IBaseOlapElement) As String
        If TypeOf mymem Is LocalCalculatedMember AndAlso Not CType(mymem, LocalCalculatedMember).ParentMember Is Nothing Then
            Return CType(mymem, LocalCalculatedMember).ParentMember.UniqueName & ".[" & CType(mymem, LocalCalculatedMember).Name & "]"
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Hun must look like "PushToFilter||&lt;hierarchy&gt;||&lt;member&gt;". Items of that
    ''' hierarchy other than the member are removed. The member is then selected, after being
    ''' dropped onto the list if it was missing, and moved to the filter with MoveDimension.
    ''' </summary>
    Sub OnMenuPushToFilter_External(sender As Object, e As EventArgs, Hun As String, TypeM As String, Optional MyMember As Object = Nothing, Optional MyMemberA As Microsoft.AnalysisServices.AdomdClient.Member = Nothing)

        If Not Hun.StartsWith("PushToFilter||") Then Exit Sub
        Hun = Replace(Hun, "PushToFilter||", "")

        Dim LV As ListView
        Dim myself As QueryDesignerDataSource

        If TypeOf sender Is QueryDesignerDataSource Then
            myself = sender
            LV = myself.ListViewControl
        Else
            LV = Me.ListViewControl
            myself = Me
        End If

        ' A sender that is another QueryDesignerDataSource has its own _do_delete run instead, and
        ' nothing else happens here.
        If myself.GetHashCode <> Me.GetHashCode Then
            myself._do_delete(myself)
            Exit Sub
        End If

        If LV.Items Is Nothing Then Exit Sub
        If LV.Items.Count <= 0 Then Exit Sub

        ' With the prefix stripped, "H||H.&[7]" splits into DimAttr "H" and Members "H.&[7]". Any
        ' other number of parts leaves both as "".
        Dim MyDim() As String = Split(Hun, "||")
        Dim DimAttr As String = ""
        Dim Members As String = ""

        If MyDim.Length = 2 Then
            DimAttr = MyDim(0)
            Members = MyDim(1)
        End If

        Dim mybool As Boolean = False
        Dim mycurrent As String = ""
        Dim mymem As IBaseOlapElement = Nothing

        ' For items of hierarchy DimAttr, every item except the target member is removed. mybool
        ' records whether the target was seen, which decides below between selecting an existing
        ' item and dropping a new one.
        For Each myitem As ListViewItem In LV.Items.Cast(Of ListViewItem).ToList()
            mymem = myitem.Tag

            If Not TypeOf myitem.Tag Is IHierarchy Then
                Continue For
            End If

            Dim myhier As IHierarchy = myitem.Tag

            If myhier.Heirarchy.UniqueName = DimAttr Then
                ' A local calculated member counts as the target when either its parent-qualified
                ' name (parent unique name plus ".[Name]") or its own UniqueName equals Members.
                If TypeOf mymem Is LocalCalculatedMember Then
                    If Not CType(mymem, LocalCalculatedMember).ParentMember Is Nothing Then
                        mycurrent = CType(mymem, LocalCalculatedMember).ParentMember.UniqueName & ".[" & CType(mymem, LocalCalculatedMember).Name & "]"
                    Else
                        mycurrent = CType(mymem, LocalCalculatedMember).UniqueName
                    End If

                    If mycurrent <> Members AndAlso CType(mymem, LocalCalculatedMember).UniqueName <> Members Then
                        LV.Items.Remove(myitem)
                    End If
                Else
                    If mymem.UniqueName <> Members Then
                        LV.Items.Remove(myitem)
                    End If
                End If
            End If

            ' This check runs for every IHierarchy item, including items from other hierarchies,
            ' and it compares mycurrent as well as the item's own unique name.
            If mymem.UniqueName = Members Or mycurrent = Members Then
                mybool = True
            End If
        Next
        LV.Refresh()

        ' The "Ado" and "Object" branches run the same steps. Any other TypeM value stops after
        ' the pruning above, without selecting or moving anything.
        If TypeM = "Ado" Then
            If mybool = True Then
                ' Each match clears the earlier selection before selecting itself, so the last
                ' matching item is the one selected, and it is also stored in mvarSelectedItem for
                ' MoveDimension.
                For lin As Integer = 0 To LV.Items.Count - 1
                    mymem = LV.Items(lin).Tag

                    If Not TypeOf LV.Items(lin).Tag Is IHierarchy Then
                        Continue For
                    End If

                    Dim myhier As IHierarchy = LV.Items(lin).Tag

                    mycurrent = ParentQualifiedName(mymem)

                    If myhier.Heirarchy.UniqueName = DimAttr AndAlso (mymem.UniqueName = Members Or mycurrent = Members) Then
                        LV.SelectedItems.Clear()
                        mvarSelectedItem = mymem
                        LV.Items(lin).Selected = True
                    End If
                Next
                MoveDimension(PropertyEnum.DimensionMoveToFilter)
            Else
                ' The member was not in the list, so it is fetched from the cube, dropped, and
                ' then found again by exact unique name under the DimAttr prefix so it can be
                ' selected and moved.
                Dim dropMember As Member = Nothing
                dropMember = Cube.MemberFromUniqueName(Members)
                DropItemOnListView(dropMember, False)
                For dd As Integer = 0 To LV.Items.Count - 1
                    mymem = LV.Items(dd).Tag

                    If mymem.UniqueName.StartsWith(DimAttr) AndAlso mymem.UniqueName = Members Then
                        LV.SelectedItems.Clear()
                        mvarSelectedItem = mymem
                        LV.Items(dd).Selected = True
                    End If
                Next
                MoveDimension(PropertyEnum.DimensionMoveToFilter)
            End If
            Exit Sub
        End If

        If TypeM = "Object" Then
            If mybool = True Then
                For lin As Integer = 0 To LV.Items.Count - 1
                    mymem = LV.Items(lin).Tag

                    If Not TypeOf LV.Items(lin).Tag Is IHierarchy Then
                        Continue For
                    End If

                    Dim myhier As IHierarchy = LV.Items(lin).Tag

                    mycurrent = ParentQualifiedName(mymem)

                    If myhier.Heirarchy.UniqueName = DimAttr AndAlso (mymem.UniqueName = Members Or mycurrent = Members) Then
                        LV.SelectedItems.Clear()
                        mvarSelectedItem = mymem
                        LV.Items(lin).Selected = True
                    End If
                Next
                MoveDimension(PropertyEnum.DimensionMoveToFilter)
            Else
                Dim dropMember As Member = Nothing
                dropMember = Cube.MemberFromUniqueName(Members)
                DropItemOnListView(dropMember, False)
                For dd As Integer = 0 To LV.Items.Count - 1
                    mymem = LV.Items(dd).Tag

                    If mymem.UniqueName.StartsWith(DimAttr) AndAlso mymem.UniqueName = Members Then
                        LV.SelectedItems.Clear()
                        mvarSelectedItem = mymem
                        LV.Items(dd).Selected = True
                    End If
                Next
                MoveDimension(PropertyEnum.DimensionMoveToFilter)
            End If
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Hun chooses the mode. An OR filter expression removes each listed member. An empty Hun
    ''' clears a list of exactly one item. Any other value removes by unique name, using the item's
    ''' own name for measure data and the owning hierarchy's name otherwise.
    ''' </summary>
    Sub OnMenuDelete_External(sender As Object, e As EventArgs, Hun As String)

        Dim LV As ListView
        Dim myself As QueryDesignerDataSource

        If TypeOf sender Is QueryDesignerDataSource Then
            myself = sender
            LV = myself.ListViewControl
        Else
            LV = Me.ListViewControl
            myself = Me
        End If

        If myself.GetHashCode <> Me.GetHashCode Then
            myself._do_delete(myself)
            Exit Sub
        End If

        If LV.Items Is Nothing Then Exit Sub
        If LV.Items.Count <= 0 Then Exit Sub

        Dim myhier As IHierarchy = Nothing

        ' Both separators become "|||||". So "H1.CurrentMember IS M1 OR |H2.CurrentMember IS M2"
        ' splits into H1, M1, H2 and M2, and the odd positions hold the member names. A value
        ' starting with "(MP)||" skips this branch.
        If Hun.Contains("OR |") AndAlso Not Hun.StartsWith("(MP)||") Then
            Dim mFilter As String = Hun
            mFilter = mFilter.Replace(".CurrentMember IS ", "|||||")
            mFilter = mFilter.Replace(" OR |", "|||||")

            Dim Members() As String = Split(mFilter, "|||||")

            'Member Filter
            If (Members.Length - 1) > 1 Then
                For Each myitem As ListViewItem In LV.Items.Cast(Of ListViewItem).ToList()
                    Dim mymem As IBaseOlapElement = myitem.Tag

                    If Not TypeOf myitem.Tag Is IHierarchy Then
                        Continue For
                    End If

                    myhier = myitem.Tag

                    For lin As Integer = 1 To (Members.Length - 1) Step 2
                        ' Member names are compared with the item's own unique name, and the inner
                        ' Exit For stops once an item has been removed.
                        If myhier.UniqueName = Members(lin) Then
                            LV.Items.Remove(myitem)
                            Exit For
                        End If
                    Next lin
                Next
            End If
        Else
            ' An empty Hun removes the item only when it is the single item in the list and it is
            ' tagged with an IHierarchy.
            If Hun = "" Then
                If LV.Items.Count = 1 Then
                    For Each myitem As ListViewItem In LV.Items
                        Dim mymem As IBaseOlapElement = myitem.Tag

                        If Not TypeOf myitem.Tag Is IHierarchy Then
                            Continue For
                        End If

                        myhier = myitem.Tag
                        LV.Items.Remove(myitem)
                    Next
                End If
            Else
                If LV.SelectedItems.Count > -1 Then
                    ' Measure items are matched by their own unique name. Other items are matched
                    ' by their owning hierarchy's name, so one call removes every member of that
                    ' hierarchy.
                    If DataType = DataTypeEnum.MeasureData Then
                        For Each myitem As ListViewItem In LV.Items.Cast(Of ListViewItem).ToList()
                            Dim mymem As IBaseOlapElement = myitem.Tag

                            If Not TypeOf myitem.Tag Is IHierarchy Then
                                Continue For
                            End If

                            myhier = myitem.Tag

                            If myhier.UniqueName = Hun Then
                                LV.Items.Remove(myitem)
                            End If
                        Next
                    Else
                        For Each myitem As ListViewItem In LV.Items.Cast(Of ListViewItem).ToList()
                            Dim mymem As IBaseOlapElement = myitem.Tag

                            If Not TypeOf myitem.Tag Is IHierarchy Then
                                Continue For
                            End If

                            myhier = myitem.Tag

                            If myhier.Heirarchy.UniqueName = Hun Then
                                LV.Items.Remove(myitem)
                            End If
                        Next
                    End If
                End If
            End If
        End If

        LV.Refresh()

        If LV.Items.Count = 0 Then
            RaiseEvent PropertyChanged(Me, PropertyEnum.NoItemSelectedForMove, Nothing)

            If Not ToolButtonDelete Is Nothing Then
                ToolButtonDelete.Enabled = False
                ToolButtonDelete.Visible = False
            End If

        Else
            RaiseEvent PropertyChanged(Me, PropertyEnum.SelectedItemForMove, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Keeps only the items whose unique name starts with one of the given names and removes all
    ''' the rest. Prefix "M.[A" keeps "M.[A]" and "M.[AB]" but drops "M.[B]".
    ''' </summary>
    Sub OnMenuIsolateMeasure_External(sender As Object, e As EventArgs, Hun As String)

        Dim LV As ListView
        Dim myself As QueryDesignerDataSource

        If TypeOf sender Is QueryDesignerDataSource Then
            myself = sender
            LV = myself.ListViewControl
        Else
            LV = Me.ListViewControl
            myself = Me
        End If

        If myself.GetHashCode <> Me.GetHashCode Then
            myself._do_delete(myself)
            Exit Sub
        End If

        ' An OR expression is split the same way as in OnMenuDelete_External, and the member names
        ' at the odd positions serve as the kept prefixes. Any other Hun is used directly as the
        ' single prefix.
        If Hun.Contains("OR |") Then
            If LV.Items Is Nothing Then Exit Sub
            If LV.Items.Count <= 0 Then Exit Sub

            Dim mFilter As String = Hun
            mFilter = mFilter.Replace(".CurrentMember IS ", "|||||")
            mFilter = mFilter.Replace(" OR |", "|||||")

            Dim Members() As String = Split(mFilter, "|||||")

            If LV.SelectedItems.Count > -1 Then
                'Member Filter
                If (Members.Length - 1) > 1 Then
                    For Each myitem As ListViewItem In LV.Items.Cast(Of ListViewItem).ToList()
                        Dim maMember As IBaseOlapElement = myitem.Tag
                        Dim mycheck As Boolean = False

                        ' An item is kept when any listed name is a prefix of its unique name. In
                        ' this method, items are not filtered by IHierarchy first.
                        For lin As Integer = 1 To (Members.Length - 1) Step 2
                            If maMember.UniqueName.StartsWith(Members(lin)) Then
                                mycheck = True
                                Exit For
                            End If
                        Next lin

                        If mycheck = False Then
                            LV.Items.Remove(myitem)
                        End If

                    Next
                End If
            End If

        Else
            If LV.SelectedItems.Count > -1 Then
                For Each myitem As ListViewItem In LV.Items.Cast(Of ListViewItem).ToList()
                    Dim maMember As IBaseOlapElement = myitem.Tag

                    If Not maMember.UniqueName.StartsWith(Hun) Then
                        LV.Items.Remove(myitem)
                    End If
                Next
            End If
        End If

        LV.Refresh()

        If LV.Items.Count = 0 Then
            RaiseEvent PropertyChanged(Me, PropertyEnum.NoItemSelectedForMove, Nothing)

            If Not ToolButtonDelete Is Nothing Then
                ToolButtonDelete.Enabled = False
                ToolButtonDelete.Visible = False
            End If

        Else
            RaiseEvent PropertyChanged(Me, PropertyEnum.SelectedItemForMove, Nothing)
        End If
    End Sub

    Sub OnMenuMoveDown_External(ByVal sender As Object, ByVal e As EventArgs, Hun As String)
        MoveUpDown_External(False, Hun)
    End Sub

    Sub OnMenuMoveUp_External(ByVal sender As Object, ByVal e As EventArgs, Hun As String)
        MoveUpDown_External(True, Hun)
    End Sub

    ''' <summary>
    ''' BlocCheckedChange stays True for the duration of the Tools call and is reset afterwards.
    ''' ItemMoveUpDown fires only when ListItemMoveUpDown_External returns True, meaning an item was
    ''' moved.
    ''' </summary>
    Private Sub MoveUpDown_External(ByVal MoveUp As Boolean, Hun As String)

        BlocCheckedChange = True
        If Global.GarroTix.Connectors.MSOlap80.AdomdInterop.QueryDesigner.Tools.ListItemMoveUpDown_External(ListViewControl, MoveUp, Hun) Then
            RaiseEvent PropertyChanged(Me, PropertyEnum.ItemMoveUpDown, Nothing)
        End If

        BlocCheckedChange = False
    End Sub

    ''' <summary>
    ''' Right-button and middle-button releases on the menu item are ignored. Only a left release
    ''' starts the move.
    ''' </summary>
    Private Sub OnMenuMoveToColumns(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MenuMoveToColumns.MouseUp
        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        OnMenuMoveDimensionToColumns(sender, e)
    End Sub

    Private Sub OnMenuMoveToFilter(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MenuMoveToFilter.MouseUp
        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        OnMenuMoveDimensionToFilter(sender, e)
    End Sub

    Private Sub OnMenuMoveToRows(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MenuMoveToRows.MouseUp
        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        OnMenuMoveDimensionToRows(sender, e)
    End Sub

    ''' <summary>
    ''' Unlike the External handlers, this one calls MoveUpDown, which does not take a Hun argument.
    ''' </summary>
    Private Sub OnMenuMoveUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MenuMoveUp.MouseUp
        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        MoveUpDown(True)
    End Sub

End Class
End Namespace
