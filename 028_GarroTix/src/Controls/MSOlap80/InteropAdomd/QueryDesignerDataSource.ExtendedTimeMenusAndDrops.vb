' Turns OLAP time-dimension members picked from context menus, or members and measures dropped
' onto the designer, into list view items: last-N-period members, parallel-period and
' periods-to-date time members, and plain members or measures. The menu handlers read the Member
' or Level from the clicked ToolStripMenuItem's Tag. They open a modal dialog owned by
' CPParentForm when one is set, and by this control otherwise, then build a CPMember or TimeMember
' from what the dialog returns. The last-N handlers and the drop methods test IsItemPresent before
' calling AddListItem; the menu handlers then raise PropertyChanged for ListViewControl and select
' the new item, or fall back to ListViewSelectItem. PreparePeriodsToDateMenus has to fill a
' submenu before OnPeriodsToDateClickExternal can fire, because that handler expects a Level in
' its own Tag and a Member in its owner item's Tag.
Option Strict Off
Option Explicit On

Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDataSource
    Inherits BaseToolBarListView

#Region "MENU_LastNPeriods"
    ''' <summary>
    ''' Lets the user confirm a format for a time member through one or two period dialogs, then
    ''' adds a LastNLeaves CPMember for it to the list view. Date formats accepted in either dialog
    ''' are written back to the shared DateFormats store.
    ''' </summary>
    Private Sub OneMenuThisLastTimemember(ByVal mymember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)

        Dim MyChildLevel As Integer
        Dim CPFormat As String
        Dim NewFormat As String
        Dim MySuggestedFormatFromMyList As String
        Dim JoinCondition As String
        Dim MemberChildCount As Integer
        Dim MyCPMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember
        Dim MyForm As FormSelectedPeriod_New
        Dim MyForm2 As FormSelectedPeriod_New_1
        Dim OK As Boolean
        Dim MyLag As Integer
        Dim MyLI As ListViewItem
        Dim OkForSure As Boolean
        Dim FmyThisCaption As String = ""
        Dim FmyThisUniqueName As String = ""
        Dim FMyFirstChildLevel As String = ""
        Dim FMyFirstChildCaption As String = ""
        Dim FMyFirstChildUnique As String = ""
        Dim MyPriorMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = Nothing
        Dim Result As Integer = 0
        Dim myNewFormat As String = ""


        ' Everything below runs inside one Try whose Catch is empty, so any failure ends the
        ' method quietly; the Finally disposes whichever dialog is still referenced.
        Try
            'provjeri je li ovo time dimenzija
            If mymember.Dimension.IsTimeDimension = False Then
                Exit Sub
            End If

            OkForSure = False

            MyLag = 2
            ' Both dialogs are created up front and given the shared OdabraniVremenskiIndeks.
            ' MyForm2 is shown only for the cases chosen below, while MyForm is shown on every
            ' path that reaches it.
            MyForm = New FormSelectedPeriod_New
            MyForm2 = New FormSelectedPeriod_New_1
            MyForm.MojIndeks = OdabraniVremenskiIndeks
            MyForm2.MojIndeks = OdabraniVremenskiIndeks

            MyForm.SetButtonIcons()
            MyForm2.SetButtonIcons()

            CPFormat = ""
            NewFormat = ""
            ' CPFormat stays empty when there is no DateFormats store or the store has nothing for
            ' this hierarchy and level; an empty value leaves the dialogs' format boxes blank.
            If Not DateFormats Is Nothing Then
                'provjeri formate
                CPFormat = DateFormats.GetDateFormat(mymember.HierarchyUniqueName, mymember.LevelUniqueName)
            End If
            MySuggestedFormatFromMyList = ""


            FMyFirstChildLevel = ""
            FMyFirstChildCaption = ""
            FMyFirstChildUnique = ""

            MyChildLevel = 0

            JoinCondition = ""

            ' The parent of the member, looked up by its unique name, supplies the prefix used to
            ' choose Result; with no parent, FMyFirstChildUnique stays empty.
            If Not mymember.Cube.FromUniqueNameParent(mymember.UniqueName) Is Nothing Then
                MyPriorMember = mymember.Cube.FromUniqueNameParent(mymember.UniqueName)

                JoinCondition = MyPriorMember.UniqueName
                FmyThisCaption = MyPriorMember.Caption
                FMyFirstChildUnique = JoinCondition
            End If


            ' Result decides whether MyForm2 is shown. 1 means the unique name starts with the
            ' hierarchy's non-empty AllMember string; otherwise it is 3 when the name starts with
            ' the parent's unique name. StartsWith("") is True, so a member with no parent also
            ' gets 3, and 0 arises only when a parent exists and the name does not start with it.
            ' Example: parent "[Time].[2020]" and member "[Time].[2020].[Q1]", with no matching
            ' AllMember prefix, give 3.
            Result = 0

            If mymember.Heirarchy.AllMember Is Nothing = False AndAlso mymember.Heirarchy.AllMember <> "" AndAlso mymember.UniqueName.StartsWith(mymember.Heirarchy.AllMember) Then
                Result = 1
            ElseIf mymember.Heirarchy.IsAttributeHierarchy AndAlso mymember.Heirarchy.AllMember Is Nothing = False AndAlso mymember.Heirarchy.AllMember <> "" AndAlso mymember.UniqueName.StartsWith(mymember.Heirarchy.AllMember) Then
                Result = 2
            Else
                If mymember.UniqueName.StartsWith(FMyFirstChildUnique) Then
                    Result = 3
                Else
                    Result = 0
                End If

            End If

            ' Result 0 skips MyForm2 entirely; every other value shows it before MyForm.
            Select Case Result

                Case 0


                Case Else
                    MyForm2.MemberCaption.Text = mymember.Caption
                    MyForm2.ImageList16 = Me.ImageList16
                    MyForm2.ImageList16Olap = Me.ImageList16Olap

                    MyForm2.TextBoxFormat.Text = ""
                    MyForm2.MyMember = mymember


                    ' MojFormat is seeded with the caption; a stored CPFormat, when present, fills
                    ' the format box and clears the suggested one.
                    MyForm2.MojFormat = mymember.Caption
                    If String.IsNullOrEmpty(CPFormat) = False Then
                        NewFormat = CPFormat
                        MyForm2.TextBoxFormat.Text = CPFormat
                        MyForm2.TextBoxSuggestedFormat.Text = ""
                    End If

                    MyForm2.MojLevelName = Me.MyPomak
                    ' When CPParentForm is set it owns the dialog so the dialog stays over the
                    ' hosting form; afterwards the owner is brought back to the front.
                    If Not Me.CPParentForm Is Nothing Then
                        MyForm2.ShowDialog(Me.CPParentForm)
                        MyForm2.SendToBack()
                        Me.CPParentForm.BringToFront()
                    Else
                        MyForm2.ShowDialog(Me)
                        MyForm2.SendToBack()
                        Me.BringToFront()
                    End If

                    ' Any result other than Cancel counts as acceptance: OK is set, VremenskiPomak
                    ' reads the dialog, and a non-empty trimmed format is stored and saved for
                    ' this hierarchy and level. OdabraniVremenskiIndeks becomes 6 on both
                    ' branches.
                    If MyForm2.DialogResult <> DialogResult.Cancel Then
                        myNewFormat = MyForm2.TextBoxFormat.Text.Trim
                        OK = True


                        VremenskiPomak(MyForm2)
                        OdabraniVremenskiIndeks = 6
                        If String.IsNullOrEmpty(myNewFormat) = False AndAlso Not DateFormats Is Nothing Then
                            DateFormats.AddFormat(mymember.HierarchyUniqueName, mymember.LevelUniqueName, myNewFormat)
                            DateFormats.Save()
                        End If
                    Else
                        OdabraniVremenskiIndeks = 6
                    End If

            End Select

            ' MyForm is filled the same way as MyForm2, and also gets the member, level and
            ' hierarchy unique names.
            MyForm.MemberCaption.Text = mymember.Caption
            MyForm.MojFormat = mymember.Caption
            MyForm.ImageList16 = Me.ImageList16
            MyForm.ImageList16Olap = Me.ImageList16Olap

            MyForm.TextBoxFormat.Text = ""

            MyForm.MyMember = mymember

            MyForm.TextBoxMemberUniqueName.Text = mymember.UniqueName
            MyForm.TextBoxLevelUniqueName.Text = mymember.LevelUniqueName
            MyForm.TextBoxHierarchyUniqueName.Text = mymember.HierarchyUniqueName

            MyForm.MojLevelName = MyPomak

            If String.IsNullOrEmpty(CPFormat) = False Then
                NewFormat = CPFormat
                MyForm.TextBoxFormat.Text = CPFormat
                MyForm.TextBoxSuggestedFormat.Text = ""
            End If


            If Not Me.CPParentForm Is Nothing Then
                MyForm.ShowDialog(Me.CPParentForm)
                MyForm.SendToBack()
                Me.CPParentForm.BringToFront()
            Else
                MyForm.ShowDialog(Me)
                MyForm.SendToBack()
                Me.BringToFront()
            End If

            ' Acceptance here repeats the MyForm2 handling, so when both dialogs are accepted
            ' VremenskiPomak runs twice and the format from MyForm is the one saved last.
            If MyForm.DialogResult <> DialogResult.Cancel Then
                myNewFormat = MyForm.TextBoxFormat.Text.Trim
                OK = True


                VremenskiPomak(MyForm)
                OdabraniVremenskiIndeks = 6
                If String.IsNullOrEmpty(myNewFormat) = False AndAlso Not DateFormats Is Nothing Then
                    DateFormats.AddFormat(mymember.HierarchyUniqueName, mymember.LevelUniqueName, myNewFormat)
                    DateFormats.Save()
                End If
            Else
                OdabraniVremenskiIndeks = 6
            End If

            ' The forms are closed, disposed and set to Nothing, so on this path the Finally block
            ' finds nothing left to dispose.
            MyForm.Close()
            MyForm.Dispose()
            MyForm = Nothing
            MyForm2.Close()
            MyForm2.Dispose()
            MyForm2 = Nothing

            ' MyLag is set to zero here, so the CPMember built below carries Lag 0 whatever the
            ' dialogs returned. OK is True if either dialog was accepted; if every dialog shown
            ' was cancelled, nothing is added.
            MyLag = 0
            If OK = False Then Exit Sub


            ' MyF, the field then stored as the member's MojFormat, first goes through
            ' InsertBackSlash with the '|' character.
            MyF = InsertBackSlash(MyF, "|"c)


            MyCPMember = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember(mymember, True, True)
            MyCPMember.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.LastNLeaves
            MyCPMember.Lag = MyLag
            MyCPMember.MojFormat = MyF
            MyCPMember.MojPomak = MyPomak
            OK = True
            ' An empty unique name skips the duplicate check; a non-empty name that is already in
            ' the list ends the method without adding anything.
            Dim NewUniqueName As String = ""
            NewUniqueName = MyCPMember.UniqueName
            If NewUniqueName <> "" Then
                If IsItemPresent("", NewUniqueName) Then Exit Sub
            End If
            If OK = True Then
            End If

            If False Then
                Try
                    Dim parentlevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = MyCPMember.Parent.Level
                    Dim parentmember As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member(parentlevel)
                    parentmember.UniqueName = MyCPMember.UniqueName
                    parentmember.Caption = MyCPMember.Caption
                    parentmember.Name = MyCPMember.Name
                    Dim mytimemember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember(parentmember, MyCPMember)

                    mytimemember.Caption = parentmember.Caption
                    Dim jointo As String = ""
                    MyLI = AddListItem(mytimemember.Caption, mytimemember, GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.MemberPeriodsAccumulatedIcon)
                Catch Fe As Exception
                End Try
                Exit Sub
            End If

            ' A member whose hierarchy has the Measure dimension type gets the extended last-N
            ' icon; any other member gets the plain last-N-periods icon.
            If MyCPMember.Heirarchy.DimensionType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.DimensionTypeEnum.Measure Then
                MyLI = AddListItem(MyCPMember.Caption, MyCPMember, GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.MemberLastNPeriodsExtended)
            Else
                MyLI = AddListItem(MyCPMember.Caption, MyCPMember, GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.LastNPeriodsIcon)
            End If

            ' After the add, the list is refreshed and PropertyChanged is raised. The new item is
            ' selected when AddListItem returned one with IndentCount above -1; otherwise
            ' ListViewSelectItem decides the selection.
            Me.ListViewControl.Refresh()
            RaiseEvent PropertyChanged(Me, PropertyEnum.ListViewControl, Nothing)
            If Not MyLI Is Nothing AndAlso MyLI.IndentCount > -1 Then
                ListViewControl_Selection(MyLI.Index)
            Else
                ListViewSelectItem()
            End If

        Catch Ex As Exception
        Finally
            ' On the normal path both variables are already Nothing, so these lines only dispose
            ' dialogs left open when an exception broke off the flow.
            If Not MyForm Is Nothing Then MyForm.Dispose()
            If Not MyForm2 Is Nothing Then MyForm2.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Adds a last-N-periods member with a lag chosen in FormSelectLag. The GetType
    ''' comparisons are exact, so a sender or Tag of a derived type is ignored.
    ''' </summary>
    Private Sub OnMenuLastPeriodsExtended(ByVal MySender As Object, ByVal e As System.EventArgs)
        Dim myform As FormSelectLag
        Dim MyCPMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember
        Dim OK As Boolean
        Dim myLag As Integer
        Dim myListViewItem As ListViewItem
        Dim myMenu As System.Windows.Forms.ToolStripMenuItem
        Dim Member As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
        ' These guards run before the Try and exit silently, so a menu item without a Member Tag
        ' does nothing, and the later cast to Member cannot fail on its type.
        If MySender Is Nothing Then Exit Sub
        If MySender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) = False Then Exit Sub
        myMenu = CType(MySender, System.Windows.Forms.ToolStripMenuItem)
        If myMenu Is Nothing Then Exit Sub
        If myMenu.Tag Is Nothing Then Exit Sub
        If myMenu.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) = False Then Exit Sub
        Try


            Member = CType(myMenu.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)

            'provjeri je ovo time member!!
            If Member.Dimension.IsTimeDimension = False Then
                Exit Sub
            End If

            OK = False
            myform = New FormSelectLag("", "")
            myform.ImageList16 = Me.ImageList16
            myform.ImageList16Olap = Me.ImageList16Olap

            myform.SetButtonIcons()


            If Not Me.CPParentForm Is Nothing Then
                myform.ShowDialog(Me.CPParentForm)
                myform.SendToBack()
                Me.CPParentForm.BringToFront()
            Else
                myform.ShowDialog(Me)
                myform.SendToBack()
                Me.BringToFront()
            End If

            ' Only DialogOk counts as acceptance here, not DialogResult; the chosen lag is the
            ' dialog's Index.
            If myform.DialogOk = True Then
                OK = True
                myLag = myform.Index
            End If

            myform.Close()
            myform.Dispose()
            myform = Nothing
            If OK = False Then Exit Sub


            ' A lag of 0 is treated like a cancel and adds nothing; for example, Index 3 yields a
            ' LastNLeaves member with Lag 3.
            If myLag = 0 Then Exit Sub


            MyCPMember = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember(Member, True, True)
            MyCPMember.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.LastNLeaves
            MyCPMember.Lag = myLag
            OK = True
            ' An empty unique name skips the duplicate test; a name already listed ends the
            ' handler without adding.
            If MyCPMember.UniqueName <> "" Then
                If IsItemPresent("", MyCPMember.UniqueName) Then Exit Sub
            End If
            myListViewItem = AddListItem(MyCPMember.Caption, MyCPMember, GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.LastNPeriodsIcon)
            Me.ListViewControl.Refresh()
            RaiseEvent PropertyChanged(Me, PropertyEnum.ListViewControl, Nothing)
            If Not myListViewItem Is Nothing AndAlso myListViewItem.IndentCount > -1 Then
                ListViewControl_Selection(myListViewItem.Index)
            Else
                ListViewSelectItem()
            End If
        Catch Fe As Exception

        End Try
    End Sub
#End Region


#Region "MENU_ParallelPeriod"
    ''' <summary>
    ''' Adds a TimeMember carrying the parallel periods picked in FormParallelPeriod for the
    ''' time-dimension member held in the menu's Tag, and does nothing for members of other
    ''' dimensions. There is no Try block, so exceptions from the dialog or from AddListItem reach
    ''' the caller.
    ''' </summary>
    Private Sub OnMenuParallelPeriodExtended(ByVal MySender As Object, ByVal e As System.EventArgs)
        Dim Member As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
        Dim menu As System.Windows.Forms.ToolStripMenuItem
        Dim mycpparallel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPParallelPeriods
        Dim myform As FormParallelPeriod
        Dim OK As Boolean
        Dim myicon As Integer
        Dim myitem As ListViewItem
        Dim cptimemember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember
        If MySender Is Nothing Then Exit Sub
        If MySender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) = False Then Exit Sub
        menu = CType(MySender, System.Windows.Forms.ToolStripMenuItem)
        If menu Is Nothing Then Exit Sub
        If menu.Tag Is Nothing Then Exit Sub
        If menu.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) = False Then Exit Sub

        Member = CType(menu.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
        If Member.Dimension.IsTimeDimension = True Then
            OK = False
            mycpparallel = Nothing
            myform = New FormParallelPeriod(Member)

            myform.ImageList16 = Me.ImageList16
            myform.ImageList16Olap = Me.ImageList16Olap

            myform.SetButtonIcons()


            If Not Me.CPParentForm Is Nothing Then
                myform.ShowDialog(Me.CPParentForm)
                myform.SendToBack()
                Me.CPParentForm.BringToFront()
            Else
                myform.ShowDialog(Me)
                myform.SendToBack()
                Me.BringToFront()
            End If

            ' Only DialogOk counts as acceptance; the periods come from the dialog's
            ' CPParallelPeriods property, read before the form is disposed.
            If myform.DialogOk = True Then
                OK = True
                mycpparallel = myform.CPParallelPeriods
            End If

            myform.Close()
            myform.Dispose()
            myform = Nothing
            If OK = False Then Exit Sub


            ' Nothing is added unless the dialog returned at least one parallel period and the
            ' list view currently has a selected item; no duplicate check is made on this path.
            If mycpparallel Is Nothing = False AndAlso mycpparallel.Count > 0 AndAlso Me.ListViewControl.SelectedItems.Count > 0 Then
                cptimemember = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember(Member)
                cptimemember.CPParallelPeriods = mycpparallel
                myicon = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.MemberParallelPeriodIcon
                ' The guard above already requires Count > 0, so the extended parallel-period icon
                ' is the one used.
                If cptimemember.CPParallelPeriods.Count > 0 Then
                    myicon = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.MemberParallelPeriodIcon_Extended
                End If
                ' The item text is the source member's MemberCaption; the TimeMember itself is
                ' stored as the item's object.
                myitem = AddListItem(Member.MemberCaption, cptimemember, myicon)
                RaiseEvent PropertyChanged(Me, PropertyEnum.ListViewControl, Nothing)
                If Not myitem Is Nothing AndAlso myitem.IndentCount > -1 Then
                    ListViewControl_Selection(myitem.Index)
                Else
                    ListViewSelectItem()
                End If

            End If

        End If

    End Sub
#End Region

#Region "PERIODS_TO_DATE_MENU"
    ''' <summary>
    ''' Handles a level entry built by PreparePeriodsToDateMenus. The clicked item's Tag must be
    ''' exactly a Level and its owner item's Tag exactly a Member, or the handler exits silently. It
    ''' wraps one CPPeriodsToDate for that member and level in a new TimeMember and adds it without
    ''' a duplicate check.
    ''' </summary>
    Private Sub OnPeriodsToDateClickExternal(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mytils As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPPeriodsToDate
        Dim member As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
        Dim level As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
        Dim MyIcon As Integer
        Dim myItem As ListViewItem
        Dim mymenu As System.Windows.Forms.ToolStripMenuItem
        Dim cptimemember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember
        If sender Is Nothing Then Exit Sub
        If sender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) = False Then Exit Sub
        mymenu = CType(sender, System.Windows.Forms.ToolStripMenuItem)
        If mymenu Is Nothing Then Exit Sub
        If mymenu.Tag Is Nothing Then Exit Sub
        If mymenu.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level) = False Then Exit Sub
        If mymenu.OwnerItem Is Nothing Then Exit Sub
        If mymenu.OwnerItem.Tag Is Nothing Then Exit Sub
        If mymenu.OwnerItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) = False Then Exit Sub
        level = CType(mymenu.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
        member = CType(mymenu.OwnerItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
        mytils = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPPeriodsToDate(member, level)

        cptimemember = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember(member)

        cptimemember.CPPeriodsToDates.Add(mytils)

        MyIcon = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.MemberPeriodsToDate
        ' Count is read after the Add above, so the extended icon is chosen whenever the
        ' collection recorded that entry.
        If cptimemember.CPPeriodsToDates.Count > 0 Then
            MyIcon = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.MemberPeriodsToDate_Extended
        End If

        myItem = AddListItem(member.MemberCaption, cptimemember, MyIcon)
        RaiseEvent PropertyChanged(Me, PropertyEnum.ListViewControl, Nothing)
        If Not myItem Is Nothing AndAlso myItem.IndentCount > -1 Then
            ListViewControl_Selection(myItem.Index)
        Else
            ListViewSelectItem()
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds MyParentMenu's drop-down with one entry per level of the hierarchy, each tagged
    ''' with its Level and wired to OnPeriodsToDateClickExternal. The parent menu's own Tag must
    ''' already hold the Member, because this method does not set it.
    ''' </summary>
    Private Sub PreparePeriodsToDateMenus(ByRef MyHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy, ByRef MyParentMenu As System.Windows.Forms.ToolStripMenuItem)
        Dim ItemMenu As System.Windows.Forms.ToolStripMenuItem
        ' The drop-down is cleared before the guards, so a null hierarchy, or one with no levels,
        ' leaves an empty submenu instead of levels from an earlier call.
        MyParentMenu.DropDownItems.Clear()
        If MyHeirarchy Is Nothing Then Exit Sub
        If MyHeirarchy.Levels Is Nothing Then Exit Sub
        If MyHeirarchy.Levels.Count <= 0 Then Exit Sub
        Dim MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
        For Each MyLevel In MyHeirarchy.Levels
            ' Each entry's image is the ImageList16Olap image at the index
            ' IconHelper.GetLevelIconIndex gives for the level's Depth.
            ItemMenu = New System.Windows.Forms.ToolStripMenuItem(MyLevel.Caption, Me.ImageList16Olap.Images(IconHelper.GetLevelIconIndex(MyLevel.Depth)), AddressOf OnPeriodsToDateClickExternal)
            ItemMenu.Tag = MyLevel
            MyParentMenu.DropDownItems.Add(ItemMenu)
        Next
    End Sub
#End Region

#Region "DIMENSION_DROP"
    ''' <summary>
    ''' Adds each Member in MyArrayList to the list view, using the calculated-member icon for
    ''' calculated members; elements whose runtime type is not exactly Member are skipped. Null or
    ''' empty input exits before BeginUpdate. With MyFireEvent False, no PropertyChanged is raised.
    ''' </summary>
    Friend Sub DropDimensionMembersOnListView(ByVal MyArrayList As ArrayList, Optional ByVal MyFireEvent As Boolean = True)
        Dim MyMember As System.Collections.IEnumerator
        Dim fMemberPresent As Boolean
        Dim iIcon As GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16
        Dim Item As ListViewItem
        If MyArrayList Is Nothing Then Exit Sub
        If MyArrayList.Count <= 0 Then Exit Sub
        MyMember = MyArrayList.GetEnumerator
        ' BeginUpdate suspends repainting until the matching EndUpdate after the loops.
        Me.ListViewControl.BeginUpdate()
        ' When the list already has items, each member is first tested with IsItemPresent. When
        ' the list starts empty that test is skipped, so a member repeated within MyArrayList is
        ' passed to AddListItem each time.
        If Me.ListViewControl.Items.Count > 0 Then
            Do While MyMember.MoveNext
                fMemberPresent = False
                If MyMember.Current.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) Then
                    fMemberPresent = IsItemPresent(CType(MyMember.Current, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member))
                    If fMemberPresent = False Then
                        If CType(MyMember.Current, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).IsCalculatedMember = True Then
                            iIcon = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.CalculatedMember
                        Else
                            iIcon = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.Member
                        End If
                        Item = New ListViewItem
                        Item.ImageIndex = iIcon
                        Item.Text = (CType(MyMember.Current, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)).MemberCaption
                        Me.AddListItem(Item, MyMember.Current)
                    End If
                End If
            Loop
        Else
            Do While MyMember.MoveNext
                If MyMember.Current.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) Then
                    If CType(MyMember.Current, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).IsCalculatedMember = True Then
                        iIcon = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.CalculatedMember
                    Else
                        iIcon = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.Member
                    End If
                    Item = New ListViewItem
                    Item.ImageIndex = iIcon
                    Item.Text = (CType(MyMember.Current, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)).MemberCaption
                    Me.AddListItem(Item, MyMember.Current)
                End If
            Loop
        End If

        Me.ListViewControl.EndUpdate()

        If MyFireEvent = True Then
            RaiseEvent PropertyChanged(Me, PropertyEnum.ListViewControl, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Adds each measure from the CPMeasures collection with a measure or calculated-measure icon,
    ''' and does nothing unless this control's DataType is MeasureData. For Each takes every element
    ''' as a Measure, and MyFireEvent False suppresses PropertyChanged.
    ''' </summary>
    Friend Sub DropDimensionMeasuresOnListView(ByVal MyArrayList As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasures, Optional ByVal MyFireEvent As Boolean = True)
        Dim iIcon As GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16
        Dim Item As ListViewItem
        Dim MyMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
        Dim fMemberPresent As Boolean

        If MyArrayList Is Nothing Then Exit Sub
        If MyArrayList.Count <= 0 Then Exit Sub
        If Me.DataType <> DataTypeEnum.MeasureData Then Exit Sub

        Me.ListViewControl.BeginUpdate()

        ' As with members, the IsItemPresent test applies only when the list already has items; an
        ' empty list takes every measure in the collection, repeats included.
        If Me.ListViewControl.Items.Count > 0 Then
            For Each MyMeasure In MyArrayList
                fMemberPresent = False
                fMemberPresent = IsItemPresent(MyMeasure)
                If fMemberPresent = False Then
                    If MyMeasure.IsCalculatedMember = True Then
                        iIcon = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.MeasureCalculated
                    Else
                        iIcon = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.Measure
                    End If
                    Item = New ListViewItem
                    Item.ImageIndex = iIcon
                    Item.Text = MyMeasure.MemberCaption
                    Me.AddListItem(Item, MyMeasure)
                End If
            Next
        Else
            For Each MyMeasure In MyArrayList
                If MyMeasure.IsCalculatedMember = True Then
                    iIcon = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.MeasureCalculated
                Else
                    iIcon = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.Measure
                End If
                Item = New ListViewItem
                Item.ImageIndex = iIcon
                Item.Text = MyMeasure.MemberCaption
                Me.AddListItem(Item, MyMeasure)
            Next
        End If

        Me.ListViewControl.EndUpdate()
        If MyFireEvent = True Then
            RaiseEvent PropertyChanged(Me, PropertyEnum.ListViewControl, Nothing)
        End If
    End Sub
#End Region

End Class
End Namespace
