' Shows a hierarchy's members as a checkable list that the user can reorder, check or uncheck in
' bulk, or turn into a calculated set. It returns the checked members' unique names, in list order
' and joined by ",|", through MdxCommand. The caller builds the dialog with a hierarchy, assigns
' Members, and assigns mvarIConfiguration before calling SetButtonIcons, which loads the
' dictionary used to prefix captions. The list is filled on the first Activated event.
' mvarFirstPass mutes the ItemChecked handler during bulk changes, and mvarSelectedListItem tracks
' the row that the move buttons act on. OK and Cancel hide the form rather than close it, so the
' caller can still read DialogOk and MdxCommand afterwards.
Imports C1.Win.C1Ribbon
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Forms.FormBase
Imports GarroTix.Connectors.MSOlap80.Extensions
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.Constants.HTMLHelp
Imports System.Drawing
Imports GarroTix.Connectors.MSOlap80.Solutions
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Application.Core
Imports GarroTix.Configuration
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions


Namespace Dialogs.MSOlap80.InteropAdomd
Public Class Dialog_SortOrder
    Inherits C1RibbonForm
    ''' <summary>
    ''' The hierarchy passed to the constructor; Heirarchy and Cube read through it, and it decides
    ''' measure versus member handling.
    ''' </summary>
    Private mvarHeirarchy As Heirarchy
    ''' <summary>
    ''' The row the Move Up/Move Down buttons act on, set by mouse-down, by check changes and by
    ''' MoveUpDown; Nothing disables both buttons.
    ''' </summary>
    Private mvarSelectedListItem As ListViewItem
    Private mvarDialogOk As Boolean
    Private mvarMdxCommand As String
    ''' <summary>
    ''' While True, OnListViewControlItemChecked returns at once, so bulk check changes and list
    ''' filling do not refresh the buttons once per row.
    ''' </summary>
    Private mvarFirstPass As Boolean
    Private mvarWithMemberExpression As String
    ''' <summary>
    ''' True until the first Activated event; it makes the list fill exactly once even though
    ''' Activated fires each time the form regains focus.
    ''' </summary>
    Private mvarPrepare As Boolean
    ''' <summary>
    ''' Expected to hold either QueryTableParserMembers or QueryAdomdCellMembers; any other type
    ''' leaves the list empty.
    ''' </summary>
    Private mvarMembers As Object
    ''' <summary>
    ''' Written by the BrojGrupe setter only; the getter reads the GroupNumber control instead.
    ''' </summary>
    Private mvarBrojGrupe As Integer = 0
    Private bDoWeHaveGroups As Boolean = False
    Private mvarGroupsName As String = ""
    Public mvarIConfiguration As IQueryTableStyle
    ''' <summary>
    ''' Maps a member unique name to a label shown before that member's caption; loaded by
    ''' SetButtonIcons and read when filling from QueryAdomdCellMembers.
    ''' </summary>
    Private d As Dictionary(Of String, String)

    ''' <summary>
    ''' Stores the hierarchy, resets the dialog state and applies localized captions before matching
    ''' the ribbon style to the current renderer.
    ''' </summary>
    Public Sub New(ByRef MyHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy, ByVal BG As Integer)
        MyBase.New()
        InitializeComponent()
        Me.KeyPreview = True
        mvarHeirarchy = MyHeirarchy
        mvarSelectedListItem = Nothing
        mvarMdxCommand = ""
        mvarFirstPass = True
        mvarWithMemberExpression = ""
        mvarPrepare = True
        ' If a resource lookup throws, the Catch is empty, so the remaining captions keep their
        ' designer text.
        Try
            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_ORGANIZE_MEMBERS_TITLE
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

        initForm()
    End Sub
    Public Sub initForm()
        Try

            ' Compares the exact type of the shared ToolStripManager renderer to pick a matching
            ' ribbon style; any unrecognized renderer falls back to the blue style.
            Select Case True
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
                    Me.VisualStyle = Global.C1.Win.C1Ribbon.VisualStyle.Office2007Black
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)
                    Me.VisualStyle = Global.C1.Win.C1Ribbon.VisualStyle.Office2007Blue
                    Me.BackColor = Color.White
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
                    Me.VisualStyle = Global.C1.Win.C1Ribbon.VisualStyle.Office2007Silver
                Case Else
                    Me.VisualStyle = Global.C1.Win.C1Ribbon.VisualStyle.Office2007Blue
            End Select
            ' The background ends up white on every path, including when the style lookup throws.
            Me.BackColor = Color.White
        Catch ex As Exception
            Me.BackColor = Color.White
        End Try
    End Sub
    ''' <summary>
    ''' Because the getter reads the numeric control rather than mvarBrojGrupe, it returns the
    ''' user's latest edit.
    ''' </summary>
    Public Property BrojGrupe() As Integer
        Get
            BrojGrupe = CInt(GroupNumber.Value)
        End Get
        Set(ByVal value As Integer)
            mvarBrojGrupe = value
            GroupNumber.Value = value
        End Set
    End Property
    ''' <summary>
    ''' The setter writes CheckBox1.Checked, which raises CheckedChanged and sets this property
    ''' again; the second write leaves the check state unchanged, so no further event fires.
    ''' </summary>
    Public Property DoWeHaveGroups() As Boolean
        Get
            DoWeHaveGroups = bDoWeHaveGroups
        End Get
        Set(ByVal value As Boolean)
            bDoWeHaveGroups = value
            CheckBox1.Checked = value
            If value Then
                LabelGroupNumber.Visible = True
                GroupNumber.Visible = True
                TextBox1.Visible = True
            Else
                LabelGroupNumber.Visible = False
                GroupNumber.Visible = False
                TextBox1.Visible = False
            End If
        End Set
    End Property
    ''' <summary>
    ''' A null or empty value updates the field but leaves TextBox1 showing its previous text.
    ''' </summary>
    Public Property GroupsName() As String
        Get
            GroupsName = mvarGroupsName
        End Get
        Set(ByVal value As String)
            mvarGroupsName = value
            If Not String.IsNullOrEmpty(value) Then
                TextBox1.Text = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Adds one row per parsed member and stores the member object in Tag, so OK and Create Set can
    ''' read UniqueName later; every row then starts checked.
    ''' </summary>
    Private Sub InitailiseControlState(ByRef MyMembers As QueryTableParserMembers)
        Me.Cursor = Cursors.WaitCursor
        mvarFirstPass = True
        Dim lItem As ListViewItem
        Try
            If Not (MyMembers Is Nothing) Then
                If MyMembers.Count > 0 Then
                    ListViewControl.SmallImageList = ImageList16Olap
                    Dim myMember As QueryTableParserMember
                    ' Measures start with image 30 and switch to 31 when the cube measure has a
                    ' non-empty MemberExpression, or when no cube measure has that unique name;
                    ' both checks are skipped when the cube has no measures.
                    If Heirarchy.IsMeasureHierarchy Then
                        Dim m As Measures = Cube.Measures
                        For Each myMember In MyMembers
                            lItem = ListViewControl.Items.Add(myMember.Caption)
                            lItem.ImageIndex = 30
                            If (Not (m Is Nothing)) AndAlso (m.Count > 0) Then
                                If (Not (m.ItemByUniqueName(myMember.UniqueName) Is Nothing)) Then
                                    If Not ((CType(m.ItemByUniqueName(myMember.UniqueName), BaseMember).MemberExpression = "")) Then
                                        lItem.ImageIndex = 31
                                    End If
                                Else
                                    lItem.ImageIndex = 31
                                End If
                            End If
                            lItem.Tag = myMember
                        Next
                    Else
                        ' For other hierarchies, rows use image 33, or 34 when the member's unique
                        ' name is among the hierarchy's local calculated members.
                        Dim LCMS As LocalCalculatedMembers = Nothing
                        If Heirarchy.IsLocalCalculatedMembersAvailable Then
                            LCMS = Heirarchy.GetLocalCalculatedMembers
                        End If
                        For Each myMember In MyMembers
                            lItem = ListViewControl.Items.Add(myMember.Caption)
                            lItem.ImageIndex = 33
                            If (Not (LCMS Is Nothing)) AndAlso (LCMS.Count > 0) Then
                                If (Not (LCMS.ItembyUniqueName(myMember.UniqueName) Is Nothing)) Then
                                    lItem.ImageIndex = 34
                                End If
                            End If
                            lItem.Tag = myMember
                        Next
                    End If
                    ' Checks every row; OnTSCheckAll saves and restores mvarFirstPass itself and
                    ' refreshes the buttons once at the end.
                    OnTSCheckAll(Nothing, EventArgs.Empty)
                End If
            End If
        Catch ex As Exception
        End Try
        ' Reset after the Try so that an exception during filling cannot leave check events muted.
        mvarFirstPass = False
        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Same filling as the parser-member overload, but for ADOMD members; non-measure captions may
    ''' get a label prefix from d.
    ''' </summary>
    Private Sub InitailiseControlState(ByRef MyMembers As QueryAdomdCellMembers)
        Me.Cursor = Cursors.WaitCursor
        mvarFirstPass = True
        Dim lItem As ListViewItem
        Try
            If Not (MyMembers Is Nothing) Then
                If MyMembers.Count > 0 Then
                    ListViewControl.SmallImageList = ImageList16Olap
                    Dim myMember As Microsoft.AnalysisServices.AdomdClient.Member
                    If Heirarchy.IsMeasureHierarchy Then
                        Dim m As Measures = Cube.Measures
                        For Each myMember In MyMembers
                            lItem = ListViewControl.Items.Add(myMember.Caption)
                            lItem.ImageIndex = 30
                            If (Not (m Is Nothing)) AndAlso (m.Count > 0) Then
                                If (Not (m.ItemByUniqueName(myMember.UniqueName) Is Nothing)) Then
                                    If Not ((CType(m.ItemByUniqueName(myMember.UniqueName), BaseMember).MemberExpression = "")) Then
                                        lItem.ImageIndex = 31
                                    End If
                                Else
                                    lItem.ImageIndex = 31
                                End If
                            End If
                            lItem.Tag = myMember
                        Next
                    Else
                        Dim LCMS As LocalCalculatedMembers = Nothing
                        If Heirarchy.IsLocalCalculatedMembersAvailable Then
                            LCMS = Heirarchy.GetLocalCalculatedMembers
                        End If
                        For Each myMember In MyMembers
                            Dim raw As String = ""
                            ' Relies on d having been loaded by SetButtonIcons; for example,
                            ' d("[Geo].[A]") = "G1" with caption "A" produces the row text "G1 -
                            ' A".
                            If d.ContainsKey(myMember.UniqueName) Then
                                raw = d.Item(myMember.UniqueName).ToString & " - " & myMember.Caption
                            Else
                                raw = myMember.Caption
                            End If
                            lItem = ListViewControl.Items.Add(raw)
                            lItem.ImageIndex = 33
                            If (Not (LCMS Is Nothing)) AndAlso (LCMS.Count > 0) Then
                                If (Not (LCMS.ItembyUniqueName(myMember.UniqueName) Is Nothing)) Then
                                    lItem.ImageIndex = 34
                                End If
                            End If
                            lItem.Tag = myMember
                        Next
                    End If
                    OnTSCheckAll(Nothing, EventArgs.Empty)
                End If
            End If
        Catch ex As Exception
        End Try
        mvarFirstPass = False
        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Disables every action first and then re-enables only what the current list state allows, so
    ''' each exit path leaves a consistent set of buttons.
    ''' </summary>
    Private Sub UpdateButtonStatus()
        Try
            TSCreateSet.Enabled = False
            TSCheckAll.Enabled = False
            TSUncheckAll.Enabled = False
            TSMoveDown.Enabled = False
            TSMoveUp.Enabled = False
            ButtonOk.Enabled = False

            If ListViewControl.Items Is Nothing Then Exit Sub
            If ListViewControl.Items.Count <= 0 Then Exit Sub
            TSCheckAll.Enabled = (ListViewControl.Items.Count > 0)
            TSUncheckAll.Enabled = (ListViewControl.Items.Count > 0)
            Dim Counter As Integer = 0
            ' The loop stops at the first checked row, so Counter is only 0 or 1; it answers only
            ' whether anything is checked.
            For Each li As ListViewItem In ListViewControl.Items
                If li.Checked Then
                    Counter = Counter + 1
                    Exit For
                End If
            Next
            ButtonOk.Enabled = (Counter > 0)
            ' Creating a set is offered only for non-measure hierarchies, and only when at least
            ' one row is checked.
            TSCreateSet.Enabled = ((Counter > 0) AndAlso (Not (Heirarchy.IsMeasureHierarchy)))

            ' Set up / down buttons
            If (Not (mvarSelectedListItem Is Nothing)) Then
                If ListViewControl.Items.Count > 1 Then
                    ' Up is off for the first row and Down is off for the last row. MoveUpDown
                    ' also leaves a first or last row in place when asked to move it past the end.
                    TSMoveUp.Enabled = (mvarSelectedListItem.Index > 0)
                    TSMoveDown.Enabled = (mvarSelectedListItem.Index < (ListViewControl.Items.Count - 1))
                End If
                ' Makes the tracked row the only selection, because MoveUpDown acts only when
                ' exactly one item is selected.
                ListViewControl.SelectedItems.Clear()
                mvarSelectedListItem.Selected = True
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Moves the single selected row one place by removing it and inserting a clone at the
    ''' neighboring index, then makes that index the tracked selection.
    ''' </summary>
    Private Sub MoveUpDown(ByVal MoveUp As Boolean)
        Dim selItem As Object
        Dim ii As Integer
        Dim NewActiveItemIndex As Integer = 0
        mvarSelectedListItem = Nothing
        ' Sorting is turned off so an inserted row stays at the index it was given.
        ListViewControl.Sorting = SortOrder.None

        If ListViewControl.SelectedItems.Count = 1 Then
            ListViewControl.BeginUpdate()

            ' Clone existing item
            selItem = ListViewControl.SelectedItems.Item(0).Clone
            ii = ListViewControl.SelectedItems(0).Index
            NewActiveItemIndex = ii

            ' A first row asked to move up, or a last row asked to move down, stays in place and
            ' remains selected; for example, moving up from index 3 removes the row there and
            ' inserts the clone at 2.
            If (MoveUp AndAlso ii > 0) OrElse ((Not MoveUp) AndAlso ii < ListViewControl.Items.Count - 1) Then
                ' Remove existing item
                ListViewControl.Items.Remove(ListViewControl.SelectedItems(0))

                ' Insert new item
                If MoveUp Then
                    ListViewControl.Items.Insert(ii - 1, CType(selItem, ListViewItem))
                    NewActiveItemIndex = ii - 1
                Else
                    ListViewControl.Items.Insert(ii + 1, CType(selItem, ListViewItem))
                    NewActiveItemIndex = ii + 1
                End If
            End If

            ' Refresh list view
            ListViewControl.EndUpdate()
        End If
        ' When exactly one row was not selected, the index stays 0 and the first row becomes the
        ' tracked selection.
        ListViewControl.Items(NewActiveItemIndex).Selected = True
        mvarSelectedListItem = ListViewControl.Items(NewActiveItemIndex)
        mvarSelectedListItem.Selected = True
        UpdateButtonStatus()
    End Sub
    ''' <summary>
    ''' Must be assigned before the form is first activated, because OnMeActivated reads it only
    ''' once.
    ''' </summary>
    Public Property Members() As Object
        Get
            Return mvarMembers
        End Get
        Set(ByVal value As Object)
            mvarMembers = value
        End Set
    End Property
    Public ReadOnly Property Heirarchy() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
        Get
            Heirarchy = mvarHeirarchy
        End Get
    End Property
    Public ReadOnly Property Cube() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
        Get
            Cube = mvarHeirarchy.Cube
        End Get
    End Property
    ''' <summary>
    ''' Holds the checked unique names joined by ",|", with no enclosing braces; it is rebuilt on
    ''' each OK.
    ''' </summary>
    Public ReadOnly Property MdxCommand() As String
        Get
            MdxCommand = mvarMdxCommand
        End Get
    End Property
    ''' <summary>
    ''' True only after OK has produced a non-empty MdxCommand; Cancel sets it back to False.
    ''' </summary>
    Public ReadOnly Property DialogOk() As Boolean
        Get
            DialogOk = mvarDialogOk
        End Get
    End Property
    Public Property WithMemberExpression() As String
        Get
            WithMemberExpression = mvarWithMemberExpression
        End Get
        Set(ByVal value As String)
            mvarWithMemberExpression = value
        End Set
    End Property
    ''' <summary>
    ''' Ignored during list filling and bulk check/uncheck; otherwise it makes the toggled row the
    ''' move target and refreshes the buttons.
    ''' </summary>
    Private Sub OnListViewControlItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles ListViewControl.ItemChecked
        If mvarFirstPass Then Exit Sub
        mvarSelectedListItem = Nothing
        If Not (e.Item Is Nothing) Then
            mvarSelectedListItem = e.Item
        End If
        UpdateButtonStatus()
    End Sub
    Private Sub OnListViewControlResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.Resize
        Try
            ' Keeps the first column at 95% of the control width, for example 380 for a width of
            ' 400; if there is no column yet, the exception is swallowed.
            ListViewControl.Columns(0).Width = ListViewControl.Width * 0.95
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Clears the move target and refreshes the buttons before hit-testing, so a click on empty
    ''' space leaves Move Up/Move Down disabled.
    ''' </summary>
    Private Sub OnListViewControlMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewControl.MouseDown
        TSMoveUp.Enabled = False
        TSMoveDown.Enabled = False

        mvarSelectedListItem = Nothing
        UpdateButtonStatus()

        If ListViewControl.Items Is Nothing Then Exit Sub
        If ListViewControl.Items.Count <= 0 Then Exit Sub

        mvarSelectedListItem = Me.NodeHitTest(e.X, e.Y)
        If (mvarSelectedListItem Is Nothing) Then Exit Sub
        ' A hit row without a Tag stays as mvarSelectedListItem, but the buttons keep the state
        ' from the refresh above.
        If mvarSelectedListItem.Tag Is Nothing Then Exit Sub

        UpdateButtonStatus()
    End Sub
    ''' <summary>
    ''' Returns the item under the point only when the point is also inside that item's Bounds;
    ''' otherwise it returns Nothing.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As ListViewItem
        Dim oItem As ListViewItem = ListViewControl.GetItemAt(x, y)
        If (Not (oItem Is Nothing)) Then
            Dim oPoint As New Point
            oPoint.X = x
            oPoint.Y = y
            Dim oRect As Rectangle = oItem.Bounds
            If (oRect.Contains(oPoint)) Then
                Return oItem
            End If
        End If
        Return Nothing
    End Function
    Private Sub OnTSCheckAll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSCheckAll.Click
        Try
            If ListViewControl.Items Is Nothing Then Exit Sub
            If ListViewControl.Items.Count <= 0 Then Exit Sub
            ' Mutes the ItemChecked handler so that checking N rows does not refresh the buttons N
            ' times.
            mvarFirstPass = True
            Dim li As ListViewItem
            For Each li In ListViewControl.Items
                li.Checked = True
            Next
            mvarFirstPass = False
        Catch ex As Exception
        End Try
        ' Repeated after the Try so that an exception in the loop cannot leave the handler muted
        ' before the single refresh.
        mvarFirstPass = False
        UpdateButtonStatus()
    End Sub
    Private Sub OnTSMoveDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSMoveDown.Click
        MoveUpDown(False)
    End Sub
    Private Sub OnTSMoveUp(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSMoveUp.Click
        MoveUpDown(True)
    End Sub

    ''' <summary>
    ''' Collects the checked members in list order into an MDX set string and opens the
    ''' calculated-set editor seeded with it.
    ''' </summary>
    Private Sub OnTSSave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSCreateSet.Click
        Try
            Dim myStrings As New GarroTix.Strings.CPStrings
            Dim myDialog As DialogCalculatedSetEditor
            Dim ss As String = ""
            Dim ls As LocalCalculatedSet
            ss = ""

            If ListViewControl.Items Is Nothing Then Exit Sub
            If ListViewControl.Items.Count <= 0 Then Exit Sub
            For Each li As ListViewItem In ListViewControl.Items
                If li.Checked AndAlso Not (li.Tag Is Nothing) Then
                    Select Case True
                        ' Tag types are compared exactly, so a Tag of any other type, including a
                        ' derived one, is skipped.
                        Case (li.Tag.GetType Is GetType(QueryTableParserMember))
                            If Not (ss = "") Then
                                ss &= ",|" ' use this as a seperator between elements
                            End If
                            ss &= CType(li.Tag, QueryTableParserMember).UniqueName
                        Case (li.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member))
                            If Not (ss = "") Then
                                ss &= ",|" ' use this as a seperator between elements
                            End If
                            ss &= CType(li.Tag, Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                    End Select
                End If
            Next
            If ss = "" Then
                MessageBox.Show("Atleast 1 member should be selected", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            ' For example, checked members [X].[1] and [X].[2] give "{|[X].[1],|[X].[2]|}" before
            ' it is passed to CommonRoutines.OptimizeMdxCommand.
            ss = "{|" & ss & "|}"
            ss = CommonRoutines.OptimizeMdxCommand(ss)
            ls = Nothing
            myDialog = New DialogCalculatedSetEditor(Heirarchy, "Set", ss)
            myDialog.ImageList16 = Me.ImageList16
            myDialog.ImageList16Olap = Me.ImageList16Olap
            myDialog.InitialiseControlState()
            myDialog.ShowDialog()
            If Not (myDialog Is Nothing) Then
                ' The editor's LocalCalculatedSet is read only when the editor reports OK; the
                ' editor is then closed and disposed either way.
                If CType(myDialog, DialogPopupBaseNoTab).DialogOk Then
                    ls = myDialog.LocalCalculatedSet
                End If
            End If
            myDialog.Close()
            myDialog.Dispose()
            myDialog = Nothing
        Catch
        End Try
    End Sub
    Private Sub OnTSUncheckAll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSUncheckAll.Click
        Try
            If ListViewControl.Items Is Nothing Then Exit Sub
            If ListViewControl.Items.Count <= 0 Then Exit Sub
            mvarFirstPass = True
            For Each li As ListViewItem In ListViewControl.Items
                li.Checked = False
            Next
            mvarFirstPass = False
        Catch ex As Exception
        End Try
        mvarFirstPass = False
        UpdateButtonStatus()
    End Sub
    ''' <summary>
    ''' Hides the form instead of closing it, so the caller can still read DialogOk after ShowDialog
    ''' returns.
    ''' </summary>
    Private Sub OnButtonCancel(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Try
            mvarDialogOk = False
            Me.Hide()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub OnButtonHelp(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
        Try
            ' The hr-HR culture opens the Croatian topic; an empty culture name, any other culture
            ' or no culture at all opens the en_US topic.
            If My.Resources.CubePlayerLocalization.Culture IsNot Nothing Then
                Dim thisCultureName As String = My.Resources.CubePlayerLocalization.Culture.Name.ToString()
                Select Case True
                    Case thisCultureName = "hr-HR"
                        HTMLHelp.ShowHelpTopic(Me.Handle, Mappings.Sortorder, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.hr_HR)
                        Exit Sub
                    Case thisCultureName = ""
                        HTMLHelp.ShowHelpTopic(Me.Handle, Mappings.Sortorder, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.en_US)
                        Exit Sub
                End Select
            End If
            HTMLHelp.ShowHelpTopic(Me.Handle, Mappings.Sortorder, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.en_US)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds MdxCommand from the checked rows in their current order; for example, rows A, B and
    ''' C with B unchecked give "A,|C".
    ''' </summary>
    Private Sub OnButtonOk(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        Try
            Dim myStrings As New GarroTix.Strings.CPStrings
            mvarMdxCommand = ""
            If ListViewControl.Items Is Nothing Then Exit Sub
            If ListViewControl.Items.Count <= 0 Then Exit Sub
            For Each li As ListViewItem In ListViewControl.Items
                If li.Checked AndAlso Not (li.Tag Is Nothing) Then
                    Select Case True
                        Case (li.Tag.GetType Is GetType(QueryTableParserMember))
                            If Not (mvarMdxCommand = "") Then
                                mvarMdxCommand &= ",|" ' use this as a seperator between elements
                            End If
                            mvarMdxCommand &= CType(li.Tag, QueryTableParserMember).UniqueName
                        Case (li.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member))
                            If Not (mvarMdxCommand = "") Then
                                mvarMdxCommand &= ",|" ' use this as a seperator between elements
                            End If
                            mvarMdxCommand &= CType(li.Tag, Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                    End Select
                End If
            Next
        Catch ex As Exception
        End Try

        ' Outside the Try, so even after an exception an empty result shows the message and the
        ' dialog stays open with DialogOk unchanged.
        If mvarMdxCommand = "" Then
            MessageBox.Show("Atleast 1 member should be selected", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        mvarDialogOk = True
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Sets the button images and the form icon, then loads the "UserGroupsCollection" dictionary
    ''' into d; mvarIConfiguration must be assigned first, or the exception is swallowed and d is
    ''' not loaded.
    ''' </summary>
    Public Sub SetButtonIcons()
        Try
            ButtonHelp.Image = ImageList16.Images.Item(ImageIndex.Help16)
            ButtonOk.Image = ImageList16.Images.Item(ImageIndex.IconOk)
            ButtonCancel.Image = ImageList16.Images.Item(ImageIndex.IconCancel)
            Me.Icon = CubePlayerIcon.GetCubePlayerIcon32
            d = mvarIConfiguration.GetValue(Of Dictionary(Of String, String))("UserGroupsCollection")
            ' A missing entry becomes an empty dictionary, and it is written back below, so the
            ' key exists in the configuration after this call.
            If d Is Nothing Then
                d = New Dictionary(Of String, String)
            End If
            Dim it As Dictionary(Of String, String).Enumerator = d.GetEnumerator()
            Dim nKeys As Integer = d.Count
            Dim s As String
            Dim tmpViewName As String
            While it.MoveNext()
                s = it.Current.Key
                tmpViewName = it.Current.Value
            End While
            mvarIConfiguration.SetValue("UserGroupsCollection", d)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Fills the list on the first activation only; mvarPrepare is cleared first, so the fill is
    ''' not repeated even if it fails part way.
    ''' </summary>
    Private Sub OnMeActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If mvarPrepare Then
            mvarPrepare = False
            If Not (mvarMembers Is Nothing) Then
                Select Case True
                    Case (mvarMembers.GetType Is GetType(QueryTableParserMembers))
                        InitailiseControlState(CType(mvarMembers, QueryTableParserMembers))
                    Case (mvarMembers.GetType Is GetType(QueryAdomdCellMembers))
                        InitailiseControlState(CType(mvarMembers, QueryAdomdCellMembers))
                End Select
            End If
        End If
    End Sub
    ''' <summary>
    ''' Works because the constructor sets KeyPreview, which lets the form see keys before the
    ''' focused control: Enter acts as OK, Escape as Cancel and F1 as Help.
    ''' </summary>
    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case True
            Case (e.KeyCode = System.Windows.Forms.Keys.Enter)
                OnButtonOk(Nothing, EventArgs.Empty)
                Exit Sub
            Case (e.KeyCode = System.Windows.Forms.Keys.Escape)
                OnButtonCancel(Nothing, EventArgs.Empty)
                Exit Sub
            Case (e.KeyCode = System.Windows.Forms.Keys.F1)
                OnButtonHelp(Nothing, EventArgs.Empty)
                Exit Sub
            Case Else
        End Select
    End Sub


    ''' <summary>
    ''' Sets DoWeHaveGroups from the checkbox, so the group number controls and the name box follow
    ''' the check state.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged

        DoWeHaveGroups = CheckBox1.Checked
        If DoWeHaveGroups Then
            LabelGroupNumber.Visible = True
            GroupNumber.Visible = True
            TextBox1.Visible = True
        Else
            LabelGroupNumber.Visible = False
            GroupNumber.Visible = False
            TextBox1.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Clearing the text box leaves GroupsName at its last non-empty value.
    ''' </summary>
    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        If Not TextBox1.Text = "" Then
            GroupsName = TextBox1.Text
        End If

    End Sub
End Class
End Namespace
