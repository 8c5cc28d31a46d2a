' Shows a dialog in which the user checks and reorders hierarchy members, and returns the checked
' members' unique names joined with ",|" in MdxCommand. The caller first sets Members and
' mvarIConfiguration and calls SetButtonIcons, which loads the dictionary d of member captions to
' prefix. Then it shows the form. On the first Activated event the list is filled by the
' InitailiseControlState overload that matches the runtime type of Members. The shared flag
' mvarFirstPass silences the ItemChecked handler during that fill and during bulk check changes.
' OK and Cancel only hide the form, so the caller can still read DialogOk, MdxCommand and the
' group settings afterwards.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Dialogs.MSOlap80.InteropAdomd
Public Class DialogOrganizeDimensionMembers_SetGroupsStatic
  Inherits C1.Win.C1Ribbon.C1RibbonForm


#Region "Class Members"
  ''' <summary>
  ''' Passed in by the constructor; IsMeasureHeirarchy decides whether the list is filled and
  ''' whether TSCreateSet can be enabled.
  ''' </summary>
  Private mvarHeirarchy As QueryStaticReportHierarchy
  ''' <summary>
  ''' The item that UpdateButtonStatus keeps selected and uses to enable move up and move down;
  ''' Nothing when no item is targeted.
  ''' </summary>
  Private mvarSelectedListItem As System.Windows.Forms.ListViewItem
  Private mvarDialogOk As Boolean
  Private mvarMdxCommand As String
  ''' <summary>
  ''' While True, OnListViewControlItemChecked returns at once, so filling or bulk checking does not
  ''' run UpdateButtonStatus once per item.
  ''' </summary>
  Private mvarFirstPass As Boolean
  Private mvarWithMemberExpression As String
  ''' <summary>
  ''' Starts True and is cleared on first activation, so the list is filled only once however often
  ''' the form is activated.
  ''' </summary>
  Private mvarPrepare As Boolean
  ''' <summary>
  ''' Expected to hold a QueryTableParserMembers, QueryAdomdCellMembers or QueryStaticReportMembers;
  ''' any other type leaves the list empty.
  ''' </summary>
  Private mvarMembers As Object
  ''' <summary>
  ''' Written by the BrojGrupe setter but never read, because the getter reads the GroupNumber
  ''' control instead.
  ''' </summary>
  Private mvarBrojGrupe As Integer = 0
  Private bDoWeHaveGroups As Boolean = False
  Private mvarGroupsName As String = ""
  ''' <summary>
  ''' Must be assigned before SetButtonIcons is called, because that method reads and writes
  ''' "UserGroupsCollection" through it.
  ''' </summary>
  Public mvarIConfiguration As IQueryTableStyle
  ''' <summary>
  ''' Maps member unique names to text shown before a member's caption; loaded by SetButtonIcons.
  ''' </summary>
  Private d As Dictionary(Of String, String)
#End Region

  Public Sub New(ByRef MyHeirarchy As QueryStaticReportHierarchy, BG As Integer)
    MyBase.New()

    ' Controls must exist before BrojGrupe is set, because its setter writes into GroupNumber.
    Me.InitializeComponent()
    ' Lets OnMeKeyDown receive Enter, Escape and F1 before the focused control does.
    Me.KeyPreview = True
    mvarHeirarchy = MyHeirarchy
    mvarSelectedListItem = Nothing
    mvarMdxCommand = ""
    mvarFirstPass = True
    mvarWithMemberExpression = ""
    mvarPrepare = True
    Me.BrojGrupe = BG

    '
    ' Localize
    '
    Try

      ' A missing resource drops into the empty catch, so any captions not yet assigned keep their
      ' designer text.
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
    initForm()
  End Sub

  ''' <summary>
  ''' Chooses the ribbon visual style from the type of the current ToolStripManager renderer.
  ''' Comparing True with each type test makes the first exact match win, and an unknown renderer
  ''' falls back to Blue.
  ''' </summary>
  Sub initForm()
    Try
      Dim Office2007Black As Boolean = True
      If Office2007Black = (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)) Then
        Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black

      ElseIf Office2007Black = (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)) Then
        Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
        Me.BackColor = Color.White
      ElseIf Office2007Black = (ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)) Then
        Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
      Else
        Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
      End If
      ' White is applied after every branch and again in the catch, so the background is white
      ' whatever style is chosen.
      Me.BackColor = Color.White
    Catch ex As Exception

      Me.BackColor = Color.White
    End Try
  End Sub
  ''' <summary>
  ''' Convert.ToInt32(Me.GroupNumber.Value
  ''' </summary>
  Public Property BrojGrupe() As Integer
    Get
      ' Reads the control rather than mvarBrojGrupe, so the getter reflects any edit the user made
      ' in GroupNumber.
      Return Convert.ToInt32(Me.GroupNumber.Value)
    End Get
    Set(ByVal value As Integer)
      mvarBrojGrupe = value
      Me.GroupNumber.Value = value
    End Set
  End Property


  ''' <summary>
  '''  bDoWeHaveGroups As Boolean
  ''' </summary>
  Public Property DoWeHaveGroups() As Boolean
    Get
      Return bDoWeHaveGroups
    End Get
    Set(ByVal value As Boolean)

      bDoWeHaveGroups = value

      ' Changing Checked raises CheckedChanged, which calls this setter again. That second call
      ' sets the same value, so no further event fires and the recursion stops after one round.
      Me.CheckBox1.Checked = value


      If value Then
        'Ako imamo grupe treba ih prikazati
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
  ''' <summary>
  ''' mvarGroupsName As String
  ''' </summary>
  Public Property GroupsName() As String

    Get
      Return mvarGroupsName
    End Get
    Set(ByVal value As String)
      mvarGroupsName = value
      ' A null or empty name leaves the text box unchanged, though the field still takes the new
      ' value.
      If Not String.IsNullOrEmpty(value) Then
        Me.TextBox1.Text = value
      End If

    End Set
  End Property

#Region "Private Methods"

  ''' <summary>
  ''' Fills the list from parser members with their captions. A null or empty collection jumps to
  ''' InvokeCall, which skips the fill but still clears mvarFirstPass and restores the cursor.
  ''' </summary>
  Private Sub InitailiseControlState(ByRef MyMembers As QueryTableParserMembers)
    Me.Cursor = Cursors.WaitCursor
    mvarFirstPass = True
    Try
      If MyMembers Is Nothing Then GoTo InvokeCall
      If MyMembers.Count <= 0 Then GoTo InvokeCall
      Me.ListViewControl.SmallImageList = ImageList16Olap
      Dim li As System.Windows.Forms.ListViewItem
      ' For a measure hierarchy no items are added; only the message is shown.
      If Me.Heirarchy.IsMeasureHeirarchy = True Then
        MessageBox.Show("POPUNI")
      Else
        Dim l As LocalCalculatedMembers = Nothing
        For Each m As QueryTableParserMember In MyMembers
          li = Me.ListViewControl.Items.Add(m.Caption)
          li.ImageIndex = 33
          If Not l Is Nothing AndAlso l.Count > 0 Then
            If Not l.ItembyUniqueName(m.UniqueName) Is Nothing Then
              li.ImageIndex = 34
            End If
          End If
          ' OnButtonOk reads the Tag's exact type to choose which unique name to emit.
          li.Tag = m
        Next
      End If
      ' Every loaded member starts checked; mvarFirstPass is reset inside OnTSCheckAll, and the
      ' label below resets it again on every path.
      OnTSCheckAll(Nothing, System.EventArgs.Empty)
    Catch ex As Exception
    End Try
InvokeCall:
    mvarFirstPass = False
    Me.Cursor = Cursors.Default
  End Sub
  ''' <summary>
  ''' Fills the list from static report members, adding each unique name only once. If a name
  ''' repeats, the first member's caption and Tag win. This reads d, so SetButtonIcons must already
  ''' have run.
  ''' </summary>
  Private Sub InitailiseControlState(ByRef MyMembers As QueryStaticReportMembers)
    Me.Cursor = Cursors.WaitCursor
    mvarFirstPass = True
    Try
      If MyMembers Is Nothing Then GoTo InvokeCall
      If MyMembers.Count <= 0 Then GoTo InvokeCall
      Me.ListViewControl.SmallImageList = ImageList16Olap
      Dim li As System.Windows.Forms.ListViewItem
      If Me.Heirarchy.IsMeasureHeirarchy = True Then
        MessageBox.Show("POPUNI")
      Else
        Dim l As LocalCalculatedMembers = Nothing
        Dim itemText As String
        Dim dictio As New Dictionary(Of String, String)
        For Each m As QueryStaticReportMember In MyMembers
          If Not dictio.ContainsKey(m.MemberUniqueName) Then
            dictio.Add(m.MemberUniqueName, m.MemberCaption)
            itemText = ""
            ' For example, if d maps "[G].[A]" to "North" and the caption is "A", the item text is
            ' "North - A".
            If d.ContainsKey(m.MemberUniqueName) Then
              itemText = d(m.MemberUniqueName).ToString() + " - " + m.MemberCaption
            Else
              itemText = m.MemberCaption
            End If

            li = Me.ListViewControl.Items.Add(itemText)
            li.ImageIndex = 33
            li.Tag = m
          End If


        Next
      End If
      OnTSCheckAll(Nothing, System.EventArgs.Empty)
    Catch ex As Exception
    End Try
InvokeCall:
    mvarFirstPass = False
    Me.Cursor = Cursors.Default
  End Sub
  ''' <summary>
  ''' Same fill for ADOMD client members, with the d prefix applied; a measure hierarchy adds
  ''' nothing and shows no message.
  ''' </summary>
  Private Sub InitailiseControlState(ByRef MyMembers As QueryAdomdCellMembers)
    Me.Cursor = Cursors.WaitCursor
    mvarFirstPass = True
    Try
      If MyMembers Is Nothing Then GoTo InvokeCall
      If MyMembers.Count <= 0 Then GoTo InvokeCall
      Me.ListViewControl.SmallImageList = ImageList16Olap
      Dim li As System.Windows.Forms.ListViewItem
      If Me.Heirarchy.IsMeasureHeirarchy = True Then
      Else
        Dim l As LocalCalculatedMembers = Nothing
        Dim itemText As String
        For Each m As Microsoft.AnalysisServices.AdomdClient.Member In MyMembers
          itemText = ""
          If d.ContainsKey(m.UniqueName) Then
            itemText = d(m.UniqueName).ToString() + " - " + m.Caption
          Else
            itemText = m.Caption
          End If

          li = Me.ListViewControl.Items.Add(itemText)
          li.ImageIndex = 33
          If Not l Is Nothing AndAlso l.Count > 0 Then
            If Not l.ItembyUniqueName(m.UniqueName) Is Nothing Then
              li.ImageIndex = 34
            End If
          End If
          li.Tag = m
        Next
      End If
      OnTSCheckAll(Nothing, System.EventArgs.Empty)
    Catch ex As Exception
    End Try
InvokeCall:
    mvarFirstPass = False
    Me.Cursor = Cursors.Default
  End Sub

  ''' <summary>
  ''' Disables every action first, then enables each one the list supports. The early exits on an
  ''' empty list leave them all disabled.
  ''' </summary>
  Private Sub UpdateButtonStatus()
    Try
      Me.TSCreateSet.Enabled = False
      Me.TSCheckAll.Enabled = False
      Me.TSUncheckAll.Enabled = False
      Me.TSMoveDown.Enabled = False
      Me.TSMoveUp.Enabled = False
      Me.ButtonOk.Enabled = False

      If Me.ListViewControl.Items Is Nothing Then Exit Sub
      If Me.ListViewControl.Items.Count <= 0 Then Exit Sub
      Me.TSCheckAll.Enabled = Me.ListViewControl.Items.Count > 0
      Me.TSUncheckAll.Enabled = Me.ListViewControl.Items.Count > 0
      Dim LSelectedItems As Integer = 0
      ' The loop stops at the first checked item, so LSelectedItems is only 0 or 1 and means "any
      ' checked".
      For Each li As System.Windows.Forms.ListViewItem In Me.ListViewControl.Items
        If li.Checked = True Then
          LSelectedItems += 1
          Exit For
        End If
      Next
      Me.ButtonOk.Enabled = LSelectedItems > 0
      Me.TSCreateSet.Enabled = LSelectedItems > 0 AndAlso Not Me.Heirarchy.IsMeasureHeirarchy
      If Not mvarSelectedListItem Is Nothing Then
        If Me.ListViewControl.Items.Count > 1 Then
          ' Move up needs an item above and move down an item below; with one item both stay
          ' disabled.
          Me.TSMoveUp.Enabled = mvarSelectedListItem.Index > 0
          Me.TSMoveDown.Enabled = mvarSelectedListItem.Index < Me.ListViewControl.Items.Count - 1
        End If
        ' Clearing the selection and reselecting keeps exactly the tracked item highlighted after
        ' a click or move.
        Me.ListViewControl.SelectedItems.Clear()
        mvarSelectedListItem.Selected = True

      End If
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Removes the single selected item and inserts a clone one place up or down, with the index
  ''' clamped to the list. For example, in a list of 5, moving down from index 2 removes it, leaving
  ''' 4 items, and inserts at Min(3, 4) = 3. Moving down from index 4 gives Min(5, 4) = 4, so it
  ''' stays last. Moving up from 0 gives Max(-1, 0) = 0.
  ''' </summary>
  Private Sub MoveUpDown(ByVal MoveUp As Boolean)
    Dim IPItem As Object
    Dim ItemIndex As Integer
    Dim NewIndex As Integer = 0
    mvarSelectedListItem = Nothing
    ' Sorting is turned off so the ListView does not re-sort the inserted item away from NewIndex.
    Me.ListViewControl.Sorting = SortOrder.None
    If Me.ListViewControl.SelectedItems.Count = 1 Then
      Me.ListViewControl.BeginUpdate()
      ' remember item to move
      IPItem = Me.ListViewControl.SelectedItems(0).Clone()
      ItemIndex = Me.ListViewControl.SelectedItems(0).Index
      Me.ListViewControl.Items.Remove(Me.ListViewControl.SelectedItems(0))
      If MoveUp Then
        NewIndex = System.Math.Max(ItemIndex - 1, 0)
        Me.ListViewControl.Items.Insert(NewIndex, CType(IPItem, System.Windows.Forms.ListViewItem))
      Else
        NewIndex = System.Math.Min(ItemIndex + 1, Me.ListViewControl.Items.Count)
        Me.ListViewControl.Items.Insert(NewIndex, CType(IPItem, System.Windows.Forms.ListViewItem))
      End If
      Me.ListViewControl.EndUpdate()
    End If
    ' If the selection count was not 1, NewIndex is still 0, so the first item becomes the
    ' selected one.
    Me.ListViewControl.Items(NewIndex).Selected = True
    mvarSelectedListItem = Me.ListViewControl.Items(NewIndex)
    mvarSelectedListItem.Selected = True
    UpdateButtonStatus()
  End Sub

#End Region

#Region "Public Properties"

  Public Property Members() As Object
    Get
      Return mvarMembers
    End Get
    Set(ByVal Value As Object)
      mvarMembers = Value
    End Set
  End Property
  Public ReadOnly Property Heirarchy() As QueryStaticReportHierarchy
    Get
      Return mvarHeirarchy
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

#Region "Event Handlers"

  ' listview events
  Private Sub OnListViewControlItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles ListViewControl.ItemChecked
    ' Ignores checks made by the fill methods and by the check all and uncheck all handlers.
    If mvarFirstPass Then Exit Sub
    mvarSelectedListItem = Nothing
    If Not e.Item Is Nothing Then
      mvarSelectedListItem = e.Item
    End If
    UpdateButtonStatus()
    Exit Sub
  End Sub

  Private Sub OnListViewControlResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.Resize
    Try
      ' Keeps the single column at 95% of the control width; for example, a width of 400 gives
      ' 380. The catch covers a list that has no columns yet.
      Me.ListViewControl.Columns(0).Width = CInt(Me.ListViewControl.Width * 0.95)
    Catch exc As Exception

    End Try
  End Sub

  ''' <summary>
  ''' Clears move state first so a click on empty space leaves move up and move down disabled, then
  ''' re-evaluates them for the item hit.
  ''' </summary>
  Private Sub OnListViewControlMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewControl.MouseDown
    Me.TSMoveUp.Enabled = False
    Me.TSMoveDown.Enabled = False
    mvarSelectedListItem = Nothing
    UpdateButtonStatus()
    If Me.ListViewControl.Items Is Nothing Then Exit Sub
    If Me.ListViewControl.Items.Count <= 0 Then Exit Sub
    ' Items without a Tag still become the tracked item but skip the second status update.
    mvarSelectedListItem = NodeHitTest(e.X, e.Y)
    If mvarSelectedListItem Is Nothing Then Exit Sub
    If mvarSelectedListItem.Tag Is Nothing Then Exit Sub
    UpdateButtonStatus()
    Exit Sub
  End Sub

  Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As System.Windows.Forms.ListViewItem
    Dim ptNodes As System.Windows.Forms.ListViewItem = Me.ListViewControl.GetItemAt(x, y)
    If Not ptNodes Is Nothing Then
      Dim p As New System.Drawing.Point
      p.X = x
      p.Y = y
      ' Accepts the item only if the point lies inside its Bounds as well as being found by
      ' GetItemAt.
      If ptNodes.Bounds.Contains(p) Then
        Return ptNodes
      End If
    End If
    Return Nothing
  End Function

  Private Sub OnTSCheckAll(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSCheckAll.Click
    Try
      If Me.ListViewControl.Items Is Nothing Then Exit Sub
      If Me.ListViewControl.Items.Count <= 0 Then Exit Sub
      ' Raising the flag makes each per-item ItemChecked event return early; one
      ' UpdateButtonStatus call at the end replaces them.
      mvarFirstPass = True
      For Each li As System.Windows.Forms.ListViewItem In Me.ListViewControl.Items
        li.Checked = True
      Next
      mvarFirstPass = False
    Catch ex As Exception

    End Try
    ' Also reached after an exception, so ItemChecked handling is never left switched off.
    mvarFirstPass = False
    UpdateButtonStatus()
  End Sub

  Private Sub OnTSMoveDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSMoveDown.Click
    MoveUpDown(False)
  End Sub

  Private Sub OnTSMoveUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSMoveUp.Click
    MoveUpDown(True)
  End Sub

  Private Sub OnTSSave(sender As Object, e As EventArgs) Handles TSCreateSet.Click
    Try
      MessageBox.Show("POPUNI")
    Catch
    End Try
  End Sub

  Private Sub OnTSUncheckAll(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSUncheckAll.Click
    Try
      If Me.ListViewControl.Items Is Nothing Then Exit Sub
      If Me.ListViewControl.Items.Count <= 0 Then Exit Sub
      ' Same suppression as in OnTSCheckAll; with nothing checked, the update disables OK and
      ' TSCreateSet.
      mvarFirstPass = True
      For Each li As System.Windows.Forms.ListViewItem In Me.ListViewControl.Items
        li.Checked = False
      Next
      mvarFirstPass = False
    Catch ex As Exception

    End Try
    mvarFirstPass = False
    UpdateButtonStatus()
  End Sub

  Private Sub OnButtonCancel(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
    Try
      mvarDialogOk = False
      ' Hide keeps the form alive so the caller can read DialogOk, which is False here.
      Me.Hide()
    Catch
    End Try
  End Sub

  Private Sub OnButtonHelp(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
    Try

      If Not My.Resources.CubePlayerLocalization.Culture Is Nothing Then
        ' "hr-HR" opens Croatian help; an empty culture name and every other culture fall through
        ' to English.
        Select Case My.Resources.CubePlayerLocalization.Culture.Name.ToString
          Case "hr-HR"
            GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(MyBase.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.CubesPlayer_Action_Organize_Members, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.Croatian)
            Exit Sub
          Case ""
            GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(MyBase.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.CubesPlayer_Action_Organize_Members, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.English)
            Exit Sub
        End Select
      End If
      GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(MyBase.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.CubesPlayer_Action_Organize_Members, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.English)
    Catch
    End Try
  End Sub

  ''' <summary>
  ''' Joins the unique names of checked items in list order with ",|". For example, checked
  ''' "[G].[A]" then "[G].[B]" gives "[G].[A],|[G].[B]". The Tag is matched by exact type, and items
  ''' whose type matches none of the three are skipped.
  ''' </summary>
  Private Sub OnButtonOk(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
    Try

      Dim _str As New GarroTix.Strings.CPStrings

      mvarMdxCommand = ""
      If Me.ListViewControl.Items Is Nothing Then Exit Sub
      If Me.ListViewControl.Items.Count <= 0 Then Exit Sub

      For Each li As System.Windows.Forms.ListViewItem In Me.ListViewControl.Items
        If li.Checked AndAlso Not li.Tag Is Nothing Then
          Select Case True
            Case li.Tag.GetType Is GetType(QueryTableParserMember)
              If mvarMdxCommand <> "" Then
                mvarMdxCommand += ",|"
              End If
              mvarMdxCommand += CType(li.Tag, QueryTableParserMember).UniqueName
            Case li.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
              If mvarMdxCommand <> "" Then
                mvarMdxCommand += ",|"
              End If
              mvarMdxCommand += CType(li.Tag, Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
            Case li.Tag.GetType Is GetType(QueryStaticReportMember)
              If mvarMdxCommand <> "" Then
                mvarMdxCommand += ",|"
              End If
              mvarMdxCommand += CType(li.Tag, QueryStaticReportMember).MemberUniqueName
          End Select
        End If
      Next
    Catch ex As Exception

    End Try

    ' With nothing usable checked, the dialog stays open and DialogOk is not set.
    If mvarMdxCommand = "" Then
      MessageBox.Show("Atleast 1 member should be selected", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
      Exit Sub
    End If
    mvarDialogOk = True
    Me.Hide()
  End Sub

  ''' <summary>
  ''' Besides setting the icons, loads the "UserGroupsCollection" dictionary into d. If the key is
  ''' missing, it creates an empty dictionary and stores it back, so the fill methods can look names
  ''' up and later reads find the key.
  ''' </summary>
  Public Sub SetButtonIcons()
    Try


      Me.ButtonHelp.Image = Me.ImageList16.Images(ImageIndex.Help16)
      Me.ButtonOk.Image = Me.ImageList16.Images(ImageIndex.IconOk)
      Me.ButtonCancel.Image = Me.ImageList16.Images(ImageIndex.IconCancel)

      Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32()

      Dim dictionaryEnumerator As Dictionary(Of String, String).Enumerator
      d = mvarIConfiguration.GetValue(Of Dictionary(Of String, String))("UserGroupsCollection")
      If d Is Nothing Then
        d = New Dictionary(Of String, String)()
      End If

      dictionaryEnumerator = d.GetEnumerator()

      Dim numberOfElements As Integer = d.Count()
      While dictionaryEnumerator.MoveNext()
        Dim key As String = dictionaryEnumerator.Current.Key
        Dim value As String = dictionaryEnumerator.Current.Value
      End While
      mvarIConfiguration.SetValue("UserGroupsCollection", d)
    Catch ex As Exception
      'ignore
    End Try


  End Sub

  Private Sub OnMeActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
    If mvarPrepare Then
      mvarPrepare = False
      If Not mvarMembers Is Nothing Then
        Select Case True
          ' Exact type tests choose the overload; a subclass of one of these collections matches
          ' no case and fills nothing.
          Case mvarMembers.GetType Is GetType(QueryTableParserMembers)
            InitailiseControlState(CType(mvarMembers, QueryTableParserMembers))
          Case mvarMembers.GetType Is GetType(QueryAdomdCellMembers)
            InitailiseControlState(CType(mvarMembers, QueryAdomdCellMembers))
          Case mvarMembers.GetType Is GetType(QueryStaticReportMembers)
            InitailiseControlState(CType(mvarMembers, QueryStaticReportMembers))
        End Select
      End If
    End If
  End Sub

  Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
    ' The key handling goes through the same handlers as the buttons, so Enter is subject to the
    ' same at-least-one-member check.
    If e.KeyCode = Windows.Forms.Keys.Enter Then
      OnButtonOk(Nothing, System.EventArgs.Empty)
    ElseIf e.KeyCode = Windows.Forms.Keys.Escape Then
      OnButtonCancel(Nothing, System.EventArgs.Empty)
    ElseIf e.KeyCode = Windows.Forms.Keys.F1 Then
      OnButtonHelp(Nothing, System.EventArgs.Empty)
    End If

  End Sub

  Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
    ' Runs the DoWeHaveGroups setter, which already sets the same visibility as the branch below.
    Me.DoWeHaveGroups = Me.CheckBox1.Checked

    If DoWeHaveGroups Then
      'Ako imamo grupe treba ih prikazati
      Me.LabelGroupNumber.Visible = True
      Me.GroupNumber.Visible = True
      Me.TextBox1.Visible = True
    Else
      Me.LabelGroupNumber.Visible = False
      Me.GroupNumber.Visible = False
      Me.TextBox1.Visible = False
    End If
  End Sub

  Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
    ' An empty text box is not copied, so GroupsName keeps the last non-empty name the user typed.
    If Me.TextBox1.Text <> "" Then
      Me.GroupsName = Me.TextBox1.Text
    End If
  End Sub



#End Region

End Class
End Namespace
