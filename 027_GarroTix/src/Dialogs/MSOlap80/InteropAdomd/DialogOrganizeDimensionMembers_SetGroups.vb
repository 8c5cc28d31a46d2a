' Shows one hierarchy's members in a checkable, reorderable list and returns the checked members'
' unique names, in list order, as MdxCommand. DialogOk is set only when the user accepts. The
' caller assigns Members before the form is shown, and the first Activated event fills the list
' through the InitailiseControlState overload that matches the collection's runtime type. While
' mvarFirstPass is True, ItemChecked events are ignored, so filling and bulk check/uncheck trigger
' one UpdateButtonStatus call instead of one per item. For ADOMD members, each caption is prefixed
' from d, which SetButtonIcons loads from mvarIConfiguration; SetButtonIcons therefore has to run
' before the first activation. The group checkbox, group number and group name are exposed through
' DoWeHaveGroups, BrojGrupe and GroupsName.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Resources
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Dialogs.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports CubesPlayer

Namespace Dialogs.MSOlap80.InteropAdomd
Public Class DialogOrganizeDimensionMembers_SetGroups


#Region " Class members "
    ''' <summary>
    ''' Hierarchy whose members are listed; it supplies the Cube, the measure-hierarchy test and the
    ''' local calculated members used to pick item icons.
    ''' </summary>
    Private mvarHeirarchy As Heirarchy
    ''' <summary>
    ''' Item that the move buttons and the re-selection in UpdateButtonStatus act on; it is cleared
    ''' on mouse down and set from a hit test, from a check change or from a moved item.
    ''' </summary>
    Private mvarSelectedListItem As ListViewItem
    Private mvarDialogOk As Boolean
    Private mvarMdxCommand As String
    ''' <summary>
    ''' Re-entrancy guard: while True, OnListViewControlItemChecked returns at once, so programmatic
    ''' Checked changes do not each rerun UpdateButtonStatus.
    ''' </summary>
    Private mvarFirstPass As Boolean
    Private mvarWithMemberExpression As String
    ''' <summary>
    ''' Stays True until the first Activated event, so the list is filled once even though Activated
    ''' fires every time the form regains focus.
    ''' </summary>
    Private mvarPrepare As Boolean
    ''' <summary>
    ''' Holds either QueryTableParserMembers or QueryAdomdCellMembers; any other runtime type is
    ''' ignored at activation.
    ''' </summary>
    Private mvarMembers As Object
    ''' <summary>
    ''' Written by the BrojGrupe setter, but the getter reads the GroupNumber control instead of
    ''' this field.
    ''' </summary>
    Private mvarBrojGrupe As Integer = 0
    Private bDoWeHaveGroups As Boolean = False
    Private mvarGroupsName As String = ""

    ''' <summary>
    ''' Configuration store that SetButtonIcons reads and writes under the key
    ''' "UserGroupsCollection"; it has to be assigned before that call.
    ''' </summary>
    Public mvarIConfiguration As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryTableStyle
    ''' <summary>
    ''' Maps member unique names to text placed in front of captions when ADOMD members are listed;
    ''' it is loaded in SetButtonIcons.
    ''' </summary>
    Private d As Dictionary(Of String, String)

#End Region

#Region " Constructor public type "
    ''' <summary>
    ''' BG is the initial group number. It is written through BrojGrupe after InitializeComponent,
    ''' because the setter writes to the GroupNumber control.
    ''' </summary>
    Public Sub New(ByRef MyHeirarchy As Heirarchy, ByVal BG As Integer)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Lets OnMeKeyDown see Enter, Escape and F1 before the focused control does.
        Me.KeyPreview = True
        mvarHeirarchy = MyHeirarchy
        mvarSelectedListItem = Nothing
        mvarMdxCommand = ""
        mvarFirstPass = True
        mvarWithMemberExpression = ""
        mvarPrepare = True
        Me.BrojGrupe = BG
        ' If any localized resource fails, the remaining controls keep their designer text,
        ' because the exception is swallowed.
        Try
            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_ORGANIZE_MEMBERS_TITLE
            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            Me.TSCreateSet.Text = My.Resources.CubePlayerLocalization.MENU_CREATE_SET
            Me.TSMoveUp.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_UP
            Me.TSMoveDown.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_DOWN
            Me.TSCheckAll.Text = My.Resources.CubePlayerLocalization.MENU_CHECK_ALL
            Me.TSUncheckAll.Text = My.Resources.CubePlayerLocalization.MENU_UNCHECK_ALL
        Catch ex As Exception

        End Try

        Me.initForm()

    End Sub
#End Region

#Region " Set Skin "
    ''' <summary>
    ''' Picks the ribbon visual style from the type of the current ToolStripManager renderer: black,
    ''' blue or silver, with blue for any other renderer. The back colour ends up white on every
    ''' path, including the exception path.
    ''' </summary>
    Public Sub initForm()
        Dim x As Exception
        Try

            Dim disp As Boolean = True

            ' Because disp is True, each test reduces to whether the renderer's runtime type is
            ' exactly the named class.
            If (disp = (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer))) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
            ElseIf (disp = (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer))) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
                Me.BackColor = Color.White
            ElseIf (disp = (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer))) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
            Else
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
            End If
            Me.BackColor = Color.White
        Catch ex As Exception
            x = ex
            Me.BackColor = Color.White
        End Try

    End Sub

#End Region

#Region " Group properties "
    ''' <summary>
    ''' The getter returns the live control value, so edits the user makes in GroupNumber are what
    ''' callers read back.
    ''' </summary>
    Public Property BrojGrupe() As Integer
        Get
            Return Convert.ToInt32(Me.GroupNumber.Value)
        End Get
        Set(ByVal Value As Integer)
            Me.mvarBrojGrupe = Value
            Me.GroupNumber.Value = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter keeps CheckBox1 and the visibility of the group label, number and name box in
    ''' step with the flag. Setting CheckBox1.Checked to a new value raises CheckedChanged, which
    ''' calls this setter again with the same value; the checkbox is then unchanged, so the
    ''' recursion stops.
    ''' </summary>
    Public Property DoWeHaveGroups() As Boolean
        Get
            Return Me.bDoWeHaveGroups
        End Get
        Set(ByVal Value As Boolean)
            Me.bDoWeHaveGroups = Value
            Me.CheckBox1.Checked = Value
            If Value Then
                Me.LabelGroupNumber.Visible = True
                Me.GroupNumber.Visible = True
                Me.TextBox1.Visible = True
            Else
                Me.LabelGroupNumber.Visible = False
                Me.GroupNumber.Visible = False
                Me.TextBox1.Visible = False
            End If
        End Set
    End Property

    Public Property GroupsName() As String
        Get
            Return Me.mvarGroupsName
        End Get
        Set(ByVal Value As String)
            Me.mvarGroupsName = Value
            ' An empty or Nothing name is stored in the field but leaves TextBox1 showing its
            ' previous text.
            If (Not String.IsNullOrEmpty(Value)) Then
                Me.TextBox1.Text = Value
            End If
        End Set
    End Property

#End Region

#Region " Initialise control state "
    ''' <summary>
    ''' Adds one item per parser member and stores the member in Tag, which OnButtonOk and OnTSSave
    ''' read back. Measures get image 30, or 31 when the cube measure has a non-empty
    ''' MemberExpression or is not found among the cube measures at all. Other members get image 33,
    ''' or 34 when they are one of the hierarchy's local calculated members. All items are then
    ''' checked.
    ''' </summary>
    Private Sub InitailiseControlState(ByRef MyMembers As QueryTableParserMembers)
        Me.Cursor = Cursors.WaitCursor
        Me.mvarFirstPass = True
        Try
            ' An empty or Nothing collection leaves the list empty; the guard reset and cursor
            ' restore below still run because they follow the Try block.
            If (MyMembers Is Nothing) Then
                Exit Try
            End If
            If (MyMembers.Count <= 0) Then
                Exit Try
            End If

            Dim MyItem As ListViewItem
            Dim Member As QueryTableParserMember

            Me.ListViewControl.SmallImageList = Me.ImageList16Olap

            If (Me.Heirarchy.IsMeasureHierarchy) Then
                Dim Measures As Measures = Me.Cube.Measures
                For Each Member In MyMembers
                    MyItem = Me.ListViewControl.Items.Add(Member.Caption)
                    MyItem.ImageIndex = 30
                    ' When the cube has no measures, every measure item keeps image 30.
                    If ((Not Measures Is Nothing) AndAlso (Measures.Count > 0)) Then
                        If (Not Measures.ItemByUniqueName(Member.UniqueName) Is Nothing) Then
                            If (Not (CType(Measures.ItemByUniqueName(Member.UniqueName), BaseMember).MemberExpression = "")) Then
                                MyItem.ImageIndex = 31
                            End If
                        Else
                            MyItem.ImageIndex = 31
                        End If
                    End If
                    MyItem.Tag = Member
                Next Member
            Else
                Dim MyCalculatedMembers As LocalCalculatedMembers = Nothing
                If (Me.Heirarchy.IsLocalCalculatedMembersAvailable) Then
                    MyCalculatedMembers = Me.Heirarchy.GetLocalCalculatedMembers
                End If

                For Each Member In MyMembers
                    MyItem = Me.ListViewControl.Items.Add(Member.Caption)
                    MyItem.ImageIndex = 33
                    If ((Not MyCalculatedMembers Is Nothing) AndAlso (MyCalculatedMembers.Count > 0)) Then
                        If (Not MyCalculatedMembers.ItembyUniqueName(Member.UniqueName) Is Nothing) Then
                            MyItem.ImageIndex = 34
                        End If
                    End If
                    MyItem.Tag = Member
                Next Member
            End If
            ' Checking all here also clears the guard and runs UpdateButtonStatus, so the buttons
            ' reflect the filled list.
            Me.OnTSCheckAll(Nothing, EventArgs.Empty)

        Catch ex As Exception
        End Try
        ' Placed after the Try block so the guard is released even if filling throws.
        Me.mvarFirstPass = False
        Me.Cursor = Cursors.Default
    End Sub


    ''' <summary>
    ''' Same fill as the parser overload, but Tag holds an AdomdClient.Member and non-measure
    ''' captions can carry a prefix from d. For example, if d("[Store].[A]") is "2" and the caption
    ''' is "North", the item reads "2 - North".
    ''' </summary>
    Private Sub InitailiseControlState(ByRef MyMembers As QueryAdomdCellMembers)
        Me.Cursor = Cursors.WaitCursor
        Me.mvarFirstPass = True
        Try
            If (MyMembers Is Nothing) Then
                Exit Try
            End If
            If (MyMembers.Count <= 0) Then
                Exit Try
            End If

            Dim MyItem As ListViewItem
            Dim Member As Microsoft.AnalysisServices.AdomdClient.Member


            Me.ListViewControl.SmallImageList = Me.ImageList16Olap

            If (Me.Heirarchy.IsMeasureHierarchy) Then
                Dim Measures As Measures = Me.Cube.Measures
                For Each Member In MyMembers
                    Me.mvarFirstPass = True
                    MyItem = Me.ListViewControl.Items.Add(Member.Caption)
                    MyItem.ImageIndex = 30
                    If ((Not Measures Is Nothing) AndAlso (Measures.Count > 0)) Then
                        If (Not Measures.ItemByUniqueName(Member.UniqueName) Is Nothing) Then
                            If (Not (CType(Measures.ItemByUniqueName(Member.UniqueName), BaseMember).MemberExpression = "")) Then
                                MyItem.ImageIndex = 31
                            End If
                        Else
                            MyItem.ImageIndex = 31
                        End If
                    End If
                    MyItem.Tag = Member
                Next Member
            Else
                Dim MyCalculatedMembers As LocalCalculatedMembers = Nothing
                If (Me.Heirarchy.IsLocalCalculatedMembersAvailable) Then
                    MyCalculatedMembers = Me.Heirarchy.GetLocalCalculatedMembers
                End If

                Dim sName As String = ""
                For Each Member In MyMembers
                    Me.mvarFirstPass = True
                    sName = ""

                    ' d must already hold the dictionary loaded by SetButtonIcons; its keys are
                    ' matched against member unique names.
                    If (Me.d.ContainsKey(Member.UniqueName)) Then
                        sName = Me.d(Member.UniqueName).ToString & " - " & Member.Caption
                    Else
                        sName = Member.Caption
                    End If

                    MyItem = Me.ListViewControl.Items.Add(sName)

                    MyItem.ImageIndex = 33
                    If ((Not MyCalculatedMembers Is Nothing) AndAlso (MyCalculatedMembers.Count > 0)) Then
                        If (Not MyCalculatedMembers.ItembyUniqueName(Member.UniqueName) Is Nothing) Then
                            MyItem.ImageIndex = 34
                        End If
                    End If
                    MyItem.Tag = Member
                Next Member
            End If
            Me.OnTSCheckAll(Nothing, EventArgs.Empty)

        Catch ex As Exception
        End Try
        Me.mvarFirstPass = False
        Me.Cursor = Cursors.Default
    End Sub

#End Region

#Region " Function to update the command button status "
    ''' <summary>
    ''' Disables every button first and then re-enables only what the current list state allows, so
    ''' an empty list leaves everything disabled, including OK.
    ''' </summary>
    Private Sub UpdateButtonStatus()
        Try
            Me.TSCreateSet.Enabled = False
            Me.TSCheckAll.Enabled = False
            Me.TSUncheckAll.Enabled = False
            Me.TSMoveDown.Enabled = False
            Me.TSMoveUp.Enabled = False
            Me.ButtonOk.Enabled = False

            If (Me.ListViewControl.Items Is Nothing) Then
                Exit Try
            End If
            If (Me.ListViewControl.Items.Count <= 0) Then
                Exit Try
            End If

            Me.TSCheckAll.Enabled = (Me.ListViewControl.Items.Count > 0)
            Me.TSUncheckAll.Enabled = (Me.ListViewControl.Items.Count > 0)

            Dim MyCheckedItems As Integer = 0
            Dim MyItem As ListViewItem

            ' The loop stops at the first checked item, so MyCheckedItems is only ever 0 or 1 and
            ' serves as a flag rather than a count.
            For Each MyItem In Me.ListViewControl.Items
                If (MyItem.Checked) Then
                    MyCheckedItems = MyCheckedItems + 1
                    Exit For
                End If
            Next MyItem

            Me.ButtonOk.Enabled = (MyCheckedItems > 0)
            ' Creating a named set is offered only for non-measure hierarchies.
            Me.TSCreateSet.Enabled = (MyCheckedItems > 0) AndAlso (Not (Me.Heirarchy.IsMeasureHierarchy))

            If (Not Me.mvarSelectedListItem Is Nothing) Then
                ' Moving needs at least two items. For example, with 5 items and index 4 selected,
                ' Up is enabled and Down is not, because 4 < 4 is false.
                If (Me.ListViewControl.Items.Count > 1) Then
                    Me.TSMoveUp.Enabled = (Me.mvarSelectedListItem.Index > 0)
                    Me.TSMoveDown.Enabled = (Me.mvarSelectedListItem.Index < (Me.ListViewControl.Items.Count - 1))
                End If

                'Set the common selected item
                Me.ListViewControl.SelectedItems.Clear()
                Me.mvarSelectedListItem.Selected = True
            End If

        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region " Move up/down routine "
    ''' <summary>
    ''' Moves the single selected item by removing a copy and inserting it one place away; Sorting
    ''' is set to None so that the insertion index holds. For example, in A,B,C moving B down
    ''' removes it (count becomes 2) and inserts it at Min(2,2)=2, giving A,C,B. Moving up from
    ''' index 0 uses Max(-1,0)=0, so the item stays at the top.
    ''' </summary>
    Private Sub MoveUpDown(ByVal MoveUp As Boolean)
        Dim MyNewItem As Object
        Dim MyItemIndex As Integer = 0
        Dim MyNewItemIndex As Integer = 0

        Me.mvarSelectedListItem = Nothing
        Me.ListViewControl.Sorting = SortOrder.None

        If (Me.ListViewControl.SelectedItems.Count = 1) Then
            Me.ListViewControl.BeginUpdate()
            MyNewItem = Me.ListViewControl.SelectedItems(0).Clone
            MyItemIndex = Me.ListViewControl.SelectedItems(0).Index
            Me.ListViewControl.Items.Remove(Me.ListViewControl.SelectedItems(0))
            If (MoveUp) Then
                MyNewItemIndex = System.Math.Max(MyItemIndex - 1, 0)
                Me.ListViewControl.Items.Insert(MyNewItemIndex, CType(MyNewItem, ListViewItem))
            Else
                MyNewItemIndex = System.Math.Min(MyItemIndex + 1, Me.ListViewControl.Items.Count)
                Me.ListViewControl.Items.Insert(MyNewItemIndex, CType(MyNewItem, ListViewItem))
            End If
            Me.ListViewControl.EndUpdate()
        End If

        ' When there is not exactly one selected item, MyNewItemIndex stays 0 and the first item
        ' becomes the selection.
        Me.ListViewControl.Items(MyNewItemIndex).Selected = True
        Me.mvarSelectedListItem = Me.ListViewControl.Items(MyNewItemIndex)

        Me.mvarSelectedListItem.Selected = True
        Me.UpdateButtonStatus()

    End Sub

#End Region

#Region " Public properties "
    ''' <summary>
    ''' Read only on the first activation, so assigning a new collection after the form has been
    ''' shown does not refill the list.
    ''' </summary>
    Public Property Members() As Object
        Get
            Return mvarMembers
        End Get
        Set(ByVal value As Object)
            mvarMembers = value
        End Set
    End Property

    Public ReadOnly Property Heirarchy() As Heirarchy
        Get
            Return Me.mvarHeirarchy
        End Get
    End Property

    Public ReadOnly Property Cube() As Cube
        Get
            Return Me.mvarHeirarchy.Cube
        End Get
    End Property

    ''' <summary>
    ''' Checked unique names joined with ",|" and without braces, for example "[M].[a],|[M].[b]";
    ''' OnButtonOk sets it.
    ''' </summary>
    Public ReadOnly Property MdxCommand() As String
        Get
            Return Me.mvarMdxCommand
        End Get
    End Property

    ''' <summary>
    ''' True only after OK is pressed with at least one member checked; Cancel sets it back to
    ''' False.
    ''' </summary>
    Public ReadOnly Property DialogOk() As Boolean
        Get
            Return mvarDialogOk
        End Get
    End Property

    Public Property WithMemberExpression() As String
        Get
            Return mvarWithMemberExpression
        End Get
        Set(ByVal Value As String)
            mvarWithMemberExpression = Value
        End Set
    End Property

#End Region

#Region " Listview control item checked event handler "
    ''' <summary>
    ''' Outside bulk updates, the item whose check state changed becomes the tracked item, so the
    ''' move buttons then act on it.
    ''' </summary>
    Private Sub OnListViewControlItemChecked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles ListViewControl.ItemChecked
        If (Me.mvarFirstPass) Then
            Exit Sub
        End If

        Me.mvarSelectedListItem = Nothing
        If (Not e.Item Is Nothing) Then
            Me.mvarSelectedListItem = e.Item
        End If

        UpdateButtonStatus()
    End Sub

#End Region

#Region " Listview control resize event handler "
    Private Sub OnListViewControlResize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListViewControl.Resize
        Try
            ' Keeps the single column at 95% of the control width, for example 380 pixels in a
            ' 400-pixel list; a missing column throws, and the exception is swallowed.
            Me.ListViewControl.Columns(0).Width = CInt(Me.ListViewControl.Width * 0.95)
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region " Listview control Mousedown event handler "
    ''' <summary>
    ''' Resets the selection and buttons first, so a click on empty space or on an item with no Tag
    ''' leaves the move buttons disabled.
    ''' </summary>
    Private Sub OnListViewControlMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewControl.MouseDown
        Me.TSMoveUp.Enabled = False
        Me.TSMoveDown.Enabled = False
        Me.mvarSelectedListItem = Nothing
        Me.UpdateButtonStatus()


        If (Me.ListViewControl.Items Is Nothing) Then
            Exit Sub
        End If
        If (Me.ListViewControl.Items.Count <= 0) Then
            Exit Sub
        End If

        Me.mvarSelectedListItem = Me.NodeHitTest(e.X, e.Y)
        If (Me.mvarSelectedListItem Is Nothing) Then
            Exit Sub
        End If

        If (Me.mvarSelectedListItem.Tag Is Nothing) Then
            Exit Sub
        End If

        Me.UpdateButtonStatus()
    End Sub

#End Region

#Region " Listview control hit test "
    ''' <summary>
    ''' Returns the item only when the point also lies inside the item's Bounds; otherwise it
    ''' returns Nothing.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As ListViewItem
        Dim Item As ListViewItem = Me.ListViewControl.GetItemAt(x, y)

        If (Item IsNot Nothing) Then
            Dim Location As New Point
            Location.X = x
            Location.Y = y

            If Item.Bounds.Contains(Location) Then
                Return Item
            End If
        End If

        Return Nothing
    End Function

#End Region

#Region " Toolstrip event handlers "
    ''' <summary>
    ''' Raises the guard so that setting each Checked value skips the ItemChecked handler, then
    ''' refreshes the buttons once. On an empty list the early Exit Sub skips that refresh.
    ''' </summary>
    Private Sub OnTSCheckAll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSCheckAll.Click
        Try
            If (Me.ListViewControl.Items Is Nothing) Then
                Exit Sub
            End If
            If (Me.ListViewControl.Items.Count <= 0) Then
                Exit Sub
            End If
            Me.mvarFirstPass = True
            Dim MyItem As ListViewItem
            For Each MyItem In Me.ListViewControl.Items
                MyItem.Checked = True
            Next MyItem
            Me.mvarFirstPass = False
        Catch ex As Exception
        End Try
        Me.mvarFirstPass = False
        Me.UpdateButtonStatus()
    End Sub

    Private Sub OnTSMoveDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSMoveDown.Click
        Me.MoveUpDown(False)
    End Sub


    Private Sub OnTSMoveUp(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSMoveUp.Click
        Me.MoveUpDown(True)
    End Sub

    ''' <summary>
    ''' Builds a brace-wrapped list of the checked members, passes it through
    ''' CommonRoutines.OptimizeMdxCommand and opens the calculated-set editor on this hierarchy with
    ''' the kind "Set". The editor's LocalCalculatedSet is read only when the editor reports
    ''' DialogOk.
    ''' </summary>
    Private Sub OnTSSave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSCreateSet.Click
        Try
            Dim CpStrings As New GarroTix.Strings.CPStrings
            Dim MemberUniqueName As String = ""

            MemberUniqueName = ""

            ' build unique mdx command
            ' -------------------------------------------------------------------------------
            If (Me.ListViewControl.Items Is Nothing) Then
                Exit Sub
            End If
            If (Me.ListViewControl.Items.Count <= 0) Then
                Exit Sub
            End If

            Dim MyItem As ListViewItem

            'Enumerate checked listbox items
            '---------------------------------------------------------------------------
            For Each MyItem In Me.ListViewControl.Items
                If ((MyItem.Checked) AndAlso (Not MyItem.Tag Is Nothing)) Then

                    Select Case MyItem.Tag.GetType
                        Case GetType(QueryTableParserMember)
                            If (Not MemberUniqueName = "") Then
                                MemberUniqueName = MemberUniqueName & ",|"
                            End If
                            MemberUniqueName = MemberUniqueName & CType(MyItem.Tag, QueryTableParserMember).UniqueName
                        Case GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                            If (Not MemberUniqueName = "") Then
                                MemberUniqueName = MemberUniqueName & ",|"
                            End If
                            MemberUniqueName = MemberUniqueName & CType(MyItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                    End Select
                End If
            Next MyItem

            If (MemberUniqueName = "") Then
                MessageBox.Show("Atleast 1 member should be selected", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' For checked members a and b, the text becomes "{|a,|b|}" before optimization.
            MemberUniqueName = "{|" & MemberUniqueName & "|}"
            MemberUniqueName = CommonRoutines.OptimizeMdxCommand(MemberUniqueName)

            Dim MyDialog As DialogCalculatedSetEditor
            Dim MyLocalCalculatedSet As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet = Nothing

            MyDialog = New DialogCalculatedSetEditor(Me.Heirarchy, "Set", MemberUniqueName)
            MyDialog.ImageList16 = Me.ImageList16
            MyDialog.ImageList16Olap = Me.ImageList16Olap
            MyDialog.InitialiseControlState()
            MyDialog.ShowDialog()
            If (Not MyDialog Is Nothing) Then
                If (CType(MyDialog, GarroTix.Forms.FormBase.DialogPopupBaseNoTab).DialogOk) Then
                    MyLocalCalculatedSet = MyDialog.LocalCalculatedSet
                End If
            End If
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here
            ' explicitly.
            MyDialog.Close()
            MyDialog.Dispose()
            MyDialog = Nothing

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors OnTSCheckAll. Afterwards no item is checked, so UpdateButtonStatus disables OK and
    ''' Create Set.
    ''' </summary>
    Private Sub OnTSUncheckAll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSUncheckAll.Click
        Try
            If (Me.ListViewControl.Items Is Nothing) Then
                Exit Sub
            End If
            If (Me.ListViewControl.Items.Count <= 0) Then
                Exit Sub
            End If
            Me.mvarFirstPass = True
            Dim MyItem As ListViewItem
            For Each MyItem In Me.ListViewControl.Items
                MyItem.Checked = False
            Next MyItem
            Me.mvarFirstPass = False
        Catch ex As Exception
        End Try
        Me.mvarFirstPass = False
        Me.UpdateButtonStatus()
    End Sub
#End Region

#Region " Main buttonbar event handlers "
    Private Sub OnButtonCancel(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Try
            Me.mvarDialogOk = False
            ' The form is hidden rather than closed, so the caller can still read DialogOk and the
            ' group properties.
            Me.Hide()
        Catch ex As Exception
        End Try
    End Sub


    Private Sub OnButtonHelp(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
        Try
            If (Not My.Resources.CubePlayerLocalization.Culture Is Nothing) Then
                ' The hr-HR culture gets the Croatian help topic; the invariant culture (empty
                ' name) and every other culture fall through to the en_US topic.
                Select Case My.Resources.CubePlayerLocalization.Culture.Name.ToString
                    Case "hr-HR"
                        Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Connectors.MSOlap80.Constants.HTMLHelp.Mappings.DialogOrganizeDimensionMembers, Connectors.MSOlap80.Constants.LanguageEnum.hr_HR)
                        Exit Sub
                    Case ""
                        Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Connectors.MSOlap80.Constants.HTMLHelp.Mappings.DialogOrganizeDimensionMembers, Connectors.MSOlap80.Constants.LanguageEnum.en_US)
                        Exit Sub
                End Select
            End If

            Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Connectors.MSOlap80.Constants.HTMLHelp.Mappings.DialogOrganizeDimensionMembers, Connectors.MSOlap80.Constants.LanguageEnum.en_US)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds MdxCommand from the checked items in their current list order, so reordering with
    ''' the move buttons changes the output. Items whose Tag is neither member type are skipped.
    ''' </summary>
    Private Sub OnButtonOk(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        Try
            Dim CpStrings As New GarroTix.Strings.CPStrings

            mvarMdxCommand = ""

            If (Me.ListViewControl.Items Is Nothing) Then
                Exit Sub
            End If
            If (Me.ListViewControl.Items.Count <= 0) Then
                Exit Sub
            End If

            Dim MyItem As ListViewItem

            'Enumerate checked listbox items
            '---------------------------------------------------------------------------
            For Each MyItem In Me.ListViewControl.Items
                If ((MyItem.Checked) AndAlso (Not MyItem.Tag Is Nothing)) Then

                    Select Case MyItem.Tag.GetType
                        Case GetType(QueryTableParserMember)
                            If (Not Me.mvarMdxCommand = "") Then
                                Me.mvarMdxCommand = Me.mvarMdxCommand & ",|"
                            End If
                            Me.mvarMdxCommand = Me.mvarMdxCommand & CType(MyItem.Tag, QueryTableParserMember).UniqueName

                        Case GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                            If (Not mvarMdxCommand = "") Then
                                mvarMdxCommand = mvarMdxCommand & ",|"
                            End If
                            mvarMdxCommand = mvarMdxCommand & CType(MyItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                    End Select
                End If
            Next MyItem
        Catch ex As Exception
        End Try

        ' Placed outside the Try block so the empty-selection check also runs after an exception;
        ' in that case the dialog stays open and DialogOk keeps its previous value.
        If (Me.mvarMdxCommand = "") Then
            MessageBox.Show("Atleast 1 member should be selected", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Me.mvarDialogOk = True

        ' Hiding keeps the form and its results alive for the caller.
        Me.Hide()
    End Sub
#End Region

#Region " Set button bar icons etc "
    ''' <summary>
    ''' Sets the button images and icon, then loads d from the configuration. When the key is
    ''' absent, an empty dictionary is created, and d is written back, so the key holds a dictionary
    ''' afterwards.
    ''' </summary>
    Public Sub SetButtonIcons()
        Try
            Me.ButtonHelp.Image = Me.ImageList16.Images.Item(ImageIndex.Help16)
            Me.ButtonOk.Image = Me.ImageList16.Images.Item(ImageIndex.IconOk)
            Me.ButtonCancel.Image = Me.ImageList16.Images.Item(ImageIndex.IconCancel)
            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32()
            Me.d = Me.mvarIConfiguration.GetValue(Of Dictionary(Of String, String))("UserGroupsCollection")
            If d Is Nothing Then
                d = New Dictionary(Of String, String)
            End If
            Dim iter As IEnumerator(Of KeyValuePair(Of String, String)) = d.GetEnumerator()
            Dim k As Integer = d.Count()
            While iter.MoveNext()
                Dim key As String = iter.Current.Key()
                Dim name As String = iter.Current.Value()
            End While

            Me.mvarIConfiguration.SetValue("UserGroupsCollection", Me.d)
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region " OnActivated event handler - only called first time form is created "
    ''' <summary>
    ''' Activated fires on every activation; clearing mvarPrepare first makes the list fill happen
    ''' only once. The dispatch matches the exact runtime type, so a derived collection type matches
    ''' neither case.
    ''' </summary>
    Private Sub OnMeActivated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        If ((Me.mvarPrepare)) Then
            Me.mvarPrepare = False
            If (Not Me.mvarMembers Is Nothing) Then

                Select Case Me.mvarMembers.GetType
                    Case (GetType(QueryTableParserMembers))
                        Me.InitailiseControlState(CType(Me.mvarMembers, QueryTableParserMembers))
                    Case (GetType(QueryAdomdCellMembers))
                        Me.InitailiseControlState(CType(Me.mvarMembers, QueryAdomdCellMembers))
                End Select
            End If
        End If

    End Sub
#End Region

#Region " OnKeyDown event handler "
    ''' <summary>
    ''' Because KeyPreview is on, Enter runs OK even while TextBox1 or the list has focus.
    ''' </summary>
    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If (e.KeyCode = Keys.Enter) Then
            Me.OnButtonOk(Nothing, EventArgs.Empty)
        ElseIf (e.KeyCode = Keys.Escape) Then
            Me.OnButtonCancel(Nothing, EventArgs.Empty)
        ElseIf (e.KeyCode = Keys.F1) Then
            Me.OnButtonHelp(Nothing, EventArgs.Empty)
        End If
    End Sub

#End Region

#Region " Some events "
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        ' Setting the property already updates the checkbox and visibility; the branch below
        ' repeats that visibility update.
        Me.DoWeHaveGroups = Me.CheckBox1.Checked
        If Me.DoWeHaveGroups Then
            Me.LabelGroupNumber.Visible = True
            Me.GroupNumber.Visible = True
            Me.TextBox1.Visible = True
        Else
            Me.LabelGroupNumber.Visible = False
            Me.GroupNumber.Visible = False
            Me.TextBox1.Visible = False
        End If
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        ' Only non-empty text is stored, so clearing the box leaves GroupsName holding the last
        ' non-empty name.
        If Me.TextBox1.Text <> "" Then Me.GroupsName() = Me.TextBox1.Text
    End Sub

#End Region

End Class
End Namespace
