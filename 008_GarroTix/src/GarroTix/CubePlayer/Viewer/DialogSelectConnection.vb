' Shows a modal picker for the connections held by the main form's solution client and reports the
' chosen one back to the caller. The constructor themes the banner, localizes captions and applies
' colours, but the list is only filled when InitailiseConnectionsState is called, either by the
' caller or after a new connection is created. The selected list item is shared state: the
' mouse-down handler sets it through a hit test, and the OK handler and the Connection property
' both re-check it before trusting its tag. OK and Cancel only set a flag and hide the form, so
' the caller reads DialogOk and Connection from the same instance afterwards.
Imports GarroTix.Controls.ControlBase
Imports GarroTix.CubesExplorer.CubesGUI.DockedControls.Data.ExplorerControls
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Namespace GarroTix.CubePlayer.Viewer
Public Class DialogSelectConnection
    ''' <summary>
    ''' Set only by the mouse-down hit test and read by OK and Connection; Nothing means no usable
    ''' selection.
    ''' </summary>
    Private mvarSelectedListItem As ListViewItem = Nothing
    Private mvarDialogOk As Boolean
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

        'Set Banner Image
        Try
            ' Select Case True takes the first Case whose comparison is true, so the active
            ' ToolStrip renderer's exact type picks the banner, and any other renderer falls back
            ' to the blue one.
            Select Case True
                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
                    Dim ThisDll As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
                    ' If the named resource is absent the stream is Nothing and the Bitmap
                    ' constructor throws; the empty Catch below then leaves the panel's default
                    ' background.
                    Dim bm As IO.Stream = ThisDll.GetManifestResourceStream("Banner_Black.bmp")
                    Dim bmImage As Image = New Bitmap(bm)
                    If Not bmImage Is Nothing Then
                        PanelTop.PanelBackgroundImage = bmImage
                    End If
                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)
                    Dim ThisDll As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
                    Dim bm As IO.Stream = ThisDll.GetManifestResourceStream("Banner_Blue.bmp")
                    Dim bmImage As Image = New Bitmap(bm)
                    If Not bmImage Is Nothing Then
                        PanelTop.PanelBackgroundImage = bmImage
                    End If
                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
                    Dim ThisDll As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
                    Dim bm As IO.Stream = ThisDll.GetManifestResourceStream("Banner_Silver.bmp")
                    Dim bmImage As Image = New Bitmap(bm)
                    If Not bmImage Is Nothing Then
                        PanelTop.PanelBackgroundImage = bmImage
                    End If
                Case Else
                    Dim ThisDll As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
                    Dim bm As IO.Stream = ThisDll.GetManifestResourceStream("Banner_Blue.bmp")
                    Dim bmImage As Image = New Bitmap(bm)
                    If Not bmImage Is Nothing Then
                        PanelTop.PanelBackgroundImage = bmImage
                    End If
            End Select
        Catch ex As Exception

        End Try
        'Localization 

        Try
            ' Any missing resource or an unset main form aborts the rest of this block silently,
            ' leaving designer defaults on the remaining controls.
            Me.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.ELEMENT_AVAILABLE_CONNECTIONS
            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            'Theming in Cube Player
            Me.ButtonHelp.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexHelp)
            Me.ButtonOk.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexAccept)
            Me.ButtonCancel.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexCancel)
            Me.Icon = FormMain.MainForm.Icon
        Catch ex As Exception

        End Try

        InitColors()
    End Sub
    Public Sub InitColors()
        Try
            ' Maps the same renderer types as the banner selection to a matching ribbon visual
            ' style, so banner and style stay in step.
            Select Case True
                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
                    Me.BackColor = Color.White
                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
                Case Else
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
            End Select

            ' The back colour ends up white on every path, including the Catch.
            Me.BackColor = Color.White
        Catch ex As Exception
            Me.BackColor = Color.White
        End Try
    End Sub

    Friend Sub InitailiseConnectionsState()
        ' Each guard returns before anything is touched, so with no connections the list keeps
        ' whatever it showed before and ButtonOk keeps its state.
        If FormMain.MainForm.SolutionClient Is Nothing Then Return
        If FormMain.MainForm.SolutionClient.InteropAdomdServerClient Is Nothing Then Return
        If FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections Is Nothing Then Return
        If FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections.Count <= 0 Then Return
        ' Refilling starts with OK disabled because the old selection no longer refers to a shown
        ' item; a new mouse-down must enable it.
        ButtonOk.Enabled = False
        ListViewControl.SmallImageList = FormMain.MainForm.ImageList16
        ListViewControl.Items.Clear()
        For Each ThisConnection As Connection In FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections
            Dim Item As ListViewItem
            Item = ListViewControl.Items.Add(ThisConnection.DisplayName)
            ' One image index in the shared 16-pixel list marks a connected cube, the other marks
            ' every other connection.
            If ThisConnection.IsCubeConnected Then
                Item.ImageIndex = 109
            Else
                Item.ImageIndex = 110
            End If
            ' The Connection object rides on the item's Tag, which is what the OK handler and the
            ' Connection property later check.
            Item.Tag = ThisConnection
        Next
    End Sub
    ' Note for the programmer:
    '     This dialog box is modal and it MUST be called Using ShowDialog(). 
    '     You must check the return value of "DialogOk" property to determine
    '     if the user clicked the "Ok" button or Not. If the user clicked
    '     the Ok button you can access the selected connection using the property "Connection"  
    Public ReadOnly Property DialogOk() As Boolean
        Get
            Return mvarDialogOk
        End Get
    End Property

    ReadOnly Property Connection() As Connection
        Get
            ' Returns Nothing until a click has landed on an item whose Tag is exactly of type
            ' Connection; a subclass instance fails the GetType comparison.
            If mvarSelectedListItem Is Nothing Then Return Nothing
            If mvarSelectedListItem.Tag Is Nothing Then Return Nothing
            If Not (mvarSelectedListItem.Tag.GetType Is GetType(Connection)) Then Return Nothing
            Return mvarSelectedListItem.Tag
        End Get
    End Property
    Private Sub OnListViewControlResize(ByVal sender As Object, ByVal e As EventArgs) Handles ListViewControl.Resize
        Try
            ' Keeps the single column just inside the control so no horizontal scrollbar appears;
            ' a 400-pixel list gives a 380-pixel column. Fails quietly if the column does not
            ' exist yet.
            ListViewControl.Columns.Item(0).Width = ListViewControl.Width * 0.95
        Catch ex As Exception
        End Try
    End Sub
    Private Sub OnListViewControlMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles ListViewControl.MouseDown
        ' The selection is cleared before the hit test, so clicking empty space deselects and
        ' disables OK.
        ButtonOk.Enabled = False
        mvarSelectedListItem = Nothing
        If ListViewControl.Items Is Nothing Then Return
        If ListViewControl.Items.Count <= 0 Then Return
        mvarSelectedListItem = NodeHitTest(e.X, e.Y, ListViewControl)
        If mvarSelectedListItem Is Nothing Then Return
        If mvarSelectedListItem.Tag Is Nothing Then Return
        If Not (mvarSelectedListItem.Tag.GetType Is GetType(Connection)) Then Return
        Dim ThisSolutionExplorerItem As Connection
        ThisSolutionExplorerItem = mvarSelectedListItem.Tag
        ButtonOk.Enabled = Not (ThisSolutionExplorerItem Is Nothing)
    End Sub
    ''' <summary>
    ''' Mouse-down runs before the double-click, so the selection is already set when the OK logic
    ''' re-validates it.
    ''' </summary>
    Private Sub OnListViewControlDoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles ListViewControl.DoubleClick
        OnButtonOk(Nothing, EventArgs.Empty)
    End Sub
    ''' <summary>
    ''' Returns the item under the point only when the point lies inside that item's full bounds,
    ''' otherwise Nothing.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer, ByVal MyListView As ListView) As ListViewItem
        Dim LLocation As Point
        Dim LLineBounds As Rectangle

        ' Perform a hit test 
        Dim Item As ListViewItem = MyListView.GetItemAt(x, y)
        If Not (Item Is Nothing) Then
            LLocation = New Point
            LLocation.X = x
            LLocation.Y = y
            LLineBounds = Item.Bounds
            If LLineBounds.Contains(LLocation) Then
                Return Item
            End If
        End If
        Return Nothing
    End Function
    Private Sub OnButtonOk(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOk.Click
        ' Same three checks as the Connection property, so DialogOk is only true when Connection
        ' will return a value.
        If mvarSelectedListItem Is Nothing Then Return
        If mvarSelectedListItem.Tag Is Nothing Then Return
        If Not (mvarSelectedListItem.Tag.GetType Is GetType(Connection)) Then Return
        mvarDialogOk = True
        ' Hide rather than Close keeps the instance and its fields available to the caller reading
        ' DialogOk and Connection.
        Me.Hide()
    End Sub

    Private Sub OnButtonCancel(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonCancel.Click
        mvarDialogOk = False
        Me.Hide()
    End Sub

    Private Sub OnButtonHelp(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonHelp.Click
    End Sub
    ''' <summary>
    ''' Asks the connections explorer for a new connection; a Nothing result (for instance a
    ''' cancelled creation) leaves the list unchanged.
    ''' </summary>
    Private Sub OnButtonNewConnection(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonNewConnection.Click
        Try
            Dim NewConn As Connection = Nothing
            NewConn = FormMain.MainForm.DCProjectExplorer.ConnectionsExplorerControl.GetNewConnection
            If NewConn Is Nothing Then
                Exit Sub
            End If
            ' Rebuilds the list so the new connection appears; OK is disabled again until the user
            ' clicks an item.
            Me.InitailiseConnectionsState()
        Catch ex As Exception

        End Try
    End Sub

End Class
End Namespace
