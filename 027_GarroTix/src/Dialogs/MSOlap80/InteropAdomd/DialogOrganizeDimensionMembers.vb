' Lets the user choose, order and check the members of one hierarchy, then turns the checked rows
' into a list of unique names. The caller sets Members, and on the first Activated event
' OnMeActivated fills the list view with one row per member, each row tagged with its source
' member object. Checking, clicking and moving rows all end in UpdateButtonStatus, which rebuilds
' the toolbar and OK state. mvarFirstPass stops the ItemChecked handler from reacting while code
' checks rows in bulk. OK writes MdxCommand and DialogOk, then hides the form. Create Set builds
' the same list wrapped in braces and opens the set editor with it.
Namespace Dialogs.MSOlap80.InteropAdomd
Public Class DialogOrganizeDimensionMembers
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    ''' <summary>
    ''' Source hierarchy. Whether it is the measure hierarchy decides the row icons and whether
    ''' Create Set can be enabled, and Cube is read through it.
    ''' </summary>
    Private mvarHeirarchy As Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
    ''' <summary>
    ''' Row that the move buttons act on. UpdateButtonStatus selects it again after clearing the
    ''' list view's selection.
    ''' </summary>
    Private mvarSelectedListItem As ListViewItem
    ''' <summary>
    ''' Set only by the OK and Cancel handlers, so the caller can tell which one closed the dialog.
    ''' </summary>
    Private mvarDialogOk As Boolean
    ''' <summary>
    ''' Unique names of the checked rows in list order, joined by ",|". OnButtonOk fills it.
    ''' </summary>
    Private mvarMdxCommand As String
    ''' <summary>
    ''' True while code changes check marks in bulk or fills the list, so
    ''' OnListViewControlItemChecked returns early instead of updating buttons for every row.
    ''' </summary>
    Private mvarFirstPass As Boolean
    Private mvarWithMemberExpression As String
    ''' <summary>
    ''' True until the first Activated event, so the list is filled only once, even if the form is
    ''' activated many times.
    ''' </summary>
    Private mvarPrepare As Boolean
    ''' <summary>
    ''' Held as Object. OnMeActivated fills the list only when its exact runtime type is one of the
    ''' two member collection types, and any other value leaves the list empty.
    ''' </summary>
    Private mvarMembers As Object

    Public Sub New(ByRef MyHeirarchy As Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
        MyBase.New()
        Me.InitializeComponent()

        ' Lets the form see Enter, Escape and F1 in OnMeKeyDown before the focused control does.
        Me.KeyPreview = True
        mvarHeirarchy = MyHeirarchy
        mvarSelectedListItem = Nothing
        mvarMdxCommand = ""
        mvarFirstPass = True
        mvarWithMemberExpression = ""
        mvarPrepare = True
        ' A failed resource lookup is swallowed, and any control not yet assigned keeps its
        ' designer text.
        Try
            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_ORGANIZE_MEMBERS_TITLE

            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            Me.TSCreateSet.Text = My.Resources.CubePlayerLocalization.MENU_CREATE_SET
            Me.TSMoveUp.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_UP
            Me.TSMoveDown.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_DOWN
            Me.TSCheckAll.Text = My.Resources.CubePlayerLocalization.MENU_CHECK_ALL
            Me.TSUncheckAll.Text = My.Resources.CubePlayerLocalization.MENU_UNCHECK_ALL

        Catch ex As Exception

        End Try

        InitColors()

    End Sub

    Public Sub InitColors()
        Try
            ' Select Case True runs only the first case whose renderer type matches the current
            ' ToolStripManager renderer exactly. An unknown renderer falls to the Office2010Blue
            ' style.
            Select Case True
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                    Me.PanelBottom.BackColor = Color.FromArgb(142, 142, 142)
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
                    Me.PanelBottom.BackColor = Color.FromArgb(232, 232, 232)
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                    Me.BackColor = Color.White
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
                Case Else
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
            End Select
            ' Runs after every case, so the form background is always white, and only the visual
            ' style and the bottom panel colour differ between renderers.
            Me.BackColor = Color.White

        Catch ex As Exception
            Me.BackColor = Color.White

        End Try



    End Sub

#Region " Internal Methods "

    ''' <summary>
    ''' Fills the list from parsed query members, one row per member in collection order, then
    ''' checks every row. mvarFirstPass stays true throughout, so the list's ItemChecked events
    ''' change no state.
    ''' </summary>
    Private Sub InitailiseControlState(ByRef MyMembers As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers)
        Me.Cursor = Cursors.WaitCursor
        mvarFirstPass = True
        Try
            ' With a null or empty collection, the list stays empty and the method still resets
            ' the flag and the cursor below.
            If (MyMembers Is Nothing) Then Exit Try
            If (MyMembers.Count <= 0) Then Exit Try
            Dim MyNewItem As ListViewItem
            Dim MyMember As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember
            Me.ListViewControl.SmallImageList = Me.ImageList16Olap
            ' Measure rows start with image 30. They switch to 31 when the cube's measure with the
            ' same unique name has a non-empty MemberExpression, or when the cube has measures but
            ' none with that name.
            If (Heirarchy.IsMeasureHierarchy = True) Then
                Dim MyMeasures As Connectors.MSOlap80.AdomdInterop.Server.Measures = Cube.Measures
                For Each MyMember In MyMembers
                    MyNewItem = ListViewControl.Items.Add(MyMember.Caption)
                    MyNewItem.ImageIndex = 30
                    If ((MyMeasures IsNot Nothing) AndAlso (MyMeasures.Count > 0)) Then
                        If (MyMeasures.ItemByUniqueName(MyMember.UniqueName) IsNot Nothing) Then
                            If (CType(MyMeasures.ItemByUniqueName(MyMember.UniqueName), Connectors.MSOlap80.AdomdInterop.Server.BaseMember).MemberExpression <> "") Then
                                MyNewItem.ImageIndex = 31
                            End If
                        Else
                            MyNewItem.ImageIndex = 31
                        End If
                    End If
                    ' The tag keeps the member itself. OK and Create Set read UniqueName from it,
                    ' and the type of the tag picks the cast.
                    MyNewItem.Tag = MyMember
                Next
            Else
                Dim MyLocalCalculatedMembers As Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMembers = Nothing
                ' Local calculated members are fetched only when the hierarchy reports them as
                ' available. A row's image becomes 34 instead of 33 only when its unique name is
                ' found among them.
                If (Heirarchy.IsLocalCalculatedMembersAvailable = True) Then MyLocalCalculatedMembers = Heirarchy.GetLocalCalculatedMembers
                For Each MyMember In MyMembers
                    MyNewItem = ListViewControl.Items.Add(MyMember.Caption)
                    MyNewItem.ImageIndex = 33
                    If ((MyLocalCalculatedMembers IsNot Nothing) AndAlso (MyLocalCalculatedMembers.Count > 0)) Then
                        If (MyLocalCalculatedMembers.ItembyUniqueName(MyMember.UniqueName) IsNot Nothing) Then
                            MyNewItem.ImageIndex = 34
                        End If
                    End If
                    MyNewItem.Tag = MyMember
                Next
            End If

            ' Checks every row. OnTSCheckAll raises and clears mvarFirstPass itself and then runs
            ' UpdateButtonStatus, so OK is enabled as soon as the list is filled.
            Me.OnTSCheckAll(Nothing, EventArgs.Empty)
        Catch ex As Exception

        End Try
        ' Also reached after an exception or an empty collection, so user check changes are
        ' handled from here on.
        mvarFirstPass = False
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Same steps as the overload above, for cell members. Each row's tag is an AdomdClient Member,
    ''' which the OK and Create Set handlers recognise by its type.
    ''' </summary>
    Private Sub InitailiseControlState(ByRef MyMembers As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAdomdCellMembers)
        Me.Cursor = Cursors.WaitCursor
        mvarFirstPass = True
        Try
            If (MyMembers Is Nothing) Then Exit Try
            If (MyMembers.Count <= 0) Then Exit Try
            Dim MyNewItem As ListViewItem
            Dim MyMember As Microsoft.AnalysisServices.AdomdClient.Member
            Me.ListViewControl.SmallImageList = Me.ImageList16Olap
            If (Heirarchy.IsMeasureHierarchy = True) Then
                Dim MyMeasures As Connectors.MSOlap80.AdomdInterop.Server.Measures = Cube.Measures
                For Each MyMember In MyMembers
                    MyNewItem = ListViewControl.Items.Add(MyMember.Caption)
                    MyNewItem.ImageIndex = 30
                    If ((MyMeasures IsNot Nothing) AndAlso (MyMeasures.Count > 0)) Then
                        If (MyMeasures.ItemByUniqueName(MyMember.UniqueName) IsNot Nothing) Then
                            If (CType(MyMeasures.ItemByUniqueName(MyMember.UniqueName), Connectors.MSOlap80.AdomdInterop.Server.BaseMember).MemberExpression <> "") Then
                                MyNewItem.ImageIndex = 31
                            End If
                        Else
                            MyNewItem.ImageIndex = 31
                        End If
                    End If
                    MyNewItem.Tag = MyMember
                Next
            Else
                Dim MyLocalCalculatedMembers As Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMembers = Nothing
                If (Heirarchy.IsLocalCalculatedMembersAvailable = True) Then MyLocalCalculatedMembers = Heirarchy.GetLocalCalculatedMembers
                For Each MyMember In MyMembers
                    MyNewItem = ListViewControl.Items.Add(MyMember.Caption)
                    MyNewItem.ImageIndex = 33
                    If ((MyLocalCalculatedMembers IsNot Nothing) AndAlso (MyLocalCalculatedMembers.Count > 0)) Then
                        If (MyLocalCalculatedMembers.ItembyUniqueName(MyMember.UniqueName) IsNot Nothing) Then
                            MyNewItem.ImageIndex = 34
                        End If
                    End If
                    MyNewItem.Tag = MyMember
                Next
            End If

            Me.OnTSCheckAll(Nothing, EventArgs.Empty)
        Catch ex As Exception

        End Try
        mvarFirstPass = False
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Disables every action first, then enables each one only when the current list, checks and
    ''' selection allow it. It can be called after any change.
    ''' </summary>
    Private Sub UpdateButtonStatus()
        Try
            TSCreateSet.Enabled = False
            TSCheckAll.Enabled = False
            TSUncheckAll.Enabled = False
            TSMoveDown.Enabled = False
            TSMoveUp.Enabled = False
            ButtonOk.Enabled = False

            If (ListViewControl.Items Is Nothing) Then Exit Try
            If (ListViewControl.Items.Count <= 0) Then Exit Try

            ' Both stay enabled whether or not rows are already checked, as long as the list has
            ' rows.
            Me.TSCheckAll.Enabled = (ListViewControl.Items.Count > 0)
            Me.TSUncheckAll.Enabled = (ListViewControl.Items.Count > 0)

            ' The loop stops at the first checked row, so MyCheckedCount is only ever 0 or 1. It
            ' answers whether anything is checked, not how many rows are.
            Dim MyCheckedCount As Integer = 0
            For Each MyItem As ListViewItem In ListViewControl.Items
                If (MyItem.Checked = True) Then
                    MyCheckedCount += 1
                    Exit For
                End If
            Next

            Me.ButtonOk.Enabled = (MyCheckedCount > 0)

            ' A set can be created only from checked rows of a hierarchy that is not the measure
            ' hierarchy.
            Me.TSCreateSet.Enabled = ((MyCheckedCount > 0) AndAlso (Me.Heirarchy.IsMeasureHierarchy = False))
            If (mvarSelectedListItem IsNot Nothing) Then
                ' With rows A,B,C and C tracked at index 2, Move Up is enabled and Move Down is
                ' not. With a single row, both stay disabled.
                If (ListViewControl.Items.Count > 1) Then
                    Me.TSMoveUp.Enabled = (mvarSelectedListItem.Index > 0)
                    Me.TSMoveDown.Enabled = (mvarSelectedListItem.Index < (ListViewControl.Items.Count - 1))
                End If
                ' Clearing and reselecting leaves the tracked row as the only selected one, which
                ' MoveUpDown needs because it acts only when exactly one row is selected.
                ListViewControl.SelectedItems.Clear()
                mvarSelectedListItem.Selected = True
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Removes the selected item and inserts its clone one place higher or lower. With A,B,C and B
    ''' selected (index 1), moving up gives B,A,C and selects index 0. The first row moved up and
    ''' the last row moved down stay where they are.
    ''' </summary>
    Private Sub MoveUpDown(ByVal MoveUp As Boolean)
        Dim ItemToMove As Object
        Dim MyIndex As Integer
        Dim FinalIndex As Integer = 0

        ' Sorting is turned off so the inserted row stays at the index it is given and is not
        ' re-sorted.
        mvarSelectedListItem = Nothing
        ListViewControl.Sorting = SortOrder.None

        ' The clone keeps text, image, tag and check state. With no single selected row, nothing
        ' moves and FinalIndex stays 0, so the first row is selected below.
        If (ListViewControl.SelectedItems.Count = 1) Then
            ListViewControl.BeginUpdate()
            ItemToMove = ListViewControl.SelectedItems(0).Clone
            MyIndex = ListViewControl.SelectedItems(0).Index
            ListViewControl.Items.Remove(ListViewControl.SelectedItems(0))
            If (MoveUp = True) Then
                FinalIndex = System.Math.Max(MyIndex - 1, 0)
                ListViewControl.Items.Insert(FinalIndex, CType(ItemToMove, ListViewItem))
            Else
                ' Moving down with A,B,C and B selected: removing B leaves A,C with a count of 2,
                ' so Min(2, 2) puts B at index 2, giving A,C,B.
                FinalIndex = System.Math.Min(MyIndex + 1, ListViewControl.Items.Count)
                ListViewControl.Items.Insert(FinalIndex, CType(ItemToMove, ListViewItem))
            End If
            Me.ListViewControl.EndUpdate()
        End If

        ' The tracked row is set to the clone at its new index, so UpdateButtonStatus computes the
        ' move buttons from the new position.
        Me.ListViewControl.Items.Item(FinalIndex).Selected = True
        mvarSelectedListItem = Me.ListViewControl.Items.Item(FinalIndex)
        mvarSelectedListItem.Selected = True

        Me.UpdateButtonStatus()
    End Sub

    ''' <summary>
    ''' Must be set before the form is first activated. Afterwards the list is not rebuilt.
    ''' </summary>
    Public Property Members() As Object
        Get
            Return mvarMembers
        End Get
        Set(ByVal value As Object)
            mvarMembers = value
        End Set
    End Property
#End Region

#Region " Public Properties "

    Public ReadOnly Property Heirarchy() As Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
        Get
            Return mvarHeirarchy
        End Get
    End Property

    Public ReadOnly Property Cube() As Connectors.MSOlap80.AdomdInterop.Server.Cube
        Get
            ' Reads through mvarHeirarchy without a null check, so it depends on the hierarchy
            ' passed to the constructor.
            Return mvarHeirarchy.Cube
        End Get
    End Property


    Public ReadOnly Property MdxCommand() As String
        Get
            Return mvarMdxCommand
        End Get
    End Property

    Public ReadOnly Property DialogOk() As Boolean
        Get
            Return mvarDialogOk
        End Get
    End Property

    Public Property WithMemberExpression() As String
        Get
            Return Me.mvarWithMemberExpression
        End Get
        Set(ByVal Value As String)
            mvarWithMemberExpression = Value
        End Set
    End Property


#End Region

#Region " Control Event Handlers "

    Private Sub OnListViewControlItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles ListViewControl.ItemChecked
        ' Ignored while rows are filled or bulk checked, so those changes don't run
        ' UpdateButtonStatus once per row.
        If (mvarFirstPass = True) Then Exit Sub

        mvarSelectedListItem = Nothing

        If (e.Item IsNot Nothing) Then mvarSelectedListItem = e.Item
        UpdateButtonStatus()
    End Sub

    Private Sub OnListViewControlResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.Resize
        Try
            ' Keeps the single column at 95 percent of the list width, so a 400 pixel list gets a
            ' 380 pixel column. An exception, such as when the list has no column, is ignored.
            Me.ListViewControl.Columns.Item(0).Width = Me.ListViewControl.Width * 0.95
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Resets the tracked row and disables the move buttons first, so a click on empty space leaves
    ''' nothing to move.
    ''' </summary>
    Private Sub OnListViewControlMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewControl.MouseDown
        Me.TSMoveUp.Enabled = False
        Me.TSMoveDown.Enabled = False

        mvarSelectedListItem = Nothing
        UpdateButtonStatus()

        If (ListViewControl.Items Is Nothing) Then Exit Sub
        If (ListViewControl.Items.Count <= 0) Then Exit Sub

        ' A click outside every row leaves the tracked row empty. A row without a tag is tracked
        ' but skips the second update.
        mvarSelectedListItem = NodeHitTest(e.X, e.Y)
        If (mvarSelectedListItem Is Nothing) Then Exit Sub
        If (mvarSelectedListItem.Tag Is Nothing) Then Exit Sub

        UpdateButtonStatus()
    End Sub

    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As ListViewItem
        Dim Pt As Point
        Dim ItemRect As Rectangle

        ' GetItemAt finds the row at the point, and the Bounds check keeps only a hit that falls
        ' inside that row's rectangle.
        Dim HitItem As ListViewItem = Me.ListViewControl.GetItemAt(x, y)

        If (HitItem IsNot Nothing) Then
            Pt = New Point
            Pt.X = x
            Pt.Y = y

            ItemRect = HitItem.Bounds

            If (ItemRect.Contains(Pt) = True) Then
                Return HitItem
            End If
        End If
        Return Nothing
    End Function

#End Region

#Region " Toolbar & Context Menu Handlers"

    Private Sub OnTSCheckAll(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSCheckAll.Click
        Try
            If (ListViewControl.Items Is Nothing) Then Exit Try
            If (ListViewControl.Items.Count <= 0) Then Exit Try
            ' The flag hides the per-row ItemChecked events. It is cleared again after the Try, so
            ' an exception in the loop cannot leave it set.
            mvarFirstPass = True
            For Each MyItem As ListViewItem In ListViewControl.Items
                MyItem.Checked = True
            Next
            mvarFirstPass = False
        Catch ex As Exception

        End Try
        mvarFirstPass = False
        Me.UpdateButtonStatus()
    End Sub

    Private Sub OnTSMoveDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSMoveDown.Click
        Me.MoveUpDown(False)
    End Sub

    Private Sub OnTSMoveUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSMoveUp.Click
        Me.MoveUpDown(True)
    End Sub

    ''' <summary>
    ''' Builds the checked unique names like OnButtonOk, but into a local string, and hands it to
    ''' the calculated set editor. MdxCommand and DialogOk are left unchanged.
    ''' </summary>
    Private Sub OnTSSave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSCreateSet.Click
        Try
            Dim MyStrings As New GarroTix.Strings.CPStrings

            Dim MdxCommand As String = ""
            MdxCommand = ""

            If (ListViewControl.Items Is Nothing) Then Exit Try
            If (ListViewControl.Items.Count <= 0) Then Exit Try
            For Each MyItem As ListViewItem In ListViewControl.Items
                If ((MyItem.Checked = True) AndAlso (MyItem.Tag IsNot Nothing)) Then
                    Select Case True
                        Case MyItem.Tag.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                            ' Rows tagged with other types are skipped. With [A] and [B] checked,
                            ' the string becomes "[A],|[B]".
                            If (MdxCommand <> "") Then MdxCommand &= ",|"
                            MdxCommand &= CType(MyItem.Tag, Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember).UniqueName
                        Case MyItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                            If (MdxCommand <> "") Then MdxCommand &= ",|"
                            MdxCommand &= CType(MyItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                    End Select
                End If
            Next

            If (MdxCommand = "") Then
                System.Windows.Forms.MessageBox.Show("Atleast 1 member should be selected", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Try
            End If

            ' Continuing that example gives "{|[A],|[B]|}", which then goes through
            ' CommonRoutines.OptimizeMdxCommand before the editor gets it.
            MdxCommand = "{|" & MdxCommand & "|}"

            MdxCommand = Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(MdxCommand)

            Dim MyLocalCalculatedSet As Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet = Nothing

            ' The editor is given this dialog's hierarchy, the name "Set" and the command. Its
            ' image lists are set and InitialiseControlState is called before it is shown modally.
            Dim MySetEditor As New DialogCalculatedSetEditor(Me.Heirarchy, "Set", MdxCommand)
            MySetEditor.ImageList16 = Me.ImageList16
            MySetEditor.ImageList16Olap = Me.ImageList16Olap
            MySetEditor.InitialiseControlState()
            MySetEditor.ShowDialog()
            If (MySetEditor IsNot Nothing) Then
                If (MySetEditor.DialogOk = True) Then
                    MyLocalCalculatedSet = MySetEditor.LocalCalculatedSet
                End If
            End If
            ' The editor's result is read before it is closed and disposed.
            MySetEditor.Close()
            MySetEditor.Dispose()
            MySetEditor = Nothing

        Catch ex As Exception

        End Try
    End Sub

    Private Sub OnTSUncheckAll(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSUncheckAll.Click
        Try
            If (ListViewControl.Items Is Nothing) Then Exit Try
            If (ListViewControl.Items.Count <= 0) Then Exit Try
            ' Same bulk pattern as OnTSCheckAll. Afterwards UpdateButtonStatus disables OK and
            ' Create Set because no row is checked.
            mvarFirstPass = True
            For Each MyItem As ListViewItem In ListViewControl.Items
                MyItem.Checked = False
            Next
            mvarFirstPass = False
        Catch ex As Exception

        End Try
        mvarFirstPass = False
        Me.UpdateButtonStatus()
    End Sub

#End Region

#Region " Form Button Handlers "

    ''' <summary>
    ''' The form is hidden rather than closed, so the caller can still read DialogOk after the modal
    ''' call returns.
    ''' </summary>
    Private Sub OnButtonCancel(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Try
            mvarDialogOk = False
            Me.Hide()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub OnButtonHelp(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
        Try
            ' "hr-HR" opens the Croatian help topic. An empty culture name or any other culture
            ' opens the English topic, as does a missing culture.
            If Not My.Resources.CubePlayerLocalization.Culture Is Nothing Then
                Select Case My.Resources.CubePlayerLocalization.Culture.Name.ToString
                    Case "hr-HR"
                        Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Connectors.MSOlap80.Constants.HTMLHelp.Mappings.ORGANIZE_DIMENSION_MEMBERS, Connectors.MSOlap80.Constants.LanguageEnum.Croat)
                        Exit Sub
                    Case ""
                        Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Connectors.MSOlap80.Constants.HTMLHelp.Mappings.ORGANIZE_DIMENSION_MEMBERS, Connectors.MSOlap80.Constants.LanguageEnum.English)
                        Exit Sub
                End Select
            End If
            Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Connectors.MSOlap80.Constants.HTMLHelp.Mappings.ORGANIZE_DIMENSION_MEMBERS, Connectors.MSOlap80.Constants.LanguageEnum.English)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds MdxCommand from the checked rows in their current order. It also runs from the
    ''' Enter key, even when the OK button is disabled, so it checks for an empty result itself.
    ''' </summary>
    Private Sub OnButtonOk(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        Try
            Dim MyStrings As New GarroTix.Strings.CPStrings
            ' Reset first, so pressing OK again after a failed attempt does not append to an
            ' earlier result.
            mvarMdxCommand = ""

            If (ListViewControl.Items Is Nothing) Then Exit Try
            If (ListViewControl.Items.Count <= 0) Then Exit Try
            For Each MyItem As ListViewItem In ListViewControl.Items
                If ((MyItem.Checked = True) AndAlso (MyItem.Tag IsNot Nothing)) Then
                    Select Case True
                        Case MyItem.Tag.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                            If (mvarMdxCommand <> "") Then mvarMdxCommand &= ",|"
                            mvarMdxCommand &= CType(MyItem.Tag, Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember).UniqueName
                        Case MyItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                            If (mvarMdxCommand <> "") Then mvarMdxCommand &= ",|"
                            mvarMdxCommand &= CType(MyItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                    End Select
                End If
            Next
        Catch ex As Exception

        End Try

        ' With nothing checked, a message is shown and the form stays open with DialogOk
        ' unchanged. Otherwise DialogOk becomes true and the form is hidden, keeping MdxCommand
        ' readable.
        If (mvarMdxCommand = "") Then
            System.Windows.Forms.MessageBox.Show("Atleast 1 member should be selected", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            mvarDialogOk = True
            Me.Hide()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Needs ImageList16 to be set before it is called. A missing image or icon is swallowed, and
    ''' the button keeps whatever image it had.
    ''' </summary>
    Public Sub SetButtonIcons()
        Try
            Me.ButtonHelp.Image = Me.ImageList16.Images(ImageIndex.Help16)
            Me.ButtonOk.Image = Me.ImageList16.Images(ImageIndex.IconOk)
            Me.ButtonCancel.Image = Me.ImageList16.Images(ImageIndex.IconCancel)

            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32
        Catch ex As Exception

        End Try
    End Sub


    Private Sub OnMeActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The flag is cleared before filling, so later activations never add the rows a second
        ' time.
        If (mvarPrepare = True) Then
            mvarPrepare = False
            If (mvarMembers IsNot Nothing) Then
                Select Case True
                    ' The runtime type is compared exactly, so each collection type goes to the
                    ' matching InitailiseControlState overload.
                    Case mvarMembers.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers)
                        InitailiseControlState(CType(mvarMembers, Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers))
                    Case mvarMembers.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAdomdCellMembers)
                        InitailiseControlState(CType(mvarMembers, Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAdomdCellMembers))
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enter, Escape and F1 run the OK, Cancel and Help handlers directly. Because KeyPreview is
    ''' set, this happens whichever control has focus.
    ''' </summary>
    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If (e.KeyCode = Windows.Forms.Keys.Enter) Then
            OnButtonOk(Nothing, System.EventArgs.Empty)
        ElseIf (e.KeyCode = Windows.Forms.Keys.Escape) Then
            OnButtonCancel(Nothing, System.EventArgs.Empty)
        ElseIf (e.KeyCode = Windows.Forms.Keys.F1) Then
            OnButtonHelp(Nothing, System.EventArgs.Empty)
        End If
    End Sub
End Class
End Namespace
