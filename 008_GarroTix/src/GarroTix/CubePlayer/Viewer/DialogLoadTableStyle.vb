' Shows the solution's registered table styles in a list and lets the user pick one, delete it or
' export it to a catalog. The caller fills the list through InitialiseControlState, shows the
' dialog, and after it hides reads TableStyle, which is valid when the OK path set mvarDialogOk to
' True. The selection lives only in mvarSelectedListItem, which a mouse press on the list sets
' through NodeHitTest. The OK, export, delete and TableStyle members all read that one field.
' Keyboard navigation inside the list does not update it.
Imports GarroTix.Forms
Imports GarroTix.Controls
Imports GarroTix.Common
Imports GarroTix.Connectors.MSOlap80
Imports C1.Win.C1Ribbon
Imports C1.Win.C1Input

Namespace GarroTix.CubePlayer.Viewer
Public Class DialogLoadTableStyle
#Region "Form Members"
    ''' <summary>
    ''' The item under the last mouse press on the list, with the style in its Tag, or Nothing when
    ''' that press missed every item. It is reset whenever the list is rebuilt after a delete,
    ''' because the old item no longer belongs to the list.
    ''' </summary>
    Private mvarSelectedListItem As ListViewItem
#End Region

#Region "Construction & Destruction"
    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        mvarSelectedListItem = Nothing

        ' Add any initialization after the InitializeComponent() call.
        PrepareHeaderIcons()

        ' Makes the form receive key presses before the focused control, so OnMeKeyDown can handle
        ' Enter and Escape wherever the focus is.
        Me.KeyPreview = True

        ' Any failure here skips every later assignment in this block, including the AddHandler,
        ' while the dialog is still created.
        Try
            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_LOAD_TABLE_STYLE_CAPTION
            PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_LOAD_TABLE_STYLE_TITLE
            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            ButtonHelp.Image = FormMain.MainForm.ImageList16.Images.Item(ImageIndexes.ImageIndexHelp)
            ButtonOk.Image = FormMain.MainForm.ImageList16.Images.Item(ImageIndexes.ImageIndexAccept)
            ButtonCancel.Image = FormMain.MainForm.ImageList16.Images.Item(ImageIndexes.ImageIndexCancel)
            ButtonExport.Text = My.Resources.CubePlayerLocalization.MENU_EXPORT_TO_CATALOG
            ButtonDelete.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_DELETE

            Me.Icon = FormMain.MainForm.Icon

            AddHandler ButtonExport.MouseDown, AddressOf OnButtonExportMouseDown

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Loads the embedded icon as a 32x32, 32-bit image and shows it in the top panel.
    ''' </summary>
    Private Sub PrepareHeaderIcons()
        ' Prepare Icons
        ImageListHeader.Images.Clear()
        ImageListHeader.ColorDepth = ColorDepth.Depth32Bit
        ImageListHeader.ImageSize = New Drawing.Size(32, 32)

        Dim myAsm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim tmpStream As System.IO.Stream = myAsm.GetManifestResourceStream("TableStyle.ico")
        Dim sourceIcon = New Drawing.Icon(tmpStream)

        AlphaImagelist.AddFromImage(sourceIcon, ImageListHeader)
        ' The image list keeps its own image after AddFromImage, so the source icon can be
        ' disposed here.
        sourceIcon.Dispose()

        PanelTop.Image = ImageListHeader.Images.Item(0)
    End Sub

    ''' <summary>
    ''' Rebuilds the list from SolutionClient.TableStyles and keeps each style in its item's Tag for
    ''' the selection checks. With no client or no style collection it returns before the Clear, so
    ''' whatever the list held before stays.
    ''' </summary>
    Friend Sub InitialiseControlState()
        ' initialise the list view
        If FormMain.MainForm.SolutionClient Is Nothing Then Exit Sub
        If FormMain.MainForm.SolutionClient.TableStyles Is Nothing Then Exit Sub

        Me.ListViewControl.SmallImageList = FormMain.MainForm.ImageList16

        Me.ListViewControl.Items.Clear()
        ' add them and add tag property to controlling class
        For Each myTStyle As AdomdInterop.Solutions.QueryTableSetting In FormMain.MainForm.SolutionClient.TableStyles
            Dim myItem As ListViewItem = Me.ListViewControl.Items.Add(myTStyle.ItemName)
            ' Every style gets the same icon from the shared 16-pixel image list assigned above.
            myItem.ImageIndex = 47
            myItem.Tag = myTStyle
        Next

    End Sub

#End Region

#Region "Private Event Routines"
    Private Sub ListViewControl_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.DoubleClick
        ' A double-click follows the mouse press that set mvarSelectedListItem, so it acts as OK
        ' on the item clicked.
        OnButtonOkClick(Nothing, EventArgs.Empty)
    End Sub

    Private Sub OnListViewControlResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.Resize
        Try
            ' Keeps the single column as wide as the control; if no column exists, Columns(0)
            ' throws and the error is ignored.
            Me.ListViewControl.Columns(0).Width = Me.ListViewControl.Width
        Catch ex As Exception

        End Try
    End Sub

    Private Sub OnListViewControlMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewControl.MouseDown
        ' The buttons are disabled and the selection cleared before any test, so a press on empty
        ' space or a non-style item leaves nothing selected and all three buttons disabled.
        Me.ButtonOk.Enabled = False
        Me.ButtonExport.Enabled = False
        Me.ButtonDelete.Enabled = False
        mvarSelectedListItem = Nothing

        ' do the test for the list view
        If Me.ListViewControl.Items Is Nothing Then
            Exit Sub
        ElseIf Me.ListViewControl.Items.Count <= 0 Then
            Exit Sub
        End If

        mvarSelectedListItem = NodeHitTest(e.X, e.Y, Me.ListViewControl)
        If mvarSelectedListItem Is Nothing Then
            Exit Sub
        End If

        If mvarSelectedListItem.Tag Is Nothing Then
            Exit Sub
        End If
        ' Compares exact types, so a Tag of a type derived from QueryTableSetting is treated as no
        ' selection.
        If Not mvarSelectedListItem.Tag.GetType Is GetType(AdomdInterop.Solutions.QueryTableSetting) Then
            Exit Sub
        End If

        ' Enable the buttons when an item is selected
        Dim mySelection As AdomdInterop.Solutions.QueryTableSetting
        mySelection = CType(mvarSelectedListItem.Tag, AdomdInterop.Solutions.QueryTableSetting)

        Me.ButtonOk.Enabled = Not mySelection Is Nothing
        ButtonExport.Enabled = Not mySelection Is Nothing
        ButtonDelete.Enabled = Not mySelection Is Nothing

        ' Upper-casing makes the check case-insensitive. For example, "Default" or "cubeplayer"
        ' can be exported and accepted but never deleted.
        If mySelection.ItemName.ToUpper.Equals("DEFAULT") Then
            ButtonDelete.Enabled = False
        ElseIf mySelection.ItemName.ToUpper.Equals("CUBEPLAYER") Then
            ButtonDelete.Enabled = False
        Else
        End If

    End Sub

    ''' <summary>
    ''' GetItemAt finds the item in the row under the point, and the Bounds check keeps only hits
    ''' inside that item's own rectangle. Otherwise it returns Nothing.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer, ByVal MyListView As ListView) As ListViewItem
        ' returns the hittest success 
        Dim tmpItem As ListViewItem = MyListView.GetItemAt(x, y)
        If Not tmpItem Is Nothing Then
            Dim PointTest As System.Drawing.Point
            Dim NodeBounds As System.Drawing.Rectangle

            PointTest.X = x
            PointTest.Y = y

            NodeBounds = tmpItem.Bounds

            If NodeBounds.Contains(PointTest) Then
                Return tmpItem
            End If
        End If
        Return Nothing
    End Function

    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        ' Hide keeps the form and its selection alive, so the caller can still read mvarDialogOk
        ' after the dialog closes.
        Me.mvarDialogOk = False
        Me.Hide()
    End Sub

    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Try
            GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpContents(Me.Handle, FormMain.MainForm.SelectedLanguage)
        Catch ex As Exception

        End Try
    End Sub

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        ' Without a valid selection OK does nothing and the dialog stays open.
        If mvarSelectedListItem Is Nothing Then Exit Sub
        If mvarSelectedListItem.Tag Is Nothing Then Exit Sub
        If Not mvarSelectedListItem.Tag.GetType Is GetType(AdomdInterop.Solutions.QueryTableSetting) Then Exit Sub

        Me.mvarDialogOk = True
        Me.Hide()
    End Sub

    Private Sub ButtonExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonExport.Click
        If mvarSelectedListItem Is Nothing Then Exit Sub
        If mvarSelectedListItem.Tag Is Nothing Then Exit Sub
        If Not mvarSelectedListItem.Tag.GetType Is GetType(AdomdInterop.Solutions.QueryTableSetting) Then Exit Sub

        FormMain.MainForm.ExportTableStyleToCatalog(CType(mvarSelectedListItem.Tag, AdomdInterop.Solutions.QueryTableSetting))
    End Sub

    ''' <summary>
    ''' Same export as ButtonExport_Click, reached from the popup menu.
    ''' </summary>
    Private Sub MenuExportMyCatalog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuExportMyCatalog.Click
        If mvarSelectedListItem Is Nothing Then Exit Sub
        If mvarSelectedListItem.Tag Is Nothing Then Exit Sub
        If Not mvarSelectedListItem.Tag.GetType Is GetType(AdomdInterop.Solutions.QueryTableSetting) Then Exit Sub

        FormMain.MainForm.ExportTableStyleToCatalog(CType(mvarSelectedListItem.Tag, AdomdInterop.Solutions.QueryTableSetting))
    End Sub

    Private Sub MenuExportMasterCatalog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuExportMasterCatalog.Click
        If mvarSelectedListItem Is Nothing Then Exit Sub
        If mvarSelectedListItem.Tag Is Nothing Then Exit Sub
        If Not mvarSelectedListItem.Tag.GetType Is GetType(AdomdInterop.Solutions.QueryTableSetting) Then Exit Sub

        FormMain.MainForm.ExportTableStyleToMasterCatalog(CType(mvarSelectedListItem.Tag, AdomdInterop.Solutions.QueryTableSetting))
    End Sub

    Private Sub OnButtonExportMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ButtonExport.MouseDown
        If Not ButtonExport.Enabled Then Exit Sub
        ' Set on every press, so the master-catalog entry follows the licence state at the moment
        ' the menu opens.
        MenuExportMasterCatalog.Enabled = FormMain.MainForm.IsMasterLicence

        If e.Button = System.Windows.Forms.MouseButtons.Right OrElse _
           e.Button = System.Windows.Forms.MouseButtons.Left Then

            Dim pt As New System.Drawing.Point(e.X, e.Y)
            ' e.X and e.Y are relative to the button. Converting them to screen coordinates opens
            ' the menu at the cursor.
            PopupMenu.Show(ButtonExport.PointToScreen(pt))
        End If
    End Sub

    Private Sub ButtonDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDelete.Click

        Dim result As DialogResult
        ' The confirmation comes before the selection checks, so it appears even when nothing is
        ' selected, and answering No exits at once.
        result = MessageBox.Show("Are you sure?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If result = Windows.Forms.DialogResult.No Then
            Exit Sub
        End If

        If mvarSelectedListItem Is Nothing Then Exit Sub
        If mvarSelectedListItem.Tag Is Nothing Then Exit Sub
        If Not mvarSelectedListItem.Tag.GetType Is GetType(AdomdInterop.Solutions.QueryTableSetting) Then Exit Sub

        Dim myStyle As AdomdInterop.Solutions.QueryTableSetting = _
            CType(mvarSelectedListItem.Tag, AdomdInterop.Solutions.QueryTableSetting)
        Try
            Dim tmpOk As Boolean = False
            ' The list is rebuilt only when unregistering reports success, and the deleted style
            ' is no longer the selection. Exceptions are swallowed, so a failed delete leaves the
            ' list unchanged.
            tmpOk = FormMain.MainForm.SolutionClient.UnRegisterTableStyle(myStyle)
            If tmpOk Then
                ' The rebuild creates new items, so the stored item is cleared and the buttons
                ' disabled until the next mouse press picks a style.
                InitialiseControlState()
                mvarSelectedListItem = Nothing
                Me.ButtonOk.Enabled = False
                Me.ButtonExport.Enabled = False
                Me.ButtonDelete.Enabled = False
            End If

        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Returns the style from the last mouse press, or Nothing when there is none. The caller gets
    ''' it the same way whether the dialog ended with OK or Cancel.
    ''' </summary>
    Public ReadOnly Property TableStyle() As AdomdInterop.Solutions.QueryTableSetting
        Get
            If mvarSelectedListItem Is Nothing Then Return Nothing
            If mvarSelectedListItem.Tag Is Nothing Then Return Nothing
            ' Matches the exact type by full name, so, like the GetType checks elsewhere, derived
            ' types give Nothing.
            If Not (mvarSelectedListItem.Tag.GetType.FullName = "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryTableSetting") Then Return Nothing
            Return CType(mvarSelectedListItem.Tag, AdomdInterop.Solutions.QueryTableSetting)
        End Get
    End Property
#End Region

#Region "Public Overrides Sub"

    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ' Enter does nothing while OK is disabled, which matches clicking the disabled
                ' button.
                If ButtonOk.Enabled Then
                    OnButtonOkClick(Nothing, EventArgs.Empty)
                End If

            Case Keys.Escape
                ' Escape always cancels, whatever the selection.
                OnButtonCancelClick(Nothing, EventArgs.Empty)

        End Select
    End Sub

#End Region
End Class
End Namespace
