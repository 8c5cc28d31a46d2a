' Shows a picker listing the inner query groups of a cube, where the user can choose one or create
' a new one. The list stays empty until InitailiseControlState fills it from the cube's
' CPInnerQueryGroups, using ImageList16Olap for item icons. A mouse-down hit test records the
' clicked item, and that item alone decides whether OK is enabled and what the CPInnerQueryGroup
' property returns. OK, Enter and double-click accept only when the item's Tag is exactly a
' CPInnerQueryGroup; the dialog then hides with mvarDialogOk set to True.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.MSOlap80

Namespace Dialogs.MSOlap80.InteropAdomd

Public Class DialogSelectInnerQueryGroup
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    Private mvarCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
    Private mvarCPInnerQueryGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQueryGroup
    ''' <summary>
    ''' Set only by the mouse-down handler, which first resets it to Nothing. Both the OK check and
    ''' the CPInnerQueryGroup property read it.
    ''' </summary>
    Private mvarSelectedListItem As ListViewItem

    Public Sub New(ByRef MyCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube)
        MyBase.New()

        InitializeComponent()

        Me.mvarCube = MyCube
        Me.mvarCPInnerQueryGroup = Nothing
        Me.mvarSelectedListItem = Nothing

        KeyPreview = True

        ' If a resource lookup fails, the exception is swallowed and the remaining buttons keep
        ' their designer text.
        Try
            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
        Catch ex As Exception
        End Try

    End Sub

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        If mvarSelectedListItem Is Nothing Then Return
        If mvarSelectedListItem.Tag Is Nothing Then Return

        ' The exact-type comparison rejects a Tag of a subclass, not just other types. Hide rather
        ' than Close keeps the form alive, so the selection can still be read after ShowDialog
        ' returns.
        If mvarSelectedListItem.Tag.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQueryGroup) Then Return

        mvarDialogOk = True
        Hide()

    End Sub

    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        mvarDialogOk = False
        Hide()
    End Sub

    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Try
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Opens the group editor on the same cube and passes it this form's image lists. The list is
    ''' rebuilt only when that dialog returns OK with a group; otherwise nothing changes.
    ''' </summary>
    Private Sub OnButtonNewGroup(sender As Object, e As System.EventArgs) Handles ButtonNewGroup.Click
        Try
            If mvarCube Is Nothing Then Return

            Dim NewGroup As CPInnerQueryGroup = Nothing

            Dim frmNewGroup As DialogInnerQueryGroup

            frmNewGroup = New DialogInnerQueryGroup(mvarCube)

            frmNewGroup.ImageList16 = Me.ImageList16
            frmNewGroup.ImageList16Olap = Me.ImageList16Olap
            frmNewGroup.SetButtonIcons()

            frmNewGroup.ShowDialog()
            If (frmNewGroup.DialogOk) Then NewGroup = frmNewGroup.CPInnerQueryGroup
            frmNewGroup.Close()
            frmNewGroup.Dispose()
            frmNewGroup = Nothing

            If Not (NewGroup Is Nothing) Then
                InitailiseControlState()
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the list from the cube's collection. OK is disabled first because any earlier
    ''' selection is cleared along with the items. A null or empty collection leaves an empty list,
    ''' and an exception part-way leaves a partial one.
    ''' </summary>
    Public Sub InitailiseControlState()
        Dim ctr As ListViewItem
        Dim innerQueryGroup As CPInnerQueryGroup

        Try
            ButtonOk.Enabled = False

            ListViewControl.SmallImageList = ImageList16Olap
            ListViewControl.Items.Clear()

            If mvarCube.CPInnerQueryGroups Is Nothing Then Return
            If mvarCube.CPInnerQueryGroups.Count <= 0 Then Return

            For Each innerQueryGroup In mvarCube.CPInnerQueryGroups
                ctr = ListViewControl.Items.Add(innerQueryGroup.Name)
                ' Every group gets the same folder icon; only the name and Tag tell items apart.
                ctr.ImageIndex = GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16.SetDefinitionFolder
                ctr.Tag = innerQueryGroup
            Next

        Catch ex As Exception
        End Try
    End Sub

    Public Sub SetButtonIcons()
        Try
            ButtonHelp.Image = ImageList16.Images(GarroTix.Controls.MSOlap80.AdomdControlBase.GeneralIcons16.icoButtonHelp)
            ButtonOk.Image = ImageList16.Images(GarroTix.Controls.MSOlap80.AdomdControlBase.GeneralIcons16.icoButtonOK)
            ButtonCancel.Image = ImageList16.Images(GarroTix.Controls.MSOlap80.AdomdControlBase.GeneralIcons16.icoButtonCancel)

            Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32

        Catch ex As Exception
        End Try
    End Sub

    Private Sub OnFormKeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            ' Enter honours the OK button's enabled state, while Escape cancels without any check.
            Case Keys.Enter : If ButtonOk.Enabled Then OnButtonOkClick(Nothing, EventArgs.Empty)
            Case Keys.Escape : OnButtonCancelClick(Nothing, EventArgs.Empty)
            Case Keys.F1 : OnButtonHelpClick(Nothing, EventArgs.Empty)
        End Select
    End Sub

    ''' <summary>
    ''' Repeats the OK validation and returns Nothing when no valid item is held. The value does not
    ''' depend on whether OK or Cancel closed the dialog.
    ''' </summary>
    Public ReadOnly Property CPInnerQueryGroup() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQueryGroup
        Get
            If mvarSelectedListItem Is Nothing Then Return Nothing
            If mvarSelectedListItem.Tag Is Nothing Then Return Nothing
            If mvarSelectedListItem.Tag.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQueryGroup) Then Return Nothing
            Return mvarSelectedListItem.Tag
        End Get
    End Property

    Private Sub OnListViewControlResize(sender As Object, e As System.EventArgs) Handles ListViewControl.Resize
        Try
            ' The single column fills 95% of the list width, for example 400 pixels gives 380. If
            ' there is no column, the Try swallows the error.
            ListViewControl.Columns(0).Width = CInt((ListViewControl.Width * 0.95))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Clearing the selection and disabling OK first means a click on empty space deselects.
    ''' </summary>
    Private Sub OnListViewControlMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewControl.MouseDown
        ButtonOk.Enabled = False
        mvarSelectedListItem = Nothing

        If ListViewControl.Items Is Nothing Then Return
        If ListViewControl.Items.Count <= 0 Then Return

        mvarSelectedListItem = NodeHitTest(e.X, e.Y, ListViewControl)

        If mvarSelectedListItem Is Nothing Then Return
        If mvarSelectedListItem.Tag Is Nothing Then Return

        If mvarSelectedListItem.Tag.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQueryGroup) Then Return

        Dim innerQueryGroup As CPInnerQueryGroup
        innerQueryGroup = mvarSelectedListItem.Tag
        ' The Tag was already checked for Nothing above, so this always enables OK at this point.
        ButtonOk.Enabled = Not (innerQueryGroup Is Nothing)
    End Sub

    Private Sub OnListViewControlDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.DoubleClick
        ' The preceding mouse-down has already set the selection from the item under the pointer,
        ' and the usual OK checks still apply.
        OnButtonOkClick(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Returns the item at the point only if the point also lies inside that item's Bounds;
    ''' otherwise it returns Nothing.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer, ByVal MyListView As ListView) As ListViewItem
        Dim hitItem As ListViewItem = MyListView.GetItemAt(x, y)
        If Not (hitItem Is Nothing) Then
            Dim point As New Point
            point.X = x
            point.Y = y
            Dim itemRect As Rectangle = hitItem.Bounds
            If (itemRect.Contains(point)) Then
                Return hitItem
            End If
        End If
        Return Nothing
    End Function


End Class

End Namespace
