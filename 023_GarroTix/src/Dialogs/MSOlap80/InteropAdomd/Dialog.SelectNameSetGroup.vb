' A picker dialog lists a cube's user named set groups in a list view and lets the user choose
' one, or create a new group through a nested dialog and then see the list rebuilt. The
' constructor only stores the cube and sets captions, so a caller must call InitailiseControlState
' to fill the list, and must assign ImageList16 before SetButtonIcons. A mouse-down hit test
' records the item under the cursor and enables OK only when that item's Tag is a NamedSetGroup.
' OK, Enter and double-click all pass the same check before setting mvarDialogOk and hiding the
' form, and the caller then reads NamedSetGroup, which re-checks the same item.
Option Strict On
Option Explicit On

Imports GarroTix.Forms.FormBase

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Dialogs.MSOlap80.InteropAdomd
#Region "DialogSelectNamedSetGroup"
Public Class DialogSelectNamedSetGroup
    Inherits DialogPopupBaseNoTab

    ''' <summary>
    ''' The cube whose UserNamedSetGroups fill the list and which is handed to the new-group dialog;
    ''' when it is Nothing, the new-group button does nothing.
    ''' </summary>
    Private mvarCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
    Private mvarNamedSetGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSetGroup

    ''' <summary>
    ''' Holds the item under the last mouse-down. Every mouse-down resets it, so a click on empty
    ''' space clears the choice and disables OK.
    ''' </summary>
    Private mvarSelectedListItem As ListViewItem

#Region "New"

    Public Sub New(ByRef MyCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube)

        ' The Windows Form Designer requires this call.
        Me.InitializeComponent()

        Me.mvarCube = MyCube
        Me.mvarNamedSetGroup = Nothing
        Me.mvarSelectedListItem = Nothing

        ' KeyPreview lets the form's KeyDown handler see Enter, Escape and F1 even when the list
        ' view has focus.
        Me.KeyPreview = True

        ' If one resource lookup throws, the error is swallowed and the captions after it keep
        ' their designer text.
        Try

            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_POPUP_HEIRARCHY_MEMBERS_CAPTION

            Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_NAMED_SET_GROUP_TITLE

            Me.ButtonNewGroup.Text = My.Resources.CubePlayerLocalization.Z00011_NEW_GROUP

        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region "Buttons"

    ''' <summary>
    ''' Returns without hiding the form when no valid group is selected. This check matters because
    ''' double-click calls this method whether or not OK is enabled.
    ''' </summary>
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As System.Object, ByVal e As System.EventArgs)

        If (Me.mvarSelectedListItem Is Nothing) Then

            Exit Sub

        End If

        If Me.mvarSelectedListItem.Tag Is Nothing Then

            Exit Sub

        ElseIf Me.mvarSelectedListItem.Tag.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSetGroup) Then

            Exit Sub

        End If

        Me.mvarDialogOk = True

        ' Hide rather than Close keeps the form and its selection alive, so the caller can read
        ' NamedSetGroup and then dispose the dialog.
        Me.Hide()

    End Sub

    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)

        Me.mvarDialogOk = False

        Me.Hide()

    End Sub

    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)

        Try


        Catch ex As Exception

        End Try

    End Sub

    Private Sub OnButtonNewGroup(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonNewGroup.Click

        Dim Group As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSetGroup
        Dim MyDialog As DialogNamedSetGroup

        Try

            If Me.mvarCube Is Nothing Then Exit Sub

            Group = Nothing
            MyDialog = New DialogNamedSetGroup(Me.mvarCube)

            MyDialog.ImageList16 = Me.ImageList16
            MyDialog.ImageList16Olap = Me.ImageList16Olap
            MyDialog.SetButtonIcons()

            ' The nested dialog runs modally. It is read only after it returns and is disposed
            ' straight afterwards.
            MyDialog.ShowDialog()

            If MyDialog.DialogOk Then

                Group = MyDialog.NamedSetGroup

            End If

            MyDialog.Close()
            MyDialog.Dispose()
            MyDialog = Nothing

            ' The list is rebuilt only when a group came back. The rebuild clears the list and
            ' disables OK, so the user has to pick again.
            If Not (Group Is Nothing) Then

                InitailiseControlState()

            End If

        Catch ex As Exception

        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Rebuilds the list from scratch. If mvarCube is Nothing, the property access throws, the
    ''' error is swallowed, and the list is left empty with OK disabled.
    ''' </summary>
    Public Sub InitailiseControlState()

        Dim Item As ListViewItem
        Dim Group As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSetGroup

        Try

            Me.ButtonOk.Enabled = False

            Me.ListViewControl.SmallImageList = Me.ImageList16Olap

            Me.ListViewControl.Items.Clear()

            ' A Nothing or empty collection leaves the cleared list empty.
            If (Me.mvarCube.UserNamedSetGroups Is Nothing) Then Exit Sub
            If (Me.mvarCube.UserNamedSetGroups.Count <= 0) Then Exit Sub

            For Each Group In Me.mvarCube.UserNamedSetGroups

                Item = Me.ListViewControl.Items.Add(Group.Name)
                ' Index 41 refers to the image in ImageList16Olap, which is assigned as
                ' SmallImageList above.
                Item.ImageIndex = 41

                ' The Tag is the only link from a row back to its group. The mouse-down handler,
                ' OK and NamedSetGroup all read it.
                Item.Tag = Group

            Next

        Catch ex As Exception

        End Try

    End Sub

    Public Sub SetButtonIcons()

        Try

            ' ImageList16 must hold images 167 to 169. A missing index throws, and the remaining
            ' icon assignments are skipped.
            Me.ButtonHelp.Image = Me.ImageList16.Images(167)
            Me.ButtonOk.Image = Me.ImageList16.Images(168)
            Me.ButtonCancel.Image = Me.ImageList16.Images(169)

            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32()

        Catch ex As Exception

        End Try

    End Sub

    Private Sub OnFormKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Select Case e.KeyCode

            ' Enter respects OK's enabled state, while Escape and F1 always act.
            Case Keys.Enter  ' This is the RETURN key

                If Me.ButtonOk.Enabled Then

                    Me.OnButtonOkClick(Nothing, System.EventArgs.Empty)

                End If

            Case Keys.Escape

                Me.OnButtonCancelClick(Nothing, System.EventArgs.Empty)

            Case Keys.F1

                Me.OnButtonHelpClick(Nothing, System.EventArgs.Empty)

        End Select

    End Sub

#Region "Properties"

    Public ReadOnly Property NamedSetGroup() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSetGroup
        Get

            If (Me.mvarSelectedListItem Is Nothing) Then

                Return Nothing

            ElseIf Me.mvarSelectedListItem.Tag Is Nothing Then

                Return Nothing

            ElseIf Me.mvarSelectedListItem.Tag.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSetGroup) Then

                Return Nothing

            End If

            Return CType(Me.mvarSelectedListItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSetGroup)

        End Get
    End Property

#End Region

#Region "ListViewControl"

    Private Sub OnListViewControlResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.Resize

        Try

            ' The column is set to 95% of the control's width, so a 400 px list gets a 380 px
            ' column. CInt rounds a fractional result.
            Me.ListViewControl.Columns(0).Width = CInt(Me.ListViewControl.Width * 0.95)

        Catch ex As Exception

        End Try

    End Sub

    Private Sub OnListViewControlMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewControl.MouseDown

        Dim Group As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSetGroup

        Me.ButtonOk.Enabled = False
        Me.mvarSelectedListItem = Nothing

        If Me.ListViewControl.Items Is Nothing Then

            Exit Sub

        ElseIf Me.ListViewControl.Items.Count <= 0 Then

            Exit Sub

        End If

        ' The item is looked up at the click point. The checks below then decide whether OK
        ' becomes enabled.
        Me.mvarSelectedListItem = Me.NodeHitTest(e.X, e.Y, Me.ListViewControl)

        If Me.mvarSelectedListItem Is Nothing Then

            Exit Sub

        ElseIf Me.mvarSelectedListItem.Tag Is Nothing Then

            Exit Sub

        ElseIf Me.mvarSelectedListItem.Tag.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSetGroup) Then

            Exit Sub

        End If

        Group = CType(Me.mvarSelectedListItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSetGroup)

        Me.ButtonOk.Enabled = (Group IsNot Nothing)

    End Sub

    ''' <summary>
    ''' The mouse-down that precedes a double-click has already set the selection, and OK validates
    ''' it before accepting.
    ''' </summary>
    Private Sub OnListViewControlDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.DoubleClick

        Me.OnButtonOkClick(Nothing, System.EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' Returns the item only when GetItemAt finds one and the point also lies inside that item's
    ''' Bounds. Otherwise it returns Nothing.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer, ByVal MyListView As ListView) As ListViewItem

        Dim ListItem As ListViewItem
        Dim NewPoint As System.Drawing.Point
        Dim ListItemRectangle As Rectangle

        ListItem = MyListView.GetItemAt(x, y)

        If Not (ListItem Is Nothing) Then

            NewPoint = New System.Drawing.Point()
            NewPoint.X = x
            NewPoint.Y = y

            ListItemRectangle = ListItem.Bounds

            If ListItemRectangle.Contains(NewPoint) Then

                Return ListItem

            End If

        End If

        Return Nothing

    End Function

#End Region

End Class
#End Region
End Namespace
