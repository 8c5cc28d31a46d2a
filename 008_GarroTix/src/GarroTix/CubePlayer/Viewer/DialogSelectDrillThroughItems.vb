Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace GarroTix.CubePlayer.Viewer
''' <summary>
''' Dialog listing the drill-through action's members as checked items. Accept and Cancel only hide
''' the form, so the caller can read DialogOk and MdxCommand from the same instance afterwards.
''' </summary>
Public Class DialogSelectDrillThroughItems

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Constructor.
    ''' </summary>
    ''' <param name="MyAction">
    '''     The drillthrough action.
    ''' </param>
    ''' --------------------------------------------------------------------------------
    Public Sub New(ByRef MyAction As Action, Optional ByVal MyMaxcount As Integer = 1000)

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mvarSelectedListItem = Nothing

        ' First Pass
        mvarFirstPass = True

        ' If True, Prepare all variables the first time I'm activated.
        mvarPrepare = True

        ' Store our parameters.
        mvarAction = MyAction

        ' The MDXCommand
        mvarMdxCommand = ""

        ' Process key commands
        KeyPreview = True

        ' Retrieve max count
        mvarMaxcount = MyMaxcount

        ' A failure here skips the rest of the block, leaving the designer's text and no images
        ' for the remaining controls.
        Try
            Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            ButtonHelp.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexHelp) 'button_help
            ButtonOk.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexAccept) 'accept
            ButtonCancel.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexCancel) 'cancel

            Icon = FormMain.MainForm.Icon
        Catch ex As Exception
        End Try
    End Sub

    Friend Sub InitailiseConnectionsState()
        Me.Cursor = Cursors.WaitCursor
        mvarFirstPass = True

        Dim mvarListViewItem As ListViewItem = Nothing
        Dim mvarMember As Microsoft.AnalysisServices.AdomdClient.Member
        Try
            ' With no action or no members the list stays empty and UpdateButtonStatus keeps OK
            ' disabled.
            If mvarAction Is Nothing Then Exit Try
            If mvarAction.ActionMembers Is Nothing Then Exit Try
            If mvarAction.ActionMembers.Count <= 0 Then Exit Try
            ListViewControl.SmallImageList = FormMain.MainForm.ImageList16Olap
            For Each mvarMember In mvarAction.ActionMembers
                mvarListViewItem = ListViewControl.Items.Add(mvarMember.Caption)
                mvarListViewItem.ImageIndex = 33
                mvarListViewItem.Tag = mvarMember
            Next
            ' All members start ticked.
            OnCheckAll()
        Catch ex As Exception
        End Try

        ' Reset after the Try as well, so a failure while filling still lets later checks update
        ' the buttons.
        mvarFirstPass = False
        Me.Cursor = Cursors.Default

        UpdateButtonStatus()

    End Sub

    Private Sub OnCheckAll()
        Try
            If ListViewControl.Items Is Nothing Then Exit Sub
            If ListViewControl.Items.Count <= 0 Then Exit Sub
            mvarFirstPass = True
            For Each mvarListViewItem As ListViewItem In ListViewControl.Items
                mvarListViewItem.Checked = True
            Next
            mvarFirstPass = False
        Catch ex As Exception
        End Try
        ' Repeated outside the Try so an exception in the loop cannot leave check handling
        ' suppressed.
        mvarFirstPass = False
        UpdateButtonStatus()
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Gets the action.
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Public ReadOnly Property Action() As Action
        Get
            Return mvarAction
        End Get
    End Property

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Gets the mvarDialogOK.
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Public ReadOnly Property DialogOk() As Boolean
        Get
            Return mvarDialogOk
        End Get
    End Property

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Gets the mdx command.
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Public ReadOnly Property MdxCommand() As String
        Get
            Return mvarMdxCommand
        End Get
    End Property

    Private mvarSelectedListItem As ListViewItem
    
    Private mvarDialogOk As Boolean
    Private mvarFirstPass As Boolean
    Private mvarAction As Action
    Private mvarPrepare As Boolean

    Private mvarMdxCommand As String
    Private mvarMaxcount As Integer

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Handles resize events.
    ''' </summary>
    ''' <param name="sender">
    '''     The ListView.
    ''' </param>
    ''' <param name="e">
    '''     The event parameters.
    ''' </param>
    ''' --------------------------------------------------------------------------------
    Private Sub OnListViewControlResize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListViewControl.Resize

        ' Look & Feel.
        Try
            ' The column takes 95% of the list width, e.g. 492 gives 467.4, stored as 467.
            ListViewControl.Columns.Item(0).Width = ListViewControl.Width * 0.95
        Catch ex As Exception
        End Try

    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Handles ListView Mouse events.
    ''' </summary>
    ''' <param name="sender">
    '''     The ListView.
    ''' </param>
    ''' <param name="e">
    '''     The event parameters.
    ''' </param>
    ''' --------------------------------------------------------------------------------
    Private Sub OnListViewControlMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewControl.MouseDown
        ' Every mouse down first sets OK from the ticked items. It is also enabled here when the
        ' Tag of the item under the cursor is exactly a Connection; a later ItemChecked event
        ' recomputes it through UpdateButtonStatus.
        mvarSelectedListItem = Nothing
        UpdateButtonStatus()
        Dim mvarConnection As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection
        If ListViewControl.Items Is Nothing Then Exit Sub
        If ListViewControl.Items.Count <= 0 Then Exit Sub
        ' Nothing unless the point lies inside an item's bounds.
        mvarSelectedListItem = NodeHitTest((e.X), (e.Y), ListViewControl)
        If mvarSelectedListItem Is Nothing Then Exit Sub
        If mvarSelectedListItem.Tag Is Nothing Then Exit Sub
        If mvarSelectedListItem.Tag.GetType() IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection) Then Exit Sub
        mvarConnection = CType(mvarSelectedListItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection)
        ButtonOk.Enabled = Not (mvarConnection Is Nothing)
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Obtains the node located at (x, y).
    ''' </summary>
    ''' <param name="x">
    '''     X position.
    ''' </param>
    ''' <param name="y">
    '''     Y position.
    ''' </param>
    ''' <param name="MyListView">
    '''     The ListView.
    ''' </param>
    ''' --------------------------------------------------------------------------------
    Private Function NodeHitTest(ByVal x As Integer, _
                                ByVal y As Integer, _
                                ByVal MyListView As ListView) As ListViewItem
        Dim mvarHitItem As ListViewItem = MyListView.GetItemAt(x, y)
        ' Exit if no item there.
        If Not mvarHitItem Is Nothing Then
            ' See if it is in the hitspot bounds.
            Dim mvarHitPoint As New System.Drawing.Point()
            mvarHitPoint.X = x
            mvarHitPoint.Y = y
            Dim mvarBounds As Rectangle = mvarHitItem.Bounds

            If mvarBounds.Contains(mvarHitPoint) Then
                ' Found the hit item.
                Return mvarHitItem
            End If
        End If
        Return Nothing

    End Function

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Updates the button state.
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Private Sub UpdateButtonStatus()
        Try
            ButtonOk.Enabled = False
            If ListViewControl.Items Is Nothing Then Exit Try
            If ListViewControl.Items.Count <= 0 Then Exit Try
            Dim mvarItems As Integer = 0
            For Each mvarIt As ListViewItem In ListViewControl.Items
                If mvarIt.Checked Then
                    mvarItems += 1
                    ' Stops at the first ticked item, so the count is only ever 0 or 1; only
                    ' whether any item is ticked matters.
                    Exit For
                End If
            Next
            ButtonOk.Enabled = mvarItems > 0
            ' Reselects the item whose check just changed so it stays highlighted.
            If Not mvarSelectedListItem Is Nothing Then
                ListViewControl.SelectedItems.Clear()
                mvarSelectedListItem.Selected = True
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Handles ListView item checked events.
    ''' </summary>
    ''' <param name="sender">
    '''     The ListView.
    ''' </param>
    ''' <param name="e">
    '''     The event parameters.
    ''' </param>
    ''' --------------------------------------------------------------------------------
    Private Sub OnListViewControlItemChecked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles ListViewControl.ItemChecked
        ' Set during bulk filling and ticking, so each item's check does not trigger its own
        ' UpdateButtonStatus call.
        If mvarFirstPass Then Exit Sub
        mvarSelectedListItem = Nothing
        If Not e.Item Is Nothing Then mvarSelectedListItem = e.Item
        UpdateButtonStatus()
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Handles the button Ok.
    ''' </summary>
    ''' <param name="sender">
    '''     The button.
    ''' </param>
    ''' <param name="e">
    '''     The event parameters.
    ''' </param>
    ''' --------------------------------------------------------------------------------
    Private Sub OnButtonOk(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click

        ' Cleared first so a previous accept's command is not returned when nothing gets built.
        mvarMdxCommand = ""

        Try
            mvarMdxCommand = ""
            If ListViewControl.Items Is Nothing Then Exit Sub
            If ListViewControl.Items.Count <= 0 Then Exit Sub
            Dim Items As String = ""
            Dim Index As Integer = 0
            For Each mvarListitem As ListViewItem In ListViewControl.Items
                ' Only ticked items whose Tag is exactly a Member (subclasses fail the GetType
                ' test) add to the query.
                If Not (mvarListitem.Checked AndAlso mvarListitem.Tag IsNot Nothing AndAlso mvarListitem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)) Then Continue For
                If Not (Items = "") Then Items = Items & ","
                Items = Items & "{"
                Items = Items & CType(mvarListitem.Tag, Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                Items = Items & "}|"
                ' Each member goes on its own axis, numbered from 0 in list order among the ticked
                ' members.
                Items = Items & " ON AXIS(" & Index.ToString & ")|"
                Index = Index + 1
            Next
            ' With nothing ticked this leaves the Sub from inside the Try. DialogOk is not set,
            ' the form stays shown and MdxCommand stays empty.
            If Items = "" Then Exit Sub

            ' Example with members A and B, max count 1000 and cube C: "DrillThrough|MAXROWS
            ' 1000|SELECT|{A}| ON AXIS(0)|,{B}| ON AXIS(1)|FROM|[C]|", before OptimizeMdxCommand.
            mvarMdxCommand = mvarMdxCommand & "DrillThrough|"
            ' A max count of zero or less drops the MAXROWS clause entirely.
            If mvarMaxcount > 0 Then mvarMdxCommand = (mvarMdxCommand & ("MAXROWS " & (mvarMaxcount.ToString & "|")))
            mvarMdxCommand = mvarMdxCommand & "SELECT|"
            mvarMdxCommand = mvarMdxCommand & Items
            mvarMdxCommand = mvarMdxCommand & "FROM|"
            mvarMdxCommand = (mvarMdxCommand & ("[" & (mvarAction.Cube.Name & "]|")))
            mvarMdxCommand = CommonRoutines.OptimizeMdxCommand(mvarMdxCommand)
        Catch ex As Exception
        End Try

        ' Reached only when at least one member was ticked or the build threw.
        mvarDialogOk = True
        Me.Hide()
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Handles the button Cancel.
    ''' </summary>
    ''' <param name="sender">
    '''     The button.
    ''' </param>
    ''' <param name="e">
    '''     The event parameters.
    ''' </param>
    ''' --------------------------------------------------------------------------------
    Private Sub OnButtonCancel(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        mvarMdxCommand = ""
        mvarDialogOk = False
        Me.Hide()
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Handles the button Help.
    ''' </summary>
    ''' <param name="sender">
    '''     The button.
    ''' </param>
    ''' <param name="e">
    '''     The event parameters.
    ''' </param>
    ''' --------------------------------------------------------------------------------
    Private Sub OnButtonHelp(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Handles selection of activation events.
    ''' </summary>
    ''' <param name="sender">
    '''     The form.
    ''' </param>
    ''' <param name="e">
    '''     The event parameters.
    ''' </param>
    ''' --------------------------------------------------------------------------------
    Private Sub OnMeActivated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
        ' Activated fires every time the form regains focus. This flag limits filling the list to
        ' the first activation; without it the members would be added again.
        If mvarPrepare Then
            mvarPrepare = False
            InitailiseConnectionsState()
        End If
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Handles me control keys.
    ''' </summary>
    ''' <param name="sender">
    '''     The form.
    ''' </param>
    ''' <param name="e">
    '''     The event parameters.
    ''' </param>
    ''' --------------------------------------------------------------------------------
    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' These keys reach the form because KeyPreview is set in the constructor. Return calls
        ' OnButtonOk directly, whatever the OK button's Enabled state.
        If e.KeyCode = Keys.Return Then
            OnButtonOk(Nothing, EventArgs.Empty)
        ElseIf e.KeyCode = Keys.Escape Then
            OnButtonCancel(Nothing, EventArgs.Empty)
        ElseIf e.KeyCode = Keys.F1 Then
            OnButtonHelp(Nothing, EventArgs.Empty)
        Else
        End If
    End Sub

End Class
End Namespace
