' Implements a modal dialog that lists hierarchy members as checkable items and turns the checked
' ones into an MDX filter condition, or hands them to a calculated-set editor as a set expression.
' The caller passes the hierarchy to the constructor and assigns Members; the list is filled once,
' on the first Activated event, by the overload of InitailiseControlState that matches the runtime
' type of Members. The check, button and mouse handlers share mvarSelectedListItem and the
' mvarFirstPass flag, which mutes ItemChecked while items are added or bulk-checked. After the
' form hides itself, the caller reads DialogOk and MdxCommand.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.MSOlap80

Namespace Dialogs.MSOlap80.InteropAdomd
Public Class DialogIsolateDimensionMembers
    Inherits C1.Win.C1Ribbon.C1RibbonForm


#Region "Global vars"
    Private mvarHeirarchy As Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
    Private mvarSelectedListItem As ListViewItem
    Private mvarDialogOk As Boolean
    Private mvarMdxCommand As String
    ''' <summary>
    ''' Muted-handler flag: while True, OnListViewControlItemChecked returns at once, so bulk check
    ''' changes do not refresh the buttons once per item.
    ''' </summary>
    Private mvarFirstPass As Boolean
    Private mvarWithMemberExpression As String
    ''' <summary>
    ''' Holds either a QueryTableParserMembers or a QueryAdomdCellMembers collection; any other type
    ''' is ignored by OnMeActivated and the list stays empty.
    ''' </summary>
    Private mvarMembers As Object
    ''' <summary>
    ''' Starts True and is cleared on the first activation, so reactivating the form never fills the
    ''' list a second time.
    ''' </summary>
    Private mvarPrepare As Boolean
    ''' <summary>
    ''' Set from the constructor argument; within this class it is only stored and otherwise unused.
    ''' </summary>
    Private IsSenderRemove As Boolean = False

#End Region


    ''' <summary>
    ''' The hierarchy is stored as given and supplies both the cube's measures and the unique name
    ''' used when MdxCommand is built; SenderIsRemove only picks the window title.
    ''' </summary>
    Public Sub New(ByRef MyHeirarchy As Connectors.MSOlap80.AdomdInterop.Server.Heirarchy, Optional ByVal SenderIsRemove As Boolean = False)
        MyBase.New()
        InitializeComponent()
        ' Lets the form see Enter, Escape and F1 before the focused control does, which
        ' OnMeKeyDown relies on.
        KeyPreview = True
        mvarHeirarchy = MyHeirarchy
        mvarSelectedListItem = Nothing
        mvarMdxCommand = ""
        mvarFirstPass = True
        mvarWithMemberExpression = ""
        mvarMembers = Nothing
        mvarPrepare = True
        IsSenderRemove = SenderIsRemove
        ' Any failure while reading localized captions is swallowed, leaving the designer texts in
        ' place.
        Try
            If (SenderIsRemove = True) Then
                Me.Text = My.Resources.CubePlayerLocalization.Z0013_REMOVE_MEMBER
            Else
                Me.Text = My.Resources.CubePlayerLocalization.Z0013_ISOLATE_MEMBER
            End If
            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            TSCreateSet.Text = My.Resources.CubePlayerLocalization.MENU_CREATE_SET
            TSCheckAll.Text = My.Resources.CubePlayerLocalization.MENU_CHECK_ALL
            TSUncheckAll.Text = My.Resources.CubePlayerLocalization.MENU_UNCHECK_ALL

        Catch ex As Exception

        End Try

        ' Theme selection runs last, after all captions have been set.
        Me.InitColors()

    End Sub

    ''' <summary>
    ''' Picks the C1 visual style from the exact type of the current ToolStripManager renderer;
    ''' theme is always True, so each branch simply tests whether the renderer is that type, and
    ''' unknown renderers fall back to Office2010Blue.
    ''' </summary>
    Public Sub InitColors()
        Dim theme As Boolean
        Try

            theme = True

            ' Type comparison is exact, so a renderer derived from one of these classes falls
            ' through to the Else branch.
            If theme = (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)) Then

                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black

            ElseIf theme = (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer)) Then

                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                PanelBottom.BackColor = Color.FromArgb(142, 142, 142)


            ElseIf theme = (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer)) Then

                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
                PanelBottom.BackColor = Color.FromArgb(232, 232, 232)

            ElseIf theme = (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)) Then

                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                Me.BackColor = Color.White

            ElseIf theme = (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)) Then

                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
            Else
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
            End If

            ' The form background ends up white on every branch, and also in the Catch, overriding
            ' the white-or-not choice made above; only PanelBottom keeps a theme-specific colour.
            Me.BackColor = Color.White
        Catch ex As Exception
            Me.BackColor = Color.White

        End Try
    End Sub

#Region "Init Control State"
    ''' <summary>
    ''' Fills the list from parsed query members, with each item's Tag holding its member object for
    ''' OnButtonOk and OnTSSave, then checks every item; mvarFirstPass stays True throughout so
    ''' ItemChecked is muted.
    ''' </summary>
    Private Sub InitailiseControlState(ByRef MyMembers As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers)
        Me.Cursor = Cursors.WaitCursor
        mvarFirstPass = True
        Try
            ' A null or empty collection leaves the list empty; the flag and cursor are still
            ' restored below.
            If (MyMembers Is Nothing) Then Exit Try
            If (MyMembers.Count <= 0) Then Exit Try


            Me.ListViewControl.SmallImageList = Me.ImageList16Olap
            Dim MyNode As ListViewItem
            Dim MyMember As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember

            ' Measure hierarchies are compared against the cube's measures; other hierarchies are
            ' compared against the local calculated members, if the hierarchy has any.
            If (Me.Heirarchy.IsMeasureHierarchy = True) Then
                Dim MyMeasures As Measures = Me.Cube.Measures
                For Each MyMember In MyMembers
                    MyNode = ListViewControl.Items.Add(MyMember.Caption)
                    MyNode.ImageIndex = 30

                    If Not (MyMeasures Is Nothing) Then
                        If (MyMeasures.Count > 0) Then
                            ' Index 31 is used when the measure is found with a non-empty
                            ' MemberExpression, or when its unique name is not found among the
                            ' cube's measures at all; a found measure with an empty expression
                            ' keeps 30.
                            If (MyMeasures.ItemByUniqueName(MyMember.UniqueName) IsNot Nothing) Then
                                If Not (MyMeasures.ItemByUniqueName(MyMember.UniqueName).MemberExpression = "") Then
                                    MyNode.ImageIndex = 31
                                End If
                            Else

                                MyNode.ImageIndex = 31
                            End If

                        End If
                    End If
                    MyNode.Tag = MyMember
                Next

            Else

                ' Remains Nothing when the hierarchy reports no local calculated members, in which
                ' case every item keeps image 33.
                Dim MyLocalCalculatedMembers As LocalCalculatedMembers = Nothing
                If (Me.Heirarchy.IsLocalCalculatedMembersAvailable = True) Then
                    MyLocalCalculatedMembers = Me.Heirarchy.GetLocalCalculatedMembers
                End If


                For Each MyMember In MyMembers
                    MyNode = ListViewControl.Items.Add(MyMember.Caption)
                    MyNode.ImageIndex = 33
                    If Not (MyLocalCalculatedMembers Is Nothing) Then
                        If (MyLocalCalculatedMembers.Count > 0) Then
                            If (MyLocalCalculatedMembers.ItembyUniqueName(MyMember.UniqueName) IsNot Nothing) Then
                                MyNode.ImageIndex = 34
                            End If
                        End If
                    End If

                    MyNode.Tag = MyMember
                Next

            End If


            ' Starts with every member checked, which also runs UpdateButtonStatus; OnTSCheckAll
            ' clears mvarFirstPass itself, and the line below clears it again.
            Me.OnTSCheckAll(Nothing, EventArgs.Empty)

        Catch ex As Exception

        End Try

        ' Reset outside the Try so a swallowed exception cannot leave ItemChecked muted.
        mvarFirstPass = False
        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Same filling logic for ADOMD client Member objects, except that it never calls OnTSCheckAll,
    ''' so these items start unchecked and the buttons are not refreshed here.
    ''' </summary>
    Private Sub InitailiseControlState(ByRef MyMembers As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAdomdCellMembers)

        mvarFirstPass = True
        Me.Cursor = Cursors.WaitCursor

        Try
            If (MyMembers Is Nothing) Then Exit Try
            If (MyMembers.Count <= 0) Then Exit Try


            Me.ListViewControl.SmallImageList = Me.ImageList16Olap
            Dim MyNode As ListViewItem
            Dim MyMember As Microsoft.AnalysisServices.AdomdClient.Member

            If (Me.Heirarchy.IsMeasureHierarchy = True) Then
                Dim MyMeasures As Measures = Me.Cube.Measures
                For Each MyMember In MyMembers
                    MyNode = ListViewControl.Items.Add(MyMember.Caption)
                    MyNode.ImageIndex = 30

                    If Not (MyMeasures Is Nothing) Then
                        If (MyMeasures.Count > 0) Then
                            If (MyMeasures.ItemByUniqueName(MyMember.UniqueName) IsNot Nothing) Then
                                If Not (MyMeasures.ItemByUniqueName(MyMember.UniqueName).MemberExpression = "") Then
                                    MyNode.ImageIndex = 31
                                End If
                            Else

                                MyNode.ImageIndex = 31
                            End If

                        End If
                    End If
                    MyNode.Tag = MyMember
                Next

            Else

                Dim MyLocalCalculatedMembers As LocalCalculatedMembers = Nothing
                If (Me.Heirarchy.IsLocalCalculatedMembersAvailable = True) Then
                    MyLocalCalculatedMembers = Me.Heirarchy.GetLocalCalculatedMembers
                End If


                For Each MyMember In MyMembers
                    MyNode = ListViewControl.Items.Add(MyMember.Caption)
                    MyNode.ImageIndex = 33
                    If Not (MyLocalCalculatedMembers Is Nothing) Then
                        If (MyLocalCalculatedMembers.Count > 0) Then
                            If (MyLocalCalculatedMembers.ItembyUniqueName(MyMember.UniqueName) IsNot Nothing) Then
                                MyNode.ImageIndex = 34
                            End If
                        End If
                    End If

                    MyNode.Tag = MyMember
                Next

            End If

        Catch ex As Exception

        End Try

        mvarFirstPass = False
        Me.Cursor = Cursors.Default
    End Sub
#End Region



    ''' <summary>
    ''' Everything is disabled first, so an empty list or any exception leaves Ok, Create Set and
    ''' both check buttons off.
    ''' </summary>
    Private Sub UpdateButtonStatus()
        Try
            Me.TSCreateSet.Enabled = False
            Me.TSCheckAll.Enabled = False
            Me.TSUncheckAll.Enabled = False
            ButtonOk.Enabled = False

            If (ListViewControl.Items Is Nothing) Then Exit Try
            If (ListViewControl.Items.Count <= 0) Then Exit Try

            Me.TSCheckAll.Enabled = (ListViewControl.Items.Count > 0)
            Me.TSUncheckAll.Enabled = (ListViewControl.Items.Count > 0)
            Dim MyNode As ListViewItem
            ' The loop stops at the first checked item, so mycount is only ever 0 or 1 and acts as
            ' an any-checked flag.
            Dim mycount As Integer = 0
            For Each MyNode In ListViewControl.Items
                If (MyNode.Checked = True) Then
                    mycount = mycount + 1
                    Exit For
                End If
            Next
            ButtonOk.Enabled = (mycount > 0)
            ' Building a set is offered only for non-measure hierarchies and only while at least
            ' one item is checked.
            Me.TSCreateSet.Enabled = ((mycount > 0) AndAlso (Me.Heirarchy.IsMeasureHierarchy = False))
            ' Reapplies the remembered item as the sole selection, because clicking a checkbox or
            ' the toolbar can change what is selected.
            If Not (mvarSelectedListItem Is Nothing) Then
                ListViewControl.SelectedItems.Clear()
                mvarSelectedListItem.Selected = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Moves the single selected item by removing a clone and inserting it one position up or down;
    ''' with zero or several selected items only the buttons are refreshed.
    ''' </summary>
    Private Sub MoveUpDown(ByVal MoveUp As Boolean)
        mvarSelectedListItem = Nothing
        If (ListViewControl.SelectedItems.Count = 1) Then
            Dim MyObject As Object = ListViewControl.SelectedItems(0).Clone
            Dim MyIndex As Integer = ListViewControl.SelectedItems(0).Index
            ListViewControl.Items.Remove(ListViewControl.SelectedItems(0))
            If (MoveUp = True) Then
                ListViewControl.Items.Insert(MyIndex - 1, CType(MyObject, ListViewItem))
            Else
                ListViewControl.Items.Insert(MyIndex + 1, CType(MyObject, ListViewItem))
            End If
        End If

        Me.UpdateButtonStatus()
    End Sub


#Region "Properties"
    ''' <summary>
    ''' Must be assigned before the form is first activated; a later assignment is not picked up
    ''' because OnMeActivated runs its fill only once.
    ''' </summary>
    Public Property Members() As Object
        Get

            Return mvarMembers

        End Get
        Set(ByVal Value As Object)

            mvarMembers = Value

        End Set
    End Property

    Public ReadOnly Property Heirarchy() As Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
        Get
            Return mvarHeirarchy
        End Get
    End Property
    ''' <summary>
    ''' Reads through the stored hierarchy, so it throws if the dialog was built with a null
    ''' hierarchy.
    ''' </summary>
    Public ReadOnly Property Cube() As Connectors.MSOlap80.AdomdInterop.Server.Cube
        Get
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
            Return mvarWithMemberExpression
        End Get
        Set(ByVal Value As String)
            mvarWithMemberExpression = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Records the item whose check state changed so that UpdateButtonStatus keeps it selected.
    ''' </summary>
    Private Sub OnListViewControlItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles _
        ListViewControl.ItemChecked
        ' Ignores check changes made while the list is being filled or bulk-checked.
        If (mvarFirstPass = True) Then Exit Sub
        mvarSelectedListItem = Nothing
        If Not (e.Item Is Nothing) Then
            mvarSelectedListItem = e.Item
        End If
        Me.UpdateButtonStatus()
    End Sub
    Private Sub OnListViewControlResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.Resize
        Try
            ' Keeps the first column slightly narrower than the control, e.g. a 400-pixel-wide
            ' list gives a 380-pixel column; a missing column throws and is swallowed.
            ListViewControl.Columns(0).Width = CInt(ListViewControl.Width * 0.95)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Clears the remembered item and refreshes first, so a click on empty space leaves nothing to
    ''' reselect; the second refresh runs only when an item with a Tag was hit.
    ''' </summary>
    Private Sub OnListViewControlMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewControl.MouseDown
        mvarSelectedListItem = Nothing
        Me.UpdateButtonStatus()
        If (Me.ListViewControl.Items Is Nothing) Then Exit Sub
        If (ListViewControl.Items.Count <= 0) Then Exit Sub

        ' Uses NodeHitTest rather than GetItemAt alone, so a point outside the item's bounds
        ' counts as a miss.
        mvarSelectedListItem = Me.NodeHitTest(e.X, e.Y)
        If (mvarSelectedListItem Is Nothing) Then Exit Sub
        If (mvarSelectedListItem.Tag Is Nothing) Then Exit Sub
        Me.UpdateButtonStatus()
    End Sub


#Region "Utils"

    ''' <summary>
    ''' Returns the item under the point only when the point also lies inside that item's Bounds,
    ''' otherwise Nothing.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As ListViewItem
        Dim MyHitTestListItem As ListViewItem = ListViewControl.GetItemAt(x, y)
        If Not (MyHitTestListItem Is Nothing) Then
            Dim MyPoint As New Point
            MyPoint.X = x
            MyPoint.Y = y
            Dim MyIntersection As Boolean = MyHitTestListItem.Bounds.Contains(MyPoint)
            If (MyIntersection = True) Then
                Return MyHitTestListItem
            End If
        End If
        Return Nothing
    End Function
#End Region

#Region "Handle Toolbar Clicks"

    ''' <summary>
    ''' Also called directly by InitailiseControlState with a null sender.
    ''' </summary>
    Private Sub OnTSCheckAll(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSCheckAll.Click
        Try
            If (ListViewControl.Items Is Nothing) Then Exit Try
            If (ListViewControl.Items.Count <= 0) Then Exit Try
            ' Mutes ItemChecked for the loop so UpdateButtonStatus runs once at the end instead of
            ' once per item.
            mvarFirstPass = True
            Dim MyItem As ListViewItem
            For Each MyItem In ListViewControl.Items
                MyItem.Checked = True
            Next
            mvarFirstPass = False
        Catch ex As Exception

        End Try
        mvarFirstPass = False
        Me.UpdateButtonStatus()
    End Sub
    Private Sub OnTSMoveDown(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.MoveUpDown(False)
    End Sub
    Private Sub OnTSMoveUp(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.MoveUpDown(True)
    End Sub
    ''' <summary>
    ''' Joins the unique names of checked items into a set expression and opens
    ''' DialogCalculatedSetEditor on it; the set the editor returns is read into a local.
    ''' </summary>
    Private Sub OnTSSave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSCreateSet.Click

        Try
            Dim MyStrings As New Global.GarroTix.Strings.CPStrings
            Dim MyCommand As String = ""
            Dim MyCaption As String = ""

            If (ListViewControl.Items Is Nothing) Then Exit Try
            If (ListViewControl.Items.Count <= 0) Then Exit Try

            Dim MyItem As ListViewItem
            For Each MyItem In ListViewControl.Items
                If (MyItem.Checked = True) Then
                    If Not (MyItem.Tag Is Nothing) Then
                        Select Case True

                            ' Tags are matched by exact runtime type, so items whose Tag is any
                            ' other type, including a derived type, add nothing.
                            Case MyItem.Tag.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember) : If Not (MyCommand = "") Then MyCommand += ",|"
                                MyCommand += CType(MyItem.Tag, Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember).UniqueName

                            Case MyItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) : If Not (MyCommand = "") Then MyCommand += ",|"
                                MyCommand += CType(MyItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member).UniqueName

                        End Select
                    End If
                End If
            Next

            If (MyCommand = "") Then
                MessageBox.Show("Atleast 1 member should be selected", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' Two checked members [A] and [B] give "{|[A],|[B]|}" before OptimizeMdxCommand is
            ' applied.
            MyCommand = "{|" + MyCommand + "|}"

            MyCommand = Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(MyCommand)


            ' The editor gets this form's image lists and is initialised before being shown
            ' modally, then closed and disposed here.
            Dim CalculatedSetEditor As DialogCalculatedSetEditor = Nothing
            Dim MyLocalCalculatedSet As LocalCalculatedSet = Nothing
            CalculatedSetEditor = New DialogCalculatedSetEditor(Me.Heirarchy, "Set", MyCommand)
            With CalculatedSetEditor
                .ImageList16 = Me.ImageList16
                .ImageList16Olap = Me.ImageList16Olap
                .InitialiseControlState()
                .ShowDialog()
                If Not (CalculatedSetEditor Is Nothing) Then
                    If (CalculatedSetEditor.DialogOk = True) Then
                        MyLocalCalculatedSet = CalculatedSetEditor.LocalCalculatedSet
                    End If
                End If

                .Close()
                .Dispose()
            End With

            CalculatedSetEditor = Nothing
            Exit Try
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Mirror of OnTSCheckAll: unchecks every item with ItemChecked muted, then refreshes the
    ''' buttons once.
    ''' </summary>
    Private Sub OnTSUncheckAll(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSUncheckAll.Click

        Try
            If (ListViewControl.Items Is Nothing) Then Exit Try
            If (ListViewControl.Items.Count <= 0) Then Exit Try
            mvarFirstPass = True
            Dim MyItem As ListViewItem
            For Each MyItem In ListViewControl.Items
                MyItem.Checked = False
            Next
            mvarFirstPass = False
        Catch ex As Exception

        End Try
        mvarFirstPass = False
        Me.UpdateButtonStatus()
    End Sub

#End Region

#Region "Handle Button Events"

    ''' <summary>
    ''' Hides rather than closes, so the caller can still read DialogOk, which is False here.
    ''' </summary>
    Private Sub OnButtonCancel(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Try
            mvarDialogOk = False
            Me.Hide()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Opens help topic 70004, in Croatian when the resource culture is hr-HR and in English in
    ''' every other case, including a missing culture.
    ''' </summary>
    Private Sub OnButtonHelp(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
        Try
            If My.Resources.CubePlayerLocalization.Culture IsNot Nothing Then
                Dim ctmp As String = My.Resources.CubePlayerLocalization.Culture.Name.ToString

                If ctmp = "hr-HR" Then

                    Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, 70004, Connectors.MSOlap80.Constants.LanguageEnum.Croatian)
                    Exit Try
                End If
                If ctmp = "" Then

                    Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, 70004, Connectors.MSOlap80.Constants.LanguageEnum.English)
                    Exit Try
                End If

            End If
            Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, 70004, Connectors.MSOlap80.Constants.LanguageEnum.English)

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds MdxCommand from scratch on every press, then hides the form with DialogOk True only
    ''' if at least one checked item produced a condition.
    ''' </summary>
    Private Sub OnButtonOk(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        Try
            Dim MyStrings As New Global.GarroTix.Strings.CPStrings
            mvarMdxCommand = ""

            If (ListViewControl.Items Is Nothing) Then Exit Try
            If (ListViewControl.Items.Count <= 0) Then Exit Try

            Dim MyItem As ListViewItem
            For Each MyItem In ListViewControl.Items
                If (MyItem.Checked = True) Then
                    If Not (MyItem.Tag Is Nothing) Then
                        Select Case True

                            Case MyItem.Tag.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember) : If Not (mvarMdxCommand = "") Then mvarMdxCommand += " OR |"
                                ' For hierarchy [P] with checked members [P].[A] and [P].[B] the
                                ' result is "[P].CurrentMember IS [P].[A] OR |[P].CurrentMember IS
                                ' [P].[B]".
                                mvarMdxCommand += Me.mvarHeirarchy.UniqueName + ".CurrentMember IS " + CType(MyItem.Tag, Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember).UniqueName
                            Case MyItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) : If Not (mvarMdxCommand = "") Then mvarMdxCommand += " OR |"
                                mvarMdxCommand += Me.mvarHeirarchy.UniqueName + ".CurrentMember IS " + CType(MyItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member).UniqueName

                        End Select
                    End If
                End If
            Next
        Catch ex As Exception

        End Try

        ' Reached even after a swallowed exception; an empty command keeps the dialog open and
        ' DialogOk unchanged.
        If (mvarMdxCommand = "") Then
            MessageBox.Show("Atleast 1 member should be selected", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If


        mvarDialogOk = True
        Me.Hide()

    End Sub
#End Region


#Region "Handle Dialog Events"


    ''' <summary>
    ''' Public and not called within this class; it takes the button images from ImageList16 and
    ''' swallows any failure, such as an unassigned image list.
    ''' </summary>
    Public Sub SetButtonIcons()

        Try

            Me.ButtonHelp.Image = Me.ImageList16.Images(ImageIndex.Help16)
            Me.ButtonOk.Image = Me.ImageList16.Images(ImageIndex.IconOk)
            Me.ButtonCancel.Image = Me.ImageList16.Images(ImageIndex.IconCancel)
            Me.Icon = Global.GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Fills the list on the first activation only, which by then lets the caller have assigned
    ''' Members after construction.
    ''' </summary>
    Private Sub OnMeActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If (mvarPrepare = True) Then
            mvarPrepare = False

            If Not (mvarMembers Is Nothing) Then

                Select Case True
                    Case mvarMembers.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers) : Me.InitailiseControlState(CType(mvarMembers, Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers))
                    Case mvarMembers.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAdomdCellMembers) : Me.InitailiseControlState(CType(mvarMembers, Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAdomdCellMembers))

                End Select
            End If

        End If
    End Sub
    ''' <summary>
    ''' Enter, Escape and F1 reach the same handlers as the Ok, Cancel and Help buttons, with a null
    ''' sender.
    ''' </summary>
    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.OnButtonOk(Nothing, EventArgs.Empty)
        ElseIf e.KeyCode = Keys.Escape Then
            Me.OnButtonCancel(Nothing, EventArgs.Empty)
        ElseIf e.KeyCode = Keys.F1 Then
            Me.OnButtonHelp(Nothing, EventArgs.Empty)
        End If
    End Sub


#End Region





End Class
End Namespace
