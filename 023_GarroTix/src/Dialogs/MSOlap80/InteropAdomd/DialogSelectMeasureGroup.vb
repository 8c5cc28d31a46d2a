Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Namespace Dialogs.MSOlap80.InteropAdomd
''' <summary>
''' Modal picker for one of mvarLevel's UserMeasureGroups. The owner must fill ImageList16 and
''' ImageList16Olap, call SetButtonIcons and InitailiseControlState, then read DialogOk and
''' MeasureGroup after the dialog hides.
''' </summary>
Public Class DialogSelectMeasureGroup
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab
    ' Data
    Private mvarLevel As Level
    Private mvarMeasureGroup As CPMeasureGroup
    Private mvarSelectedListItem As ListViewItem

    '*******************************************************************************************************
    '
    ' Function:    Initialise
    '
    ' Description: Basic Initialise
    '
    '*******************************************************************************************************
    Public Sub New(ByRef MyLevel As Level, Optional ByVal CallFrom As String = "NS")

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        mvarLevel = MyLevel
        mvarMeasureGroup = Nothing
        mvarSelectedListItem = Nothing

        ' Lets the form's KeyDown see Enter, Escape and F1 even while the list view has focus.
        Me.KeyPreview = True
        '
        ' Set Captions
        '
        Try
            ' Localise the form
            MyBase.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ' If one resource lookup throws, the captions after it keep their designer text.
            MyBase.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            MyBase.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_POPUP_HEIRARCHY_MEMBERS_CAPTION
            ' The default "NS" shows the named set title. Any other value shows the measure group
            ' title.
            If CallFrom = "NS" Then
                Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_NAMED_SET_GROUP_TITLE
            Else
                Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_MEASURE_GROUP_TITLE
            End If
            Me.ButtonNewGroup.Text = My.Resources.CubePlayerLocalization.Z00011_NEW_GROUP
        Catch ex As Exception

        End Try

        '
        ' Set Colors and Icons
        '
        Call InitColors()


    End Sub

    '*******************************************************************************************************
    '
    ' Function:    Init Colors
    '
    ' Description: Sets background colors according to personality
    '
    '*******************************************************************************************************
    Private Sub InitColors()
        Try
            Dim BI_DarkBlue As Boolean = True
            ' BI_DarkBlue is always True, so each branch is a plain type test. "Is GetType"
            ' matches the exact renderer type only, so a subclass falls to the Else branch.
            If BI_DarkBlue = (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
            ElseIf BI_DarkBlue = (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                PanelTop.BackColor = System.Drawing.Color.FromArgb(142, 142, 142)
                PanelTop.BackColor1 = System.Drawing.Color.FromArgb(142, 142, 142)
                PanelTop.BackColor2 = System.Drawing.Color.FromArgb(142, 142, 142)
                PanelBottom.BackColor = System.Drawing.Color.FromArgb(142, 142, 142)
            ElseIf BI_DarkBlue = (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
                PanelTop.BackColor = System.Drawing.Color.FromArgb(232, 232, 232)
                PanelTop.BackColor1 = System.Drawing.Color.FromArgb(232, 232, 232)
                PanelTop.BackColor2 = System.Drawing.Color.FromArgb(232, 232, 232)
                PanelTop.PanelForeColor = System.Drawing.Color.FromArgb(52, 52, 52)
                PanelBottom.BackColor = System.Drawing.Color.FromArgb(232, 232, 232)
            ElseIf BI_DarkBlue = (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                Me.BackColor = System.Drawing.Color.White
            ElseIf BI_DarkBlue = (ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
            Else
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
            End If

            ' Runs after every branch, so the form is always white. Only the panels and the visual
            ' style differ by theme.
            Me.BackColor = System.Drawing.Color.White
        Catch ex As Exception
            ' A failed theme lookup still leaves the form white.
            Me.BackColor = System.Drawing.Color.White
        End Try

    End Sub

    '*******************************************************************************************************
    '
    ' Function:    OnButtonOkClick
    '
    ' Description: Handles the button ok click
    '
    '*******************************************************************************************************
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        ' With no selection this falls through without hiding, so the dialog stays open and
        ' mvarDialogOk is unchanged.
        If mvarSelectedListItem Is Nothing Then
            ' No selection made
        ElseIf mvarSelectedListItem.Tag Is Nothing Then
            ' No parameters attached to list item
            Exit Sub
        ElseIf Not mvarSelectedListItem.Tag.GetType Is GetType(CPMeasureGroup) Then
            ' Not a measure group
            Exit Sub
        Else
            ' Set Flag To Ok
            mvarDialogOk = True
            ' Hide rather than Close, so the owner can still read MeasureGroup and DialogOk
            ' afterwards. The owner is responsible for disposing.
            Me.Hide()
        End If

    End Sub

    '*******************************************************************************************************
    '
    ' Function:    OnButtonCancelClick
    '
    ' Description: Handles the cancel button click
    '
    '*******************************************************************************************************
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        ' Clears the flag so the owner ignores whatever is still selected.
        mvarDialogOk = False
        Me.Hide()

    End Sub


    '*******************************************************************************************************
    '
    ' Function:    OnButtonHelpClick
    '
    ' Description: Handles the help button click
    '
    '*******************************************************************************************************
    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Try

        Catch ex As Exception

        End Try

    End Sub

    '*******************************************************************************************************
    '
    ' Function:    OnButtonNewGroup
    '
    ' Description: Creates a new Measure Group
    '
    '*******************************************************************************************************
    Private Sub OnButtonNewGroup(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonNewGroup.Click
        Dim MyDialog As DialogMeasureGroup
        Dim MyMeasureGroup As CPMeasureGroup

        Try
            ' Check
            If mvarLevel Is Nothing Then Exit Sub

            ' Initialise
            MyMeasureGroup = Nothing

            ' Instantiate dialog
            MyDialog = New DialogMeasureGroup(mvarLevel)

            ' Set the imagelist
            MyDialog.ImageList16 = ImageList16
            ' These must be set before SetButtonIcons, which indexes into them.
            MyDialog.ImageList16Olap = ImageList16Olap

            ' Set buttons
            MyDialog.SetButtonIcons()

            ' Show dialogue
            MyDialog.ShowDialog()

            ' Did we OK ?
            If MyDialog.DialogOk Then
                ' Get the new measure group
                MyMeasureGroup = MyDialog.MeasureGroup
            End If

            ' Close and tidy up dialog
            MyDialog.Close()
            ' MeasureGroup was read above, before the dialog is disposed.
            MyDialog.Dispose()
            MyDialog = Nothing

            ' Do we have a valid group ?
            If Not MyMeasureGroup Is Nothing Then
                ' Initailise the list
                Call InitailiseControlState()
            End If

            ' Select new measure group
            If ListViewControl.Items.Count > 0 Then
                ' Picks the last row on the assumption that a new group is appended to
                ' UserMeasureGroups. This also runs when the child dialog was cancelled. The stored
                ' selection follows the ListView selection, and Ok is enabled when it holds a
                ' measure group.
                mvarSelectedListItem = ListViewControl.Items(ListViewControl.Items.Count - 1)
                mvarSelectedListItem.Selected = True
                ButtonOk.Enabled = Not MeasureGroup Is Nothing
            End If

        Catch ex As Exception

        End Try

    End Sub

    '*******************************************************************************************************
    '
    ' Function:    InitailiseControlState
    '
    ' Description: Initialises the controls ready for selection
    '
    '*******************************************************************************************************
    Public Sub InitailiseControlState()
        ' Exceptions are swallowed, so a Nothing mvarLevel just leaves an empty list with Ok
        ' disabled.
        Dim MyListItem As ListViewItem
        Dim MyMeasureGroup As CPMeasureGroup

        Try
            ' Initalise control state
            ButtonOk.Enabled = False

            ' Image index 29 below refers to this list, which the designer leaves empty. The owner
            ' must fill it.
            ListViewControl.SmallImageList = ImageList16Olap

            ' Initialise control
            ListViewControl.Items.Clear()

            ' Validate
            If mvarLevel.UserMeasureGroups Is Nothing Then Exit Sub
            If mvarLevel.UserMeasureGroups.Count <= 0 Then Exit Sub

            ' Loop the measure groups
            For Each MyMeasureGroup In mvarLevel.UserMeasureGroups
                MyListItem = ListViewControl.Items.Add(MyMeasureGroup.Name)
                MyListItem.ImageIndex = 29
                MyListItem.Tag = MyMeasureGroup
            Next

            ' Select first one
            If ListViewControl.Items.Count > 0 Then
                ' Records the first row as the current selection. Ok stays disabled until a mouse
                ' click hits a measure group, so Enter does nothing until then.
                ListViewControl.BeginUpdate()
                ListViewControl.Items(0).Selected = True
                ListViewControl.SelectedIndices.Add(0)
                mvarSelectedListItem = ListViewControl.Items(0)
                ListViewControl.EndUpdate()
            End If

        Catch ex As Exception

        End Try

    End Sub

    '*******************************************************************************************************
    '
    ' Function:    Set Button Icons
    '
    ' Description: Sets the Icons for the Buttons
    '
    '*******************************************************************************************************
    Public Sub SetButtonIcons()
        Try
            ' Set the button icons
            MyBase.ButtonHelp.Image = ImageList16.Images(167)
            ' Indices 167 to 169 must exist in ImageList16. An out-of-range index throws, and the
            ' remaining images and the icon are then left unset.
            MyBase.ButtonOk.Image = ImageList16.Images(168)
            MyBase.ButtonCancel.Image = ImageList16.Images(169)
            Me.Icon = CubePlayerIcon.GetCubePlayerIcon32()

        Catch ex As Exception

        End Try

    End Sub


    '*******************************************************************************************************
    '
    ' Function:    OnFormKeyDown
    '
    ' Description: Process key down event for the form
    '
    '*******************************************************************************************************
    Private Sub OnFormKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' Translate
        Select Case e.KeyCode
            Case Keys.Enter
                ' Enter is honoured only after a click has enabled Ok.
                If MyBase.ButtonOk.Enabled Then Call OnButtonOkClick(Nothing, EventArgs.Empty)
            Case Keys.Escape
                ' Escape always cancels, even with no selection.
                Call OnButtonCancelClick(Nothing, EventArgs.Empty)
            Case Keys.F1
                Call OnButtonHelpClick(Nothing, EventArgs.Empty)
        End Select

    End Sub

    '*******************************************************************************************************
    '
    ' Function:    Measure Group
    '
    ' Description: Returns the selected Measure Group (may be null)
    '
    '*******************************************************************************************************
    Public ReadOnly Property MeasureGroup() As CPMeasureGroup
        Get
            ' Requires an exact CPMeasureGroup type, as in OnButtonOkClick. This returns the
            ' selection even after Cancel, so check DialogOk first.
            If mvarSelectedListItem Is Nothing Then
                Return Nothing
            ElseIf mvarSelectedListItem.Tag Is Nothing Then
                Return Nothing
            ElseIf Not mvarSelectedListItem.Tag.GetType Is GetType(CPMeasureGroup) Then
                Return Nothing
            Else
                Return mvarSelectedListItem.Tag
            End If
        End Get
    End Property

    '*******************************************************************************************************
    '
    ' Function:    OnListControlResize
    '
    ' Description: Handles the control resize
    '
    '*******************************************************************************************************
    Private Sub OnListViewControlResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.Resize
        ' Handle Resize
        Try
            ' Column width is 95% of the control width. For example, a width of 526 gives 499.7,
            ' which converts to 500. This replaces the designer width of 445 on the first resize.
            ListViewControl.Columns(0).Width = ListViewControl.Width * 0.95
        Catch ex As Exception

        End Try

    End Sub

    '*******************************************************************************************************
    '
    ' Function:    OnListViewControlMouseDown
    '
    ' Description: Handles a mouse click on a listview - need to do this as unable to handle a mouse double click
    '              the selected node has to be already highlighted which breaks from the windows standard
    '
    '*******************************************************************************************************
    Private Sub OnListViewControlMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewControl.MouseDown
        Dim MyMeasureGroup As CPMeasureGroup

        ' Disable selection
        ButtonOk.Enabled = False
        ' Every mouse down clears the selection first. A click on empty space disables Ok and
        ' makes MeasureGroup return Nothing.
        mvarSelectedListItem = Nothing

        ' Validate
        If ListViewControl.Items Is Nothing Then
            ' "No Items"
        ElseIf ListViewControl.Items.Count <= 0 Then
            ' "No Items"
        Else
            ' The double-click path relies on this handler having already set the item under the
            ' pointer.
            mvarSelectedListItem = NodeHitTest(e.X, e.Y, ListViewControl)
            If mvarSelectedListItem Is Nothing Then
                ' Nothing hit
            ElseIf mvarSelectedListItem.Tag Is Nothing Then
                ' No measure group attached
            ElseIf Not mvarSelectedListItem.Tag.GetType Is GetType(CPMeasureGroup) Then
                ' Member Group not chosen
            Else
                MyMeasureGroup = mvarSelectedListItem.Tag
                ' Tag was checked non-null above, so this always enables Ok.
                MyBase.ButtonOk.Enabled = Not MyMeasureGroup Is Nothing
            End If
        End If

    End Sub

    '*******************************************************************************************************
    '
    ' Function:    OnListViewControlDoubleClick
    '
    ' Description: Handles a double click on the listview
    '
    '*******************************************************************************************************
    Private Sub OnListViewControlDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.DoubleClick

        ' Process
        MyBase.OnButtonOkClick(Nothing, EventArgs.Empty)

    End Sub


    '*******************************************************************************************************
    '
    ' Function:    Node Hit Test
    '
    ' Description: Returns the Node that was clicked on
    '
    '*******************************************************************************************************
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer, ByVal MyListView As ListView) As ListViewItem
        Dim MyPoint As Point
        Dim MyListItem As ListViewItem
        Dim MyBounds As Rectangle

        ' Check for null
        MyListItem = MyListView.GetItemAt(x, y)

        ' Translate
        If Not MyListItem Is Nothing Then
            ' Resets the point to (0,0) before its coordinates are filled in.
            MyPoint = Nothing
            MyPoint.X = x
            MyPoint.Y = y
            MyBounds = MyListItem.Bounds
            ' A hit counts only inside the item's Bounds rectangle, on top of the GetItemAt test.
            If MyBounds.Contains(MyPoint) Then
                Return MyListItem
            End If
        End If

        ' Drop out
        Return Nothing

    End Function


End Class
End Namespace
