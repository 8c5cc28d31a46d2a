' A modal-style picker that lists the connections held by the main form's solution client and
' hands the chosen one back to the caller. InitailiseConnectionsState fills the list, tagging each
' item with its connection object. A mouse-down hit test stores the item under the cursor and
' enables OK only when that item carries a connection. OK or a double-click sets DialogOk and
' hides the form. Cancel clears DialogOk and hides it. The caller then reads DialogOk and
' Connection from the still-living instance.
Imports GarroTix.UI.WinForms
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Common

Namespace GarroTix.CubePlayer.Viewer
Public Class DialogPopupSelectConnection
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    ''' <summary>
    ''' The item last hit by a mouse-down, or Nothing; Connection and OnButtonOk both read it.
    ''' </summary>
    Private mvarSelectedListItem As ListViewItem
    Private mvarDialogOk As Boolean

#Region " Windows Form Designer generated code "


    Public Sub New()
        MyBase.New()

        InitializeComponent()
        mvarSelectedListItem = Nothing

        ' Any failure here, such as FormMain.MainForm being Nothing, is swallowed and skips the
        ' remaining captions, images and icon, but InitColors still runs.
        Try
            Me.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.ELEMENT_AVAILABLE_CONNECTIONS
            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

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
			Dim IsBlackRenderer As Boolean = True
			' Select Case on True runs the first Case whose comparison is True, so each Case tests
			' the exact type of the active ToolStrip renderer.
			Select Case IsBlackRenderer
				Case System.Windows.Forms.ToolStripManager.Renderer.GetType = GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
					Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
				Case System.Windows.Forms.ToolStripManager.Renderer.GetType = GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)
					Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
					Me.BackColor = Drawing.Color.White
				Case System.Windows.Forms.ToolStripManager.Renderer.GetType = GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
					Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
				Case Else
					Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
			End Select
			' Every path, including the catch, ends with a white background whatever style was
			' chosen.
			Me.BackColor = Drawing.Color.White
		Catch ex As Exception
			Me.BackColor = Drawing.Color.White
		End Try
	End Sub
	''' <summary>
	''' Istanzia nella listview le connessioni contenute nell'istanza corrente dell'oggetto InteropAdomdServerClient.
	''' </summary>
	Friend Sub InitailiseConnectionsState()
		' Each missing link, or an empty collection, returns before Items.Clear, so any items
		' already in the list stay as they were.
		If (FormMain.MainForm.SolutionClient Is Nothing) Then
			Return
		End If

		If (FormMain.MainForm.SolutionClient.InteropAdomdServerClient Is Nothing) Then
			Return
		End If

		If (FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections Is Nothing) Then
			Return
		End If

		If (FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections.Count <= 0) Then
			Return
		End If

		ListViewControl.SmallImageList = FormMain.MainForm.ImageList16
		ListViewControl.Items.Clear()

		Dim NL As ListViewItem, NC As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection
		For Each NC In FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections
			NL = ListViewControl.Items.Add(NC.DisplayName)
			If (NC.IsCubeConnected = True) Then
				NL.ImageIndex = 109
			Else
				NL.ImageIndex = 110
			End If
			' The tag is the only link from an item back to its connection.
			NL.Tag = NC
		Next
	End Sub
	Public ReadOnly Property DialogOk() As Boolean
        Get
            Return mvarDialogOk
        End Get
    End Property
    Public ReadOnly Property Connection() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection
        Get
            If (mvarSelectedListItem Is Nothing) Then Return Nothing
            If (mvarSelectedListItem.Tag Is Nothing) Then Return Nothing
			' The check is on the exact runtime type, so a subclass of Connection also yields
			' Nothing.
			If (mvarSelectedListItem.Tag.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection)) Then Return Nothing

            Return CType(mvarSelectedListItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection)
        End Get
    End Property

#End Region


    Private Sub OnListViewControlResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.Resize
        Try
            ' Keeps the single column at 95% of the control width, e.g. 400 pixels gives 380. An
            ' exception, for example when there is no column, is ignored.
            Me.ListViewControl.Columns(0).Width = CInt(Me.ListViewControl.Width * 0.95)
        Catch ex As Exception
        End Try
    End Sub
    Private Sub OnListViewControlMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewControl.MouseDown
        ' Selection and OK are reset first, so a click on empty space leaves nothing selected and
        ' OK disabled.
        Me.ButtonOk.Enabled = False
        mvarSelectedListItem = Nothing

        If (Me.ListViewControl.Items Is Nothing) Then Return
        If (Me.ListViewControl.Items.Count <= 0) Then Return

        mvarSelectedListItem = NodeHitTest(e.X, e.Y, Me.ListViewControl)
        If (mvarSelectedListItem Is Nothing) Then Return
        If (mvarSelectedListItem.Tag Is Nothing) Then Return
        If (mvarSelectedListItem.Tag.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection)) Then Return

        Dim SelC As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection = CType(mvarSelectedListItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection)
        Me.ButtonOk.Enabled = SelC IsNot Nothing
    End Sub
    Private Sub OnListViewControlDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.DoubleClick
        ' A double-click relies on the item stored by the preceding mouse-down, because OnButtonOk
        ' does not hit-test again.
        OnButtonOk(Nothing, EventArgs.Empty)
    End Sub
    ''' <summary>
    ''' Ritorna l'ListViewItem su cui si trova il mouse.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer, ByVal MyListView As ListView) As ListViewItem
        Dim LItem As ListViewItem
        Dim clickedPoint As Point
        Dim nodeRect As Rectangle

        ' GetItemAt finds the item at the point, and the bounds check below confirms that the
        ' point lies inside that item's rectangle.
        LItem = MyListView.GetItemAt(x, y)
        If (LItem IsNot Nothing) Then
            clickedPoint = New Point
            clickedPoint.X = x
            clickedPoint.Y = y
            nodeRect = LItem.Bounds
            If (nodeRect.Contains(clickedPoint) = True) Then
                Return LItem
            End If
        End If
        Return Nothing
    End Function
    Private Sub OnButtonOk(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        If (mvarSelectedListItem Is Nothing) Then
            Return
        End If
        If (mvarSelectedListItem.Tag Is Nothing) Then
            Return
        End If
		' Uses the same exact-type test as Connection, so OK only closes when that property will
		' return a value.
		If (mvarSelectedListItem.Tag.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection)) Then
			Return
		End If

		mvarDialogOk = True
		' Hide rather than Close keeps the form and its selection alive for the caller to read.
		Me.Hide()
	End Sub
	Private Sub OnButtonCancel(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
		mvarDialogOk = False
		Me.Hide()
	End Sub
	Private Sub OnButtonHelp(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
	End Sub

End Class
End Namespace
