' Handles three menu commands that replace a cube member in the list view with a derived
' selection: a range from the member to an open end, a first-child set, or an ancestors set. Each
' handler takes the member from the clicked ToolStripMenuItem's Tag, which must be exactly a
' Member or exactly a CPMember, and builds the derived object. It then unchecks any list item
' already holding a member with the same ObjectID, appends the new item through AddListItem and
' raises PropertyChanged. All three work on ListViewControl and the shared BlocCheckedChange flag.
' Each ends with EndUpdate and, when iItem is set, a selection of that item.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDataSource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseToolBarListView


#Region "EVENTS"
    ''' <summary>
    ''' Adds an "up to end" entry for the clicked member. A plain Member becomes a RangeMember
    ''' ending at a placeholder member. A CPMember becomes a new CPMember with the UpToEnd option.
    ''' </summary>
    Private Sub UpToEndMenuClicked(ByVal sender As Object, ByVal e As EventArgs)
        Dim iItem As Windows.Forms.ListViewItem
        Dim bExist As Boolean = False
        ' Any sender that is not a ToolStripMenuItem carrying a Tag leaves the method before
        ' BeginUpdate, so nothing in the list changes.
        If sender Is Nothing Then Exit Sub
        If Not sender.GetType Is GetType(Windows.Forms.ToolStripMenuItem) Then Exit Sub
        Dim tStripItem As Windows.Forms.ToolStripMenuItem = CType(sender, Windows.Forms.ToolStripMenuItem)
        If tStripItem Is Nothing Then Exit Sub
        If tStripItem.Tag Is Nothing Then Exit Sub
        Dim keyCanExecute As Boolean = True
        ' keyCanExecute is always True, so this only tests the Tag's type. GetType Is needs an
        ' exact match, so a subclass of Member falls through to the CPMember test or is ignored.
        If keyCanExecute = (tStripItem.Tag.GetType Is GetType(Member)) Then
            Try
                Dim oMember As Member = CType(tStripItem.Tag, Member)
                If oMember Is Nothing Then Exit Try
                Dim oLevel As Level = oMember.Level
                ' The open end of the range is a new member on the same level as the clicked one,
                ' marked only by the UniqueName "null" and the "<<<" captions.
                Dim oMemberAll As Member = New Member(oLevel)
                oMemberAll.UniqueName = "null"
                oMemberAll.Caption = "<<<"
                oMemberAll.MemberCaption = "<<<"
                Dim oRangeMember As New RangeMember(oMember, oMemberAll)
                ' If the range reports itself invalid, nothing is unchecked or added, and the code
                ' goes straight to the final selection and EndUpdate.
                If oRangeMember.IsValid Then
                    ListViewControl.BeginUpdate()
                    ' Exit For leaves iItem on the first item whose Member tag has the clicked
                    ' member's ObjectID. bExist records whether such a match was found.
                    For Each iItem In ListViewControl.Items
                        If ((Not iItem.Tag Is Nothing) AndAlso (iItem.Tag.GetType Is GetType(Member))) Then
                            If CType(iItem.Tag, Member).ObjectID.Equals(CType(tStripItem.Tag, Member).ObjectID) = True Then
                                bExist = True
                                Exit For
                            End If
                        End If
                    Next
                    ' The existing entry is unchecked and the clicked member marked excluded, so
                    ' the new range replaces it instead of sitting beside it. BlocCheckedChange is
                    ' True only while the check state changes, which lets code that reads the flag
                    ' tell this uncheck apart from a user click.
                    If ((bExist = True) AndAlso (iItem IsNot Nothing)) Then
                        BlocCheckedChange = True
                        iItem.Checked = False
                        CType(tStripItem.Tag, Member).IsIncluded = False
                        BlocCheckedChange = False
                    End If
                    ' AddListItem gets 54 for a hierarchy in the measures dimension and 35 for any
                    ' other. The first-child and ancestors handlers use 53 and 34 instead.
                    If oRangeMember.Heirarchy.DimensionType = DimensionTypeEnum.DimMeasures Then
                        iItem = AddListItem(oRangeMember.Caption, oRangeMember, 54)
                    Else
                        iItem = AddListItem(oRangeMember.Caption, oRangeMember, 35)
                    End If
                    ' Text and Tag are set again on the returned item, so it shows the range
                    ' caption and carries the RangeMember whatever AddListItem stored.
                    iItem.Text = oRangeMember.Caption
                    iItem.Tag = oRangeMember
                    RaiseEvent PropertyChanged(Me, PropertyEnum.NothingSpecial, Nothing)
                    ' Only this branch calls ListViewSelectItem after raising PropertyChanged; the
                    ' CPMember branch does not.
                    ListViewSelectItem()
                End If
            Catch ex As Exception
                ' Clearing iItem stops the code after the Try from selecting an item after a
                ' failure. The message box reports the exception text.
                iItem = Nothing
                Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            End Try
        Else
            ' Reached only when the Tag is not exactly a Member. A Tag of any other type skips
            ' both branches.
            If keyCanExecute = (tStripItem.Tag.GetType Is GetType(CPMember)) Then
                Try
                    Dim oTmp As CPMember = CType(tStripItem.Tag, CPMember)
                    ' The new entry is built from the clicked CPMember's Parent and the CPMember
                    ' itself.
                    Dim oCPMember As New CPMember(oTmp.Parent, oTmp, True, True)
                    oCPMember.CPMemberOption = CPMember.CPOption.UpToEnd
                    ListViewControl.BeginUpdate()
                    For Each iItem In ListViewControl.Items
                        If ((Not iItem.Tag Is Nothing) AndAlso (iItem.Tag.GetType Is GetType(CPMember))) Then
                            ' Only items tagged exactly as CPMember take part in the match, and
                            ' their ObjectID is compared with the clicked CPMember's.
                            If CType(iItem.Tag, Member).ObjectID.Equals(CType(tStripItem.Tag, CPMember).ObjectID) = True Then
                                bExist = True
                                Exit For
                            End If
                        End If
                    Next
                    If ((bExist = True) AndAlso (iItem IsNot Nothing)) Then
                        BlocCheckedChange = True
                        iItem.Checked = False
                        CType(tStripItem.Tag, CPMember).IsIncluded = False
                        BlocCheckedChange = False
                    End If
                    ' The clicked CPMember becomes the base element of the new UpToEnd entry.
                    oCPMember.MCPBaseElement = oTmp
                    If oCPMember.Heirarchy.DimensionType = DimensionTypeEnum.DimMeasures Then
                        iItem = AddListItem(oCPMember.Caption, oCPMember, 54)
                    Else
                        iItem = AddListItem(oCPMember.Caption, oCPMember, 35)
                    End If
                    RaiseEvent PropertyChanged(Me, PropertyEnum.NothingSpecial, Nothing)
                Catch ex As Exception
                    iItem = Nothing
                    Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                End Try
            End If
        End If
        ' This runs outside the Try blocks, so it also runs after an exception. The Catch then
        ' clears iItem, so no matched or last existing item is selected.
        If iItem IsNot Nothing Then ListViewControl_Selection(iItem.Index)
        ' Runs on every path past the initial guards, including after an exception or when the Tag
        ' type matched neither branch.
        ListViewControl.EndUpdate()
    End Sub

    ''' <summary>
    ''' Adds a "first child" entry for the clicked member. It follows the same check, uncheck, add
    ''' and select order as the up-to-end handler.
    ''' </summary>
    Private Sub FirstChildMenuClicked(ByVal sender As Object, ByVal e As EventArgs)
        Dim iItem As Windows.Forms.ListViewItem
        Dim bExist As Boolean = False
        If sender Is Nothing Then Exit Sub
        If Not sender.GetType Is GetType(Windows.Forms.ToolStripMenuItem) Then Exit Sub
        Dim tStripItem As Windows.Forms.ToolStripMenuItem = CType(sender, Windows.Forms.ToolStripMenuItem)
        If tStripItem Is Nothing Then Exit Sub
        If tStripItem.Tag Is Nothing Then Exit Sub
        Dim keyCanExecute As Boolean = True
        If keyCanExecute = (tStripItem.Tag.GetType Is GetType(Member)) Then
            Try
                ' From a plain Member two CPMembers are built: one marked FirstChild, and one
                ' marked LastChild that becomes its base element.
                Dim oCPMember As New CPMember(CType(tStripItem.Tag, Member), True, True)
                Dim oCPMemberBor As New CPMember(CType(tStripItem.Tag, Member), True, True)
                oCPMemberBor.CPMemberOption = CPMember.CPOption.CPOption_LastChild
                oCPMember.CPMemberOption = CPMember.CPOption.CPOption_FirstChild
                ListViewControl.BeginUpdate()
                oCPMember.MCPBaseElement = oCPMemberBor
                For Each iItem In ListViewControl.Items
                    If ((Not iItem.Tag Is Nothing) AndAlso (iItem.Tag.GetType Is GetType(Member))) Then
                        If CType(iItem.Tag, Member).ObjectID.Equals(CType(tStripItem.Tag, Member).ObjectID) = True Then
                            bExist = True
                            Exit For
                        End If
                    End If
                Next
                If ((bExist = True) AndAlso (iItem IsNot Nothing)) Then
                    BlocCheckedChange = True
                    iItem.Checked = False
                    CType(tStripItem.Tag, Member).IsIncluded = False
                    BlocCheckedChange = False
                End If
                If oCPMember.Heirarchy.DimensionType = DimensionTypeEnum.DimMeasures Then
                    ' Uses 53 for the measures dimension and 34 otherwise, one below the values
                    ' the up-to-end handler passes.
                    iItem = AddListItem(oCPMember.Caption, oCPMember, 53)
                Else
                    iItem = AddListItem(oCPMember.Caption, oCPMember, 34)
                End If
                RaiseEvent PropertyChanged(Me, PropertyEnum.NothingSpecial, Nothing)
            Catch ex As Exception
                iItem = Nothing
                Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            End Try
        Else
            If keyCanExecute = (tStripItem.Tag.GetType Is GetType(CPMember)) Then
                Try
                    Dim oTmp As CPMember = CType(tStripItem.Tag, CPMember)
                    ' For a CPMember Tag, the clicked CPMember itself is the base element. No
                    ' LastChild companion is built.
                    Dim oCPMember As New CPMember(oTmp.Parent, oTmp, True, True)
                    oCPMember.CPMemberOption = CPMember.CPOption.CPOption_FirstChild
                    oCPMember.MCPBaseElement = oTmp
                    ListViewControl.BeginUpdate()
                    For Each iItem In ListViewControl.Items
                        If ((Not iItem.Tag Is Nothing) AndAlso (iItem.Tag.GetType Is GetType(CPMember))) Then
                            ' Unlike the up-to-end CPMember branch, the match compares each
                            ' CPMember tag directly with oTmp's ObjectID.
                            If CType(iItem.Tag, CPMember).ObjectID.Equals(oTmp.ObjectID) = True Then
                                bExist = True
                                Exit For
                            End If
                        End If
                    Next
                    If ((bExist = True) AndAlso (iItem IsNot Nothing)) Then
                        BlocCheckedChange = True
                        iItem.Checked = False
                        CType(tStripItem.Tag, CPMember).IsIncluded = False
                        BlocCheckedChange = False
                    End If
                    If oCPMember.Heirarchy.DimensionType = DimensionTypeEnum.DimMeasures Then
                        iItem = AddListItem(oCPMember.Caption, oCPMember, 53)
                    Else
                        iItem = AddListItem(oCPMember.Caption, oCPMember, 34)
                    End If
                    RaiseEvent PropertyChanged(Me, PropertyEnum.NothingSpecial, Nothing)
                Catch ex As Exception
                    iItem = Nothing
                    Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                End Try
            End If
        End If
        ' iItem is the new entry after a successful add and Nothing after a caught exception.
        If iItem IsNot Nothing Then ListViewControl_Selection(iItem.Index)
        ListViewControl.EndUpdate()
    End Sub

    ''' <summary>
    ''' Adds an "ancestors" entry for the clicked member. It builds the entries the same way as the
    ''' first-child handler but sets the Ancestors option.
    ''' </summary>
    Private Sub AscendansMenuClicked(ByVal sender As Object, ByVal e As EventArgs)
        Dim iItem As Windows.Forms.ListViewItem
        Dim bExist As Boolean = False
        If sender Is Nothing Then Exit Sub
        If Not sender.GetType Is GetType(Windows.Forms.ToolStripMenuItem) Then Exit Sub
        Dim tStripItem As Windows.Forms.ToolStripMenuItem = CType(sender, Windows.Forms.ToolStripMenuItem)
        If tStripItem Is Nothing Then Exit Sub
        If tStripItem.Tag Is Nothing Then Exit Sub
        Dim keyCanExecute As Boolean = True
        If keyCanExecute = (tStripItem.Tag.GetType Is GetType(Member)) Then
            Try
                Dim oCPMember As New CPMember(CType(tStripItem.Tag, Member), True, True)
                Dim oCPMemberBor As New CPMember(CType(tStripItem.Tag, Member), True, True)
                oCPMemberBor.CPMemberOption = CPMember.CPOption.CPOption_LastChild
                ' Like the first-child case, a plain Member gets a LastChild companion as base
                ' element. Only the option on the main entry differs.
                oCPMember.CPMemberOption = CPMember.CPOption.Ancestors
                oCPMember.MCPBaseElement = oCPMemberBor
                ListViewControl.BeginUpdate()
                For Each iItem In ListViewControl.Items
                    If ((Not iItem.Tag Is Nothing) AndAlso (iItem.Tag.GetType Is GetType(Member))) Then
                        If CType(iItem.Tag, Member).ObjectID.Equals(CType(tStripItem.Tag, Member).ObjectID) = True Then
                            bExist = True
                            Exit For
                        End If
                    End If
                Next
                If ((bExist = True) AndAlso (iItem IsNot Nothing)) Then
                    BlocCheckedChange = True
                    iItem.Checked = False
                    CType(tStripItem.Tag, Member).IsIncluded = False
                    BlocCheckedChange = False
                End If
                If oCPMember.Heirarchy.DimensionType = DimensionTypeEnum.DimMeasures Then
                    iItem = AddListItem(oCPMember.Caption, oCPMember, 53)
                Else
                    iItem = AddListItem(oCPMember.Caption, oCPMember, 34)
                End If
                RaiseEvent PropertyChanged(Me, PropertyEnum.NothingSpecial, Nothing)
            Catch ex As Exception
            End Try
        Else
            If keyCanExecute = (tStripItem.Tag.GetType Is GetType(CPMember)) Then
                Try
                    Dim oTmp As CPMember = CType(tStripItem.Tag, CPMember)
                    ' As in the first-child CPMember branch, the new entry is built from the
                    ' clicked CPMember's Parent and takes the clicked CPMember as its base
                    ' element.
                    Dim oCPMember As New CPMember(oTmp.Parent, oTmp, True, True)
                    oCPMember.CPMemberOption = CPMember.CPOption.Ancestors
                    oCPMember.MCPBaseElement = oTmp
                    ListViewControl.BeginUpdate()
                    For Each iItem In ListViewControl.Items
                        If ((Not iItem.Tag Is Nothing) AndAlso (iItem.Tag.GetType Is GetType(CPMember))) Then
                            If CType(iItem.Tag, CPMember).ObjectID.Equals(oTmp.ObjectID) = True Then
                                bExist = True
                                Exit For
                            End If
                        End If
                    Next
                    If ((bExist = True) AndAlso (iItem IsNot Nothing)) Then
                        BlocCheckedChange = True
                        iItem.Checked = False
                        CType(tStripItem.Tag, CPMember).IsIncluded = False
                        BlocCheckedChange = False
                    End If
                    If oCPMember.Heirarchy.DimensionType = DimensionTypeEnum.DimMeasures Then
                        iItem = AddListItem(oCPMember.Caption, oCPMember, 53)
                    Else
                        iItem = AddListItem(oCPMember.Caption, oCPMember, 34)
                    End If
                    RaiseEvent PropertyChanged(Me, PropertyEnum.NothingSpecial, Nothing)
                Catch ex As Exception
                End Try
            End If
        End If
        ' This handler's Catch blocks are empty. After an exception no message appears and iItem
        ' is not cleared, so this line may select whichever item iItem last held before EndUpdate.
        If iItem IsNot Nothing Then ListViewControl_Selection(iItem.Index)
        ListViewControl.EndUpdate()
    End Sub


#End Region

End Class
End Namespace
