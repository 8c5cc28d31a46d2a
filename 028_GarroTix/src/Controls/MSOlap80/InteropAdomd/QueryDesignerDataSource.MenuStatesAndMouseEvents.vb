' Manages the data source list view's right-click popup menu and its mouse behaviour. The
' aggregate, create-member, create-set and time-function entries are built lazily the first time
' they are needed and appended to the end of PopupMenu. Each later call only resets whether the
' entry is visible, enabled and checked. The time-function submenu fields are all created together
' in PrepareTimeMenus, so that method must run before PreparePeriodsToDateMenus or the
' enable/disable helpers. Mouse moves show a tooltip taken from the Tag of the item under the
' cursor, and a right-button release opens the popup. The rest are small lookups: parent-form
' flags, a cached version string, parallel-period detection and a depth-to-icon map.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDataSource
    Inherits BaseToolBarListView


#Region "QueryDesignerDataSourceControlBinding"

    ''' <summary>
    ''' Creates the separator and the aggregate item only on the first call, so repeated calls never
    ''' add duplicates. The item's position in the popup depends on which Enable method ran first.
    ''' </summary>
    Private Sub MenuAggregateEnable()


        If MenuAggregate_Sep Is Nothing Then
            MenuAggregate_Sep = New ToolStripSeparator
            PopupMenu.Items.Add(MenuAggregate_Sep)
        End If

        If MenuAggregate Is Nothing Then

            MenuAggregate = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.POPUP_MENU_AGGREGATE, ImageList16Olap.Images(57))
            PopupMenu.Items.Add(MenuAggregate)
        End If
        ' Runs on every call, so an entry that was hidden, disabled or checked earlier becomes
        ' usable and unchecked again.
        MenuAggregate_Sep.Visible = True
        MenuAggregate.Visible = True
        MenuAggregate.Enabled = True
        MenuAggregate.Checked = False
    End Sub


    ''' <summary>
    ''' Uses the same lazy-create-then-reset pattern as the aggregate entry, but without an image.
    ''' Any exception is swallowed, so a failure here leaves the menu as it was without reaching the
    ''' caller.
    ''' </summary>
    Private Sub MenuCreateEnable()

        Try

            If MenuCreate_Sep Is Nothing Then
                MenuCreate_Sep = New ToolStripSeparator
                PopupMenu.Items.Add(MenuCreate_Sep)
            End If

            If MenuCreate Is Nothing Then

                MenuCreate = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0045_CREATE_MEMBER, Nothing)
                PopupMenu.Items.Add(MenuCreate)
            End If
            MenuCreate_Sep.Visible = True
            MenuCreate.Visible = True
            MenuCreate.Enabled = True
            MenuCreate.Checked = False

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Repeats the create-and-reset pattern for the create-set entry, with its own separator and a
    ''' Try block that swallows errors.
    ''' </summary>
    Private Sub MenuCreateSetEnable()
        Try
            If MenuCreateSet1_Sep Is Nothing Then
                MenuCreateSet1_Sep = New ToolStripSeparator
                PopupMenu.Items.Add(MenuCreateSet1_Sep)
            End If

            If MenuCreateSet1 Is Nothing Then

                MenuCreateSet1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0045_CREATE_Set, Nothing)
                PopupMenu.Items.Add(MenuCreateSet1)
            End If
            MenuCreateSet1_Sep.Visible = True
            MenuCreateSet1.Visible = True
            MenuCreateSet1.Enabled = True
            MenuCreateSet1.Checked = False

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Disables the eleven date shortcut entries, Today through DateCalculate. ParallelPeriod,
    ''' PeriodToDate and LastPeriods are left as they are. Checking only the parent field is enough
    ''' because PrepareTimeMenus creates the parent and all its children in one pass.
    ''' </summary>
    Private Sub TimeFunctionsAllMenuIsFalse()

        If Not MenuTimeFunction Is Nothing Then
            MenuTimeFunction_Today.Enabled = False
            MenuTimeFunction_Yesterday.Enabled = False
            MenuTimeFunction_LastWeek.Enabled = False
            MenuTimeFunction_LastMonth.Enabled = False
            MenuTimeFunction_LastQuarter.Enabled = False
            MenuTimeFunction_LastYear.Enabled = False
            MenuTimeFunction_ThisWeek.Enabled = False
            MenuTimeFunction_ThisMonth.Enabled = False
            MenuTimeFunction_ThisQuarter.Enabled = False
            MenuTimeFunction_ThisYear.Enabled = False
            MenuTimeFunction_DateCalculate.Enabled = False

        End If
    End Sub
    ''' <summary>
    ''' Mirror of TimeFunctionsAllMenuIsFalse; it enables the same eleven entries and leaves the
    ''' same three function entries alone.
    ''' </summary>
    Private Sub TimeFunctionsAllMenuIsTrue()

        If Not MenuTimeFunction Is Nothing Then
            MenuTimeFunction_Today.Enabled = True
            MenuTimeFunction_Yesterday.Enabled = True
            MenuTimeFunction_LastWeek.Enabled = True
            MenuTimeFunction_LastMonth.Enabled = True
            MenuTimeFunction_LastQuarter.Enabled = True
            MenuTimeFunction_LastYear.Enabled = True
            MenuTimeFunction_ThisWeek.Enabled = True
            MenuTimeFunction_ThisMonth.Enabled = True
            MenuTimeFunction_ThisQuarter.Enabled = True
            MenuTimeFunction_ThisYear.Enabled = True
            MenuTimeFunction_DateCalculate.Enabled = True

        End If
    End Sub

    ''' <summary>
    ''' Builds the time-function submenu only once. The layout is: the three function items, a
    ''' separator, five current/previous pairs, another separator, then DateCalculate. The whole
    ''' submenu goes at the end of the popup after its own separator. Unlike the other entries,
    ''' later calls reset nothing.
    ''' </summary>
    Private Sub PrepareTimeMenus()

        If MenuTimeFunction Is Nothing Then

            MenuTimeFunction = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.POPUP_MENU_TIME_FUNCTIONS)

            MenuTimeFunction_ParallelPeriod = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0015_PARALEL_PERIOD)
            MenuTimeFunction_PeriodToDate = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0015_PERIOD_TO_DATE)
            MenuTimeFunction_LastPeriods = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0015_LAST_PERIOD)

            MenuTimeFunction_Today = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0015_TODAY)
            ' The five leading spaces indent each "previous" entry under the "current" entry it is
            ' paired with, such as Yesterday under Today.
            MenuTimeFunction_Yesterday = New ToolStripMenuItem("     " & My.Resources.CubePlayerLocalization.Z0015_YESTERDAY)

            MenuTimeFunction_ThisWeek = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0017_THIS_WEEK)
            MenuTimeFunction_LastWeek = New ToolStripMenuItem("     " & My.Resources.CubePlayerLocalization.Z0015_LAST_WEEK)

            MenuTimeFunction_ThisMonth = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0017_THIS_MONTH)
            MenuTimeFunction_LastMonth = New ToolStripMenuItem("     " & My.Resources.CubePlayerLocalization.Z0015_LAST_MONTH)

            MenuTimeFunction_ThisQuarter = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0017_THIS_QUARTER)
            MenuTimeFunction_LastQuarter = New ToolStripMenuItem("     " & My.Resources.CubePlayerLocalization.Z0015_LAST_Quarter)

            MenuTimeFunction_ThisYear = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0017_THIS_YEAR)
            MenuTimeFunction_LastYear = New ToolStripMenuItem("     " & My.Resources.CubePlayerLocalization.Z0015_LAST_YEAR)

            MenuTimeFunction_DateCalculate = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0015_DATE_CALCULATE)

            MenuTimeFunction.DropDownItems.Add(MenuTimeFunction_ParallelPeriod)
            MenuTimeFunction.DropDownItems.Add(MenuTimeFunction_PeriodToDate)
            MenuTimeFunction.DropDownItems.Add(MenuTimeFunction_LastPeriods)

            MenuTimeFunction.DropDownItems.Add(New ToolStripSeparator)

            MenuTimeFunction.DropDownItems.Add(MenuTimeFunction_Today)
            MenuTimeFunction.DropDownItems.Add(MenuTimeFunction_Yesterday)
            MenuTimeFunction.DropDownItems.Add(MenuTimeFunction_ThisWeek)
            MenuTimeFunction.DropDownItems.Add(MenuTimeFunction_LastWeek)
            MenuTimeFunction.DropDownItems.Add(MenuTimeFunction_ThisMonth)
            MenuTimeFunction.DropDownItems.Add(MenuTimeFunction_LastMonth)
            MenuTimeFunction.DropDownItems.Add(MenuTimeFunction_ThisQuarter)
            MenuTimeFunction.DropDownItems.Add(MenuTimeFunction_LastQuarter)
            MenuTimeFunction.DropDownItems.Add(MenuTimeFunction_ThisYear)
            MenuTimeFunction.DropDownItems.Add(MenuTimeFunction_LastYear)

            MenuTimeFunction.DropDownItems.Add(New ToolStripSeparator)

            MenuTimeFunction.DropDownItems.Add(MenuTimeFunction_DateCalculate)

            MenuTimeFunction_Sep = New ToolStripSeparator
            PopupMenu.Items.Add(MenuTimeFunction_Sep)

            PopupMenu.Items.Add(MenuTimeFunction)

        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the period-to-date submenu with one item per level of the given hierarchy. The
    ''' submenu is cleared before the null and empty checks, so a missing hierarchy or one with no
    ''' levels leaves it empty rather than stale. Both ByRef parameters are only read.
    ''' </summary>
    Private Sub PreparePeriodsToDateMenus(ByRef MyHeirarchy As Heirarchy, Optional ByRef MyCPPeriodsToDates As CPPeriodsToDates = Nothing, Optional ByVal MyCheck As Boolean = False)

        Dim CPLevel As Level
        Dim IconOlap As OlapIcons16
        Dim MenuDate As ToolStripMenuItem

        MenuTimeFunction_PeriodToDate.DropDownItems.Clear()

        If MyHeirarchy Is Nothing Then Exit Sub
        If MyHeirarchy.Levels Is Nothing Then Exit Sub
        If MyHeirarchy.Levels.Count <= 0 Then Exit Sub

        '''Scan
        For Each CPLevel In MyHeirarchy.Levels
            ' Depths 0 to 15 get the icon of the same number; any other depth, including a
            ' negative one, gets Level16. ReturnLevelIcon maps out-of-range depths differently:
            ' depth 17 gives Level16 here but Level0 there.
            Select Case CPLevel.Depth
                Case 0
                    IconOlap = OlapIcons16.Level0
                Case 1
                    IconOlap = OlapIcons16.Level1
                Case 2
                    IconOlap = OlapIcons16.Level2
                Case 3
                    IconOlap = OlapIcons16.Level3
                Case 4
                    IconOlap = OlapIcons16.Level4
                Case 5
                    IconOlap = OlapIcons16.Level5
                Case 6
                    IconOlap = OlapIcons16.Level6
                Case 7
                    IconOlap = OlapIcons16.Level7
                Case 8
                    IconOlap = OlapIcons16.Level8
                Case 9
                    IconOlap = OlapIcons16.Level9
                Case 10
                    IconOlap = OlapIcons16.Level10
                Case 11
                    IconOlap = OlapIcons16.Level11
                Case 12
                    IconOlap = OlapIcons16.Level12
                Case 13
                    IconOlap = OlapIcons16.Level13
                Case 14
                    IconOlap = OlapIcons16.Level14
                Case 15
                    IconOlap = OlapIcons16.Level15
                Case Else
                    IconOlap = OlapIcons16.Level16
            End Select
            ' The Level is stored in Tag, and clicks go to OnPeriodsToDateClick.
            MenuDate = New ToolStripMenuItem(CPLevel.Caption, ImageList16Olap.Images(IconOlap), AddressOf OnPeriodsToDateClick)
            MenuDate.Tag = CPLevel

            ' With MyCheck set, an item is enabled and checked only when MyCPPeriodsToDates holds
            ' an entry under that level's UniqueName. Every other item stays disabled. Example:
            ' for levels Year, Quarter and Month with an entry only for Quarter, only Quarter is
            ' clickable and ticked. Without MyCheck, every item is enabled and none is checked.
            If MyCheck Then
                MenuDate.Enabled = False
                ' AndAlso stops at a null or empty collection before it is indexed by UniqueName.
                If Not MyCPPeriodsToDates Is Nothing AndAlso MyCPPeriodsToDates.Count > 0 AndAlso Not MyCPPeriodsToDates(CPLevel.UniqueName) Is Nothing Then
                    MenuDate.Enabled = True
                    MenuDate.Checked = True
                End If
            Else
                MenuDate.Enabled = True
            End If

            MenuTimeFunction_PeriodToDate.DropDownItems.Add(MenuDate)
        Next CPLevel
    End Sub


#End Region

#Region "QueryDesignerDataSourceMouseManagement"
    ''' ******************************************************************
    ''' <summary>
    ''' Tooltips
    ''' </summary>
    Protected Overrides Sub OnListViewMouseEnter(ByVal sender As Object, ByVal e As EventArgs)

    End Sub
    ''' <summary>
    ''' Left empty, so hovering does nothing beyond what the tooltip handling in mouse move does.
    ''' </summary>
    Protected Overrides Sub OnListViewMouseHover(ByVal sender As Object, ByVal e As EventArgs)

    End Sub
    ''' <summary>
    ''' Left empty; the tooltip text is instead cleared when a move finds nothing under the cursor,
    ''' or on mouse up.
    ''' </summary>
    Protected Overrides Sub OnListViewMouseLeave(ByVal sender As Object, ByVal e As EventArgs)

    End Sub
    ''' <summary>
    ''' Shows the ShortTooltip of the object stored in the Tag of the list item under the cursor. It
    ''' clears the text when there is no item or no Tag.
    ''' </summary>
    Protected Overrides Sub OnListViewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Dim LVI As ListViewItem
        Dim MyTooltip As String
        Dim MyMember As String
        Dim MyBool As Boolean

        ' The tooltip object is created on the first move. ShowToolTip is checked only once that
        ' object exists, so the first move after creation skips that check.
        If Not Me.mvarTooltip Is Nothing Then
            If Not Me.ShowToolTip Then
                Me.mvarTooltip.ToolTipText = ""
                Exit Sub
            End If
        Else
            ' The tooltip is attached to the list view's window handle, with the remaining
            ' settings passed as fixed arguments.
            Me.mvarTooltip = New GarroTix.Common.Tooltips(Me.ListViewControl.Handle.ToInt32, "", True, 1000, True, System.Drawing.Color.SteelBlue, System.Drawing.Color.White)
        End If

        MyTooltip = ""
        MyMember = ""

        ' NodeHitTest returns the item at the cursor position, or Nothing over empty space.
        LVI = NodeHitTest(e.X, e.Y)

        If LVI Is Nothing Then
            Me.mvarTooltip.ToolTipText = ""
            Exit Sub
        Else
            MyMember = LVI.Text
            If LVI.Tag Is Nothing Then
                Me.mvarTooltip.ToolTipText = ""
                Exit Sub
            Else
                Try
                    MyBool = True
                    ' Comparing True with each test is the same as testing the condition directly.
                    ' The `Is` comparison on GetType matches only the exact type, so a subclass
                    ' of, for example, Member finds no branch. An unmatched type leaves MyTooltip
                    ' empty.
                    If MyBool = (LVI.Tag.GetType Is GetType(Heirarchy)) Then
                        MyTooltip = DirectCast(LVI.Tag, Heirarchy).ShortTooltip
                    ElseIf MyBool = (LVI.Tag.GetType Is GetType(Level)) Then
                        MyTooltip = DirectCast(LVI.Tag, Level).ShortTooltip
                    ElseIf MyBool = (LVI.Tag.GetType Is GetType(Member)) Then
                        MyTooltip = DirectCast(LVI.Tag, Member).ShortTooltip
                    ElseIf MyBool = (LVI.Tag.GetType Is GetType(RangeMember)) Then
                        MyTooltip = DirectCast(LVI.Tag, RangeMember).ShortTooltip
                    ElseIf MyBool = (LVI.Tag.GetType Is GetType(TimeMember)) Then
                        MyTooltip = DirectCast(LVI.Tag, TimeMember).ShortTooltip
                    ElseIf MyBool = (LVI.Tag.GetType Is GetType(Measure)) Then
                        MyTooltip = DirectCast(LVI.Tag, Measure).ShortTooltip
                    ElseIf MyBool = (LVI.Tag.GetType Is GetType(LocalCalculatedMember)) Then
                        MyTooltip = DirectCast(LVI.Tag, LocalCalculatedMember).ShortTooltip
                    ElseIf MyBool = (LVI.Tag.GetType Is GetType(LocalCalculatedSet)) Then
                        MyTooltip = DirectCast(LVI.Tag, LocalCalculatedSet).ShortTooltip
                    ElseIf MyBool = (LVI.Tag.GetType Is GetType(NamedSet)) Then
                        MyTooltip = DirectCast(LVI.Tag, NamedSet).ShortTooltip
                    ElseIf MyBool = (LVI.Tag.GetType Is GetType(CPMember)) Then
                        MyTooltip = DirectCast(LVI.Tag, CPMember).ShortTooltip
                    ElseIf MyBool = (LVI.Tag.GetType Is GetType(CPLevel)) Then
                        MyTooltip = DirectCast(LVI.Tag, CPLevel).ShortTooltip
                    End If
                Catch ex As Exception
                    ' Any failure while reading the tooltip falls back to an empty string, which
                    ' clears the shown text below.
                    MyTooltip = ""
                End Try

                ' The text is assigned only when it changes, so moving within the same item does
                ' not reset the tooltip on every pixel.
                If Not MyTooltip = Me.mvarTooltip.ToolTipText Then
                    Me.mvarTooltip.ToolTipText = MyTooltip
                End If

            End If
        End If


    End Sub
    ''' <summary>
    ''' Any button release clears the tooltip first. A right-button release then opens the popup at
    ''' the click point, converted from list view coordinates to screen coordinates.
    ''' </summary>
    Protected Overrides Sub OnListViewMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim MyPoint As Point

        If Not Me.mvarTooltip Is Nothing Then Me.mvarTooltip.ToolTipText = ""

        If e.Button = Windows.Forms.MouseButtons.Right Then

            MyPoint = New Point(e.X, e.Y)

            PopupMenu.Show(Me.ListViewControl.PointToScreen(MyPoint))
        End If

    End Sub
    ''' <summary>
    ''' Starts a drag that carries the dragged ListViewItem itself as data and allows only the Move
    ''' effect.
    ''' </summary>
    Protected Overrides Sub OnListViewtemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs)

        Me.ListViewControl.DoDragDrop(e.Item, DragDropEffects.Move)

    End Sub

    ''' <summary>
    ''' Public entry point so code outside the class can run the protected drop handling with its
    ''' own sender and event arguments.
    ''' </summary>
    Public Sub Manual_OnListViewDragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)

        Me.OnListViewDragDrop(sender, e)

    End Sub
#End Region

#Region "QueryDesignerDataSourceProperties"


    ''' <summary>
    ''' Returns False when no parent form is attached; otherwise it returns the parent form's
    ''' IsAllMembers value.
    ''' </summary>
    Private ReadOnly Property IsAllMember() As Boolean
        Get
            If Not Me.CPParentForm Is Nothing Then
                Return Me.CPParentForm.IsAllMembers
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' "NO" in mvarCubePlayerVersion means the version has not been read yet. Once the parent form,
    ''' its QueryDesigner and the Client all exist, the client's value is cached and returned. Until
    ''' then each call returns "NO" and tries again next time.
    ''' </summary>
    Private ReadOnly Property CPVersion() As String
        Get

            If mvarCubePlayerVersion = "NO" Then

                If Not Me.CPParentForm Is Nothing AndAlso Not Me.CPParentForm.QueryDesigner Is Nothing AndAlso Not Me.CPParentForm.QueryDesigner.Client Is Nothing Then
                    mvarCubePlayerVersion = Me.CPParentForm.QueryDesigner.Client.CPEditionVersion
                    Return mvarCubePlayerVersion
                Else
                    Return "NO"
                End If

            End If

            Return mvarCubePlayerVersion

        End Get

    End Property

#End Region
    ''' <summary>
    ''' Clears ParalleTimeHierarchy first, so a False result always leaves it empty. It stops at the
    ''' first time hierarchy holding an inner function whose name starts with "Parall" and records
    ''' that hierarchy's UniqueName. StartsWith is case-sensitive here, so a name in other letter
    ''' case does not match.
    ''' </summary>
    Private Function DoWeHaveParallelTime() As Boolean
        Me.ParalleTimeHierarchy = ""
        ' A null or empty CPHeirarchies collection skips the scan and gives False.
        If Not Me.CPHeirarchies Is Nothing AndAlso Me.CPHeirarchies.Count > 0 Then
            Dim CPH As CPHeirarchy
            Dim CPF As CPInnerFunction

            For Each CPH In Me.CPHeirarchies
                If CPH.Heirarchy.IsTimeHierarchy Then
                    For Each CPF In CPH.CPInnerFunctions
                        If CPF.FunctionName.StartsWith("Parall") Then
                            Me.ParalleTimeHierarchy = CPH.UniqueName
                            Return True
                        End If
                    Next
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Maps depths 0 to 16 to the icon of the same number. Any other depth, such as 20 or a
    ''' negative value, falls back to Level0, unlike the Select Case in PreparePeriodsToDateMenus.
    ''' </summary>
    Private Function ReturnLevelIcon(ByVal ll As Level) As OlapIcons16

        If ll.Depth = 0 Then
            Return OlapIcons16.Level0
        ElseIf ll.Depth = 1 Then
            Return OlapIcons16.Level1
        ElseIf ll.Depth = 2 Then
            Return OlapIcons16.Level2
        ElseIf ll.Depth = 3 Then
            Return OlapIcons16.Level3
        ElseIf ll.Depth = 4 Then
            Return OlapIcons16.Level4
        ElseIf ll.Depth = 5 Then
            Return OlapIcons16.Level5
        ElseIf ll.Depth = 6 Then
            Return OlapIcons16.Level6
        ElseIf ll.Depth = 7 Then
            Return OlapIcons16.Level7
        ElseIf ll.Depth = 8 Then
            Return OlapIcons16.Level8
        ElseIf ll.Depth = 9 Then
            Return OlapIcons16.Level9
        ElseIf ll.Depth = 10 Then
            Return OlapIcons16.Level10
        ElseIf ll.Depth = 11 Then
            Return OlapIcons16.Level11
        ElseIf ll.Depth = 12 Then
            Return OlapIcons16.Level12
        ElseIf ll.Depth = 13 Then
            Return OlapIcons16.Level13
        ElseIf ll.Depth = 14 Then
            Return OlapIcons16.Level14
        ElseIf ll.Depth = 15 Then
            Return OlapIcons16.Level15
        ElseIf ll.Depth = 16 Then
            Return OlapIcons16.Level16
        Else
            Return OlapIcons16.Level0
        End If

    End Function

End Class
End Namespace
