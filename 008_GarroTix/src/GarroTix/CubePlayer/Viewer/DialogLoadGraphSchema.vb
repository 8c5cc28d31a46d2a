' Presents the query graph color schemas held by the main form's solution client in a list so one
' can be chosen, tagging the default and the active schema in their captions.
' InitialiseControlState must fill the list before the dialog is shown. A mouse press on the list
' records the hit item in mvarSelectedListItem and enables OK only when that item carries a
' schema. OK, double-click or Enter then set mvarDialogOk and hide the dialog, and the caller
' reads the choice back through the QueryGraphColorSchema property.
Imports GarroTix.Forms.FormBase
Imports GarroTix.Forms.FormBase.DialogPopupBaseNoTab

Namespace GarroTix.CubePlayer.Viewer
Public Class DialogLoadGraphSchema

#Region " Local Member Variables "

    ''' <summary>
    ''' Set only by the mouse-down hit test and read by the OK handler and the QueryGraphColorSchema
    ''' property; Nothing means no usable selection.
    ''' </summary>
    Private mvarSelectedListItem As ListViewItem

#End Region

#Region " Construction / Destruction "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()


        mvarSelectedListItem = Nothing

        ' Lets the form see Enter and Escape before the focused control does, so OnMeKeyDown can
        ' act on them.
        Me.KeyPreview = True

        ' Any failure while loading captions, images or the icon is swallowed, and the assignments
        ' after the failing one are skipped.
        Try

            ' Captions
            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL

            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            ' Images
            Me.ButtonHelp.Image = GarroTix.CubePlayer.Viewer.FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexHelp)
            Me.ButtonOk.Image = GarroTix.CubePlayer.Viewer.FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexAccept)
            Me.ButtonCancel.Image = GarroTix.CubePlayer.Viewer.FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexCancel)
            Me.Icon = GarroTix.CubePlayer.Viewer.FormMain.MainForm.Icon
        Catch Ex As Exception
        End Try

    End Sub

#End Region

#Region " Local Implementation "

    ''' <summary>
    ''' Clears and refills the list on every call. A schema whose name matches MyActiveSchema,
    ''' ignoring case, gets " (Active)"; a default schema that is also active shows both suffixes. A
    ''' null or empty schema collection leaves the list empty.
    ''' </summary>
    Friend Sub InitialiseControlState(Optional ByRef MyActiveSchema As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryGraphColorSchema = Nothing)

        Dim MySchema As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryGraphColorSchema
        Dim ListItem As ListViewItem
        Dim MyAnswerItem As ListViewItem

        Me.ListViewControl.SmallImageList = GarroTix.CubePlayer.Viewer.FormMain.MainForm.ImageList16
        Me.ListViewControl.Items.Clear()

        If Not GarroTix.CubePlayer.Viewer.FormMain.MainForm.SolutionClient.QueryGraphColorSchemas Is Nothing Then

            ' Has any items ?
            If GarroTix.CubePlayer.Viewer.FormMain.MainForm.SolutionClient.QueryGraphColorSchemas.Count > 0 Then

                ' Add each one to the ListView
                For Each MySchema In GarroTix.CubePlayer.Viewer.FormMain.MainForm.SolutionClient.QueryGraphColorSchemas

                    ListItem = Me.ListViewControl.Items.Add(MySchema.ItemName)
                    ListItem.ImageIndex = 98
                    ' The schema object is kept in the Tag so the OK handler and the property can
                    ' recover it without a name lookup.
                    ListItem.Tag = MySchema

                    If MySchema.IsDefault Then
                        MyAnswerItem = ListItem
                        MyAnswerItem.Text &= " (Default)"
                    End If

                    If Not MyActiveSchema Is Nothing Then
                        ' ToUpper on both names makes the match case-insensitive, so "Sales" and
                        ' "SALES" count as the same schema.
                        If MyActiveSchema.ItemName.ToUpper.Equals(MySchema.ItemName.ToUpper) Then
                            MyAnswerItem = ListItem
                            MyAnswerItem.Text &= " (Active)"
                        End If
                    End If

                Next MySchema

            End If
        End If

    End Sub

    Private Sub ListViewControl_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.DoubleClick

        ' Passing Nothing as the sender is fine because the OK handler only inspects
        ' mvarSelectedListItem.
        Me.OnButtonOkClick(Nothing, EventArgs.Empty)

    End Sub

    Private Sub OnListViewControlResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.Resize

        ' Expand the column width
        Try
            ' Keeps the single column as wide as the control. The Try absorbs the error raised
            ' when no column exists yet.
            Me.ListViewControl.Columns(0).Width = Me.ListViewControl.Width
        Catch Ex As Exception

        End Try

    End Sub

    Private Sub OnListViewControlMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewControl.MouseDown

        ' OK is disabled and the selection cleared first, so a click on empty space leaves nothing
        ' selectable.
        Me.ButtonOk.Enabled = False

        Me.mvarSelectedListItem = Nothing

        If Me.ListViewControl.Items Is Nothing Then
            Return
        End If

        If Me.ListViewControl.Items.Count <= 0 Then
            Return
        End If

        ' Perform a hit test
        Me.mvarSelectedListItem = NodeHitTest(e.X, e.Y, Me.ListViewControl)

        ' Exists ?
        If Me.mvarSelectedListItem Is Nothing Then
            Return
        End If

        ' Has a tag ?
        If Me.mvarSelectedListItem.Tag Is Nothing Then
            Return
        End If

        ' Is the correct type ?
        If Not Me.mvarSelectedListItem.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryGraphColorSchema) Then
            Return
        End If

        Dim MySchema As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryGraphColorSchema

        ' Cast the schema
        MySchema = CType(Me.mvarSelectedListItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryGraphColorSchema)

        ' Finished
        Me.ButtonOk.Enabled = Not MySchema Is Nothing

    End Sub

    ''' <summary>
    ''' Returns the item under the point only if the point also falls inside that item's Bounds, and
    ''' Nothing otherwise.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer, ByVal MyListView As ListView) As ListViewItem
        ' **********************************************************************************
        ' Routine:      NodeHitTest
        ' Description:  Perform a Nasty Hit Test on the ListView
        ' **********************************************************************************
        Dim MyPoint As Point
        Dim MyItem As ListViewItem

        ' Perform a Cludgely Hit Test
        MyItem = MyListView.GetItemAt(x, y)

        ' Success ?
        If Not MyItem Is Nothing Then

            ' Usually works
            MyPoint = New Point
            MyPoint.X = x
            MyPoint.Y = y

            Dim bounds As Rectangle = MyItem.Bounds

            If bounds.Contains(MyPoint) Then
                Return MyItem
            End If

        End If

        Return Nothing

    End Function

#End Region

#Region " Overridables "

    ''' <summary>
    ''' Hide rather than Close keeps the instance alive, so the caller can still read mvarDialogOk
    ''' after the dialog is dismissed.
    ''' </summary>
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As EventArgs)

        mvarDialogOk = False
        Me.Hide()

    End Sub

    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As EventArgs)

    End Sub

    ''' <summary>
    ''' Repeats the mouse-down checks because double-click reaches here without testing whether OK
    ''' is enabled; when any check fails, the dialog stays open.
    ''' </summary>
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As EventArgs)

        ' Sanity Checks
        If mvarSelectedListItem Is Nothing Then
            Return
        End If

        If mvarSelectedListItem.Tag Is Nothing Then
            Return
        End If

        If Not mvarSelectedListItem.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryGraphColorSchema) Then
            Return
        End If

        mvarDialogOk = True
        Me.Hide()

    End Sub

    ''' <summary>
    ''' Yields the schema recorded by the last mouse press. It returns Nothing whenever the stored
    ''' item is missing, untagged or tagged with another type.
    ''' </summary>
    Public ReadOnly Property QueryGraphColorSchema() As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryGraphColorSchema
        Get

            ' Sanity Checks
            If mvarSelectedListItem Is Nothing Then
                Return Nothing
            End If

            If mvarSelectedListItem.Tag Is Nothing Then
                Return Nothing
            End If

            If Not mvarSelectedListItem.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryGraphColorSchema) Then
                Return Nothing
            End If

            ' Cast the schema
            Return CType(mvarSelectedListItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryGraphColorSchema)

        End Get
    End Property

#End Region

#Region " Event Handlers "

    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Select Case e.KeyCode
            Case Keys.Return
                ' Enter is ignored while OK is disabled, which mirrors what clicking the button
                ' would allow.
                If Not Me.ButtonOk.Enabled Then Return
                Me.OnButtonOkClick(Nothing, EventArgs.Empty)
            Case Keys.Escape
                Me.OnButtonCancelClick(Nothing, EventArgs.Empty)
        End Select

    End Sub

#End Region

End Class
End Namespace
