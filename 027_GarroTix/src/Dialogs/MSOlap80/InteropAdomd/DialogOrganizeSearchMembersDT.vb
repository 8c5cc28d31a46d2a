' A dialog lists measure members for a drill-through request, lets the user check them and reorder
' them, and returns the checked ones to its caller. The caller builds it with a hierarchy and
' either a Members collection or a QueryMeasures list, sets OriginalFilter and MojFilter, then
' shows it. On first activation InitailiseControlState fills the list from the two filters. From
' then on, ItemChecked and the Check All and Uncheck All buttons keep the Members list in step
' with the checked rows. After OK or Cancel hides the form, the caller reads DialogOk, Members and
' MdxCommand.
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd.Forms
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Namespace Dialogs.MSOlap80.InteropAdomd
Public Class DialogOrganizeSearchMembersDT
    Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region "Class Variables"
    ''' <summary>
    ''' InitailiseControlState and the Create Set button read IsMeasureHierarchy from this
    ''' hierarchy, and Cube reads through it.
    ''' </summary>
    Private mvarHeirarchy As Heirarchy = Nothing
    ''' <summary>
    ''' Holds the row last checked or hit by the mouse. UpdateButtonStatus reselects it and uses its
    ''' Index to decide the move buttons, and MoveUpDown points it at the moved row.
    ''' </summary>
    Private mvarSelectedListItem As ListViewItem = Nothing
    Private mvarDialogOk As Boolean
    Private mvarMdxCommand As String
    ''' <summary>
    ''' While True, ItemChecked ignores check changes and UpdateButtonStatus counts no checked rows.
    ''' It is raised around bulk checking so rows are not added or removed one at a time.
    ''' </summary>
    Private mvarFirstPass As Boolean
    Private mvarWithMemberExpression As String
    ''' <summary>
    ''' Filled by OnButtonOk_Back_Up with the tags of checked rows whose tag is a QueryMeasure.
    ''' </summary>
    Private mvarArrayList As New ArrayList
    ''' <summary>
    ''' The caller's collection from the first constructor, which ClearSourceMembers empties on OK
    ''' and on Cancel; under the second constructor it stays Nothing.
    ''' </summary>
    Private mvarMembers As Members
    ''' <summary>
    ''' Stays True until the first Activated event, so the list is filled only once.
    ''' </summary>
    Private mvarPrepare As Boolean
    ''' <summary>
    ''' Ordered tags of the checked rows, exposed as Members. The order is the order the rows were
    ''' checked, except after Check All, which rebuilds it in row order.
    ''' </summary>
    Private mvarSelectedItemsArrayList As New ArrayList
    ''' <summary>
    ''' Only set by the second constructor. InitailiseControlState fills the list only when this is
    ''' non-null and non-empty.
    ''' </summary>
    Private mvarQmeasuresDialogDT As QueryMeasures

    ''' <summary>
    ''' Entries are unique names separated by "],[" with no space, while OriginalFilter entries are
    ''' separated by "], [".
    ''' </summary>
    Private mvarMojFilter As String = ""
    Private mvarOriginalFilter As String = ""
#End Region

#Region "Class Methods"
    ''' <summary>
    ''' Leaves mvarQmeasuresDialogDT as Nothing, so the list is never filled from the filters on
    ''' this path.
    ''' </summary>
    Public Sub New(ByRef MyHeirarchy As Heirarchy, ByRef MyMembers As Members)
        MyBase.New()
        InitializeComponent()
        ' KeyPreview lets OnMeKeyDown see Enter, Escape and F1 before the list view does.
        Me.KeyPreview = True

        mvarHeirarchy = MyHeirarchy
        mvarSelectedListItem = Nothing
        mvarMdxCommand = ""
        mvarFirstPass = True
        mvarWithMemberExpression = ""
        mvarMembers = MyMembers
        mvarPrepare = True
        ' Non-measure dimensions are listed alphabetically; measure dimensions keep the order the
        ' rows were added in.
        If MyHeirarchy.DimensionType <> DimensionTypeEnum.Dimension_Measure Then
            ListViewControl.Sorting = SortOrder.Ascending
        End If
        ' If localization fails, the exception is swallowed and the buttons keep their designer
        ' text.
        Try
            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            TSCreateSet.Text = My.Resources.CubePlayerLocalization.MENU_CREATE_SET
            TSMoveUp.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_UP
            TSMoveDown.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_DOWN
            TSCheckAll.Text = My.Resources.CubePlayerLocalization.MENU_CHECK_ALL
            TSUncheckAll.Text = My.Resources.CubePlayerLocalization.MENU_UNCHECK_ALL

        Catch ex As Exception

        End Try

        ' Only this constructor applies the visual style.
        InitColors()
    End Sub

    ''' <summary>
    ''' Picks the ribbon VisualStyle from the exact type of the current ToolStripManager renderer.
    ''' The match uses GetType Is, so a renderer subclass falls to Else. The back colour ends up
    ''' white in every branch and also on error.
    ''' </summary>
    Public Sub InitColors()
        Try
            Select Case True
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
                    VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)
                    VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
                    Me.BackColor = Color.White
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
                    VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
                Case Else '(Office2007Blue)
                    VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
            End Select

            Me.BackColor = Color.White
        Catch ex As Exception
            Me.BackColor = Color.White
        End Try
    End Sub

    ''' <summary>
    ''' The only path on which first activation fills the list. Sorting None keeps rows in filter
    ''' order so they can be moved by hand.
    ''' </summary>
    Public Sub New(ByRef MyHeirarchy As Heirarchy, ByRef QMeasures As QueryMeasures)
        MyBase.New()
        InitializeComponent()
        Me.KeyPreview = True

        mvarHeirarchy = MyHeirarchy
        mvarSelectedListItem = Nothing
        mvarMdxCommand = ""
        mvarFirstPass = True
        mvarWithMemberExpression = ""
        mvarQmeasuresDialogDT = QMeasures
        mvarPrepare = True
        ListViewControl.Sorting = SortOrder.None

        Try
            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            TSCreateSet.Text = My.Resources.CubePlayerLocalization.MENU_CREATE_SET
            TSMoveUp.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_UP
            TSMoveDown.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_DOWN
            TSCheckAll.Text = My.Resources.CubePlayerLocalization.MENU_CHECK_ALL
            TSUncheckAll.Text = My.Resources.CubePlayerLocalization.MENU_UNCHECK_ALL

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Shows the checked MojFilter entries first, then the OriginalFilter entries not among them,
    ''' unchecked. This runs only for a measure hierarchy with at least one query measure. Any
    ''' exception ends the fill silently, and the buttons are still refreshed afterwards.
    ''' </summary>
    Private Sub InitailiseControlState()
        Me.Cursor = Cursors.WaitCursor
        mvarFirstPass = True
        Dim MyItem As ListViewItem
        Try

            If mvarQmeasuresDialogDT Is Nothing Then Exit Try
            If mvarQmeasuresDialogDT.Count <= 0 Then Exit Try
            ' A title T becomes "T ( 3 Members)" when there are three query measures.
            Me.Text = Me.Text & " ( " & mvarQmeasuresDialogDT.Count.ToString & " Members)"
            Me.ListViewControl.SmallImageList = Me.ImageList16Olap
            If Me.Heirarchy.IsMeasureHierarchy Then

                Dim loQMeasure As QueryMeasure

                Dim loTextODF As String = Me.OriginalFilter
                ' Each entry boundary is swapped for a marker and the text is split on it. For
                ' example, "[Measures].[A], [Measures].[B]" becomes "[Measures].[A]" and
                ' "[Measures].[B]" with their brackets intact.
                loTextODF = loTextODF.Replace("], [", "]@€@||€[")
                Dim originalFilterEntries() As String = Split(loTextODF, "@€@||€")

                Dim loTextMOJ As String = Me.MojFilter
                loTextMOJ = loTextMOJ.Replace("],[", "]@€@||€[")
                Dim postMOJ() As String = Split(loTextMOJ, "@€@||€")

                Dim displayText As String = ""
                If originalFilterEntries.Length > 0 Then
                    ' Entries from MojFilter are listed first and checked. Because mvarFirstPass
                    ' is still True, ItemChecked ignores them, so they are added to the Members
                    ' list here.
                    For Each psult As String In postMOJ
                        ' An empty MojFilter splits into a single empty entry, which is skipped
                        ' here.
                        If String.IsNullOrEmpty(psult) Then

                        Else
                            displayText = psult
                            ' "[Measures].[Sales]" becomes "[Measures   -   Sales]" and then loses
                            ' its first and last characters, giving "Measures   -   Sales". The
                            ' Tag keeps the raw unique name, and MdxCommand emits it.
                            displayText = Replace(displayText, "].[", "   -   ")
                            displayText = displayText.Substring(1, displayText.Length - 2)
                            MyItem = Me.ListViewControl.Items.Add(displayText)
                            MyItem.ImageIndex = 30
                            MyItem.ImageIndex = 31
                            MyItem.Tag = psult
                            MyItem.Checked = True
                            If Me.Members.Contains(psult) = False Then
                                Me.Members.Add(psult)
                            End If
                        End If
                    Next ' psult
                    Dim btFound As Boolean = False
                    Dim pRes As String
                    Dim popr As String
                    ' The match ignores case. With an original filter of "[Measures].[A],
                    ' [Measures].[B]" and a MojFilter of "[Measures].[b]", the list shows
                    ' "Measures   -   b" checked, then "Measures   -   A" unchecked; B is skipped.
                    For Each pRes In originalFilterEntries
                        btFound = False
                        For Each popr In postMOJ
                            If popr.ToUpper = pRes.ToUpper Then
                                btFound = True
                                Exit For
                            End If
                        Next

                        If btFound Then

                        Else
                            displayText = pRes
                            displayText = Replace(displayText, "].[", "   -   ")
                            displayText = displayText.Substring(1, displayText.Length - 2)
                            MyItem = Me.ListViewControl.Items.Add(displayText)
                            MyItem.ImageIndex = 30
                            MyItem.ImageIndex = 31
                            ' These rows are neither checked nor added to Members; they join the
                            ' selection only when the user checks them.
                            MyItem.Tag = pRes


                        End If
                    Next
                End If
            Else
            End If
        Catch ex As Exception

        End Try

        ' mvarFirstPass is still True here, so OK and Create Set start disabled even when rows are
        ' checked.
        Me.UpdateButtonStatus()
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Resets every button to disabled, then enables each one from the list state. The count loop
    ''' stops at the first checked row, so numChecked only records whether any row is checked.
    ''' </summary>
    Private Sub UpdateButtonStatus()
        Try
            TSCreateSet.Enabled = False

            TSCheckAll.Enabled = False
            TSUncheckAll.Enabled = False

            TSMoveDown.Enabled = False
            TSMoveUp.Enabled = False

            ButtonOk.Enabled = False
            If ListViewControl.Items Is Nothing Then Exit Try
            If ListViewControl.Items.Count <= 0 Then Exit Try

            TSCheckAll.Enabled = (ListViewControl.Items.Count > 0)
            TSUncheckAll.Enabled = (ListViewControl.Items.Count > 0)

            Dim lvi As ListViewItem
            Dim numChecked As Integer
            numChecked = 0
            ' Skipped on the first pass; the flag is then cleared so later calls count checked
            ' rows.
            If mvarFirstPass = False Then
                For Each lvi In ListViewControl.Items
                    If lvi.Checked = True Then
                        numChecked = numChecked + 1
                        Exit For
                    End If
                Next
            End If

            mvarFirstPass = False

            ButtonOk.Enabled = (numChecked > 0)
            ' Here Create Set is offered only for a non-measure hierarchy with a checked row.
            TSCreateSet.Enabled = ((numChecked > 0) AndAlso (Not Heirarchy.IsMeasureHierarchy))

            If mvarSelectedListItem IsNot Nothing Then
                ' Moving needs at least two rows. In a three-row list with index 2 remembered, Up
                ' is enabled and Down is disabled.
                If ListViewControl.Items.Count > 1 Then
                    TSMoveUp.Enabled = (mvarSelectedListItem.Index > 0)
                    TSMoveDown.Enabled = (mvarSelectedListItem.Index < (ListViewControl.Items.Count - 1))
                End If

                ' The remembered row is reselected, because the click or check may have changed
                ' the selection.
                ListViewControl.SelectedItems.Clear()
                mvarSelectedListItem.Selected = True
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Moves the single selected row one place up or down by removing it and reinserting a clone,
    ''' then remembers and reselects the moved row.
    ''' </summary>
    Private Sub MoveUpDown(ByVal MoveUp As Boolean)
        Dim IndexItem As Object
        Dim Index As Integer
        Dim ItemIndex As Integer = 0

        ' A sorted ListView would place the inserted row by sort order and undo the move, so
        ' sorting is switched off and stays off.
        ListViewControl.Sorting = SortOrder.None

        mvarSelectedListItem = Nothing
        If ListViewControl.SelectedItems.Count = 1 Then
            ' A clone is taken because the selected item is removed before its copy is inserted.
            IndexItem = ListViewControl.SelectedItems(0).Clone
            Index = ListViewControl.SelectedItems(0).Index
            ListViewControl.BeginUpdate()
            ' After the removal, inserting at Index - 1 or Index + 1 gives the swap. With A, B, C
            ' and B moved down, removing B leaves A, C, and inserting at 2 gives A, C, B. The
            ' first and last rows stay in place when moved past the end.
            ListViewControl.Items.Remove(ListViewControl.SelectedItems(0))
            If MoveUp Then
                ItemIndex = System.Math.Max(Index - 1, 0)
                ListViewControl.Items.Insert(ItemIndex, CType(IndexItem, ListViewItem))
            Else
                ItemIndex = System.Math.Min(Index + 1, ListViewControl.Items.Count)
                ListViewControl.Items.Insert(ItemIndex, CType(IndexItem, ListViewItem))
            End If

            ListViewControl.Items(ItemIndex).Selected = True
            ListViewControl.EndUpdate()

        End If
        ' When no single row was selected, ItemIndex is still 0, so the first row becomes the
        ' remembered one.
        ListViewControl.Items(ItemIndex).Selected = True
        mvarSelectedListItem = ListViewControl.Items(ItemIndex)
        mvarSelectedListItem.Selected = True
        Me.UpdateButtonStatus()
    End Sub


#End Region

#Region "Class Properties"
    ''' <summary>
    ''' Returns the selection list kept by ItemChecked and the bulk check buttons, first replacing
    ''' it with an empty list if it was set to Nothing.
    ''' </summary>
    Public Property Members() As ArrayList
        Get
            If mvarSelectedItemsArrayList Is Nothing Then
                mvarSelectedItemsArrayList = New ArrayList
            End If
            Return mvarSelectedItemsArrayList
        End Get
        Set(ByVal value As ArrayList)
            mvarSelectedItemsArrayList = value
        End Set
    End Property

    Public Property MojFilter() As String
        Get
            Return mvarMojFilter
        End Get
        Set(ByVal value As String)
            mvarMojFilter = value
        End Set
    End Property

    Public Property OriginalFilter() As String
        Get
            Return mvarOriginalFilter
        End Get
        Set(ByVal value As String)
            mvarOriginalFilter = value
        End Set
    End Property


    Public ReadOnly Property Heirarchy() As Heirarchy
        Get
            Return mvarHeirarchy
        End Get
    End Property

    ''' <summary>
    ''' Reads the cube through the hierarchy given to the constructor.
    ''' </summary>
    Public ReadOnly Property Cube() As Cube
        Get
            Return mvarHeirarchy.Cube
        End Get
    End Property

    ''' <summary>
    ''' Joins the checked rows' tags with commas in row order, using the drill-through unique name
    ''' for a QueryMeasure or Heirarchy, the raw text for a string and UniqueName for a Member. Once
    ''' a read produces a non-empty result it is stored and returned unchanged by later reads. If no
    ''' row is checked the result stays empty and is rebuilt on the next read.
    ''' </summary>
    Public ReadOnly Property MdxCommand() As String
        Get
            Dim MyMember As Member
            Dim MyItem As ListViewItem
            Dim MyQMeasure As QueryMeasure
            Dim MyHeirarchy As Heirarchy
            Dim S As String
            If mvarMdxCommand Is Nothing Then
                mvarMdxCommand = ""
            End If
            If mvarMdxCommand = "" Then
                For Each MyItem In Me.ListViewControl.Items
                    If MyItem.Checked Then
                        ' Types are compared exactly, so a tag of any other type adds nothing. Two
                        ' checked string rows from the fill give "[Measures].[A],[Measures].[B]".
                        If MyItem.Tag.GetType Is GetType(QueryMeasure) Then
                            MyQMeasure = CType(MyItem.Tag, QueryMeasure)
                            If mvarMdxCommand <> "" Then
                                mvarMdxCommand &= ","
                            End If
                            mvarMdxCommand &= MyQMeasure.UniqueNameDrillThrough
                        Else
                            If MyItem.Tag.GetType Is GetType(Heirarchy) Then
                                MyHeirarchy = CType(MyItem.Tag, Heirarchy)
                                If mvarMdxCommand <> "" Then
                                    mvarMdxCommand &= ","
                                End If
                                mvarMdxCommand &= MyHeirarchy.UniqueNameDrillThrough
                            Else
                                If MyItem.Tag.GetType Is GetType(String) Then
                                    ' ovdje sam za obican string
                                    S = ""
                                    S = CStr(MyItem.Tag)
                                    If mvarMdxCommand <> "" Then
                                        mvarMdxCommand &= ","
                                    End If
                                    mvarMdxCommand &= S
                                Else
                                    If MyItem.Tag.GetType Is GetType(Member) Then
                                        MyMember = CType(MyItem.Tag, Member)
                                        If mvarMdxCommand <> "" Then
                                            mvarMdxCommand &= ","
                                        End If
                                        mvarMdxCommand &= MyMember.UniqueName
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

            End If
            Return mvarMdxCommand
        End Get
    End Property


    ''' <summary>
    ''' True only after OK, whether from the button or the Enter key; Cancel sets it False.
    ''' </summary>
    Public ReadOnly Property DialogOk() As Boolean
        Get
            Return mvarDialogOk
        End Get
    End Property

    ''' <summary>
    ''' Only stored and returned here.
    ''' </summary>
    Public Property WithMemberExpression() As String
        Get
            Return mvarWithMemberExpression
        End Get
        Set(ByVal Value As String)
            mvarWithMemberExpression = Value
        End Set
    End Property
#End Region

#Region "Class Event Handlers"

    ''' <summary>
    ''' Mirrors each user check or uncheck into the selection list and remembers the changed row.
    ''' </summary>
    Private Sub OnListViewControlItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles ListViewControl.ItemChecked

        ' Changes made during the fill or by Check All and Uncheck All are ignored here; those
        ' paths maintain the list themselves.
        If mvarFirstPass = True Then
            Exit Sub
        End If

        mvarSelectedListItem = Nothing
        If Not e.Item Is Nothing Then
            mvarSelectedListItem = e.Item
        End If

        Dim Test As Boolean = False
        If Test Then
            Me.UpdateButtonStatus()
        End If

        Try
            If Not mvarSelectedItemsArrayList Is Nothing Then
                If mvarSelectedItemsArrayList.Count > -1 Then
                    If mvarSelectedListItem.Checked Then
                        ' Contains compares with Equals, so two string tags with the same text
                        ' count as one entry.
                        If mvarSelectedItemsArrayList.Contains(mvarSelectedListItem.Tag) = False Then
                            mvarSelectedItemsArrayList.Add(mvarSelectedListItem.Tag)
                        End If
                    Else
                        If mvarSelectedItemsArrayList.Contains(mvarSelectedListItem.Tag) Then
                            mvarSelectedItemsArrayList.Remove(mvarSelectedListItem.Tag)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Keeps the single column at 95% of the list width; a 400-pixel list gives a 380-pixel column.
    ''' If no column exists, the exception is swallowed.
    ''' </summary>
    Private Sub OnListViewControlResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.Resize
        Try
            Me.ListViewControl.Columns(0).Width = CInt(Me.ListViewControl.Width * 0.95)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Disables the move buttons and forgets the remembered row, then remembers the row under the
    ''' pointer. If a row with a tag is hit, the buttons are refreshed through UpdateButtonStatus1.
    ''' A click on empty space leaves the move buttons disabled.
    ''' </summary>
    Private Sub OnListViewControlMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles ListViewControl.MouseDown
        Dim UpdateButtonStatus As Boolean
        Me.TSMoveUp.Enabled = False
        Me.TSMoveDown.Enabled = False
        mvarSelectedListItem = Nothing
        UpdateButtonStatus = False
        If UpdateButtonStatus Then
            Me.UpdateButtonStatus()
        End If

        If ListViewControl.Items Is Nothing Then
            Exit Sub
        End If
        If ListViewControl.Items.Count <= 0 Then
            Exit Sub
        End If

        mvarSelectedListItem = NodeHitTest(e.X, e.Y)
        If mvarSelectedListItem Is Nothing Then
            Exit Sub
        End If
        If mvarSelectedListItem.Tag Is Nothing Then
            Exit Sub
        End If
        Me.UpdateButtonStatus1()
    End Sub

    ''' <summary>
    ''' Like UpdateButtonStatus, but it returns with everything disabled unless a row is remembered,
    ''' and it enables OK from the hit row alone, without counting checks.
    ''' </summary>
    Private Sub UpdateButtonStatus1()


        Try
            TSCreateSet.Enabled = False

            TSCheckAll.Enabled = False
            TSUncheckAll.Enabled = False

            TSMoveDown.Enabled = False
            TSMoveUp.Enabled = False

            ButtonOk.Enabled = False
            If ListViewControl.Items Is Nothing Then Exit Try
            If ListViewControl.Items.Count <= 0 Then Exit Try

            TSCheckAll.Enabled = (ListViewControl.Items.Count > 0)
            TSUncheckAll.Enabled = (ListViewControl.Items.Count > 0)

            Dim lvi As ListViewItem
            Dim numChecked As Integer
            numChecked = 0
            If 1 = 0 Then
                For Each lvi In ListViewControl.Items
                    If lvi.Checked = True Then
                        numChecked = numChecked + 1
                        Exit For
                    End If
                Next
            End If
            If mvarSelectedListItem Is Nothing Then Exit Try


            ' Hitting a row is enough to enable OK, even if no row is checked.
            numChecked = 1


            mvarFirstPass = False

            ButtonOk.Enabled = (numChecked > 0)
            ' Here Create Set is enabled for a measure hierarchy, the opposite condition to
            ' UpdateButtonStatus.
            TSCreateSet.Enabled = ((numChecked > 0) AndAlso (Heirarchy.IsMeasureHierarchy))

            If Not mvarSelectedListItem Is Nothing Then
                If ListViewControl.Items.Count > 1 Then
                    TSMoveUp.Enabled = (mvarSelectedListItem.Index > 0)
                    TSMoveDown.Enabled = (mvarSelectedListItem.Index < (ListViewControl.Items.Count - 1))
                End If

                ListViewControl.SelectedItems.Clear()
                mvarSelectedListItem.Selected = True
            End If


        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Returns the row under the point only when the point lies inside that row's bounds, and
    ''' Nothing otherwise.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As ListViewItem
        Dim ItemNode As ListViewItem
        Dim MyPoint As Point
        Dim ItemNodeRectangle As Rectangle

        ItemNode = Me.ListViewControl.GetItemAt(x, y)
        If Not ItemNode Is Nothing Then
            MyPoint = New Point()
            MyPoint.X = x
            MyPoint.Y = y
            ItemNodeRectangle = ItemNode.Bounds
            If ItemNodeRectangle.Contains(MyPoint) = True Then
                Return ItemNode
            End If
        End If
        Return Nothing
    End Function

    Private Sub OnTSCheckAll(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSCheckAll.Click
        Dim MyItem As ListViewItem
        Try
            If ListViewControl.Items Is Nothing Then Exit Sub
            If ListViewControl.Items.Count <= 0 Then Exit Sub

            ' ItemChecked is silenced so the selection list is rebuilt once, in row order, with
            ' every tag.
            mvarFirstPass = True
            mvarSelectedItemsArrayList.Clear()

            For Each MyItem In ListViewControl.Items
                MyItem.Checked = True
                mvarSelectedItemsArrayList.Add(MyItem.Tag)

            Next

            mvarFirstPass = False


        Catch ex As Exception

        End Try
        mvarFirstPass = False
        Me.UpdateButtonStatus()
    End Sub


    Private Sub OnTSMoveDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSMoveDown.Click
        MoveUpDown(False)
    End Sub

    Private Sub OnTSMoveUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSMoveUp.Click
        MoveUpDown(True)
    End Sub

    ''' <summary>
    ''' Builds a set expression from the selection list in its stored order, then opens the
    ''' calculated set editor with it. An empty selection shows a message and stops.
    ''' </summary>
    Private Sub OnTSSave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSCreateSet.Click

        Dim Dialog As DialogCalculatedSetEditor
        Dim MyCalculatedSet As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet
        Dim MdxCommand As String
        Dim CpStrings As GarroTix.Strings.CPStrings
        Dim i As Integer

        Try
            CpStrings = New GarroTix.Strings.CPStrings
            MdxCommand = ""
            If Me.ListViewControl.Items Is Nothing Then Exit Try
            If Me.ListViewControl.Items.Count <= 0 Then Exit Try

            ' Each selected tag gives its measure name, or its own text when it is a string, joined
            ' with ",|" and wrapped in "{|" and
            ' "|}". Measures A and B give "{|A,|B|}" before OptimizeMdxCommand.
            For i = 0 To mvarSelectedItemsArrayList.Count - 1
                If MdxCommand <> "" Then
                    MdxCommand &= ",|"
                End If
                If TypeOf mvarSelectedItemsArrayList(i) Is QueryMeasure Then
                    MdxCommand &= CType(mvarSelectedItemsArrayList(i), QueryMeasure).MeasureName
                Else
                    MdxCommand &= CStr(mvarSelectedItemsArrayList(i))
                End If

            Next

            If MdxCommand = "" Then
                MessageBox.Show("At least 1 member should be selected", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Exit Sub
            End If
            MdxCommand = "{|" & MdxCommand & "|}"

            MdxCommand = CommonRoutines.OptimizeMdxCommand(MdxCommand)
            MyCalculatedSet = Nothing
            ' The editor receives the hierarchy, the literal "Set" and the expression; the set it
            ' returns is read only when its DialogOk is True.
            Dialog = New DialogCalculatedSetEditor(Heirarchy, "Set", MdxCommand)
            Dialog.ImageList16 = ImageList16
            Dialog.ImageList16Olap = ImageList16Olap
            Dialog.InitialiseControlState()
            Dialog.ShowDialog()

            If Not Dialog Is Nothing Then
                If Dialog.DialogOk Then
                    MyCalculatedSet = Dialog.LocalCalculatedSet
                End If
            End If
            ' The editor is closed and disposed whether or not the user accepted it.
            Dialog.Close()
            Dialog.Dispose()
            Dialog = Nothing
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Clears the selection list once and unchecks every row with ItemChecked silenced, so no
    ''' per-row removal runs.
    ''' </summary>
    Private Sub OnTSUncheckAll(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSUncheckAll.Click
        Dim MyItem As ListViewItem
        Try

            If ListViewControl.Items Is Nothing Then Exit Sub
            If ListViewControl.Items.Count <= 0 Then Exit Sub

            mvarFirstPass = True
            mvarSelectedItemsArrayList.Clear()

            For Each MyItem In ListViewControl.Items
                MyItem.Checked = False
            Next

        Catch ex As Exception

        End Try
        mvarFirstPass = False
        Me.UpdateButtonStatus()
    End Sub

    ''' <summary>
    ''' Cancel also empties the caller's Members collection from the first constructor. It hides
    ''' rather than closes, so the caller can still read the properties.
    ''' </summary>
    Private Sub OnButtonCancel(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Try
            Me.ClearSourceMembers()
            Me.ClearSourceMeasures()
            mvarDialogOk = False
            Me.Hide()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the help language from the resource culture: Croatian for hr-HR and English for
    ''' en-US or any other case, including a null culture.
    ''' </summary>
    Private Sub OnButtonHelp(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
        Try
            If My.Resources.CubePlayerLocalization.Culture IsNot Nothing Then
                Select Case My.Resources.CubePlayerLocalization.Culture.Name.ToString
                    Case "hr-HR"
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings._70004, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.Croatian)
                        Exit Sub
                    Case "en-US"
                        GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings._70004, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.English)
                        Exit Sub
                End Select

            End If
            GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings._70004, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.English)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' OK accepts an empty selection and only warns that the whole drill-through field list will be
    ''' returned. It then empties the caller's Members collection, sets DialogOk and hides the form.
    ''' </summary>
    Private Sub OnButtonOk(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        Dim a As Integer
        Try

            If ListViewControl.Items Is Nothing Then Exit Sub
            If ListViewControl.Items.Count <= 0 Then Exit Sub

            a = mvarSelectedItemsArrayList.Count

        Catch ex As Exception
        End Try

        If mvarSelectedItemsArrayList.Count = 0 Then
            MessageBox.Show("You did not select any member." & vbCrLf & vbCrLf & "CubePlayer will RETURN all fields from DRILLTHROUGH statement.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        Me.ClearSourceMembers()

        mvarDialogOk = True
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Also handles ButtonOk.Click, so a button click runs both OK handlers. It collects the
    ''' checked rows whose tag is a QueryMeasure into mvarArrayList; the Enter key calls only
    ''' OnButtonOk.
    ''' </summary>
    Private Sub OnButtonOk_Back_Up(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        Dim MyItem As ListViewItem
        Try


            mvarArrayList.Clear()

            If ListViewControl.Items Is Nothing Then
                Exit Sub
            End If
            If ListViewControl.Items.Count <= 0 Then
                Exit Sub
            End If

            For Each MyItem In ListViewControl.Items
                If MyItem.Checked Then
                    If MyItem.Tag Is Nothing = False AndAlso MyItem.Tag.GetType Is GetType(QueryMeasure) Then
                        mvarArrayList.Add(MyItem.Tag)
                    End If
                End If
            Next

        Catch ex As Exception

        End Try
        Me.ClearSourceMembers()

        mvarDialogOk = True
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Empties and releases the Members collection passed to the first constructor. Because the
    ''' caller holds the same object, the caller's collection is emptied too.
    ''' </summary>
    Private Sub ClearSourceMembers()
        If Not mvarMembers Is Nothing Then
            mvarMembers.Clear()
            mvarMembers = Nothing
            Dim i As Integer = 0
        End If
    End Sub

    ''' <summary>
    ''' Called on Cancel but has no body.
    ''' </summary>
    Private Sub ClearSourceMeasures()

    End Sub

#End Region

#Region "Data Routines"
    ''' <summary>
    ''' Sets the button images from ImageList16 and the form icon; any failure is swallowed and
    ''' leaves the defaults.
    ''' </summary>
    Public Sub SetButtonIcons()
        Try
            ButtonHelp.Image = ImageList16.Images(ImageIndex.Help16)
            ButtonOk.Image = ImageList16.Images(ImageIndex.IconOk)
            ButtonCancel.Image = ImageList16.Images(ImageIndex.IconCancel)
            Me.Icon = Global.GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The fill waits for the first activation, so filters set after construction but before
    ''' showing are used. The flag prevents a refill when the form is activated again.
    ''' </summary>
    Private Sub DialogOrganizeSearchMembers_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        If mvarPrepare Then
            mvarPrepare = False
            Me.InitailiseControlState()
        End If
    End Sub

    ''' <summary>
    ''' Enter, Escape and F1 call the OK, Cancel and Help handlers directly, even when the matching
    ''' button is disabled.
    ''' </summary>
    Private Sub OnMeKeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.OnButtonOk(Nothing, System.EventArgs.Empty)
        ElseIf e.KeyCode = Keys.Escape Then
            Me.OnButtonCancel(Nothing, System.EventArgs.Empty)
        ElseIf e.KeyCode = Keys.F1 Then
            Me.OnButtonHelp(Nothing, System.EventArgs.Empty)
        Else

        End If
    End Sub
#End Region



End Class
End Namespace
