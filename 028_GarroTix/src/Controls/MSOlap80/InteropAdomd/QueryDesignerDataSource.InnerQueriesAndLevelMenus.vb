' Manages a list view of inner queries for an MDX query designer, and builds the context menus
' whose clicks add levels, hierarchies, calculated members and chosen members to that list.
' InnerClause nests the MDX of the checked inner-query items in list order, while
' ChangeInnerQuery, DeleteInnerQuery and DeleteInnerQueryGroup find items by matching their tag's
' ItemName or GroupName against a name passed in. The PrepareExtended… methods clear a given menu
' item and refill it, tagging each entry with the OLAP object it stands for. The click handlers
' check the sender and pass that tag to DropItemOnListView, or to DropDimensionMembersOnListView
' after the member-selection dialogs.
Imports System.ComponentModel
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDataSource
    Inherits AdomdControlBase.BaseToolBarListView

#Region "Utility"


    ''' <summary>
    ''' Yields "" when no item qualifies. Only checked items whose Tag is exactly DesignerInnerQuery
    ''' count, because the GetType Is test rejects derived types. The items' order in the list sets
    ''' the nesting order.
    ''' </summary>
    Public ReadOnly Property InnerClause As String
        Get
            Dim MyInnerQueries As New Solutions.DesignerInnerQueries()
            Dim MyClause As String = ""

            If ListViewControl.Items.Count > 0 Then
                For Each LI As ListViewItem In ListViewControl.Items
                    If LI.Checked AndAlso LI.Tag IsNot Nothing AndAlso LI.Tag.GetType Is GetType(Solutions.DesignerInnerQuery) Then
                        MyInnerQueries.Add(DirectCast(LI.Tag, Solutions.DesignerInnerQuery))
                    End If
                Next
            End If

            If MyInnerQueries.Count > 0 Then
                Select Case MyInnerQueries.Count
                    ' A single query is returned as its raw MdxCommand, without being parsed.
                    Case 1
                        MyClause = MyInnerQueries(0).MdxCommand

                    ' The two-query case and the larger case below do the same folding. With
                    ' checked items A, B and C, the clause starts as C's SourceMdx, becomes
                    ' B.InsertInnerQuery of that, then A.InsertInnerQuery of the result. The first
                    ' item is therefore the outermost, and the last item's MDX is the innermost.
                    Case 2
                        Dim MyParsers As New QueryContext.QueryMDXParsers()
                        Dim MyParser As New QueryContext.QueryMDXParser(MyInnerQueries(0).MdxCommand)
                        MyParsers.Add(MyParser)
                        MyParser = New QueryContext.QueryMDXParser(MyInnerQueries(1).MdxCommand)
                        MyParsers.Add(MyParser)

                        If MyParsers.Count > 0 Then MyClause = MyParsers(MyParsers.Count - 1).SourceMdx

                        If MyParsers.Count > 1 Then
                            For Index As Integer = MyParsers.Count - 2 To 0 Step -1
                                ' Once a step yields "", the remaining outer parsers are skipped
                                ' and "" is returned.
                                If MyClause <> "" Then MyClause = MyParsers(Index).InsertInnerQuery(MyClause)
                            Next
                        End If

                    Case Is > 2
                        Dim MyParsers As New QueryContext.QueryMDXParsers()
                        For Each MyInnerQuery As Solutions.DesignerInnerQuery In MyInnerQueries
                            Dim MyParser As New QueryContext.QueryMDXParser(MyInnerQuery.MdxCommand)
                            MyParsers.Add(MyParser)
                        Next

                        If MyParsers.Count > 0 Then MyClause = MyParsers(MyParsers.Count - 1).SourceMdx

                        If MyParsers.Count > 1 Then
                            For Index As Integer = MyParsers.Count - 2 To 0 Step -1
                                If MyClause <> "" Then MyClause = MyParsers(Index).InsertInnerQuery(MyClause)
                            Next
                        End If
                End Select
            End If

            Return MyClause
        End Get
    End Property

    ''' <summary>
    ''' The name match uses String.Equals, so case matters. Only the first matching item is updated
    ''' and the event fires once. Nothing is raised when no item matches. The ByRef argument is only
    ''' read.
    ''' </summary>
    Friend Sub ChangeInnerQuery(ByRef MyDesignerInnerQuery As CPInnerQuery)


        If ListViewControl.Items.Count > 0 Then
            For Each LI As ListViewItem In ListViewControl.Items
                If LI.Tag IsNot Nothing AndAlso LI.Tag.GetType Is GetType(Solutions.DesignerInnerQuery) Then
                    If (DirectCast(LI.Tag, Solutions.DesignerInnerQuery).ItemName.Equals(MyDesignerInnerQuery.Name)) Then
                        ' The tag object is changed in place, so the item keeps its checked state
                        ' and position, and the next InnerClause read picks up the new MDX.
                        DirectCast(LI.Tag, Solutions.DesignerInnerQuery).MdxCommand = MyDesignerInnerQuery.MdxCommand

                        RaiseEvent PropertyChanged(Me, PropertyEnum.InnerQueries, Nothing)

                        Exit Sub
                    End If
                End If
            Next
        End If


    End Sub

    ''' <summary>
    ''' Always returns True: on an empty list, when nothing matches, and after removal. Unlike
    ''' DeleteInnerQuery it neither refreshes the control nor raises PropertyChanged.
    ''' </summary>
    Friend Function DeleteInnerQueryGroup(ByRef MyDesignerInnerQuery As CPInnerQueryGroup) As Boolean


        If ListViewControl.Items.Count > 0 Then

            ' Matches are collected first and removed in a second pass, because removing from
            ' Items inside a For Each over Items would break the enumeration.
            Dim LIList As New Collections.ArrayList()

            For Each LI As ListViewItem In ListViewControl.Items
                If LI.Tag IsNot Nothing AndAlso LI.Tag.GetType Is GetType(Solutions.DesignerInnerQuery) Then
                    If (DirectCast(LI.Tag, Solutions.DesignerInnerQuery).GroupName.Equals(MyDesignerInnerQuery.Name)) Then
                        LIList.Add(LI)
                    End If
                End If
            Next

            If LIList.Count = 0 Then
                Return True
            End If


            For Each MyObject As Object In LIList
                If DirectCast(MyObject, Object).GetType() Is GetType(ListViewItem) Then
                    Dim LI As ListViewItem = DirectCast(MyObject, ListViewItem)
                    If LI IsNot Nothing Then
                        If LI.Tag IsNot Nothing AndAlso LI.Tag.GetType Is GetType(Solutions.DesignerInnerQuery) Then
                            ListViewControl.Items.Remove(LI)
                        End If
                    End If
                End If
            Next

            Return True


        Else
            Return True
        End If

    End Function


    ''' <summary>
    ''' Returns True when the list is empty or when a match was removed, and False when the list has
    ''' items but none matches. Only the first item with that name is removed.
    ''' </summary>
    Friend Function DeleteInnerQuery(ByRef MyDesignerInnerQuery As CPInnerQuery) As Boolean

        If ListViewControl.Items.Count > 0 Then
            Dim LI As ListViewItem = Nothing
            Dim IsFind As Boolean = False
            ' The loop reuses the outer LI, so LI still holds the last item after a loop that
            ' found no match. IsFind is what separates a real match from that leftover.
            For Each LI In ListViewControl.Items
                If LI.Tag IsNot Nothing AndAlso LI.Tag.GetType Is GetType(Solutions.DesignerInnerQuery) Then
                    If (DirectCast(LI.Tag, Solutions.DesignerInnerQuery).ItemName.Equals(MyDesignerInnerQuery.Name)) Then
                        IsFind = True
                        Exit For
                    End If

                End If
            Next

            If IsFind AndAlso LI IsNot Nothing Then
                ListViewControl.Items.Remove(LI)
                ListViewControl.Refresh()
                Return True
            End If

        Else
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Wired to calculated-member and calculated-set entries by PrepareExtendedMemberMenuExternal.
    ''' </summary>
    Private Sub OnMenuAddMember(ByVal MySender As Object, ByVal e As EventArgs)


        ' drop member on listviewItem
        If MySender Is Nothing Then Exit Sub
        ' Exact type test: only a ToolStripMenuItem itself passes, not a subclass.
        If MySender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub
        Dim MyT As ToolStripMenuItem = CType(MySender, ToolStripMenuItem)
        If MyT Is Nothing Then Exit Sub
        If MyT.Tag Is Nothing Then Exit Sub

        ' The menu item's Tag, set when the menu was built, is forwarded unchanged.
        DropItemOnListView(MyT.Tag, True)

    End Sub
    ''' <summary>
    ''' Used by both level-menu builders, so the Tag may be a Level or a Heirarchy. The guard chain
    ''' matches OnMenuAddMember.
    ''' </summary>
    Private Sub OnMenuAddLevel(ByVal MySender As Object, ByVal e As EventArgs)

        If MySender Is Nothing Then Exit Sub
        If MySender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub
        Dim MyT As ToolStripMenuItem = CType(MySender, ToolStripMenuItem)
        If MyT Is Nothing Then Exit Sub
        If MyT.Tag Is Nothing Then Exit Sub

        DropItemOnListView(MyT.Tag, True)

    End Sub
    ''' <summary>
    ''' Wired to the hierarchy entry built by the Heirarchy overload of
    ''' PrepareExtendedMemberMenuExternal.
    ''' </summary>
    Private Sub OnMenuAddHeirarchy(ByVal MySender As Object, ByVal e As EventArgs)


        ' drop member on listviewItem
        If MySender Is Nothing Then Exit Sub
        If MySender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub
        Dim MyT As ToolStripMenuItem = CType(MySender, ToolStripMenuItem)
        If MyT Is Nothing Then Exit Sub
        If MyT.Tag Is Nothing Then Exit Sub


        DropItemOnListView(MyT.Tag, True)

    End Sub
    ''' <summary>
    ''' Flow: a warning dialog picks all members, a restriction or a complex selection. Several
    ''' chosen members then go through an organize dialog, and the result is dropped onto the list.
    ''' </summary>
    Private Sub OnMenuSearchLevelMembers(ByVal MySender As Object, ByVal e As EventArgs)


        ' drop member on listviewItem
        If MySender Is Nothing Then Exit Sub
        If MySender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub
        Dim MyT As ToolStripMenuItem = CType(MySender, ToolStripMenuItem)
        If MyT Is Nothing Then Exit Sub
        If MyT.Tag Is Nothing Then Exit Sub
        ' Only an exact Level or Heirarchy is accepted, and measure levels are excluded below.
        If MyT.Tag.GetType IsNot GetType(Level) AndAlso MyT.Tag.GetType IsNot GetType(Heirarchy) Then Exit Sub

        Dim MyLevel As Level = TryCast(MyT.Tag, Level)
        ' A hierarchy's entry searches the hierarchy itself.
        Dim MyH As Heirarchy = If(MyLevel Is Nothing, DirectCast(MyT.Tag, Heirarchy), MyLevel.Heirarchy)

        ' Measure levels exit here, before any dialog opens.
        If MyLevel IsNot Nothing AndAlso MyLevel.IsMeasureLevel = True Then Exit Sub

        Dim ResultBool As Boolean = False
        Dim ResultObject As Object = Nothing


        ' Built from the hierarchy when the tag was a hierarchy, and from the level otherwise.
        Dim DialogSelectMembers As Dialogs.MSOlap80.InteropAdomd.DialogSelectMembersWarning
        If MyLevel Is Nothing Then
            DialogSelectMembers = New Dialogs.MSOlap80.InteropAdomd.DialogSelectMembersWarning(MyH, "")
        Else
            DialogSelectMembers = New Dialogs.MSOlap80.InteropAdomd.DialogSelectMembersWarning(MyLevel, "")
        End If
        DialogSelectMembers.ImageList16 = ImageList16
        DialogSelectMembers.ImageList16Olap = ImageList16Olap
        DialogSelectMembers.AllMembers = True
        DialogSelectMembers.SetButtonIcons()

        ' The dialog is owned by the parent form when one is set, and by this control otherwise.
        ' Focus then returns to that owner.
        If CPParentForm IsNot Nothing Then
            DialogSelectMembers.ShowDialog(CPParentForm)
            CType(DialogSelectMembers, Windows.Forms.Control).SendToBack()
            CPParentForm.BringToFront()
        Else
            DialogSelectMembers.ShowDialog(Me)
            CType(DialogSelectMembers, Windows.Forms.Control).SendToBack()
            Me.BringToFront()
        End If

        ' Results are read before the dialog is disposed. The first true option wins: all members
        ' drops the level or hierarchy itself, while a restriction or complex selection passes on
        ' the chosen Members.
        If DialogSelectMembers.DialogOk = True Then
            ResultBool = True
            ' Select Case True takes the first true flag. If the dialog reports OK with no flag
            ' set, ResultObject stays Nothing and the handler returns below.
            Select Case True
                Case DialogSelectMembers.IsAllSelected = True
                    ResultObject = MyT.Tag
                Case DialogSelectMembers.IsRestrictionSelected = True
                    ResultObject = DialogSelectMembers.Members
                Case DialogSelectMembers.IsComplexSelected = True
                    ResultObject = DialogSelectMembers.Members
            End Select
        End If

        DialogSelectMembers.Close()
        DialogSelectMembers.Dispose()
        DialogSelectMembers = Nothing

        If ResultBool = False OrElse ResultObject Is Nothing Then
            Return
        End If

        Dim MyMembers As ArrayList = Nothing

        Select Case True
            ' The all-members choice drops the original level or hierarchy, exactly as the plain
            ' menu entry would.
            Case ResultObject.GetType Is GetType(Level), ResultObject.GetType Is GetType(Heirarchy)

                DropItemOnListView(ResultObject, True)

            Case ResultObject.GetType Is GetType(Members)

                ' Several members go through the organize dialog. If it is cancelled, MyMembers
                ' stays Nothing and nothing is dropped.
                If DirectCast(ResultObject, Members).Count > 1 Then

                    Dim DialoPrepare As New Dialogs.MSOlap80.InteropAdomd.DialogOrganizeSearchMembers(MyH, DirectCast(ResultObject, Members), False)
                    DialoPrepare.ImageList16 = ImageList16
                    DialoPrepare.ImageList16Olap = ImageList16Olap
                    DialoPrepare.SetButtonIcons()

                    If CPParentForm IsNot Nothing Then
                        DialoPrepare.ShowDialog(CPParentForm)
                        CType(DialoPrepare, Windows.Forms.Control).SendToBack()
                        CPParentForm.BringToFront()
                    Else
                        DialoPrepare.ShowDialog(Me)
                        CType(DialoPrepare, Windows.Forms.Control).SendToBack()
                        Me.BringToFront()
                    End If

                    If DialoPrepare.DialogOk = True Then
                        MyMembers = DialoPrepare.Members
                    End If

                    DialoPrepare.Close()
                    DialoPrepare.Dispose()
                    DialoPrepare = Nothing

                ElseIf DirectCast(ResultObject, Members).Count = 1 Then
                    ' A single member is copied straight into an ArrayList, skipping the organize
                    ' dialog. An empty Members set matches neither branch and ends at the checks
                    ' below.
                    MyMembers = New ArrayList()
                    For Each MyMember As Member In DirectCast(ResultObject, Members)
                        MyMembers.Add(MyMember)
                    Next

                End If



        End Select

        If MyMembers Is Nothing Then Exit Sub
        If MyMembers.Count = 0 Then Exit Sub

        DropDimensionMembersOnListView(MyMembers, True)



    End Sub

    ''' <summary>
    ''' Rebuilds the menu as three separated parts: an entry that adds the level, an inner-functions
    ''' submenu and a member-search entry. Any exception is swallowed, so a failure can leave the
    ''' menu partly built.
    ''' </summary>
    Friend Sub PrepareExtendedLevelMenuExternal(ByRef MyLevel As Level, ByRef MyMenu As ToolStripMenuItem)

        Try

            'Level MEnu
            MyMenu.DropDownItems.Clear()
            ' The icon is chosen from the level's Depth by IconHelper.GetLevelIconIndex.
            Dim MyItem As ToolStripMenuItem = New ToolStripMenuItem(MyLevel.Caption, ImageList16Olap.Images(AdomdControlBase.IconHelper.GetLevelIconIndex(MyLevel.Depth)), AddressOf OnMenuAddLevel)
            MyItem.Tag = MyLevel
            MyMenu.DropDownItems.Add(MyItem)

            MyMenu.DropDownItems.Add(New ToolStripSeparator())

            MyItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.POPUP_MENU_INNER_FUNCTIONS)
            ' The Tag is set before PrepareInnerSetFunction is called, so the submenu item already
            ' carries the level during that call.
            MyItem.Tag = MyLevel
            PrepareInnerSetFunction(MyItem)
            MyMenu.DropDownItems.Add(MyItem)

            MyMenu.DropDownItems.Add(New ToolStripSeparator())

            MyItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0001_ELEMENT_SELECT, ImageList16.Images(157), AddressOf OnMenuSearchLevelMembers)
            MyItem.Tag = MyLevel
            MyMenu.DropDownItems.Add(MyItem)


        Catch ex As Exception


        End Try


    End Sub

    ''' <summary>
    ''' Same layout as the Level overload, with a fixed icon. The top entry still uses
    ''' OnMenuAddLevel, which forwards a Heirarchy tag the same way.
    ''' </summary>
    Friend Sub PrepareExtendedLevelMenuExternal(ByRef MyH As Heirarchy, ByRef MyMenu As ToolStripMenuItem)

        Try

            'Level MEnu
            MyMenu.DropDownItems.Clear()
            Dim MyItem As ToolStripMenuItem = New ToolStripMenuItem(MyH.Caption, ImageList16Olap.Images(11), AddressOf OnMenuAddLevel)
            MyItem.Tag = MyH
            MyMenu.DropDownItems.Add(MyItem)

            MyMenu.DropDownItems.Add(New ToolStripSeparator())

            MyItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.POPUP_MENU_INNER_FUNCTIONS)
            MyItem.Tag = MyH
            PrepareInnerSetFunction(MyItem)
            MyMenu.DropDownItems.Add(MyItem)

            MyMenu.DropDownItems.Add(New ToolStripSeparator())

            MyItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0001_ELEMENT_SELECT, ImageList16.Images(157), AddressOf OnMenuSearchLevelMembers)
            MyItem.Tag = MyH
            MyMenu.DropDownItems.Add(MyItem)


        Catch ex As Exception


        End Try


    End Sub

    ''' <summary>
    ''' The member-menu builders replace the menu's items with one entry. They have no Try block, so
    ''' an exception reaches the caller.
    ''' </summary>
    Friend Sub PrepareExtendedMemberMenuExternal(ByRef MyMember As LocalCalculatedMember, ByRef MyMenu As ToolStripMenuItem)

        'Member Menu
        MyMenu.DropDownItems.Clear()
        Dim MyItem As ToolStripMenuItem = New ToolStripMenuItem(MyMember.Name, ImageList16Olap.Images(33), AddressOf OnMenuAddMember)
        MyItem.Tag = MyMember
        MyMenu.DropDownItems.Add(MyItem)


    End Sub
    Friend Sub PrepareExtendedMemberMenuExternal(ByRef MyH As Heirarchy, ByRef MyMenu As ToolStripMenuItem)

        'Member Menu
        MyMenu.DropDownItems.Clear()
        ' Labelled with the hierarchy's Name, whereas the level-menu overload uses its Caption. It
        ' routes to OnMenuAddHeirarchy.
        Dim MyItem As ToolStripMenuItem = New ToolStripMenuItem(MyH.Name, ImageList16Olap.Images(11), AddressOf OnMenuAddHeirarchy)
        MyItem.Tag = MyH
        MyMenu.DropDownItems.Add(MyItem)


    End Sub

    Friend Sub PrepareExtendedMemberMenuExternal(ByRef MyMember As LocalCalculatedSet, ByRef MyMenu As ToolStripMenuItem)

        'Member Menu
        MyMenu.DropDownItems.Clear()
        ' Calculated sets share OnMenuAddMember with calculated members, so DropItemOnListView
        ' receives the set object itself as the tag.
        Dim MyItem As ToolStripMenuItem = New ToolStripMenuItem(MyMember.Name, ImageList16Olap.Images(33), AddressOf OnMenuAddMember)
        MyItem.Tag = MyMember
        MyMenu.DropDownItems.Add(MyItem)


    End Sub


#End Region


End Class

End Namespace
